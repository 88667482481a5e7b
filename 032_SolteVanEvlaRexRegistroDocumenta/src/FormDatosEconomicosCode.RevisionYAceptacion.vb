' Handles the administrative review, acceptance and printing actions of the economic data form,
' plus the checks that validate its grids. Most actions first check a precondition, either the
' server-side withdrawal check or a flag in the document info row. They then call the Documento,
' Navision or ConceptosEconomicos server components and set a menu icon to match the result. State
' lives in shared fields: the m_dSetConceptosInfo tables, the document and file ids, and the
' m_bError* flags that the check methods set. Every method rethrows LogSavedException unchanged
' and logs any other exception remotely before throwing a new LogSavedException, so each error is
' logged only once up the call chain.
#Region " Imports "

Imports System.IO
Imports System.Configuration
Imports Syncfusion.Drawing
Imports Syncfusion.Windows.Forms
Imports Syncfusion.Windows.Forms.Grid
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.ServiceComponents
Imports Generic.Resources
Imports Gui.Forms
Imports Generic.Security
Imports Generic.Forms
Imports Generic.UtilityForms
Imports Generic.UtilityForms.OutlookControl
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.EvlaRex.Avisos

#End Region

Partial Class FormDatosEconomicosCode

#Region "Declaraciones"

#Region "Enums"

#End Region

#Region " Campos "


#End Region

#Region " Eventos "

#End Region

#Region " Propiedades "

    'Acceso a los conceptos economicos del documento    

#End Region

#End Region

