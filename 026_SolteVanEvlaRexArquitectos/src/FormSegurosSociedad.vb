' Shows and edits the insurance records ("Seguros") of one colegiado, identified by the integer id
' given to the constructor, and hands nearly all real work to a FormSegurosSociedadCode object
' created for this form. The constructor stores the id, builds the designer controls, assigns
' resource keys, creates the companion object and then builds a context menu whose items, like the
' buttons, radio button, number box and search panel, each forward to a matching companion method.
' Every handler uses the same error pattern: a LogSavedException is shown with its own message,
' while any other exception is saved to the remote log and only the default error text is shown.
' The companion's FormShow event is passed on to OnFormShow, and selections are re-raised to
' IBuscador consumers through ElementosSelecionados.
Imports Generic.DataManager
Imports System.Data.SqlClient
Imports Generic.ServiceComponents
Imports Generic.ServiceComponents.Utilities
Imports Generic.ServiceComponents.Structures
Imports Generic.UtilityForms
Imports Generic.Resources
Imports Generic.Log
Imports Syncfusion.Windows.Forms.Grid
Imports Gui.Forms
Imports Gui
Imports SolteVan.EvlaRex
Imports SolteVan.ComponentesDeServidor
Imports Generic
Imports SolteVan.ComponentesDeServidor.Arquitectos
Partial Public Class FormSegurosSociedad
    Implements Generic.Resources.IResourceKeys
    Implements Gui.Forms.IContextMenuProvider
    Implements IBuscador

    ''' <summary>
    ''' Group of context menus built by InitWXPContextMenu and returned by WinContextMenu; it stays
    ''' Nothing until the constructor reaches that call.
    ''' </summary>
    Private m_WXPcontextMenu As WinXPContextMenuGroup
    ''' <summary>
    ''' The menu items are kept in fields so code in the same assembly can reach them after
    ''' InitWXPContextMenu has created them.
    ''' </summary>
    Protected Friend WinMenuIrAFicha As WinXPContextMenuItem
    Protected Friend WinMenuNuevoSeguro As WinXPContextMenuItem
    Protected Friend WinMenuEliminarSeguro As WinXPContextMenuItem
    ''' <summary>
    ''' RefrescarPantalla reads this item's Enabled state to decide whether a refresh runs at all.
    ''' </summary>
    Protected Friend WithEvents WinMenuRefrescar As WinXPContextMenuItem

    ''' <summary>
    ''' Declared WithEvents so its FormShow event reaches the handler at the end of the class. It is
    ''' assigned only after InitializeComponent, so any control event raised while the designer code
    ''' runs finds it Nothing.
    ''' </summary>
    Private WithEvents m_oMeFormSegurosSociedadCode As FormSegurosSociedadCode

    ''' <summary>
    ''' Raised only from LevantarElementosSeleccionados, which passes its two arguments through
    ''' unchanged.
    ''' </summary>
    Public Event ElementosSelecionados(ByVal iEntidadBuscada As SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesBuscables, ByVal DataRowsCollection As System.Collections.ArrayList) Implements IBuscador.ElementosSelecionados

    ''' <summary>
    ''' Id of the colegiado this window belongs to; it is used in FormId and again in the window
    ''' title on every language change.
    ''' </summary>
    Friend m_iIdColegiado As Integer

    ''' <summary>
    ''' The order matters: the id and FormId are set before the controls exist, the companion is
    ''' created after the resource keys, and the menu is built last because its items point at
    ''' handlers that call the companion.
    ''' </summary>
    Public Sub New(ByVal iIdColegiado As Integer)
        MyBase.New()

        'Llamada requerida por el Diseñador de Formularios Windows.
        m_iIdColegiado = iIdColegiado
        ' For id 42 the string ends in ": 42", so each colegiado gets its own FormId.
        FormId = "Segs. " & ResourcesPool.GetString("TextColegiado") & ": " & iIdColegiado
        InitializeComponent()

        'Añadir cualquier inicialización después de la llamada a InitializeComponent()
        'Inicializar las claves de los recursos
        SetResourceKeys()
        ' The companion receives this form, so it works on the same controls and fields.
        m_oMeFormSegurosSociedadCode = New FormSegurosSociedadCode(Me)

        'Crear menu contextual
        InitWXPContextMenu()

    End Sub

    ''' <summary>
    ''' Exposes the group built in InitWXPContextMenu; before that call it returns Nothing.
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
        Get
            Return m_WXPcontextMenu
        End Get
    End Property

#Region "Menu contextual"

    ''' <summary>
    ''' Inicializa el menú contextual de la ventana
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitWXPContextMenu()
        ' Builds two menus in one group: a "TextSeguros" menu with go-to-record, new and delete
        ' items, then a "TextOtros" menu holding only refresh.
        Dim menuGroup As WinXPContextMenuGroup
        Dim menu As WinXPContextMenu

        menuGroup = New WinXPContextMenuGroup()

        menu = New WinXPContextMenu
        menu.ResourceKeyForText = "TextSeguros"
        ' Each AddMenuItem call takes a resource key for the item text and the handler to run when
        ' the item is chosen.
        Me.WinMenuIrAFicha = menu.AddMenuItem("TextIrAFicha", AddressOf MenuAbrirFichaOrganismo)
        Me.WinMenuNuevoSeguro = menu.AddMenuItem("TextNuevo", AddressOf MenuNuevoSeguro)
        Me.WinMenuEliminarSeguro = menu.AddMenuItem("TextEliminar", AddressOf MenuEliminarSeguro)
        menuGroup.AddContextMenu(menu)

        menu = New WinXPContextMenu()
        menu.ResourceKeyForText = "TextOtros"
        Me.WinMenuRefrescar = menu.AddMenuItem("TextRefrescar", AddressOf MenuRefrescar)

        ' Only the refresh item is given a picture.
        Me.WinMenuRefrescar.ResourceKeyForPicture = "imgRefrescar"
        Me.WinMenuRefrescar.PictureVisible = True
        menuGroup.AddContextMenu(menu)

        ' The field is assigned only after both menus have been added, so WinContextMenu never
        ' returns a half-built group.
        Me.m_WXPcontextMenu = menuGroup

    End Sub

#End Region

#Region "Resources"

    Private Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        ' Only resource keys are assigned here, not texts; an exception is caught and shown so the
        ' constructor still goes on to create the companion and the menu.
        Try
            Me.lblSuma.ResourceKeyForText = "TextSuma"
            Me.lblFechaInicial.ResourceKeyForText = "TextFechaInicialVigencia"
            Me.lblFechaFinal.ResourceKeyForText = "TextFechaFinalVigencia"
            Me.lblVigencia.ResourceKeyForText = "TextVigenciaSeguro"
            Me.lblCIFEliminacion.ResourceKeyForText = "TextCompañia"

            Me.WinButtonAceptar.ResourceKeyForText = "TextAceptar"
            Me.WinButtonCancelar.ResourceKeyForText = "TextCancel"
            Me.WinButtonAceptarEliminacion.ResourceKeyForText = "TextAceptar"
            Me.WinButtonCancelarEliminacion.ResourceKeyForText = "TextCancel"

            Me.grpDatos.ResourceKeyForText = "TextDatosSeguro"
            Me.grpDatosEliminacion.ResourceKeyForText = "TextDatosSeguroEliminacion"

            Me.lblTipoBorrado.ResourceKeyForText = "TextTipoBorrado"

            Me.rbtVigentes.ResourceKeyForText = "TextVigentes"
            Me.rbtEliminados.ResourceKeyForText = "TextHistorico"

            ' The group box inside the embedded UcDatosOrganismo1 control is keyed as well, so it
            ' follows the language like the form's own controls.
            Me.UcDatosOrganismo1.WinGroupBoxDatos.ResourceKeyForText = "TextCompañia"
            Me.lblEuros.ResourceKeyForText = "TextLabelEuros"
        Catch oEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The base runs first, so the title assigned afterwards, for example the "TextSeguros" text
    ''' followed by " Col. 42", is the last value given to Text in this call.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            MyBase.ChangeLanguage(oMultiLanguage)
            Me.Text = ResourcesPool.GetString("TextSeguros") & " Col. " & m_iIdColegiado
        Catch oEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

