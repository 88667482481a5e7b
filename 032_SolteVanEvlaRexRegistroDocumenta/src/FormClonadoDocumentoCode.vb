' Drives the document-cloning dialog. It reads the expediente and document ids from
' FormClonadoDocumento and fills lookup tables from the client cache. It then builds in-memory
' tables for building phases, document attributes and modification types, and binds them to the
' form's grids and combos. Picking a title looks up its work type, which decides whether the
' phases group is shown and seeded with the title's default groups, and the attribute rows are
' rebuilt for that title. Saving runs the required-field, modification-type and physical-document
' checks, passes the three tables to Documento.ClonarDocumento and appends the returned id to
' IdDocumentoClonado before clearing the inputs for another clone. The Friend flag m_bLanzarEvento
' gates the change handlers so that check states set by code do not trigger them again, and most
' methods log unexpected errors once and rethrow them as LogSavedException.
Imports System.Text
Imports System.Windows.Forms
Imports System.Configuration
Imports Gui
Imports Gui.Forms
Imports Generic.Resources
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Security.Authorize
Imports SolteVan.EvlaRex.Seguridad


''' <summary>
''' Controller paired with the one FormClonadoDocumento instance given to the constructor. The
''' Friend and Public members are the ones reachable from outside this class, and the Private ones
''' are helpers called from within it.
''' </summary>
Public Class FormClonadoDocumentoCode
    ''' <summary>
    ''' Window sizes applied when a title is chosen. Both widths are 840, so only the height varies:
    ''' 480 when a building-work title shows the phases group outside TORNERA, and 266 in every
    ''' other case, including Load.
    ''' </summary>
    Private Const ANCHO_FRM_EXTENDIDO As Integer = 840
    Private Const ANCHO_FRM_CONTRAIDO As Integer = 840
    Private Const ALTO_FRM_EXTENDIDO As Integer = 480
    Private Const ALTO_FRM_CONTRAIDO As Integer = 266


    ''' <summary>
    ''' Work-type id compared with the id_Tipo_Trabajo of the selected title in
    ''' comboTrabajoDe_SelectedValueChanged. A title with this value gets the phases group, and the
    ''' same value is passed to AddTable when the phases query is configured.
    ''' </summary>
    Private Const TRABAJO_DE_EDIFICACIO As Integer = 1
    ''' <summary>
    ''' Name of the phases table inside m_dSetFases. The grid binding, the AcceptChanges before
    ''' saving and the ClonarDocumento call all reach the table by this key, and the same name is
    ''' given to the data manager.
    ''' </summary>
    Private Const TABLA_DOCUMENTOS_FASES_EDIFICACION As String = "Documentos_Fases_Edificacion"
    Private Const TIPOS_FASES_GRUPOS As String = "Tipos_Fases_Edificacion"
    Private Const TIPOS_FASES_GRUPOS_IDIOMAS As String = "Tipos_Fases_Edificacion_Idiomas"
    Private Const TIPOS_FASES_EN_GRUPO As String = "Tipos_Fases_Edificacion_Grupos"
    ''' <summary>
    ''' Keys under which CargarTablasTipos stores its cached lookup tables in m_dSetTipos.
    ''' bCargarCombo and ConfiguracionGridFases find the combo and grid sources by these same names,
    ''' so renaming only one side leaves a combo or grid column without data.
    ''' </summary>
    Private Const TIPOS_FASES_COMBO As String = "Tipos_Fases_Combo"
    Private Const TIPOS_GRUPOS_COMBO As String = "Tipos_Grupos_Combo"
    Private Const TIPOS_FASES_GRUPOS_GRID As String = "Tipos_Fases_Grupos_Grid"
    Private Const TIPOS_DOCUMENTOS_TITULOS As String = "tipos_documentos_titulos"
    Private Const TIPOS_DOCUMENTOS_ATRIBUTOS As String = "tipos_documentos_atributos"
    Private Const BAREMACION_FASES As String = "Baremacion_Fases"
    ''' <summary>
    ''' Its value matches the literal table name used in CargarTablasTipos for the delegations
    ''' query, which is how the ComboBoxEntregadoEn binding in the Load handler finds that table.
    ''' </summary>
    Private TIPOS_DELEGACIONES_FISICAS As String = "TIPOS_DELEGACIONES_FISICAS"

    ''' <summary>
    ''' Zero-based positions of the columns of the phases table. SetColumnCellType and
    ''' Binder.InternalColumns take these positions directly, while width and hide calls add one:
    ''' for example, Porcentaje is data column 4 and grid column 5. AnadirGrupo fills new rows by
    ''' the same positions.
    ''' </summary>
    Private Enum iColumnasFases
        NumeroColumnasFases = 6
        Id_Expediente = 0
        Id_Documento = 1
        id_Fase = 2
        Instalacion = 3
        Porcentaje = 4
        Grupo = 5
    End Enum

    ''' <summary>
    ''' Values passed to SetColWidth for the four visible phase columns. The two id columns are
    ''' hidden and get no width.
    ''' </summary>
    Private Enum iColumnasFasesWidth
        id_Fase = 200
        Instalacion = 40
        Porcentaje = 50
        Grupo = 200
    End Enum

    ''' <summary>
    ''' Zero-based positions in m_dTableAtributos, in the order the columns are added in
    ''' InicializaDTableAtributos. Position 3, named Nombre here, is the column called Atributo in
    ''' the table.
    ''' </summary>
    Private Enum iColumnsAtributos
        id_Expediente = 0
        id_Documento = 1
        id_Atributo = 2
        Nombre = 3
        Valor = 4
    End Enum

    ''' <summary>
    ''' Only Nombre and Valor are passed to SetColWidth, and the zero entries belong to columns that
    ''' RellenarAtributos hides. Nombre's width also sets the horizontal offset of CheckBoxITE in
    ''' ComprobarCheckBoxAtributos.
    ''' </summary>
    Private Enum iColumnsAtributosWidth
        id_Expediente = 0
        id_Documento = 0
        id_Atributo = 0
        Nombre = 110
        Valor = 70
    End Enum

    Private Const CAMPO_ID_EXPEDIENTE As String = "Id_Expediente"
    Private Const CAMPO_ID_DOCUMENTO As String = "Id_Documento"
    Private Const CAMPO_ID_FASE As String = "Id_Fase"
    Private Const CAMPO_INSTALACION As String = "Instalacion"
    Private Const CAMPO_PORCENTAJE As String = "Porcentaje"
    Private Const CAMPO_GRUPO As String = "Grupo"
    Private Const ID_ATRIBUTO As String = "Id_Atributo"
    Private Const NOMBRE As String = "Nombre"
    Private Const ID_FASE As String = "Id_Fase"
    Private Const ID_GRUPO As String = "Id_Grupo"
    Private Const ES_GRUPO As String = "Es_Grupo"
    Private Const ID_ENTIDAD_DELEGACION As String = "Id_Entidad_Delegacion"
    Private Const CODIGO_DELEGACION As String = "Codigo_Delegacion"
    ''' <summary>
    ''' Defaults for a phase row added by AnadirGrupo: installation flag 0 and percentage 100. The
    ''' two bounds are strings because one is handed to the data manager as a default value and both
    ''' go through CInt for ValidaDatos, giving an inclusive range of 0 to 100.
    ''' </summary>
    Private Const INSTALACION_DEFECTO_FASE As Byte = 0
    Private Const PORCENTAJE_DEFECTO_FASE As Single = 100
    Private Const PORCENTAJE_MAXIMO_FASE As String = "100"
    Private Const PORCENTAJE_MINIMO_FASE As String = "0"

    ''' <summary>
    ''' Display format for the percentage column: a stored 100 shows as 100.00 and 1234.5 as
    ''' 1,234.50, with the separators taken from the current culture.
    ''' </summary>
    Private Const FORMATO_GRID_CELDA_MONETARIA_EDICION As String = "#,##0.00"


    ''' <summary>
    ''' Resource keys that ResourcesPool.GetString turns into message text in the current language.
    ''' </summary>
    Private Const m_MESSAGE_SAVE_CHANGES_OK_KEY As String = "TextMessageSaveChangesOk"
    Private Const m_MESSAGE_FASES_EXISTE_BAREMACION As String = "TextMessageFasesExisteBaremacion"
    Private Const m_MESSAGE_FASES_PORCENTAJE_INCORRECTO As String = "TextMessageFasesPorcentajeIncorrecto"

    ''' <summary>
    ''' Copied from the form at the start of Load and used as filters when the phases query is
    ''' configured, so they must be set before InicializaDataSetFases runs. The municipality check
    ''' and the clone call also read them.
    ''' </summary>
    Private m_iIdExpediente As Integer
    Private m_iIdDocumento As Integer
    Private m_iMaximaFase As Integer

    ''' <summary>
    ''' The form this controller drives. Every read and write of a control or of the form's id
    ''' properties goes through this reference.
    ''' </summary>
    Private m_frmFormClonado As FormClonadoDocumento

    ''' <summary>
    ''' m_dSetTipos holds the cached lookup tables and is replaced on every CargarTablasTipos call.
    ''' m_dSetFases holds the single phases table bound to gridfases, and m_dTableAtributos is bound
    ''' to gridAtributos. The modification-types table receives at most one row, built on save.
    ''' </summary>
    Private m_dSetTipos As DataSet
    Private m_dSetFases As DataSet
    Private m_dTableAtributos As DataTable
    Private m_dTableDocumentosTiposModificaciones As DataTable

    Private m_dTableDelegacionEntrega As DataTable

    ''' <summary>
    ''' Description of the phases query (table, columns and filters), built by
    ''' ConfiguracionConsultaDinamicaFases and read by DameDocumentoFases, which then stores the
    ''' loaded table back in its dTable property.
    ''' </summary>
    Private oTablesManagerData As Generic.DataManager.Client.TablesManagerData
    ''' <summary>
    ''' Starts False, so the gated handlers do nothing until the end of Load sets it True. Code that
    ''' changes check boxes sets it False around the change so the handlers skip.
    ''' comboTrabajoDe_SelectedValueChanged sets it True in its Finally block.
    ''' </summary>
    Friend m_bLanzarEvento As Boolean

    ''' <summary>
    ''' Language seen at the last ChangeLanguage call, plus flags telling whether a language load
    ''' has happened and whether Load has finished. Together they decide when ChangeLanguage reloads
    ''' the lookup tables.
    ''' </summary>
    Private m_iCurrentLanguage As Generic.Resources.LanguagesClass.Languages
    Private m_bLenguajeCargado As Boolean
    Private m_bformload As Boolean
    ''' <summary>
    ''' Set once during Load from a configured switch-over date. When True, the alternative group of
    ''' modification controls is shown, validated in ComprobarTiposModificaciones and copied into
    ''' the modification-types row on save.
    ''' </summary>
    Private m_bNuevoCalculoTrabajos As Boolean


    ''' <summary>
    ''' Only stores the form and the language active at construction. Data loading waits for
    ''' FormClonadoDocumento_Load, which reads the ids from the form, and the ByRef form is read but
    ''' never reassigned.
    ''' </summary>
    Public Sub New(ByRef frm As FormClonadoDocumento)
        Try

            Me.m_frmFormClonado = frm
            Me.m_iCurrentLanguage = ResourcesPool.ActualLanguage
        Catch exLog As LogSavedException
            ' It has already been logged, so just relanch
            Throw exLog
        Catch ex As Exception
            ' Logging pattern used throughout. A LogSavedException is rethrown untouched; any
            ' other exception is logged once remotely and replaced by a LogSavedException, so an
            ' error reaches the remote log only once as it travels up the calls.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub


