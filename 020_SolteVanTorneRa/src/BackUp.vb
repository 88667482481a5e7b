' Keeps dated copies of the application's data in a backup folder, restores them, and keeps a
' single copy of a database file for synchronization. The constructor reads the source,
' destination, size limit and period from the application settings. HacerBackup uses those
' settings, and uses bNecesarioBackup and BorraDirectorioMasAntiguo to decide when to copy and
' which old copies to remove. HacerCopiaDeSeguridad and RestaurarCopiaDeSeguridad copy the
' database and document folders in each direction, reporting progress through the shared
' m_iNumeroFicheroCopiado counter. Every method rethrows LogSavedException unchanged and logs any
' other exception remotely before replacing it, so each error is logged once.
Imports SolteVan.EvlaRex
Imports SolteVan.ComponentesDeServidor
Imports Generic.Log
Imports Generic.Resources
Imports Generic.Databases
Imports Microsoft.Win32
Imports System.IO
Imports Generic.ServiceComponents
Imports Gui.Forms

Partial Public Class BackUp

    Private Const PATH_BACKUP_TO_KEY As String = "PathBackupTo"
    Private Const PATH_BACKUP_FROM_KEY As String = "PathBackupFrom"
    Private Const MAXIMO_TAMAÑO_BACKUP_KEY As String = "MaximoTamañoBackup"
    Private Const PERIODO_BACKUP_KEY As String = "PeriodoBackup"
    Private Const COPIA_SEGURIDAD As String = "Datos_TorneRa"
    Private Const CARPETA_MDB_KEY As String = "DDBB Local Folder"
    Private Const CARPETA_DOCUMENTOS_DESCARGADOS_KEY As String = "CarpetaDocumentosDescargados"
    Private Const CARPETA_ESTRUCTURA_DOCUMENTAL_KEY As String = "RemoteDocStructPath"

    ''' <summary>
    ''' Result of a copy or restore; the value says which of the two source folders were missing.
    ''' </summary>
    Public Enum HacerCopiaSeguridad
        ExistenCarpetas = 0
        NoExisteCarpetaMDB = 1
        NoExisteCarpetaDocumentos = 2
        NoExistenCarpetas = 3
    End Enum

    ''' <summary>
    ''' Root folder that HacerBackup fills with one timestamped subfolder per copy, and that
    ''' bNecesarioBackup and BorraDirectorioMasAntiguo scan.
    ''' </summary>
    Private m_sPathBackupTo As String
    Private m_sPathBackupFrom As String
    ''' <summary>
    ''' Size limit for the whole backup root, already converted from the configured megabytes (see
    ''' the constructor).
    ''' </summary>
    Private m_iMaximoTamaño As Long
    ''' <summary>
    ''' Minimum number of days between two automatic backups.
    ''' </summary>
    Private m_iPeriodoBackup As Long
    ''' <summary>
    ''' Per-folder progress counter, reset to zero before each folder is copied.
    ''' </summary>
    Private m_iNumeroFicheroCopiado As Integer

    Public Sub New()
        Try
            m_sPathBackupFrom = System.Configuration.ConfigurationSettings.AppSettings.Get(BackUp.PATH_BACKUP_FROM_KEY)
            m_sPathBackupTo = GetAbsoluteDirectoryFromRelativePathInConfig(BackUp.PATH_BACKUP_TO_KEY)
            ' The setting is taken as megabytes and multiplied by 1024 * 1024; a value of 50 gives
            ' 52,428,800.
            m_iMaximoTamaño = System.Configuration.ConfigurationSettings.AppSettings.Get(BackUp.MAXIMO_TAMAÑO_BACKUP_KEY) * 1024 * 1024
            m_iPeriodoBackup = System.Configuration.ConfigurationSettings.AppSettings.Get(BackUp.PERIODO_BACKUP_KEY)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Runs an automatic backup. It makes sure the root exists, returns early when the last copy is
    ''' recent enough, copies the source into a new subfolder, then trims the root to the size
    ''' limit.
    ''' </summary>
    Public Sub HacerBackup()

        Try

            ' Crear carpeta sino existe
            CrearSiNoExiste(m_sPathBackupTo)

            ' Si no es necesario hacer backup salimos directamente
            If Not bNecesarioBackup() Then Exit Sub

            ' Crear un directorio nuevo y crear un backup
            Dim dNow As Date = Now
            ' The timestamp parts are not zero-padded, so folder names vary in length.
            ' BorraDirectorioMasAntiguo and bNecesarioBackup therefore rank folders by creation
            ' time, not by name.
            Dim sFolderName As String = dNow.Year & "_" & dNow.Month & "_" & dNow.Day & "_" & dNow.Hour & "_" & dNow.Minute & "_" & dNow.Second
            CrearSiNoExiste(m_sPathBackupTo & "\" & sFolderName & "\")
            IOUtils.CopyDirectories(m_sPathBackupFrom, m_sPathBackupTo & "\" & sFolderName & "\")

            ' The size is measured after copying, so it includes the new copy.
            Dim iTamañoActualBackup As Long = DirectorySize(m_sPathBackupTo)

            ' Deletes the oldest copies until the root fits. With a 100 MB limit and 40 MB copies,
            ' the third copy brings the total to 120 MB; one deletion leaves 80 MB and ends the
            ' loop.
            While iTamañoActualBackup >= m_iMaximoTamaño

                ' Borrar los directorios más antiguos para que quepa la nueva copia
                BorraDirectorioMasAntiguo()

                iTamañoActualBackup = DirectorySize(m_sPathBackupTo)

            End While

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#Region "Copiar Seguridad"

    ''' <summary>
    ''' Copies the database and downloaded-documents folders into a new Datos_TorneRa_ folder under
    ''' sPath. The files are copied: the program goes on working with its database.
    ''' </summary>
    Public Function HacerCopiaDeSeguridad(ByVal sPath As String, ByVal bMoviendo As Boolean) As HacerCopiaSeguridad

        Try

            ' Starts as the all-present result. A later branch can overwrite it with a
            ' missing-folder value.
            HacerCopiaDeSeguridad = HacerCopiaSeguridad.ExistenCarpetas
            Dim sFolderName As String
            ' Removing the "..\Datos" prefix turns the configured relative path into the subfolder
            ' name used inside the copy. For example, "..\Datos\Docs" becomes "\Docs".
            Dim sCarpetaDocumentosDescargados As String = System.Configuration.ConfigurationSettings.AppSettings.Get(BackUp.CARPETA_ESTRUCTURA_DOCUMENTAL_KEY).Replace("..\Datos", "")
            Dim sPathDocumentos As String = GetAbsoluteDirectoryFromRelativePathInConfig(BackUp.CARPETA_ESTRUCTURA_DOCUMENTAL_KEY)
            Dim sCarpetaDB As String = System.Configuration.ConfigurationSettings.AppSettings.Get(BackUp.CARPETA_MDB_KEY).Replace("..\Datos", "")
            Dim sPathBBDD As String = GetAbsoluteDirectoryFromRelativePathInConfig(BackUp.CARPETA_MDB_KEY)
            Dim bExisteCarpetaMDB As Boolean = Directory.Exists(sPathBBDD)
            Dim bExisteCarpetaDocumentos As Boolean = Directory.Exists(sPathDocumentos)

            ' Si las carpetas a copiar existen
            If bExisteCarpetaMDB Or bExisteCarpetaDocumentos Then

                ' Crear un directorio nuevo y crear un backup
                Dim dNow As Date = Now
                ' Zero-padding every part keeps the folder names the same length. A month of 3,
                ' for example, is written as "03".
                sFolderName = BackUp.COPIA_SEGURIDAD & "_" & dNow.Year & "_" & dNow.Month.ToString("00") & "_" & dNow.Day.ToString("00") & "_" & dNow.Hour.ToString("00") & "_" & dNow.Minute.ToString("00") & "_" & dNow.Second.ToString("00")
                CrearSiNoExiste(sPath & "\" & sFolderName & "\")
                ' Lets the window repaint before the long copy starts.
                System.Windows.Forms.Application.DoEvents()
                If bExisteCarpetaMDB Then

                    m_iNumeroFicheroCopiado = 0
                    ' Calculamos los ficheros a copiar
                    Dim iNumeroFicheros As Integer = DirectoryFilesCount(sPathBBDD)

                    ' Shows the starting progress text, "0 ... de N", with N being the number of
                    ' files counted just above.
                    Util_EnviarRecibir.ActualizaInfoProgreso(ResourcesPool.GetString("TextHaciendoCopiaSeguridad") & " " & sCarpetaDB & vbCrLf & " 0" & ResourcesPool.GetString("TextFichero") & " de " & iNumeroFicheros.ToString, "imgCopiandoBackup", True)
                    ' bMoviendo is passed through unchanged, so the caller chooses between copying
                    ' and moving.
                    CopyDirectories(sPathBBDD, sPath & "\" & sFolderName & "\" & sCarpetaDB & "\", sCarpetaDB, iNumeroFicheros, bMoviendo)
                Else
                    HacerCopiaDeSeguridad = HacerCopiaSeguridad.NoExisteCarpetaMDB
                End If

                If bExisteCarpetaDocumentos Then

                    m_iNumeroFicheroCopiado = 0
                    ' Calculamos los ficheros a copiar
                    Dim iNumeroFicheros As Integer = DirectoryFilesCount(sPathDocumentos)

                    Util_EnviarRecibir.ActualizaInfoProgreso(ResourcesPool.GetString("TextHaciendoCopiaSeguridad") & " " & sCarpetaDocumentosDescargados & vbCrLf & " 0" & ResourcesPool.GetString("TextFichero") & " de " & iNumeroFicheros.ToString, "imgCopiandoBackup", True)
                    CopyDirectories(sPathDocumentos, sPath & "\" & sFolderName & "\" & sCarpetaDocumentosDescargados & "\", sCarpetaDocumentosDescargados, iNumeroFicheros, bMoviendo)
                Else
                    ' When the database folder is also missing, the else branch below reports both
                    ' missing. So this value only ever means the documents folder alone is
                    ' missing.
                    HacerCopiaDeSeguridad = HacerCopiaSeguridad.NoExisteCarpetaDocumentos
                End If
            Else
                HacerCopiaDeSeguridad = HacerCopiaSeguridad.NoExistenCarpetas
            End If


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Copies a previous copy from sPathCopia back into the application folder. The user is asked
    ''' first whether the files should be moved rather than copied.
    ''' </summary>
    Public Function RestaurarCopiaDeSeguridad(ByVal sPathCopia As String) As HacerCopiaSeguridad

        Try

            RestaurarCopiaDeSeguridad = HacerCopiaSeguridad.ExistenCarpetas

            ' The raw setting values are kept. They serve both as the target paths to delete and,
            ' after removing "..\Datos", as the subfolder names expected inside the copy.
            Dim sCarpetaDB As String = System.Configuration.ConfigurationSettings.AppSettings.Get(BackUp.CARPETA_MDB_KEY)
            Dim sCarpetaDocumentosDescargados As String = System.Configuration.ConfigurationSettings.AppSettings.Get(BackUp.CARPETA_ESTRUCTURA_DOCUMENTAL_KEY)
            Dim sCarpetaOrigenMDB As String = sCarpetaDB.Replace("..\Datos", "")
            Dim sCarpetaOrigenDocumentosDescargados As String = sCarpetaDocumentosDescargados.Replace("..\Datos", "")
            Dim bExisteCarpetaMDB As Boolean = Directory.Exists(sPathCopia & "\" & sCarpetaOrigenMDB)
            Dim bExisteCarpetaDocumentos As Boolean = Directory.Exists(sPathCopia & "\" & sCarpetaOrigenDocumentosDescargados)
            Dim sDirectorioAplicacion As New CallingAssembly
            Dim bMoverFicheros As Boolean

            ' Si las carpetas a copiar existen
            If bExisteCarpetaMDB Or bExisteCarpetaDocumentos Then

                ' Preguntas si desea mover los ficheros en lugar de hacer una simple copia. En caso de moverlos, al terminar se borrará el directorio del backup
                bMoverFicheros = WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextPreguntaRestoreCopiaSeguridadmover"), MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes

                Dim iNumeroFicheros As Integer
                If bExisteCarpetaMDB Then
                    ' Si el fichero existe lo borramos primero
                    If System.IO.Directory.Exists(sCarpetaDB) Then
                        ' The existing folder is removed completely before restoring, so files
                        ' that are not in the copy do not remain. The path is relative, so it
                        ' resolves against the current directory.
                        Directory.Delete(sCarpetaDB, True)
                    End If
                    m_iNumeroFicheroCopiado = 0
                    ' Calculamos los ficheros a copiar
                    iNumeroFicheros = DirectoryFilesCount(sPathCopia & "\" & sCarpetaOrigenMDB)

                    If Not bMoverFicheros Then
                        Util_EnviarRecibir.ActualizaInfoProgreso(ResourcesPool.GetString("TextHaciendoCopiaSeguridad") & " " & sCarpetaDB & vbCrLf & " - 0" & ResourcesPool.GetString("TextFichero") & " de " & iNumeroFicheros.ToString, "imgRestaurandoBackup", True)
                    Else
                        Util_EnviarRecibir.ActualizaInfoProgreso(ResourcesPool.GetString("TextHaciendoCopiaSeguridadMover") & " " & sCarpetaDB & vbCrLf & " - 0" & ResourcesPool.GetString("TextFichero") & " de " & iNumeroFicheros.ToString, "imgRestaurandoBackup", True)
                    End If

                    ' The destination is built from the calling assembly's directory, while the
                    ' deletion above resolved the same relative path against the current
                    ' directory.
                    CopyDirectories(sPathCopia & "\" & sCarpetaOrigenMDB, sDirectorioAplicacion.Directory & "\" & sCarpetaDB, sCarpetaOrigenMDB, iNumeroFicheros, bMoverFicheros)
                Else
                    RestaurarCopiaDeSeguridad = HacerCopiaSeguridad.NoExisteCarpetaMDB
                End If

                If bExisteCarpetaDocumentos Then
                    ' Si el fichero existe lo borramos primero
                    If System.IO.Directory.Exists(sCarpetaDocumentosDescargados) Then
                        Directory.Delete(sCarpetaDocumentosDescargados, True)
                    End If
                    m_iNumeroFicheroCopiado = 0
                    ' Calculamos los ficheros a copiar
                    iNumeroFicheros = DirectoryFilesCount(sPathCopia & "\" & sCarpetaOrigenDocumentosDescargados)
                    If Not bMoverFicheros Then
                        Util_EnviarRecibir.ActualizaInfoProgreso(ResourcesPool.GetString("TextHaciendoCopiaSeguridad") & " " & sCarpetaDocumentosDescargados & vbCrLf & " - 0" & ResourcesPool.GetString("TextFichero") & " de " & iNumeroFicheros.ToString, "imgRestaurandoBackup", True)
                    Else
                        Util_EnviarRecibir.ActualizaInfoProgreso(ResourcesPool.GetString("TextHaciendoCopiaSeguridadMover") & " " & sCarpetaDocumentosDescargados & vbCrLf & " - 0" & ResourcesPool.GetString("TextFichero") & " de " & iNumeroFicheros.ToString, "imgRestaurandoBackup", True)
                    End If
                    CopyDirectories(sPathCopia & "\" & sCarpetaOrigenDocumentosDescargados, sDirectorioAplicacion.Directory & "\" & sCarpetaDocumentosDescargados, sCarpetaOrigenDocumentosDescargados, iNumeroFicheros, bMoverFicheros)
                Else
                    RestaurarCopiaDeSeguridad = HacerCopiaSeguridad.NoExisteCarpetaDocumentos
                End If

                ' The copy folder is deleted only when both parts were restored and the user chose
                ' to move. A failed deletion is ignored so that it does not turn a finished
                ' restore into an error.
                If RestaurarCopiaDeSeguridad = HacerCopiaSeguridad.ExistenCarpetas AndAlso bMoverFicheros Then
                    Try
                        DeleteDirectories(sPathCopia)
                    Catch ex As Exception
                    End Try
                End If
            Else
                RestaurarCopiaDeSeguridad = HacerCopiaSeguridad.NoExistenCarpetas
            End If


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Keeps one copy of a database file next to it. "BackUp" is inserted before the last four
    ''' characters, so "Datos\a.mdb" becomes "Datos\aBackUp.mdb". The path must therefore be at
    ''' least four characters long.
    ''' </summary>
    Public Sub hacerBackupSincronizacion(ByVal sPathRelativoMdb As Object)

        Try

            ' The parameter is typed Object, so Insert and Length are late-bound calls.
            If File.Exists(Directory.GetCurrentDirectory() & "\" & sPathRelativoMdb.Insert(sPathRelativoMdb.Length - 4, "BackUp")) Then
                ' Any earlier copy is deleted first because File.Copy without the overwrite flag
                ' fails when the target exists.
                System.IO.File.Delete(Directory.GetCurrentDirectory() & "\" & sPathRelativoMdb.Insert(sPathRelativoMdb.Length - 4, "BackUp"))
            End If

            System.IO.File.Copy(Directory.GetCurrentDirectory() & "\" & sPathRelativoMdb, Directory.GetCurrentDirectory() & "\" & sPathRelativoMdb.Insert(sPathRelativoMdb.Length - 4, "BackUp"))

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Puts the "BackUp" copy made by hacerBackupSincronizacion back in place of the database file,
    ''' then clears the "ConBakcup" preference.
    ''' </summary>
    Public Sub recuperaBackupSincronizacion(ByVal sPathRelativoMdb As String)

        Try

            Dim bOk As Boolean = True

            If System.IO.File.Exists(Directory.GetCurrentDirectory() & "\" & sPathRelativoMdb) Then
                If System.IO.File.Exists(Directory.GetCurrentDirectory() & "\" & sPathRelativoMdb.Insert(sPathRelativoMdb.Length - 4, "BackUp")) Then
                    Try
                        ' The current file must be removed before the copy, because File.Copy does
                        ' not overwrite. If removal fails, bOk blocks the copy and the failure is
                        ' logged.
                        System.IO.File.Delete(Directory.GetCurrentDirectory() & "\" & sPathRelativoMdb)
                    Catch ex As Exception
                        bOk = False
                        Client.LogClient.SaveErrorInRemoteLogFile(ResourcesPool.GetString("TextMessageImposibleRecuperarCopiaSeguridad"))
                    End Try
                Else
                    ' With no saved copy there is nothing to restore, so the preference is cleared
                    ' and the user is told.
                    bOk = False
                    Utilidades.BorraAtributoPreferencias("ConBakcup")
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageNoExisteCopiaSeguridad"))
                End If
            End If

            ' bOk is still true when the database file did not exist at all, so the copy is also
            ' attempted in that case.
            If bOk Then
                System.IO.File.Copy(Directory.GetCurrentDirectory() & "\" & sPathRelativoMdb.Insert(sPathRelativoMdb.Length - 4, "BackUp"), Directory.GetCurrentDirectory() & "\" & sPathRelativoMdb)
                Utilidades.BorraAtributoPreferencias("ConBakcup")
            End If

        Catch ex As BusinessException
            ' BusinessException passes through unchanged instead of being logged as an unexpected
            ' error.
            Throw ex
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#End Region

#Region "Privada"

    ''' <summary>
    ''' The parameter is untyped. Directory.CreateDirectory also creates any missing parent folders.
    ''' </summary>
    Private Sub CrearSiNoExiste(ByVal sPath)

        Try

            If Not System.IO.Directory.Exists(sPath) Then
                System.IO.Directory.CreateDirectory(sPath)
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Deletes the subfolder of the backup root with the earliest creation time, so HacerBackup can
    ''' shrink the root below its limit.
    ''' </summary>
    Private Sub BorraDirectorioMasAntiguo()

        Try

            ' Guardar el atributo del directorio más antiguo
            Dim sDirectorio As String
            Dim sDirectorioMasAntiguo As String = Nothing
            Dim dCreationTime As Date
            Dim dMasAntiguo As Date
            Dim attributes As System.IO.FileAttributes
            If System.IO.Directory.Exists(m_sPathBackupTo) Then
                Dim sDirectorios As String() = System.IO.Directory.GetDirectories(m_sPathBackupTo)

                ' Starting from Now means any folder created before this moment can be chosen.
                dMasAntiguo = Now
                For Each sDirectorio In sDirectorios
                    dCreationTime = System.IO.Directory.GetCreationTime(sDirectorio)
                    If dCreationTime < dMasAntiguo Then
                        sDirectorioMasAntiguo = sDirectorio
                        dMasAntiguo = dCreationTime
                    End If
                Next

                ' Borrar el directorio
                attributes = System.IO.File.GetAttributes(sDirectorioMasAntiguo)
                ' The read-only flag is cleared from the attributes before the recursive delete.
                SetRecursiveDirectoryAttributes(sDirectorioMasAntiguo, attributes And Not IO.FileAttributes.ReadOnly)
                System.IO.Directory.Delete(sDirectorioMasAntiguo, True)

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Returns True when no copy is newer than the period allows.
    ''' </summary>
    Private Function bNecesarioBackup() As Boolean

        Try

            bNecesarioBackup = True
            Dim dCreationTime As Date
            Dim dUltimoBackup As Date

            If System.IO.Directory.Exists(m_sPathBackupTo) Then
                Dim sDirectorios As String() = System.IO.Directory.GetDirectories(m_sPathBackupTo)

                For Each sDirectorio As String In sDirectorios
                    dCreationTime = System.IO.Directory.GetCreationTime(sDirectorio)
                    ' dUltimoBackup starts at Date.MinValue, so the newest creation time wins. An
                    ' empty root leaves it at MinValue, and the comparison below returns True.
                    If dCreationTime > dUltimoBackup Then
                        dUltimoBackup = dCreationTime
                    End If
                Next

                ' With a period of 7, a backup is due once seven days have passed since the newest
                ' subfolder was created.
                bNecesarioBackup = dUltimoBackup.AddDays(m_iPeriodoBackup) <= Now
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

#End Region

End Class
