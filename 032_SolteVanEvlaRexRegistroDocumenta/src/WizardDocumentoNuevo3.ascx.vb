' Runs the last step of the new-document wizard. SetUserChoice reads the earlier steps' choices
' from the shared Hashtable, works out the document type and structure ids, builds the folder tree
' and the type's description text, and sets which copy checkboxes are shown. GetUserChoice later
' writes the resolved type, structure ids, branch type and copy flags back into that Hashtable, so
' SetUserChoice must run first: every lookup filters the m_dSetTipos it stores. Tree nodes carry a
' Hashtable of AtributoEstructuraDocumental in their Tag, which AsignarAtributoANodo keeps up,
' pushing inheritable attributes down to children. Each method logs other exceptions remotely and
' rethrows them as LogSavedException, which passes through untouched.
Imports Generic.ServiceComponents
Imports Generic.UtilityForms
Imports Generic.Resources
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Client
Imports Gui.Forms
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.RegistroDocumental

Partial Public Class WizardDocumentoNuevo3
    Implements IWizardable, IResourceKeys

#Region "Implementación interface IWizardable"


    ''' <summary>
    ''' Navigation events for the host wizard. Within this control only EnableFinish, EnablePrevious
    ''' and DisableNext are raised, all from SetUserChoice.
    ''' </summary>
    Public Event DisableNext() Implements IWizardable.DisableNext
    Public Event DisablePrevious() Implements IWizardable.DisablePrevious
    Public Event EnableNext() Implements IWizardable.EnableNext
    Public Event EnablePrevious() Implements IWizardable.EnablePrevious
    Public Event DisableFinish() Implements IWizardable.DisableFinish
    Public Event EnableFinish() Implements IWizardable.EnableFinish
    Public Event GoToPanel(ByVal iIdPanel As Integer) Implements IWizardable.GoToPanel
    Public Event CancelWizard() Implements IWizardable.CancelWizard

    Public Event LaunchMDIAccion() Implements IWizardable.LaunchMDIAccion

#End Region

#Region "Declaraciones"
    ''' <summary>
    ''' Holds the file record data. Only the help click reads it, taking row 0 of its "Expediente"
    ''' table.
    ''' </summary>
    Private m_dSetDatos As DataSet
    ''' <summary>
    ''' Catalog of document types, groups and documentation. Every tree, name, icon, description and
    ''' branch lookup filters one of its tables.
    ''' </summary>
    Private m_dSetTipos As DataSet

    Friend WithEvents tviewCarpetas As Gui.Forms.WinTreeView
    ''' <summary>
    ''' The thematic group is used in the branch lookup of GetTipoRamaDocumentoSeleccionado and in
    ''' the help URL.
    ''' </summary>
    Private m_iIdGrupoTematico, m_iIdFase As Integer
    ''' <summary>
    ''' Is -1 when the Hashtable gave no title type or gave 0, which sends SetUserChoice down its
    ''' technical-type path.
    ''' </summary>
    Private m_iIdTipoDocumentoTituloSeleccionado As Integer
    ''' <summary>
    ''' The resolved type id that drives the tree, the description text, the branch lookup and the
    ''' value returned to the wizard.
    ''' </summary>
    Private m_iIdTipoDocumento As Integer
    ''' <summary>
    ''' Only reassigned when the Hashtable holds the key, so a later SetUserChoice without it keeps
    ''' the list from an earlier call.
    ''' </summary>
    Private m_iIdTipoDocumentoTecnicoSeleccionado As ArrayList
    ''' <summary>
    ''' Structure ids from Documento.GetIdsEstructurasAInsertar, handed to the wizard unchanged by
    ''' GetUserChoice.
    ''' </summary>
    Private m_oIdsEstructurasAInsertar As ArrayList
    Private m_bModificaDocumento As Boolean
    ''' <summary>
    ''' When nonzero, SetUserChoice hides and clears both copy checkboxes.
    ''' </summary>
    Private m_iIdTituloCambiar As Integer

    Private Const ID_TIPO_RAMA_PROYECTO As Integer = 1
    Private Const ID_TIPO_RAMA_DEMOLICION As Integer = 2

    Private Const ID_TIPO_GRUPO_TEMATICO_EDIFICACION As Integer = 1

    Private m_bEsPrimerDocumento As Boolean
#End Region

#Region "Constantes"
    ''' <summary>
    ''' Positions in ImageListIconos. They match oArrayRecursosImagenes because InicializarImageList
    ''' adds its keys in array order, so PLANO_INDEX 7 is "imgIconoPlano". CARPETA_TORTAFEN 13 is
    ''' "cons_css_buzon_tortafen", a key that also appears at position 15; IndexOfKey returns the
    ''' first match, 13.
    ''' </summary>
    Private Const CARPETA_INDEX As Integer = 0
    Private Const DOCUMENTO_EDITABLE As Integer = 1
    Private Const EXPEDIENTE_INDEX As Integer = 2
    Private Const MEMORIA_INDEX As Integer = 3
    Private Const MEMORIA_VERIFICADO_KO_INDEX As Integer = 4
    Private Const MEMORIA_VERIFICADO_OK_INDEX As Integer = 5
    Private Const OTRO_DOCUMENTO_INDEX As Integer = 6
    Private Const PLANO_INDEX As Integer = 7
    Private Const PLANO_VERIFICADO_KO_INDEX As Integer = 8
    Private Const PLANO_VERIFICADO_OK_INDEX As Integer = 9
    Private Const PRESUPUESTO_INDEX As Integer = 10
    Private Const PRESUPUESTO_VERIFICADO_KO_INDEX As Integer = 11
    Private Const PRESUPUESTO_VERIFICADO_OK_INDEX As Integer = 12
    Private Const CARPETA_TORTAFEN As Integer = 13
#End Region

#Region "Declaraciones de Recursos "
    ''' <summary>
    ''' The first thirteen keys are reached by the index constants above. The rest are found by name
    ''' when a Recurso_Imagen column value matches them. Reordering the array shifts every
    ''' constant-based icon.
    ''' </summary>
    Dim oArrayRecursosImagenes() As String = {"imgIconoCarpeta", "imgIconoDocumentoNuevo", "imgIconoExpediente", _
                                              "imgIconoMemoria", "imgIconoMemoriaVerificadoKO", "imgIconoMemoriaVerificadoOK", _
                                              "imgIconoOtroDocumento", "imgIconoPlano", "imgIconoPlanoVerificadoKO", _
                                              "imgIconoPlanoVerificadoOK", "imgIconoPresupuesto", "imgIconoPresupuestoVerificadoKO", _
                                              "imgIconoPresupuestoVerificadoOK", "cons_css_buzon_tortafen", "cons_css_anexos", _
                                              "cons_css_buzon_tortafen", "cons_css_general_css", "cons_dcom_anexos", _
                                              "cons_dcom_anexos_memoria", "cons_dcom_buzon_tortafen", "cons_deje_anexos", _
                                              "cons_deje_buzon_tortafen", "cons_deje_general_dir_eje", "cons_dobr_anexos", _
                                              "cons_dobr_buzon_tortafen", "cons_dobr_general_dir_obra", "cons_proy_anexos", _
                                              "cons_proy_anexos_memoria", "cons_proy_buzon_tortafen", "cons_proy_mediciones_presupuestos", _
                                              "cons_proy_memoria", "cons_proy_planos", "cons_proy_pliego_condiciones", _
                                              "cons_proy_proyectos_parciales", "demo_css_anexos", "demo_css_buzon_tortafen", _
                                              "demo_css_general_css", "demo_deje_anexos", "demo_deje_buzon_tortafen", _
                                              "demo_deje_general_dir_eje", "demo_dobr_anexos", "demo_dobr_buzon_tortafen", _
                                              "demo_dobr_general_dir_obra", "demo_proy_anexos", "demo_proy_anexos_memoria", _
                                              "demo_proy_buzon_tortafen", "demo_proy_mediciones_presupuestos", "demo_proy_memoria", _
                                              "demo_proy_planos", "demo_proy_pliego_condiciones", "lega_anexos", _
                                              "lega_anexos_memoria", "lega_buzon_tortafen", "lega_mediciones_presupuestos", _
                                              "lega_memoria", "lega_planos", "lega_pliego_condiciones", _
                                              "lega_proyectos_parciales", "otro_anexos", "otro_buzon_tortafen", _
                                              "otro_imgIconoOtroDocumento", "urba_anejos_memoria", "urba_anexos", _
                                              "urba_buzon_tortafen", "urba_imgIconoOtroDocumento", "urba_mediciones_presupuestos", _
                                              "urba_memoria", "urba_planos", "urba_pliego_condiciones"}
