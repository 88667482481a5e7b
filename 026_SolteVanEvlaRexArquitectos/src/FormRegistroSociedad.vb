' A WinForms screen for one colegiado's company register entries, where all real behaviour lives
' in a FormRegistroSociedadCode helper that the constructor creates with a reference to the form.
' The form builds the context menu, assigns resource keys to its controls, and forwards each menu
' click, button click, Load and radio-button change to the matching helper method. Every handler
' uses the same guard: a LogSavedException shows its own message under the default error, and any
' other exception is logged remotely first and then shown as the default error. The helper raises
' FormShow back to the form, which passes it on to OnFormShow.
Imports Generic.Log.Client
Imports Generic.Databases
Imports Generic.Resources
Imports Generic.Log
Imports Gui.Forms

Public Class FormRegistroSociedad
    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys
    Implements Gui.Forms.IContextMenuProvider
#Region "Menus"
    ''' <summary>
    ''' Backs WinContextMenu and stays Nothing until InitWXPContextMenu runs at the end of the
    ''' constructor, so any read before then gets Nothing.
    ''' </summary>
    Private m_WXPcontextMenu As Gui.Forms.WinXPContextMenuGroup


    ''' <summary>
    ''' Hands the menu group out as a WinPanel, so callers see the group through the interface
    ''' rather than through the field.
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
        Get
            Return m_WXPcontextMenu
        End Get
    End Property

    ''' <summary>
    ''' One variable is reused for each group, but each group is added to m_WXPcontextMenu before
    ''' the variable is pointed at a new instance, so every group stays registered. The result is
    ''' three groups when TORNERA is False and two otherwise.
    ''' </summary>
    Private Sub InitWXPContextMenu()
        m_WXPcontextMenu = New Gui.Forms.WinXPContextMenuGroup

        Dim wXPContextMenuGrupo1 As Gui.Forms.WinXPContextMenu = New Gui.Forms.WinXPContextMenu
        wXPContextMenuGrupo1.ResourceKeyForText = "TextRegistroMercantil"
        ' These two items are kept in Friend fields, so other code in the assembly can reach them
        ' after the menu is built.
        WinMenuNuevaInscripcion = wXPContextMenuGrupo1.AddMenuItem("TextNuevaInscripcion", New EventHandler(AddressOf MenuNuevaInscripcion))
        WinMenuEliminarInscripcion = wXPContextMenuGrupo1.AddMenuItem("TextEliminarInscripcion", New EventHandler(AddressOf MenuEliminarInscripcion))
        m_WXPcontextMenu.AddContextMenu(wXPContextMenuGrupo1)

        ' The documentation group is only added when TORNERA is False. Its item is not
        ' kept in a field, unlike the other menu items.
        If SolteVan.ComponentesDeServidor.Constantes.TORNERA = False Then
            wXPContextMenuGrupo1 = New Gui.Forms.WinXPContextMenu
            wXPContextMenuGrupo1.Name = "WXPCtxtMenuDocumentacion"
            wXPContextMenuGrupo1.ResourceKeyForText = "TextDocumentacion"
            wXPContextMenuGrupo1.AddMenuItem("TextDocumentacion", New EventHandler(AddressOf MenuDocumentacion))
            m_WXPcontextMenu.AddContextMenu(wXPContextMenuGrupo1)
        End If

        ' A fresh instance is required here, because reusing the previous group would append
        ' "Otros" items to a group already added above.
        wXPContextMenuGrupo1 = New Gui.Forms.WinXPContextMenu
        wXPContextMenuGrupo1.ResourceKeyForText = "TextOtros"
        WinMenuRefrescar = wXPContextMenuGrupo1.AddMenuItem("TextRefrescar", New EventHandler(AddressOf MenuRefrescar))
        ' The refresh item is the only one given a picture; ResourceKeyForPicture names the image,
        ' and PictureVisible is needed for it to show.
        WinMenuRefrescar.ResourceKeyForPicture = "imgRefrescar"
        WinMenuRefrescar.PictureVisible = True
        m_WXPcontextMenu.AddContextMenu(wXPContextMenuGrupo1)
    End Sub
