' A Windows form reads a fiscal year typed by the user and, on Accept, has DriverDBLogic first
' update movement states on the central server and then generate the movements file for that year
' and the current user's delegation. The year box is pre-filled with the current year when the
' form loads, and the resource keys set in the constructor provide the localized captions. Each
' handler catches LogSavedException and shows its message; any other exception is saved to the
' remote log before a generic error is shown.
Imports Gui.Forms
Imports Generic.Resources
Imports Generic.Log

''' <summary>
''' Formulario que permite generar un archivo fichero
''' de movimientos
''' </summary>
''' <remarks></remarks>
Public Class FormGeneracionFicheroContabilidad
    Inherits WinForm
    Implements IResourceKeys

#Region "Variables de permisos de usuario"
    ''' <summary>
    ''' Contiene todos los menus que se utilizan en el formulario
    ''' </summary>
    ''' <remarks></remarks>
    Dim m_WinXPcontextMenu As WinXPContextMenuGroup

    Friend m_bAceptar As Boolean
#End Region

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregue el código de inicialización después de llamar a InitializeComponent
        SetResourceKeys()
    End Sub

    ''' <summary>
    ''' Binds the form caption, both buttons and both labels to resource keys, so their text comes
    ''' from the resources pool rather than being hard-coded.
    ''' </summary>
    Friend Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys
        Me.ResourceKeyForText = "TextGeneracionAutomaticaLiquidaciones"

        Me.buttonAceptar.ResourceKeyForText = "TextAceptar"
        Me.buttonCancelar.ResourceKeyForText = "TextCancelar"

        labelEjercicio.ResourceKeyForText = "TextEjercicio"
        labelEmpresa.ResourceKeyForText = "TextEmpresa"

    End Sub

    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            ' A failure in the base language switch is reported to the user instead of propagating
            ' out of the call.
            MyBase.ChangeLanguage(oMultiLanguage)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex1 As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex1)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            ' Defaults to the current year, so on a machine whose clock is in 2025 the box shows
            ' "2025" and Accept can be pressed without typing.
            Me.textBoxEjercicio.Text = Now.Year.ToString()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex1 As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex1)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    Private Sub buttonAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonAceptar.Click
        Try
            Dim oDriverDBDLogic As New DriverDBLogic()

            Dim res As Integer
            ' Blank or non-numeric text gives res = 0; text such as " 2025 " trims to a number and
            ' gives res = 1.
            If (Me.textBoxEjercicio.Text.Trim() = "") OrElse Not (IsNumeric(textBoxEjercicio.Text.Trim())) Then
                res = 0
            Else
                res = 1
            End If

            ' The Integer is tested as a Boolean: 1 is True and runs the generation, while 0 is
            ' False and asks the user to enter a year.
            If (res) Then
                ' The state update runs before the file is generated; if it throws, the file step
                ' is skipped and the catch blocks show the generation error.
                oDriverDBDLogic.ActualizaEstadoMovimientosServidorCentral(CInt(textBoxEjercicio.Text.Trim()), EstadoDeUsuario.CodigoDelegacion)
                oDriverDBDLogic.GeneraArchivoMovimientos(CInt(textBoxEjercicio.Text.Trim()), EstadoDeUsuario.CodigoDelegacion)
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextFicheroContabilidadGenerado"))
            Else
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextIntroduzaEjercicio"))
            End If

        Catch ex As LogSavedException
            ' Errors from either call use a message specific to file generation rather than the
            ' default error.
            WinMsgForm.ShowError(ResourcesPool.GetString("TextGeneracionFicheroContabilidadError"), ex.Message)
        Catch ex1 As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex1)
            WinMsgForm.ShowError(ResourcesPool.GetString("TextGeneracionFicheroContabilidadError"))
        End Try

    End Sub

    ''' <summary>
    ''' Cancel closes the form without generating anything.
    ''' </summary>
    Private Sub buttonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCancelar.Click
        Try

            Me.Close()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex1 As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex1)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

End Class
