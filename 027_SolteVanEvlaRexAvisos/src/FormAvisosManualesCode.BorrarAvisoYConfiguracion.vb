' Drives a warnings form, reached through m_frmMeFormAvisosManuales, on behalf of its code partner
' class. It deletes pending and historical warnings, shows the waiver dialog, records which entity
' the user clicked, fills the entity combos, lays out the pending grid and the history list, and
' builds the window title. Deletions take the selected row's position and look up the warning id
' at the same position in m_dSetAvisosPendientes or m_dSetAvisosHistorico, so those datasets must
' stay in the order the controls display. The click handlers store the entity id in the shared
' field iEntidadSeleccionada. Every method follows one error pattern: a LogSavedException passes
' through unchanged, and any other exception is logged remotely and replaced by a new
' LogSavedException, so each error is logged once.
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor.Avisos
Imports Generic.UtilityForms.ListView
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.ServiceComponents
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.InformesEImpresion.RegistroDocumental
Imports Gui
Imports Gui.Forms
Imports Syncfusion.Windows.Forms.Grid
Imports SolteVan.EvlaRex.Certificados


Partial Public Class FormAvisosManualesCode


#Region "Miembros"

    ''' <summary>
    ''' Column name that CargarComboEntidadesColegiados shows as the entity combo's display text, so
    ''' every table bound there must have a column with this name.
    ''' </summary>
    Private Const NOMBRE As String = "Nombre"

