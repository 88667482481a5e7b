' Manual notices for the open expediente and document are generated and followed up from here,
' along with two bulk letter runs over documents read from the DBCentral database. The
' single-notice path and both bulk runs resolve a template the same way: CargarTablaDeTipos lists
' candidates, FormTipoPlantilla is shown only when there is more than one, and only a positive
' template id goes on to GestorAvisos.GeneraAvisoCanal. After an interactive change, Refrescar
' reloads the form. Every method passes BusinessException and LogSavedException through unchanged.
' Any other exception is logged remotely and replaced by LogSavedException, so an error is logged
' once even when handlers are nested.
Imports Generic
Imports Generic.Databases
Imports Generic.Log
Imports Gui
Imports Generic.Log.Client
Imports Generic.UtilityForms
Imports Generic.ServiceComponents
Imports Generic.Resources
Imports System.IO
Imports System.Xml.XPath
Imports SolteVan.EvlaRex.Seguridad
Imports Gui.Forms
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Constantes
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.EvlaRex.InformesEImpresion
Imports SolteVan.ComponentesDeServidor.Avisos.Constantes
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.EvlaRex.Avisos.Constantes
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports System.Windows.Forms
Imports SolteVan.ComponentesDeServidor.Seguridad.Constantes
'HOpsServ058
Partial Public Class FormAvisosManualesCode

#Region " Definición de variables "

#End Region

#Region " Constantes "

    ''' <summary>
    ''' Column name for the value column in both series tables; CargaCombosTiposSerie also uses it
    ''' as ValueMember, so the two must stay the same.
    ''' </summary>
    Private Const ID_TIPO_SERIE As String = "Id_Tipo_Serie"
#End Region

#Region "Metodos Privados"

