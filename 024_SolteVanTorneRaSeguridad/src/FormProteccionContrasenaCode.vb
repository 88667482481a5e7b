' Backs the password-protection dialog. On load it reads the attribute named by ATRIBUTO through
' ComponentesDeServidor.Utilidades, shows it in the form's radio buttons, and writes "1" or "0"
' back as the user picks an option. FormLoad must run first, because it stores the loaded value in
' m_sValor, which EstablerValorInicial later rewrites to undo changes. Each method logs unexpected
' exceptions remotely and rethrows them as LogSavedException, and passes an existing
' LogSavedException through unchanged, so each error is logged once.
Imports Generic.Resources
Imports Generic.Log
Imports Gui.Forms

Public Class FormProteccionContrasenaCode

    Private m_frmMeFormProteccionContrasena As FormProteccionContrasena
    ''' <summary>
    ''' Attribute value as read in FormLoad; it stays Nothing until FormLoad has run.
    ''' </summary>
    Private m_sValor As String

    Private Const ATRIBUTO As String = "ProteccionContrasena"
    Private Const VALOR_DESHABILITADO As String = "0"
    Private Const VALOR_HABILITADO As String = "1"


    Public Sub New(ByRef frmFormProteccionContrasena As FormProteccionContrasena)
        Try
            m_frmMeFormProteccionContrasena = frmFormProteccionContrasena

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub FormLoad()
        Try

            m_sValor = ComponentesDeServidor.Utilidades.DameValorDeAtributo(ATRIBUTO)
            ' CBool converts the stored string: "1" gives True and "0" gives False, and "True" or
            ' "False" also convert. A string that is neither numeric nor Boolean raises
            ' InvalidCastException, which is logged and rethrown below.
            If CBool(m_sValor) Then
                m_frmMeFormProteccionContrasena.WinRadioHabilitar.Checked = True
                m_frmMeFormProteccionContrasena.WinRadioDeshabilitar.Checked = False
            Else
                m_frmMeFormProteccionContrasena.WinRadioHabilitar.Checked = False
                m_frmMeFormProteccionContrasena.WinRadioDeshabilitar.Checked = True
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub EstablerValorInicial()
        Try
            ' Writes back the loaded value even when nothing was changed, so the stored attribute
            ' ends as it was when the dialog opened.
            EstablecerValor(Me.m_sValor)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub Habilitar()
        Try
            EstablecerValor(VALOR_HABILITADO)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub Deshabilitar()
        Try
            EstablecerValor(VALOR_DESHABILITADO)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub EstablecerValor(ByVal sValor As String)
        Try
            ' Single write path shared by the three callers above; the value is stored as given,
            ' without a check that it is "0" or "1".
            ComponentesDeServidor.Utilidades.ActualizaValorDeAtributo(ATRIBUTO, sValor)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

End Class
