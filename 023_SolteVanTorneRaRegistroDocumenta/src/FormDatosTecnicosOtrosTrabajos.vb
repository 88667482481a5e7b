' Provides a form for the technical data of "otros trabajos" with a context menu of navigation and
' editing actions, and a helper class that runs those navigation actions. The form passes its
' expediente and document identifiers to its base, then builds a helper that keeps a reference
' back to the form. Menu clicks either go to base-class editing handlers or go through the helper.
' The helper reads the form's identifier properties, builds the target form and hands it to the
' form's OnFormShow. Errors follow one convention: the helper logs any unexpected exception
' remotely and rethrows LogSavedException, and the form's handlers show that exception's message
' without logging it a second time.
Option Strict Off

Imports Gui.Forms
Imports Generic.Databases
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client

Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.RegistroDocumental

Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Entidades

Namespace SolteVan.TorneRa.RegistroDocumental

Public Class FormDatosTecnicosOtrosTrabajos

    ''' <summary>
    ''' Helper that carries out the navigation actions. It is created in the constructor and only
    ''' after InitializeComponent has run.
    ''' </summary>
    Private ofrmCode As FormDatosTecnicosOtrosTrabajosCode

    Public Sub New(ByVal IdExpediente As Int32, _
                   ByVal IdDocumento As Int32, _
                   ByVal sExpedienteCodigo As String, _
                   ByVal iTipoTrabajo As Integer, _
                   ByVal TipoFormato As ComponentesDeServidor.Constantes.TiposFormatos, ByVal iEnvioCompleto As Integer, ByVal iIdTituloDocumento As Integer, _
                   ByVal iIdDelegacionTramite As Integer)

        ' The base receives every identifier first, so the properties the helper later reads
        ' (IdExpediente, IdDocumento and the rest) are set before any menu action can run.
        MyBase.New(IdExpediente, IdDocumento, sExpedienteCodigo, iTipoTrabajo, TipoFormato, iEnvioCompleto, iIdTituloDocumento, iIdDelegacionTramite)

        'Llamada necesaria para el diseñador.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Try

            ofrmCode = New FormDatosTecnicosOtrosTrabajosCode(Me)

        Catch ex As LogSavedException

            ' A LogSavedException means the helper has already sent the error to the remote log,
            ' so the only step left is to show it to the user.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception

            ' Any other exception has not been logged yet, so it is saved remotely before the
            ' message is shown.
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Builds three menu groups in this order: navigation (expediente, documento), editing of the
    ''' otros trabajos data, and tramitación. Each group is added to the container only after its
    ''' items are built.
    ''' </summary>
    Protected Overrides Sub InitWinXPContextMenu()

        Try

            ' The base members assigned below keep references to the individual items, so the base
            ' class can reach them later.
            MyBase.m_WinXPcontextMenu = New WinXPContextMenuGroup

            Dim oWinXPContextMenu As WinXPContextMenu = New WinXPContextMenu()
            ' The first group uses the "TextVacio" resource as its header text.
            oWinXPContextMenu.ResourceKeyForText = "TextVacio"
            MyBase.m_oWCMExpediente = oWinXPContextMenu.AddMenuItem("TextIraExpediente", New EventHandler(AddressOf MenuIraExpedienteCE))
            MyBase.m_oWCMDocumento = oWinXPContextMenu.AddMenuItem("TextIraDocumento", New EventHandler(AddressOf MenuIradocumentoCE))
            MyBase.m_oWCMExpediente.ResourceKeyForPicture = "imgPequeExpedienteParaMenu"
            MyBase.m_oWCMExpediente.PictureVisible = True
            MyBase.m_oWCMDocumento.ResourceKeyForPicture = "imgPequeDocumento"
            MyBase.m_oWCMDocumento.PictureVisible = True
            MyBase.m_WinXPcontextMenu.AddContextMenu(oWinXPContextMenu)

            oWinXPContextMenu = New WinXPContextMenu()
            oWinXPContextMenu.ResourceKeyForText = "TextOtrosTrabajos"
            ' The editing, manual-fees and delete items go straight to handlers in the base class
            ' rather than through the helper.
            MyBase.m_oWCMModificarBaremacion = oWinXPContextMenu.AddMenuItem("TextMenuEditarDatosTecnicosOtrosTrabajos", New EventHandler(AddressOf MyBase.EditarDatosTecnicosOtrosTrabajos))
            MyBase.m_oWCMHonorariosManuales = oWinXPContextMenu.AddMenuItem("TextMenuHonorariosManuales", New EventHandler(AddressOf MyBase.EditarHonorariosManuales))
            MyBase.m_oWCMEliminarBaremacion = oWinXPContextMenu.AddMenuItem("TextMenuEliminarDatosTecnicosEdificacion", New EventHandler(AddressOf MyBase.EliminarDatosTecnicosOtrosTrabajos))
            MyBase.m_WinXPcontextMenu.AddContextMenu(oWinXPContextMenu)

            oWinXPContextMenu = New WinXPContextMenu()
            oWinXPContextMenu.ResourceKeyForText = "TextMenuTramitacion"
            ' Goes to the overridable MuestraConceptosEconomicos, and this form's override sends
            ' the call on to the helper.
            MyBase.m_oWCMDatosEconomicos = oWinXPContextMenu.AddMenuItem("TextConceptosEconomicos", New EventHandler(AddressOf MuestraConceptosEconomicos))
            MyBase.m_WinXPcontextMenu.AddContextMenu(oWinXPContextMenu)

        Catch ex As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    ''' <summary>
    ''' Thin wrapper; each menu handler below forwards to the helper and turns any exception into an
    ''' error message, so no exception leaves the event handler.
    ''' </summary>
    Protected Sub MenuIraExpedienteCE(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            ofrmCode.MenuIraExpedienteCE()

        Catch ex As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        End Try

    End Sub

    Protected Sub MenuIradocumentoCE(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            ofrmCode.MenuIraDocumentoCE()

        Catch ex As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        End Try

    End Sub

    Protected Overrides Sub MuestraConceptosEconomicos(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            ofrmCode.MuestraConceptosEconomicos()

        Catch ex As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        End Try

    End Sub

End Class

Public Class FormDatosTecnicosOtrosTrabajosCode

#Region " Constructores y Destructores "

    ''' <summary>
    ''' Keeps the owning form so that later calls can read its identifiers and call its OnFormShow.
    ''' </summary>
    Public Sub New(ByVal frm As FormDatosTecnicosOtrosTrabajos)
        Try

            m_frm = frm

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            ' After the remote log is saved, the exception is replaced by a LogSavedException,
            ' which tells the caller that logging has already been done.
            Throw New LogSavedException

        End Try
    End Sub

