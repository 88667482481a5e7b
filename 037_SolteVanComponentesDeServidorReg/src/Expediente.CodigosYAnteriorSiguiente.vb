Imports Generic.Databases
Imports Generic.Log.Server
Imports Generic.Configuration
Imports Generic.Resources.WebForms
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Utils
Imports Generic.Reports

Partial Public Class Expediente
    Inherits MarshalByRefObject
    Implements IAvisable

    Private Function BorrarDocumentosDeExpediente(ByVal iIdExpediente As Integer, ByRef dbTrans As IDbTransaction) As Integer

        Dim dbcomand As IDbCommand
        Dim dts As DataSet
        Dim iResultado As Integer
        Dim oDocumento As Documento
        Dim c As Integer

        Try
            dbcomand = Consultas.dbCmdSelectIdsDeDocumentosDeExpediente(iIdExpediente)
            dts = New DataSet
            ' The lookup is enlisted in the caller's transaction, the same one the deletions below
            ' use.
            dbcomand.Transaction = dbTrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbcomand, dts, TABLA_DOCUMENTOS)
            ' Starts at 1 so a case file with no documents reports success.
            iResultado = 1
            If dts.Tables(0).Rows.Count > 0 Then
                oDocumento = New Documento
                ' Stops at the first document whose deletion does not return 1. The remaining
                ' documents are left untouched and that result goes back to the caller, who owns
                ' the transaction and decides whether to roll back.
                While c <= dts.Tables(0).Rows.Count - 1 And iResultado = 1
                    ' Column 0 of each row is taken as the document id.
                    iResultado = oDocumento.BorrarDocumento(iIdExpediente, CType(dts.Tables(0).Rows(c)(0), Integer), dbTrans, False)
                    c = c + 1
                End While
            End If
            Return iResultado

        Catch SavedExcep As Generic.Log.LogSavedException
            ' Already logged further down, so it is passed on without logging it again.
            Throw SavedExcep
        Catch Excep As Exception
            ' Any other error is written to the log here and replaced by a bare LogSavedException.
            ' Callers receive no details of the cause; the log holds them.
            LogServer.SaveErrorInLogFile(Excep)
            Throw New Generic.Log.LogSavedException
        Finally
            If dbcomand IsNot Nothing Then
                dbcomand.Dispose()
                dbcomand = Nothing
            End If
            If dts IsNot Nothing Then
                dts.Dispose()
                dts = Nothing
            End If
            If oDocumento IsNot Nothing Then oDocumento = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Inserta los diferentes atributos de un expediente
    ''' </summary>
    ''' <param name="iIdExpediente">Código del expediente</param>
    ''' <param name="sUsuario">Usuario para las columnas de auditoría</param>
    ''' <remarks>Fecha Creación: 14/04/2008</remarks>
    ''' <remarks>20/04/2009 - Añadida llamada a funciones que devuelven el Insert
    ''' para las columnas de auditoría</remarks>
    Public Sub InsertarAtributosDeExpedienteVacios(ByVal iIdExpediente As Integer, ByVal sUsuario As String)

        Dim dbcomand1 As IDbCommand
        Dim dts As DataSet
        Dim dbcomand2 As IDbCommand
        Dim c As Integer
        Dim columnasSolamenteAuditoria, valoresSoloAuditoria As String

        Try
            'Damos de alta en la base de datos los atributos vacios
            Dim valuesForAuditColumns As Object() = {sUsuario}
            ' Empty strings make the insert carry no audit columns when the table has none.
            columnasSolamenteAuditoria = ""
            valoresSoloAuditoria = ""
            If Audit.IsAuditColumnsPresent() Then
                columnasSolamenteAuditoria = Audit.GetSqlInsertIntoStringForAuditColumns
                valoresSoloAuditoria = Audit.GetSqlInsertValuesStringForAuditColumns(valuesForAuditColumns)
            End If
            ' One empty-valued attribute row is inserted per attribute id this returns; with no
            ' ids nothing is inserted.
            dbcomand1 = Consultas.dbCmdSelectIdsAtributosDeExpedientes
            dts = New DataSet
            Database.Item("DBCentral").GetDataSetFromQuery(dbcomand1, dts, TABLA_ATRIBUTOS)
            For c = 0 To dts.Tables(TABLA_ATRIBUTOS).Rows.Count - 1
                dbcomand2 = Consultas.dbCmdInsertAtributoExpediente(iIdExpediente, CInt(dts.Tables(TABLA_ATRIBUTOS).Rows(c)(0)), "", _
                                                                    columnasSolamenteAuditoria, valoresSoloAuditoria)
                ' Each insert runs on its own, outside any transaction. A failure part-way leaves
                ' the attributes already inserted in place and the rest missing.
                Database.Item("DBCentral").ExecuteQuery(dbcomand2)
                dbcomand2.Dispose()
                dbcomand2 = Nothing
            Next
        Catch SavedExcep As Generic.Log.LogSavedException
            Throw SavedExcep
        Catch Excep As Exception
            LogServer.SaveErrorInLogFile(Excep)
            Throw New Generic.Log.LogSavedException
        Finally
            If dbcomand1 IsNot Nothing Then
                dbcomand1.Dispose()
                dbcomand1 = Nothing
            End If
            If dbcomand2 IsNot Nothing Then
                dbcomand2.Dispose()
                dbcomand2 = Nothing
            End If
            If dts IsNot Nothing Then
                dts.Dispose()
                dts = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Devuelve el código del expediente
    ''' </summary>
    ''' <param name="iExpediente">Código de base de datos del expediente</param>
    ''' <returns>Cadena con el código del expediente</returns>
    ''' <remarks>Fecha Creación: 04/12/2006</remarks>
    Public Function DameExpedienteCodigo(ByVal iExpediente As Integer) As String
        Dim dbcomand As IDbCommand
        Dim dts As DataSet

        Try
            dbcomand = Consultas.dbCmdSelectExpediente_Codigo(CStr(iExpediente))
            dts = New DataSet
            Database.Item("DBCentral").GetDataSetFromQuery(dbcomand, dts, "ExpedienteCodigo")
            ' A null code gives an empty string, but no matching row makes Rows(0) throw, which
            ' ends in LogSavedException.
            Return CStr(IIf(dts.Tables("ExpedienteCodigo").Rows(0)(EXPEDIENTE_CODIGO) Is System.DBNull.Value, "", dts.Tables("ExpedienteCodigo").Rows(0)(EXPEDIENTE_CODIGO)))
        Catch SavedExcep As Generic.Log.LogSavedException
            Throw SavedExcep
        Catch Excep As Exception
            LogServer.SaveErrorInLogFile(Excep)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Devuelve el código del Trabajo profesional del expediente
    ''' </summary>
    ''' <param name="iExpediente">Código de base de datos del expediente</param>
    ''' <returns>Cadena con el código del Trabajo profesional del expediente</returns>
    ''' <remarks>Fecha Creación: 04/04/2016</remarks>
    Public Function DameExpedienteCodigoTrabajoProfesional(ByVal iExpediente As Integer) As String

        Dim sCodigoTrabajoProfesional As String = ""
        Dim dbcomand1 As IDbCommand
        Dim dts As DataSet
        Try
            dts = New DataSet
            dbcomand1 = Consultas.dbCmdSelectTrabajoProfesional(iExpediente)
            Database.Item("DBCentral").GetDataSetFromQuery(dbcomand1, dts, "TrabajoProfesional")
            ' Unlike the other lookups, no row or a null code both give an empty string instead of
            ' an exception.
            If dts IsNot Nothing AndAlso dts.Tables("TrabajoProfesional").Rows.Count > 0 Then
                If dts.Tables("TrabajoProfesional").Rows(0)("Codigo_Trabajo_Profesional") Is System.DBNull.Value Then
                    sCodigoTrabajoProfesional = ""
                Else
                    sCodigoTrabajoProfesional = CStr(dts.Tables("TrabajoProfesional").Rows(0)("Codigo_Trabajo_Profesional"))
                End If
            End If

            Return sCodigoTrabajoProfesional
        Catch SavedExcep As Generic.Log.LogSavedException
            Throw SavedExcep
        Catch Excep As Exception
            LogServer.SaveErrorInLogFile(Excep)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Devuelve el código de estudio de un expediente
    ''' </summary>
    ''' <param name="iExpediente">Código de base de datos del expediente</param>
    ''' <returns>Cadena con el código de estudio del expediente</returns>
    Public Function DameExpedienteCodigoEstudio(ByVal iExpediente As Integer) As String
        Dim dbcomand As System.Data.IDbCommand
        Dim dts As DataSet

        Try
            dbcomand = Consultas.dbCmdSelectExpediente_CodigoEstudio(CStr(iExpediente))
            dts = New DataSet
            Database.Item("DBCentral").GetDataSetFromQuery(dbcomand, dts, "ExpedienteCodigoEstudio")
            ' No DBNull check: a null code or a missing row ends in LogSavedException, not an
            ' empty string.
            Return CStr(dts.Tables("ExpedienteCodigoEstudio").Rows(0)("Expediente_Codigo_Estudio"))
        Catch SavedExcep As Generic.Log.LogSavedException
            Throw SavedExcep
        Catch Excep As Exception
            LogServer.SaveErrorInLogFile(Excep)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Devuelve el título de un expediente
    ''' </summary>
    ''' <param name="iExpediente">Código de base de datos del expediente</param>
    ''' <returns>Cadena con el título del expediente</returns>
    ''' <remarks>Fecha Creación: 15/06/2010</remarks>
    Public Function DameExpedienteTitulo(ByVal iExpediente As Integer) As String
        Dim dbcomand As System.Data.IDbCommand
        Dim dts As DataSet

        Try
            dbcomand = Consultas.dbCmdSelectExpediente_Titulo(CStr(iExpediente))
            dts = New DataSet
            Database.Item("DBCentral").GetDataSetFromQuery(dbcomand, dts, "ExpedienteTitulo")
            ' A null title or a missing row ends in LogSavedException.
            Return CStr(dts.Tables("ExpedienteTitulo").Rows(0)(TITULO))
        Catch SavedExcep As Generic.Log.LogSavedException
            Throw SavedExcep
        Catch Excep As Exception
            LogServer.SaveErrorInLogFile(Excep)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Devuelve el código de archivo de un expediente
    ''' </summary>
    ''' <param name="iExpediente">Código del expediente</param>
    ''' <returns>Cadena que contiene el código de archivo del expediente</returns>
    ''' <remarks>Fecha Creación: 04/12/2006</remarks>
    Public Function DameExpedienteCodigoArchivo(ByVal iExpediente As Integer) As String
        Dim dbcomand As IDbCommand
        Dim dts As DataSet

        Try
            dbcomand = Consultas.dbCmdSelectExpedientes(iExpediente)
            dts = New DataSet
            Database.Item("DBCentral").GetDataSetFromQuery(dbcomand, dts, "ExpedienteCodigo")
            ' Reads the archive code from the full case file row. Null gives an empty string and a
            ' missing row throws.
            Return CStr(IIf(dts.Tables("ExpedienteCodigo").Rows(0)("Expediente_Codigo_Archivo") Is System.DBNull.Value, "", dts.Tables("ExpedienteCodigo").Rows(0)("Expediente_Codigo_Archivo")))
        Catch SavedExcep As Generic.Log.LogSavedException
            Throw SavedExcep
        Catch Excep As Exception
            LogServer.SaveErrorInLogFile(Excep)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Devuelve el código de delegación (asignado en archivo) de un expediente
    ''' </summary>
    ''' <param name="iExpediente">Código del expediente</param>
    ''' <returns>Cadena que contiene el código de delegación del expediente</returns>
    ''' <remarks>Fecha Creación: 0707/2007</remarks>
    Public Function DameiIdDelegacionExpediente(ByVal iExpediente As Integer) As String

        Dim dbcomand As IDbCommand
        Dim dts As DataSet
        Dim sCodArchivoExp As String

        Try
            dbcomand = Consultas.dbCmdSelectExpediente_Codigo_Archivo(CStr(iExpediente))
            dts = New DataSet
            Database.Item("DBCentral").GetDataSetFromQuery(dbcomand, dts, "ExpedienteCodigo")
            ' No row or a null archive code ends in LogSavedException.
            sCodArchivoExp = CStr(dts.Tables("ExpedienteCodigo").Rows(0)("Expediente_Codigo_Archivo"))
            ' The delegation is looked up by the first two characters of the archive code, e.g. a
            ' code starting "XY" looks up "XY". A code shorter than two characters throws.
            Return CStr(Database.Item("DBCentral").GetScalarFromQuery(Consultas.dbCmdSelectCodigoDelegacion(sCodArchivoExp.Substring(0, 2))))

        Catch SavedExcep As Generic.Log.LogSavedException
            Throw SavedExcep
        Catch Excep As Exception
            LogServer.SaveErrorInLogFile(Excep)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Devuelve el código de archivo de un expediente
    ''' </summary>
    ''' <param name="dbtrans">Transacción de Base de datos abierta.</param>
    ''' <param name="iExpediente">Código del expediente</param>
    ''' <returns>Cadena que contiene el código de archivo del expediente</returns>
    ''' <remarks>Fecha Creación: 06/07/2010</remarks>
    Public Function GetExpedienteCodigoArchivo(ByVal dbtrans As IDbTransaction, ByVal iExpediente As Integer) As String
        Dim dbcommand As IDbCommand

        Try
            dbcommand = Consultas.dbCmdSelectExpediente_Codigo_Archivo(CStr(iExpediente))
            ' Reads inside the caller's open transaction, so it sees rows that transaction has
            ' written but not yet committed.
            dbcommand.Transaction = dbtrans
            Return CStr(Database.Item("DBCentral").GetScalarFromQuery(dbcommand))
        Catch SavedExcep As Generic.Log.LogSavedException
            Throw SavedExcep
        Catch Excep As Exception
            LogServer.SaveErrorInLogFile(Excep)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Devuelve los <paramref name="iNumerodeExpedientes"></paramref> últimos 
    ''' expedientes accedidos por un usuario.
    ''' </summary>
    ''' <param name="iNumerodeExpedientes">Número máximo de expedientes a devolver.</param>
    ''' <returns>DataSet que contiene los siguientes campos:
    ''' <list type="number">
    ''' <item>Codigo del Expediente</item>
    ''' <item>Titulo</item>
    ''' <item>Código del expediente</item>
    ''' <item>Número de expediente</item>
    ''' <item>Delegación de archivo</item>
    ''' <item>Numero de archivo</item>
    ''' <item>Caja</item>
    ''' <item>Valija</item>
    ''' <item>CodigoBarras de la valija</item>
    ''' <item>Fecha de la última Modificación del Expediente</item>
    ''' <item>Código del tipo de expediente</item>
    ''' <item>Descripción del tipo de expediente</item>
    ''' </list>
    ''' </returns>
    ''' <remarks>
    ''' Fecha Creación: 22/06/2010
    ''' </remarks>
    Public Function DameExpedientesRecientes(ByVal iNumerodeExpedientes As Integer) As DataSet
        Dim dbcomand As System.Data.IDbCommand
        Dim dts As System.Data.DataSet

        Try
            dbcomand = Consultas.dbCmdSelectExpedientesRecientes(iNumerodeExpedientes)
            dts = New System.Data.DataSet
            Database.Item("DBCentral").GetDataSetFromQuery(dbcomand, dts, "Expedientes")
            Return dts

        Catch SavedExcep As Generic.Log.LogSavedException
            Throw SavedExcep
        Catch Excep As Exception
            LogServer.SaveErrorInLogFile(Excep)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Devuelve un Dataset con los expedientes para el explorador
    ''' </summary>
    ''' <param name="sdtFechaEntrada">Fecha de entrada de los expedientes</param>
    ''' <param name="sCodigoTortafen">Codigo del Tortafen</param>
    ''' <param name="sCodigoEst">Codigo del Estudio</param>
    ''' <param name="bOrdenUltimaModificacionEst">Indica si se Ordena solo por la fecha
    ''' de modificación del estudio o tambien por la fecha de modificación del expediente</param>
    ''' <returns>Dataset</returns>
    ''' <history>
    ''' 05/11/2007 CREACION
    ''' 07/04/2008 Al recoger los datos, se le pasa la fecha de inicio
    ''' de SolteVan
    ''' </history>
    ''' <revision>[10/01/2011] [Añadido nuevo parámetro. En caso de buscar por código de Estudio,
    ''' no buscamos con código de Tortafen, en caso de buscar por código de Tortafen no buscamos con c. de Estudio]
    ''' </revision>
    Public Function DameExpedientesParaExplorador(ByVal sdtFechaEntrada As String, _
    ByVal sCodigoTortafen As String, _
    ByVal sCodigoEst As String, _
    ByVal bOrdenUltimaModificacionEst As Boolean) As DataSet

        Dim dtsExpedientes As New DataSet
        Dim dbcomand As IDbCommand

        Try
            ' First search by study code with the Tortafen code blanked. Only when that finds
            ' nothing is the Tortafen code used instead, so the two codes never filter together.
            dbcomand = Consultas.dbCmdSelectExpedientesParaExplorador(sdtFechaEntrada, "", sCodigoEst, bOrdenUltimaModificacionEst)
            Database.Item("DBCentral").GetDataSetFromQuery(dbcomand, dtsExpedientes, "Expedientes")
            If dtsExpedientes.Tables("Expedientes").Rows.Count = 0 Then
                ' The second fill goes into the same "Expedientes" table. That table is still
                ' empty here, so the result holds only the Tortafen rows.
                dbcomand = Consultas.dbCmdSelectExpedientesParaExplorador(sdtFechaEntrada, sCodigoTortafen, "", bOrdenUltimaModificacionEst)
                Database.Item("DBCentral").GetDataSetFromQuery(dbcomand, dtsExpedientes, "Expedientes")
            End If

            Return dtsExpedientes
        Catch SavedExcep As Generic.Log.LogSavedException
            Throw SavedExcep
        Catch Excep As Exception
            LogServer.SaveErrorInLogFile(Excep)
            Throw New Generic.Log.LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Lists the case files of a delegation whose entry date falls between the two dates, as
    ''' filtered by the query.
    ''' </summary>
    Public Function DameExpedientesEnDelegacion(ByVal sCodDelegacion As String, ByVal dtFechaEntradaInicial As Date, _
                                                         ByVal dtFechaEntradaFinal As Date) As System.Data.DataSet
        Dim dbcomand As System.Data.IDbCommand
        Dim dts As System.Data.DataSet

        Try
            dbcomand = Consultas.dbCmdSelectNumeroYTituloDeExpedientes(sCodDelegacion, dtFechaEntradaInicial, dtFechaEntradaFinal)
            dts = New System.Data.DataSet
            Database.Item("DBCentral").GetDataSetFromQuery(dbcomand, dts, "Expedientes")
            Return dts

        Catch SavedExcep As Generic.Log.LogSavedException
            Throw SavedExcep
        Catch Excep As Exception
            LogServer.SaveErrorInLogFile(Excep)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Comprueba que exista un expediente anterior al actual y devuelve su identificador.
    ''' </summary>
    Public Function CompruebaExpedienteAnterior(ByVal ExpedienteCodigo As String) As Integer
        Dim iNumero, iId As Integer
        Dim dbcomand As System.Data.IDbCommand
        Dim dts As System.Data.DataSet
        Dim sArchivo As String

        Try
            dts = New System.Data.DataSet
            ' Code layout decides the split. If the first two characters are not numeric, the
            ' archive is the first four characters and the number is the rest, e.g. "AB120045"
            ' gives archive "AB12" and number 45. Otherwise the archive is two characters, e.g.
            ' "12000345" gives archive "12" and number 345. A shorter code or a non-numeric number
            ' part ends in LogSavedException.
            If Not IsNumeric(ExpedienteCodigo.Substring(0, 2)) Then
                sArchivo = ExpedienteCodigo.Substring(0, 4)
                iNumero = CInt(ExpedienteCodigo.Substring(4))
                dbcomand = Consultas.dbCmdSelectNextPreviousExpedientesEnArchivo(iNumero, sArchivo, -1)
                Database.Item("DBCentral").GetDataSetFromQuery(dbcomand, dts, "Expedientes")
            Else
                sArchivo = ExpedienteCodigo.Substring(0, 2)
                iNumero = CInt(ExpedienteCodigo.Substring(2))
                dbcomand = Consultas.dbCmdSelectNextPreviousExpedientes(iNumero, sArchivo, -1)
                Database.Item("DBCentral").GetDataSetFromQuery(dbcomand, dts, "Expedientes")
            End If

            ' -1 means no previous case file, whether there is no row or the id is null.
            If dts.Tables("Expedientes").Rows.Count > 0 Then
                If Not dts.Tables("Expedientes").Rows(0).Item("id_Expediente") Is System.DBNull.Value Then
                    iId = CInt(dts.Tables("Expedientes").Rows(0)("id_Expediente"))
                Else
                    iId = -1
                End If
            Else
                iId = -1
            End If
            Return iId
        Catch SavedExcep As Generic.Log.LogSavedException
            Throw SavedExcep
        Catch Excep As Exception
            LogServer.SaveErrorInLogFile(Excep)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Comprueba que exista un expediente siguiente al actual y devuelve su identificador.
    ''' </summary>
    ''' <param name="ExpedienteCodigo">Código completo (con archivo)</param>
    ''' <returns>Id del Expediente posterior</returns>
    Public Function CompruebaExpedienteSiguienteEnArchivo(ByVal ExpedienteCodigo As String) As Integer
        Dim iNumero, iId As Integer
        Dim dbcomand As System.Data.IDbCommand
        Dim dts As System.Data.DataSet
        Dim sArchivo As String

        Try
            dts = New System.Data.DataSet
            ' Always takes the four-character archive form, with no IsNumeric check. A code with a
            ' two-character archive would be split at the wrong place.
            sArchivo = ExpedienteCodigo.Substring(0, 4)
            iNumero = CInt(ExpedienteCodigo.Substring(4))
            dbcomand = Consultas.dbCmdSelectNextPreviousExpedientesEnArchivo(iNumero, sArchivo, 1)
            Database.Item("DBCentral").GetDataSetFromQuery(dbcomand, dts, "Expedientes")
            ' -1 when no next case file exists in the archive.
            If dts.Tables("Expedientes").Rows.Count > 0 Then
                If Not dts.Tables("Expedientes").Rows(0).Item("id_Expediente") Is System.DBNull.Value Then
                    iId = CInt(dts.Tables("Expedientes").Rows(0)("id_Expediente"))
                Else
                    iId = -1
                End If
            Else
                iId = -1
            End If
            Return iId
        Catch SavedExcep As Generic.Log.LogSavedException
            Throw SavedExcep
        Catch Excep As Exception
            LogServer.SaveErrorInLogFile(Excep)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Comprueba que exista un expediente anterior al actual en el archivo y devuelve su identificador.
    ''' </summary>
    Public Function CompruebaExpedienteAnteriorEnArchivo(ByVal ExpedienteCodigo As String) As Integer
        Dim iNumero, iId As Integer
        Dim dbcomand As System.Data.IDbCommand
        Dim dts As System.Data.DataSet
        Dim sArchivo As String

        Try
            dts = New System.Data.DataSet
            ' Same four-character archive split as CompruebaExpedienteSiguienteEnArchivo,
            ' searching backwards (-1).
            sArchivo = ExpedienteCodigo.Substring(0, 4)
            iNumero = CInt(ExpedienteCodigo.Substring(4))
            dbcomand = Consultas.dbCmdSelectNextPreviousExpedientesEnArchivo(iNumero, sArchivo, -1)
            Database.Item("DBCentral").GetDataSetFromQuery(dbcomand, dts, "Expedientes")
            If dts.Tables("Expedientes").Rows.Count > 0 Then
                If Not dts.Tables("Expedientes").Rows(0).Item("id_Expediente") Is System.DBNull.Value Then
                    iId = CInt(dts.Tables("Expedientes").Rows(0)("id_Expediente"))
                Else
                    iId = -1
                End If
            Else
                iId = -1
            End If
            Return iId
        Catch SavedExcep As Generic.Log.LogSavedException
            Throw SavedExcep
        Catch Excep As Exception
            LogServer.SaveErrorInLogFile(Excep)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Comprueba que exista un expediente siguiente al actual y devuelve su identificador.
    ''' </summary>
    ''' <param name="ExpedienteCodigo">Código del expediente (Nº Exp + Archivo)</param>
    ''' <returns>Id del Expediente posterior</returns>
    Public Function CompruebaExpedienteSiguiente(ByVal ExpedienteCodigo As String) As Integer
        Dim iNumero, iId As Integer
        Dim dbcomand As System.Data.IDbCommand
        Dim dts As System.Data.DataSet
        Dim sArchivo As String

        Try
            dts = New System.Data.DataSet
            If Not IsNumeric(ExpedienteCodigo.Substring(0, 2)) Then
                sArchivo = ExpedienteCodigo.Substring(0, 4)
                iNumero = CInt(ExpedienteCodigo.Substring(4))
                dbcomand = Consultas.dbCmdSelectNextPreviousExpedientesEnArchivo(iNumero, sArchivo, 1)
                Database.Item("DBCentral").GetDataSetFromQuery(dbcomand, dts, "Expedientes")
            Else
                sArchivo = ExpedienteCodigo.Substring(0, 2)
                iNumero = CInt(ExpedienteCodigo.Substring(2))
                dbcomand = Consultas.dbCmdSelectNextPreviousExpedientes(iNumero, sArchivo, 1)
                Database.Item("DBCentral").GetDataSetFromQuery(dbcomand, dts, "Expedientes")
            End If
            ' -1 means no next case file, whether there is no row or the id is null.
            If dts.Tables("Expedientes").Rows.Count > 0 Then
                If Not dts.Tables("Expedientes").Rows(0).Item("id_Expediente") Is System.DBNull.Value Then
                    iId = CInt(dts.Tables("Expedientes").Rows(0)("id_Expediente"))
                Else
                    iId = -1
                End If
            Else
                iId = -1
            End If
            Return iId
        Catch SavedExcep As Generic.Log.LogSavedException
            Throw SavedExcep
        Catch Excep As Exception
            LogServer.SaveErrorInLogFile(Excep)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>Comprueba que exista un expediente siguiente al actual y devuelve su identificador.</summary>
    Public Function CompruebaExpedienteSiguienteTorneRa(ByVal iIdExpediente As Integer) As Integer

        Dim dbcomand As System.Data.IDbCommand
        Dim dts As System.Data.DataSet

        Try
            dts = New System.Data.DataSet
            ' The id is read by column position 0, not by name. The parameter is reused to hold
            ' the result, and -1 means no next case file.
            dbcomand = Consultas.dbCmdSelectNextPreviousExpedientesTorneRa(iIdExpediente, 1)
            Database.Item("DBCentral").GetDataSetFromQuery(dbcomand, dts, "Expedientes")

            If dts.Tables("Expedientes").Rows.Count > 0 Then
                If dts.Tables("Expedientes").Rows(0).Item(0) IsNot System.DBNull.Value Then
                    iIdExpediente = CInt(dts.Tables("Expedientes").Rows(0)(0))
                Else
                    iIdExpediente = -1
                End If
            Else
                iIdExpediente = -1
            End If
            Return iIdExpediente
        Catch SavedExcep As Generic.Log.LogSavedException
            Throw SavedExcep
        Catch Excep As Exception
            LogServer.SaveErrorInLogFile(Excep)
            Throw New Generic.Log.LogSavedException
        End Try

    End Function

    ''' <summary>Comprueba que exista un expediente anterior al actual y devuelve su identificador.</summary>
    Public Function CompruebaExpedienteAnteriorTorneRa(ByVal iIdExpediente As Integer) As Integer

        Dim dbcomand As System.Data.IDbCommand
        Dim dts As System.Data.DataSet

        Try
            dts = New System.Data.DataSet
            ' Same as the next-file lookup with direction -1. The result, or -1 when none exists,
            ' replaces the parameter.
            dbcomand = Consultas.dbCmdSelectNextPreviousExpedientesTorneRa(iIdExpediente, -1)
            Database.Item("DBCentral").GetDataSetFromQuery(dbcomand, dts, "Expedientes")

            If dts.Tables("Expedientes").Rows.Count > 0 Then
                If dts.Tables("Expedientes").Rows(0).Item(0) IsNot System.DBNull.Value Then
                    iIdExpediente = CInt(dts.Tables("Expedientes").Rows(0)(0))
                Else
                    iIdExpediente = -1
                End If
            Else
                iIdExpediente = -1
            End If
            Return iIdExpediente
        Catch SavedExcep As Generic.Log.LogSavedException
            Throw SavedExcep
        Catch Excep As Exception
            LogServer.SaveErrorInLogFile(Excep)
            Throw New Generic.Log.LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Método que devuelve los datos de todos los documentos de un expediente
    ''' </summary>
    ''' <param name="iIdExpediente">Código del expediente</param>
    ''' <returns>DataTable con los siguientes campos:
    ''' <list>
    ''' <item>Título del Documento</item>
    ''' <item>Fecha de actualización del Documento</item>
    ''' </list>
    ''' </returns>
    Public Function GetDocumentosDeExpediente(ByVal iIdExpediente As Integer) As DataTable
        Try
            ' The inner call's errors that were already logged pass through unchanged; anything
            ' else is logged here.
            Return GetDocumentosDeExpediente(iIdExpediente, Nothing)
        Catch SavedExcep As Generic.Log.LogSavedException
            Throw SavedExcep
        Catch Excep As Exception
            LogServer.SaveErrorInLogFile(Excep)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Devuelve los datos del expediente, sus encargantes, sus documentos y sus direcciones
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador de Expediente</param>
    ''' <remarks>Fecha Creación: 04/02/2010</remarks>
    Public Function GetDocumentosYDireccionDeExpediente(ByVal iIdExpediente As Integer) As System.Data.DataSet
        Dim Dts As New System.Data.DataSet
        Dim dbComand As System.Data.IDbCommand
        Try

            dbComand = Consultas.dbCmdSelectExpedientes(iIdExpediente)
            ' Result tables arrive in this order: Expediente, Encargantes, the documents table,
            ' then the address tables.
            Database.Item("DBCentral").GetDataSetFromQuery(dbComand, Dts, TABLA_EXPEDIENTE)

            dbComand = Consultas.dbCmdSelectEncargantesDeExpediente(iIdExpediente)
            Database.Item("DBCentral").GetDataSetFromQuery(dbComand, Dts, TABLA_ENCARGANTES)
            ' Copy gives a table not owned by any DataSet, since a DataTable can belong to only
            ' one DataSet. Its name must differ from "Expediente" and "Encargantes" or Add throws.
            Dts.Tables.Add(GetDocumentosDeExpediente(iIdExpediente, Nothing).Copy)

            ' Adds the address tables into the same DataSet.
            GetDireccionesExpediente(iIdExpediente, Dts, 2)

            Return Dts

        Catch SavedExcep As Generic.Log.LogSavedException
            Throw SavedExcep
        Catch Excep As Exception
            LogServer.SaveErrorInLogFile(Excep)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Método que obtiene el número de documentos que tiene el expediente
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del expediente</param>
    ''' <returns>Entero con el Número de Documentos</returns>
    ''' <remarks>
    ''' Fecha Creación [12/12/2006]
    ''' </remarks>
    Public Function GetNumeroDocumentosEnExpediente(ByVal iIdExpediente As Integer) As Integer
        Try
            Dim Resultado As System.Int32
            ' The count comes back as a scalar and is converted to Integer. A DBNull result would
            ' make the conversion throw.
            Resultado = CType(Database.Item("DBCentral").GetScalarFromQuery(Consultas.dbCmdSelectCOUNTDocumentosEnExpediente(iIdExpediente)), Integer)
            Return Resultado
        Catch SavedExcep As Generic.Log.LogSavedException
            Throw SavedExcep
        Catch Excep As Exception
            LogServer.SaveErrorInLogFile(Excep)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try
    End Function

End Class
