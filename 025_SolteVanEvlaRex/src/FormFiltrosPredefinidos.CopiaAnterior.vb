' Provides a dialog for building, saving and running predefined filters, and keeps none of that
' logic in the form itself: its properties and control handlers forward to
' m_FormFiltrosPredefinidosCode, which receives the form in its constructor and is created only
' after InitializeComponent. Calls flow from the controls into that code object, and results come
' back through its Busqueda and Cerrar events, which the form re-raises unchanged to its own
' subscribers. Apart from the parameterless constructor and the EntidadDelFiltro setter, every
' member wraps its body in the same two-level error handler, so failures end in a message box
' instead of reaching the caller. SetResourceKeys assigns the caption keys, ChangeLanguage and
' OnVisibleChanged retranslate the grid, and Dispose releases the code object.
Imports Generic.Resources
Imports System.ComponentModel
Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor.Constantes
Imports Generic.Log
Imports Generic.Log.Client

Partial Public Class FormFiltrosPredefinidos
    Inherits WinForm
    Implements IResourceKeys

#Region " Propiedades "
    ''' <summary>
    ''' After an error the getter falls through and returns Nothing, so callers must allow for an
    ''' empty result.
    ''' </summary>
    Public ReadOnly Property ColumnasBasicas() As System.Collections.ArrayList
        Get
            ' A LogSavedException has already been logged, so only its message is shown. Any other
            ' exception is sent to the remote log first and the user sees the generic error. Every
            ' wrapper below follows the same pattern.
            Try
                Return m_FormFiltrosPredefinidosCode.ColumnasBasicas
            Catch oEx As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
            Catch oEx As Exception
                ' The exception is written to the remote log before the message box opens, so the
                ' log entry exists whatever the user does with the dialog.
                LogClient.SaveErrorInRemoteLogFile(oEx)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' As above, the getter returns Nothing when the code object throws.
    ''' </summary>
    Public Property UsuarioActual() As String
        Get
            Try
                Return m_FormFiltrosPredefinidosCode.UsuarioActual
            Catch oEx As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
            Catch oEx As Exception
                LogClient.SaveErrorInRemoteLogFile(oEx)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        End Get
        Set(ByVal Value As String)
            Try
                ' A failing set does not reach the caller, who sees only the message box.
                m_FormFiltrosPredefinidosCode.UsuarioActual = Value
            Catch oEx As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
            Catch oEx As Exception
                LogClient.SaveErrorInRemoteLogFile(oEx)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' On error the getter falls through and returns 0.
    ''' </summary>
    Public Property EntidadDelFiltro() As Integer
        Get
            Try
                Return m_FormFiltrosPredefinidosCode.EntidadDelFiltro
            Catch oEx As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
            Catch oEx As Exception
                LogClient.SaveErrorInRemoteLogFile(oEx)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        End Get
        Set(ByVal Value As Integer)
            ' This setter has no handler of its own, so an exception raised here reaches the
            ' caller.
            m_FormFiltrosPredefinidosCode.EntidadDelFiltro = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing on error, like ColumnasBasicas.
    ''' </summary>
    Public ReadOnly Property FilasSeleccionadas() As System.Collections.ArrayList
        Get
            Try
                Return m_FormFiltrosPredefinidosCode.FilasSeleccionadas
            Catch oEx As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
            Catch oEx As Exception
                LogClient.SaveErrorInRemoteLogFile(oEx)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        End Get
    End Property


    'Devuelve el formato de registro del filtro seleccionado

#End Region

#Region " Constructor "

    ''' <summary>
    ''' This constructor sets no entity or user. Those can be set afterwards through UsuarioActual
    ''' and EntidadDelFiltro.
    ''' </summary>
    Public Sub New()
        ' This constructor has no error handler, so an exception from InitializeComponent or from
        ' creating the code object propagates to whoever creates the form.
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' With ResizeRedraw the form repaints its whole client area on every resize, not only the
        ' newly exposed strip.
        Me.ResizeRedraw = True

        'Add any initialization after the InitializeComponent() call
        m_FormFiltrosPredefinidosCode = New FormFiltrosPredefinidosCode(Me)
    End Sub

    ''' <summary>
    ''' If anything here fails, the error is shown and the form is still returned, possibly without
    ''' a code object. Dispose checks for that case.
    ''' </summary>
    Public Sub New(iEntidad As TiposEntidadesBuscables, sUsuarioActual As String)
        MyBase.New
        ' InitializeComponent is inside the Try here. A designer failure therefore still yields a
        ' form object, possibly with missing controls as well as a missing code object.
        Try
            InitializeComponent()
            Me.ResizeRedraw = True
            ' Created after InitializeComponent so that every control reachable through Me already
            ' exists.
            m_FormFiltrosPredefinidosCode = New FormFiltrosPredefinidosCode(Me, iEntidad, sUsuarioActual)
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' MyBase runs first so the standard controls are retranslated. The grid, the operator combo
    ''' and the field list are then rebuilt so their contents follow the new language.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try
            MyBase.ChangeLanguage(oMultiLanguage)
            ' If the grid retranslation throws, the operator combo and the field list below are
            ' not refilled and keep their old-language items.
            Me.oWinDataGridFiltros.ChangeLanguage(oMultiLanguage)
            Me.m_FormFiltrosPredefinidosCode.RellenarComboOperadores()
            Me.m_FormFiltrosPredefinidosCode.RellenarListBoxCampos()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Only resource keys are assigned here; no text is read from the resource pool, so the
    ''' captions change only when the language is next applied.
    ''' </summary>
    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Try
            'WinRadioButton
            Me.radioButtonOperadorAND.ResourceKeyForText = "TextY"
            Me.radioButtonOperadorOR.ResourceKeyForText = "TextO"
            Me.checkBoxOperadorNOT.ResourceKeyForText = "TextNO"

            'WinLabel
            Me.labelFiltrosPredefinidos.ResourceKeyForText = "TextFiltrosPredefinidos"
            Me.labelCampos.ResourceKeyForText = "TextCampos"
            Me.labelConsulta.ResourceKeyForText = "TextConsulta"
            Me.labelOperador.ResourceKeyForText = "TextOperador"
            Me.labelValor.ResourceKeyForText = "TextValor"
            Me.labelNombreNuevoFiltro.ResourceKeyForText = "TextNombreDelFiltro"

            'WinButton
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

            'WinGroupBox
            Me.groupBoxNuevoFiltro.ResourceKeyForText = "TextEdicionDeFiltro"

            ' The two bracket buttons use keys built from the bracket character itself, so their
            ' captions are looked up like any other text.
            Me.buttonParentesisDerecho.ResourceKeyForText = "Text)"
            Me.buttonParentesisIzquierdo.ResourceKeyForText = "Text("

            ' The count label starts from this key rather than from the designer's "0".
            Me.labelCuenta.ResourceKeyForText = "TextVacio"

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The designer makes buttonCancelar the form's CancelButton, so pressing Escape also runs this
    ''' handler.
    ''' </summary>
    Private Sub buttonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCancelar.Click
        Try
            ' sender and e are passed through unchanged, so the code object sees the real button
            ' as sender.
            Me.m_FormFiltrosPredefinidosCode.buttonCancelar_Click(sender, e)
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Wired to the list view's SelectedIndexChanged despite the handler's name.
    ''' </summary>
    Private Sub oWinDataGridFiltros_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles oWinDataGridFiltros.SelectedIndexChanged
        Try
            ' The code object receives the list view as sender and reads the new selection from
            ' it.
            Me.m_FormFiltrosPredefinidosCode.oWinDataGridFiltros_SelectionChanged(sender, e)
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    Private Sub buttonNuevoFiltro_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonNuevoFiltro.Click
        Try
            ' New, edit and delete all act on the filter list and are forwarded without any checks
            ' of their own in the form.
            Me.m_FormFiltrosPredefinidosCode.buttonNuevoFiltro_Click(sender, e)
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonModificarFiltro_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonModificarFiltro.Click
        Try
            Me.m_FormFiltrosPredefinidosCode.buttonModificarFiltro_Click(sender, e)
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonEliminarFiltro_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonEliminarFiltro.Click
        Try
            Me.m_FormFiltrosPredefinidosCode.buttonEliminarFiltro_Click(sender, e)
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonAniadir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonAniadir.Click
        Try
            ' Adding a condition is done entirely in the code object, which reads the field,
            ' operator and value controls itself.
            Me.m_FormFiltrosPredefinidosCode.buttonAniadir_Click(sender, e)
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonPreguntar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonPreguntar.Click
        Try
            Me.m_FormFiltrosPredefinidosCode.buttonPreguntar_Click(sender, e)
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonParentesisIzquierdo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonParentesisIzquierdo.Click
        Try
            ' Only the left bracket button is disabled in View mode by ChangeDisplayMode; this
            ' handler itself runs whenever the button can be clicked.
            Me.m_FormFiltrosPredefinidosCode.buttonParentesisIzquierdo_Click(sender, e)
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonParentesisDerecho_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonParentesisDerecho.Click
        Try
            Me.m_FormFiltrosPredefinidosCode.buttonParentesisDerecho_Click(sender, e)
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonLimpiarFiltro_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonLimpiarFiltro.Click
        Try
            ' Clearing is forwarded like the other buttons. ChangeDisplayMode disables this button
            ' in View mode.
            Me.m_FormFiltrosPredefinidosCode.buttonLimpiarFiltro_Click(sender, e)
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub listBoxCampos_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles listBoxCampos.SelectedIndexChanged
        Try
            ' ChangeLanguage refills the field list through the code object, so a maintainer
            ' changing that refill should keep this handler's behaviour in mind.
            Me.m_FormFiltrosPredefinidosCode.listBoxCampos_SelectedIndexChanged(sender, e)
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub listBoxPosiblesValores_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles listBoxPosiblesValores.SelectedIndexChanged
        Try
            Me.m_FormFiltrosPredefinidosCode.listBoxPosiblesValores_SelectedIndexChanged(sender, e)
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonAceptar.Click
        Try
            ' This is the button whose caption comes from the TextBuscar key; the search itself is
            ' started in the code object, which reports back through Busqueda.
            Me.m_FormFiltrosPredefinidosCode.buttonAceptar_Click(sender, e)
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonContar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonContar.Click
        ' Declared outside the Try so that both handlers below can read it.
        Dim iCount As Integer
        Try
            ' Unlike the other forwarded handlers, the code object's count handler returns an
            ' Integer. On success the value is not used further in this method.
            iCount = Me.m_FormFiltrosPredefinidosCode.buttonContar_Click(sender, e)
        Catch oEx As LogSavedException
            ' A value of -1 selects the resource message for an incorrect query instead of the
            ' default error with the exception's text.
            If iCount = -1 Then
                WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageConsultaIncorrecta"))
            Else
                WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
            End If
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            If iCount = -1 Then
                WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageConsultaIncorrecta"))
            Else
                ' Unlike the other wrappers, this path shows the exception's own message after
                ' logging it, not only the default error.
                WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
            End If
        End Try
    End Sub

    Private Sub buttonGuardarFiltro_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonGuardarFiltro.Click
        Try
            Me.m_FormFiltrosPredefinidosCode.buttonGuardarFiltro_Click(sender, e)
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub richTextConsulta_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles richTextConsulta.TextChanged
        Try
            ' TextChanged fires for programmatic changes as well as typing, so text the code
            ' object writes into the query box also comes back through this handler.
            Me.m_FormFiltrosPredefinidosCode.richTextConsulta_TextChanged(sender, e)
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Passes both the query to run and the text shown to the user on to this form's subscribers.
    ''' Exceptions from their handlers are caught here and never reach the code object.
    ''' </summary>
    Private Sub m_FormFiltrosPredefinidosCode_Busqueda(ByVal sConsultaReal As String, ByVal sConsultaMostradaAlUsuario As String) Handles m_FormFiltrosPredefinidosCode.Busqueda
        Try
            ' RaiseEvent with no subscribers does nothing, so without a listener on this form's
            ' Busqueda the query built by the code object goes nowhere.
            RaiseEvent Busqueda(sConsultaReal, sConsultaMostradaAlUsuario)
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub m_FormFiltrosPredefinidosCode_Cerrar() Handles m_FormFiltrosPredefinidosCode.Cerrar
        Try
            ' The form does not close or hide itself here; what happens on Cerrar is left entirely
            ' to the subscribers of this form's event.
            RaiseEvent Cerrar()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    Friend Sub CentrarFormulario()
        Try
            ' Friend, so only code in the same assembly can recentre the dialog.
            Me.CenterToScreen()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The Nothing check covers a constructor that failed before the code object was assigned. Only
    ''' the code object is disposed by this method.
    ''' </summary>
    Public Overloads Sub Dispose()
        ' Because it is declared Overloads rather than Overrides, this method runs only when
        ' called through a FormFiltrosPredefinidos reference. Dispose through IDisposable or a
        ' base-type reference reaches the base implementation instead.
        Try
            If m_FormFiltrosPredefinidosCode IsNot Nothing Then
                m_FormFiltrosPredefinidosCode.Dispose()
            End If
            ' This line is reached only when disposing the code object did not throw.
            GC.SuppressFinalize(Me)
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' View mode hides the field list and disables save, clear and the left bracket. Any other mode
    ''' restores all three, so switching back needs no extra step. The remaining controls follow the
    ''' mode through their own ChangeDisplayMode.
    ''' </summary>
    Public Overrides Sub ChangeDisplayMode(ByVal iMode As Gui.DisplayModes)
        ' MyBase.ChangeDisplayMode is not called, so only the controls handled in this method
        ' react to the new mode.
        Try
            Me.textBoxNombreNuevoFiltro.ChangeDisplayMode(iMode)
            Me.textBoxValor.ChangeDisplayMode(iMode)
            ' IIf evaluates both branches and returns Object, which is converted to Boolean on
            ' assignment. The result equals iMode <> View; for example, View gives False and any
            ' other mode gives True.
            Me.listBoxCampos.Visible = IIf(iMode = Gui.DisplayModes.View, False, True)
            Me.radioButtonOperadorAND.ChangeDisplayMode(iMode)
            Me.radioButtonOperadorOR.ChangeDisplayMode(iMode)
            Me.checkBoxOperadorNOT.ChangeDisplayMode(iMode)
            Me.ComboBoxOperador.ChangeDisplayMode(iMode)
            Me.buttonGuardarFiltro.Enabled = IIf(iMode = Gui.DisplayModes.View, False, True)
            Me.buttonLimpiarFiltro.Enabled = IIf(iMode = Gui.DisplayModes.View, False, True)
            ' The right bracket button is not touched, so it keeps whatever state it had when the
            ' form enters View mode.
            Me.buttonParentesisIzquierdo.Enabled = IIf(iMode = Gui.DisplayModes.View, False, True)
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The grid headers are reloaded from the current resource pool on every show or hide, so they
    ''' pick up the language in force at that moment.
    ''' </summary>
    Protected Overrides Sub OnVisibleChanged(ByVal e As System.EventArgs)
        Try
            ' The base call raises VisibleChanged first, so its handlers run before the grid
            ' headers are reloaded.
            MyBase.OnVisibleChanged(e)
            ' ResourcesPool.Manager is read at this moment and not stored, so a language switched
            ' while the form was hidden is picked up on the next show.
            Me.oWinDataGridFiltros.ChangeLanguage(ResourcesPool.Manager)
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonEsconder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonEsconder.Click
        Try
            ' Unlike the other forwarded handlers, this one passes neither sender nor e to the
            ' code object.
            Me.m_FormFiltrosPredefinidosCode.buttonEsconder_Click()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
End Class
