' User control that shows and edits a person's data: NIF, names, birth date with a computed age,
' sex, person-type checkboxes, and photo and signature pictures. Interaction is forwarded to the
' host form as events. Leaving an input raises ControlLostFocus, and clicking either picture
' raises FotoClick or FirmaClick. The age label is recomputed from the birth-date picker whenever
' its value changes, when it gets focus, and when the host calls CalcularValorDeEdad. Most methods
' share one error pattern: a LogSavedException passes through unchanged, while any other exception
' is logged remotely and replaced by a new LogSavedException, so callers only see errors that are
' already logged.
Imports Generic.Log.Client.LogClient
Imports Generic.Resources
Imports Generic.Log
Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.EvlaRex.InformesEImpresion
Imports System.Drawing
Imports Generic.ServiceComponents

Public Partial Class UCDatosPersona
    Inherits Gui.Forms.WinUserControl
    Implements Generic.Resources.IResourceKeys
    Implements Gui.Forms.IColorChanged

#Region "  PROPERTIES "
    ''' <summary>
    ''' Raised with the original sender when any wired input control loses focus, so a listener can
    ''' tell which field the user just left.
    ''' </summary>
    Public Event ControlLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

    ''' <summary>
    ''' Raised without arguments when the photo picture is clicked. Choosing or loading an image is
    ''' left to the listener.
    ''' </summary>
    Public Event FotoClick()

    ''' <summary>
    ''' Raised without arguments when the signature picture is clicked.
    ''' </summary>
    Public Event FirmaClick()
    ''' <summary>
    ''' Backing field for AllowChangeColor. It is only read and written through the property.
    ''' </summary>
    Private m_AllowChangeColor As Boolean

    ''' <summary>
    ''' Plain flag wrapped in the shared error pattern. When the setter fails, it also logs the
    ''' value it received as a string.
    ''' </summary>
    Public Property AllowChangeColor() As Boolean
        Get
            Try
                Return m_AllowChangeColor
            Catch ex As Generic.Log.LogSavedException
                Throw ex
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Generic.Log.LogSavedException()
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Try
                m_AllowChangeColor = Value
            Catch ex As Generic.Log.LogSavedException
                Throw ex
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, CStr(Value))
                Throw New Generic.Log.LogSavedException()
            End Try
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Constantes utilizadas en este componente.
    ''' </summary>
    Private Const CONST_EDAD_NULA As String = "0"

#Region "  CONSTRUCTOR AND SUBS "
    ''' <summary>
    ''' SetResourceKeys must run after InitializeComponent, because it assigns keys to the controls
    ''' that InitializeComponent creates.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        SetResourceKeys()
    End Sub
#End Region