#End Region

    ''' <summary>
    ''' Steps run in a fixed order: the id and FormId first, then the controls, their keys, the
    ''' helper and finally the menu. With id 42, FormId becomes the "TextColegiado" text followed by
    ''' ": 42".
    ''' </summary>
    Public Sub New(ByVal iIdColegiado As Integer)
        MyBase.New()
        m_iIdColegiado = iIdColegiado
        FormId = ResourcesPool.GetString("TextColegiado") & ": " & iIdColegiado

        InitializeComponent()
        SetResourceKeys()
        ' The helper is built only after InitializeComponent and SetResourceKeys, so the controls
        ' it receives through Me already exist and carry their keys.
        m_oMeFormRegistroSociedadCode = New FormRegistroSociedadCode(Me)
        InitWXPContextMenu()
    End Sub
    ''' <summary>
    ''' Only assigns keys and does not translate. If one assignment throws, the keys after it stay
    ''' unset, because a single Try wraps all of them.
    ''' </summary>
    Private Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Try
            lblLugar.ResourceKeyForText = "CAMPO.DIETAS_Hoja_Dietas.Lugar"
            lblFechaEscrituras.ResourceKeyForText = "TextFechaEscrituras"
            lblFechaInscripcion.ResourceKeyForText = "TextFechaInscripcion"
            lblNotario.ResourceKeyForText = "TextNotarioAutorizante"
            lblRegistroMercantil.ResourceKeyForText = "TextRegistroMercantil"
            grpDatosEliminacion.ResourceKeyForText = "TextDatosEliminacionRegistro"
            grpInscripcionMercantil.ResourceKeyForText = "textInscripcionMercantil"
            rbtEliminados.ResourceKeyForText = "TextHistorico"
            rbtVigentes.ResourceKeyForText = "TextVigentes"

            WinButtonAceptar.ResourceKeyForText = "TextAceptar"
            WinButtonCancelar.ResourceKeyForText = "TextCancel"
            WinButtonAceptarEliminacion.ResourceKeyForText = "TextAceptar"
            WinButtonCancelarEliminacion.ResourceKeyForText = "TextCancel"
            lblTipoBorrado.ResourceKeyForText = "TextTipoBorrado"
            WinLabelNumeroProtocolo.ResourceKeyForText = "TextNumeroProtocolo"
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError(), exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError())
        End Try
    End Sub
    ''' <summary>
    ''' The base class applies the language first, then the title is rebuilt and the helper is told.
    ''' With id 42 the title is the "TextRegistro" text followed by " Soc. 42".
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            MyBase.ChangeLanguage(oMultiLanguage)
            Text = ResourcesPool.GetString("TextRegistro") + " Soc. " & m_iIdColegiado
            m_oMeFormRegistroSociedadCode.ChangeLanguage(oMultiLanguage)
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError(), exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError())
        End Try
    End Sub

#Region "Menus"
    ''' <summary>
    ''' RefrescarPantalla reads this item's Enabled state to decide whether an external refresh
    ''' request does anything.
    ''' </summary>
    Friend WithEvents WinMenuRefrescar As Gui.Forms.WinXPContextMenuItem

    ''' <summary>
    ''' Shared by the refresh menu item and RefrescarPantalla. It catches its own errors, so callers
    ''' never see an exception from Refrescar.
    ''' </summary>
    Private Sub MenuRefrescar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormRegistroSociedadCode.Refrescar()
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError(), exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError())
        End Try
    End Sub

    Friend WinMenuNuevaInscripcion As Gui.Forms.WinXPContextMenuItem

    Private Sub MenuNuevaInscripcion(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormRegistroSociedadCode.MenuNuevaInscripcion()
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError(), exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError())
        End Try
    End Sub

    Friend WinMenuEliminarInscripcion As Gui.Forms.WinXPContextMenuItem

    Private Sub MenuEliminarInscripcion(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormRegistroSociedadCode.MenuEliminarInscripcion()
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError(), exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError())
        End Try
    End Sub
    Private Sub MenuVerOcultarHistorico(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormRegistroSociedadCode.MenuVerOcultarHistorico()
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError(), exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError())
        End Try
    End Sub

