' Extends the base explorer form: it handles events from the explorer control's two trees and
' opens the form that matches the selected node's type. Supported types are expediente, document,
' document structure, technical data, economic data and incidents. Each private handler logs an
' unexpected exception and rethrows a LogSavedException. The outer event handlers catch it and
' show a generic error, so each failure is logged once and reported once. New documents go through
' MenuNuevoDocumento, which opens either the classic FormDocumento or a wizard. The wizard's
' UserChoice event saves the document and then opens the colegiado, encargante or structure forms.
#Region "Imports"
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.RegistroDocumental
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex.Entidades

Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports Gui.Forms
Imports Generic.UtilityForms
Imports SolteVan.EvlaRex.RegistroDocumental.UcExploradorExpedientes
Imports SolteVan.ComponentesDeServidor.Constantes
#End Region

Namespace SolteVan.TorneRa.RegistroDocumental

    Public Class FormExplorador
        Inherits SolteVan.EvlaRex.RegistroDocumental.FormExplorador
        Private KEY_TIPOS_DOCUMENTOS_OBRAOFICIAL As String = "TiposDocumentosObraOficial"

        ''' <summary>
        ''' Declared WithEvents so that UserChoice reaches m_oFormAsistenteDocNuevo_UserChoice.
        ''' LanzarAsistenteDocumentoNuevo assigns it before ShowDialog, and the handler follows
        ''' whichever wizard was assigned last. The UserChoice handler closes and disposes it.
        ''' </summary>
        Private WithEvents m_oFormAsistenteDocNuevo As FormWizardNuevo

        ''' <summary>Asks the MDI to sync a professional work (id, latest client version), as FormExpediente does.</summary>
        Public Event LaunchMDIAccion(ByVal iIdTrabajoProfesional As Integer, ByVal iIdVersion As Integer)

        Public Sub New(ByVal ucExploradorexpedientesMdi As UcExploradorExpedientes)
            ' The explorer control from the MDI goes to the base constructor, which runs before
            ' anything in this class.
            MyBase.New(ucExploradorexpedientesMdi)

            Try

            Catch ex As LogSavedException
                ' A LogSavedException has already been logged where it was raised, so only its
                ' message is shown. Any other exception is first written to the remote log and
                ' then shown as the generic error.
                WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try

        End Sub

        ''' <summary>
        ''' Wraps the base Load so that a failure while loading is reported through the generic
        ''' error dialog instead of leaving the Load event.
        ''' </summary>
        Protected Overrides Sub FormExplorador_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
            Try
                MyBase.FormExplorador_Load(sender, e)
            Catch ex As LogSavedException
                ' The detail text is empty here, so the user sees only the generic error, even for
                ' an exception that was already logged.
                WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
            End Try
        End Sub

        ''' <summary>
        ''' A double-click on the documents tree uses the same routing as its IrA menu entry.
        ''' </summary>
        Protected Overrides Sub UcExploradorExpedientesTreeViewDocs_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                TreeWiewDocsClick()
            Catch ex As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
            End Try
        End Sub

        ''' <summary>
        ''' The key is not inspected, so any key pressed on the main tree routes the selected node
        ''' exactly as the IrA menu entry does.
        ''' </summary>
        Protected Overrides Sub UcExploradorExpedientesTreeView_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
            Try
                TreeWiewClick()
            Catch ex As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
            End Try
        End Sub

        Protected Overrides Sub TreeWiewIrA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                Try
                    ' TreeWiewClick catches its own exceptions, so these outer catches only
                    ' receive what escapes that handler.
                    TreeWiewClick()
                Catch ex As LogSavedException
                    WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
                Catch ex As Exception
                    LogClient.SaveErrorInRemoteLogFile(ex)
                    WinMsgForm.ShowError(ResourcesPool.DefaultError)
                End Try
            Finally
                ' The cursor is reset here as well as in the routed handlers, so it never stays as
                ' a wait cursor once the menu action ends.
                Me.Cursor = Cursors.Default
            End Try
        End Sub
        Protected Overrides Sub TreeWiewDocsIrA_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                Try
                    ' Uses the documents-tree routing, which differs from the main tree's routing
                    ' only in the node type accepted for the document structure.
                    TreeWiewDocsClick()
                Catch ex As LogSavedException
                    WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
                Catch ex As Exception
                    LogClient.SaveErrorInRemoteLogFile(ex)
                    WinMsgForm.ShowError(ResourcesPool.DefaultError)
                End Try
            Finally
                Me.Cursor = Cursors.Default
            End Try
        End Sub

        ''' <summary>
        ''' Routes the selected node of the main tree. The TipoNodo attribute is read again for
        ''' every comparison until one matches, and the matching handler reads the rest of the
        ''' node's attributes itself.
        ''' </summary>
        Private Sub TreeWiewClick()
            Try
                With UcExploradorExpedientes1
                    ' A node whose type matches none of the branches opens nothing and only gets
                    ' focus back.
                    If .ObtenerValorAtributoEnNodo(.TreeView.SelectedNode, UcExploradorExpedientes.TipoAtributos.TipoNodo) = EvlaRex.RegistroDocumental.TipoNodo.Expediente Then
                        TreeWiewIrAExpediente_Click(.TreeView.SelectedNode)
                    ElseIf .ObtenerValorAtributoEnNodo(.TreeView.SelectedNode, UcExploradorExpedientes.TipoAtributos.TipoNodo) = EvlaRex.RegistroDocumental.TipoNodo.Documento Then
                        TreeWiewIrADocumento_Click(UcExploradorExpedientes1.TreeView.SelectedNode)
                    ElseIf .ObtenerValorAtributoEnNodo(.TreeView.SelectedNode, UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.DatosTecnicos Then
                        TreeWiewIrADatosTecnicos_Click(.TreeView.SelectedNode)
                    ElseIf .ObtenerValorAtributoEnNodo(.TreeView.SelectedNode, UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.EstructuraDocumental Then
                        TreeWiewIrAEstructuradocumental_Click(.TreeView.SelectedNode)
                    ElseIf .ObtenerValorAtributoEnNodo(.TreeView.SelectedNode, UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.DatosEconomicos Then
                        TreeWiewIrADatosEconomicos_Click(.TreeView.SelectedNode)
                    ElseIf .ObtenerValorAtributoEnNodo(.TreeView.SelectedNode, UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.Incidencias Then
                        TreeWiewIrAIncidencias_Click(.TreeView.SelectedNode)
                    ElseIf .ObtenerValorAtributoEnNodo(.TreeView.SelectedNode, UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.Aviso Then
                    End If
                    ' Runs after every branch, so keyboard focus goes back to the explorer control
                    ' once any opened form returns.
                    .Focus()
                End With
            Catch ex As LogSavedException
                ' The routed handlers turn every failure into a LogSavedException, so errors from
                ' opening forms arrive here with their message.
                WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            Finally
                Me.Cursor = Cursors.Default
            End Try
        End Sub


        ''' <summary>
        ''' Same routing as TreeWiewClick, but for the documents tree.
        ''' </summary>
        Private Sub TreeWiewDocsClick()
            Try
                With UcExploradorExpedientes1
                    If .ObtenerValorAtributoEnNodo(.TreeViewDocs.SelectedNode, UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.Expediente Then
                        TreeWiewIrAExpediente_Click(.TreeViewDocs.SelectedNode)
                    ElseIf .ObtenerValorAtributoEnNodo(.TreeViewDocs.SelectedNode, UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.Documento Then
                        TreeWiewIrADocumento_Click(.TreeViewDocs.SelectedNode)
                    ElseIf .ObtenerValorAtributoEnNodo(.TreeViewDocs.SelectedNode, UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.DatosTecnicos Then
                        TreeWiewIrADatosTecnicos_Click(.TreeViewDocs.SelectedNode)
                    ' In the documents tree the structure form is reached from
                    ' EstructuraDocumentalArchivos nodes, not EstructuraDocumental nodes.
                    ElseIf .ObtenerValorAtributoEnNodo(.TreeViewDocs.SelectedNode, UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.EstructuraDocumentalArchivos Then
                        TreeWiewIrAEstructuradocumental_Click(.TreeViewDocs.SelectedNode)
                    ElseIf .ObtenerValorAtributoEnNodo(.TreeViewDocs.SelectedNode, UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.DatosEconomicos Then
                        TreeWiewIrADatosEconomicos_Click(.TreeViewDocs.SelectedNode)
                    ElseIf .ObtenerValorAtributoEnNodo(.TreeViewDocs.SelectedNode, UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.Incidencias Then
                        TreeWiewIrAIncidencias_Click(.TreeViewDocs.SelectedNode)
                    ElseIf .ObtenerValorAtributoEnNodo(.TreeViewDocs.SelectedNode, UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.Aviso Then
                    End If
                    .Focus()
                End With
            Catch ex As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            Finally
                Me.Cursor = Cursors.Default
            End Try
        End Sub

        ''' <summary>
        ''' Opens an expediente from the node's IdExpediente attribute. An id of 0 opens nothing, -1
        ''' starts creating a new expediente, and any other value opens that expediente, so the id
        ''' 57 opens FormExpediente(57).
        ''' </summary>
        Private Sub TreeWiewIrAExpediente_Click(ByVal tNode As TreeNode)
            Try
                ' Set before the attribute is read. The Finally resets the cursor on every exit,
                ' including the empty case and the exception paths.
                Me.Cursor = Cursors.WaitCursor

                Dim iId As Integer = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdExpediente)
                Select Case iId
                    Case 0
                    Case -1
                        Dim frmAltaExpediente As WinForm
                        ' Or and And do not short-circuit, so the CodDelegacionDigital setting is
                        ' read and converted with CDbl even when TORNERA is set. Outside
                        ' TORNERA, users of that delegation get a message instead of the form.
                        If ComponentesDeServidor.Constantes.TORNERA Or Not EvlaRex.EstadoDeUsuario.CodigoDelegacion = CDbl(Configuration.ConfigurationSettings.AppSettings.Get("CodDelegacionDigital")) Then
                            ' Creation also needs a non-empty last-sync date and a user entity id
                            ' above 0, or below 0 for a user who is not an architect. Outside
                            ' TORNERA a failed check shows nothing.
                            If EvlaRex.EstadoDeUsuario.FechaUltimaSincro <> "" And (EvlaRex.EstadoDeUsuario.IdEntidadUsuario > 0 OrElse (EvlaRex.EstadoDeUsuario.IdEntidadUsuario < 0 And EvlaRex.EstadoDeUsuario.UsuarioConectadoEsArquitecto = False)) Then
                                ' The parameterless constructor is used for creation. Existing
                                ' expedientes get the id constructor instead.
                                frmAltaExpediente = New FormExpediente()
                                MyBase.OnFormShow(frmAltaExpediente, True)
                            Else
                                If ComponentesDeServidor.Constantes.TORNERA Then
                                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextAunNoSeHaSincronizadosinPreguntar"))
                                End If
                            End If
                        Else
                            WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageNoEsPosibleCrearExpedientesDigitales"))
                        End If
                    Case Else
                        ' Negative ids other than -1 also fall through to here and reach the
                        ' FormExpediente constructor.
                        Dim oFormExpediente As New FormExpediente(iId)
                        MyBase.OnFormShow(oFormExpediente, True)
                End Select
            Catch ex As LogSavedException
                ' Rethrown without logging again, since this exception type marks an error that
                ' was already logged.
                Throw (ex)
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                ' After logging, the original exception is replaced by a LogSavedException, so the
                ' caller shows the generic error without logging it a second time.
                Throw (New LogSavedException)
            Finally
                Me.Cursor = Cursors.Default
            End Try
        End Sub
        ''' <summary>
        ''' Opens a document from the node's IdExpediente and IdDocumento attributes. A document id
        ''' of 0 or less starts the new-document flow for the expediente instead.
        ''' </summary>
        Private Sub TreeWiewIrADocumento_Click(ByVal tNode As TreeNode)
            Try
                Me.Cursor = Cursors.WaitCursor

                Dim iIdExpediente As Integer = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdExpediente)
                Dim iIdDocumento As Integer = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdDocumento)
                ' A positive id opens the existing document, either through the document form or,
                ' when the user's modal-work setting is on, through its structure. Here the choice
                ' does not depend on TORNERA.
                If iIdDocumento > 0 Then
                    If Not ValoresTrabajoUsuario.TrabajosEnVentanaModal Then
                        Dim oForm As FormDocumento
                        ' The variable is typed FormDocumento but is given a FormDocumentos built
                        ' with both ids.
                        oForm = New FormDocumentos(iIdExpediente, iIdDocumento)
                        MyBase.OnFormShow(oForm, True)

                    Else
                        Dim oFormEstructuraDocumental As New FormEstructuraDocumental(iIdExpediente, iIdDocumento)
                        ' Tag carries the document id as text. MostrarEstructuraDocumental opens
                        ' the same form without setting Tag.
                        oFormEstructuraDocumental.Tag = iIdDocumento.ToString
                        MyBase.OnFormShow(oFormEstructuraDocumental, True)
                    End If

                Else

                    ' When this check fails, nothing is shown on this path. MenuNuevoDocumento
                    ' repeats the check and, when it fails there, shows the requirements message
                    ' instead.
                    If EvlaRex.RegistroDocumental.Utilidades.ComprobarNuevasTablasTipos Then

                        MenuNuevoDocumento(iIdExpediente)
                    End If
                End If
            Catch ex As LogSavedException
                Throw (ex)
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw (New LogSavedException)
            Finally
                Me.Cursor = Cursors.Default
            End Try

        End Sub
        ''' <summary>
        ''' Opens the document structure for the whole expediente. Only IdExpediente is read, so no
        ''' document is preselected.
        ''' </summary>
        Private Sub TreeWiewIrAEstructuradocumental_Click(ByVal tNode As TreeNode)
            Try
                Me.Cursor = Cursors.WaitCursor
                Dim iIdExpediente As Integer = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdExpediente)
                Dim oFormEstructuraDocumental As New FormEstructuraDocumental(iIdExpediente)
                MyBase.OnFormShow(oFormEstructuraDocumental, True)
            Catch ex As LogSavedException
                Throw (ex)
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw (New LogSavedException)
            Finally
                Me.Cursor = Cursors.Default
            End Try
        End Sub
        ''' <summary>
        ''' Collects the node's attributes and hands them to UtilidadesCE.IrADatosTecnicos, which
        ''' builds the technical-data form. Some attributes are reused under other names:
        ''' IdDocumento becomes the iteration byte, EnvioCompleto becomes bIsla, IdDelegacionTramite
        ''' becomes the technical-data document id and IdObjetoUnicoWorkflow becomes the parent
        ''' document id.
        ''' </summary>
        Private Sub TreeWiewIrADatosTecnicos_Click(ByVal tNode As TreeNode)
            Dim oForm As WinForm
            Dim oEntidad As New ComponentesDeServidor.RegistroDocumental.DatosTecnicos
            Try
                Me.Cursor = Cursors.WaitCursor

                Dim iIdExpediente As Integer = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdExpediente)
                ' The value is converted implicitly to Byte, so an id above 255 raises an
                ' OverflowException. That exception is logged and rethrown as LogSavedException.
                Dim bIteracciond As Byte = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdDocumento)
                Dim eTipoFormato As ComponentesDeServidor.Constantes.TiposFormatos = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.Formato)
                Dim eTipoTrabajo As ComponentesDeServidor.Constantes.TiposTrabajos = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdTipoTrabajo)
                Dim iDocumentoAsociado As Integer
                ' IdTipoDocumentoTitulo can be DBNull. In that case iDocumentoAsociado keeps its
                ' default of 0. The attribute is read twice, once for the test and once for the
                ' value.
                If UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdTipoDocumentoTitulo) Is DBNull.Value = False Then
                    iDocumentoAsociado = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdTipoDocumentoTitulo)
                End If
                Dim bIsla As Byte = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.EnvioCompleto)
                Dim sCodExpediente As String = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.ExpedienteCodigo)
                Dim iIdDocDatosTecnicos As Integer = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdDelegacionTramite)
                Dim dFechaAltaDocumento As Date = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.FechaEntrada)
                ' Unused, and the explorer's nodes carry no ID_CATALOGO_LINEA_TRABAJO attribute:
                'Dim bIsDocumentoDeDatosTecnicosPI As Boolean = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.ID_CATALOGO_LINEA_TRABAJO)
                Dim iIdDocumentoPadre As Integer = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdObjetoUnicoWorkflow)
                ' Argument order matters: the date comes first, followed by the identifiers and
                ' flags, with the parent document id last.
                oForm = UtilidadesCE.IrADatosTecnicos(dFechaAltaDocumento, iIdExpediente, bIteracciond, sCodExpediente, eTipoTrabajo, eTipoFormato, bIsla, iDocumentoAsociado, iIdDocDatosTecnicos, iIdDocumentoPadre)
                ' IrADatosTecnicos may return Nothing. In that case no form opens and the cursor
                ' is simply reset.
                If Not oForm Is Nothing Then
                    ' The modal window is used only when both TORNERA and the user's modal-work
                    ' setting are on. Otherwise the form opens through OnFormShow.
                    If Not ComponentesDeServidor.Constantes.TORNERA Or Not ValoresTrabajoUsuario.TrabajosEnVentanaModal Then
                        MyBase.OnFormShow(oForm, True)
                    Else
                        UtilidadesCE.MostrarModal(oForm, 662, 834, Nothing)
                    End If
                End If
            Catch ex As LogSavedException
                Throw (ex)
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw (New LogSavedException)
            Finally
                Me.Cursor = Cursors.Default
            End Try
        End Sub
        ''' <summary>
        ''' Opens the economic-data form from the same node attributes as the technical-data
        ''' handler, with the same renaming. A document that is no longer in force is first sent
        ''' back to the document itself.
        ''' </summary>
        Private Sub TreeWiewIrADatosEconomicos_Click(ByVal tNode As TreeNode)
            Dim oform As FormConceptosEconomicos
            Try
                Me.Cursor = Cursors.WaitCursor

                Dim iIdExpediente As Integer = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdExpediente)
                Dim bIteraccionD As Byte = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdDocumento)
                Dim eTipoFormato As ComponentesDeServidor.Constantes.TiposFormatos = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.Formato)
                Dim eTipoTrabajo As ComponentesDeServidor.Constantes.TiposTrabajos = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdTipoTrabajo)
                Dim iDocumentoAsociado As Integer
                If UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdTipoDocumentoTitulo) Is DBNull.Value = False Then
                    iDocumentoAsociado = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdTipoDocumentoTitulo)
                End If
                Dim bIsla As Byte = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.EnvioCompleto)
                Dim sCodExpediente As String = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.ExpedienteCodigo)
                Dim iIdDocDatosEconomicos As Integer = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdDelegacionTramite)
                Dim dFechaAlta As Date = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.FechaEntrada)
                Dim iIdDocumentoPadre As Integer = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdObjetoUnicoWorkflow)
                ' And and AndAlso have the same precedence, so the in-force check runs only when
                ' the parent id is negative and bIsla is 0. For example, a parent id of -3 with
                ' bIsla 0 runs the check, while bIsla 1 skips it and opens the economic form
                ' directly.
                If iIdDocumentoPadre < 0 And bIsla = 0 AndAlso EvlaRex.RegistroDocumental.Utilidades.bCompruebaDocumentoNoVigenteEnSuFechadeAlta(iDocumentoAsociado, dFechaAlta) Then
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDocumentoObsoletoDebeEditar"))
                    MyBase.Refresh()
                    ' Reuses the same node. The document handler reads IdDocumento again and opens
                    ' that document when the id is above 0. Otherwise it goes to the new-document
                    ' flow.
                    TreeWiewIrADocumento_Click(tNode)
                Else
                    ' The third argument identifies the document as the expediente code, a comma
                    ' and the iteration. For code "E-12" and iteration 3, that gives "E-12,3".
                    oform = New FormConceptosEconomicos(iIdExpediente, bIteraccionD, sCodExpediente & "," & bIteraccionD, eTipoTrabajo, eTipoFormato, bIsla, _
                    iDocumentoAsociado, iIdDocDatosEconomicos)
                    ' Same window choice as for technical data: the modal window is used only when
                    ' TORNERA and the modal-work setting are both on.
                    If Not ComponentesDeServidor.Constantes.TORNERA Or Not ValoresTrabajoUsuario.TrabajosEnVentanaModal Then
                        MyBase.OnFormShow(oform, True)
                    Else
                        UtilidadesCE.MostrarModal(oform, 296, 818, Nothing, FormBorderStyle.FixedSingle, True)
                    End If
                End If
            Catch ex As LogSavedException
                Throw (ex)
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw (New LogSavedException)
            Finally
                Me.Cursor = Cursors.Default
            End Try
        End Sub
        ''' <summary>
        ''' Opens the incidents form for a document. Unlike the technical-data and economic-data
        ''' handlers, it takes the parent document id from IdDelegacionTramite and keeps IdDocumento
        ''' as an Integer.
        ''' </summary>
        Private Sub TreeWiewIrAIncidencias_Click(ByVal tNode As TreeNode)
            Dim oForm As FormIncidenciasDocumentoNuevo
            Try
                Me.Cursor = Cursors.WaitCursor
                Dim iIdExpediente As Integer = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdExpediente)
                Dim iIdDocumento As Integer = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdDocumento)
                Dim eTipoFormato As ComponentesDeServidor.Constantes.TiposFormatos = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.Formato)
                ' Builds the identification as code, comma and document id. For example, code
                ' "E-12" and document 5 give "E-12,5", which is assigned to CodigoDocumento after
                ' construction.
                Dim sIdentificacionDocumento As String = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.ExpedienteCodigo) & "," & iIdDocumento.ToString
                Dim iDocumentoAsociado As Integer
                If UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdTipoDocumentoTitulo) Is DBNull.Value = False Then
                    iDocumentoAsociado = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdTipoDocumentoTitulo)
                End If
                Dim iIdDocumentoPadre As Integer = UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdDelegacionTramite)
                oForm = New FormIncidenciasDocumentoNuevo(iIdExpediente, iIdDocumento, eTipoFormato, iDocumentoAsociado, iIdDocumentoPadre)
                oForm.CodigoDocumento = sIdentificacionDocumento
                MyBase.OnFormShow(oForm, True)

            Catch ex As LogSavedException
                Throw (ex)
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw (New LogSavedException)
            Finally
                Me.Cursor = Cursors.Default
            End Try
        End Sub
        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' MenuNuevoDocumento Mejoras 4-Multifases 5-Asistente 
        ''' </summary>
        ''' <param name="iIdExpediente">Identificador del Expediente</param>
        ''' <returns>Entero</returns>
        ''' -----------------------------------------------------------------------------
        Friend Overloads Function MenuNuevoDocumento(ByVal iIdExpediente As Integer) As Integer
            ' Decides how a new document is created for the expediente. A dialog warns when the
            ' new type tables are missing. Before the new complexity calculation is in force, the
            ' classic FormDocumento opens. Otherwise the wizard opens in one of three modes,
            ' depending on whether the expediente has documents and a communicated encomenda.
            ' Every path that ends normally returns 0, since iResult keeps its default.
            Dim oFormDocumento As FormDocumento

            'Método para abrír el formulario FormDocumento() una vez que el Estado del Expediente Corresponde a las Validaciones
            Dim iResult As Integer
            Dim oExpediente As Expediente
            Dim oEE As New SolteVan.ComponentesDeServidor.RegistroDocumental.EstructuraDocumental

            'Datasets para abrir asistente
            Dim dSetDatosAsistente As New DataSet()
            Dim dSetTiposAsistente As New DataSet()
            Try

                If EvlaRex.RegistroDocumental.Utilidades.ComprobarNuevasTablasTipos Then
                    ' The date checked is the current moment. Before that entry date, the wizard
                    ' is skipped entirely and Exit Function returns 0.
                    If Not EvlaRex.RegistroDocumental.Utilidades.bEntradaEnVigorNuevoCalculoComplejidad(Now) Then
                        'abrimos el formulario Clasico y salimos del método
                        oFormDocumento = New FormDocumento(iIdExpediente)
                        MyBase.OnFormShow(oFormDocumento, True)
                        Exit Function
                    End If

                    Dim sCodExpediente As String

                    'Cargamos datasets para abrir Asistente
                    EvlaRex.RegistroDocumental.Utilidades.GetDatosAsistenteDocumentoNuevo(iIdExpediente, dSetDatosAsistente, dSetTiposAsistente)

                    'Solo por 1º Documento del Expediente: Vemos si hay algún Documento en el DataSEt de Tipos
                    If dSetDatosAsistente.Tables("Documentos_Expediente").Rows.Count = 0 Then
                        'En Caso de ser el 1º Documento del Expediente y ser Nuevo 
                        'no se puede seleccionar cualquier documento: hay que generar la Comunicacion de Encargo(Documento Integrador)
                        'Damos opción a generar Cominicaciones de Encargo con Asistente Cuyos Documentos Independientes nacerán 
                        'relacionados con el Documento de Comunicación

                        EvlaRex.RegistroDocumental.Utilidades.MensajeInicialRequerirEncomendaPrimerDocumentoEnExpedienteNuevoModelo()
                        'Como no se ha comunicado la Encomernda, abrimos el Asistente en modo "Comunicación Rápida Encomenda"

                        LanzarAsistenteDocumentoNuevo(iIdExpediente, dSetDatosAsistente, dSetTiposAsistente, True)
                    Else
                        ' A result of 0 means no encomenda has been communicated for an expediente
                        ' that already has documents. The wizard then opens with the fifth
                        ' argument True, allowing the encomenda together with other works.
                        If EvlaRex.RegistroDocumental.Utilidades.ComprobarComunicacionEncomenda(dSetDatosAsistente) = 0 Then
                            EvlaRex.RegistroDocumental.Utilidades.MensajeRequerirEncomendaEnExpedienteExistente()

                            LanzarAsistenteDocumentoNuevo(iIdExpediente, dSetDatosAsistente, dSetTiposAsistente, False, True)
                        Else
                            'ha comunicado la encomenda:Si estamos en el Asistene lo abrimos
                            LanzarAsistenteDocumentoNuevo(iIdExpediente, dSetDatosAsistente, dSetTiposAsistente)

                        End If
                    End If
                Else
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNuevoDocumentoRequisitos"))
                End If

                Return iResult 'para salir de Cargar Documento y de la Función
            Catch ex As LogSavedException
                Throw (ex)
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw (New LogSavedException)
            Finally
                oExpediente = Nothing
            End Try
        End Function

        ''' <summary>
        ''' Builds the new-document wizard from the prepared datasets and shows it modally. The
        ''' wizard is stored in the WithEvents field before ShowDialog, so its UserChoice event is
        ''' handled while the dialog is open.
        ''' </summary>
        Private Sub LanzarAsistenteDocumentoNuevo(ByVal iIdExpediente As Integer, ByVal dSetDatosAsistente As DataSet, ByVal dSetTiposAsistente As DataSet, Optional ByVal bModoComunicacionEncomendaExclusiva As Boolean = False, Optional ByVal bModoComunicacionEncomendaYOtrosTrabajos As Boolean = False)

            Dim oExpediente As New Expediente()

            Try
                Me.Cursor = Cursors.WaitCursor
                ' Repaints the explorer before the modal wizard takes over the message loop.
                MyBase.Refresh()
                'Pedimos el Wizard de Nuevo Documento 
                m_oFormAsistenteDocNuevo = EvlaRex.RegistroDocumental.Utilidades.GetWizardDocumentoNuevo2(iIdExpediente, dSetDatosAsistente, dSetTiposAsistente, bModoComunicacionEncomendaExclusiva, bModoComunicacionEncomendaYOtrosTrabajos, False)

                m_oFormAsistenteDocNuevo.Width = 830
                CType(m_oFormAsistenteDocNuevo, WinForm).ChangeLanguage(ResourcesPool.Manager)
                ' The title is the wizard's resource text followed by " en Exp. " and the
                ' expediente code. For text "Nuevo documento" and code "E-12", the title is "Nuevo
                ' documento en Exp. E-12".
                CType(m_oFormAsistenteDocNuevo, WinForm).Text = ResourcesPool.GetString("TextFormWizardDocumentoNuevo") & " en Exp. " & oExpediente.DameExpedienteCodigo(iIdExpediente)
                CType(m_oFormAsistenteDocNuevo, WinForm).ChangeColor()
                ' Blocks until the wizard closes. The UserChoice handler may close it from inside
                ' this call.
                m_oFormAsistenteDocNuevo.ShowDialog()
            Catch ex As LogSavedException
                Throw (ex)
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw (New LogSavedException)
            Finally
                Me.Cursor = Cursors.Default
            End Try

        End Sub
        ''' <summary>
        ''' Handles the wizard's choice. It saves the new document, closes the wizard and then
        ''' continues based on the encomenda flags held in the hashtable. In exclusive encomenda
        ''' mode it may ask for another document. In every other case it opens the structure of the
        ''' saved document or of the document that follows it.
        ''' </summary>
        Private Sub m_oFormAsistenteDocNuevo_UserChoice(ByVal hChoice As System.Collections.Hashtable) Handles m_oFormAsistenteDocNuevo.UserChoice
            Dim oDocumento As Documento
            Dim oExpediente As Expediente
            Dim iExpDocumentoNuevo As Integer
            Dim iIdExpediente As Integer
            Dim iDocRelacionado As Integer
            Dim iDocRelacionadoNuevo As Integer = 0
            Try
                Me.Cursor = Cursors.WaitCursor
                MyBase.Refresh()
                oDocumento = New Documento()
                oExpediente = New Expediente()
                ' Every value comes from fixed hashtable keys. Those keys must be filled by the
                ' wizard, because they are late-bound and converted here.
                iIdExpediente = hChoice("DOCUMENTONUEVOEXPEDIENTE")
                Dim sCodExpediente As String = oExpediente.DameExpedienteCodigo(iIdExpediente)

                'COPIAR COLEGIADOS PROYECTANTES
                Dim bCopiarColegiadosProy As Boolean = hChoice("DOCUMENTONUEVOCOPIARCOLEGIADOS") And Not hChoice("DOCUMENTOMODOCOMUNICACIONENCOMENDA")

                'Guardamos el Documento Sin enviar Datos relacionados y devolvemos iDocumento(de Expediente) guardado
                iExpDocumentoNuevo = oDocumento.GuardarDocumentoTrabajoNuevoAsistente(iIdExpediente, hChoice("DOCUMENTONUEVODATOS"), hChoice("DOCUMENTONUEVOIDTIPOGRUPOTEMATICO"), hChoice("DOCUMENTONUEVOIDTIPOTRAMITEMUNICIPAL"), iDocRelacionadoNuevo, ResourcesPool.ActualLanguage, bCopiarColegiadosProy, New Object() {SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectado})

                ' The wizard is closed and disposed before any follow-up dialog opens, so those
                ' dialogs are not shown on top of it.
                m_oFormAsistenteDocNuevo.Close()
                m_oFormAsistenteDocNuevo.Refresh()
                m_oFormAsistenteDocNuevo.Dispose()

                If hChoice("DOCUMENTOMODOCOMUNICACIONENCOMENDA") Then
                    ' A mismatch only shows an error text. The flow continues with the same
                    ' document id.
                    If Not oDocumento.iDameIdTituloDocumento(iIdExpediente, iExpDocumentoNuevo) = 219 Then
                        WinMsgForm.ShowError("Traballo debería ser Comunicación de Encargo")
                    End If

                    oExpediente = New Expediente()
                    ' Uses the raw copy flag, not bCopiarColegiadosProy. When it is off, the
                    ' colegiado form and then the encargante form are shown as consecutive modal
                    ' dialogs.
                    If Not hChoice("DOCUMENTONUEVOCOPIARCOLEGIADOS") Then
                        MostrarAltaColegiado(iIdExpediente, iExpDocumentoNuevo, sCodExpediente)
                        MostrarAltaEncargante(iIdExpediente, iExpDocumentoNuevo, sCodExpediente)
                    End If
                End If

                'no Se va a Comunicar ningún otro Trabajo con un Documento Integrador(sin incluir comunicación de Encargo)
                If hChoice("DOCUMENTOMODOCOMUNICACIONENCOMENDA") And Not hChoice("DOCUMENTOMODOTRABAJOSCONCOMUNICACIONENCOMENDA") Then
                    'Preguntamos si quere nuevo documento a partir del documento integrador
                    If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextComunicacionEncargoRegistrada"), MessageBoxButtons.YesNo) = System.Windows.Forms.DialogResult.Yes Then
                        ' Recursion reloads the datasets and runs every check in
                        ' MenuNuevoDocumento again for the same expediente.
                        MenuNuevoDocumento(iIdExpediente)
                    End If
                Else
                    If oDocumento.iDameIdTituloDocumento(iIdExpediente, iExpDocumentoNuevo) = 219 Then
                        ' A result of -1 means there is no following document, so the structure
                        ' opens for the one just saved. Any other id, such as 8, replaces it, and
                        ' the structure opens for document 8.
                        iDocRelacionado = oDocumento.CompruebaDocumentoSiguiente(iIdExpediente, iExpDocumentoNuevo)
                        If Not iDocRelacionado = -1 Then iExpDocumentoNuevo = iDocRelacionado
                    End If
                    MostrarEstructuraDocumental(iIdExpediente, iExpDocumentoNuevo)
                End If
                MyBase.Refresh()
            Catch ex As LogSavedException
                Throw (ex)
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw (New LogSavedException)
            Finally
                Me.Cursor = Cursors.Default
            End Try
        End Sub
        ''' <summary>
        ''' Shows the colegiado sheet for the encomenda document as a modal dialog. The Finally
        ''' disposes it even when showing fails, and the Nothing check covers a constructor that
        ''' threw before assignment.
        ''' </summary>
        Friend Sub MostrarAltaColegiado(ByVal iIdexpediente As Integer, ByVal iIdDocumentoEncomenda As Integer, ByVal sCodExpediente As String)
            Dim oDocumento As New Documento()
            Dim oFormFichaColegiadosDoc As FormFichaColegiadosDocumento

            Try
                Me.Cursor = Cursors.WaitCursor
                MyBase.Refresh()
                oFormFichaColegiadosDoc = New FormFichaColegiadosDocumento(iIdexpediente, iIdDocumentoEncomenda, sCodExpediente)
                oFormFichaColegiadosDoc.ChangeLanguage(ResourcesPool.Manager)
                CType(oFormFichaColegiadosDoc, WinForm).ChangeColor()
                oFormFichaColegiadosDoc.ShowDialog()
                MyBase.Refresh()
            Catch ex As LogSavedException
                Throw (ex)
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw (New LogSavedException)
            Finally
                Me.Cursor = Cursors.Default
                oDocumento = Nothing
                If Not oFormFichaColegiadosDoc Is Nothing Then
                    oFormFichaColegiadosDoc.Dispose()
                    oFormFichaColegiadosDoc = Nothing
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Shows the encargante sheet for the encomenda document as a modal dialog, following the
        ''' same pattern as MostrarAltaColegiado. The cursor is reset both after the dialog and in
        ''' the Finally.
        ''' </summary>
        Friend Sub MostrarAltaEncargante(ByVal iIdexpediente As Integer, ByVal iIdDocumentoEncomenda As Integer, ByVal sCodExpediente As String)
            Dim oForm As EvlaRex.Entidades.FormFichaEncargante
            Dim oCache As CacheBDCliente
            Try
                Me.Cursor = Cursors.WaitCursor
                MyBase.Refresh()
                oForm = New EvlaRex.Entidades.FormFichaEncargante(iIdexpediente, iIdDocumentoEncomenda, sCodExpediente)
                oForm.ChangeLanguage(ResourcesPool.Manager)
                CType(oForm, WinForm).ChangeColor()
                oForm.ShowDialog()
                Me.Cursor = Cursors.Default

            Catch ex As LogSavedException
                Throw (ex)
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw (New LogSavedException)
            Finally
                oCache = Nothing
                If Not oForm Is Nothing Then
                    oForm.Dispose()
                    oForm = Nothing
                End If
                Me.Cursor = Cursors.Default
            End Try
        End Sub
        ''' <summary>
        ''' Opens the structure for one document through OnFormShow. It does not change the cursor
        ''' and, unlike the document handler, does not set the form's Tag.
        ''' </summary>
        Friend Sub MostrarEstructuraDocumental(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)
            Try
                Dim oform As FormEstructuraDocumental
                oform = New FormEstructuraDocumental(iIdExpediente, iIdDocumento)
                MyBase.OnFormShow(oform, True)
            Catch ex As LogSavedException
                Throw (ex)
            Catch ex As System.Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw (New LogSavedException)
            End Try
        End Sub
    End Class

End Namespace
