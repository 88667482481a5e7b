' Handles the wizard result, messages, confirmation, refresh, navigation and surface-grid events
' for the building technical-data form. Two grids are edited: GridSuperficies holds the flat list
' of surfaces, and GridSuperficiesPlanta holds the per-floor view, whose changes go through
' m_oSuperficiesTransformacion. m_bVistaPlantasActiva decides which grid the shared actions touch,
' and most grid edits end by recomputing totals through SumaMuestraSuperficiesTotales. Every
' method uses the same error shape: a LogSavedException is rethrown as is, and any other exception
' is logged remotely and replaced by a new LogSavedException, so callers only ever see that one
' type.
#Region " Options "

Option Strict Off
Option Explicit On

#End Region

#Region " Imports "


Imports SolteVan.ComponentesDeServidor.Entidades
Imports Generic.Security.Implementations
Imports Generic.Resources
Imports Generic.TimeRelated
Imports Generic.DataManager.Client
Imports Gui
Imports Gui.Forms
Imports Generic.Log
Imports Generic.Log.Client
Imports Syncfusion.Windows.Forms.Grid
Imports System.Windows.Forms
Imports SolteVan.ComponentesDeServidor
Imports Microsoft.VisualBasic
Imports SolteVan.ComponentesDeServidor.Estructuras
Imports System.Collections
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Entidades.Baremacion
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.Entidades.Estructuras
Imports Generic.UtilityForms.UtilDataGrid

Imports SolteVan.ComponentesDeServidor.Avisos

#End Region

Partial Public Class FormDatosTecnicosEdificacionCode

#Region " Properties "

#End Region

    ''' <summary>
    ''' Runs when the baremacion wizard returns its choice. The two datasets and the type code are
    ''' taken from fixed hashtable keys and stored in fields first, and then the same hashtable is
    ''' passed to the calculation. A missing key yields Nothing from the Hashtable, and
    ''' CInt(Nothing) gives 0 for the type.
    ''' </summary>
    Private Overloads Sub m_oFormWizardBaremacion_UserChoice(ByVal hChoice As System.Collections.Hashtable) _
        Handles m_oFormWizardBaremacion.UserChoice

        Try
            Me.m_dSetDatosTecnicos = CType(hChoice("DATOSTECNICOS"), DataSet)
            Me.m_dSetTipos = CType(hChoice("DATOSTECNICOSTIPOS"), DataSet)

            Me.m_iTipoBaremacion = CInt(hChoice("TIPO_BAREMACION"))

            Me.CalcularDatosTecnicosEdificacion(hChoice)

            Me.MostrarCalculo()
        Catch ex As LogSavedException
            ' Only the LogSavedException path undoes pending changes in the dataset just taken
            ' from the wizard. A plain exception is logged and converted without rejecting
            ' anything.
            Me.m_dSetDatosTecnicos.RejectChanges()
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#Region " Variables "

#End Region

#Region " Constants "

