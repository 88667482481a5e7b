Imports System.IO
Imports Generic.Log
Imports Generic.Log.Server.LogServer
Imports Generic.ServiceComponents
Imports Generic.Databases.Database
Imports Generic.WorkFlow.Tramitador

Imports SolteVan.ComponentesDeServidor.Constantes

Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable

    ''' <summary>
    ''' ActualizaDocumentosResincronizar
    ''' </summary>
    ''' <param name="dTable">Datable con los datos a actualizar</param>
    ''' <remarks></remarks>
    Public Sub ActualizaDocumentosResincronizacion(ByVal dTable As DataTable, ByVal oAuditValues() As Object)
        Dim dbCmd As IDbCommand
        Dim iRow As Integer
        Dim iRowAudit As Integer
        Dim iIdExpediente As Integer
        Dim iIdDocumento As Integer
        Dim iIdExpedienteOriginal As Integer
        Dim iIdDocumentoOriginal As Integer
        Dim iIdEstadoResincronizacion As Byte
        Dim dFechaMarcado As Date
        Dim nIdColegiadoModifico As Number
        Dim iIdCarpeta As Integer
        Dim dsEncargantes As DataSet
        Dim iIdEncargante As Integer
        Dim eEstructuraDocumental As EstructuraDocumental
        Dim eEntidad As Entidad

        Try
            'Eliminamos de la tabla documentosResincronizacion los datos borrados en estructuraDocumental
            'y actualizamos los que sean diferentes
            For iRow = 0 To dTable.Rows.Count - 1
                ' Reading current values of a Deleted row throws
                ' DeletedRowInaccessibleException, so current values are read only for rows
                ' that still exist. Deleted rows below use only DataRowVersion.Original.
                If dTable.Rows(iRow).RowState <> DataRowState.Deleted Then
                    iIdExpediente = CInt(dTable.Rows(iRow)("id_expediente"))
                    iIdDocumento = CInt(dTable.Rows(iRow)("id_documento"))
                    iIdEstadoResincronizacion = CByte(dTable.Rows(iRow)("id_estado_resincronizacion"))
                    dFechaMarcado = CDate(dTable.Rows(iRow)("Fecha_Marcado"))
                    nIdColegiadoModifico = New Number(dTable.Rows(iRow)("id_colegiado"))
                End If

                ' New instances are created for every row, including deleted rows that do not
                ' use them.
                eEstructuraDocumental = New EstructuraDocumental
                eEntidad = New Entidad

                ' Rows in Unchanged state match no branch and are skipped.
                If dTable.Rows(iRow).RowState = DataRowState.Deleted Then
                    ' Deleted rows only allow reading the Original version, so that key
                    ' locates the record to remove.
                    iIdExpedienteOriginal = CInt(dTable.Rows(iRow)("id_expediente", DataRowVersion.Original))
                    iIdDocumentoOriginal = CInt(dTable.Rows(iRow)("id_documento", DataRowVersion.Original))
                    dbCmd = dbCmdDeleteDocumentosResincronizar(iIdExpedienteOriginal, iIdDocumentoOriginal)
                    Database("DBCentral").ExecuteQuery(dbCmd)
                ElseIf dTable.Rows(iRow).RowState = DataRowState.Modified Then
                    ' The Original key finds the stored record, because id_expediente or
                    ' id_documento may have been edited in this row. The current values then
                    ' replace them.
                    iIdExpedienteOriginal = CInt(dTable.Rows(iRow)("id_expediente", DataRowVersion.Original))
                    iIdDocumentoOriginal = CInt(dTable.Rows(iRow)("id_documento", DataRowVersion.Original))
                    dbCmd = dbCmdUpdateDocumentosResincronizar(iIdExpedienteOriginal, iIdDocumentoOriginal, iIdExpediente, iIdDocumento, iIdEstadoResincronizacion, dFechaMarcado, nIdColegiadoModifico, oAuditValues)
                    Database("DBCentral").ExecuteQuery(dbCmd)
                    dbCmd = dbCmdUpdateExpedienteAuditoria(iIdExpediente, oAuditValues)
                    Database("DBCentral").ExecuteQuery(dbCmd)
                    dbCmd = dbCmdUpdateDocumentoAuditoriaReSincro(iIdExpediente, iIdDocumento, oAuditValues)
                    Database("DBCentral").ExecuteQuery(dbCmd)
                    ' The folder is looked up from the current key, after the document audit
                    ' has been updated.
                    iIdCarpeta = DameCarpetaDeDocumento(iIdExpediente, iIdDocumento)
                    dbCmd = dbCmdUpdateCarpetaAuditoria(iIdCarpeta, iIdExpediente, oAuditValues)
                    Database("DBCentral").ExecuteQuery(dbCmd)

                    eEstructuraDocumental.ActualizaUltimaModificacionFechaEstructuraDocumentalArchivosDocumento(iIdExpediente, iIdDocumento)

                    'Actualizamos la auditoría de las entidade relacionadas con el documento modificado
                    Try
                        dsEncargantes = New DataSet
                        dsEncargantes = DameEncargantesDeDocumento(iIdExpediente, iIdDocumento)
                        For iRowAudit = 0 To dsEncargantes.Tables(0).Rows.Count - 1
                            iIdEncargante = CInt(dsEncargantes.Tables(0).Rows(iRowAudit)("id_encargante"))
                            eEntidad.ActualizaFechaAuditoriaEntidadParaResincro(iIdEncargante)
                        Next
                    Catch ex As Exception
                        ' no se actualiza la auditoria de las entidades
                        ' SiGIRo-Bug-0401-El proceso de Marcar para Resincronizar falla cuando hay errores en la Auditoria de encargantes
                    End Try
                ElseIf dTable.Rows(iRow).RowState = DataRowState.Added Then
                    ' An added row has no previous key, so its own key serves as both the
                    ' lookup and the new values.
                    dbCmd = dbCmdUpdateDocumentosResincronizar(iIdExpediente, iIdDocumento, iIdExpediente, iIdDocumento, iIdEstadoResincronizacion, dFechaMarcado, nIdColegiadoModifico, oAuditValues)
                    ' An update that touches no row means the pair is not yet stored. In that
                    ' case the insert command replaces dbCmd for the execution that follows.
                    If Database("DBCentral").ExecuteQuery(dbCmd) = 0 Then
                        dbCmd = dbCmdInsertDocumentosResincronizar(iIdExpediente, iIdDocumento, iIdEstadoResincronizacion, dFechaMarcado, nIdColegiadoModifico, oAuditValues)
                    End If
                    Database("DBCentral").ExecuteQuery(dbCmd)
                    dbCmd = dbCmdUpdateExpedienteAuditoria(iIdExpediente, oAuditValues)
                    Database("DBCentral").ExecuteQuery(dbCmd)
                    dbCmd = dbCmdUpdateDocumentoAuditoriaReSincro(iIdExpediente, iIdDocumento, oAuditValues)
                    Database("DBCentral").ExecuteQuery(dbCmd)
                    iIdCarpeta = DameCarpetaDeDocumento(iIdExpediente, iIdDocumento)
                    dbCmd = dbCmdUpdateCarpetaAuditoria(iIdCarpeta, iIdExpediente, oAuditValues)
                    Database("DBCentral").ExecuteQuery(dbCmd)

                    eEstructuraDocumental.ActualizaUltimaModificacionFechaEstructuraDocumentalArchivosDocumento(iIdExpediente, iIdDocumento)

                    'Actualizamos la auditoría de las entidade relacionadas con el documento modificado
                    Try
                        dsEncargantes = New DataSet
                        dsEncargantes = DameEncargantesDeDocumento(iIdExpediente, iIdDocumento)
                        For iRowAudit = 0 To dsEncargantes.Tables(0).Rows.Count - 1
                            iIdEncargante = CInt(dsEncargantes.Tables(0).Rows(iRowAudit)("id_encargante"))
                            eEntidad.ActualizaFechaAuditoriaEntidadParaResincro(iIdEncargante)
                        Next
                    Catch ex As Exception
                        ' no se actualiza la auditoria de las entidades
                        ' SiGIRo-Bug-0401-El proceso de Marcar para Resincronizar falla cuando hay errores en la Auditoria de encargantes
                    End Try
                End If
            Next

        Catch ex1 As Generic.Log.LogSavedException
            ' A LogSavedException was already logged, so it is rethrown unchanged to avoid a
            ' second log entry. Other exceptions are logged and replaced by a
            ' LogSavedException without their detail.
            Throw ex1

        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            eEstructuraDocumental = Nothing
            eEntidad = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Actualizamos peso de un documento
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador expediente</param>
    ''' <param name="iIdDocumento">Identificador numerico del documento</param>
    ''' <param name="iIdObjetoUnicoWorkflow">Identificador Workflow de la Entidad</param>
    ''' <param name="iPeso">Peso número del documento</param>
    ''' <remarks></remarks>
    Public Sub ActualizarDocumentoPeso(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdObjetoUnicoWorkflow As Integer, ByVal iPeso As Integer, ByVal oAuditValues() As Object)
        Dim dbCmdUpdate As IDbCommand
        Dim dbCmdInsert As IDbCommand

        Try
            dbCmdUpdate = dbCmdUpdateDocumentoPeso(iIdExpediente, iIdDocumento, iIdObjetoUnicoWorkflow, iPeso, oAuditValues)
            dbCmdInsert = dbCmdInsertDocumentoPeso(iIdExpediente, iIdDocumento, iIdObjetoUnicoWorkflow, iPeso, oAuditValues)

            ' The weight is updated first, and an insert is done only when no existing row was
            ' affected. Both commands are built beforehand even if the insert is never
            ' executed.
            If Database("DBCentral").ExecuteQuery(dbCmdUpdate) = 0 Then
                Database("DBCentral").ExecuteQuery(dbCmdInsert)
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Actualiza en el árbol de trabajo de cada entidad encargante a la que se le ha enviado uno o más documentos
    ''' </summary>
    ''' <param name="dSetGestionVisado">DataTable con los datos de los Tipos de Documento</param>
    ''' <param name="sUsuario">Identificador de la persona que realiza la acción (id_colegiado)</param>
    ''' <remarks></remarks>
    Public Sub ActualizaGestionVisado(ByVal dSetGestionVisado As DataSet, ByVal sUsuario As String)
        Dim dRowEstructuraDocumental As DataRow
        Dim iRow As Integer
        Dim bActualizaArbolEncargante As Boolean

        Dim dTableGestionVisado As DataTable

        Try
            dTableGestionVisado = dSetGestionVisado.Tables(0)

            With dTableGestionVisado
                If .Rows.Count > 0 Then
                    For iRow = 0 To .Rows.Count - 1
                        dRowEstructuraDocumental = .Rows(iRow)
                        'Asignamos o Actualizam los objetos correspondientes en el workflow si se ha asignado un visador
                        If Not dRowEstructuraDocumental("Id_Entidad_Visador") Is DBNull.Value Then
                            'Si ha cambiado el colegiado visador, reasignamos los objetos del WorkFlow
                            If Not (dRowEstructuraDocumental("Id_Entidad_Visador", DataRowVersion.Original) Is DBNull.Value) Then
                                If dRowEstructuraDocumental("Id_Entidad_Visador") <> dRowEstructuraDocumental("Id_Entidad_Visador", DataRowVersion.Original) Then
                                    ' Workflow objects move from the previous visador to the
                                    ' new one only when the id actually changed.
                                    ' Round-tripping Now through ToShortDateString drops the
                                    ' time, so 14:35 today becomes midnight today. That round
                                    ' trip depends on the current culture parsing its own
                                    ' short date format.
                                    ActualizaWorkflowEntidadVisadorObjeto(CInt(dRowEstructuraDocumental("Id_Entidad_Visador", DataRowVersion.Original)), CInt(dRowEstructuraDocumental("Id_Objeto_Unico_WorkFlow")), CInt(dRowEstructuraDocumental("Id_Entidad_Visador")), CDate(Now.ToShortDateString), Nothing, New Object() {sUsuario})
                                End If
                                'No había colegiado visador (lo acaban de poner) y se asignan nuevos objetos en el WorkFlow
                            ElseIf dRowEstructuraDocumental("Id_Entidad_Visador", DataRowVersion.Original) Is DBNull.Value Then
                                AsignaWorkflowTitularidadObjeto(Nothing, CInt(dRowEstructuraDocumental("Id_Entidad_Visador")), CInt(dRowEstructuraDocumental("Id_Objeto_Unico_WorkFlow")), CInt(dRowEstructuraDocumental("Id_Entidad_Visador")), CDate(Now.ToShortDateString), Nothing, New Object() {sUsuario})
                            End If
                            bActualizaArbolEncargante = False
                        End If
                        ' The field change is recorded only when the ActivarTraza setting
                        ' equals 1.
                        If System.Configuration.ConfigurationSettings.AppSettings.Get("ActivarTraza") = 1 Then
                            ' The En_Revision change is recorded when the value differs from
                            ' the original, or when it was null before and is now set.
                            If Not dRowEstructuraDocumental("En_Revision", DataRowVersion.Original) Is DBNull.Value Then
                                If dRowEstructuraDocumental("En_Revision") <> dRowEstructuraDocumental("En_Revision", DataRowVersion.Original) Then
                                    UpdateValorCampoEnDocumento(dRowEstructuraDocumental("Id_Expediente"), dRowEstructuraDocumental("Id_Documento"), "En_Revision", dRowEstructuraDocumental("En_revision"), sUsuario)
                                End If
                            Else
                                If Not dRowEstructuraDocumental("En_Revision") Is DBNull.Value Then
                                    UpdateValorCampoEnDocumento(dRowEstructuraDocumental("Id_Expediente"), dRowEstructuraDocumental("Id_Documento"), "En_Revision", dRowEstructuraDocumental("En_revision"), sUsuario)
                                End If
                            End If
                        End If
                    Next
                End If
            End With

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
    ''' <summary>
    '''Regenera un certificado firmado con la nueva plantilla de Auditoria de CVE
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador numérico del expediente</param>
    ''' <param name="iIdDocumento">Identificador numérico del documento</param>
    ''' <param name="iIdSello">Identificador numérico del sello del certificado</param>
    ''' <param name="sMotivoVisado">Motivo del visado del certificado</param>
    ''' <param name="oAuditValues">Valores de auditoria</param>
    ''' <remarks> 
    ''' </remarks>
    Public Sub ReGenerarCertificado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdSello As Integer, ByVal sMotivoVisado As String, ByVal oAuditValues() As Object)

        Dim eEstructuraDocumental As New EstructuraDocumental
        Dim eExpediente As New Expediente
        Dim iIdCarpeta As Integer
        Dim oUltimaEntrega() As Object
        Dim sCodCol As String
        Dim iNumEntrega As Integer
        Dim dsArchivos As DataSet
        Dim dbConn As IDbConnection
        Dim dbTrans As IDbTransaction
        Dim iIdNodoPadreArchivo As Integer
        Dim sIndice As String
        Dim iIdTipoCarpetaDocumento As Integer
        Dim sCodExp As String
        Dim iIdTituloDocumento As Integer
        Dim iTipoCertificado As Integer
        Dim dFechaEntrada As Date
        Dim dFechaVisado As Date
        Dim iIdArchivo As Integer
        Dim iIdArchivoPadre As Integer
        Dim iIdEstructura As Integer
        Dim bSellar As Boolean
        Dim sCodigoCertificadoFinalObra As String
        Dim sFechaCodigoCertificadoFinalObra As String
        Dim bTransaccionConfirmada As Boolean

        Try
            ' Tipo de carpeta
            ' Se convierte a ID
            iIdTipoCarpetaDocumento = CInt(System.Configuration.ConfigurationSettings.AppSettings.Get("IdDocumentacionDeCarpetaDeIndice"))

            ' Buscamos la última entrega del documento
            eEstructuraDocumental.BuscarUltimaEntrega(iIdExpediente, iIdDocumento, oUltimaEntrega)
            ' Index 0 of the last delivery holds an object read through a late-bound .value,
            ' and index 1 holds the collegiate code.
            sCodCol = CStr(oUltimaEntrega(1))
            iNumEntrega = CInt(oUltimaEntrega(0).value)

            Try
                ' Obtener fechas
                dFechaVisado = ComprobarVisado(iIdExpediente, iIdDocumento).Rows(0)("fecha_visado")
                ' Any failure reading the dates, including an empty result, sets both to
                ' Date.MinValue. Regeneration is then skipped without an error.
                dFechaEntrada = ComprobarVisado(iIdExpediente, iIdDocumento).Rows(0)("fecha_entrada")
            Catch ex As Exception
                dFechaVisado = Date.MinValue
                dFechaEntrada = Date.MinValue
            End Try

            ' Si no hay fecha de visado se cancela
            If Not dFechaVisado.Equals(Date.MinValue) Then

                ' Movemos el expediente a la copia actual
                eEstructuraDocumental.MoverExpedienteaAlmacenActual(iIdExpediente)

                ' Comenzamos la transacción
                dbTrans = Database("DBCentral").OpenTransaction
                dbConn = dbTrans.Connection

                ' Obtener nombre índice y ver
                sIndice = eEstructuraDocumental.DameNombreIndice(iIdExpediente, iIdDocumento)

                ' Obtenemos Identificador carpeta
                iIdNodoPadreArchivo = eEstructuraDocumental.BuscarIdDeTipoCarpetaEnEstructuraPadre(dbTrans, iNumEntrega, iIdTipoCarpetaDocumento)

                ' Buscamos el archivo PDFIndice
                iIdEstructura = eEstructuraDocumental.BuscarIdEstructuraDeNombreArchivoEnEstructuraPadre(dbTrans, iIdNodoPadreArchivo, sIndice)

                If iIdEstructura = 0 Then
                    iIdEstructura = eEstructuraDocumental.BuscarIdEstructuraDeNombreArchivoEnEstructuraPadre(dbTrans, iIdNodoPadreArchivo, eEstructuraDocumental.DameNombreIndice(iIdExpediente, iIdDocumento))
                End If

                ' The file currently attached to the located index structure is the one
                ' cancelled below and replaced by the new index file.
                iIdArchivoPadre = Database("DBCentral").GetScalarFromQuery(ConsultasEstructuras.dbCmdSelectArchivoDeEstructura(iIdEstructura))
                ' Creamos el CVE, certificado firmado y marcamos los CVE de los ancestros como anulados.
                ''''''''''''''''''''''''
                ' Crear el PDF indice  '
                '''''''''''''''''''''''''
                iIdArchivo = eEstructuraDocumental.CrearPDFIndiceDocumento(dbTrans, iIdExpediente, iIdDocumento, 2, iNumEntrega, sCodCol, 0, iIdSello, dFechaVisado, oAuditValues)
                ' The new CVE is generated and the previous file is cancelled only when an
                ' index file was created. The cancellation records the new file id as its
                ' replacement.
                If iIdArchivo > 0 Then
                    '''''''''''''''''''''''
                    ' Generación del CVE  '
                    '''''''''''''''''''''''
                    ' Insertamos el CVE
                    GenerarYPersistirCveArchivo(dbTrans, iIdArchivo, oAuditValues)
                    ''''''''''''''''''
                    ' Anulación de CVE '
                    ''''''''''''''''''
                    ' Actualizamos en la BD el estado del archivo en 'anulado'
                    AnularArchivoCVE(dbTrans, iIdArchivoPadre, "Archivo anulado y sustituído", TiposAnulacionArchivoCVE.AnuladoSensometido, iIdArchivo, "", Date.MinValue, oAuditValues)
                End If

                ' Obtenemos la estructura del documento a visar
                dsArchivos = eEstructuraDocumental.DameEstructuraAVisar(dbTrans, iIdExpediente, iIdDocumento, iIdNodoPadreArchivo)
                ' With expediente code "E-100" and document 7, this gives "E-100,7".
                sCodExp = ObtenerCodigoExpediente(iIdExpediente) & "," & iIdDocumento.ToString
                iIdTituloDocumento = iDameIdTituloDocumento(dbTrans, iIdExpediente, iIdDocumento)
                ' The commit happens before any file work. Protection, signing and the two
                ' date updates below run after it, so a failure there leaves the new index PDF
                ' and its CVE committed. AnularArchivoCVE runs in dbTrans above.
                dbTrans.Commit()
                bTransaccionConfirmada = True

                ' Si el dataset está relleno
                If Not dsArchivos.Tables("Archivos") Is Nothing AndAlso dsArchivos.Tables("Archivos").Rows.Count > 0 Then
                    'Se incluye información dinámica de protección documental para las PDFs
                    AnexarProteccionEstructura(dsArchivos, sCodExp)
                    'Almacenamos el contenido de la PDFs en el almacén temporal
                    GuardarProteccionEstructura(Nothing, dsArchivos, oAuditValues)
                    'Se incluye información dinámica en las PDFs
                    AnexarCVEyProteccionEstructura(Nothing, dsArchivos, False)

                    ' Inicializar variables
                    sCodigoCertificadoFinalObra = ""
                    ' This default is later converted with CDate for FirmarPDFs, so it must
                    ' stay parseable in the server culture.
                    sFechaCodigoCertificadoFinalObra = "01/01/1900"

                    ' Si es un Certificado de Final de Obra se comprueba si requiere la firma del coordinador de obra o si el expediente es dinámico
                    If Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra(iIdTituloDocumento) Then
                        Dim aRes() As Object
                        aRes = DameParametrosParaSelladoCfo(iIdExpediente, iIdDocumento)
                        bSellar = CBool(aRes(0))
                        sCodigoCertificadoFinalObra = CStr(aRes(1))
                        sFechaCodigoCertificadoFinalObra = CStr(aRes(2))
                    End If
                    'Utilizamos una serie de propiedades para parametrizar el proceso de firma de pdfs
                    'por configuracion y por nueva instancia de clase.
                    FirmarPDFs(Nothing, dsArchivos, sCodExp, dFechaVisado, eEstructuraDocumental.DameRutaBaseEstructuraDocumental, iIdTituloDocumento, dFechaEntrada, iIdExpediente, iIdDocumento, bSellar, sCodigoCertificadoFinalObra, CDate(sFechaCodigoCertificadoFinalObra))
                    'Copiamos los archivos de certificado firmado redfirma en backup actualizando al vez fechas de modificacion
                    'tanto en archivos como en estructura documental
                    Database("DBCentral").ExecuteQuery(ConsultasEstructuras.dbCmdUpdateUltimaModificacionFechaArchivosDeCertificado(iIdExpediente, iIdDocumento, sIndice, Now))
                    Database("DBCentral").ExecuteQuery(ConsultasEstructuras.dbCmdUpdateUltimaModificacionFechaEstructuraDocumentalDeCertificado(iIdExpediente, iIdDocumento, sIndice, Now))

                End If
            End If

        Catch ex1 As Generic.Log.LogSavedException
            If Not dbTrans Is Nothing AndAlso Not bTransaccionConfirmada Then dbTrans.Rollback()
            Throw ex1
        Catch ex As Exception
            ' Exceptions other than LogSavedException are logged here and not rethrown, so the
            ' method returns normally after a failed regeneration.
            If Not dbTrans Is Nothing AndAlso Not bTransaccionConfirmada Then dbTrans.Rollback()
            SaveErrorInLogFile(ex)
        Finally
            If Not dbTrans Is Nothing Then
                Database("DBCentral").CloseTransaction(dbTrans)
                Database("DBCentral").CloseConnection(dbConn)
            End If
            eEstructuraDocumental = Nothing
            eExpediente = Nothing
        End Try

    End Sub
    ''' <summary>
    '''Regenera un certificado firmado con la antigua plantilla de Auditoria de CVE
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador numérico del expediente</param>
    ''' <param name="iIdDocumento">Identificador numérico del documento</param>
    ''' <param name="iIdSello">Identificador numérico del sello del certificado</param>
    ''' <param name="sMotivoVisado">Motivo del visado del certificado</param>
    ''' <param name="oAuditValues">Valores de auditoria</param>
    ''' <remarks> 
    ''' </remarks>
    Public Sub ReGenerarCertificadoAntiguo(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdSello As Integer, ByVal sMotivoVisado As String, ByVal oAuditValues() As Object)
        ' No se usa más esta funcionalidad ya que está implementada la nueva plantilla de auditoría CVE
        ' Se deja en el código para no tocar los programas de regeneración ni la librería de prueba.
    End Sub
    Public Function SellarTest(ByVal sExpediente As String, ByVal sIdDocumento As String, ByVal dtFechaVisado As Date, ByVal bBackground As Boolean, ByVal irotation As Integer, ByVal bNuevoFirmador As Boolean, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bProteger As Boolean) As Integer
        Dim sRutaBase As String

        Try

            sRutaBase = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RemoteDocTestSelladorPath")
            'Aviso si no existe ni el directorio de Documentación ni el de expediente
            If EstaDentroDeRutaBase(sRutaBase, sRutaBase & "\" & sExpediente) AndAlso EstaDentroDeRutaBase(sRutaBase & "\" & sExpediente, sRutaBase & "\" & sExpediente & "\" & sIdDocumento) AndAlso Directory.Exists(sRutaBase & "\" & sExpediente & "\" & sIdDocumento) Then
                ' The document test folder is passed, and SellarPDFsTest copies from that
                ' folder.
                SellarPDFsTest(sRutaBase & "\" & sExpediente & "\" & sIdDocumento, sExpediente, sIdDocumento, dtFechaVisado, bBackground, irotation, bNuevoFirmador, bEstampar, bFirmar, bProteger)
                SellarTest = 1
                If sExpediente <> "" Then
                    ' After sealing, the whole expediente folder under the test path is
                    ' deleted. The empty-name check keeps the base test folder itself from
                    ' being removed.
                    IOUtils.DeleteDirectories(sRutaBase & "\" & sExpediente)
                End If
            Else
                ' 1 means the files were sealed and 2 means the folder is missing or outside
                ' the base. Errors other than LogSavedException are logged and leave the
                ' default 0.
                SellarTest = 2
            End If

        Catch ex1 As Generic.Log.LogSavedException
            Throw ex1
        Catch ex As Exception
            SaveErrorInLogFile(ex)
        End Try

    End Function
    Public Function CopiarDocUltimaEntregaBackupToSelladorTest(ByVal sExpediente As String, ByVal sIdDocumento As String) As String
        Dim eEstDocumental As EstructuraDocumental
        Dim eExpediente As Expediente
        Dim sRutaBase As String
        Dim sRutaStruct As String
        Dim sCodCol As String
        Dim sIdEntrega As String
        Dim oUltimaEntrega() As Object
        Dim iIdExpediente As Integer
        Dim sDirOrigen As String

        Try
            eEstDocumental = New EstructuraDocumental
            eExpediente = New Expediente

            'Buscamos la última entrega del documento
            iIdExpediente = eExpediente.GetIdExpedienteCodigo(sExpediente)
            eEstDocumental.BuscarUltimaEntrega(iIdExpediente, CInt(sIdDocumento), oUltimaEntrega)
            sCodCol = CStr(oUltimaEntrega(1))
            sIdEntrega = CStr(oUltimaEntrega(0).value)

            'Movemos el expediente
            sRutaBase = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RemoteDocTestSelladorPath")
            sRutaStruct = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RemoteDocStructPathBackupUltimaEntrega")

            'Aviso si no existe el directorio de Documentación
            If Not Directory.Exists(sRutaStruct & "\" & sExpediente & "\" & sIdDocumento) Then
                ' "NoExiste" is returned when the document folder is missing from the backup.
                ' On a successful copy the relative folder is returned, and on a logged error
                ' Nothing is returned.
                CopiarDocUltimaEntregaBackupToSelladorTest = "NoExiste"
            Else
                sDirOrigen = sExpediente & "\" & sIdDocumento & "\" & sCodCol
                ' Copying requires a non-empty base path and collegiate code. It also requires
                ' the relative folder to stay inside both the backup and test roots. When
                ' these checks fail, the function returns Nothing.
                If sRutaBase <> "" And sDirOrigen.Trim <> "" And sCodCol.Trim <> "" AndAlso EstaDentroDeRutaBase(sRutaStruct, sRutaStruct & "\" & sDirOrigen) AndAlso EstaDentroDeRutaBase(sRutaBase, sRutaBase & "\" & sDirOrigen) Then
                    IOUtils.CopyDirectories(sRutaStruct & "\" & sDirOrigen, sRutaBase & "\" & sDirOrigen)
                    CopiarDocUltimaEntregaBackupToSelladorTest = sDirOrigen
                End If
            End If

        Catch ex1 As Generic.Log.LogSavedException
            Throw ex1
        Catch ex As Exception
            SaveErrorInLogFile(ex)
        Finally
            eEstDocumental = Nothing
            eExpediente = Nothing
        End Try

    End Function
    Public Function CopiarDocUltimaEntregaSelladorResultadosToFirma(ByVal sExpediente As String, ByVal sIdDocumento As String) As String
        Dim eEstDocumental As EstructuraDocumental
        Dim eExpediente As Expediente
        Dim sRutaBase As String
        Dim sRutaFirma As String
        Dim sCodCol As String
        Dim sIdEntrega As String
        Dim oUltimaEntrega() As Object
        Dim iIdExpediente As Integer
        Dim sDirOrigen As String

        Try
            eEstDocumental = New EstructuraDocumental
            eExpediente = New Expediente

            'Buscamos la última entrega del documento
            iIdExpediente = eExpediente.GetIdExpedienteCodigo(sExpediente)
            eEstDocumental.BuscarUltimaEntrega(iIdExpediente, CInt(sIdDocumento), oUltimaEntrega)
            sCodCol = CStr(oUltimaEntrega(1))
            sIdEntrega = CStr(oUltimaEntrega(0).value)

            'Movemos el expediente
            sRutaBase = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RemoteDocResultadosSelladorPath")
            sRutaFirma = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RutaInFirmaTortafen") & "\53756"

            'Aviso si no existe el directorio de Documentación
            If Not Directory.Exists(sRutaBase & "\" & sExpediente & "\" & sIdDocumento) Then
                ' "NoExiste" is returned when the document folder is missing from the sealer
                ' results. On a successful copy the relative folder is returned, and on a
                ' logged error Nothing is returned.
                CopiarDocUltimaEntregaSelladorResultadosToFirma = "NoExiste"
            Else
                sDirOrigen = sExpediente & "\" & sIdDocumento & "\" & sCodCol
                ' Both the source under the results root and the target under the signing
                ' folder must stay inside their roots before anything is copied.
                If sRutaBase <> "" And sDirOrigen.Trim <> "" And sCodCol.Trim <> "" AndAlso EstaDentroDeRutaBase(sRutaBase, sRutaBase & "\" & sDirOrigen) AndAlso EstaDentroDeRutaBase(sRutaFirma, sRutaFirma & "\" & sDirOrigen) Then
                    IOUtils.CopyDirectories(sRutaBase & "\" & sDirOrigen, sRutaFirma & "\" & sDirOrigen)
                    CopiarDocUltimaEntregaSelladorResultadosToFirma = sDirOrigen
                End If
            End If

        Catch ex1 As Generic.Log.LogSavedException
            Throw ex1
        Catch ex As Exception
            SaveErrorInLogFile(ex)
        Finally
            eEstDocumental = Nothing
            eExpediente = Nothing
        End Try

    End Function
    Private Sub SellarPDFsTest(ByVal sRuta As String, ByVal sExp As String, ByVal sDoc As String, ByVal dtFechaVisado As Date, ByVal bBackground As Boolean, ByVal irotation As Integer, ByVal bNuevoFirmador As Boolean, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bProteger As Boolean)
        Dim sFichero As String
        Dim oArrayPaths As New ArrayList
        Dim sCod As String
        Dim oEstDocumental As New EstructuraDocumental
        Dim sFile As String
        Dim sFileSellado As String
        Dim sRutaCrypto As String

        Try
            'Variables 
            sCod = sExp & "," & sDoc 'Código
            sFileSellado = sRuta.ToLower.Replace("test", "resultados")

            'Obtnemos la ruta dónde hay que leer los archivos.
            Dim strdirbase As String = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RemoteDocTestSelladorPath")
            Dim strdirfbase As String = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RemoteDocResultadosSelladorPath")

            If Directory.Exists(sRuta) Then
                ' sRuta comes from the same configuration key as strdirbase, so this maps the
                ' test folder onto the results folder. The lowercase replacement above is used
                ' only when sRuta does not exist.
                sFileSellado = sRuta.Replace(strdirbase, strdirfbase)
                'Creamos el directorio dónde tendremos que copiar.
                If Not Directory.Exists(sFileSellado) Then
                    Directory.CreateDirectory(sFileSellado)
                End If
                'copiamos la estructura del documento.
                IOUtils.CopyDirectories(sRuta, sFileSellado)
                ' PDFs in the results folder and its subfolders are collected or signed.
                For Each sFile In Directory.GetFiles(sFileSellado, "*", SearchOption.AllDirectories)
                    If IOUtils.GetFileExtension(sFile).ToLower = ".pdf" Then
                        If File.Exists(sFile) Then
                            oArrayPaths.Add(sFile)
                            ' Without the new signer, the path is only collected and nothing
                            ' is signed.
                            If Not bNuevoFirmador Then
                            Else 'Añadido para nuevo firmador libre
                                ' Signing works on the copies in the results folder, so the
                                ' files in the test folder are left as they were.
                                FirmarArchivo(sFile, sCod, dtFechaVisado, bEstampar, bFirmar, bBackground, 1, bProteger)
                            End If
                        Else
                            Throw New Generic.ServiceComponents.BusinessException("Error en " & sFile)
                        End If
                    End If
                Next
            End If

        Catch exbl As Generic.ServiceComponents.BusinessException
            ' A BusinessException is logged and rethrown as the same exception rather than
            ' wrapped in LogSavedException, so the caller still receives its message.
            Dim ex1 As Exception = exbl
            SaveErrorInLogFile(ex1)
            exbl = ex1
            Throw exbl
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oEstDocumental = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Path.GetFullPath resolves ".." segments, so "C:\t\a\..\..\x" becomes "C:\x" and is
    ''' rejected for base "C:\t". The trailing backslash on the base stops "C:\t2\x" from
    ''' passing as inside "C:\t". Requiring a strictly longer path rejects the base folder
    ''' itself and empty components. The comparison ignores case, as Windows paths do. Invalid
    ''' path characters make GetFullPath throw, and callers log that.
    ''' </summary>
    Private Function EstaDentroDeRutaBase(ByVal sRutaBase As String, ByVal sRuta As String) As Boolean
        Dim sBase As String = Path.GetFullPath(sRutaBase & "\")
        Dim sCompleta As String = Path.GetFullPath(sRuta)
        Return sCompleta.Length > sBase.Length AndAlso sCompleta.StartsWith(sBase, StringComparison.OrdinalIgnoreCase)
    End Function
    ''' <summary>
    ''' DameValorCampoEnDocumento Devuelve el valor de un campo de un determinado en documento reemplazando sus parámetros en el caso de que el valor sea nulo.
    ''' </summary>
    ''' <param name="dbtrans">Transacción a la que se liga la conecxión</param>
    ''' <param name="iidExpediente">Identificador del expediente</param>
    ''' <param name="iIdDocumento">Identificador del documento</param>
    ''' <param name="sCampo">Campo del que se coge el valor</param>
    ''' <returns>Devuelve el valor del campo de cualquier tipo</returns>
    ''' <remarks></remarks>
    Public Function DameValorCampoEnDocumento(ByVal dbtrans As IDbTransaction, ByVal iidExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sCampo As String) As Object
        Dim dbCmd As IDbCommand
        Dim ds As New DataSet

        Try
            'Preparamos parámetros
            dbCmd = dbCmdSelectCampoTablaDocumento(iidExpediente, iIdDocumento, sCampo)
            ' Binding the command to the transaction lets the read see uncommitted changes
            ' made within it. Nothing runs the query without a transaction.
            dbCmd.Transaction = dbtrans
            Return Database("DBCentral").GetScalarFromQuery(dbCmd)

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' DameValorCampoEnDocumento Devuelve el valor de un campo de un determinado en documento reemplazando sus parámetros en el caso de que el valor sea nulo.
    ''' </summary>
    ''' <param name="iidExpediente">Identificador del expediente</param>
    ''' <param name="iIdDocumento">Identificador del documento</param>
    ''' <param name="sCampo">Campo del que se coge el valor</param>
    ''' <returns>Devuelve el valor del campo de cualquier tipo</returns>
    ''' <remarks></remarks>
    Public Function DameValorCampoEnDocumento(ByVal iidExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sCampo As String) As Object
        Try
            ' Passing Nothing makes the shared overload run the query without a transaction.
            Return DameValorCampoEnDocumento(Nothing, iidExpediente, iIdDocumento, sCampo)

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function


End Class
