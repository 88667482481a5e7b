' Asks the user for a PIN in a dialog built on a base input-box form, with a companion code class
' that handles its buttons. The form creates the companion while it is being built and passes
' itself in. The companion sets the dialog result to Cancel and clears the shared PIN when a
' button handler fails. The form's Accept override forwards to the companion and shows failures as
' error messages, while the companion's handlers rethrow them.
Imports Gui.Forms
Imports Generic

''' <summary>
''' Formulario que permite que se le pregunte al usuario por su PIN
''' </summary>
Public Class FormInputBoxPIN

    '#Region "Atributos privados a la clase, getters y setters"

    Private Shared m_sPIN As String
    ''' <summary>
    ''' The backing field is Shared, so every instance of this form reads and writes the same PIN
    ''' value.
    ''' </summary>
    Public Property PIN() As String
        Get
            ' An exception that is already logged passes through unchanged. Any other exception is
            ' written to the remote log and replaced by a logged exception, so it is never logged
            ' twice.
            Try

                Return m_sPIN

            Catch ex As Log.LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Log.LogSavedException()
            End Try
        End Get
        Set(ByVal value As String)
            Try

                m_sPIN = value

            Catch ex As Log.LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Log.LogSavedException()
            End Try
        End Set
    End Property

    '        #End Region

    '#Region "Miembros de la clase My"

    Private m_oMeFormInputBoxPINCode As FormInputBoxPINCode = New FormInputBoxPINCode(Me)

    '#End Region

    Public Sub New()
        ' Field initializers run right after this call, so the companion is built and sets the
        ' result to Cancel before InitializeComponent.
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    '#Region "Métodos sobrecargados de FormInputBox"
    Protected Overrides Sub WinButtonAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            ' This is the boundary with the user, so errors end here as messages instead of being
            ' rethrown.
            m_oMeFormInputBoxPINCode.WinButtonAceptar_Click()

        Catch ex As Log.LogSavedException
            ' The exception was already logged, so only its message is shown.
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try

    End Sub
    '#End Region

    Public Overrides Sub SetResourceKeys()

        Try


            Me.ResourceKeyForText = "TextFormInputBoxPIN"
            Me.WinButtonAceptar.ResourceKeyForText = "TextAceptar"
            Me.WinButtonCancelar.ResourceKeyForText = "TextCancel"


        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Sub

End Class

#Region "FormInputBoxPINCode"
Public Class FormInputBoxPINCode

    Private m_frmMeFormInputBoxPIN As FormInputBoxPIN
    Private iNumeroReintentosPIN As Integer
    Const CONST_NUM_REINTENTOS_PIN As Integer = 3

    Public Sub New(ByRef frmFormInputBoxPIN As FormInputBoxPIN)

        Try

            m_frmMeFormInputBoxPIN = frmFormInputBoxPIN
            ' The dialog result starts at Cancel until a handler changes it.
            m_frmMeFormInputBoxPIN.DialogResult = DialogResult.Cancel

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Sub


    Friend Sub WinButtonAceptar_Click()

        Try


        Catch ex As Log.LogSavedException
            ' The PIN is cleared on failure so callers do not read a stale value. Because the
            ' field is shared, this also affects other instances.
            m_frmMeFormInputBoxPIN.PIN = Nothing
            Throw ex
        Catch ex As Exception

            m_frmMeFormInputBoxPIN.PIN = Nothing
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Sub

    Friend Sub WinButtonCancelar_Click()

        Try

            m_frmMeFormInputBoxPIN.DialogResult = DialogResult.Cancel
            ' The result is set before Close so whoever showed the dialog sees Cancel.
            m_frmMeFormInputBoxPIN.Close()

        Catch ex As Log.LogSavedException
            m_frmMeFormInputBoxPIN.PIN = Nothing
            Throw ex
        Catch ex As Exception

            m_frmMeFormInputBoxPIN.PIN = Nothing
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Sub

End Class
#End Region
