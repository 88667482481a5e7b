' Drives a form that lists, edits and saves the incidents recorded against one document of an
' expediente, keeping the form's widgets, two ArrayLists and the server in step.
' FormIncidenciasDocumento_Load builds the incident-type tree from a cached query, loads the
' document's incidents into the list view and a parallel array of their full texts, then
' preselects a default type. Adding, updating and deleting rows change only the list view and the
' arrays until buttonAceptar_Click sends inserts, updates and deletions to the server, reloads the
' incidents and sets the document's retention states. Activating and deactivating an incident call
' the server at once. Every method logs unexpected errors remotely and rethrows them as
' LogSavedException.
Option Explicit On 

Imports System.Data
Imports System.Configuration

Imports Generic
Imports Generic.Log
Imports Generic.Databases
Imports Generic.Security
Imports Generic.Utilities
Imports Generic.WorkFlow
Imports Generic.Resources

Imports Gui
Imports Gui.Combos
Imports Gui.Forms

Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.ComponentesDeServidor.SecurityContext
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.Avisos


''' <summary>
''' Holds the state and logic behind one FormIncidenciasDocumento, reached through m_frm; its Friend
''' methods carry the names of the form's controls and events and change those controls directly.
''' </summary>
Public Class FormIncidenciasDocumentoCode

