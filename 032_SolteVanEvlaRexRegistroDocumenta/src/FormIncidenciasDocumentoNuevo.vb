' Shows and edits the incidences of one document through a group tree (treeGrupos), a catalog
' control (UcCatalogoIncidencias) and the document's incidence control (UcIncidenciasDocumento).
' Nearly every form, control and menu event is passed to the companion
' FormIncidenciasDocumentoNuevoCode held in m_frmCode, which does the real work. Each relay sits
' in the same Try/Catch: a LogSavedException shows its message, and any other exception is logged
' remotely and then shows the default error. The parameterized constructor must store the ids
' before it builds the context menu, and it must create m_frmCode before SetResourceKeys. Closing
' the form offers to save pending changes, and every activation re-expands the tree and notifies
' the explorer through FormFocoIncidenciasAExplorador.
Option Strict On
Option Explicit On
Imports Gui.Forms
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Security
Imports Generic.Security.Client
Imports Generic.Resources
Imports Generic.SqlTypes
Imports Generic.Databases
Imports Generic.Security.SecurityToken
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.EvlaRex.Arquitectos
Imports System.Windows.Forms

Partial Public Class FormIncidenciasDocumentoNuevo
    Inherits WinForm
    Implements IResourceKeys, IContextMenuProvider

    ''' <summary>
    ''' Group that holds every context submenu. It is filled once by InitWXPContextMenu and handed
    ''' out through WinContextMenu, so it stays Nothing on a form built with the parameterless
    ''' constructor.
    ''' </summary>
    Protected m_WXPContextMenu As WinXPContextMenuGroup

    'Form instantiation parameters
    Protected Friend m_iIdDocumento As Integer
    Protected Friend m_iIdExpediente As Integer
    ''' <summary>
    ''' Read by InitWXPContextMenu to pick the document navigation label, and by the Closed handler
    ''' when it checks the document's marking. It must therefore be assigned before
    ''' InitWXPContextMenu runs.
    ''' </summary>
    Protected Friend m_iIdTipoDocumentoTitulo As Integer
    Protected Friend m_iIdDelegacionTramite As Integer

    ''' <summary>
    ''' Backing field for CodigoDocumento. ChangeLanguage builds the window title from it with all
    ''' spaces removed, so "AB 12" becomes "Inc. AB12".
    ''' </summary>
    Public m_sCodigoDocumento As String


    ''' <summary>
    ''' Plain wrapper over m_sCodigoDocumento with no validation. Setting it does not update the
    ''' window title until ChangeLanguage runs.
    ''' </summary>
    Public Property CodigoDocumento() As String
        Get
            Return m_sCodigoDocumento
        End Get
        Set(ByVal Value As String)
            m_sCodigoDocumento = Value
        End Set
    End Property


    ''' <summary>
    ''' Builds only the designer controls. It sets no ids, no code layer and no context menu, so the
    ''' relays below have no m_frmCode to call on a form created this way.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#Region "Load"

    ''' <summary>
    ''' Runs when the code layer raises FormShow, because m_frmCode is declared WithEvents. It
    ''' passes the same form and child flag on to OnFormShow.
    ''' </summary>
    Private Sub m_frmFormCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_frmCode.FormShow
        Try
            OnFormShow(frm, bTieneHijos)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The order of steps matters here. The ids are stored first because InitWXPContextMenu reads
    ''' m_iIdTipoDocumentoTitulo. The code layer is created before SetResourceKeys because that
    ''' method only delegates to m_frmCode. Any failure is shown to the user and not rethrown, so
    ''' the caller still gets a possibly half-built form.
    ''' </summary>
    Public Sub New(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal TipoFormato As ComponentesDeServidor.Constantes.TiposFormatos, ByVal iIdTipoDocumentoTitulo As Integer, ByVal iIdDelegacionTramite As Integer)
        MyBase.New()

        Try
            'This call is required by the Windows Form Designer.
            InitializeComponent()
            m_bFormLoadPrimeraVez = True

            'Add any initialization after the InitializeComponent() call
            m_iIdExpediente = iIdExpediente
            m_iIdDocumento = iIdDocumento
            m_iIdTipoDocumentoTitulo = iIdTipoDocumentoTitulo
            m_iIdDelegacionTramite = iIdDelegacionTramite
            ' Identifies the form by expediente and document. For example, expediente 15 and
            ' document 42 give "Inc 15,42".
            FormId = "Inc " & iIdExpediente.ToString & "," & iIdDocumento.ToString
            ' Starting at False makes the Closed handler run its unsaved-changes check. Setting it
            ' to True skips that check entirely.
            m_bCierraDirectamente = False
            m_oTipoFormato = TipoFormato
            ' Safe to call before m_frmCode exists, because the menu only stores AddressOf
            ' references. Those references reach m_frmCode only when an item is clicked.
            InitWXPContextMenu()

            'Creamos la capa de código asociada al formulario
            m_frmCode = New FormIncidenciasDocumentoNuevoCode(Me, iIdExpediente, iIdDocumento)

            'Add the resourcekeys to the controls.
            SetResourceKeys()

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    'Internal variable for saving the init status of the form.
    Friend WithEvents m_frmCode As FormIncidenciasDocumentoNuevoCode
    ''' <summary>
    ''' Set only after the code layer's load step returns without throwing, so it stays False if
    ''' loading failed.
    ''' </summary>
    Private m_bFormLoad As Boolean
    Private m_bFormLoadPrimeraVez As Boolean
    'If TRUE the grid data won't be saved.
    Friend m_bCierraDirectamente As Boolean

    Friend m_oTipoFormato As ComponentesDeServidor.Constantes.TiposFormatos

    'Aquí hay que definir un evento que avise a la pantalla del explorador, para que se vaya a un determinado documento
    Public Event FormFocoIncidenciasAExplorador(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sFormName As String)

    ''' <summary>
    ''' Hands the whole loading step to the code layer, then records that the load succeeded.
    ''' </summary>
    Private Sub FormIncidenciasDocumentoNuevo_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            m_frmCode.FormIncidenciasDocumentoNuevo_Load()
            m_bFormLoad = True
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    'Datos al cerrar el formulario.
    Private Sub FormIncidenciasDocumentoNuevo_Closed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Closed
        ' Runs after the form has already closed, so it cannot cancel the close. It can only save
        ' pending data or run the marking check.
        Try
            If Not m_bCierraDirectamente Then
                ' With pending changes and a Yes answer, saving goes through the same code-layer
                ' path as the OK button. A No answer drops the changes and skips the marking check
                ' below.
                If UcIncidenciasDocumento.HayCambiosSenGardar Then
                    If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextIncidenciasSinGrabar"), MessageBoxButtons.YesNo) = System.Windows.Forms.DialogResult.Yes Then
                        m_frmCode.btnAceptar_Click()
                    End If
                Else
                    'comprobamos si las incidencias que ya existen y se han borrado, están o no marcadas en el mici.
                    UcIncidenciasDocumento.ComprobarMarcadoDocumento(m_iIdTipoDocumentoTitulo)
                End If
            End If
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Event handlers"

    ''' <summary>
    ''' Passes the selection change to the code layer without the TreeViewEventArgs, so the code
    ''' layer does not receive the selected node from this call.
    ''' </summary>
    Private Sub TreeGrupos_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles treeGrupos.AfterSelect
        Try
            m_frmCode.TreeGrupos_AfterSelect()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Same save path that the Closed handler uses when the user agrees to keep pending changes.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
            m_frmCode.btnAceptar_Click()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the other relays, this one shows nothing. It rethrows a LogSavedException and turns
    ''' any other exception into a new LogSavedException after logging it, so the error goes up to
    ''' the caller of the event.
    ''' </summary>
    Private Sub btnCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Try
            m_frmCode.btnCancelar_Click()
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Fires for the catalog control's paging buttons. Like the cancel relay, it passes errors
    ''' upward as LogSavedException instead of showing them.
    ''' </summary>
    Private Sub btnIncidencias_Click() Handles UcCatalogoIncidencias.BotonesPaginacionClick
        Try
            m_frmCode.btnIncidencias_Click()
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Receives everything the catalog editor collects for one incidence: id, type, text, whether
    ''' it is new, and the retiene value. All of it is passed unchanged to the code layer.
    ''' </summary>
    Friend Sub btnEditorIncidenciasAceptar_Click(ByVal iIdIncidencia As Integer, ByVal sTipoIncidencia As String, ByVal sTextoIncidencia As String, ByVal bNueva As Boolean, ByVal iRetiene As Integer) Handles UcCatalogoIncidencias.BotonAceptarClick
        Try
            m_frmCode.btnEditorIncidenciasAceptar_Click(iIdIncidencia, sTipoIncidencia, sTextoIncidencia, bNueva, iRetiene)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Parameterless overload of the accept name that handles the editor's cancel event and calls
    ''' the code layer's cancel method.
    ''' </summary>
    Friend Sub btnEditorIncidenciasAceptar_Click() Handles UcCatalogoIncidencias.BotonCancelarClick
        Try
            m_frmCode.btnEditorIncidenciasCancelar_Click()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The tree, the button panel and both incidence controls all route their key events to one
    ''' code-layer key_Click. The sender is passed along so that one method can tell which control
    ''' raised the key.
    ''' </summary>
    Friend Sub keyTree_Click(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles treeGrupos.KeyDown
        Try
            m_frmCode.key_Click(sender, e)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Friend Sub keyPanelBotones_Click(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles panelBotones.KeyDown
        Try
            m_frmCode.key_Click(sender, e)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Friend Sub keyUcCatalogo_Click(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles UcCatalogoIncidencias.KeyClick
        Try
            m_frmCode.key_Click(sender, e)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Friend Sub keyUcIncidencias_Click(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles UcIncidenciasDocumento.KeyClick
        Try
            m_frmCode.key_Click(sender, e)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' A click on the form itself only moves focus back to the group tree. This also returns
    ''' keyboard input to the tree's KeyDown relay.
    ''' </summary>
    Friend Sub key_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Click
        Try
            treeGrupos.Focus()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

#Region "Menu"
    ''' <summary>
    ''' The handlers in this region are attached by AddressOf in InitWXPContextMenu, not by Handles
    ''' clauses. Renaming or changing a signature here must be matched there.
    ''' </summary>
    Private Sub BuscarIncidencias(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_frmCode.BuscarIncidencias()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub BuscarIncidenciasPorGrupo(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_frmCode.BuscarIncidenciasPorGrupo()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub QuitarFiltro(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_frmCode.QuitarFiltro()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub VerCatalogoCompleto(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_frmCode.VerCatalogoCompleto()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub GuardarRapido(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_frmCode.GuardarRapido()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuRefrescar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_frmCode.MenuRefrescar()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub


    Private Sub GestionarAvisosManuales(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_frmCode.GestionarAvisosManuales()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Overridable, so a derived form can change navigation to the expediente while keeping the
    ''' menu item built by InitWXPContextMenu.
    ''' </summary>
    Protected Overridable Sub MenuIrAExpediente(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_frmCode.MenuIrAExpediente()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Backs the document navigation item, whose label depends on the title type id but whose
    ''' handler is the same in both cases.
    ''' </summary>
    Protected Overridable Sub MenuIrADocumento(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_frmCode.MenuIrADocumento()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuVisar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_frmCode.MenuVisar()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' Values passed to the code layer's catalog language switch: 1 for Castellano and 2 for
    ''' Gallego.
    ''' </summary>
    Private Enum Idiomas As Integer
        Castellano = 1
        Gallego = 2
    End Enum

    ''' <summary>
    ''' Both language items share one code-layer method and differ only in the Idiomas value they
    ''' pass.
    ''' </summary>
    Private Sub MenuCambiarLenguaCastellano(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_frmCode.MenuCambiarLenguaCatalogo(Idiomas.Castellano)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuCambiarLenguaGallego(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_frmCode.MenuCambiarLenguaCatalogo(Idiomas.Gallego)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub ExpandirContraerArbol(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_frmCode.ExpandirContraerArbol()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Runs on every activation, not just the first. Any collapse the user made is therefore undone
    ''' each time the form regains focus.
    ''' </summary>
    Private Sub FormIncidenciasDocumentoNuevo_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Try
            'Temas del TreeView, copiado de Explorador
            'Para expandir los 3 primeros niveles del TreeView.
            treeGrupos.BeginUpdate()
            ' ExpandAll opens every level before the code layer applies its own expansion from the
            ' first root node. Nodes(0) throws when the tree has no root nodes, and that error
            ' reaches the generic catch below.
            treeGrupos.ExpandAll()
            m_frmCode.ExpandirTresNiveles(treeGrupos.Nodes(0))
            ' BeginUpdate and EndUpdate surround the expansion so the tree repaints once instead
            ' of once per node.
            treeGrupos.EndUpdate()

            'Refrescamos el control UCIncidenciasDocumento, para que refresque los grupos con incidencias
            UcIncidenciasDocumento.Refresca()

            'Scroll al nodo seleccionado.
            If Not treeGrupos.SelectedNode Is Nothing Then treeGrupos.SelectedNode.EnsureVisible()

            ' Loads the tramitación state only outside TORNERA, matching the menus that
            ' are built only in that mode.
            If Not ComponentesDeServidor.Constantes.TORNERA Then m_frmCode.DameInfoControlesTramitacion()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Overridable Sub MenuConfirmarRevAdm(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_frmCode.ConfirmarRevAdm()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Raises FormFocoIncidenciasAExplorador with the expediente, the document and the form Name.
    ''' Errors never show a dialog here: a LogSavedException is swallowed, and any other exception
    ''' is only logged.
    ''' </summary>
    Private Sub Form_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Try
            RaiseEvent FormFocoIncidenciasAExplorador(m_iIdExpediente, m_iIdDocumento, Name)
        Catch ex As Generic.Log.LogSavedException
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
        End Try
    End Sub

#Region "RemoteServer"
    ''' <summary>
    ''' The three format handlers differ only in the TipoIncidencias value they pass:
    ''' Administrativas is 2, Tecnicas is 1 and Todas is 3.
    ''' </summary>
    Private Sub MenuCambiarTipoAdministrativas(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_frmCode.MenuCambiarTipoIncidencias(TipoIncidencias.Administrativas)
        Catch Ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, Ex.Message)
        Catch Ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuCambiarTipoTecnicas(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_frmCode.MenuCambiarTipoIncidencias(TipoIncidencias.Tecnicas)
        Catch Ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, Ex.Message)
        Catch Ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuCambiarTipoTodas(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_frmCode.MenuCambiarTipoIncidencias(TipoIncidencias.Todas)
        Catch Ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, Ex.Message)
        Catch Ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#End Region

#Region "Popup menu"

    ''' <summary>
    ''' Assigned in InitWXPContextMenu and kept as fields so other code can change Enabled or
    ''' PictureVisible later. The two language items and the three format items are all created
    ''' without conditions.
    ''' </summary>
    Public WithEvents WinMenuActivarFiltro As WinXPContextMenuItem
    Public WithEvents WinMenuActivarFiltroPorGrupo As WinXPContextMenuItem
    Public WithEvents WinMenuDesactivarFiltro As WinXPContextMenuItem
    Public WithEvents WinMenuVerCatalogoCompleto As WinXPContextMenuItem
    Public WithEvents WinMenuGuardarRapido As WinXPContextMenuItem
    Public WithEvents WinMenuRefrescar As WinXPContextMenuItem
    Public WithEvents WinMenuVisar As WinXPContextMenuItem
    Public WithEvents WinMenuCastellano As WinXPContextMenuItem
    Public WithEvents WinMenuGallego As WinXPContextMenuItem
    Public WithEvents WinMenuIrAExpediente As WinXPContextMenuItem
    Public WithEvents WinMenuIrADocumento As WinXPContextMenuItem
    Public WithEvents WinMenuRevisionAdm As WinXPContextMenuItem
    Public WithEvents WinMenuTipoAdministrativas As WinXPContextMenuItem
    Public WithEvents WinMenuTipoTecnicas As WinXPContextMenuItem
    Public WithEvents WinMenuTipoTodas As WinXPContextMenuItem

    ''' <summary>
    ''' Returns the menu group built at construction, exposed as a WinPanel for the
    ''' IContextMenuProvider contract. It returns Nothing if InitWXPContextMenu never ran.
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
        Get
            Return m_WXPContextMenu
        End Get
    End Property

    ''' <summary>
    ''' Adds submenus in a fixed order: navigation, incidences, format and catalog language. When
    ''' TORNERA is False, tramitación, avisos and refresh follow. The order of the AddContextMenu
    ''' calls is the order in which the groups are added.
    ''' </summary>
    Protected Overridable Sub InitWXPContextMenu()
        Try
            m_WXPContextMenu = New WinXPContextMenuGroup

            Dim oContextMenuIrA As New WinXPContextMenu
            ' This submenu and the refresh submenu both use TextVacio as their header resource
            ' key, while the others use a descriptive key.
            oContextMenuIrA.ResourceKeyForText = "TextVacio"

            'MenuIrAExpediente
            WinMenuIrAExpediente = oContextMenuIrA.AddMenuItem("TextIrAExpediente", AddressOf MenuIrAExpediente)
            'MenuIrADocumento
            If m_iIdTipoDocumentoTitulo = 219 Then
                ' A title type id of exactly 219 selects the TextIraEncargo label, and any other
                ' id selects TextIrADocumento. Both labels call MenuIrADocumento.
                WinMenuIrADocumento = oContextMenuIrA.AddMenuItem("TextIraEncargo", AddressOf MenuIrADocumento)
            Else
                WinMenuIrADocumento = oContextMenuIrA.AddMenuItem("TextIrADocumento", AddressOf MenuIrADocumento)
            End If
            ' The picture is set after the If, so it applies to whichever label was chosen.
            WinMenuIrADocumento.ResourceKeyForPicture = "imgPequeDocumento"
            WinMenuIrADocumento.PictureVisible = True


            WinMenuIrAExpediente.ResourceKeyForPicture = "imgPequeExpediente"
            WinMenuIrAExpediente.PictureVisible = True

            m_WXPContextMenu.AddContextMenu(oContextMenuIrA)

            Dim oContextMenuIncidencias As New WinXPContextMenu
            oContextMenuIncidencias.ResourceKeyForText = "TextIncidencias"

            WinMenuActivarFiltro = oContextMenuIncidencias.AddMenuItem("TextActivarFiltroIncidencias", AddressOf BuscarIncidencias)
            WinMenuActivarFiltro.Enabled = True

            WinMenuActivarFiltroPorGrupo = oContextMenuIncidencias.AddMenuItem("TextActivarFiltroIncidenciasPorGrupo", AddressOf BuscarIncidenciasPorGrupo)
            WinMenuActivarFiltroPorGrupo.Enabled = True

            WinMenuDesactivarFiltro = oContextMenuIncidencias.AddMenuItem("TextDesactivarFiltroIncidencias", AddressOf QuitarFiltro)
            ' Starts disabled while both activate-filter items start enabled, so the menu opens
            ' with only the activate choices available.
            WinMenuDesactivarFiltro.Enabled = False

            WinMenuVerCatalogoCompleto = oContextMenuIncidencias.AddMenuItem("TextVerCatalogoCompletoIncidencias", AddressOf VerCatalogoCompleto)
            WinMenuVerCatalogoCompleto.Enabled = True '-> Habilitamos la opción de menu "Ver Catalogo Completo"

            ' When TORNERA is set, WinMenuGuardarRapido, WinMenuVisar and
            ' WinMenuRefrescar are never created and stay Nothing. Any code that touches them has
            ' to check for Nothing first.
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                WinMenuGuardarRapido = oContextMenuIncidencias.AddMenuItem("TextShortCutGuardarIncidencias", AddressOf GuardarRapido)
                WinMenuGuardarRapido.Enabled = True
            End If

            ' Not stored in a field, so this form has no way to disable or relabel the
            ' expand/collapse item later.
            oContextMenuIncidencias.AddMenuItem("TextExpandirContraerArbolIncidencias", AddressOf ExpandirContraerArbol)
            m_WXPContextMenu.AddContextMenu(oContextMenuIncidencias)

            Dim oContextMenuFormato As New WinXPContextMenu
            oContextMenuFormato.ResourceKeyForText = "TextFormato"

            ' Each format item carries the imageSelectedItem picture. Only Todas starts with it
            ' visible, marking it as the initial choice among the three.
            WinMenuTipoAdministrativas = oContextMenuFormato.AddMenuItem("TextIncidenciasAdministrativas", AddressOf MenuCambiarTipoAdministrativas)
            WinMenuTipoAdministrativas.ResourceKeyForPicture = "imageSelectedItem"
            WinMenuTipoAdministrativas.PictureVisible = False
            WinMenuTipoAdministrativas.Enabled = True

            WinMenuTipoTecnicas = oContextMenuFormato.AddMenuItem("TextIncidenciasTecnicas", AddressOf MenuCambiarTipoTecnicas)
            WinMenuTipoTecnicas.ResourceKeyForPicture = "imageSelectedItem"
            WinMenuTipoTecnicas.PictureVisible = False
            WinMenuTipoTecnicas.Enabled = True

            WinMenuTipoTodas = oContextMenuFormato.AddMenuItem("TextIncidenciasTodas", AddressOf MenuCambiarTipoTodas)
            WinMenuTipoTodas.ResourceKeyForPicture = "imageSelectedItem"
            WinMenuTipoTodas.PictureVisible = True
            WinMenuTipoTodas.Enabled = True

            m_WXPContextMenu.AddContextMenu(oContextMenuFormato)

            '//////////////////////////////////////////////////////////////////////////////////////////////////
            'Idioma de las incidencias
            Dim oWXPContextMenuIdioma As New WinXPContextMenu
            oWXPContextMenuIdioma.ResourceKeyForText = "TextIdiomaCatalogo"

            ' Both language items start with their picture hidden, so neither language is marked
            ' when the menu is built.
            WinMenuCastellano = oWXPContextMenuIdioma.AddMenuItem("TextCastellano", AddressOf MenuCambiarLenguaCastellano)
            WinMenuCastellano.ResourceKeyForPicture = "imageSelectedItem"
            WinMenuCastellano.PictureVisible = False
            WinMenuCastellano.Enabled = True

            WinMenuGallego = oWXPContextMenuIdioma.AddMenuItem("TextGallego", AddressOf MenuCambiarLenguaGallego)
            WinMenuGallego.ResourceKeyForPicture = "imageSelectedItem"
            WinMenuGallego.PictureVisible = False
            WinMenuGallego.Enabled = True

            m_WXPContextMenu.AddContextMenu(oWXPContextMenuIdioma)

            ' Tramitación, avisos and refresh are only built in this branch, so with TORNERA set
            ' the menu ends after the language submenu.
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                Dim oContextMenuVerificacion As New WinXPContextMenu
                oContextMenuVerificacion.ResourceKeyForText = "TextMenuTramitacion"

                WinMenuVisar = oContextMenuVerificacion.AddMenuItem("TextVisado", AddressOf MenuVisar)
                WinMenuVisar.Enabled = True
                WinMenuVisar.ResourceKeyForPicture = "imgcorrectomenu"
                WinMenuVisar.PictureVisible = False
                m_WXPContextMenu.AddContextMenu(oContextMenuVerificacion)

                '//////////////////////////////////////////////////////////////////////////////////////////////////
                Dim oWxpContextMenuAvisos As New WinXPContextMenu
                oWxpContextMenuAvisos.ResourceKeyForText = "TextAvisos"

                'Avisos:
                oWxpContextMenuAvisos.AddMenuItem("TextAvisos", AddressOf GestionarAvisosManuales)

                m_WXPContextMenu.AddContextMenu(oWxpContextMenuAvisos)

                '//////////////////////////////////////////////////////////////////////////////////////////////////
                'Refrescar
                Dim oContextMenuRefrescar As New WinXPContextMenu
                oContextMenuRefrescar.ResourceKeyForText = "TextVacio"

                ' The resource key is written as "Textrefrescar" and must match that exact key.
                WinMenuRefrescar = oContextMenuRefrescar.AddMenuItem("Textrefrescar", AddressOf MenuRefrescar)
                WinMenuRefrescar.ResourceKeyForPicture = "imgRefrescar"
                WinMenuRefrescar.PictureVisible = True
                WinMenuRefrescar.Enabled = True
                m_WXPContextMenu.AddContextMenu(oContextMenuRefrescar)
            End If

        Catch ex As Generic.Log.LogSavedException
            ' A failure part way through leaves m_WXPContextMenu holding only the submenus added
            ' before the error.
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region " IResourceKey Members "

    ''' <summary>
    ''' Delegates entirely to the code layer, so it needs m_frmCode to exist. This is why the
    ''' constructor creates the code layer first.
    ''' </summary>
    Public Overloads Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Try
            m_frmCode.SetResourceKeys()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The base class relabels first, then the code layer, then the incidences control is
    ''' refreshed. The title is rebuilt last from m_sCodigoDocumento, with spaces removed.
    ''' </summary>
    Public Overloads Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            MyBase.ChangeLanguage(oMultiLanguage)
            m_frmCode.ChangeLanguage()
            UcIncidenciasDocumento.Refresca()
            Text = "Inc. " & Replace(m_sCodigoDocumento, " ", "")
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Shows the wait cursor around the refresh, and the Finally block restores the default cursor
    ''' even after an error. MenuRefrescar has its own Try/Catch, so most code-layer errors are
    ''' reported there rather than here.
    ''' </summary>
    Public Overrides Sub RefrescarPantalla(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Cursor = Cursors.WaitCursor
            MenuRefrescar(sender, e)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        Finally
            Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Values passed by the three format menu handlers to the code layer: Tecnicas is 1,
    ''' Administrativas is 2 and Todas is 3.
    ''' </summary>
    Public Enum TipoIncidencias As Integer
        Tecnicas = 1
        Administrativas = 2
        Todas = 3
    End Enum

End Class
