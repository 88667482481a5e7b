Imports Generic.Log
Imports Generic.Log.Client
Imports Gui.Forms
Imports Generic.Resources

''' <summary>
''' TorneRa's logic behind the architect form: whether the member is one of the architects
''' authorised on this installation (ARQ_Autorizados), and the system user of the entity. Failures
''' reach the form as LogSavedException, already logged.
''' </summary>
Public Class FormFichaArquitectoCode

    Private m_frmFichaArquitecto As FormFichaArquitecto

    ''' <summary>The entity id of a record not saved yet: it cannot get a login.</summary>
    Private Const ID_ENTIDAD_FICTICIA As Integer = -1

    Public Sub New(ByVal frm As FormFichaArquitecto)
        m_frmFichaArquitecto = frm
    End Sub

    Friend Sub ComprobarSiEsColegiadoAutorizado(ByVal iIdColegiado As Integer)
        Try
            m_frmFichaArquitecto.m_bColegiadoAutorizado = New ComponentesDeServidor.Arquitectos.Arquitecto().EsColegiadoAutorizado(iIdColegiado)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' A login is created only for a stored entity that has none yet, from the NIF on the form;
    ''' if one exists, its user name is shown.
    ''' </summary>
    Friend Sub MenuCrearUsuarioDelSistema(ByVal iIdEntidad As Integer, ByVal sNIF As String)
        Try
            If iIdEntidad <> ID_ENTIDAD_FICTICIA Then
                Dim oUsuarios As New ComponentesDeServidor.Seguridad.Usuarios
                If Not oUsuarios.ExisteUsuarioByIdEntidad(iIdEntidad) Then
                    Dim frmAltaUsuario As New TorneRa.Seguridad.FormAltaUsuarioTorneRa(sNIF)
                    frmAltaUsuario.ChangeLanguage(ResourcesPool.Manager)
                    frmAltaUsuario.ChangeColor()
                    ' Retry shows the same dialog again; only OK is confirmed.
                    Do While frmAltaUsuario.ShowDialog() = Windows.Forms.DialogResult.Retry
                    Loop
                    If frmAltaUsuario.DialogResult = Windows.Forms.DialogResult.OK Then
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageUsuarioCreado"))
                    End If
                Else
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextUsuarioSistema") & vbCrLf & vbCrLf & oUsuarios.GetUsuarioDeEntidad(iIdEntidad))
                End If
            Else
                WinMsgForm.ShowError(ResourcesPool.GetString("TextCondicionEditar"))
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

End Class
