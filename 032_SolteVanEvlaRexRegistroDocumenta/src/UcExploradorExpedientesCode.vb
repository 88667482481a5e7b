' Drives the expedientes explorer form: it fills the form's icon ImageList and handles selection
' and double-click on its two trees, TreeView and TreeViewDocs. The constructor stores the form in
' m_frm and puts it in Expedientes mode, and every later method reads and changes the form through
' that reference. InicializarImageList must run before the index constants are used against
' ImageListIconos, because those constants are positions in the list it builds. Selecting a node
' clears the Foco marker from the previously focused node and passes the new selection to
' DescargaInfosiEsNecesario, while double-clicking dispatches on the selected node's TipoNodo
' attribute. Inner methods log errors and wrap them as LogSavedException, and the event handlers
' turn them into the default error message.
Option Explicit On 

Imports Generic.Resources
Imports Gui.Forms
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.ComponentesDeServidor

Partial Public Class UcExploradorExpedientesCode

#Region "Constantes privadas"

''' <summary>
''' Positions of icons in m_frm.ImageListIconos. InicializarImageList adds images in array order, so
''' each value must equal the position of the matching name in both resource arrays; for example
''' PLANO_INDEX 13 points at "imgIconoPlano", entry 13 of each array. Inserting or removing an array
''' entry shifts every later position and breaks the constants after it.
''' </summary>
Private Const EXPEDIENTE_INDEX As Integer = 0
Private Const DOCUMENTO_INDEX As Integer = 1
Private Const DOCUMENTO_RETENIDO_INDEX As Integer = 2
Private Const DOCUMENTO_VISADO_INDEX As Integer = 3
Private Const DOCUMENTO_EDITABLE As Integer = 4
Private Const DOCUMENTO_NO_EDITABLE As Integer = 5
Private Const DOCUMENTO_RETENIDO_ENVIO_CERRADO As Integer = 6
Private Const DOCUMENTO_CORREGIDO_ENVIO_CERRADO_INDEX As Integer = 7
''' <summary>
''' Declared out of order but still aligned with the arrays: position 8 holds the
''' prepared-for-withdrawal icon and position 9 the withdrawn one.
''' </summary>
Private Const DOCUMENTO_RETIRADO_INDEX As Integer = 9
Private Const DOCUMENTO_PREPARADOPARARETIRAR_INDEX As Integer = 8
Private Const FICHERO_INDEX As Integer = 10
Private Const MEMORIA_INDEX As Integer = 11
Private Const OTRO_DOCUMENTO_INDEX As Integer = 12
Private Const PLANO_INDEX As Integer = 13
Private Const PRESUPUESTO_INDEX As Integer = 14
Private Const CARPETA_TORTAFEN As Integer = 15
Private Const FICHERO_VERIFICADO_KO_INDEX As Integer = 16
Private Const FICHERO_VERIFICADO_OK_INDEX As Integer = 17
Private Const FICHERO_FIRMADO As Integer = 18
Private Const FICHERO_FIRMADO_POR_TODOS As Integer = 19
Private Const DATOS_ECONOMICOS_INDEX As Integer = 20
Private Const DATOS_TECNICOS_INDEX As Integer = 21
Private Const DATOS_TECNICOS_INDEX_CONFIRMADOS As Integer = 22
Private Const INCIDENCIAS_INDEX As Integer = 23
Private Const ESTRUCTURA_INDEX As Integer = 24
Private Const DOCUMENTO_CORREGIDO_INDEX As Integer = 25
Private Const CARPETA_INDEX As Integer = 26
Private Const CARPETA_CACHEADA_INDEX As Integer = 27
Private Const MAIL_INDEX As Integer = 28
Private Const CARTA_INDEX As Integer = 29
''' <summary>
''' Position 31 holds "imgdatoseconomicosconfirmados" in the revision list and "imgPequeConfirmado"
''' in the standard list.
''' </summary>
Private Const DATOS_ECONOMICOS_INDEX_CONFIRMADOS As Integer = 31