#Region "Manejador eventos padre hijo"
    ''' <summary>
    ''' Raised with a newly built form and True so a listener can show it; GestionarAvisosManuales,
    ''' MenuIrAExpediente and MenuIrADocumento only build the form and leave showing it to this
    ''' event.
    ''' </summary>
    Public Event FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)
#End Region

#Region "Costantes"
    ''' <summary>
    ''' Resource keys handed to the form's controls in SetResourceKeys or to ResourcesPool.GetString
    ''' for messages, so the displayed text follows the current language.
    ''' </summary>
    Private Const KEY_TEXT_INCIDENCIA As String = "TextIncidencia"
    Private Const KEY_TEXT_INCIDENCIAS_DOCUMENTO As String = "TextDocIncidencias"
    Private Const KEY_TEXT_INCIDENCIAS_SELECCIONADAS As String = "TextIncidenciasSeleccionadas"
    Private Const KEY_TEXT_TEXTO_INCIDENCIA As String = "TextTextoIncidencia"
    Private Const KEY_TEXT_ACEPTAR As String = "TextAceptar"
    Private Const KEY_TEXT_ACTIVAR As String = "TextActivar"
    Private Const KEY_TEXT_ANIADIR As String = "TextAniadir"
    Private Const KEY_TEXT_DESACTIVAR As String = "TextDesactivar"
    Private Const KEY_TEXT_CANCELAR As String = "TextCancelar"
    Private Const KEY_INCIDENCIAS_GUARDADAS_OK As String = "TextIncidenciasGuardadasOk"

    ''' <summary>
    ''' Keys of the yes/no questions asked in MarcarDocumentoRetenido and MarcarDocumentoApto when
    ''' the single pending document was taken without showing the selection dialog.
    ''' </summary>
    Private Const m_MESSAGE_RETENCION_DOCUMENTO As String = "TextMessageRetenerDocumento"
    Private Const m_MESSAGE_APROBACION_DOCUMENTO As String = "TextMessageAprobarDocumento"

    ''' <summary>
    ''' Marks an expediente or document id as absent; if either id equals it, Load and
    ''' RellenarListViewTextosIncidencias leave the list empty and only the type tree is filled.
    ''' </summary>
    Private Const VALOR_NO_VALIDO As Integer = -1
#End Region

#Region "Atributos Privados"
    ''' <summary>
    ''' True while the list view holds no row added since the last save: set True in the constructor
    ''' and by every row saved in buttonAceptar_Click, set False by buttonAniadir_Click. Activating
    ''' and deactivating are refused while it is False.
    ''' </summary>
    Private bControlCambios As Boolean
    Private m_frm As FormIncidenciasDocumento
    ''' <summary>
    ''' Server dataset of the document's incidents, read through its tables Incidencias,
    ''' PendienteModificacionTecnica and DelegacionTramite; reloaded by
    ''' RellenarListViewTextosIncidencias and after saving. Activating and deactivating take the
    ''' incident id from column 0 of its first table at the list row's index.
    ''' </summary>
    Private dSetIncidencias As DataSet
    ''' <summary>
    ''' Incident types from the cache query, kept so comboTreeIncidencia_SelectedValueChanged can
    ''' find the predefined text of the chosen type; disposed and replaced on each tree rebuild.
    ''' </summary>
    Private m_dSetTiposIncidencias As DataSet
    ''' <summary>
    ''' Full text of each list row at the same index as the row: HTML for rows added or updated
    ''' here, the stored server text (possibly RTF) for loaded rows. Every add, update and removal
    ''' must touch this array and the list view at the same index, otherwise selecting a row shows
    ''' another row's text and saving writes it to the wrong incident.
    ''' </summary>
    Private m_oArrayTextosIncidencias As ArrayList
    ''' <summary>
    ''' Saved ids (the list item's Text) of rows removed by buttonEliminar_Click, deleted on the
    ''' server by buttonAceptar_Click; cleared only in FormIncidenciasDocumento_Load.
    ''' </summary>
    Private m_oArrayIncidenciasBorradas As ArrayList
    Private m_iIdExpediente As Integer
    Private m_iIdDocumento As Integer
    ''' <summary>
    ''' Chooses which types appear in the tree: administrative ones, technical ones, or all of them
    ''' for any other value.
    ''' </summary>
    Private m_iTipoIncidencias As ComponentesDeServidor.RegistroDocumental.Constantes.TiposIncidencias
    ''' <summary>
    ''' False until the first Load finishes, so the default selection made while loading does not
    ''' overwrite the editor with a predefined text.
    ''' </summary>
    Private m_ActivadoValorDefecto As Boolean
    ''' <summary>
    ''' Mirrors whether the retention label and picture are visible; set from
    ''' PendienteModificacionTecnica when incidents load and toggled by MarcarDocumentoRetenido and
    ''' MarcarDocumentoApto, each of which acts only from the opposite state.
    ''' </summary>
    Private m_bDocumentoRetenido As Boolean
    ''' <summary>
    ''' Language last recorded by ChangeLanguage and whether any has been recorded yet; Load also
    ''' sets the second one.
    ''' </summary>
    Private m_iCurrentLanguage As Integer
    Private m_bLenguajeCargado As Boolean
#End Region


    ''' <summary>
    ''' Only stores the arguments and creates the two arrays; nothing is read from the server until
    ''' FormIncidenciasDocumento_Load. Either id may be VALOR_NO_VALIDO.
    ''' </summary>
    Friend Sub New(ByVal frm As FormIncidenciasDocumento, _
       ByVal iIdExpediente As Integer, _
       ByVal iIdDocumento As Integer, _
       ByVal iTipoIncidencias As ComponentesDeServidor.RegistroDocumental.Constantes.TiposIncidencias)
        Try
            m_frm = frm
            m_oArrayTextosIncidencias = New ArrayList
            m_oArrayIncidenciasBorradas = New ArrayList
            m_iIdExpediente = iIdExpediente
            m_iIdDocumento = iIdDocumento
            m_iTipoIncidencias = iTipoIncidencias
            bControlCambios = True

        Catch ex As Generic.Log.LogSavedException
            ' An exception that is already a LogSavedException is rethrown as is; any other is
            ' first written to the remote log and then replaced by a new LogSavedException, so
            ' callers only ever see LogSavedException and the original details live in the log.
            ' Every method below ends with the same pattern.
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Friend Sub SetResourceKeys()
        Try
            ' Only keys are assigned here; the texts themselves come from the resource framework
            ' in the current language. The delete and update buttons and the retention picture and
            ' label use literal keys rather than the constants above.
            m_frm.ResourceKeyForText = KEY_TEXT_INCIDENCIAS_DOCUMENTO
            m_frm.labelIncidencia.ResourceKeyForText = KEY_TEXT_INCIDENCIA
            m_frm.labelIncidenciasSeleccionadas.ResourceKeyForText = KEY_TEXT_INCIDENCIAS_SELECCIONADAS
            m_frm.labelTextoIncidencia.ResourceKeyForText = KEY_TEXT_TEXTO_INCIDENCIA
            m_frm.buttonAceptar.ResourceKeyForText = KEY_TEXT_ACEPTAR
            m_frm.buttonCancelar.ResourceKeyForText = KEY_TEXT_CANCELAR
            m_frm.butonActivar.ResourceKeyForText = KEY_TEXT_ACTIVAR
            m_frm.butonDesactivar.ResourceKeyForText = KEY_TEXT_DESACTIVAR
            m_frm.buttonAniadir.ResourceKeyForText = KEY_TEXT_ANIADIR
            m_frm.buttonEliminar.ResourceKeyForText = "TextEliminar"
            m_frm.buttonActualizar.ResourceKeyForText = "TextActualizar"

            m_frm.pictureRetencion.ResourceKeyForImage = "imgIconoDocumentoRetenido"
            m_frm.labelRetencion.ResourceKeyForText = "TextPendienteModificacionesTecnicas"

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Puts the retained state on documents of the expediente that are pending approval, chosen by
    ''' the user, and runs only while the current document is not retained. The current document's
    ''' label, picture and flag change only if it is among those chosen; other documents can be
    ''' retained without altering this view. With no pending documents nothing happens.
    ''' </summary>
    Private Sub MarcarDocumentoRetenido()
        Dim dRowInfoVisado As DataRow
        Dim dSetVisado As DataSet
        Dim dtbVisado As DataTable
        Dim i As Integer
        Dim Documento As New ComponentesDeServidor.RegistroDocumental.Documento
        Dim frmSeleccion As FormSeleccionElementos
        Dim sTextoMotivo As String
        Dim dtbSeleccionDoc As DataTable
        Dim bSeleccPulsadoBotonElemento As Boolean
        Dim bContinuarRetencion As Boolean

        Try
            'S·lo para retener
            If Not m_bDocumentoRetenido Then
                bContinuarRetencion = True
                ' dSetInfoVisado returns at least the tables VISADO and DocumentosPendientesVisar;
                ' if VISADO has no rows, Rows(0) throws and the call ends as LogSavedException.
                dSetVisado = Documento.dSetInfoVisado(m_iIdExpediente, m_iIdDocumento)

                dtbVisado = dSetVisado.Tables("VISADO")
                dRowInfoVisado = dtbVisado.Rows(0) 'S˙lo debe ser uno

                'Primero mirar si hay otros documentos del expediente pendientes de visar y por tanto, que quedar·n retenidos
                If dSetVisado.Tables("DocumentosPendientesVisar").Rows.Count > 0 Then
                    sTextoMotivo = ResourcesPool.GetString("TextMessageExistenOtrosDocumentosPendientesVisadoRetener")
                    ' The dialog lists the pending documents with their id columns and the visaADM
                    ' column hidden; the sole-string array passed in holds a single space.
                    frmSeleccion = New FormSeleccionElementos(dSetVisado.Tables("DocumentosPendientesVisar"), True, sTextoMotivo, New String() {" "})
                    frmSeleccion.ColumnasOcultas = New String() {"id_expediente", "id_documento", "visaADM"}
                    frmSeleccion.ChangeLanguage(ResourcesPool.Manager)

                    ' With more than one pending document the user picks in the dialog and no
                    ' confirmation follows; with exactly one the dialog is never shown,
                    ' AceptarCambios takes that row as the selection, and the yes/no question
                    ' below confirms it. Example: three pending, user ticks two and presses OK,
                    ' both are retained with no question; one pending, the question is asked and
                    ' No leaves everything unchanged.
                    If dSetVisado.Tables("DocumentosPendientesVisar").Rows.Count > 1 Then
                        ' If the dialog is cancelled dtbSeleccionDoc stays Nothing and the final
                        ' block is skipped, so nothing is retained.
                        If frmSeleccion.ShowDialog() = DialogResult.OK Then
                            dtbSeleccionDoc = frmSeleccion.dTableSeleccion
                            bSeleccPulsadoBotonElemento = True
                        End If
                    Else
                        frmSeleccion.AceptarCambios()
                        dtbSeleccionDoc = frmSeleccion.dTableSeleccion
                    End If
                    frmSeleccion.Dispose()
                End If

                ' AndAlso guards the Nothing check before Rows is read; the plain And afterwards
                ' only combines booleans that are already computed.
                If (Not dtbSeleccionDoc Is Nothing AndAlso dtbSeleccionDoc.Rows.Count = 1) And Not bSeleccPulsadoBotonElemento Then
                    If WinMsgForm.ShowQuestion(ResourcesPool.GetString(m_MESSAGE_RETENCION_DOCUMENTO), MessageBoxButtons.YesNo) <> DialogResult.Yes Then
                        bContinuarRetencion = False
                    End If
                End If

                ' Each selected row's id_documento gets the state through
                ' InsertarEstadoDocumentoRetenido; only the row matching m_iIdDocumento updates
                ' this form.
                If (Not dtbSeleccionDoc Is Nothing AndAlso dtbSeleccionDoc.Rows.Count > 0) And bContinuarRetencion Then
                    For i = 0 To dtbSeleccionDoc.Rows.Count - 1
                        InsertarEstadoDocumentoRetenido(CInt(dtbSeleccionDoc.Rows(i).Item("id_documento")))
                        If m_iIdDocumento = dtbSeleccionDoc.Rows(i).Item("id_documento") Then
                            m_frm.labelRetencion.Visible = True
                            m_frm.pictureRetencion.Visible = True
                            m_bDocumentoRetenido = True
                        End If
                    Next
                End If
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Runs the same selection and confirmation steps as MarcarDocumentoRetenido in the opposite
    ''' direction: it acts only while the current document is retained, uses the approval message
    ''' and question, and calls BorrarEstadoDocumentoRetenido for each chosen document. When the
    ''' current document is among them the retention label and picture are hidden and the flag
    ''' cleared; with no pending documents or a cancelled dialog nothing changes.
    ''' </summary>
    Private Sub MarcarDocumentoApto()
        Dim dRowInfoVisado As DataRow
        Dim dSetVisado As DataSet
        Dim dtbVisado As DataTable
        Dim i As Integer
        Dim Documento As New ComponentesDeServidor.RegistroDocumental.Documento
        Dim frmSeleccion As FormSeleccionElementos
        Dim sTextoMotivo As String
        Dim dtbSeleccionDoc As DataTable
        Dim bSeleccPulsadoBotonElemento As Boolean
        Dim bContinuarRetencion As Boolean

        Try
            If m_bDocumentoRetenido Then
                bContinuarRetencion = True
                dSetVisado = Documento.dSetInfoVisado(m_iIdExpediente, m_iIdDocumento)

                dtbVisado = dSetVisado.Tables("VISADO")
                dRowInfoVisado = dtbVisado.Rows(0) 'S˙lo debe ser uno

                If dSetVisado.Tables("DocumentosPendientesVisar").Rows.Count > 0 Then
                    sTextoMotivo = ResourcesPool.GetString("TextMessageExistenOtrosDocumentosPendientesVisadoTramitar")
                    frmSeleccion = New FormSeleccionElementos(dSetVisado.Tables("DocumentosPendientesVisar"), True, sTextoMotivo, New String() {" "})
                    frmSeleccion.ColumnasOcultas = New String() {"id_expediente", "id_documento", "visaADM"}
                    frmSeleccion.ChangeLanguage(ResourcesPool.Manager)

                    ' More than one pending row means the user chooses and no question follows;
                    ' exactly one row is taken without the dialog and confirmed by the approval
                    ' question below.
                    If dSetVisado.Tables("DocumentosPendientesVisar").Rows.Count > 1 Then
                        If frmSeleccion.ShowDialog() = DialogResult.OK Then
                            dtbSeleccionDoc = frmSeleccion.dTableSeleccion
                            bSeleccPulsadoBotonElemento = True
                        End If
                    Else
                        frmSeleccion.AceptarCambios()
                        dtbSeleccionDoc = frmSeleccion.dTableSeleccion
                    End If
                    frmSeleccion.Dispose()
                End If

                If (Not dtbSeleccionDoc Is Nothing AndAlso dtbSeleccionDoc.Rows.Count = 1) And Not bSeleccPulsadoBotonElemento Then
                    If WinMsgForm.ShowQuestion(ResourcesPool.GetString(m_MESSAGE_APROBACION_DOCUMENTO), MessageBoxButtons.YesNo) <> DialogResult.Yes Then
                        bContinuarRetencion = False
                    End If
                End If

                If (Not dtbSeleccionDoc Is Nothing AndAlso dtbSeleccionDoc.Rows.Count > 0) And bContinuarRetencion Then
                    For i = 0 To dtbSeleccionDoc.Rows.Count - 1
                        BorrarEstadoDocumentoRetenido(CInt(dtbSeleccionDoc.Rows(i).Item("id_documento")))
                        If m_iIdDocumento = dtbSeleccionDoc.Rows(i).Item("id_documento") Then
                            m_frm.labelRetencion.Visible = False
                            m_frm.pictureRetencion.Visible = False
                            m_bDocumentoRetenido = False
                        End If
                    Next
                End If
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

    'INICIALIZACIONES----
    Friend Sub FormIncidenciasDocumento_Load()
        ' Resets unsaved deletions, rebuilds the type tree and, only when both ids are valid,
        ' loads the incidents, checks delegation edit rights and preselects the default type. It
        ' ends by applying the Tornera restrictions and setting the flags that ChangeLanguage and
        ' comboTreeIncidencia_SelectedValueChanged check. buttonCancelar_Click calls it again to
        ' discard unsaved edits.
        Try
            Dim j As Integer
            Dim iIdDefecto As Integer
            Dim nodoentero As TreeNode
            Dim ie As IEnumerator

            ' Pending deletions are dropped here and unsaved added rows are dropped when
            ' RellenarListViewTextosIncidencias rebinds the list, which together undo all edits
            ' not yet saved.
            m_oArrayIncidenciasBorradas.Clear()
            RellenarComboTiposIncidencias()
            If Not m_iIdExpediente = VALOR_NO_VALIDO AndAlso Not m_iIdDocumento = VALOR_NO_VALIDO Then
                RellenarListViewTextosIncidencias()

                ' The RTF viewer starts hidden and both activation buttons enabled; selecting a
                ' row later decides which viewer and buttons apply.
                m_frm.RichTextVisualizador.Visible = False
                m_frm.butonActivar.Enabled = True
                m_frm.butonDesactivar.Enabled = True

                If Not ComponentesDeServidor.Constantes.TORNERA Then
                    ' Without edit rights on the delegation in row 0 of DelegacionTramite the form
                    ' switches to consultation mode; that table must have a row or the lookup
                    ' throws.
                    If Not Permisos.PermisosUsuario.TienePermisosEdicionDelegacion( _
                        dSetIncidencias.Tables("DelegacionTramite").Rows(0).Item("id_delegacion_tramite")) Then
                        ControlesModoConsultaDelegacion()
                    End If
                End If

                If Not ComponentesDeServidor.Constantes.TORNERA Then
                    'inicia la primera incidencia si existe
                    iIdDefecto = CInt(ConfigurationSettings.AppSettings.Get("TextIdIncidenciaPorDefecto"))
                    j = CInt(ConfigurationSettings.AppSettings.Get("TextIdGrupoIncidenciaPorDefecto"))
                    If m_frm.comboTreeIncidencia.m_tree.Nodes.Count > j Then
                        ie = m_frm.comboTreeIncidencia.m_tree.Nodes.Item(j).Nodes.GetEnumerator
                        ' The loop advances the enumerator before testing the node already held,
                        ' so it stops holding the matching node or, with no match, the group's
                        ' last child. Example: children tagged T5, T7, T9 and default 7 end on T7;
                        ' default 12 ends on T9.
                        If ie.MoveNext() Then
                            nodoentero = CType(ie.Current, TreeNode)
                            While ie.MoveNext() AndAlso Not nodoentero.Tag = CStr("T" & iIdDefecto.ToString)
                                nodoentero = CType(ie.Current, TreeNode)
                            End While
                            ' Nodes(0).TreeView is the same tree, so this sets the tree's own
                            ' selection; a group with no children leaves the selection unchanged.
                            m_frm.comboTreeIncidencia.m_tree.Nodes(0).TreeView.SelectedNode = nodoentero
                        End If
                        m_frm.comboTreeIncidencia.CollapseItemsOnDropDown = True
                    End If
                End If

            End If

            ' Runs after every enabling step above so the Tornera restrictions win.
            DesHabilitarBotonesParaTorneRa()

            m_bLenguajeCargado = True
            ' Only from here on does a type change load its predefined text into the editor.
            m_ActivadoValorDefecto = True

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the type tree from the cached query: types without a group become top-level nodes,
    ''' grouped types go under a group node created when its first type appears. Tags carry "T" plus
    ''' the incident id or "G" plus the group id, which other methods strip with Substring(1).
    ''' Example, rows ordered by name A (group 3), B (no group), C (group 3): top level becomes G3
    ''' holding A and C, then B.
    ''' </summary>
    Private Sub RellenarComboTiposIncidencias()
        Dim dRowsTipoIncidencia As DataRow()
        Dim i, j As Integer
        Dim CBCliente As CacheBDCliente
        Dim tView As WinTreeView
        Dim sPrefijo As String
        Dim nodo2 As TreeNode
        Dim nodo As TreeNode
        Dim bGrupoEncontrado As Boolean

        Try
            'Carga el combo
            CBCliente = New CacheBDCliente
            ' Load may run again through buttonCancelar_Click, so the previous dataset is disposed
            ' before a new one is filled.
            If Not m_dSetTiposIncidencias Is Nothing Then
                m_dSetTiposIncidencias.Dispose()
            End If
            m_dSetTiposIncidencias = New DataSet
            tView = m_frm.comboTreeIncidencia.m_tree

            ' DameTablaSelect fills table TIPOS_Incidencias with the rows of
            ' GeneraConsultaIncidencias, already ordered by incident name in the current language.
            CBCliente.DameTablaSelect(m_dSetTiposIncidencias, "TIPOS_Incidencias", GeneraConsultaIncidencias())          'idioma

            'En los nodos guardar la clave del elemento y el tipo: t de tipos, G de grupos
            If m_iTipoIncidencias = ComponentesDeServidor.RegistroDocumental.Constantes.TiposIncidencias.IncidenciasAdministrativas Then
                ' The column is compared as 1 or 0 in the DataTable filter; the "1=1" expression
                ' keeps every row.
                dRowsTipoIncidencia = m_dSetTiposIncidencias.Tables("TIPOS_Incidencias").Select("AmbitoAdministrativo=1")
            ElseIf m_iTipoIncidencias = ComponentesDeServidor.RegistroDocumental.Constantes.TiposIncidencias.IncidenciasTecnicas Then
                dRowsTipoIncidencia = m_dSetTiposIncidencias.Tables("TIPOS_Incidencias").Select("AmbitoAdministrativo=0")
            Else
                dRowsTipoIncidencia = m_dSetTiposIncidencias.Tables("TIPOS_Incidencias").Select("1=1")
            End If

            ' Layout is suspended while nodes are added and resumed on the same tree below.
            tView.SuspendLayout()
            tView.Nodes.Clear()

            For i = 0 To dRowsTipoIncidencia.Length - 1

                nodo = New TreeNode(CType(dRowsTipoIncidencia(i).Item("Nombre_Incidencia"), String))
                nodo.Tag = "T" & dRowsTipoIncidencia(i).Item("Id_Incidencia")
                If dRowsTipoIncidencia(i).Item("Id_Grupo") Is DBNull.Value Then
                    tView.Nodes.Add(nodo)
                Else
                    bGrupoEncontrado = False
                    ' Only top-level nodes are searched; type nodes are skipped by their "T"
                    ' prefix. A group node is created only when none matches, so each group id
                    ' appears once and the full scan can add the type at most once.
                    For j = 0 To tView.Nodes.Count - 1
                        nodo2 = tView.Nodes.Item(j)
                        sPrefijo = CType(nodo2.Tag, String)
                        If sPrefijo.Chars(0) = "G" Then
                            If CType(sPrefijo.Substring(1), Integer) = dRowsTipoIncidencia(i).Item("Id_Grupo") Then
                                nodo2.Nodes.Add(nodo)
                                bGrupoEncontrado = True
                            End If
                        End If
                    Next
                    If Not bGrupoEncontrado Then
                        nodo2 = tView.Nodes.Add(dRowsTipoIncidencia(i).Item("Nombre_Grupo").ToString)
                        nodo2.Tag = "G" & dRowsTipoIncidencia(i).Item("Id_Grupo")
                        nodo2.Nodes.Add(nodo)
                    End If
                End If
            Next
            m_frm.comboTreeIncidencia.m_tree.ResumeLayout()
            ' Collapsing leaves only top-level types and group names visible until the user
            ' expands a group.
            m_frm.comboTreeIncidencia.m_tree.CollapseAll()

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the incident dataset, binds its Incidencias table to the list view and rebuilds the
    ''' text array from it, so list row i, table row i and array entry i describe the same incident.
    ''' It also sets the retention display from the server.
    ''' </summary>
    Private Sub RellenarListViewTextosIncidencias()
        Dim i As Integer
        Dim dtbIncidenciasListView As DataTable
        Dim Documento As SolteVan.ComponentesDeServidor.RegistroDocumental.Documento

        Try
            ' The text array is emptied before the reload even when the ids are invalid, keeping
            ' it the same length as the rebound list.
            m_oArrayTextosIncidencias.Clear()

            If Not m_iIdDocumento = VALOR_NO_VALIDO AndAlso Not m_iIdExpediente = VALOR_NO_VALIDO Then
                Documento = New ComponentesDeServidor.RegistroDocumental.Documento
                'GUARDO UN DATASET PARA ACCEDER A LA INFO. DE LAS INCIDENCIAS DEL DOCUMENTO
                dSetIncidencias = Documento.DameIncidenciasDocumento(m_iIdExpediente, m_iIdDocumento, CInt(ResourcesPool.ActualLanguage))
                ' A copy is trimmed so that dSetIncidencias keeps every column for later reads of
                ' retencion, AmbitoAdministrativo and the id in column 0.
                dtbIncidenciasListView = dSetIncidencias.Tables("Incidencias").Copy
                Generic.ServiceComponents.Utilities.DeleteColumnsFromTable(dtbIncidenciasListView, _
                New String() {"num_incidencia", "id_incidencia", "Tipo_Incidencia", "texto", "fecha_alta", "fecha_baja"})

                If dSetIncidencias.Tables("PendienteModificacionTecnica").Rows.Count > 0 Then
                    ' The first column of PendienteModificacionTecnica decides the retention
                    ' display: 0 hides it, any other value shows it; an empty table leaves the
                    ' current state.
                    If dSetIncidencias.Tables("PendienteModificacionTecnica").Rows(0).Item(0) = 0 Then
                        m_frm.labelRetencion.Visible = False
                        m_frm.pictureRetencion.Visible = False
                        m_bDocumentoRetenido = False
                    Else
                        m_frm.labelRetencion.Visible = True
                        m_frm.pictureRetencion.Visible = True
                        m_bDocumentoRetenido = True
                    End If
                End If

                m_frm.listViewIncidencias.Bind(dtbIncidenciasListView)

                m_frm.UCHtmlEditTextoIncidencia.SuspendLayout()
                ' Column 5 of each row shows the stored text as is, while the array keeps the same
                ' string for the editor or RTF viewer.
                For i = 0 To dtbIncidenciasListView.Rows.Count - 1
                    m_oArrayTextosIncidencias.Add(dtbIncidenciasListView.Rows(i).Item("texto"))
                    m_frm.listViewIncidencias.Items(i).SubItems.Item(5).Text = CStr(dtbIncidenciasListView.Rows(i).Item("texto"))
                Next
                m_frm.UCHtmlEditTextoIncidencia.ResumeLayout(True)

                ' Widths 0 hide the id, type id and text columns, leaving the start date, end date
                ' and description visible; AnchoColumnasListView applies the same widths after
                ' saving.
                m_frm.listViewIncidencias.Columns(0).Width = 0
                m_frm.listViewIncidencias.Columns(1).Width = 0
                m_frm.listViewIncidencias.Columns(2).Width = 100
                m_frm.listViewIncidencias.Columns(3).Width = 100
                m_frm.listViewIncidencias.Columns(4).Width = 200
                m_frm.listViewIncidencias.Columns(5).Width = 0
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    'Cambio el texto en el richtextbox al definir un tipo de incidencia
    Friend Sub comboTreeIncidencia_SelectedValueChanged()
        Dim dRowsTipoIncidencia As DataRow()
        Dim iId_Incidencia As Integer
        Dim iId_Texto As Integer
        Dim objTextos As TextosPredefinidos

        Try
            ' The selected node's Tag is "T" plus the incident id, so Substring(1) yields the id,
            ' for example "T42" gives 42; the first type row with that id supplies id_texto, whose
            ' predefined text replaces the HTML editor's body and hides the RTF viewer.
            If m_ActivadoValorDefecto Then
                iId_Incidencia = CInt(m_frm.comboTreeIncidencia.SelectedNode.Tag.Substring(1))
                dRowsTipoIncidencia = m_dSetTiposIncidencias.Tables("TIPOS_Incidencias").Select("id_incidencia=" & iId_Incidencia)
                iId_Texto = CInt(dRowsTipoIncidencia(0).Item("id_texto"))
                objTextos = New TextosPredefinidos()
                m_frm.UCHtmlEditTextoIncidencia.BodyHTML = objTextos.GetTextoPredefinido(iId_Texto)
                m_frm.UCHtmlEditTextoIncidencia.Visible = True
                m_frm.RichTextVisualizador.Visible = False
            End If

            ' After choosing a type only adding is offered, until a list row is selected; the
            ' Tornera call then disables everything again if needed.
            m_frm.buttonAniadir.Enabled = True
            m_frm.buttonActualizar.Enabled = False
            m_frm.buttonEliminar.Enabled = False
            m_frm.butonActivar.Enabled = False
            m_frm.butonDesactivar.Enabled = False

            DesHabilitarBotonesParaTorneRa()

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    'M…TODOS SOBRE LA INTERFAZ: ACTUALIZAR, ACTIVAR, ELIMINAR...
    Friend Sub buttonActualizar_Click()
        Dim fila As Integer
        Dim fila_aux As System.Windows.Forms.ListViewItem
        Dim fila_nueva As System.Windows.Forms.ListViewItem

        Try
            ' Requires a selected row, otherwise SelectedIndices.Item(0) throws. The row is
            ' rebuilt with columns 0 to 4 copied and the editor's plain text in column 5, while
            ' the array gets the editor's HTML at the same index. Removing and inserting at that
            ' index keeps the array aligned and the id in column 0, so saving updates this
            ' incident rather than inserting a new one.
            m_frm.listViewIncidencias.BeginUpdate()
            fila = m_frm.listViewIncidencias.SelectedIndices.Item(0)
            fila_aux = m_frm.listViewIncidencias.Items.Item(m_frm.listViewIncidencias.SelectedIndices.Item(0))
            fila_nueva = New ListViewItem()
            fila_nueva.Text = fila_aux.Text
            fila_nueva.SubItems.Add(New ListViewItem.ListViewSubItem(fila_nueva, fila_aux.SubItems(1).Text))
            fila_nueva.SubItems.Add(New ListViewItem.ListViewSubItem(fila_nueva, fila_aux.SubItems(2).Text))
            fila_nueva.SubItems.Add(New ListViewItem.ListViewSubItem(fila_nueva, fila_aux.SubItems(3).Text))
            fila_nueva.SubItems.Add(New ListViewItem.ListViewSubItem(fila_nueva, fila_aux.SubItems(4).Text))
            fila_nueva.SubItems.Add(New ListViewItem.ListViewSubItem(fila_nueva, m_frm.UCHtmlEditTextoIncidencia.BodyText)) 'Este es el que interesa
            'Guarda el texto en HTML
            m_oArrayTextosIncidencias.Item(m_frm.listViewIncidencias.SelectedIndices.Item(0)) = m_frm.UCHtmlEditTextoIncidencia.BodyHTML
            'Borra la seleccionada e inserta la modificada
            m_frm.listViewIncidencias.Items.RemoveAt(fila)
            m_frm.listViewIncidencias.Items.Insert(fila, fila_nueva)
            'Se queda seleccionada la inserta
            m_frm.listViewIncidencias.Items(fila).Selected = True

            m_frm.listViewIncidencias.EndUpdate()

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Friend Sub buttonAniadir_Click()
        Dim item As ListViewItem
        Dim subitem As ListViewItem.ListViewSubItem
        Try
            ' The text "0" marks an unsaved row; buttonAceptar_Click inserts such rows and
            ' replaces the 0 with the id the server returns.
            item = m_frm.listViewIncidencias.Items.Add(CStr(0)) '0

            'TIPO
            subitem = New ListViewItem.ListViewSubItem
            ' Requires a selected node in the tree; its tag without the "T" prefix is the incident
            ' type id that buttonAceptar_Click later reads from column 1.
            subitem.Text = CStr(m_frm.comboTreeIncidencia.SelectedNode.Tag.Substring(1))
            item.SubItems.Add(subitem)
            'ALTA
            subitem = New ListViewItem.ListViewSubItem
            subitem.Text = Now.ToString("dd/MM/yyyy")
            item.SubItems.Add(subitem)
            'BAJA
            subitem = New ListViewItem.ListViewSubItem
            subitem.Text = ""
            item.SubItems.Add(subitem)
            'descripcion
            subitem = New ListViewItem.ListViewSubItem
            subitem.Text = (CStr(m_frm.comboTreeIncidencia.SelectedNode.Text))
            item.SubItems.Add(subitem)
            'texto
            subitem = New ListViewItem.ListViewSubItem
            subitem.Text = m_frm.UCHtmlEditTextoIncidencia.BodyText
            item.SubItems.Add(subitem)

            'cargamos el texto
            bControlCambios = False
            ' Appended last so the text's index matches the row just added at the end of the list.
            m_oArrayTextosIncidencias.Add(m_frm.UCHtmlEditTextoIncidencia.BodyHTML)

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Friend Sub buttonEliminar_Click()
        Try
            'Borramos del array de enteros
            m_oArrayIncidenciasBorradas.Add(m_frm.listViewIncidencias.SelectedItems(0).Text)
            'Borramos del array de los textos
            m_oArrayTextosIncidencias.RemoveAt(m_frm.listViewIncidencias.SelectedIndices.Item(0))
            'Borramos del listview
            m_frm.listViewIncidencias.Items.Remove(m_frm.listViewIncidencias.SelectedItems(0))
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Sets a new start date on the selected incident and tells the server at once. It needs a
    ''' selection and no unsaved rows; an invalid or cancelled date leaves everything unchanged. The
    ''' chosen date fills column 2 and clears the end date in column 3.
    ''' </summary>
    Friend Sub buttonActivar_Click()
        Dim sFecha As String
        Dim documento As ComponentesDeServidor.RegistroDocumental.Documento
        Try
            If Not m_frm.listViewIncidencias.SelectedIndices Is Nothing Then
                If m_frm.listViewIncidencias.SelectedIndices.Count > 0 Then
                    documento = New ComponentesDeServidor.RegistroDocumental.Documento
                    If bControlCambios Then
                        sFecha = PedirFecha()
                        If Not sFecha = "" Then
                            m_frm.listViewIncidencias.Items(Me.m_frm.listViewIncidencias.SelectedIndices.Item(0)).SubItems(2).Text = sFecha.ToString
                            m_frm.listViewIncidencias.Items(Me.m_frm.listViewIncidencias.SelectedIndices.Item(0)).SubItems(3).Text = ""
                            'generar una alta
                            documento.DarDeAltaIncidenciaDeDocumento(m_iIdExpediente, m_iIdDocumento, _
                                CInt(dSetIncidencias.Tables(0).Rows(Me.m_frm.listViewIncidencias.SelectedIndices.Item(0)).Item(0)), _
                                EstadoDeUsuario.UsuarioConectado)
                            m_frm.listViewIncidencias.Refresh()
                        End If
                    Else
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNosePuedeActivarSinGuardar"))
                    End If
                End If
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Sets the selected incident's end date in column 3 and sends it to the server as a Date
    ''' through CDate, which parses with the current culture, the same rules IsDate used in
    ''' PedirFecha. Same preconditions as buttonActivar_Click.
    ''' </summary>
    Friend Sub buttonDesactivar_Click()
        Dim sFecha As String
        Dim documento As ComponentesDeServidor.RegistroDocumental.Documento
        Try
            If Not m_frm.listViewIncidencias.SelectedIndices Is Nothing Then
                If m_frm.listViewIncidencias.SelectedIndices.Count > 0 Then
                    If bControlCambios Then
                        sFecha = PedirFecha()
                        If Not sFecha = "" Then
                            m_frm.listViewIncidencias.Items(Me.m_frm.listViewIncidencias.SelectedIndices.Item(0)).SubItems(3).Text = sFecha.ToString
                            documento = New ComponentesDeServidor.RegistroDocumental.Documento
                            documento.DarDeBajaIncidenciaDeDocumento(m_iIdExpediente, m_iIdDocumento, _
                                CInt(dSetIncidencias.Tables(0).Rows(Me.m_frm.listViewIncidencias.SelectedIndices.Item(0)).Item(0)), _
                                CDate(sFecha), EstadoDeUsuario.UsuarioConectado)
                            m_frm.listViewIncidencias.Refresh()
                        End If
                    Else
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNosePuedeDesactivarSinGuardar"))
                    End If
                End If
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            ' Only clears the local reference; documento may still be Nothing here when no call
            ' was made.
            documento = Nothing
        End Try
    End Sub

#Region "wizard"

#Region "wizard incidencias"

    ''' <summary>
    ''' Builds the manual notices form for this document, passing its code, both ids, the Incidencia
    ''' series, the Otros receivers and the form's format type; showing it is left to the FormShow
    ''' listener.
    ''' </summary>
    Friend Sub GestionarAvisosManuales()
        Dim frm As FormAvisosManuales

        Try
            frm = New FormAvisosManuales(m_frm.CodigoDocumento, m_iIdExpediente, m_iIdDocumento, ComponentesDeServidor.ETipoSerie.Incidencia, ComponentesDeServidor.EReceptoresAvisosManuales.Otros, CType(m_frm.m_iIdTipoFormato, ComponentesDeServidor.TiposFormatos))

            RaiseEvent FormShow(frm, True)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Opens the expediente this document belongs to through the same FormShow path.
    ''' </summary>
    Friend Sub MenuIrAExpediente()
        Dim frm As FormExpediente

        Try
            frm = New FormExpediente(m_iIdExpediente)

            RaiseEvent FormShow(frm, True)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Opens this document's own form through FormShow.
    ''' </summary>
    Friend Sub MenuIrADocumento()
        Dim frm As FormDocumentos

        Try
            frm = New FormDocumentos(m_iIdExpediente, m_iIdDocumento)

            RaiseEvent FormShow(frm, True)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

#End Region

#End Region

    Friend Sub listViewIncidencias_SelectedIndexChanged()
        Try
            ' With no selection only activation and deactivation stay enabled; those handlers
            ' check the selection count themselves and do nothing without one.
            If m_frm.listViewIncidencias.SelectedIndices.Count = 0 Then
                m_frm.buttonAniadir.Enabled = False
                m_frm.buttonActualizar.Enabled = False
                m_frm.butonActivar.Enabled = True
                m_frm.butonDesactivar.Enabled = True
                m_frm.buttonEliminar.Enabled = False
            Else
                'En mitad de una actualizaciÛn
                m_frm.buttonAniadir.Enabled = False
                m_frm.buttonEliminar.Enabled = True
                m_frm.buttonActualizar.Enabled = True
                'Visualizar incidencia en editor-visualizador
                If Not (CType(Me.m_oArrayTextosIncidencias.Item(m_frm.listViewIncidencias.SelectedIndices.Item(0)), String).Length >= 7 AndAlso CType(Me.m_oArrayTextosIncidencias.Item(m_frm.listViewIncidencias.SelectedIndices.Item(0)), String).Substring(0, 7) = "{\rtf1\") Then
                    m_frm.UCHtmlEditTextoIncidencia.Visible = True
                    m_frm.UCHtmlEditTextoIncidencia.BodyHTML = m_oArrayTextosIncidencias.Item(m_frm.listViewIncidencias.SelectedIndices.Item(0))
                    m_frm.RichTextVisualizador.Visible = False
                    Me.DesHabilitarHabilitarBotones(True)
                Else
                    m_frm.RichTextVisualizador.Visible = True
                    m_frm.UCHtmlEditTextoIncidencia.Visible = False
                    m_frm.RichTextVisualizador.Rtf = CType(m_oArrayTextosIncidencias.Item(m_frm.listViewIncidencias.SelectedIndices.Item(0)), String)
                    Me.DesHabilitarHabilitarBotones(False)
                End If
            End If

            ' Applied last so that Tornera mode hides and disables the buttons enabled above.
            DesHabilitarBotonesParaTorneRa()

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Friend Sub buttonCancelar_Click()
        Try
            ' Reloading through Load discards unsaved rows, texts and deletions; the combo and
            ' editor are then cleared so no type stays chosen.
            FormIncidenciasDocumento_Load()
            m_frm.comboTreeIncidencia.SelectedIndex = -1
            m_frm.UCHtmlEditTextoIncidencia.BodyText = ""

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

#Region "BBDD"

    ''' <summary>
    ''' Asks for a date, prefilled with today's short date, in a dialog centred on the parent. A
    ''' valid date is returned as typed, an invalid one shows a message and returns an empty string,
    ''' and a cancelled dialog returns Nothing, which VB's = treats as equal to "", so callers
    ''' ignore both the same way.
    ''' </summary>
    Friend Function PedirFecha() As String
        Dim DialogoFecha As FormInputBox
        Dim fecha As String

        Try
            DialogoFecha = New FormInputBox
            DialogoFecha.ResourceKeyForQuestion = "TextFecha"
            DialogoFecha.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            DialogoFecha.ApplyStyle(Constantes.oEstilo)
            DialogoFecha.ChangeLanguage(ResourcesPool.Manager)
            DialogoFecha.Respuesta = Now.ToShortDateString.ToString

            If DialogoFecha.ShowDialog = DialogResult.OK Then
                fecha = DialogoFecha.Respuesta
                If IsDate(fecha) Then
                    fecha = fecha.ToString
                Else
                    Gui.Forms.WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDebeSerFecha"))
                    fecha = ""
                End If
            End If
            Return fecha

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            ' The dialog is disposed in Finally so it is released even when showing or reading it
            ' throws.
            If Not DialogoFecha Is Nothing Then DialogoFecha.Dispose()
            DialogoFecha = Nothing
        End Try
    End Function

    Friend Sub buttonAceptar_Click()
        Dim i As Integer
        Dim dRows As DataRow()
        Dim dtbInfoPantalla As DataTable
        Dim documento As ComponentesDeServidor.RegistroDocumental.Documento
        Dim item As ListViewItem
        Dim iId_Incidencia As Integer
        Dim bRetener As Boolean, bEliminarRetencion As Boolean

        Try
            ' Sends every list row to the server, applies the recorded deletions, then reloads the
            ' incidents and recomputes the document's retention states from the active ones. One
            ' Documento instance serves all calls up to the reload.
            documento = New ComponentesDeServidor.RegistroDocumental.Documento
            bRetener = False
            bEliminarRetencion = False

            For i = 0 To m_frm.listViewIncidencias.Items.Count - 1
                item = Me.m_frm.listViewIncidencias.Items(i)
                iId_Incidencia = CInt(item.SubItems(1).Text)
                ' A row whose Text is "0" is inserted and gets the returned id written back into
                ' Text, so saving again updates it instead of inserting a second copy; any other
                ' Text is the saved id and the row is updated with its type and array text.
                If item.Text = "0" Then
                    'INSERTAR INCIDENCIA DOCUMENTO
                    item.Text = CStr(documento.InsertarIncidenciaDocumento(m_iIdExpediente, m_iIdDocumento, _
                    CInt(item.SubItems(1).Text), CStr(Me.m_oArrayTextosIncidencias.Item(i)), EstadoDeUsuario.UsuarioConectado))
                    Me.bControlCambios = True
                Else
                    'ACTUALIZAR INCIDENCIA DOCUMENTO
                    documento.ActualizarIncidenciaDocumento(m_iIdExpediente, m_iIdDocumento, _
                        CInt(item.Text), CInt(item.SubItems(1).Text), CStr(Me.m_oArrayTextosIncidencias.Item(i)), EstadoDeUsuario.UsuarioConectado)
                    Me.bControlCambios = True
                End If
            Next

            'ELIMINAR INCIDENCIAS
            For i = 0 To Me.m_oArrayIncidenciasBorradas.Count - 1
                ' Deletions run after inserts and updates, using the ids recorded by
                ' buttonEliminar_Click.
                documento.BorrarIncidenciaDocumento(m_iIdExpediente, m_iIdDocumento, CInt(Me.m_oArrayIncidenciasBorradas.Item(i)))
            Next

            'Despu√©s de haber hecho las inserciones, borrados y actualizaciones
            'Actualiza el control y actualizar datos Formulario
            If Me.bControlCambios Then
                ' The reload runs only when bControlCambios is True; with an empty list the loop
                ' does not set it, so it keeps its earlier value.
                documento = New ComponentesDeServidor.RegistroDocumental.Documento
                dtbInfoPantalla = New DataTable
                dSetIncidencias = documento.DameIncidenciasDocumento(m_iIdExpediente, m_iIdDocumento, _
                CInt(ResourcesPool.ActualLanguage))
                dtbInfoPantalla = dSetIncidencias.Tables("Incidencias").Copy
                Generic.ServiceComponents.Utilities.DeleteColumnsFromTable(dtbInfoPantalla, _
                New String() {"num_incidencia", "id_incidencia", "Tipo_Incidencia", "texto", "fecha_alta", "fecha_baja"})

                'LLAMAR AL STORED PROCEDURE PARA INSERTAR O ELIMINAR EL VISADO
                dRows = dSetIncidencias.Tables("Incidencias").Select("fecha_Baja is null ")
                For i = 0 To dRows.GetLength(0) - 1
                    If dRows(i).Item("retencion") = 1 Then
                        If dRows(i).Item("AmbitoAdministrativo") = 1 Then
                            bRetener = True
                        Else
                            bEliminarRetencion = True
                        End If
                    End If
                Next
                ' The administrative pending state is inserted when any active retaining incident
                ' is administrative and removed otherwise, so each save brings it in line with the
                ' current incidents.
                If bRetener Then
                    documento.InsertarEstadoDocumento(m_iIdDocumento, m_iIdExpediente, ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.PendienteModificacionAdministrativa, New Object() {EstadoDeUsuario.UsuarioConectado})
                Else
                    documento.BorraEstadoDocumento(m_iIdDocumento, m_iIdExpediente, ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.PendienteModificacionAdministrativa, New Object() {EstadoDeUsuario.UsuarioConectado})
                End If

                ' A retaining non-administrative incident leads to the retention dialog; otherwise
                ' MarcarDocumentoApto runs, which does nothing unless the document is currently
                ' retained.
                If bEliminarRetencion Then
                    MarcarDocumentoRetenido()
                Else
                    MarcarDocumentoApto()
                End If

                AnchoColumnasListView()
            End If

            ' The confirmation appears whether or not the reload ran.
            WinMsgForm.ShowMsg(ResourcesPool.GetString(KEY_INCIDENCIAS_GUARDADAS_OK))

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Repeatedly cuts out the first span from "&lt;" to the next "&gt;" inclusive and stops when
    ''' no "&lt;" is left or one has no closing "&gt;". Example: "a&lt;b&gt;c&lt;/b&gt;d" gives
    ''' "acd"; "x&lt;y" is returned unchanged.
    ''' </summary>
    Private Function QuitarTagsHTML(ByVal sTexto As String) As String
        Dim orig As Integer
        Dim fin As Integer
        Dim s1 As String
        Dim s2 As String

        Try
            QuitarTagsHTML = sTexto
            While Not QuitarTagsHTML.IndexOf("<") = -1
                orig = QuitarTagsHTML.IndexOf("<")
                fin = QuitarTagsHTML.IndexOf(">", orig)
                If fin = -1 Then Exit While
                s1 = QuitarTagsHTML.Substring(0, orig)
                s2 = QuitarTagsHTML.Substring(fin + 1)
                QuitarTagsHTML = s1 + s2
            End While

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Builds the SQL for the type tree: each type valid at the current moment, with its group name
    ''' left-joined so ungrouped types keep a null group, and its own name joined in the current
    ''' language, ordered by that name. Numbers and dates enter through the DBCache database's
    ''' QueryLiteral helpers rather than being formatted here.
    ''' </summary>
    Private Function GeneraConsultaIncidencias() As String
        Dim sSQL As New System.Text.StringBuilder
        Dim dFecha As Date

        Try
            dFecha = Now

            sSQL.Append("SELECT T1.Id_Grupo, ")
            sSQL.Append("T1.Id_Incidencia, ")
            sSQL.Append("Tipos_Incidencias_Idiomas.Nombre AS Nombre_Incidencia, ")
            sSQL.Append("T1.AmbitoAdministrativo, ")
            sSQL.Append("T1.Retencion, ")
            sSQL.Append("T1.Id_Texto, ")
            sSQL.Append("T1.Nombre As Nombre_Grupo ")
            sSQL.Append("FROM ")
            sSQL.Append("((SELECT ")
            sSQL.Append("Tipos_Incidencias.Id_Grupo, ")
            sSQL.Append("Tipos_Incidencias.Id_Incidencia, ")
            sSQL.Append("Tipos_Incidencias.AmbitoAdministrativo, ")
            sSQL.Append("Tipos_Incidencias.Retencion, ")
            sSQL.Append("Tipos_Incidencias.Id_Texto, ")
            sSQL.Append("Incidencias_Grupos.Nombre ")
            sSQL.Append("FROM TIPOS_Incidencias ")
            'Todos los grupos
            sSQL.Append("LEFT JOIN ")
            sSQL.Append("(SELECT ")
            sSQL.Append("TIPOS_Incidencias_Grupos_Idiomas.Nombre, ")
            sSQL.Append("TIPOS_Incidencias_Grupos.Id_Grupo ")

            sSQL.Append("FROM ")
            sSQL.Append("TIPOS_Incidencias_Grupos ")
            sSQL.Append("INNER JOIN ")
            sSQL.Append("TIPOS_Incidencias_Grupos_Idiomas ")
            sSQL.Append("ON TIPOS_Incidencias_Grupos.Id_Grupo = TIPOS_Incidencias_Grupos_Idiomas.Id_Grupo ")

            sSQL.Append("WHERE ")
            ' Group names are limited to the current language or a null language, and groups to
            ' those whose start and end dates enclose the current moment, with null bounds
            ' counting as open.
            sSQL.Append("(TIPOS_Incidencias_Grupos_Idiomas.Id_Idioma = " & Database.Item("DBCache").QueryLiteral.FromNumber(CInt(ResourcesPool.ActualLanguage)) & " OR ")
            sSQL.Append("TIPOS_Incidencias_Grupos_Idiomas.Id_Idioma IS NULL) AND (TIPOS_Incidencias_Grupos.Fecha_Inicial IS NULL OR ")
            sSQL.Append("TIPOS_Incidencias_Grupos.Fecha_Inicial <= " & Database.Item("DBCache").QueryLiteral.FromDateTime(dFecha) & ") AND ")
            sSQL.Append("(TIPOS_Incidencias_Grupos.Fecha_Final IS NULL OR ")
            sSQL.Append("TIPOS_Incidencias_Grupos.Fecha_Final >= " & Database.Item("DBCache").QueryLiteral.FromDateTime(dFecha) & " ")
            sSQL.Append(")) Incidencias_Grupos ")
            sSQL.Append("ON TIPOS_Incidencias.Id_Grupo = Incidencias_Grupos.Id_Grupo ")

            sSQL.Append("WHERE ")
            ' Types use the same open-ended date window as groups; one dFecha is taken at the
            ' start so every bound compares against the same moment.
            sSQL.Append("(Tipos_Incidencias.Fecha_Inicial IS NULL OR ")
            sSQL.Append("Tipos_Incidencias.Fecha_Inicial <= " & Database.Item("DBCache").QueryLiteral.FromDateTime(dFecha) & " ")
            sSQL.Append(") AND (Tipos_Incidencias.Fecha_Final IS NULL OR ")
            sSQL.Append("Tipos_Incidencias.Fecha_Final >= " & Database.Item("DBCache").QueryLiteral.FromDateTime(dFecha) & " ")
            sSQL.Append(") ")
            sSQL.Append(") T1 ")
            'Join con todos los Idiomas.
            sSQL.Append("INNER JOIN TIPOS_Incidencias_Idiomas ON T1.Id_Incidencia = Tipos_Incidencias_Idiomas.Id_Incidencia) ")
            sSQL.Append("WHERE ")
            ' The inner join with this language filter drops any type that has no name in the
            ' current language.
            sSQL.Append("(Tipos_Incidencias_Idiomas.Id_Idioma = " & Database.Item("DBCache").QueryLiteral.FromNumber(CInt(ResourcesPool.ActualLanguage)) & ") ")
            sSQL.Append(" Order By Tipos_Incidencias_Idiomas.Nombre ")

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

        ' Reached only when building succeeded, since the Catch blocks always rethrow.
        Return sSQL.ToString
    End Function

    ''' <summary>
    ''' Consultation mode for users without delegation edit rights: saving, cancelling and every
    ''' edit button are disabled.
    ''' </summary>
    Private Sub ControlesModoConsultaDelegacion()
        Try
            m_frm.buttonAceptar.Enabled = False
            m_frm.buttonCancelar.Enabled = False
            m_frm.buttonEliminar.Enabled = False
            Me.DesHabilitarHabilitarBotones(False)

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Enables or disables the five edit buttons together; adding and updating share the same value
    ''' as activating and deleting.
    ''' </summary>
    Private Sub DesHabilitarHabilitarBotones(ByVal bValor As Boolean)
        Try
            m_frm.butonActivar.Enabled = bValor
            m_frm.butonDesactivar.Enabled = bValor
            m_frm.buttonAniadir.Enabled = bValor
            m_frm.buttonActualizar.Enabled = bValor
            m_frm.buttonEliminar.Enabled = bValor
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Private Sub DesHabilitarBotonesParaTorneRa()
        Try
            ' In Tornera mode the whole form switches to view mode while the type tree stays in
            ' edit display with editing set to None, the editors become read-only, and the edit
            ' buttons are both disabled and hidden; saving and cancelling are disabled as well.
            ' Outside Tornera mode nothing changes.
            If ComponentesDeServidor.Constantes.TORNERA Then
                m_frm.ChangeDisplayMode(DisplayModes.View)
                m_frm.comboTreeIncidencia.ChangeDisplayMode(DisplayModes.Edit)
                m_frm.comboTreeIncidencia.CurrentEditionMode = EditionModes.None

                m_frm.UCHtmlEditTextoIncidencia.Enabled = False
                m_frm.RichTextVisualizador.ReadOnly = True

                m_frm.butonActivar.Enabled = False
                m_frm.butonDesactivar.Enabled = False
                m_frm.buttonAniadir.Enabled = False
                m_frm.buttonActualizar.Enabled = False
                m_frm.buttonEliminar.Enabled = False

                m_frm.butonActivar.Visible = False
                m_frm.butonDesactivar.Visible = False
                m_frm.buttonAniadir.Visible = False
                m_frm.buttonActualizar.Visible = False
                m_frm.buttonEliminar.Visible = False

                m_frm.buttonAceptar.Enabled = False
                m_frm.buttonCancelar.Enabled = False
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Puts the retained state on the given document of this form's expediente; the document id is
    ''' a parameter so MarcarDocumentoRetenido can mark other pending documents too. A new Documento
    ''' is created on each call.
    ''' </summary>
    Private Sub InsertarEstadoDocumentoRetenido(ByVal iIdDocumento As Integer)
        Dim Documento As ComponentesDeServidor.RegistroDocumental.Documento

        Try
            Documento = New ComponentesDeServidor.RegistroDocumental.Documento
            Documento.InsertarEstadoDocumento(iIdDocumento, m_iIdExpediente, ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.RETENIDO, New Object() {EstadoDeUsuario.UsuarioConectado})
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            Documento = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Called by MarcarDocumentoApto for each chosen document, with the expediente from this form
    ''' and a new Documento on each call.
    ''' </summary>
    Private Sub BorrarEstadoDocumentoRetenido(ByVal iIdDocumento As Integer)
        Dim Documento As ComponentesDeServidor.RegistroDocumental.Documento

        Try
            Documento = New ComponentesDeServidor.RegistroDocumental.Documento
            Documento.InsertarEstadoDocumento(iIdDocumento, m_iIdExpediente, ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.Retenido, New Object() {EstadoDeUsuario.UsuarioConectado})
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            Documento = Nothing
        End Try
    End Sub

    Friend Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            ' Records the language from ResourcesPool.ActualLanguage when it changed or none was
            ' recorded yet.
            If m_iCurrentLanguage <> CInt(ResourcesPool.ActualLanguage) OrElse Not m_bLenguajeCargado Then
                m_iCurrentLanguage = CInt(ResourcesPool.ActualLanguage)
                m_bLenguajeCargado = True
            End If

            ' The document code is appended to the title text as it stands on each call.
            m_frm.Text &= " " & m_frm.CodigoDocumento

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Friend Sub AnchoColumnasListView()
        Try
            ' Applies the same widths as RellenarListViewTextosIncidencias after saving, but only
            ' when the list has at least the six columns it sets, so an unbound list does not
            ' throw.
            If Not m_frm.listViewIncidencias Is Nothing AndAlso m_frm.listViewIncidencias.Columns.Count >= 6 Then
                m_frm.listViewIncidencias.Columns(0).Width = 0
                m_frm.listViewIncidencias.Columns(1).Width = 0
                m_frm.listViewIncidencias.Columns(2).Width = 100
                m_frm.listViewIncidencias.Columns(3).Width = 100
                m_frm.listViewIncidencias.Columns(4).Width = 200
                m_frm.listViewIncidencias.Columns(5).Width = 0
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

End Class
