' Colegio card form that enables its editing menus, including the new-delegation menu, only for a
' new record or a negative entity id. The new-delegation menu and double-clicks on the delegations
' list are forwarded to a FormFichaColegiosCode helper. The constructors create the helper and set
' the flag before DoInit, so HabilitaMenu sees the final value. Errors from the helper arrive as
' LogSavedException when they are already logged and are shown with their message; anything else
' is logged remotely and reported with the generic error.
Imports Generic.Log
Imports Generic.Resources
Imports Gui.Forms
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.TorneRa.Seguridad
Imports SolteVan.TorneRa.Seguridad.Entidades
Imports SolteVan.ComponentesDeServidor.Entidades

Public Class FormFichaColegios
    Inherits EvlaRex.Entidades.FormFichaColegio

#Region "Globales"
    Private ofrmColegiosCode As FormFichaColegiosCode
    ''' <summary>
    ''' Stays False for a non-negative id, because only the constructors assign it; HabilitaMenu
    ''' reads it to enable or disable the menus.
    ''' </summary>
    Private m_bIdEntidadNegativo As Boolean

#End Region

#Region "Inicialización"

    ''' <summary>
    ''' Nuevo
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New()
        Try

            ofrmColegiosCode = New FormFichaColegiosCode(Me)
            ' A new record always gets editable menus.
            m_bIdEntidadNegativo = True

            'se llama a DoInit para que en mdirecciones se inicie el idEntidad
            Me.DoInit()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub


    ''' <summary>
    ''' Editar
    ''' </summary>
    ''' <param name="iId_Entidad"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal iId_Entidad As Integer)
        MyBase.New(iId_Entidad)

        Try

            ofrmColegiosCode = New FormFichaColegiosCode(Me)
            ' For example, id 7 keeps the flag False and disables all five menus in HabilitaMenu,
            ' while id -1 enables them.
            If iId_Entidad < 0 Then
                m_bIdEntidadNegativo = True
            End If

            'se llama a DoInit para que en mdirecciones se inicie el idEntidad
            Me.DoInit()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Inicialización general
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub DoInit()

        Try

            Me.HabilitaMenu()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    Private Sub HabilitaMenu()
        Try
            'acceso al formulario para editar datos
            Me.WinMenuEditarDatos.Enabled = m_bIdEntidadNegativo
            Me.WinMenuEditarDir.Enabled = m_bIdEntidadNegativo
            Me.WinMenuEditarTel.Enabled = m_bIdEntidadNegativo
            Me.WinMenuEditarMail.Enabled = m_bIdEntidadNegativo
            Me.WinMenuNuevaDelegacion.Enabled = m_bIdEntidadNegativo
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Menús"

    ''' <summary>
    ''' The menu's Nueva delegación opens TorneRa's delegation card (FormFichaColegiosCode).
    ''' </summary>
    Protected Overrides Sub MenuNuevaDelegacion(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Delegates to the helper's MenuNuevaOficina, and any exception it raises is reported
            ' here rather than passed on to the menu.
            ofrmColegiosCode.MenuNuevaOficina()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Overrides Sub WinListViewDelegaciones_ItemDblClick(ByVal sender As Object, ByVal dRow As System.Collections.ArrayList) Handles WinListViewDelegaciones.ItemDblClick

        Try

            ' The delegations double-click reuses the helper's WinListViewOficinas_ItemDblClick,
            ' and the clicked row argument is not passed to it.
            ofrmColegiosCode.WinListViewOficinas_ItemDblClick()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

#End Region


End Class