Private Const SEPARADOR_FIRMAS As String = ","
Private Const SEPARADOR_CERTIFICADOS As String = ","
Private Const SEPARADOR_CERTIFICADO_Y_FIRMA As String = "$"
Private Const KEY_DIRECTORIO_BASE_REMOTO As String = "RemoteDocStructPath"
''' <summary>
''' Value of a delivery node's Entrega attribute that marks a retained delivery; both double-click
''' dispatchers skip the compendium for nodes carrying it.
''' </summary>
Private Const ENTREGA_DOCUMENTO_RETENIDO As String = "ENTREGA"

#End Region

#Region "Variables privadas"

Private m_dSetVisadores As DataSet
Private m_dSetTipos As DataSet
Private m_oCache As CacheBDCliente
Private m_bVerTodosCampos As Boolean
Private m_oColorLabelsMenu As Color

#End Region

#Region "variables públicas"

Public Event FormShow As FormShowEventHandler
''' <summary>
''' Set once by the constructor; all tree, cursor, text box and image list access in this class goes
''' through it.
''' </summary>
Friend m_frm As UcExploradorExpedientes

#End Region

#Region "primera vez"

Friend Const ID_EXPEDIENTEDOCUMENTO_NUEVO As Integer = -1
''' <summary>
''' Read from the ActivarTraza application setting in the constructor; when True,
''' InicializarImageList loads the longer revision icon list instead of the standard one.
''' </summary>
Private m_bActivartraza As Boolean    ' Modo revision activado
Private m_FontBold As Font = New Font("Tahoma", 8.0F, FontStyle.Bold)
Private m_bMostrarTitulo As Boolean
Private m_bMostrarPromotor As Boolean
Private m_bMostrarMunicipio As Boolean
''' <summary>
''' Icon resource names for revision mode. Its first 36 entries follow the same index layout as the
''' standard list, so the index constants work in either mode. The names after them are added as
''' well, but no index constant points past 31, so they can only be reached by their key.
''' </summary>
Private oArrayRecursosImagenesTraza As String() = New String() {"imgIconoExpedienteParaExplorador", _
                                                           "imgIconoDocumentoNuevo", _
                                                           "imgIconoDocumentoRetenidoEnvioAbiertoBmp", _
                                                            "imgIconoDocumentoVisadoBmp", _
                                                            "imgIconoDocumentoEditable", _
                                                            "imgIconoDocumentoNoEditable", _
                                                            "imgIconoDocumentoRetenidoEnvioCerradoBmp", _
                                                            "imgIconoDocumentoCorregidoEnvioCerradoBmp", _
                                                            "imgIconoDocumentoPreparadoParaRetirarBmp", _
                                                            "imgIconoDocumentoRetiradoBmp", _
                                                            "imgIconoFichero", _
                                                            "imgIconoMemoria", _
                                                            "imgIconoOtroDocumento", _
                                                            "imgIconoPlano", _
                                                            "imgIconoPresupuesto", _
                                                            "Buzon_Tortafen", _
                                                            "imgIconoFicheroVerificadoKO", _
                                                            "imgIconoFicheroVerificadoOK", _
                                                            "imgIconoFicheroFirmado", _
                                                            "imgIconoFicheroFirmadoPorTodos", _
                                                            "imgDatosEconomicos", _
                                                            "imgDatosTecnicos", _
                                                            "imgDatosTecnicosConfirmados", _
                                                            "imgIncidencias", _
                                                            "imgEstructura", _
                                                            "imgIconoDocumentoCorregidoEnvioCerradoBmp", _
                                                            "imgIconoCarpeta", _
                                                            "imgiconopdf_16", _
                                                            "imgIconoMail", _
                                                            "imgIconoCarta", _
                                                            "imgIconoExpedienteNuevo", _
                                                            "imgdatoseconomicosconfirmados", _
                                                            "imgEstructuraExp", _
                                                            "imgIconoIncidenciaNoMarcadaNoRetiene", _
                                                            "imgIconoIncidenciaNoMarcadaNoRetiene", _
                                                            "imgIconoIncidenciaNoMarcadaNoRetiene", _
                                                            "cons_css_anexos", _
                                                            "cons_css_buzon_tortafen", _
                                                            "cons_css_general_css", _
                                                            "cons_dcom_anexos", _
                                                            "cons_dcom_anexos_memoria", _
                                                            "cons_dcom_buzon_tortafen", _
                                                            "cons_deje_anexos", _
                                                            "cons_deje_buzon_tortafen", _
                                                            "cons_deje_general_dir_eje", _
                                                            "cons_dobr_anexos", _
                                                            "cons_dobr_buzon_tortafen", _
                                                            "cons_dobr_general_dir_obra", _
                                                            "cons_proy_anexos", _
                                                            "cons_proy_anexos_memoria", _
                                                            "cons_proy_buzon_tortafen", _
                                                            "cons_proy_mediciones_presupuestos", _
                                                            "cons_proy_memoria", _
                                                            "cons_proy_planos", _
                                                            "cons_proy_pliego_condiciones", _
                                                            "cons_proy_proyectos_parciales", _
                                                            "demo_css_anexos", _
                                                            "demo_css_buzon_tortafen", _
                                                            "demo_css_general_css", _
                                                            "demo_deje_anexos", _
                                                            "demo_deje_buzon_tortafen", _
                                                            "demo_deje_general_dir_eje", _
                                                            "demo_dobr_anexos", _
                                                            "demo_dobr_buzon_tortafen", _
                                                            "demo_dobr_general_dir_obra", _
                                                            "demo_proy_anexos", _
                                                            "demo_proy_anexos_memoria", _
                                                            "demo_proy_buzon_tortafen", _
                                                            "demo_proy_mediciones_presupuestos", _
                                                            "demo_proy_memoria", _
                                                            "demo_proy_planos", _
                                                            "demo_proy_pliego_condiciones", _
                                                            "lega_anexos", _
                                                            "lega_anexos_memoria", _
                                                            "lega_buzon_tortafen", _
                                                            "lega_mediciones_presupuestos", _
                                                            "lega_memoria", _
                                                            "lega_planos", _
                                                            "lega_pliego_condiciones", _
                                                            "lega_proyectos_parciales", _
                                                            "otro_anexos", _
                                                            "otro_buzon_tortafen", _
                                                            "otro_imgIconoOtroDocumento", _
                                                            "urba_anejos_memoria", _
                                                            "urba_anexos", _
                                                            "urba_buzon_tortafen", _
                                                            "urba_imgIconoOtroDocumento", _
                                                            "urba_mediciones_presupuestos",
                                                            "urba_memoria", _
                                                            "urba_planos", _
                                                            "urba_pliego_condiciones"}
''' <summary>
''' Icon names for normal mode. Repeated names keep positions aligned with the index constants:
''' "imgDatos" at 20 and 21 gives economic and technical data the same icon, and
''' "imgPequeConfirmado" at 22 and 31 does the same for both confirmed states.
''' </summary>
Private oArrayRecursosImagenes As String() = New String() {"imgIconoExpediente", _
                                                           "imgIconoDocumentoBmp", _
                                                           "imgIconoDocumentoRetenidoEnvioAbiertoBmp", _
                                                            "imgIconoDocumentoVisadoBmp", _
                                                            "imgIconoDocumentoEditable", _
                                                            "imgIconoDocumentoNoEditable", _
                                                            "imgIconoDocumentoRetenidoEnvioCerradoBmp", _
                                                            "imgIconoDocumentoCorregidoEnvioCerradoBmp", _
                                                            "imgIconoDocumentoPreparadoParaRetirarBmp", _
                                                            "imgIconoDocumentoRetiradoBmp", _
                                                            "imgIconoFichero", _
                                                            "imgIconoMemoria", _
                                                            "imgIconoOtroDocumento", _
                                                            "imgIconoPlano", _
                                                            "imgIconoPresupuesto", _
                                                            "imgIconoCarpetaTortafen", _
                                                            "imgIconoFicheroVerificadoKO", _
                                                            "imgIconoFicheroVerificadoOK", _
                                                            "imgIconoFicheroFirmado", _
                                                            "imgIconoFicheroFirmadoPorTodos", _
                                                            "imgDatos", _
                                                            "imgDatos", _
                                                            "imgPequeConfirmado", _
                                                            "imgIncidencias", _
                                                            "imgEstructura", _
                                                            "imgIconoDocumentoCorregidoEnvioCerradoBmp", _
                                                            "imgIconoCarpeta", _
                                                            "imgiconopdf_16", _
                                                            "imgIconoMail", _
                                                            "imgIconoCarta", _
                                                            "imgIconoExpedienteNuevo", _
                                                            "imgPequeConfirmado", _
                                                            "imgEstructura", _
                                                            "imgIconoIncidenciaNoMarcadaNoRetiene", _
                                                            "imgIconoIncidenciaNoMarcadaNoRetiene", _
                                                            "imgIconoIncidenciaNoMarcadaNoRetiene"}

