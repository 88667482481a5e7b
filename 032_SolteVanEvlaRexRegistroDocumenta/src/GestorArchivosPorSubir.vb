' Uploads files queued in the local cache table Archivos_Por_Subir to the remote document
' structure on a background thread. IniciarHiloDeArchivos starts HiloGestorArchivos, which asks
' the user once and then loops, sending the first queued file each pass. The loop and
' PararHiloDeArchivos share the m_bSeguirEjecutandose flag under a lock on the class type.
' Outcomes are reported through SubidaFinalizada or ErrorEnSubida, raised on the worker thread.
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports Generic.ServiceComponents
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.Seguridad.Client
Imports System.IO
Imports System.Text
Imports System.Configuration
Imports Gui.Forms
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Resources
Imports SolteVan.Recursos
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Seguridad

Public Class GestorArchivosPorSubir

#Region "Declaraciones"

    Public Event SubidaFinalizada()
    Public Event ErrorEnSubida(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)

    ''' <summary>
    ''' Stop flag shared with the worker thread; it is read only between files, so a stop request
    ''' never interrupts an upload in progress.
    ''' </summary>
    Dim m_bSeguirEjecutandose As Boolean
    Dim m_oThread As Threading.Thread

#End Region

#Region "Constantes"

    Const KEY_DIRECTORIO_BASE_REMOTO As String = "RemoteDocStructPath"
    Const KEY_CARPETA_TEMPORALES As String = "CarpetaTemporales"
    Const KEY_RUTA_CERTIFICADO_TORTAFEN As String = "RutaCertificadoTORTAFEN"
    Const KEY_PREGUNTA_ARCHIVOS_POR_SUBIR As String = "TextPreguntarSubirArchivos"
    Const KEY_TAMANIO_BUFFER As String = "BufferSize"

