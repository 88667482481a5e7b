' Loads the lookup tables behind the case form's selectors, loads one case into a dataset, and
' saves a new or edited case through Expediente. CargarCombosDeTipos fills m_dSetTipos and binds
' the combos. CargarDataSetExpediente replaces m_dSetExpediente. GuardarCambios,
' GuardarNuevoExpediente and ComprobarTipoExpedienteEnNuevoModelo then read m_dSetExpediente, so
' it must be loaded first; GuardarCambios uses its "Expediente" row as the baseline for spotting
' edits. Every method handles errors the same way: a LogSavedException passes up unchanged, and
' any other exception is written to the remote log and replaced by a new LogSavedException, so
' callers see one exception type with the log already written.
#Region " Imports "

Option Explicit On 

Imports Generic
Imports Generic.Log
Imports Generic.Resources
Imports Generic.ServiceComponents
Imports Generic.Data.DataScheme2000.SqlServer
Imports Generic.Data.DataManager
Imports Generic.Forms
Imports Generic.Controls
Imports Generic.Controls.Layout
Imports Generic.Parametros
Imports Generic.Services
Imports Gui
Imports Gui.MenuTreeView
Imports Gui.FormsC
Imports SolteVan.EvlaRex
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.MenuPrincipal
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.RegistroDocumental


#End Region

Partial Public Class FormExpedienteCode

#Region " Miembros "

#Region " Datos "


#Region "Tablas"
#End Region

#Region "Columnas"

#End Region

#End Region

#End Region


#Region " Métodos Privados "

