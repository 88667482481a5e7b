' A Windows form for managing authorized users that hands almost all of its behavior to a
' FormArqAutorizadosCode object created in its constructor. Each button, load and context-menu
' handler forwards to one method on that object inside the same guard. A LogSavedException is
' shown with its own message, while any other exception is first saved to the remote log and then
' shown with only the default error. The constructor runs InitializeComponent, then assigns
' resource keys, then builds the context menu, and creates the code object last. That object's
' FormShow event is routed back through OnFormShow.
Imports Gui
Imports Gui.Forms
Imports Generic.Log
Imports Generic.Resources
Imports Generic.Log.Client

Partial Public Class FormArqAutorizados
    Implements IResourceKeys
    Implements IContextMenuProvider

    Private m_iIdExpediente As Integer
    Private m_sExpedienteCodigo As String
    ''' <summary>
    ''' Built once by InitWXPContextMenu during construction and returned as is by WinContextMenu,
    ''' so the host always receives this same group.
    ''' </summary>
    Private m_WXPcontextMenu As WinXPContextMenuGroup

    ''' <summary>
    ''' WithEvents makes the Handles clause on m_frmFormCode_FormShow attach as soon as the
    ''' constructor assigns this field. Until then the field is Nothing, so every forwarding handler
    ''' relies on construction having finished.
    ''' </summary>
    Friend WithEvents m_oMeFormArqAutorizadosCode As FormArqAutorizadosCode

    Public ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
        Get
            Return m_WXPcontextMenu
        End Get
    End Property

    ''' <summary>
    ''' The group holds a single context menu whose title key is TextVacio. The refresh item is
    ''' always added, with its picture shown, and the delete item is added only for one connected
    ''' user.
    ''' </summary>
    Private Sub InitWXPContextMenu()
        m_WXPcontextMenu = New WinXPContextMenuGroup   'Creem el panell on ficarem tots els menús contextuals
        Dim contextMenu As WinXPContextMenu
        contextMenu = New WinXPContextMenu
        contextMenu.ResourceKeyForText = "TextVacio"

        Dim nuevoItem As WinXPContextMenuItem
        nuevoItem = contextMenu.AddMenuItem("TextRefrescar", AddressOf Me.Refrescar)
        nuevoItem.ResourceKeyForPicture = "imgRefrescar"
        nuevoItem.PictureVisible = True
        ' ToLower makes the match case-insensitive, so "UserWebCall" and "USERWEBCALL" both get
        ' the delete item, and any other user sees only refresh. The check runs once, at
        ' construction, so a later change of the connected user does not alter this menu.
        If EvlaRex.EstadoDeUsuario.UsuarioConectado.ToLower = "userwebcall" Then
            ' Unlike the refresh item, this item gets no picture key.
            nuevoItem = contextMenu.AddMenuItem("TextEliminarAutorizado", AddressOf Me.EliminarAutorizado)
        End If
        m_WXPcontextMenu.AddContextMenu(contextMenu)
    End Sub


    Public Sub New()

        ' Llamada necesaria para el Diseñador de Windows Forms.
        InitializeComponent()

        ' Pone los strings en el idioma en que se encuentra la aplicación. Los textos
        ' se deben poner en el evento ChangeLanguage.
        SetResourceKeys()

        ' Creamos el menú contextual
        InitWXPContextMenu()

        ' Created after the menu because the menu delegates only call into this object when
        ' clicked. The assignment is therefore in time for any menu use.
        m_oMeFormArqAutorizadosCode = New FormArqAutorizadosCode(Me)

        ' Agregue el código de inicialización después de la llamada a InitializeComponent

    End Sub

    ''' <summary>
    ''' Only resource keys are set here; the text itself is resolved from these keys in the current
    ''' language, as the constructor comment notes. Every save/cancel pair across the form's
    ''' sections shares the TextAceptar and TextCancelar keys.
    ''' </summary>
    Private Overloads Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys

        Me.ResourceKeyForText = "TextGestionAutorizados"

        Me.buttonGuardar.ResourceKeyForText = "TextAceptar"
        Me.buttonCancelar.ResourceKeyForText = "TextCancelar"

        Me.buttonGuardarAct.ResourceKeyForText = "TextAceptar"
        Me.buttonCancelarAct.ResourceKeyForText = "TextCancelar"

        Me.buttonDocsGuardar.ResourceKeyForText = "TextAceptar"
        Me.buttonDocsCancel.ResourceKeyForText = "TextCancelar"

        Me.buttonGuardarUsuarios.ResourceKeyForText = "TextAceptar"
        Me.buttonCancelarUsuarios.ResourceKeyForText = "TextCancelar"

        Me.labelAviso.ResourceKeyForText = "TextAvisoAutorizados"
        Me.LabelTipoPeticionToken.ResourceKeyForText = "TextTipoValidacionToken"

        'Strings necesarios para el cambio de idioma
        Me.GroupBoxcertificados.ResourceKeyForText = "TextCertificados"
        Me.chkCopyCertToSystem.ResourceKeyForText = "TextMapearCertificados"
        Me.LabelMbdesde.ResourceKeyForText = "TextTrocearPdfsDesde"
        Me.LabelMb.ResourceKeyForText = "TextMb"
        Me.labelRutaTorneRa.ResourceKeyForText = "TextUbicacion"
        Me.buttonPath.ResourceKeyForText = "TextVacio"
        Me.ButtonGuardarPath.ResourceKeyForText = "TextAceptar"

        Me.labelRutaTorneRa.ResourceKeyForText = "TextCarpetadatos"
    End Sub

    ''' <summary>
    ''' Has the EventHandler shape so that AddressOf can bind it as a menu-item callback; sender and
    ''' e are passed through unchanged.
    ''' </summary>
    Private Sub Refrescar(ByVal sender As Object, ByVal e As EventArgs)
        Try
            m_oMeFormArqAutorizadosCode.MenuRefrescar(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            ' Other exceptions are unlogged, so they are saved remotely before the user sees the
            ' generic message.
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub EliminarAutorizado(ByVal sender As Object, ByVal e As EventArgs)
        Try
            m_oMeFormArqAutorizadosCode.MenuEliminarAutorizado(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' Because the guard catches everything, an error while loading is reported without propagating
    ''' out of the Load event.
    ''' </summary>
    Private Sub FormArqAutorizados_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            m_oMeFormArqAutorizadosCode.FormArqAutorizados_Load()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonGuardar.Click
        Try
            m_oMeFormArqAutorizadosCode.buttonGuardar_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCancelar.Click
        Try
            m_oMeFormArqAutorizadosCode.buttoncancelar_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' Raised by the code object when it asks the form to show another form; frm and bTieneHijos
    ''' reach OnFormShow unchanged.
    ''' </summary>
    Private Overloads Sub m_frmFormCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_oMeFormArqAutorizadosCode.FormShow
        Try
            OnFormShow(frm, bTieneHijos)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The base call does the relanguaging work; this override only adds the standard error guard
    ''' around it.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            MyBase.ChangeLanguage(oMultiLanguage)

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonCancelarAct_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCancelarAct.Click
        Try
            m_oMeFormArqAutorizadosCode.buttoncancelarAct_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' The save button of the Act section maps to the code object's buttonGuardarActExp_Click.
    ''' </summary>
    Private Sub buttonguardarAct_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonGuardarAct.Click
        Try
            m_oMeFormArqAutorizadosCode.buttonGuardarActExp_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub buttonDocsGuardar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonDocsGuardar.Click
        Try
            m_oMeFormArqAutorizadosCode.buttonGuardarDocs_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub buttonDocsCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonDocsCancel.Click
        Try
            m_oMeFormArqAutorizadosCode.buttoncancelarDocs_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub buttonGuardarUsuarios_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonGuardarUsuarios.Click
        Try
            m_oMeFormArqAutorizadosCode.buttonGuardarUsuarios_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuHerramientasRegistrarCapicom(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormArqAutorizadosCode.MenuHerramientasRegistrarCapicom()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    'Invalida el método, para poder controlar los posibles errores personalizados
    Public Overloads Overrides Sub RefrescarPantalla(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            'Cambiamos el cursor
            Me.Cursor = Cursors.WaitCursor
            ' Refrescar carries its own guard, so errors raised by the refresh are reported inside
            ' that call.
            Refrescar(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            'Restauramos el cursor
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Persisting the path is left to buttonGuardarPathRuta; buttonPath_Click only fills the text
    ''' box.
    ''' </summary>
    Private Sub ButtonGuardarPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonGuardarPath.Click
        Try
            m_oMeFormArqAutorizadosCode.buttonGuardarPathRuta()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonPath.Click
        Try
            ' Using disposes the dialog when the block ends, including when an exception leaves
            ' it.
            Using obFolder As New Windows.Forms.FolderBrowserDialog
            obFolder.Description = "Path carpeta Datos"
            ' The picker cannot create folders, so only an existing folder can be selected.
            obFolder.ShowNewFolderButton = False
            If obFolder.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' The chosen path reaches txtpathDatos only when the dialog returns OK and
                ' ValidacionPathDatos accepts it. A cancelled dialog or a rejected path leaves the
                ' previous text in place.
                If m_oMeFormArqAutorizadosCode.ValidacionPathDatos(obFolder.SelectedPath) Then
                    Me.txtpathDatos.Text = obFolder.SelectedPath
                End If
            End If
            End Using
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
End Class