#End Region

#Region " Constantes "
#End Region

#Region " Atributos "

    Private m_frm As FormDatosTecnicosOtrosTrabajos

#End Region

#Region " Funciones Privadas "
#End Region

#Region " Funciones Friend "

    Friend Sub MuestraConceptosEconomicos()

        Try

            ' Passes on all eight identifiers of the current form in the same order as this form's
            ' own constructor, so the economic-concepts form opens for the same expediente and
            ' document.
            Dim frm As New FormConceptosEconomicos(m_frm.IdExpediente, m_frm.IdDocumento, m_frm.ExpedienteCodigo, m_frm.IdTipoTrabajo, m_frm.TipoFormato, m_frm.EnvioCompleto, m_frm.IdTituloDocumento, m_frm.DelegacionTramite)
            ' The owning form's OnFormShow displays the new form, and True is passed through
            ' unchanged.
            m_frm.OnFormShow(frm, True)

        Catch ex As LogSavedException

            ' Already logged, so it is rethrown as it is and not logged a second time.
            Throw ex

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        End Try

    End Sub

    Friend Sub MenuIraExpedienteCE()

        Try

            ' Only the expediente identifier is needed to open the expediente form.
            Dim frm As New FormExpediente(m_frm.IdExpediente)
            m_frm.OnFormShow(frm, True)

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        End Try

    End Sub

    Friend Sub MenuIraDocumentoCE()

        Try

            ' The document form needs both identifiers, since the document is located within its
            ' expediente.
            Dim frm As New FormDocumento(m_frm.IdExpediente, m_frm.IdDocumento)
            m_frm.OnFormShow(frm, True)

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        End Try

    End Sub

#End Region

End Class

End Namespace