#End Region


    ''' <summary>
    ''' Opens the waiver dialog only when the document of the current expediente is in the
    ''' Renunciado state; otherwise it shows a message and changes nothing.
    ''' </summary>
    Friend Sub Renuncias()

        Dim Documento As New ComponentesDeServidor.RegistroDocumental.Documento
        Try
            Dim bDocumentoRenunciado As Boolean

            ' Asks the server document component whether this expediente and document pair has the
            ' Renunciado state, using the ids held by the form rather than any parameters.
            bDocumentoRenunciado = Documento.ComprobarEstados(m_frmMeFormAvisosManuales.Id_Expediente, m_frmMeFormAvisosManuales.Id_Documento, ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.Renunciado)

            If bDocumentoRenunciado = True Then
                Dim formAvisosRenuncias As New FormAvisosRenuncias(m_frmMeFormAvisosManuales.Id_Expediente, m_frmMeFormAvisosManuales.Id_Documento)
                formAvisosRenuncias.ChangeLanguage(ResourcesPool.Manager)
                formAvisosRenuncias.ShowDialog()

                ' After the dialog closes, the list is reloaded directly if the "others" radio is
                ' already checked; otherwise the code checks it, so the change of selection drives
                ' the update instead of a direct Refrescar call.
                If m_frmMeFormAvisosManuales.winradioOtros.Checked Then
                    Refrescar()
                    m_frmMeFormAvisosManuales.Refresh()
                Else
                    m_frmMeFormAvisosManuales.winradioOtros.Checked = True
                End If
                ' A form shown with ShowDialog is not disposed when it closes, so it is released
                ' explicitly here.
                formAvisosRenuncias.Dispose()
                formAvisosRenuncias = Nothing
            Else
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDocumentoNoRevisadoAdm"))
            End If

        Catch ex As LogSavedException
            ' An exception that has already been logged goes up as it is, so it is not logged a
            ' second time.
            Throw ex
        Catch ex As Exception
            ' Any other failure is sent to the remote log first, and the caller then receives only
            ' the LogSavedException marker.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            ' Documento is dropped on every path, including failures, because this runs in the
            ' Finally block.
            Documento = Nothing
        End Try

    End Sub


    ''' <summary>
    ''' Deletes the selected pending warning only if its Espera (waiting) flag is set; a warning
    ''' that is no longer waiting produces a message instead of a deletion.
    ''' </summary>
    Friend Sub BorrarAviso()

        Dim HayResultados As Boolean
        Dim iIDAviso As Integer
        Dim oGestores As GestorAvisos

        Try
            ' AndAlso stops the check when the dataset is Nothing, so Tables(0) is never read on a
            ' missing dataset, and an empty table makes the method do nothing.
            HayResultados = Me.m_dSetAvisosPendientes IsNot Nothing AndAlso Me.m_dSetAvisosPendientes.Tables(0).Rows.Count > 0

            If HayResultados Then
                ' Grid rows are numbered from 1 because row 0 is the header, so data row N sits at
                ' table row N-1; the current row 3, for example, reads table row 2.
                If Me.m_frmMeFormAvisosManuales.GridColaAvisos.CurrentCell.RowIndex <= 0 Then
                    ' When the header or no row is current, the current cell moves to the first
                    ' data row (row 1, column 0), so a deletion then targets the first warning.
                    Me.m_frmMeFormAvisosManuales.GridColaAvisos.CurrentCell.SetCurrentCellNoActivate(1, 0)
                End If

                'obtenemos el id del aviso seleccionado
                iIDAviso = CInt((m_dSetAvisosPendientes.Tables(0).Rows(m_frmMeFormAvisosManuales.GridColaAvisos.CurrentCell.RowIndex - 1)(0)))

                'obtenemos si el aviso está en espera
                Dim bEnEspera As Boolean = CBool(m_frmMeFormAvisosManuales.GridColaAvisos.DataSource.Rows(m_frmMeFormAvisosManuales.GridColaAvisos.CurrentCell.RowIndex - 1)(FormAvisosManualesCode.Columnas.Espera))

                'si está en espera se borra, sino no..
                If bEnEspera Then
                    'Borramos el aviso indicado
                    oGestores = New GestorAvisos()
                    ' The id comes from column 0 of the pending dataset, but the waiting flag
                    ' comes from the grid's DataSource at the same index, so both sources must
                    ' list the warnings in the same order.
                    oGestores.BorrarAvisoEnEspera(iIDAviso)
                    ' Refrescar runs only after a successful deletion, so the grid and the
                    ' datasets are rebuilt together.
                    oGestores = Nothing
                    'refrescamos los datos en las vistas
                    Refrescar()
                Else
                    'Si ya no está en espera, no se puede borrar...
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNoEsPosibleBorrarUnAvisoQueYaNoEstaEnEspera"))
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Stores the entity id of the clicked grid row, taken from column 9, which
    ''' ConfiguracionGridCola hides.
    ''' </summary>
    Friend Sub GridColaAvisos_CellClick(ByVal sender As Object, ByVal e As GridCellClickEventArgs)
        Try
            ' Clicking the header row or a cell whose value does not convert to Integer ends in
            ' the generic catch, which logs the error and throws LogSavedException.
            iEntidadSeleccionada = CType(m_frmMeFormAvisosManuales.GridColaAvisos(e.RowIndex, 9).CellValue, Integer)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Stores the entity id of the selected history item, taken from subitem 10, which
    ''' ConfiguracionListViewHistorico sets to zero width.
    ''' </summary>
    Friend Sub ListViewHistorico_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' SelectedItems(0) throws when nothing is selected, and that error is then logged and
            ' turned into LogSavedException; Items(...Index) returns the same selected item.
            iEntidadSeleccionada = CType(m_frmMeFormAvisosManuales.ListViewHistorico.Items(m_frmMeFormAvisosManuales.ListViewHistorico.SelectedItems(0).Index).SubItems(10).Text, Integer)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Permanently deletes the selected history warning, with no check on its state, and then
    ''' refreshes the views.
    ''' </summary>
    Friend Sub BorrarAvisoDeHistorico()

        Dim HayResultados As Boolean
        Dim iIDAviso As Integer
        Dim oGestores As GestorAvisos

        Try
            ' Requires a non-empty history dataset and a selection in the list view; without a
            ' selection the method does nothing.
            HayResultados = Me.m_dSetAvisosHistorico IsNot Nothing AndAlso Me.m_dSetAvisosHistorico.Tables(0).Rows.Count > 0 AndAlso m_frmMeFormAvisosManuales.ListViewHistorico.SelectedItems.Count > 0

            If HayResultados Then
                'obtenemos el id del aviso seleccionado
                iIDAviso = CInt((m_dSetAvisosHistorico.Tables(0).Rows(m_frmMeFormAvisosManuales.ListViewHistorico.SelectedItems(0).Index)(0)))

                ' Unlike the grid, the list view has no header row, so its item index maps
                ' directly to the table row: item 0 is Rows(0), and column 0 of that row holds the
                ' warning id.
                oGestores = New GestorAvisos()
                oGestores.BorrarHistoAviso(iIDAviso)
                oGestores = Nothing
                'refrescamos los datos en las vistas
                Refrescar()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Strips markup by cutting, on each pass, from the first "&lt;" to the first "&gt;":
    ''' "a&lt;b&gt;c" becomes "ac". If the first "&gt;" comes before the first "&lt;", or no
    ''' "&gt;" follows it, the joined parts come out no shorter than the text, so the whole text is
    ''' emptied: "a&lt;b" returns "".
    ''' </summary>
    Private Function QuitarTagsHTML(ByVal sTexto As String) As String

        ' Works on a copy, sTextoSalida, so the caller's string is left unchanged.
        Dim iPosFin As Integer
        Dim iPosInicio As Integer
        Dim sParte1 As String
        Dim sParte2 As String
        Dim sTextoSalida As String

        Try
            sTextoSalida = sTexto
            ' Doubled brackets are collapsed first, so that "<<b>>" becomes "<b>" and is removed
            ' as one tag; without this step the stray brackets would trigger the empty-result rule
            ' on the next pass.
            sTextoSalida = sTextoSalida.Replace("<<", "<")
            sTextoSalida = sTextoSalida.Replace(">>", ">")
            sTextoSalida = sTextoSalida.Replace("> >", ">")

            ' Each pass removes at least one "<", or empties the text, so the loop always ends.
            While sTextoSalida.IndexOf("<") <> -1
                iPosInicio = sTextoSalida.IndexOf("<")
                iPosFin = sTextoSalida.IndexOf(">")
                sParte1 = sTextoSalida.Substring(0, iPosInicio)
                sParte2 = sTextoSalida.Substring(iPosFin + 1)
                ' A cut that does not shorten the text means the brackets are out of order;
                ' clearing both parts and the positions then ends the loop with an empty result.
                If (sParte1 + sParte2).Length >= sTextoSalida.Length Then
                    iPosFin = 0 : iPosInicio = 0 : sParte1 = "" : sParte2 = ""
                End If
                sTextoSalida = sParte1 + sParte2
                sTextoSalida.Replace(Chr(13), "")
                sTextoSalida.Replace(Chr(10), "")
            End While
            ' Line breaks that remain become spaces, so "x<b>" followed by CR LF and then "y"
            ' comes out as "x", two spaces, and "y".
            sTextoSalida = sTextoSalida.Replace(Chr(13), " ")
            sTextoSalida = sTextoSalida.Replace(Chr(10), " ")
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

        Return sTextoSalida

    End Function

    ''' <summary>
    ''' Fills the entity combo from the current or the historical colegiados of the document,
    ''' depending on the history checkbox, and tries to keep the entity that was selected before.
    ''' </summary>
    Private Sub CargarComboEntidadesColegiados(ByVal Id_Expediente As Integer, ByVal Id_Documento As Integer)
        Dim drFila As DataRow
        Dim dSetDocumentosTitulo As DataSet
        Dim intEntdiadSeleccionada As Integer
        Dim iIDOrganismoResponsable As Int32
        Dim oDocumento As ComponentesDeServidor.RegistroDocumental.Documento
        Dim oEntidad As ComponentesDeServidor.Entidad

        Try

            oDocumento = New ComponentesDeServidor.RegistroDocumental.Documento
            dSetDocumentosTitulo = New DataSet

            If Not Me.m_frmMeFormAvisosManuales.WinCheckBoxHistorico.Checked Then
                dSetDocumentosTitulo = oDocumento.DameColegiadosDeDocumento(m_frmMeFormAvisosManuales.Id_Expediente, m_frmMeFormAvisosManuales.Id_Documento)

                ' For title document type 95, the colegiados list is replaced by the organismos of
                ' the final-works certificate type for LAT, filtered in the loop below.
                If m_frmMeFormAvisosManuales.m_iIdTipoDocumentoTitulo = 95 Then

                    dSetDocumentosTitulo.Tables(0).Rows.Clear()
                    dSetDocumentosTitulo.Tables(0).AcceptChanges()
                    oEntidad = New ComponentesDeServidor.Entidad

                    dSetDocumentosTitulo = oEntidad.dSetGetOrganismosSegunTipo(ComponentesDeServidor.Constantes.TiposOrganismos.TipoCFinalObraParaLAT)

                    ' This call is the only one in the method that uses the Id_Expediente and
                    ' Id_Documento parameters; every other call reads the ids from the form.
                    iIDOrganismoResponsable = oDocumento.GetColegioAparejadoresDeCFOOrDiligenciaParaAvisos(Id_Expediente, Id_Documento)

                    'nos quedamos con el organismo responsable
                    For Each drFila In dSetDocumentosTitulo.Tables("Organismos").Rows
                        ' Rows that do not match are only marked Deleted, which keeps the For Each
                        ' loop valid, and the table's default view, which the combo binds to,
                        ' hides them.
                        If drFila.Item("id_entidad") <> iIDOrganismoResponsable Then
                            drFila.Delete()
                        End If
                    Next

                End If

                'HAY QUE CARGAR EN EL COMBO LOS PROFESIONALES PERTENECIENTES A LOS COLEGIADOS DE Dirección Facultativa
                If ComponentesDeServidor.Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra(m_frmMeFormAvisosManuales.m_iIdTipoDocumentoTitulo) Then

                    ' For final-works certificate types, professionals from the project team are
                    ' appended to the same table, whether it was loaded as colegiados or as
                    ' organismos.
                    For Each drFila In oDocumento.DameProfesionalesDeDocumento(m_frmMeFormAvisosManuales.Id_Expediente, m_frmMeFormAvisosManuales.Id_Documento).Tables("Profesionales").Rows
                        ' The values are added by position: 0 as the id, the name, four zeros, and
                        ' the professional id as the seventh value, so the table's columns must
                        ' follow this count and order.
                        dSetDocumentosTitulo.Tables(0).Rows.Add(0, drFila.Item("nombre"), 0, 0, 0, 0, drFila.Item("id_profesional"))
                    Next
                End If

            Else
                'HISTORICO
                dSetDocumentosTitulo = oDocumento.DameColegiadosHistoricoDeDocumento(m_frmMeFormAvisosManuales.Id_Expediente, m_frmMeFormAvisosManuales.Id_Documento)
            End If

            ' -1 means that nothing was selected; the current value is saved before DataSource is
            ' replaced, because rebinding resets the selection.
            intEntdiadSeleccionada = -1

            If m_frmMeFormAvisosManuales.comboEntidad.SelectedValue IsNot Nothing Then
                intEntdiadSeleccionada = CInt(m_frmMeFormAvisosManuales.comboEntidad.SelectedValue)
            End If

            ' The combo binds to the first table, shows the NOMBRE column and uses the id_entidad
            ' column as its value, so every source table needs both columns.
            m_frmMeFormAvisosManuales.comboEntidad.DataSource = dSetDocumentosTitulo.Tables(0)
            m_frmMeFormAvisosManuales.comboEntidad.DisplayMember = dSetDocumentosTitulo.Tables(0).Columns(NOMBRE).ColumnName
            m_frmMeFormAvisosManuales.comboEntidad.ValueMember = dSetDocumentosTitulo.Tables(0).Columns("id_entidad").ColumnName

            m_frmMeFormAvisosManuales.comboEntidad.SelectedValue = intEntdiadSeleccionada
            If intEntdiadSeleccionada = -1 Then
                ' The Integer row count is read as a Boolean, so any non-zero count selects the
                ' first entry; this count also includes rows marked Deleted.
                If dSetDocumentosTitulo.Tables(0).Rows.Count Then
                    Try
                        ' A failure while selecting the first entry is ignored, so the combo can
                        ' stay with no selection.
                        m_frmMeFormAvisosManuales.comboEntidad.SelectedIndex = 0
                    Catch ex As Exception
                    End Try
                End If
            Else
                ' The previously chosen entity is set again once the binding is complete.
                m_frmMeFormAvisosManuales.comboEntidad.SelectedValue = intEntdiadSeleccionada
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Fills the commissioning-entity combo from the current or historical encargantes of the
    ''' document, following the same keep-the-selection steps as the colegiados combo.
    ''' </summary>
    Private Sub CargarComboEntidadesEncargantes(ByVal Id_Expediente As Integer, ByVal Id_Documento As Integer)
        Dim dSetEntidadesEncargantes As DataSet
        Dim intEntidadEncargante As Integer

        Dim oDocumento As ComponentesDeServidor.RegistroDocumental.Documento
        Try

            oDocumento = New ComponentesDeServidor.RegistroDocumental.Documento
            dSetEntidadesEncargantes = New DataSet

            If Not Me.m_frmMeFormAvisosManuales.WinCheckBoxHistorico.Checked Then
                dSetEntidadesEncargantes = oDocumento.DameEncargantesDeDocumento(m_frmMeFormAvisosManuales.Id_Expediente, m_frmMeFormAvisosManuales.Id_Documento, True)
            Else
                dSetEntidadesEncargantes = oDocumento.DameEncargantesHistoricoDeDocumento(m_frmMeFormAvisosManuales.Id_Expediente, m_frmMeFormAvisosManuales.Id_Documento)
            End If

            intEntidadEncargante = -1

            If m_frmMeFormAvisosManuales.ComboEntidadEncargante.SelectedValue IsNot Nothing Then
                intEntidadEncargante = CInt(m_frmMeFormAvisosManuales.ComboEntidadEncargante.SelectedValue)
            End If

            m_frmMeFormAvisosManuales.ComboEntidadEncargante.DataSource = dSetEntidadesEncargantes.Tables(0)
            ' The columns are chosen by position: the third column gives the display text and the
            ' first gives the value, so the query's column order fixes which fields appear.
            m_frmMeFormAvisosManuales.ComboEntidadEncargante.DisplayMember = dSetEntidadesEncargantes.Tables(0).Columns.Item(2).ColumnName
            m_frmMeFormAvisosManuales.ComboEntidadEncargante.ValueMember = dSetEntidadesEncargantes.Tables(0).Columns.Item(0).ColumnName


            If intEntidadEncargante = -1 Then
                ' With no earlier selection and at least one row, the first entry is chosen, and
                ' any error while doing so is ignored.
                If dSetEntidadesEncargantes.Tables(0).Rows.Count Then
                    Try
                        m_frmMeFormAvisosManuales.ComboEntidadEncargante.SelectedIndex = 0
                    Catch ex As Exception
                    End Try
                End If
            Else
                m_frmMeFormAvisosManuales.ComboEntidadEncargante.SelectedValue = intEntidadEncargante
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Re-applies the title and the series-type combos in the current language, and reloads the
    ''' warnings only once the form has finished loading, as shown by m_bLoad.
    ''' </summary>
    Friend Sub ChangeLanguage()
        Try

            EstablecerPropiedadesFormulario()
            CargaCombosTiposSerie()

            If m_frmMeFormAvisosManuales.m_bLoad Then
                CargarAvisos()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#Region "Configuración de los WinForm"

    ''' <summary>
    ''' Sets the cell types, read-only columns, widths and hidden columns of the pending grid, all
    ''' inside one suspended layout and batched update.
    ''' </summary>
    Private Sub ConfiguracionGridCola()

        Try
            With m_frmMeFormAvisosManuales.GridColaAvisos


                .SuspendLayout()
                .BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate)
                .AllowResizeToFit = False 'Para evitar desajustes espontáneos

                ' View mode is set before the per-column settings, and columns 10 and 4 are then
                ' given their own editing rules.
                .ChangeDisplayMode(DisplayModes.View)

                'Ajustamos los datos a los anchos de las columnas
                .Model.ColWidths.ResizeToFit(m_frmMeFormAvisosManuales.GridColaAvisos.Model.GridCellsRange)

                'Establecemos el tipo de columna de los combos
                .SetColumnCellType(4, WinDataGrid.CellTypes.ComboBox)

                'Establecemos el tipo de columna del check box
                .SetColumnCellType(3, WinDataGrid.CellTypes.CheckBox)

                .SetColumnCellType(5, WinDataGrid.CellTypes.CheckBox)
                .SetColumnCellType(7, WinDataGrid.CellTypes.CheckBox)
                .SetColumnCellType(10, WinDataGrid.CellTypes.CheckBox)
                .SetColumnCellType(9, WinDataGrid.CellTypes.MonthCalendar)

                .EnableAddNew = False
                .EnableRemove = False

                ' Columns 4, 5, 6 and 8 are read-only and cannot receive focus; column 10 is the
                ' one check box left editable, as set below.
                .Model.ColStyles(5).ReadOnly = True
                .Model.ColStyles(5).AllowEnter = False
                .Model.ColStyles(6).ReadOnly = True

                .Model.ColStyles(4).ReadOnly = True
                .Model.ColStyles(4).AllowEnter = False

                .Model.ColStyles(6).AllowEnter = False
                .Model.ColStyles(8).ReadOnly = True
                .Model.ColStyles(8).AllowEnter = False

                'Establecer los anchos
                '-----------------------------------------
                .Model.ColWidths(6) = 180
                .Model.ColWidths(8) = 220
                .Model.ColWidths(10) = 80
                .Model.ColWidths(3) = 40

                .Model.ColStyles(10).ReadOnly = False
                .Model.ColStyles(10).AllowEnter = True

                'Columnas ocultas
                '-----------------------------------------
                .SetColHidden(1, 1, True)
                .SetColHidden(2, 2, True)
                .SetColHidden(5, 5, True)
                .SetColHidden(11, 11, True)
                .SetColHidden(9, 9, True)
                .SetColHidden(7, 7, True)
                .SetColHidden(12, 12, True)

                ' Column captions are translated after the layout is set and before the update
                ' batch ends.
                .ChangeLanguage(ResourcesPool.Manager)

                .EndUpdate(True)
                .ResumeLayout()

            End With
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Hides columns by setting their width to 0 and sizes the visible columns of the history list.
    ''' </summary>
    Private Sub ConfiguracionListViewHistorico()


        Try
            m_frmMeFormAvisosManuales.ListViewHistorico.BeginUpdate()


            'Columnas ocultas
            '----------------------------------------------------------
            m_frmMeFormAvisosManuales.ListViewHistorico.Columns.Item(0).Width = 0

            m_frmMeFormAvisosManuales.ListViewHistorico.Columns.Item(1).Width = 0

            'Anchos
            '-----------------------------------------------------------
            m_frmMeFormAvisosManuales.ListViewHistorico.Columns.Item(5).Width = 110
            m_frmMeFormAvisosManuales.ListViewHistorico.Columns.Item(6).Width = 0
            m_frmMeFormAvisosManuales.ListViewHistorico.Columns.Item(3).Width = 120

            m_frmMeFormAvisosManuales.ListViewHistorico.Columns.Item(4).Width = 0
            m_frmMeFormAvisosManuales.ListViewHistorico.Columns.Item(7).Width = 190
            m_frmMeFormAvisosManuales.ListViewHistorico.Columns.Item(8).Width = 0
            ' Column 10 holds the entity id read by ListViewHistorico_Click, so it is hidden but
            ' must not be removed.
            m_frmMeFormAvisosManuales.ListViewHistorico.Columns.Item(10).Width = 0
            m_frmMeFormAvisosManuales.ListViewHistorico.Columns.Item(2).Width = 40

            m_frmMeFormAvisosManuales.ListViewHistorico.Columns.Item(11).Width = 0
            m_frmMeFormAvisosManuales.ListViewHistorico.Columns.Item(12).Width = 0
            m_frmMeFormAvisosManuales.ListViewHistorico.Columns.Item(9).Width = 0
            m_frmMeFormAvisosManuales.ListViewHistorico.Columns.Item(13).Width = 0

            'mas anchos
            m_frmMeFormAvisosManuales.ListViewHistorico.Columns.Item(14).Width = 70

            ' Column 11 is first hidden and is widened to 120 only for users with the permission
            ' to view the warning review history; the order of these two steps matters.
            If Permisos.PermisosUsuario.TienePermisosPara(Permisos.Funcionalidades.PermisoVerHistorialRevisarAvisosSol) Then _
                m_frmMeFormAvisosManuales.ListViewHistorico.Columns.Item(11).Width = 120


            m_frmMeFormAvisosManuales.ListViewHistorico.EndUpdate()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub



    ''' <summary>
    ''' Puts the form into a read-only state: the context menu is disabled, and both the form and
    ''' the entity combo switch to view mode.
    ''' </summary>
    Private Sub ControlesModoConsultaDelegacion()

        Try
            m_frmMeFormAvisosManuales.WinContextMenu.Enabled = False
            m_frmMeFormAvisosManuales.ChangeDisplayMode(DisplayModes.View)
            m_frmMeFormAvisosManuales.comboEntidad.ChangeDisplayMode(DisplayModes.View)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Loads the template types for a language, series, channel and format into a new dataset
    ''' through CacheBDCliente, as a table named "Plantillas".
    ''' </summary>
    Private Function CargarTablaDeTipos(ByVal iId_Language As Integer, ByVal ESerieAviso As Integer, ByVal ECanalAviso As Integer, ByVal EFormatoAviso As Integer) As DataSet
        Dim dSetPlantillas As DataSet
        Dim oCache As CacheBDCliente = Nothing

        Try
            dSetPlantillas = New DataSet
            oCache = New CacheBDCliente
            ' Only the CommandText of the query built by Consultas is passed on to the cache call.
            oCache.DameTablaSelect(dSetPlantillas, "Plantillas", Consultas.dbCmdSelectTiposPlantillas(iId_Language, ESerieAviso, ECanalAviso, EFormatoAviso).CommandText)
            Return dSetPlantillas
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            If oCache IsNot Nothing Then oCache = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Builds the caption from the "TextAvisos" resource, a series tag and the document code: with
    ''' resource text T and code C, the Eco series gives "T Eco. C", Inc gives "T Inc. C", and any
    ''' other series gives "T C".
    ''' </summary>
    Private Sub EstablecerPropiedadesFormulario()

        Try
            If m_frmMeFormAvisosManuales.EnumSerieAviso = ComponentesDeServidor.Constantes.ETipoSerie.Eco Then
                m_frmMeFormAvisosManuales.EstablecerTitulo(ResourcesPool.GetString("TextAvisos") & " Eco. " & m_frmMeFormAvisosManuales.CodigoDocumento)
                m_frmMeFormAvisosManuales.Text = ResourcesPool.GetString("TextAvisos") & " Eco. " & m_frmMeFormAvisosManuales.CodigoDocumento
            ElseIf m_frmMeFormAvisosManuales.EnumSerieAviso = ComponentesDeServidor.Constantes.ETipoSerie.Inc Then
                m_frmMeFormAvisosManuales.EstablecerTitulo(ResourcesPool.GetString("TextAvisos") & " Inc. " & m_frmMeFormAvisosManuales.CodigoDocumento)
                m_frmMeFormAvisosManuales.Text = ResourcesPool.GetString("TextAvisos") & " Inc. " & m_frmMeFormAvisosManuales.CodigoDocumento
            Else
                m_frmMeFormAvisosManuales.EstablecerTitulo(ResourcesPool.GetString("TextAvisos") & " " & m_frmMeFormAvisosManuales.CodigoDocumento)
                m_frmMeFormAvisosManuales.Text = ResourcesPool.GetString("TextAvisos") & " " & m_frmMeFormAvisosManuales.CodigoDocumento
            End If

            ' FormId joins the resource text, the document code and the series value with no
            ' separators, so it differs for each document and series pair.
            m_frmMeFormAvisosManuales.FormId = ResourcesPool.GetString("TextAvisos") & m_frmMeFormAvisosManuales.CodigoDocumento & m_frmMeFormAvisosManuales.EnumSerieAviso

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub


End Class
