' Saves an RTF string held by a dialog form into a file in a folder the user picks. The form
' checks that the folder and file name are filled in, then passes the RTF text and both values to
' the helper class. The helper reads the form's radio buttons to choose the extension, rejects
' names containing slashes, asks before overwriting an existing file, writes the text and closes
' the form. Other failures are logged remotely where they first occur and rethrown as
' LogSavedException, so outer handlers only display them.
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex.Entidades
Imports Generic.Security
Imports SolteVan.TorneRa.Arquitectos
Imports System.Drawing.Printing
Imports TXTextControl
Imports Generic.Resources

Namespace SolteVan.TorneRa.RegistroDocumental
	''' <summary>
	''' Formulario para almacenar documentos Rtf
	''' </summary>
	Public Class FormAlmacenarRtfCode
		''' <summary>
		''' Form whose radio buttons and name box drive the save; set once by the constructor.
		''' </summary>
		Dim m_frm As FormAlmacenarRTF
		Public Sub New(ByVal formulario As FormAlmacenarRTF)
			Try
				m_frm = formulario
			Catch Ex As Generic.Log.LogSavedException

				' An already-logged error passes through without a second log entry.
				Throw Ex

			Catch Ex As Exception

				' Any other failure is logged remotely and replaced by a LogSavedException, so
				' callers know it has been recorded.
				Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Ex)
				Throw New Generic.Log.LogSavedException
			End Try
		End Sub
		''' <summary>
		''' Builds the path as folder, backslash, name and extension; for example folder C:\Docs,
		''' name informe and RTF checked give C:\Docs\informe.rtf. Checks run in order: separators
		''' first, then overwrite confirmation, and the file is written and the form closed only if
		''' both pass.
		''' </summary>
		Friend Sub GuardarFicheroRTF(ByVal sTextoRtf As String, ByVal sRutaCarpeta As String, ByVal sNombreFichero As String)
			Try
				Dim sNombre As String
				If CType(m_frm.radioRTF, RadioButton).Checked = True Then
					sNombre = sRutaCarpeta & "\" & sNombreFichero & ".rtf"
				ElseIf CType(m_frm.radioPDF, RadioButton).Checked = True Then
					sNombre = sRutaCarpeta & "\" & sNombreFichero & ".pdf"
				End If
				Dim txt As TXTextControl.TextControl
				Dim writer As System.IO.StreamWriter
				Dim bValidado As Boolean
				'Comprueba que el nombre de fichero solo contiene caracteres correctos
				If sNombreFichero.LastIndexOf("/") >= 0 Or sNombreFichero.LastIndexOf("\") >= 0 Then
					bValidado = False
					Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextNombreFicheroIncorrecto"))
				Else
					bValidado = True
				End If

				If bValidado = True Then
					If System.IO.File.Exists(sNombre) = False Then
						bValidado = True
					Else
						Dim IResp As DialogResult
						' If the user declines the overwrite, focus returns to the name box and
						' the form stays open for another name.
						IResp = Gui.Forms.WinMsgForm.ShowQuestion(sNombre & " " & Generic.Resources.ResourcesPool.GetString("TextMessageExisteFichero"), MessageBoxButtons.YesNo)
						If IResp = DialogResult.Yes Then
							bValidado = True
						Else
							bValidado = False
							CType(m_frm.textBoxNombreFichero, Control).Focus()
						End If
					End If


				End If
				If bValidado = True Then

					If CType(m_frm.radioRTF, RadioButton).Checked = True Then
						' StreamWriter opened with only a path replaces existing content, which is
						' why the overwrite question comes first; Finally closes the writer even
						' if Write fails.
						writer = New System.IO.StreamWriter(sNombre)
						Try
							writer.Write(sTextoRtf)
							writer.Flush()
						Finally
							writer.Close()
						End Try
					ElseIf CType(m_frm.radioPDF, RadioButton).Checked = True Then
						Dim doc As New PrintDocument
						doc = New PrintDocument
						txt = New TextControl
						txt.Load(sTextoRtf, StringStreamType.RichTextFormat)

					End If

					' Reached only after the checks pass; a rejected name or a declined overwrite
					' leaves the form open.
					CType(m_frm, Form).Close()

				End If
			Catch Ex As Generic.Log.LogSavedException
				Throw Ex
			Catch Ex As Exception

				Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Ex)
				Throw New Generic.Log.LogSavedException
			End Try
		End Sub
	End Class
	Partial Public Class FormAlmacenarRTF
		Inherits Gui.Forms.WinForm
		Implements Generic.Resources.IResourceKeys


		''' <summary>
		''' Created in a field initializer with Me, so the helper exists before InitializeComponent
		''' runs; it touches the controls only when saving, by which point they exist.
		''' </summary>
		Dim m_frmCode As New FormAlmacenarRtfCode(Me)
		''' <summary>
		''' RTF text to save; it stays Nothing when the parameterless constructor is used.
		''' </summary>
		Dim m_sRtf As String
		''' <summary>
		''' Constructor sin el texto
		''' </summary>
		Public Sub New()

			' Llamada necesaria para el Diseñador.
			InitializeComponent()
			SetResourceKeys()
			' Agregue los argumentos de inicialización después de la llamada a InitializeComponent()

		End Sub
		''' <summary>
		''' Constructor con el texto
		''' </summary>
		Public Sub New(ByVal sRtf As String)
			m_sRtf = sRtf
			' Llamada necesaria para el Diseñador.
			InitializeComponent()
			' Agregue los argumentos de inicialización después de la llamada a InitializeComponent()
			SetResourceKeys()
		End Sub


		''' <summary>
		''' Click de examinar
		''' </summary>
		''' <param name="sender"></param>
		''' <param name="e"></param>
		Private Sub buttonExaminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonExaminar.Click
			Try
				Dim oFolder As Generic.ServiceComponents.Client.FolderBrowser
				oFolder = New Generic.ServiceComponents.Client.FolderBrowser
				' Only OK copies the chosen path; cancelling keeps the current folder text.
				If oFolder.ShowDialog = System.Windows.Forms.DialogResult.OK Then
					textBoxCarpeta.Text = oFolder.DirectoryPath
				End If

			Catch Ex As Generic.Log.LogSavedException
				Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, Ex.Message)

			Catch Ex As Exception
				Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Ex)
				Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

			End Try
		End Sub
		''' <summary>
		''' Click de aceptar para guardar los documentos
		''' </summary>
		''' <param name="sender"></param>
		''' <param name="e"></param>
		Private Sub butonAlmacenar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butonAlmacenar.Click
			Try
				' Both fields must be non-empty; the folder check ignores surrounding spaces, the
				' name check does not.
				If Not (textBoxCarpeta.Text.Trim = "" Or textBoxNombreFichero.Text = "") Then
					m_frmCode.GuardarFicheroRTF(m_sRtf, textBoxCarpeta.Text, textBoxNombreFichero.Text)
				Else
					' When both fields are empty, focus goes to the name box.
					If textBoxNombreFichero.Text = "" Then
						textBoxNombreFichero.Focus()
					ElseIf textBoxCarpeta.Text.Trim = "" Then
						textBoxCarpeta.Focus()
					End If
					Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextFaltanDatos"))
				End If


			Catch Ex As Generic.Log.LogSavedException

				' A failure the helper already logged is only shown, with its message, and not
				' logged again.
				Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextMessageErrorGuardandoFichero"), Ex.Message)

			Catch Ex As Exception
				Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Ex)
				Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextMessageErrorGuardandoFichero"))

			End Try
		End Sub

		''' <summary>
		''' Maps the form caption and each control to a resource key for its text; both constructors
		''' call it after InitializeComponent so the controls exist.
		''' </summary>
		Friend Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
			ResourceKeyForText = "TextGuardar"
			butonAlmacenar.ResourceKeyForText = "TextGuardar"
			buttonExaminar.ResourceKeyForText = "TextExaminar"
			buttonCancelar.ResourceKeyForText = "TextCancelar"
			labelNombreFichero.ResourceKeyForText = "TextNombre"
			labelCarpeta.ResourceKeyForText = "TextCarpeta"
			radioPDF.ResourceKeyForText = "TextPDF"
			radioRTF.ResourceKeyForText = "TextRTF"
		End Sub
		Public Overloads Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
			Try
				MyBase.ChangeLanguage(oMultiLanguage)

			Catch Ex As Generic.Log.LogSavedException

				Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, Ex.Message)

			Catch Ex As Exception
				Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Ex)
				Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

			End Try
		End Sub

		Private Sub buttonCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonCancelar.Click
			Try
				' Cancelling closes the form and then disposes it.
				Me.Close()
				Me.Dispose()
			Catch Ex As Generic.Log.LogSavedException
				Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, Ex.Message)
			Catch Ex As Exception
				Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Ex)
				Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
			End Try
		End Sub

	End Class
End Namespace
