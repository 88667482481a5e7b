' A user control that groups basic data fields, sets the resource keys for its label texts and
' raises ControlLostFocus when any of its four input fields loses focus. Loading the type combo
' and the Load-time work are handed to a companion code object that holds a reference to this
' control. Most members share one error convention: a LogSavedException passes through unchanged,
' while any other exception is first saved to the remote log and then replaced by a new
' LogSavedException, so callers know it is already logged. ChangeColor repaints the control and
' forwards to child controls that implement IColorChanged.
Partial Public Class UCDatosOrganismo
    Implements Generic.Resources.IResourceKeys
    Implements Gui.Forms.IColorChanged

    ''' <summary>
    ''' Field initializers run after MyBase.New but before InitializeComponent, so the helper
    ''' receives this control before its child controls exist.
    ''' </summary>
    Private m_oMeUCDatosOrganismoCode As New UCDatosOrganismosCode(Me)

#Region "Events"

    Public Event ControlLostFocus(sender As Object, e As EventArgs)

#End Region 'Events

#Region "Constructors"

    Public Sub New()
        MyBase.New()
        InitializeComponent() ' This call is required by the Windows Form Designer.
        ' Must follow InitializeComponent, because the labels and group box it sets are created
        ' there.
        SetResourceKeys()
    End Sub

#End Region 'Constructors

#Region "IResourceKeys"

    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        WinGroupBoxDatos.ResourceKeyForText = "TextDatosBasicos"
        WinLabelNIF.ResourceKeyForText = "TextCIF"
        WinLabelNombre.ResourceKeyForText = "TextNombre"
        WinLabelObservaciones.ResourceKeyForText = "TextObservaciones"
        WinLabelTipoOrganismo.ResourceKeyForText = "TextTipoOrganismo"
        WinLabelNifDelegado.ResourceKeyForText = "TextEntidadPadre"
    End Sub

#End Region 'IResourceKeys

#Region "UIEvents"

    Private Sub WinTextBoxNIF_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinTextBoxNIF.Leave
        ' A formatting exception is logged and the text is left as typed; ControlLostFocus is
        ' still raised for this field.
        Try
            WinTextBoxNIF.Text = Utilidades.sFormateaNIF(Me.WinTextBoxNIF.Text)
        Catch oEx As Generic.Log.LogSavedException

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
        End Try
        ' A separate Try means a failing subscriber is logged here and not thrown out of the Leave
        ' event.
        Try
            RaiseEvent ControlLostFocus(sender, e)
        Catch oEx As Generic.Log.LogSavedException

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
        End Try
    End Sub

    Private Sub WinComboBoxTipos_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinComboBoxTipos.Leave
        ' These handlers have no Try, so an exception from a subscriber propagates out of the
        ' Leave event.
        RaiseEvent ControlLostFocus(sender, e)
    End Sub

    Private Sub WinTextBoxNombre_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinTextBoxNombre.Leave
        RaiseEvent ControlLostFocus(sender, e)
    End Sub

    Private Sub WinTextBoxObservaciones_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinTextBoxObservaciones.Leave
        RaiseEvent ControlLostFocus(sender, e)
    End Sub

#End Region 'UIEvents

#Region "Methods"

    Public Sub CargarComboTipos()
        Try
            ' Callers of this public method receive only LogSavedException on failure.
            m_oMeUCDatosOrganismoCode.CargarComboDeTipos()
        Catch oEx As Generic.Log.LogSavedException
            Throw oEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Private Sub UCDatosOrganismo_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' An error here leaves the Load event as a LogSavedException after it has been logged.
            m_oMeUCDatosOrganismoCode.UCDatosOrganismo_Load()
        Catch oEx As Generic.Log.LogSavedException
            Throw oEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

#End Region 'Methods

#Region "IColorChanged"

    Private m_AllowChangeColor As Boolean

    Public Property AllowChangeColor() As Boolean
        Get
            Try
                Return m_AllowChangeColor
            Catch oEx As Generic.Log.LogSavedException
                Throw oEx
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Generic.Log.LogSavedException
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Try


                m_AllowChangeColor = Value
            Catch oEx As Generic.Log.LogSavedException
                Throw oEx
            Catch ex As Exception
                ' The setter also passes the attempted value to the log.
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, Value)
                Throw New Generic.Log.LogSavedException
            End Try
        End Set
    End Property

    Public Overridable Sub ChangeColor() Implements Gui.Forms.IColorChanged.ChangeColor
        Try
            ' The form color comes from the user color setting as a string and is converted to RGB
            ' for the background.
            Me.BackColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(Gui.Forms.ColoresDeUsuario.ColorForm)
            Dim oControl As System.Windows.Forms.Control
            ' Only direct children are visited; nested controls are reached only when a child that
            ' implements IColorChanged forwards the call itself.
            For Each oControl In Me.Controls
                If TypeOf oControl Is Gui.Forms.IColorChanged Then
                    ' Disposed children are skipped so that repainting does not touch controls
                    ' that are already released.
                    If oControl.IsDisposed = False Then
                        CType(oControl, Gui.Forms.IColorChanged).ChangeColor()
                    End If
                Else

                End If
            Next
        Catch oEx As Generic.Log.LogSavedException
            Throw oEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

#End Region 'IColorChanged

End Class
