' Wires the document form's grid events, visibility changes and document context-menu commands to
' the m_oFormDocumentosCode object, which holds the actual logic, so this part of the class only
' forwards calls and reports failures. Every handler uses the same two-branch error routine. A
' Log.LogSavedException is shown with the standard error text plus its own message and is not sent
' to SaveErrorInRemoteLogFile. Any other exception is written to the remote log first, and the
' user then sees only the standard error text. No exception leaves a handler.
Imports System.Windows.Forms
Imports Generic
Imports Generic.Resources

Imports Gui.Forms

Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.GestionEconomica.FormGestionEconomica

Partial Public Class FormDocumentos
    Inherits Gui.Forms.WinForm
    Implements ISolapa
    Implements IContextMenuProvider
    Implements Generic.Resources.IResourceKeys




#Region " Miembros "

#End Region 'Miembros

#Region " Eventos "

    ''' <summary>
    ''' Runs each time the professionals grid prepares a cell's style for drawing. Only the style
    ''' event arguments go to the code object, so the styling cannot depend on which grid raised it.
    ''' </summary>
    Private Sub winDataGridProfesionalesDocumento_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs) Handles WinDataGridProfesionales.PrepareViewStyleInfo
        Try
            ' The LogSavedException branch has to stay above the general Exception branch, because
            ' VB picks the first matching Catch and Exception would otherwise take it.
            m_oFormDocumentosCode.winDataGridProfesionalesDocumento_PrepareViewStyleInfo(e)
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            ' The remote-log call comes before the message box, so the error is recorded even if
            ' the modal dialog is never closed.
            log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The deleted row range in e is ignored: any deletion from the members grid triggers a full
    ''' recalculation of button states by HabilitarBotones.
    ''' </summary>
    Private Sub dataGridColegiadosDocumento_RowsDeleted(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowRangeEventArgs) Handles dataGridColegiadosDocumento.RowsDeleted
        Try
            m_oFormDocumentosCode.HabilitarBotones()
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Shares HabilitarBotones with the members grid, so removing the last commissioning party and
    ''' removing the last member both go through the same enabling rules.
    ''' </summary>
    Private Sub winDataGridEncargantesDocumento_RowsDeleted(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowRangeEventArgs) Handles winDataGridEncargantesDocumento.RowsDeleted
        Try
            m_oFormDocumentosCode.HabilitarBotones()
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Relays the code object's FormShow event to OnFormShow with the form and its has-children
    ''' flag unchanged. Because both are Overridable, a derived form can change how child forms are
    ''' shown without touching the code object.
    ''' </summary>
    Protected Overridable Sub m_oFormDocumentosCode_FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean) Handles m_oFormDocumentosCode.FormShow
        Try
            OnFormShow(frm, bTieneHijos)
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' All three grids funnel into one Grid_CurrentCellActivating, and sender is how it tells them
    ''' apart. e is passed through as is, so anything the shared method sets on it takes effect on
    ''' the grid's activation.
    ''' </summary>
    Private Sub dataGridColegiadosDocumento_CurrentCellActivating(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCurrentCellActivatingEventArgs) Handles dataGridColegiadosDocumento.CurrentCellActivating
        Try
            m_oFormDocumentosCode.Grid_CurrentCellActivating(sender, e)
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Same shared routine as the members grid. Here sender is the commissioning-parties grid.
    ''' </summary>
    Private Sub winDataGridEncargantesDocumento_CurrentCellActivating(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCurrentCellActivatingEventArgs) Handles winDataGridEncargantesDocumento.CurrentCellActivating
        Try
            m_oFormDocumentosCode.Grid_CurrentCellActivating(sender, e)
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Same shared routine. Here sender is the professionals grid.
    ''' </summary>
    Private Sub winDataGridProfesionalesDocumento_CurrentCellActivating(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCurrentCellActivatingEventArgs) Handles WinDataGridProfesionales.CurrentCellActivating
        Try
            m_oFormDocumentosCode.Grid_CurrentCellActivating(sender, e)
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Overrides the form's own visibility hook rather than subscribing to VisibleChanged, so the
    ''' code object is notified on both show and hide.
    ''' </summary>
    Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)
        Try
            ' The base call comes first so VisibleChanged subscribers see the change before the
            ' code object reacts. If the base call throws, the code object is not called for that
            ' change.
            MyBase.OnVisibleChanged(e)
            m_oFormDocumentosCode.OnVisibleChanged()
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub
#End Region 'Eventos

#Region "Menus"

