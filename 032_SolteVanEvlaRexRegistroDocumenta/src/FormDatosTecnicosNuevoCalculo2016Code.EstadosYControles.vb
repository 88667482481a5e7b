' Reads status flags from the technical-data DataSet, uses them to enable, disable or mark the
' form's menus, recomputes complexity and price into the form's fields, and checks dwelling counts
' against the grid surfaces before work continues. The Comprobar methods copy the first value of
' specific tables into boolean fields. HabilitacionForm and ComprobarMenuDatosEconomicosVisado
' then act on those fields, so they only reflect the loaded data once the flags have been set.
' CalculaSuperficie fills the dwelling surface total that ControlHeuristicoViviendas reads right
' after calling it. Every method logs unexpected exceptions remotely and rethrows them as
' LogSavedException, while an incoming LogSavedException passes through without being logged
' again.
Imports Generic.ServiceComponents
Imports Generic.DataManager
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Security
Imports Generic.Resources
Imports Generic.UtilityForms
Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports System.Xml.XPath

Imports SolteVan.ComponentesDeServidor.RegistroDocumental

Partial Public Class FormDatosTecnicosNuevoCalculo2016Code

#Region "VARIABLES GLOBALES"

#End Region

#Region "CONSTANTES"

#End Region

#Region "FUNCIONES PRIVADAS"

       'Determina si el documento es de precio fijo o de dificultad fija
       Private Sub ComprobarComplejidadYPrecioFijos()
           Dim rowValoresComplejidadDT As DataRow
           Try
               ' Only row 0 of the titles table is read, so the table must hold at least one row;
               ' on an empty table the index error is logged and surfaces as LogSavedException.
               rowValoresComplejidadDT = Me.m_dSetDatosTecnicos.Tables(TABLA_TIPOS_DOCUMENTOS_TITULOS).Rows(0)
               ' Only a stored value equal to 1 turns a flag on; 0 or any other number leaves the
               ' document as not fixed-price, and the same rule applies to the difficulty flag
               ' below.
               If rowValoresComplejidadDT("Precio_Fijo") = 1 Then
                   Me.m_bPrecioFijo = True
               Else
                   Me.m_bPrecioFijo = False
               End If
               If rowValoresComplejidadDT("Dificultad_Fija") = 1 Then
                   Me.m_bDificultadFija = True
               Else
                   Me.m_bDificultadFija = False
               End If
           Catch exLog As LogSavedException
               ' An exception that was already written to the remote log is rethrown as is, so it
               ' is not logged a second time by each caller up the chain.
               Throw exLog
           Catch ex As Exception
               ' Any other failure is logged here and replaced by a new LogSavedException, so
               ' callers only need to handle that one type; the original exception is not attached
               ' to it.
               LogClient.SaveErrorInRemoteLogFile(ex)
               Throw New LogSavedException
           Finally

           End Try
       End Sub

       ''' <summary>
       ''' Records the Baremado state for the current document and file through a new Documento
       ''' server component, passing the connected user as the only element of the extra argument
       ''' array.
       ''' </summary>
       Private Sub InsertarEstadoBaremacionConfirmada()
           Dim o As Documento
           Try
               o = New Documento
               o.InsertarEstadoDocumento(Me.m_iIdDocumento, Me.m_iIdExpediente, ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.Baremado, New Object() {EstadoDeUsuario.UsuarioConectado})
           Catch ex As LogSavedException
               Throw ex
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               Throw New LogSavedException
           Finally
               ' The component reference is cleared in Finally, whether the insert succeeds or
               ' throws.
               o = Nothing
           End Try
       End Sub


       ''' <summary>
       ''' Shows or hides the confirmation label and picture together, so both always share the same
       ''' visibility.
       ''' </summary>
       Private Sub MostrarConfirmacionBaremacion(ByVal bMostrar As Boolean)
           Try
               Me.m_oFrm.labelConfirmacion.Visible = bMostrar
               Me.m_oFrm.pictureConfirmacion.Visible = bMostrar
               If Not ComponentesDeServidor.Constantes.TORNERA Then
                   ' The confirm menu is enabled only while the confirmation mark is hidden. In
                   ' TORNERA mode the menu is not touched.
                   Me.m_oFrm.m_oWCMConfirmarBaremacion.Enabled = Not bMostrar
               End If
           Catch ex As LogSavedException
               Throw ex
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               Throw New LogSavedException
           End Try
       End Sub

       Private Sub ComprobarConfirmacionBaremacion()
           Try
               ' An empty confirmation table leaves m_bBaremacionConfirmada and the confirmation
               ' marks as they were; otherwise the first column of the first row decides, with 0
               ' meaning unconfirmed and any other value confirmed.
               If Me.m_dSetDatosTecnicos.Tables("Baremacion_Confirmacion").Rows.Count > 0 Then
                   If Me.m_dSetDatosTecnicos.Tables("Baremacion_Confirmacion").Rows(0)(0) = 0 Then
                       Me.m_bBaremacionConfirmada = False
                       Me.MostrarConfirmacionBaremacion(False)
                   Else
                       Me.m_bBaremacionConfirmada = True
                       Me.MostrarConfirmacionBaremacion(True)
                       ' Once confirmed, surface editing is locked; the unconfirmed branch does
                       ' not re-enable this menu, so it keeps whatever state it had.
                       Me.m_oFrm.m_oWCMEditarSuperficies.Enabled = False
                   End If
               End If
           Catch ex As LogSavedException
               Throw ex
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               Throw New LogSavedException
           End Try
       End Sub

       ''' <summary>
       ''' Each status table is read the same way: when it has rows, a first value of 0 clears the
       ''' matching flag and any other value sets it, and when it is empty the flag keeps its
       ''' previous value.
       ''' </summary>
       Private Sub ComprobarConfirmacionDatosEconomicosYVisado()
           Try
               If Me.m_dSetDatosTecnicos.Tables("Documento_Visado").Rows.Count > 0 Then
                   If Me.m_dSetDatosTecnicos.Tables("Documento_Visado").Rows(0)(0) = 0 Then
                       Me.m_bDocumentoVisado = False
                   Else
                       Me.m_bDocumentoVisado = True
                   End If
               End If

               If Me.m_dSetDatosTecnicos.Tables("Documento_DatosEconomicos_Introducidos").Rows.Count > 0 Then
                   If Me.m_dSetDatosTecnicos.Tables("Documento_DatosEconomicos_Introducidos").Rows(0)(0) = 0 Then
                       Me.m_bDocumentoDatosEconomicos = False
                   Else
                       Me.m_bDocumentoDatosEconomicos = True
                   End If
               End If

               If Me.m_dSetDatosTecnicos.Tables("Documento_EnTramite").Rows.Count > 0 Then
                   If Me.m_dSetDatosTecnicos.Tables("Documento_EnTramite").Rows(0)(0) = 0 Then
                       Me.m_bDocumentoEnTramite = False
                   Else
                       Me.m_bDocumentoEnTramite = True
                   End If
               End If

               If Me.m_dSetDatosTecnicos.Tables("Documento_Tramitado").Rows.Count > 0 Then
                   If Me.m_dSetDatosTecnicos.Tables("Documento_Tramitado").Rows(0)(0) = 0 Then
                       Me.m_bDocumentoTramitado = False
                   Else
                       Me.m_bDocumentoTramitado = True
                   End If
               End If

               ' This table is read without a row count check, so it needs at least one row; CBool
               ' turns any nonzero value into True, so 2 counts as charged just like 1.
               If CBool(Me.m_dSetDatosTecnicos.Tables("Baremacion_Conceptos_Cobrados").Rows(0)(0)) Then
                   Me.m_bDocumentoCobrado = True
               Else
                   Me.m_bDocumentoCobrado = False
               End If

               ' Whether a fee calculation exists depends only on the fee table having at least
               ' one row, not on its contents; HabilitacionForm reads this flag.
               If Me.m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows.Count > 0 Then
                   Me.m_bHayBaremacion = True
               Else
                   Me.m_bHayBaremacion = False
               End If

               ' The menu icons are refreshed last because they read the economic data and visa
               ' flags that were just set above.
               Me.ComprobarMenuDatosEconomicosVisado()
           Catch ex As LogSavedException
               Throw ex
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               Throw New LogSavedException
           End Try
       End Sub

       'Comprueba si el documento tiene los datos economicos introducidos y si esta visado para mostrar sus iconos en el menu
       Private Sub ComprobarMenuDatosEconomicosVisado()
           Try
               ' In TORNERA mode the icons are left untouched; otherwise each icon is shown when
               ' its flag is set, and the menu item is refreshed so the change is repainted at
               ' once.
               If Not ComponentesDeServidor.Constantes.TORNERA Then

                   If Me.m_bDocumentoDatosEconomicos Then
                       Me.m_oFrm.m_oWCMDatosEconomicos.PictureVisible = True
                       Me.m_oFrm.m_oWCMDatosEconomicos.Refresh()
                   Else
                       Me.m_oFrm.m_oWCMDatosEconomicos.PictureVisible = False
                       Me.m_oFrm.m_oWCMDatosEconomicos.Refresh()
                   End If

                   'Pintamos los iconos del menu visado
                   If Me.m_bDocumentoVisado Then
                       Me.m_oFrm.m_oWCMVisar.PictureVisible = True
                       Me.m_oFrm.m_oWCMVisar.Refresh()
                   Else
                       Me.m_oFrm.m_oWCMVisar.PictureVisible = False
                       Me.m_oFrm.m_oWCMVisar.Refresh()
                   End If
               End If
           Catch ex As LogSavedException
               Throw ex
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               Throw New LogSavedException
           End Try
       End Sub

       ''' <summary>
       ''' Recomputes complexity and price and writes them to both the calculated and the final
       ''' fields, but does nothing while the form is refreshing, switching to query mode or editing
       ''' the calculation, so values set in those phases are not overwritten.
       ''' </summary>
       Friend Sub ActualizarDatosComplejidad()
           Dim datos As Dictionary(Of String, Double) = New Dictionary(Of String, Double)
           Try
               If Not Me.m_bRefrescando And Not Me.m_bCambiandoAModoConsulta And Not Me.m_bEditandoCalculo Then
                   ' CalculaComplejidad must return entries named Complejidad and Precio; a
                   ' missing key raises an exception that is logged and rethrown. The empty
                   ' dictionary created above is simply replaced.
                   datos = CalculaComplejidad()
                   Me.m_oFrm.txtCdv.DecimalNumber = Utilities.Round(datos.Item("Complejidad"), 2)
                   Me.m_oFrm.txtPrecio.DecimalNumber = Utilities.Round(datos.Item("Precio"), 2)
                   'Introduce lo mismo en los campos finales
                   Me.m_oFrm.txtCdvFinal.DecimalNumber = Me.m_oFrm.txtCdv.DecimalNumber
                   Me.m_oFrm.txtPrecioFinal.DecimalNumber = Me.m_oFrm.txtPrecio.DecimalNumber
                   ' The final values now match the computed ones, so any previously chosen reason
                   ' is cleared.
                   Me.m_oFrm.comboMotivo.SelectedValue = Nothing
               End If
           Catch ex As LogSavedException
               Throw ex
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               Throw New LogSavedException
           End Try
       End Sub

       'Precio será 0
       Private Sub Excepciones()
           ' Zeroes the final price of a document of title 219 when an earlier document of another
           ' title has a fecha_entrada for which Utilidades.bEntradaEnVigorNuevoCalculoComplejidad
           ' returns False, and no earlier, visaed, non-annulled document of title 219 exists.
           ' Only rows with a lower id_documento than the current one count. Both flags are only
           ' ever set to True, so row order does not matter. Example: current document 15 with
           ' only an earlier document 10 of another title that fails the date check gives a final
           ' price of 0; adding a visaed document 12 of title 219 keeps the price. Any other title
           ' leaves the price unchanged.
           Dim row As DataRow
           Dim bMenorA2013 As Boolean, bExcepcionPrecioCero As Boolean
           Dim bEstaAnulada As Boolean = False

           Try
               'Baremo Procedimientos
               If Me.m_oFrm.IdTituloDocumento = 219 Then
                   If Me.m_dSetDatosTecnicos.Tables("documentos").Rows.Count > 0 Then
                       For Each row In Me.m_dSetDatosTecnicos.Tables("documentos").Rows
                           If row("id_documento") < Me.m_oFrm.IdDocumento Then
                               If row("id_tipo_documento_titulo") <> 219 Then
                                   If Not Utilidades.bEntradaEnVigorNuevoCalculoComplejidad(CDate(row("fecha_entrada"))) Then
                                       bMenorA2013 = True
                                   End If
                               Else
                                   'Comprobar que el documento Baremo Procedimientos no esté anulado
                                   If Not row("fecha_visado") Is DBNull.Value Then
                                       ' A document of title 219 only counts when its fecha_visado
                                       ' is set and its complementary title does not contain the
                                       ' text [anulado] in any letter case.
                                       If row("titulo_complementario").ToString.ToLower.IndexOf("[anulado]") = -1 Then
                                           bExcepcionPrecioCero = True
                                       End If
                                   End If
                               End If
                           End If
                       Next
                   End If
               End If

               If bMenorA2013 And Not bExcepcionPrecioCero Then
                   bEstaAnulada = True
               End If

               ' Only the final price is changed; the calculated price and the complexity fields
               ' keep their values.
               If bEstaAnulada Then
                   Me.m_oFrm.txtPrecioFinal.DecimalNumber = 0
               End If

           Catch exLog As LogSavedException
               Throw exLog
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               Throw New LogSavedException
           End Try
       End Sub

       ''' <summary>
       ''' Triggers the complexity recalculation only when the inputs the current calculation type
       ''' needs are present. Derrubo needs a numeric demolition volume. Urbanizacion and
       ''' Planeamento need numeric gross surface and buildability plus a selected characteristic
       ''' use. Any other calculation type does nothing here, and empty text fails IsNumeric, so a
       ''' half-filled form is not recalculated. ActualizarDatosComplejidad still applies its own
       ''' guards afterwards.
       ''' </summary>
       Friend Sub ActualizarDatosComplejidadParametrosDemolicionUrbanismo()
           Try
               If Me.m_iTipoCalculo = ComponentesDeServidor.RegistroDocumental.Constantes.Tipo_Calculo_Grupos_Tematicos.Derrubo Then
                   If IsNumeric(Me.m_oFrm.textboxVolumenDemolicion.Text) Then
                       Me.ActualizarDatosComplejidad()
                   End If
               ElseIf Me.m_iTipoCalculo = ComponentesDeServidor.RegistroDocumental.Constantes.Tipo_Calculo_Grupos_Tematicos.Urbanizacion Or Me.m_iTipoCalculo = ComponentesDeServidor.RegistroDocumental.Constantes.Tipo_Calculo_Grupos_Tematicos.Planeamento Then
                   If IsNumeric(Me.m_oFrm.TextboxSuperficiebruta.Text) And IsNumeric(Me.m_oFrm.TextBoxEdificabilidad.Text) And Not Me.m_oFrm.ComboBoxUsocaracteristico.SelectedValue Is Nothing Then
                       Me.ActualizarDatosComplejidad()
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
       ''' Shows the parameters of the last complexity calculation in a modal grid dialog; nothing
       ''' happens when no calculation object exists or its result has no parametroscalculo table.
       ''' </summary>
       Friend Sub WinLinkLabeInfo_LinkClicked()
           Dim oFormInf As FormInformacion
           Dim dSet As New DataSet
           Dim dTable As DataTable
           Dim strDescEstado As String
           Try
               If Not Me.m_oCalculoComplejidad Is Nothing Then
                   If Not Me.m_oCalculoComplejidad.dSetDatosCalculoRealizado.Tables("parametroscalculo") Is Nothing Then
                       ' The table is copied so that removing the id_parametro column only affects
                       ' the dialog and leaves the calculation's own DataSet intact.
                       dTable = Me.m_oCalculoComplejidad.dSetDatosCalculoRealizado.Tables("parametroscalculo").Copy
                       If Not dTable Is Nothing Then
                           'Ocultamos la columna id_parametro
                           If dTable.Columns.Contains("id_parametro") Then dTable.Columns.Remove("id_parametro")
                           oFormInf = New FormInformacion(ResourcesPool.GetString("TextDetalles") & "  cálculo", " - ")
                           oFormInf.ShowCheck = False
                           oFormInf.ShowIcon = True
                           oFormInf.ChangeLanguage(ResourcesPool.Manager)
                           oFormInf.Width = 400
                           oFormInf.Height = 400
                           oFormInf.ChangeColor()
                           oFormInf.ShowGrid = True
                           oFormInf.GridInfo = dTable
                           oFormInf.ShowDialog()
                           ' The dialog is disposed explicitly once it closes.
                           oFormInf.Dispose()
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

       Private Sub MostrarOcultarColumnaGridEsReforma()
           Dim row As DataRow

           Try

           Catch exLog As LogSavedException
               Throw exLog
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               Throw New LogSavedException
           End Try
       End Sub

       'Calcula la superficie de los datos tecnicos
       Private Function CalculaSuperficie() As Double
           ' Sums every surface cell of the grid, each scaled by its row's number of floors, and
           ' returns the total; along the way it stores the part that belongs to dwelling uses in
           ' m_dSuperficieTotalVivienda.
           Try

               Dim superficiePantalla As Double = 0
               Dim superficie As Double

               ' The dwelling total is reset first so repeated calls do not add onto the result of
               ' a previous call.
               Me.m_dSuperficieTotalVivienda = 0

               Dim columnAct As Integer
               Dim fila As Integer
               Dim nplantas As Integer

               With Me.m_oFrm.GridSuperficies
                   ' Grid cells sit one position beyond the data indexes: data row fila is grid
                   ' row fila + 1 and data column c is grid column c + 1, while grid row 0 holds
                   ' the column headers used below.
                   For fila = 0 To .Binder.RecordCount - 1
                       If .Item(fila + 1, 5).CellValue Is DBNull.Value Then 'Para que no admita nodos padre
                           ' Surface values start at data column 18 and run to the last column of
                           ' the data source, one column per use.
                           For columnAct = 18 To .Binder.DataSource.columns.count - 1 Step 1
                               superficie = 0
                               If .Item(fila + 1, columnAct + 1).CellValue Is DBNull.Value Then
                                   superficie = 0
                               Else
                                   superficie = CType(.Item(fila + 1, columnAct + 1).CellValue, Double)
                               End If

                               ' An empty floors cell counts as one floor, so the surface is taken
                               ' as entered.
                               If .Item(fila + 1, 10).CellValue Is DBNull.Value Then
                                   nplantas = 1
                               Else
                                   nplantas = CType(.Item(fila + 1, 10).CellValue, Integer)
                               End If

                               ' Example: a row with 100 and 50 in two use columns and 3 floors
                               ' adds 300 and 150, 450 in all; if only the first column's use is a
                               ' dwelling use, 300 of it also goes to the dwelling total.
                               superficie = superficie * nplantas

                               ' The header text of the column is looked up in m_lUsos to get its
                               ' use, which is then checked against the list of dwelling uses.
                               If Me.m_UsosVivienda.Contains(CType(Me.m_lUsos(.Item(0, columnAct + 1).Text), String)) Then '! que sea uso de vivienda
                                   Me.m_dSuperficieTotalVivienda += superficie
                               End If

                               superficiePantalla = superficiePantalla + superficie
                           Next columnAct
                       End If
                   Next fila
               End With
               Return superficiePantalla
           Catch exLog As LogSavedException
               Throw exLog
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               Throw New LogSavedException
           End Try
       End Function

       'Comprueba los datos de las viviendas en base a la tabla de sintesis
       Private Function ControlHeuristicoViviendas() As Boolean

           ' Returns True when work may go on. With dwelling surface present, an empty or zero
           ' dwelling count is a hard stop. An average surface per dwelling outside the configured
           ' margins asks the user to confirm, twice for large counts, and a large number of
           ' affected dwellings asks once more.
           Dim sIntervalos As String
           Dim sMargenesInferiores As String
           Dim sMargenesSuperiores As String
           Dim iValorLeido As Integer
           Dim dMediaViviendaSeleccionada As Double
           Dim VectorIntervalos() As String
           Dim pos, pos_med As Integer
           Dim VectorMarginInferior() As String
           Dim VectorMarginSuperior() As String

           Dim bContinuar As Boolean = True

           Try
               ' Called only to refresh m_dSuperficieTotalVivienda; the returned total is not
               ' used.
               Me.CalculaSuperficie()

               ' Both an empty and a zero dwelling count are rejected when dwelling surface
               ' exists, with the same message and focus on the count field.
               If Me.m_dSuperficieTotalVivienda > 0 AndAlso Me.m_oFrm.txtNumeroViviendas.Text.Trim = "" Then
                   WinMsgForm.ShowError(ResourcesPool.GetString("TextComprobarNumeroViviendas"))
                   Me.m_oFrm.txtNumeroViviendas.Focus()
                   Me.m_oFrm.Refresh()
                   bContinuar = False

                   'Primero miramos si la superficie es mayor que 0, y si el campo de nº de viviendas es 0
               ElseIf Me.m_dSuperficieTotalVivienda > 0 AndAlso Me.m_oFrm.txtNumeroViviendas.DecimalNumber = 0 Then
                   WinMsgForm.ShowError(ResourcesPool.GetString("TextComprobarNumeroViviendas"))
                   Me.m_oFrm.txtNumeroViviendas.Focus()
                   Me.m_oFrm.Refresh()
                   bContinuar = False
               ElseIf Me.m_dSuperficieTotalVivienda > 0 Then 'Lanzar mensaje de aviso de factor estadistico...
                   If Me.m_oFrm.txtNumeroViviendas.Text.Trim <> "" Then
                       iValorLeido = CInt(Me.m_oFrm.txtNumeroViviendas.Text.Trim)
                       ' A missing setting yields Nothing, which Visual Basic compares equal to an
                       ' empty string, so the check below is skipped silently unless all three
                       ' lists are configured and at least one dwelling use is defined.
                       sIntervalos = System.Configuration.ConfigurationSettings.AppSettings(KEY_VIVIENDAS_INTERVALOS)
                       sMargenesInferiores = System.Configuration.ConfigurationSettings.AppSettings(KEY_MARGENES_INFERIORES)
                       sMargenesSuperiores = System.Configuration.ConfigurationSettings.AppSettings(KEY_MARGENES_SUPERIORES)

                       If sIntervalos <> "" And sMargenesInferiores <> "" And sMargenesSuperiores <> "" And Me.m_UsosVivienda.Count > 0 Then
                           If Not iValorLeido = 0 Then
                               dMediaViviendaSeleccionada = Me.m_dSuperficieTotalVivienda / iValorLeido
                           End If

                           VectorIntervalos = sIntervalos.Split(";")

                           ' Picks the interval whose lower bound the count exceeds and whose
                           ' upper bound it does not, with the last bound open-ended. Example with
                           ' intervals 0;10;50: 25 dwellings gives index 1, 60 gives index 2 and
                           ' 10 gives index 0. A count not above the first bound leaves pos_med at
                           ' 0.
                           For pos = 0 To VectorIntervalos.Length - 1
                               If pos < VectorIntervalos.Length - 1 Then
                                   If iValorLeido > CDbl(VectorIntervalos(pos)) And iValorLeido <= CDbl(VectorIntervalos(pos + 1)) Then
                                       pos_med = pos
                                   End If
                               Else
                                   If iValorLeido > CDbl(VectorIntervalos(pos)) Then
                                       pos_med = pos
                                   End If
                               End If
                           Next

                           VectorMarginSuperior = sMargenesSuperiores.Split(";")
                           VectorMarginInferior = sMargenesInferiores.Split(";")

                           ' The average surface per dwelling is compared with the margins at the
                           ' same index, so both margin lists need at least as many entries as the
                           ' interval list. Example: 1200 m² over 25 dwellings is 48, which raises
                           ' the question when the lower margin at index 1 is above 48 or the
                           ' upper margin below it.
                           If (dMediaViviendaSeleccionada > 0 AndAlso (dMediaViviendaSeleccionada < CDbl(VectorMarginInferior(pos_med)) Or dMediaViviendaSeleccionada > CDbl(VectorMarginSuperior(pos_med)))) Or _
                             (iValorLeido = 0 And Me.m_dSuperficieTotalVivienda > 0) Or (iValorLeido > 0 And Me.m_dSuperficieTotalVivienda = 0) Then

                               If Not WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageControlEstadisticoM2Viviendas"), MessageBoxButtons.YesNo) = DialogResult.Yes Then
                                   bContinuar = False
                               Else
                                   Me.m_oFrm.Refresh()
                                   ' When the user confirms and the count reaches the configured
                                   ' minimum for an extra warning, the same question is asked a
                                   ' second time, and a No still stops the work.
                                   If (iValorLeido >= CDbl(System.Configuration.ConfigurationSettings.AppSettings(KEY_VIVIENDAS_MINIMAS_AVISO_ADICIONAL))) Then
                                       If Not WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageControlEstadisticoM2Viviendas"), MessageBoxButtons.YesNo) = DialogResult.Yes Then
                                           bContinuar = False
                                       End If
                                   End If
                               End If
                               Me.m_oFrm.Refresh()
                           End If
                       End If
                   End If
               End If

               'Comprobar las viviendas afectadas
               If bContinuar AndAlso Me.m_oFrm.txtNumeroViviendasAfectadas.Text <> "" AndAlso Me.m_oFrm.txtNumeroViviendasAfectadas.DecimalNumber >= CDbl(System.Configuration.ConfigurationSettings.AppSettings(KEY_VIVIENDASAFECTADAS_MINIMAS_AVISO_ADICIONAL)) Then
                   If Not WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageControlEstadisticoM2ViviendasAfectadas"), MessageBoxButtons.YesNo) = DialogResult.Yes Then
                       Me.m_oFrm.txtNumeroViviendasAfectadas.Focus()
                       bContinuar = False
                   End If
                   Me.m_oFrm.Refresh()
               Else
                   ' In every other case, including an earlier stop, focus returns to the dwelling
                   ' count field.
                   Me.m_oFrm.txtNumeroViviendas.Focus()
               End If

           Catch ex As LogSavedException
               Throw ex
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               Throw New LogSavedException
           End Try

           Return bContinuar

       End Function

       Private Function ControlReglasValidacion()
           Dim bContinuar As Boolean = True
           Try
               ' The result is exactly what ComprobarSuperficies returns.
               bContinuar = Me.ComprobarSuperficies
               Return bContinuar
           Catch exLog As LogSavedException
               Throw exLog
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               Throw New LogSavedException
           End Try
       End Function

       ''' <summary>
       ''' Sets which menus and buttons are usable from the TORNERA mode, the submission state, the
       ''' document format and the m_bHayBaremacion and m_bBaremacionConfirmada flags, so those
       ''' flags should already be loaded.
       ''' </summary>
       Friend Sub HabilitacionForm()
           Dim bTORTAFEN_ESTUDIO As Boolean = True
           Try
               bTORTAFEN_ESTUDIO = ComponentesDeServidor.Constantes.TORNERA

               If Not bTORTAFEN_ESTUDIO Then

                   'Si esta anulado y es nuevo calculo no se puede editar
                   If Me.m_oFrm.EnvioCompleto = 0 AndAlso Me.m_oFrm.TipoFormato = ComponentesDeServidor.Constantes.TiposFormatos.NoTramitado Then
                       Me.m_oFrm.m_oWCMEditarCalculo.Enabled = False
                       Me.m_oFrm.m_oWCMEditarSuperficies.Enabled = False
                       Me.m_oFrm.m_oWCMEliminarBaremacion.Enabled = False
                       Me.m_oFrm.m_oWCMAnadirUsos.Enabled = False
                       If Not Me.m_oFrm.m_oWCMImportar Is Nothing Then Me.m_oFrm.m_oWCMImportar.Enabled = False
                       Me.m_oFrm.m_oWCMConfirmarBaremacion.Enabled = False
                       Exit Sub
                   End If

                   ' Otherwise edit mode is entered only when no fee calculation exists yet.
                   If Not Me.m_bHayBaremacion Then
                       Me.ModoEdicion()
                   End If
               Else
                   If bTORTAFEN_ESTUDIO = True Then
                       ' In TORNERA mode a complete submission or a confirmed calculation locks
                       ' surface editing, removal, import, saving and adding uses; otherwise the
                       ' edit menu is opened when no calculation exists.
                       If Me.m_oFrm.EnvioCompleto = 1 Or Me.m_bBaremacionConfirmada Then
                           Me.m_oFrm.m_oWCMEditarSuperficies.Enabled = False
                           Me.m_oFrm.m_oWCMEliminarBaremacion.Enabled = False
                           If Not Me.m_oFrm.m_oWCMImportar Is Nothing Then Me.m_oFrm.m_oWCMImportar.Enabled = False
                           Me.m_oFrm.buttonGuardar.Enabled = False
                           Me.m_oFrm.m_oWCMAnadirUsos.Enabled = False
                       Else
                           If Not Me.m_bHayBaremacion Then Me.MenuEditar()
                       End If

                       'Añadimos para que pueda continuar con el calculo en el caso de que haya confirmado
                       'la entrega y se le haya cambiado la complejidad
                       If ValoresTrabajoUsuario.TrabajosEnVentanaModal Then
                           'Añadimos para que pueda continuar con el calculo en el caso de que haya confirmado
                           'la entrega y se le haya cambiado la complejidad
                           If Me.m_oFrm.EnvioCompleto <> 1 AndAlso (Not Me.m_bHayBaremacion OrElse (Me.m_bHayBaremacion And Not Me.m_bBaremacionConfirmada)) Then
                               Me.MenuEditar()
                           End If
                           Me.m_oFrm.panelBotones.Enabled = True
                           Me.m_oFrm.buttonCancelar.Enabled = True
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
       ''' Replaces only DBNull.Value with the given string; a Nothing reference or any other value
       ''' is returned unchanged.
       ''' </summary>
       Private Function IsNull(ByVal objeto As Object, ByVal ValorSiEsNulo As String) As Object
           Try
               If objeto Is DBNull.Value Then
                   Return ValorSiEsNulo
               Else
                   Return objeto
               End If
           Catch exLog As LogSavedException
               Throw exLog
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               Throw New LogSavedException
           End Try
       End Function


#End Region

   End Class