#Region "Form handling code"


    ''' <summary>
    ''' Load order matters. The ids feed the phases filters, and the working date set by
    ''' SeleccionarValoresTrabajoUsuario filters the titles loaded next. CargarTablasTipos must fill
    ''' m_dSetTipos before the grid and combos bind to it, and the attribute table must exist before
    ''' InicializaAtributos fills it.
    ''' </summary>
    Friend Sub FormClonadoDocumento_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try

            Me.m_iIdExpediente = m_frmFormClonado.IdExpediente
            Me.m_iIdDocumento = m_frmFormClonado.IdDocumento

            ' Edit mode is what checkboxITE_CheckedChanged and PresentarCheckBoxAtributo test
            ' before letting CheckBoxITE change or accept attribute values.
            Me.m_frmFormClonado.ChangeDisplayMode(DisplayModes.Edit)

            ' Outside TORNERA the entry date picker takes the user's working date before any title
            ' query reads it; under TORNERA it keeps its current value.
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                Me.SeleccionarValoresTrabajoUsuario()
            End If


            ' Load the set for grid
            Me.CargarTablasTipos()

            ' Decides here, before anything is bound, which of the two groups of modification-type
            ' controls is visible for the rest of the session.
            Me.ComprobacionControlesNuevosDocumentos()

            ' The phases table is loaded and emptied before the grid is configured, because
            ' ConfiguracionGridFases binds to it and points two of its columns at tables in
            ' m_dSetTipos.
            Me.InicializaDataSetFases()
            Me.ConfiguracionGridFases()

            Me.bCargarCombo(m_frmFormClonado.comboFases, Me.TIPOS_FASES_COMBO, Me.NOMBRE, Me.ID_FASE)

            ' Binds the delivery combo before ComprobarMostrarDelegacionEntrega tries to preselect
            ' the user's delegation in it.
            Me.bCargarCombo(Me.m_frmFormClonado.ComboBoxEntregadoEn, TIPOS_DELEGACIONES_FISICAS, CODIGO_DELEGACION, ID_ENTIDAD_DELEGACION)


            Me.ComprobarMostrarDelegacionEntrega()


            'Rellenamos el combo de tipos de documento
            RellenarComboTituloDocumento()

            ' InicializaDTableAtributos creates the empty table that InicializaAtributos then
            ' copies and refills; the copy step needs an existing table.
            Me.InicializaDTableAtributos()
            Me.InicializaAtributos()

            ' The modification-types table starts empty. Its single row is only created by
            ' ActualizarInfoTiposDocumentoModificaciones during a save.
            Me.InicializaDTableDocumentosTiposModificaciones()

            ' These resets run while m_bLanzarEvento is still False, so the gated handlers ignore
            ' the change events they raise. The form starts with no title, no surfaces flag and
            ' nothing ticked.
            Me.m_frmFormClonado.TextoBoxTituloComplementario.Text = ""
            CType(Me.m_frmFormClonado.checkSuperficies, CheckBox).Checked = False
            CType(Me.m_frmFormClonado.CheckBoxNuevoDocumento, CheckBox).Checked = False

            Me.m_frmFormClonado.groupFasesGrupos.Visible = False
            m_frmFormClonado.comboTitulo.SelectedValue = Nothing
            m_frmFormClonado.SetResourceKeys()
            ' Tool tips are set after SetResourceKeys so they use the current language's texts;
            ' ChangeLanguage calls ConfigurarToolTip again when the language changes.
            ConfigurarToolTip()

            ' Under TORNERA the entry date cannot be edited and the attributes grid is hidden.
            ' Both branches start the form at the collapsed height of 266.
            If SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                m_frmFormClonado.Size = New Size(ANCHO_FRM_CONTRAIDO, ALTO_FRM_CONTRAIDO)
                m_frmFormClonado.dtPickerFechaEntrada.ChangeDisplayMode(Gui.DisplayModes.View)
                m_frmFormClonado.gridAtributos.Visible = False

            Else
                m_frmFormClonado.Size = New Size(ANCHO_FRM_CONTRAIDO, ALTO_FRM_CONTRAIDO)
            End If
            ' Set last, so a failure anywhere in Load leaves the handlers gated and ChangeLanguage
            ' treating the form as not yet loaded.
            m_bformload = True
            m_bLanzarEvento = True

        Catch exLog As LogSavedException
            ' It has already been logged, so just relanch
            Throw exLog

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Save path. The checks run in sequence, and each one shows its own message and returns False,
    ''' which stops the save with nothing written. Only after all of them pass are the pending table
    ''' edits committed, the modification row refreshed from the check boxes and the clone requested
    ''' from the server component.
    ''' </summary>
    Friend Sub buttonGuardar_Click()
        Try
            Dim oDocumento As SolteVan.ComponentesDeServidor.RegistroDocumental.Documento


            'FASE 2
            '*************************************************************************

            oDocumento = New ComponentesDeServidor.RegistroDocumental.Documento()

            ' Comprobaciones Requeridas
            '--------------------------
            If Me.ComprobarCamposObligatorios() Then
                ' Runs only when the required fields passed, and checks whichever pair of
                ' modification check boxes matches m_bNuevoCalculoTrabajos.
                If Me.ComprobarTiposModificaciones() Then

                    If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                        ' Outside TORNERA the physical-document rule can still stop the save. Exit
                        ' Sub happens before the wait cursor is set, so no cursor needs restoring.
                        If ComprobarDocumentoFisicoPermitido() = False Then Exit Sub
                    End If

                    'Procedemos a clonar el Documento con su información;
                    Me.m_frmFormClonado.Cursor = Cursors.WaitCursor

                    ' AcceptChanges turns added and edited rows into unchanged ones and removes
                    ' rows marked as deleted, so the tables handed to ClonarDocumento contain just
                    ' the rows the grids show.
                    Me.m_dSetFases.Tables(TABLA_DOCUMENTOS_FASES_EDIFICACION).AcceptChanges()

                    Me.m_dTableAtributos.AcceptChanges()
                    ' Must run before the call below, because it writes the current check-box
                    ' state into one of that call's arguments.
                    Me.ActualizarInfoTiposDocumentoModificaciones()

                    ' The entry date is cut to its date part by a round trip through
                    ' ToShortDateString and CDate in the current culture. When the delivery combo
                    ' is hidden and nothing is selected, CType(Nothing, Integer) gives 0. The
                    ' returned id is appended to IdDocumentoClonado, so several clones saved in
                    ' one session are all collected there.
                    Me.m_frmFormClonado.IdDocumentoClonado.Add(oDocumento.ClonarDocumento(Me.m_iIdExpediente, Me.m_iIdDocumento, ResourcesPool.ActualLanguage, New Generic.ServiceComponents.Number(Me.m_frmFormClonado.comboTitulo.SelectedValue), _
                                                Me.m_frmFormClonado.comboTitulo.Text, Me.m_frmFormClonado.TextoBoxTituloComplementario.Text, CDate(Me.m_frmFormClonado.dtPickerFechaEntrada.Value.ToShortDateString), Me.m_dSetFases.Tables(TABLA_DOCUMENTOS_FASES_EDIFICACION), Me.m_dTableAtributos, CType(Me.m_frmFormClonado.checkSuperficies, CheckBox).Checked, Me.m_dTableDocumentosTiposModificaciones, _
                                                CType(Me.m_frmFormClonado.ComboBoxEntregadoEn.SelectedValue, Integer), New Object() {EstadoDeUsuario.UsuarioConectado}))


                    ' After a successful clone the cancel button takes the finish text, and
                    ' ResetTitulo clears title, phases and attributes for another clone. The
                    ' modification-types row is kept, so the next save updates row 0 instead of
                    ' adding one.
                    Me.m_frmFormClonado.Cursor = Cursors.Default
                    Me.m_frmFormClonado.buttonCancelar.Text = ResourcesPool.GetString("TextFinalizar")
                    Me.ResetTitulo()
                    Me.m_frmFormClonado.buttonCancelar.Focus()

                End If
            End If


        Catch exLog As LogSavedException
            ' The Finally block is empty, so the wait cursor set before the clone is restored
            ' separately in each catch path.
            Me.m_frmFormClonado.Cursor = Cursors.Default
            ' It has already been logged, so just relanch
            Throw exLog

        Catch ex As Exception
            ' Mensaje advertencia
            Me.m_frmFormClonado.Cursor = Cursors.Default
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally

        End Try

    End Sub
    ''' <summary>
    ''' Turns the tool tips back on with a display time of 30000 ms, that is 30 seconds. Any
    ''' exception is swallowed, so a tool tip problem never reaches the caller.
    ''' </summary>
    Friend Sub ReactivarToolTip()
        Try
            Me.m_frmFormClonado.ToolTipDoc.Active = True
            Me.m_frmFormClonado.ToolTipDoc.AutoPopDelay = 30000
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Attaches formatted, language-dependent help texts to the modification check boxes and radio
    ''' buttons. It is called at Load and on a language change, and like ReactivarToolTip it ignores
    ''' any exception.
    ''' </summary>
    Private Sub ConfigurarToolTip()

        Try
            Me.m_frmFormClonado.ToolTipDoc.SetToolTip(Me.m_frmFormClonado.CheckBoxCambiosEdif, Utilidades.FormateoToolTip(ResourcesPool.GetString("TextToolTipCambiosAfectanEdificacion")))
            Me.m_frmFormClonado.ToolTipDoc.SetToolTip(Me.m_frmFormClonado.CheckBoxCambiosNonEdif, Utilidades.FormateoToolTip(ResourcesPool.GetString("TextToolTipCambiosNoAfectanEdificacion")))
            Me.m_frmFormClonado.ToolTipDoc.SetToolTip(Me.m_frmFormClonado.CheckBoxModificacions, Utilidades.FormateoToolTip(ResourcesPool.GetString("TextToolTipModificacionesDocumentacionVisada")))
            Me.m_frmFormClonado.ToolTipDoc.SetToolTip(Me.m_frmFormClonado.CheckBoxNuevoDocumento, Utilidades.FormateoToolTip(ResourcesPool.GetString("TextToolTipNovoDocumento")))
            Me.m_frmFormClonado.ToolTipDoc.SetToolTip(Me.m_frmFormClonado.CheckBoxAdicional, Utilidades.FormateoToolTip(ResourcesPool.GetString("TextToolTipDocumentacionAdicional")))
            Me.m_frmFormClonado.ToolTipDoc.SetToolTip(Me.m_frmFormClonado.rbtModificacionesNoSustanciales, Utilidades.FormateoToolTip(ResourcesPool.GetString("TextToolTipCambiosNoSubstanciales")))
            Me.m_frmFormClonado.ToolTipDoc.SetToolTip(Me.m_frmFormClonado.rbtModificacionesSustanciales, Utilidades.FormateoToolTip(ResourcesPool.GetString("TextToolTipCambiosSubstanciales")))
            Me.m_frmFormClonado.ToolTipDoc.AutoPopDelay = 30000

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Clears title, phases, phase combo, complementary title and attributes, then rebuilds the
    ''' attribute rows. With no title selected, the search text in InicializaAtributos becomes ",,",
    ''' so apart from lists containing ",," only attributes with a null or empty title list remain.
    ''' Because the table was just cleared, every Valor starts empty, and the Finally block always
    ''' restores the default cursor.
    ''' </summary>
    Private Sub ResetTitulo()
        Try
            Me.m_frmFormClonado.comboTitulo.SelectedValue = Nothing
            Me.m_dSetFases.Tables(TABLA_DOCUMENTOS_FASES_EDIFICACION).Rows.Clear()
            Me.m_dSetFases.AcceptChanges()

            Me.m_frmFormClonado.comboFases.SelectedValue = Nothing
            Me.m_frmFormClonado.TextoBoxTituloComplementario.Text = ""

            Me.m_dTableAtributos.Rows.Clear()
            Me.m_dTableAtributos.AcceptChanges()

            Me.InicializaAtributos()
            Me.RellenarAtributos()

        Catch exLog As LogSavedException
            ' It has already been logged, so just relanch
            Throw exLog

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            Me.m_frmFormClonado.Cursor = Cursors.Default

        End Try
    End Sub

    ''' <summary>
    ''' Reacts to a new title. It fetches the title row in the current language to get its
    ''' id_Tipo_Trabajo, empties the phases, shows or hides the phases group, resizes the form and
    ''' rebuilds the attributes for the title. Errors are shown in a message box rather than
    ''' rethrown. The Finally block sets m_bLanzarEvento to True even when it was False on entry and
    ''' the body was skipped, so one call re-enables every gated handler.
    ''' </summary>
    Friend Sub comboTrabajoDe_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim ocache As CacheBDCliente
        Dim dSet As DataSet
        Dim iTipoTrabajoSeleccionado As Integer

        Try
            If Me.m_bLanzarEvento Then

                dSet = New DataSet()
                ocache = New CacheBDCliente()

                With m_frmFormClonado
                    If Me.m_frmFormClonado.comboTitulo.SelectedValue IsNot Nothing Then
                        ' The filter embeds the title id as a number, so title 12 gives
                        ' tipos_documentos_titulos.id_tipo_documento_Titulo = 12 and only that
                        ' title's rows come back.
                        ocache.DameTablaEnIdioma(dSet, TIPOS_DOCUMENTOS_TITULOS, "Id_Tipo_Documento_Titulo", ResourcesPool.ActualLanguage, "tipos_documentos_titulos.id_tipo_documento_Titulo = " & New Generic.ServiceComponents.Number(Me.m_frmFormClonado.comboTitulo.SelectedValue).Value)
                        ocache = Nothing

                        If dSet.Tables(0).Rows.Count > 0 Then
                            iTipoTrabajoSeleccionado = dSet.Tables(TIPOS_DOCUMENTOS_TITULOS).Rows(0).Item("id_Tipo_Trabajo")
                            'Reset de la Tabla de  Fases
                            ResetDataSetFases()

                            ' Worked case: a title whose work type is 1 seeds its default groups
                            ' and, outside TORNERA, grows the form from 266 to 480 high. Type 10
                            ' and any other type keep 266, clear the surfaces check box and hide
                            ' the phases group.
                            Select Case iTipoTrabajoSeleccionado
                                Case 10 ' Visados

                                    If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                                        .Size = New Size(ANCHO_FRM_CONTRAIDO, ALTO_FRM_CONTRAIDO)
                                    Else
                                        .Size = New Size(ANCHO_FRM_CONTRAIDO, ALTO_FRM_CONTRAIDO)
                                    End If

                                    CType(.checkSuperficies, CheckBox).Checked = False
                                    .checkSuperficies.Visible = False
                                    .groupFasesGrupos.Visible = False

                                Case TRABAJO_DE_EDIFICACIO
                                    ' The phases table was emptied just above, so after this call
                                    ' it holds the title's default phase rows. AnadirGrupo reports
                                    ' any duplicate pair among them with a message.
                                    Me.AnadirGrupoSegunTitulo(.comboTitulo.SelectedValue)

                                    If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                                        .Size = New Size(ANCHO_FRM_CONTRAIDO, ALTO_FRM_EXTENDIDO)
                                    Else
                                        .Size = New Size(ANCHO_FRM_CONTRAIDO, ALTO_FRM_CONTRAIDO)
                                    End If

                                    CType(.checkSuperficies, CheckBox).Checked = False
                                    .checkSuperficies.Visible = True
                                    ' Under TORNERA the phases group stays hidden even for
                                    ' building work, while the surfaces check box is shown in both
                                    ' cases.
                                    If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                                        .groupFasesGrupos.Visible = True
                                    End If

                                Case Else
                                    If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                                        .Size = New Size(ANCHO_FRM_CONTRAIDO, ALTO_FRM_CONTRAIDO)
                                    Else
                                        .Size = New Size(ANCHO_FRM_CONTRAIDO, ALTO_FRM_CONTRAIDO)
                                    End If
                                    CType(.checkSuperficies, CheckBox).Checked = False
                                    .checkSuperficies.Visible = False
                                    .groupFasesGrupos.Visible = False

                            End Select
                        End If


                        ' Attribute rows are rebuilt for the new title. Values typed earlier
                        ' survive for attributes whose id is still listed, because
                        ' InicializaAtributos looks them up in a copy of the old table.
                        Me.InicializaAtributos()
                        ' The flag stays False until the Finally block, so the check-box changes
                        ' below do not run CompruebaCheckNuevoDocumento or
                        ' CompruebaCheckModificaciones.
                        Me.m_bLanzarEvento = False
                        CType(.CheckBoxNuevoDocumento, CheckBox).Checked = False
                        CType(.CheckBoxModificacions, CheckBox).Checked = False
                        ' For titles this utility reports as the named certificate type, the
                        ' modifications option is hidden and the new-document option is forced on,
                        ' which satisfies the rule that one of the two must be ticked.
                        If SolteVan.ComponentesDeServidor.Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra(CType(.comboTitulo.SelectedValue, Integer)) Then
                            m_frmFormClonado.CheckBoxModificacions.Visible = False
                            CType(m_frmFormClonado.CheckBoxModificacions, CheckBox).Checked = False
                            CType(m_frmFormClonado.CheckBoxNuevoDocumento, CheckBox).Checked = True
                        Else
                            .CheckBoxModificacions.Visible = True
                            CType(.CheckBoxModificacions, CheckBox).Checked = False
                        End If

                        ' Every title starts with the three sub check boxes unticked and hidden,
                        ' and with the substantial group hidden and its radio buttons cleared.
                        Me.OcultarCheckBoxesTipoModificaciones()
                        Me.OcultarMostrarGroupBoxSustancial(False)

                    Else
                        ' No title selected: the form collapses, surfaces is unticked and the
                        ' phases group is hidden. The phases rows themselves are not cleared on
                        ' this branch.
                        If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                            .Size = New Size(ANCHO_FRM_CONTRAIDO, ALTO_FRM_CONTRAIDO)
                        Else
                            .Size = New Size(ANCHO_FRM_CONTRAIDO, ALTO_FRM_CONTRAIDO)
                        End If
                        CType(.checkSuperficies, CheckBox).Checked = False
                        .groupFasesGrupos.Visible = False
                    End If

                    ' A separate check after the If, so that clearing the title also resets the
                    ' modification check boxes, which the Else branch above does not touch.
                    If .comboTitulo.SelectedValue Is Nothing Then
                        Me.m_bLanzarEvento = False
                        CType(.CheckBoxNuevoDocumento, CheckBox).Checked = False
                        CType(.CheckBoxModificacions, CheckBox).Checked = False
                        Me.OcultarCheckBoxesTipoModificaciones()
                        Me.OcultarMostrarGroupBoxSustancial(False)
                    End If
                End With
            End If

        Catch exLog As LogSavedException
            ' A LogSavedException shows its own message to the user. Any other exception is logged
            ' first and shown with the default error text, and nothing is rethrown from this
            ' handler.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            ' Mensaje advertencia
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            dSet = Nothing
            Me.m_bLanzarEvento = True
        End Try

    End Sub


    ''' <summary>
    ''' Drops the references to the lookup and phase data sets and sets the dialog result to OK.
    ''' Closed sets the same result, so DialogResult alone does not tell whether anything was
    ''' cloned; the ids in IdDocumentoClonado do.
    ''' </summary>
    Friend Sub buttonCancelar_click()
        Try
            If m_dSetTipos IsNot Nothing Then
                m_dSetTipos = Nothing
            End If

            If m_dSetFases IsNot Nothing Then
                m_dSetFases = Nothing
            End If

            Me.m_frmFormClonado.DialogResult = DialogResult.OK
        Catch exLog As LogSavedException
            ' It has already been logged, so just relanch
            Throw exLog

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Sets the same OK result as the cancel button.
    ''' </summary>
    Friend Sub Closed()
        Try
            Me.m_frmFormClonado.DialogResult = DialogResult.OK
        Catch exLog As LogSavedException
            ' It has already been logged, so just relanch
            Throw exLog

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

#End Region


#Region "Form modification and check code"

    ''' <summary>
    ''' Binds gridfases to the phases table. The id_Fase and Grupo cells are static cells that show
    ''' names looked up from m_dSetTipos by id, and they are read-only and disabled. The user can
    ''' therefore only tick Instalacion, type a percentage or delete rows.
    ''' </summary>
    Private Sub ConfiguracionGridFases()
        Try

            With m_frmFormClonado.gridfases


                .BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate)

                ' Rows cannot be added from the grid itself; AnadirGrupo switches EnableAddNew on
                ' only while it adds a row through the table.
                .EnableAddNew = False
                .EnableRemove = True
                .EnableEdit = True

                ' Se pasa la select a la grid
                .Bind(Me.m_dSetFases.Tables(TABLA_DOCUMENTOS_FASES_EDIFICACION))

                .SetColumnCellType(iColumnasFases.Id_Expediente, WinDataGrid.CellTypes.[Static])
                .SetColumnCellType(iColumnasFases.Id_Documento, WinDataGrid.CellTypes.[Static])
                .SetColumnCellType(iColumnasFases.id_Fase, WinDataGrid.CellTypes.[Static])
                .SetColumnCellType(iColumnasFases.Instalacion, WinDataGrid.CellTypes.CheckBox)
                .SetColumnCellType(iColumnasFases.Porcentaje, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(iColumnasFases.Grupo, WinDataGrid.CellTypes.[Static])


                ' The two id columns cannot be clicked, and they are also hidden further down.
                .Binder.InternalColumns(iColumnasFases.Id_Expediente).StyleInfo.Clickable = False
                .Binder.InternalColumns(iColumnasFases.Id_Documento).StyleInfo.Clickable = False


                '*********************************************************************************

                ' Hay columnas de Atributo para combo, asignamos el DataSource
                .Binder.InternalColumns(iColumnasFases.id_Fase).StyleInfo.DataSource = Me.m_dSetTipos.Tables(TIPOS_FASES_COMBO)

                ' Hay que rellenar el DisplayMember
                .Binder.InternalColumns(iColumnasFases.id_Fase).StyleInfo.DisplayMember = Me.m_dSetTipos.Tables(TIPOS_FASES_COMBO).Columns(Me.NOMBRE).ColumnName

                ' Hay que rellenar el ValueMember
                .Binder.InternalColumns(iColumnasFases.id_Fase).StyleInfo.ValueMember = Me.m_dSetTipos.Tables(TIPOS_FASES_COMBO).Columns(Me.ID_FASE).ColumnName

                ' La columna no es editable
                .Binder.InternalColumns(iColumnasFases.id_Fase).StyleInfo.ReadOnly = True

                ' La columna no es editable
                .Binder.InternalColumns(iColumnasFases.id_Fase).StyleInfo.Enabled = False

                ' Drop-down buttons are shown, but the cell is neither clickable nor enabled, so
                ' the column only displays the name matched to the stored id.
                .Binder.InternalColumns(iColumnasFases.id_Fase).StyleInfo.ShowButtons = Syncfusion.Windows.Forms.Grid.GridShowButtons.Show
                .Binder.InternalColumns(iColumnasFases.id_Fase).StyleInfo.Clickable = False


                '*********************************************************************************
                .Binder.InternalColumns(iColumnasFases.Porcentaje).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA_EDICION

                ' Instalacion stays clickable and writable, which makes it and Porcentaje the only
                ' editable phase columns.
                .Binder.InternalColumns(iColumnasFases.Instalacion).StyleInfo.ReadOnly = False
                .Binder.InternalColumns(iColumnasFases.Instalacion).StyleInfo.Clickable = True

                '*********************************************************************************

                ' Hay columnas de Atributo para combo, asignamos el DataSource
                .Binder.InternalColumns(iColumnasFases.Grupo).StyleInfo.DataSource = Me.m_dSetTipos.Tables(TIPOS_FASES_GRUPOS_GRID)

                ' Hay que rellenar el DisplayMember
                .Binder.InternalColumns(iColumnasFases.Grupo).StyleInfo.DisplayMember = Me.m_dSetTipos.Tables(TIPOS_FASES_GRUPOS_GRID).Columns(Me.NOMBRE).ColumnName
                ' Grupo resolves ids against TIPOS_FASES_GRUPOS_GRID, which holds both phases and
                ' groups. A row whose group equals its phase, as buttonAnadir_Click adds,
                ' therefore still shows a name.
                .Binder.InternalColumns(iColumnasFases.Grupo).StyleInfo.ValueMember = Me.m_dSetTipos.Tables(TIPOS_FASES_GRUPOS_GRID).Columns(Me.ID_FASE).ColumnName

                ' La columna no es editable
                .Binder.InternalColumns(iColumnasFases.Grupo).StyleInfo.ReadOnly = True

                ' La columna no es editable
                .Binder.InternalColumns(iColumnasFases.Grupo).StyleInfo.Enabled = False

                .Binder.InternalColumns(iColumnasFases.Grupo).StyleInfo.ShowButtons = Syncfusion.Windows.Forms.Grid.GridShowButtons.Show
                .Binder.InternalColumns(iColumnasFases.Grupo).StyleInfo.Clickable = False

                ' Se ocultan las columnas correspondientes
                .SetColHidden(iColumnasFases.Id_Expediente + 1, iColumnasFases.Id_Documento + 1, True)

                ' Establecemos el ancho de las distintas columnas
                .AllowResizeToFit = True
                ' Grid column numbers are one-based here: id_Fase is grid column 3 at width 200,
                ' Instalacion is 4 at 40, Porcentaje is 5 at 50 and Grupo is 6 at 200, while grid
                ' columns 1 and 2 are hidden just above.
                .SetColWidth(iColumnasFases.id_Fase + 1, iColumnasFases.id_Fase + 1, iColumnasFasesWidth.id_Fase)
                .SetColWidth(iColumnasFases.Instalacion + 1, iColumnasFases.Instalacion + 1, iColumnasFasesWidth.Instalacion)
                .SetColWidth(iColumnasFases.Grupo + 1, iColumnasFases.Grupo + 1, iColumnasFasesWidth.Grupo)
                .SetColWidth(iColumnasFases.Porcentaje + 1, iColumnasFases.Porcentaje + 1, iColumnasFasesWidth.Porcentaje)


                .EndUpdate(True)

            End With

        Catch exLog As LogSavedException
            ' It has already been logged, so just relanch
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    'Validaciones en las Fases
    Friend Sub GridFases_CurrentCellControlLostFocus()

        ' Checks only the Porcentaje column (grid column 5) when the current cell loses focus.
        ' Null and non-numeric values are let through. A number outside 0 to 100 shows the
        ' percentage message and keeps the focus in the cell: 150 and -5 fail, 0 and 100 pass, and
        ' "abc" is not checked.
        Try
            With Me.m_frmFormClonado.gridfases.CurrentCell
                'El mensaje de porcentaje incorrecto
                Dim dPorcentaje As String
                If .ColIndex = iColumnasFases.Porcentaje + 1 Then


                    If .Renderer.ControlValue IsNot System.DBNull.Value AndAlso IsNumeric(.Renderer.ControlValue) Then
                        dPorcentaje = .Renderer.ControlText
                        ' With "Double", ValidaDatos compares inclusively without rounding, so
                        ' 100.5 fails while 99.99 passes.
                        If ValidaDatos(dPorcentaje, "Double", CInt(PORCENTAJE_MINIMO_FASE), CInt(PORCENTAJE_MAXIMO_FASE)) = False Then
                            WinMsgForm.ShowMsg(ResourcesPool.GetString(Me.m_MESSAGE_FASES_PORCENTAJE_INCORRECTO))
                            .HasControlFocus = True
                        End If
                    End If
                End If

            End With

        Catch exLog As LogSavedException
            ' It has already been logged, so just relanch
            Throw exLog

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub


    ''' <summary>
    ''' Adds the phase chosen in comboFases as its own group by passing the same id twice to
    ''' AnadirGrupo, and only a positive selected id adds anything. Ids above 255 overflow
    ''' AnadirGrupo's Byte parameters and end as a logged LogSavedException.
    ''' </summary>
    Friend Sub buttonAnadir_Click()

        Try

            If Me.m_frmFormClonado.comboFases.SelectedValue > 0 Then
                AnadirGrupo(Me.m_frmFormClonado.comboFases.SelectedValue, Me.m_frmFormClonado.comboFases.SelectedValue)
            End If

        Catch exLog As LogSavedException
            ' It has already been logged, so just relanch
            Throw exLog

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Copies the state of CheckBoxITE into the Valor cell of the first attribute row whose
    ''' id_Atributo is 4: ticked writes 1 and unticked writes 0. It does nothing unless the flag is
    ''' set, the box is visible and the form is in edit mode, which keeps the code-driven changes in
    ''' ComprobarCheckBoxAtributos and OcultarCheckBoxAtributos from writing back.
    ''' </summary>
    Friend Sub checkboxITE_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim iRow As Integer

        Try
            If Me.m_bLanzarEvento And m_frmFormClonado.CheckBoxITE.Visible And m_frmFormClonado.DisplayMode = DisplayModes.Edit Then
                ' Grid rows are read from 1 to RecordCount, and cells are addressed by one-based
                ' grid column, hence the +1 on the attribute positions.
                For iRow = 1 To m_frmFormClonado.gridAtributos.Binder.RecordCount
                    If m_frmFormClonado.gridAtributos(iRow, CInt(iColumnsAtributos.id_Atributo) + 1).Text = "4" Then

                        If CType(Me.m_frmFormClonado.CheckBoxITE, CheckBox).Checked Then
                            m_frmFormClonado.gridAtributos(iRow, CInt(iColumnsAtributos.Valor) + 1).Text = "1"
                        Else
                            m_frmFormClonado.gridAtributos(iRow, CInt(iColumnsAtributos.Valor) + 1).Text = "0"
                        End If
                        Exit For
                    End If
                Next
            End If

        Catch exLog As LogSavedException
            ' It has already been logged, so just relanch
            Throw exLog

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub


    ''' <summary>
    ''' Keeps the rule that NuevoDocumento or Modificaciones is ticked: if both are clear, it warns
    ''' and ticks NuevoDocumento again. For titles with a fixed price or fixed difficulty the two
    ''' options are exclusive, and here Modificaciones is the one cleared, while
    ''' CompruebaCheckModificaciones clears NuevoDocumento instead. The substantial group is then
    ''' shown only when Modificaciones is ticked and CambiosEdif is visible.
    ''' </summary>
    Friend Sub CompruebaCheckNuevoDocumento()


        Try
            If Me.m_bLanzarEvento Then
                If CType(Me.m_frmFormClonado.CheckBoxNuevoDocumento, CheckBox).Checked = False And CType(Me.m_frmFormClonado.CheckBoxModificacions, CheckBox).Checked = False Then

                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDebeSeleccionarTipoModificacionesDocumento"))

                    CType(Me.m_frmFormClonado.CheckBoxNuevoDocumento, CheckBox).Checked = True

                End If

                If CType(Me.m_frmFormClonado.CheckBoxNuevoDocumento, CheckBox).Checked AndAlso CType(Me.m_frmFormClonado.CheckBoxModificacions, CheckBox).Checked AndAlso bCompruebaPrecioFijoDificultadFijaSegunTipoDocumento() Then
                    CType(Me.m_frmFormClonado.CheckBoxModificacions, CheckBox).Checked = False
                    ' The flag is off while the sub check boxes are unticked and hidden, so those
                    ' changes do not run the gated handlers.
                    Me.m_bLanzarEvento = False
                    Me.OcultarCheckBoxesTipoModificaciones()
                    Me.m_bLanzarEvento = True

                End If

                Me.OcultarMostrarGroupBoxSustancial(CType(Me.m_frmFormClonado.CheckBoxModificacions, CheckBox).Checked And Me.m_frmFormClonado.CheckBoxCambiosEdif.Visible)

            End If

        Catch exLog As LogSavedException
            ' It has already been logged, so just relanch
            Throw exLog

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub


    ''' <summary>
    ''' Applies the same rule from the other side. Ticking Modificaciones on a title without a fixed
    ''' price or difficulty shows the three sub check boxes with CambiosEdif preset; otherwise they
    ''' are hidden. Worked case: on a fixed-price title with NuevoDocumento ticked, the user ticks
    ''' Modificaciones. The sub boxes stay hidden and NuevoDocumento is cleared, and because
    ''' CambiosEdif is hidden the substantial group stays hidden.
    ''' </summary>
    Friend Sub CompruebaCheckModificaciones()


        Try

            If Me.m_bLanzarEvento Then
                If CType(Me.m_frmFormClonado.CheckBoxNuevoDocumento, CheckBox).Checked = False And CType(Me.m_frmFormClonado.CheckBoxModificacions, CheckBox).Checked = False Then

                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDebeSeleccionarTipoModificacionesDocumento"))

                    CType(Me.m_frmFormClonado.CheckBoxNuevoDocumento, CheckBox).Checked = True
                    Me.OcultarCheckBoxesTipoModificaciones()

                End If
                If CType(Me.m_frmFormClonado.CheckBoxModificacions, CheckBox).Checked AndAlso (Not bCompruebaPrecioFijoDificultadFijaSegunTipoDocumento()) Then
                    Me.MostrarCheckBoxesTipoModificaciones()

                Else
                    Me.m_bLanzarEvento = False
                    Me.OcultarCheckBoxesTipoModificaciones()
                    Me.m_bLanzarEvento = True

                End If
                If CType(Me.m_frmFormClonado.CheckBoxNuevoDocumento, CheckBox).Checked AndAlso CType(Me.m_frmFormClonado.CheckBoxModificacions, CheckBox).Checked AndAlso bCompruebaPrecioFijoDificultadFijaSegunTipoDocumento() Then
                    CType(Me.m_frmFormClonado.CheckBoxNuevoDocumento, CheckBox).Checked = False
                    Me.OcultarCheckBoxesTipoModificaciones()
                End If
                Me.OcultarMostrarGroupBoxSustancial(CType(Me.m_frmFormClonado.CheckBoxModificacions, CheckBox).Checked And Me.m_frmFormClonado.CheckBoxCambiosEdif.Visible)
            End If

        Catch exLog As LogSavedException
            ' It has already been logged, so just relanch
            Throw exLog

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Switches between the two groups of modification controls by date. The switch-over date comes
    ''' from the FechaEntradaNuevoCalculoComplejidad setting. If reading or converting that setting
    ''' throws, a fixed fallback literal parsed with the current culture is used instead.
    ''' </summary>
    Private Sub ComprobacionControlesNuevosDocumentos()


        Try


            Dim dNuevoCalculoLegislativo As Date
            Try
                dNuevoCalculoLegislativo = ConfigurationSettings.AppSettings("FechaEntradaNuevoCalculoComplejidad")

            Catch
                dNuevoCalculoLegislativo = "01/04/2045"

            End Try
            ' Compare returns a positive value only strictly after the limit, so at the exact
            ' limit instant the old controls are still used. Once past it, the new controls stay
            ' active for the session.
            If DateTime.Compare(Now, dNuevoCalculoLegislativo) > 0 Then
                Me.m_bNuevoCalculoTrabajos = True
            End If
            If Me.m_bNuevoCalculoTrabajos Then
                Me.m_frmFormClonado.GroupBoxTipoDocumento.Visible = False
                Me.m_frmFormClonado.GroupBoxNuevoCalculoTiposModificaciones.enabled = True
                Me.m_frmFormClonado.GroupBoxNuevoCalculoTiposModificaciones.Visible = True
            Else
                Me.m_frmFormClonado.GroupBoxTipoDocumento.Visible = True
                Me.m_frmFormClonado.GroupBoxNuevoCalculoTiposModificaciones.Visible = False
            End If


        Catch exLog As LogSavedException
            ' It has already been logged, so just relanch
            Throw exLog

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub


    ''' <summary>
    ''' Under the new calculation, ticking modifications preselects the basic option and shows both
    ''' radio buttons and the correction group. Unticking hides them and ticks the basic option
    ''' again, so the group reappears with the basic option chosen.
    ''' </summary>
    Friend Sub CheckBoxNuevoCalculoModificaciones_CheckedChanged()


        Try

            If Me.m_bLanzarEvento Then

                If CType(Me.m_frmFormClonado.CheckBoxNuevoCalculoModificaciones, CheckBox).Checked Then

                    CType(Me.m_frmFormClonado.rbtNuevoCalculoModificacionesBasicas, RadioButton).Checked = True
                    Me.m_frmFormClonado.rbtNuevoCalculoModificacionesSustanciales.Refresh()
                    Me.m_frmFormClonado.rbtNuevoCalculoModificacionesBasicas.Refresh()

                    Me.m_frmFormClonado.rbtNuevoCalculoModificacionesSustanciales.Visible = True
                    Me.m_frmFormClonado.rbtNuevoCalculoModificacionesBasicas.Visible = True


                    Me.m_frmFormClonado.GroupBoxNuevoCalculoTipoCorreccion.Visible = True


                Else

                    Me.m_frmFormClonado.rbtNuevoCalculoModificacionesSustanciales.Visible = False
                    Me.m_frmFormClonado.rbtNuevoCalculoModificacionesBasicas.Visible = False
                    CType(Me.m_frmFormClonado.rbtNuevoCalculoModificacionesBasicas, RadioButton).Checked = True
                    Me.m_frmFormClonado.GroupBoxNuevoCalculoTipoCorreccion.Visible = False

                End If


            End If

        Catch exLog As LogSavedException
            ' It has already been logged, so just relanch
            Throw exLog

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

#End Region

#Region "Load, Save and Cancel Code"
    ''' <summary>
    ''' Inicialización del Dataset de Fases.
    ''' 1.- Se carga con la información de la BBDD
    ''' 2.- Se hace un reset para dejarlo como nuevo Documento
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Sub InicializaDataSetFases()
        ' A clone starts with no phases. ConfiguracionConsultaDinamicaFases describes the query,
        ' DameDocumentoFases loads this document's rows into a new DataSet, and ResetDataSetFases
        ' then removes them, so only the table's structure is kept.
        Try

            'Se carga la información de un Documento
            Me.m_dSetFases = New DataSet()


            ' Configuramos el DataSet como dynámic columns y filtrando por el trabajo deseado
            Me.ConfiguracionConsultaDinamicaFases()

            'Carga la información y la mete en m_dSetFases
            DameDocumentoFases()

            'Se hace el Reset de fases para poder calcular los baremos asociados
            Me.ResetDataSetFases()
        Catch exLog As LogSavedException
            ' It has already been logged, so just relanch
            Throw exLog

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Se hace un reset de la tabla de fases para dejarsela preparada a un nuevo documento
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ResetDataSetFases()

        ' Clear followed by AcceptChanges leaves an empty table with no pending changes. The
        ' Nothing check covers calls made after buttonCancelar_click has dropped the data set.
        Try

            If Me.m_dSetFases IsNot Nothing Then
                Me.m_dSetFases.Tables(TABLA_DOCUMENTOS_FASES_EDIFICACION).Rows.Clear()
                Me.m_dSetFases.Tables(TABLA_DOCUMENTOS_FASES_EDIFICACION).AcceptChanges()

            End If

        Catch exLog As LogSavedException
            ' It has already been logged, so just relanch
            Throw exLog

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Replaces m_dSetFases with a new DataSet holding the table the data manager returns from
    ''' DBCentral for the tables, columns and filters in oTablesManagerData.
    ''' ConfiguracionConsultaDinamicaFases must therefore have run first.
    ''' </summary>
    Private Sub DameDocumentoFases()
        Dim oTables As Generic.DataManager.Server.TablesManagerServer


        Try
            ' creo un nuevo dataset
            Me.m_dSetFases = New DataSet()
            oTables = New Generic.DataManager.Server.TablesManagerServer()

            m_dSetFases.Tables.Add(oTables.GetTable("DBCentral", TABLA_DOCUMENTOS_FASES_EDIFICACION, oTablesManagerData.Tables, oTablesManagerData.TablesOnlyForFilter, oTablesManagerData.Columns, oTablesManagerData.ColumnsOnlyForFilter, 100, 1))

            'El manager siempre debe de tener la última tabla con la última select usada
            oTablesManagerData.dTable = Me.m_dSetFases.Tables(TABLA_DOCUMENTOS_FASES_EDIFICACION)

        Catch exLog As LogSavedException
            ' It has already been logged, so just relanch
            Throw exLog

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            If Not oTables Is Nothing Then
                oTables = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Describes the phases query to the data manager: one table and six columns, with expediente
    ''' and document filtered to the ids held in this controller. The columns are added in the order
    ''' that iColumnasFases numbers them, and AnadirGrupo fills new rows by those positions.
    ''' </summary>
    Private Sub ConfiguracionConsultaDinamicaFases()
        Dim oColum As Generic.DataManager.TablesManagerColumn

        Try

            ' Creamos las tablas y columnas necesarias para el manager
            oTablesManagerData = New Generic.DataManager.Client.TablesManagerData()

            ' Añadimos las tablas
            oTablesManagerData.AddTable(TABLA_DOCUMENTOS_FASES_EDIFICACION, TABLA_DOCUMENTOS_FASES_EDIFICACION, TRABAJO_DE_EDIFICACIO)


            ' Creamos las columnas que necesitamos
            '*************************************************************************
            oColum = New Generic.DataManager.TablesManagerColumn()
            With oColum
                .ColumnName = CAMPO_ID_EXPEDIENTE
                .IsPK = True
                .TableName = TABLA_DOCUMENTOS_FASES_EDIFICACION
                ' Worked filter: expediente 1234 gives the condition text "= 1234", and the
                ' document filter below is built the same way.
                .Filter = "= " & m_iIdExpediente
                .IsIdentity = False

            End With

            ' Añadimos la columna al manager
            oTablesManagerData.AddColumn(oColum)

            ' Creamos las columnas que necesitamos
            '*************************************************************************
            oColum = New Generic.DataManager.TablesManagerColumn()
            With oColum
                .ColumnName = CAMPO_ID_DOCUMENTO
                .IsPK = True
                .TableName = TABLA_DOCUMENTOS_FASES_EDIFICACION
                .Filter = "= " & m_iIdDocumento
                .IsIdentity = False
            End With

            ' Añadimos la columna al manager
            oTablesManagerData.AddColumn(oColum)

            oColum = New Generic.DataManager.TablesManagerColumn()
            With oColum
                .ColumnName = CAMPO_ID_FASE
                ' Together with the two ids and Grupo, this column is flagged IsPK, which matches
                ' the duplicate check in AnadirGrupo on the phase and group pair.
                .IsPK = True
                .TableName = TABLA_DOCUMENTOS_FASES_EDIFICACION
                .Filter = ""
                .IsIdentity = False
                .ColumnAlias = CAMPO_ID_FASE
            End With

            ' Añadimos la columna al manager
            oTablesManagerData.AddColumn(oColum)


            ' Creamos las columnas que necesitamos
            '*************************************************************************
            oColum = New Generic.DataManager.TablesManagerColumn()
            With oColum
                .ColumnName = CAMPO_INSTALACION
                .IsPK = False
                .TableName = TABLA_DOCUMENTOS_FASES_EDIFICACION
                .Filter = ""
                .IsIdentity = False
            End With

            ' Añadimos la columna al manager
            oTablesManagerData.AddColumn(oColum)


            ' Creamos las columnas que necesitamos
            '*************************************************************************
            oColum = New Generic.DataManager.TablesManagerColumn()
            With oColum
                .ColumnName = CAMPO_PORCENTAJE
                .IsPK = False
                .TableName = TABLA_DOCUMENTOS_FASES_EDIFICACION
                .Filter = ""
                .IsIdentity = False
                ' The default handed to the manager is PORCENTAJE_MAXIMO_FASE, "100", the same
                ' value AnadirGrupo writes into new rows.
                .SetDefaultValue = PORCENTAJE_MAXIMO_FASE
            End With

            ' Añadimos la columna al manager
            oTablesManagerData.AddColumn(oColum)


            'Se añade la columna para el grupo que no llegara nunca a la select
            oColum = New Generic.DataManager.TablesManagerColumn()
            With oColum
                .ColumnName = CAMPO_GRUPO
                .IsPK = True
                .TableName = TABLA_DOCUMENTOS_FASES_EDIFICACION
                .Filter = ""
                .ColumnAlias = CAMPO_GRUPO
                .IsIdentity = False
            End With

            ' Añadimos la columna al manager
            oTablesManagerData.AddColumn(oColum)

        Catch exLog As LogSavedException
            ' It has already been logged, so just relanch
            Throw exLog

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            oColum = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Adds one phase row unless the same phase and group pair is already in the table, in which
    ''' case it shows the existing-phase message. The new row takes the form's expediente and
    ''' document ids, installation 0 and percentage 100, written by column position. The Byte
    ''' parameters mean callers passing ids above 255 fail on conversion.
    ''' </summary>
    Private Sub AnadirGrupo(ByVal iIdFase As Byte, ByVal iIdGrupo As Byte)
        Try

            If Me.m_dSetFases.Tables(TABLA_DOCUMENTOS_FASES_EDIFICACION).Select("Grupo=" & iIdGrupo.ToString & "And Id_Fase=" & iIdFase.ToString).GetLength(0) = 0 Then
                Dim drNuevo As DataRow
                Me.m_frmFormClonado.gridfases.BeginUpdate()
                Me.m_frmFormClonado.gridfases.EnableAddNew = True

                drNuevo = Me.m_dSetFases.Tables(TABLA_DOCUMENTOS_FASES_EDIFICACION).NewRow()

                drNuevo(0) = Me.m_frmFormClonado.IdExpediente
                drNuevo(1) = Me.m_frmFormClonado.IdDocumento
                drNuevo(2) = iIdFase
                drNuevo(3) = Me.INSTALACION_DEFECTO_FASE
                drNuevo(4) = PORCENTAJE_DEFECTO_FASE
                drNuevo(5) = iIdGrupo
                Me.m_dSetFases.Tables(TABLA_DOCUMENTOS_FASES_EDIFICACION).Rows.Add(drNuevo)

                Me.m_frmFormClonado.gridfases.EnableAddNew = False
                Me.m_frmFormClonado.gridfases.EndUpdate(True)
            Else
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMensajeFaseExistente"))
            End If

        Catch exLog As LogSavedException
            ' It has already been logged, so just relanch
            Throw exLog

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Adds the default phases of a title. The query returns one row per phase of each group linked
    ''' to the title, and each becomes a row through AnadirGrupo. For example, a title linked to
    ''' group 7, which contains phases 2 and 3, yields a row for phase 2 and a row for phase 3, both
    ''' in group 7.
    ''' </summary>
    Private Sub AnadirGrupoSegunTitulo(ByVal iIdTitulo As Integer)
        Dim ocache As CacheBDCliente
        Dim dSet As DataSet

        Try
            ocache = New CacheBDCliente()
            dSet = New DataSet()

            ocache.DameTablaSelect(dSet, "tipos_documentos_titulos_grupos_fases_edificacion", Me.dbCmdSelectDocumentoTituloGruposFasesEdificacion(iIdTitulo))
            Dim i As Integer
            For i = 0 To dSet.Tables("tipos_documentos_titulos_grupos_fases_edificacion").Rows.Count - 1
                ' id_fase is passed first and id_grupo second, matching AnadirGrupo's parameter
                ' order.
                AnadirGrupo(dSet.Tables("tipos_documentos_titulos_grupos_fases_edificacion").Rows(i).Item("id_fase"), dSet.Tables("tipos_documentos_titulos_grupos_fases_edificacion").Rows(i).Item("id_grupo"))
            Next

        Catch exLog As LogSavedException
            ' It has already been logged, so just relanch
            Throw exLog

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            ocache = Nothing
            dSet = Nothing
        End Try

    End Sub


    ''' <summary>
    ''' Rebuilds m_dSetTipos from the client cache on every call, including language changes. Titles
    ''' come from the date-filtered query; if that throws, all titles in the current language are
    ''' loaded instead. The phase, group, attribute and physical-delegation tables are then added
    ''' under the names the combos and grid use.
    ''' </summary>
    Private Sub CargarTablasTipos()
        Dim dr As DataRow
        Dim iIdiomaActual As Generic.Resources.LanguagesClass.Languages
        Dim ocache As CacheBDCliente
        Dim exTitulos As Exception

        Try
            m_dSetTipos = New DataSet()
            iIdiomaActual = ResourcesPool.ActualLanguage

            ' create the cache and load table fases & grupos
            ocache = New CacheBDCliente()
            ocache.DameTabla(m_dSetTipos, "DATOS_ENTIDADES_COLEGIOS_DELEGACIONES")

            Try
                ocache.DameTablaSelect(m_dSetTipos, TIPOS_DOCUMENTOS_TITULOS, Me.dbCmdSelectTitulosDocumentoVigentesSegunFecha(ResourcesPool.ActualLanguage, CDate(m_frmFormClonado.dtPickerFechaEntrada.Value.ToShortDateString)))
            Catch exTitulos
                ocache.DameTablaEnIdioma(m_dSetTipos, TIPOS_DOCUMENTOS_TITULOS, "Id_Tipo_Documento_Titulo", ResourcesPool.ActualLanguage)
            End Try

            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                ' Outside TORNERA, when the first two letters of the file code equal the code of
                ' the delegation with id 9, only titles with Tramitacion_Exclusiva_Fisica = 1 are
                ' kept, and a null or any other value deletes the row. A file code shorter than
                ' two characters makes Substring throw, which ends as a LogSavedException.
                If m_frmFormClonado.CodigoArchivo.Substring(0, 2).ToUpper = Me.DameCodigoDeIdDelegacion(9).ToUpper Then 'DEL PONTEVEDRA
                    For Each dr In m_dSetTipos.Tables(TIPOS_DOCUMENTOS_TITULOS).Rows
                        If dr.Item("Tramitacion_Exclusiva_Fisica") Is System.DBNull.Value OrElse CInt(dr.Item("Tramitacion_Exclusiva_Fisica")) <> 1 Then
                            dr.Delete()
                        End If
                    Next
                    ' AcceptChanges removes the rows marked by Delete, so the table no longer
                    ' contains them when a combo binds to it.
                    m_dSetTipos.AcceptChanges()
                End If
            End If


            ' The phase combo and the id_Fase grid column use the phases-only query, and the Grupo
            ' column uses the phases-and-groups query. The delegations table is stored under the
            ' literal name that TIPOS_DELEGACIONES_FISICAS holds.
            ocache.DameTablaSelect(m_dSetTipos, TIPOS_FASES_COMBO, sQuerySelectFases(iIdiomaActual))
            ocache.DameTablaSelect(m_dSetTipos, TIPOS_FASES_GRUPOS_GRID, sQuerySelectFasesGrupos(iIdiomaActual))
            ocache.DameTablaEnIdioma(m_dSetTipos, Me.TIPOS_DOCUMENTOS_ATRIBUTOS, Me.ID_ATRIBUTO, ResourcesPool.ActualLanguage)
            ocache.DameTablaSelect(Me.m_dSetTipos, "TIPOS_DELEGACIONES_FISICAS", Utilidades.sQueryIdDelegacionesFisicas())


        Catch exLog As LogSavedException
            ' It has already been logged, so just relanch
            Throw exLog

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            If Not ocache Is Nothing Then
                ocache = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Finds the delegation code for an id in the cached delegations table. If the Select or
    ''' reading the code throws, the error is logged and "VD" is returned; if no row matches, the
    ''' result is Nothing.
    ''' </summary>
    Private Function DameCodigoDeIdDelegacion(ByVal iIdEntidadDel As Integer) As String
        Dim dSet As DataSet
        Dim ocache As CacheBDCliente
        Dim drEntidadDel() As DataRow

        Dim sCodigoEntidadDel As String
        ocache = New CacheBDCliente()
        dSet = New DataSet()

        Try

            ocache.DameTabla(dSet, "DATOS_ENTIDADES_COLEGIOS_DELEGACIONES")
            Try
                drEntidadDel = dSet.Tables("DATOS_ENTIDADES_COLEGIOS_DELEGACIONES").Select("id_entidad_delegacion=" & iIdEntidadDel.ToString)

                If drEntidadDel.GetLength(0) > 0 Then
                    sCodigoEntidadDel = drEntidadDel(0).Item("codigo_Delegacion")
                End If

            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                sCodigoEntidadDel = "VD"
            End Try

        Catch exLog As LogSavedException
            ' It has already been logged, so just relanch
            Throw exLog

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

        Return sCodigoEntidadDel
    End Function


    ''' <summary>
    ''' Busco el valor máximo de la fase del Documento Actual.
    ''' </summary>
    ''' <returns></returns>
    Private Function DameMaximaFaseDeDocumento() As Integer
        ' Asks the server component for the highest building phase of the document identified by
        ' the form's m_IdExpediente and m_IdDocumento, and returns it unchanged.
        Dim objDocumento As SolteVan.ComponentesDeServidor.RegistroDocumental.Documento

        Try
            objDocumento = New ComponentesDeServidor.RegistroDocumental.Documento()
            Return objDocumento.DameMaximaFaseEdificacion(Me.m_frmFormClonado.m_IdExpediente, Me.m_frmFormClonado.m_IdDocumento)

        Catch exLog As LogSavedException
            ' It has already been logged, so just relanch
            Throw exLog

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            If objDocumento IsNot Nothing Then
                objDocumento = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Rebuilds m_dTableAtributos for the selected title while keeping entered values. A copy of
    ''' the old rows is taken first, and then the table is emptied. Each attribute type is added if
    ''' its title list is null, empty, or contains the title id between commas, with its Valor taken
    ''' from the copy by id, or empty if absent. RellenarAtributos then rebinds the grid.
    ''' </summary>
    Private Sub InicializaAtributos()
        Dim drNueva As DataRow
        Dim i As Integer
        Dim dTableAtributosAnteriores As DataTable

        Try

            ' Reseteamos y limpiamos el dataset para poder usarlo
            dTableAtributosAnteriores = Me.m_dTableAtributos.Copy()

            Me.m_dTableAtributos.Rows.Clear()
            Me.m_dTableAtributos.AcceptChanges()
            ' Recorremos todos los atributos y copiamos los valores

            For i = 0 To Me.m_dSetTipos.Tables(TIPOS_DOCUMENTOS_ATRIBUTOS).Rows.Count - 1

                Try
                    ' The id is searched as ",id,", so the list must start and end with a comma:
                    ' with ",3,12," title 12 matches and title 1 does not, while "3,12" would
                    ' match neither. If evaluating this test throws, the Catch below adds the
                    ' attribute anyway.
                    If Me.m_dSetTipos.Tables(TIPOS_DOCUMENTOS_ATRIBUTOS).Rows(i).Item("Ids_Tipos_Titulos_Documentos_Afectados") Is DBNull.Value OrElse (Me.m_dSetTipos.Tables(TIPOS_DOCUMENTOS_ATRIBUTOS).Rows(i).Item("Ids_Tipos_Titulos_Documentos_Afectados") IsNot DBNull.Value AndAlso Me.m_dSetTipos.Tables(TIPOS_DOCUMENTOS_ATRIBUTOS).Rows(i).Item("Ids_Tipos_Titulos_Documentos_Afectados") = "") OrElse (Me.m_dSetTipos.Tables(TIPOS_DOCUMENTOS_ATRIBUTOS).Rows(i).Item("Ids_Tipos_Titulos_Documentos_Afectados") IsNot DBNull.Value AndAlso Me.m_dSetTipos.Tables(TIPOS_DOCUMENTOS_ATRIBUTOS).Rows(i).Item("Ids_Tipos_Titulos_Documentos_Afectados").ToString.IndexOf("," & Me.m_frmFormClonado.comboTitulo.SelectedValue & ",") <> -1) Then
                        drNueva = Me.m_dTableAtributos.NewRow()
                        ' The cached table exposes the id under its qualified column name, while
                        ' the label comes from its Nombre column. The expediente and document
                        ' columns of the new row are left null.
                        drNueva("id_atributo") = Me.m_dSetTipos.Tables(TIPOS_DOCUMENTOS_ATRIBUTOS).Rows(i).Item("tipos_documentos_atributos.Id_Atributo")

                        drNueva("Atributo") = Me.m_dSetTipos.Tables(TIPOS_DOCUMENTOS_ATRIBUTOS).Rows(i).Item(NOMBRE)
                        drNueva("Valor") = EncuentraValorAtributoEnDTableAtributos(CInt(drNueva("id_atributo")), dTableAtributosAnteriores)
                        Me.m_dTableAtributos.Rows.Add(drNueva)
                    End If
                Catch ex As Exception
                    drNueva = Me.m_dTableAtributos.NewRow()
                    drNueva("id_atributo") = Me.m_dSetTipos.Tables(TIPOS_DOCUMENTOS_ATRIBUTOS).Rows(i).Item("tipos_documentos_atributos.Id_Atributo")

                    drNueva("Atributo") = Me.m_dSetTipos.Tables(TIPOS_DOCUMENTOS_ATRIBUTOS).Rows(i).Item(NOMBRE)
                    drNueva("Valor") = EncuentraValorAtributoEnDTableAtributos(CInt(drNueva("id_atributo")), dTableAtributosAnteriores)
                    Me.m_dTableAtributos.Rows.Add(drNueva)
                End Try
            Next
            Me.RellenarAtributos()
        Catch exLog As LogSavedException
            ' It has already been logged, so just relanch
            Throw exLog

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            dTableAtributosAnteriores = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Creates the attributes table with the five columns whose positions iColumnsAtributos lists.
    ''' The attribute name is stored in Atributo, Valor is text, and Id_Documento is typed as String
    ''' here.
    ''' </summary>
    Private Sub InicializaDTableAtributos()


        Try
            Me.m_dTableAtributos = New DataTable()
            '*************************************************************************

            ' Creamos las columnas que necesitamos
            '*************************************************************************
            Me.m_dTableAtributos.Columns.Add(CAMPO_ID_EXPEDIENTE, GetType(Integer))

            Me.m_dTableAtributos.Columns.Add(CAMPO_ID_DOCUMENTO, GetType(String))

            Me.m_dTableAtributos.Columns.Add(ID_ATRIBUTO, GetType(Integer))

            Me.m_dTableAtributos.Columns.Add("Atributo", GetType(String))

            Me.m_dTableAtributos.Columns.Add("Valor", GetType(String))


        Catch exLog As LogSavedException
            ' It has already been logged, so just relanch
            Throw exLog

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub


    ''' <summary>
    ''' Creates the table for the single modification-types row. The flag columns are Byte and hold
    ''' 0 or 1, and Sustancial may also be null. Id_Documento and Id_Documento_Modificado are Byte,
    ''' so they hold 0 to 255.
    ''' </summary>
    Private Sub InicializaDTableDocumentosTiposModificaciones()


        Try
            Me.m_dTableDocumentosTiposModificaciones = New DataTable()

            Me.m_dTableDocumentosTiposModificaciones.Columns.Add(CAMPO_ID_EXPEDIENTE, GetType(Integer))
            Me.m_dTableDocumentosTiposModificaciones.Columns.Add(CAMPO_ID_DOCUMENTO, GetType(Byte))
            Me.m_dTableDocumentosTiposModificaciones.Columns.Add("Nuevo_Documento", GetType(Byte))
            Me.m_dTableDocumentosTiposModificaciones.Columns.Add("Modificaciones", GetType(Byte))
            Me.m_dTableDocumentosTiposModificaciones.Columns.Add("Afectan_Edificacion", GetType(Byte))
            Me.m_dTableDocumentosTiposModificaciones.Columns.Add("No_Afectan_Edificacion", GetType(Byte))
            Me.m_dTableDocumentosTiposModificaciones.Columns.Add("Documentacion_Adicional", GetType(Byte))
            Me.m_dTableDocumentosTiposModificaciones.Columns.Add("Sustancial", GetType(Byte))
            Me.m_dTableDocumentosTiposModificaciones.Columns.Add("Id_Expediente_Modificado", GetType(Integer))
            Me.m_dTableDocumentosTiposModificaciones.Columns.Add("Id_Documento_Modificado", GetType(Byte))

        Catch exLog As LogSavedException
            ' It has already been logged, so just relanch
            Throw exLog

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Returns the Valor of the first row whose id_atributo equals the given id. It returns an
    ''' empty string when no row matches, the table is empty or anything throws. A null Valor cannot
    ''' be assigned to the string, so that case also ends as empty.
    ''' </summary>
    Private Function EncuentraValorAtributoEnDTableAtributos(ByVal iIdAtributo As Integer, ByVal dTableAtributos As DataTable) As String
        Dim i As Integer
        Dim sValorAnterior As String

        Try
            sValorAnterior = ""
            Try
                For i = 0 To dTableAtributos.Rows.Count - 1
                    If dTableAtributos.Rows(i).Item("id_atributo") = iIdAtributo Then

                        sValorAnterior = dTableAtributos.Rows(i).Item("Valor")
                        Exit For
                    End If
                Next


            Catch ex As Exception

            End Try

        Catch exLog As LogSavedException
            ' It has already been logged, so just relanch
            Throw exLog

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

        Return sValorAnterior
    End Function


    ''' <summary>
    ''' Binds gridAtributos to m_dTableAtributos with only Valor editable. It hides grid columns 1
    ''' to 3 (the three id columns), sets the name and value widths, translates the headers and then
    ''' places CheckBoxITE over its row. Every rebuild of the table goes through here.
    ''' </summary>
    Private Sub RellenarAtributos()


        Try

            With Me.m_frmFormClonado.gridAtributos


                .SuspendLayout()

                .EnableAddNew = False
                .EnableEdit = True
                .EnableRemove = False

                ' Se pasa la select a la grid

                .Bind(Me.m_dTableAtributos)

                .SetColumnCellType(iColumnsAtributos.id_Expediente, WinDataGrid.CellTypes.[Static])

                .SetColumnCellType(iColumnsAtributos.id_Documento, WinDataGrid.CellTypes.[Static])

                .SetColumnCellType(iColumnsAtributos.id_Atributo, WinDataGrid.CellTypes.[Static])

                .SetColumnCellType(iColumnsAtributos.Nombre, WinDataGrid.CellTypes.[Static])

                .SetColumnCellType(iColumnsAtributos.Valor, WinDataGrid.CellTypes.TextBox)

                ' Establecemos el ancho de las distintas columnas

                .SetColWidth(iColumnsAtributos.Nombre + 1, iColumnsAtributos.Nombre + 1, iColumnsAtributosWidth.Nombre)
                .SetColWidth(iColumnsAtributos.Valor + 1, iColumnsAtributos.Valor + 1, iColumnsAtributosWidth.Valor)

                ' Se ocultan las columnas correspondientes
                .SetColHidden(iColumnsAtributos.id_Expediente + 1, iColumnsAtributos.id_Atributo + 1, True)

                ' Rellenamos encabezados
                .ChangeLanguage(ResourcesPool.Manager)

                .ResumeLayout()

            End With

            ComprobarCheckBoxAtributos()

        Catch exLog As LogSavedException
            ' It has already been logged, so just relanch
            Throw exLog

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub


    ''' <summary>
    ''' Unticks and hides the three sub check boxes. Callers that must not trigger the gated
    ''' handlers set m_bLanzarEvento to False around the call.
    ''' </summary>
    Private Sub OcultarCheckBoxesTipoModificaciones()

        Try
            CType(Me.m_frmFormClonado.CheckBoxCambiosEdif, CheckBox).Checked = False
            CType(Me.m_frmFormClonado.CheckBoxAdicional, CheckBox).Checked = False
            CType(Me.m_frmFormClonado.CheckBoxCambiosNonEdif, CheckBox).Checked = False

            Me.m_frmFormClonado.CheckBoxAdicional.Visible = False
            Me.m_frmFormClonado.CheckBoxCambiosEdif.Visible = False
            Me.m_frmFormClonado.CheckBoxCambiosNonEdif.Visible = False


        Catch exLog As LogSavedException
            ' It has already been logged, so just relanch
            Throw exLog

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Shows the three sub check boxes with CambiosEdif ticked and the other two clear, so a newly
    ''' shown set always starts from that choice.
    ''' </summary>
    Private Sub MostrarCheckBoxesTipoModificaciones()

        Try
            CType(Me.m_frmFormClonado.CheckBoxCambiosEdif, CheckBox).Checked = True
            CType(Me.m_frmFormClonado.CheckBoxAdicional, CheckBox).Checked = False
            CType(Me.m_frmFormClonado.CheckBoxCambiosNonEdif, CheckBox).Checked = False

            Me.m_frmFormClonado.CheckBoxAdicional.Visible = True
            Me.m_frmFormClonado.CheckBoxCambiosEdif.Visible = True
            Me.m_frmFormClonado.CheckBoxCambiosNonEdif.Visible = True


        Catch exLog As LogSavedException
            ' It has already been logged, so just relanch
            Throw exLog

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try

    End Sub
    ''' <summary>
    ''' The delivery-delegation combo is shown only outside TORNERA, when the file code starts with
    ''' the code of the delegation with id 9 and the user's delegation code differs from it. In that
    ''' case the user's delegation is preselected. Once the combo is visible,
    ''' ComprobarCamposObligatorios requires a selection before saving.
    ''' </summary>
    Private Sub ComprobarMostrarDelegacionEntrega()
        Try


            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                Dim CodigoDelEntrega As String
                CodigoDelEntrega = DameCodigoDeIdDelegacion(9).ToUpper
                ' And evaluates both comparisons, and the combo appears only when both hold.
                If m_frmFormClonado.m_sCodigoArchivo.Substring(0, 2).ToUpper = CodigoDelEntrega And EstadoDeUsuario.DelegacionCodigo <> CodigoDelEntrega Then 'DEL PONTEVEDRA
                    Me.m_frmFormClonado.ComboBoxEntregadoEn.Visible = True
                    Me.m_frmFormClonado.labelDelegacionEntrega.Visible = True
                    Me.m_frmFormClonado.ComboBoxEntregadoEn.SelectedValue = EstadoDeUsuario.CodigoDelegacion

                Else
                    Me.m_frmFormClonado.ComboBoxEntregadoEn.Visible = False
                    Me.m_frmFormClonado.labelDelegacionEntrega.Visible = False
                End If
            Else
                Me.m_frmFormClonado.ComboBoxEntregadoEn.Visible = False
                Me.m_frmFormClonado.labelDelegacionEntrega.Visible = False

            End If
        Catch exLog As LogSavedException
            ' It has already been logged, so just relanch
            Throw exLog

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try


    End Sub

    ''' <summary>
    ''' Builds the query for the phase combo and the id_Fase grid column. It returns rows with
    ''' Es_fase = 1 and Es_baremable = 1, in the given language and without an end date, ordered by
    ''' id. The language id is written through the DBCache literal formatter.
    ''' </summary>
    Public Function sQuerySelectFases(ByVal iIdiomaActual As Integer) As String
        Dim str As System.Text.StringBuilder

        Try
            str = New StringBuilder(384 + 32)
            str.Append("SELECT F.id_fase   , nombre ")
            str.Append(" FROM Tipos_Fases_Edificacion_Idiomas I, Tipos_Fases_Edificacion F ")
            str.Append(" WHERE I.Id_fase = F.Id_fase ")
            str.Append(" AND Es_fase =1 ")
            str.Append(" AND Es_baremable = 1 ")
            str.Append(" AND Id_Idioma = " & Generic.Databases.Database.Item("DBCache").QueryLiteral.FromNumber(iIdiomaActual))

            str.Append(" AND Fecha_Final Is Null ")
            str.Append(" ORDER BY F.id_fase ")
            Return str.ToString

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            str = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same query for groups: Es_Grupo = 1 replaces Es_fase = 1.
    ''' </summary>
    Public Function sQuerySelectGrupos(ByVal iIdiomaActual As Integer) As String


        Dim str As System.Text.StringBuilder

        Try

            str = New StringBuilder(384 + 32)
            str.Append("SELECT F.id_fase   , Nombre ")
            str.Append(" FROM Tipos_Fases_Edificacion_Idiomas I, Tipos_Fases_Edificacion F ")
            str.Append(" WHERE I.Id_fase = F.Id_fase ")
            str.Append(" AND Es_Grupo =1 ")
            str.Append(" AND Es_baremable = 1 ")
            str.Append(" AND Id_Idioma = " & Generic.Databases.Database.Item("DBCache").QueryLiteral.FromNumber(iIdiomaActual))
            str.Append(" AND Fecha_Final Is Null ")
            str.Append(" ORDER BY F.id_fase ")
            Return str.ToString

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            str = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Lists the phase ids belonging to one group, ordered by id, with the group id written as a
    ''' DBCache number literal.
    ''' </summary>
    Public Function sQuerySelectFasesEnGrupo(ByVal IdGrupo As Byte) As String

        Dim str As System.Text.StringBuilder

        Try

            str = New StringBuilder(180)
            str.Append("SELECT id_fase    ")
            str.Append(" FROM Tipos_Fases_Edificacion_Grupos")
            str.Append(" WHERE ")
            str.Append(" Id_Grupo = " & Generic.Databases.Database.Item("DBCache").QueryLiteral.FromNumber(IdGrupo))
            str.Append(" ORDER BY id_fase ")
            Return str.ToString

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            str = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns phases and groups together, since no Es_fase or Es_Grupo filter is applied, and
    ''' includes Es_Grupo so the two kinds of row can be told apart. The Grupo column of the phase
    ''' grid reads its names from this result.
    ''' </summary>
    Public Function sQuerySelectFasesGrupos(ByVal iIdiomaActual As Integer) As String

        Dim str As System.Text.StringBuilder

        Try
            ' Añadimos los grupos
            str = New StringBuilder(380)
            str.Append("SELECT F.id_fase,  Nombre, F.Es_Grupo ")
            str.Append(" FROM Tipos_Fases_Edificacion_Idiomas I, Tipos_Fases_Edificacion F ")
            str.Append(" WHERE I.Id_fase = F.Id_fase ")
            str.Append(" AND Es_baremable = 1 ")
            str.Append(" AND Id_Idioma = " & Database.Item("DBCache").QueryLiteral.FromNumber(iIdiomaActual))
            str.Append(" AND Fecha_Final Is Null ")
            str.Append(" ORDER BY F.id_fase ")

            Return str.ToString

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            str = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns one row per phase of each group linked to the title, joining the title-to-group
    ''' links with the group-to-phase table. The title id is written with the DBCentral literal
    ''' formatter.
    ''' </summary>
    Public Function dbCmdSelectDocumentoTituloGruposFasesEdificacion(ByVal idTitulo As Integer) As String
        Dim str As System.Text.StringBuilder

        Try
            str = New StringBuilder(274)

            str.Append("SELECT tipos_fases_edificacion_grupos.id_grupo,tipos_fases_edificacion_grupos.id_fase ")
            str.Append("FROM tipos_Documentos_titulos_grupos_fases_Edificacion, tipos_fases_edificacion_grupos ")
            str.Append("WHERE id_tipo_documento_titulo = " & Database.Item("DBCentral").QueryLiteral.FromNumber(idTitulo))
            str.Append(" AND tipos_fases_edificacion_grupos.id_grupo=tipos_Documentos_titulos_grupos_fases_Edificacion.id_grupo ")

            Return str.ToString

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            str = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns the titles valid on the entry date in the given language: start date strictly before
    ''' it, and end date null or strictly after it. A title flagged always active is also returned,
    ''' using Siempre_Activo_Estudio under TORNERA and Siempre_Activo_Gestion otherwise. A title
    ''' starting or ending exactly on the entry date is left out unless flagged, and results are
    ''' ordered by name.
    ''' </summary>
    Public Function dbCmdSelectTitulosDocumentoVigentesSegunFecha(ByVal iIdioma As Integer, ByVal dtFechaEntrada As Date) As String
        Dim str As System.Text.StringBuilder

        Try

            str = New StringBuilder
            str.Append("SELECT * ")
            str.Append("FROM  tipos_documentos_titulos ")
            str.Append("INNER JOIN tipos_documentos_titulos_Idiomas ")
            str.Append("ON tipos_documentos_titulos.Id_tipo_documento_titulo ")
            str.Append(" = tipos_documentos_titulos_Idiomas.Id_tipo_documento_titulo ")
            ' The language id is concatenated as a plain integer, unlike the dates, which go
            ' through the DBCache formatter.
            str.Append(" WHERE id_Idioma = " & iIdioma & " ")
            str.Append(" AND ( ")
            str.Append("(( Fecha_Inicial < " & Database.Item("DBCache").QueryLiteral.FromDateTime(dtFechaEntrada) & " )")
            str.Append(" AND( Fecha_Final is NULL ")
            str.Append(" OR Fecha_Final > " & Database.Item("DBCache").QueryLiteral.FromDateTime(dtFechaEntrada) & " ))")
            If SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                str.Append(" OR Siempre_Activo_Estudio = 1) ")
            Else
                str.Append(" OR Siempre_Activo_Gestion = 1) ")

            End If
            str.Append(" ORDER BY nombre")
            Return str.ToString

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            str = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Checks that the text is a number within inclusive bounds. "Integer" and "Double" are the
    ''' recognised types, and any other type string returns True. With "Integer", CInt rounds first,
    ''' so "100.4" becomes 100 and passes a 0 to 100 range, whereas with "Double" it fails.
    ''' </summary>
    Public Function ValidaDatos(ByVal TextoValidar As String, ByVal TipoValidacion As String, ByVal ValorMinimo As Integer, ByVal ValorMaximo As Integer) As Boolean
        Dim Mensaje As String
        Dim Resultado As Boolean


        Try
            Mensaje = ""
            Resultado = True
            Select Case TipoValidacion
                Case "Integer"
                    If Not IsNumeric(TextoValidar) Then
                        Resultado = False

                    Else
                        If CInt(TextoValidar) > ValorMaximo Or CInt(TextoValidar) < ValorMinimo Then
                            Resultado = False
                        End If
                    End If

                Case "Double"
                    If Not IsNumeric(TextoValidar) Then
                        Resultado = False
                    Else
                        If CDbl(TextoValidar) > ValorMaximo Or CDbl(TextoValidar) < ValorMinimo Then
                            Resultado = False
                        End If
                    End If
            End Select

            Return Resultado
        Catch exLog As LogSavedException
            ' It has already been logged, so just relanch
            Throw exLog

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Reloads the lookup tables, the phase combo and the tool tips when the language differs from
    ''' the last one seen, or on the first call after Load. The test groups as A OrElse ((Not B) And
    ''' C). A call made before Load completes still marks the language as loaded, so a later call
    ''' with the same language reloads nothing.
    ''' </summary>
    Friend Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)

        Try
            If Me.m_iCurrentLanguage <> ResourcesPool.ActualLanguage OrElse Not m_bLenguajeCargado And m_bformload Then

                ' Cambiamos de idioma la grid
                Me.CargarTablasTipos()

                ' Refrescamos los campos Tipos de combos
                Me.bCargarCombo(m_frmFormClonado.comboFases, TIPOS_FASES_COMBO, Me.NOMBRE, Me.ID_FASE)
                Me.ConfigurarToolTip()

            End If
            Me.m_bLenguajeCargado = True
            Me.m_iCurrentLanguage = ResourcesPool.ActualLanguage

        Catch exLog As LogSavedException
            ' It has already been logged, so just relanch
            Throw exLog

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub


    'Se rellena el combo de Título del Documento
    Private Sub RellenarComboTituloDocumento()
        ' Loads the titles into a data set separate from m_dSetTipos, with the same date query,
        ' fallback and delegation filter as CargarTablasTipos. It binds that data set to
        ' comboTitulo, using the qualified id column as the value.
        Dim ocache As CacheBDCliente
        Dim dSet As DataSet
        Dim dr As DataRow

        Try
            dSet = New DataSet()
            ocache = New CacheBDCliente()

            Try
                ocache.DameTablaSelect(dSet, TIPOS_DOCUMENTOS_TITULOS, Me.dbCmdSelectTitulosDocumentoVigentesSegunFecha(ResourcesPool.ActualLanguage, CDate(m_frmFormClonado.dtPickerFechaEntrada.Value.ToShortDateString)))
            Catch ex As Exception
                ocache.DameTablaEnIdioma(dSet, TIPOS_DOCUMENTOS_TITULOS, "Id_Tipo_Documento_Titulo", ResourcesPool.ActualLanguage)
            End Try

            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                If m_frmFormClonado.CodigoArchivo.Substring(0, 2).ToUpper = Me.DameCodigoDeIdDelegacion(9).ToUpper Then 'DEL PONTEVEDRA
                    For Each dr In dSet.Tables(TIPOS_DOCUMENTOS_TITULOS).Rows
                        If dr.Item("Tramitacion_Exclusiva_Fisica") Is System.DBNull.Value OrElse CInt(dr.Item("Tramitacion_Exclusiva_Fisica")) <> 1 Then
                            dr.Delete()
                        End If
                    Next
                    dSet.AcceptChanges()
                End If
            End If


            'Carga del Combo de Tipo de Título
            Me.m_frmFormClonado.comboTitulo.DataSource = Nothing
            ' DataSource is cleared first, since the Items of a data-bound combo cannot be
            ' cleared.
            Me.m_frmFormClonado.comboTitulo.Items.Clear()
            Me.m_frmFormClonado.comboTitulo.DataSource = dSet.Tables(0)
            Me.m_frmFormClonado.comboTitulo.DisplayMember = Me.NOMBRE
            Me.m_frmFormClonado.comboTitulo.ValueMember = "tipos_documentos_titulos.Id_Tipo_Documento_Titulo"

            dSet.Dispose()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Binds a combo to a table of m_dSetTipos. Clearing DataSource first makes the combo take the
    ''' new table after m_dSetTipos has been rebuilt. Columns(name).ColumnName returns the name in
    ''' the table's own casing, and a missing table or column raises an exception that is logged and
    ''' rethrown.
    ''' </summary>
    Friend Sub bCargarCombo(ByVal oComboBox As Gui.Forms.WinComboBox, _
                        ByVal NameTable As String, _
                        ByVal NameColumnDisplayMember As String, _
                        ByVal NameColumnValueMember As String)
        Try
            With oComboBox

                .DataSource = Nothing
                .DataSource = Me.m_dSetTipos.Tables(NameTable)
                .DisplayMember = Me.m_dSetTipos.Tables(NameTable).Columns(NameColumnDisplayMember).ColumnName
                .ValueMember = Me.m_dSetTipos.Tables(NameTable).Columns(NameColumnValueMember).ColumnName

            End With

        Catch exLog As LogSavedException
            ' It has already been logged, so just relanch
            Throw exLog

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
#End Region

