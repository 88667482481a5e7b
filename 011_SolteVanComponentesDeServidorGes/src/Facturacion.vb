Imports SolteVan.ComponentesDeServidor
Imports Generic.Databases
Imports Generic.Log.Server
Imports System.Text
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServicio
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Printing
Imports Microsoft.Win32
Imports System.Configuration
Imports Generic.Log
''' <summary>
''' A server-side object reached by reference through .NET Remoting. The invoice being built is
''' kept in member fields, so two invoices generated at the same time on one instance would
''' overwrite each other's values.
''' </summary>
Public Class Facturacion
    Inherits MarshalByRefObject

    Private Enum TiposSeries
        LC = 1
        AN = 2
    End Enum

    ''' <summary>
    ''' The value for the chosen series is passed, together with the series code, to the query
    ''' that finds the last invoice number.
    ''' </summary>
    Private Enum iNumCaracteresCabeceraSeries
        LC = 2
        AN = 3
    End Enum

    Public Enum TipoFactura
        FacturaTORTAFEN = 0
        FacturaExterna = 1
    End Enum

    Private Enum TipoCalculoIVA
        PorLinea = 0
        PorTotal = 1
    End Enum

#Region " Constantes "
    Private Const TABLA_FACTURAS As String = "Facturas"
    Private Const INFO_TOTALES As String = "Info_Totales"
    Private Const TIPO_RESUMEN As String = "Tipo_Resumen"
    Private Const NUMERO_IVA As String = "Numero_Iva"
    Private Const DELIMITADOR_NUMERO_MINUTA As String = "/"
    Private Const ID_RESUMEN_TORTAFEN As String = "Id_Resumen_Tortafen"
    Private Const ID_RESUMEN_EXTERNO As String = "Id_Resumen_Externo"
    Private Const LIQUIDACION_NUM As String = "Liquidacion_Num"
    Private Const ID_EMISOR As String = "Id_Emisor"
    Private Const ID_ENTIDAD_CLIENTE As String = "Id_Entidad_Cliente"
    Private Const IMPORTE As String = "Importe"
    Private Const IVA As String = "Iva"
    Private Const IRPF As String = "Irpf"
    Private Const TIPO_IVA As String = "Tipo_Iva"
    Private Const NIF_ENTIDAD As String = "Nif_Entidad"
    Private Const RESENA As String = "Resena"
    ''' <summary>
    ''' The first value of the VAT counter, and the threshold InsertaFactura uses to choose
    ''' between inserting and updating the counter row.
    ''' </summary>
    Private Const NUMERO_IVA_INICIAL As Integer = 1
    Private Const CODIGO_SERIE_LC As String = ""
    Private Const CODIGO_SERIE_AN As String = "A"
    ''' <summary>
    ''' The user recorded on texts and schemas stored during batch printing.
    ''' </summary>
    Private Const USUARIO_IMPRESION_FACTURAS As String = "sa"
    'Factura ficticia para imprimir al final de la cola de impresion 
    Private Const ID_FACTURA_TEMPORAL As Integer = 25790
    Private Const NUM_FACTURA_TEMPORAL As String = "End"
#End Region

#Region " Variables "
    Private m_iIdFactura As Integer
    Private m_iIdResumen As Integer
    Private m_iIdEmisor As Integer
    Private m_iIdEntidad As Integer
    Private m_sNIFEmisor As String
    Private m_sNIFEntidad As String
    Private m_iTipofactura As Integer
    Private m_dImporteTotal As Double
    Private m_dimportetotalneto As Double
    Private m_dimporte_iva As Double
    Private m_dimporteIRPF As Double
    Private m_iestatus As Integer
    ''' <summary>
    ''' Not changed anywhere in this class, so unless this default is edited,
    ''' Aplica_Tratamiento_IVA only rounds.
    ''' </summary>
    Private m_iTipo_Tratamiento_Iva As Integer = TipoCalculoIVA.PorLinea
    Private m_sFechaFactura As String
    Private m_sFechaFacturaAnulada As String
    Private m_siDelegacionFactura As String
    Private m_sTextoFactura As String
    Private m_sNum_Factura As String
    Private m_Serie As String
    Private m_iNum_IVA As Integer
    Private m_sNum_IVA As String
    Private m_i_idTipoIVA As Integer
    Private m_sResena As String
    Private m_sUsuario As String
