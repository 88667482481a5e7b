' Code behind a form that shows and edits the building phases assigned to one document of one
' expediente. The form's events call in here. Loading sets view mode, copies the expediente and
' document ids from the form, describes the phase table's columns and filters in
' oTablesManagerData, reads the table into m_dSetFases, reads the fee-scale (baremación) state
' into the flags, decides m_bPodemosModificar and configures the grid. m_dSetTipos holds the
' lookup tables for the combo and grid and is filled by ChangeLanguage through CargarTablasTipos.
' Adding rows expands a chosen group into its phases. Saving may first delete an existing fee
' scale through the server component, then writes the table and closes the form.
Imports Generic.Resources
Imports Gui.Forms
Imports System.Text
Imports Generic.DataManager
Imports Generic.DataManager.Server
Imports Syncfusion
Imports Syncfusion.Windows.Forms
Imports Syncfusion.Windows.Forms.Grid
Imports System.Windows.Forms
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Client

Public Class FormDocumentosFasesCode

#Region "Declaraciones - TABLAS - NOMBRES"

    ''' <summary>
    ''' Name of the table being edited; it is also the key under which it is stored in m_dSetFases.
    ''' </summary>
    Const TABLA_DOCUMENTOS_FASES_EDIFICACION As String = "Documentos_Fases_Edificacion"
    Const TIPOS_FASES_GRUPOS As String = "Tipos_Fases_Edificacion"
    Const TIPOS_FASES_GRUPOS_IDIOMAS As String = "Tipos_Fases_Edificacion_Idiomas"
    Const TIPOS_FASES_EN_GRUPO As String = "Tipos_Fases_Edificacion_Grupos"
    Const BAREMACION_CONFIRMACION As String = "Baremacion_Confirmacion"
    Const BAREMACION_CONCEPTOS_COBRADOS As String = "Conceptos_Cobrados"
    ''' <summary>
    ''' The next three names are keys of lookup tables built in m_dSetTipos from the queries in
    ''' sQuerySelectFases, sQuerySelectGrupos and sQuerySelectFasesGrupos; they are not database
    ''' tables.
    ''' </summary>
    Const TIPOS_FASES_COMBO As String = "Tipos_Fases_Combo"
    Const TIPOS_GRUPOS_COMBO As String = "Tipos_Grupos_Combo"
    Const TIPOS_FASES_GRUPOS_GRID As String = "Tipos_Fases_Grupos_Grid"
    ''' <summary>
    ''' Name of the table in the fee-scale DataSet whose Id_Fase values fill
    ''' m_iArrayFasesHonorarios.
    ''' </summary>
    Const BAREMACION_FASES As String = "Baremacion_Fases"
#End Region
#Region "Declaraciones - COLUMNAS - NOMBRES"

    Const CAMPO_ID_EXPEDIENTE As String = "Id_Expediente"
    Const CAMPO_ID_DOCUMENTO As String = "Id_Documento"
    Const CAMPO_ID_FASE As String = "Id_Fase"
    Const CAMPO_INSTALACION As String = "Instalacion"
    Const CAMPO_PORCENTAJE As String = "Porcentaje"
    Const CAMPO_GRUPO As String = "Grupo"
    Const NOMBRE As String = "Nombre"
    Const ID_FASE As String = "Id_Fase"
    Const ID_GRUPO As String = "Id_Grupo"
    Const ES_GRUPO As String = "Es_Grupo"

#End Region
#Region "Declaraciones - COLUMNAS - VALORES POR DEFECTO, LIMITES, FORMATOS"

    ''' <summary>
    ''' Instalacion and the two percentage values below are kept as strings. ValidaDatos takes
    ''' Integer limits, so the two limits are converted implicitly when they are passed to it.
    ''' </summary>
    Const INSTALACION_DEFECTO_FASE As String = "0"
    Const PORCENTAJE_DEFECTO_FASE As String = "100"
    Const PORCENTAJE_MAXIMO_FASE As String = "100"
    Const PORCENTAJE_MINIMO_FASE As String = "0"
    ''' <summary>
    ''' Used as the display format of the Porcentaje column, so 100 shows as 100.00 and 1234.5 as
    ''' 1,234.50, with culture-specific separators.
    ''' </summary>
    Const FORMATO_GRID_CELDA_MONETARIA_EDICION As String = "#,##0.00"

#End Region
#Region "Declaraciones - MENSAJES POR PANTALLA"

    ''' <summary>
    ''' These are resource keys, not message texts; ResourcesPool.GetString turns them into text in
    ''' the current language.
    ''' </summary>
    Const m_MESSAGE_SAVE_CHANGES_OK_KEY As String = "TextMessageSaveChangesOk"
    Const m_MESSAGE_ERROR_PKS_KEY As String = "TextErrorPks"
    Const m_MESSAGE_FASES_EXISTE_BAREMACION As String = "TextMessageFasesExisteBaremacion"
    Const m_MESSAGE_FASES_BAREMACION_CONFIRMADA As String = "TextMessageFasesBaremacionConfirmada"
    Const m_MESSAGE_FASES_PORCENTAJE_INCORRECTO As String = "TextMessageFasesPorcentajeIncorrecto"
    Const m_MESSAGE_FASES_BAREMACION_EFECTOS_COBRADOS As String = "TextMessageFasesBaremacionEfectosCobrados"