#Region "Metodos Internos"

    ''' <summary>
    ''' Generates one notice of series iIdSerie for the entity chosen in the form, using a template
    ''' picked from the candidates for that series. bEnespera and oValues go to GeneraAvisoCanal
    ''' unchanged.
    ''' </summary>
    Friend Sub GenerarAviso(ByVal iIdSerie As ComponentesDeServidor.Constantes.ETipoSerie, ByVal bEnespera As Boolean, ByVal oValues As Object)
        Dim dsPlantillas As DataSet
        Dim iPlantilla As Integer
        Dim oGestorAvisos As GestorAvisos


        Try

            dsPlantillas = New DataSet

            ' A blank entity combo ends the method at once: no template lookup, no dialog and no
            ' message.
            If m_frmMeFormAvisosManuales.comboEntidad.Text.Trim <> "" Then
                ' The first column of the first table is read as the template id, both here and in
                ' the dialog's single-row case.
                dsPlantillas = CargarTablaDeTipos(2, iIdSerie, 3, 2)
                'Mostramos el formalario que permita indicar que
                'tipo de documento se va a generar
                Dim frmPlantilla As New FormTipoPlantilla(dsPlantillas)
                frmPlantilla.StartPosition = FormStartPosition.CenterParent
                frmPlantilla.ApplyStyle(SolteVan.EvlaRex.Constantes.oEstilo)
                frmPlantilla.ChangeLanguage(ResourcesPool.Manager)
                ' Turns the candidate count into a template id. With 3 rows the dialog is shown,
                ' and OK gives frmPlantilla.iPlantilla while cancel gives -2. With 1 row whose id
                ' is 15, the result is 15 and no dialog is shown. With 0 rows the result is -1.
                ' The dialog is built in every case but shown only in the first, and it is always
                ' disposed.
                If dsPlantillas.Tables(0).Rows.Count > 1 Then
                    If frmPlantilla.ShowDialog() = DialogResult.OK Then
                        iPlantilla = frmPlantilla.iPlantilla
                    Else
                        iPlantilla = -2
                    End If
                ElseIf dsPlantillas.Tables(0).Rows.Count = 1 Then
                    iPlantilla = CInt(dsPlantillas.Tables(0).Rows(0).Item(0))
                ElseIf dsPlantillas.Tables(0).Rows.Count = 0 Then
                    iPlantilla = -1
                End If
                frmPlantilla.Dispose()

                ' Only a positive id generates a notice. -1 shows the "not available" message,
                ' while -2 (cancelled) and any other non-positive id end the method silently.
                If iPlantilla > 0 Then
                    oGestorAvisos = New GestorAvisos

                    ' Both member datasets are replaced with empty ones before the notice is
                    ' generated and the view is refreshed.
                    m_dSetAvisosPendientes = New DataSet
                    m_dSetAvisosHistorico = New DataSet
                    Dim strAgenteActual As String

                    strAgenteActual = m_frmMeFormAvisosManuales.comboEntidad.Text.Trim

                    ' The notice goes out on the SMS channel in template format, for the
                    ' entity in iEntidad and the expediente and document open in the form.
                    'gestor de avisos de sistema
                    oGestorAvisos.GeneraAvisoCanal(iEntidad, _
                        m_frmMeFormAvisosManuales.Id_Expediente, _
                        m_frmMeFormAvisosManuales.Id_Documento, _
                        ComponentesDeServidor.Constantes.ETipoCanal.SMS, _
                        ComponentesDeServidor.Constantes.ETipoFormatoAviso.Plantilla, _
                        iIdSerie, _
                        iPlantilla, _
                        bEnespera, _
                        EstadoDeUsuario.UsuarioConectado, _
                        oValues)

                    ' Runs only after GeneraAvisoCanal returns without an exception, so a failed
                    ' generation leaves the view as it was.
                    Refrescar()

                ElseIf iPlantilla = -1 Then

                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNoEstaDisponibleEsteTipoDeAviso"))
                End If

            End If

        Catch exceptionGeneric As BusinessException
            ' Business errors go to the caller as they are, without a remote log entry.
            Throw exceptionGeneric

        Catch exceptionGeneric As LogSavedException
            Throw exceptionGeneric

        Catch exceptionGeneric As Exception
            ' Any other failure is logged remotely once and replaced by LogSavedException, which
            ' outer handlers rethrow without logging again.
            LogClient.SaveErrorInRemoteLogFile(exceptionGeneric)
            Throw New LogSavedException

        Finally
            ' Only the local reference is cleared; nothing is disposed here.
            If Not oGestorAvisos Is Nothing Then
                oGestorAvisos = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Opens the receipt-acknowledgement dialog for the notice selected in ListViewHistorico, using
    ''' fixed sub-item positions. These are 0 concept, 10 notice id, 7 recipient code, 6 phone, 13
    ''' document, 1 entity-notice id, 2 entity and 3 recipient name. The integer fields are
    ''' converted implicitly from the cell text, so a non-numeric cell throws, and that exception is
    ''' logged and rethrown as LogSavedException.
    ''' </summary>
    Friend Sub EstadoAcuseRecibo()

        Dim frmAvisosAcuseRecibo As FormAvisosAcuseRecibo
        Dim iIdEntidadAviso As Integer
        Dim iIdEntidad As Integer
        Dim sDestinatario As String
        Dim sDocumento As String
        Try


            Dim sCodigoDestinatario As String
            Dim sDocumentoAvisoAcuse As String
            Dim iId_Aviso As Integer
            Dim iId_Concepto As Integer
            Dim sTelefono As String
            Try
                With m_frmMeFormAvisosManuales.ListViewHistorico

                    ' Both counts must be positive. With no selection the user gets a message and
                    ' nothing else happens.
                    If (.Items.Count > 0 AndAlso .SelectedItems.Count > 0) Then

                        ' Each read depends on the list's column order. Reordering the columns of
                        ' ListViewHistorico changes which values reach FormAvisosAcuseRecibo.
                        iId_Concepto = .Items.Item(.SelectedItems(0).Index).SubItems(0).Text
                        iId_Aviso = .Items.Item(.SelectedItems(0).Index).SubItems(10).Text
                        sCodigoDestinatario = .Items.Item(.SelectedItems(0).Index).SubItems(7).Text
                        sDestinatario = .Items.Item(.SelectedItems(0).Index).SubItems(5).Text
                        sTelefono = .Items.Item(.SelectedItems(0).Index).SubItems(6).Text
                        ' The acknowledgement document code comes from the form, not from the
                        ' selected row.
                        sDocumentoAvisoAcuse = m_frmMeFormAvisosManuales.CodigoDocumento
                        sDocumento = .Items.Item(.SelectedItems(0).Index).SubItems(13).Text
                        iIdEntidadAviso = .Items.Item(.SelectedItems(0).Index).SubItems(1).Text
                        iIdEntidad = .Items.Item(.SelectedItems(0).Index).SubItems(2).Text
                        sDestinatario = .Items.Item(.SelectedItems(0).Index).SubItems(3).Text

                        ' An empty document cell (column 13) means the notice has no
                        ' acknowledgement. The error then shows the recipient code and name
                        ' instead of opening the dialog.
                        If (sDocumento <> "") Then
                            frmAvisosAcuseRecibo = New FormAvisosAcuseRecibo(iId_Aviso, iId_Concepto, iIdEntidadAviso, iIdEntidad, sDocumentoAvisoAcuse, sTelefono, sCodigoDestinatario, sDocumento)

                            frmAvisosAcuseRecibo.ChangeColor()
                            frmAvisosAcuseRecibo.ChangeLanguage(ResourcesPool.Manager)
                            ' Only OK reloads the data and redraws the list; cancelling leaves the
                            ' view untouched.
                            If (frmAvisosAcuseRecibo.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                                Refrescar()
                                .Refresh()
                            End If
                            frmAvisosAcuseRecibo.Close()
                            frmAvisosAcuseRecibo.Dispose()

                        Else
                            WinMsgForm.ShowError("Aviso sin acuse: " + vbCrLf + vbCrLf + sCodigoDestinatario + " " + vbCrLf + sDestinatario)
                        End If
                    Else
                        WinMsgForm.ShowMsg("Debe seleccionar un aviso enviado")

                    End If
                End With
            Catch exceptionGeneric As LogSavedException
                Throw exceptionGeneric
            Catch exceptionGeneric As Exception
                LogClient.SaveErrorInRemoteLogFile(exceptionGeneric)
                Throw New LogSavedException
            End Try
        Finally
            ' The outer Finally clears the reference even when the inner handler throws.
            frmAvisosAcuseRecibo = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Builds the data sources for the two series combos and preselects the form's EnumSerieAviso
    ''' in both. The first table always holds Incidencia and Economico and gets at most one more
    ''' row, chosen by m_iIdTipoDocumentoTitulo. The second table holds only Economicos_exentos.
    ''' </summary>
    Private Sub CargaCombosTiposSerie()

        Dim TableTipoSerie As New DataTable
        Dim TableTipoSerieEnc As New DataTable
        Dim row As DataRow

        Try

            TableTipoSerie.Columns.Add(ID_TIPO_SERIE, Type.GetType("System.Int16"))
            TableTipoSerie.Columns.Add("Serie", Type.GetType("System.String"))

            row = TableTipoSerie.NewRow()
            row(ID_TIPO_SERIE) = ComponentesDeServidor.Constantes.ETipoSerie.Incidencia
            row("Serie") = ResourcesPool.GetString("TextIncidencias")
            TableTipoSerie.Rows.Add(row)


            row = TableTipoSerie.NewRow()
            row(ID_TIPO_SERIE) = ComponentesDeServidor.Constantes.ETipoSerie.Economico
            row("Serie") = ResourcesPool.GetString("TextEconomicos")
            TableTipoSerie.Rows.Add(row)

            ' These are two separate checks, but one value cannot match both, so at most one extra
            ' row is added. For example, 140 gives three rows: Incidencia, Economico and otraEX.
            ' Any other value gives just the first two. Both extra rows use the same "Textotros"
            ' label.
            If Me.m_frmMeFormAvisosManuales.m_iIdTipoDocumentoTitulo = 103 Then

                row = TableTipoSerie.NewRow()
                row(ID_TIPO_SERIE) = ComponentesDeServidor.Constantes.ETipoSerie.Generico
                row("Serie") = ResourcesPool.GetString("Textotros")
                TableTipoSerie.Rows.Add(row)
            End If

            If Me.m_frmMeFormAvisosManuales.m_iIdTipoDocumentoTitulo = 140 Then

                row = TableTipoSerie.NewRow()
                row(ID_TIPO_SERIE) = ComponentesDeServidor.Constantes.ETipoSerie.otraEX
                row("Serie") = ResourcesPool.GetString("Textotros")
                TableTipoSerie.Rows.Add(row)
            End If

            With TableTipoSerieEnc

                .Columns.Add(ID_TIPO_SERIE, Type.GetType("System.Int16"))
                .Columns.Add("Serie", Type.GetType("System.String"))

                row = .NewRow()
                row(ID_TIPO_SERIE) = ComponentesDeServidor.Constantes.ETipoSerie.Economicos_exentos
                row("Serie") = ResourcesPool.GetString("TextEconomicos")
                .Rows.Add(row)

                ' DataSource, DisplayMember and ValueMember are set before SelectedValue, so the
                ' preselection is matched against the ID_TIPO_SERIE column.
                m_frmMeFormAvisosManuales.WinComboBoxTiposSeriesCol.DataSource = TableTipoSerie
                m_frmMeFormAvisosManuales.WinComboBoxTiposSeriesCol.DisplayMember = "Serie"
                m_frmMeFormAvisosManuales.WinComboBoxTiposSeriesCol.ValueMember = ID_TIPO_SERIE
                m_frmMeFormAvisosManuales.WinComboBoxTiposSeriesEnc.DataSource = TableTipoSerieEnc
                m_frmMeFormAvisosManuales.WinComboBoxTiposSeriesEnc.DisplayMember = "Serie"
                m_frmMeFormAvisosManuales.WinComboBoxTiposSeriesEnc.ValueMember = ID_TIPO_SERIE
                m_frmMeFormAvisosManuales.WinComboBoxTiposSeriesEnc.SelectedValue = m_frmMeFormAvisosManuales.EnumSerieAviso
                m_frmMeFormAvisosManuales.WinComboBoxTiposSeriesCol.SelectedValue = m_frmMeFormAvisosManuales.EnumSerieAviso
            End With

        Catch exceptionGeneric As LogSavedException
            Throw exceptionGeneric
        Catch exceptionGeneric As Exception
            LogClient.SaveErrorInRemoteLogFile(exceptionGeneric)
            Throw New LogSavedException
        Finally
            ' This clears only the local variables; the combos still hold the tables as their
            ' DataSource.
            TableTipoSerie = Nothing
            TableTipoSerieEnc = Nothing
        End Try
    End Sub
#End Region
#End Region
    ''' <summary>
    ''' Bulk run: for each document whose ID_TIPO_DOCUMENTO_TITULO is 70, it generates one letter
    ''' notice of series Incidencia for the entity of each colegiado linked to that document. The
    ''' template is resolved once, up front, and reused for every notice. One failed notice is
    ''' logged as an event and the run carries on with the next colegiado.
    ''' </summary>
    Friend Sub GenerarRevisionObraOficialMasiva()

        Dim dSetDocumentos As DataSet
        Dim dataRow As DataRow
        Dim dataTableColegiados As DataSet
        Dim sSQLColegiados As String
        Dim sSQL As String
        Dim cmdSQL As IDbCommand
        Dim dsPTomar As DataSet
        Dim iPlantilla As Integer
        Dim oGestorAvisos As GestorAvisos
        ' A fixed recipient code is passed to every GeneraAvisoCanal call in this run.
        Dim sCodigoDestinatario As String = "sa003"
        Try
            dsPTomar = New DataSet
            'carga de las plantillas
            dSetDocumentos = New DataSet

            ' The join adds expediente_codigo to each document row, and the loop uses it only in
            ' the event log messages.
            sSQL = "SELECT documentos.*,expediente_codigo FROM documentos, expedientes " & _
                   "where documentos.id_expediente=expedientes.id_expediente and ID_TIPO_DOCUMENTO_TITULO=70"

            cmdSQL = Databases.Database.Item("DBCentral").NewCommand(sSQL)
            Databases.Database.Item("DBCentral").GetDataSetFromQuery(cmdSQL, dSetDocumentos, "documentos")
            ' This is the same template resolution as in GenerarAviso, but the series argument is
            ' fixed here instead of passed in.
            dsPTomar = CargarTablaDeTipos(2, 29, 3, 2)

            Dim frmPlantilla As New FormTipoPlantilla(dsPTomar)
            frmPlantilla.StartPosition = FormStartPosition.CenterParent
            frmPlantilla.ApplyStyle(SolteVan.EvlaRex.Constantes.oEstilo)
            frmPlantilla.ChangeLanguage(ResourcesPool.Manager)
            If dsPTomar.Tables(0).Rows.Count > 1 Then
                If frmPlantilla.ShowDialog() = DialogResult.OK Then
                    iPlantilla = frmPlantilla.iPlantilla
                Else
                    iPlantilla = -2
                End If
            ElseIf dsPTomar.Tables(0).Rows.Count = 1 Then
                iPlantilla = CInt(dsPTomar.Tables(0).Rows(0).Item(0))
            ElseIf dsPTomar.Tables(0).Rows.Count = 0 Then
                iPlantilla = -1
            End If
            frmPlantilla.Dispose()
            ' Unlike GenerarAviso, no template (-1) and a cancelled dialog (-2) both end the run
            ' silently, before any notice is generated.
            If iPlantilla <= 0 Then Exit Sub

            'Generación masiva del aviso 
            oGestorAvisos = New GestorAvisos
            Dim i As Integer
            Try

                For Each dataRow In dSetDocumentos.Tables(0).Rows

                    ' The ids of the current document are placed into the SQL text. With no
                    ' DISTINCT, a colegiado linked twice to the document gives two rows and so two
                    ' notices.
                    sSQLColegiados = "SELECT id_entidad,arq_colegiados.id_colegiado FROM " & _
                        "documentos_colegiados, arq_colegiados " & _
                    " WHERE  documentos_colegiados.id_colegiado= arq_colegiados.id_colegiado" & _
                        " AND id_expediente=" + dataRow.Item("id_Expediente").ToString & _
                        " And id_documento= " + dataRow.Item("Id_documento").ToString

                    cmdSQL = Databases.Database.Item("DBCentral").NewCommand(sSQLColegiados)

                    dataTableColegiados = New DataSet
                    Databases.Database.Item("DBCentral").GetDataSetFromQuery(cmdSQL, dataTableColegiados, "colegiados")
                    For i = 0 To dataTableColegiados.Tables("colegiados").Rows.Count - 1
                        Try

                            ' This overload takes the recipient code as its last argument and
                            ' sends on the Carta channel, unlike the SMS call in GenerarAviso.
                            oGestorAvisos.GeneraAvisoCanal(dataTableColegiados.Tables("colegiados").Rows(i).Item("id_entidad"), _
                                                      dataRow.Item("id_expediente"), _
                                                      dataRow.Item("id_documento"), _
                                                      ComponentesDeServidor.Constantes.ETipoCanal.Carta, _
                                                      ComponentesDeServidor.Constantes.ETipoFormatoAviso.Plantilla, _
                                                      ComponentesDeServidor.Constantes.ETipoSerie.Incidencia, _
                                                      iPlantilla, _
                                                      sCodigoDestinatario)

                            ' The event records the expediente code, the document id, the entity
                            ' and the colegiado, so each generated letter can be traced.
                            LogClient.SaveEventInRemoteLogFile("2º Aviso carta generado de documento " & dataRow.Item("expediente_codigo"), dataRow.Item("id_documento").ToString, dataTableColegiados.Tables("colegiados").Rows(i).Item("id_entidad"), dataTableColegiados.Tables("colegiados").Rows(i).Item("id_colegiado"))
                        Catch excm As Exception

                            ' The exception is swallowed after an event entry, not an error entry,
                            ' so one failed letter never stops the rest of the run.
                            LogClient.SaveEventInRemoteLogFile("2º Aviso carta fallido de documento " & dataRow.Item("expediente_codigo"), dataRow.Item("id_documento").ToString, dataTableColegiados.Tables("colegiados").Rows(i).Item("id_entidad"), dataTableColegiados.Tables("colegiados").Rows(i).Item("id_colegiado"))
                        End Try

                        Try


                        Catch excm As Exception
                            LogClient.SaveEventInRemoteLogFile("Aviso mail fallido de documento " & dataRow.Item("expediente_codigo"), dataRow.Item("id_documento").ToString)
                        End Try
                    Next
                Next


            Catch exceptionGeneric As BusinessException
                Throw exceptionGeneric
            Catch exceptionGeneric As LogSavedException
                Throw exceptionGeneric
            Catch exceptionGeneric As Exception
                LogClient.SaveErrorInRemoteLogFile(exceptionGeneric)
                Throw New LogSavedException
            Finally
                If Not oGestorAvisos Is Nothing Then
                    oGestorAvisos = Nothing
                End If
            End Try
        Catch exceptionGeneric As BusinessException
            Throw exceptionGeneric
        Catch exceptionGeneric As LogSavedException
            Throw exceptionGeneric
        Catch exceptionGeneric As Exception
            LogClient.SaveErrorInRemoteLogFile(exceptionGeneric)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' A variant of the bulk run that takes its documents from histo_reclamaciones_OO, whose rows
    ''' must provide id_Expediente, Id_documento and expediente_codigo. It adds historic colegiados
    ''' for documents flagged in documentos_datostecnicos_obraoficial. It sends a letter only to
    ''' colegiados who pass the billing check or who come from the historic list.
    ''' </summary>
    Friend Sub GenerarRevisionObraOficialMasiva2()

        Dim dSetDocumentos As DataSet
        Dim dataRow As DataRow
        Dim dataTableColegiados As DataSet
        Dim sSQLColegiados As String
        Dim sSQL As String
        Dim cmdSQL As IDbCommand
        Dim dsPTomar As DataSet
        Dim iPlantilla As Integer
        Dim oGestorAvisos As GestorAvisos
        Dim sCodigoDestinatario As String = "sa003"
        Try
            dsPTomar = New DataSet
            'carga de las plantillas
            dSetDocumentos = New DataSet

            sSQL = "SELECT * FROM histo_reclamaciones_OO"


            cmdSQL = Databases.Database.Item("DBCentral").NewCommand(sSQL)
            Databases.Database.Item("DBCentral").GetDataSetFromQuery(cmdSQL, dSetDocumentos, "documentos")
            dsPTomar = CargarTablaDeTipos(2, 29, 3, 2)

            Dim frmPlantilla As New FormTipoPlantilla(dsPTomar)
            frmPlantilla.StartPosition = FormStartPosition.CenterParent
            frmPlantilla.ApplyStyle(SolteVan.EvlaRex.Constantes.oEstilo)
            frmPlantilla.ChangeLanguage(ResourcesPool.Manager)
            If dsPTomar.Tables(0).Rows.Count > 1 Then
                If frmPlantilla.ShowDialog() = DialogResult.OK Then
                    iPlantilla = frmPlantilla.iPlantilla
                Else
                    iPlantilla = -2
                End If
            ElseIf dsPTomar.Tables(0).Rows.Count = 1 Then
                iPlantilla = CInt(dsPTomar.Tables(0).Rows(0).Item(0))
            ElseIf dsPTomar.Tables(0).Rows.Count = 0 Then
                iPlantilla = -1
            End If
            frmPlantilla.Dispose()
            If iPlantilla <= 0 Then Exit Sub

            'Generación masiva del aviso 
            oGestorAvisos = New GestorAvisos
            Dim i As Integer
            Try

                For Each dataRow In dSetDocumentos.Tables(0).Rows

                    ' A new DataSet for each document keeps the previous document's colegiados out
                    ' of this document's list.
                    dataTableColegiados = New DataSet

                    ' The constant column Anulado tags these rows as current colegiados (0), as
                    ' opposed to the historic ones added below (1).
                    sSQLColegiados = "SELECT distinct id_entidad,arq_colegiados.id_colegiado,0 as Anulado " & _
                                     "FROM documentos_colegiados, arq_colegiados " & _
                                     " WHERE  documentos_colegiados.id_colegiado= arq_colegiados.id_colegiado" & _
                                     " AND id_expediente=" + dataRow.Item("id_Expediente").ToString & _
                                     " And id_documento= " + dataRow.Item("Id_documento").ToString

                    cmdSQL = Databases.Database.Item("DBCentral").NewCommand(sSQLColegiados)

                    Databases.Database.Item("DBCentral").GetDataSetFromQuery(cmdSQL, dataTableColegiados, "colegiados")

                    ' The two flags are added together, so the document counts as flagged when
                    ' either one is positive. For example, anulado 1 plus error_objetivo 0 gives
                    ' 1, which adds the historic colegiados, while 0 plus 0 skips them.
                    sSQL = "SELECT anulado+error_objetivo FROM documentos_datostecnicos_obraoficial" & _
                            " WHERE id_expediente=" + dataRow.Item("id_Expediente").ToString & _
                            " And id_documento= " + dataRow.Item("Id_documento").ToString
                    cmdSQL = Databases.Database.Item("DBCentral").NewCommand(sSQL)
                    If Databases.Database.Item("DBCentral").GetScalarFromQuery(cmdSQL) > 0 Then

                        sSQLColegiados = "SELECT distinct id_entidad,arq_colegiados.id_colegiado,1 as Anulado " & _
                                                 "FROM histo_colegiados_expediente, arq_colegiados " & _
                                                 " WHERE histo_colegiados_expediente.id_colegiado= arq_colegiados.id_colegiado" & _
                                                 " AND id_expediente=" + dataRow.Item("id_Expediente").ToString & _
                                                 " And id_documento= " + dataRow.Item("Id_documento").ToString

                        cmdSQL = Databases.Database.Item("DBCentral").NewCommand(sSQLColegiados)

                        ' The loop below reads only the "colegiados" table, and its Anulado column
                        ' tells the two sources apart. DISTINCT works within each query only, so a
                        ' colegiado found in both lists appears twice, once for each Anulado
                        ' value.
                        Databases.Database.Item("DBCentral").GetDataSetFromQuery(cmdSQL, dataTableColegiados, "colegiados")
                    End If

                    'hops 22109 objetos unicos
                    'todos cumplen los parametros esta facturado


                    For i = 0 To dataTableColegiados.Tables("colegiados").Rows.Count - 1

                        '~~><HOPS 22109
                        'limitacion a concГЊpto facturado distinto de anello
                        sSQL = " Select  DISTINCT "
                        ' The billing check returns rows only when an economic concept of this
                        ' document, with status 'A' in the external concept table, is assigned to
                        ' the current colegiado. Any returned row counts as a pass.
                        sSQL = sSQL + " Documentos.id_expediente, documentos.id_documento,Documentos.Id_Objeto_Unico_Avisable, NAvision.dbo.[TORTAFEN$TORTAFEN File Concept].[Id Entidad Destino] AS Id_Entidad, NAvision.dbo.[TORTAFEN$TORTAFEN File Concept].[ID Colegiado] AS Id_Colegiado "
                        sSQL = sSQL + " FROM         NAvision.dbo.[TORTAFEN$TORTAFEN File Concept] INNER JOIN"
                        sSQL = sSQL + " Conceptos_Economicos_Visado ON "
                        sSQL = sSQL + " NAvision.dbo.[TORTAFEN$TORTAFEN File Concept].[Id Concepto Economico] = Conceptos_Economicos_Visado.Id_Concepto INNER JOIN "
                        sSQL = sSQL + " Documentos ON Conceptos_Economicos_Visado.Id_Expediente = Documentos.Id_Expediente AND  "
                        sSQL = sSQL + " Conceptos_Economicos_Visado.Id_Documento = Documentos.Id_Documento INNER JOIN "
                        sSQL = sSQL + " Tipos_Conceptos_Economicos ON "
                        sSQL = sSQL + " NAvision.dbo.[TORTAFEN$TORTAFEN File Concept].[Id Tipo Concepto] = Tipos_Conceptos_Economicos.id_Tipo_Concepto INNER JOIN"
                        sSQL = sSQL + " Documentos_Colegiados ON Documentos.Id_Expediente = Documentos_Colegiados.Id_Expediente AND "
                        sSQL = sSQL + " Documentos.Id_Documento = Documentos_Colegiados.Id_Documento "
                        sSQL = sSQL + " WHERE     "
                        sSQL = sSQL + " NAvision.dbo.[TORTAFEN$TORTAFEN File Concept].[Estatus Concepto] = 'A' "
                        sSQL = sSQL + " AND Documentos.id_expediente=" + dataRow.Item("id_Expediente").ToString & _
                                        " And Documentos.id_documento= " + dataRow.Item("Id_documento").ToString & _
                        " AND NAvision.dbo.[TORTAFEN$TORTAFEN File Concept].[ID Colegiado] =  " & dataTableColegiados.Tables("Colegiados").Rows(i).Item("id_colegiado")

                        ' Each colegiado gets a new DataSet, so results from an earlier check
                        ' cannot make a later one pass.
                        Dim Data As New DataSet
                        cmdSQL = Databases.Database.Item("DBCentral").NewCommand(sSQL)
                        ' The result is filled under "colegiados" but read as "Colegiados".
                        ' DataSet.Tables finds it because name lookup ignores case when there is
                        ' no exact-case match.
                        Databases.Database.Item("DBCentral").GetDataSetFromQuery(cmdSQL, Data, "colegiados")

                        ' Or evaluates both sides. For example, a colegiado with Anulado 1 gets a
                        ' letter even when the billing check returns nothing. A colegiado with
                        ' Anulado 0 and no billing rows is skipped without any log entry.
                        If Data.Tables("Colegiados").Rows.Count > 0 Or
                            dataTableColegiados.Tables("colegiados").Rows(i).Item("anulado") = 1 Then
                            Try
                                ' The call and its arguments match the first bulk run, so only the
                                ' choice of recipients differs between the two methods.
                                oGestorAvisos.GeneraAvisoCanal(dataTableColegiados.Tables("colegiados").Rows(i).Item("id_entidad"), _
                                                          dataRow.Item("id_expediente"), _
                                                          dataRow.Item("id_documento"), _
                                                          ComponentesDeServidor.Constantes.ETipoCanal.Carta, _
                                                          ComponentesDeServidor.Constantes.ETipoFormatoAviso.Plantilla, _
                                                          ComponentesDeServidor.Constantes.ETipoSerie.Incidencia, _
                                                          iPlantilla, _
                                                        sCodigoDestinatario)

                                LogClient.SaveEventInRemoteLogFile("2º Aviso carta generado de documento " & dataRow.Item("expediente_codigo"), dataRow.Item("id_documento").ToString, dataTableColegiados.Tables("colegiados").Rows(i).Item("id_entidad"), dataTableColegiados.Tables("colegiados").Rows(i).Item("id_colegiado"))
                            Catch excm As Exception

                                ' As in the first bulk run, a failed letter is recorded as an
                                ' event and the loop continues with the next colegiado.
                                LogClient.SaveEventInRemoteLogFile("2º Aviso carta fallido de documento " & dataRow.Item("expediente_codigo"), dataRow.Item("id_documento").ToString, dataTableColegiados.Tables("colegiados").Rows(i).Item("id_entidad"), dataTableColegiados.Tables("colegiados").Rows(i).Item("id_colegiado"))
                            End Try
                        End If

                    Next


                Next

            Catch exceptionGeneric As BusinessException
                Throw exceptionGeneric
            Catch exceptionGeneric As LogSavedException
                Throw exceptionGeneric
            Catch exceptionGeneric As Exception
                LogClient.SaveErrorInRemoteLogFile(exceptionGeneric)
                ' The inner handler logs once and wraps the error, and the outer handler below
                ' passes the resulting LogSavedException through unchanged.
                Throw New LogSavedException
            Finally
                If Not oGestorAvisos Is Nothing Then
                    oGestorAvisos = Nothing
                End If
            End Try
        Catch exceptionGeneric As BusinessException
            Throw exceptionGeneric
        Catch exceptionGeneric As LogSavedException
            Throw exceptionGeneric
        Catch exceptionGeneric As Exception
            LogClient.SaveErrorInRemoteLogFile(exceptionGeneric)
            Throw New LogSavedException
        End Try
    End Sub

End Class
