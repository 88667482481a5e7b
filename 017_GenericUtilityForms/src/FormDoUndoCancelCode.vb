' Records which of three buttons closed a dialog. Each click handler stores Accept, Reject or
' Cancel in the form's ReturnValue and then closes the form, so the caller can read the choice
' afterwards. SetResourceKeys gives each button a text resource key. Each method logs any
' unexpected exception remotely and throws a LogSavedException, but passes an existing
' LogSavedException through so one error is logged only once.
Imports Generic.UtilityForms.FormDoUndoCancel
Public Class FormDoUndoCancelCode

    Dim m_form As FormDoUndoCancel

    ''' <summary>
    ''' All other methods dereference the form kept here, so it must not be Nothing.
    ''' </summary>
    Friend Sub New(ByVal form As FormDoUndoCancel)
        m_form = form
    End Sub

    Friend Sub SetResourceKeys()
        Try
            m_form.btAccept.ResourceKeyForText = "TextSaveChanges"
            m_form.btReject.ResourceKeyForText = "TextRejectChanges"
            m_form.btCancel.ResourceKeyForText = "TextCancel"
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub
    Friend Sub btAccept_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' ReturnValue is set before Close so the choice is already stored once the form has
            ' closed.
            m_form.ReturnValue = ReturnType.Accept
            m_form.Close()
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try

    End Sub
    Friend Sub btReject_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            m_form.ReturnValue = ReturnType.Reject
            m_form.Close()
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

    Friend Sub btCancel_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            m_form.ReturnValue = ReturnType.Cancel
            m_form.Close()
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub
End Class
