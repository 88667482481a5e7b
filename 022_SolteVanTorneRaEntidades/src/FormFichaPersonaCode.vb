' Carries out the delete and create-system-user actions for the FormFichaPersona it is constructed
' with, reading that form's IdEntidad and NIF text box. Neither action calls the server components
' for the fictitious id ID_ENTIDAD_FICTICIA. Errors are not shown here: a LogSavedException is
' rethrown unchanged. Any other exception is saved to the remote log and replaced by a new
' LogSavedException for the form to display.
Option Strict On
Option Explicit On
Option Infer Off

Imports System
Imports System.Data

Imports Generic.Log
Imports Generic.Log.Client
Imports Gui.Forms
Imports Generic.Resources

Public Class FormFichaPersonaCode

    Dim m_frmFichaPersona As FormFichaPersona

    Public Sub New(ByVal frm As FormFichaPersona)

        Me.m_frmFichaPersona = frm

    End Sub

    ''' <summary>
    ''' Results of BorrarPersona mapped to messages saying the entity is an arquitecto, encargante
    ''' or representante; any other result is treated as a completed delete.
    ''' </summary>
    Private Const EXISTE_COMO_ARQUITECTO As Integer = -1
    Private Const EXISTE_COMO_ENCARGANTE As Integer = -2
    Private Const EXISTE_COMO_REPRESENTANTE As Integer = -3

    Friend Sub MenuBorrar()

        Dim oPersona As ComponentesDeServidor.Entidades.Persona = Nothing
        Dim resPersonaBorrada As Integer
        Dim iResultadoBorrado As Integer

        Try

            ' For id -1 the method returns without calling the server or showing any message.
            If m_frmFichaPersona.IdEntidad <> FormFichaPersona.ID_ENTIDAD_FICTICIA Then

                oPersona = New ComponentesDeServidor.Entidades.Persona()
                iResultadoBorrado = oPersona.BorrarPersona(m_frmFichaPersona.IdEntidad)

                ' Example: a result of -2 shows TextEntidadEsEncargante and leaves the form open;
                ' a result of 0 shows TextEntidadBorrado and closes the form.
                Select Case iResultadoBorrado

                    Case EXISTE_COMO_ARQUITECTO

                        WinMsgForm.ShowError(ResourcesPool.GetString("TextEntidadEsArquitecto"))

                    Case EXISTE_COMO_ENCARGANTE

                        WinMsgForm.ShowError(ResourcesPool.GetString("TextEntidadEsEncargante"))

                    Case EXISTE_COMO_REPRESENTANTE

                        WinMsgForm.ShowError(ResourcesPool.GetString("TextEntidadEsRepresentante"))

                    Case Else

                        WinMsgForm.ShowError(ResourcesPool.GetString("TextEntidadBorrado"))
                        m_frmFichaPersona.Close()

                End Select

            End If

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            ' The original exception is logged before being replaced, so the form can show the
            ' replacement without logging twice.
            Throw New LogSavedException

        Finally

            If Not oPersona Is Nothing Then
                oPersona = Nothing
            End If

        End Try

    End Sub

    Friend Sub MenuCrearUsuarioDelSistema()

        Try

            If m_frmFichaPersona.IdEntidad <> FormFichaPersona.ID_ENTIDAD_FICTICIA Then

                Dim oUsuarios As ComponentesDeServidor.Seguridad.Usuarios

                oUsuarios = New ComponentesDeServidor.Seguridad.Usuarios

                ' The creation dialog opens only when no user is linked to this entity yet;
                ' otherwise the existing user name is shown as an error.
                If Not oUsuarios.ExisteUsuarioByIdEntidad(m_frmFichaPersona.IdEntidad) Then

                    Dim frmAltaUsuario As TorneRa.Seguridad.FormAltaUsuarioTorneRa
                    Dim bMostrarFrm As Boolean

                    ' The dialog is prefilled with whatever NIF text the form's box currently
                    ' holds.
                    frmAltaUsuario = New TorneRa.Seguridad.FormAltaUsuarioTorneRa(m_frmFichaPersona.UcDatosPersona.WinTextBoxNIF.Text)
                    frmAltaUsuario.ChangeLanguage(ResourcesPool.Manager)
                    frmAltaUsuario.ChangeColor()

                    bMostrarFrm = True

                    ' A Retry result shows the same dialog instance again; any other result ends
                    ' the loop, and only OK produces the created message.
                    Do While (bMostrarFrm)

                        If frmAltaUsuario.ShowDialog <> Windows.Forms.DialogResult.Retry Then

                            bMostrarFrm = False

                            If frmAltaUsuario.DialogResult = Windows.Forms.DialogResult.OK Then
                                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageUsuarioCreado"))
                            End If

                        End If

                    Loop

                    ' Disposed explicitly because ShowDialog does not dispose a modal form when it
                    ' closes.
                    frmAltaUsuario.Dispose()

                Else

                    Dim sUsuario As String
                    Dim oUsuarios1 As ComponentesDeServidor.Seguridad.Usuarios

                    oUsuarios1 = New ComponentesDeServidor.Seguridad.Usuarios
                    sUsuario = oUsuarios1.GetUsuarioDeEntidad(m_frmFichaPersona.IdEntidad)

                    WinMsgForm.ShowError(ResourcesPool.GetString("TextUsuarioSistema") & vbCrLf & vbCrLf & sUsuario)

                End If

            Else

                ' With the fictitious id, user creation is refused with the TextCondicionEditar
                ' message.
                WinMsgForm.ShowError(ResourcesPool.GetString("TextCondicionEditar"))

            End If

        Catch libEx As LogSavedException

            Throw libEx

        Catch someEx As Exception

            LogClient.SaveErrorInRemoteLogFile(someEx)
            Throw New LogSavedException

        End Try

    End Sub

End Class
