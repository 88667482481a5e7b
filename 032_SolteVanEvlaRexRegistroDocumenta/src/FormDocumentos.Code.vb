' Handles clicks on a document form's professionals and colegiados grids, and builds SQL text for
' loading document titles. In edit mode a click on a function cell opens a selection dialog. The
' chosen codes are written back to the visible cell as a comma-separated list, and the matching
' ids go to a companion column. Outside edit mode a click opens a detail card for the clicked
' row's entity, through the FormShow event. All handlers read shared state from m_frm,
' m_dSetDocumento, m_bNuevoModeloTrabajos and TORNERA. Most methods log unexpected exceptions and
' rethrow them as LogSavedException, so callers only ever see an already-logged error.
Imports Generic.Log.Client
Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.EvlaRex.Seguridad
Imports System.Text
Imports Syncfusion.Windows.Forms.Grid
Imports Generic.Databases
Imports Generic.DataManager.Components
Imports SolteVan.ComponentesDeServidor
Imports Generic.Resources
Imports Generic.Security
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.Interesados
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.EvlaRex.RegistroDocumental.Utilidades

Partial Public Class FormDocumentosCode

    ''' <summary>
    ''' In edit mode only a click on a non-empty column 13 reacts, and only when the new work model
    ''' or professional activation is on. Column 11 supplies the professional type id, column 5 the
    ''' name shown in the dialog title, and column 12 receives the selected ids. Outside edit mode
    ''' the click opens the entity card for the row instead.
    ''' </summary>
    Friend Sub WinDataGridProfesionales_CellClick(ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs)
        Try
            If m_frm.DisplayMode = Gui.DisplayModes.Edit Then
                If (m_bNuevoModeloTrabajos Or m_bActivarProfesionales) _
                        AndAlso e.RowIndex > 0 AndAlso e.ColIndex = 13 AndAlso _
                        m_frm.WinDataGridProfesionales(e.RowIndex, 13).Text <> "" Then

                    Dim dSet As New DataSet
                    Dim oCache As New CacheBDCliente
                    Dim iIdTipoProfesional As Integer
                    ' If column 11 is not a number, TryParse leaves iIdTipoProfesional at 0 and
                    ' the cache filter becomes "Id_Tipo_Profesional=0".
                    Integer.TryParse(m_frm.WinDataGridProfesionales(e.RowIndex, 11).Text, iIdTipoProfesional)
                    oCache.DameTabla(dSet, "Tipos_Profesionales", "Id_Tipo_Profesional=" & iIdTipoProfesional)
                    Dim sFuncionesPermitidasProf As String
                    ' Funciones_permitidas holds the list pasted into the IN clause below. If no
                    ' type row is found, the variable stays Nothing and is caught by the
                    ' IsNullOrEmpty test.
                    If dSet.Tables("Tipos_Profesionales").Rows.Count > 0 Then
                        sFuncionesPermitidasProf = dSet.Tables("Tipos_Profesionales").Rows(0)("Funciones_permitidas")
                    End If
                    ' Substituting "NULL" keeps the IN list from being empty, which would
                    ' otherwise produce "in ( )".
                    If String.IsNullOrEmpty(sFuncionesPermitidasProf) Then
                        sFuncionesPermitidasProf = "NULL"
                    End If
                    oCache.DameTablaEnIdioma(dSet, "Tipos_documentos_Funciones_colegiados", "id_Funcion", _
                                   ResourcesPool.ActualLanguage, _
                                   "Tipos_documentos_Funciones_colegiados.id_funcion in ( " & sFuncionesPermitidasProf & ")", _
                                   "Tipos_documentos_Funciones_colegiados.id_funcion")

                    Dim sTituloFuncionesProfesionales As String = "Función de " & m_frm.WinDataGridProfesionales(e.RowIndex, 5).Text

                    Dim dlg As New FormSeleccionElementos(dSet.Tables("Tipos_documentos_Funciones_colegiados"), True, sTituloFuncionesProfesionales, New String() {" "})
                    dlg.ChangeLanguage(ResourcesPool.Manager)
                    dlg.ColumnasVisibles = New String() {"Nombre", "Codigo"}
                    ' Under the new model the dialog is shorter. Otherwise it is taller, uses a
                    ' smaller font and has ModoCheckExclusivo set.
                    If m_bNuevoModeloTrabajos Then
                        dlg.FormWidth = 680
                        dlg.FormHeight = 360
                    Else
                        dlg.FormWidth = 680
                        dlg.FormHeight = 670
                        dlg.GridElementos.Font = New Font("Tahoma", 8)
                        dlg.ModoCheckExclusivo = True
                    End If

                    ' Preselects the dialog rows whose codes already appear in the clicked cell,
                    ' using the row indexes returned by DameFuncionesActivasDeAgente.
                    dlg.ItemsSeleccionados = DameFuncionesActivasDeAgente(dSet.Tables("Tipos_documentos_Funciones_colegiados"), m_frm.WinDataGridProfesionales(e.RowIndex, e.ColIndex).Text)
                    dlg.RequerirAlmenosUnElementoSeleccionado = True


                    If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
                        Dim cCode As String = ""
                        Dim sidFuncion As String = ""

                        ' Each selected row appends "code, " and "id,". For codes PRO and DIR with
                        ' ids 30 and 31 this gives "PRO, DIR, " and "30,31,".
                        For Each oRow As DataRow In dlg.dTableSeleccion.Rows

                            cCode &= oRow("codigo") & ", "

                            sidFuncion &= oRow("tipos_documentos_funciones_colegiados.id_funcion") & ","

                        Next

                        ' Trim drops the trailing space and Substring drops the final comma. So
                        ' "PRO, DIR, " becomes "PRO, DIR" and "30,31," becomes "30,31". Nothing is
                        ' written when nothing was selected.
                        If cCode <> "" Then
                            cCode = cCode.Trim
                            cCode = cCode.Substring(0, cCode.Length - 1)
                            sidFuncion = sidFuncion.Substring(0, sidFuncion.Length - 1)

                            ' Column 13 is made writable before the cell is set. The text is
                            ' stored with four leading spaces, and the id list goes to column 12.
                            m_frm.WinDataGridProfesionales.Binder.InternalColumns(13).StyleInfo.ReadOnly = False
                            m_frm.WinDataGridProfesionales(e.RowIndex, e.ColIndex).Text = Space(4) + cCode
                            m_frm.WinDataGridProfesionales(e.RowIndex, e.ColIndex).CellValue = Space(4) + cCode
                            m_frm.WinDataGridProfesionales(e.RowIndex, 12).Text = sidFuncion

                            m_frm.WinDataGridProfesionales.CurrentCell.ConfirmChanges()

                        End If
                    End If

                    ' Whether or not the dialog was accepted, the current cell is moved to row 0,
                    ' column 2 and the grid is repainted.
                    m_frm.WinDataGridProfesionales.CurrentCell.MoveTo(0, 2)

                    m_frm.WinDataGridProfesionales.Refresh()

                End If
            Else
                ' Grid row 1 is the first data row, so grid row n reads row n-1 of the
                ' "profesionales" table.
                If e.RowIndex > 0 Then
                    Dim idProfesional As Integer = m_dSetDocumento.Tables("profesionales").Rows(e.RowIndex - 1)("id_profesional")
                    Dim TipoOrganismo As Integer
                    ' An empty TipoOrganismo becomes -1, which MostrarEncargate opens as a person
                    ' card.
                    If m_dSetDocumento.Tables("profesionales").Rows(e.RowIndex - 1)("TipoOrganismo").ToString = "" Then
                        TipoOrganismo = -1
                    Else
                        TipoOrganismo = m_dSetDocumento.Tables("profesionales").Rows(e.RowIndex - 1)("TipoOrganismo")
                    End If

                    MostrarEncargate(idProfesional, TipoOrganismo)

                End If

            End If


        Catch eLogSaved As LogSavedException

            Throw eLogSaved
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Column 6 shows the function codes and column 15 holds their ids; columns 2 and 1 give the
    ''' name and number used in the dialog caption. Editing is allowed only under the old model or
    ''' when the document title id is 219; otherwise a localized message is shown.
    ''' </summary>
    Friend Sub WinDataGridColegiadosDocumento_CellClick(ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs)
        Try

            If m_frm.DisplayMode = Gui.DisplayModes.Edit Then
                If e.RowIndex > 0 AndAlso e.ColIndex = 6 AndAlso m_frm.dataGridColegiadosDocumento(e.RowIndex, 6).Text <> "" Then
                    If Not m_bNuevoModeloTrabajos Or m_frm.IdTituloDocumento = 219 Then

                        Dim cache As New CacheBDCliente
                        Dim dSet As DataSet
                        Dim dRow As DataRow

                        ' The offered functions depend on the selected work group type, municipal
                        ' procedure type and documentation phase.
                        Dim Funciones As DataTable = Utilidades.ObtenerFunciones(m_bNuevoModeloTrabajos, _
                                                                            CType(m_frm.comboTipoGrupoObra.SelectedValue, tiposGrupostematicos), _
                                                                             CType(m_frm.comboTipoTramiteMunicipal.SelectedValue, tiposAutorizacionMunicipal), _
                                                                             m_frm.ComboFaseDocumentacion.SelectedValue)

                        Dim dtSeleccionadas As DataTable = Utilidades.MostrarSeleccionFunciones(m_bNuevoModeloTrabajos, _
                                           Funciones, _
                                           m_frm.DataGridColegiadosDocumento(e.RowIndex, 15).Text, _
                                           TiposColegiados.Colegiado, _
                                           m_frm.DataGridColegiadosDocumento(e.RowIndex, 2).Text & "  Col. " & m_frm.DataGridColegiadosDocumento(e.RowIndex, 1).Text, _
                                           "Id_Funcion")


                        ' When MostrarSeleccionFunciones returns Nothing, the cell and column 15
                        ' are left untouched.
                        If Not dtSeleccionadas Is Nothing Then

                            Dim cCode As String = ""
                            Dim sidFuncion As String = ""
                            For Each dRow In dtSeleccionadas.Rows

                                ' The new model writes the row's own code. The old model writes
                                ' its equivalent code under the new functions.
                                If m_bNuevoModeloTrabajos Then
                                    cCode &= dRow("codigo") & ", "
                                Else
                                    cCode &= dRow("equivalencia_nuevas_funciones_codigo") & ", "
                                End If
                                sidFuncion &= dRow("tipos_documentos_funciones_colegiados.id_funcion") & ","


                            Next

                            ' An empty selection defaults to PRO with id 30. "    PRO, " trims to
                            ' "PRO," and then "PRO", and "30," becomes "30". The cell then shows "
                            ' PRO".
                            If cCode = "" Then
                                cCode = Space(4) & "PRO" & ", "
                                sidFuncion = CInt(30) & ","
                            End If

                            If cCode <> "" Then
                                cCode = cCode.Trim
                                cCode = cCode.Substring(0, cCode.Length - 1)
                                sidFuncion = sidFuncion.Substring(0, sidFuncion.Length - 1)
                                m_frm.DataGridColegiadosDocumento.Binder.InternalColumns(5).StyleInfo.ReadOnly = False
                                m_frm.DataGridColegiadosDocumento(e.RowIndex, e.ColIndex).Text = Space(4) + cCode
                                m_frm.DataGridColegiadosDocumento(e.RowIndex, e.ColIndex).CellValue = Space(4) + cCode
                                m_frm.DataGridColegiadosDocumento(e.RowIndex, 15).Text = sidFuncion
                                m_frm.DataGridColegiadosDocumento.CurrentCell.ConfirmChanges()

                            End If

                        End If

                        m_frm.DataGridColegiadosDocumento.CurrentCell.MoveTo(0, 1)

                        m_frm.DataGridColegiadosDocumento.Refresh()


                    Else
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextEditarcolegiadosFunciones"))
                    End If
                End If

                If e.RowIndex > 0 AndAlso e.ColIndex = 5 AndAlso m_frm.DataGridColegiadosDocumento(e.RowIndex, 6).Text <> "" Then
                    If Not m_bNuevoModeloTrabajos Or m_frm.IdTituloDocumento = 219 Then

                    Else
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextEditarcolegiadosFunciones"))
                    End If
                End If

            Else

                ' Outside edit mode the click opens the architect card for the id_colegiado_actual
                ' of "Colegiados" row e.RowIndex - 1.
                If e.RowIndex > 0 Then
                    Dim idColegiado As Integer = m_dSetDocumento.Tables("Colegiados").Rows(e.RowIndex - 1)("id_colegiado_actual")
                    MostrarColegiado(idColegiado)
                End If

            End If

        Catch eLogSaved As LogSavedException

            Throw eLogSaved
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Returns the indexes of rows in dTableFunciones whose codigo matches sFunciones. An empty
    ''' table gives an empty list.
    ''' </summary>
    Private Function DameFuncionesActivasDeAgente(ByVal dTableFunciones As DataTable, ByVal sFunciones As String) As ArrayList
        Dim iFila As Integer
        Dim aFunciones As ArrayList

        Try
            aFunciones = New ArrayList

            For iFila = 0 To dTableFunciones.Rows.Count - 1
                ' The old model compares the whole trimmed cell text with each trimmed codigo, so
                ' a cell can match at most the rows carrying that one exact code.
                If m_bNuevoModeloTrabajos = False Then

                    If sFunciones.Trim = dTableFunciones.Rows(iFila)("codigo").trim Then
                        aFunciones.Add(iFila)
                    End If

                Else
                    ' The new model accepts any codigo found inside the cell text. For "    PRO,
                    ' DIR", the rows whose codigo is PRO or DIR are both selected.
                    If sFunciones.IndexOf(dTableFunciones.Rows(iFila)("codigo")) >= 0 Then
                        aFunciones.Add(iFila)
                    End If
                End If
            Next

            Return aFunciones

        Catch ex As LogSavedException

            Throw ex
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException
        Finally
            ' The return value is already evaluated when Finally runs, so clearing the local does
            ' not affect what the caller receives.
            aFunciones = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds the architect card for the given id and hands it to whoever handles FormShow, which
    ''' decides how it is displayed.
    ''' </summary>
    Private Sub MostrarColegiado(ByVal iIdColegiado As Integer)

        Try

            Dim dlg As New FormFichaArquitecto(iIdColegiado)

            RaiseEvent FormShow(dlg, True)

        Catch eLogSaved As LogSavedException

            Throw eLogSaved
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException
        End Try

    End Sub


    ''' <summary>
    ''' Chooses the card by organism type: -1 opens a person, and 5 to 8 open specific cards. When
    ''' TORNERA is set, those types and any other value open the generic organism card.
    ''' </summary>
    Private Sub MostrarEncargate(ByVal iIdEntidad As Integer, ByVal iIdTipoOrganismo As Integer)

        Try
            Select Case iIdTipoOrganismo

                Case -1
                    ' Only the person card and the generic organism card also receive the file
                    ' number from textBoxExpediente.
                    Dim dlg As New FormFichaPersona(iIdEntidad, m_frm.textBoxExpediente.Text)
                    RaiseEvent FormShow(dlg, True)

                Case 5 ' autonomico
                    If Not TORNERA Then
                        Dim dlg As New FormFichaColegio(iIdEntidad)
                        RaiseEvent FormShow(dlg, True)
                    Else
                        Dim dlg As New FormFichaOrganismo(iIdEntidad, m_frm.textBoxExpediente.Text)
                        RaiseEvent FormShow(dlg, True)
                    End If

                Case 6 ' provincial
                    If Not TORNERA Then
                        Dim dlg As New FormFichaDelegacion(iIdEntidad)
                        RaiseEvent FormShow(dlg, True)
                    Else
                        Dim dlg As New FormFichaOrganismo(iIdEntidad, m_frm.textBoxExpediente.Text)
                        RaiseEvent FormShow(dlg, True)
                    End If
                Case 7 ' banco 
                    If Not TORNERA Then
                        Dim dlg As New FormFichaBanco(iIdEntidad)
                        RaiseEvent FormShow(dlg, True)
                    Else
                        Dim dlg As New FormFichaOrganismo(iIdEntidad, m_frm.textBoxExpediente.Text)
                        RaiseEvent FormShow(dlg, True)
                    End If

                Case 8 ' oficina bancaria
                    If Not TORNERA Then
                        Dim dlg As New FormFichaOficinaBanco(iIdEntidad)
                        RaiseEvent FormShow(dlg, True)
                    Else
                        Dim dlg As New FormFichaOrganismo(iIdEntidad, m_frm.textBoxExpediente.Text)
                        RaiseEvent FormShow(dlg, True)
                    End If

                Case Else ' Para otro tipo
                    Dim dlg As New FormFichaOrganismo(iIdEntidad, m_frm.textBoxExpediente.Text)
                    RaiseEvent FormShow(dlg, True)
            End Select

        Catch eLogSaved As LogSavedException

            Throw eLogSaved
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException
        End Try


    End Sub


    ''' <summary>
    ''' Returns SELECT text joining each document title to its row for language iIdioma, ordered by
    ''' nombre. The language id is concatenated into the text as an integer.
    ''' </summary>
    Public Function dbCmdSelectTitulosDocumento(ByVal iIdioma As Integer, ByVal bsoloVigentes As Boolean) As String
        Dim sCommand As StringBuilder
        Try

            sCommand = New StringBuilder
            sCommand.Append("Select * ")

            sCommand.Append("FROM  tipos_documentos_titulos ")
            sCommand.Append("INNER JOIN tipos_documentos_titulos_Idiomas ")
            sCommand.Append("On tipos_documentos_titulos.Id_tipo_documento_titulo ")
            sCommand.Append(" = tipos_documentos_titulos_Idiomas.Id_tipo_documento_titulo ")
            sCommand.Append(" WHERE id_Idioma = " & iIdioma & " ")

            ' Date literals are produced by the DBCache database's QueryLiteral, so their format
            ' follows that database. The comparisons are strict: a title is kept only if
            ' Fecha_Inicial is before now and Fecha_Final is either NULL or after now.
            If bsoloVigentes Then
                sCommand.Append(" And( Fecha_Inicial < " & _
                                Database.Item("DBCache").QueryLiteral.FromDateTime(Now) & " )")
                sCommand.Append(" And( Fecha_Final Is NULL ")
                sCommand.Append(" Or Fecha_Final > " & _
                                Database.Item("DBCache").QueryLiteral.FromDateTime(Now) & " )")

            End If

            sCommand.Append(" ORDER BY nombre")

            Return sCommand.ToString

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            sCommand = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same query as dbCmdSelectTitulosDocumento, but validity is checked against dtFechaEntrada
    ''' instead of the current time, and a flag can override the date check.
    ''' </summary>
    Public Function dbCmdSelectTitulosDocumentoVigentesSegunFecha(ByVal iIdioma As Integer, ByVal dtFechaEntrada As Date) As String
        Dim sCommand As StringBuilder
        Try

            sCommand = New StringBuilder
            sCommand.Append("Select * ")

            sCommand.Append("FROM  tipos_documentos_titulos ")
            sCommand.Append("INNER JOIN tipos_documentos_titulos_Idiomas ")
            sCommand.Append("On tipos_documentos_titulos.Id_tipo_documento_titulo ")
            sCommand.Append(" = tipos_documentos_titulos_Idiomas.Id_tipo_documento_titulo ")
            sCommand.Append(" WHERE id_Idioma = " & iIdioma & " ")

            ' The parentheses nest as "And ( ((Fecha_Inicial < d) And (Fecha_Final Is NULL Or
            ' Fecha_Final > d)) Or flag = 1)". A title therefore passes either when it is valid on
            ' the given date or when its flag is 1.
            sCommand.Append(" And ( ")

            sCommand.Append("(( Fecha_Inicial < " & _
                                Database.Item("DBCache").QueryLiteral.FromDateTime(dtFechaEntrada) & " )")
            sCommand.Append(" And( Fecha_Final Is NULL ")
            sCommand.Append(" Or Fecha_Final > " & _
                            Database.Item("DBCache").QueryLiteral.FromDateTime(dtFechaEntrada) & " ))")

            ' TORNERA selects which always-active flag overrides the dates: Siempre_Activo_Estudio
            ' when set, Siempre_Activo_Gestion otherwise.
            If TORNERA Then
                sCommand.Append(" Or Siempre_Activo_Estudio = 1) ")
            Else
                sCommand.Append(" Or Siempre_Activo_Gestion = 1) ")
            End If
            sCommand.Append(" ORDER BY nombre")

            Return sCommand.ToString

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            sCommand = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Assigns localized tooltip text, run through FormateoToolTip, to the change-type checkboxes
    ''' and radio buttons. The complementary-title label gets fixed Spanish text instead of a
    ''' resource.
    ''' </summary>
    Private Sub ConfigurarToolTip()
        Try
            m_frm.ToolTipDoc.SetToolTip(m_frm.CheckBoxCambiosEdif, FormateoToolTip(ResourcesPool.GetString("TextToolTipCambiosAfectanEdificacion")))
            m_frm.ToolTipDoc.SetToolTip(m_frm.CheckBoxCambiosNonEdif, FormateoToolTip(ResourcesPool.GetString("TextToolTipCambiosNoAfectanEdificacion")))
            m_frm.ToolTipDoc.SetToolTip(m_frm.CheckBoxModificacions, FormateoToolTip(ResourcesPool.GetString("TextToolTipModificacionesDocumentacionVisada")))
            m_frm.ToolTipDoc.SetToolTip(m_frm.CheckBoxNuevoDocumento, FormateoToolTip(ResourcesPool.GetString("TextToolTipNovoDocumento")))
            m_frm.ToolTipDoc.SetToolTip(m_frm.CheckBoxAdicional, FormateoToolTip(ResourcesPool.GetString("TextToolTipDocumentacionAdicional")))
            m_frm.ToolTipDoc.SetToolTip(m_frm.rbtModificacionesNoSustanciales, FormateoToolTip(ResourcesPool.GetString("TextToolTipCambiosNoSubstanciales")))
            m_frm.ToolTipDoc.SetToolTip(m_frm.rbtModificacionesSustanciales, FormateoToolTip(ResourcesPool.GetString("TextToolTipCambiosSubstanciales")))

            m_frm.ToolTipDoc.SetToolTip(m_frm.WinLabelTituloComplementario, "Título complementario")

            ' The AutoPopDelay of 30000 ms keeps each tooltip visible for 30 seconds. Any
            ' exception during setup is swallowed, so it never reaches the caller.
            m_frm.ToolTipDoc.AutoPopDelay = 30000
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Turns the shared tooltip back on and restores the same 30-second display time set by
    ''' ConfigurarToolTip, again swallowing any exception.
    ''' </summary>
    Friend Sub ReactivarToolTip()
        Try
            m_frm.ToolTipDoc.Active = True
            m_frm.ToolTipDoc.AutoPopDelay = 30000
        Catch ex As Exception

        End Try
    End Sub
End Class