#Region "Menus Documento"
    ''' <summary>
    ''' None of these menu handlers has a Handles clause; they run only once attached to a menu
    ''' item's event at run time. Their sender and e are discarded except where noted.
    ''' </summary>
    Protected Overridable Sub MenuEditarDocumentoActual(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' The form's permission flag for the document manager is read at click time and handed
            ' over, so a change to it before the click is honoured.
            m_oFormDocumentosCode.EditarDocumentoActual(bPermisosGestorDocumental)
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Takes the same permission flag as EditarDocumentoActual, so title editing and document
    ''' editing follow one access rule.
    ''' </summary>
    Protected Overridable Sub MenuEditarTitulo(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oFormDocumentosCode.EditarTitulo(bPermisosGestorDocumental)
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Not Overridable, so a derived form cannot replace the document-states command through this
    ''' method.
    ''' </summary>
    Protected Sub MenuMostrarEstadosDocumento(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oFormDocumentosCode.MostrarEstadosDocumento()
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Overridable like most commands; a derived form may skip the code object entirely by
    ''' overriding it.
    ''' </summary>
    Protected Overridable Sub MenuVerEditarOrdenes(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oFormDocumentosCode.MenuVerEditarOrdenes()
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' VB is case-insensitive, so the call binds to MenuVerEditarincidencias on the code object
    ''' whatever the casing.
    ''' </summary>
    Protected Overridable Sub MenuVerEditarIncidencias(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oFormDocumentosCode.MenuVerEditarincidencias()
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' With no access modifier this Sub defaults to Public, unlike its Protected neighbours, so
    ''' code outside the class can also trigger adding a member.
    ''' </summary>
    Overridable Sub MenuMostrarAltaColegiado(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oFormDocumentosCode.MostrarAltaColegiado()
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' The removal commands (member, commissioning party, professional) are all non-overridable and
    ''' take no arguments. The code object must determine the target row itself.
    ''' </summary>
    Protected Sub MenuMostrarBajaColegiado(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oFormDocumentosCode.MostrarBajaColegiado()
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' The only menu command that forwards sender and e. MostrarAltaEncargante can therefore
    ''' inspect which menu item was clicked.
    ''' </summary>
    Protected Overridable Sub MenuMostrarAltaEncargante(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oFormDocumentosCode.MostrarAltaEncargante(sender, e)
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Adding a professional takes no arguments, unlike adding a commissioning party.
    ''' </summary>
    Protected Overridable Sub MenuMostrarAltaProfesional(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oFormDocumentosCode.MostrarAltaProfesional()
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Non-overridable; see the member-removal command for the shared pattern.
    ''' </summary>
    Protected Sub MenuMostrarBajaEncargante(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oFormDocumentosCode.MostrarBajaEncargante()
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Non-overridable; same pattern as the other two removal commands.
    ''' </summary>
    Protected Sub MenuMostrarBajaProfesional(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oFormDocumentosCode.MostrarBajaProfesional()
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Forwards to MuestraDatosTecnicos with no arguments.
    ''' </summary>
    Protected Overridable Sub MenuMuestraDatosTecnicos(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oFormDocumentosCode.MuestraDatosTecnicos()
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Any failure during confirmation is reported through the same dialog path as the viewing
    ''' commands.
    ''' </summary>
    Protected Overridable Sub MenuConfirmarRevAdm(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oFormDocumentosCode.ConfirmarRevAdm()
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Non-overridable, so the phases view is fixed for derived forms.
    ''' </summary>
    Protected Sub MenuMuestraFases(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oFormDocumentosCode.MuestraFases()
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Cloning is delegated whole; this form does not refresh any grid itself afterwards.
    ''' </summary>
    Protected Overridable Sub MenuClonarDocumento(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oFormDocumentosCode.ClonarDocumento()
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Calls MuestraIncidenciasNuevo, a different entry point from the one used by
    ''' MenuVerEditarIncidencias, although both relate to incidences.
    ''' </summary>
    Protected Overridable Sub MenuMuestraIncidencias(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oFormDocumentosCode.MuestraIncidenciasNuevo()
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Forwards to MuestraConceptosEconomicos with no arguments.
    ''' </summary>
    Protected Overridable Sub MenuMuestraConceptosEconomicos(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oFormDocumentosCode.MuestraConceptosEconomicos()
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Private, so it is neither overridable nor callable from a derived form. Only this class can
    ''' attach it to a menu item.
    ''' </summary>
    Private Sub MenuVisar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oFormDocumentosCode.MenuVisar()
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Public Overridable: callable from outside the form and replaceable in derived forms.
    ''' </summary>
    Public Overridable Sub MenuMostrarEstructuraDocumental(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oFormDocumentosCode.MostrarEstructuraDocumental()
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The date change is handled entirely by CambioFechaVisado. This handler adds only the error
    ''' reporting.
    ''' </summary>
    Protected Overridable Sub MenuCambiarFechaVisado(ByVal sender As Object, ByVal e As EventArgs)
        Try
            m_oFormDocumentosCode.CambioFechaVisado()
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Non-overridable; opens the related-documents view through the code object.
    ''' </summary>
    Protected Sub MenuMostrarDocumentosRelacionados(ByVal sender As Object, ByVal e As EventArgs)
        Try
            m_oFormDocumentosCode.MostrarDocumentosRelacionados()
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#End Region


End Class