#Region "Seleccionar Trabajo de Usuario"
    ''' <summary>
    ''' Sets the entry date to the user's working date. A failure is logged but not rethrown, so
    ''' Load continues with the picker's current date.
    ''' </summary>
    Private Sub SeleccionarValoresTrabajoUsuario()
        Try
            Me.m_frmFormClonado.dtPickerFechaEntrada.Value = ValoresTrabajoUsuario.FechaTrabajoAltas

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
        End Try
    End Sub

#End Region

#Region "Funciones de comprobación"

    ''' <summary>
    ''' Validates before saving. A title is required, and so is a delivery delegation when that
    ''' combo is visible. The title must then be valid for the expediente's municipality, and under
    ''' TORNERA the user must confirm when an open shipment already has a document with the same
    ''' title. Each failing check has already shown its message by the time False is returned.
    ''' </summary>
    Private Function ComprobarCamposObligatorios() As Boolean
        Dim bRes As Boolean
        Dim objDocumento As SolteVan.ComponentesDeServidor.RegistroDocumental.Documento

        Try
            objDocumento = New ComponentesDeServidor.RegistroDocumental.Documento()
            bRes = True

            If Me.m_frmFormClonado.comboTitulo.Text = "" Then
                bRes = False
            End If

            If Me.m_frmFormClonado.ComboBoxEntregadoEn.Visible = True AndAlso Me.m_frmFormClonado.ComboBoxEntregadoEn.SelectedValue Is Nothing Then
                bRes = False
            End If

            If bRes = False Then
                WinMsgForm.ShowError(ResourcesPool.GetString("TextFaltanDatos"))
            End If

            'COMPROBAMOS SI EL DOCUMENTO ES VALIDO PARA EL MUNICIPIO
            If bRes = True And ComprobarDocumentoValidoEnConcello(Me.m_iIdExpediente, CInt(Me.m_frmFormClonado.comboTitulo.SelectedValue)) = False Then
                bRes = False
            End If

            ' Only a Yes answer lets the save go on; any other answer stops it.
            If bRes = True And SolteVan.ComponentesDeServidor.Constantes.TORNERA And Not Me.m_frmFormClonado.comboTitulo.SelectedValue Is Nothing Then

                'CUANDO ES TORTAFEN ESTUDIO SI EXISTE YA UN DOCUMENTO IGUAL DE TIPO TITULO EN ENVIO ABIERTO MOSTRAMOS EL MENSAJE
                If objDocumento.bComprobarSiExisteDocumentoIgualTituloEnvioAbiertoEnTorneRa(Me.m_iIdExpediente, CInt(Me.m_frmFormClonado.comboTitulo.SelectedValue)) = True Then

                    If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageExisteDocumentoEnvioAbiertoIgualTitulo"), MessageBoxButtons.YesNo) <> System.Windows.Forms.DialogResult.Yes Then
                        bRes = False
                    End If

                    CType(Me.m_frmFormClonado, Windows.Forms.Form).Refresh()
                End If
            End If

            Return bRes

        Catch exLog As LogSavedException
            ' It has already been logged, so just relanch
            Throw exLog

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            If objDocumento IsNot Nothing Then
                objDocumento = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Asks the server whether the title is valid in the expediente's municipality. If that call
    ''' throws, the error is ignored and the title counts as valid. When the title is not valid, the
    ''' user sees the message and the title combo takes the focus.
    ''' </summary>
    Private Function ComprobarDocumentoValidoEnConcello(ByVal iIdExpediente As Integer, ByVal iIdTipoDocumentoTitulo As Integer) As Boolean
        Dim objDocumento As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
        Dim bvalido As Boolean = True

        Try
            Try
                bvalido = objDocumento.bCompruebaDocumentoValidoEnMunicipio(iIdExpediente, iIdTipoDocumentoTitulo)
            Catch

            End Try


            If bvalido = False Then
                WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageDocumentoNoValidoEnMuncipio"))
                Me.m_frmFormClonado.comboTitulo.Focus()
                CType(Me.m_frmFormClonado, Windows.Forms.Form).Refresh()
            End If
            Return bvalido
        Catch exLog As LogSavedException
            ' It has already been logged, so just relanch
            Throw exLog

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function


    ''' <summary>
    ''' Requires one of the two modification check boxes of the active mode: NuevoDocumento or
    ''' Modificaciones in the old mode, or their new-calculation counterparts otherwise. In both
    ''' modes the focus goes to CheckBoxNuevoDocumento after the message.
    ''' </summary>
    Private Function ComprobarTiposModificaciones() As Boolean
        Dim bRes As Boolean

        Try

            bRes = True
            If Not Me.m_bNuevoCalculoTrabajos Then
                If CType(Me.m_frmFormClonado.CheckBoxNuevoDocumento, CheckBox).Checked = False And CType(Me.m_frmFormClonado.CheckBoxModificacions, CheckBox).Checked = False Then

                    WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageDebeSeleccionarTipoModificacionesDocumento"))
                    CType(Me.m_frmFormClonado, Windows.Forms.Form).Refresh()

                    bRes = False

                    Me.m_frmFormClonado.CheckBoxNuevoDocumento.Focus()
                End If
            Else
                If CType(m_frmFormClonado.checkBoxNuevoCalculoNuevoDocumento, CheckBox).Checked = False And CType(Me.m_frmFormClonado.CheckBoxNuevoCalculoModificaciones, CheckBox).Checked = False Then

                    WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageDebeSeleccionarTipoModificacionesDocumento"))
                    CType(Me.m_frmFormClonado, Windows.Forms.Form).Refresh()

                    bRes = False

                    Me.m_frmFormClonado.CheckBoxNuevoDocumento.Focus()
                End If
            End If
            Return bRes

        Catch exLog As LogSavedException
            ' It has already been logged, so just relanch
            Throw exLog

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function


    ''' <summary>
    ''' Comprueba si el Ayuntamiento Seleccionado por el usuario,
    ''' a partir de cierta fecha no permite DOCUMENTOS FÍSICOS..
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>Comprueba si en el fichero de configuración se hayan los
    ''' ayuntamientos que no permiten documento Físico a partir de una fecha determinada</remarks>
    Private Function ComprobarDocumentoFisicoPermitido() As Boolean
        ' Once the entry date reaches the FechaFinFormatoFisico setting, only titles in the
        ' comma-separated DocsFisicosPermitidos setting may be saved, unless the user has the
        ' EdicionRegistro permission. An empty list lifts the restriction. If either setting
        ' cannot be read, the list is treated as empty and a fixed fallback date is used.
        Dim bRes As Boolean
        Dim sDocsFisicosPermitidos As String
        Dim dFechaLimiteFisicos As DateTime

        Try

            bRes = True

            Try
                sDocsFisicosPermitidos = ConfigurationSettings.AppSettings.Get("DocsFisicosPermitidos")
                dFechaLimiteFisicos = ConfigurationSettings.AppSettings.Get("FechaFinFormatoFisico")

            Catch
                sDocsFisicosPermitidos = ""
                dFechaLimiteFisicos = "01/10/2045"

            End Try


            If Me.m_frmFormClonado.dtPickerFechaEntrada.Value >= dFechaLimiteFisicos Then
                ' Spaces are removed and a leading comma is added, then ",id," is searched, so an
                ' id matches only when a comma follows it in the setting. For example, "3, 7,12,"
                ' lets titles 12 and 7 through.
                If sDocsFisicosPermitidos <> "" AndAlso ("," & sDocsFisicosPermitidos.Replace(" ", "")).IndexOf("," & Me.m_frmFormClonado.comboTitulo.SelectedValue & ",") = -1 Then
                    If Not Permisos.PermisosUsuario.TienePermisosPara(Permisos.Funcionalidades.EdicionRegistro) Then
                        WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageDocumentoFisicoNoPermitido"))
                        CType(Me.m_frmFormClonado, Windows.Forms.Form).Refresh()
                        bRes = False

                        Me.m_frmFormClonado.comboTitulo.Focus()
                    End If
                End If
            End If

            Return bRes

        Catch exLog As LogSavedException
            ' It has already been logged, so just relanch
            Throw exLog

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Finds the attribute row whose id_Atributo is 4 and lays CheckBoxITE over its Valor cell,
    ''' ticking it when the value is "1". Example: with grid top 100, row height 20 and the third
    ''' row, Top = 100 + 20 × 3 + 4 = 164 and Left = grid left + 110 + 2. Checked is set while the
    ''' box is still hidden, so the ITE handler, which needs the box visible, does not write the
    ''' value back.
    ''' </summary>
    Private Sub ComprobarCheckBoxAtributos()
        Dim iRow As Integer
        Dim oCurrentCell As Syncfusion.Windows.Forms.Grid.GridCurrentCell

        Try
            OcultarCheckBoxAtributos()
            oCurrentCell = Me.m_frmFormClonado.gridAtributos.CurrentCell

            For iRow = 1 To m_frmFormClonado.gridAtributos.Binder.RecordCount
                If m_frmFormClonado.gridAtributos(iRow, CInt(iColumnsAtributos.id_Atributo) + 1).Text = "4" Then
                    'CUANDO EL ATRIBUTO ES INTEGRADO
                    Me.m_frmFormClonado.CheckBoxITE.Width = 67
                    Me.m_frmFormClonado.CheckBoxITE.Height = Me.m_frmFormClonado.gridAtributos.DefaultRowHeight - 1
                    Me.m_frmFormClonado.CheckBoxITE.Left = Me.m_frmFormClonado.gridAtributos.Left + CType(iColumnsAtributosWidth.Nombre, Integer) + 2
                    Me.m_frmFormClonado.CheckBoxITE.Top = Me.m_frmFormClonado.gridAtributos.Top + Me.m_frmFormClonado.gridAtributos.DefaultRowHeight * iRow + 4
                    If m_frmFormClonado.gridAtributos(iRow, CInt(iColumnsAtributos.Valor) + 1).Text = "1" Then
                        Me.m_frmFormClonado.CheckBoxITE.Checked = True
                    Else
                        Me.m_frmFormClonado.CheckBoxITE.Checked = False
                    End If
                    If SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                        Me.m_frmFormClonado.CheckBoxITE.Visible = False
                    Else
                        Me.m_frmFormClonado.CheckBoxITE.Visible = True
                    End If

                    PresentarCheckBoxAtributo()
                    Exit For
                End If
            Next

        Catch exLog As LogSavedException
            ' It has already been logged, so just relanch
            Throw exLog

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Resets the box to hidden, enabled, unticked and behind the grid. Hiding comes before
    ''' unticking, so the ITE handler skips that change.
    ''' </summary>
    Private Sub OcultarCheckBoxAtributos()

        Try
            Me.m_frmFormClonado.CheckBoxITE.Visible = False
            Me.m_frmFormClonado.CheckBoxITE.Enabled = True
            Me.m_frmFormClonado.CheckBoxITE.Checked = False
            Me.m_frmFormClonado.CheckBoxITE.SendToBack()
            Me.m_frmFormClonado.CheckBoxITE.Refresh()

        Catch exLog As LogSavedException
            ' It has already been logged, so just relanch
            Throw exLog

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Brings the box in front of the grid with the grid's background colour, and enables it only
    ''' in edit mode.
    ''' </summary>
    Private Sub PresentarCheckBoxAtributo()

        Try
            If Me.m_frmFormClonado.DisplayMode = DisplayModes.Edit Then
                Me.m_frmFormClonado.CheckBoxITE.BackColor = Me.m_frmFormClonado.gridAtributos.BackColor
                Me.m_frmFormClonado.CheckBoxITE.Enabled = True
            Else
                Me.m_frmFormClonado.CheckBoxITE.BackColor = Me.m_frmFormClonado.gridAtributos.BackColor
                Me.m_frmFormClonado.CheckBoxITE.Enabled = False
            End If

            Me.m_frmFormClonado.CheckBoxITE.BringToFront()
            Me.m_frmFormClonado.CheckBoxITE.Refresh()

        Catch exLog As LogSavedException
            ' It has already been logged, so just relanch
            Throw exLog

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Showing the group selects the substantial option, and hiding it clears both options. The
    ''' non-substantial radio button is only set explicitly when hiding.
    ''' </summary>
    Friend Sub OcultarMostrarGroupBoxSustancial(ByVal bVisible As Boolean)

        Try
            Me.m_frmFormClonado.GroupBoxSustanciales.Visible = bVisible
            If Not bVisible Then CType(Me.m_frmFormClonado.rbtModificacionesNoSustanciales, Windows.Forms.RadioButton).Checked = bVisible
            CType(Me.m_frmFormClonado.rbtModificacionesSustanciales, Windows.Forms.RadioButton).Checked = bVisible
            Me.m_frmFormClonado.rbtModificacionesNoSustanciales.Visible = bVisible
            Me.m_frmFormClonado.rbtModificacionesSustanciales.Visible = bVisible

        Catch exLog As LogSavedException
            ' It has already been logged, so just relanch
            Throw exLog

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Writes the check-box state into the single modification-types row that ClonarDocumento
    ''' receives. If the table is empty it creates the row with document id 0; otherwise it updates
    ''' row 0. Flags are 1 or 0, and Sustancial is null where it does not apply in the old mode but
    ''' always 0 or 1 in the new one.
    ''' </summary>
    Private Sub ActualizarInfoTiposDocumentoModificaciones()


        Try

            Dim drNueva As DataRow

            If Not Me.m_bNuevoCalculoTrabajos Then
                If Me.m_dTableDocumentosTiposModificaciones IsNot Nothing Then
                    If Me.m_dTableDocumentosTiposModificaciones.Rows.Count > 0 Then
                        Me.m_dTableDocumentosTiposModificaciones.Rows(0).Item("nuevo_documento") = IIf(CType(Me.m_frmFormClonado.CheckBoxNuevoDocumento, CheckBox).Checked = True, 1, 0)
                        Me.m_dTableDocumentosTiposModificaciones.Rows(0).Item("modificaciones") = IIf(CType(Me.m_frmFormClonado.CheckBoxModificacions, CheckBox).Checked = True, 1, 0)

                        ' Old mode with modifications: the sub flags copy their check boxes, but
                        ' are forced to 0 when CambiosEdif is hidden. Sustancial is set only when
                        ' afectan_edificacion is 1: CambiosEdif ticked with the substantial option
                        ' chosen gives 1, and CambiosEdif unticked gives null.
                        If Me.m_dTableDocumentosTiposModificaciones.Rows(0).Item("modificaciones") = 1 Then
                            Me.m_dTableDocumentosTiposModificaciones.Rows(0).Item("documentacion_adicional") = IIf(CType(Me.m_frmFormClonado.CheckBoxAdicional, CheckBox).Checked = True, 1, 0)
                            Me.m_dTableDocumentosTiposModificaciones.Rows(0).Item("afectan_edificacion") = IIf(CType(Me.m_frmFormClonado.CheckBoxCambiosEdif, CheckBox).Checked = True, 1, 0)
                            Me.m_dTableDocumentosTiposModificaciones.Rows(0).Item("no_afectan_edificacion") = IIf(CType(Me.m_frmFormClonado.CheckBoxCambiosNonEdif, CheckBox).Checked = True, 1, 0)

                            'CUANDO SOLO HAY UNA OPCION DE SELECCION LA SELECCIONO AUTOMATICAMENTE
                            If Not Me.m_frmFormClonado.CheckBoxCambiosEdif.Visible Then
                                Me.m_dTableDocumentosTiposModificaciones.Rows(0).Item("afectan_edificacion") = 0
                                Me.m_dTableDocumentosTiposModificaciones.Rows(0).Item("no_afectan_edificacion") = 0
                                Me.m_dTableDocumentosTiposModificaciones.Rows(0).Item("documentacion_adicional") = 0
                            End If

                            'TRES CASOS 
                            ' PUEDE SER UNA DOCUMENTACION ADICIONAL (No tocan edificacion no sustancial)
                            ' PUEDE QUE TOQUEN LA EDIFICACION (Modif sustanciales si, no sustancial no) 
                            ' PUEDEN SER LAS TRES CASILLAS SELECCIONADAS (1ªCaso y 2ºCaso SI)

                            If Me.m_dTableDocumentosTiposModificaciones.Rows(0).Item("afectan_edificacion") = 1 Then

                                If CType(Me.m_frmFormClonado.rbtModificacionesSustanciales, Windows.Forms.RadioButton).Checked = True Then
                                    Me.m_dTableDocumentosTiposModificaciones.Rows(0).Item("Sustancial") = 1
                                Else
                                    Me.m_dTableDocumentosTiposModificaciones.Rows(0).Item("Sustancial") = 0
                                End If
                            Else
                                Me.m_dTableDocumentosTiposModificaciones.Rows(0).Item("Sustancial") = DBNull.Value
                            End If

                        Else
                            Me.m_dTableDocumentosTiposModificaciones.Rows(0).Item("documentacion_adicional") = 0
                            Me.m_dTableDocumentosTiposModificaciones.Rows(0).Item("afectan_edificacion") = 0
                            Me.m_dTableDocumentosTiposModificaciones.Rows(0).Item("no_afectan_edificacion") = 0
                            Me.m_dTableDocumentosTiposModificaciones.Rows(0).Item("Sustancial") = DBNull.Value
                        End If

                    Else
                        ' New row in the old mode: documentacion_adicional is written twice and
                        ' ends with the CheckBoxAdicional value. sustancial is only filled when
                        ' both Modificaciones and CambiosEdif are ticked.
                        drNueva = Me.m_dTableDocumentosTiposModificaciones.NewRow()
                        drNueva.Item("id_expediente") = Me.m_frmFormClonado.IdExpediente
                        drNueva.Item("id_documento") = 0
                        drNueva.Item("nuevo_documento") = IIf(CType(Me.m_frmFormClonado.CheckBoxNuevoDocumento, CheckBox).Checked = True, 1, 0)
                        drNueva.Item("modificaciones") = IIf(CType(Me.m_frmFormClonado.CheckBoxModificacions, CheckBox).Checked = True, 1, 0)
                        drNueva.Item("documentacion_adicional") = IIf(CType(Me.m_frmFormClonado.CheckBoxCambiosEdif, CheckBox).Checked = True, 1, 0)
                        drNueva.Item("afectan_edificacion") = IIf(CType(Me.m_frmFormClonado.CheckBoxCambiosEdif, CheckBox).Checked = True, 1, 0)
                        drNueva.Item("documentacion_adicional") = IIf(CType(Me.m_frmFormClonado.CheckBoxAdicional, CheckBox).Checked = True, 1, 0)
                        drNueva.Item("no_afectan_edificacion") = IIf(CType(Me.m_frmFormClonado.CheckBoxCambiosNonEdif, CheckBox).Checked = True, 1, 0)

                        If CType(Me.m_frmFormClonado.CheckBoxModificacions, CheckBox).Checked = True And CType(Me.m_frmFormClonado.CheckBoxCambiosEdif, CheckBox).Checked = True Then

                            drNueva.Item("sustancial") = IIf(CType(Me.m_frmFormClonado.rbtModificacionesSustanciales, Windows.Forms.RadioButton).Checked = True, 1, 0)

                        Else
                            drNueva.Item("sustancial") = DBNull.Value
                        End If
                        Me.m_dTableDocumentosTiposModificaciones.Rows.Add(drNueva)
                    End If
                End If

            Else
                If Me.m_dTableDocumentosTiposModificaciones IsNot Nothing Then
                    If Me.m_dTableDocumentosTiposModificaciones.Rows.Count > 0 Then
                        ' New mode. Modifications with the substantial option give Modificaciones
                        ' 1, Sustancial 1, Afectan 1 and No_afectan 0; with the basic option they
                        ' give 1, 0, 0 and 1; without modifications all four are 0.
                        ' Documentacion_Adicional is not updated on an existing row and is 0 on a
                        ' new one.
                        Me.m_dTableDocumentosTiposModificaciones.Rows(0).Item("Nuevo_Documento") = IIf(CType(Me.m_frmFormClonado.checkBoxNuevoCalculoNuevoDocumento, CheckBox).Checked = True, 1, 0)

                        If CType(Me.m_frmFormClonado.CheckBoxNuevoCalculoModificaciones, CheckBox).Checked = True Then
                            Me.m_dTableDocumentosTiposModificaciones.Rows(0).Item("Modificaciones") = 1
                            Me.m_dTableDocumentosTiposModificaciones.Rows(0).Item("Sustancial") = IIf(Me.m_frmFormClonado.rbtNuevoCalculoModificacionesSustanciales.Checked = True, 1, 0)
                            Me.m_dTableDocumentosTiposModificaciones.Rows(0).Item("Afectan_edificacion") = IIf(Me.m_frmFormClonado.rbtNuevoCalculoModificacionesSustanciales.Checked = True, 1, 0)
                            Me.m_dTableDocumentosTiposModificaciones.Rows(0).Item("No_afectan_edificacion") = IIf(Me.m_frmFormClonado.rbtNuevoCalculoModificacionesBasicas.Checked = True, 1, 0)

                        Else
                            Me.m_dTableDocumentosTiposModificaciones.Rows(0).Item("Modificaciones") = 0
                            Me.m_dTableDocumentosTiposModificaciones.Rows(0).Item("Afectan_edificacion") = 0
                            Me.m_dTableDocumentosTiposModificaciones.Rows(0).Item("No_afectan_edificacion") = 0
                            Me.m_dTableDocumentosTiposModificaciones.Rows(0).Item("Sustancial") = 0
                        End If
                    Else
                        drNueva = Me.m_dTableDocumentosTiposModificaciones.NewRow()
                        drNueva.Item("id_expediente") = Me.m_frmFormClonado.IdExpediente
                        drNueva.Item("id_documento") = 0
                        drNueva.Item("nuevo_documento") = IIf(CType(Me.m_frmFormClonado.checkBoxNuevoCalculoNuevoDocumento, CheckBox).Checked = True, 1, 0)
                        drNueva.Item("modificaciones") = IIf(CType(Me.m_frmFormClonado.CheckBoxNuevoCalculoModificaciones, CheckBox).Checked = True, 1, 0)
                        If CType(Me.m_frmFormClonado.CheckBoxNuevoCalculoModificaciones, CheckBox).Checked = True Then
                            drNueva.Item("afectan_edificacion") = IIf(CType(Me.m_frmFormClonado.rbtNuevoCalculoModificacionesSustanciales, Windows.Forms.RadioButton).Checked = True, 1, 0)

                            drNueva.Item("documentacion_adicional") = 0
                            drNueva.Item("no_afectan_edificacion") = IIf(CType(Me.m_frmFormClonado.rbtNuevoCalculoModificacionesBasicas, Windows.Forms.RadioButton).Checked = True, 1, 0)
                            drNueva.Item("sustancial") = IIf(CType(Me.m_frmFormClonado.rbtNuevoCalculoModificacionesSustanciales, Windows.Forms.RadioButton).Checked = True, 1, 0)
                        Else
                            drNueva.Item("afectan_edificacion") = 0
                            drNueva.Item("documentacion_adicional") = 0
                            drNueva.Item("no_afectan_edificacion") = 0
                            drNueva.Item("sustancial") = 0
                        End If

                        Me.m_dTableDocumentosTiposModificaciones.Rows.Add(drNueva)
                    End If


                End If
            End If
        Catch exLog As LogSavedException
            ' It has already been logged, so just relanch
            Throw exLog

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Returns True when the cached Tipos_Documentos_Titulos has a row for the selected title with
    ''' Precio_Fijo = 1 or Dificultad_Fija = 1. No title means id 0, and any failure in the lookup
    ''' gives False. With no As clause, the result is an Object holding a Boolean.
    ''' </summary>
    Private Function bCompruebaPrecioFijoDificultadFijaSegunTipoDocumento()
        Dim oCache As New CacheBDCliente
        Dim oDataSet As New DataSet
        Dim Filtro As String
        Dim IdTipoDocumento As Integer
        Dim bVariasModificaciones As Boolean

        Try
            Try

                If Not Me.m_frmFormClonado.comboTitulo.SelectedValue Is Nothing Then
                    IdTipoDocumento = Me.m_frmFormClonado.comboTitulo.SelectedValue
                Else
                    IdTipoDocumento = 0
                End If


                ' Example filter for title 12: id_tipo_documento_titulo=12 and ( Precio_Fijo=1 or
                ' Dificultad_Fija=1 ).
                Filtro = "id_tipo_documento_titulo=" & IdTipoDocumento.ToString & " and ( Precio_Fijo=1 or Dificultad_Fija=1) "
                If oCache.DameTabla(oDataSet, "Tipos_Documentos_Titulos", Filtro).Rows.Count > 0 Then
                    bVariasModificaciones = True
                End If
            Catch

            End Try

            Return bVariasModificaciones

        Catch exLog As LogSavedException
            ' It has already been logged, so just relanch
            Throw exLog

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            oCache = Nothing
        End Try

    End Function
#End Region

End Class