''' <summary>
''' Constructor
''' </summary>
''' <param name="frm">Referencia al formulario</param>
Public Sub New(ByRef frm As UcExploradorExpedientes)

    ' Any failure here, including converting the ActivarTraza setting, is logged remotely and
    ' surfaced to the caller as LogSavedException.
    Try
        m_frm = frm
        ' The form starts in Expedientes mode whenever this class is built for it.
        m_frm.Modo = UcExploradorExpedientes.TiposModo.Expedientes
        ' AppSettings returns text, and VB converts it implicitly to Boolean here, so the setting
        ' must hold a value that converts, such as True or False.
        m_bActivartraza = System.Configuration.ConfigurationSettings.AppSettings.Get("ActivarTraza")

    Catch Ex As Generic.Log.LogSavedException

        ' Already logged, so it is rethrown unchanged; other exceptions are logged once and
        ' replaced by a new LogSavedException, so the handlers that catch it show a message
        ' without logging again.
        Throw Ex

    Catch Ex As Exception

        Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Ex)
        Throw New Generic.Log.LogSavedException
    End Try

End Sub

''' <summary>
''' Rebuilds the icon list from scratch; must run before any of the index constants above are used
''' against ImageListIconos.
''' </summary>
Friend Sub InicializarImageList()

    Dim oImage As Image

    Try

        With m_frm.ImageListIconos

            ' Clearing first makes positions start again at 0 if this runs more than once; without
            ' it new images would be appended after the old ones and every index constant would
            ' point at the wrong icon.
            .Images.Clear()
            ' The size comes from FICHERO_VERIFICADO_KO_INDEX, whose value 16 gives 16 by 16 pixel
            ' icons.
            .ImageSize = New Size(FICHERO_VERIFICADO_KO_INDEX, FICHERO_VERIFICADO_KO_INDEX)

            ' Three cases: revision mode loads every revision name, otherwise TORNERA chooses
            ' between the two loops below.
            If m_bActivartraza Then
                Dim lIndex As Integer
                Dim lIndexLast As Integer
                lIndexLast = oArrayRecursosImagenesTraza.Length - 1
                ' Each name is both the resource loaded and the image key, and the loop order
                ' fixes each image's index.
                For lIndex = 0 To lIndexLast
                    ' Crear nuevo icono con el resource
                    oImage = ResourcesPool.GetBitmap(CStr(oArrayRecursosImagenesTraza(lIndex)))
                    ' Adicionarlo al imagelist
                    .Images.Add(CStr(oArrayRecursosImagenesTraza(lIndex)), oImage)
                Next
            Else

                ' With TORNERA on, the loop count comes from the standard list (36 names) while
                ' bitmaps and keys come from the revision list, so only the first 36 revision
                ' names, the part aligned with the index constants, are loaded.
                If ComponentesDeServidor.Constantes.TORNERA Then
                    Dim lIndex As Integer
                    Dim lIndexLast As Integer

                    lIndexLast = oArrayRecursosImagenes.Length - 1

                    For lIndex = 0 To lIndexLast

                        ' Crear nuevo icono con el resource
                        oImage = ResourcesPool.GetBitmap(CStr(oArrayRecursosImagenesTraza(lIndex)))

                        ' Adicionarlo al imagelist
                        .Images.Add(CStr(oArrayRecursosImagenesTraza(lIndex)), oImage)

                    Next
                Else
                    Dim lIndex As Integer
                    Dim lIndexLast As Integer
                    lIndexLast = oArrayRecursosImagenes.Length - 1
                    ' Standard mode: image index N ends up holding the bitmap named
                    ' oArrayRecursosImagenes(N).
                    For lIndex = 0 To lIndexLast
                        ' Crear nuevo icono con el resource
                        oImage = ResourcesPool.GetBitmap(CStr(oArrayRecursosImagenes(lIndex)))
                        ' Adicionarlo al imagelist
                        .Images.Add(CStr(oArrayRecursosImagenes(lIndex)), oImage)
                    Next

                End If

            End If

        End With

    Catch Ex As Generic.Log.LogSavedException

        Throw Ex

    Catch Ex As Exception

        Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Ex)
        Throw New Generic.Log.LogSavedException
    End Try