#End Region
    ''' <summary>
    ''' Zero-based positions of the columns in the phase table and the grid binder. They match the
    ''' order in which ConfiguracionConsultaDinamicaFases adds the columns, and buttonAnadir fills
    ''' its value array by these positions. NumeroColumnasFases sizes that array.
    ''' </summary>
    Public Enum iColumnasFases
        NumeroColumnasFases = 6
        Id_Expediente = 0
        Id_Documento = 1
        id_Fase = 2
        Instalacion = 3
        Porcentaje = 4
        Grupo = 5
    End Enum
    ''' <summary>
    ''' Column widths passed to SetColWidth in ConfiguracionGridFases; the hidden id columns get no
    ''' width.
    ''' </summary>
    Public Enum iColumnasFasesWidth
        id_Fase = 200
        Instalacion = 50
        Porcentaje = 50
        Grupo = 200
    End Enum

#Region "Declaraciones - PRIVADAS - TIPO LITERAL"

    'EXPEDIENTE E IDIOMA
    Private m_iIdExpediente As Integer
    ''' <summary>
    ''' The document id, copied from the form on load and used both as a fixed filter for the loaded
    ''' rows and for the fee-scale calls.
    ''' </summary>
    Private m_iIdDocumento As Integer
    Private m_frmFormDocumentosFases As FormDocumentosFases
    ''' <summary>
    ''' Lookup tables for the combo and the grid's Fase and Grupo columns. Only CargarTablasTipos
    ''' replaces this DataSet, and it is dropped when the form closes.
    ''' </summary>
    Private m_dSetTipos As DataSet
    ''' <summary>
    ''' Holds the single editable phase table loaded by DameDocumentoFases; the grid binds to it,
    ''' and saving accepts or rejects its changes.
    ''' </summary>
    Private m_dSetFases As DataSet
    Private m_bHayFasesHonorarios As Boolean
    ''' <summary>
    ''' Id_Fase values of the phases that already have a fee scale. A non-empty list is what makes
    ''' saving ask before that fee scale is deleted.
    ''' </summary>
    Private m_iArrayFasesHonorarios As ArrayList
    ''' <summary>
    ''' Stays False unless the first cell of the confirmation table is non-zero.
    ''' </summary>
    Private m_bBaremacionEdificacionConfirmada As Boolean
    ''' <summary>
    ''' When True, the document's concepts are already charged, and CompruebaPodemosModificar and
    ''' buttonGuardar_Click both forbid any change.
    ''' </summary>
    Private m_bBaremacionEdificacionEfectosCobrados As Boolean
    ''' <summary>
    ''' Set once a fee-scale deletion has been requested during this form's life, so the deletion is
    ''' not asked for twice.
    ''' </summary>
    Private m_bBaremacionEdificacionEliminada As Boolean
    ''' <summary>
    ''' Decides whether edits, removals, additions and saving are allowed. CompruebaPodemosModificar
    ''' sets it on load, and a cancelled confirmation in buttonGuardar_Click clears it.
    ''' </summary>
    Private m_bPodemosModificar As Boolean
    ''' <summary>
    ''' Describes the table, its key columns and filters for the generic data manager. It must be
    ''' built before DameDocumentoFases reads through it, and buttonGuardar_Click reuses it to write
    ''' the grid's table back.
    ''' </summary>
    Private oTablesManagerData As Generic.DataManager.Client.TablesManagerData
    ''' <summary>
    ''' Becomes True only at the end of a successful load. The radio and cell-focus handlers ignore
    ''' events until then, so events raised while the form is being filled do nothing.
    ''' </summary>
    Private m_bFormLoad As Boolean
#End Region

#Region "Metodos Privados"

    ''' <summary>
    ''' Keeps the form reference that every other method works through; nothing is loaded until
    ''' FormDocumentosFases_Load runs.
    ''' </summary>
    Public Sub New(ByRef frmFormDocumentosFases As FormDocumentosFases)

        Try
            m_frmFormDocumentosFases = frmFormDocumentosFases
        Catch ex As LogSavedException
            ' A LogSavedException has already been logged, so it is rethrown as is. Any other
            ' exception is written to the remote log and replaced by a LogSavedException. Most
            ' methods below follow this pattern.
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
    Friend Sub FormDocumentosFases_Load(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            'Ponemos el modo de pantalla como modo consulta
            Me.m_frmFormDocumentosFases.ChangeDisplayMode(Gui.DisplayModes.View)

            'Obtenemos las propiedades de la pantalla
            m_iIdExpediente = m_frmFormDocumentosFases.IdExpediente
            ' The ids must be copied before ConfiguracionConsultaDinamicaFases, because that
            ' method builds the key filters from them.
            m_iIdDocumento = m_frmFormDocumentosFases.IdDocumento
            ' Starts in single-phase mode, so the combo offers phases rather than groups.
            m_frmFormDocumentosFases.radioFases.Checked = True
            ConfiguracionConsultaDinamicaFases()
            ' Reads the phase rows through the configuration just built; the fee-scale state must
            ' then be read before CompruebaPodemosModificar uses it, and the grid is configured
            ' last because it needs both m_bPodemosModificar and m_dSetTipos.
            DameDocumentoFases()
            DameDocumentoFasesHonorariosEdificacion()
            'POSIBILIDAD DE ELIMINAR
            CompruebaPodemosModificar()
            ConfiguracionGridFases()
            ' Set last, so a failure earlier in the load leaves the event handlers disabled.
            m_bFormLoad = True

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
    Friend Sub buttonGuardar_Click()

        ' Receives the list returned by SaveTable; a non-empty list means the rows clashed on
        ' primary keys.
        Dim aPksRepetidas As ArrayList

        Try
            'Si han cambiado los datos
            If Not IsNothing(m_dSetFases.Tables(TABLA_DOCUMENTOS_FASES_EDIFICACION).GetChanges(DataRowState.Added)) _
            Or Not IsNothing(m_dSetFases.Tables(TABLA_DOCUMENTOS_FASES_EDIFICACION).GetChanges(DataRowState.Modified)) _
            Or Not IsNothing(m_dSetFases.Tables(TABLA_DOCUMENTOS_FASES_EDIFICACION).GetChanges(DataRowState.Deleted)) Then

                'COMPROBADO QUE NO EXISTE SERVICIO DE BAREMACION DE HONORARIOS
                'SE PUEDE MODIFICAR
                If m_bBaremacionEdificacionConfirmada = False And m_bBaremacionEdificacionEliminada = False And m_bBaremacionEdificacionEfectosCobrados = False Then
                    ' A fee scale exists for some of the phases but is neither confirmed nor
                    ' charged. OK deletes it on the server before anything is saved. Cancel blocks
                    ' saving, and the edits are rolled back further down.
                    If m_iArrayFasesHonorarios.Count > 0 Then
                        If WinMsgForm.ShowQuestion(Generic.Resources.ResourcesPool.GetString(m_MESSAGE_FASES_EXISTE_BAREMACION), System.Windows.Forms.MessageBoxButtons.OKCancel) = System.Windows.Forms.DialogResult.OK Then
                            Dim DatosTecnicos As New ComponentesDeServidor.RegistroDocumental.DatosTecnicos
                            DatosTecnicos.EliminaBaremacionEdificacion(m_iIdExpediente, m_iIdDocumento, EstadoDeUsuario.UsuarioConectado)
                            m_bBaremacionEdificacionEliminada = True
                        Else
                            m_bPodemosModificar = False
                        End If
                    End If
                End If

                ' Charged concepts always block the save, even if a deletion was accepted just
                ' above.
                If m_bBaremacionEdificacionEfectosCobrados = True Then
                    WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString(m_MESSAGE_FASES_BAREMACION_EFECTOS_COBRADOS))
                    m_bPodemosModificar = False
                ElseIf m_bBaremacionEdificacionConfirmada = True Then
                    If WinMsgForm.ShowQuestion(Generic.Resources.ResourcesPool.GetString(m_MESSAGE_FASES_BAREMACION_CONFIRMADA), System.Windows.Forms.MessageBoxButtons.OKCancel) = System.Windows.Forms.DialogResult.OK Then
                        Dim DatosTecnicos As New ComponentesDeServidor.RegistroDocumental.DatosTecnicos
                        DatosTecnicos.EliminaBaremacionEdificacion(m_iIdExpediente, m_iIdDocumento, EstadoDeUsuario.UsuarioConectado)
                        m_bBaremacionEdificacionEliminada = True
                    Else
                        m_bPodemosModificar = False
                    End If
                End If


                ' m_bPodemosModificar may have been cleared above, and it stays cleared for the
                ' rest of the form's life.
                If m_bPodemosModificar Then
                    aPksRepetidas = New ArrayList

                    ' The table is taken from the grid's data source rather than from m_dSetFases,
                    ' so the rows the user sees are what SaveTable writes. The connected user is
                    ' passed for auditing.
                    oTablesManagerData.dTable = CType(m_frmFormDocumentosFases.gridfases, WinDataGrid).DataSource
                    oTablesManagerData.AuditDBValues = New Object() {EstadoDeUsuario.UsuarioConectado}
                    aPksRepetidas = oTablesManagerData.SaveTable("DBCentral")

                    If aPksRepetidas.Count = 0 Then
                        CType(m_frmFormDocumentosFases.gridfases, WinDataGrid).Refresh()
                    Else
                        WinMsgForm.ShowMsg(ResourcesPool.GetString(m_MESSAGE_ERROR_PKS_KEY))
                        ' Leaving here skips AcceptChanges and the close, so the pending changes
                        ' stay in the table and the form stays open for correction.
                        Exit Sub
                    End If

                    ' Marks the saved rows as unchanged, so a later GetChanges no longer reports
                    ' them.
                    m_dSetFases.Tables(TABLA_DOCUMENTOS_FASES_EDIFICACION).AcceptChanges()
                Else
                    ' Refused edits are undone in memory; the database is not touched.
                    m_dSetFases.Tables(TABLA_DOCUMENTOS_FASES_EDIFICACION).RejectChanges()
                End If
            End If

            ' The form is closed and disposed after every save attempt, whether it saved, was
            ' refused or had no changes, unless repeated primary keys were reported.
            buttonCancelar_click()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' aPksRepetidas is released in every case, including after the early exit on repeated
            ' keys.
            If Not aPksRepetidas Is Nothing Then
                aPksRepetidas = Nothing
            End If
        End Try

    End Sub
    Friend Sub buttonEliminar_Click()

        Try

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
    ''' <summary>
    ''' Closes the form and disposes of it, after releasing both DataSets. Afterwards the form
    ''' reference is Nothing, so no other method of this class can be used on this instance.
    ''' </summary>
    Friend Sub buttonCancelar_click()

        Try

            m_frmFormDocumentosFases.Close()

            If Not m_dSetTipos Is Nothing Then
                m_dSetTipos = Nothing
            End If

            If Not m_dSetFases Is Nothing Then
                m_dSetFases = Nothing
            End If

            m_frmFormDocumentosFases.Dispose()
            m_frmFormDocumentosFases = Nothing

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
    ''' <summary>
    ''' Swaps the combo between the phase list and the group list when the radio selection changes.
    ''' Both lists use Id_Fase as their value, because groups are rows of the same phase-type table.
    ''' </summary>
    Friend Sub FormDocumentosFases_RadioFasesGrupos()

        Try

            If m_bFormLoad = True Then
                If m_frmFormDocumentosFases.radioFases.Checked = True Then
                    bCargarCombo(TIPOS_FASES_COMBO, NOMBRE, ID_FASE)
                End If

                If m_frmFormDocumentosFases.radioGrupos.Checked = True Then

                    bCargarCombo(TIPOS_GRUPOS_COMBO, NOMBRE, ID_FASE)

                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
    Friend Function GridFases_CurrentCellControlLostFocus()

        Try

            If m_bFormLoad = True Then

                ' Grid column numbers are one higher than the binder indices in iColumnasFases, so
                ' column 5 here is Porcentaje (index 4).
                Dim m_CurrentCell As GridCurrentCell = m_frmFormDocumentosFases.gridfases.CurrentCell

                If m_CurrentCell.ColIndex = 5 Then

                    ' Empty and non-numeric values are not checked here. Only a number outside
                    ' 0–100 is rejected: for example, 120 gives CDbl 120 > 100, so ValidaDatos
                    ' returns False.
                    If Not m_CurrentCell.Renderer.ControlValue Is System.DBNull.Value Then
                        If IsNumeric(m_CurrentCell.Renderer.ControlValue) Then
                            'Comprobamos que los valores:
                            If ValidaDatos(m_CurrentCell.Renderer.ControlValue, "Double", PORCENTAJE_MINIMO_FASE, PORCENTAJE_MAXIMO_FASE) = False Then
                                WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString(m_MESSAGE_FASES_PORCENTAJE_INCORRECTO))
                                ' Puts focus back in the cell, so the user has to correct the
                                ' value before moving on.
                                m_CurrentCell.HasControlFocus = True
                            End If
                        End If
                    End If

                End If

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function
    Friend Sub buttonAnadir_Click()

        ' One slot for each column, by iColumnasFases index (six slots). The same array is reused
        ' for every row, because Rows.Add copies its values into a new DataRow.
        Dim arValores(iColumnasFases.NumeroColumnasFases - 1) As Object
        Dim i As Integer
        Dim m_dvFasesenGrupo As DataView

        Try

            ' The user is told when changes are not allowed. The add below is then skipped,
            ' because it needs the same flag.
            If Not m_bPodemosModificar Then
                WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString(m_MESSAGE_FASES_BAREMACION_EFECTOS_COBRADOS))
            End If

            If m_bPodemosModificar = True _
            And m_frmFormDocumentosFases.comboFases.SelectedValue > 0 Then
                ' Descripción_Grupo is the alias given to the Grupo column. A group that already
                ' has rows for this document is not added a second time; for example, selected
                ' value 7 with existing rows in group 7 shows the "already exists" message.
                If m_dSetFases.Tables(TABLA_DOCUMENTOS_FASES_EDIFICACION).Select("Descripción_Grupo=" & m_frmFormDocumentosFases.comboFases.SelectedValue).GetLength(0) = 0 Then
                    CType(m_frmFormDocumentosFases.gridfases, WinDataGrid).BeginUpdate(BeginUpdateOptions.Invalidate)
                    CType(m_frmFormDocumentosFases.gridfases, WinDataGrid).EnableAddNew = True
                    ' Group membership comes from Tipos_Fases_Edificacion_Grupos. For example, if
                    ' group 7 holds phases 3 and 5, two rows are added: (expediente, document, 3,
                    ' "0", "100", 7) and (expediente, document, 5, "0", "100", 7).
                    m_dvFasesenGrupo = New DataView(m_dSetTipos.Tables(TIPOS_FASES_EN_GRUPO))
                    m_dvFasesenGrupo.RowFilter = "Id_Grupo =" & m_frmFormDocumentosFases.comboFases.SelectedValue
                    For i = 0 To m_dvFasesenGrupo.Count - 1
                        arValores(iColumnasFases.Id_Expediente) = m_frmFormDocumentosFases.IdExpediente
                        arValores(iColumnasFases.Id_Documento) = m_frmFormDocumentosFases.IdDocumento
                        arValores(iColumnasFases.id_Fase) = m_dvFasesenGrupo(i).Item(ID_FASE)
                        arValores(iColumnasFases.Instalacion) = INSTALACION_DEFECTO_FASE
                        arValores(iColumnasFases.Porcentaje) = PORCENTAJE_DEFECTO_FASE
                        arValores(iColumnasFases.Grupo) = m_frmFormDocumentosFases.comboFases.SelectedValue
                        m_dSetFases.Tables(TABLA_DOCUMENTOS_FASES_EDIFICACION).Rows.Add(arValores)
                    Next
                    ' Adding is enabled only while rows are inserted by code; the grid never lets
                    ' the user add rows directly.
                    CType(m_frmFormDocumentosFases.gridfases, WinDataGrid).EnableAddNew = False
                    CType(m_frmFormDocumentosFases.gridfases, WinDataGrid).EndUpdate(True)
                Else
                    WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextMensajeFaseExistente"))
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not m_dvFasesenGrupo Is Nothing Then
                m_dvFasesenGrupo = Nothing
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Describes the phase table for the generic data manager. Id_Expediente and Id_Documento are
    ''' fixed by equality filters, so only the current document's rows are loaded. Together with
    ''' Id_Fase and Grupo they form the key that SaveTable checks.
    ''' </summary>
    Private Sub ConfiguracionConsultaDinamicaFases()

        Dim oColumn As TablesManagerColumn
        Try
            oTablesManagerData = New Generic.DataManager.Client.TablesManagerData

            oTablesManagerData.AddTable(TABLA_DOCUMENTOS_FASES_EDIFICACION, TABLA_DOCUMENTOS_FASES_EDIFICACION, 1)
            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = CAMPO_ID_EXPEDIENTE : .IsPK = True : .TableName = TABLA_DOCUMENTOS_FASES_EDIFICACION
                .Filter = "= " & m_iIdExpediente : .IsIdentity = False
            End With
            oTablesManagerData.AddColumn(oColumn)

            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = CAMPO_ID_DOCUMENTO : .IsPK = True : .TableName = TABLA_DOCUMENTOS_FASES_EDIFICACION
                .Filter = "= " & m_iIdDocumento : .IsIdentity = False
            End With
            oTablesManagerData.AddColumn(oColumn)

            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = ID_FASE : .IsPK = True : .TableName = TABLA_DOCUMENTOS_FASES_EDIFICACION
                .Filter = "" : .IsIdentity = False
                ' Alias under which the phase column is exposed in the loaded table.
                .ColumnAlias = "Fase_Edificacion"
            End With
            oTablesManagerData.AddColumn(oColumn)

            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = CAMPO_INSTALACION : .IsPK = False
                .TableName = TABLA_DOCUMENTOS_FASES_EDIFICACION
                .Filter = "" : .IsIdentity = False
            End With
            oTablesManagerData.AddColumn(oColumn)

            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = CAMPO_PORCENTAJE : .IsPK = False : .TableName = TABLA_DOCUMENTOS_FASES_EDIFICACION
                .Filter = "" : .IsIdentity = False
                ' Rows added without a percentage get 100, the same value buttonAnadir writes.
                .SetDefaultValue = PORCENTAJE_DEFECTO_FASE

            End With
            oTablesManagerData.AddColumn(oColumn)

            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = CAMPO_GRUPO : .IsPK = True : .TableName = TABLA_DOCUMENTOS_FASES_EDIFICACION
                .Filter = ""
                ' buttonAnadir filters on this alias, so renaming it breaks the duplicate-group
                ' check.
                .ColumnAlias = "Descripción_Grupo"
                .IsIdentity = False
            End With
            oTablesManagerData.AddColumn(oColumn)


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oColumn = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Works out whether the phase list may be changed. Of the fee-scale flags, only a charged fee
    ''' scale ends with False; a confirmed or existing scale still allows editing, and the question
    ''' about it is asked later, when saving.
    ''' </summary>
    Private Sub CompruebaPodemosModificar()

        Try

            m_bPodemosModificar = True

            If m_bBaremacionEdificacionConfirmada = False And m_bBaremacionEdificacionEliminada = False And m_bBaremacionEdificacionEfectosCobrados = False Then
                If m_iArrayFasesHonorarios.Count > 0 Then
                    m_bPodemosModificar = True
                End If
            End If

            If m_bBaremacionEdificacionEfectosCobrados = True Then
                m_bPodemosModificar = False
            ElseIf m_bBaremacionEdificacionConfirmada = True Then
                m_bPodemosModificar = True
            Else
                m_bPodemosModificar = True
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
    ''' <summary>
    ''' Binds the grid to the phase table and sets each column's cell type, lookup and editability.
    ''' Only Instalacion and Porcentaje stay editable, and editing and removing are allowed only
    ''' when m_bPodemosModificar is True.
    ''' </summary>
    Private Sub ConfiguracionGridFases()

        Dim m_Grid As WinDataGrid
        Try
            m_Grid = Me.m_frmFormDocumentosFases.gridfases

            'Iniciamos la actualización
            m_Grid.BeginUpdate(BeginUpdateOptions.Invalidate)

            'Desactivamos los add
            m_Grid.EnableAddNew = False
            'Activamos/desactivamos los botones Add, Edit y Remove en función del modo
            ' que estemos
            If m_bPodemosModificar Then
                m_Grid.EnableRemove = True
                m_Grid.EnableEdit = True
            Else
                m_Grid.EnableRemove = False
                m_Grid.EnableEdit = False
            End If

            ' The binding must come before the InternalColumns settings below, because those
            ' columns exist only once there is a data source.
            m_Grid.Binder.DataSource = m_dSetFases.Tables(TABLA_DOCUMENTOS_FASES_EDIFICACION)

            m_Grid.SetColumnCellType(iColumnasFases.Id_Expediente, WinDataGrid.CellTypes.TextBox)
            m_Grid.SetColumnCellType(iColumnasFases.Id_Documento, WinDataGrid.CellTypes.TextBox)
            m_Grid.SetColumnCellType(iColumnasFases.id_Fase, WinDataGrid.CellTypes.ComboBox)

            m_Grid.SetColumnCellType(iColumnasFases.Instalacion, WinDataGrid.CellTypes.CheckBox)
            m_Grid.SetColumnCellType(iColumnasFases.Porcentaje, WinDataGrid.CellTypes.Textbox)
            m_Grid.SetColumnCellType(iColumnasFases.Grupo, WinDataGrid.CellTypes.ComboBox)
            'Deshabilitamos las columnas
            m_Grid.Binder.InternalColumns(iColumnasFases.Id_Expediente).StyleInfo.Clickable = False
            m_Grid.Binder.InternalColumns(iColumnasFases.Id_Documento).StyleInfo.Clickable = False


            ' The phase column shows names from the phase lookup, matched on Id_Fase. It is
            ' read-only, so a row's phase can change only by removing and re-adding rows.
            m_Grid.Binder.InternalColumns(iColumnasFases.id_Fase).StyleInfo.DataSource = m_dSetTipos.Tables(TIPOS_FASES_COMBO)
            m_Grid.Binder.InternalColumns(iColumnasFases.id_Fase).StyleInfo.DisplayMember = m_dSetTipos.Tables(TIPOS_FASES_COMBO).Columns(NOMBRE).ColumnName
            m_Grid.Binder.InternalColumns(iColumnasFases.id_Fase).StyleInfo.ValueMember = m_dSetTipos.Tables(TIPOS_FASES_COMBO).Columns(ID_FASE).ColumnName

            m_Grid.Binder.InternalColumns(iColumnasFases.id_Fase).StyleInfo.ReadOnly = True
            m_Grid.Binder.InternalColumns(iColumnasFases.id_Fase).StyleInfo.Enabled = False
            m_Grid.Binder.InternalColumns(iColumnasFases.id_Fase).StyleInfo.ShowButtons = GridShowButtons.Show

            m_Grid.Binder.InternalColumns(iColumnasFases.id_Fase).StyleInfo.Clickable = False

            m_Grid.Binder.InternalColumns(iColumnasFases.Porcentaje).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA_EDICION
            m_Grid.Binder.InternalColumns(iColumnasFases.Instalacion).StyleInfo.ReadOnly = False
            m_Grid.Binder.InternalColumns(iColumnasFases.Instalacion).StyleInfo.Clickable = True

            ' The group column looks up names in the combined phase-and-group table.
            ' ModificaTablaFasesGruposGrid clears the names of the rows in that table that are not
            ' groups.
            m_Grid.Binder.InternalColumns(iColumnasFases.Grupo).StyleInfo.DataSource = m_dSetTipos.Tables(TIPOS_FASES_GRUPOS_GRID)
            m_Grid.Binder.InternalColumns(iColumnasFases.Grupo).StyleInfo.DisplayMember = m_dSetTipos.Tables(TIPOS_FASES_GRUPOS_GRID).Columns(NOMBRE).ColumnName
            m_Grid.Binder.InternalColumns(iColumnasFases.Grupo).StyleInfo.ValueMember = m_dSetTipos.Tables(TIPOS_FASES_GRUPOS_GRID).Columns(ID_FASE).ColumnName

            m_Grid.Binder.InternalColumns(iColumnasFases.Grupo).StyleInfo.ReadOnly = True
            m_Grid.Binder.InternalColumns(iColumnasFases.Grupo).StyleInfo.Enabled = False
            m_Grid.Binder.InternalColumns(iColumnasFases.Grupo).StyleInfo.ShowButtons = GridShowButtons.Show

            m_Grid.Binder.InternalColumns(iColumnasFases.Grupo).StyleInfo.Clickable = False

            'Ocultamos las columnas
            m_Grid.SetColHidden(iColumnasFases.Id_Expediente + 1, iColumnasFases.Id_Documento + 1, True)

            m_Grid.AllowResizeToFit = True
            m_Grid.SetColWidth(iColumnasFases.id_Fase + 1, iColumnasFases.id_Fase + 1, iColumnasFasesWidth.id_Fase)
            m_Grid.SetColWidth(iColumnasFases.Instalacion + 1, iColumnasFases.Instalacion + 1, iColumnasFasesWidth.Instalacion)
            m_Grid.SetColWidth(iColumnasFases.Grupo + 1, iColumnasFases.Grupo + 1, iColumnasFasesWidth.Grupo)
            m_Grid.SetColWidth(iColumnasFases.Porcentaje + 1, iColumnasFases.Porcentaje + 1, iColumnasFasesWidth.Porcentaje)
            ' Translates the grid's headers and texts with the current resources before the update
            ' ends.
            m_Grid.ChangeLanguage(ResourcesPool.Manager)
            m_Grid.EndUpdate(True)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            m_Grid = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Rebuilds every lookup table in the given language. It creates a new DataSet, so all earlier
    ''' tables are replaced, not merged. The three language-dependent tables come from the query
    ''' builders below, and the group-membership table is read whole.
    ''' </summary>
    Private Sub CargarTablasTipos(ByVal iIdiomaActual As Integer)

        Dim oDB As CacheBDCliente

        Try

            oDB = New CacheBDCliente
            If Not m_dSetTipos Is Nothing Then
                m_dSetTipos = Nothing
            End If
            m_dSetTipos = New DataSet
            'Adjuntamos las tablas uso adual
            oDB.DameTablaSelect(m_dSetTipos, TIPOS_FASES_COMBO, sQuerySelectFases(iIdiomaActual))
            oDB.DameTablaSelect(m_dSetTipos, TIPOS_GRUPOS_COMBO, sQuerySelectGrupos(iIdiomaActual))
            oDB.DameTablaSelect(m_dSetTipos, TIPOS_FASES_GRUPOS_GRID, sQuerySelectFasesGrupos(iIdiomaActual))
            oDB.DameTabla(m_dSetTipos, TIPOS_FASES_EN_GRUPO)
            ' Runs after the fill, because it edits the table that was just loaded.
            ModificaTablaFasesGruposGrid()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oDB = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' In the combined lookup, clears the name of every row whose Es_Grupo is 0, so the grid's
    ''' group column shows a name only for real groups. AcceptChanges runs first, so the table
    ''' starts from an unchanged state before these edits.
    ''' </summary>
    Private Sub ModificaTablaFasesGruposGrid()

        Dim i As Integer
        Dim dtFasesGrupos As DataTable
        Try
            m_dSetTipos.Tables(TIPOS_FASES_GRUPOS_GRID).AcceptChanges()
            dtFasesGrupos = m_dSetTipos.Tables(TIPOS_FASES_GRUPOS_GRID)
            For i = 0 To dtFasesGrupos.Rows.Count - 1
                If dtFasesGrupos.Rows(i).Item(ES_GRUPO) = 0 Then
                    dtFasesGrupos.Rows(i).Item(NOMBRE) = ""
                End If
            Next

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
    ''' <summary>
    ''' Reads the current document's phase rows through oTablesManagerData's tables, columns and
    ''' filters. It then points oTablesManagerData.dTable at the table it has just loaded.
    ''' </summary>
    Private Sub DameDocumentoFases()

        Dim oServer As TablesManagerServer
        Try
            m_dSetFases = New DataSet
            oServer = New TablesManagerServer

            m_dSetFases.Tables.Add(oServer.GetTable("DBCentral", TABLA_DOCUMENTOS_FASES_EDIFICACION, oTablesManagerData.Tables, _
                                                         oTablesManagerData.TablesOnlyForFilter, _
                                                         oTablesManagerData.Columns, _
                                                         oTablesManagerData.ColumnsOnlyForFilter, 100, 1))
            oTablesManagerData.dTable = m_dSetFases.Tables(TABLA_DOCUMENTOS_FASES_EDIFICACION)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not oServer Is Nothing Then oServer = Nothing
        End Try


    End Sub
    ''' <summary>
    ''' Loads the document's fee-scale state from the server component. It fills
    ''' m_iArrayFasesHonorarios with the Id_Fase of every phase that has a fee scale and sets the
    ''' confirmed and charged flags.
    ''' </summary>
    Private Sub DameDocumentoFasesHonorariosEdificacion()

        Dim oDatosTecnicos As ComponentesDeServidor.RegistroDocumental.DatosTecnicos
        Dim dSetBaremacionEdificacion As DataSet
        Dim m_iFasesBaremacion As Integer
        Try

            oDatosTecnicos = New ComponentesDeServidor.RegistroDocumental.DatosTecnicos
            dSetBaremacionEdificacion = oDatosTecnicos.dSetGetBaremacionEdificacionFases(m_iIdExpediente, m_iIdDocumento)
            'Evaluamos si hay Servicios que tenemos que eliminar
            m_iArrayFasesHonorarios = New ArrayList
            For m_iFasesBaremacion = 0 To dSetBaremacionEdificacion.Tables(BAREMACION_FASES).Rows.Count - 1
                m_iArrayFasesHonorarios.Add(dSetBaremacionEdificacion.Tables(BAREMACION_FASES).Rows(m_iFasesBaremacion)(CAMPO_ID_FASE))
            Next

            ' The flags are read only when the confirmation table has rows; otherwise both keep
            ' their default False. The charged flag reads the first row of its own table on the
            ' assumption that it has one whenever the confirmation table has one.
            If dSetBaremacionEdificacion.Tables(BAREMACION_CONFIRMACION).Rows.Count > 0 Then
                If dSetBaremacionEdificacion.Tables(BAREMACION_CONFIRMACION).Rows(0).Item(0) = 0 Then
                    m_bBaremacionEdificacionConfirmada = False
                Else
                    m_bBaremacionEdificacionConfirmada = True
                End If

                If dSetBaremacionEdificacion.Tables(BAREMACION_CONCEPTOS_COBRADOS).Rows(0).Item(0) = 0 Then
                    m_bBaremacionEdificacionEfectosCobrados = False
                Else
                    m_bBaremacionEdificacionEfectosCobrados = True
                End If

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oDatosTecnicos = Nothing
        End Try

    End Sub

#End Region

#Region "Funciones Publicas"
    ''' <summary>
    ''' Builds the query for the single-phase combo: baremable phases (Es_fase = 1) with their names
    ''' in the given language, where Fecha_Final is null, ordered by phase id. The language id is
    ''' written through the cache database's literal formatter.
    ''' </summary>
    Public Function sQuerySelectFases(ByVal iIdiomaActual As Integer) As String

        Dim sSQL As System.Text.StringBuilder

        Try

            sSQL = New System.Text.StringBuilder(416)
            sSQL.Append("SELECT F.id_fase   , nombre ")
            sSQL.Append(" FROM Tipos_Fases_Edificacion_Idiomas I, Tipos_Fases_Edificacion F ")
            sSQL.Append(" WHERE I.Id_fase = F.Id_fase ")
            sSQL.Append(" AND Es_fase =1 ")
            sSQL.Append(" AND Es_baremable = 1 ")
            sSQL.Append(" AND Id_Idioma = " & Database.Item("DBCache").QueryLiteral.FromNumber(iIdiomaActual))
            sSQL.Append(" AND Fecha_Final Is Null ")
            sSQL.Append(" ORDER BY F.id_fase ")
            Return sSQL.ToString()

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        Finally
            sSQL = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Same as sQuerySelectFases, but keeps the rows flagged Es_Grupo = 1, so groups are listed by
    ''' their own id_fase.
    ''' </summary>
    Public Function sQuerySelectGrupos(ByVal iIdiomaActual As Integer) As String

        Dim sSQL As System.Text.StringBuilder

        Try

            sSQL = New System.Text.StringBuilder(416)
            sSQL.Append("SELECT F.id_fase   , Nombre ")
            sSQL.Append(" FROM Tipos_Fases_Edificacion_Idiomas I, Tipos_Fases_Edificacion F ")
            sSQL.Append(" WHERE I.Id_fase = F.Id_fase ")
            sSQL.Append(" AND Es_Grupo =1 ")
            sSQL.Append(" AND Es_baremable = 1 ")
            sSQL.Append(" AND Id_Idioma = " & Database.Item("DBCache").QueryLiteral.FromNumber(iIdiomaActual))
            sSQL.Append(" AND Fecha_Final Is Null ")
            sSQL.Append(" ORDER BY F.id_fase ")
            Return sSQL.ToString()

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        Finally
            sSQL = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Lists the phase ids belonging to one group. The Byte parameter limits the group ids it
    ''' accepts to 0–255.
    ''' </summary>
    Public Function sQuerySelectFasesEnGrupo(ByVal IdGrupo As Byte) As String

        Dim sSQL As System.Text.StringBuilder

        Try

            sSQL = New System.Text.StringBuilder(180)

            sSQL.Append("SELECT id_fase    ")
            sSQL.Append(" FROM Tipos_Fases_Edificacion_Grupos")
            sSQL.Append(" WHERE ")
            sSQL.Append(" Id_Grupo = " & Database.Item("DBCache").QueryLiteral.FromNumber(IdGrupo))
            sSQL.Append(" ORDER BY id_fase ")
            Return sSQL.ToString()

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        Finally
            sSQL = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Lists every baremable phase and group in the given language, together with Es_Grupo, which
    ''' ModificaTablaFasesGruposGrid reads to clear the names of the rows that are not groups.
    ''' </summary>
    Public Function sQuerySelectFasesGrupos(ByVal iIdiomaActual As Integer) As String

        Dim sSQL As System.Text.StringBuilder

        Try

            sSQL = New System.Text.StringBuilder(380)

            sSQL.Append("SELECT F.id_fase,  Nombre, F.Es_Grupo ")
            sSQL.Append(" FROM Tipos_Fases_Edificacion_Idiomas I, Tipos_Fases_Edificacion F ")
            sSQL.Append(" WHERE I.Id_fase = F.Id_fase ")
            sSQL.Append(" AND Es_baremable = 1 ")
            sSQL.Append(" AND Id_Idioma = " & Database.Item("DBCache").QueryLiteral.FromNumber(iIdiomaActual))
            sSQL.Append(" AND Fecha_Final Is Null ")
            sSQL.Append(" ORDER BY F.id_fase ")

            Return sSQL.ToString()

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        Finally
            sSQL = Nothing
        End Try

    End Function

