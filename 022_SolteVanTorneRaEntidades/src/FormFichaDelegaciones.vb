' Delegation record window built on the shared office/bank form, which it changes only by gating
' the edit menus. Each constructor sets m_bIdEntidadNegativo first and then runs DoInit, which
' calls HabilitaMenu, which copies the flag onto the data, address, phone and mail menus. Errors
' are shown to the user through WinMsgForm instead of being thrown, so construction still
' completes. Exceptions not yet logged are saved to the remote log before the generic message
' appears.
Imports Gui.Forms
Imports SolteVan.EvlaRex
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor.Entidades
Imports Generic.Log

Public Class FormFichaDelegaciones
   Inherits EvlaRex.Entidades.FormFichaOficinaBanco

#Region "Declaraciones Relacionadas con el diseñador"
#End Region 'Relacionadas con el diseñador

#Region "Campos privados "

   ''' <summary>
   ''' Defaults to False, so an id of zero or above leaves every edit menu disabled.
   ''' </summary>
   Private m_bIdEntidadNegativo As Boolean

#End Region 'Campos  privados 

#Region " Constructores "

   Public Sub New()

      MyBase.New()

      Try
			   ' The flag must be set before DoInit, because HabilitaMenu reads it.
			   m_bIdEntidadNegativo = True
            'Inicializamos componentes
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
			   ' For example, -5 enables editing, while 0 or 42 leave the flag False.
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
         ' All four menus always share one state: either all are editable or none are.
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