#End Region

    ''' <summary>
    ''' Recupera la información necesaria para la insercion de la factura correspondiente a un resumen externo
    ''' </summary>
    ''' <param name="iIdresumen"></param>
    ''' <param name="dbtrans">Transacción de base de datos en el que tendrá lugar el proceso</param>
    ''' <returns>Devuelve un DataSet</returns>
    ''' <history>
    '''    25/10/2012    Creado
    ''' </history> 
    Private Function GetDatasetInfoResumenExterno(ByVal iIdresumen As Integer, ByRef dbtrans As System.Data.IDbTransaction) As DataSet

        Try
            Dim dsetResumen As New DataSet
            Dim dbCmd As IDbCommand

            dbCmd = Consultas.dbCmdSelectInfoResumenExterno(iIdresumen)
            dbCmd.Transaction = dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsetResumen, INFO_TOTALES)

            Return dsetResumen
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Recupera la información necesaria para la insercion de la factura correspondiente a un resumen de TORTAFEN
    ''' </summary>
    ''' <param name="iIdresumen"></param>
    ''' <param name="dbtrans">Transacción de base de datos en el que tendrá lugar el proceso</param>
    ''' <returns>Devuelve un DataSet</returns>
    ''' <history>
    '''    24/10/2012    Creado
    ''' </history> 
    Private Function GetDatasetInfoResumenTORTAFEN(ByVal iIdresumen As Integer, ByVal sSerie As String, ByRef sIdDelegacion As String, ByRef dbtrans As System.Data.IDbTransaction) As DataSet

        Try
            Dim dsetResumen As New DataSet
            Dim dbCmd As IDbCommand

            dbCmd = Consultas.dbCmdSelectInfoResumenTORTAFEN(iIdresumen, sSerie, sIdDelegacion)
            dbCmd.Transaction = dbtrans
            ' This literal differs from INFO_TOTALES only in case. The caller's
            ' Tables(INFO_TOTALES) still finds it because DataSet table lookup ignores case
            ' when only one table matches.
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsetResumen, "INFO_TOTALES")

            Return dsetResumen
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Function
    ''' <summary>
    ''' Procedimiento que genera las facturas de los diferentes resumenes ya sean de TORTAFEN o externos
    ''' </summary>
    ''' <param name="iIdresumen">Id del resumen del cual se va a facturar</param>
    ''' <returns>True si todo ha ido correctamente en la insercion de la factura </returns>
    ''' <history>
    ''' 25/10/2012  Creado
    ''' </history>
    ''' <remarks></remarks>
    Public Function GeneraFacturaDeResumen(ByVal iIdresumen As Integer, ByVal sSerie As String, ByVal sIdDelegacion As String, ByVal dtFechaFactura As Date, ByVal sUsuario As String, ByRef dbTrans As System.Data.IDbTransaction) As Boolean

        Try
            Dim dsetResumen As DataSet
            Dim dtbFactura As DataTable
            Dim dtbFacturaExterno As DataTable
            Dim dbcmd As IDbCommand
            Dim blnFacturaInsertada As Boolean
            Dim dtFechaMaximaFacturaTORTAFEN As Date

            m_iIdResumen = iIdresumen
            ' The date is kept as a string and Year() parses it back later, so the conversion
            ' in both directions depends on the current culture.
            m_sFechaFactura = dtFechaFactura
            m_siDelegacionFactura = sIdDelegacion
            m_Serie = sSerie
            m_sUsuario = sUsuario

            'Comprobar si es de la TORTAFEN
            GetCaracterResumen(iIdresumen, dbTrans)

            If m_iTipofactura = TipoFactura.FacturaTORTAFEN Then

                Try
                    ' A missing or unparsable FechaMaximaCobroCX setting falls back to
                    ' 01/01/2008.
                    dtFechaMaximaFacturaTORTAFEN = ConfigurationSettings.AppSettings("FechaMaximaCobroCX")
                Catch ex As Exception
                    dtFechaMaximaFacturaTORTAFEN = "01/01/2008"
                End Try

                ' TORTAFEN summaries are invoiced only when the invoice date is strictly
                ' before that limit. Otherwise nothing is inserted and no error is raised.
                If dtFechaFactura < dtFechaMaximaFacturaTORTAFEN Then
                    dsetResumen = GetDatasetInfoResumenTORTAFEN(iIdresumen, sSerie, m_siDelegacionFactura, dbTrans)
                    dtbFactura = dsetResumen.Tables(INFO_TOTALES)

                    ' An empty result also inserts nothing and raises no error.
                    If dtbFactura.Rows.Count > 0 Then

                        'Componer numero de factura
                        m_sNum_Factura = sDameNumFactura(dtFechaFactura, sIdDelegacion, sSerie, dbTrans)
                        'Id del emisor
                        m_iIdEmisor = 0
                        'NIF del emisor
                        m_sNIFEmisor = GetNIFEntidadesFacturacion(m_iIdEmisor)
                        'Id del cliente
                        m_iIdEntidad = dtbFactura.Rows(0).Item(ID_ENTIDAD_CLIENTE)
                        'NIF del cliente
                        m_sNIFEntidad = GetNIFEntidadesFacturacion(m_iIdEntidad)
                        'Importes a insertar
                        m_dimportetotalneto = dtbFactura.Rows(0).Item(IMPORTE)
                        m_dimporte_iva = dtbFactura.Rows(0).Item(IVA)
                        m_i_idTipoIVA = dtbFactura.Rows(0).Item(TIPO_IVA)
                        m_dimporteIRPF = 0
                        ' TORTAFEN invoices carry no IRPF, so the total is net plus VAT, for
                        ' example 100 + 21 = 121.
                        m_dImporteTotal = dtbFactura.Rows(0).Item(IMPORTE) + dtbFactura.Rows(0).Item(IVA)
                        'No tiene numero de iva porque son de la tortafen
                        m_sNum_IVA = String.Empty

                        '---- Consultamos la reseña del resumen que se va a facturar
                        Dim oEconomica As New ResumenesEconomicos

                        m_sResena = DamaResenaResumen(dbTrans, iIdresumen)

                        'Aplicar tratamiento de ivas
                        Aplica_Tratamiento_IVA()
                        'insertar Factura
                        m_iIdFactura = InsertaFactura(dbTrans)
                        blnFacturaInsertada = True

                    End If

                    dtbFactura = Nothing
                End If
            Else
                dsetResumen = GetDatasetInfoResumenExterno(iIdresumen, dbTrans)
                dtbFacturaExterno = dsetResumen.Tables(INFO_TOTALES)

                If dtbFacturaExterno.Rows.Count > 0 Then
                    'Id del emisor
                    m_iIdEmisor = dtbFacturaExterno.Rows(0).Item(ID_EMISOR)
                    'NIF del emisor
                    m_sNIFEmisor = GetNIFEntidadesFacturacion(m_iIdEmisor)
                    'Id del cliente
                    m_iIdEntidad = dtbFacturaExterno.Rows(0).Item(ID_ENTIDAD_CLIENTE)
                    'NIF del cliente
                    m_sNIFEntidad = GetNIFEntidadesFacturacion(m_iIdEntidad)
                    'Importes a insertar

                    m_dimportetotalneto = dtbFacturaExterno.Rows(0).Item(IMPORTE)
                    ' "IVA" finds the Iva column because DataRow column names are matched
                    ' without regard to case when the match is unambiguous.
                    m_dimporte_iva = dtbFacturaExterno.Rows(0).Item("IVA")
                    m_dimporteIRPF = dtbFacturaExterno.Rows(0).Item(IRPF)
                    m_i_idTipoIVA = dtbFacturaExterno.Rows(0).Item(TIPO_IVA)
                    ' External invoices subtract IRPF, for example 100 + 21 - 15 = 106.
                    m_dImporteTotal = dtbFacturaExterno.Rows(0).Item(IMPORTE) + dtbFacturaExterno.Rows(0).Item(IVA) - dtbFacturaExterno.Rows(0).Item(IRPF)
                    'Componer numero de iva
                    m_sNum_IVA = ComponeNumeroIVAEntidadExterna(iGetNuevoNumeroIVAEntidad(dbTrans))
                    'Solo para la impresión
                    m_sNum_Factura = "0"
                    'Aplicar tratamiento de ivas
                    Aplica_Tratamiento_IVA()
                    'insertar Factura
                    InsertaFactura(dbTrans)
                    blnFacturaInsertada = True
                End If

                dtbFacturaExterno = Nothing

            End If

            Return blnFacturaInsertada


        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Método que devuelve el ultimo numero de IVA para una Entidad (Emisor, Delegación, Año)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' 07/08/2014      Creado
    ''' </history>
    Private Function iGetNuevoNumeroIVAEntidad(ByRef dbtrans As System.Data.IDbTransaction)

        Try

            Dim dbCmd As IDbCommand
            Dim sAno As String

            sAno = sGetAnoFactura()

            Dim dsetContador As DataSet = New DataSet

            dbCmd = Consultas.dbCmdSelectNumeroIVA(m_iIdEmisor, m_siDelegacionFactura, sAno)

            dbCmd.Transaction = dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsetContador, NUMERO_IVA)

            If dsetContador.Tables(NUMERO_IVA).Rows.Count > 0 Then
                ' The next number is the stored counter plus 1. With no counter row for this
                ' emitter, delegation and two-digit year, it starts at NUMERO_IVA_INICIAL.
                m_iNum_IVA = dsetContador.Tables(NUMERO_IVA).Rows(0).Item(0) + 1

            Else
                m_iNum_IVA = NUMERO_IVA_INICIAL
            End If


        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Método que comprueba si el resumen pasado es externo o de la TORTAFEN
    ''' </summary>
    ''' <history>
    ''' 22/10/2012  Creada
    ''' </history>
    Private Function GetCaracterResumen(ByVal iIdResumen As Integer, ByRef dbTrans As System.Data.IDbTransaction)
        Try

            Dim dsetResumen As DataSet = New DataSet
            Dim dbCmd As IDbCommand

            dbCmd = Consultas.dbCmdSelectCaracterResumen(iIdResumen)
            dbCmd.Transaction = dbTrans

            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsetResumen, TIPO_RESUMEN)

            ' Rows(0) assumes the summary exists; an unknown id throws, and the error is
            ' logged and rethrown. A non-null Id_Resumen_Tortafen marks a TORTAFEN summary,
            ' and anything else is treated as external.
            If Not IsDBNull(dsetResumen.Tables(TIPO_RESUMEN).Rows(0).Item(ID_RESUMEN_TORTAFEN)) Then
                m_iTipofactura = TipoFactura.FacturaTORTAFEN
            Else
                m_iTipofactura = TipoFactura.FacturaExterna
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Obtiene el numero del IVA de la Entidad Externa
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' 08/08/2014      Creado
    ''' </history>
    Private Function ComponeNumeroIVAEntidadExterna(ByVal iNumIVA As Integer) As String
        Try

            Dim dbCmd As IDbCommand
            Dim sCodDelegacion As String

            dbCmd = Consultas.dbCmdSelectCodigoDelegacion(m_siDelegacionFactura)
            sCodDelegacion = Database.Item("DBCentral").GetScalarFromQuery(dbCmd)

            Dim sbNumeroIVA As StringBuilder = New StringBuilder(8)
            sbNumeroIVA.Append(sCodDelegacion)
            ' Takes the last two digits of the four-digit year, so 2014 gives "14". The
            ' StringBuilder capacity of 8 is only an initial size and grows as needed.
            sbNumeroIVA.Append(Year(m_sFechaFactura).ToString().Substring(2, 2))
            sbNumeroIVA.Append("/")
            sbNumeroIVA.Append(m_iNum_IVA.ToString)

            Return sbNumeroIVA.ToString()

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Método que inserta la factura del resumen
    ''' </summary>
    ''' <param name="dbTrans">Transacción de base de datos en el que tendrá lugar el proceso</param>
    ''' <returns>Devuelve el ID de la factura ingresada</returns>
    ''' <history>
    ''' 07/08/2014      Modificado (Créditos IVA) 
    ''' </history>
    Private Function InsertaFactura(ByRef dbTrans As System.Data.IDbTransaction) As Integer
        Dim dbCmdTortafenInsert As IDbCommand
        Dim dbCmdUpdateFacturaResumen As IDbCommand
        Dim idFactura As Integer

        Try
            Dim dbCmdExternoInsert As IDbCommand
            Dim dbCmdExternoUpdate As IDbCommand

            ' The id is taken from the sequence before any insert, so the general row, the
            ' type-specific row and the summary link all share it. Everything runs in the
            ' caller's transaction, and rollback on failure is left to the caller.
            idFactura = Database.Item("DBCentral").Sequences.GetNextSequence(TABLA_FACTURAS)

            dbCmdTortafenInsert = Consultas.dbCmdInsertInsercionFacturaGeneral(idFactura, m_iIdEmisor, m_iIdEntidad, m_sNIFEmisor, m_sNIFEntidad, m_sFechaFactura, m_dImporteTotal, m_dimportetotalneto, m_dimporte_iva, m_dimporteIRPF, m_iestatus, m_iTipo_Tratamiento_Iva, m_sTextoFactura, m_sUsuario)
            dbCmdTortafenInsert.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbCmdTortafenInsert)

            If m_iTipofactura = TipoFactura.FacturaTORTAFEN Then
                'Factura de la TORTAFEN
                dbCmdExternoInsert = Consultas.dbCmdInsertInsercionFacturaTORTAFEN(idFactura, m_sNum_Factura, m_Serie, m_sNum_IVA, _
                                                                               m_iTipo_Tratamiento_Iva, m_sResena, m_sUsuario)
                dbCmdExternoInsert.Transaction = dbTrans
                Database.Item("DBCentral").ExecuteQuery(dbCmdExternoInsert)
            Else
                'Factura de servicios externos
                dbCmdExternoInsert = Consultas.dbCmdInsertInsercionFacturaExterna(idFactura, m_sNum_Factura, m_Serie, m_sNum_IVA, _
                                                                                  m_iTipo_Tratamiento_Iva, m_sNum_IVA, m_sUsuario)
                dbCmdExternoInsert.Transaction = dbTrans
                Database.Item("DBCentral").ExecuteQuery(dbCmdExternoInsert)

                'Insertamos o actualizamos el número de IVA
                If m_iNum_IVA > NUMERO_IVA_INICIAL Then
                    dbCmdExternoUpdate = Consultas.dbCmdUpdateContadorEcoEntidadExterna(m_iIdEmisor, m_siDelegacionFactura, sGetAnoFactura(), Now, m_sUsuario, NUMERO_IVA_INICIAL)
                Else
                    dbCmdExternoUpdate = Consultas.dbCmdInsertInsertarContadorEcoEntidadExterna(m_iIdEmisor, m_siDelegacionFactura, sGetAnoFactura(), NUMERO_IVA_INICIAL, m_sUsuario)
                End If

                dbCmdExternoUpdate.Transaction = dbTrans
                Database.Item("DBCentral").ExecuteQuery(dbCmdExternoUpdate)
            End If

            'Actualiza el resumen con el id de la factura
            dbCmdUpdateFacturaResumen = Consultas.dbCmdUpdateActualizarFacturaEnResumen(m_iIdResumen, idFactura)
            dbCmdUpdateFacturaResumen.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbCmdUpdateFacturaResumen)


        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            dbCmdTortafenInsert = Nothing
            dbCmdUpdateFacturaResumen = Nothing
        End Try

        Return idFactura
    End Function
    ''' <summary>
    ''' Recupera el año de facturación en formato 2 últimos dígitos. Ej. 2009 -> 09
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' 07/08/2014      Creado (Créditos IVA) 
    ''' </history>
    Private Function sGetAnoFactura() As String
        Try
            ' This same two-digit year is the counter key in both iGetNuevoNumeroIVAEntidad
            ' and InsertaFactura, so both read and write the same counter row.
            Return Year(m_sFechaFactura).ToString().Substring(2, 2)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' obtiene el NIF de la entidad
    ''' </summary>
    ''' <param name="id_entidad">Identificador ed la entidad que se desea saber su NIF</param>
    ''' <returns>String con el NIF</returns>
    ''' <history>
    ''' 27/10/2009  Creada
    ''' </history>
    Private Function GetNIFEntidadesFacturacion(ByVal id_entidad As Integer) As String
        Try
            Dim dbCmd As System.Data.IDbCommand
            Dim dsFacturaTortafen As New DataSet

            'SELECCIONA TODAS LAS INFORMACIONES NECESARIAS PARA SU IMPRESION
            dbCmd = Consultas.dbCmdSelectNIFEntidadFacturacion(id_entidad)

            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsFacturaTortafen, NIF_ENTIDAD)


            ' No transaction is attached, so this read runs outside the caller's transaction.
            ' An entity with no row makes Rows(0) throw.
            Return dsFacturaTortafen.Tables(0).Rows(0).Item(0)

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Método que realiza el tratamiento del IVA en la factura, calcula el IVA y la base imponible
    ''' </summary>
    ''' <remarks></remarks>
    ''' <history>
    ''' 07/07/2007  Creado 
    ''' </history>
    Private Sub Aplica_Tratamiento_IVA()
        Try
            'Si es Según el total
            If m_iTipo_Tratamiento_Iva = TipoCalculoIVA.PorTotal Then
                'Calcular b.imponible.
                m_dimporte_iva = m_dimportetotalneto * 100 / m_i_idTipoIVA
                'Recalcular los importes
                m_dImporteTotal = m_dimportetotalneto + m_dimporte_iva - m_dimporteIRPF
            End If

            'Redondeamos los importes
            m_dImporteTotal = Utilities.Round(m_dImporteTotal, 2)
            m_dimportetotalneto = Utilities.Round(m_dimportetotalneto, 2)
            m_dimporte_iva = Utilities.Round(m_dimporte_iva, 2)
            m_dimporteIRPF = Utilities.Round(m_dimporteIRPF, 2)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>Extrae la parte numerica de un numero de la forma [INICIAL_DELEGACION][DOS ÚLTIMPS DÍGITOS DEL AÑO]/[NUMCONTADOR]
    ''' </summary>
    ''' <param name="sNumIva">Número con el formato [INICIAL_DELEGACION][DOS ÚLTIMPS DÍGITOS DEL AÑO]/[NUMCONTADOR]</param>
    ''' <returns>String con el número secuencial extraido</returns>
    ''' <history>
    ''' 05/01/2006  Creado
    ''' </history>
    Public Function iGetNumIVA(ByVal sNumIva As String) As String
        Try
            ' Returns the text after the first "/", so "X14/27" gives "27". Without a "/",
            ' IndexOf returns -1 and the whole string comes back.
            Return sNumIva.Substring(sNumIva.IndexOf(DELIMITADOR_NUMERO_MINUTA) + 1, sNumIva.Length - sNumIva.IndexOf(DELIMITADOR_NUMERO_MINUTA) - 1)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

#Region " Procedimientos públicos "
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Devuelve la reseña asociada a un resumen
    ''' </summary>
    ''' <param name="dbtrans">Transacción de base de datos en el que tendrá lugar el proceso</param>
    ''' <param name="iIdResumen">Identificador del resumen</param>
    ''' <returns>Devuelve la reseña del resumen</returns>
    ''' <history>
    ''' 10/01/2012  Creada.
    ''' </history>  
    Private Function DamaResenaResumen(ByRef dbtrans As System.Data.IDbTransaction, ByVal iIdResumen As Integer) As String

        Try
            Dim dsetResumen As DataSet = New DataSet
            Dim dbCmd As IDbCommand
            Dim iIdColegiado As Integer
            Dim sResena As String

            dbCmd = Consultas.dbCmdSelectColegiadoDeResumen(iIdResumen)
            ' The transaction is optional here; with Nothing, both queries run on their own.
            ' The colegiado is looked up first because the reseña query needs its id.
            If Not (dbtrans Is Nothing) Then dbCmd.Transaction = dbtrans
            iIdColegiado = Database.Item("DBCentral").GetScalarFromQuery(dbCmd)

            dbCmd = Consultas.dbCmdSelectResenaColegiadoEnResumen(iIdColegiado, iIdResumen)
            If Not (dbtrans Is Nothing) Then dbCmd.Transaction = dbtrans
            sResena = Database.Item("DBCentral").GetScalarFromQuery(dbCmd)

            Return sResena

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function


    ''' <summary>
    ''' Devuelve la reseña asociada a una factura
    ''' </summary>
    ''' <param name="dbtrans">Transacción de base de datos en el que tendrá lugar el proceso</param>
    ''' <param name="iIdFactura">Identificador de la factura</param>
    ''' <returns>Devuelve la reseña de la factura</returns>
    ''' <history>
    ''' 10/01/2012  Creada.
    ''' </history>  
    Private Function DamaResenaFactura(ByRef dbtrans As System.Data.IDbTransaction, ByVal iIdFactura As Integer) As String

        Try
            Dim dsFactura As DataSet = New DataSet
            Dim dbCmd As IDbCommand
            Dim iIdColegiado As Integer
            Dim sResena As String

            dbCmd = Consultas.dbCmdSelectColegiadoDeFactura(iIdFactura)
            If Not (dbtrans Is Nothing) Then dbCmd.Transaction = dbtrans
            iIdColegiado = Database.Item("DBCentral").GetScalarFromQuery(dbCmd)

            dbCmd = Consultas.dbCmdSelectResenaColegiadoEnFactura(iIdColegiado, iIdFactura)
            If Not (dbtrans Is Nothing) Then dbCmd.Transaction = dbtrans
            sResena = Database.Item("DBCentral").GetScalarFromQuery(dbCmd)

            Return sResena

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

    Public Function DamaResenaResumen(ByVal iIdResumen As Integer) As String
        Try
            ' Runs without a transaction.
            Return DamaResenaResumen(Nothing, iIdResumen)

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

    ''' <summary>Devuelve el numero correspondiente a una nueva factura válido para la fecha, delegación y serie facilitados</summary>
    ''' <param name="dtFechaFactura">Fecha de vigencia de la factura</param>
    ''' <param name="iIdDelegacion">Identificador de la delegación del colegio bajo la que se va a crear la factura</param>
    ''' <param name="sSerie">String que contiene la serie con la que se va a crear la factura</param>
    ''' <param name="dbTrans">Transacción de base de datos</param>
    ''' <returns>String con el número de factura resultante. Nothing en caso de no poder generarse</returns> 
    ''' <history>
    ''' 26/10/2012  Modificado para el calculo del numero de factura
    ''' </history>
    Public Function sDameNumFactura(ByVal dtFechaFactura As Date, ByVal iIdDelegacion As Integer, ByVal sSerie As String, ByRef dbTrans As System.Data.IDbTransaction) As String
        Try
            'combinacion de la inicial de la delegación y el contador, se mantiente la serie aunque no sea necesaria para el correcto funcionamiento del sistema
            Dim dbCmdCodigoDelegacion As IDbCommand, dbCmdUltimoNumFactura As IDbCommand
            Dim iIdsigNumFactura As String, sNumFactura As String, sCodigoSerie As String
            Dim lPrefijoNumFactura As Long, lInicioSecuenciaNumFactura As Long, lFinSecuenciaNumFactura As Long
            Dim lUltimoNumFactura As Long
            Dim bFacturacionMasiva As Boolean = False

            'Datos fijos
            lPrefijoNumFactura = dtFechaFactura.Year
            ' The year becomes a numeric prefix. From 2010 on it is used whole; 2000 to 2009
            ' become the century plus the last digit; earlier years keep their last two
            ' digits. Examples: 2015 gives 2015, 2005 gives 20 + 5 = 25, 1998 gives 98.
            If lPrefijoNumFactura < 2000 Then
                'Fecha anterior al 1/1/2000
                lPrefijoNumFactura = lPrefijoNumFactura Mod 100
            ElseIf lPrefijoNumFactura >= 2000 And lPrefijoNumFactura < 2010 Then
                'Fecha entre el 1/1/2000 y 31/12/2009
                lPrefijoNumFactura = lPrefijoNumFactura \ 100 + lPrefijoNumFactura Mod 10
            End If
            ' Multiplying by 100000 leaves five digits for the sequence. bFacturacionMasiva is
            ' always False here, so the window runs from the prefix to prefix + 9999. For 2015
            ' that is 201500000 to 201509999; for 2005 it is 2500000 to 2509999.
            lPrefijoNumFactura = lPrefijoNumFactura * 100000
            lFinSecuenciaNumFactura = lPrefijoNumFactura + IIf(bFacturacionMasiva, 99999, 9999)
            lInicioSecuenciaNumFactura = lPrefijoNumFactura + IIf(bFacturacionMasiva, 10000, 0)

            'Obtener código delegacion
            dbCmdCodigoDelegacion = Consultas.dbCmdSelectCodigoDelegacion(iIdDelegacion)
            sNumFactura = Database.Item("DBCentral").GetScalarFromQuery(dbCmdCodigoDelegacion)

            'Obtener código serie
            If sSerie = TiposSeries.LC.ToString Then
                sCodigoSerie = CODIGO_SERIE_LC
                iIdsigNumFactura = iNumCaracteresCabeceraSeries.LC
            ElseIf sSerie = TiposSeries.AN.ToString Then
                sCodigoSerie = CODIGO_SERIE_AN
                iIdsigNumFactura = iNumCaracteresCabeceraSeries.AN
            End If

            'Obtener último número entidad y serie
            dbCmdUltimoNumFactura = Consultas.dbCmdSelectUltimoNumFactura(sNumFactura & sCodigoSerie, iIdsigNumFactura, lInicioSecuenciaNumFactura, lFinSecuenciaNumFactura)
            dbCmdUltimoNumFactura.Transaction = dbTrans
            lUltimoNumFactura = Database.Item("DBCentral").GetScalarFromQuery(dbCmdUltimoNumFactura)

            ' A result of 0 means there is no earlier number, so the first value of the window
            ' is used. Otherwise the last number is incremented, so 201500041 becomes
            ' 201500042. The query runs inside dbTrans, the same transaction that later
            ' inserts the invoice.
            If IsDBNull(lUltimoNumFactura) Or lUltimoNumFactura = Nothing Then
                'Es la primera factura: número de secuencia inicial
                lUltimoNumFactura = lInicioSecuenciaNumFactura
            Else
                'Nueva factura: número de factura + 1
                lUltimoNumFactura = lUltimoNumFactura + 1
            End If

            ' The result is the delegation code, then the series code, then the sequence, with
            ' no separators. For series AN in 2015 that is the code, "A" and 201500042.
            sDameNumFactura = sNumFactura & sCodigoSerie & lUltimoNumFactura
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException
        End Try
    End Function


    ''' <summary>
    ''' Obtiene los dataset necesarios para imprimir la factura
    ''' </summary>
    ''' <param name="iIdFactura">Identificador de la factura</param>
    ''' <param name="iIdDelegacion">Identificador de la delegación</param>
    ''' <returns>El dataset</returns>
    ''' <remarks></remarks>
    Public Function dSetGetFacturaImpresionInfo(ByRef dbTrans As System.Data.IDbTransaction, ByVal iIdFactura As Integer, ByVal iIdDelegacion As Integer, ByVal iIdioma As Integer, ByVal sUsuario As String) As DataSet
        Dim dsetInfoFactura As DataSet
        Dim dbCmd As System.Data.IDbCommand

        Try
            Dim iIdEntidad As Integer
            Dim iIdEsquema As Integer
            Dim dtFechaFactura As Date
            Dim sTextoEsquema As String, sTextoFactura As String
            Dim sXMLInformacion As String
            Dim sResena As String

            dsetInfoFactura = New DataSet

            dbCmd = Consultas.dbCmdSelectFacturaTortafen(iIdFactura)
            If Not (dbTrans Is Nothing) Then dbCmd.Transaction = dbTrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsetInfoFactura, TABLA_FACTURAS)

            If dsetInfoFactura.Tables(TABLA_FACTURAS).Rows.Count > 0 Then

                iIdEntidad = dsetInfoFactura.Tables(TABLA_FACTURAS).Rows(0).Item("id_entidad")
                dtFechaFactura = dsetInfoFactura.Tables(TABLA_FACTURAS).Rows(0).Item("fecha")

                'Obtengo el texto original
                dbCmd = Consultas.dbCmdSelectFacturaEsquema(iIdFactura)
                If Not (dbTrans Is Nothing) Then dbCmd.Transaction = dbTrans
                iIdEsquema = Database.Item("DBCentral").GetScalarFromQuery(dbCmd)

                ' An esquema id of 0 means no schema is stored for this invoice, so the print
                ' data is rebuilt from the live tables with 2 passed as iIdioma. Otherwise the
                ' stored schema and the stored text are combined.
                If iIdEsquema = 0 Then
                    dsetInfoFactura = dSetGetDatosFacturaImpresionInfo(dbTrans, iIdFactura, iIdDelegacion, 2)
                Else
                    dbCmd = Consultas.dbCmdSelectEsquemaVigenteFacturas(iIdEsquema)
                    If Not (dbTrans Is Nothing) Then dbCmd.Transaction = dbTrans
                    sTextoEsquema = Database.Item("DBCentral").GetScalarFromQuery(dbCmd)

                    dbCmd = Consultas.dbCmdSelectFacturasTexto(iIdFactura)
                    If Not (dbTrans Is Nothing) Then dbCmd.Transaction = dbTrans
                    sTextoFactura = Database.Item("DBCentral").GetScalarFromQuery(dbCmd)

                    ' The schema text goes first so that the data text written by
                    ' DameXmlDatosFactura is read against it as one XML document.
                    sXMLInformacion = sTextoEsquema & vbCrLf & sTextoFactura

                    dsetInfoFactura = Nothing
                    dsetInfoFactura = New DataSet
                    dsetInfoFactura = XmlUtils.GetDataSetFromXmlString(sXMLInformacion)

                    'Comprueba si se ha cambiado la reseña para esta factura
                    sResena = DamaResenaFactura(dbTrans, iIdFactura)
                    ' A null stored reseña compares as an empty string. When the current
                    ' reseña differs, the print data is patched and the stored text is
                    ' rewritten, so reading print info can write to the database.
                    If IIf(dsetInfoFactura.Tables(RESENA).Rows(0).Item(0) Is DBNull.Value, "", dsetInfoFactura.Tables(RESENA).Rows(0).Item(0)) <> sResena Then
                        dsetInfoFactura.Tables(RESENA).Rows(0).Item(0) = sResena

                        ActualizarTextoFactura(dbTrans, iIdFactura, DameXmlDatosFactura(dsetInfoFactura), sUsuario)
                    End If

                End If

            End If

            Return dsetInfoFactura

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException
        Finally
            dbCmd = Nothing
            ' Clearing the local after Return does not affect the caller, since the return
            ' value has already been taken.
            dsetInfoFactura = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Obtiene los dataset necesarios para imprimir la factura
    ''' </summary>
    ''' <param name="iIdFactura">Identificador de la factura</param>
    ''' <param name="iIdDelegacion">Identificador de la delegación</param>
    ''' <returns>El dataset</returns>
    ''' <remarks></remarks>
    ''' <history>
    '''    02/11/2007 Modificada para que se pueda ejecutar en transacción        
    ''' </history>
    Public Function dSetGetDatosFacturaImpresionInfo(ByRef dbTrans As System.Data.IDbTransaction, ByVal iIdFactura As Integer, ByVal iIdDelegacion As Integer, ByVal iIdioma As Integer) As DataSet
        Dim dsetFactura As DataSet
        Dim dbCmd As System.Data.IDbCommand
        Dim iIdEntidad As Integer
        Dim dtFechaFactura As Date

        Try
            dsetFactura = New DataSet
            dbCmd = Consultas.dbCmdSelectFacturaTortafen(iIdFactura)
            If Not (dbTrans Is Nothing) Then dbCmd.Transaction = dbTrans

            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsetFactura, TABLA_FACTURAS)

            ' An unknown invoice id returns the DataSet with only an empty Facturas table.
            If dsetFactura.Tables(TABLA_FACTURAS).Rows.Count > 0 Then

                iIdEntidad = dsetFactura.Tables(TABLA_FACTURAS).Rows(0).Item("id_entidad")
                dtFechaFactura = dsetFactura.Tables(TABLA_FACTURAS).Rows(0).Item("fecha")

                'Se selecciona toda la informacion del propietario de la factura
                dbCmd = Consultas.dbCmdSelectNifEntidad(0)
                If Not (dbTrans Is Nothing) Then dbCmd.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsetFactura, "Colegio")

                'Se selecciona la informacion del colegiado menos el NIF
                dbCmd = Consultas.dbCmdSelectNifEntidadColegiadoEnFactura(iIdFactura)
                If Not (dbTrans Is Nothing) Then dbCmd.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsetFactura, "Colegiado")

                'Se selecciona toda la informacion de la Delegacion
                dbCmd = Consultas.dbCmdSelectNifEntidad(iIdDelegacion)
                If Not (dbTrans Is Nothing) Then dbCmd.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsetFactura, "Delegacion")

                'Se selecciona la dirección de la Delegación
                dbCmd = Consultas.dbCmdSelectDomiciliosEntidad(iIdDelegacion, 2, -1, False)
                If Not (dbTrans Is Nothing) Then dbCmd.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsetFactura, "DireccionDelegacion")

                'Se selecciona la dirección de facturación del Colegiado
                dbCmd = Consultas.dbCmdSelectDomiciliosEntidad(iIdEntidad, 2, -1, False)
                If Not (dbTrans Is Nothing) Then dbCmd.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsetFactura, "DireccionColegiado")

                'Se selecciona la informacion del descuento (Aplicado a la factura)
                dbCmd = Consultas.dbCmdSelectConceptosEconomicosEnFactura(iIdFactura)
                If Not (dbTrans Is Nothing) Then dbCmd.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsetFactura, "Descuentos")

                'Se selecciona la informacion de los suplidos (IVA 0 o 7)
                dbCmd = Consultas.dbCmdSelectConceptosEconomicosSuplidosEnFactura(iIdFactura)
                If Not (dbTrans Is Nothing) Then dbCmd.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsetFactura, "Suplidos")

                'Se selecciona la informacion de los expedientes
                dbCmd = Consultas.dbCmdSelectDomiciliosExpedientesEnFactura(iIdFactura, 2)
                If Not (dbTrans Is Nothing) Then dbCmd.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsetFactura, "Expedientes")

                'Se selecciona la informacion de los documentos
                dbCmd = Consultas.dbCmdSelectDocumentosEncargantesEnFactura(iIdFactura)
                If Not (dbTrans Is Nothing) Then dbCmd.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsetFactura, "DocumentosEncargantes")

                'Se selecciona la reseña de la factura
                dsetFactura.Tables.Add(RESENA)
                dsetFactura.Tables(RESENA).Columns.Add(RESENA, Type.GetType("System.String"))
                dsetFactura.Tables(RESENA).NewRow()
                dsetFactura.Tables(RESENA).Rows.Add(New Object() {DamaResenaFactura(dbTrans, iIdFactura)})

            End If

            Return dsetFactura

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException
        Finally
            dbCmd = Nothing
            dsetFactura = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Inserta el esquema correspondiente de la factura y actualiza el texto rellenado de la factura
    ''' </summary>
    ''' <param name="dbtrans">Transacción de base de datos en el que tendrá lugar el proceso</param>
    ''' <param name="iidFactura">Identificador de la factura</param>
    ''' <param name="dtFechaFactura">String fecha de facturación</param>
    ''' <param name="sTextoFactura">Texto con los datos subrrogados de la factura</param>
    ''' <returns>Devuelve el identficador del esquema insertado</returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' 07/07/2006  Creada. Asociada al proceso de facturación directa
    ''' </history>
    Private Function InsertarEsquemaTextoDatosFactura(ByRef dbtrans As System.Data.IDbTransaction, _
                                                      ByVal iidFactura As Integer, _
                                                      ByVal dtFechaFactura As Date, _
                                                      ByVal sTextoFactura As String, _
                                                      ByVal sUsuario As String) As Integer
        'esquema asociado a la factura
        Dim dbCmdSelIdEsquema As System.Data.IDbCommand
        Dim iIdEsquema As Integer
        Dim dbTransLocal As IDbTransaction = Nothing
        Dim dbConeccion As IDbConnection

        Try

            ' Without a caller transaction, a local one is opened so that the text update and
            ' the schema link are committed together.
            If dbtrans Is Nothing Then
                '--Si no hay transaccion la creamos para aseguarar que contiene el esquema
                dbTransLocal = Database.Item("DBCentral").OpenTransaction()
                dbConeccion = dbTransLocal.Connection

                Dim dbCmdUpdateTextoFactura As System.Data.IDbCommand
                Dim dbCmdInsertFacturaEsquema As System.Data.IDbCommand

                dbCmdUpdateTextoFactura = Consultas.dbCmdUpdateTextoFactura(iidFactura, sTextoFactura, sUsuario)
                dbCmdUpdateTextoFactura.Transaction = dbTransLocal
                Database.Item("DBCentral").ExecuteQuery(dbCmdUpdateTextoFactura)

                'Obtiene el Id del Esquema vigente para las facturas
                dbCmdSelIdEsquema = Consultas.dbCmdSelectIdEsquemaVigenteFacturas(dtFechaFactura)
                dbCmdSelIdEsquema.Transaction = dbTransLocal
                iIdEsquema = CInt(Database.Item("DBCentral").GetScalarFromQuery(dbCmdSelIdEsquema))

                dbCmdInsertFacturaEsquema = Consultas.dbCmdInsertFacturaEsquema(iidFactura, iIdEsquema, sUsuario)
                dbCmdInsertFacturaEsquema.Transaction = dbTransLocal
                'A veces salta una excepción de Primary Key, capturamos el error y continuamos
                Try
                    Database.Item("DBCentral").ExecuteQuery(dbCmdInsertFacturaEsquema)
                Catch ex As Exception

                End Try

                dbTransLocal.Commit()
            Else
                Dim dbCmdUpdateTextoFactura As System.Data.IDbCommand
                Dim dbCmdInsertFacturaEsquema As System.Data.IDbCommand

                dbCmdUpdateTextoFactura = Consultas.dbCmdUpdateTextoFactura(iidFactura, sTextoFactura, sUsuario)
                dbCmdUpdateTextoFactura.Transaction = dbtrans
                Database.Item("DBCentral").ExecuteQuery(dbCmdUpdateTextoFactura)

                'Obtiene el Id del Esquema vigente para las facturas
                dbCmdSelIdEsquema = Consultas.dbCmdSelectIdEsquemaVigenteFacturas(dtFechaFactura)
                dbCmdSelIdEsquema.Transaction = dbtrans
                iIdEsquema = CInt(Database.Item("DBCentral").GetScalarFromQuery(dbCmdSelIdEsquema))

                dbCmdInsertFacturaEsquema = Consultas.dbCmdInsertFacturaEsquema(iidFactura, iIdEsquema, sUsuario)
                dbCmdInsertFacturaEsquema.Transaction = dbtrans
                ' Here a failing insert propagates, unlike in the branch with the local
                ' transaction.
                Database.Item("DBCentral").ExecuteQuery(dbCmdInsertFacturaEsquema)

            End If

            Return iIdEsquema
        Catch ex As Generic.Log.LogSavedException
            ' Only the local transaction is rolled back; a caller's transaction is left for
            ' the caller to handle.
            If Not dbTransLocal Is Nothing Then dbTransLocal.Rollback()
            Throw ex
        Catch ex As Exception
            If Not dbTransLocal Is Nothing Then dbTransLocal.Rollback()
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            If Not dbTransLocal Is Nothing Then
                Database.Item("DBCentral").CloseTransaction(dbTransLocal)
                Database.Item("DBCentral").CloseConnection(dbConeccion)
            End If

        End Try


    End Function

    ''' <summary>
    ''' Actualiza el texto rellenado de la factura
    ''' </summary>
    ''' <param name="dbtrans">Transacción de base de datos en el que tendrá lugar el proceso</param>
    ''' <param name="iidFactura">Identificador de la factura</param>
    ''' <param name="sTextoFactura">Texto con los datos subrrogados de la factura</param>
    ''' <remarks></remarks>
    ''' <history>
    ''' 07/07/2006  Creada. Asociada al proceso de facturación directa
    ''' </history>
    Private Sub ActualizarTextoFactura(ByRef dbtrans As System.Data.IDbTransaction, _
                                       ByVal iidFactura As Integer, _
                                       ByVal sTextoFactura As String, _
                                       ByVal sUsuario As String)

        Try
            Dim dbCmdUpdateTextoFactura As System.Data.IDbCommand

            dbCmdUpdateTextoFactura = Consultas.dbCmdUpdateTextoFactura(iidFactura, sTextoFactura, sUsuario)
            If Not dbtrans Is Nothing Then dbCmdUpdateTextoFactura.Transaction = dbtrans
            Database.Item("DBCentral").ExecuteQuery(dbCmdUpdateTextoFactura)

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Convierte el dataset pasado en un string XML sin el esquema del DataSet
    ''' </summary>
    ''' <param name="dSetDatosFactura">DataSet con los datos subrrogados de la factura</param>
    ''' <remarks></remarks>
    ''' <history>
    ''' 07/07/2006  Creada. Asociada al proceso de facturación directa
    ''' </history>
    Private Function DameXmlDatosFactura(ByVal dSetDatosFactura As DataSet) As String
        Dim dbCmdUpdateTextoFactura As System.Data.IDbCommand
        Dim iIdEsquema As Integer


        Try
            Dim sTextoFactura As String

            sTextoFactura = XmlUtils.GetXmlDataAndSchemaFromDataset(dSetDatosFactura)

            ' Keeps the XML from the first <NewDataSet> element onward and drops the schema
            ' part, because the schema is stored separately and put back in front when the
            ' print data is read. This relies on the DataSet having its default name. If the
            ' tag is absent, IndexOf returns -1 and Substring throws.
            sTextoFactura = sTextoFactura.Substring(sTextoFactura.IndexOf("<NewDataSet>"))

            Return sTextoFactura

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Método que imprime las facturas
    ''' </summary>
    ''' <param name="sNumFactura">String que contiene el número de factura</param>
    ''' <param name="dsetDatosFactura">Dataset que contiene los datos de la facturas</param>
    ''' <param name="sImpresora">Impresora a la cual se le mandará a imprimir</param>
    ''' <remarks></remarks>
    Private Function ImprimirFactura(ByVal sNumFactura As String, ByVal dsetDatosFactura As DataSet, ByVal sImpresora As String) As Integer
        Dim aFacturas As ArrayList
        Dim contenido As ContenidoInformesImpresion
        Dim docNet As InformesImpresion

        Try
            aFacturas = New ArrayList
            docNet = New InformesImpresion(aFacturas)

            ' An invoice with no Facturas row is not printed and raises no error.
            If dsetDatosFactura.Tables(TABLA_FACTURAS).Rows.Count > 0 Then

                ' The DataSet is the caller's object, so the caller sees this new name as
                ' well.
                dsetDatosFactura.DataSetName = "FACTURA DE DESCUENTOS"

                contenido = New ContenidoInformesImpresion(dsetDatosFactura)
                aFacturas.Add(contenido)

                docNet = New InformesImpresion(aFacturas)

                'Se le pone el nombre de la factura para que salga en el nombre del docuemnto en la cola de impresion
                docNet.DocumentName = sNumFactura
                docNet.PrinterSettings.PrinterName = sImpresora
                docNet.Print()

            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            docNet = Nothing
            contenido = Nothing
        End Try

    End Function

    ''' <summary>
    ''' para pruebas de la impresión de facturas, verificar que vuelca los datos correctos
    ''' en la impresora pdf
    ''' </summary>
    ''' <remarks></remarks>
    ''' <history>
    ''' 29/10/2008  Implementado
    ''' 25/11/2008  Se compilan todas las facturas a mandar a imprimir para despues securizarlas.
    ''' 13/02/2009  Se corrige el uso de "vbCrLf"
    ''' </history>
    Public Sub TestingImpresion()
        Dim dsetFactura As DataSet
        Dim dsetFacturaFicticia As DataSet
        Dim sNumFacturaCorriente As String = Nothing

        Try
            Dim dbCmd As System.Data.IDbCommand
            Dim dtFechaFactura As Date
            Dim aNumerosFacturas As ArrayList
            Dim sImpresora As String
            Dim iIdFactura As Integer, iIdDelegacion As Integer

            dsetFactura = New DataSet
            aNumerosFacturas = New ArrayList


            sImpresora = System.Configuration.ConfigurationSettings.AppSettings.Get("NombreImpresoraPDF995")

            Database.Item("DBCentral").GetDataSetFromQuery(Consultas.dbCmdSelectFacturaSinEsquema(), dsetFactura, "FacturasSinEsquema")

            For index As Integer = 0 To dsetFactura.Tables(0).Rows.Count - 1

                iIdFactura = dsetFactura.Tables(0).Rows(index)("id_factura")
                dtFechaFactura = dsetFactura.Tables(0).Rows(index)("Fecha")
                iIdDelegacion = dsetFactura.Tables(0).Rows(index)("id_delegacion")
                sNumFacturaCorriente = dsetFactura.Tables(0).Rows(index)("num_factura")
                ' Built outside any transaction, with 2 passed as iIdioma.
                dsetFacturaFicticia = dSetGetDatosFacturaImpresionInfo(Nothing, iIdFactura, iIdDelegacion, 2)

                ' Converted to XML before ImprimirFactura runs, because ImprimirFactura
                ' renames this same DataSet and DameXmlDatosFactura cuts at the default name.
                ' Passing Nothing makes InsertarEsquemaTextoDatosFactura open and commit its
                ' own transaction for each invoice, so earlier invoices stay stored if a later
                ' one fails.
                InsertarEsquemaTextoDatosFactura(Nothing, iIdFactura, dtFechaFactura, DameXmlDatosFactura(dsetFacturaFicticia), USUARIO_IMPRESION_FACTURAS)

                LogServer.SaveEventInLogFile(sImpresora & "se imprimirá " & sNumFacturaCorriente)

                ImprimirFactura(sNumFacturaCorriente, dsetFacturaFicticia, sImpresora)

                'Facturas ficticias que controlan la ruptura de impresión en pdfcreator
                'se imprime factura 25790 NUM_FACTURA_TEMPORAL al final de cada bloque de facturas
                If index = dsetFactura.Tables(0).Rows.Count - 1 Then

                    ' The closing invoice is built with delegation 0 and is not added to
                    ' aNumerosFacturas, so it is never secured. Its PDF is deleted after the
                    ' loops.
                    dsetFacturaFicticia = dSetGetDatosFacturaImpresionInfo(Nothing, ID_FACTURA_TEMPORAL, 0, 2)

                    ImprimirFactura(NUM_FACTURA_TEMPORAL, dsetFacturaFicticia, sImpresora)

                End If

                'Conteo de numeros de factura demandadas para su securización
                aNumerosFacturas.Add(sNumFacturaCorriente)

            Next

            'SecurizaFactura
            For i As Integer = 0 To aNumerosFacturas.Count - 1

                ' Securing starts only after every invoice has been sent to the printer, so a
                ' printing error stops the batch before any PDF is secured. Both arguments are
                ' the invoice number.
                SecurizaFactura(CStr(aNumerosFacturas(i)), CStr(aNumerosFacturas(i)))

            Next


            Dim sDirectorioPDFTemporal As String
            sDirectorioPDFTemporal = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RemoteDocFacturasPath")
            ' Removes the closing "End" PDF so that it does not stay among the invoice files.
            If File.Exists(sDirectorioPDFTemporal & "\" & NUM_FACTURA_TEMPORAL & ".pdf") Then
                File.Delete(sDirectorioPDFTemporal & "\" & NUM_FACTURA_TEMPORAL & ".pdf")
            End If
        Catch ex As Exception
            ' This also catches LogSavedException, so an error already logged deeper down is
            ' logged again with the current invoice number.
            Dim sInfoException(0) As String
            sInfoException(0) = "Factura: " & sNumFacturaCorriente
            LogServer.SaveErrorInLogFile(ex, sInfoException)
            Throw New Generic.Log.LogSavedException

        Finally
            dsetFactura = Nothing
            dsetFacturaFicticia = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Mueve el archivo de la carpeta temporal a la maestra
    ''' </summary>
    Private Sub CopiarImpresionACarpetaFacturas(ByVal sTempFactura As String, ByVal sFactura As String)

        Try

            ' A missing source file is skipped without error, and an existing target is
            ' overwritten.
            If File.Exists(sTempFactura) Then
                File.Copy(sTempFactura, sFactura, True)
                File.Delete(sTempFactura)
            End If


        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally

        End Try


    End Sub

    ''' <summary>
    ''' firma digitalmente la factura con el fichero de certificados 
    ''' </summary>
    ''' <param name="sNumFactura">nombre del fichero ubicado en el directorio RemoteDocFacturas</param>
    ''' <remarks></remarks>
    Public Sub SecurizaFactura(ByVal sNumFactura As String, ByVal sCodigo As String)

        Dim oServicioPdf As DynaPdf = Nothing

        Try
            oServicioPdf = New DynaPdf
            Dim sDirPDFTempFactura As String, sDirPDFFactura As String

            ' creamos copia temporal del pdf, para securizarlo, 
            sDirPDFTempFactura = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RemoteDocFacturasTempPath")
            sDirPDFFactura = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RemoteDocFacturasPath")

            ' The PDF is secured from the invoices folder into the temp folder, then copied
            ' back over the original, and the temp copy is removed. Both folders come from
            ' configuration.
            oServicioPdf.SecurizaPdf(sDirPDFFactura & "\" & sNumFactura & ".pdf", sDirPDFTempFactura & "\" & sNumFactura & ".pdf", sCodigo)

            'las securizadas se copian a carpeta factura
            File.Copy(sDirPDFTempFactura & "\" & sNumFactura & ".pdf", sDirPDFFactura & "\" & sNumFactura & ".pdf", True)
            File.Delete(sDirPDFTempFactura & "\" & sNumFactura & ".pdf")


        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException

        Finally
            oServicioPdf.Finalizar()

        End Try


    End Sub

#End Region

End Class