End Sub

#End Region

#Region "TreeView"

''' <summary>
''' Descargar la información del nodo seleccionado
''' </summary>
Friend Sub treeView_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs)

    Dim oNodoFoco As TreeNode
    Dim lIndiceNodo As Integer
    Dim strCodigoExpediente As String

    Try

        ' The wait cursor and BeginUpdate cover the whole selection change; the Finally block
        ' restores the cursor and ends the update even when an error is shown.
        m_frm.Cursor = Cursors.WaitCursor
        m_frm.TreeView.BeginUpdate()

        'Pierde el foco
        For lIndiceNodo = 0 To m_frm.TreeView.Nodes.Count - 1
            ' Each root's subtree is searched for the node still marked Foco = True. The first
            ' match that differs from the new selection by text or IdExpediente loses its
            ' highlight and marker, and the search stops; a match that is the newly selected node
            ' itself is left alone and the next root is searched.
            oNodoFoco = BuscarNodoPorAtributo(m_frm.TreeView.Nodes(lIndiceNodo), UcExploradorExpedientes.TipoAtributos.Foco, True)
            If Not oNodoFoco Is Nothing Then

                'Comprobamos que sea un expediente distinto seleccionado
                If oNodoFoco.Text <> e.Node.Text Or ObtenerValorAtributoEnNodo(oNodoFoco, UcExploradorExpedientes.TipoAtributos.IdExpediente) <> ObtenerValorAtributoEnNodo(e.Node, UcExploradorExpedientes.TipoAtributos.IdExpediente) Then
                    ' Restoring the tree's own back color removes the highlight, and setting Foco
                    ' back to False keeps the next search from finding this node again.
                    oNodoFoco.BackColor = m_frm.TreeView.BackColor
                    AsignarAtributoANodo(oNodoFoco, "foco", UcExploradorExpedientes.TipoAtributos.Foco, False, GetType(Boolean), False)
                    Exit For
                End If
            End If
        Next


        ' Runs only after the old focus is cleared, and receives the tree's SelectedNode rather
        ' than e.Node.
        Me.DescargaInfosiEsNecesario(m_frm.TreeView.SelectedNode)
        m_frm.TreeView.EndUpdate()

        'Seleccionado codigo del explorador en el TextBox
        strCodigoExpediente = CStr(ObtenerValorAtributoEnNodo(m_frm.TreeView.SelectedNode, UcExploradorExpedientes.TipoAtributos.ExpedienteCodigo))
        ' VB string comparison treats Nothing as an empty string, so a node with no code attribute
        ' leaves the text box unchanged, as does a node whose code equals the TextNuevoExpediente
        ' resource text.
        If strCodigoExpediente <> "" And strCodigoExpediente <> ResourcesPool.GetString("TextNuevoExpediente") Then
            m_frm.WinTextBoxCodExp.Text = strCodigoExpediente
        End If

    Catch Ex As Generic.Log.LogSavedException

        ' The handlers are the outer boundary: a LogSavedException is already logged, so only the
        ' default error message is shown, while any other exception is logged remotely first.
        ' Nothing is rethrown to the tree control.
        WinMsgForm.ShowError(ResourcesPool.DefaultError)

    Catch Ex As Exception

        Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Ex)
        WinMsgForm.ShowError(ResourcesPool.DefaultError)

    Finally
        m_frm.TreeView.EndUpdate()
        m_frm.Cursor = Cursors.Default
    End Try

End Sub

''' <summary>
''' Descargar la información del nodo seleccionado
''' </summary>
Friend Sub treeViewDocs_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs)

    Dim oNodoFoco As TreeNode
    Dim lIndiceNodo As Integer

    Try

        ' Same flow as the main tree, but without BeginUpdate/EndUpdate and without copying a code
        ' into the text box.
        m_frm.Cursor = Cursors.WaitCursor

        'Pierde el foco
        For lIndiceNodo = 0 To m_frm.TreeViewDocs.Nodes.Count - 1
            ' Unlike the main tree, the loop stops at the first focused node found whether or not
            ' it is cleared, so a focused node that matches the new selection ends the search and
            ' other roots are not checked.
            oNodoFoco = BuscarNodoPorAtributo(m_frm.TreeViewDocs.Nodes(lIndiceNodo), UcExploradorExpedientes.TipoAtributos.Foco, True)
            If Not oNodoFoco Is Nothing Then
                If oNodoFoco.Text <> e.Node.Text Or ObtenerValorAtributoEnNodo(oNodoFoco, UcExploradorExpedientes.TipoAtributos.IdExpediente) <> ObtenerValorAtributoEnNodo(e.Node, UcExploradorExpedientes.TipoAtributos.IdExpediente) Then
                    oNodoFoco.BackColor = m_frm.TreeViewDocs.BackColor
                    AsignarAtributoANodo(oNodoFoco, "foco", UcExploradorExpedientes.TipoAtributos.Foco, False, GetType(Boolean), False)
                End If

                Exit For
            End If
        Next

        ' Passes TreeViewDocs.SelectedNode, not e.Node.
        Me.DescargaInfosiEsNecesario(m_frm.TreeViewDocs.SelectedNode)

    Catch Ex As Generic.Log.LogSavedException

        WinMsgForm.ShowError(ResourcesPool.DefaultError)

    Catch Ex As Exception

        Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Ex)
        WinMsgForm.ShowError(ResourcesPool.DefaultError)

    Finally
        m_frm.Cursor = Cursors.Default
    End Try
