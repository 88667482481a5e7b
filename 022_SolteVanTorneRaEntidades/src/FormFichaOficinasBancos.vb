' Bank office record window that reuses the shared office/bank base form and adds only menu
' gating. The parameterless constructor marks the record as new. The id constructor marks it only
' when the id is negative. Both then call DoInit, which calls HabilitaMenu to enable or disable
' the four edit menus from that single flag. Failures at any step are caught locally and displayed
' with WinMsgForm, with unlogged exceptions sent to the remote log first.
Imports Gui.Forms
Imports SolteVan.EvlaRex
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor.Entidades
Imports Generic.Log

Public Class FormFichaOficinasBancos
   Inherits EvlaRex.Entidades.FormFichaOficinaBanco

#Region "Declaraciones Relacionadas con el diseñador"
#End Region 'Relacionadas con el diseñador

#Region "Campos privados "

   ''' <summary>
   ''' False unless set, so a record opened with a non-negative id is read-only in its menus.
   ''' </summary>
   Private m_bIdEntidadNegativo As Boolean

#End Region 'Campos  privados 

#Region " Constructores "

   Public Sub New()

        MyBase.New()

        Try
            ' Set before DoInit so HabilitaMenu sees the new-record state.
            m_bIdEntidadNegativo = True
            DoInit()
        Catch log As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, log.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    Public Sub New(ByVal iId_Entidad As Integer)

        MyBase.New(iId_Entidad)

        Try
            ' For example, -1 sets the flag and 7 keeps the menus disabled.
            If iId_Entidad < 0 Then
                m_bIdEntidadNegativo = True
            End If
            'Inicializamos componentes
            DoInit()
        Catch log As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, log.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

#End Region '  Constructores 

#Region " Métodos privados "

	Private Sub DoInit()
		Try
			'Habilitamos o deshabilitamos los menus dependiendo
			'de si tenemos o no que poder editar los datos del banco
			HabilitaMenu()
		Catch log As LogSavedException
			WinMsgForm.ShowError(ResourcesPool.DefaultError, log.Message)
		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			WinMsgForm.ShowError(ResourcesPool.DefaultError)
		End Try
	End Sub


	Private Sub HabilitaMenu()
		Try
			' Data, address, phone and mail editing all follow the same flag.
			WinMenuEditarDatos.Enabled = m_bIdEntidadNegativo
			WinMenuEditarDir.Enabled = m_bIdEntidadNegativo
			WinMenuEditarTel.Enabled = m_bIdEntidadNegativo
			WinMenuEditarMail.Enabled = m_bIdEntidadNegativo

		Catch log As LogSavedException
			WinMsgForm.ShowError(ResourcesPool.DefaultError, log.Message)
		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			WinMsgForm.ShowError(ResourcesPool.DefaultError)
		End Try

	End Sub

#End Region '  Métodos  privados 

#Region " Métodos friend "

#End Region


End Class
