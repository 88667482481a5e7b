' Bank card form whose editing menus can be used only for a new bank or one with a negative entity
' id. Double-clicks on the offices list are handed to a FormFichaBancosCode helper. Both
' constructors build the helper, set the flag and then call DoInit, which applies the flag to the
' menus through HabilitaMenu. Every handler uses the same pattern: a LogSavedException has already
' been logged, so its message is shown, while any other exception is logged remotely first and
' then shown as the generic error.
Imports Generic.Log
Imports Generic.Resources
Imports Gui.Forms
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.TorneRa.Seguridad
Imports SolteVan.TorneRa.Seguridad.Entidades
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.Entidades


Public Class FormFichaBancos
    Inherits EvlaRex.Entidades.FormFichaBanco

#Region "Globales"
    Private ofrmBancosCode As FormFichaBancosCode
    ''' <summary>
    ''' True for a new card; for an existing id it is set only when the id is negative, and
    ''' otherwise it keeps the default False.
    ''' </summary>
    Private m_bIdEntidadNegativo As Boolean

#End Region

#Region "Inicialización"
    Public Sub New()
        MyBase.New()
        Try
            ofrmBancosCode = New FormFichaBancosCode(Me)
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

    Public Sub New(ByVal iId_Entidad As Integer)
        MyBase.New(iId_Entidad)
        Try

            ofrmBancosCode = New FormFichaBancosCode(Me)
            ' For example, id 25 leaves the flag False, so HabilitaMenu disables every editing
            ' menu, while id -4 sets it and the menus stay enabled.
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
    Private Sub DoInit()

        Try

            Me.HabilitaMenu()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Must run after the flag is set, since it only copies the flag's value into the Enabled state
    ''' of each menu listed.
    ''' </summary>
    Private Sub HabilitaMenu()
        Try
            'acceso al formulario para editar datos
            Me.WinMenuEditarDatos.Enabled = m_bIdEntidadNegativo
            Me.WinMenuEditarDir.Enabled = m_bIdEntidadNegativo
            Me.WinMenuEditarTel.Enabled = m_bIdEntidadNegativo
            Me.WinMenuEditarMail.Enabled = m_bIdEntidadNegativo
            Me.WinMenuEliminarOficina.Enabled = m_bIdEntidadNegativo
            Me.WinMenuNuevaOficina.Enabled = m_bIdEntidadNegativo
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Menús"
    Protected Overrides Sub WinListViewOficinas_ItemDblClick(ByVal sender As Object, ByVal dRow As System.Collections.ArrayList) Handles WinListViewOficinas.ItemDblClick

        Try

            ' The helper reads the office id from the list's first selected item in the Oficinas
            ' table and opens FormFichaOficinasBancos for that id, with this bank's id.
            ofrmBancosCode.WinListViewOficinas_ItemDblClick()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

#End Region


End Class