#End Region

#Region "Funciones Adicionales de la Pantalla"

    ''' <summary>
    ''' Checks that a text is a number within [ValorMinimo, ValorMaximo], inclusive at both ends.
    ''' "Integer" compares after CInt and "Double" after CDbl. For example, "100" is accepted and
    ''' "100.5" is rejected against 0–100; "-1" and "abc" are rejected. Any other TipoValidacion
    ''' always returns True.
    ''' </summary>
    Public Function ValidaDatos(ByVal TextoValidar As String, ByVal TipoValidacion As String, ByVal ValorMinimo As Integer, ByVal ValorMaximo As Integer) As Boolean

        Dim m_sMensaje As String
        Dim m_bResult As Boolean


        Try
            m_sMensaje = ""
            m_bResult = True

            Select Case TipoValidacion
                Case "Integer"
                    If IsNumeric(TextoValidar) = False Then
                        m_bResult = False
                    Else
                        If (CInt(TextoValidar) > ValorMaximo) Or (CInt(TextoValidar) < ValorMinimo) Then
                            m_bResult = False
                        End If
                    End If
                Case "Double"
                    If IsNumeric(TextoValidar) = False Then
                        m_bResult = False
                    Else
                        If (CDbl(TextoValidar) > ValorMaximo) Or (CDbl(TextoValidar) < ValorMinimo) Then
                            m_bResult = False
                        End If
                    End If
            End Select

            ValidaDatos = m_bResult


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Function

