' Menu, grid and navigation handlers for the economic-data document form. They read and write
' member state shared with the rest of the partial class, such as document ids, datasets and the
' confirmation flag, and reach the controls through m_oForm. Navigation copies the neighbouring
' document's ids into that state and then calls Refrescar. Confirmation records the document state
' on the server and sets m_bInfoConfirmada, which ConceptosEconomicosGenerar checks before
' generating. Related forms are opened by raising FormShow. Some methods show errors to the user;
' others log unexpected exceptions remotely and rethrow them as LogSavedException, so that
' exception means the error is already logged.
Imports Generic
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes
Imports Gui.Forms
Imports Gui.FormsC
Imports Generic.Databases
Imports Generic.DataManager
Imports Gui
Imports Syncfusion.Windows.Forms.Grid

Partial Public Class FormDatosEconomicosCode

#Region "Declaraciones"


    ''' <summary>
    ''' Resource key for the first question asked by ConceptosEconomicosInfoConfirmar; the text
    ''' itself comes from ResourcesPool.GetString.
    ''' </summary>
    Private Const m_MESSAGE_CONFIRMAR_INFORMACION_ECONOMICA As String = "TextMessageConfirmarInformacionEcomicaPreguntar"
    ''' <summary>
    ''' Resource key for the second question, asked only when the final fees text box holds zero.
    ''' </summary>
    Private Const m_MESSAGE_CONFIRMAR_INFORMACION_ECONOMICA_BASE_CERO As String = "TextMessageConfirmarInformacionEconomicaBaseCeroPreguntar"

#End Region ' Declaraciones

#Region "Métodos Privados"
#Region "Grid  Minutas Info "

    ''' <summary>
    ''' Runs before grid rows are removed and moves the current cell one row down, to column 6.
    ''' </summary>
    Friend Sub GridMinutasInfo_RowsDeleting(sender As Object, e As GridRowRangeEventArgs)
        Try
            ' 20091120 - Moviendo la fila actualiza el grid
            m_oForm.gridMinutasInfo.CurrentCell.MoveTo(m_oForm.gridMinutasInfo.CurrentCell.RowIndex + 1, 6)
        Catch oExcept As LogSavedException
            Throw oExcept
        Catch oExcept As Exception
            LogClient.SaveErrorInRemoteLogFile(oExcept)
            Throw (New LogSavedException)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' After rows are removed, the fee totals are checked again so they match the rows that remain.
    ''' </summary>
    Friend Sub GridMinutasInfo_RowsDeleted(sender As Object, e As GridRowRangeEventArgs)
        Try
            CompruebaSumaImportesMinutas()
        Catch oExcept As LogSavedException
            Throw oExcept
        Catch oExcept As Exception
            LogClient.SaveErrorInRemoteLogFile(oExcept)
            Throw (New LogSavedException)
        Finally
        End Try
    End Sub
#End Region ' Grid  Minutas Info 

#Region "Thread para la actualización de la infomración de conceptos económicos"
    ''' <summary>
    ''' Generation runs only after the economic information has been confirmed, because
    ''' m_bInfoConfirmada is set only by ConceptosEconomicosInfoConfirmar. Errors are shown here,
    ''' not rethrown.
    ''' </summary>
    Friend Sub ConceptosEconomicosGenerar()
        Try
            If m_bInfoConfirmada Then
                Generar()
            End If
        Catch oExcept As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oExcept.Message)
        Catch oExcept As Exception
            LogClient.SaveErrorInRemoteLogFile(oExcept)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
        End Try
    End Sub
#End Region '   Thread para la actualización de la infomración de conceptos económicos

#End Region ' Métodos Privados 
#Region "Métodos Friend"