#Region " Datos "

    ''' <summary>
    ''' Builds a new m_dSetTipos on each call, dropping the previous set, and binds each combo to a
    ''' table taken from it in the current UI language.
    ''' </summary>
    Private Sub CargarCombosDeTipos()
        Dim dtEstados As DataTable
        Dim dtClases As DataTable
        Dim dtTareas As DataTable
        Dim dtTarifas As DataTable

        Try

            Dim _cBDCliente As New CacheBDCliente
            m_dSetTipos = New DataSet

            ' DameTablaEnIdioma adds the table to m_dSetTipos and returns it; the returned table
            ' is what each combo is bound to below.
            dtEstados = _cBDCliente.DameTablaEnIdioma(m_dSetTipos, TIPOS_EXPEDIENTES_ESTATUS, Me.ID_ESTATUS, ResourcesPool.ActualLanguage)
            dtClases = _cBDCliente.DameTablaEnIdioma(m_dSetTipos, TIPOS_EXPEDIENTES_CLASES_ENCARGO, ID_CLASE_ENCARGO, ResourcesPool.ActualLanguage)
            dtTareas = _cBDCliente.DameTablaEnIdioma(m_dSetTipos, TIPOS_EXPEDIENTES_TRABAJOS, ID_TRABAJO, ResourcesPool.ActualLanguage)
            dtTarifas = _cBDCliente.DameTablaEnIdioma(m_dSetTipos, TIPOS_EXPEDIENTES_TARIFAS, ID_TARIFA, ResourcesPool.ActualLanguage)
            ' The attributes lookup goes into m_dSetTipos only; its return value is not kept and
            ' no control is bound to it here.
            _cBDCliente.DameTablaEnIdioma(m_dSetTipos, TIPOS_EXPEDIENTES_ATRIBUTOS, "Id_Atributo", ResourcesPool.ActualLanguage)


            m_frmMeFormExpediente.WinComboBoxEstado.DataSource = dtEstados
            m_frmMeFormExpediente.WinComboBoxEstado.DisplayMember = NOMBRE
            m_frmMeFormExpediente.WinComboBoxEstado.ValueMember = "TIPOS_Expedientes_Estatus.Id_Estatus"


            m_frmMeFormExpediente.WinComboBoxClaseEncargo.DataSource = dtClases
            m_frmMeFormExpediente.WinComboBoxClaseEncargo.DisplayMember = NOMBRE
            m_frmMeFormExpediente.WinComboBoxClaseEncargo.ValueMember = "TIPOS_Expedientes_Clases_Encargo.Id_Clase_Encargo"

            m_frmMeFormExpediente.WinComboBoxTipoTrabajo.DataSource = dtTareas
            m_frmMeFormExpediente.WinComboBoxTipoTrabajo.DisplayMember = NOMBRE
            m_frmMeFormExpediente.WinComboBoxTipoTrabajo.ValueMember = "TIPOS_Expedientes_Trabajos.Id_Trabajo"

            m_frmMeFormExpediente.WinComboBoxTarifas.DataSource = dtTarifas
            m_frmMeFormExpediente.WinComboBoxTarifas.DisplayMember = NOMBRE
            m_frmMeFormExpediente.WinComboBoxTarifas.ValueMember = "TIPOS_Expedientes_Tarifas.Id_Tarifa"

            ' The physical delegations come from a custom query rather than a language table. The
            ' combo shows the delegation code, and its value, Id_Entidad_Delegacion, is what both
            ' save methods pass as the storage delegation.
            _cBDCliente.DameTablaSelect(m_dSetTipos, "TIPOS_DELEGACIONES_FISICAS", Utilidades.sQueryIdDelegacionesFisicas)

            m_frmMeFormExpediente.ComboBoxAlmacen.DataSource = m_dSetTipos.Tables("TIPOS_DELEGACIONES_FISICAS")
            m_frmMeFormExpediente.ComboBoxAlmacen.DisplayMember = "Codigo_Delegacion"
            m_frmMeFormExpediente.ComboBoxAlmacen.ValueMember = "Id_Entidad_Delegacion"

            ' Loaded into m_dSetTipos for later lookups; nothing in this method binds it.
            _cBDCliente.DameTabla(m_dSetTipos, "DATOS_ENTIDADES_COLEGIOS_DELEGACIONES")

            CargarWinTreeViewTiposEncargantes()
            CargarWinTreeViewTipologias()

        Catch ex As LogSavedException
            ' An exception that has already been logged is passed up as is, so it is not written
            ' to the log twice.
            Throw ex
        Catch ex As Exception
            ' Any other failure is logged here and replaced by a bare LogSavedException, so its
            ' details exist only in the remote log.
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

            If Not (dtEstados Is Nothing) Then
                dtEstados.Dispose()
                dtEstados = Nothing
            End If

            If Not (dtClases Is Nothing) Then
                dtClases.Dispose()
                dtClases = Nothing
            End If

            If Not (dtTareas Is Nothing) Then
                dtTareas.Dispose()
                dtTareas = Nothing
            End If

            If Not (dtTarifas Is Nothing) Then
                dtTarifas.Dispose()
                dtTarifas = Nothing
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Inserts the case built from the form controls. On success it switches the form to edit mode
    ''' for the new id and, when TORNERA is set, opens the document structure.
    ''' </summary>
    Private Sub GuardarNuevoExpediente()
        Dim aValues(11) As Object
        Dim oExpedente As Expediente
        Dim IdExpediente As Integer
        Dim oFormDocumentos As FormDocumentos

        Try

            oExpedente = New Expediente
            Dim dtCierre As DateTime
            ' An unchecked closing-date picker is sent as Date.MinValue instead of its displayed
            ' value; GuardarCambios follows the same rule.
            If m_frmMeFormExpediente.WinDateTimePickerCierre.Checked Then
                dtCierre = Me.m_frmMeFormExpediente.WinDateTimePickerCierre.Value
            Else
                dtCierre = Date.MinValue
            End If


            ' CInt of a combo with no selection (Nothing) yields 0. The case code, title and study
            ' code are trimmed, the observations are sent as typed, and the background and archive
            ' codes are upper-cased. Both tree combos need a selected node, or reading its Tag
            ' throws and the call ends as a LogSavedException.
            IdExpediente = oExpedente.InsertExpediente(m_frmMeFormExpediente.WinTextBoxCodigo.Text.Trim(), m_frmMeFormExpediente.WinTextBoxCodigoEstudio.Text.Trim(), CInt(Me.m_frmMeFormExpediente.WinComboBoxClaseEncargo.SelectedValue), New Number(Me.m_frmMeFormExpediente.WinComboBoxTipoTrabajo.SelectedValue), CInt(Me.m_frmMeFormExpediente.WinComboBoxEstado.SelectedValue), m_frmMeFormExpediente.WinDateTimePickerEntrada.Value, dtCierre, m_frmMeFormExpediente.WinTextBoxTitulo.Text.Trim(), m_frmMeFormExpediente.WinTextBoxObservaciones.Text, CStr(m_frmMeFormExpediente.WinComboTreeTipoEncargante.SelectedNode.Tag), CInt(m_frmMeFormExpediente.WinComboBoxTarifas.SelectedValue), CInt(CStr(Me.m_frmMeFormExpediente.WinComboTreeTipologia.SelectedNode.Tag)), m_dSetExpediente.Tables("Atributos"), CInt(m_frmMeFormExpediente.ComboBoxAlmacen.SelectedValue), m_frmMeFormExpediente.WinTextBoxAntecedente.Text.ToUpper, m_frmMeFormExpediente.WinTextBoxCodigoArchivo.Text.ToUpper, New Object() {EstadoDeUsuario.UsuarioConectado})
            ' A result of -1 leaves the form untouched in its new-case state; only the cursor is
            ' reset.
            If Not IdExpediente = -1 Then

                ' The new id is stored before the mode change, so the address and structure menus
                ' below act on the stored case.
                m_frmMeFormExpediente.IdExpediente = IdExpediente

                'Esto es para que no salgan letreros de (Nuevo documento, nuevo expediente)
                EstablecerPropiedadesFormulario("existente")
                m_frmMeFormExpediente.ChangeDisplayMode(DisplayModes.Edit)
                ' Opens address editing straight away, with no sender or event arguments; the
                ' address list checked below is read after this returns.
                m_frmMeFormExpediente.MenuEditarDirecciones(Nothing, Nothing)
                m_frmMeFormExpediente.Refresh()

                'Si es estudio, y hay al menos una dirección cargo su carpeta fisica
                If ComponentesDeServidor.Constantes.TORNERA Then
                    If m_frmMeFormExpediente.WinListViewDirecciones.Items.Count > 0 Then
                        ' The Tag is set just before MenuEstructuraDocumental runs, and layout is
                        ' suspended around that call.
                        m_frmMeFormExpediente.Tag = "nuevoexpediente"
                        m_frmMeFormExpediente.SuspendLayout()
                        m_frmMeFormExpediente.MenuEstructuraDocumental(Nothing, Nothing)
                        m_frmMeFormExpediente.ResumeLayout()
                    End If
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Runs on success and on failure, so the cursor is always returned to the default.
            m_frmMeFormExpediente.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Compares every editable field of the first "Expediente" row with its control and copies any
    ''' difference into the row, setting ud. Only when ud is True does it call UpdateExpediente, and
    ''' that call takes every value from the controls rather than from the row. For example, a
    ''' stored title "Obra" and a textbox holding " Obra " trim to equal strings, so that field
    ''' leaves ud False.
    ''' </summary>
    Private Sub GuardarCambios()
        Dim ud As Boolean
        Dim drExp As DataRow
        Dim drAtributo As DataRow
        Dim oExpediente As Expediente
        Dim dt As DateTime
        Dim nNumFilaAtributo As Integer

        Try

            drExp = m_dSetExpediente.Tables("Expediente").Rows(0)
            If Not IsDBNull(drExp(TITULO)) Then


                If drExp(TITULO) <> m_frmMeFormExpediente.WinTextBoxTitulo.Text.Trim() Then
                    drExp(TITULO) = m_frmMeFormExpediente.WinTextBoxTitulo.Text.Trim()
                    ud = True
                End If
            Else
                If m_frmMeFormExpediente.WinTextBoxTitulo.Text.Trim() <> "" Then
                    drExp(TITULO) = m_frmMeFormExpediente.WinTextBoxTitulo.Text.Trim()
                    ud = True
                End If
            End If

            If Not IsDBNull(drExp(EXPEDIENTE_CODIGO_ESTUDIO)) Then


                If drExp(EXPEDIENTE_CODIGO_ESTUDIO) <> m_frmMeFormExpediente.WinTextBoxCodigoEstudio.Text.Trim() Then
                    drExp(EXPEDIENTE_CODIGO_ESTUDIO) = m_frmMeFormExpediente.WinTextBoxCodigoEstudio.Text.Trim()
                    ud = True
                End If
            Else
                If m_frmMeFormExpediente.WinTextBoxCodigoEstudio.Text.Trim() <> "" Then
                    drExp(EXPEDIENTE_CODIGO_ESTUDIO) = m_frmMeFormExpediente.WinTextBoxCodigoEstudio.Text.Trim()
                    ud = True
                End If
            End If

            If Not IsDBNull(drExp(ID_ESTATUS)) Then
                ' A stored status combined with a combo that has no selection clears the column to
                ' DBNull and counts as a change.
                If m_frmMeFormExpediente.WinComboBoxEstado.SelectedValue Is Nothing Then
                    drExp(ID_ESTATUS) = DBNull.Value
                    ud = True
                Else
                    If drExp(ID_ESTATUS) <> m_frmMeFormExpediente.WinComboBoxEstado.SelectedValue Then
                        drExp(ID_ESTATUS) = m_frmMeFormExpediente.WinComboBoxEstado.SelectedValue
                        ud = True
                    End If
                End If


            Else
                If Not m_frmMeFormExpediente.WinComboBoxEstado.SelectedValue Is Nothing Then
                    drExp(ID_ESTATUS) = m_frmMeFormExpediente.WinComboBoxEstado.SelectedValue
                    ud = True
                End If
            End If

            If drExp(FECHA_ENTRADA) <> m_frmMeFormExpediente.WinDateTimePickerEntrada.Value Then
                drExp(FECHA_ENTRADA) = m_frmMeFormExpediente.WinDateTimePickerEntrada.Value
                ud = True
            End If

            ' A stored closing date with the picker unchecked is cleared. A null date with the
            ' picker checked takes the picker value. A null date with the picker unchecked stays
            ' unchanged.
            If Not IsDBNull(drExp(FECHA_CIERRE)) Then
                If Me.m_frmMeFormExpediente.WinDateTimePickerCierre.Checked Then
                    If drExp(FECHA_CIERRE) <> m_frmMeFormExpediente.WinDateTimePickerCierre.Value Then
                        drExp(FECHA_CIERRE) = m_frmMeFormExpediente.WinDateTimePickerCierre.Value
                        ud = True
                    End If
                Else
                    drExp(FECHA_CIERRE) = DBNull.Value
                    ud = True
                End If

            Else
                If Me.m_frmMeFormExpediente.WinDateTimePickerCierre.Checked Then
                    drExp(FECHA_CIERRE) = m_frmMeFormExpediente.WinDateTimePickerCierre.Value
                    ud = True
                End If
            End If

            If drExp(ID_CLASE_ENCARGO) <> m_frmMeFormExpediente.WinComboBoxClaseEncargo.SelectedValue Then
                drExp(ID_CLASE_ENCARGO) = m_frmMeFormExpediente.WinComboBoxClaseEncargo.SelectedValue
                ud = True
            End If

            If Not IsDBNull(drExp(ID_TRABAJO)) Then
                If m_frmMeFormExpediente.WinComboBoxTipoTrabajo.SelectedValue Is Nothing Then
                    drExp(ID_TRABAJO) = DBNull.Value
                    ud = True

                Else
                    If drExp(ID_TRABAJO) <> m_frmMeFormExpediente.WinComboBoxTipoTrabajo.SelectedValue Then
                        drExp(ID_TRABAJO) = m_frmMeFormExpediente.WinComboBoxTipoTrabajo.SelectedValue
                        ud = True
                    End If
                End If

            Else
                If Not m_frmMeFormExpediente.WinComboBoxTipoTrabajo.SelectedValue Is Nothing Then
                    drExp(ID_TRABAJO) = m_frmMeFormExpediente.WinComboBoxTipoTrabajo.SelectedValue
                    ud = True
                End If
            End If

            ' The tariff is compared only when the row already holds one, so a null tariff never
            ' sets ud by itself; UpdateExpediente still sends the combo's tariff when other fields
            ' changed.
            If Not IsDBNull(drExp(ID_TARIFA)) Then
                If drExp(ID_TARIFA) <> m_frmMeFormExpediente.WinComboBoxTarifas.SelectedValue Then
                    drExp(ID_TARIFA) = m_frmMeFormExpediente.WinComboBoxTarifas.SelectedValue
                    ud = True
                End If
            End If

            ' Both tree values are compared as integers parsed from the selected node's Tag, so a
            ' missing selection or a non-numeric Tag throws here.
            If drExp(ID_TIPOLOGIA) <> CInt(Me.m_frmMeFormExpediente.WinComboTreeTipologia.SelectedNode.Tag) Then
                drExp(ID_TIPOLOGIA) = CInt(Me.m_frmMeFormExpediente.WinComboTreeTipologia.SelectedNode.Tag)
                ud = True
            End If

            If drExp(ID_TIPO_ENCARGANTE) <> CInt(Me.m_frmMeFormExpediente.WinComboTreeTipoEncargante.SelectedNode.Tag) Then

                drExp(ID_TIPO_ENCARGANTE) = CInt(Me.m_frmMeFormExpediente.WinComboTreeTipoEncargante.SelectedNode.Tag)
                ud = True
            End If

            If Not IsDBNull(drExp(OBSERVACIONES)) Then
                If drExp(OBSERVACIONES) <> m_frmMeFormExpediente.WinTextBoxObservaciones.Text.Trim() Then
                    drExp(OBSERVACIONES) = m_frmMeFormExpediente.WinTextBoxObservaciones.Text.Trim()
                    ud = True
                End If
            Else
                If m_frmMeFormExpediente.WinTextBoxObservaciones.Text.Trim() <> "" Then
                    drExp(OBSERVACIONES) = m_frmMeFormExpediente.WinTextBoxObservaciones.Text.Trim()
                    ud = True
                End If
            End If

            If Not IsDBNull(drExp(Me.ID_DELEGACION_ALMACEN)) Then
                If drExp(Me.ID_DELEGACION_ALMACEN) <> m_frmMeFormExpediente.ComboBoxAlmacen.SelectedValue Then
                    drExp(Me.ID_DELEGACION_ALMACEN) = m_frmMeFormExpediente.ComboBoxAlmacen.SelectedValue
                    ud = True
                End If
            Else
                ' When the stored delegation is null, the combo's Text is tested, not its
                ' SelectedValue.
                If m_frmMeFormExpediente.ComboBoxAlmacen.Text <> "" Then
                    drExp(Me.ID_DELEGACION_ALMACEN) = m_frmMeFormExpediente.ComboBoxAlmacen.SelectedValue
                    ud = True
                End If
            End If


            If Not IsDBNull(drExp(ANTECEDENTE)) Then
                ' The background text is compared and stored exactly as typed, while
                ' UpdateExpediente sends it upper-cased.
                If drExp(ANTECEDENTE) <> m_frmMeFormExpediente.WinTextBoxAntecedente.Text Then
                    drExp(ANTECEDENTE) = m_frmMeFormExpediente.WinTextBoxAntecedente.Text
                    ud = True
                End If
            Else
                If m_frmMeFormExpediente.WinTextBoxAntecedente.Text <> "" Then
                    drExp(ANTECEDENTE) = m_frmMeFormExpediente.WinTextBoxAntecedente.Text
                    ud = True
                End If
            End If

            ' Table rows are counted from 0 and grid rows from 1, so table row 0 is checked
            ' against grid row 1, column 3. Each value is compared with the row's Original
            ' version. The grid cells are not copied into the table here; the "Atributos" table
            ' passed to UpdateExpediente is sent as it stands.
            nNumFilaAtributo = 1
            For Each drAtributo In m_dSetExpediente.Tables("Atributos").Rows
                If drAtributo("valor", DataRowVersion.Original) <> m_frmMeFormExpediente.gridAtributos(nNumFilaAtributo, 3).CellValue Then
                    ud = True
                End If
                nNumFilaAtributo += 1
            Next

            If ud Then
                ' Same rule as on insert: an unchecked picker is sent as Date.MinValue.
                If m_frmMeFormExpediente.WinDateTimePickerCierre.Checked Then
                    dt = m_frmMeFormExpediente.WinDateTimePickerCierre.Value
                Else
                    dt = Date.MinValue
                End If
                oExpediente = New Expediente
                ' Unlike InsertExpediente, this call does not pass the case code or the archive
                ' code.
                oExpediente.UpdateExpediente(m_frmMeFormExpediente.IdExpediente, m_frmMeFormExpediente.WinTextBoxCodigoEstudio.Text.Trim(), CInt(Me.m_frmMeFormExpediente.WinComboBoxClaseEncargo.SelectedValue), New Number(Me.m_frmMeFormExpediente.WinComboBoxTipoTrabajo.SelectedValue), CInt(Me.m_frmMeFormExpediente.WinComboBoxEstado.SelectedValue), m_frmMeFormExpediente.WinDateTimePickerEntrada.Value, dt, m_frmMeFormExpediente.WinTextBoxTitulo.Text.Trim(), m_frmMeFormExpediente.WinTextBoxObservaciones.Text, CStr(m_frmMeFormExpediente.WinComboTreeTipoEncargante.SelectedNode.Tag), CInt(m_frmMeFormExpediente.WinComboBoxTarifas.SelectedValue), CInt(Me.m_frmMeFormExpediente.WinComboTreeTipologia.SelectedNode.Tag), m_dSetExpediente.Tables("Atributos"), CInt(m_frmMeFormExpediente.ComboBoxAlmacen.SelectedValue), m_frmMeFormExpediente.WinTextBoxAntecedente.Text.ToUpper, New Object() {EstadoDeUsuario.UsuarioConectado})

                ' Runs only after UpdateExpediente returns. It makes the current row values the
                ' originals, which the next save compares against, including the Original version
                ' used for attributes.
                m_dSetExpediente.AcceptChanges()
            End If


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Replaces m_dSetExpediente with the server's dataset for the current id, language and user.
    ''' When TORNERA is off, it also tries to add the advisory-query table.
    ''' </summary>
    Private Sub CargarDataSetExpediente()
        Dim oExpediente As Expediente
        Dim dsExpLiqProv As DataSet

        Try
            oExpediente = New Expediente
            m_dSetExpediente = oExpediente.GetExpediente(Me.m_frmMeFormExpediente.IdExpediente, Generic.Resources.ResourcesPool.ActualLanguage, EstadoDeUsuario.UsuarioConectado)

            ' After this rename, code that reads these two tables must use "Tra." instead of the
            ' ID_DOCUMENTO column name.
            m_dSetExpediente.Tables("Colegiados").Columns(ID_DOCUMENTO).ColumnName = "Tra."
            m_dSetExpediente.Tables("Encargantes").Columns(ID_DOCUMENTO).ColumnName = "Tra."

            Utilidades.CompruebaSiMostrarDocumentosAnulados(m_dSetExpediente.Tables("Documentos"))

            ' The advisory query runs only when TORNERA is off. If it fails, the case
            ' still loads, only without the added table.
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                Try
                    ' The query is keyed on the expediente_codigo of the first "Expediente" row
                    ' and also takes the user's key. Its first table is copied because a DataTable
                    ' can belong to only one DataSet.
                    dsExpLiqProv = oExpediente.dSetConsultasAsesoriaExpediente(CStr(m_dSetExpediente.Tables("Expediente").Rows(0)("expediente_codigo")), EstadoDeUsuario.UsuarioConectado, EstadoDeUsuario.UsuarioConectadoClave)
                    m_dSetExpediente.Tables.Add(dsExpLiqProv.Tables(0).Copy())
                Catch ex As Exception

                End Try

            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oExpediente = Nothing
        End Try

    End Sub


    ''' <summary>
    ''' Scans the loaded documents with ID_DOCUMENTO below 200 and sets the two model flags. When
    ''' any new-model document was found, it returns a label built from the chosen group and
    ''' authorization; otherwise it returns an empty string, which is also the result when the
    ''' dataset or its "documentos" table is missing.
    ''' </summary>
    Private Function ComprobarTipoExpedienteEnNuevoModelo() As String
        Dim drDoc As DataRow
        Dim iIdtipogrupotematico As ComponentesDeServidor.Constantes.tiposGrupostematicos
        Dim iIdTipotramitacionMunicipal As tiposAutorizacionMunicipal
        Dim strTipoExpediente As String = ""

        Try

            If Not m_dSetExpediente Is Nothing Then
                If Not m_dSetExpediente.Tables("documentos") Is Nothing Then

                    'compruebo si el expediente sera gestionado por el nuevo documental : expedientes model 3 y pasa al modelo 4 y expedientes model 4 para el resto de expedientes
                    For Each drDoc In m_dSetExpediente.Tables("documentos").Rows
                        If CInt(drDoc(Me.ID_DOCUMENTO)) < 200 Then
                            ' The empty branch means annulled rows set neither flag. Both flags
                            ' are only ever set to True here, never reset, so repeated calls
                            ' accumulate.
                            If Not drDoc("anulado") Is DBNull.Value Then
                            Else
                                'Si al menos existe un documento valido del antiguo modelo
                                If Not drDoc("id_tipo_grupo_obra") Is DBNull.Value Then
                                    m_bHayDocumentosNuevoModelo = True
                                Else
                                    Me.m_bHayDocumentosAntiguoModelo = True
                                End If
                            End If

                            ' The first valid new-model row sets the group and authorization. A
                            ' later valid new-model row replaces them only when it has a fecha_visado. For
                            ' rows A (group 2, no visado), B (group 3, no visado) and C (group
                            ' 5, visado), the result is 5. Without C it would be 2.
                            If m_bHayDocumentosNuevoModelo And drDoc("anulado") Is DBNull.Value AndAlso Not drDoc("id_tipo_grupo_obra") Is DBNull.Value Then
                                If iIdtipogrupotematico = 0 OrElse (CInt(iIdtipogrupotematico) > 0 AndAlso Not drDoc("fecha_visado") Is DBNull.Value) Then
                                    iIdtipogrupotematico = CByte(drDoc("id_tipo_grupo_obra"))
                                    ' The authorization is always taken from the same row as the
                                    ' group, so the pair always describes one document.
                                    iIdTipotramitacionMunicipal = CInt(drDoc("Id_Tipo_autorizacion_Municipal"))

                                End If
                            End If
                        End If
                    Next
                    
                    ' The label is built from whatever group and authorization the scan kept; the
                    ' flag guarantees at least one valid new-model row set them.
                    If Me.m_bHayDocumentosNuevoModelo Then
                        strTipoExpediente = Me.DameTipoExpediente(iIdtipogrupotematico, iIdTipotramitacionMunicipal)


                    End If
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try

        Return strTipoExpediente
    End Function

    ''' <summary>
    ''' Loads the group and authorization lookups into a local dataset in the current language and
    ''' returns the group name, followed by " &gt; " and the authorization name when the
    ''' authorization is not 0. If no lookup row matches an id, Select returns an empty array,
    ''' indexing it throws, and the result is a LogSavedException.
    ''' </summary>
    Private Function DameTipoExpediente(ByVal iIdtipogrupotematico As ComponentesDeServidor.Constantes.tiposGrupostematicos, ByVal iIdTipotramitacionMunicipal As tiposAutorizacionMunicipal) As String

        Dim strTipoExpediente As String
        Dim dsTipos As New DataSet

        Try
            Dim _cBDCliente As New CacheBDCliente

            _cBDCliente.DameTablaEnIdioma(dsTipos, "Tipos_Wizard_Grupos_Tematicos", "Id_Tipo_Grupo_Tematico", ResourcesPool.ActualLanguage)
            _cBDCliente.DameTablaEnIdioma(dsTipos, "Tipos_Autorizacion_Municipal", "Id_Tipo_autorizacion_Municipal", ResourcesPool.ActualLanguage)

            strTipoExpediente = CStr(dsTipos.Tables("Tipos_Wizard_Grupos_Tematicos").Select("Tipos_Wizard_Grupos_Tematicos.Id_Tipo_Grupo_Tematico=" & CStr(iIdtipogrupotematico))(0)(Me.NOMBRE))

            ' An authorization of 0 leaves only the group name; for example, group name G with
            ' authorization 0 gives "G", and with a nonzero authorization named M it gives "G >
            ' M".
            If iIdTipotramitacionMunicipal <> 0 Then
                strTipoExpediente = strTipoExpediente & " > " & dsTipos.Tables("Tipos_Autorizacion_Municipal").Select("Tipos_Autorizacion_Municipal.Id_Tipo_autorizacion_Municipal=" & CStr(iIdTipotramitacionMunicipal))(0)(Me.NOMBRE)
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try

        Return strTipoExpediente

    End Function

#End Region

#End Region

End Class
