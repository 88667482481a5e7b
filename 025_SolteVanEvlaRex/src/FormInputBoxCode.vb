' Holds the button logic for one FormInputBox: it keeps the form passed to its constructor and
' defaults that form's DialogResult to Cancel. On accept it copies the typed text into Respuesta,
' then sets OK and closes the form. Every failure is logged once and rethrown as LogSavedException
' for the form to show.
Imports Gui.Forms
Imports Generic.Log
Imports Generic.Log.Client

Public Class FormInputBoxCode

#Region "Variables privadas"
    Dim m_frmMeFormInputBox As FormInputBox
#End Region 'Variables privadas

    Public Sub New(ByRef frmFormInputbox As FormInputBox)
        Try
            Me.m_frmMeFormInputBox = frmFormInputbox

            ' Set when the form's field is initialised, so closing the form any way other than
            ' accept leaves Cancel.
            m_frmMeFormInputBox.DialogResult = Windows.Forms.DialogResult.Cancel

        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#Region "Métodos internos"
    Friend Sub WinButtonAceptar_Click()
        Try
            ' Copied before Close so the answer is already in Respuesta when the caller resumes
            ' after showing the form.
            m_frmMeFormInputBox.Respuesta = m_frmMeFormInputBox.TextBoxRespuesta.Text

            m_frmMeFormInputBox.DialogResult = Windows.Forms.DialogResult.OK
            m_frmMeFormInputBox.Close()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub WinButtonCancelar_Click()
        Try
            m_frmMeFormInputBox.DialogResult = Windows.Forms.DialogResult.Cancel
            m_frmMeFormInputBox.Close()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region 'Métodos internos
End Class