#End Region


    ''' <summary>
    ''' Declared WithEvents so the Handles clause on m_oMeForm_FormShow can subscribe to the
    ''' helper's FormShow event.
    ''' </summary>
    Private WithEvents m_oMeFormRegistroSociedadCode As FormRegistroSociedadCode

    ''' <summary>
    ''' Relays the helper's request unchanged, including bTieneHijos, so showing child forms goes
    ''' through the base class's OnFormShow.
    ''' </summary>
    Private Sub m_oMeForm_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_oMeFormRegistroSociedadCode.FormShow
        Try
            OnFormShow(frm, bTieneHijos)
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError(), exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError())
        End Try
    End Sub

    ''' <summary>
    ''' The Load handler only delegates, so all initial data loading happens inside the helper.
    ''' </summary>
    Private Sub FormRegistroSociedad_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            m_oMeFormRegistroSociedadCode.FormRegistroSociedad_Load()
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError(), exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError())
        End Try

    End Sub

    ''' <summary>
    ''' Set once in the constructor before anything else, and later reused to build the title in
    ''' ChangeLanguage.
    ''' </summary>
    Friend m_iIdColegiado As Integer

    Private Sub WinRbtVigentes_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtVigentes.CheckedChanged
        Try
            ' CheckedChanged can fire while InitializeComponent sets the radio buttons, before the
            ' helper exists; this check skips those early events.
            If Not m_oMeFormRegistroSociedadCode Is Nothing Then
                m_oMeFormRegistroSociedadCode.WinRbtVigentes_CheckedChanged()
            End If
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError(), exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError())
        End Try
    End Sub

    Private Sub WinButtonAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinButtonAceptar.Click
        Try
            m_oMeFormRegistroSociedadCode.WinButtonAceptar_Click()
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError(), exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError())
        End Try
    End Sub

    ''' <summary>
    ''' Both cancel buttons reuse Refrescar rather than a dedicated cancel routine, so cancelling
    ''' reloads the screen the same way the refresh menu does.
    ''' </summary>
    Private Sub WinButtonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinButtonCancelar.Click
        Try
            m_oMeFormRegistroSociedadCode.Refrescar()
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError(), exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError())
        End Try
    End Sub

    ''' <summary>
    ''' Only the elimination Accept button reaches WinButtonAceptarEliminacion_Click; the plain
    ''' Accept button goes to a separate helper method.
    ''' </summary>
    Private Sub WinButtonAceptarEliminacion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinButtonAceptarEliminacion.Click
        Try
            m_oMeFormRegistroSociedadCode.WinButtonAceptarEliminacion_Click()
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError(), exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError())
        End Try
    End Sub

    Private Sub WinButtonCancelarEliminacion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinButtonCancelarEliminacion.Click
        Try
            m_oMeFormRegistroSociedadCode.Refrescar()
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError(), exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError())
        End Try
    End Sub

    ''' <summary>
    ''' Reachable only when the documentation group was added to the menu, which depends on TORNERA.
    ''' </summary>
    Private Sub MenuDocumentacion(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormRegistroSociedadCode.MenuDocumentacion()
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError(), exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError())
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing, apart from setting the cursor back, when the refresh item is disabled. When it
    ''' is enabled, it runs the same path as the menu click, so errors from Refrescar are already
    ''' reported inside MenuRefrescar.
    ''' </summary>
    Public Overloads Overrides Sub RefrescarPantalla(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If WinMenuRefrescar.Enabled Then
                Me.Cursor = Cursors.WaitCursor
                Call MenuRefrescar(sender, e)
            End If
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError(), exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError())
        Finally
            ' Runs on every path, including when refresh was skipped or an exception was caught,
            ' so the wait cursor never stays on.
            Me.Cursor = Cursors.Default
        End Try
    End Sub
End Class
