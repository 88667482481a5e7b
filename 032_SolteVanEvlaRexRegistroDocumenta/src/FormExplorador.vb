' Wraps one explorer user control, UcExploradorExpedientes1, and turns activation of a tree node
' into opening the matching detail form. A double-click or key press in TreeView, or a
' double-click in TreeViewDocs, reaches TreeWiewClick or TreeWiewDocsClick. Each first checks
' Utilidades.ComprobarNuevasTablasTipos, then reads the node's TipoNodo attribute and calls one
' TreeWiewIrA..._Click method. That method reads more attributes with ObtenerValorAtributoEnNodo,
' builds a form and passes it to MostrarFormulario. A primary-screen width of 1360 pixels decides
' whether ButtonShowPanelExpFlotante is shown and whether dock/undock clicks are relayed. Close
' and dock clicks leave through this form's two public events.
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.EvlaRex.Entidades
Imports Generic.Log
Imports Generic.Log.Client
Imports Gui.Forms
Imports Generic.Resources

''' <summary>
''' Explorer window that hosts a single UcExploradorExpedientes, either docked (ExploradorTortafen)
''' or floating (ExploradorFlotante), and opens the detail screen for the node the user activates.
''' Docking and closing are left to the owner through the two public events.
''' </summary>
Public Class FormExplorador
    Inherits WinForm
    Implements IResourceKeys

#Region "Atributos"

    Private KEY_TIPOS_DOCUMENTOS_OBRAOFICIAL As String = "TiposDocumentosObraOficial"

#End Region

#Region "Atributos públicos"

    Friend m_IdExpediente As Integer
    Friend m_IdDocumento As Integer

    'visado y gestion
    Public Event buttonImagenDesacoplaAcoplaExploradorClick()
    ''' <summary>
    ''' Raised from ButtonImagenCerrar_Click for every close click on the control. This form does
    ''' not close itself, so a subscriber must act on it; with no subscriber the click has no
    ''' effect.
    ''' </summary>
    Public Event ButtonImagenCerrarClick()

#End Region

#Region "Métodos privados"

    ''' <summary>
    ''' Every caller in this class passes True for bTieneHijos. Any failure inside OnFormShow is
    ''' reported here and not rethrown, so the catch blocks of the TreeWiewIrA methods only see
    ''' errors raised while they read node attributes or construct the form.
    ''' </summary>
    Private Sub MostrarFormulario(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)
        Try
            OnFormShow(frm, bTieneHijos)
        Catch excepcionGestionada As LogSavedException
            ' A LogSavedException has already been logged, so its own message is shown.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, excepcionGestionada.Message)
        Catch excepcionNoGestionada As Exception
            ' Any other exception is logged remotely before the generic error dialog appears; the
            ' dialog carries no detail.
            LogClient.SaveErrorInRemoteLogFile(excepcionNoGestionada)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Métodos públicos"

    ''' <summary>
    ''' Designer constructor; it leaves the control's TipoExplorador and Modo as InitializeComponent
    ''' sets them.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'Llamada necesaria para el Diseñador de Windows Forms.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Builds the floating copy of an existing explorer by filling this form's own control from the
    ''' one passed in.
    ''' </summary>
    Public Sub New(ByVal ucExploradorexpedientesMdi As UcExploradorExpedientes)
        MyBase.New()


        ' Failures are shown and swallowed, including any from InitializeComponent. New then still
        ' returns a form, but its control may be only partly set up.
        Try
            'Llamada necesaria para el Diseñador de Windows Forms.
            InitializeComponent()

            ' The designer sets ExploradorTortafen. Switching to ExploradorFlotante here, before
            ' the docked explorer's content is imported, also makes ChangeLanguage take its else
            ' branch and give this window a blank title.
            UcExploradorExpedientes1.TipoExplorador = UcExploradorExpedientes.TiposExplorador.Flotante

            UcExploradorExpedientes1.ImportaContenidoDeExploradorTortafen(ucExploradorexpedientesMdi)


        Catch excepcionGestionada As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, excepcionGestionada.Message)
        Catch excepcionNoGestionada As Exception
            LogClient.SaveErrorInRemoteLogFile(excepcionNoGestionada)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