#End Region

    Public Sub IniciarHiloDeArchivos()
        Try
            m_bSeguirEjecutandose = True
            m_oThread = New Threading.Thread(AddressOf HiloGestorArchivos)
            m_oThread.Name = "MNHiloGestorArchivos"
            ' As a background thread it does not keep the process alive at shutdown.
            m_oThread.IsBackground = True
            m_oThread.Start()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Public Sub PararHiloDeArchivos()
        Try

            ' Only clears the flag; the worker ends after finishing its current file.
            SyncLock (GetType(GestorArchivosPorSubir))
                m_bSeguirEjecutandose = False
            End SyncLock

        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Private Sub HiloGestorArchivos()
        Try
            Dim bSeguirEjecutandose As Boolean = True

            'Creamos una cache
            Dim oEd As EstructuraDocumental = New EstructuraDocumental
            Dim oCache As CacheBDCliente = New CacheBDCliente
            Dim oDSArchivos As DataSet = New DataSet
            Dim oCmd As IDbCommand
            Dim iResult As Integer
            oCache.DameTabla(oDSArchivos, "Archivos_Por_Subir")

            ' With an empty queue, or if the user answers No, the thread ends without raising any
            ' event and the rows stay queued.
            If oDSArchivos.Tables(0).Rows.Count > 0 Then
                oDSArchivos.Dispose()

                'Preguntamos si se desean subir los archivos
                If WinMsgForm.ShowQuestion(ResourcesPool.GetString(KEY_PREGUNTA_ARCHIVOS_POR_SUBIR), MessageBoxButtons.YesNo) = DialogResult.Yes Then

                    Dim iIdDocumento As Integer
                    Dim iIdExpediente As Integer
                    Dim iIdEstructura As Integer
                    Dim iIdTipoArchivo As Integer
                    Dim strPath As String
                    Dim strRutaDatosEstructura As String
                    Dim strRutaRemotaFichero As String
                    Dim strRutaBaseDirectoriosRemotos As String
                    Dim strRutaFicherosTemporales As String
                    Dim oDSInfoEstructura As DataSet

                    Dim cliente As ClienteFicherosSeguro
                    While bSeguirEjecutandose
                        'Recuperamos la tabla
                        oDSArchivos = New DataSet
                        ' The table is re-read every pass, so rows deleted in the previous pass
                        ' are not seen again.
                        oCache.DameTabla(oDSArchivos, "Archivos_Por_Subir", False)


                        If oDSArchivos.Tables(0).Rows.Count > 0 Then

                            ' Only the first row is handled per pass.
                            iIdTipoArchivo = CType(oDSArchivos.Tables(0).Rows(0).Item("id_tipo_archivo"), Integer)
                            iIdEstructura = CType(oDSArchivos.Tables(0).Rows(0).Item("id_estructura"), Integer)
                            strPath = CType(oDSArchivos.Tables(0).Rows(0).Item("ruta"), String)

                            oDSInfoEstructura = oEd.DameInfoEstructura(iIdEstructura)
                            ' An empty result here throws, and the outer handler ends the thread.
                            iIdExpediente = CType(oDSInfoEstructura.Tables(0).Rows(0).Item("id_expediente"), Integer)
                            iIdDocumento = CType(oDSInfoEstructura.Tables(0).Rows(0).Item("id_documento"), Integer)

                            'Obtenemos la ruta donde ubicarlo
                            strRutaDatosEstructura = oEd.DameRutaDeFichero(iIdExpediente, iIdDocumento, iIdEstructura)
                            strRutaBaseDirectoriosRemotos = oEd.DameRutaBaseEstructuraDocumental() & "\"
                            ' Base, relative structure path and file name are joined as is:
                            ' "D:\Docs\" & "E1\D2\" & "a.pdf" gives "D:\Docs\E1\D2\a.pdf", so
                            ' DameRutaDeFichero's result needs a trailing separator.
                            strRutaRemotaFichero = strRutaBaseDirectoriosRemotos & strRutaDatosEstructura & IOUtils.GetFileNameFromPath(strPath)

                            'Creamos un cliente de ficheros remotos 
                            cliente = New ClienteFicherosSeguro()

                            ' A missing or non-numeric BufferSize setting makes CLng throw, which
                            ' ends the thread through the generic handler.
                            cliente.BufferSize = CLng(System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_TAMANIO_BUFFER))
                            cliente.ServerFolderPath = strRutaBaseDirectoriosRemotos & strRutaDatosEstructura

                            strRutaFicherosTemporales = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig(KEY_CARPETA_TEMPORALES)
                            If Not Directory.Exists(strRutaFicherosTemporales) Then
                                Directory.CreateDirectory(strRutaFicherosTemporales)
                            End If
                            cliente.RutaFicherosTemporales = strRutaFicherosTemporales
                            cliente.RutaCertificadoTORTAFEN = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig(KEY_RUTA_CERTIFICADO_TORTAFEN)

                            ' The file is sent under the current user's entity id.
                            If cliente.SecureSendFile(CType(EstadoDeUsuario.IdEntidadUsuario, Integer), strPath) Then
                                iResult = oEd.ArchivoValido(strRutaDatosEstructura & IOUtils.GetFileNameFromPath(strPath), iIdEstructura, iIdTipoArchivo)

                                'Borramos todas los archivos con la misma estructura de la cache
                                oCmd = dbCmdBorrarArchivoPorSubir(iIdEstructura)
                                ' Deleting by id_estructura removes every queued row for that
                                ' structure at once, duplicates included.
                                Database("DBCache").ExecuteQuery(oCmd)
                            Else
                                oEd.ArchivoInvalido(strRutaDatosEstructura & IOUtils.GetFileNameFromPath(strPath), iIdEstructura, iIdTipoArchivo)
                                RaiseEvent ErrorEnSubida(iIdExpediente, iIdDocumento)
                                ' The failed row stays in the cache, so without this stop the next
                                ' pass would pick the same row and retry it.
                                PararHiloDeArchivos()
                            End If


                            'Comprobamos si hay que seguir subiendo archivos
                            SyncLock (GetType(GestorArchivosPorSubir))
                                ' The flag is copied under the lock so the loop condition uses a
                                ' consistent value.
                                bSeguirEjecutandose = m_bSeguirEjecutandose
                            End SyncLock
                        Else
                            SyncLock (GetType(GestorArchivosPorSubir))
                                m_bSeguirEjecutandose = False
                            End SyncLock
                            ' Raised only when the queue has been fully drained.
                            RaiseEvent SubidaFinalizada()
                            bSeguirEjecutandose = False
                        End If

                        If Not oDSArchivos Is Nothing Then
                            oDSArchivos.Dispose()
                        End If
                    End While
                End If

            End If
        Catch ex As LogSavedException
            ' LogSavedException means the error is already logged, so only its message is shown;
            ' other exceptions are logged first. Either way no upload event is raised.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Builds the DELETE that removes every cache row for a structure; the id goes through
    ''' QueryLiteral.FromNumber rather than plain string concatenation.
    ''' </summary>
    Private Function dbCmdBorrarArchivoPorSubir(ByVal iIdEstructura As Integer) As IDbCommand
        Dim qbQuery As StringBuilder = Nothing
        Try
            qbQuery = New StringBuilder

            qbQuery.Append("DELETE FROM archivos_por_subir ")
            qbQuery.Append(" WHERE id_estructura = ")
            qbQuery.Append(Database("DBCache").QueryLiteral.FromNumber(iIdEstructura))

            dbCmdBorrarArchivoPorSubir = Database("DBCache").NewCommand(qbQuery.ToString())

        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            ' Non-logged exceptions are logged once and replaced by LogSavedException, so callers
            ' higher up do not log them again.
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not qbQuery Is Nothing Then
                ' Clears the builder whether or not the command was built.
                qbQuery.Length = 0
            End If
        End Try
    End Function
End Class
