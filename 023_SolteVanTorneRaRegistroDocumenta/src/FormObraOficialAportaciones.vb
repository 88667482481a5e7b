' Form for a work's aportaciones that replaces the base context menu with its own group. It routes
' the economic concepts and navigation actions to a FormObraOficialAportacionesCode. The
' constructor passes all its arguments to the base form, builds the designer controls, and then
' creates the code object, showing any failure instead of throwing it. The context menu group
' holds three menus: baremación actions, tramitación actions, and navigation to the expediente and
' document.
Imports SolteVan.EvlaRex
Imports SolteVan.ComponentesDeServidor
Imports Gui.Forms

Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client

Namespace SolteVan.TorneRa.RegistroDocumental
    Public Class FormObraOficialAportaciones

        ''' <summary>
        ''' If creating this fails, the constructor only shows the error, so the field stays
        ''' Nothing. A later menu action then fails, and its handler logs and shows that error.
        ''' </summary>
        Dim ofrmCode As FormObraOficialAportacionesCode

#Region "Constructor"
        Public Sub New(ByVal IdExpediente As Integer, ByVal IdDocumento As Integer, ByVal sExpediente As String, _
                       ByVal iTipoTrabajo As Integer, ByVal FormatoDocumento As ComponentesDeServidor.Constantes.TiposFormatos, ByVal iEnvioCompleto As Integer, _
                        ByVal iIdTituloDocumento As Integer, ByVal iIdDelegacionTramite As Integer)

            ' The base form receives every argument unchanged. The code object is created only
            ' after InitializeComponent, and it is built from this form alone.
            MyBase.New(IdExpediente, IdDocumento, sExpediente, iTipoTrabajo, FormatoDocumento, iEnvioCompleto, iIdTituloDocumento, iIdDelegacionTramite)

            '//Carga de componentes
            Me.InitializeComponent()

            '//Realizamos el tratamiento de excepciones
            Try
                '//Asignamos el form al código del mismo
                Me.ofrmCode = New FormObraOficialAportacionesCode(Me)
            Catch exLog As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
            Catch e As Exception
                LogClient.SaveErrorInRemoteLogFile(e)
                WinMsgForm.ShowError(ResourcesPool.DefaultError, e.Message)
            End Try
        End Sub
#End Region

#Region "Eventos"

#End Region

