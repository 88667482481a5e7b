' Organismo record window that extends the base organismo form with a delete action and edit
' gating. A FormFichaOrganismoCode helper is created in each constructor and later runs the
' deletion when the added context menu item fires. InitWXPContextMenu builds the base menu and
' then appends that delete item, stored in m_oWinMenuBorrar. HabilitaMenu gates the table manager
' and the edit menus on the negative-id flag. It also enables delete for either that flag or one
' specific connected user name. Errors are displayed through WinMsgForm instead of being
' propagated.
Imports Gui.Forms
Imports SolteVan.EvlaRex
Imports Generic.Resources
Imports Generic.Log


Public Class FormFichaOrganismo
   Inherits EvlaRex.Entidades.FormFichaOrganismo

#Region "Declaraciones Relacionadas con el diseñador"
#End Region 'Relacionadas con el diseñador

#Region "Campos privados "

   '************************************************************************************************
   '* Declaraciones Modificadas a mano
   Private m_frmMeCode As FormFichaOrganismoCode

   ''' <summary>
   ''' True for new or negative-id records, and False otherwise because no code here sets it.
   ''' </summary>
   Private m_bIdEntidadNegativo As Boolean
   '************************************************************************************************
   '* Fin declaciones Modificadas a mano
   '************************************************************************************************

#End Region 'Campos  privados

#Region "Campos friend "

    ''' <summary>
    ''' Placeholder id that FormFichaOrganismoCode checks so that it never tries to delete it.
    ''' </summary>
    Friend Const ID_ENTIDAD_FICTICIA As Integer = -1

#End Region

#Region " Constructores "
   Public Sub New()

      MyBase.New()

      Try
			   ' The helper must exist before the delete menu item can run MenuBorrar.
			   m_frmMeCode = New FormFichaOrganismoCode(Me)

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
			   If iId_Entidad < 0 Then
				   m_bIdEntidadNegativo = True
			   End If

			   ' The id constructor creates the helper after setting the flag, and still before
			   ' DoInit.
			   m_frmMeCode = New FormFichaOrganismoCode(Me)

            'Inicializamos componentes
            DoInit()
      Catch log As LogSavedException
         WinMsgForm.ShowError(ResourcesPool.DefaultError, log.Message)
      Catch ex As Exception
         Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
         WinMsgForm.ShowError(ResourcesPool.DefaultError)
      End Try

   End Sub
#End Region

#Region " Métodos privados "

   ''' <summary>
   ''' Body is empty, so all setup comes from the base constructor.
   ''' </summary>
   Private Sub DoInit()

      Try
         'No hace falta poner nada, sólo llamamos a la clase padre
      Catch log As LogSavedException
         WinMsgForm.ShowError(ResourcesPool.DefaultError, log.Message)
      Catch ex As Exception
         Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
         WinMsgForm.ShowError(ResourcesPool.DefaultError)
      End Try

   End Sub

    Protected Overrides Sub InitWXPContextMenu()

        ' The base menu must be built first, because the delete item is added to
        ' m_WXPcontextMenu.Item(0), which the base is relied on to create. The resource key
        ' TextEliminar gives the caption, and the item is kept in m_oWinMenuBorrar so HabilitaMenu
        ' can toggle it.
        Try

            'Incializamos el menú padre
            MyBase.InitWXPContextMenu()

            '************************************************************************************************
            '* Código modificado a mano
            'Añadimos el menu de borrar
            m_oWinMenuBorrar = m_WXPcontextMenu.Item(0).AddMenuItem("TextEliminar", AddressOf MenuBorrar)
            '************************************************************************************************
            '* Fin código modificado a mano
            '************************************************************************************************

        Catch log As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, log.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

   Private Sub HabilitaMenu()

      Try
			'Este ventana sólo la puede modificar el usuario de gestión
			TablesManager1.Enabled = m_bIdEntidadNegativo
			' Data, address, mail, phone and NIF-change menus all follow the same flag.
			WinMenuEditarDatos.Enabled = m_bIdEntidadNegativo
			WinMenuEditarDirecciones.Enabled = m_bIdEntidadNegativo
			WinMenuEditarMails.Enabled = m_bIdEntidadNegativo
			WinMenuEditarTelefonos.Enabled = m_bIdEntidadNegativo
			WinMenuCambioNif.Enabled = m_bIdEntidadNegativo

			'Sólo el usuari de Callcenter puede borrar organismos
			m_oWinMenuBorrar.Enabled = m_bIdEntidadNegativo
			' The comparison ignores case through ToLower, so "UserWebCall" also matches. That
			' user gets delete enabled even when the flag is False. If m_oWinMenuBorrar has not
			' been created yet, the line above throws, and the generic catch logs the error.
			If EvlaRex.EstadoDeUsuario.UsuarioConectado.ToLower() = "userwebcall" Then
				m_oWinMenuBorrar.Enabled = True
			End If
      Catch log As LogSavedException
         WinMsgForm.ShowError(ResourcesPool.DefaultError, log.Message)
      Catch ex As Exception
         Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
         WinMsgForm.ShowError(ResourcesPool.DefaultError)
      End Try

   End Sub

    '************************************************************************************************
    '* Código Modificado a mano
    Private Sub MenuBorrar(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            ' The helper rethrows every failure as LogSavedException, so the first catch below
            ' shows its message.
            m_frmMeCode.MenuBorrar()
        Catch log As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, log.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub
    '************************************************************************************************
    '* Fin código Modificado a mano

#End Region ' Métodos  privados 

End Class