#End Region

#Region "Events Handlers"


    ''' <summary>
    ''' The menu handlers below are thin wrappers: each forwards to the companion method of the same
    ''' purpose and shows any error instead of letting it leave the event.
    ''' </summary>
    Friend Sub MenuNuevoSeguro(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormSegurosSociedadCode.MenuNuevoSeguro()
        Catch oEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Friend Sub MenuEliminarSeguro(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormSegurosSociedadCode.MenuEliminarSeguro()
        Catch oEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Protected rather than Friend; besides the menu it is reached from RefrescarPantalla, and
    ''' both cancel buttons run the same Refrescar.
    ''' </summary>
    Protected Sub MenuRefrescar(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormSegurosSociedadCode.Refrescar()
        Catch oEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Friend Sub MenuAbrirFichaOrganismo(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormSegurosSociedadCode.MenuAbrirFichaOrganismo()
        Catch oEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Forwards to the companion's history toggle with the same error handling as the other
    ''' handlers.
    ''' </summary>
    Friend Sub MenuVerOcultarHistorico(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormSegurosSociedadCode.MenuVerOcultarHistorico()
        Catch oEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Both calls share one Try, so if FormSegurosSociedad_Load throws, CompruebaFechaSeguro is
    ''' skipped for this load.
    ''' </summary>
    Private Sub FormSegurosSociedad_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            m_oMeFormSegurosSociedadCode.FormSegurosSociedad_Load()
            m_oMeFormSegurosSociedadCode.CompruebaFechaSeguro()
        Catch oEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Saving the entered data is left entirely to the companion.
    ''' </summary>
    Private Sub WinButtonAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinButtonAceptar.Click
        Try
            m_oMeFormSegurosSociedadCode.WinButtonAceptar_Click()
        Catch oEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Cancel does not undo field by field; it runs the same Refrescar as the refresh menu.
    ''' </summary>
    Private Sub WinButtonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinButtonCancelar.Click
        Try
            m_oMeFormSegurosSociedadCode.Refrescar()
        Catch oEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Raised by txtSuma when its text is not a number; the box and the message go to the
    ''' companion, which decides how to report it.
    ''' </summary>
    Private Sub txtSuma_TextIsNotNumberException(ByVal sMessage As String) Handles txtSuma.TextIsNotNumberException
        Try
            m_oMeFormSegurosSociedadCode.TextIsNotNumberException(txtSuma, sMessage)
        Catch oEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' CheckedChanged can fire during InitializeComponent, before the companion exists, so the call
    ''' is skipped while the field is still Nothing.
    ''' </summary>
    Private Sub WinRbtVigentes_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtVigentes.CheckedChanged
        Try
            If Not m_oMeFormSegurosSociedadCode Is Nothing Then
                m_oMeFormSegurosSociedadCode.WinRbtVigentes_CheckedChanged()
            End If
        Catch oEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The delete confirmation is handled by the companion; this wrapper only adds the error
    ''' handling.
    ''' </summary>
    Private Sub WinButtonAceptarEliminacion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinButtonAceptarEliminacion.Click
        Try
            m_oMeFormSegurosSociedadCode.WinButtonAceptarEliminacion_Click()
        Catch oEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Cancelling a deletion also just refreshes, exactly like WinButtonCancelar.
    ''' </summary>
    Private Sub WinButtonCancelarEliminacion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinButtonCancelarEliminacion.Click
        Try
            m_oMeFormSegurosSociedadCode.Refrescar()
        Catch oEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Search results are passed to the companion with all six arguments unchanged, including the
    ''' ordering column and direction.
    ''' </summary>
    Private Sub PanelBusquedaSencilla_ResultadosDisponibles(ByVal dTablaResultados As System.Data.DataTable, ByVal iCuentaResultados As Integer, ByVal dColumnasBasicas As System.Collections.ArrayList, ByVal sFiltro As String, ByVal iOrderingColumn As Integer, ByVal iOrderingDirection As Generic.ServiceComponents.Utilities.DataOrdering) Handles PanelBusquedaSencilla.ResultadosDisponibles
        Try
            m_oMeFormSegurosSociedadCode.PanelBusquedaSencilla_ResultadosDisponibles(dTablaResultados, iCuentaResultados, dColumnasBasicas, sFiltro, iOrderingColumn, iOrderingDirection)
        Catch oEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The entity code from the search panel is forwarded as received.
    ''' </summary>
    Private Sub PanelBusquedaSencilla_MostrarBusquedaAvanzada(ByVal iEntidad As Integer) Handles PanelBusquedaSencilla.MostrarBusquedaAvanzada
        Try
            m_oMeFormSegurosSociedadCode.PanelBusquedaSencilla_MostrarBusquedaAvanzada(iEntidad)
        Catch oEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Implements IBuscador by re-raising the event, so an exception thrown by any subscriber is
    ''' caught and shown here rather than reaching the caller.
    ''' </summary>
    Friend Sub LevantarElementosSeleccionados(ByVal iEntidadBuscada As SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesBuscables, ByVal DataRowsCollection As System.Collections.ArrayList) Implements IBuscador.LevantarElementosSeleccionados
        Try
            RaiseEvent ElementosSelecionados(iEntidadBuscada, DataRowsCollection)
        Catch oEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Handles the companion's FormShow event and passes the form and its child flag straight to
    ''' the inherited OnFormShow.
    ''' </summary>
    Private Sub m_oMeFormFichaSeguroCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_oMeFormSegurosSociedadCode.FormShow
        Try
            OnFormShow(frm, bTieneHijos)
        Catch oEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing while the refresh menu item is disabled. The wait cursor is set only when a
    ''' refresh runs, but Finally resets the cursor to default in every case, including when the
    ''' refresh is skipped.
    ''' </summary>
    Public Overrides Sub RefrescarPantalla(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If WinMenuRefrescar.Enabled Then
                Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                ' MenuRefrescar catches its own exceptions, so errors from Refrescar are shown
                ' there and seldom reach the catches below.
                MenuRefrescar(sender, e)
            End If
        Catch oEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

End Class
