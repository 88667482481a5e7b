' Seals a document-structure file and manages the files, folders and zip archives around it, all
' through the "DBCentral" database and the base path from DameRutaBaseEstructuraDocumental.
' SellarArchivo is the main path. It reads the file and its sibling files through GetArchivo,
' narrows them with FiltradoArchivosSegunModalidadSellado, copies the backed-up original into a
' results folder, has the stamping web service sign it there, and copies the signed file into the
' catalogue. Other methods record OCSP responses and link them to files, and move a structure
' under a new parent inside a transaction they may or may not own. They also delete delivery
' folders on disk. GeneraZipConsorcio builds a zip that GetBytesZipConsorcio then reads back as
' bytes.
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports System.Data.SqlClient
Imports Generic.ServiceComponents
Imports Generic.Databases
Imports Generic.WorkFlow
Imports Generic.Log
Imports Generic.Log.Server
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports System.Configuration
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.VisadoElectronico
Imports System.Text
Imports System.IO

Partial Public Class EstructuraDocumental
    Inherits MarshalByRefObject
#Region "Comprobaciones OCSP Validan Expediente"

    ''' <summary>
    ''' Draws the new row's id from database sequence 82 before inserting, so the id returned is the
    ''' key of the stored response and can be handed to ActualizarObjetoOCSPArchivo.
    ''' </summary>
    Public Function InsertarComprobacionOCSP(ByVal sNumeroSerie As String, ByVal RespuestaOCSP As Byte(), ByVal iIdEntidad As Integer, ByVal sNif As String, ByVal sUsuario As String) As Integer
        Try
            Dim iIdObjetoOCSP As Integer = Database.Item("DBCentral").Sequences.GetNextSequence(82)
            Dim oDbCmd As IDbCommand = Consultas.dbCmdInsertComprobacionOCSP(iIdObjetoOCSP, sNumeroSerie, RespuestaOCSP, iIdEntidad, sNif, New Object() {sUsuario})
            Database.Item("DBCentral").ExecuteQuery(oDbCmd)
            Return iIdObjetoOCSP
        Catch ex As LogSavedException
            ' A LogSavedException means the error has already been logged, so it is rethrown
            ' untouched; any other exception is logged once and replaced by a LogSavedException.
            ' Every method here follows the same pattern.
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
#End Region

    ''' <summary>
    ''' This overload links one file to one stored OCSP object by their ids.
    ''' </summary>
    Public Function ActualizarObjetoOCSPArchivo(ByVal iIdArchivo As Integer, ByVal iIdObjetoUnicoOCSP As Integer, ByVal sUsuario As String) As Object
        Try
            Dim oDbCmd As IDbCommand = Consultas.dbCmdUpdateObjetoOCSPArchivo(iIdArchivo, iIdObjetoUnicoOCSP, New Object() {sUsuario})
            Database.Item("DBCentral").ExecuteQuery(oDbCmd)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' This overload takes several file ids packed into one string and hands that string unchanged
    ''' to the query builder, so its format is whatever dbCmdUpdateObjetoOCSPArchivo expects.
    ''' </summary>
    Public Function ActualizarObjetoOCSPArchivo(ByVal sIdsArchivos As String, ByVal sUsuario As String) As Object
        Try
            Dim oDbCmd As IDbCommand = Consultas.dbCmdUpdateObjetoOCSPArchivo(sIdsArchivos, New Object() {sUsuario})
            Database.Item("DBCentral").ExecuteQuery(oDbCmd)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Deja en la estructura documental del almacen un archivo firmado con sello
    ''' </summary>
    ''' <param name="iIdArchivo">Identificador del archivo</param>
    ''' <param name="bBackground"> Si true, se envia el documento para un servicio asíncrono
    ''' en el que la firma se realiza sin bloquear la transacción de tramitación</param>
    Public Sub SellarArchivo(ByVal iIdArchivo As Integer, ByVal bBackground As Boolean)
        Dim oDoc As New Documento
        Try

            Dim oDsArchivos As New DataSet
            ' Tables(0) of this DataSet is the file-info table from GetArchivo. The sibling list
            ' is added to the same DataSet as "ArchivoDeEstructura", and both tables are read
            ' further down.
            oDsArchivos = GetArchivo(iIdArchivo)

            ' The first query, by file id, returns the expediente, parent structure, title and
            ' document of the file.
            Dim oCmd As System.Data.IDbCommand = ConsultasEstructuras.dbCmdSelectArchivosDeEstructuras(iIdArchivo)
            Database.Item("DBCentral").GetDataSetFromQuery(oCmd, oDsArchivos, "ArchivoDeEstructura")

            Dim iIdExpediente As Integer
            Dim iIdDocumento As Integer

            ' If no row comes back, iIdExpediente and iIdDocumento stay 0 and the single-file
            ' table is kept as it is.
            If (oDsArchivos.Tables("ArchivoDeEstructura").Rows.Count > 0) Then

                iIdExpediente = oDsArchivos.Tables("ArchivoDeEstructura").Rows(0).Item("id_expediente")
                Dim iIdEstructura As Integer = oDsArchivos.Tables("ArchivoDeEstructura").Rows(0).Item("id_estructura_padre")
                Dim sTitulo As String = oDsArchivos.Tables("ArchivoDeEstructura").Rows(0).Item("titulo")

                iIdDocumento = oDsArchivos.Tables("ArchivoDeEstructura").Rows(0).Item("id_documento")

                ' The table is dropped and reloaded under the same name with every file of that
                ' title under the parent structure, so the filter below sees all versions.
                oDsArchivos.Tables.Remove("ArchivoDeEstructura")

                oCmd = ConsultasEstructuras.dbCmdSelectArchivosDeEstructuraPadre(iIdEstructura, sTitulo)

                Database.Item("DBCentral").GetDataSetFromQuery(oCmd, oDsArchivos, "ArchivoDeEstructura")

            End If


            MoverExpedienteaAlmacenActual(iIdExpediente)

            ' The table is passed ByRef and filtered in place, so the row check below sees only
            ' the rows that survived.
            FiltradoArchivosSegunModalidadSellado(oDsArchivos.Tables("ArchivoDeEstructura"), iIdExpediente, iIdDocumento)

            ' Sealing goes ahead only when the file-info row exists and at least one file remains
            ' after filtering. Otherwise the method ends without doing anything and without
            ' raising an error.
            If Not oDsArchivos Is Nothing Then
                If oDsArchivos.Tables.Count > 0 Then
                    If oDsArchivos.Tables(0).Rows.Count > 0 Then
                        If oDsArchivos.Tables("ArchivoDeEstructura").Rows.Count > 0 Then

                            ' Three roots share the same relative "Ruta": the last-delivery backup
                            ' is the source, the sealer results folder is the working copy, and
                            ' the structure base is the destination.
                            Dim sPathBackupUltimaEntrega As String = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RemoteDocStructPathBackupUltimaEntrega")
                            Dim sPath As String = DameRutaBaseEstructuraDocumental()
                            Dim sPathSello As String = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RemoteDocResultadosSelladorPath")

                            With oDsArchivos.Tables(0).Rows(0)
                                Dim sRutaOriginal As String = Path.Combine(sPathBackupUltimaEntrega, .Item("Ruta"))

                                ' If the backed-up original is missing, nothing is sealed and no
                                ' error is raised.
                                If File.Exists(sRutaOriginal) Then
                                    Dim sRutaAGuardar As String = Path.Combine(sPathSello, .Item("Ruta"))

                                    'if the directory doesn´t exist yet.
                                    Dim info = New IO.FileInfo(sRutaAGuardar)
                                    ' File.Copy does not create missing folders, so the target's
                                    ' parent directory is created first.
                                    Dim dirPath As String = info.DirectoryName
                                    If Not Directory.Exists(dirPath) Then
                                        Directory.CreateDirectory(dirPath)
                                    End If

                                    File.Copy(sRutaOriginal, sRutaAGuardar, True)

                                    ' With evaluated the row once, so replacing the DataSet here
                                    ' does not change what .Item reads inside the block.
                                    oDsArchivos = New DataSet
                                    Dim iModoFirma As Integer
                                    Dim bActivarTimeStamping As Boolean

                                    Dim iFechaEntradaNuevoCalculoComplejidad As Date
                                    ' The configured cut-over date selects how the signing mode is
                                    ' chosen. For example, if the setting is later than Now,
                                    ' Compare returns a negative value and the older document-type
                                    ' rule applies.
                                    iFechaEntradaNuevoCalculoComplejidad = ConfigurationSettings.AppSettings.Get("FechaEntradaNuevoCalculoComplejidad")
                                    Dim iComparacion As Integer = System.DateTime.Compare(Now, iFechaEntradaNuevoCalculoComplejidad)

                                    'Si la fecha de sistema es menor que la entrada del número de intervención y documento
                                    If iComparacion < 0 Then
                                        oCmd = Consultas.dbCmdSelectTipoDocumentosTitulos(.Item("Id_Tipo_Documento_Titulo"))
                                        Database.Item("DBCentral").GetDataSetFromQuery(oCmd, oDsArchivos, "Tipo_Documento")

                                        ' A Custodia flag of 1 selects mode 12; any other value
                                        ' selects mode 1.
                                        If oDsArchivos.Tables("Tipo_Documento").Rows(0).Item("Custodia") = 1 Then
                                            iModoFirma = 12
                                        Else
                                            iModoFirma = 1
                                        End If
                                    Else
                                        ' From the cut-over date on, mode 12 is chosen only when
                                        ' the document's id_visado_tramite equals
                                        ' tiposTramite.Conjunto; any other value selects mode 1.
                                        If oDoc.DameValorCampoEnDocumento(Nothing, .Item("Id_Expediente"), .Item("Id_Documento"), "id_visado_tramite") = tiposTramite.Conjunto Then

                                            iModoFirma = 12
                                        Else
                                            iModoFirma = 1
                                        End If
                                    End If

                                    Dim oWSSello As New TortafenWSEstampadorSelloNuevo.Service

                                    Try
                                        ' If the setting cannot be converted to a Boolean,
                                        ' timestamping stays on. The value is sent negated to the
                                        ' service.
                                        bActivarTimeStamping = ConfigurationSettings.AppSettings.Get("ActivarTimeStamping")
                                    Catch ex As Exception
                                        bActivarTimeStamping = True
                                    End Try

                                    'Gestión de posible firma del certificado final de obra
                                    Dim bEsDocumentoCfo As Boolean
                                    Dim sNif As String = ""
                                    ' These defaults are what the service receives when the
                                    ' document type is not a final-works certificate.
                                    Dim sFechaTitulacion As String = "01/01/1900"
                                    'Compruebo si es un documento que ha cambiado de tipo de documento y tengo que firmar
                                    If Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra(.Item("Id_Tipo_Documento_Titulo")) Then
                                        'Obtengo los parametros
                                        Dim aParamSellCFO() As Object
                                        ' The returned array carries the flag at index 0, the NIF
                                        ' at index 1 and the qualification date at index 2.
                                        aParamSellCFO = oDoc.DameParametrosParaSelladoCfo(.Item("Id_Expediente"), .Item("Id_Documento"))
                                        bEsDocumentoCfo = aParamSellCFO(0)
                                        sNif = aParamSellCFO(1)
                                        sFechaTitulacion = aParamSellCFO(2)
                                    End If

                                    bEsDocumentoCfo = False

                                    ' The reference string joins the expediente code and the
                                    ' document id with a comma; for example, code "A-1" and
                                    ' document 4 give "A-1,4". bBackground is passed straight
                                    ' through to the service.
                                    If oWSSello.FirmarArchivoSello(sRutaAGuardar, .Item("Proteccion"),
                                                          .Item("Expediente_Codigo") & "," & .Item("Id_Documento"),
                                                          .Item("Fecha_Visado"), True, True, bBackground, Not bActivarTimeStamping, True, iModoFirma,
                                                          .Item("CVE"), .Item("Fecha_CVE"), bEsDocumentoCfo, sNif, sFechaTitulacion) Then

                                        ' Only on a True result is the signed file copied into the
                                        ' catalogue and the working copy deleted. On False, the
                                        ' copy in the results folder stays where it is.
                                        Dim sPath_Destino As String = Path.Combine(sPath, .Item("Ruta"))

                                        'Copio el firmado al catalogo
                                        File.Copy(sRutaAGuardar, sPath_Destino, True)

                                        'Borro el archivo temporal
                                        File.Delete(sRutaAGuardar)

                                    End If
                                End If
                            End With
                        End If

                    End If
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' The Documento instance is released whether sealing succeeded or not.
            oDoc = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Rows are deleted from the caller's table, and AcceptChanges then removes them for good, so
    ''' the caller sees the reduced set.
    ''' </summary>
    Public Sub FiltradoArchivosSegunModalidadSellado(ByRef dTableArchivos As DataTable, iIdExpediente As Integer, iIdDocumento As Integer)
        Dim estructura As New EstructuraDocumental
        Dim dsFirmas As DataSet
        Dim IdEntidad As Integer

        Dim dsInfoColegiados As New DataSet
        Dim oDoc As New Documento
        Dim i As Integer

        Dim tipoGrupoObra As tiposGrupostematicos
        Try

            ' When the document's work-group type is not above zero, the table is returned
            ' untouched.
            tipoGrupoObra = oDoc.DameValorCampoEnDocumento(iIdExpediente, iIdDocumento, "id_tipo_grupo_obra")

            If tipoGrupoObra > 0 Then
                dsInfoColegiados = oDoc.DameColegiadosDeDocumento(Nothing, iIdExpediente, iIdDocumento, True)
                ' Only the first top-level (id_documentacion_padre = -1) certificate.pdf row with
                ' modality 0 is raised to modality 1, so it survives the next filter.
                Dim dr As DataRow() = dTableArchivos.Select("modalidad_sellado=0 and id_documentacion_padre=-1 and ruta like '%\certificado.pdf'")
                If dr.GetLength(0) > 0 Then
                    dr(0).Item("modalidad_sellado") = 1
                End If

                'Primer filtro, nos quedamos con los archivos que han de sellarse con alguna modalidad
                dr = dTableArchivos.Select("modalidad_sellado=0")
                For i = 0 To dr.GetLength(0) - 1
                    dr(i).Delete()
                Next
                dTableArchivos.AcceptChanges()

                Dim dTableArchivosAEliminar As DataTable

                ' The loop walks a copy, because deleting rows of the table being enumerated would
                ' break the For Each.
                dTableArchivosAEliminar = dTableArchivos.Copy
                For Each drArchivo As DataRow In dTableArchivosAEliminar.Rows
                    ' A collegiate-signature file is kept only if at least one of its signing
                    ' entities appears among the document's colleagues with Firma = 1. For
                    ' example, if the signers are entities 5 and 8 and colleague 8 has Firma = 1,
                    ' the file stays. A file with no signatures is removed.
                    If drArchivo.Item("modalidad_sellado") IsNot DBNull.Value AndAlso drArchivo.Item("modalidad_sellado") = TiposModalidadSellado.FirmasColegiados Then
                        Dim bCandidatoEliminar As Boolean
                        bCandidatoEliminar = False
                        dsFirmas = estructura.GetFirmasArchivo(drArchivo.Item("Id_Archivo"))
                        For Each drTemp As DataRow In dsFirmas.Tables(0).Rows
                            IdEntidad = drTemp.Item("Id_Entidad")
                            Dim dr_Firma_Realizada As DataRow() = dsInfoColegiados.Tables(0).Select("Firma= 1 AND Id_Entidad = " & IdEntidad)
                            If dr_Firma_Realizada.Length > 0 AndAlso Not bCandidatoEliminar Then
                                bCandidatoEliminar = True
                            End If

                        Next
                        If Not bCandidatoEliminar Then
                            ' Copied rows are separate objects, so the matching row in the real
                            ' table is found again by id_archivo before deleting it.
                            dTableArchivos.Select("id_archivo=" & drArchivo.Item("id_archivo"))(0).Delete()
                        End If
                    End If
                Next

                dTableArchivos.AcceptChanges()

            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' The result holds one table named NOMBRE_NODO_ARCHIVO, which SellarArchivo reads as
    ''' Tables(0).
    ''' </summary>
    Private Function GetArchivo(ByVal iIdArchivo As Integer) As DataSet
        Try
            Dim oRes As New DataSet
            Dim oDbCmd As IDbCommand = Consultas.dbCmdSelectInfoArchivo(iIdArchivo)

            Database.Item("DBCentral").GetDataSetFromQuery(oDbCmd, oRes, NOMBRE_NODO_ARCHIVO)
            Return oRes
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Reemplaza la carpeta de una estructura documental
    ''' </summary>
    ''' <param name="dbTrans">Transacción abierta</param>
    ''' <param name="iIdEstructura">Identificador de la estructura documental</param>
    ''' <param name="iIdNuevaEstructuraPadre">Identificador de la nueva estructura padre</param>
    ''' <param name="iIdNuevoTipoDocumentacion">Identificador del nuevo tipo de documentación</param>
    ''' <param name="sCarpetaAReemplazar">ruta que se va a reemplazar</param>
    ''' <param name="sCarpetaNueva">ruta nueva</param>
    Public Function ReemplazaCarpetaEnEstructuraArchivo(ByRef dbtrans As IDbTransaction, ByVal iIdEstructura As Integer, ByVal iIdNuevaEstructuraPadre As Integer, ByVal iIdNuevoTipoDocumentacion As Integer, ByVal sCarpetaAReemplazar As String, ByVal sCarpetaNueva As String, ByVal sUsuario As String, Optional ByVal bDirectorioTemporalCeWeb As Boolean = False) As Boolean
        Dim result As String

        Dim oCmd As IDbCommand
        Dim oTrans As IDbTransaction = Nothing
        Dim oConn As IDbConnection = Nothing

        Try
            ' With no caller transaction, the method opens its own, then commits it, rolls it back
            ' on error and closes it. With a caller transaction, it does none of these, so the
            ' caller decides the outcome.
            If dbtrans Is Nothing Then

                oTrans = Database.Item("DBCentral").OpenTransaction()
                oConn = oTrans.Connection
            End If

            'Cambio la Ruta
            oCmd = ConsultasEstructuras.dbCmdUpdateEstructuraDocumentalIdEstructuraPadreIdDocumentacion(iIdEstructura, iIdNuevaEstructuraPadre, iIdNuevoTipoDocumentacion, sUsuario)
            If dbtrans Is Nothing Then
                oCmd.Transaction = oTrans
            Else
                oCmd.Transaction = dbtrans
            End If
            ' The structure's parent and documentation type are updated before the stored file
            ' paths are rewritten, inside the same transaction, so both changes are applied
            ' together or rolled back together.
            Database.Item("DBCentral").ExecuteQuery(oCmd)

            'Cambio las rutas de los archivos
            If dbtrans Is Nothing Then
                m_oEstructuraDocBBDD.ActualizarRutaEstructura(oTrans, iIdEstructura, sCarpetaAReemplazar, sCarpetaNueva, bDirectorioTemporalCeWeb)
            Else
                m_oEstructuraDocBBDD.ActualizarRutaEstructura(dbtrans, iIdEstructura, sCarpetaAReemplazar, sCarpetaNueva, bDirectorioTemporalCeWeb)
            End If

            If dbtrans Is Nothing Then oTrans.Commit()

            result = True

        Catch exLog As LogSavedException
            If Not (oTrans Is Nothing) Then
                Me.m_oEstructuraDocBBDD.RollbackTransaccion(oTrans)
            End If
            Throw exLog

        Catch ex As Exception
            If Not (oTrans Is Nothing) Then
                Me.m_oEstructuraDocBBDD.RollbackTransaccion(oTrans)
            End If
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            ' Only a transaction opened by this method is closed here.
            If Not oTrans Is Nothing AndAlso Not oConn Is Nothing Then
                Me.m_oEstructuraDocBBDD.CerrarTransaccion(oTrans, oConn)
            End If
        End Try

        Return result
    End Function

    Public Function BuscarIdDeTipoDocumentacionEnEstructuraPadre(ByVal dbtrans As IDbTransaction, ByVal IdEstructuraPadre As Integer, ByVal iIdDocumentacion As Integer) As Integer
        Try
            ' Delegates to the data layer on whichever transaction the caller supplied.
            Return m_oEstructuraDocBBDD.BuscarIdDeTipoDocumentacionEnEstructuraPadre(dbtrans, IdEstructuraPadre, iIdDocumentacion)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Borra las carpetas de entrega y sus documentos de la estructura documental
    ''' correspondientes a documentos digitales visados,
    ''' cuya fecha de visado sea > 900 días
    ''' </summary>
    Public Function BorrarCarpetasEntregaEnEstructuraDocumentalDeDocumentosDigitalesVisados() As Boolean
        Dim bResult As Boolean
        Dim oCmd As IDbCommand
        Dim ds As New DataSet
        Dim i As Integer
        Dim oEstructura As New EstructuraDocumental

        Try
            'obtengo los codigos de expediente y los identificadores de documentos de la consulta a la BBDD
            oCmd = dbCmdSelectDocDigitalesVisados()
            Database.Item("DBCentral").GetDataSetFromQuery(oCmd, ds, "Documentos")

            'obtengo la ruta de la estructura documental
            Dim sPath As String = oEstructura.DameRutaBaseEstructuraDocumental

            Dim numExpediente As String
            Dim iIdDocumento As String
            Dim sPathTreeNode As String

            'para cada registro resultado de la consulta
            For i = 0 To ds.Tables(0).Rows.Count - 1
                'obtengo el valor de codigo de expediente e identificador de documento
                numExpediente = ds.Tables(0).Rows(i).Item("Expediente_codigo")
                iIdDocumento = ds.Tables(0).Rows(i).Item("id_documento")

                'componemos la ruta completa
                sPathTreeNode = sPath & "\" & numExpediente & "\" & iIdDocumento & "\entrega"

                'si no tiene ese formato , no lo borramos.
                If sPathTreeNode.Trim <> "" And numExpediente.Trim <> "" And iIdDocumento.Trim <> "" And sPathTreeNode.IndexOf("entrega") > 0 Then
                    ' A failure on one folder is swallowed so that the loop continues with the
                    ' remaining documents.
                    Try
                        'si coincide con la ruta completa, no lo borramos.
                        If sPathTreeNode <> sPath Then
                            'eliminamos la carpeta de entrega asociada a ese exp,doc
                            Generic.ServiceComponents.IOUtils.DeleteDirectories(sPathTreeNode)
                            ' Each deletion is recorded through the error log writer.
                            LogServer.SaveErrorInLogFile("Borrado " & sPathTreeNode)
                        End If

                    Catch exSinBorrado As System.Exception
                        'if not, don´t do nothing
                    End Try

                End If
            Next


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Borra de la estructura documental las carpetas correspondientes al objeto_workflow que viene por parámetro.
    ''' </summary>
    ''' <param name="dbtrans">Transacción Abierta</param>
    ''' <param name="iIdObjetoWorkflow">Identificador del objeto</param>
    Public Sub BorrarCarpetaFisicaEntrega(ByVal dbtrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer)
        Try
            Dim oCmd As IDbCommand
            Dim ds As New DataSet
            Dim i, iExpediente, iDocumento As Integer
            Dim sPath As String
            Dim sNumExpediente As String
            Dim sIdDocumento As String
            Dim sPathTreeNode As String

            ' The lookup runs on the caller's transaction, so it can see a workflow object that
            ' has not been committed yet.
            oCmd = Consultas.dbCmdSelectDocumentoDeIdWorkflow(iIdObjetoWorkflow)
            oCmd.Transaction = dbtrans

            Database.Item("DBCentral").GetDataSetFromQuery(oCmd, ds, "InfoFromWorkflow")

            ' If no row is found, both ids stay 0, and the "0" check below then skips the
            ' deletion.
            If ds.Tables("InfoFromWorkflow").Rows.Count > 0 Then

                iExpediente = ds.Tables(0).Rows(0).Item("id_expediente")

                iDocumento = ds.Tables(0).Rows(0).Item("id_documento")

            End If

            'obtengo la ruta de la estructura documental
            sPath = DameRutaBaseEstructuraDocumental()
            sNumExpediente = Database.Item("DBCentral").GetScalarFromQuery(Consultas.dbCmdSelectExpediente_Codigo(iExpediente))
            sIdDocumento = iDocumento.ToString()

            'si no tiene ese formato , no lo borramos.
            If sNumExpediente IsNot Nothing AndAlso sNumExpediente.Trim <> "" And sIdDocumento.Trim <> "0" Then
                'componemos la ruta completa
                sPathTreeNode = sPath & "\" & sNumExpediente & "\" & sIdDocumento & "\Entrega"

                Try
                    'si coincide con la ruta completa, no lo borramos.
                    If sPathTreeNode <> sPath Then
                        'eliminamos la carpeta de entrega asociada a ese exp,doc
                        Generic.ServiceComponents.IOUtils.DeleteDirectories(sPathTreeNode)
                    End If

                Catch exSinBorrado As System.Exception
                    'if not, don´t do nothing
                End Try

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Devuelve la consulta necesaria para obtener
    ''' los ids de expediente y de documento de los
    ''' documentos visados con mas de 900 días de antigüedad
    ''' </summary>
    Public Function dbCmdSelectDocDigitalesVisados() As IDbCommand
        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand
        Try

            ' The number is only the builder's starting capacity.
            sql = New StringBuilder(295)

            'obtenemos para cada documento su expediente y el identificador del documento
            sql.Append("SELECT expediente_codigo,id_documento ")
            sql.Append(" FROM documentos, expedientes ")
            sql.Append(" WHERE documentos.id_expediente=expedientes.id_expediente ")
            'aquellos cuya fecha de visado tiene más de 900 días
            sql.Append(" AND fecha_visado IS NOT NULL ")
            ' The cutoff is 900 days before now, rendered through QueryLiteral as a date literal
            ' the database accepts.
            sql.Append(" AND fecha_visado<=" & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now.AddDays(-900)))
            'que esten visados
            sql.Append(" AND id_visador is not null ")
            'solo los digitales
            sql.Append(" AND Id_tratamiento_formato= " & tiposPapel.DgnVisado)
            sql.Append(" ORDER by expediente_codigo")


            'creamos la consulta
            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString)

        Catch ex As Exception
            ' On failure, the partly built command is disposed before the logged exception is
            ' thrown.
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sql = Nothing
        End Try
        Return dbCmd

    End Function

    Public Function GeneraZipConsorcio(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As String
        Dim ds As New DataSet
        Dim oEstructuraDocumental As New EstructuraDocumental
        Dim m_clsZip As ZipManager
        Try
            ' This particular expediente and document pair returns a fixed zip path under
            ' CompressionPath without generating or checking anything.
            If (iIdExpediente = 124578 And iIdDocumento = 1) Then
                Dim sPath As String = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("CompressionPath")
                GeneraZipConsorcio = Path.Combine(sPath, "datosconsorcio.zip")
                Return GeneraZipConsorcio
            End If
            ' An empty string is returned when the structure has no rows or the last-delivery
            ' folder does not exist. GetBytesZipConsorcio treats that as "no zip".
            GeneraZipConsorcio = ""
            ds = oEstructuraDocumental.DameEstructura(iIdExpediente, iIdDocumento, Constantes.tiposDSVisapages.Consorcio)
            If ds.Tables("EstructuraDocumental").Rows.Count > 0 Then

                'Creamos la carpeta y volcamos en ella la estructura documental en xml
                Dim sPathEstruct As String = oEstructuraDocumental.DameRutaBaseEstructuraDocumental & "\Consorcio\" & iIdExpediente.ToString & "\" & iIdDocumento.ToString
                If Not Directory.Exists(sPathEstruct) Then
                    Directory.CreateDirectory(sPathEstruct)
                End If
                ' The structure is written with its schema, so the XML can be loaded back with
                ' typed columns.
                ds.WriteXml(sPathEstruct & "\datosconsorcio.xml", XmlWriteMode.WriteSchema)
                Dim oExpediente As New Expediente
                'Creamos el zip
                Dim sRutaBase As String
                sRutaBase = Path.Combine(oEstructuraDocumental.DameRutaBaseEstructuraDocumental, oExpediente.DameExpedienteAlmacen(Nothing, iIdExpediente))
                ' The delivery folder is built as base\almacen\code\document\last delivery, and
                ' sRutaBase is passed with it when the folder is added to the zip.
                Dim sPathExpediente As String = sRutaBase & "\" & oExpediente.DameExpedienteCodigo(iIdExpediente) & "\" & iIdDocumento.ToString & "\" & DameUltimaEntrega(iIdExpediente, iIdDocumento)
                If Directory.Exists(sPathExpediente) Then
                    GeneraZipConsorcio = sPathEstruct & "\datosconsorcio.zip"
                    m_clsZip = New ZipManager

                    m_clsZip.CreateZipFile(GeneraZipConsorcio)
                    m_clsZip.AddFileToCurrentZip(sPathEstruct & "\datosconsorcio.xml")
                    m_clsZip.AddFolderToZip(sPathExpediente, sRutaBase, False)
                    m_clsZip.CloseCurrentZipFile()
                    ' The temporary XML is deleted after zipping. If the delete fails, the failure
                    ' is ignored and the zip path is still returned.
                    Try
                        File.Delete(sPathEstruct & "\datosconsorcio.xml")
                    Catch ex As Exception

                    End Try
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ds = Nothing
            ' Closes the zip if an error interrupted the build while it was still open.
            If m_clsZip IsNot Nothing Then m_clsZip.CloseCurrentZipFile()
            m_clsZip = Nothing
        End Try
    End Function
    ''' <summary>
    ''' devuelve los binarios de ZIP del consorcio
    ''' </summary>
    Public Function GetBytesZipConsorcio(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Byte()

        Dim sPath As String

        Try

            ' An empty path returns Nothing. A non-empty path whose file is missing falls through,
            ' and the function also returns Nothing.
            sPath = GeneraZipConsorcio(iIdExpediente, iIdDocumento)

            If sPath <> "" Then

                If File.Exists(sPath) Then

                    Dim iStream As Stream = New FileStream(sPath, FileMode.Open)
                    ' The buffer's upper bound is Length - 1, so it holds exactly Length bytes,
                    ' which a single Read call fills.
                    Dim bByte(iStream.Length - 1) As Byte
                    iStream.Read(bByte, 0, iStream.Length)
                    iStream.Close()
                    Return bByte

                End If

            Else

                Return Nothing

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function


End Class
