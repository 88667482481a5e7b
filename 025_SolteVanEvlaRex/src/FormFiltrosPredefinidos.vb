' Windows form for predefined filters that hands nearly all of its work to a
' FormFiltrosPredefinidosCode helper, created in the constructor with a reference back to the
' form. Properties read and write through the helper, and most control event handlers pass their
' sender and arguments to the helper method of the same name. The helper's Busqueda and Cerrar
' events are re-raised as this form's own events, so callers subscribe only to the form. Most
' members wrap their call in the same two-branch handler: a LogSavedException has its message
' shown, and any other exception is written to the remote log before a generic error is shown.
' Localization keys are set in SetResourceKeys and applied again through ChangeLanguage and on
' every visibility change.
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports Generic.Log.Client.Impl
Imports Generic.Log.Client
Imports Gui.Forms
Imports Generic.Resources
Imports Generic.Log
Imports System.ComponentModel
Imports Gui

''' <summary>
''' Inherits the form behaviour of Gui.Forms.WinForm and implements IResourceKeys through
''' SetResourceKeys, which gives each localized control the key for its text.
''' </summary>
Public Class FormFiltrosPredefinidos
    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys
    'Evento de busqueda
    ''' <summary>
    ''' Informar de que la busqueda ha tocado fondo y hay que devolver las consultas
    ''' </summary>
    ''' <param name="sConsultaReal">La consulta real ejecutada en el servidor (para el cod)</param>
    ''' <param name="sConsultaMostradaAlUsuario">La consulta a mostrar al usuario sin datos internos</param>
    Public Event Busqueda(ByVal sConsultaReal As String, ByVal sConsultaMostradaAlUsuario As String)
    'Evento de informar que el cliente quiere cerrar este formulario
    Public Event Cerrar()

    ''' <summary>
    ''' Declared WithEvents so that the Handles clauses below can relay its Busqueda and Cerrar
    ''' events. It stays Nothing if the entity constructor fails before the helper is assigned, and
    ''' Dispose checks for that case.
    ''' </summary>
    Private WithEvents m_FormFiltrosPredefinidosCode As FormFiltrosPredefinidosCode
    ''' <summary>
    ''' Reads the basic column list straight from the helper. If the helper throws, the error is
    ''' shown and execution leaves the Try without a Return, so the caller receives Nothing.
    ''' </summary>
    Public ReadOnly Property ColumnasBasicas() As ArrayList
        Get
            Try
                Return m_FormFiltrosPredefinidosCode.ColumnasBasicas
            Catch oFault As Generic.Log.LogSavedException
                ' A LogSavedException is not written to the remote log again. Its message is shown
                ' together with the default error text.
                WinMsgForm.ShowError(ResourcesPool.DefaultError, oFault.Message)
            Catch oEx As Exception
                ' Any other exception is saved to the remote log first. The user then sees only
                ' the generic error text, not the exception message.
                Client.LogClient.SaveErrorInRemoteLogFile(oEx)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        End Get
    End Property
    ''' <summary>
    ''' The current user is held by the helper, not by the form. A failed read returns Nothing after
    ''' the error is shown, and a failed write is reported and then swallowed, so the caller cannot
    ''' tell that it failed.
    ''' </summary>
    Public Property UsuarioActual() As String
        Get
            Try
                Return m_FormFiltrosPredefinidosCode.UsuarioActual
            Catch oFault As Generic.Log.LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, oFault.Message)
            Catch oEx As Exception
                Client.LogClient.SaveErrorInRemoteLogFile(oEx)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        End Get
        Set(ByVal value As String)
            Try
                m_FormFiltrosPredefinidosCode.UsuarioActual = value
            Catch oFault As Generic.Log.LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, oFault.Message)
            Catch oEx As Exception
                Client.LogClient.SaveErrorInRemoteLogFile(oEx)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Devuelve la entidad(int) sobre el que se hace el filtro
    ''' </summary>
    ''' <value>The entidad del filtro.</value>
    ''' <returns>The tipo de la entidad del filtro predefinido.</returns>
    Public Property EntidadDelFiltro() As Integer
        Get
            Try
                ' If this fails, the getter returns 0, the Integer default, after the error is
                ' shown.
                Return m_FormFiltrosPredefinidosCode.EntidadDelFiltro
            Catch oFault As Generic.Log.LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, oFault.Message)
            Catch oEx As Exception
                Client.LogClient.SaveErrorInRemoteLogFile(oEx)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        End Get
        Set(ByVal value As Integer)
            ' This setter has no Try block, so any exception from the helper reaches the caller
            ' instead of being shown here.
            m_FormFiltrosPredefinidosCode.EntidadDelFiltro = value
        End Set
    End Property
    ''' <summary>
    ''' Expone los identificadores de los filtros selecionados.
    ''' </summary>
    ''' <value>The filas seleccionadas en la tabla.</value>
    ''' <returns> Un arraylist con los identificadores de las filas seleccionadas</returns>
    Public ReadOnly Property FilasSeleccionadas() As ArrayList
        Get
            Try
                ' Returns the helper's list of selected filter identifiers, or Nothing after an
                ' error, so callers should check for Nothing before iterating.
                Return m_FormFiltrosPredefinidosCode.FilasSeleccionadas
            Catch oFault As Generic.Log.LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, oFault.Message)
            Catch oEx As Exception
                Client.LogClient.SaveErrorInRemoteLogFile(oEx)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Constructor for the designer. It builds the controls and then a helper that receives only
    ''' the form reference. Nothing here is wrapped, so a failure while building the form or the
    ''' helper propagates to whoever creates the form.
    ''' </summary>
    Sub New()
        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        ' Add el codigo de inicializacion después de la llamada a InitializeComponent
        Me.ResizeRedraw = True
        ' The helper is created last so that the controls already exist when it receives Me.
        m_FormFiltrosPredefinidosCode = New FormFiltrosPredefinidosCode(Me)
    End Sub
    ''' <summary>
    ''' Si se le pasa el identificador de la tabla los filtros cargados seran los que esten agregados a dicha tabla
    ''' </summary>
    ''' <param name="iEntidad">Identificador de la tabla</param>
    Public Sub New(ByVal iEntidad As SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesBuscables, ByVal sUsuarioActual As String)
        ' Same sequence as the parameterless constructor, but wrapped. A failure is shown to the
        ' user and the form object is still returned, possibly with no helper.
        Try
            ' Llamada necesaria para el diseñador.
            InitializeComponent()
            ' Add el codigo de inicializacion después de la llamada a InitializeComponent
            Me.ResizeRedraw = True
            ' The entity type and user name go straight to the helper. The form keeps no copy of
            ' them and reads them back through EntidadDelFiltro and UsuarioActual.
            m_FormFiltrosPredefinidosCode = New FormFiltrosPredefinidosCode(Me, iEntidad, sUsuarioActual)
        Catch oFault As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oFault.Message)
        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Localizes the base form first, then the filter grid, and then has the helper refill the
    ''' operator combo and the field list so that their entries are rebuilt after the language
    ''' switch.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            ' The base implementation runs before the grid and the lists are refreshed, so the
            ' form's own texts are already switched when the helper refills its controls.
            MyBase.ChangeLanguage(oMultiLanguage)
            Me.oWinDataGridFiltros.ChangeLanguage(oMultiLanguage)
            m_FormFiltrosPredefinidosCode.RellenarComboOperadores()
            m_FormFiltrosPredefinidosCode.RellenarListBoxCampos()
        Catch oFault As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oFault.Message)
        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' The keys are not derived from the control names. buttonCancelar uses TextCerrar while
    ''' buttonEsconder uses TextCancelar, and the two parenthesis buttons use the keys Text( and
    ''' Text).
    ''' </summary>
    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Try
            Me.radioButtonOperadorAND.ResourceKeyForText = "TextY"
            Me.radioButtonOperadorOR.ResourceKeyForText = "TextO"
            Me.checkBoxOperadorNOT.ResourceKeyForText = "TextNO"
            Me.labelFiltrosPredefinidos.ResourceKeyForText = "TextFiltrosPredefinidos"
            Me.labelCampos.ResourceKeyForText = "TextCampos"
            Me.labelConsulta.ResourceKeyForText = "TextConsulta"
            Me.labelOperador.ResourceKeyForText = "TextOperador"
            Me.labelValor.ResourceKeyForText = "TextValor"
            Me.labelNombreNuevoFiltro.ResourceKeyForText = "TextNombreDelFiltro"
            Me.buttonAceptar.ResourceKeyForText = "TextBuscar"
            Me.buttonAniadir.ResourceKeyForText = "TextAnadir"
            Me.buttonCancelar.ResourceKeyForText = "TextCerrar"
            Me.buttonEsconder.ResourceKeyForText = "TextCancelar"
            Me.buttonContar.ResourceKeyForText = "TextContar"
            Me.buttonEliminarFiltro.ResourceKeyForText = "TextEliminar"
            Me.buttonGuardarFiltro.ResourceKeyForText = "TextGuardar"
            Me.buttonLimpiarFiltro.ResourceKeyForText = "TextLimpiar"
            Me.buttonModificarFiltro.ResourceKeyForText = "TextEditar"
            Me.buttonNuevoFiltro.ResourceKeyForText = "TextNuevo"
            Me.buttonPreguntar.ResourceKeyForText = "TextPreguntar"
            Me.groupBoxNuevoFiltro.ResourceKeyForText = "TextEdicionDeFiltro"
            Me.buttonParentesisDerecho.ResourceKeyForText = "Text)"
            Me.buttonParentesisIzquierdo.ResourceKeyForText = "Text("
            Me.labelCuenta.ResourceKeyForText = "TextVacio"
        Catch oFault As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oFault.Message)
        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Shown with the TextCerrar key. It forwards the original sender and arguments to the helper's
    ''' buttonCancelar_Click.
    ''' </summary>
    Private Sub buttonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCancelar.Click
        Try
            m_FormFiltrosPredefinidosCode.buttonCancelar_Click(sender, e)
        Catch oFault As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oFault.Message)
        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Bound to the grid's SelectedIndexChanged event, although both this handler and the helper
    ''' method are named SelectionChanged.
    ''' </summary>
    Private Sub oWinDataGridFiltros_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles oWinDataGridFiltros.SelectedIndexChanged
        Try
            m_FormFiltrosPredefinidosCode.oWinDataGridFiltros_SelectionChanged(sender, e)
        Catch oFault As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oFault.Message)
        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonNuevoFiltro_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonNuevoFiltro.Click
        Try
            m_FormFiltrosPredefinidosCode.buttonNuevoFiltro_Click(sender, e)
        Catch oFault As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oFault.Message)
        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonModificarFiltro_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonModificarFiltro.Click
        Try
            m_FormFiltrosPredefinidosCode.buttonModificarFiltro_Click(sender, e)
        Catch oFault As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oFault.Message)
        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonEliminarFiltro_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonEliminarFiltro.Click
        Try
            m_FormFiltrosPredefinidosCode.buttonEliminarFiltro_Click(sender, e)
        Catch oFault As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oFault.Message)
        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonAniadir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonAniadir.Click
        Try
            m_FormFiltrosPredefinidosCode.buttonAniadir_Click(sender, e)
        Catch oFault As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oFault.Message)
        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Forwards the click unchanged. Any exception from the helper is shown here and never reaches
    ''' the button.
    ''' </summary>
    Private Sub buttonPreguntar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonPreguntar.Click
        Try
            m_FormFiltrosPredefinidosCode.buttonPreguntar_Click(sender, e)
        Catch oFault As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oFault.Message)
        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    Private Sub buttonParentesisIzquierdo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonParentesisIzquierdo.Click
        Try
            m_FormFiltrosPredefinidosCode.buttonParentesisIzquierdo_Click(sender, e)
        Catch oFault As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oFault.Message)
        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonParentesisDerecho_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonParentesisDerecho.Click
        Try
            m_FormFiltrosPredefinidosCode.buttonParentesisDerecho_Click(sender, e)
        Catch oFault As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oFault.Message)
        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonLimpiarFiltro_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonLimpiarFiltro.Click
        Try
            m_FormFiltrosPredefinidosCode.buttonLimpiarFiltro_Click(sender, e)
        Catch oFault As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oFault.Message)
        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub listBoxCampos_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles listBoxCampos.SelectedIndexChanged
        Try
            m_FormFiltrosPredefinidosCode.listBoxCampos_SelectedIndexChanged(sender, e)
        Catch oFault As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oFault.Message)
        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub listBoxPosiblesValores_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles listBoxPosiblesValores.SelectedIndexChanged
        Try
            m_FormFiltrosPredefinidosCode.listBoxPosiblesValores_SelectedIndexChanged(sender, e)
        Catch oFault As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oFault.Message)
        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Shown with the TextBuscar key. A real query and a displayed query reach subscribers through
    ''' the helper's Busqueda event, which this form re-raises.
    ''' </summary>
    Private Sub buttonAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonAceptar.Click
        Try
            m_FormFiltrosPredefinidosCode.buttonAceptar_Click(sender, e)
        Catch oFault As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oFault.Message)
        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonContar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonContar.Click
        ' Unlike the other handlers, the helper's count method returns an Integer that is kept in
        ' iAviso. A value of -1 selects the TextMessageConsultaIncorrecta message in both catch
        ' branches.
        Dim iAviso As Integer
        Try
            iAviso = m_FormFiltrosPredefinidosCode.buttonContar_Click(sender, e)
        Catch oFault As Generic.Log.LogSavedException
            If iAviso = -1 Then
                WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageConsultaIncorrecta"))
            Else
                ' For a LogSavedException with any other value, the usual default error and
                ' exception message are shown.
                WinMsgForm.ShowError(ResourcesPool.DefaultError, oFault.Message)
            End If
        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            If iAviso = -1 Then
                WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageConsultaIncorrecta"))
            Else
                ' In this handler only, the generic branch also shows oEx.Message after logging it
                ' remotely.
                WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
            End If
        End Try
    End Sub

    Private Sub buttonGuardarFiltro_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonGuardarFiltro.Click
        Try
            m_FormFiltrosPredefinidosCode.buttonGuardarFiltro_Click(sender, e)
        Catch oFault As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oFault.Message)
        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Fires on every change to the query text box, whether the text was typed or set in code, and
    ''' the helper's handler runs inside this wrapper each time.
    ''' </summary>
    Private Sub richTextConsulta_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles richTextConsulta.TextChanged
        Try
            m_FormFiltrosPredefinidosCode.richTextConsulta_TextChanged(sender, e)
        Catch oFault As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oFault.Message)
        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Relays the helper's Busqueda with both strings unchanged.
    ''' </summary>
    Private Sub m_FormFiltrosPredefinidosCode_Busqueda(ByVal sConsultaReal As String, ByVal sConsultaMostradaAlUsuario As String) Handles m_FormFiltrosPredefinidosCode.Busqueda
        Try
            ' RaiseEvent runs this form's subscribers synchronously, so an exception thrown by a
            ' subscriber is caught and shown here rather than reaching the helper.
            RaiseEvent Busqueda(sConsultaReal, sConsultaMostradaAlUsuario)
        Catch oFault As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oFault.Message)
        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Same relay for Cerrar. The form does not close or hide itself here and leaves that to the
    ''' subscribers.
    ''' </summary>
    Private Sub m_FormFiltrosPredefinidosCode_Cerrar() Handles m_FormFiltrosPredefinidosCode.Cerrar
        Try
            RaiseEvent Cerrar()
        Catch oFault As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oFault.Message)
        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Friend, so only code in the same assembly can re-center the form on the screen.
    ''' </summary>
    Friend Sub CentrarFormulario()
        Try
            Me.CenterToScreen()
        Catch oFault As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oFault.Message)
        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Declared with Overloads rather than Overrides, so this parameterless Dispose sits beside the
    ''' inherited Dispose members. It releases the helper and then suppresses finalization of the
    ''' form.
    ''' </summary>
    Public Overloads Sub Dispose()
        Try
            ' The helper is Nothing when the entity constructor failed before creating it. This
            ' check keeps Dispose from throwing in that case.
            If Not m_FormFiltrosPredefinidosCode Is Nothing Then
                m_FormFiltrosPredefinidosCode.Dispose()
            End If
            GC.SuppressFinalize(Me)
        Catch oFault As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oFault.Message)
        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Applies a display mode. The text box, radio button, check box and combo controls receive the
    ''' mode and handle it themselves. The field list and three buttons are switched here: in
    ''' DisplayModes.View the list is hidden and the save, clear and left-parenthesis buttons are
    ''' disabled, and in any other mode they are shown and enabled.
    ''' </summary>
    Public Overrides Sub ChangeDisplayMode(ByVal iMode As Gui.DisplayModes)
        Try
            Me.textBoxNombreNuevoFiltro.ChangeDisplayMode(iMode)
            Me.textBoxValor.ChangeDisplayMode(iMode)
            ' IIf returns an Object, and the Boolean inside it is converted on assignment. For
            ' iMode = DisplayModes.View the condition is true, IIf yields False, and the list gets
            ' Visible = False. For every other mode it gets True.
            Me.listBoxCampos.Visible = IIf(iMode = DisplayModes.View, False, True)
            Me.radioButtonOperadorAND.ChangeDisplayMode(iMode)
            Me.radioButtonOperadorOR.ChangeDisplayMode(iMode)
            Me.checkBoxOperadorNOT.ChangeDisplayMode(iMode)
            Me.ComboBoxOperador.ChangeDisplayMode(iMode)
            ' The same View test drives the three Enabled flags, so in View mode the filter cannot
            ' be saved, cleared or given a new left parenthesis from these buttons.
            Me.buttonGuardarFiltro.Enabled = IIf(iMode = DisplayModes.View, False, True)
            Me.buttonLimpiarFiltro.Enabled = IIf(iMode = DisplayModes.View, False, True)
            Me.buttonParentesisIzquierdo.Enabled = IIf(iMode = DisplayModes.View, False, True)
        Catch oFault As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oFault.Message)
        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on every visibility change, both when the form is shown and when it is hidden.
    ''' </summary>
    Protected Overrides Sub OnVisibleChanged(ByVal e As System.EventArgs)
        ' The base handler runs first, outside the Try, so VisibleChanged subscribers see the
        ' change before the grid is localized again, and an exception from them is not caught
        ' here.
        MyBase.OnVisibleChanged(e)
        Try
            ' The grid is localized again with the shared ResourcesPool.Manager rather than a pool
            ' passed in, as ChangeLanguage does.
            Me.oWinDataGridFiltros.ChangeLanguage(ResourcesPool.Manager)
        Catch oFault As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oFault.Message)
        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Shown with the TextCancelar key.
    ''' </summary>
    Private Sub buttonEsconder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonEsconder.Click
        Try
            ' The helper method takes no sender or arguments, unlike the other forwarded handlers.
            m_FormFiltrosPredefinidosCode.buttonEsconder_Click()
        Catch oFault As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oFault.Message)
        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

End Class
