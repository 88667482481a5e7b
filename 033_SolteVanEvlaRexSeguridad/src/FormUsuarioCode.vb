' Checks the user name and password typed into a FormUsuario dialog when its accept button is
' pressed, and reports the outcome through the dialog's DialogResult. The constructor stores the
' form, and the click handler reads its NuevoUsuario flag to pick one of two checks. A new user
' must give a non-empty name, a non-empty password, a matching confirmation and a name that
' Usuarios reports as not yet existing. An existing user only needs the password and confirmation
' to match. Any failed check shows a localized error, clears the affected boxes, moves focus back
' and sets Retry instead of OK.
Imports System.Windows.Forms

Imports Generic.Forms
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Syncfusion.Windows.Forms.Grid
Imports Generic

Public Class FormUsuarioCode
    ''' <summary>
    ''' Form whose text boxes are read and whose Usuario, Password and DialogResult are written by
    ''' the handler.
    ''' </summary>
    Private m_frmMeFormUsuario As FormUsuario
#Region "Constructor y Destructor"
    ''' <summary>
    ''' The WinForm argument is stored in a FormUsuario field through an implicit conversion, so the
    ''' object passed must really be a FormUsuario; otherwise the failed cast is logged remotely and
    ''' surfaces as LogSavedException.
    ''' </summary>
    Public Sub New(ByRef frmFormUsuario As Gui.Forms.WinForm)
        Try
            m_frmMeFormUsuario = frmFormUsuario
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            ' Unexpected errors are logged remotely once and replaced by LogSavedException, so
            ' callers higher up can rethrow it without logging it again.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' This handler has no Handles clause, so it runs only once it is attached to the accept button
    ''' with AddHandler.
    ''' </summary>
    Sub WinButtonAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' NuevoUsuario selects the strict checks for creating a user or the lighter
            ' password-only check for editing one.
            If m_frmMeFormUsuario.NuevoUsuario Then
                ' Comprobamos el usuario y password
                If m_frmMeFormUsuario.TextUsuario.Text <> "" Then
                    If m_frmMeFormUsuario.TextContrasena.Text <> "" Then
                        ' The comparison uses the untrimmed text, but the stored values are
                        ' trimmed, so "abc " and "abc " match and "abc" is saved.
                        If m_frmMeFormUsuario.TextContrasena.Text = m_frmMeFormUsuario.TextBoxConfirmar.Text Then
                            m_frmMeFormUsuario.Usuario = m_frmMeFormUsuario.TextUsuario.Text.Trim
                            m_frmMeFormUsuario.Password = m_frmMeFormUsuario.TextContrasena.Text.Trim

                            Dim objUsuarios As New Usuarios
                            ' Si existe el usuario en la aplicacion se informa al usuario
                            If Not (objUsuarios.ExisteUsuarioByNombreUsuario(m_frmMeFormUsuario.Usuario)) Then
                                ' Setting any DialogResult other than None ends a modal
                                ' ShowDialog, so OK here returns control to whoever opened the
                                ' form.
                                m_frmMeFormUsuario.DialogResult = System.Windows.Forms.DialogResult.OK
                            Else
                                Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ResourcesPool.GetString("TextGestionUsuarioUsuarioYaExiste"))
                                m_frmMeFormUsuario.TextUsuario.Text = ""
                                m_frmMeFormUsuario.TextContrasena.Text = ""
                                m_frmMeFormUsuario.TextBoxConfirmar.Text = ""
                                m_frmMeFormUsuario.Refresh()
                                m_frmMeFormUsuario.TextUsuario.Focus()
                                ' Retry also ends a modal dialog, so the caller must tell it apart
                                ' from OK to know nothing was accepted.
                                m_frmMeFormUsuario.DialogResult = System.Windows.Forms.DialogResult.Retry

                            End If
                        Else
                            ' Si las contraseñas son distintas, lo avisamos al usuario y le indicamos que tiene que introducir la contraseña
                            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ResourcesPool.GetString("TextUsuarioConstraseñaNoCoincide"))
                            m_frmMeFormUsuario.TextContrasena.Text = ""
                            m_frmMeFormUsuario.TextBoxConfirmar.Text = ""
                            m_frmMeFormUsuario.Refresh()
                            m_frmMeFormUsuario.TextContrasena.Focus()
                            m_frmMeFormUsuario.DialogResult = System.Windows.Forms.DialogResult.Retry
                        End If
                    Else
                        ' Si hay usuario pero no password, se lo indicamos al usuario y le indicamos que tiene que introducir la contraseña
                        Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ResourcesPool.GetString("TextMessageIndiqueContrasenal"))
                        m_frmMeFormUsuario.TextContrasena.Text = ""
                        m_frmMeFormUsuario.TextBoxConfirmar.Text = ""
                        m_frmMeFormUsuario.Refresh()
                        m_frmMeFormUsuario.TextContrasena.Focus()
                        m_frmMeFormUsuario.DialogResult = System.Windows.Forms.DialogResult.Retry
                    End If
                Else
                    ' An empty name leaves the password boxes untouched, unlike the other failure
                    ' branches, which clear them.
                    Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ResourcesPool.GetString("TextUsuarioIntroduzcaUsuario"))
                    m_frmMeFormUsuario.Refresh()
                    m_frmMeFormUsuario.TextUsuario.Focus()
                    m_frmMeFormUsuario.DialogResult = System.Windows.Forms.DialogResult.Retry
                End If

            Else
                ' Comprobamos que las contraseñas son iguales
                If m_frmMeFormUsuario.TextContrasena.Text = m_frmMeFormUsuario.TextBoxConfirmar.Text Then
                    m_frmMeFormUsuario.Usuario = m_frmMeFormUsuario.TextUsuario.Text
                    m_frmMeFormUsuario.Password = m_frmMeFormUsuario.TextContrasena.Text
                    m_frmMeFormUsuario.DialogResult = System.Windows.Forms.DialogResult.OK
                Else
                    Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ResourcesPool.GetString("TextUsuarioConstraseñaNoCoincide"))
                    m_frmMeFormUsuario.TextContrasena.Text = ""
                    m_frmMeFormUsuario.TextBoxConfirmar.Text = ""
                    m_frmMeFormUsuario.DialogResult = System.Windows.Forms.DialogResult.Retry
                End If


            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

End Class