#Region "Menus"


    ''' <summary>
    ''' Menu entry point for Refrescar; errors are shown to the user instead of being passed on.
    ''' </summary>
    Friend Sub MenuRefrescar(sender As Object, e As EventArgs)
        Try
            Refrescar()
        Catch oExcept As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oExcept.Message)
        Catch oExcept As Exception
            LogClient.SaveErrorInRemoteLogFile(oExcept)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Loads the next document in the same file and makes it the current one, then reloads the form
    ''' through Refrescar. If no row comes back, nothing changes.
    ''' </summary>
    Friend Sub MenuSiguiente(sender As Object, e As EventArgs)
        Try
            ' buscar el siguiente 
            Dim oDocumento As New Documento
            Dim dt As DataTable
            dt = oDocumento.CompruebaDocumentoSiguienteDatos(m_oForm.IdExpediente, m_oForm.IdDocumento)
            ' This runs before the row count is checked, so the test below sees whatever rows this
            ' call leaves in the table.
            Utilidades.CompruebaSiMostrarDocumentosAnulados(dt)
            If dt.Rows.Count > 0 Then
                m_iIdDocumento = CInt(dt.Rows(0)("id_documento"))
                m_iIdEnvioCompleto = dt.Rows(0)("enviocompleto")
                m_iIdTipoTrabajoDocumento = dt.Rows(0)("id_tipo_trabajo")
                ' A null title id is stored as the string "-1", which CStr(-1) gives.
                If Not dt.Rows(0)("id_tipo_documento_titulo") Is DBNull.Value Then
                    m_iIdTituloDocumento = dt.Rows(0)("id_tipo_documento_titulo")
                Else
                    m_iIdTituloDocumento = CStr(-1)
                End If
                ' The format column is read as Integer and then cast to the TiposFormatos enum.
                m_iIdTipoFormato = CType(CInt(dt.Rows(0)("id_tratamiento_Formato")), TiposFormatos)
                ' Keeps only the code before the first comma and appends a comma and
                ' m_oForm.IdDocumento. For example, if IdDocumento is 15, "ABC,12" becomes
                ' "ABC,15" and "ABC" becomes "ABC,15". The form id and caption below are built
                ' from the result.
                m_oForm.DocumentoCodigo = If(m_oForm.DocumentoCodigo.IndexOf(",") >= 0, m_oForm.DocumentoCodigo.Substring(0, m_oForm.DocumentoCodigo.IndexOf(",")), m_oForm.DocumentoCodigo) + "," + m_oForm.IdDocumento.ToString()
                m_oForm.FormId = "DocEco. " + m_oForm.DocumentoCodigo
                m_oForm.Text = ResourcesPool.GetString("TextDocConceptosEconomicos") + " " + (m_oForm.DocumentoCodigo)
                Refrescar()
            Else
            End If
        Catch oExcept As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oExcept.Message)
        Catch oExcept As Exception
            LogClient.SaveErrorInRemoteLogFile(oExcept)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Same as MenuSiguiente, but it fetches the previous document of the file.
    ''' </summary>
    Friend Sub MenuAnterior(sender As Object, e As EventArgs)
        Try

            ' buscar el Anterior 
            Dim oDocumento As New Documento
            Dim dt As DataTable
            dt = oDocumento.CompruebaDocumentoAnteriorDatos(m_oForm.IdExpediente, m_oForm.IdDocumento)
            Utilidades.CompruebaSiMostrarDocumentosAnulados(dt)
            If dt.Rows.Count > 0 Then
                m_iIdDocumento = CInt(dt.Rows(0)("id_documento"))
                m_iIdEnvioCompleto = dt.Rows(0)("enviocompleto")
                m_iIdTipoTrabajoDocumento = dt.Rows(0)("id_tipo_trabajo")
                If Not dt.Rows(0)("id_tipo_documento_titulo") Is DBNull.Value Then
                    m_iIdTituloDocumento = dt.Rows(0)("id_tipo_documento_titulo")
                Else
                    m_iIdTituloDocumento = CStr(-1)
                End If
                m_iIdTipoFormato = CType(CInt(dt.Rows(0)("id_tratamiento_Formato")), TiposFormatos)
                m_oForm.DocumentoCodigo = If(m_oForm.DocumentoCodigo.IndexOf(",") >= 0, m_oForm.DocumentoCodigo.Substring(0, m_oForm.DocumentoCodigo.IndexOf(",")), m_oForm.DocumentoCodigo) + "," + m_oForm.IdDocumento.ToString()
                m_oForm.FormId = "DocEco. " + m_oForm.DocumentoCodigo
                m_oForm.Text = ResourcesPool.GetString("TextDocConceptosEconomicos") + " " + (m_oForm.DocumentoCodigo)
                Refrescar()
            End If
        Catch oExcept As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oExcept.Message)
        Catch oExcept As Exception
            LogClient.SaveErrorInRemoteLogFile(oExcept)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Asks the server for a preview of the computed economic concepts without confirming them. The
    ''' dataset is kept in m_dSetConceptosCalculados, and both the concepts grid and the fees grid
    ''' are filled from the same table.
    ''' </summary>
    Friend Sub ConceptosEconomicosPrevisualizar(sender As Object, e As EventArgs)
        Dim hMgr As ConceptosEconomicos
        Try
            hMgr = New ConceptosEconomicos
            m_dSetConceptosCalculados = hMgr.dSetPrevisualizaConceptosEconomicosDocumento(m_iIdExpediente, m_iIdDocumento)
            MostrarConceptos(m_dSetConceptosCalculados.Tables("Conceptos_Economicos_Documento"))
            MostrarMinutas(m_dSetConceptosCalculados.Tables("Conceptos_Economicos_Documento"))
        Catch oExcept As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oExcept.Message)
        Catch oExcept As Exception
            LogClient.SaveErrorInRemoteLogFile(oExcept)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            hMgr = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Shares the percentages equally among the members only while the information group is in Edit
    ''' mode; Refresh repaints the grid with the new values.
    ''' </summary>
    Friend Sub PorcentajesColegiadosEquitativos(sender As Object, e As EventArgs)
        Try
            If m_oForm.GroupInformacion.DisplayMode = Gui.DisplayModes.Edit Then
                RedistribucionEquitativaColegiadosPorcentajes()
                m_oForm.GridColegiadosInfo.Refresh()
            End If
        Catch oExcept As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oExcept.Message)
        Catch oExcept As Exception
            LogClient.SaveErrorInRemoteLogFile(oExcept)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Same as PorcentajesColegiadosEquitativos, applied to the clients grid.
    ''' </summary>
    Friend Sub PorcentajesEncargantesEquitativos(sender As Object, e As EventArgs)
        Try
            If m_oForm.GroupInformacion.DisplayMode = Gui.DisplayModes.Edit Then
                RedistribucionEquitativaEncargantesPorcentajes()
                m_oForm.gridEncargantesInfo.Refresh()
            End If
        Catch oExcept As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oExcept.Message)
        Catch oExcept As Exception
            LogClient.SaveErrorInRemoteLogFile(oExcept)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Confirmation needs a Yes to the first question. If the final fees are zero it also needs a
    ''' Yes to a second question, and it needs a non-zero economic delegation. Only then is the
    ''' state DatosEconomicosIntroducidos recorded.
    ''' </summary>
    Friend Sub ConceptosEconomicosInfoConfirmar(sender As Object, e As EventArgs)
        Dim bConfirmar As Boolean
        Dim oDocumento As New Documento
        Try
            If WinMsgForm.ShowQuestion(ResourcesPool.GetString(m_MESSAGE_CONFIRMAR_INFORMACION_ECONOMICA), MessageBoxButtons.YesNo) = DialogResult.Yes Then
                bConfirmar = True
                m_oForm.Refresh()
                ' For example, with final fees of 0 and a No to this second question, bConfirmar
                ' stays False. The delegation check below still runs and may still show its
                ' message.
                If m_oForm.textBoxHonorariosFinales.DecimalNumber = 0 Then
                    bConfirmar = False
                    Dim btn As DialogResult
                    btn = WinMsgForm.ShowQuestion(ResourcesPool.GetString(m_MESSAGE_CONFIRMAR_INFORMACION_ECONOMICA_BASE_CERO), MessageBoxButtons.YesNo)
                    If btn = DialogResult.Yes Then
                        bConfirmar = True
                    End If
                    m_oForm.Refresh()
                End If

                ' Reads row 0 of the info table, so that table must hold at least one row. A
                ' delegation of 0 cancels confirmation even after both questions were answered
                ' Yes.
                If Not m_dSetConceptosInfo Is Nothing Then
                    If m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Documento").Rows(0)("Id_Delegacion_Economica") = 0 Then
                        WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextMessageControlDelegacionEconomicaParaVisado"))
                        bConfirmar = False
                        m_oForm.Refresh()
                    End If
                End If
                If bConfirmar Then
                    oDocumento = New Documento
                    ' The state is stored for the connected user. After that, the confirmation
                    ' marks are shown, the generation flag is set and the controls are put in
                    ' query mode.
                    oDocumento.InsertarEstadoDocumento(m_iIdDocumento, m_iIdExpediente, EstadosDocumento.DatosEconomicosIntroducidos, New String() {EstadoDeUsuario.UsuarioConectado})
                    m_oForm.pictureConfirmacion.Visible = True
                    m_oForm.labelConfirmacion.Visible = True
                    m_bInfoConfirmada = True
                    ControlesModoConsulta()
                End If
            End If
        Catch oExcept As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oExcept.Message)
        Catch oExcept As Exception
            LogClient.SaveErrorInRemoteLogFile(oExcept)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Opens the manual notices form for the economic series addressed to the clients. FormShow
    ''' carries the form to whoever handles the event.
    ''' </summary>
    Friend Sub MenuAvisosEncargante(sender As Object, e As EventArgs)
        Try
            Dim oForm As New Avisos.FormAvisosManuales(m_oForm.DocumentoCodigo, m_iIdExpediente, m_iIdDocumento, ETipoSerie.Economico, EReceptoresAvisosManuales.Encargantes, m_oForm.TipoFormato, m_oForm.IdTituloDocumento, m_oForm.DelegacionTramite)
            RaiseEvent FormShow(oForm, True)
        Catch oExcept As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oExcept.Message)
        Catch oExcept As Exception
            LogClient.SaveErrorInRemoteLogFile(oExcept)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Same as MenuAvisosEncargante, but the notices go to the members.
    ''' </summary>
    Friend Sub MenuAvisosColegiado(sender As Object, e As EventArgs)
        Try
            Dim oForm As New Avisos.FormAvisosManuales(m_oForm.DocumentoCodigo, m_iIdExpediente, m_iIdDocumento, ETipoSerie.Economico, EReceptoresAvisosManuales.Colegiados, m_oForm.TipoFormato, m_oForm.IdTituloDocumento, m_oForm.DelegacionTramite)
            RaiseEvent FormShow(oForm, True)
        Catch oExcept As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oExcept.Message)
        Catch oExcept As Exception
            LogClient.SaveErrorInRemoteLogFile(oExcept)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Opens the technical data form for the current document, showing a wait cursor meanwhile.
    ''' Finally restores the cursor even when the call fails.
    ''' </summary>
    Friend Sub MuestraDatosTecnicos()

        Try
            m_oForm.Cursor = Cursors.WaitCursor
            ' Refresh repaints the form so the wait cursor shows before the call that follows.
            m_oForm.Refresh()
            Dim oForm As WinForm
            Dim sCodigoDocumento As String = m_oForm.DocumentoCodigo
            ' Removes the suffix after the comma, so "ABC,15" becomes "ABC". Because the test is >
            ' 0, a comma at the very start is left in place.
            If m_oForm.DocumentoCodigo.IndexOf(",") > 0 Then
                sCodigoDocumento = m_oForm.DocumentoCodigo.Substring(0, m_oForm.DocumentoCodigo.IndexOf(","))
            End If
            oForm = Utilidades.IrADatosTecnicos(m_oForm.FechaEntradaDocumento, m_iIdExpediente, m_iIdDocumento, sCodigoDocumento, _
                                                        m_oForm.IdTipoTrabajo, m_oForm.TipoFormato, m_oForm.EnvioCompleto, _
                                                        m_oForm.IdTituloDocumento, m_oForm.DelegacionTramite, 0)
            ' IrADatosTecnicos may return Nothing; in that case no form is raised.
            If Not oForm Is Nothing Then
                RaiseEvent FormShow(oForm, True)
            End If
        Catch oExcept As Generic.Log.LogSavedException
            Throw oExcept
        Catch oExcept As Exception
            LogClient.SaveErrorInRemoteLogFile(oExcept)
            Throw (New LogSavedException)
        Finally
            m_oForm.Cursor = Cursors.Default
        End Try
    End Sub