#Region "Métodos 2"
    ''' <summary>
    ''' Supplies the resource key for the window text. ChangeLanguage reads the same key,
    ''' TextExploradorExpedientes, for an Mdi explorer in Expedientes mode, so the two titles agree.
    ''' </summary>
    Private Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys
        Try
            '[Etiquetas de texto]
            Me.ResourceKeyForText = "TextExploradorExpedientes"

        Catch excepcionGestionada As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, excepcionGestionada.Message)
        Catch excepcionNoGestionada As Exception
            LogClient.SaveErrorInRemoteLogFile(excepcionNoGestionada)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Declared Shadows, not Overrides. A call made through a WinForm-typed reference runs only the
    ''' base ChangeLanguage and skips the title rules below; callers must hold a FormExplorador
    ''' reference.
    ''' </summary>
    Public Shadows Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try
            ' The base runs first, so the title set below replaces whatever text the base
            ' assigned.
            MyBase.ChangeLanguage(oMultiLanguage)

            ' A localized title is set only for the Mdi explorer type. In Mdi with a Modo that is
            ' neither Expedientes nor GestionVisado, Text keeps the value the base left.
            If UcExploradorExpedientes1.TipoExplorador = UcExploradorExpedientes.TiposExplorador.Mdi Then

                'políglota
                If UcExploradorExpedientes1.Modo = UcExploradorExpedientes.TiposModo.Expedientes Then

                    Me.Text = ResourcesPool.GetString("TextExploradorExpedientes")

                ElseIf UcExploradorExpedientes1.Modo = UcExploradorExpedientes.TiposModo.GestionVisado Then

                    Me.Text = ResourcesPool.GetString("TextExploradorGestionVisado")

                End If
            Else
                ' Every non-Mdi type, including Flotante set by the second constructor, gets a
                ' one-space title.
                Me.Text = " "
            End If

        Catch excepcionGestionada As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, excepcionGestionada.Message)
        Catch excepcionNoGestionada As Exception
            LogClient.SaveErrorInRemoteLogFile(excepcionNoGestionada)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

#End Region

#Region "Manejadores de eventos"

#Region "Métodos 1"
    ''' <summary>
    ''' Sets the initial focus and the visibility of the floating-panel button when the form first
    ''' loads. Errors are shown here, not rethrown.
    ''' </summary>
    Protected Friend Overridable Sub FormExplorador_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            If UcExploradorExpedientes1.Modo = UcExploradorExpedientes.TiposModo.Expedientes Then

                ' In Expedientes mode with nothing selected, focus goes to the code text box so
                ' typing can start at once. With a selection, focus is left where it is.
                If UcExploradorExpedientes1.TreeView.SelectedNode Is Nothing Then
                    UcExploradorExpedientes1.WinTextBoxCodExp.Focus()
                Else

                End If
            ElseIf UcExploradorExpedientes1.Modo = UcExploradorExpedientes.TiposModo.GestionVisado Then
                ' In GestionVisado mode a selected document node causes no action on load.
                If UcExploradorExpedientes1.TreeViewDocs.SelectedNode IsNot Nothing Then

                End If
            End If

            Dim rect As Rectangle
            ' Screen.GetBounds for the point (0,0) gives the bounds of the screen that holds the
            ' desktop origin, normally the primary monitor. The width is therefore that monitor's,
            ' not the width of the monitor showing this form.
            rect = Screen.GetBounds(New Point(0, 0))
            Dim tamanio As Integer = rect.Width

            ' Example: a 1280-pixel-wide screen hides the button, and 1366 shows it. Activated and
            ' the dock handler use the same 1360 limit, so change all three together.
            If tamanio < 1360 Then
                UcExploradorExpedientes1.ButtonShowPanelExpFlotante.Visible = False
            Else
                UcExploradorExpedientes1.ButtonShowPanelExpFlotante.Visible = True
            End If
        Catch excepcionGestionada As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, excepcionGestionada.Message)
        Catch excepcionNoGestionada As Exception
            LogClient.SaveErrorInRemoteLogFile(excepcionNoGestionada)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            ' Resets the cursor even after an error.
            Me.Cursor = Cursors.Default
        End Try
    End Sub


    ''' <summary>
    ''' Has no Handles clause, so it runs only if attached with AddHandler. TreeViewDocsDoubleClick
    ''' is already handled by TreeWiewDocsIrA_Click. On error it shows the default error with an
    ''' empty detail text.
    ''' </summary>
    Protected Friend Overridable Sub UcExploradorExpedientesTreeViewDocs_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            TreeWiewDocsClick()
        Catch excepcionGestionada As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch excepcionNoGestionada As Exception
            LogClient.SaveErrorInRemoteLogFile(excepcionNoGestionada)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try
    End Sub

    ''' <summary>
    ''' No key filter: every TreeViewKeyDown the control raises runs the same dispatch as a
    ''' double-click, whatever e.KeyCode holds.
    ''' </summary>
    Protected Friend Overridable Sub UcExploradorExpedientesTreeView_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles UcExploradorExpedientes1.TreeViewKeyDown
        Try
            TreeWiewClick()
        Catch excepcionGestionada As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch excepcionNoGestionada As Exception
            LogClient.SaveErrorInRemoteLogFile(excepcionNoGestionada)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try
    End Sub
    ''' <summary>
    ''' Double-click on the main tree. The inner Try reports errors and the outer Finally restores
    ''' the cursor, whether or not the dispatch succeeded.
    ''' </summary>
    Protected Friend Overridable Sub TreeWiewIrA_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UcExploradorExpedientes1.TreeViewDoubleClick
        Try
            Try
                TreeWiewClick()
            Catch excepcionGestionada As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, excepcionGestionada.Message)
            Catch excepcionNoGestionada As Exception
                LogClient.SaveErrorInRemoteLogFile(excepcionNoGestionada)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as TreeWiewIrA_Click, but for the documents tree.
    ''' </summary>
    Protected Friend Overridable Sub TreeWiewDocsIrA_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UcExploradorExpedientes1.TreeViewDocsDoubleClick
        Try
            Try
                TreeWiewDocsClick()
            Catch excepcionGestionada As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, excepcionGestionada.Message)
            Catch excepcionNoGestionada As Exception
                LogClient.SaveErrorInRemoteLogFile(excepcionNoGestionada)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

#End Region

#Region "Métodos 2"

    ''' <summary>
    ''' Dispatches on the main tree's selected node. If several branches could match, the first
    ''' equal one in the order below wins. A TipoNodo value that matches no branch opens nothing,
    ''' but focus still returns to the explorer.
    ''' </summary>
    Private Sub TreeWiewClick()
        Try
            Dim ucExplorador As UcExploradorExpedientes

            ucExplorador = Me.UcExploradorExpedientes1


            'comprueba que los atributos han sido guardados y actualizados en los tooltips
            If Utilidades.ComprobarNuevasTablasTipos() = False Then
                Exit Sub
            End If

            ' ObtenerValorAtributoEnNodo is called again in each ElseIf, up to eight times for one
            ' click. The first two branches compare against TipoNodo from the imported namespaces,
            ' and the rest compare against UcExploradorExpedientes.TipoNodo.
            If ucExplorador.ObtenerValorAtributoEnNodo(ucExplorador.TreeView.SelectedNode _
                                                                  , UcExploradorExpedientes.TipoAtributos.TipoNodo) _
                            = TipoNodo.Expediente Then
                Call TreeWiewIrAExpediente_Click(ucExplorador.TreeView.SelectedNode)

            ElseIf ucExplorador.ObtenerValorAtributoEnNodo(ucExplorador.TreeView.SelectedNode _
                                                                      , UcExploradorExpedientes.TipoAtributos.TipoNodo) _
                            = TipoNodo.Documento Then
                Call TreeWiewIrADocumento_Click(Me.UcExploradorExpedientes1.TreeView.SelectedNode)

            ElseIf ucExplorador.ObtenerValorAtributoEnNodo(ucExplorador.TreeView.SelectedNode _
                                                                      , UcExploradorExpedientes.TipoAtributos.TipoNodo) _
                            = UcExploradorExpedientes.TipoNodo.DatosTecnicos Then
                Call TreeWiewIrADatosTecnicos_Click(ucExplorador.TreeView.SelectedNode)

            ElseIf ucExplorador.ObtenerValorAtributoEnNodo(ucExplorador.TreeView.SelectedNode _
                                                                      , UcExploradorExpedientes.TipoAtributos.TipoNodo) _
                            = UcExploradorExpedientes.TipoNodo.EstructuraDocumental Then
                ' In this tree the structure node is EstructuraDocumental. The documents tree uses
                ' EstructuraDocumentalArchivos, and both reach the same method, which chooses its
                ' constructor by Modo.
                Call TreeWiewIrAEstructuradocumental_Click(ucExplorador.TreeView.SelectedNode)

            ElseIf ucExplorador.ObtenerValorAtributoEnNodo(ucExplorador.TreeView.SelectedNode _
                                                                      , UcExploradorExpedientes.TipoAtributos.TipoNodo) _
                            = UcExploradorExpedientes.TipoNodo.DatosEconomicos Then
                Call TreeWiewIrADatosEconomicos_Click(ucExplorador.TreeView.SelectedNode)

            ElseIf ucExplorador.ObtenerValorAtributoEnNodo(ucExplorador.TreeView.SelectedNode _
                                                                      , UcExploradorExpedientes.TipoAtributos.TipoNodo) _
                            = UcExploradorExpedientes.TipoNodo.Incidencias Then
                Call TreeWiewIrAIncidencias_Click(ucExplorador.TreeView.SelectedNode)

            ElseIf ucExplorador.ObtenerValorAtributoEnNodo(ucExplorador.TreeView.SelectedNode _
                                                                      , UcExploradorExpedientes.TipoAtributos.TipoNodo) _
                            = UcExploradorExpedientes.TipoNodo.Aviso Then
                Call TreeWiewIrAAviso_Click(ucExplorador.TreeView.SelectedNode)

            ElseIf ucExplorador.ObtenerValorAtributoEnNodo(ucExplorador.TreeView.SelectedNode _
                                                                      , UcExploradorExpedientes.TipoAtributos.TipoNodo) _
                            = UcExploradorExpedientes.TipoNodo.Avisos Then
                Call TreeWiewIrAAvisos_Click(ucExplorador.TreeView.SelectedNode)

            End If
            ' Returns focus to the explorer control once the chosen form has been shown or
            ' skipped.
            ucExplorador.Focus()
        Catch excepcionGestionada As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, excepcionGestionada.Message)
        Catch excepcionNoGestionada As Exception
            LogClient.SaveErrorInRemoteLogFile(excepcionNoGestionada)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of TreeWiewClick for TreeViewDocs. Here the type-table check runs before the control
    ''' reference is taken, and the structure branch matches EstructuraDocumentalArchivos.
    ''' </summary>
    Private Sub TreeWiewDocsClick()
        Try
            Dim ucExplorador As UcExploradorExpedientes

            'comprueba que los atributos han sido guardados y actualizados en los tooltips
            If Utilidades.ComprobarNuevasTablasTipos() = False Then
                Exit Sub
            End If

            ucExplorador = Me.UcExploradorExpedientes1

            If ucExplorador.ObtenerValorAtributoEnNodo(ucExplorador.TreeViewDocs.SelectedNode, UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.Expediente Then
                Call TreeWiewIrAExpediente_Click(ucExplorador.TreeViewDocs.SelectedNode)

            ElseIf ucExplorador.ObtenerValorAtributoEnNodo(ucExplorador.TreeViewDocs.SelectedNode, UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.Documento Then
                Call TreeWiewIrADocumento_Click(ucExplorador.TreeViewDocs.SelectedNode)

            ElseIf ucExplorador.ObtenerValorAtributoEnNodo(ucExplorador.TreeViewDocs.SelectedNode, UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.DatosTecnicos Then
                Call TreeWiewIrADatosTecnicos_Click(ucExplorador.TreeViewDocs.SelectedNode)

            ElseIf ucExplorador.ObtenerValorAtributoEnNodo(ucExplorador.TreeViewDocs.SelectedNode, UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.EstructuraDocumentalArchivos Then
                Call TreeWiewIrAEstructuradocumental_Click(ucExplorador.TreeViewDocs.SelectedNode)

            ElseIf ucExplorador.ObtenerValorAtributoEnNodo(ucExplorador.TreeViewDocs.SelectedNode, UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.DatosEconomicos Then
                Call TreeWiewIrADatosEconomicos_Click(ucExplorador.TreeViewDocs.SelectedNode)

            ElseIf ucExplorador.ObtenerValorAtributoEnNodo(ucExplorador.TreeViewDocs.SelectedNode, UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.Incidencias Then
                Call TreeWiewIrAIncidencias_Click(ucExplorador.TreeViewDocs.SelectedNode)

            ElseIf ucExplorador.ObtenerValorAtributoEnNodo(ucExplorador.TreeViewDocs.SelectedNode, UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.Aviso Then
                Call TreeWiewIrAAviso_Click(ucExplorador.TreeViewDocs.SelectedNode)

            ElseIf ucExplorador.ObtenerValorAtributoEnNodo(ucExplorador.TreeViewDocs.SelectedNode, UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.Avisos Then
                Call TreeWiewIrAAvisos_Click(ucExplorador.TreeViewDocs.SelectedNode)

            End If
            ucExplorador.Focus()
        Catch excepcionGestionada As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, excepcionGestionada.Message)
        Catch excepcionNoGestionada As Exception
            LogClient.SaveErrorInRemoteLogFile(excepcionNoGestionada)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub
#Region "Menu"

#Region "Formularios iA ..."
    ''' <summary>
    ''' Opens the expediente form for the node's IdExpediente. The value is converted implicitly
    ''' from the attribute, so it must be numeric.
    ''' </summary>
    Private Sub TreeWiewIrAExpediente_Click(ByVal tNode As TreeNode)
        Try
            Dim form As FormExpediente
            Dim lngIdExpediente As Integer

            ' The wait cursor stays on while the attribute is read and the form is built and
            ' shown; the Finally restores it.
            Cursor = Cursors.WaitCursor

            'se obtiene el valor del pistaPapeles código expediente
            lngIdExpediente = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode _
                                       , UcExploradorExpedientes.TipoAtributos.IdExpediente)

            form = New FormExpediente(lngIdExpediente)
            MostrarFormulario(form, True)


        Catch excepcionGestionada As Generic.Log.LogSavedException
            ' Errors reach the dispatcher as a LogSavedException. One already logged passes
            ' through; any other is logged remotely and replaced by a new LogSavedException, whose
            ' message the dispatcher then shows.
            Throw excepcionGestionada
        Catch excepcionNoGestionada As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(excepcionNoGestionada)
            Throw New Generic.Log.LogSavedException()
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Opens FormDocumentos for the node's expediente and document ids.
    ''' </summary>
    Private Sub TreeWiewIrADocumento_Click(ByVal tNode As TreeNode)
        Try
            Dim frmDocumentos As FormDocumentos
            Dim lngIdExpediente As Integer
            Dim intIdDocumento As Integer

            Cursor = Cursors.WaitCursor

            lngIdExpediente = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdExpediente)

            intIdDocumento = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdDocumento)

            ' A positive document id opens the form at once, for example (expediente, 5). An id of
            ' 0 or less first runs ComprobarNuevasTablasTipos again, the dispatcher having already
            ' run it. The form opens with that same id only if the check returns True.
            If intIdDocumento > 0 Then
                frmDocumentos = New FormDocumentos(lngIdExpediente, intIdDocumento)
                MostrarFormulario(frmDocumentos, True)
            Else
                If Utilidades.ComprobarNuevasTablasTipos() Then
                    frmDocumentos = New FormDocumentos(lngIdExpediente, intIdDocumento)
                    MostrarFormulario(frmDocumentos, True)
                End If
            End If

        Catch excepcionGestionada As Generic.Log.LogSavedException
            Throw excepcionGestionada
        Catch excepcionNoGestionada As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(excepcionNoGestionada)
            Throw New Generic.Log.LogSavedException()
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' The constructor depends on the control's Modo, not on which structure node type was clicked.
    ''' </summary>
    Private Sub TreeWiewIrAEstructuradocumental_Click(ByVal tNode As TreeNode)
        Try
            Dim form As FormEstructuraDocumental
            Dim lngIdExpediente As Integer
            Dim intIdDocumento As Integer

            Cursor = Cursors.WaitCursor
            ' Expedientes mode passes only the expediente id. Any other mode, such as
            ' GestionVisado, also passes the node's document id.
            If UcExploradorExpedientes1.Modo = UcExploradorExpedientes.TiposModo.Expedientes Then
                lngIdExpediente = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdExpediente)
                form = New FormEstructuraDocumental(lngIdExpediente)
                MostrarFormulario(form, True)
            Else
                lngIdExpediente = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdExpediente)
                intIdDocumento = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdDocumento)
                form = New FormEstructuraDocumental(lngIdExpediente, intIdDocumento)
                MostrarFormulario(form, True)
            End If

        Catch excepcionGestionada As Generic.Log.LogSavedException
            Throw excepcionGestionada
        Catch excepcionNoGestionada As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(excepcionNoGestionada)
            Throw New Generic.Log.LogSavedException()
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Gathers the node's technical attributes and lets Utilidades.IrADatosTecnicos build the form.
    ''' </summary>
    Private Sub TreeWiewIrADatosTecnicos_Click(ByVal tNode As TreeNode)
        Try
            Dim lngIdExpediente, intIdDelegacionTramite As Integer
            Dim bytIdDocumento As Byte
            Dim intIdFormato As TiposFormatos
            Dim intIdTipoTrabajo As TiposTrabajos
            Dim intTipoDocumentoTitulo As Integer
            Dim bytEnvioCompleto As Byte
            Dim strCodigoExpediente As String
            Dim fechaHoraEntrada As DateTime
            Dim bVisado As Boolean

            Cursor = Cursors.WaitCursor

            lngIdExpediente = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdExpediente)
            ' bytIdDocumento is a Byte, so the document id must fit 0–255. With VB's default
            ' overflow checking, an id of 300 throws OverflowException, which leaves this method
            ' as LogSavedException.
            bytIdDocumento = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdDocumento)
            intIdFormato = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.Formato)
            intIdTipoTrabajo = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdTipoTrabajo)

            ' The title type is read only when it is not DBNull; otherwise it stays 0. A null
            ' title type thus reaches IrADatosTecnicos as 0.
            If Not UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdTipoDocumentoTitulo) Is DBNull.Value Then
                intTipoDocumentoTitulo = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdTipoDocumentoTitulo)
            End If
            bytEnvioCompleto = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.EnvioCompleto)
            strCodigoExpediente = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.ExpedienteCodigo)
            intIdDelegacionTramite = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdDelegacionTramite)
            fechaHoraEntrada = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.FechaEntrada)
            bVisado = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.Visado)

            Dim frmFormDatosTecnicos As WinForm
            ' The final argument is the fixed value 0. The remaining values are passed in the
            ' order IrADatosTecnicos declares its parameters.
            frmFormDatosTecnicos = Utilidades.IrADatosTecnicos(fechaHoraEntrada, _
                                                               lngIdExpediente, _
                                                               bytIdDocumento, _
                                                               strCodigoExpediente, _
                                                               intIdTipoTrabajo, _
                                                               intIdFormato, _
                                                               bytEnvioCompleto, _
                                                               intTipoDocumentoTitulo, _
                                                               intIdDelegacionTramite, 0)
            ' IrADatosTecnicos may return Nothing, and then no form opens and no error is raised.
            If Not frmFormDatosTecnicos Is Nothing Then
                MostrarFormulario(frmFormDatosTecnicos, True)
            End If

        Catch excepcionGestionada As Generic.Log.LogSavedException
            Throw excepcionGestionada
        Catch excepcionNoGestionada As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(excepcionNoGestionada)
            Throw New Generic.Log.LogSavedException()
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Opens the economic-data form with the same node attributes as the technical one, plus a
    ''' combined code.
    ''' </summary>
    Private Sub TreeWiewIrADatosEconomicos_Click(ByVal tNode As TreeNode)
        Try
            Dim form As FormDatosEconomicos
            Dim lngIdExpediente As Integer
            Dim bytIdDocumento As Byte
            Dim intIdFormato As TiposFormatos
            Dim intIdTipoTrabajo As TiposTrabajos
            Dim intTipoDocumentoTitulo As Integer
            Dim bytEnvioCompleto As Byte
            Dim intIdDelegacionTramite As Integer
            Dim strCodigoExpediente As String

            Cursor = Cursors.WaitCursor

            lngIdExpediente = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdExpediente)
            ' As in the technical branch, the document id is narrowed to Byte and must fit 0–255.
            bytIdDocumento = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdDocumento)
            intIdFormato = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.Formato)
            intIdTipoTrabajo = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdTipoTrabajo)
            ' A DBNull title type is passed on as 0, the Integer default.
            If Not UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdTipoDocumentoTitulo) Is DBNull.Value Then
                intTipoDocumentoTitulo = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdTipoDocumentoTitulo)
            End If
            bytEnvioCompleto = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.EnvioCompleto)
            intIdDelegacionTramite = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdDelegacionTramite)
            strCodigoExpediente = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.ExpedienteCodigo)

            ' The third argument joins the expediente code and the document id with a comma. For
            ' example, code A12 and document 3 give "A12,3".
            form = New FormDatosEconomicos(lngIdExpediente, bytIdDocumento _
                                           , strCodigoExpediente & "," & bytIdDocumento _
                                           , intIdTipoTrabajo, intIdFormato, bytEnvioCompleto _
                                           , intTipoDocumentoTitulo, intIdDelegacionTramite)

            MostrarFormulario(form, True)

        Catch excepcionGestionada As Generic.Log.LogSavedException
            Throw excepcionGestionada
        Catch excepcionNoGestionada As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(excepcionNoGestionada)
            Throw New Generic.Log.LogSavedException()
        Finally
            Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Opens the new-incident form for the node's document. Here the document id is an Integer, so
    ''' it has no 0–255 limit.
    ''' </summary>
    Private Sub TreeWiewIrAIncidencias_Click(ByVal tNode As TreeNode)
        Dim form As FormIncidenciasDocumentoNuevo
        Dim intIdExpediente As Integer
        Dim intIdDocumento As Integer
        Dim intIdFormato As TiposFormatos
        Dim intIdTipoDocumentoTitulo As Integer
        Dim intIdDelegacionTramite As Integer
        Dim codigoExpedienteDocumento As String

        Try

            Cursor = Cursors.WaitCursor
            intIdExpediente = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode _
                                       , UcExploradorExpedientes.TipoAtributos.IdExpediente)

            intIdDocumento = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode _
                                       , UcExploradorExpedientes.TipoAtributos.IdDocumento)

            intIdFormato = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode _
                                       , UcExploradorExpedientes.TipoAtributos.Formato)

            ' Builds the same "code,document" string that the economic-data branch passes to its
            ' constructor, but assigns it to CodigoDocumento.
            codigoExpedienteDocumento = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.ExpedienteCodigo) & "," & intIdDocumento.ToString()

            ' A DBNull title type leaves intIdTipoDocumentoTitulo at 0.
            If Not UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdTipoDocumentoTitulo) Is DBNull.Value Then
                intIdTipoDocumentoTitulo = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdTipoDocumentoTitulo)
            End If

            intIdDelegacionTramite = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdDelegacionTramite)

            form = New FormIncidenciasDocumentoNuevo(intIdExpediente, intIdDocumento, intIdFormato, intIdTipoDocumentoTitulo, intIdDelegacionTramite)
            ' CodigoDocumento is set after construction and before the form is shown.
            form.CodigoDocumento = codigoExpedienteDocumento
            MostrarFormulario(form, True)

        Catch excepcionGestionada As Generic.Log.LogSavedException
            Throw excepcionGestionada
        Catch excepcionNoGestionada As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(excepcionNoGestionada)
            Throw New Generic.Log.LogSavedException()
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Opens the manual-notice form for the node's document, with series type Ninguna and receivers
    ''' set to the enum value 0.
    ''' </summary>
    Private Sub TreeWiewIrAAvisos_Click(ByVal tNode As TreeNode)
        Try
            Dim form As Avisos.FormAvisosManuales
            Dim intIdExpediente As Integer
            Dim intIdDocumento As Integer
            Dim intIdFormato As TiposFormatos
            Dim strCodigoExpDoc As String
            Dim intIdTipoDocumentoTitulo As Integer
            Dim ideDelegacion As Integer

            Cursor = Cursors.WaitCursor
            intIdExpediente = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode _
                                       , UcExploradorExpedientes.TipoAtributos.IdExpediente)

            intIdDocumento = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode _
                                       , UcExploradorExpedientes.TipoAtributos.IdDocumento)

            intIdFormato = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode _
                                       , UcExploradorExpedientes.TipoAtributos.Formato)

            ' Same "code,document" format as the incident branch.
            strCodigoExpDoc = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.ExpedienteCodigo) & "," & intIdDocumento.ToString
            ' The title type is converted with no DBNull check, so the node must carry a value. A
            ' DBNull would fail the conversion and reach the dispatcher as LogSavedException.
            intIdTipoDocumentoTitulo = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdTipoDocumentoTitulo)
            ideDelegacion = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdDelegacionTramite)

            form = New Avisos.FormAvisosManuales(strCodigoExpDoc, intIdExpediente, intIdDocumento, ComponentesDeServidor.Constantes.ETipoSerie.Ninguna, CType(0, ComponentesDeServidor.Constantes.EReceptoresAvisosManuales), intIdFormato, intIdTipoDocumentoTitulo, ideDelegacion)

            MostrarFormulario(form, True)

        Catch excepcionGestionada As Generic.Log.LogSavedException
            Throw excepcionGestionada
        Catch excepcionNoGestionada As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(excepcionNoGestionada)
            Throw New Generic.Log.LogSavedException()
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Opens the notice confirmation form for a single notice node. Only notice attributes are
    ''' read: no expediente or document id.
    ''' </summary>
    Private Sub TreeWiewIrAAviso_Click(ByVal tNode As TreeNode)
        Try
            Dim intIdAviso As Integer
            Dim strDestinatario As String
            Dim strSerie As String
            Dim strCanal As String
            Dim strMensaje As Object

            Cursor = Cursors.WaitCursor

            intIdAviso = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode _
                                       , UcExploradorExpedientes.TipoAtributos.IdAviso)

            strDestinatario = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode _
                                       , UcExploradorExpedientes.TipoAtributos.Destinatario)
            strSerie = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode _
                                       , UcExploradorExpedientes.TipoAtributos.sSerie)

            strCanal = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode _
                                       , UcExploradorExpedientes.TipoAtributos.sCanal)

            ' Kept as Object, so the attribute value goes to the form as stored, without
            ' conversion.
            strMensaje = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode _
                                       , UcExploradorExpedientes.TipoAtributos.Mensaje)

            ' The trailing arguments -1, False, False and the empty string are fixed here and do
            ' not depend on the node.
            MostrarFormulario(New Avisos.FormConfirmacionAvisado(intIdAviso, strDestinatario, strSerie, strCanal, -1, strMensaje, False, False, ""), True)

        Catch excepcionGestionada As Generic.Log.LogSavedException
            Throw excepcionGestionada
        Catch excepcionNoGestionada As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(excepcionNoGestionada)
            Throw New Generic.Log.LogSavedException()
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

#End Region

#Region "Botones"

    ''' <summary>
    ''' Relays the control's close click. Exceptions thrown by subscribers are logged if needed and
    ''' rethrown as LogSavedException to the control that raised the click.
    ''' </summary>
    Private Sub ButtonImagenCerrar_Click() Handles UcExploradorExpedientes1.ButtonImagenCerrarClick
        Try
            RaiseEvent ButtonImagenCerrarClick()
        Catch excepcionGestionada As Generic.Log.LogSavedException
            Throw excepcionGestionada
        Catch excepcionNoGestionada As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(excepcionNoGestionada)
            Throw New Generic.Log.LogSavedException()
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Relays the dock/undock click only when the primary screen is at least 1360 pixels wide. On
    ''' narrower screens, for example 1280, the click is dropped and gives no message.
    ''' </summary>
    Private Sub ButtonImagenDesacoplaAcoplaExplorador_Click() Handles UcExploradorExpedientes1.ButtonImagenDesacoplaAcoplaExploradorClick
        Try
            Dim rect As Rectangle
            rect = Screen.GetBounds(New Point(0, 0))
            Dim tamanio As Integer = rect.Width

            If tamanio >= 1360 Then
                RaiseEvent buttonImagenDesacoplaAcoplaExploradorClick()
            End If
        Catch excepcionGestionada As Generic.Log.LogSavedException
            Throw excepcionGestionada
        Catch excepcionNoGestionada As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(excepcionNoGestionada)
            Throw New Generic.Log.LogSavedException()
        Finally

        End Try
    End Sub


#End Region

#Region "Form"

    ''' <summary>
    ''' Repeats the button-visibility rule from Load on every activation, so a change of screen
    ''' resolution is applied the next time the window is activated.
    ''' </summary>
    Private Sub FormExplorador_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Try
            Dim rect As Rectangle
            rect = Screen.GetBounds(New Point(0, 0))
            Dim tamanio As Integer = rect.Width

            If tamanio < 1360 Then
                UcExploradorExpedientes1.ButtonShowPanelExpFlotante.Visible = False
            Else
                UcExploradorExpedientes1.ButtonShowPanelExpFlotante.Visible = True
            End If
        Catch excepcionGestionada As Generic.Log.LogSavedException
            ' Unlike Load, this handler rethrows instead of showing a dialog, so errors go to
            ' whatever handles exceptions on the UI thread.
            Throw excepcionGestionada
        Catch excepcionNoGestionada As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(excepcionNoGestionada)
            Throw New Generic.Log.LogSavedException()
        Finally

        End Try
    End Sub

#End Region

#End Region

#End Region

#End Region
End Class