#Region "WinXPContextMenu"
        Protected Overrides Sub InitWinXPContextMenu()
            Try
                '_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_
                '//Creamos un nuevo WinXPContextMenuGroup
                Me.m_WinXPcontextMenu = New WinXPContextMenuGroup

                '_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_
                '//Creamos un WinXPContextMenu y lo asignamos al WinXPContextMenuGroup
                Dim oWinContextMenu As New WinXPContextMenu
                oWinContextMenu.ResourceKeyForText = "TextBaremacion"
                '//Añadimos los menús correspondientes a las acciones relacionadas con la baremación
                Me.m_oWCMModificarBaremacion = oWinContextMenu.AddMenuItem("TextEditar", AddressOf Me.EditarDatosTecnicosEdificacion)
                Me.m_oWCMHonorariosManuales = oWinContextMenu.AddMenuItem("TextMenuHonorariosManuales", AddressOf Me.EditarHonorariosManuales)
                Me.m_oWCMEliminarBaremacion = oWinContextMenu.AddMenuItem("TextMenuEliminarDatosTecnicosEdificacion", AddressOf Me.EliminarDatosTecnicosEdificacion)
                '//Añadimos el contextMenu al WinContextGroup
                Me.m_WinXPcontextMenu.AddContextMenu(oWinContextMenu)

                '_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_
                oWinContextMenu = New WinXPContextMenu
                oWinContextMenu.ResourceKeyForText = "TextMenuTramitacion"
                '//Añadimos los ítems de este menú
                Me.m_oWCMFases = oWinContextMenu.AddMenuItem("TextFases", AddressOf Me.MenuMuestraFases)
                Me.m_oWCMDatosEconomicos = oWinContextMenu.AddMenuItem("TextConceptosEconomicos", AddressOf Me.MenuMuestraConceptosEconomicos)
                Me.m_oWCMDatosEconomicos.ResourceKeyForPicture = "ImgConfirmado"
                ' With TORNERA set, no visado item is added and m_oWCMVisar is not assigned here,
                ' so code that uses it must allow for that. This menu then has two items instead
                ' of three.
                If Not (ComponentesDeServidor.Constantes.TORNERA) Then
                    Me.m_oWCMVisar = oWinContextMenu.AddMenuItem("TextVisado", AddressOf Me.MenuMuestraVisar)
                    Me.m_oWCMVisar.ResourceKeyForPicture = "ImgConfirmado"
                End If

                '//Añadimos este contextmenu con estos 3 items al WinXPContextMenuGroup
                Me.m_WinXPcontextMenu.AddContextMenu(oWinContextMenu)
                '_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_
                '//Creamos el WinContextMenu para ir a expediente y documento
                oWinContextMenu = New WinXPContextMenu
                ' The navigation menu uses the TextVacio key for its title. Unlike the other items
                ' here, its two items set PictureVisible to True after receiving a picture key.
                oWinContextMenu.ResourceKeyForText = "TextVacio"

                ' These are wired to MenuIraExpedienteCE and MenuIradocumentoCE below, which pass
                ' the request on to the code object.
                Me.m_oWCMExpediente = oWinContextMenu.AddMenuItem("TextIraExpediente", AddressOf Me.MenuIraExpedienteCE)
                Me.m_oWCMDocumento = oWinContextMenu.AddMenuItem("TextIraDocumento", AddressOf Me.MenuIradocumentoCE)
                Me.m_oWCMExpediente.ResourceKeyForPicture = "imgPequeExpedienteParaMenu"
                Me.m_oWCMExpediente.PictureVisible = True
                Me.m_oWCMDocumento.ResourceKeyForPicture = "imgPequeDocumento"
                Me.m_oWCMDocumento.PictureVisible = True
                '_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_/_
                '//Añadimos el menú del documento y expediente al WinXPContextMenuGroup
                Me.m_WinXPcontextMenu.AddContextMenu(oWinContextMenu)
            Catch exLog As LogSavedException
                ' A failure while building the menus is shown rather than thrown. In that case the
                ' new group keeps only the menus added before the error.
                WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
            Catch exc As Exception
                LogClient.SaveErrorInRemoteLogFile(exc)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        End Sub
#End Region

#Region "Eventos Menús"

        ''' <summary>
        ''' Overrides the base handler so that the economic concepts view is produced by the code
        ''' object. The handlers in this region log unlogged errors remotely and then show the
        ''' exception message.
        ''' </summary>
        Protected Overrides Sub MenuMuestraConceptosEconomicos(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                Me.ofrmCode.MuestraConceptosEconomicos()

            Catch exLog As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
            Catch exc As Exception
                LogClient.SaveErrorInRemoteLogFile(exc)
                WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Attached to the expediente navigation item in InitWinXPContextMenu; the work is done by
        ''' the code object's MenuIraExpedienteCE.
        ''' </summary>
        Protected Sub MenuIraExpedienteCE(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                Me.ofrmCode.MenuIraExpedienteCE()

            Catch exLog As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
            Catch exc As Exception
                LogClient.SaveErrorInRemoteLogFile(exc)
                WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Same routing as MenuIraExpedienteCE, for the document navigation item.
        ''' </summary>
        Protected Sub MenuIradocumentoCE(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                Me.ofrmCode.MenuIraDocumentoCE()

            Catch exLog As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
            Catch exc As Exception
                LogClient.SaveErrorInRemoteLogFile(exc)
                WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
            End Try
        End Sub

#End Region

    End Class
End Namespace
