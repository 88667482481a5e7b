' Wizard step in which the user picks a root group, a thematic group and a municipal procedure for
' an expediente, then ticks the document titles to create in a grid. SetUserChoice has to run
' first. It reads the shared data sets, the expediente id and the two mode flags from the wizard's
' hChoices table, pre-selects the group and procedure from an existing title-type-219 document
' when there is one, and builds the layout. After that the selections cascade: choosing a thematic
' group loads its procedures, and choosing a procedure loads the document grid. Each list is
' queried once per key and kept as a named table in m_dSetTipos. ComprobarDatos checks the
' selection, and GetUserChoice writes it back into hChoices for the later panels.
Imports System.Text
Imports Generic
Imports Generic.Log.Client
Imports Generic.Log
Imports Gui.Forms
Imports Generic.UtilityForms
Imports Generic.Databases
Imports Generic.DataManager
Imports Generic.Resources
Imports Generic.ServiceComponents
Imports Generic.Security
Imports Gui.FormsC

Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.RegistroDocumental

Public Class WizardDocumentoNuevoPaso1
    Implements IWizardable, IResourceKeys


    ''' <summary>
    ''' The wizard host listens to these events to switch its Next, Previous and Finish buttons.
    ''' SetUserChoice raises the button events each time this step is entered.
    ''' </summary>
    Public Event DisableNext() Implements IWizardable.DisableNext
    Public Event DisablePrevious() Implements IWizardable.DisablePrevious
    Public Event EnableNext() Implements IWizardable.EnableNext
    Public Event EnablePrevious() Implements IWizardable.EnablePrevious
    Public Event DisableFinish() Implements IWizardable.DisableFinish
    Public Event EnableFinish() Implements IWizardable.EnableFinish
    Public Event GoToPanel(ByVal iPanel As Integer) Implements IWizardable.GoToPanel
    Public Event CancelWizard() Implements IWizardable.CancelWizard
    Public Event LaunchMDIAccion() Implements IWizardable.LaunchMDIAccion

    ''' <summary>
    ''' Lookup data set taken from hChoices("DOCUMENTONUEVOTIPOS"). It also acts as a cache: the
    ''' loaders add one table per root group, per thematic group and per group/procedure/language
    ''' key, and reuse that table on later visits instead of querying again.
    ''' </summary>
    Private m_dSetTipos As DataSet
    ''' <summary>
    ''' Expediente data set taken from hChoices("DOCUMENTONUEVODATOS"). Its Expediente table feeds
    ''' the header label, and its Documentos_Expediente tables are scanned for a title-type-219
    ''' document. In solo-encomenda mode the selected rows are also added to it as DocumentosCrear,
    ''' and the whole set is handed on through hChoices.
    ''' </summary>
    Private m_dSetDatos As DataSet
    ''' <summary>
    ''' Expediente id from hChoices. ComprobarDatos passes it to
    ''' Expediente.ComprobarExisteComunicacionEncomenda when title type 223 is selected.
    ''' </summary>
    Private m_iIdExpediente As Integer
    ''' <summary>
    ''' Current thematic group, where -1 means none. It is set by the group combo, by the root-pane
    ''' clicks (5 for the second root, 6 for the third) and by an existing 219 document. It names
    ''' the document table's cache key and picks the info text and image.
    ''' </summary>
    Private m_iIdGrupoTematico As Integer
    ''' <summary>
    ''' Root group matching tiposGrupostematicosRaiz. It is -1 until resolved, and SetUserChoice
    ''' falls back to 1 when it is still -1.
    ''' </summary>
    Private m_iIdGrupoRaiz As Integer ' 26/04/2013
    ''' <summary>
    ''' Procedure id read from hChoices, used only to pre-select the procedure combo on entry.
    ''' </summary>
    Private m_iIdTramiteMunicipal As Integer
    ''' <summary>
    ''' Phase id handed on as DOCUMENTONUEVOIDTIPOFASE. It is -1 after a reload, then 1, 6 or 7 once
    ''' the first, second or third root pane is clicked.
    ''' </summary>
    Private m_iIdFase As Integer
    ''' <summary>
    ''' Subfase handed on as DOCUMENTONUEVOTIPOSUBFASE. Choosing a thematic group or the third root
    ''' pane empties it.
    ''' </summary>
    Private m_sSubfase As String
    Dim m_oIdsTiposDocumentosCreablesPorFase As Hashtable

    ''' <summary>
    ''' Working copy of the current group/procedure document table, reshaped for display and bound
    ''' to the grid. ObtenerdTableDocumentosSeleccion reads the selected rows back from its ' '
    ''' column, so it must hold the table of the last CargarGrid call.
    ''' </summary>
    Private dTableAux As New DataTable

    'ESTILOS PARA GRIDS
    Dim COLOR_SELECT As Color = Color.FromArgb(199, 194, 186)
    ''' <summary>
    ''' SetNavPaneItemStyle uses this colour as the hover fill of the root pane items and
    ''' COLOR_SELECT as their selected fill.
    ''' </summary>
    Dim COLOR_HIGHLIGHT As Color = Color.FromArgb(224, 222, 216)
    Dim COLOR_SELECT_2 As Color = Color.FromArgb(183, 177, 169)
    Dim COLOR_HIGHLIGHT_2 As Color = Color.FromArgb(213, 210, 202)

    'ESTILOS PARA NAVPANITEMS
    Private Const ALTO_CONTROL_EXPANDIDO As Integer = 610
    Private Const ALTO_CONTROL_SEMI_EXPANDIDO As Integer = 610
    ''' <summary>
    ''' Height of the whole root pane in either encomenda mode when the form is first built; normal
    ''' mode uses ALTO_CONTROL_EXPANDIDO instead.
    ''' </summary>
    Private Const ALTO_CONTROL_INICIAL As Integer = 66
    ''' <summary>
    ''' Header height of a collapsed root item. Each root click handler only acts while its item
    ''' still has exactly this height. CargarGrid also reuses the number as the width of the tick
    ''' column.
    ''' </summary>
    Private Const ALTO_GRUPOS_RAIZ_EN_CONTROL_INICIAL As Integer = 22

    Private Const SUBFASE_DOC_COMPLEMENTARIA As String = "00_doc_tec_comp"
    Private Const SUBFASE_PROY_PARCIAL_INSTALACIONES As String = "01_proy_parcial_instalaciones"
    Private Const SUBFASE_OTRAS_ACTIVIDADES As String = "02_otr_obras_actividades"

    ''' <summary>
    ''' Read from DOCUMENTOMODOCOMUNICACIONENCOMENDA. When this flag is set and the other one is
    ''' not, this step ends the wizard: Finish is enabled and Next disabled, ComprobarDatos asks for
    ''' confirmation, and GetUserChoice stores the selection in m_dSetDatos. With this flag set,
    ''' grid rows after the first are greyed out and the tick column is hidden.
    ''' </summary>
    Private m_bModoComunicacionsoloEncomenda As Boolean
    ''' <summary>
    ''' Read from DOCUMENTOMODOTRABAJOSCONCOMUNICACIONENCOMENDA. When either this flag or the one
    ''' above is set, the root panes stay clickable. When neither is set,
    ''' EstablecerPropiedadesFormulario replaces the panes and combos with fixed labels.
    ''' </summary>
    Private m_bModoTrabajosyComunicacionEncomenda As Boolean
    Private Const ID_TIPO_TRAMITACION_INDISTINTA As Integer = 0

    ''' <summary>
    ''' Stays False until SetUserChoice has finished. The root click handlers ignore clicks while it
    ''' is False. CuerpoPanelesVisibilidad and EstablecerTamañoFormPanelSegunNumeroDocumentos skip
    ''' their work in the encomenda modes until it is set.
    ''' </summary>
    Private m_bFormLoad As Boolean


    ''' <summary>
    ''' Every root item starts collapsed to header height. That height is the state the click
    ''' handlers test for before they do anything.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        Me.BackColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorForm)
        SetResourceKeys()

        Me.VNavPaneItemConstruccion.Height = ALTO_GRUPOS_RAIZ_EN_CONTROL_INICIAL
        Me.VNavPaneItemPlaneamiento.Height = ALTO_GRUPOS_RAIZ_EN_CONTROL_INICIAL
        Me.VNavPaneItemOutrosTrabajos.Height = ALTO_GRUPOS_RAIZ_EN_CONTROL_INICIAL
    End Sub


    ''' <summary>
    ''' Controls receive resource keys rather than texts. The form caption is the one text read
    ''' straight from ResourcesPool.
    ''' </summary>
    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Me.Text = Resources.ResourcesPool.GetString("TextFormWizardDocumentoNuevo")
        labelObra.ResourceKeyForText = "TextTrabajo"
        labelObraValor.ResourceKeyForText = "TextVacio"

        labelGrupoRaiz1.ResourceKeyForText = "TextgruporaizObras"
        LabelGrupoRaiz2.ResourceKeyForText = "TextgruporaizPlaneamiento"

        ' The third root label gets a different key depending on TORNERA. SetUserChoice and
        ' EstablecerPropiedadesFormulario make the same choice for the pane item text.
        If ComponentesDeServidor.Constantes.TORNERA Then
            LabelGrupoRaiz3.ResourceKeyForText = "TextgruporaizOTrosTrabajos"
        Else
            LabelGrupoRaiz3.ResourceKeyForText = "TextgruporaizOTrasTramitaciones"
        End If

        WinPictureFase.ResourceKeyForImage = "imgiconovacio"
        labelTipoGrupo.ResourceKeyForText = "TextGrupoRaizSeleccionar"
        labelInfoModoEncomendaExclusiva.ResourceKeyForText = "TexTextoExplicativoModoSoloEncargo"
        WinLinkLabeInfo.ResourceKeyForText = "TextMasdecripcion"
        WinLabelTramite.ResourceKeyForText = "Textvacio"
        picHelp.ResourceKeyForImage = "imgHelp16"

        labelparatamañocolumnatrabajosengrid.ResourceKeyForText = "TextVacio"
        labelparatamañocolumnafaseengrid.ResourceKeyForText = "TextVacio"

    End Sub

    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        MyBase.changeLanguage(oMultiLanguage)

        labelparatamañocolumnatrabajosengrid.Text = "labelparatamañocolumnatrabajosengrid"
        labelparatamañocolumnafaseengrid.Text = "labelparatamañocolumnafaseengrid"

    End Sub

    ''' <summary>
    ''' Shows or hides the step for the wizard host. Like most members here, an error not yet logged
    ''' is written to the remote log and rethrown as LogSavedException, while an already logged one
    ''' is rethrown as it is, so each error is logged once.
    ''' </summary>
    Public Function ChangeVisibility(ByVal bVisible As Boolean) As Object Implements IWizardable.ChangeVisibility

        Try
            If bVisible Then
                Me.Show()
            Else
                Me.Hide()
            End If
        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Next always leads to panel 2, whatever hChoices holds.
    ''' </summary>
    Public Function GetNextPanel(ByVal hChoices As System.Collections.Hashtable) As Integer Implements Generic.UtilityForms.IWizardable.GetNextPanel
        Try

            Return 2

        Catch exLogged As Log.LogSavedException
            Throw exLogged
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Previous always points to panel 1.
    ''' </summary>
    Public Function GetPreviousPanel() As Integer Implements Generic.UtilityForms.IWizardable.GetPreviousPanel
        Try

            Return 1

        Catch exLogged As Log.LogSavedException
            Throw exLogged
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Step title shown by the wizard, read from the localized resources.
    ''' </summary>
    Public Function GetName() As String Implements Generic.UtilityForms.IWizardable.GetName
        Try

            Return Generic.Resources.ResourcesPool.GetString("TextSeleccionarTipoDocumentacion")

        Catch exLogged As Log.LogSavedException
            Throw exLogged
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Runs the checks in order. Each of the first four only reports when every earlier one passed,
    ''' so the user sees one of those messages at a time. The result is True only when every check
    ''' passes and, in solo-encomenda mode, the user confirms.
    ''' </summary>
    Public Function ComprobarDatos() As Boolean Implements IWizardable.ComprobarDatos
        Dim bDatosCorrectos As Boolean = True
        Dim sTramitacion As String
        Dim oExpe As Expediente
        Try

            If WinComboBoxTiposGruposTematicos.SelectedValue Is Nothing Then
                WinMsgForm.ShowError("Debe seleccionar un tipo ")
                bDatosCorrectos = False
            End If

            If bDatosCorrectos AndAlso WinComboBoxTiposAutorizacionMunicipal.SelectedValue Is Nothing Then
                WinMsgForm.ShowError("Debe seleccionar tramitación municipal")
                bDatosCorrectos = False
            End If

            ' The selected rows are those whose ' ' column holds 1. This table is built even when
            ' an earlier check has already failed.
            Dim dtDocumentosNuevos As DataTable = ObtenerdTableDocumentosSeleccion()

            If bDatosCorrectos AndAlso dtDocumentosNuevos.Rows.Count = 0 Then
                WinMsgForm.ShowError("Debe seleccionar un Traballo")
                bDatosCorrectos = False
            End If

            ' At most four documents can be selected; for example, ticking five rows shows the
            ' maximum message and returns False.
            If bDatosCorrectos AndAlso dtDocumentosNuevos.Rows.Count > 4 Then
                WinMsgForm.ShowError("Número máximo(4) de " + Generic.Resources.ResourcesPool.GetString("Textdocumentos") + " seleccionados excedido")
                bDatosCorrectos = False
            End If

            If Not ComponentesDeServidor.Constantes.TORNERA Then
                oExpe = New Expediente
                For Each drow As DataRow In dtDocumentosNuevos.Rows
                    ' The condition uses And rather than AndAlso, so
                    ' ComprobarExisteComunicacionEncomenda runs for every selected row, not only
                    ' for rows of title type 223. A 223 row fails when that call returns 0. This
                    ' loop runs even after an earlier check has failed.
                    If (drow("id_tipo_documento_titulo") = 223 And oExpe.ComprobarExisteComunicacionEncomenda(m_iIdExpediente) = 0) Then
                        If Generic.Resources.ResourcesPool.ActualLanguage = Generic.Resources.LanguagesClass.Languages.Spanish Then
                            WinMsgForm.ShowError("Debe existir Encargo de edificación")
                        Else
                            WinMsgForm.ShowError("Debe existir Encomenda de edificación")

                        End If
                        bDatosCorrectos = False
                    End If
                Next
            End If

            ' In solo-encomenda mode this is the last step, so a confirmation dialog decides the
            ' result. It receives the group and procedure texts joined by ' > ', for example 'A >
            ' B', together with the selected rows and the lookup set.
            If bDatosCorrectos And m_bModoComunicacionsoloEncomenda And Not m_bModoTrabajosyComunicacionEncomenda Then
                sTramitacion = WinComboBoxTiposGruposTematicos.Text + " > " + WinComboBoxTiposAutorizacionMunicipal.Text
                bDatosCorrectos = Utilidades.MensajeConfirmacionAsistenteNuevoTrabajo(CType(Me.m_iIdGrupoTematico, ComponentesDeServidor.Constantes.tiposGrupostematicos), sTramitacion, dtDocumentosNuevos, Me.m_dSetTipos, False)
            End If


            Return bDatosCorrectos

        Catch exLogged As Log.LogSavedException
            Throw exLogged
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Writes the ids and display texts of both combos, the selected rows, the data sets and the
    ''' phase into hChoices under fixed keys that the later panels read.
    ''' </summary>
    Public Function GetUserChoice(ByVal hChoices As System.Collections.Hashtable) As Object Implements Generic.UtilityForms.IWizardable.GetUserChoice
        Try
            hChoices("DOCUMENTONUEVOIDTIPOGRUPOTEMATICO") = Me.WinComboBoxTiposGruposTematicos.SelectedValue
            hChoices("DOCUMENTONUEVOIDTIPOTRAMITEMUNICIPAL") = Me.WinComboBoxTiposAutorizacionMunicipal.SelectedValue
            hChoices("DOCUMENTONUEVOTIPOGRUPOTEMATICO") = Me.WinComboBoxTiposGruposTematicos.Text
            hChoices("DOCUMENTONUEVOTIPOTRAMITEMUNICIPAL") = Me.WinComboBoxTiposAutorizacionMunicipal.Text
            ' Takes the current text of labelGrupoRaiz1. That is its resource text unless
            ' MostrarGrupoRaiz has replaced it with the upper-cased root name.
            hChoices("DOCUMENTONUEVOTIPOGRUPOPRINCIPAL") = Me.labelGrupoRaiz1.Text

            Dim dtDocumentosNuevos As DataTable = ObtenerdTableDocumentosSeleccion()
            hChoices("DOCUMENTOSSELECCIONADOS") = dtDocumentosNuevos

            ' Only in solo-encomenda mode is the selection also stored in m_dSetDatos as
            ' DocumentosCrear. A copy is added only when no such table exists yet, so a later pass
            ' keeps the table added the first time.
            If m_bModoComunicacionsoloEncomenda And Not m_bModoTrabajosyComunicacionEncomenda Then
                dtDocumentosNuevos.TableName = "DocumentosCrear"
                If Not m_dSetDatos.Tables.Contains("DocumentosCrear") Then
                    m_dSetDatos.Tables.Add(dtDocumentosNuevos.Copy())
                End If
            End If

            ' The same data set instance is handed on, so the tables added to it here and by other
            ' steps are visible to the later panels.
            hChoices("DOCUMENTONUEVODATOS") = Me.m_dSetDatos

            hChoices("DOCUMENTONUEVOIDTIPOFASE") = Me.m_iIdFase
            hChoices("DOCUMENTONUEVOTIPOSUBFASE") = Me.m_sSubfase
            hChoices("DOCUMENTONUEVOPANELPREVIO") = 1 'Asi evito que se salte el panel en que elijo la tipologia del trabajo.

            ' Both keys are reset to DBNull.Value on every pass through this step.
            hChoices("DOCUMENTONUEVOEXPMODIFICAR") = DBNull.Value '19/02/06
            hChoices("DOCUMENTONUEVODOCMODIFICAR") = DBNull.Value '19/02/06

        Catch exLogged As Log.LogSavedException
            Throw exLogged
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Called each time the wizard shows this step. Unless panel 2 is recorded as the previous
    ''' panel, all state is rebuilt from hChoices. The button events and the pane texts are applied
    ''' on every entry.
    ''' </summary>
    Public Function SetUserChoice(ByVal hChoices As System.Collections.Hashtable) As Object Implements Generic.UtilityForms.IWizardable.SetUserChoice
        Dim oDocumento As Documento


        Try
            ConfigurarToolTip()

            ' When panel 2 is recorded as the previous panel, nothing is reloaded, so the combos,
            ' the grid and its ticks keep their current state.
            If hChoices("DOCUMENTONUEVOPANELPREVIO") <> 2 Then

                m_dSetTipos = hChoices("DOCUMENTONUEVOTIPOS")
                m_dSetDatos = hChoices("DOCUMENTONUEVODATOS")
                m_iIdExpediente = CType(hChoices("DOCUMENTONUEVOEXPEDIENTE"), Integer)

                ' The ids are reset to -1 and the group and procedure keys in hChoices are
                ' cleared, so values from an earlier run can pre-select nothing unless
                ' ComprobarComunicacionEncomenda sets them again below.
                m_iIdGrupoRaiz = -1
                m_iIdGrupoTematico = -1
                m_iIdFase = -1

                hChoices("DOCUMENTONUEVOTIPOGRUPOTEMATICO") = ""
                hChoices("DOCUMENTONUEVOTIPOTRAMITEMUNICIPAL") = ""

                hChoices("DOCUMENTONUEVOIDTIPOGRUPOTEMATICO") = -1
                hChoices("DOCUMENTONUEVOIDTIPOTRAMITEMUNICIPAL") = -1

                ' Outside solo-encomenda mode, an existing title-type-219 document fixes the
                ' thematic group and the procedure. The root group is then looked up for that
                ' group and the root labels are filled.
                m_bModoComunicacionsoloEncomenda = CType(hChoices("DOCUMENTOMODOCOMUNICACIONENCOMENDA"), Boolean)
                If (Not m_bModoComunicacionsoloEncomenda) Then
                    ComprobarComunicacionEncomenda(hChoices)
                    ' This key holds -1 from the reset above unless a matching document replaced
                    ' it, so only a found document passes this test.
                    If hChoices("DOCUMENTONUEVOIDTIPOGRUPOTEMATICO") > 0 Then
                        m_iIdGrupoTematico = CType(hChoices("DOCUMENTONUEVOIDTIPOGRUPOTEMATICO"), Integer)
                        '07/05/2013
                        m_iIdGrupoRaiz = ComprobarGrupoRaiz()
                        MostrarGrupoRaiz()
                    End If
                End If

                m_bModoTrabajosyComunicacionEncomenda = CType(hChoices("DOCUMENTOMODOTRABAJOSCONCOMUNICACIONENCOMENDA"), Boolean)

                ' With no group taken from an existing document, root 1 (Construccion) is shown by
                ' default.
                If m_iIdGrupoRaiz = -1 Then
                    m_iIdGrupoRaiz = 1
                End If
                ' When this load changes the group combo's selection, that combo's
                ' SelectedIndexChanged handler loads the matching procedures. A procedure
                ' selection then builds the grid.
                CargarTiposGrupoTematicosSegunGrupoRaiz(m_iIdGrupoRaiz)

                ' The procedure can only be pre-selected after the groups are loaded, because the
                ' procedure combo is bound to the procedures of the selected group.
                If hChoices("DOCUMENTONUEVOIDTIPOTRAMITEMUNICIPAL") > 0 Then ' 23/01/2013
                    m_iIdTramiteMunicipal = CType(hChoices("DOCUMENTONUEVOIDTIPOTRAMITEMUNICIPAL"), Integer)
                    WinComboBoxTiposAutorizacionMunicipal.SelectedValue = m_iIdTramiteMunicipal
                End If

                ' This runs after both combos are loaded, because in normal mode it copies their
                ' texts into WinLabelTramite.
                EstablecerPropiedadesFormulario()

            Else
            End If

            'desbloquea y bloquea botones
            RaiseEvent DisableFinish()
            ' The default buttons for a middle step are Finish and Previous off and Next on. The
            ' block below changes this for solo-encomenda mode.
            RaiseEvent DisablePrevious()
            RaiseEvent EnableNext()

            ' In solo-encomenda mode without the other flag this is the last step, so Finish
            ' replaces Next.
            If m_bModoComunicacionsoloEncomenda And Not m_bModoTrabajosyComunicacionEncomenda Then
                RaiseEvent EnableFinish()
                RaiseEvent DisablePrevious()
                RaiseEvent DisableNext()
            End If

            ' The pane item texts are refreshed on every entry. The third text is chosen by
            ' TORNERA, as in the other places it is set.
            Me.VNavPaneItemConstruccion.Text = ResourcesPool.GetString("Textgruporaizobras")
            Me.VNavPaneItemPlaneamiento.Text = ResourcesPool.GetString("textgruporaizplaneamiento")
            Me.VNavPaneItemPlaneamiento.Refresh()
            If ComponentesDeServidor.Constantes.TORNERA Then
                Me.VNavPaneItemOutrosTrabajos.Text = ResourcesPool.GetString("textgruporaizotrostrabajos")
            Else
                Me.VNavPaneItemOutrosTrabajos.Text = ResourcesPool.GetString("textgruporaizotrastramitaciones")
            End If

            ' Set last, so the root clicks and the layout helpers' encomenda-mode branches only
            ' act once the form has been built.
            m_bFormLoad = True

        Catch exLogged As Log.LogSavedException
            Throw exLogged
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            If Not oDocumento Is Nothing Then
                oDocumento = Nothing
            End If
        End Try

    End Function


    Private Sub UserControl1_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        Try
        Catch exLogged As Log.LogSavedException
            Throw exLogged
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' The help icon's tooltip stays up for 30000 ms, that is 30 seconds. Any error here is
    ''' swallowed, so the step still loads when the tooltip cannot be set.
    ''' </summary>
    Private Sub ConfigurarToolTip()
        Try
            ToolTipPaso1.SetToolTip(Me.picHelp, ResourcesPool.GetString("TextAyudaFirma"))
            ToolTipPaso1.AutoPopDelay = 30000
            ToolTipPaso1.Active = True
        Catch ex As Exception

        End Try

    End Sub

    Private Sub Panel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles VNavPaneItemConstruccion.ItemPanel.Paint
        Try

        Catch exLogged As Log.LogSavedException
            Throw exLogged
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Selects the first root. It acts only after load and while the item is collapsed. The
    ''' thematic group is cleared so that no group is pre-selected, phase 1 is set, and the combos
    ''' and the grid are placed under the pane header before the groups are loaded.
    ''' </summary>
    Private Sub VNavPaneItemConstruccion_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles VNavPaneItemConstruccion.Click
        Try

            If m_bFormLoad And Me.VNavPaneItemConstruccion.Height = ALTO_GRUPOS_RAIZ_EN_CONTROL_INICIAL Then

                ' Keeps the current row but moves the grid's current cell to column 0 before the
                ' grid may be rebound.
                Me.grid.CurrentCell.MoveTo(Me.grid.CurrentCell.RowIndex, 0)

                VNavPaneItemConstruccion.Cursor = Cursors.Default
                VNavPaneItemOutrosTrabajos.Cursor = Cursors.Hand
                VNavPaneItemPlaneamiento.Cursor = Cursors.Hand
                m_iIdGrupoTematico = -1 '  26/04/2013

                m_iIdGrupoRaiz = tiposGrupostematicosRaiz.Construccion
                m_iIdFase = 1
                ' Here the combos sit 30 pixels below the pane top. The second and third root
                ' handlers add one and two header heights, so the controls land under the item
                ' that was clicked.
                EstablecerTopCombosGrid(Me.VNavPaneEdificacion.Top + 30)
                CargarTiposGrupoTematicosSegunGrupoRaiz(tiposGrupostematicosRaiz.Construccion)
                CuerpoPanelesVisibilidad()
                VNavPaneItemPlaneamiento.Top = 22 + 594
                picHelp.Visible = True
                picHelp.BringToFront()
            End If

        Catch exLogged As Log.LogSavedException
            Throw exLogged
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Selects the second root. It acts only after load and while the item is collapsed. Pane
    ''' autoscroll is turned off, group 5 is preset, phase 6 is set, and the combos go one header
    ''' height lower than for the first root.
    ''' </summary>
    Private Sub VNavPaneItemPlaneamiento_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles VNavPaneItemPlaneamiento.Click
        Dim bDatosCorrectos As Boolean = True
        Try

            If m_bFormLoad And Me.VNavPaneItemPlaneamiento.Height = ALTO_GRUPOS_RAIZ_EN_CONTROL_INICIAL Then

                Me.grid.CurrentCell.MoveTo(Me.grid.CurrentCell.RowIndex, 0)

                Me.VNavPaneEdificacion.AutoScroll = False
                VNavPaneItemConstruccion.Cursor = Cursors.Hand
                VNavPaneItemOutrosTrabajos.Cursor = Cursors.Hand
                VNavPaneItemPlaneamiento.Cursor = Cursors.Default
                ' When the second root has several groups, CargarTiposGrupoTematicosSegunGrupoRaiz
                ' selects group 5 in the combo, because m_iIdGrupoTematico is no longer -1.
                m_iIdGrupoTematico = 5

                m_iIdGrupoRaiz = tiposGrupostematicosRaiz.Planeamiento
                EstablecerTopCombosGrid(Me.VNavPaneEdificacion.Top + Me.VNavPaneItemPlaneamiento.HeaderHeight + 30)
                ' Passes 2 directly, the same value as tiposGrupostematicosRaiz.Planeamiento.
                CargarTiposGrupoTematicosSegunGrupoRaiz(2)
                CuerpoPanelesVisibilidad()
                m_iIdFase = 6
                picHelp.Visible = True
                picHelp.BringToFront()

                ' In solo-encomenda mode, with the grid on screen, the notice label follows
                ' TORNERA alone, because bDatosCorrectos is always True here.
                If m_bModoComunicacionsoloEncomenda And grid.Visible Then

                    Me.labelInfoModoEncomendaExclusiva.Visible = bDatosCorrectos And ComponentesDeServidor.Constantes.TORNERA
                    Me.labelInfoModoEncomendaExclusiva.BringToFront()

                End If
            End If

        Catch exLogged As Log.LogSavedException
            Throw exLogged
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Selects the third root. It acts only after load and while the item is collapsed. Group 6 is
    ''' preset, the subfase is cleared, phase 7 is set, and the combos go two header heights below
    ''' the first root's position.
    ''' </summary>
    Private Sub VNavPaneItemOutrosTrabajos_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles VNavPaneItemOutrosTrabajos.Click
        Dim bDatosCorrectos As Boolean = True
        Try

            If m_bFormLoad And Me.VNavPaneItemOutrosTrabajos.Height = ALTO_GRUPOS_RAIZ_EN_CONTROL_INICIAL Then

                Me.grid.CurrentCell.MoveTo(Me.grid.CurrentCell.RowIndex, 0)

                m_iIdGrupoTematico = 6
                m_sSubfase = ""


                VNavPaneItemConstruccion.Cursor = Cursors.Hand
                VNavPaneItemOutrosTrabajos.Cursor = Cursors.Default
                VNavPaneItemPlaneamiento.Cursor = Cursors.Hand

                m_iIdGrupoRaiz = tiposGrupostematicosRaiz.Otrostrabajos

                EstablecerTopCombosGrid(Me.VNavPaneEdificacion.Top + Me.VNavPaneItemPlaneamiento.HeaderHeight * 2 + 30)
                CargarTiposGrupoTematicosSegunGrupoRaiz(tiposGrupostematicosRaiz.Otrostrabajos)
                CuerpoPanelesVisibilidad()
                If m_bModoComunicacionsoloEncomenda And grid.Visible Then

                    Me.labelInfoModoEncomendaExclusiva.Visible = bDatosCorrectos And ComponentesDeServidor.Constantes.TORNERA
                    Me.labelInfoModoEncomendaExclusiva.BringToFront()

                End If
                m_iIdFase = 7

                picHelp.Visible = True

            End If

        Catch exLogged As Log.LogSavedException
            Throw exLogged
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Shows the observaciones text of the current thematic group in an information dialog. Nothing
    ''' happens when there is no group (-1) or when the text is empty. Unlike most handlers here,
    ''' errors are shown to the user instead of rethrown, and the cursor is reset in every case.
    ''' </summary>
    Private Sub WinLinkLabeInfo_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles WinLinkLabeInfo.LinkClicked
        Try
            If Me.m_iIdGrupoTematico = -1 Then
                Exit Sub
            End If
            Dim sObservaciones As String
            ' Reads the first Tipos_Wizard_Grupos_Tematicos row with the current id, so that table
            ' must already be in m_dSetTipos. When no row matches, the index raises an error,
            ' which reaches the error dialog below.
            sObservaciones = CType(m_dSetTipos.Tables("Tipos_Wizard_Grupos_Tematicos").Select("Tipos_Wizard_Grupos_Tematicos.id_tipo_grupo_tematico=" + Me.m_iIdGrupoTematico.ToString())(0).Item("observaciones"), String)

            If sObservaciones = "" Then
                Exit Sub ' cuando el grupo no contiene observaciones
            End If
            Dim frInfo As New FormInformacion(Me.WinComboBoxTiposGruposTematicos.Text, sObservaciones)
            frInfo.ShowCancel = False
            frInfo.ShowCheck = False
            frInfo.Height = 500
            ' The overload without arguments also sets WinPictureFase's image while it returns the
            ' key.
            frInfo.IconImage = CargarImagenSegunGrupoTematico()
            frInfo.ColorLabel = Color.Black
            frInfo.ShowDialog()

        Catch exLogged As LogSavedException
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, exLogged.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Decides which selection controls are shown and where the info link sits. A combo is shown
    ''' only when its list has more than one row. With one row it stays hidden, because its loader
    ''' has already selected that single entry.
    ''' </summary>
    Private Sub CuerpoPanelesVisibilidad()
        Dim bDatosCorrectos As Boolean = True
        Try
            ' This block always runs in normal mode. In either encomenda mode it runs only once
            ' m_bFormLoad is set.
            If m_bFormLoad Or (Not m_bModoComunicacionsoloEncomenda And Not m_bModoTrabajosyComunicacionEncomenda) Then
                Me.labelInfoModoEncomendaExclusiva.Visible = False

                If Not Me.WinComboBoxTiposAutorizacionMunicipal.DataSource Is Nothing AndAlso Me.WinComboBoxTiposAutorizacionMunicipal.DataSource.rows.count > 1 Then  ' 23/01/2013
                    WinComboBoxTiposAutorizacionMunicipal.Visible = True
                    Me.WinComboBoxTiposAutorizacionMunicipal.BringToFront()
                Else
                    WinComboBoxTiposAutorizacionMunicipal.Visible = False
                    Me.WinComboBoxTiposAutorizacionMunicipal.BringToFront()

                End If

                If Not Me.WinComboBoxTiposGruposTematicos.DataSource Is Nothing AndAlso Me.WinComboBoxTiposGruposTematicos.DataSource.rows.count > 1 Then   ' 23/01/2013 
                    WinComboBoxTiposGruposTematicos.Visible = True
                    Me.WinComboBoxTiposGruposTematicos.BringToFront()
                Else
                    WinComboBoxTiposGruposTematicos.Visible = False
                    Me.WinComboBoxTiposGruposTematicos.BringToFront()

                End If
                WinPictureFase.Visible = True
                WinPictureFase.BringToFront()
                labelTipoGrupo.Visible = False
                ' The info link is shown only once a thematic group is known.
                If Me.m_iIdGrupoTematico <> -1 Then '26/04/2013
                    WinLinkLabeInfo.Visible = True
                Else
                    WinLinkLabeInfo.Visible = False
                End If
                Me.WinLinkLabeInfo.BringToFront()
            End If
            ' The info link goes 8 pixels to the right of the group combo when that combo lists
            ' several groups. Otherwise it goes 8 pixels to the right of the phase picture,
            ' because the combo is hidden.
            If (Not Me.WinComboBoxTiposGruposTematicos.DataSource Is Nothing) AndAlso Me.WinComboBoxTiposGruposTematicos.DataSource.Rows.Count > 1 Then

                WinLinkLabeInfo.Left = WinComboBoxTiposGruposTematicos.Left + WinComboBoxTiposGruposTematicos.Width + 8

            Else

                WinLinkLabeInfo.Left = WinPictureFase.Left + WinPictureFase.Width + 8

            End If

            ' bDatosCorrectos is always True here, so the label's visibility follows
            ' TORNERA alone.
            If m_bModoComunicacionsoloEncomenda AndAlso Not WinComboBoxTiposAutorizacionMunicipal.Visible And Not Me.WinComboBoxTiposGruposTematicos.SelectedValue Is Nothing Then
                Me.labelInfoModoEncomendaExclusiva.Visible = bDatosCorrectos And ComponentesDeServidor.Constantes.TORNERA
            End If

        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Procedures for a group are cached in m_dSetTipos as TIPOS_Autorizacion_Municipal&lt;id&gt;,
    ''' for example TIPOS_Autorizacion_Municipal5 for group 5, and are only queried when that table
    ''' is absent.
    ''' </summary>
    Private Sub CargarTramitesMunicipalesSegunGrupo(ByVal iIdGrupoTematico As Integer)
        Dim oCache As New CacheBDCliente
        Try


            If Not m_dSetTipos.Tables.Contains("TIPOS_Autorizacion_Municipal" + iIdGrupoTematico.ToString()) Then
                oCache.DameTablaSelect(m_dSetTipos, "TIPOS_Autorizacion_Municipal" + iIdGrupoTematico.ToString(), sQueryTiposAutorizacionMunicipalGruposTematicos(iIdGrupoTematico, ResourcesPool.ActualLanguage))
            End If

            Me.WinComboBoxTiposAutorizacionMunicipal.DataSource = Nothing

            ' Placeholder shown as the first element while no procedure is selected.
            Me.WinComboBoxTiposAutorizacionMunicipal.TextoPrimerElemento = "-Seleccionar tramitación municipal-"
            Me.WinComboBoxTiposAutorizacionMunicipal.DataSource = m_dSetTipos.Tables("TIPOS_Autorizacion_Municipal" + iIdGrupoTematico.ToString)
            Me.WinComboBoxTiposAutorizacionMunicipal.DisplayMember = "Nombre"
            Me.WinComboBoxTiposAutorizacionMunicipal.ValueMember = "Id_Tipo_Autorizacion_Municipal"


            If Not Me.WinComboBoxTiposAutorizacionMunicipal.DataSource Is Nothing Then

                ' 23/01/2013
                'se selecciona el elemento primero
                If Me.WinComboBoxTiposAutorizacionMunicipal.DataSource.Rows.Count() <= 1 Then
                    ' A single procedure is selected automatically, and CuerpoPanelesVisibilidad
                    ' then hides the combo. With several procedures nothing is selected, so the
                    ' user has to pick one.
                    Me.WinComboBoxTiposAutorizacionMunicipal.SelectedValue = Me.WinComboBoxTiposAutorizacionMunicipal.DataSource.Rows(0).Item("Id_Tipo_Autorizacion_Municipal")
                Else
                    Me.WinComboBoxTiposAutorizacionMunicipal.SelectedValue = Nothing
                End If

                WinComboBoxTiposAutorizacionMunicipal.BringToFront()
            End If

        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Lays out the selection row from one top coordinate. For example, iTop 130 puts both combos
    ''' at 129, the phase picture at 126, the info link at 134, the grid at 158 and the help icon at
    ''' 130.
    ''' </summary>
    Private Sub EstablecerTopCombosGrid(ByVal iTop As Integer)
        Try
            WinComboBoxTiposAutorizacionMunicipal.Top = iTop - 1
            WinLinkLabeInfo.Top = iTop + 4
            WinComboBoxTiposGruposTematicos.Top = iTop - 1
            WinPictureFase.Top = iTop - 4
            grid.Top = iTop + 28
            grid.BringToFront()
            picHelp.Top = Me.WinPictureFase.Top + 4
        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Groups of a root are cached in m_dSetTipos as TIPOS_Grupos_Tematicos&lt;root&gt;, for
    ''' example TIPOS_Grupos_Tematicos2, and are only queried when that table is absent.
    ''' </summary>
    Private Sub CargarTiposGrupoTematicosSegunGrupoRaiz(ByVal iIdGrupoRaiz As Integer)
        Dim oCache As New CacheBDCliente
        Try


            If Not m_dSetTipos.Tables.Contains("TIPOS_Grupos_Tematicos" + iIdGrupoRaiz.ToString()) Then
                oCache.DameTablaSelect(m_dSetTipos, "TIPOS_Grupos_Tematicos" + iIdGrupoRaiz.ToString(), sQueryTiposGruposTematicosSegunGrupoRaiz(iIdGrupoRaiz, ResourcesPool.ActualLanguage))
            End If

            Me.WinComboBoxTiposGruposTematicos.DataSource = Nothing
            Me.WinComboBoxTiposGruposTematicos.TextoPrimerElemento = "-Seleccionar tipo-"
            Me.WinComboBoxTiposGruposTematicos.DataSource = m_dSetTipos.Tables("TIPOS_Grupos_Tematicos" + iIdGrupoRaiz.ToString)
            Me.WinComboBoxTiposGruposTematicos.DisplayMember = "Nombre"
            Me.WinComboBoxTiposGruposTematicos.ValueMember = "Id_Tipo_Grupo_Tematico"

            If Not Me.WinComboBoxTiposGruposTematicos.DataSource Is Nothing Then
                'se selecciona el elemento primero
                If Me.WinComboBoxTiposGruposTematicos.DataSource.Rows.Count() <= 1 Then
                    ' A single group is selected by index 0. With several groups, the preset
                    ' m_iIdGrupoTematico is selected (set by a root click or an existing
                    ' document), or nothing when it is -1.
                    Me.WinComboBoxTiposGruposTematicos.SelectedIndex = 0
                Else
                    '  26/04/2013 soporte un grupo temático por defecto no indistinto
                    If Me.m_iIdGrupoTematico <> -1 Then
                        Me.WinComboBoxTiposGruposTematicos.SelectedValue = Me.m_iIdGrupoTematico
                    Else
                        Me.WinComboBoxTiposGruposTematicos.SelectedValue = Nothing
                    End If
                End If
                WinComboBoxTiposGruposTematicos.BringToFront()
            End If
        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
    ''' <summary>
    ''' Builds the layout after a reload. In normal mode the three root panes are replaced by
    ''' labelGrupoRaiz1, drawn over the first pane, and both combos by WinLabelTramite, so the group
    ''' and procedure are shown but cannot be changed. In either encomenda mode the panes stay
    ''' clickable and a prompt is set in labelTipoGrupo.
    ''' </summary>
    Private Sub EstablecerPropiedadesFormulario()

        Try

            ' The header reads '<Expediente_Codigo> - <Titulo>' from the first Expediente row, for
            ' example '123 - Title'.
            labelObraValor.Text = m_dSetDatos.Tables("Expediente").Rows(0).Item("Expediente_Codigo") & " - " & m_dSetDatos.Tables("Expediente").Rows(0).Item("Titulo")

            Me.VNavPaneItemConstruccion.BackgroundBorder = Color.White

            If Not (m_bModoComunicacionsoloEncomenda Or m_bModoTrabajosyComunicacionEncomenda) Then
                ' Normal mode gets the full 610-pixel pane; the encomenda modes start at the
                ' 66-pixel initial height.
                Me.VNavPaneEdificacion.Size = New Size(Me.Width - 16, ALTO_CONTROL_EXPANDIDO)
            Else
                Me.VNavPaneEdificacion.Size = New Size(Me.Width - 13, ALTO_CONTROL_INICIAL)
            End If


            Me.VNavPaneItemConstruccion.HeaderText = ResourcesPool.GetString("Textgruporaizobras")
            Me.VNavPaneItemPlaneamiento.HeaderText = ResourcesPool.GetString("textgruporaizplaneamiento")
            If ComponentesDeServidor.Constantes.TORNERA Then
                Me.VNavPaneItemOutrosTrabajos.HeaderText = ResourcesPool.GetString("textgruporaizotrostrabajos")
            Else
                Me.VNavPaneItemOutrosTrabajos.HeaderText = ResourcesPool.GetString("textgruporaizotrastramitaciones")
            End If

            SetNavPaneItemStyle(Me.VNavPaneItemConstruccion)
            SetNavPaneItemStyle(Me.VNavPaneItemPlaneamiento)
            SetNavPaneItemStyle(Me.VNavPaneItemOutrosTrabajos)

            VNavPaneItemPlaneamiento.ItemPanel.Cursor = Cursors.Default
            VNavPaneItemConstruccion.ItemPanel.Cursor = Cursors.Default


            labelObra.BackColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorForm)
            labelObraValor.BackColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorForm)

            EstablecerTopCombosGrid(Me.VNavPaneEdificacion.Top + 30)

            'Centrar imagen help con el combo
            Me.picHelp.Left = Me.VNavPaneEdificacion.Width - 21
            Me.picHelp.Top = Me.WinComboBoxTiposAutorizacionMunicipal.Top + 4


            '23/01/2013
            Me.WinLabelTramite.Left = Me.grid.Left + Me.WinPictureFase.Width + 5
            ' WinLabelTramite sits on the combo row and runs from 5 pixels after the phase
            ' picture's width to 20 pixels short of the grid's right edge.
            Me.WinLabelTramite.Top = Me.WinComboBoxTiposAutorizacionMunicipal.Top + 4
            Me.WinLabelTramite.Width = Me.grid.Width - 20 - Me.WinPictureFase.Width - 5

            ' True only in normal mode, with neither encomenda flag set.
            If Not m_bModoComunicacionsoloEncomenda And Not m_bModoTrabajosyComunicacionEncomenda Then

                WinComboBoxTiposGruposTematicos.Enabled = False
                WinComboBoxTiposAutorizacionMunicipal.Enabled = False

                LabelGrupoRaiz3.Visible = False
                LabelGrupoRaiz2.Visible = False
                labelGrupoRaiz1.Visible = True
                labelGrupoRaiz1.BringToFront()
                labelGrupoRaiz1.Top = VNavPaneItemConstruccion.Top
                labelGrupoRaiz1.Left = VNavPaneItemConstruccion.Left + 5
                labelGrupoRaiz1.Height = VNavPaneItemConstruccion.Height
                labelGrupoRaiz1.Width = VNavPaneItemConstruccion.Width + 2
                labelGrupoRaiz1.BackColor = VNavPaneItemConstruccion.BackColor
                labelGrupoRaiz1.ForeColor = VNavPaneItemConstruccion.ForeColor
                WinComboBoxTiposGruposTematicos.BringToFront()
                WinComboBoxTiposAutorizacionMunicipal.BringToFront()
                WinComboBoxTiposAutorizacionMunicipal.BringToFront()
                grid.BringToFront()

                VNavPaneItemConstruccion.SendToBack()
                VNavPaneItemConstruccion.Visible = False
                VNavPaneItemPlaneamiento.Visible = False
                VNavPaneItemOutrosTrabajos.Visible = False

                CuerpoPanelesVisibilidad()

                ' CuerpoPanelesVisibilidad runs just before this line, so the procedure combo is
                ' only visible when several procedures exist. The ' > procedure' part is added
                ' only in that case: for example 'X > Y' with several procedures, and just 'X'
                ' with one.
                WinLabelTramite.Text = WinComboBoxTiposGruposTematicos.Text & IIf(WinComboBoxTiposAutorizacionMunicipal.Visible, " > " + WinComboBoxTiposAutorizacionMunicipal.Text, "")

                ' Both combos are then hidden whatever their list sizes, leaving WinLabelTramite
                ' as the only view of the choice.
                Me.WinComboBoxTiposGruposTematicos.Visible = False
                Me.WinComboBoxTiposAutorizacionMunicipal.Visible = False
                WinLabelTramite.Visible = True
                WinLinkLabeInfo.Visible = False

                WinLabelTramite.BringToFront()
                Me.grid.BorderStyle = BorderStyle.FixedSingle
                WinPictureFase.Visible = True
                picHelp.Top = 30
                picHelp.BringToFront()
                picHelp.Visible = True
            Else
                LabelGrupoRaiz3.Visible = False
                LabelGrupoRaiz2.Visible = False
                labelGrupoRaiz1.Visible = False
                ' The encomenda modes show a prompt in labelTipoGrupo. With the
                ' works-and-encomenda flag, the word 'Finalizar' in it is replaced by the
                ' localized Next text. In that mode SetUserChoice leaves Next enabled and Finish
                ' disabled.
                labelTipoGrupo.Text = ResourcesPool.GetString("TextGrupoRaizSeleccionarEncargo")

                If m_bModoTrabajosyComunicacionEncomenda Then
                    labelTipoGrupo.Text = labelTipoGrupo.Text.Replace("Finalizar", ResourcesPool.GetString("TextSiguiente"))
                End If
            End If

            ' Outside TORNERA both explanatory labels stay hidden, whatever the mode.
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                labelInfoModoEncomendaExclusiva.Visible = False
                labelTipoGrupo.Visible = False
            End If

        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Switches off theme colours, so the item uses a white fill, black borders and black text,
    ''' with COLOR_HIGHLIGHT on hover and COLOR_SELECT when selected.
    ''' </summary>
    Private Sub SetNavPaneItemStyle(ByVal item As VIBlend.WinForms.Controls.vNavPaneItem)
        Try
            item.UseThemeBackground = False
            item.UseThemeTextColor = False

            item.BackgroundBrush = New SolidBrush(Color.White)
            item.BackgroundBorder = Color.Black

            item.HighlightBackgroundBrush = New SolidBrush(COLOR_HIGHLIGHT)
            item.HighlightBackgroundBorder = Color.Black

            item.SelectedBackgroundBrush = New SolidBrush(COLOR_SELECT)
            item.SelectedBackgroundBorder = Color.Black

            item.SelectedTextColor = Color.Black
            item.TextColor = Color.Black
            item.HighlightTextColor = Color.Black

        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' A selected procedure rebuilds the grid. In solo-encomenda mode it also shows the notice
    ''' label when TORNERA is set. Clearing the procedure shrinks the grid to zero width and unbinds
    ''' it.
    ''' </summary>
    Private Sub WinComboBoxTiposAutorizacionMunicipal_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinComboBoxTiposAutorizacionMunicipal.SelectedIndexChanged
        Dim bDatosCorrectos As Boolean = True
        Try

            If Not WinComboBoxTiposAutorizacionMunicipal.SelectedValue Is Nothing Then
                CargarGrid()

                If m_bModoComunicacionsoloEncomenda Then
                    Me.labelInfoModoEncomendaExclusiva.Visible = bDatosCorrectos And ComponentesDeServidor.Constantes.TORNERA
                    Me.labelInfoModoEncomendaExclusiva.BringToFront()
                End If
            Else

                grid.Width = 0
                grid.DataSource = Nothing
                grid.Refresh()

            End If

        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Choosing a group empties the subfase, stores the id and loads that group's procedures, which
    ''' may select one and so rebuild the grid. The phase picture and the control visibility are
    ''' then updated. Clearing the group hides the procedure combo, the grid and the info link.
    ''' </summary>
    Private Sub WinComboBoxTiposGruposTematicos_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinComboBoxTiposGruposTematicos.SelectedIndexChanged
        Try
            If Not WinComboBoxTiposGruposTematicos.SelectedValue Is Nothing Then
                m_sSubfase = ""
                m_iIdGrupoTematico = CType(Me.WinComboBoxTiposGruposTematicos.SelectedValue, Integer)

                CargarTramitesMunicipalesSegunGrupo(m_iIdGrupoTematico)
                CargarImagenSegunGrupoTematico()
                Me.CuerpoPanelesVisibilidad()

            Else
                Me.WinComboBoxTiposAutorizacionMunicipal.Visible = False
                grid.Width = 0
                WinLinkLabeInfo.Visible = False
                ' Passing 23 falls in the middle band of
                ' EstablecerTamañoFormPanelSegunNumeroDocumentos, giving a 514-pixel pane and a
                ' 378-pixel grid.
                Me.EstablecerTamañoFormPanelSegunNumeroDocumentos(23)
                CargarImagenSegunGrupoTematico()
            End If

        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' The picture is set and its resource key is returned. Ids 1, 2 and any unknown id share the
    ''' construction image, and 4 and 5 share the urbanism image. Keep this in step with the
    ''' overload that takes ComponentesDeServidor.Constantes.tiposGrupostematicos.
    ''' </summary>
    Private Function CargarImagenSegunGrupoTematico() As String
        Dim sImagen As String

        Try

            Select Case m_iIdGrupoTematico
                Case 1 ' 26/04/2013
                    WinPictureFase.Image = ResourcesPool.GetBitmap("imgasistenteconstruccion")
                    sImagen = "imgasistenteconstruccion"
                Case 3
                    WinPictureFase.Image = ResourcesPool.GetBitmap("imgAsistenteDemolicion")
                    sImagen = "imgAsistenteDemolicion"
                Case 2
                    WinPictureFase.Image = ResourcesPool.GetBitmap("imgasistenteconstruccion")
                    sImagen = "imgasistenteconstruccion"
                Case 6
                    WinPictureFase.Image = ResourcesPool.GetBitmap("imgAsistenteotrostrabajos")
                    sImagen = "imgAsistenteotrostrabajos"
                Case 5
                    WinPictureFase.Image = ResourcesPool.GetBitmap("imgAsistenteurbanismo")
                    sImagen = "imgAsistenteurbanismo"
                Case 4
                    WinPictureFase.Image = ResourcesPool.GetBitmap("imgAsistenteurbanismo")
                    sImagen = "imgAsistenteurbanismo"
                Case Else
                    WinPictureFase.Image = ResourcesPool.GetBitmap("imgasistenteconstruccion")
                    sImagen = "imgasistenteconstruccion"
            End Select

            Return sImagen
        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function



    ''' <summary>
    ''' Called for each cell as the grid draws it. Row 0 is the header row, so the rules test
    ''' RowIndex &gt; 0. In these checks column 1 holds the title id, column 14 the ' ' tick and
    ''' column 15 the colour flag set by CargarGrid.
    ''' </summary>
    Friend Sub GridPrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs) Handles grid.PrepareViewStyleInfo

        Try

            If grid.Binder.RecordCount > 0 Then

            End If

            ' Text in column 5 of the data rows is drawn in blue.
            If e.RowIndex > 0 AndAlso e.ColIndex = 5 Then
                If e.RowIndex > 0 Then
                    e.Style.TextColor = Color.FromArgb(0, 102, 154)

                Else


                End If

            End If

            ' Rows whose colour flag is not '0' get the lighter grey (252) and rows flagged '0'
            ' the darker one (245). Because CargarGrid flips the flag at each new phase, each run
            ' of rows from one phase shares a shade.
            If e.RowIndex > 0 Then
                If e.RowIndex > 0 AndAlso ((Not grid.Item(e.RowIndex, 15).Text = "0")) Then
                    e.Style.BackColor = Color.FromArgb(252, 252, 252)
                Else
                    e.Style.BackColor = Color.FromArgb(245, 245, 245)
                End If

            End If

            'Grupo de obra y tramite municipal en negrita
            If e.ColIndex = 4 Then
                If Not grid.Item(e.RowIndex, 4).Text = "" Then
                    e.Style.Font.Bold = True
                End If
            End If

            'Si modo comunicacion encargo deshabilitado
            If m_bModoComunicacionsoloEncomenda Then
                ' Only the first data row stays enabled; rows 2 onward are disabled and greyed
                ' out.
                If e.RowIndex > 0 Then
                    If e.RowIndex > 1 Then
                        e.Style.Enabled = False
                        e.Style.TextColor = Color.DarkGray
                    End If
                End If
            End If


            ' With TORNERA set, the tick cell of the first row is disabled when that row has title
            ' type 219. In the encomenda modes CargarGrid has already ticked that cell.
            If m_bModoTrabajosyComunicacionEncomenda Then
                If e.RowIndex = 1 AndAlso e.ColIndex = 14 Then
                    If e.RowIndex = 1 And ComponentesDeServidor.Constantes.TORNERA And Not grid.Item(e.RowIndex, 1).Text = "" AndAlso CDbl(grid.Item(e.RowIndex, 1).Text) = 219 Then
                        e.Style.Enabled = False
                    End If
                End If
            End If

            ' The same rule applies in normal mode. Solo-encomenda mode has no rule here because
            ' CargarGrid hides its tick column.
            If Not m_bModoTrabajosyComunicacionEncomenda And Not m_bModoComunicacionsoloEncomenda Then
                If e.RowIndex = 1 AndAlso e.ColIndex = 14 Then
                    If e.RowIndex = 1 And ComponentesDeServidor.Constantes.TORNERA And Not grid.Item(e.RowIndex, 1).Text = "" AndAlso CDbl(grid.Item(e.RowIndex, 1).Text) = 219 Then
                        e.Style.Enabled = False
                    End If
                End If
            End If

        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Returns the shared TIPOS_Documentos_VisadoTramite table, which becomes the choice list of
    ''' the grid's Tramite column. It is not loaded here, so it must already be in m_dSetTipos.
    ''' </summary>
    Private Function CargarComboTramite() As DataTable
        Dim oDTableTramite As New DataTable
        Try
            Return m_dSetTipos.Tables("TIPOS_Documentos_VisadoTramite")

        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function


    ''' <summary>
    ''' Gets the document titles for the current group, procedure and language from the cache, or
    ''' queries them, and copies them into dTableAux. It then rewrites the display columns row by
    ''' row, binds the grid, formats it and pre-ticks row 1 in the encomenda modes.
    ''' </summary>
    Private Sub CargarGrid()
        Dim sNombreTablaTiposDocumentos As String
        Dim oCache As New CacheBDCliente

        Try

            'nombre dinamico a la tabla de documentos
            sNombreTablaTiposDocumentos = "TIPOS_DOCUMENTOS_TITULOS_" + m_iIdGrupoTematico.ToString() + "_" & Me.WinComboBoxTiposAutorizacionMunicipal.SelectedValue & "_" & ResourcesPool.ActualLanguage


            ' The cache key has the form TIPOS_DOCUMENTOS_TITULOS_<group>_<procedure>_<language>,
            ' for example TIPOS_DOCUMENTOS_TITULOS_5_12_<language> for group 5 and procedure 12,
            ' and each key is queried once.
            If Not m_dSetTipos.Tables.Contains(sNombreTablaTiposDocumentos) Then
                oCache.DameTablaSelect(m_dSetTipos, sNombreTablaTiposDocumentos, sQueryTiposAutorizacionMunicipalGruposTematicosDocumentos(m_iIdGrupoTematico, CType(Me.WinComboBoxTiposAutorizacionMunicipal.SelectedValue, Integer), ResourcesPool.ActualLanguage))
            End If

            ' The copy is edited while the cached table keeps its raw values. Each rebuild
            ' therefore starts from fresh data, and ' - web' is never appended twice.
            dTableAux = m_dSetTipos.Tables(sNombreTablaTiposDocumentos).Copy()

            grid.Width = VNavPaneEdificacion.Width - 20
            grid.BringToFront()

            ' Pane and grid heights are set from the row count before the table is reshaped.
            EstablecerTamañoFormPanelSegunNumeroDocumentos(dTableAux.Rows.Count)

            Dim dtTramite As DataTable = CargarComboTramite()
            ' Column 4 and the three text columns are made writable, so the loop below can
            ' overwrite them.
            dTableAux.Columns.Item(4).ReadOnly = False
            dTableAux.Columns.Item("obligatorio").ReadOnly = False
            dTableAux.Columns.Item("comvisado").ReadOnly = False
            dTableAux.Columns.Item("comrexistro").ReadOnly = False
            dTableAux.Columns.Item("obligatorio").MaxLength = "50"
            ' Adds the Tramite id column and the ' ' tick column, which defaults to 0 (not
            ' ticked). ObtenerdTableDocumentosSeleccion later collects the rows whose ' ' value is
            ' 1.
            If Not dTableAux.Columns.Contains("tramite") Then
                dTableAux.Columns.Add("Tramite", Type.GetType("System.Int16"))
                dTableAux.Columns.Add(" ", Type.GetType("System.Int16"))
                dTableAux.Columns.Item(" ").DefaultValue = 0

            End If
            ' Colour band flag per row, '1' or '0', read by GridPrepareViewStyleInfo through grid
            ' column 15.
            If Not dTableAux.Columns.Contains("color") Then
                dTableAux.Columns.Add("color")
            End If

            For iIndiceDoc = 0 To dTableAux.Rows.Count - 1
                ' The Obligatorio text is 'visado', with Tramite Visado, when visado_obrigatorio
                ' is 1. Otherwise it is 'registro' or 'rexistro' by language, with Tramite
                ' Registro, when rexistro_obrigatorio is 1. Otherwise it is '-'.
                If dTableAux.Rows(iIndiceDoc)("visado_obrigatorio") = 1 Then
                    dTableAux.Rows(iIndiceDoc)("obligatorio") = "visado"
                    dTableAux.Rows(iIndiceDoc)("tramite") = ComponentesDeServidor.Constantes.tiposTramite.Visado
                ElseIf dTableAux.Rows(iIndiceDoc)("rexistro_obrigatorio") = 1 Then
                    If Generic.Resources.ResourcesPool.ActualLanguage = Generic.Resources.LanguagesClass.Languages.Spanish Then
                        dTableAux.Rows(iIndiceDoc)("obligatorio") = "registro"
                    Else
                        dTableAux.Rows(iIndiceDoc)("obligatorio") = "rexistro"

                    End If
                    dTableAux.Rows(iIndiceDoc)("tramite") = ComponentesDeServidor.Constantes.tiposTramite.Registro
                Else
                    dTableAux.Rows(iIndiceDoc)("obligatorio") = "-"
                End If


                '01/06/2011 tramite variable 
                If (dTableAux.Rows(iIndiceDoc)("comvisado") Is DBNull.Value) Then
                    ' A missing visado amount is shown as '-', and Tramite becomes Registro when a
                    ' registro amount exists. This can override the Tramite chosen above.
                    dTableAux.Rows(iIndiceDoc)("comvisado") = "-"
                    If Not (dTableAux.Rows(iIndiceDoc)("comrexistro") Is DBNull.Value) Then
                        dTableAux.Rows(iIndiceDoc)("tramite") = ComponentesDeServidor.Constantes.tiposTramite.Registro
                    End If
                End If
                If (dTableAux.Rows(iIndiceDoc)("comrexistro") Is DBNull.Value) Then
                    dTableAux.Rows(iIndiceDoc)("comrexistro") = "-"
                    If Not (dTableAux.Rows(iIndiceDoc)("comvisado") Is DBNull.Value) Then
                        dTableAux.Rows(iIndiceDoc)("tramite") = ComponentesDeServidor.Constantes.tiposTramite.Visado
                    End If
                End If
                ' STR() pads numbers with spaces, hence the Trim. An amount of 0 is shown as
                ' 'variable'; for example '         0' becomes 'variable'.
                If Not (dTableAux.Rows(iIndiceDoc)("comvisado") Is DBNull.Value) AndAlso CType(dTableAux.Rows(iIndiceDoc)("comvisado").ToString().Trim(), String) = "0" Then
                    dTableAux.Rows(iIndiceDoc)("comvisado") = "variable"
                End If

                If Not (dTableAux.Rows(iIndiceDoc)("comrexistro") Is DBNull.Value) AndAlso CType(dTableAux.Rows(iIndiceDoc)("comrexistro").ToString().Trim(), String) = "0" Then
                    dTableAux.Rows(iIndiceDoc)("comrexistro") = "variable"
                End If

                ' 24/10/2013 concatenacion web
                If Not (dTableAux.Rows(iIndiceDoc)("url_tramite_web") Is DBNull.Value) AndAlso CType(dTableAux.Rows(iIndiceDoc)("url_tramite_web").ToString().Trim(), String) <> "" Then
                    dTableAux.Rows(iIndiceDoc)(4) = dTableAux.Rows(iIndiceDoc)(4) & " - web"
                End If

                ' Row 0 is flagged '1'. A row in the same phase as the row above blanks its
                ' documentation-type cell (column 3) and inherits that row's flag. A new phase
                ' flips the flag. For example, phases 1,1,2,3 give flags 1,1,0,1, and only the
                ' first row of each phase shows the phase label.
                If iIndiceDoc > 0 Then
                    dTableAux.Rows(0)("color") = "1"
                    If dTableAux.Rows(iIndiceDoc)("id_tipo_fase") = dTableAux.Rows(iIndiceDoc - 1)("id_tipo_fase") Then
                        dTableAux.Rows(iIndiceDoc)(3) = ""

                        If dTableAux.Rows(iIndiceDoc)("color") Is DBNull.Value Then
                            dTableAux.Rows(iIndiceDoc)("color") = dTableAux.Rows(iIndiceDoc - 1)("color")
                        End If
                    Else

                        If dTableAux.Rows(iIndiceDoc - 1)("color") = "1" Then
                            dTableAux.Rows(iIndiceDoc)("color") = "0"
                        End If
                        If dTableAux.Rows(iIndiceDoc - 1)("color") = "0" Then
                            dTableAux.Rows(iIndiceDoc)("color") = "1"
                        End If

                    End If
                End If
            Next
            ' DataTable column names must be unique, so each blanked header uses a different
            ' number of spaces (2, 3 and 4). The tick column already has a single space.
            dTableAux.Columns(2).ColumnName = "  "
            dTableAux.Columns(3).ColumnName = "   "
            dTableAux.Columns(4).ColumnName = "    "

            With Me.grid
                .Properties.DisplayVertLines = False
                .SetRowHeight(0, 0, 25)
                .Properties.RowHeaders = False
                .Properties.DisplayHorzLines = True
                .Properties.DisplayVertLines = True
                .BorderStyle = BorderStyle.None
                .Bind(dTableAux)

                ' Every data row takes the height of WinLabelTramite.
                .SetRowHeight(1, dTableAux.Rows.Count, WinLabelTramite.Height)

                ' Columns 1 to 3 and 9 to 12 are hidden. Column 15, which holds the colour flag
                ' used only for styling, is hidden as well.
                .SetColHidden(9, 10, True)
                .SetColHidden(1, 1, True)


                .SetColHidden(2, 2, True)
                .SetColHidden(3, 3, True)

                .SetColHidden(11, 11, True)
                ' The tick column is made 22 pixels wide, the same number as the collapsed-header
                ' constant.
                .SetColWidth(14, 14, ALTO_GRUPOS_RAIZ_EN_CONTROL_INICIAL)
                .SetColHidden(15, 15, True)
                .SetColHidden(12, 12, True)

                .SetColWidth(2, 2, 0)
                .SetColWidth(4, 4, WinComboBoxTiposGruposTematicos.Width)
                .SetColWidth(5, 5, WinComboBoxTiposAutorizacionMunicipal.Width)
                .SetColWidth(7, 7, 51)
                .SetColWidth(8, 8, 50)
                .SetColWidth(9, 10, 0)
                .SetColWidth(6, 6, 63)
                .SetColWidth(13, 13, 0)
                .SetColWidth(1, 1, 0)


                .ChangeLanguage(ResourcesPool.Manager)
                ' Binder column 12 (Tramite) becomes an exclusive drop-down over
                ' TIPOS_Documentos_VisadoTramite. It shows nombre and stores the id as an Int32.
                .binder.InternalColumns(12).StyleInfo.DataSource = dtTramite
                .binder.InternalColumns(12).StyleInfo.DisplayMember = dtTramite.Columns("nombre").ColumnName
                .binder.InternalColumns(12).StyleInfo.ValueMember = dtTramite.Columns("tipos_documentos_visadotramite.id_visado_tramite").ColumnName
                .binder.InternalColumns(12).StyleInfo.CellValueType = Type.GetType("System.Int32")
                .binder.InternalColumns(12).StyleInfo.ExclusiveChoiceList = True


                For i = 0 To 11
                    .binder.InternalColumns(i).StyleInfo.Clickable = True
                    .binder.InternalColumns(i).StyleInfo.ReadOnly = True
                    .SetColumnCellType(i, Gui.Forms.WinDataGrid.CellTypes.[Static])
                Next
                .SetColumnCellType(12, Gui.Forms.WinDataGrid.CellTypes.ComboBox)
                .SetColumnCellType(13, Gui.Forms.WinDataGrid.CellTypes.MonthCalendar)
                .Refresh()
                'obliga enviar
                If m_bModoComunicacionsoloEncomenda Or m_bModoTrabajosyComunicacionEncomenda Then
                    'Marcar fila 1: encargo + obra
                    If .Binder.RecordCount > 0 AndAlso Not .Item(1, 1).Text Is DBNull.Value AndAlso CType(.Item(1, 1).Text, Double) = 219 Then
                        .Item(1, 14).Text = "1"
                    End If
                End If
                ' Solo-encomenda mode hides the tick column completely, so the only selection in
                ' that mode is the pre-tick made above.
                If m_bModoComunicacionsoloEncomenda Then
                    Me.grid.SetColHidden(14, 14, True)
                End If
                .VScroll = True

                grid.Visible = True
                grid.BringToFront()

            End With


        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Scans the antecedent documents, when that table exists, and then the expediente's own
    ''' documents. It looks for title-type-219 rows whose titulo_complementario does not contain
    ''' '[anulado]' in any letter case. Each match overwrites the group and procedure keys in
    ''' hChoices, so the last match wins, with current documents coming after antecedent ones. It
    ''' returns that match's id_objeto_unico_workflow, or 0 when nothing matches.
    ''' </summary>
    Private Function ComprobarComunicacionEncomenda(ByRef hChoices As System.Collections.Hashtable) As Integer

        Dim drow As DataRow
        Dim IdTipoObraAdevolver As Integer

        Try
            If Not m_dSetDatos.Tables("Documentos_Expediente_Antecedente") Is Nothing Then

                For Each drow In m_dSetDatos.Tables("Documentos_Expediente_Antecedente").Rows
                    ' For example, a titulo_complementario of 'Obra [ANULADO]' becomes 'obra
                    ' [anulado]' and is skipped.
                    If Not drow("id_tipo_documento_titulo") Is DBNull.Value AndAlso drow("id_tipo_documento_titulo") = 219 AndAlso drow("titulo_complementario").ToString().ToLower().IndexOf("[anulado]") = -1 Then
                        IdTipoObraAdevolver = drow("id_objeto_unico_workflow")
                        hChoices("DOCUMENTONUEVOIDTIPOGRUPOTEMATICO") = drow("id_tipo_grupo_obra")
                        hChoices("DOCUMENTONUEVOIDTIPOTRAMITEMUNICIPAL") = drow("id_tipo_autorizacion_municipal")
                    End If
                Next
            End If
            For Each drow In m_dSetDatos.Tables("Documentos_Expediente").Rows
                If Not drow("id_tipo_documento_titulo") Is DBNull.Value AndAlso drow("id_tipo_documento_titulo") = 219 AndAlso drow("titulo_complementario").ToString().ToLower().IndexOf("[anulado]") = -1 Then
                    IdTipoObraAdevolver = drow("id_objeto_unico_workflow")
                    hChoices("DOCUMENTONUEVOIDTIPOGRUPOTEMATICO") = drow("id_tipo_grupo_obra")
                    hChoices("DOCUMENTONUEVOIDTIPOTRAMITEMUNICIPAL") = drow("id_tipo_autorizacion_municipal")
                End If
            Next
            Return IdTipoObraAdevolver

        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function


    ''' <summary>
    ''' Looks up the root of m_iIdGrupoTematico in Tipos_Wizard_Grupos_Raiz_Tematicos. When no row
    ''' matches, the Byte stays 0 and 0 is returned; MostrarGrupoRaiz then leaves the labels
    ''' unchanged.
    ''' </summary>
    Private Function ComprobarGrupoRaiz() As ComponentesDeServidor.Constantes.tiposGruposRaiz
        Dim oRows() As DataRow
        Dim iRaiz As Byte
        Try

            oRows = m_dSetTipos.Tables("Tipos_Wizard_Grupos_Raiz_Tematicos").Select("Id_tipo_grupo_tematico=" & m_iIdGrupoTematico)
            If oRows.GetLength(0) > 0 Then
                iRaiz = oRows(0)("id_tipo_grupo_raiz")
            End If

            Return CType(iRaiz, ComponentesDeServidor.Constantes.tiposGruposRaiz)

        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Private Sub MostrarGrupoRaiz() '21/02/06
        'Hacer visibles los grupos raices sin tipo obra y el tramite municipal no visible
        'Rellenar las match-edit grupos raices sin tipo obra
        Try

            ' labelGrupoRaiz1 gets the space-prefixed, upper-cased name of the current root, and
            ' the other two labels get the remaining roots in ascending order. Those two are then
            ' hidden. Outside TORNERA, root 3 shows the 'otras tramitaciones' resource text
            ' instead of its name.
            If Me.m_iIdGrupoRaiz > 0 Then
                labelGrupoRaiz1.Text = " " + m_dSetTipos.Tables("Tipos_Wizard_Grupos_Raiz").Select("Tipos_Wizard_Grupos_Raiz.id_tipo_grupo_raiz=" + m_iIdGrupoRaiz.ToString())(0).Item("Nombre").ToString().ToUpper

                If m_iIdGrupoRaiz = 1 Then
                    LabelGrupoRaiz2.Text = " " + m_dSetTipos.Tables("Tipos_Wizard_Grupos_Raiz").Select("Tipos_Wizard_Grupos_Raiz.id_tipo_grupo_raiz=2")(0).Item("Nombre").ToString().ToUpper
                    LabelGrupoRaiz3.Text = " " + m_dSetTipos.Tables("Tipos_Wizard_Grupos_Raiz").Select("Tipos_Wizard_Grupos_Raiz.id_tipo_grupo_raiz=3")(0).Item("Nombre").ToString().ToUpper

                ElseIf m_iIdGrupoRaiz = 2 Then
                    LabelGrupoRaiz2.Text = " " + m_dSetTipos.Tables("Tipos_Wizard_Grupos_Raiz").Select("Tipos_Wizard_Grupos_Raiz.id_tipo_grupo_raiz=1")(0).Item("Nombre").ToString().ToUpper
                    LabelGrupoRaiz3.Text = " " + m_dSetTipos.Tables("Tipos_Wizard_Grupos_Raiz").Select("Tipos_Wizard_Grupos_Raiz.id_tipo_grupo_raiz=3")(0).Item("Nombre").ToString().ToUpper
                ElseIf m_iIdGrupoRaiz = 3 Then
                    LabelGrupoRaiz2.Text = " " + m_dSetTipos.Tables("Tipos_Wizard_Grupos_Raiz").Select("Tipos_Wizard_Grupos_Raiz.id_tipo_grupo_raiz=1")(0).Item("Nombre").ToString().ToUpper
                    LabelGrupoRaiz3.Text = " " + m_dSetTipos.Tables("Tipos_Wizard_Grupos_Raiz").Select("Tipos_Wizard_Grupos_Raiz.id_tipo_grupo_raiz=2")(0).Item("Nombre").ToString().ToUpper
                    If Not ComponentesDeServidor.Constantes.TORNERA Then
                        labelGrupoRaiz1.Text = ResourcesPool.GetString("textgruporaizotrastramitaciones")
                    End If
                End If
                LabelGrupoRaiz2.Visible = False
                LabelGrupoRaiz3.Visible = False

            End If

        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Sizes the pane and the grid by document count, in three bands. Up to 15 documents gives
    ''' 400/268. From 16 to 23 gives 514/378. Over 23 depends on screen width and mode. For example,
    ''' 30 documents on a 1280-pixel screen in normal mode give 580/506, and in either encomenda
    ''' mode 580/450. The notice label is placed 8 or 10 pixels under the grid.
    ''' </summary>
    Private Sub EstablecerTamañoFormPanelSegunNumeroDocumentos(ByVal iNumDocumentos As Integer)
        Dim bDatosCorrectos As Boolean = True

        Try

            If m_bFormLoad Or (Not m_bModoComunicacionsoloEncomenda And Not m_bModoTrabajosyComunicacionEncomenda) Then

                If iNumDocumentos > 23 Then
                    ' Screen.GetBounds with point (0,0) measures the screen that contains that
                    ' point, so the 1152-pixel test is made against that screen's width.
                    If Screen.GetBounds(New Point(0, 0)).Width >= 1152 Then
                        Me.VNavPaneEdificacion.Height = 580
                        If Not m_bModoComunicacionsoloEncomenda And Not m_bModoTrabajosyComunicacionEncomenda Then
                            Me.grid.Height = 506
                        Else
                            Me.grid.Height = 450
                        End If


                        Me.labelInfoModoEncomendaExclusiva.Top = grid.Top + grid.Height + 8
                    Else
                        Me.VNavPaneEdificacion.Height = 514
                        If Not m_bModoComunicacionsoloEncomenda And Not m_bModoTrabajosyComunicacionEncomenda Then
                            Me.grid.Height = 450
                        Else
                            Me.grid.Height = 378
                        End If

                        Me.labelInfoModoEncomendaExclusiva.Top = grid.Top + grid.Height + 10
                    End If
                    Me.Refresh()

                ElseIf iNumDocumentos > 15 And iNumDocumentos <= 23 Then
                    Me.VNavPaneEdificacion.Height = 514
                    Me.grid.Height = 378
                    Me.Refresh()

                    Me.labelInfoModoEncomendaExclusiva.Top = grid.Top + grid.Height + 10
                Else
                    Me.VNavPaneEdificacion.Height = 400
                    Me.grid.Height = 268
                    Me.Refresh()

                    Me.labelInfoModoEncomendaExclusiva.Top = grid.Top + grid.Height + 8
                End If


                If m_bModoComunicacionsoloEncomenda And grid.Visible Then
                    Me.labelInfoModoEncomendaExclusiva.Visible = bDatosCorrectos And ComponentesDeServidor.Constantes.TORNERA
                    Me.labelInfoModoEncomendaExclusiva.BringToFront()
                End If
            End If
        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Clones dTableAux's schema and copies each row whose ' ' value is 1; a DBNull counts as not
    ''' selected. With nothing selected it returns an empty table of the same shape.
    ''' </summary>
    Private Function ObtenerdTableDocumentosSeleccion() As DataTable
        Dim oRow As DataRow
        Dim drTableResult As DataTable
        Try

            drTableResult = dTableAux.Clone()

            For Each oRow In dTableAux.Rows
                If Not oRow(" ") Is DBNull.Value AndAlso oRow(" ") = 1 Then
                    drTableResult.Rows.Add(oRow.ItemArray)
                End If
            Next

            ' AcceptChanges leaves the copied rows in the Unchanged state instead of Added.
            drTableResult.AcceptChanges()
            Return drTableResult

        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Builds the SQL for the procedures linked to the thematic group, limited to those without a
    ''' fecha_final and named in the given language. DISTINCT collapses the repeats that the join
    ''' with Tipos_Wizard_Documentos_Grupos_Tematicos produces when several of its rows share a
    ''' procedure.
    ''' </summary>
    Private Function sQueryTiposAutorizacionMunicipalGruposTematicos(ByVal iIdGrupoTematico As Integer, ByVal iIdIdioma As Integer) As String
        Try
            Dim oSB As New System.Text.StringBuilder(168)

            oSB.Append(" Select  distinct Tipos_Autorizacion_Municipal_Idiomas.Id_tipo_autorizacion_municipal, Tipos_Autorizacion_Municipal_Idiomas.nombre, Tipos_Wizard_Documentos_Grupos_Tematicos.Id_Tipo_Grupo_Tematico  ")
            oSB.Append(" FROM (Tipos_Autorizacion_Municipal_Idiomas INNER JOIN Tipos_Autorizacion_Municipal On Tipos_Autorizacion_Municipal_Idiomas.Id_tipo_autorizacion_municipal = Tipos_Autorizacion_Municipal.Id_tipo_autorizacion_municipal) ")
            oSB.Append(" INNER Join Tipos_Wizard_Documentos_Grupos_Tematicos On Tipos_Autorizacion_Municipal_Idiomas.Id_tipo_autorizacion_municipal = Tipos_Wizard_Documentos_Grupos_Tematicos.id_tipo_autorizacion_Municipal ")
            oSB.Append(" WHERE ( ")
            oSB.Append("((Tipos_Autorizacion_Municipal_Idiomas.id_idioma = " & iIdIdioma.ToString() & " )) And ((Tipos_Autorizacion_Municipal.fecha_final) Is Null)) ")
            oSB.Append(" And Tipos_Wizard_Documentos_Grupos_Tematicos.Id_Tipo_Grupo_Tematico= " & iIdGrupoTematico.ToString() & "")

            Return oSB.ToString()

        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Builds the SQL for the thematic groups of one root that have no Fecha_Final, with names in
    ''' the given language. The ids are embedded in the text as numbers.
    ''' </summary>
    Private Function sQueryTiposGruposTematicosSegunGrupoRaiz(ByVal iIdGrupoRaiz As Integer, ByVal iIdIdioma As Integer)
        Try
            Dim oSB As New System.Text.StringBuilder(168)

            oSB.Append(" Select Tipos_Wizard_Grupos_Raiz_Tematicos.Id_Tipo_Grupo_Tematico, Tipos_Wizard_Grupos_Tematicos_Idiomas.Nombre ")
            oSB.Append(" From Tipos_Wizard_Grupos_Raiz_Tematicos INNER Join ")
            oSB.Append(" Tipos_Wizard_Grupos_Tematicos_Idiomas On Tipos_Wizard_Grupos_Raiz_Tematicos.Id_Tipo_Grupo_Tematico = Tipos_Wizard_Grupos_Tematicos_Idiomas.Id_Tipo_Grupo_Tematico")
            oSB.Append(" Where  Tipos_Wizard_Grupos_Raiz_Tematicos.Fecha_Final Is null ")
            oSB.Append("  And  (Tipos_Wizard_Grupos_Tematicos_Idiomas.Id_Idioma = " & iIdIdioma.ToString() & " )  ")
            oSB.Append(" And (Tipos_Wizard_Grupos_Raiz_Tematicos.Id_Tipo_Grupo_Raiz= " & iIdGrupoRaiz.ToString & ")")

            Return oSB.ToString()

        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Column order matters: CargarGrid and the grid use several columns by position. Position 0 is
    ''' the title id, 1 the phase id, 2 and 3 the phase name, and 4 the document name with two
    ''' leading spaces. Obligatorio starts empty, and the two amounts come through STR() as text, so
    ''' words can be written into them later. Rows are ordered by phase order, which the colour
    ''' banding relies on to keep each phase's rows together.
    ''' </summary>
    Private Function sQueryTiposAutorizacionMunicipalGruposTematicosDocumentos(ByVal iIdGrupoTematico As Integer, ByVal iIdAutorizacionMunicipal As Integer, ByVal iIdIdioma As Integer) As String
        Try
            '01/06/2011 tramite variable. inserto los campos comvisado y comrexistro
            Dim oSB As New System.Text.StringBuilder(168)
            oSB.Append(" Select TIPOS_Documentos_Titulos.Id_Tipo_Documento_Titulo,Tipos_Wizard_Fases.id_tipo_fase, Tipos_Wizard_Fases_Idiomas.Nombre As Fase,Tipos_Wizard_Fases_Idiomas.Nombre As [Tipo de Documentacion], '  ' + TIPOS_Documentos_Titulos_Idiomas.Nombre As Documento, '' as Obligatorio, str(Tipos_Wizard_Documentos_Grupos_Tematicos.Visado) as comvisado, str(Tipos_Wizard_Documentos_Grupos_Tematicos.Rexistro) as comrexistro,    Tipos_Wizard_Documentos_Grupos_Tematicos.visado_obrigatorio, Tipos_Wizard_Documentos_Grupos_Tematicos.rexistro_obrigatorio, Url_Tramite_Web, solo_modificados ")
            oSB.Append(" FROM(((Tipos_Wizard_Documentos_Grupos_Tematicos INNER JOIN TIPOS_Documentos_Titulos ")
            oSB.Append(" On Tipos_Wizard_Documentos_Grupos_Tematicos.id_tipo_documento_titulo = TIPOS_Documentos_Titulos.Id_Tipo_Documento_Titulo) ")
            oSB.Append(" INNER Join TIPOS_Documentos_Titulos_Idiomas On TIPOS_Documentos_Titulos.Id_Tipo_Documento_Titulo = TIPOS_Documentos_Titulos_Idiomas.Id_Tipo_Documento_Titulo) ")
            oSB.Append(" INNER Join Tipos_Wizard_Fases On Tipos_Wizard_Documentos_Grupos_Tematicos.Id_Tipo_Fase = Tipos_Wizard_Fases.Id_Tipo_Fase) ")
            oSB.Append(" INNER Join Tipos_Wizard_Fases_Idiomas On Tipos_Wizard_Fases.Id_Tipo_Fase = Tipos_Wizard_Fases_Idiomas.Id_Tipo_Fase ")
            oSB.Append(" WHERE  ")
            oSB.Append(" Tipos_documentos_titulos_idiomas.id_idioma = " & iIdIdioma.ToString() & "  And  Tipos_Wizard_Fases_Idiomas.id_idioma= " & iIdIdioma.ToString() & "  ")
            oSB.Append(" And id_tipo_Grupo_tematico= " & iIdGrupoTematico.ToString)
            oSB.Append(" And Id_tipo_autorizacion_municipal = " & iIdAutorizacionMunicipal.ToString())
            ' Outside TORNERA, only documents marked siempre_activo_gestion are offered,
            ' and title type 219 is left out. Otherwise, documents with a fecha_final are left
            ' out.
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                oSB.Append(" And siempre_activo_gestion=1 And TIPOS_Documentos_Titulos.Id_Tipo_Documento_Titulo<> " & 219)
            Else
                oSB.Append(" And Tipos_documentos_titulos.fecha_final Is Null ") ' Se excluye los documentos con fecha final
            End If

            oSB.Append(" order by Tipos_Wizard_Fases.orden, Tipos_Wizard_Documentos_Grupos_Tematicos.orden ")
            Return oSB.ToString()

        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' In normal mode a click on another root label only explains, in a dialog, that changing the
    ''' type requires a Comunicación de Encomenda. In the encomenda modes it does nothing.
    ''' </summary>
    Private Sub LabelGrupoRaiz2_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LabelGrupoRaiz2.Click
        Try
            If Not m_bModoComunicacionsoloEncomenda And Not m_bModoTrabajosyComunicacionEncomenda Then
                MensajeCambioTipoobraTramitacionMunicipal()
            End If
        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Private Sub LabelGrupoRaiz3_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LabelGrupoRaiz3.Click
        Try
            If Not m_bModoComunicacionsoloEncomenda And Not m_bModoTrabajosyComunicacionEncomenda Then
                MensajeCambioTipoobraTramitacionMunicipal()
            End If

        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' The text is in Galician when the UI language is Galician and in Spanish otherwise. The
    ''' procedure is named only when a procedure with an id above 0 is selected. The dialog is modal
    ''' and is disposed after it closes, and the shown text is returned.
    ''' </summary>
    Private Function MensajeCambioTipoobraTramitacionMunicipal() As String '27/04/07
        Dim frInfo As FormInformacion
        Dim sMensaje As String
        Try
            If ResourcesPool.ActualLanguage = Generic.Resources.LanguagesClass.Languages.Galician Then ' 15/04/2013
                If Not Me.WinComboBoxTiposAutorizacionMunicipal.SelectedValue Is Nothing AndAlso Me.WinComboBoxTiposAutorizacionMunicipal.SelectedValue > 0 Then ' 23/01/2013
                    sMensaje = "Estás nun expediente de " + Me.WinComboBoxTiposGruposTematicos.Text + " para unha " + Me.WinComboBoxTiposAutorizacionMunicipal.Text + ". Para cambiar o tipo de expediente ou o tipo de trámite municipal debes enviar una Comunicación de Encomenda ao Colexio "
                Else
                    sMensaje = "Estás nun expediente de " + Me.WinComboBoxTiposGruposTematicos.Text + ". Para cambiar o tipo de expediente debes enviar una Comunicación de Encomenda al Colexio "
                End If

            Else
                If Not Me.WinComboBoxTiposAutorizacionMunicipal.SelectedValue Is Nothing AndAlso Me.WinComboBoxTiposAutorizacionMunicipal.SelectedValue > 0 Then
                    sMensaje = "Estás en un expediente " + Me.WinComboBoxTiposGruposTematicos.Text + " para una " + Me.WinComboBoxTiposAutorizacionMunicipal.Text + ". Para cambiar el tipo de obra o el tipo de trámite municipal debes enviar una Comunicación de Encomenda al Colexio "
                Else
                    sMensaje = "Estás en un expediente de " + Me.WinComboBoxTiposGruposTematicos.Text + ". Para cambiar el tipo de expediente debes enviar una Comunicación de Encomenda al Colexio "
                End If
            End If

            frInfo = New FormInformacion("Información", sMensaje)
            frInfo.ShowCheck = False
            frInfo.ShowCancel = False
            frInfo.ShowIcon = True
            frInfo.Height = 300

            frInfo.ChangeColor()
            frInfo.ColorFondo = Me.BackColor
            frInfo.ColorCabecera = Color.DarkGray
            frInfo.ChangeLanguage(ResourcesPool.Manager)
            frInfo.ShowDialog()
            Me.Refresh()
            frInfo.Dispose()
            Return sMensaje
        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function


    ''' <summary>
    ''' Hovering over any root label sets the whole form's cursor to a hand.
    ''' </summary>
    Private Sub label_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles LabelGrupoRaiz2.MouseHover, LabelGrupoRaiz3.MouseHover, labelGrupoRaiz1.MouseHover

        Try
            Me.Cursor = Cursors.Hand
        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
    ''' <summary>
    ''' Works like WinLinkLabeInfo_LinkClicked, with three differences. The observaciones come from
    ''' a Tipos_Wizard_Grupos_Tematicos table fetched through CacheBDCliente into a new DataSet. The
    ''' icon comes from the overload that takes the enum, which does not touch WinPictureFase.
    ''' Errors are rethrown instead of being shown.
    ''' </summary>
    Private Sub WinLabelTramite_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles WinLabelTramite.LinkClicked

        Dim oCache As New CacheBDCliente
        Dim dSet As New DataSet
        Try
            Dim sObservaciones As String
            If Me.m_iIdGrupoTematico = -1 Then
                Exit Sub
            End If
            sObservaciones = CType(oCache.DameTabla(dSet, "Tipos_Wizard_Grupos_Tematicos").Select("Tipos_Wizard_Grupos_Tematicos.id_tipo_grupo_tematico=" & Me.m_iIdGrupoTematico)(0).Item("observaciones"), String)

            Dim frInfo As New FormInformacion(Me.WinLabelTramite.Text, sObservaciones)
            If sObservaciones <> "" Then
                frInfo.ShowCancel = False
                frInfo.ShowCheck = False
                frInfo.Height = 500
                frInfo.IconImage = CargarImagenSegunGrupoTematico(CType(Me.m_iIdGrupoTematico, ComponentesDeServidor.Constantes.tiposGrupostematicos))
                frInfo.ColorLabel = Color.Black
                frInfo.ShowDialog()
            End If

        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Maps the enum values to the same image keys as the overload without arguments, but only
    ''' returns the key and does not change any control.
    ''' </summary>
    Private Function CargarImagenSegunGrupoTematico(ByVal iIdGrupoTematico As ComponentesDeServidor.Constantes.tiposGrupostematicos) As String
        Dim sImagen As String

        Try
            Select Case iIdGrupoTematico ' 26/04/2013
                Case ComponentesDeServidor.Constantes.tiposGrupostematicos.Construccion
                    sImagen = "imgasistenteconstruccion"
                Case ComponentesDeServidor.Constantes.tiposGrupostematicos.Demoliciones
                    sImagen = "imgAsistenteDemolicion"
                Case ComponentesDeServidor.Constantes.tiposGrupostematicos.Urbanizacion
                    sImagen = "imgasistenteconstruccion"
                Case ComponentesDeServidor.Constantes.tiposGrupostematicos.Otrostrabajos
                    sImagen = "imgAsistenteotrostrabajos"
                Case ComponentesDeServidor.Constantes.tiposGrupostematicos.Planeamiento
                    sImagen = "imgAsistenteurbanismo"
                Case ComponentesDeServidor.Constantes.tiposGrupostematicos.Planeamiento
                    sImagen = "imgAsistenteurbanismo"
                Case Else
                    sImagen = "imgasistenteconstruccion"
            End Select

            Return sImagen
        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Opens the address held in the UrlTramitacionTraballos application setting, with iNumPasos
    ''' appended, through IOUtils.StartFile.
    ''' </summary>
    Private Sub picHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picHelp.Click
        Dim sUrl As String
        Dim iNumPasos As Integer
        Try
            sUrl = System.Configuration.ConfigurationSettings.AppSettings.Get("UrlTramitacionTraballos") & iNumPasos
            IOUtils.StartFile(sUrl)
        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' A click on the phase picture opens the same group information as the procedure label. That
    ''' handler does not use its sender or arguments, so Nothing is passed for both.
    ''' </summary>
    Private Sub WinPictureFase_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinPictureFase.Click
        Try
            WinLabelTramite_LinkClicked(Nothing, Nothing)
        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Root groups used by the pane click handlers and by the group-table cache keys. The values 1
    ''' to 3 are the ids passed as Id_Tipo_Grupo_Raiz in the group query.
    ''' </summary>
    Private Enum tiposGrupostematicosRaiz
        Construccion = 1
        Planeamiento = 2
        Otrostrabajos = 3
    End Enum
End Class