#Region " Menu Edición / Resena Datos Colegiados "

    ''' <summary>
    ''' Handles a click on the colegiados grid. It maps the grid row to a table row by subtracting
    ''' one. With a header count of 0, a click on grid row 3 reads DataTable row 2. Clicks on header
    ''' rows and on an empty or missing table are ignored.
    ''' </summary>
    Friend Sub dataGridColegiados_CellClick(sender As Object, e As GridCellClickEventArgs)
        Try

            ' When the TORNERA constant is off and the grid is read-only, a click anywhere on a
            ' data row opens that colegiado's card through MostrarColegiado.
            If Not (SolteVan.ComponentesDeServidor.Constantes.TORNERA) Then
                If Not m_oForm.GridColegiadosInfo.EnableEdit Then

                    Dim idcolegiado As Integer

                    If Not m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Colegiados") Is Nothing AndAlso m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Colegiados").Rows.Count > 0 AndAlso CType(e, GridCellClickEventArgs).RowIndex > sender.Model.Rows.HeaderCount Then
                        idcolegiado = CType(m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Colegiados").Rows(CType(e, GridCellClickEventArgs).RowIndex - 1)("id_colegiado"), Integer)
                        MostrarColegiado(idcolegiado)
                    End If

                End If
            End If

            ' This second block runs whatever the TORNERA setting. In edit mode, only a click in
            ' column 12 opens the review editor, and the id read here is not passed to it.
            If Not m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Colegiados") Is Nothing AndAlso m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Colegiados").Rows.Count > 0 AndAlso CType(e, GridCellClickEventArgs).RowIndex > sender.Model.Rows.HeaderCount Then

                Dim idcolegiado As Integer

                idcolegiado = CType(m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Colegiados").Rows(CType(e, GridCellClickEventArgs).RowIndex - 1)("id_colegiado"), Integer)

                If m_oForm.GridColegiadosInfo.EnableEdit Then

                    If CType(e, GridCellClickEventArgs).ColIndex = 12 Then
                        MenuEditarResena()
                    End If

                End If

            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

#End Region

#Region " Menu Información / Confirmar Revisión Administrativa "

    ''' <summary>
    ''' Confirms the administrative review. It does nothing unless the document info row exists and
    ''' its Documento_Rev_Adm_confirmada flag is still false.
    ''' </summary>
    Friend Sub ConfirmarRevAdm()
        Try


            If CBool(m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Documento") IsNot Nothing AndAlso m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Documento").Rows.Count > 0 AndAlso Not m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Documento").Rows(0)("Documento_Rev_Adm_confirmada")) Then
                Dim oDocumento As New Documento
                Dim iResultadoComprobacion As Integer
                ' The server check returns 1 when the review can be confirmed. The values 0, -1
                ' and -2 each show a different message below, and any other value shows nothing.
                iResultadoComprobacion = oDocumento.ComprobarAprobadoAdministrativo(m_iIdExpediente, m_iIdDocumento)

                If iResultadoComprobacion = 1 Then
                    ' A visible review icon means the review is already confirmed on screen, so
                    ' the question is not asked again.
                    If Not CBool(m_oForm.WinMenuRevisionAdm.PictureVisible) Then

                        If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextConfirmarRevisionAdministrativa"), MessageBoxButtons.OKCancel) = DialogResult.OK Then

                            'Comprobamos que el colegiado no tenga observaciones
                            Dim index As SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto
                            Dim row As DataRow
                            Dim rowAvisos As DataRow
                            Dim ds As DataSet
                            Dim sMensaje As String
                            index = New SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto
                            If Not (m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Colegiados") Is Nothing) Then

                                ' Each active warning of each colegiado is shown in its own
                                ' message box, so two colegiados with two warnings each give four
                                ' boxes. The warnings are informational only and never stop the
                                ' confirmation below.
                                For Each row In m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Colegiados").Rows
                                    ds = New DataSet
                                    ds = index.GetAvisosColegiado(CInt(row("id_colegiado")))

                                    If Not ds Is Nothing Then
                                        If ds.Tables(0).Rows.Count > 0 Then
                                            For Each rowAvisos In ds.Tables(0).Rows
                                                sMensaje = "Col. " & row("id_colegiado") & ResourcesPool.GetString("TextColObservacionesActivas") & vbNewLine & "- " & rowAvisos("Descripcion")
                                                Gui.Forms.WinMsgForm.ShowMsg(sMensaje)
                                            Next
                                        End If
                                    End If
                                Next
                            End If

                            ' Records the AprobadoAdministrativo state under the connected user.
                            ' The icon is set only after this call returns, so a failure leaves
                            ' the icon off.
                            oDocumento.InsertarEstadoDocumento(m_iIdDocumento,
                                                                m_iIdExpediente,
                                                                SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.AprobadoAdministrativo,
                                                                New Object() {EstadoDeUsuario.UsuarioConectado})

                            m_oForm.WinMenuRevisionAdm.PictureVisible = True


                        End If
                    End If
                Else
                    If iResultadoComprobacion = 0 Then
                        Gui.Forms.WinMsgForm.ShowError(CType(ResourcesPool.GetString("TextConfirmarRevisionAdministrativaRequiereDatosTecnicosEconomicos"), String))
                    ElseIf iResultadoComprobacion = -1 Then
                        Gui.Forms.WinMsgForm.ShowError(CType(ResourcesPool.GetString("TextConfirmarRevisionAdministrativaRequiereDocumentacionDeRenunciaOtrosTecnicos"), String))
                    ElseIf iResultadoComprobacion = -2 Then
                        Gui.Forms.WinMsgForm.ShowMsg(CType(ResourcesPool.GetString("TextMessageFaltaFuncionesCese"), String))
                    End If
                End If
            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "MENU Información"

#Region "Menu Información / Imprimir Aceptación"

    ''' <summary>
    ''' Shows or prints the acceptance information. With bImpresora false it opens it in an XML
    ''' viewer form, and with true it prints it through an HTML editor control. Nothing happens when
    ''' the withdrawal check fails or m_dTableConceptos is Nothing.
    ''' </summary>
    Friend Sub ImprimirAcepta(ByVal bImpresora As Boolean)
        Dim dtableDoc As DataTable
        Dim oDocumento As Documento
        Try
            'Modificacion: Mantis ID=7748
            If ComprobarEsPosibleRetirada(m_iIdExpediente, m_iIdDocumento, m_oForm.DocumentoCodigo) Then
                m_oForm.Cursor = Cursors.WaitCursor

                ' DameXmlStringInfoAcepta takes a table of id pairs. Here it gets one row holding
                ' this file and document.
                dtableDoc = New DataTable("Documentos")
                dtableDoc.Columns.Add("Id_Expediente")
                dtableDoc.Columns.Add("Id_Documento")

                dtableDoc.Rows.Add(m_iIdExpediente, m_iIdDocumento)

                If Not m_dTableConceptos Is Nothing Then

                    oDocumento = New Documento
                    Dim oTextImp As New UCHtmlEditor

                    If Not bImpresora Then
                        Dim oForm As New FormInformacionAntiguaXml(oDocumento.DameXmlStringInfoAcepta(dtableDoc), True)
                        oForm.Height = 850
                        oForm.ChangeLanguage(ResourcesPool.Manager)
                        oForm.Text = ResourcesPool.GetString("TextImprimirAcepta")
                        oForm.Show()
                    Else
                        oTextImp.Show()
                        ' The XML string carries the markup escaped. Turning &lt; and &gt;
                        ' back into angle brackets gives the editor HTML it can print.
                        oTextImp.DocumentHTML = oDocumento.DameXmlStringInfoAcepta(dtableDoc).Replace("&lt;", "<").Replace("&gt;", ">")
                        oTextImp.PrintDocument()
                    End If
                End If

            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' The Finally block restores the cursor even when the guard failed or an exception was
            ' raised, and the wait cursor is set only after the guard passes.
            oDocumento = Nothing
            dtableDoc = Nothing
            m_oForm.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Writes the PDF bytes into the temporary folder named by the CarpetaTemporales app setting,
    ''' under the application start folder. It then prints one copy or opens the file, depending on
    ''' bImpresora.
    ''' </summary>
    Private Sub CrearPdfTemporalEImprimir(ByVal sPdf As String, ByVal oBytesPdf As Byte(), ByVal bImpresora As Boolean)
        Try
            'Leemos del App.config la Ruta de la carpeta Temporales
            Dim sCarpetaTemporales As String
            sCarpetaTemporales = Path.Combine(Application.StartupPath, ConfigurationSettings.AppSettings.Get("CarpetaTemporales"))

            Dim sRuta As String
            sRuta = Path.Combine(sCarpetaTemporales, sPdf)

            'Si existe el documento PDF, eliminado
            If File.Exists(sRuta) Then
                ' An existing file with the same name is deleted first, so the bytes passed in
                ' always replace an older PDF.
                File.Delete(sRuta)
            End If

            'Si no eciste el documento PDF, lo creamos
            If Not File.Exists(sRuta) Then
                'Si no existe la carpeta Temporales en la raiz de la aplicación (bin\Debug) la creamos
                If Not Directory.Exists(sCarpetaTemporales) Then
                    Directory.CreateDirectory(sCarpetaTemporales)
                End If

                'Creamos el Pdf a partir de los bytes recibidos
                IOUtils.CreateFile(oBytesPdf, sRuta)
            End If

            If bImpresora Then
                'Se trata de una impresión
                ImprimirPdf(sRuta, 1)
            Else
                'Abrimos el Pdf creado
                IOUtils.StartFile(sRuta)
            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Prints a PDF by running pdfp.exe from the application folder. A missing file is skipped
    ''' without an error.
    ''' </summary>
    Private Sub ImprimirPdf(ByVal sRutaPdf As String, ByVal iCopias As Integer)
        Try
            '' Impresión de PDFs por comando 


            Dim sPath As String
            sPath = Application.StartupPath

            If File.Exists(sRutaPdf) Then
                '' A través del pdfp
                Dim sCmd As String
                ' Both paths are quoted so that spaces survive. With start folder C:\App, 1 copy
                ' and file C:\App\Tmp\a.pdf, the command is "C:\App\pdfp.exe" -c 1
                ' "C:\App\Tmp\a.pdf".
                sCmd = """" &
                        sPath & "\pdfp.exe" & """" &
                        " -c " &
                        iCopias.ToString &
                        " """ & sRutaPdf & """"

                Utilities.ExecuteCommandLineApp(sCmd, False, False)
            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#End Region

#Region "Info/ Navision"

    ''' <summary>
    ''' Sets the accepted value of the document and then of its Navision effects, in that order,
    ''' with the same iValorAceptado. A value of 1 also turns the acceptance icon on and warns about
    ''' colegiados without direct debit. Any other value turns the icon off.
    ''' </summary>
    Friend Sub InsertarAceptadoNavision(ByVal iValorAceptado As Integer)
        Dim oNavision As SolteVan.ComponentesDeServidor.GestionEconomica.Navision
        Dim dsInfoEcon As DataSet
        Dim oDocumento As Documento
        Dim arraySinDomiciliacion As ArrayList
        Try
            'Modificacion: Mantis ID=7748
            If ComprobarEsPosibleRetirada(m_iIdExpediente, m_iIdDocumento, m_oForm.DocumentoCodigo) Then
                m_oForm.Cursor = Cursors.WaitCursor

                oDocumento = New Documento

                oDocumento.ActualizaDocumentoAceptado(m_iIdExpediente, m_iIdDocumento, iValorAceptado, EstadoDeUsuario.UsuarioConectado)

                oNavision = New SolteVan.ComponentesDeServidor.GestionEconomica.Navision

                oNavision.ActualizaRetiradaAceptadaDeEfectosDocumento(m_iIdExpediente, m_iIdDocumento, iValorAceptado)

                If iValorAceptado = 1 Then
                    m_oForm.WinMenuAceptar.PictureVisible = True

                    Dim dtableDoc As New DataTable("Documentos")
                    dtableDoc.Columns.Add("Id_Expediente")
                    dtableDoc.Columns.Add("Id_Documento")

                    dtableDoc.Rows.Add(m_iIdExpediente, m_iIdDocumento)

                    ' Table 0 lists the colegiados of the document and table 1 holds their
                    ' economic rows. The loop below reads table 1 whenever table 0 exists, so the
                    ' dataset is expected to return both.
                    dsInfoEcon = oDocumento.DameInfoEconomicaColegiadosDeDocumentos(dtableDoc)

                    Dim i As Integer
                    Dim iIdColegiado As Integer
                    Dim colegiados As ArrayList
                    Dim drSinDomiciliacion() As DataRow

                    colegiados = New ArrayList
                    arraySinDomiciliacion = New ArrayList

                    If dsInfoEcon.Tables.Count > 0 Then
                        For i = 0 To dsInfoEcon.Tables(0).Rows.Count - 1
                            iIdColegiado = CType(dsInfoEcon.Tables(0).Rows(i)("Id_Colegiado"), Integer)
                            ' A colegiado with no row where Solicita_Domiciliacion = 1 is
                            ' reported. The colegiados list makes repeated ids count once. For ids
                            ' 12, 15 and 12, where only 15 has such a row, the list holds just 12.
                            drSinDomiciliacion = dsInfoEcon.Tables(1).Select("Id_Colegiado = " & iIdColegiado & " And Solicita_Domiciliacion= 1 ")

                            If (Not colegiados.Contains(iIdColegiado)) Then
                                If drSinDomiciliacion IsNot Nothing AndAlso drSinDomiciliacion.Length = 0 Then
                                    'colegiado sin seña
                                    arraySinDomiciliacion.Add(iIdColegiado)
                                End If
                                colegiados.Add(iIdColegiado)
                            End If
                        Next
                    End If
                    If (arraySinDomiciliacion.Count > 0) Then
                        Dim sMessage As String
                        'Los siguientes colegiados no tienen seña
                        sMessage = ResourcesPool.GetString("TextColegiadosSinDomic") & arraySinDomiciliacion.Item(0)

                        For i = 1 To arraySinDomiciliacion.Count - 1
                            sMessage = sMessage & ", " & arraySinDomiciliacion.Item(i)
                        Next
                        WinMsgForm.ShowMsg(sMessage)
                    End If
                Else
                    m_oForm.WinMenuAceptar.PictureVisible = False
                End If
            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oNavision = Nothing
            oDocumento = Nothing
            m_oForm.Cursor = Cursors.Default
            arraySinDomiciliacion = Nothing
            dsInfoEcon = Nothing
        End Try
    End Sub

