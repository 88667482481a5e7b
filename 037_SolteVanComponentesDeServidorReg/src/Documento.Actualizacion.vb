Imports SolteVan.ComponentesDeServidor.Firma
Imports ZipForge
Imports System.Security.Cryptography
Imports System.EnterpriseServices
Imports System.Configuration
Imports Generic
Imports Generic.Log
Imports Generic.Log.Server
Imports SolteVan.ComponentesDeServidor.Reports
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports System.Web.Mail
Imports Generic.CorreoElectronico
Imports SolteVan.ComponentesDeServidor.GestionDeWS
Imports System.Web
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports System.Math
Imports Constantes = SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes

Partial Public Class Documento
    Inherits System.MarshalByRefObject
    Implements IAvisable

#Region "Métodos Públicos"


#Region "Métodos Privados"

#Region "Otros"


#Region "Documentos"
#Region "Edición"

#Region "Edifica"
#Region "Misceláneo"

    ''' <summary>
    ''' Returns the file's code, or an empty string when the file has no row or its code is null.
    ''' Any error is logged and surfaces as LogSavedException.
    ''' </summary>
    Public Function ObtenerCodigoExpediente(ByVal iIdExpediente As Integer) As String
        Const CLASS_NAME = CLASS_NAME_BASE & "Documento.ObtenerCodigoExpediente"
        Dim dbCmd As IDbCommand
        Dim datSExpediente As System.Data.DataSet
        Dim CodigoExp As String = String.Empty
        Try
            datSExpediente = New System.Data.DataSet

            dbCmd = Consultas.dbCmdSelectCodigoExpediente(iIdExpediente)

            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, datSExpediente, "Expediente")
            ' Both checks are needed. Rows(0) throws on an empty table, and the conversion to
            ' String throws on DBNull.
            If datSExpediente.Tables("Expediente").Rows.Count > 0 AndAlso Not datSExpediente.Tables("Expediente").Rows(0)("expediente_codigo") Is System.DBNull.Value Then
                CodigoExp = CType(datSExpediente.Tables("Expediente").Rows(0)("expediente_codigo"), String)
            End If
            datSExpediente.Dispose()
        Catch ex As LogSavedException
            ' This was already logged lower down, so it is rethrown unchanged to avoid logging it
            ' twice.
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
        Return CodigoExp
    End Function


    ''' <summary>Obtiene las rutas de ficheros físicos de un documento o un expediente</summary>
    ''' <param name="iIdExpediente">Identificador del expediente</param>
    ''' <param name="iTipoDeBorrado">Tipo de borrado. Valores contemplados: <br/>
    ''' 1 = Borrado de documento
    ''' 2 = Borrado de expediente
    ''' </param>
    ''' <param name="iIdDocumento">Identificador del documento</param>
    ''' <returns>Dataset con una única tabla <b>Rutas</b>, que contiene los datos de las distintas rutas</returns>
    ''' <remarks>Este método se ha creado parar la clase Ficheros, ya que no es posible realizar la consulta al estar
    ''' en el espacio de nombres distinto</remarks>
    Public Function ObtenerRutasFicherosFisicos(ByVal iIdExpediente As Integer, ByVal iTipoDeBorrado As Integer, Optional ByVal iIdDocumento As Integer = 1) As System.Data.DataSet
        Const CLASS_NAME = CLASS_NAME_BASE & "Documento.ObtenerRutasFicherosFisicos"
        Dim dbCmd As IDbCommand
        Dim datSRutas As System.Data.DataSet
        Try
            datSRutas = New System.Data.DataSet

            ' Only deletion types 1 and 2 build a query. With 2 the document id is not used and
            ' the paths of the whole file are read. The default iIdDocumento of 1 only matters for
            ' type 1.
            Select Case iTipoDeBorrado
                Case 1
                    dbCmd = Consultas.dbCmdSelectRutaArchivos(iIdExpediente, iIdDocumento, True)
                Case 2
                    dbCmd = Consultas.dbCmdSelectRutaArchivos(iIdExpediente, True)
            End Select
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, datSRutas, "Rutas")
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
        Return datSRutas
    End Function

    ''' <summary>
    ''' Obtiene los documentos relacionados con el documento indicado
    ''' </summary>
    ''' <param name="iIdioma">Idioma</param>
    ''' <param name="iIdExpediente">Identificador del Expediente</param>
    ''' <param name="iIdDocumento">Identificador del documento</param>
    ''' <returns>Dataset con los documentos relacionados con el que nos ocupa</returns>
    Public Function ObtenerDocumentosRelacionados _
            (ByVal iIdioma As Integer, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As System.Data.DataSet
        Const CLASS_NAME = CLASS_NAME_BASE & "Documento.ObtenerDocumentosRelacionados"
        Dim dbCmd As IDbCommand
        Dim data As System.Data.DataSet

        Try
            data = New System.Data.DataSet

            dbCmd = Consultas.dbCmdSelectDocumentosRelacionados(iIdioma, iIdExpediente, iIdDocumento)

            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, data, "Doc_Relacionados")

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

        Return data

    End Function
#End Region

    ''' <summary>
    ''' Actualiza los datos de un documento
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del expediente</param>
    ''' <param name="iIdDocumento">Identificador del documento</param>
    ''' <param name="iTratamientoFormato">Identificador que indica si es una autoliquidación o no</param>
    ''' <param name="iIdTipoDocumentoTitulo">Identificador del tipo de documento</param>
    ''' <param name="sTitulo">Título del documento</param>
    ''' <param name="sTituloComplementario">Título complementario</param>
    ''' <param name="sObservaciones">Observaciones</param>
    ''' <param name="iIdTipoTrabajo">Identificador del tipo de trabajo</param>
    ''' <param name="iIdVisadoTramite">Identificador del trámite con el que se visa</param>
    ''' <param name="dtFechaEntrada">Fecha de entrada del documento</param>
    ''' <param name="iIdCarpeta">Identificador de una carpeta</param>
    ''' <param name="sCarpeta">Nombre de una carpeta</param>
    ''' <param name="dSetDocumento">Dataset con datos de un documento</param>
    ''' <param name="iIdDelegacionTramite">Identificador de la delegación</param>
    ''' <param name="iEnvioAdministracion">Indica si debe enviarse a la administración</param>
    ''' <param name="oAuditValues">Valores de auditoría</param>
    ''' <param name="iIdioma">Identificador del idioma</param>
    ''' <returns>Dataset con los datos de actualización</returns>
    Public Function ActualizarDocumento _
                (ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iTratamientoFormato As Integer, ByVal iIdTipoDocumentoTitulo As Integer, ByVal sTitulo As String, _
                ByVal sTituloComplementario As String, ByVal sObservaciones As String, ByVal iIdTipoTrabajo As Integer, ByVal iIdVisadoTramite As Integer, ByVal dtFechaEntrada As Date, _
                ByVal iIdCarpeta As Integer, ByVal sCarpeta As String, ByVal dSetDocumento As DataSet, ByVal iIdDelegacionTramite As Integer, ByVal iEnvioAdministracion As Byte, _
                ByVal oAuditValues() As Object, ByVal iIdioma As Integer) As System.Data.DataSet

        Const CLASS_NAME = CLASS_NAME_BASE & "Documento.ActualizarDocumento"
        Dim dbCmd As IDbCommand
        Dim dbTrans As IDbTransaction = Nothing
        Dim bTransConfirmada As Boolean = False
        Dim dbConn As IDbConnection = Nothing

        Dim iIdTipoDocumentoTituloActual As Integer = iIdTipoDocumentoTitulo
        Dim bDocumentosDeColegiadosAAAtualizar As Boolean
        Dim bProfesionalesAAAtualizar As Boolean

        Dim tablaTiposModificaciones As DataTable

        Try

            '----------------Limpieza de IMG_Comprimida si cambia el tipo_documento_titulo --------------------------'

            If Not dSetDocumento.Tables("Documento").Rows(0)("id_Tipo_Documento_Titulo") Is System.DBNull.Value Then

                ' A null stored type skips iCompruebaCambioTitulo entirely, so the requested type
                ' is kept. When the types differ, the returned value decides the classification
                ' step below. Zero skips classification, the requested type updates phases, and
                ' any other value replaces the requested type.
                If iIdTipoDocumentoTitulo <> CType(dSetDocumento.Tables("Documento").Rows(0)("id_Tipo_Documento_Titulo"), Integer) Then
                    iIdTipoDocumentoTituloActual = iCompruebaCambioTitulo(iIdExpediente, iIdDocumento, iIdTipoDocumentoTitulo, dSetDocumento.Tables("Documento").Rows(0)("id_Tipo_Documento_Titulo"))
                End If

            End If
            '----------------Fin Limpieza de IMG_Comprimida si cambia el tipo_documento_titulo --------------------------'

            tablaTiposModificaciones = dSetDocumento.Tables("Tipos_Modificaciones")
            ' This runs before the transaction opens and is passed no transaction, so the rollback
            ' below does not cover it. It also reads the caller's modification types before the
            ' final-work certificate override further down rewrites row 0.
            CompruebaCambioTiposModificaciones(iIdExpediente, iIdDocumento, tablaTiposModificaciones)


            ' Only the writes given dbTrans from here to Commit are undone together on failure.
            ' dbConn is kept so the Finally block can close the connection.
            dbTrans = Generic.Databases.Database.Item("DBCentral").OpenTransaction
            dbConn = dbTrans.Connection

            ' In Visual Basic a string compared with Nothing equals the empty string, so both
            ' Nothing and "" keep the passed iIdCarpeta. Any other name creates a folder inside
            ' the transaction, and its id replaces iIdCarpeta.
            If sCarpeta <> Nothing And Not String.Equals(sCarpeta, "") Then
                iIdCarpeta = InsertarCarpeta(dbTrans, iIdExpediente, sCarpeta, oAuditValues)
            End If

            'Clasificarlo
            If iIdTipoDocumentoTituloActual Then
                ' An Integer used as a condition is true when non-zero. A zero result therefore
                ' keeps the requested type, title and work type and updates no phases.
                If iIdTipoDocumentoTitulo = iIdTipoDocumentoTituloActual Then
                    ActualizaFasesSegunDocumentoTitulo(dbTrans, _
                                                       iIdExpediente, iIdDocumento, _
                                                       iIdTipoDocumentoTitulo, _
                                                       oAuditValues)
                Else
                    ' The type chosen by iCompruebaCambioTitulo overrides the caller's type.
                    ' sTitulo becomes that type's name in iIdioma and iIdTipoTrabajo its work
                    ' type, so the caller's values for both are discarded.
                    iIdTipoDocumentoTitulo = iIdTipoDocumentoTituloActual
                    sTitulo = CStr(Generic.Databases.Database.Item("DBCentral").GetScalarFromQuery _
                        (Consultas.dbCmdSelectTiposDocumentosTitulosNombre(iIdTipoDocumentoTitulo, iIdioma)))
                    iIdTipoTrabajo = CInt(Generic.Databases.Database.Item("DBCentral").GetScalarFromQuery _
                        (Consultas.dbCmdSelectTiposDocumentosTitulosIdTrabajo(iIdTipoDocumentoTitulo)))
                End If
            End If

            ' This has to come after the classification step, because it writes the type, title
            ' and work type that step may have replaced.
            dbCmd = Consultas.dbCmdUpdateDocumento(iIdExpediente, iIdTipoDocumentoTitulo, sTitulo, _
                                        sTituloComplementario, iTratamientoFormato, iIdTipoTrabajo, _
                                        sObservaciones, iIdVisadoTramite, dtFechaEntrada, iIdCarpeta, _
                                        iIdDocumento, iIdDelegacionTramite, oAuditValues)
            dbCmd.Transaction = dbTrans
            Generic.Databases.Database.Item("DBCentral").ExecuteQuery(dbCmd)

            ' Envio_Administracion is written only for treatment format 2. For any other format
            ' the iEnvioAdministracion argument is ignored.
            If iTratamientoFormato = 2 Then
                'Enviar liquidación siempre por telemático, mientras que la copia sea electrómica.

                If CType(DameValorCampoEnDocumento(dbTrans, iIdExpediente, iIdDocumento, "Modalidad_Presentacion"), Integer) >= 1 Then
                    ' This is read through the same transaction, after the update above. A
                    ' Modalidad_Presentacion of 1 or more forces the flag to 0 whatever the caller
                    ' sent.
                    iEnvioAdministracion = CType(0, Byte)
                End If

                ActualizarDocumentoEnvioAdministracion(dbTrans, iIdExpediente, iIdDocumento, _
                                                       iEnvioAdministracion, oAuditValues)
            End If

            ' When TORNERA is set, the delivery office is never written.
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                'Actualiza delegación que entrega si se ha informado.
                If Not dSetDocumento Is Nothing AndAlso Not dSetDocumento.Tables("Documento") Is Nothing AndAlso dSetDocumento.Tables("Documento").Rows.Count > 0 Then
                    ' Row 0's Id_delegacion_entrega is wrapped as it is, so a null in the dataset
                    ' is written as a null number.
                    Dim numDelegacionEntrega As New Generic.ServiceComponents.Number(dSetDocumento.Tables("Documento").Rows(0)("Id_delegacion_entrega"))
                    ActualizarDocumentoDelegacionEntrega(dbTrans, iIdExpediente, iIdDocumento, numDelegacionEntrega, oAuditValues)
                End If
            End If

            ActualizaAtributosDocumento(iIdExpediente, iIdDocumento, dSetDocumento.Tables("Atributos"), dbTrans, oAuditValues)

            'Actualizacion de datos de las modificaciones si se ha informado.
            If Not dSetDocumento.Tables("tipos_modificaciones") Is Nothing Then
                'Si es un certificado de final de obra, ignoramos los tipos de modificaciones del documento.
                If Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra(iIdTipoDocumentoTitulo) AndAlso dSetDocumento.Tables("tipos_modificaciones").Rows.Count > 0 Then
                    ' For a final-work certificate, row 0 is overwritten as a new document with
                    ' every modification flag cleared, so the caller's values are discarded. This
                    ' also changes the caller's dataset. A missing table writes no modification
                    ' data. A present but empty table gets the defaults written by
                    ' ActualizarDocumentoTiposModificaciones.
                    dSetDocumento.Tables("tipos_modificaciones").Rows(0)("nuevo_documento") = 1
                    dSetDocumento.Tables("tipos_modificaciones").Rows(0)("Modificaciones") = 0
                    dSetDocumento.Tables("tipos_modificaciones").Rows(0)("Afectan_Edificacion") = 0
                    dSetDocumento.Tables("tipos_modificaciones").Rows(0)("Documentacion_Adicional") = 0
                    dSetDocumento.Tables("tipos_modificaciones").Rows(0)("No_Afectan_Edificacion") = 0
                    dSetDocumento.Tables("tipos_modificaciones").Rows(0)("requerido_administracion") = 0
                End If
                ActualizarDocumentoTiposModificaciones(dbTrans, iIdExpediente, iIdDocumento, dSetDocumento.Tables("tipos_modificaciones"), oAuditValues)
            End If

            ' Members are updated in dbTrans; client and professionals are updated with only the
            ' audit user and are passed no dbTrans. The returned flag records whether members
            ' changed, and it drives both the copy to derived documents and the resync marking
            ' after the commit.
            bDocumentosDeColegiadosAAAtualizar = ActualizarColegiadosDeDocumento(dbTrans, iIdExpediente, iIdDocumento, dSetDocumento.Tables("Colegiados"), CStr(oAuditValues(0)))

            'En el caso de que el documento sea una encomienda de colegiación, queremos tambien actualizar los colegiados de 
            'los documentos de solicitud de visado que se hayan creado a partir de ésta encomienda
            If bDocumentosDeColegiadosAAAtualizar AndAlso iIdTipoDocumentoTitulo = 219 Then
                Dim datsDocumentosDeVisado As DataSet = DameDocumentosCreadosAPartirEncomenda(dbTrans, iIdExpediente, iIdDocumento)

                For Each dRow As DataRow In datsDocumentosDeVisado.Tables(0).Rows
                    ' Only derived documents with neither a fecha_visado nor an Anulado value
                    ' receive this document's members. Visaed or annulled ones keep theirs.
                    If dRow("fecha_visado") Is DBNull.Value And dRow("Anulado") Is DBNull.Value Then
                        ActualizarColegiadosDeDocumento(dbTrans, iIdExpediente, CInt(dRow("id_documento")), dSetDocumento.Tables("Colegiados"), CStr(oAuditValues(0)))
                        ' Derived documents are marked for resync here, before the commit. The
                        ' edited document is marked only after Commit.
                        If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then MarcarDocumentoParaResincronizar(iIdExpediente, CInt(dRow("id_documento")), oAuditValues)
                    End If
                Next
            End If

            ActualizarEncarganteDeDocumento(iIdExpediente, iIdDocumento, dSetDocumento, CStr(oAuditValues(0)))

            'Actualizar los profesionales si se ha informado.
            bProfesionalesAAAtualizar = ActualizarProfesionalesDeDocumento(iIdExpediente, iIdDocumento, dSetDocumento.Tables("profesionales"), CStr(oAuditValues(0)))

            dbTrans.Commit()
            bTransConfirmada = True

            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                ' Only a change in members or professionals marks the document. The result of the
                ' client update is not used, so a client-only change does not mark it.
                If bDocumentosDeColegiadosAAAtualizar Or bProfesionalesAAAtualizar Then MarcarDocumentoParaResincronizar(iIdExpediente, iIdDocumento, oAuditValues)
            End If

            ' This is a fresh read, so the caller gets the values chosen here (a replaced title, a
            ' forced send flag) rather than what it sent.
            Return (DameDocumento(iIdioma, iIdExpediente, iIdDocumento))

        Catch ex As LogSavedException
            ' A LogSavedException has already been logged lower down, so it is rethrown without
            ' logging again. Any other exception is logged once and replaced by a
            ' LogSavedException, which carries none of the original detail.
            If Not dbTrans Is Nothing AndAlso Not bTransConfirmada Then
                dbTrans.Rollback()
            End If
            Throw ex
        Catch ex As Exception
            If Not dbTrans Is Nothing AndAlso Not bTransConfirmada Then dbTrans.Rollback()
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' This runs on every path, including when OpenTransaction failed and dbTrans and
            ' dbConn are still Nothing.
            Generic.Databases.Database.Item("DBCentral").CloseTransaction(dbTrans)
            Generic.Databases.Database.Item("DBCentral").CloseConnection(dbConn)
        End Try
    End Function


    ''' <summary>
    ''' Actualiza el campo Envio_Administracion de Documento
    ''' </summary>
    ''' <param name="dbtrans">Transacción</param>
    ''' <param name="iIdExpediente">Identificador del expediente</param>
    ''' <param name="iIdDocumento">Identificador del documento</param>
    ''' <param name="iEnvioAdministracion">Identificador que indica si debe enviarse a la administración</param>
    ''' <param name="oAuditValues">Valores de auditoría</param>
    Friend Sub ActualizarDocumentoEnvioAdministracion _
                        (ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
                        ByVal iEnvioAdministracion As Byte, ByVal oAuditValues() As Object)
        ' This runs inside the caller's transaction and neither commits nor rolls back, leaving
        ' both to the caller.
        Const CLASS_NAME = CLASS_NAME_BASE & "Documento.ActualizarDocumentoEnvioAdministracion"
        Dim dbCmd As IDbCommand
        Try

            dbCmd = Consultas.dbCmdUpdateDocumentoEnvioAdministracion _
                (iIdExpediente, iIdDocumento, iEnvioAdministracion, oAuditValues)
            dbCmd.Transaction = dbtrans
            Generic.Databases.Database.Item("DBCentral").ExecuteQuery(dbCmd)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Inserta las observaciones del estudio del documento
    ''' </summary>
    ''' <param name="dbtrans">Transacción</param>
    ''' <param name="iIdExpediente">Identificador del expediente</param>
    ''' <param name="iIdDocumento">Identificador del documento</param>
    ''' <param name="sObservacionesEstudio">Observaciones</param>
    ''' <param name="oAuditValues">Valores de auditoría</param>
    Friend Sub ActualizarDocumentoObservacionesEstudio _
                        (ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
                        ByVal sObservacionesEstudio As String, ByVal oAuditValues() As Object)
        Const CLASS_NAME = CLASS_NAME_BASE & "Documento.ActualizarDocumentoObservacionesEstudio"
        Dim dbCmd As IDbCommand
        Dim iNumFilas As Integer
        Try
            ' Update first, and insert only when no row was affected. Both run in the caller's
            ' transaction.
            dbCmd = Consultas.dbCmdUpdateDocumentoObservacionesEstudio _
                (iIdExpediente, iIdDocumento, sObservacionesEstudio, oAuditValues)
            dbCmd.Transaction = dbtrans
            iNumFilas = Generic.Databases.Database.Item("DBCentral").ExecuteQuery(dbCmd)

            If iNumFilas = 0 Then
                dbCmd = Consultas.dbCmdInsertDocumentoObservacionesEstudio _
                    (iIdExpediente, iIdDocumento, sObservacionesEstudio, oAuditValues)
                dbCmd.Transaction = dbtrans
                iNumFilas = Generic.Databases.Database.Item("DBCentral").ExecuteQuery(dbCmd)
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Inserta las observaciones del estudio del documento
    ''' </summary>
    ''' <param name="dbtrans">Transacción</param>
    ''' <param name="iIdExpediente">Identificador del expediente</param>
    ''' <param name="iIdDocumento">Identificador del documento</param>
    ''' <param name="sObservacionEstudio">Observaciones</param>
    ''' <param name="oAuditValues">Valores de auditoría</param>
    Friend Sub InsertarDocumentoObservacionesEstudio _
            (ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
            ByVal sObservacionEstudio As String, ByVal oAuditValues() As Object)
        Const CLASS_NAME = CLASS_NAME_BASE & "Documento.InsertarDocumentoObservacionesEstudio"
        Dim dbCmd As IDbCommand
        Try
            ' This inserts without checking for an existing row.
            ' ActualizarDocumentoObservacionesEstudio is the variant that updates first.
            dbCmd = Consultas.dbCmdInsertDocumentoObservacionesEstudio _
            (iIdExpediente, iIdDocumento, sObservacionEstudio, oAuditValues)
            dbCmd.Transaction = dbtrans
            Generic.Databases.Database.Item("DBCentral").ExecuteQuery(dbCmd)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Actualiza el campo Id_Delegacion_Entrega de Documento
    ''' </summary>
    ''' <param name="dbtrans">Transacción</param>
    ''' <param name="iIdExpediente">Identificador del expediente</param>
    ''' <param name="iIdDocumento">Identificador del documento</param>
    ''' <param name="iDelegacionEntrega">Identificador de la delegación de entrega</param>
    ''' <param name="oAuditValues">Valores de auditoría</param>
    Private Sub ActualizarDocumentoDelegacionEntrega _
            (ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
            ByVal iDelegacionEntrega As Generic.ServiceComponents.Number, ByVal oAuditValues() As Object)
        Const CLASS_NAME = CLASS_NAME_BASE & "Documento.ActualizarDocumentoDelegacionEntrega"
        Dim dbCmd As IDbCommand
        Try

            ' iDelegacionEntrega may wrap a null, which is written as received inside the caller's
            ' transaction.
            dbCmd = Consultas.dbCmdUpdateDocumentoDelegacionEntrega _
                (iIdExpediente, iIdDocumento, iDelegacionEntrega, oAuditValues)
            dbCmd.Transaction = dbtrans
            Generic.Databases.Database.Item("DBCentral").ExecuteQuery(dbCmd)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
        End Try
    End Sub


    ''' <summary>
    ''' Only row 0 of the table is used. A null or empty table writes the defaults: new document 1,
    ''' every flag 0, sustancial null. A row 0 in the Unchanged state writes nothing at all, not
    ''' even sustancial.
    ''' </summary>
    Private Sub ActualizarDocumentoTiposModificaciones _
        (ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
        ByVal dTableDocumentosModificaciones As System.Data.DataTable,
        ByVal oAuditValues() As Object)
        Const CLASS_NAME = CLASS_NAME_BASE & "Documento.ActualizarDocumentoTiposModificaciones"
        Dim dbCmd As IDbCommand
        Dim iNumFilas As Integer
        Const ACTIVAR_TRAZA As Integer = 1
        Try
            If Not dTableDocumentosModificaciones Is Nothing AndAlso dTableDocumentosModificaciones.Rows.Count > 0 Then
                If dTableDocumentosModificaciones.Rows(0).RowState <> DataRowState.Unchanged Then
                    If dTableDocumentosModificaciones.Columns.Contains("Requerido_administracion") = False Then
                        ' The column is added to the caller's table and set to 0, so the flag
                        ' reads below find it. A missing column therefore means "not required".
                        dTableDocumentosModificaciones.Columns.Add("Requerido_administracion")
                        dTableDocumentosModificaciones.Rows(0)("Requerido_administracion") = 0
                    End If

                    'Actualizamos tanto las modificaciones en doc como la tabla de traza de modificaciones.
                    dbCmd = Consultas.dbCmdUpdateDocumentoTiposModificaciones _
                    (iIdExpediente, iIdDocumento, dTableDocumentosModificaciones.Rows(0)("nuevo_documento"), dTableDocumentosModificaciones.Rows(0)("Modificaciones"), _
                    IIf(dTableDocumentosModificaciones.Rows(0)("Afectan_Edificacion") Is DBNull.Value OrElse dTableDocumentosModificaciones.Rows(0)("Afectan_Edificacion") = 0, 0, 1), _
                    IIf(dTableDocumentosModificaciones.Rows(0)("No_Afectan_Edificacion") Is DBNull.Value OrElse dTableDocumentosModificaciones.Rows(0)("No_Afectan_Edificacion") = 0, 0, 1), _
                    IIf(dTableDocumentosModificaciones.Rows(0)("Documentacion_Adicional") Is DBNull.Value OrElse dTableDocumentosModificaciones.Rows(0)("Documentacion_Adicional") = 0, 0, 1), _
                    IIf(dTableDocumentosModificaciones.Rows(0)("requerido_administracion") Is DBNull.Value OrElse dTableDocumentosModificaciones.Rows(0)("requerido_administracion") = 0, 0, 1), _
                    oAuditValues)
                    ' The four flags are reduced to 0 or 1: null or 0 gives 0, and any other value
                    ' gives 1, so a 3 is stored as 1. nuevo_documento and Modificaciones are
                    ' passed as they are.
                    dbCmd.Transaction = dbtrans
                    iNumFilas = Generic.Databases.Database.Item("DBCentral").ExecuteQuery(dbCmd)

                    ' Zero rows updated means no row exists yet, so one is inserted with the same
                    ' values.
                    If iNumFilas = 0 Then
                        'Insertamos en tabla de traza y en el doc a la vez.
                        If CDbl(ConfigurationSettings.AppSettings.Get("ActivarTraza")) = ACTIVAR_TRAZA Then
                            ' ActivarTraza is read from AppSettings as a number. Only a value of 1
                            ' stores Id_Expediente_Modificado and Id_Documento_Modificado;
                            ' otherwise both are stored as null. A non-numeric setting throws and
                            ' surfaces as LogSavedException.
                            dbCmd = Consultas.dbCmdInsertDocumentosTiposModificaciones _
                            (iIdExpediente, iIdDocumento, dTableDocumentosModificaciones.Rows(0)("nuevo_documento"), dTableDocumentosModificaciones.Rows(0)("Modificaciones"), _
                            IIf(dTableDocumentosModificaciones.Rows(0)("Afectan_Edificacion") Is DBNull.Value OrElse dTableDocumentosModificaciones.Rows(0)("Afectan_Edificacion") = 0, 0, 1), _
                            IIf(dTableDocumentosModificaciones.Rows(0)("No_Afectan_Edificacion") Is DBNull.Value OrElse dTableDocumentosModificaciones.Rows(0)("No_Afectan_Edificacion") = 0, 0, 1), _
                            IIf(dTableDocumentosModificaciones.Rows(0)("Documentacion_Adicional") Is DBNull.Value OrElse dTableDocumentosModificaciones.Rows(0)("Documentacion_Adicional") = 0, 0, 1), _
                            IIf(dTableDocumentosModificaciones.Rows(0)("requerido_administracion") Is DBNull.Value OrElse dTableDocumentosModificaciones.Rows(0)("requerido_administracion") = 0, 0, 1), _
                            New Generic.ServiceComponents.Number(dTableDocumentosModificaciones.Rows(0)("Id_Expediente_Modificado")), New Generic.ServiceComponents.Number(dTableDocumentosModificaciones.Rows(0)("Id_Documento_Modificado")), oAuditValues)
                        Else 'Tabla de Traza Históricos sin modificar.
                            dbCmd = Consultas.dbCmdInsertDocumentosTiposModificaciones _
                            (iIdExpediente, iIdDocumento, dTableDocumentosModificaciones.Rows(0)("nuevo_documento"), dTableDocumentosModificaciones.Rows(0)("Modificaciones"), _
                            IIf(dTableDocumentosModificaciones.Rows(0)("Afectan_Edificacion") Is DBNull.Value OrElse dTableDocumentosModificaciones.Rows(0)("Afectan_Edificacion") = 0, 0, 1), _
                            IIf(dTableDocumentosModificaciones.Rows(0)("No_Afectan_Edificacion") Is DBNull.Value OrElse dTableDocumentosModificaciones.Rows(0)("No_Afectan_Edificacion") = 0, 0, 1), _
                            IIf(dTableDocumentosModificaciones.Rows(0)("Documentacion_Adicional") Is DBNull.Value OrElse dTableDocumentosModificaciones.Rows(0)("Documentacion_Adicional") = 0, 0, 1), _
                            IIf(dTableDocumentosModificaciones.Rows(0)("requerido_administracion") Is DBNull.Value OrElse dTableDocumentosModificaciones.Rows(0)("requerido_administracion") = 0, 0, 1), New Generic.ServiceComponents.Number(DBNull.Value), New Generic.ServiceComponents.Number(DBNull.Value), oAuditValues)
                        End If

                        dbCmd.Transaction = dbtrans
                        Generic.Databases.Database.Item("DBCentral").ExecuteQuery(dbCmd)

                    End If

                    ' Sustancial is written after either the update or the insert, taken from row
                    ' 0's sustancial, which may be null.
                    dbCmd = Consultas.dbCmdUpdateDocumentoTiposModificacionesSustancial _
                    (iIdExpediente, iIdDocumento, New Generic.ServiceComponents.Number(dTableDocumentosModificaciones.Rows(0)("sustancial")), oAuditValues)

                    dbCmd.Transaction = dbtrans
                    Generic.Databases.Database.Item("DBCentral").ExecuteQuery(dbCmd)
                End If
            Else
                'Insertamos los valores por defecto.
                dbCmd = Consultas.dbCmdUpdateDocumentoTiposModificaciones _
                (iIdExpediente, iIdDocumento, 1, 0, 0, 0, 0, 0, oAuditValues)
                dbCmd.Transaction = dbtrans
                iNumFilas = Generic.Databases.Database.Item("DBCentral").ExecuteQuery(dbCmd)

                If iNumFilas = 0 Then
                    'Insertamos en tabla de traza y en el doc a la vez.
                    dbCmd = Consultas.dbCmdInsertDocumentosTiposModificaciones _
                    (iIdExpediente, iIdDocumento, 1, 0, 0, 0, 0, 0, New Generic.ServiceComponents.Number(DBNull.Value), New Generic.ServiceComponents.Number(DBNull.Value), oAuditValues)
                    dbCmd.Transaction = dbtrans
                    Generic.Databases.Database.Item("DBCentral").ExecuteQuery(dbCmd)
                End If

                ' In the default case sustancial is always cleared to null.
                dbCmd = Consultas.dbCmdUpdateDocumentoTiposModificacionesSustancial _
                (iIdExpediente, iIdDocumento, New Generic.ServiceComponents.Number(DBNull.Value), oAuditValues)
                dbCmd.Transaction = dbtrans
                Generic.Databases.Database.Item("DBCentral").ExecuteQuery(dbCmd)
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub


#End Region
#End Region
#End Region

#End Region

#End Region
#End Region

End Class