End Sub

''' <summary>
''' Lanza formularios
''' </summary>
Friend Sub treeView_DoubleClick(ByVal sender As Object, ByVal e As EventArgs)

    Try
        ' Errors from the dispatcher arrive as LogSavedException and are shown here as the default
        ' error message.
        TreeWiewIrA_Click()
    Catch Ex As Generic.Log.LogSavedException

        WinMsgForm.ShowError(ResourcesPool.DefaultError)

    Catch Ex As Exception

        Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Ex)
        WinMsgForm.ShowError(ResourcesPool.DefaultError)

    End Try
End Sub

''' <summary>
''' Lanza formularios
''' </summary>
Friend Sub treeViewDocs_DoubleClick(ByVal sender As Object, ByVal e As EventArgs)

    Try
        TreeWiewDocsIrA_Click()
    Catch Ex As Generic.Log.LogSavedException

        WinMsgForm.ShowError(ResourcesPool.DefaultError)

    Catch Ex As Exception

        Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Ex)
        WinMsgForm.ShowError(ResourcesPool.DefaultError)

    End Try
End Sub

''' <summary>
''' Desencadena la acción de un doble click sobre el treeview principal
''' </summary>
Private Sub TreeWiewIrA_Click()

    Try

        ' Archivo nodes open a file in every build. Delivery nodes and documentation-file
        ' nodes open only when TORNERA is off. Any other node type does nothing on
        ' double-click.
        If ObtenerValorAtributoEnNodo(m_frm.TreeView.SelectedNode, UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.Archivo Then

            TreeWiewIrAFichero_Click()

        ElseIf Not ComponentesDeServidor.Constantes.TORNERA AndAlso ObtenerValorAtributoEnNodo(m_frm.TreeView.SelectedNode, UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.Entrega AndAlso
            CStr(ObtenerValorAtributoEnNodo(m_frm.TreeView.SelectedNode, UcExploradorExpedientes.TipoAtributos.Entrega)) <> ENTREGA_DOCUMENTO_RETENIDO Then

            ' Reached only for delivery nodes whose Entrega attribute is not "ENTREGA"; a retained
            ' delivery falls through and nothing opens.
            TreeViewIraCompendio_Click()

        ElseIf Not ComponentesDeServidor.Constantes.TORNERA AndAlso ObtenerValorAtributoEnNodo(m_frm.TreeView.SelectedNode, UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.ArchivoDocumentacion Then

            TreeWiewIrAFicheroDocumentacion_Click()

        End If

    Catch Ex As Generic.Log.LogSavedException

        ' Same wrapping as elsewhere: logged errors pass through, others are logged and wrapped,
        ' and the double-click handler shows the message.
        Throw Ex
    Catch Ex As Exception

        Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Ex)
        Throw New Generic.Log.LogSavedException
    End Try

End Sub

''' <summary>
''' Desencadena la acción de un doble click sobre el del treeview de entrega
''' </summary>
Private Sub TreeWiewDocsIrA_Click()

    Try

        ' Same dispatch as the main tree, but it reads TreeViewDocs.SelectedNode and has no
        ' ArchivoDocumentacion case, so documentation-file nodes in this tree do nothing on
        ' double-click.
        If ObtenerValorAtributoEnNodo(m_frm.TreeViewDocs.SelectedNode, UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.Archivo Then

            ' Shared with the main tree and given no node, so which tree's selection it reads is
            ' decided inside TreeWiewIrAFichero_Click.
            TreeWiewIrAFichero_Click()

        ElseIf Not ComponentesDeServidor.Constantes.TORNERA AndAlso ObtenerValorAtributoEnNodo(m_frm.TreeViewDocs.SelectedNode, UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.Entrega AndAlso
            CStr(ObtenerValorAtributoEnNodo(m_frm.TreeViewDocs.SelectedNode, UcExploradorExpedientes.TipoAtributos.Entrega)) <> ENTREGA_DOCUMENTO_RETENIDO Then

            ' Retained deliveries (Entrega = "ENTREGA"), and every delivery when TORNERA is on,
            ' fall through without action.
            TreeViewIraCompendio_Click()

        End If
    Catch Ex As Generic.Log.LogSavedException

        Throw Ex
    Catch Ex As Exception

        Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Ex)
        Throw New Generic.Log.LogSavedException
    End Try
End Sub
#End Region

End Class 'UcExploradorExpedientesCode