#End Region

#Region "Aceptado/ Comprobar Retirada Documento"
    'Modificacion: Mantis ID = 7748
    Private Function ComprobarEsPosibleRetirada(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sDocumentoCodigo As String) As Byte

        Dim oDocumento As New Documento
        Dim bComprobarRetirada As Boolean
        Try
            bComprobarRetirada = oDocumento.ComprobarRetiradaDocumento(iIdExpediente, iIdDocumento)
            If Not bComprobarRetirada Then
                WinMsgForm.ShowError(sDocumentoCodigo & ": " & ResourcesPool.GetString("TextMessageDocumentoNoSatisfechoEconomicamente"))
                m_oForm.Refresh()
            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oDocumento = Nothing
        End Try
        Return bComprobarRetirada
    End Function
#End Region

#Region " Comprobaciones "

    ''' <summary>
    ''' Syncs the review icon with the stored Documento_Rev_Adm_confirmada flag. This happens only
    ''' when m_bHayEstado is set and an info row exists, and otherwise the icon is left as it was.
    ''' </summary>
    Private Sub ComprobarMenuRevisionAdministrativa()
        Try
            If m_bHayEstado Then
                If m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Documento") IsNot Nothing AndAlso m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Documento").Rows.Count > 0 Then
                    If CBool(m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Documento").Rows(0)("Documento_Rev_Adm_confirmada")) Then
                        m_oForm.WinMenuRevisionAdm.PictureVisible = True
                        m_oForm.WinMenuRevisionAdm.Refresh()
                    Else
                        m_oForm.WinMenuRevisionAdm.PictureVisible = False
                        m_oForm.WinMenuRevisionAdm.Refresh()
                    End If
                End If
            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Creates the architect card for the id and raises FormShow with it. Showing the form is left
    ''' to whoever handles that event.
    ''' </summary>
    Private Sub MostrarColegiado(ByVal iIdColegiado As Integer)
        Try
            Dim oFichaArquitecto As New FormFichaArquitecto(iIdColegiado)

            RaiseEvent FormShow(oFichaArquitecto, True)

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' After an edit in the minutas grid, commits the current cell. If the value is non-empty,
    ''' numeric and not negative, it recomputes the total of the minutas. Real fees are raised to
    ''' that total when they are 0 or lower than it. With minutas of 300 and 200, fees of 0 or 400
    ''' become 500, while 600 stays 600.
    ''' </summary>
    Private Sub CompruebaImportesMinutas()
        Try
            Dim curCell As GridCurrentCell
            curCell = m_oForm.gridMinutasInfo.CurrentCell
            curCell.ConfirmChanges()
            If Not curCell.Renderer.ControlValue Is DBNull.Value Then
                If IsNumeric(curCell.Renderer.ControlValue) Then
                    If curCell.Renderer.ControlValue >= 0 Then
                        Dim dImporteTotalMinutas As Double
                        dImporteTotalMinutas = CompruebaSumaImportesMinutas()
                        If m_oForm.textBoxHonorariosReales.DecimalNumber = 0 Then
                            m_oForm.textBoxHonorariosReales.DecimalNumber = dImporteTotalMinutas
                        End If
                        If m_oForm.textBoxHonorariosReales.DecimalNumber < dImporteTotalMinutas Then
                            m_oForm.textBoxHonorariosReales.DecimalNumber = dImporteTotalMinutas
                        End If
                        m_oForm.gridMinutasInfo.Refresh()
                    End If
                End If
            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Sums the percentages in column 6 of the encargantes grid, where data row i sits at grid row
    ''' i+1 below the header. The sum is valid from 0 up to VALOR_PORCENTAJE_MAXIMO, so an empty
    ''' grid passes.
    ''' </summary>
    Private Sub CompruebaPorcentajesEncargantes()
        Try
            Dim sumaPorcentajes As Double = 0
            Dim i As Integer


            For i = 0 To CInt(m_oForm.gridEncargantesInfo.Binder.RecordCount) - 1
                If Not m_oForm.gridEncargantesInfo(i + 1, 6).CellValue Is DBNull.Value Then
                    ' A negative value adds 200, and an empty cell replaces the running sum with
                    ' 200. Either forces an error whenever the maximum is below 200, and later
                    ' rows still add to that sum.
                    If m_oForm.gridEncargantesInfo(i + 1, 6).CellValue < 0 Then
                        sumaPorcentajes = sumaPorcentajes + 200
                    Else
                        sumaPorcentajes = sumaPorcentajes + m_oForm.gridEncargantesInfo(i + 1, 6).CellValue
                    End If
                Else
                    sumaPorcentajes = 200
                End If
            Next

            If sumaPorcentajes > VALOR_PORCENTAJE_MAXIMO Or sumaPorcentajes < 0 Then
                m_bErrorEnPorcentajesEncargantes = True
            Else
                m_bErrorEnPorcentajesEncargantes = False
            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Same summing as for encargantes, but over column 7 of the colegiados grid. Here the sum must
    ''' also reach 99.9. Shares of 60 and 39.95 give 99.95 and pass, while 60 and 39 give 99 and set
    ''' the error, as does an empty grid.
    ''' </summary>
    Private Sub CompruebaPorcentajesColegiados()
        Try
            Dim sumaPorcentajes As Double = 0
            Dim i As Integer
            For i = 0 To CInt(m_oForm.GridColegiadosInfo.Binder.RecordCount) - 1
                If Not m_oForm.GridColegiadosInfo(i + 1, 7).CellValue Is DBNull.Value Then
                    If m_oForm.GridColegiadosInfo(i + 1, 7).CellValue < 0 Then
                        sumaPorcentajes = sumaPorcentajes + 200
                    Else
                        sumaPorcentajes = sumaPorcentajes + m_oForm.GridColegiadosInfo(i + 1, 7).CellValue
                    End If
                Else
                    sumaPorcentajes = 200
                End If
            Next

            If sumaPorcentajes > VALOR_PORCENTAJE_MAXIMO OrElse sumaPorcentajes < 99.9 Then
                m_bErrorEnPorcentajesColegiados = True
            Else
                m_bErrorEnPorcentajesColegiados = False
            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Returns the total of column 3 in the minutas grid and sets m_bErrorEnImporteMinutas when any
    ''' amount is zero or negative. Such amounts are left out of the total. Amounts of 100, empty
    ''' and 50 return 150 without an error.
    ''' </summary>
    Private Function CompruebaSumaImportesMinutas() As Double
        Try
            m_bErrorEnImporteMinutas = False
            Dim sumaImportes As Double = 0
            Dim i As Integer
            For i = 0 To CInt(m_oForm.gridMinutasInfo.Binder.RecordCount) - 1
                If Not m_oForm.gridMinutasInfo(i + 1, 3).CellValue Is DBNull.Value Then
                    If m_oForm.gridMinutasInfo(i + 1, 3).CellValue <= 0 Then
                        m_bErrorEnImporteMinutas = True
                    Else
                        sumaImportes = sumaImportes + m_oForm.gridMinutasInfo(i + 1, 3).CellValue
                    End If
                Else
                    ' An empty amount is written back as 0. It is not flagged on this pass, but
                    ' the next call sees the 0 and sets the error.
                    m_oForm.gridMinutasInfo(i + 1, 3).CellValue = 0
                End If
            Next
            Return sumaImportes
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Generates the economic operations only when the information is confirmed. Without technical
    ''' approval it shows a message instead, and without confirmation it does nothing.
    ''' </summary>
    Private Sub Generar()
        Try
            If m_bInfoConfirmada Then
                If m_bAprobadoTecnico Then

                    Dim oCE As New SolteVan.ComponentesDeServidor.RegistroDocumental.ConceptosEconomicos
                    m_dSetConceptosCalculados = oCE.dSetGeneraOperacionesEconomicasDocumento(m_iIdExpediente, m_iIdDocumento, EstadoDeUsuario.UsuarioConectado)
                    ' AcceptChanges marks the newly generated rows as unchanged, so they are not
                    ' treated as pending edits before they are shown and the form switches to
                    ' consult mode.
                    m_dSetConceptosCalculados.AcceptChanges()
                    m_bConceptosEconomicosGenerados = True

                    PresentarEfectos(m_dSetConceptosCalculados)

                    ModoConsulta()
                Else
                    WinMsgForm.ShowMsg(CType(ResourcesPool.GetString("TextMessageGenerarEfectosSinVisado"), String))
                End If
            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

End Class
