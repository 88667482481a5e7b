' Deletes the organismo shown in a FormFichaOrganismo through the server-side Organismo component
' and reports the result. The integer that BorrarOrganismo returns picks the user message: three
' negative codes each show their own error resource, and any other value counts as deleted and
' closes the form. Failures reach the calling form as LogSavedException, after being logged
' remotely when they were not logged already.
Imports Generic.Log
Imports Generic.Resources
Imports Gui.Forms
Imports SolteVan.EvlaRex

Public Class FormFichaOrganismoCode

#Region " Campos privados "

	Private m_frmFichaOrganismo As FormFichaOrganismo

	''' <summary>
	''' The three codes -1, -2 and -3 are compared against BorrarOrganismo's result, and each
	''' selects its own error text.
	''' </summary>
	Private Const EXISTE_COMO_ARQUITECTO As Integer = -1

	Private Const EXISTE_COMO_ENCARGANTE As Integer = -2

	Private Const EXISTE_COMO_REPRESENTANTE As Integer = -3

#End Region 'Campos   privados


#Region "Constructores"
	Public Sub New(ByVal frm As FormFichaOrganismo)
		m_frmFichaOrganismo = frm
	End Sub
#End Region 'Constructores

#Region " Métodos privados "

	Friend Sub MenuBorrar()

		Dim iResultado As Integer
		Dim oOrganismo As ComponentesDeServidor.Entidades.Organismo

		Try
			' For the placeholder id -1, nothing is called and no message appears.
			If m_frmFichaOrganismo.IdEntidad <> FormFichaOrganismo.ID_ENTIDAD_FICTICIA Then
				oOrganismo = New ComponentesDeServidor.Entidades.Organismo()
				iResultado = oOrganismo.BorrarOrganismo(m_frmFichaOrganismo.IdEntidad)
				' For example, a result of -2 shows TextEntidadEsEncargante and leaves the form
				' open. A result of 0 or any value other than -1, -2 or -3 shows
				' TextEntidadBorrado and closes the form.
				Select Case iResultado
					Case EXISTE_COMO_ARQUITECTO
						WinMsgForm.ShowError(ResourcesPool.GetString("TextEntidadEsArquitecto"))
					Case EXISTE_COMO_ENCARGANTE
						WinMsgForm.ShowError(ResourcesPool.GetString("TextEntidadEsEncargante"))
					Case EXISTE_COMO_REPRESENTANTE
						WinMsgForm.ShowError(ResourcesPool.GetString("TextEntidadEsRepresentante"))
					Case Else
						WinMsgForm.ShowError(ResourcesPool.GetString("TextEntidadBorrado"))
						m_frmFichaOrganismo.Close()
				End Select
			End If
		Catch exLog As Generic.Log.LogSavedException
			Throw exLog
		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException
		Finally
			' Releases the component reference whether the delete succeeded or threw.
			If Not oOrganismo Is Nothing Then
				oOrganismo = Nothing
			End If
		End Try

	End Sub
#End Region 'Métodos  privados

End Class