#End Region

    Public Sub New()
        MyBase.New()

        InitializeComponent()

        ' InitializeComponent must run first, because the user colour and the resource keys are
        ' applied to controls it creates.
        Me.BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorForm)
        SetResourceKeys()
    End Sub

    ''' <summary>
    ''' Only the form title is fetched as text here; the labels, tree, checkboxes and help icon
    ''' receive resource keys.
    ''' </summary>
    Public Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys

        MyBase.Text = ResourcesPool.GetString("TextFormWizardDocumentoNuevo")

        labelTituloDescripcionDocumento.ResourceKeyForText = "TextDescripcionDocumento"
        labelTituloDescripcionEstructura.ResourceKeyForText = "TextDescripcionEstructura"

        treeCarpetas.ResourceKeyForText = "TextVacio"

        lblAsterisco1.ResourceKeyForText = "TextVacio"

        chkClonarColegiados.ResourceKeyForText = "TextClonarColegiadosYEncargantes"
        chkSuperficies.ResourceKeyForText = "TextClonarSuperficiesUltimas"

        picIconoAyudaAsterisco1.ResourceKeyForImage = "imgHelp16"
        picIconoAyudaAsterisco1.Cursor = Cursors.Hand

    End Sub

    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        MyBase.ChangeLanguage(oMultiLanguage)
    End Sub