#Region " PATRON INETSATL "
#Region " EVENTS "
    Private Sub WinTextBoxNIF_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinTextBoxNIF.Leave

        Try

            ' The NIF is formatted before ControlLostFocus is raised, so listeners read the
            ' formatted text. A formatting exception is logged and the text is left as typed;
            ' ControlLostFocus is still raised.
            WinTextBoxNIF.Text = Utilidades.sFormateaNIF(WinTextBoxNIF.Text)

        Catch ex As LogSavedException ' Error gestionado

        Catch ex As Exception ' Error no gestionado
            SaveErrorInRemoteLogFile(ex)
        End Try
        ' Kept in its own Try so a failure while formatting cannot stop the event. Exceptions
        ' thrown by listeners are logged and not passed back to the caller of Leave.
        Try

            'Gestión de eventos
            RaiseEvent ControlLostFocus(sender, e)

        Catch ex As LogSavedException ' Error gestionado

        Catch ex As Exception ' Error no gestionado
            SaveErrorInRemoteLogFile(ex)
        End Try
    End Sub

    Private Sub WinTextBoxNombre_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinTextBoxNombre.Leave
        'Gestión de eventos
        RaiseEvent ControlLostFocus(sender, e)
    End Sub

    Private Sub WinTextPApellido_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinTextBoxPApellido.Leave
        'Gestión de eventos
        RaiseEvent ControlLostFocus(sender, e)
    End Sub


    Private Sub WinTextBoxSApellido_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinTextBoxSApellido.Leave
        'Gestión de eventos
        RaiseEvent ControlLostFocus(sender, e)
    End Sub

    ''' <summary>
    ''' Unlike the other Leave handlers, this one has no Handles clause, so it is attached only if
    ''' something wires it up explicitly.
    ''' </summary>
    Private Sub WinDateTimePickerNacimiento_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        'Gestión de eventos
        RaiseEvent ControlLostFocus(sender, e)
    End Sub

    Private Sub WinRadioButtonHombre_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinRadioButtonHombre.Leave
        'Gestión de eventos
        RaiseEvent ControlLostFocus(sender, e)
    End Sub

    Private Sub WinRadioButtonMujer_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinRadioButtonMujer.Leave
        'Gestión de eventos
        RaiseEvent ControlLostFocus(sender, e)
    End Sub

    Private Sub WinCheckBoxArquitecto_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinCheckBoxArquitecto.Leave
        'Gestión de eventos
        RaiseEvent ControlLostFocus(sender, e)
    End Sub

    Private Sub WinCheckBoxEmpleado_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinCheckBoxEmpleado.Leave
        'Gestión de eventos
        RaiseEvent ControlLostFocus(sender, e)
    End Sub

    Private Sub WinCheckBoxEncargante_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinCheckBoxEncargante.Leave
        'Gestión de eventos
        RaiseEvent ControlLostFocus(sender, e)
    End Sub

    Private Sub WinLabelObservaciones_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinLabelObservaciones.Leave
        'Gestión de eventos
        RaiseEvent ControlLostFocus(sender, e)
    End Sub

#End Region