#End Region ' Menus
#End Region ' Métodos Friend

#Region "Métodos públicos "


    ''' <summary>
    ''' Reports an invalid number, then selects the whole text and gives the box focus so the user
    ''' can type over the value.
    ''' </summary>
    Friend Sub TextIsNotNumberException(TextboxObject As WinTextBox, sMessage As String)
        Try
            WinMsgForm.ShowError(sMessage)
            TextboxObject.SelectionStart = 0
            TextboxObject.SelectionLength = Len(TextboxObject.Text)
            TextboxObject.Focus()

        Catch oExcept As Generic.Log.LogSavedException
            Throw oExcept
        Catch oExcept As Exception
            LogClient.SaveErrorInRemoteLogFile(oExcept)
            Throw (New LogSavedException)
        Finally
        End Try
    End Sub

#End Region



    ''' <summary>
    ''' When the current cell is in column 9, finds the IRPF type whose Porcentaje equals the cell's
    ''' text and copies its IRPF value into column 10 of the same row.
    ''' </summary>
    Friend Sub GridColegiadosInfo_CurrentCellChanged()
        Try
            Dim oCell As GridCurrentCell
            oCell = m_oForm.GridColegiadosInfo.CurrentCell
            With m_oForm.GridColegiadosInfo

                If oCell.ColIndex = 9 Then
                    Dim dr As DataRow()
                    ' The cell text is compared as a quoted string inside the Select filter, and
                    ' only the first match is used.
                    dr = m_dSetTipos.Tables(TIPOS_IRPF).Select("Porcentaje ='" & oCell.Renderer.ControlText & "'")
                    ' With no match, column 10 keeps its previous value.
                    If dr.Length > 0 Then
                        .Item(oCell.RowIndex, 10).Text = dr(0)(IRPF)
                    End If
                End If
            End With
        Catch oExcept As Generic.Log.LogSavedException
            Throw oExcept
        Catch oExcept As Exception
            LogClient.SaveErrorInRemoteLogFile(oExcept)
            Throw (New LogSavedException)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Fills a new fee row: column 11 gets the file id, column 12 the document id, column 10 the
    ''' value 5, and column 5 is cleared.
    ''' </summary>
    Friend Sub GridMinutasInfo_RowInserting(sender As Object, e As GridRowEventArgs)
        Try
            With m_oForm.gridMinutasInfo
                .Item(e.RowIndex, 11).Text = m_iIdExpediente.ToString()
                .Item(e.RowIndex, 12).Text = m_iIdDocumento.ToString()
                .Item(e.RowIndex, 10).Text = 5  ' Propias 
                .Item(e.RowIndex, 5).Text = "" ' 20091229
            End With
            ' The delete-line link is shown only when TORNERA is set, the binder already
            ' has records and work opens in modal windows.
            If ComponentesDeServidor.Constantes.TORNERA Then
                If m_oForm.gridMinutasInfo.Binder.RecordCount > 0 Then
                    If ValoresTrabajoUsuario.TrabajosEnVentanaModal Then
                        m_oForm.WinLinkLabelEliminarLinea.Visible = True
                    End If
                End If
            End If
        Catch oExcept As Generic.Log.LogSavedException
            Throw oExcept
        Catch oExcept As Exception
            LogClient.SaveErrorInRemoteLogFile(oExcept)
            Throw (New LogSavedException)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' For digital documents, opens the endorsement form only when MostrarPantallaVisado allows it
    ''' for this file, document and title; otherwise nothing is shown.
    ''' </summary>
    Friend Sub MenuVisar()
        Dim oFormC As FormVisado
        Dim oFormEstructuraDocumental As FormEstructuraDocumental
        Dim oDocumento As Documento
        Try
            If m_oForm.TipoFormato = TiposFormatos.Digital Then
                oDocumento = New Documento

                If Utilidades.MostrarPantallaVisado(m_iIdExpediente, m_iIdDocumento, m_oForm.IdTituloDocumento) Then
                    ' ir a visado

                    oFormC = New FormVisado(m_iIdExpediente, m_iIdDocumento, m_oForm.DocumentoCodigo, True, m_oForm.TipoFormato, m_oForm.IdTituloDocumento, m_oForm.DelegacionTramite)
                    RaiseEvent FormShow(oFormC, True)
                Else

                End If
            ElseIf m_oForm.TipoFormato = TiposFormatos.Digital Then
                If Not m_bAprobadoTecnico Then
                    oFormEstructuraDocumental = New FormEstructuraDocumental(m_iIdExpediente)
                    RaiseEvent FormShow(oFormEstructuraDocumental, True)
                Else
                    oFormC = New FormVisado(m_iIdExpediente, m_iIdDocumento, m_oForm.DocumentoCodigo, True, m_oForm.TipoFormato, m_oForm.IdTituloDocumento, m_oForm.DelegacionTramite)
                    RaiseEvent FormShow(oFormC, True)
                End If
            End If
        Catch oExcept As Generic.Log.LogSavedException
            Throw oExcept
        Catch oExcept As Exception
            LogClient.SaveErrorInRemoteLogFile(oExcept)
            Throw (New LogSavedException)
        Finally
            ' The local Documento reference is cleared whether or not an error occurred.
            oDocumento = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Opens the file form for the current file id.
    ''' </summary>
    Friend Sub MenuIrAExpediente()
        Try
            Dim oForm As New FormExpediente(m_iIdExpediente)
            RaiseEvent FormShow(oForm, True)
        Catch oExcept As Generic.Log.LogSavedException
            Throw oExcept
        Catch oExcept As Exception
            LogClient.SaveErrorInRemoteLogFile(oExcept)
            Throw (New LogSavedException)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Opens the documents form placed on the current file and document.
    ''' </summary>
    Friend Sub MenuIrADocumento()
        Try
            Dim oForm As New FormDocumentos(m_iIdExpediente, m_iIdDocumento)
            RaiseEvent FormShow(oForm, True)
        Catch oExcept As Generic.Log.LogSavedException
            Throw oExcept
        Catch oExcept As Exception
            LogClient.SaveErrorInRemoteLogFile(oExcept)
            Throw (New LogSavedException)
        Finally
        End Try
    End Sub

End Class