#End Region

#Region "Funciones para las ventanas Multiidioma"

    ''' <summary>
    ''' Reloads every lookup table in the current language and rebinds the combo to the list that
    ''' matches the radio selection, falling back to the phase list. It must run before
    ''' ConfiguracionGridFases, which reads m_dSetTipos.
    ''' </summary>
    Friend Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)

        Try
            Call CargarTablasTipos(ResourcesPool.ActualLanguage)

            If m_frmFormDocumentosFases.radioFases.Checked = True Then
                bCargarCombo(TIPOS_FASES_COMBO, NOMBRE, ID_FASE)
            ElseIf m_frmFormDocumentosFases.radioGrupos.Checked = True Then
                bCargarCombo(TIPOS_GRUPOS_COMBO, NOMBRE, ID_FASE)
            Else
                bCargarCombo(TIPOS_FASES_COMBO, NOMBRE, ID_FASE)
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
    ''' <summary>
    ''' Binds comboFases to a table of m_dSetTipos by name. An unknown table or column name fails
    ''' here and is logged like any other error.
    ''' </summary>
    Friend Sub bCargarCombo(ByVal NameTable As String, ByVal NameColumnDisplayMember As String, ByVal NameColumnValueMember As String)

        Try

            Me.m_frmFormDocumentosFases.comboFases.DataSource = m_dSetTipos.Tables(NameTable)
            Me.m_frmFormDocumentosFases.comboFases.DisplayMember = m_dSetTipos.Tables(NameTable).Columns(NameColumnDisplayMember).ColumnName
            Me.m_frmFormDocumentosFases.comboFases.ValueMember = m_dSetTipos.Tables(NameTable).Columns(NameColumnValueMember).ColumnName

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
#End Region

End Class