#Region " SUBS "
    'Cálculo de la edad
    Private Sub WinDateTimePickerNacimiento_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles WinDateTimePickerNacimiento.ValueChanged
        ' Whole years between the birth date and today: the year difference, minus one if this
        ' year's birthday has not yet come.
        Dim iEdad As Integer
        Try
            ' Example: if the year difference is 24, a birthday in an earlier month gives 24. A
            ' birthday later this month, or in a later month, gives 23.
            If Now.Month > WinDateTimePickerNacimiento.Value.Month Then
                iEdad = Convert.ToInt32(Now.Year - WinDateTimePickerNacimiento.Value.Year)
            ElseIf Now.Month = WinDateTimePickerNacimiento.Value.Month Then
                ' Same month: the birthday counts as reached on its own day, so equal days give
                ' the full year difference.
                If Now.Day >= WinDateTimePickerNacimiento.Value.Day Then
                    iEdad = Convert.ToInt32(Now.Year - WinDateTimePickerNacimiento.Value.Year)
                Else
                    iEdad = Convert.ToInt32(Now.Year - WinDateTimePickerNacimiento.Value.Year - 1)
                End If
            Else
                iEdad = Convert.ToInt32(Now.Year - WinDateTimePickerNacimiento.Value.Year - 1)
            End If

            ' A birth date in the future would give a negative age, so it is clamped to 0.
            If iEdad < 0 Then iEdad = 0

            WinLabelValorEdad.Text = iEdad.ToString

        Catch ex As LogSavedException ' Error gestionado
            ' Errors are rethrown here rather than swallowed, so they reach whoever triggered the
            ' value change, including CalcularValorDeEdad and the GotFocus handler.
            Throw ex
        Catch ex As Exception ' Error no gestionado
            'Grabar el error y visualizar el error al usuario
            SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Private Sub WinPictureBoxFotoCol_Click(ByVal sender As Object, _
            ByVal e As System.EventArgs) Handles WinPictureBoxFotoCol.Click
        Try
            ' Any non-logged exception from a listener is logged, then wrapped and rethrown to the
            ' click dispatcher.
            RaiseEvent FotoClick()
        Catch ex As LogSavedException ' Error gestionado
            Throw ex
        Catch ex As Exception ' Error no gestionado
            'Grabar el error y visualizar el error al usuario
            SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Private Sub WinPictureBoxFirmaCol_Click(ByVal sender As Object, _
            ByVal e As System.EventArgs) Handles WinPictureBoxFirmaCol.Click
        Try
            RaiseEvent FirmaClick()
        Catch ex As LogSavedException ' Error gestionado
            Throw ex
        Catch ex As Exception ' Error no gestionado
            'Grabar el error y visualizar el error al usuario
            SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Public entry point for the host to refresh the age label, for example after setting the
    ''' picker's value in code. If the picker is unchecked (no date) and the age comes out as 0, the
    ''' label is shown empty instead of "0".
    ''' </summary>
    Public Sub CalcularValorDeEdad()

        ' Sender and e stay Nothing. The age handler does not read them, so passing them is
        ' harmless.
        Dim e As System.EventArgs
        Dim sender As Object
        Try
            WinDateTimePickerNacimiento_ValueChanged(sender, e)
            If WinLabelValorEdad.Text = CONST_EDAD_NULA And WinDateTimePickerNacimiento.Checked = False Then
                WinLabelValorEdad.Text = ""
            End If
        Catch ex As LogSavedException ' Error gestionado
            Throw ex
        Catch ex As Exception ' Error no gestionado
            'Grabar el error y visualizar el error al usuario
            SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Recomputes the age on focus so the label reflects the current date, even if the value has
    ''' not changed since it was last computed.
    ''' </summary>
    Private Sub WinDateTimePickerNacimiento_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinDateTimePickerNacimiento.GotFocus
        Me.WinDateTimePickerNacimiento_ValueChanged(sender, e)
    End Sub
#End Region
#End Region

    ''' <summary>
    ''' Keys only name entries in the resource set; the displayed texts and images are resolved from
    ''' them elsewhere. Before any age is computed, the age value label starts with the "TextVacio"
    ''' key.
    ''' </summary>
    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        'Recursos propios del control
        WinGroupBoxDPersonales.ResourceKeyForText = "TextDatosPersonales"
        WinLabelNIF.ResourceKeyForText = "TextNif"
        WinLabelNombre.ResourceKeyForText = "TextNombre"
        WinLabelPApellido.ResourceKeyForText = "TextPApellido"
        WinLabelSApellido.ResourceKeyForText = "TextSApellido"
        WinLabelNacimiento.ResourceKeyForText = "TextNacimiento"
        WinLabelEdad.ResourceKeyForText = "TextAños"
        WinLabelValorEdad.ResourceKeyForText = "TextVacio"
        WinLabelSexo.ResourceKeyForText = "TextSexo"
        WinRadioButtonHombre.ResourceKeyForText = "TextHombre"
        WinRadioButtonMujer.ResourceKeyForText = "TextMujer"
        WinLabelTipoPersona.ResourceKeyForText = "TextTipoPersona"
        WinCheckBoxArquitecto.ResourceKeyForText = "TextArquitecto"
        WinCheckBoxEmpleado.ResourceKeyForText = "TextEmpleado"
        WinCheckBoxEncargante.ResourceKeyForText = "TextEncargante"
        WinLabelObservaciones.ResourceKeyForText = "TextObservaciones"

        WinPictureBoxFotoCol.ResourceKeyForImage = "imgFotoNoDisponiblePequena"
        WinPictureBoxFirmaCol.ResourceKeyForImage = "imgIconoVacia"

    End Sub

    ''' <summary>
    ''' Applies the user's form colour to this control, then propagates the change to child controls
    ''' that implement IColorChanged.
    ''' </summary>
    Public Overridable Sub ChangeColor() Implements Gui.Forms.IColorChanged.ChangeColor

        Try

            Me.BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorForm)

            Dim c As System.Windows.Forms.Control
            ' Only direct children are visited. Nested controls get the new colour only if their
            ' container's own ChangeColor forwards it.
            For Each c In Me.Controls
                If GetType(Gui.Forms.IColorChanged).IsInstanceOfType(c) Then
                    ' Disposed children are skipped, so a control torn down while still listed
                    ' does not receive the colour call.
                    If Not c.IsDisposed Then
                        CType(c, Gui.Forms.IColorChanged).ChangeColor()
                    End If
                End If
            Next

        Catch ex As LogSavedException ' Error gestionado
            Throw ex
        Catch ex As Exception ' Error no gestionado
            'Grabar el error y visualizar el error al usuario
            SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
End Class