#End Region

    ''' <summary>
    ''' The two checks are independent, so both messages can appear one after the other. The first
    ''' appears only when there is neither a baremacion nor documents.
    ''' </summary>
    Private Sub Mensajes()
        Try
            If Me.m_bHayBaremacion = False And _
            Me.m_bHayDocumentos = False Then
                WinMsgForm.ShowMsg(ResourcesPool.GetString(Me.m_MESSAGE_BAREMACION_INFO_INCOMPLETA))
            End If

            If Me.m_bHayCambioMc Then
                ' The full-submission wording is used only in TORNERA builds with
                ' EnvioCompleto = 1. And does not short-circuit, so EnvioCompleto is read in every
                ' case.
                If ComponentesDeServidor.Constantes.TORNERA And m_oFrm.EnvioCompleto = 1 Then
                    WinMsgForm.ShowMsg(ResourcesPool.GetString(Me.m_MESSAGE_BAREMACION_CAMBIO_MC_ENVIO_COMPLETO))
                Else

                    WinMsgForm.ShowMsg(ResourcesPool.GetString(Me.m_MESSAGE_BAREMACION_CAMBIO_MC))
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Reads the first column of the first row of Baremacion_Confirmacion. A value of 0 means not
    ''' confirmed, and any other value means confirmed. With no rows, neither the display nor
    ''' m_bBaremacionConfirmada is touched, so the previous state is kept.
    ''' </summary>
    Private Sub ComprobarConfirmacionBaremacion()
        Try
            If Me.m_dSetDatosTecnicos.Tables("Baremacion_Confirmacion").Rows.Count > 0 Then
                If Me.m_dSetDatosTecnicos.Tables("Baremacion_Confirmacion").Rows(0).Item(0) = 0 Then
                    Me.MostrarConfirmacionBaremacion(False)
                    Me.m_bBaremacionConfirmada = False
                Else
                    Me.MostrarConfirmacionBaremacion(True)
                    Me.m_bBaremacionConfirmada = True
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Shows the warning about a missing prior basic project before asking the question. Only a Yes
    ''' answer stores the confirmed state, updates the display and flag, and switches to read-only
    ''' mode. No leaves everything unchanged.
    ''' </summary>
    Friend Sub ConfirmarBaremacion()
        Dim iRes As Integer

        Try

            AvisarNoHayBasicoPrevioEnProyectoEjecucion()

            iRes = WinMsgForm.ShowQuestion(ResourcesPool.GetString(Me.m_MESSAGE_CONFIRMAR_BAREMACION), MessageBoxButtons.YesNo)
            If iRes = DialogResult.Yes Then

                Me.InsertarEstadoBaremacionConfirmada()
                Me.MostrarConfirmacionBaremacion(True)
                Me.m_bBaremacionConfirmada = True
                Me.ModoConsultaBaremacion()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the data and rebuilds the screen in this order: fetch, check, fill the controls,
    ''' then the confirmation state, then the document data, read mode and calculation detail.
    ''' m_blanzarEventos is False for the whole reload and is set back to True only after every step
    ''' has succeeded.
    ''' </summary>
    Friend Sub RefrescarBaremacion()
        Try
            Me.m_blanzarEventos = False

            Me.DameDatosTecnicosEdificacion()

            Me.ComprobarDatosTecnicos()
            Me.RellenarControles()

            Me.ComprobarConfirmacionBaremacion()

            Me.RellenarDatosTecnicosDocumento()
            Me.ModoConsultaBaremacion()
            Me.MostrarDetalleCalculo()

            'gestión de permisos
            Me.HabilitacionForm()

            ' The delegation check runs after HabilitacionForm so it can restrict further. It is
            ' skipped in TORNERA builds.
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                If Not Permisos.PermisosUsuario.TienePermisosEdicionDelegacion(m_oFrm.DelegacionTramite) Then
                    Me.ControlesModoConsultaDelegacion()
                End If
            End If


            Me.m_blanzarEventos = True
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' The form is not shown here. It is handed to whoever handles FormShow, together with the flag
    ''' True.
    ''' </summary>
    Friend Sub MenuIrAExpediente()
        Dim oForm As Form
        Try
            oForm = New FormExpediente(Me.m_iIdExpediente)
            RaiseEvent FormShow(oForm, True)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as MenuIrAExpediente, but it opens the document form for the current expediente
    ''' and document ids.
    ''' </summary>
    Friend Sub MenuIrADocumento()
        Dim oForm As Form
        Try
            oForm = New FormDocumentos(Me.m_iIdExpediente, Me.m_iIdDocumento)
            RaiseEvent FormShow(oForm, True)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    ''' <summary>
    ''' Removes the selected rows from whichever grid is active. EnableRemove is turned on only
    ''' around the delete and refresh, and turned off again afterwards.
    ''' </summary>
    Friend Sub buttonBorrar_Click()
        Try
            If m_bVistaPlantasActiva = False Then
                Me.m_oFrm.GridSuperficies.EnableRemove = True
                Me.m_oFrm.GridSuperficies.DeleteSelectedRows()
                Me.m_oFrm.GridSuperficies.Refresh()
                Me.m_oFrm.GridSuperficies.EnableRemove = False
            Else
                Me.m_oFrm.GridSuperficiesPlanta.EnableRemove = True
                Me.m_oFrm.GridSuperficiesPlanta.DeleteSelectedRows()
                Me.m_oFrm.GridSuperficiesPlanta.Refresh()
                Me.m_oFrm.GridSuperficiesPlanta.EnableRemove = False
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    ''' <summary>
    ''' Closes the form before disposing it, and drops the dataset and transformation references in
    ''' between. After this m_oFrm is Nothing, so any later call that uses it fails until the field
    ''' is assigned again.
    ''' </summary>
    Friend Sub buttonCancelarSuperficies_click()
        Try
            Me.m_oFrm.Close()
            Me.m_dSetTipos = Nothing
            Me.m_dSetSuperficies = Nothing
            Me.m_oSuperficiesTransformacion = Nothing
            Me.m_oFrm.Dispose()
            Me.m_oFrm = Nothing
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    ''' <summary>
    ''' The transformation runs only when m_bHaySuperficiesSinUsoCtCu is False once
    ''' ComprobarSuperficiesImportadas has run. Otherwise the user only gets a message and nothing
    ''' changes.
    ''' </summary>
    Friend Sub MenuTransformar()
        Try
            'debo comprobar que todas las superficies estan revisadas
            Me.ComprobarSuperficiesImportadas()

            If Me.m_bHaySuperficiesSinUsoCtCu = False Then
                Me.Transformar()
                Me.ControlesSuperficiesSegunVista()

                'gestión de permisos
                Me.HabilitacionForm()
                ' The delegation restriction is reapplied after HabilitacionForm, the same way
                ' RefrescarBaremacion does it, and it is skipped in TORNERA builds.
                If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                    If Not Permisos.PermisosUsuario.TienePermisosEdicionDelegacion(m_oFrm.DelegacionTramite) Then
                        Me.ControlesModoConsultaDelegacion()
                    End If
                End If
            Else
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageHaySuperficiesAntiguas"))
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    ''' <summary>
    ''' Lets the user choose which Cu usage columns appear in the per-floor grid. It acts only when
    ''' that view is active and a transformation object exists.
    ''' </summary>
    Friend Sub MenuAnadirColumnasCu()
        Dim oForm As FormSeleccionElementos

        Try
            If Me.m_bVistaPlantasActiva And
                Me.m_oSuperficiesTransformacion IsNot Nothing Then

                ' The dialog gets a Copy of the coefficient list, so edits made inside the dialog
                ' do not reach the transformation's own list unless the selection is applied.
                oForm = New FormSeleccionElementos(Me.m_oSuperficiesTransformacion.DameListaCoeficientesCu.Copy, True, ResourcesPool.GetString("TextSeleccionarUsosCu"), {"Activo"})

                oForm.ColumnasOcultas = {ID_TIPO_COEFICIENTE_USO, ID_COEFICIENTE_USO, ORDEN}
                oForm.ItemsSeleccionados = Me.m_oSuperficiesTransformacion.DameIndexItemsCuActivos
                oForm.FormWidth = 640
                oForm.FormHeight = 500

                oForm.ChangeLanguage(ResourcesPool.Manager)

                ' The selection is applied only on OK with at least one row selected. The grid is
                ' then reconfigured, the Cu values are refilled and the totals are recomputed, in
                ' that order. An empty selection only shows a message.
                If oForm.ShowDialog() = DialogResult.OK Then
                    If oForm.dTableSeleccion.Rows.Count > 0 Then
                        Me.m_oSuperficiesTransformacion.GestionaSeleccionUsosCu(oForm.dTableSeleccion)
                        oForm.Dispose()
                        Me.ConfiguracionGridSuperficiesPlanta()
                        Me.RellenarVectorValoresCuColumnasVistaTransformada()
                        Me.SumaMuestraSuperficiesTotales()
                    Else
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDebeHaberUnUsoCt"))
                    End If
                End If
                oForm.Dispose()
            End If

            ' The per-floor grid is reconfigured whenever that view is active, even if the dialog
            ' was cancelled or was never shown.
            If Me.m_bVistaPlantasActiva Then
                Me.ConfiguracionGridSuperficiesPlanta()
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' In the per-floor view, the selected rows are physically deleted, and only when the binder
    ''' has records. In the flat view, rows are not removed: their surfaces get a deletion date
    ''' instead. Totals are recomputed in both cases.
    ''' </summary>
    Friend Sub MenuEliminarLineasSuperficies()
        Dim iRange As GridRangeInfoList
        Dim i As Integer

        Try

            If Me.m_bVistaPlantasActiva Then
                If (Me.m_oFrm.GridSuperficiesPlanta.Binder.RecordCount > 0) Then
                    Me.m_oFrm.GridSuperficiesPlanta.EnableRemove = True
                    Me.m_oFrm.GridSuperficiesPlanta.DeleteSelectedRows()
                    Me.m_oFrm.GridSuperficiesPlanta.Refresh()
                    Me.m_oFrm.GridSuperficiesPlanta.EnableRemove = False
                End If
            Else

                With Me.m_oFrm.GridSuperficies
                    .BeginUpdate()
                    ' The selected row ranges are read before the selection is cleared. Each range
                    ' that IsRows is marked by its bounds, so a range with Top 3 and Bottom 5
                    ' calls MarcaSuperficiesComoEliminadas(3, 5). BeginUpdate and EndUpdate(True)
                    ' wrap the loop so the grid repaints once.
                    iRange = .Selections.GetSelectedRows(True, False)
                    Me.m_oFrm.GridSuperficies.Selections.Clear()

                    For i = 0 To iRange.Count - 1
                        If iRange(i).IsRows Then
                            Me.MarcaSuperficiesComoEliminadas(iRange(i).Top, iRange(i).Bottom)
                        End If
                    Next

                    .EndUpdate(True)

                End With
            End If

            Me.SumaMuestraSuperficiesTotales()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Soft-deletes surfaces by stamping CAMPO_FECHA_ELIMINACION with the current time on the
    ''' matching dataset rows, which stay in the table. The ids come from column 1 of the given grid
    ''' rows, and rows with an empty id are skipped.
    ''' </summary>
    Friend Sub MarcaSuperficiesComoEliminadas(ByVal iFilaInicial As Integer, ByVal iFilaFinal As Integer)
        Dim i As Integer
        Dim sCriteria As String
        Dim rows() As DataRow

        Try
            For i = iFilaInicial To iFilaFinal
                If m_oFrm.GridSuperficies(i, 1).Text <> String.Empty Then
                    ' Ids are inserted unquoted, so they must be numeric for Select to parse the
                    ' filter.
                    sCriteria &= "id_superficie=" & m_oFrm.GridSuperficies(i, 1).Text & " or "
                End If
            Next
            ' The closing term ends the trailing " or ". For example, ids 12 and 15 give
            ' "id_superficie=12 or id_superficie=15 or id_superficie=0". With no ids, the filter
            ' is just id_superficie=0.
            sCriteria &= "id_superficie=0"

            If sCriteria <> String.Empty Then
                rows = Me.m_dSetSuperficies.Tables(TABLA_SUPERFICIES).Select(sCriteria)

                For i = 0 To rows.GetLength(0) - 1
                    rows(i).Item(CAMPO_FECHA_ELIMINACION) = Now
                Next
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Reacts while a cell is being edited by passing the trimmed editor text to CambiarValorCt for
    ''' column 7 or to CambiarValorCu for column 9. That text is the uncommitted editor content, not
    ''' the stored cell value.
    ''' </summary>
    Friend Sub Gridsuperficies_CurrentCellChanged()
        Dim oGridCurrentCell As GridCurrentCell

        Try

            oGridCurrentCell = Me.m_oFrm.GridSuperficies.CurrentCell

            If oGridCurrentCell.ColIndex = 7 Then
                CambiarValorCt(oGridCurrentCell.RowIndex, oGridCurrentCell.Renderer.ControlText.Trim)
            End If

            If oGridCurrentCell.ColIndex = 9 Then
                CambiarValorCu(oGridCurrentCell.RowIndex, oGridCurrentCell.Renderer.ControlText.Trim)
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Friend Sub GridSuperficies_CurrentCellControlLostFocus(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs)
        Dim oGridCurrentCell As GridCurrentCell

        Try
            ' The row is stored in m_iFilaActiva, and the pending edit is committed before the
            ' column check, so later reads see the new value.
            oGridCurrentCell = m_oFrm.GridSuperficies.CurrentCell
            m_iFilaActiva = oGridCurrentCell.RowIndex

            oGridCurrentCell.ConfirmChanges()

            'esta comprobacion permite que se recupere la formula
            'de una celda vacia mediante copy/paste
            If (oGridCurrentCell.ColIndex = 11 _
                Or oGridCurrentCell.ColIndex = CT12 _
                Or oGridCurrentCell.ColIndex = 7 _
                Or oGridCurrentCell.ColIndex = 9) _
                And Me.ComprobarFilaGridSuperficiesIntroducida(oGridCurrentCell.RowIndex) Then

                Me.SumaMuestraSuperficiesTotales()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    Friend Sub GridSuperficiesPlanta_CurrentCellControlLostFocus(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs)
        Dim oGridCurrentCell As GridCurrentCell

        Try
            oGridCurrentCell = m_oFrm.GridSuperficiesPlanta.CurrentCell

            ' The pending edit is committed first, as in the flat grid handler.
            oGridCurrentCell.ConfirmChanges()

            'esta comprobacion permite que se recupere la formula
            'de una celda vacia mediante copy/paste
            If oGridCurrentCell.ColIndex >= 5 _
                And Me.ComprobarFilaGridSuperficiesPlantaIntroducida(oGridCurrentCell.RowIndex) Then

                Me.SumaMuestraSuperficiesTotales()
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Friend Sub GridSuperficies_RowsDeleted(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowRangeEventArgs)
        Try

            ' After any row deletion in the flat grid, the totals are recomputed.
            Me.SumaMuestraSuperficiesTotales()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Friend Sub GridSuperficiesPlanta_RowsDeleted(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowRangeEventArgs)
        Try

            ' Per-floor deletions are confirmed into the transformation's final table instead of
            ' recomputing totals. This requires m_oSuperficiesTransformacion to be set, and a
            ' Nothing value ends up as a LogSavedException.
            Me.m_oSuperficiesTransformacion.ConfirmarCambiosTablaFinal()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' When the CT name in column 5 changes, its value is looked up in the types table and written
    ''' into column 6. Any cell change marks the per-floor view as unsaved.
    ''' </summary>
    Friend Sub GridsuperficiesPlanta_CurrentCellChanged()
        Dim oGridCurrentCell As GridCurrentCell
        Dim dRowTipoCt() As DataRow
        Dim sValorCt As String


        Try
            oGridCurrentCell = m_oFrm.GridSuperficiesPlanta.CurrentCell

            If oGridCurrentCell.ColIndex = 5 Then

                ' Single quotes in the name are doubled so the DataTable filter literal stays
                ' valid. For example, d'x becomes 'd''x'. Only the first match is used, and with
                ' no match column 6 keeps its old value.
                dRowTipoCt = Me.m_dSetTipos.Tables(TIPOS_CT).Select("Nombre ='" & oGridCurrentCell.Renderer.ControlText.Trim.Replace("'", "''") & "'")
                If dRowTipoCt.GetLength(0) > 0 Then
                    sValorCt = dRowTipoCt(0).Item("Valor")

                    m_oFrm.GridSuperficiesPlanta.Item(oGridCurrentCell.RowIndex, 6).Text = sValorCt

                End If
            End If

            If Not m_oSuperficiesTransformacion Is Nothing Then
                m_oSuperficiesTransformacion.bVistaPlantasGuardada = False
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Fills in a new flat-grid row. Column 1 gets the next DBCentral sequence for the surfaces
    ''' table, but only when it is empty. Columns 2 and 3 are always overwritten with the current
    ''' expediente and document ids, and column 11 defaults to "1".
    ''' </summary>
    Friend Sub GridSuperficies_RowInserting(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs)
        Dim oTablesManagerServer As Generic.DataManager.Server.TablesManagerServer
        Try
            oTablesManagerServer = New Generic.DataManager.Server.TablesManagerServer
            With m_oFrm.GridSuperficies

                If .Item(e.RowIndex, 1).Text = String.Empty Then
                    .Item(e.RowIndex, 1).Text = oTablesManagerServer.GetNextSequence("DBCentral", Me.TABLA_SUPERFICIES)
                End If
                .Item(e.RowIndex, 2).Text = Me.m_iIdExpediente
                .Item(e.RowIndex, 3).Text = Me.m_iIdDocumento

                If .Item(e.RowIndex, 11).Text = "" Then
                    .Item(e.RowIndex, 11).Text = "1"
                End If
                'Rellenar con los valores de la superficie anterior
                If e.RowIndex > 1 Then
                    If .Item(e.RowIndex, 7).CellValue Is DBNull.Value Then
                        .Item(e.RowIndex, 7).CellValue = .Item(e.RowIndex - 1, 7).CellValue
                        .Item(e.RowIndex, 8).CellValue = .Item(e.RowIndex - 1, 8).CellValue
                    End If
                    If .Item(e.RowIndex, 6).Text = String.Empty Then
                        .Item(e.RowIndex, 6).CellValue = .Item(e.RowIndex - 1, 6).CellValue
                    End If

                End If
            End With


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oTablesManagerServer = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Per-floor counterpart of the flat-grid handler. Column 7 defaults to "1", and from row 2 on
    ''' columns 5 and 6 are copied together when column 5 is DBNull, and column 4 is copied when
    ''' empty.
    ''' </summary>
    Friend Sub GridSuperficiesPlanta_RowInserting(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs)
        Try
            With m_oFrm.GridSuperficiesPlanta

                If .Item(e.RowIndex, 7).Text = String.Empty Then
                    .Item(e.RowIndex, 7).Text = "1"
                End If

                If e.RowIndex > 1 Then
                    If .Item(e.RowIndex, 5).CellValue Is DBNull.Value Then
                        .Item(e.RowIndex, 5).CellValue = .Item(e.RowIndex - 1, 5).CellValue
                        .Item(e.RowIndex, 6).CellValue = .Item(e.RowIndex - 1, 6).CellValue
                    End If

                    If .Item(e.RowIndex, 4).Text = String.Empty Then
                        .Item(e.RowIndex, 4).CellValue = .Item(e.RowIndex - 1, 4).CellValue
                    End If
                ElseIf e.RowIndex = 1 Then

                    ' The first row has no row above to copy from, so an empty column 4 gets the
                    ' Byte value 1.
                    If .Item(e.RowIndex, 4).Text = String.Empty Then
                        .Item(e.RowIndex, 4).CellValue = CByte(1)
                    End If

                End If
            End With

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally

        End Try
    End Sub

End Class
