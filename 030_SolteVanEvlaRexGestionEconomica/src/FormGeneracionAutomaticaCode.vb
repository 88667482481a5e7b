' Holds the logic behind a FormGeneracionAutomatica form: the constructor stores the form
' reference, and private helpers switch it between Edit and View display modes. Every method uses
' one error pattern: a Log.LogSavedException is rethrown unchanged, and any other exception is
' saved to the remote log and replaced by a new LogSavedException, so callers only ever receive
' that type.
Imports Generic
Imports Gui
Imports Gui.Forms

Public Class FormGeneracionAutomaticaCode
    'Formulario
    Private m_oForm As FormGeneracionAutomatica
    Private m_oCache As CacheBDCliente

    Private m_dsetTipos As DataSet

    'Dataset de resumenes 
    Private m_dSetResumenes As DataSet

    ''' <summary>
    ''' Constructor del objeto
    ''' </summary>
    ''' <param name="frmForm">Formulario de documentos</param>
    Public Sub New(ByRef frmForm As FormGeneracionAutomatica)
        MyBase.New()

        Try
            Me.m_oForm = frmForm

        Catch ex As Log.LogSavedException
            ' Already saved to the log, so it is rethrown as is rather than reaching the general
            ' catch and being logged twice.
            Throw ex
        Catch ex As Exception
            ' The original exception survives only in the remote log; the new exception does not
            ' carry it as an inner exception.
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex) : Throw New Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Personalización del formulario en modo edición
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ModoEdicion()
        Try
            ' Suspending layout while the mode changes lets the form recalculate its layout once
            ' at ResumeLayout instead of after each control update.
            Me.m_oForm.SuspendLayout()
            Me.m_oForm.ChangeDisplayMode(DisplayModes.Edit)
            Me.m_oForm.ResumeLayout()

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex) : Throw New Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Personalización del formulario en modo consulta
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ModoConsulta()
        Try
            Me.m_oForm.SuspendLayout()
            Me.m_oForm.ChangeDisplayMode(DisplayModes.View)
            Me.m_oForm.ResumeLayout()

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex) : Throw New Log.LogSavedException
        End Try
    End Sub


    Friend Sub ChangeLanguage(ByVal oMultiLanguage As Resources.ResourcesPool)
        Try

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex) : Throw New Log.LogSavedException
        End Try
    End Sub
End Class
