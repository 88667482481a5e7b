' Wizard step where the user picks a template's output format (PDF or RTF), a destination folder
' and a file name before finishing. It steers the host wizard's buttons through the IWizardable
' events: when shown it enables Previous and disables Next, and Finish is enabled only while all
' three inputs are filled. The host exchanges the choices through a shared Hashtable under the
' keys FORMATO_PDF, NOMBRE_FICHERO and RUTA_CARPETA, which GetUserChoice writes and SetUserChoice
' reads back. Most members catch LogSavedException to show its message, and log any other
' exception remotely before showing a generic error.
Imports SolteVan.Recursos.RecursosRegistroDocumental
Imports Generic
Imports Generic.Resources
Imports Gui
Imports Gui.Forms
Imports Generic.UtilityForms
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.ServiceComponents.Client


Public Class wizardPlantillas3
    Inherits WinUserControl
    Implements IWizardable, IResourceKeys

    ''' <summary>
    ''' Keys resolved through ResourcesPool; this first one is also the step title returned by
    ''' GetName and the control's own text.
    ''' </summary>
    Private Const KEY_TEXTO_GUARDAR_PLANTILLA As String = "TextGuardarPlantilla"
    Private Const KEY_TEXTO_ELEGIR_FORMATO As String = "TextElegirFormatoPlantilla"
    Private Const KEY_TEXTO_CARPETA As String = "TextElegirCarpetaPlantilla"
    Private Const KEY_TEXTO_NOMBRE_FICHERO As String = "TextEscribirNombreFicheroPlantilla"
    Private Const KEY_TEXTO_PDF As String = "TextPDF"
    Private Const KEY_TEXTO_RTF As String = "TextRTF"
    Private Const KEY_TEXTO_EXAMINAR As String = "TextExaminar"

    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        ' Must run after InitializeComponent, because the labels, radios and button it assigns
        ' keys to are created there.
        SetResourceKeys()

    End Sub

    Public Event EnablePrevious() Implements IWizardable.EnablePrevious
    Public Event DisablePrevious() Implements IWizardable.DisablePrevious
    Public Event EnableFinish() Implements IWizardable.EnableFinish
    Public Event DisableFinish() Implements IWizardable.DisableFinish
    Public Event EnableNext() Implements IWizardable.EnableNext
    Public Event DisableNext() Implements IWizardable.DisableNext
    Public Event GoToPanel(ByVal iPanel As Integer) Implements IWizardable.GoToPanel
    ' Steps of this wizard neither cancel it nor launch an action, and check nothing before Next.
    Public Event CancelWizard() Implements Generic.UtilityForms.IWizardable.CancelWizard
    Public Event LaunchMDIAccion() Implements Generic.UtilityForms.IWizardable.LaunchMDIAccion
    Public Function ComprobarDatos() As Boolean Implements Generic.UtilityForms.IWizardable.ComprobarDatos
        Return True
    End Function

    ''' <summary>
    ''' Nothing is assigned to the return value, so callers always get Nothing.
    ''' </summary>
    Public Function ChangeVisibility(ByVal bVisible As Boolean) As Object Implements IWizardable.ChangeVisibility
        Try
            If bVisible Then
                Me.Show()
                RaiseEvent EnablePrevious()
                ' Next is turned off whenever the step is visible, so Finish, decided by
                ' ComprobarDatosCompletos from the current inputs, is the only way forward.
                RaiseEvent DisableNext()
                ComprobarDatosCompletos()
            Else
                ' When hidden, all three navigation buttons are turned off.
                Me.Hide()
                RaiseEvent DisablePrevious()
                RaiseEvent DisableNext()
                RaiseEvent DisableFinish()
            End If

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Function

    Public Function GetName() As String Implements IWizardable.GetName
        Try

            ' If lookup fails, the error is shown and the function returns Nothing.
            GetName = ResourcesPool.GetString(KEY_TEXTO_GUARDAR_PLANTILLA)

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Function

    Public Function GetNextPanel(ByVal hChoices As System.Collections.Hashtable) As Integer Implements IWizardable.GetNextPanel
        Try

            ' An exception here would also yield 0, the default Integer, so both paths give the
            ' same value.
            GetNextPanel = 0

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Function

    Public Function GetPreviousPanel() As Integer Implements IWizardable.GetPreviousPanel
        Try

            ' Fixed index of the preceding panel; it must change if the wizard's panel order
            ' changes.
            GetPreviousPanel = 2

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Function

    ''' <summary>
    ''' Each key is updated if present and added otherwise, because Hashtable.Add throws on an
    ''' existing key, e.g. when the user returns to this step. FORMATO_PDF holds only radioPDF's
    ''' state, so it is False both for RTF and for no selection. Texts are stored as typed, even
    ''' when empty.
    ''' </summary>
    Public Function GetUserChoice(ByVal hChoices As System.Collections.Hashtable) As Object Implements IWizardable.GetUserChoice
        Try
            If hChoices.ContainsKey("FORMATO_PDF") Then
                hChoices.Item("FORMATO_PDF") = radioPDF.Checked
            Else
                hChoices.Add("FORMATO_PDF", radioPDF.Checked)
            End If

            If hChoices.ContainsKey("NOMBRE_FICHERO") Then
                hChoices.Item("NOMBRE_FICHERO") = textBoxNombreFichero.Text
            Else
                hChoices.Add("NOMBRE_FICHERO", textBoxNombreFichero.Text)
            End If

            If hChoices.ContainsKey("RUTA_CARPETA") Then
                hChoices.Item("RUTA_CARPETA") = textBoxCarpeta.Text
            Else
                hChoices.Add("RUTA_CARPETA", textBoxCarpeta.Text)
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Function

    ''' <summary>
    ''' Restores only keys that are present; a missing key leaves its control unchanged. Assigning
    ''' Checked or Text fires the change handlers below, so Finish is re-evaluated as values are
    ''' restored.
    ''' </summary>
    Public Function SetUserChoice(ByVal hChoices As System.Collections.Hashtable) As Object Implements IWizardable.SetUserChoice
        Try
            If hChoices.ContainsKey("FORMATO_PDF") Then
                radioPDF.Checked = CType(hChoices.Item("FORMATO_PDF"), Boolean)
                ' RTF gets the inverse, so a stored False always selects RTF even if the user had
                ' chosen neither format.
                radioRTF.Checked = Not hChoices.Item("FORMATO_PDF")
            End If

            If hChoices.ContainsKey("NOMBRE_FICHERO") Then
                textBoxNombreFichero.Text = CType(hChoices.Item("NOMBRE_FICHERO"), String)
            End If

            If hChoices.ContainsKey("RUTA_CARPETA") Then
                textBoxCarpeta.Text = CType(hChoices.Item("RUTA_CARPETA"), String)
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Function

    ''' <summary>
    ''' Controls take their text from these keys; the control itself gets the step title key.
    ''' </summary>
    Public Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys
        Try

            labelCarpeta.ResourceKeyForText = KEY_TEXTO_CARPETA
            labelElegirFormato.ResourceKeyForText = KEY_TEXTO_ELEGIR_FORMATO
            labelNombreFichero.ResourceKeyForText = KEY_TEXTO_NOMBRE_FICHERO
            radioPDF.ResourceKeyForText = KEY_TEXTO_PDF
            radioRTF.ResourceKeyForText = KEY_TEXTO_RTF
            buttonExaminar.ResourceKeyForText = KEY_TEXTO_EXAMINAR

            Me.ResourceKeyForText = KEY_TEXTO_GUARDAR_PLANTILLA

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    ''' <summary>
    ''' Any edit to the folder box, including a path set by the Examinar button, recomputes whether
    ''' Finish is allowed.
    ''' </summary>
    Private Sub textBoxCarpeta_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles textBoxCarpeta.TextChanged
        Try
            ComprobarDatosCompletos()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    ''' <summary>
    ''' Typing or clearing the file name re-checks completeness on every keystroke.
    ''' </summary>
    Private Sub textBoxNombreFichero_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles textBoxNombreFichero.TextChanged
        Try
            ComprobarDatosCompletos()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    ''' <summary>
    ''' Both radio handlers call the same check, so switching format fires it twice, once for the
    ''' radio losing its check and once for the one gaining it.
    ''' </summary>
    Private Sub radioPDF_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles radioPDF.CheckedChanged
        Try
            ComprobarDatosCompletos()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    Private Sub radioRTF_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles radioRTF.CheckedChanged
        Try
            ComprobarDatosCompletos()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    ''' <summary>
    ''' Starts from True and clears the flag on any failed condition, then raises exactly one of
    ''' EnableFinish or DisableFinish. Example: PDF checked, folder filled, empty name gives False,
    ''' so Finish is disabled. Only empty text fails; a name of spaces counts as filled, and neither
    ''' folder nor name is checked for validity.
    ''' </summary>
    Private Sub ComprobarDatosCompletos()
        Try
            Dim bDatosCompletos As Boolean = True

            ' Debe haberse marcado algún formato
            If Not radioPDF.Checked AndAlso Not radioRTF.Checked Then
                bDatosCompletos = False
            End If

            ' Hay que haber escogido una carpeta
            If textBoxCarpeta.Text = "" Then
                bDatosCompletos = False
            End If

            ' Hay que haber introducido un nombre para el fichero de plantilla
            If textBoxNombreFichero.Text = "" Then
                bDatosCompletos = False
            End If

            If bDatosCompletos Then
                RaiseEvent EnableFinish()
            Else
                RaiseEvent DisableFinish()
            End If

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    Private Sub buttonExaminar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonExaminar.Click
        Try
            ' The chosen path is copied only when the dialog returns OK; cancelling keeps the
            ' previous folder. Setting the text raises TextChanged, which re-evaluates Finish.
            Dim oFolderBrowser As New FolderBrowser

            Dim oDR As DialogResult = oFolderBrowser.ShowDialog

            If oDR = DialogResult.OK Then 'Aceptar
                textBoxCarpeta.Text = oFolderBrowser.DirectoryPath
            End If

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub
End Class
