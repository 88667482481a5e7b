' Handles the MDI main window's colour refresh, the user colour dialog, the document icon list, a
' background server connection check and upkeep of the executable and its desktop shortcut.
' ChangeColor asks the form's direct child controls, context menu, main menu items and the
' selected tab's form to recolour themselves. MenuHerramientasColoresUsuario opens the colour
' dialog and hooks its Aceptar event to ChangeColor, so accepting new colours repaints the window.
' InicializarImageList fills the form's icon list in a fixed order and publishes it through
' ImagesLists. In ChangeColor and InicializarImageList, other errors are sent to the remote log
' and rethrown as LogSavedException, while an incoming LogSavedException passes through unlogged,
' so each error is logged once.
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.RegistroDocumental
Imports SolteVan.TorneRa.Seguridad
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Entidades.Reports
Imports SolteVan.EvlaRex.Seguridad.Permisos
Imports Generic.Security
Imports Gui.Forms

Partial Public Class MDICode

#Region "Tortafen Gestión"

#End Region
#Region "Señal de tiempos"

    ''' <summary>
    ''' Runs the connection check on a lowest-priority background thread, so the caller returns at
    ''' once and the thread does not keep the process alive at exit; only failures to create or
    ''' start the thread are logged here.
    ''' </summary>
    Public Shared Sub RunThreadLLamadaInicialServidor()
        Try
            Dim m_objThreadWork As New System.Threading.Thread(AddressOf TestingThread)
            m_objThreadWork.IsBackground = True
            m_objThreadWork.Priority = Threading.ThreadPriority.Lowest
            m_objThreadWork.Start()
        Catch ex As Exception
            '#########################
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            '#########################
        End Try
    End Sub

    ''' <summary>
    ''' Worker thread body; exceptions from CompruebaConexion are logged here instead of escaping,
    ''' because an unhandled exception on a worker thread would end the process.
    ''' </summary>
    Private Shared Sub TestingThread()
        Try
            Util_EnviarRecibir.CompruebaConexion()
        Catch ex As Exception
            '#########################
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            '#########################
        End Try
    End Sub

#End Region

#Region "Menú Ayuda"

#End Region

#Region "Toolbar"

#End Region

#Region "Implementacion de cliente para no hacer en EnviarRecibir menus en el ribbon"

    ''' <summary>
    ''' Reapplies the current user colours to the whole main window.
    ''' </summary>
    Friend Sub ChangeColor()
        Try
            m_frmMeMDI.SuspendLayout()
            Dim itecontrols = m_frmMeMDI.Controls.GetEnumerator
            Dim objControl As System.Windows.Forms.Control

            While itecontrols.MoveNext
                objControl = itecontrols.Current
                ' Only the form's direct children are enumerated; children that are WinForm are
                ' skipped even when they implement IColorChanged.
                If TypeOf objControl Is IColorChanged AndAlso Not TypeOf (objControl) Is WinForm Then
                    CType(objControl, IColorChanged).ChangeColor()
                End If
            End While

            If TypeOf m_frmMeMDI.ContextMenu Is Gui.Forms.WinContextMenu Then
                CType(m_frmMeMDI.ContextMenu, Gui.Forms.WinContextMenu).ChangeColor()
            End If

            Dim i As Integer
            ' DirectCast throws if any top-level menu item is not a WinMenuItem; the outer catch
            ' then logs it and raises LogSavedException.
            For i = 0 To m_frmMeMDI.MenuPrincipal.MenuItems.Count - 1
                DirectCast(m_frmMeMDI.MenuPrincipal.MenuItems(i), Gui.Forms.WinMenuItem).ChangeColor()
            Next
            m_frmMeMDI.ResumeLayout(True)

            ' The count check keeps SelectedTab from being Nothing; only the selected tab's form
            ' is recoloured, the other open tabs are not touched here.
            If m_frmMeMDI.tabctlpestanias.TabPages.Count > 0 Then 'Modificado 31/05/2012
                CType(m_frmMeMDI.tabctlpestanias.SelectedTab, WinTabPage).FormToShow.ChangeColor()
                m_frmMeMDI.ResumeLayout(True)
            End If

            'Controlando la visibilidad del panel menu contextual
            If Generic.ServiceComponents.Utilities.RGBToColorString(m_frmMeMDI.panelMenuContextual.BackColor) = Generic.ServiceComponents.Utilities.RGBToColorString(Generic.ServiceComponents.Utilities.ColorStringToRGB("121,148,172")) AndAlso m_frmMeMDI.tabctlpestanias.TabPages.Count = 0 Then
                m_frmMeMDI.GrupoMenusContextuales.Hide()
                m_frmMeMDI.imgNoMenuContextual.Visible = True
            Else
            End If

            ' The separator colour is read from the user colour settings each time, so it follows
            ' whatever the colour dialog just saved.
            m_frmMeMDI.WinPanelSeparadorToolbar.BackColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(Gui.Forms.ColoresDeUsuario.ColorSeparadorToolBarSolapas)

        Catch lsex As Generic.Log.LogSavedException
            '######################
            Throw lsex
            '######################
        Catch ex As Exception
            '#########################
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            ' The original exception was already logged, so callers receive only the marker
            ' exception.
            Throw New Generic.Log.LogSavedException
            '#########################
        End Try
    End Sub

    ''' <summary>
    ''' Shows the user colour dialog and disposes it afterwards.
    ''' </summary>
    Friend Sub MenuHerramientasColoresUsuario()
        Dim frm_ColoresUsuario As FormColoresUsuario = Nothing
        Try
            frm_ColoresUsuario = New FormColoresUsuario()
            frm_ColoresUsuario.ChangeLanguage(Generic.Resources.ResourcesPool.Manager)
            frm_ColoresUsuario.ChangeColor()
            ' The dialog is cut to a fixed height only when the constant is false and the user
            ' also lacks the EvlaRex permission.
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA AndAlso _
             Not PermisosUsuario.TienePermisosPara(Funcionalidades.EvlaRex) Then
                frm_ColoresUsuario.Height = 420
            End If
            AddHandler frm_ColoresUsuario.Aceptar, AddressOf Me.ChangeColor
            If frm_ColoresUsuario.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            End If
            ' The dialog is disposed in the Finally block, whether or not an exception is thrown.

        Catch lse As Generic.Log.LogSavedException
            ' A LogSavedException was logged where it was raised, so it is only shown to the user
            ' here.
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, lse.Message)
            '#######################
        Catch ex As Exception
            '######################
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, Generic.Resources.ResourcesPool.GetString("TextErrCambiarIdioma"))
            '##########################
        Finally
            If frm_ColoresUsuario IsNot Nothing Then
                frm_ColoresUsuario.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Each image's index is its position in the list, so inserting or reordering an Add shifts the
    ''' index of every icon after it.
    ''' </summary>
    Friend Sub InicializarImageList()
        Try
            With m_frmMeMDI.ImageListIconos
                ' Clearing first keeps repeated calls from appending duplicates and moving the
                ' indexes.
                .Images.Clear()
                .ImageSize = New System.Drawing.Size(16, 16)

                m_frmMeMDI.ImageListIconos.Images.Add(Generic.Resources.ResourcesPool.GetBitmap("imgIconoDocumentoNoEditablebmp"))
                m_frmMeMDI.ImageListIconos.Images.Add(Generic.Resources.ResourcesPool.GetBitmap("imgIconoDocumentoEditablebmp"))
                m_frmMeMDI.ImageListIconos.Images.Add(Generic.Resources.ResourcesPool.GetBitmap("imgIconoDocumentoRetenidoBmp"))
                m_frmMeMDI.ImageListIconos.Images.Add(Generic.Resources.ResourcesPool.GetBitmap("imgIconoDocumentoRetenidoEnvioAbiertoBmp"))
                m_frmMeMDI.ImageListIconos.Images.Add(Generic.Resources.ResourcesPool.GetBitmap("imgIconoDocumentoRetenidoEnvioCerradoBmp"))
                m_frmMeMDI.ImageListIconos.Images.Add(Generic.Resources.ResourcesPool.GetBitmap("imgIconoDocumentoVisadoBmp"))
                m_frmMeMDI.ImageListIconos.Images.Add(Generic.Resources.ResourcesPool.GetBitmap("imgIconoDocumentoPreparadoParaRetirarBmp"))
                m_frmMeMDI.ImageListIconos.Images.Add(Generic.Resources.ResourcesPool.GetBitmap("imgIconoDocumentoRetiradoBmp"))
                m_frmMeMDI.ImageListIconos.Images.Add(Generic.Resources.ResourcesPool.GetBitmap("imgIconoDocumentoCorregidoEnvioCerradoBmp"))

                ' ImagesLists receives a reference to this same ImageList instance, so later
                ' changes to the form's list are seen through it too.
                ImagesLists.ImageListDocumentos = m_frmMeMDI.ImageListIconos

            End With
        Catch lsex As Generic.Log.LogSavedException
            '######################
            Throw lsex
            '######################
        Catch ex As Exception
            '#########################
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
            '#########################
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' When an executable with that name sits in the startup folder, it is copied one level up,
    ''' overwriting any older copy; old desktop entries are removed, a new shortcut to the
    ''' parent-folder copy is made and the startup copy is deleted. Any exception is swallowed.
    ''' </summary>
    Private Sub SustituirEjecutableFramework1()
        Try
            If (System.IO.File.Exists(System.IO.Path.Combine(Application.StartupPath, "TorneRa.exe"))) Then
                System.IO.File.Copy(System.IO.Path.Combine(Application.StartupPath, "TorneRa.exe"), System.IO.Path.Combine(System.Windows.Forms.Application.StartupPath & "\..\", "TorneRa.exe"), True)
                ' The pattern delete runs before the shortcut is created, otherwise it would also
                ' remove the new .lnk.
                Generic.ServiceComponents.IOUtils.DeleteFilesWithExtensionInDirectories(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), "TorneRa*", False)
                CreateShortCut("TorneRa 2014", System.Windows.Forms.Application.StartupPath & "\..\TorneRa.Exe", True)
                System.IO.File.Delete(System.IO.Path.Combine(Application.StartupPath, "TorneRa.exe"))
            End If
            ' Recreates the desktop shortcut if it is missing, even when no executable was moved.
            If (Not System.IO.File.Exists(System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), "TorneRa 2014.lnk"))) Then
                CreateShortCut("TorneRa 2014", System.Windows.Forms.Application.StartupPath & "\..\TorneRa.Exe", True)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Creates a .lnk file through the WScript.Shell COM object with late binding. The description
    ''' is set to the link name, and the icon is taken from the target file.
    ''' </summary>
    Private Sub CreateShortCut( _
            ByVal strLinkName_ As String, _
            ByVal strTargetPath_ As String, _
            ByVal blnDesktop_ As Boolean, _
            Optional ByVal strPath_ As String = "", _
            Optional ByVal strArguments_ As String = "", _
            Optional ByVal strDescription_ As String = "", _
            Optional ByVal strHotKey_ As String = "", _
            Optional ByVal strIconLocation_ As String = "", _
            Optional ByVal strWorkingDirectory_ As String = "" _
                        )

        Dim objShortcut As Object
        Dim objShell As Object = CreateObject("WScript.shell")

        Dim dir As Object

        If blnDesktop_ Then
            dir = objShell.SpecialFolders("Desktop")
            objShortcut = objShell.CreateShortcut(dir & "\" & strLinkName_ & ".lnk")
        Else
            ' With an empty strPath_ the path becomes "\name.lnk", which resolves against the root
            ' of the current drive.
            objShortcut = objShell.CreateShortcut(strPath_ & "\" & strLinkName_ & ".lnk")
        End If

        With objShortcut
            'Establece las propiedades
            .Description = strLinkName_
            .HotKey = strHotKey_
            .TargetPath = strTargetPath_
            ' In Windows Script Host, style 1 opens the target in a normal window.
            .WindowStyle = 1
            .WorkingDirectory = strWorkingDirectory_
            ' The ",0" suffix selects the first icon resource in the target executable.
            .IconLocation = strTargetPath_ & ",0"
            'Guarda el objeto
            .Save()
        End With
    End Sub

End Class