#Region "Implementación public methods IWizardable"
    ''' <summary>
    ''' Every public method repeats this error pattern. A LogSavedException was already logged and
    ''' is rethrown as is; any other exception is saved to the remote log once and replaced by a new
    ''' LogSavedException, so callers see one exception type.
    ''' </summary>
    Public Function ChangeVisibility(ByVal bVisible As Boolean) Implements IWizardable.ChangeVisibility
        Try
            If bVisible Then
                Show()
            Else
                Hide()
            End If
        Catch ogEx As LogSavedException
            Throw ogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    Public Function GetNextPanel(ByVal hChoices As Hashtable) As Integer Implements IWizardable.GetNextPanel
        Try

        Catch ogEx As LogSavedException
            Throw ogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns panel id 2, the same value GetUserChoice stores under DOCUMENTONUEVOPANELPREVIO.
    ''' </summary>
    Public Function GetPreviousPanel() As Integer Implements IWizardable.GetPreviousPanel
        Try
            'Se coge el UserControl anterior
            Return 2
        Catch ogEx As LogSavedException
            Throw ogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    Public Function GetName() As String Implements IWizardable.GetName
        Try

        Catch ogEx As LogSavedException
            Throw ogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function


    ''' <summary>
    ''' This step has nothing to check, so it always accepts its data.
    ''' </summary>
    Public Function ComprobarDatos() As Boolean Implements IWizardable.ComprobarDatos

        Try
            Return True
        Catch ogEx As LogSavedException
            Throw ogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Writes this step's results into the caller's Hashtable. Copy flags are stored as the
    ''' integers 1 or 0, and the structure list may be Nothing.
    ''' </summary>
    Public Function GetUserChoice(ByVal hChoices As Hashtable) Implements IWizardable.GetUserChoice
        Try

            hChoices.Item("DOCUMENTONUEVOPANELPREVIO") = 2

            hChoices.Item("DOCUMENTONUEVOTIPODOCUMENTOSELECCIONADO") = m_iIdTipoDocumento
            hChoices.Item("DOCUMENTONUEVOESTRUCTURASAINSERTAR") = m_oIdsEstructurasAInsertar
            ' Re-runs the branch lookup on each call, so its value follows the type resolved by
            ' the latest SetUserChoice; it is -1 when no row matches.
            hChoices.Item("DOCUMENTONUEVOTIPORAMA") = GetTipoRamaDocumentoSeleccionado()

            'Si esta checkeado se clonan los colegiados/encargantes
            If chkClonarColegiados.Checked = True Then
                hChoices.Item("DOCUMENTONUEVOCOPIARCOLEGIADOS") = 1
                hChoices.Item("DOCUMENTONUEVOCOPIARENCARGANTES") = 1
            Else
                hChoices.Item("DOCUMENTONUEVOCOPIARCOLEGIADOS") = 0
                hChoices.Item("DOCUMENTONUEVOCOPIARENCARGANTES") = 0
            End If

            'Si está chequeado, se clonan las últimas superficies    
            If chkSuperficies.Checked = True Then
                hChoices.Item("DOCUMENTONUEVOCOPIARULTIMASUPERFICIES") = 1
            Else
                hChoices.Item("DOCUMENTONUEVOCOPIARULTIMASUPERFICIES") = 0
            End If


        Catch ogEx As LogSavedException
            Throw ogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Takes in the previous steps' choices, resolves the document type, then fills the tree and
    ''' the texts. Later steps depend on the fields set first, so their order matters.
    ''' </summary>
    Public Function SetUserChoice(ByVal hChoices As Hashtable) Implements IWizardable.SetUserChoice
        Dim oDocumentoSet As Documento
        Try

            m_dSetDatos = CType(hChoices("DOCUMENTONUEVODATOS"), DataSet)
            m_dSetTipos = CType(hChoices("DOCUMENTONUEVOTIPOS"), DataSet)
            ' CInt of a missing key gives 0.
            m_iIdGrupoTematico = CInt(hChoices("DOCUMENTONUEVOTIPOGRUPOTEMATICO"))
            m_iIdFase = CInt(hChoices("DOCUMENTONUEVOTIPOFASE"))

            ' OrElse skips the late-bound comparison when the key is missing. Example: value 0 or
            ' missing gives -1; value 7 gives 7.
            If hChoices("DOCUMENTONUEVOTIPODOCUMENTOSELECCIONADO") Is Nothing OrElse hChoices("DOCUMENTONUEVOTIPODOCUMENTOSELECCIONADO") = 0 Then
                m_iIdTipoDocumentoTituloSeleccionado = -1
            Else
                m_iIdTipoDocumentoTituloSeleccionado = CInt(hChoices("DOCUMENTONUEVOTIPODOCUMENTOSELECCIONADO"))
            End If

            If Not hChoices("DOCUMENTONUEVOTIPOSDOCUMENTOSTECNICOSSELECCIONADOS") Is Nothing Then
                m_iIdTipoDocumentoTecnicoSeleccionado = CType(hChoices("DOCUMENTONUEVOTIPOSDOCUMENTOSTECNICOSSELECCIONADOS"), ArrayList)
            End If
            ' With no technical types, m_oIdsEstructurasAInsertar stays Nothing, and
            ' GetUserChoice passes that value on.
            m_oIdsEstructurasAInsertar = Nothing
            ' Structure ids are computed only for a non-empty technical list. The title id passed
            ' in may be -1.
            If Not m_iIdTipoDocumentoTecnicoSeleccionado Is Nothing AndAlso m_iIdTipoDocumentoTecnicoSeleccionado.Count > 0 Then
                oDocumentoSet = New Documento()
                m_oIdsEstructurasAInsertar = New ArrayList()
                m_oIdsEstructurasAInsertar = oDocumentoSet.GetIdsEstructurasAInsertar(m_dSetTipos, m_iIdTipoDocumentoTituloSeleccionado, m_iIdTipoDocumentoTecnicoSeleccionado)
            End If

            ' With no title type, a single technical type becomes the document type. Example: list
            ' {12} gives 12; {12, 15}, an empty list or no list reads
            ' DOCUMENTONUEVOTIPODOCUMENTOMODIFICAR instead, and a missing key there gives 0.
            If m_iIdTipoDocumentoTituloSeleccionado = -1 Then 'modificar documento cuyo título no es visado
                If Not m_iIdTipoDocumentoTecnicoSeleccionado Is Nothing AndAlso m_iIdTipoDocumentoTecnicoSeleccionado.Count = 1 Then
                    m_iIdTipoDocumento = CInt(m_iIdTipoDocumentoTecnicoSeleccionado.Item(0))
                Else
                    m_iIdTipoDocumento = CInt(hChoices("DOCUMENTONUEVOTIPODOCUMENTOMODIFICAR"))
                End If
            Else
                m_iIdTipoDocumento = m_iIdTipoDocumentoTituloSeleccionado
            End If

            ' The late-bound comparison is True only for 1; any other value, including a missing
            ' key, gives False.
            If hChoices("DOCUMENTONUEVOMODIFDOCVISADA") = 1 Then
                m_bModificaDocumento = True
            Else
                m_bModificaDocumento = False
            End If

            'Enable/Disable del finish
            RaiseEvent EnableFinish()
            'Enable/Disable del previous
            RaiseEvent EnablePrevious()
            RaiseEvent DisableNext()

            'Rellenar el árbol
            InicializarImageList()
            ' Read here and used only at the end of this method, where a nonzero value overrides
            ' the checkbox settings.
            m_iIdTituloCambiar = CInt(hChoices("DOCUMENTONUEVOIDTITULOACAMBIAR"))

            GenerarArbol()

            Dim filterExpression As String
            ' Each Select below filters the table again and takes row 0. When no title row
            ' matches, indexing (0) throws, and the error is logged and wrapped.
            filterExpression = "Tipos_Documentos_Titulos.Id_Tipo_Documento_Titulo = " & m_iIdTipoDocumento
            Dim sDefinicion As String = ""
            ' Builds up to three labelled parts; a field equal to "" is skipped. Example with all
            ' three: "- Def.: D", two line breaks, "- Ref. Legal: R", two line breaks, "- Art.:
            ' A". The article part gets no trailing breaks.
            If m_dSetTipos.Tables("Tipos_Documentos_Titulos").Select(filterExpression)(0)("definicion") <> "" Then
                sDefinicion = "- Def.: " & IntroducirRetornosCarro(m_dSetTipos.Tables("Tipos_Documentos_Titulos").Select(filterExpression)(0)("definicion"))
                sDefinicion = sDefinicion & ControlChars.NewLine & ControlChars.NewLine
            End If
            If m_dSetTipos.Tables("Tipos_Documentos_Titulos").Select(filterExpression)(0)("Referencia_Legal") <> "" Then
                sDefinicion = sDefinicion & "- Ref. Legal: " & IntroducirRetornosCarro(m_dSetTipos.Tables("Tipos_Documentos_Titulos").Select(filterExpression)(0)("Referencia_Legal"))
                sDefinicion = sDefinicion & ControlChars.NewLine & ControlChars.NewLine
            End If
            If m_dSetTipos.Tables("Tipos_Documentos_Titulos").Select(filterExpression)(0)("Articulo") <> "" Then
                sDefinicion = sDefinicion & "- Art.: " & IntroducirRetornosCarro(m_dSetTipos.Tables("Tipos_Documentos_Titulos").Select(filterExpression)(0)("Articulo"))
            End If
            txtDescripcionDocumento.Text = sDefinicion

            ' A first document has nothing to copy colleagues from, so that checkbox is cleared
            ' and hidden. Only that checkbox is changed in this branch.
            If Not hChoices("DOCUMENTONUEVOPRIMERDOCUMENTO") Is Nothing AndAlso hChoices("DOCUMENTONUEVOPRIMERDOCUMENTO") = 1 Then
                Me.chkClonarColegiados.Checked = False
                Me.chkClonarColegiados.Visible = False
                m_bEsPrimerDocumento = True
            Else
                Me.chkClonarColegiados.Checked = True
                Me.chkClonarColegiados.Visible = True
                m_bEsPrimerDocumento = False
                ' chkSuperficies is shown only for types whose Requiere_superficies is 1; its
                ' Checked state is kept as it was. Otherwise it is hidden and unchecked.
                If m_dSetTipos.Tables("Tipos_Documentos_Titulos").Select(filterExpression)(0)("Requiere_superficies") = 1 Then
                    Me.chkSuperficies.Visible = True
                Else
                    Me.chkSuperficies.Checked = False
                    Me.chkSuperficies.Visible = False
                End If

            End If

            ' Runs last, so a nonzero title to change overrides both branches above. Both boxes
            ' end up unchecked, and GetUserChoice writes 0 for all three copy flags.
            If Not m_iIdTituloCambiar = 0 Then
                Me.chkClonarColegiados.Checked = False
                Me.chkClonarColegiados.Visible = False
                Me.chkSuperficies.Checked = False
                Me.chkSuperficies.Visible = False
            End If

        Catch ogEx As LogSavedException
            Throw ogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not oDocumentoSet Is Nothing Then
                oDocumentoSet = Nothing
            End If
        End Try
    End Function

#End Region

    Private Sub UserControl1_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        Try

        Catch ogEx As LogSavedException
            Throw ogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Splits on line feeds and joins the pieces with ControlChars.NewLine (CR LF), the break a
    ''' multiline TextBox shows. Example: "a" LF "b" becomes "a" CR LF "b". A CR already before an
    ''' LF is kept, giving CR CR LF. An empty string gives one empty piece and returns "".
    ''' </summary>
    Private Function IntroducirRetornosCarro(ByVal sTexto As String) As String

        Dim sTextoSplited() As String
        Try

            sTextoSplited = sTexto.Split(ControlChars.Lf)
            Dim sTextoConRetornoCarro As String = ""
            Dim iLinea As Integer
            For iLinea = 0 To sTextoSplited.Length - 1
                sTextoConRetornoCarro = sTextoConRetornoCarro & sTextoSplited(iLinea)

                If iLinea < sTextoSplited.Length - 1 Then
                    sTextoConRetornoCarro = sTextoConRetornoCarro & ControlChars.NewLine
                End If
            Next
            Return sTextoConRetornoCarro
        Catch ogEx As LogSavedException
            Throw ogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Draws in treeCarpetas the folders of the chosen document type: the documentation of its current
    ''' documentary groups (Tipos_Documentos_Grupos_Documentales without Fecha_Final), in Orden, each
    ''' under its parent documentation, with its name and icon.
    ''' </summary>
    Private Sub GenerarArbol()
        ' Maps each documentation id to its node so that later rows can attach under it. A parent
        ' must appear before its child in the loop order, or the child is added at root level. A
        ' repeated id replaces the earlier entry.
        Dim oNodos As New Hashtable
        Dim tNode As TreeNode
        Dim iIdGrupo, iIdDocumentacion, iIdPadre As Integer
        Try
            treeCarpetas.Nodes.Clear()
            ' Assigned before any node is added, so the image indexes set by PonIconoSegunNodo
            ' resolve against this list.
            treeCarpetas.ImageList = ImageListIconos

            ' Outer loop: each group of the type that has no end date. Inner loop: that group's
            ' documentation, sorted by the Orden column.
            For Each dGrupo As DataRow In m_dSetTipos.Tables("Tipos_Documentos_Grupos_Documentales").Select("Fecha_Final IS NULL AND Id_Tipo_Documento = " & m_iIdTipoDocumento)
                iIdGrupo = CInt(dGrupo("Id_Grupo_Documental"))
                For Each dDoc As DataRow In m_dSetTipos.Tables("TIPOS_Grupos_documentales_Documentacion").Select("Id_Grupo_Documental = " & iIdGrupo, "Orden")
                    iIdDocumentacion = CInt(dDoc("Id_Documentacion"))
                    tNode = New TreeNode(DameNombreDocumentacion(iIdDocumentacion, iIdGrupo, CByte(ResourcesPool.ActualLanguage)))
                    ' The attributes are set before the node joins the tree, so it has no Parent
                    ' and inherits nothing. All three are marked non-inheritable, so none is
                    ' pushed to children.
                    AsignarAtributoANodo(tNode, "TipoNodo", TipoAtributos.TipoNodo, False, GetType(Integer), TipoNodo.Documento)
                    AsignarAtributoANodo(tNode, "IdDocumentacion", TipoAtributos.EstructuraIdDocumentacion, False, GetType(Integer), iIdDocumentacion)
                    AsignarAtributoANodo(tNode, "IdGrupoDocumental", TipoAtributos.EstructuraIdGrupoDocumental, False, GetType(Integer), iIdGrupo)
                    PonIconoSegunNodo(tNode)

                    iIdPadre = 0
                    ' A missing Id_Documentacion_Padre column or a DBNull value both leave
                    ' iIdPadre at 0, a root node.
                    If dDoc.Table.Columns.Contains("Id_Documentacion_Padre") AndAlso Not dDoc("Id_Documentacion_Padre") Is DBNull.Value Then
                        iIdPadre = CInt(dDoc("Id_Documentacion_Padre"))
                    End If
                    ' Example: a row with documentation 30 and parent 10 goes under node 10 when
                    ' 10 was added earlier; otherwise it goes under the tree root.
                    If iIdPadre <> 0 AndAlso oNodos.ContainsKey(iIdPadre) Then
                        CType(oNodos(iIdPadre), TreeNode).Nodes.Add(tNode)
                    Else
                        treeCarpetas.Nodes.Add(tNode)
                    End If
                    oNodos(iIdDocumentacion) = tNode
                Next
            Next
            ' Expanded so that the whole structure is visible without clicking.
            treeCarpetas.ExpandAll()
        Catch ogEx As LogSavedException
            Throw ogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Clears and reloads on every SetUserChoice, adding each bitmap under its key so that
    ''' IndexOfKey can find it by name.
    ''' </summary>
    Private Sub InicializarImageList()
        Try
            With Me.ImageListIconos
                .Images.Clear()
                .ImageSize = New Size(16, 16)
                For i As Integer = 0 To oArrayRecursosImagenes.Length - 1
                    Dim oImage As Image = ResourcesPool.GetBitmap(oArrayRecursosImagenes(i))
                    .Images.Add(oArrayRecursosImagenes(i), oImage)
                Next
            End With
        Catch ogEx As LogSavedException
            Throw ogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' First tries the icon named by the node's Recurso_Imagen column. If that is empty or not in
    ''' the list, it picks one of the fixed index constants based on the node type.
    ''' </summary>
    Private Sub PonIconoSegunNodo(ByRef tNode As TreeNode)
        Dim iIdImagen As Integer = -1
        Try
            Dim sCadenaRecurso As String
            Dim iIdTipoNodo As TipoNodo = CType(ObtenerValorAtributoEnNodo(tNode, TipoAtributos.TipoNodo), TipoNodo)

            ' The attribute values come back as Object and are converted to Integer; a missing
            ' attribute becomes 0. A group of 0 gives "".
            sCadenaRecurso = DameRecursoImagenDeDocumentacionCarpeta(ObtenerValorAtributoEnNodo(tNode, TipoAtributos.EstructuraIdDocumentacion), _
                                                                     ObtenerValorAtributoEnNodo(tNode, TipoAtributos.EstructuraIdGrupoDocumental))

            ' IndexOfKey returns -1 for an unknown key, which sends the node to the fallback
            ' below.
            If Not sCadenaRecurso = "" Then
                iIdImagen = ImageListIconos.Images.IndexOfKey(sCadenaRecurso)
                If Not iIdImagen = -1 Then
                    tNode.ImageIndex = iIdImagen
                End If
            End If

            If iIdImagen = -1 Then

                ' Fallback by node type. GenerarArbol only creates Documento nodes, so their
                ' fallback is CARPETA_INDEX 0. An unmatched node type leaves -1 as the index.
                Select Case iIdTipoNodo
                    Case TipoNodo.Carpeta
                        iIdImagen = EXPEDIENTE_INDEX
                    Case TipoNodo.Documento
                        iIdImagen = CARPETA_INDEX
                    Case TipoNodo.Tarea
                        Dim iVerificado As Integer
                        ' Three-state check: a missing Verificado attribute gives -1, False gives
                        ' 0 and True gives 1. Example: documentation 2 with Verificado False
                        ' selects PLANO_VERIFICADO_KO_INDEX, 8.
                        If Not ObtenerValorAtributoEnNodo(tNode, TipoAtributos.Verificado) Is Nothing Then
                            If CBool(ObtenerValorAtributoEnNodo(tNode, TipoAtributos.Verificado)) Then
                                iVerificado = 1
                            Else
                                iVerificado = 0
                            End If
                        Else
                            iVerificado = -1
                        End If

                        Dim iIdDocumentacion As Integer = CType(ObtenerValorAtributoEnNodo(tNode, TipoAtributos.EstructuraIdDocumentacion), Integer)
                        Select Case iIdDocumentacion
                            Case 1 'Memoria
                                Select Case iVerificado
                                    Case -1 'No verificado
                                        iIdImagen = MEMORIA_INDEX
                                    Case 0 'Verificado KO
                                        iIdImagen = MEMORIA_VERIFICADO_KO_INDEX
                                    Case 1 'Verificado OK
                                        iIdImagen = MEMORIA_VERIFICADO_OK_INDEX
                                End Select
                            Case 2 'Plano
                                Select Case iVerificado
                                    Case -1 'No verificado
                                        iIdImagen = PLANO_INDEX
                                    Case 0 'Verificado KO
                                        iIdImagen = PLANO_VERIFICADO_KO_INDEX
                                    Case 1 'Verificado OK
                                        iIdImagen = PLANO_VERIFICADO_OK_INDEX
                                End Select
                            Case 5 'Presupuesto
                                Select Case iVerificado
                                    Case -1 'No verificado
                                        iIdImagen = PRESUPUESTO_INDEX
                                    Case 0 'Verificado KO
                                        iIdImagen = PRESUPUESTO_VERIFICADO_KO_INDEX
                                    Case 1 'Verificado OK
                                        iIdImagen = PRESUPUESTO_VERIFICADO_OK_INDEX
                                End Select
                            ' -1 is the documentation id used for the TORTAFEN folder.
                            Case -1 'Carpeta TORTAFEN
                                iIdImagen = CARPETA_TORTAFEN
                            Case Else
                                iIdImagen = OTRO_DOCUMENTO_INDEX
                        End Select
                    Case TipoNodo.Subcarpeta
                        iIdImagen = DOCUMENTO_EDITABLE
                End Select

            End If

            ' Both indexes get the same value, so the icon does not change when the node is
            ' selected.
            tNode.ImageIndex = iIdImagen
            tNode.SelectedImageIndex = iIdImagen

        Catch ogEx As LogSavedException
            Throw ogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Prefers the overwritten name from the language table for this documentation and group. When
    ''' that is missing or empty, it uses Nombre from Tipos_Documentacion; when neither is found, it
    ''' returns Nothing. The language argument is not applied to the filter.
    ''' </summary>
    Private Function DameNombreDocumentacion(ByVal iIdDocumentacion As Integer, ByVal iIdGrupoDocumental As Integer, ByVal iIdIdioma As Byte) As String
        Dim filterExpression As String
        Dim foundRows() As DataRow
        Dim sReturn As String
        Try

            filterExpression = "Tipos_Grupos_Documentales_Documentacion.Id_documentacion=" & iIdDocumentacion.ToString() & " And " & _
                "Tipos_Grupos_Documentales_Documentacion.id_grupo_documental=" & iIdGrupoDocumental.ToString()

            foundRows = m_dSetTipos.Tables("Tipos_Grupos_Documentales_Documentacion_Idiomas").Select(filterExpression)
            If foundRows.Length > 0 AndAlso Not foundRows(0)("Nombre_Documentacion_SobreEscrito") Is System.DBNull.Value Then
                sReturn = foundRows(0)("Nombre_Documentacion_SobreEscrito")
            End If

            ' sReturn starts as Nothing, and VB treats Nothing = "" as True, so the fallback runs
            ' when no override was found.
            If sReturn = "" Then
                filterExpression = "Tipos_Documentacion.Id_Documentacion = " & iIdDocumentacion.ToString

                foundRows = m_dSetTipos.Tables("Tipos_Documentacion").Select(filterExpression)
                If foundRows.Length > 0 Then
                    sReturn = foundRows(0)("Nombre")
                End If
            End If

            Return sReturn
        Catch ogEx As LogSavedException
            Throw ogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Looks up the wizard row for the current thematic group and resolved type. It returns that
    ''' row's Id_Tipo_Rama, or -1 when no row matches.
    ''' </summary>
    Private Function GetTipoRamaDocumentoSeleccionado() As Integer
        Dim iTipoRama As Integer = -1

        Try
            Dim sCadenaSelect As String
            sCadenaSelect = "Id_Tipo_Grupo_Tematico = " & m_iIdGrupoTematico & " AND Id_Tipo_Documento_Titulo = " & m_iIdTipoDocumento
            Dim oFilas() As DataRow = Me.m_dSetTipos.Tables("Tipos_Wizard_Documentos_Grupos_Tematicos").Select(sCadenaSelect)
            If oFilas.Length > 0 Then
                iTipoRama = CInt(m_dSetTipos.Tables("Tipos_Wizard_Documentos_Grupos_Tematicos").Select(sCadenaSelect)(0)("Id_Tipo_Rama"))
            End If

            Return iTipoRama
        Catch ogEx As LogSavedException
            Throw ogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns the Recurso_Imagen of the documentation in that group, or "" when the group is 0, no
    ''' row matches or the value is DBNull.
    ''' </summary>
    Private Function DameRecursoImagenDeDocumentacionCarpeta(ByVal iIdDocumentacion As Integer, ByVal iIdGrupoDocumental As Integer) As String
        Dim filterExpression As String
        Dim foundRows() As DataRow
        Dim sReturn As String = ""

        Try
            ' For an Integer, comparing with Nothing compares with 0, so group 0 skips the lookup.
            If iIdGrupoDocumental <> Nothing Then
                filterExpression = "Id_Documentacion=" & iIdDocumentacion.ToString() & " And Id_grupo_documental= " & iIdGrupoDocumental
                foundRows = Me.m_dSetTipos.Tables("TIPOS_Grupos_documentales_Documentacion").Select(filterExpression)
                If Not foundRows.GetLength(0) <= 0 Then
                    If Not foundRows(0)("Recurso_Imagen") Is System.DBNull.Value Then
                        sReturn = foundRows(0)("Recurso_Imagen")
                    End If
                End If
            End If

            Return sReturn
        Catch ogEx As LogSavedException
            Throw ogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Shows the description of the selected folder. Documentation 100 shows a fixed resource text
    ''' instead, and a node without a documentation attribute clears the box.
    ''' </summary>
    Private Sub treeCarpetas_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles treeCarpetas.AfterSelect
        Try
            Dim oTreeView As Gui.Forms.WinTreeView = sender
            Dim oNodoSeleccionado As TreeNode = oTreeView.SelectedNode

            If Not ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.EstructuraIdDocumentacion) Is Nothing Then
                Dim iIdDocumentacion As Integer = CType(ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.EstructuraIdDocumentacion), Integer)
                If Not iIdDocumentacion = 100 Then
                    Dim filterExpression As String
                    ' Filters by documentation id only, so the first matching row is used,
                    ' whatever its group.
                    filterExpression = "Tipos_Grupos_Documentales_Documentacion.Id_Documentacion = " & iIdDocumentacion
                    Try
                        ' If this lookup throws, the box keeps whatever text it held before.
                        txtDescripcionEstructura.Text = IntroducirRetornosCarro(m_dSetTipos.Tables("Tipos_Grupos_Documentales_Documentacion_Idiomas").Select(filterExpression)(0)("Descripcion_Contenido_Carpeta"))
                    Catch ex As Exception
                        'Si hay error no se hace nada, es porque la carpeta no tiene descripcion_contenido_carpeta rellena
                    End Try
                Else
                    txtDescripcionEstructura.Text = ResourcesPool.GetString("TextDescripcionContenidoCarpetaEscoba")
                End If
            Else
                txtDescripcionEstructura.Text = ""
            End If

        Catch ogEx As LogSavedException
            Throw ogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Builds a contextual help URL from two app settings followed by query parameters for the
    ''' form, section, file code and id, user entity and thematic group, then opens it with
    ''' Process.Start. Needs m_dSetDatos with at least one Expediente row, so it only works after
    ''' SetUserChoice.
    ''' </summary>
    Private Sub picIconoAyudaAsterisco1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picIconoAyudaAsterisco1.Click

        Dim sNombreFormulario, sCodigoExpediente As String
        Dim iIdExpediente As Integer
        Dim iIdEntidadUsuario As Integer
        Dim iNumColegiado As Integer
        Dim oArquitecto As SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto

        Try

            sNombreFormulario = MyBase.Name
            sCodigoExpediente = m_dSetDatos.Tables("Expediente").Rows(0)("Expediente_Codigo")
            iIdExpediente = m_dSetDatos.Tables("Expediente").Rows(0)("Id_Expediente")
            iIdEntidadUsuario = CInt(EstadoDeUsuario.IdEntidadUsuario)

            oArquitecto = New SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto()
            iNumColegiado = oArquitecto.GetIdColegiadoActualFromIdEntidad(iIdEntidadUsuario)
            Dim sSeccionAyudaContextual As String = SolteVan.ComponentesDeServidor.Constantes.SeccionesAyudaContextual.RegistroDocumental.ToString

            Dim ualAyuda As String = CType(System.Configuration.ConfigurationSettings.AppSettings.Get("UrlBaseAyudaContextual"), String)
            ualAyuda = ualAyuda & CType(System.Configuration.ConfigurationSettings.AppSettings.Get("UrlAyudaContextual"), String)
            ualAyuda = ualAyuda & "?Formulario=" & sNombreFormulario
            ualAyuda = ualAyuda & "&Seccion=" & sSeccionAyudaContextual
            ualAyuda = ualAyuda & "&CodigoExpediente=" & sCodigoExpediente
            ualAyuda = ualAyuda & "&IdExpediente=" & iIdExpediente.ToString
            ualAyuda = ualAyuda & "&IdEntidadUsuario=" & iIdEntidadUsuario.ToString
            ' The colleague number is added only when the lookup returns a positive value.
            If iNumColegiado > 0 Then
                ualAyuda = ualAyuda & "&NumColegiado=" & iNumColegiado.ToString
            End If

            ualAyuda = ualAyuda & "&IdGrupoTematico=" & m_iIdGrupoTematico.ToString

            System.Diagnostics.Process.Start(ualAyuda)

        Catch ogEx As LogSavedException
            Throw ogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oArquitecto = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Reads one attribute's Valor from the node's Tag table, keyed by TipoAtributos. It returns
    ''' Nothing for a null node, a node without a Tag, or an absent attribute.
    ''' </summary>
    Friend Function ObtenerValorAtributoEnNodo(ByVal oNodo As TreeNode, ByVal iTipoAtributo As TipoAtributos) As Object
        Try
            If oNodo Is Nothing OrElse oNodo.Tag Is Nothing Then Return Nothing
            Dim hTabla As Hashtable = CType(oNodo.Tag, Hashtable)

            If hTabla.ContainsKey(iTipoAtributo) Then
                Dim oAtributo As AtributoEstructuraDocumental = CType(hTabla.Item(iTipoAtributo), AtributoEstructuraDocumental)
                Return oAtributo.Valor
            Else
                Return Nothing
            End If
        Catch ogEx As LogSavedException
            Throw ogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Packs the values into a new AtributoEstructuraDocumental and hands it to the overload below.
    ''' </summary>
    Friend Sub AsignarAtributoANodo(ByVal oNodo As TreeNode, ByVal sNombreAtributo As String, ByVal iTipoAtributo As TipoAtributos, _
                                    ByVal bHeredable As Boolean, ByVal oTipoValor As Type, ByVal oValor As Object)
        Dim oAtributo As New AtributoEstructuraDocumental()
        Try
            With oAtributo
                .Nombre = sNombreAtributo
                .TipoDeAtributo = iTipoAtributo
                .TipoValor = oTipoValor
                .Heredable = bHeredable
                .Valor = oValor
            End With
            AsignarAtributoANodo(oAtributo, oNodo)
        Catch ogEx As LogSavedException
            Throw ogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Creates the node's Tag table on first use and, if the node already has a parent, copies the
    ''' parent's inheritable attributes into it. The parent must already have a Tag table. It then
    ''' stores the attribute and, when inheritable, pushes it recursively into every child.
    ''' </summary>
    Friend Sub AsignarAtributoANodo(ByVal oAtributo As AtributoEstructuraDocumental, ByVal oNodo As TreeNode)

        Try
            Dim hTabla As Hashtable = CType(oNodo.Tag, Hashtable)
            Dim oNodoPadre As TreeNode

            If hTabla Is Nothing Then
                hTabla = New Hashtable
                oNodo.Tag = hTabla

                oNodoPadre = oNodo.Parent
                If Not oNodoPadre Is Nothing Then
                    Dim hTablaPadre As Hashtable = CType(oNodoPadre.Tag, Hashtable)
                    Dim oAtributoPadre As AtributoEstructuraDocumental
                    Dim oEnumerator As System.Collections.IDictionaryEnumerator
                    oEnumerator = hTablaPadre.GetEnumerator
                    oEnumerator.Reset()
                    While oEnumerator.MoveNext
                        oAtributoPadre = CType(hTablaPadre.Item(oEnumerator.Key), AtributoEstructuraDocumental)
                        If oAtributoPadre.Heredable = True Then
                            ' The recursive call finds the table just created, so it does not copy
                            ' the parent's attributes again. It only adds each inheritable
                            ' attribute.
                            AsignarAtributoANodo(oAtributoPadre, oNodo)
                        End If
                    End While
                End If
            End If
            ' An existing entry is updated field by field. A new entry is a fresh
            ' AtributoEstructuraDocumental built from the argument, so later changes to the
            ' argument do not reach the stored one.
            If hTabla.ContainsKey(oAtributo.TipoDeAtributo) Then
                Dim oAtributoNodo As AtributoEstructuraDocumental = CType(hTabla.Item(oAtributo.TipoDeAtributo), AtributoEstructuraDocumental)
                With oAtributoNodo
                    .Nombre = oAtributo.Nombre
                    .TipoDeAtributo = oAtributo.TipoDeAtributo
                    .TipoValor = oAtributo.TipoValor
                    .Heredable = oAtributo.Heredable
                    .Valor = oAtributo.Valor
                End With
            Else
                hTabla.Add(oAtributo.TipoDeAtributo, New AtributoEstructuraDocumental(oAtributo))
            End If
            ' Pushes an inheritable attribute down the whole subtree. Example: setting one on a
            ' folder updates every descendant's table.
            If oAtributo.Heredable = True Then
                Dim oNodoHijo As TreeNode
                Dim i As Integer

                For i = 0 To oNodo.Nodes.Count - 1
                    oNodoHijo = oNodo.Nodes.Item(i)
                    AsignarAtributoANodo(oAtributo, oNodoHijo)
                Next
            End If
        Catch ogEx As LogSavedException
            Throw ogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub
End Class
