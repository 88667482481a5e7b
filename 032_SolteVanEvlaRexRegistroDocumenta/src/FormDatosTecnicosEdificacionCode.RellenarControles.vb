' Loads a building's technical data and the active fee-module list, writes them into the form's
' controls and phase grid, and checks required grid cells and fee fields.
' DameDatosTecnicosEdificacion fills m_dSetDatosTecnicos. RellenarControles and ResetControles
' read that data set, and ResetDataSetDatosTecnicos clears it, so the load has to run before any
' of them. RellenarGridFases binds its two combo columns to the TIPOS_FASES table in m_dSetTipos,
' so that table must already be loaded. Each method logs an unexpected exception remotely and
' throws a new LogSavedException, while a LogSavedException that is already logged is rethrown
' unchanged so it is logged only once.
Imports Generic.Log
Imports Generic.Log.Client.LogClient
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Avisos

Partial Public Class FormDatosTecnicosEdificacionCode


   'Constantes de strings


#Region "Métodos privados"


   ''' <summary>
   ''' Checks every binder column of one surfaces-grid row and returns False if any column whose
   ''' underlying DataTable column disallows nulls shows blank text after trimming. The loop does
   ''' not stop at the first failure. For example, if data column 1 is non-nullable and grid cell
   ''' (row, 2) holds only spaces, the result is False.
   ''' </summary>
   Private Function ComprobarFilaGridSuperficiesIntroducida(ByVal iIdFila As Integer) As Boolean
      Try
         Dim bTodoCorrecto As Boolean = True
         Dim iContColumnas As Integer
         For iContColumnas = 0 To m_oFrm.GridSuperficies.Binder.InternalColumns.Count - 1
            ' Nullability is read from the DataView's underlying Table, so the binder's DataSource
            ' must be a DataView. Any other type makes CType throw, and that error is logged and
            ' rethrown as LogSavedException.
            If Not CType(m_oFrm.GridSuperficies.Binder.DataSource, System.Data.DataView).Table.Columns(iContColumnas).AllowDBNull Then
               ' The grid cell is read one column to the right of the data index, so data column 0
               ' is checked in grid column 1.
               If m_oFrm.GridSuperficies(iIdFila, iContColumnas + 1).Text.Trim = "" Then
                  bTodoCorrecto = False
               End If
            End If
         Next
         Return bTodoCorrecto
      Catch oEx1 As LogSavedException
         Throw oEx1
      Catch ex As Exception
         SaveErrorInRemoteLogFile(ex)
         Throw New LogSavedException()

      End Try

   End Function


   ''' <summary>
   ''' Performs the same required-cell check for the per-floor surfaces grid, but reads Columns
   ''' straight from its DataSource. Because of AndAlso, the cell text is only read for columns that
   ''' disallow nulls.
   ''' </summary>
   Private Function ComprobarFilaGridSuperficiesPlantaIntroducida(ByVal iIdFila As Integer) As Boolean
      Try

         Dim bTodoCorrecto As Boolean = True
         Dim iContColumnas As Integer
         For iContColumnas = 0 To m_oFrm.GridSuperficiesPlanta.Binder.InternalColumns.Count - 1
            If Not m_oFrm.GridSuperficiesPlanta.DataSource.Columns(iContColumnas).AllowDBNull AndAlso m_oFrm.GridSuperficiesPlanta(iIdFila, iContColumnas + 1).Text.Trim = "" Then
               bTodoCorrecto = False
            End If

         Next
         Return bTodoCorrecto
      Catch oEx1 As LogSavedException
         Throw oEx1
      Catch ex As Exception
         SaveErrorInRemoteLogFile(ex)
         Throw New LogSavedException()

      End Try

   End Function

   'Comprueba la obligatoriedad de algunos datos en el cuadro de Dialogo.

   Private Function ComprobarCamposObligatoriosBaremacion() As Boolean
      ' Runs every check in turn and returns False if any fails: final fees blank, no module
      ' selected, a required motive left empty, or (outside TORNERA) a failed PEM/PMB percentage
      ' check. CompruebaPorcentajePEM_PMB is still called after an earlier check has failed.
      Try
         Dim bTodoCorrecto As Boolean = True

         ' Only a completely empty string counts as missing here, so a box holding spaces passes.
         ' The module check runs only when the fees box is filled, but either failure gives the
         ' same False result.
         If m_oFrm.textboxHonorariosFinales.Text = "" Then
            bTodoCorrecto = False
         ElseIf (m_oFrm.comboModulos.SelectedIndex = -1) Then
            bTodoCorrecto = False
         End If

         ' The motive is required only while its combo is in NotMandatory edition mode, which is
         ' the mode RellenarControles gives to fields it makes required.
         If (m_oFrm.comboMotivo.CurrentEditionMode = Gui.EditionModes.NotMandatory) AndAlso (m_oFrm.comboMotivo.SelectedValue Is Nothing) Then
            bTodoCorrecto = False
         End If

         ' Under TORNERA the PEM/PMB percentage check is skipped.
         If Not ComponentesDeServidor.Constantes.TORNERA Then
            If Not CompruebaPorcentajePEM_PMB() Then
               bTodoCorrecto = False
            End If
         End If


         Return bTodoCorrecto
      Catch oEx As LogSavedException
         Throw oEx
      Catch ex As Exception
         SaveErrorInRemoteLogFile(ex)
         Throw New LogSavedException()

      End Try

   End Function

   'consultas a la BBDD

#Region "Carga de datos"

   ''' <summary>
   ''' Fetches the technical data for the current expediente and document ids into
   ''' m_dSetDatosTecnicos, replacing any earlier data set. The fill and reset methods below read
   ''' this field.
   ''' </summary>
   Private Sub DameDatosTecnicosEdificacion()
      Dim oDatosTecnicos As DatosTecnicos
      Try
         oDatosTecnicos = New DatosTecnicos
         'Obtenemos los datos del DATASET
         m_dSetDatosTecnicos = oDatosTecnicos.dSetGetDatosTecnicosEdificacion(m_iIdExpediente, m_iIdDocumento)


         'Habilitamos el campo timestamp.
         m_dSetDatosTecnicos.Tables("BAREMACION_MCPOSITIVO").Columns(0).ReadOnly = False
         ' Column 0 of both MC tables is made writable because ADO.NET throws on assignments to a
         ' ReadOnly column, and the tables arrive with that flag set.
         m_dSetDatosTecnicos.Tables("BAREMACION_MCNEGATIVO").Columns(0).ReadOnly = False

      Catch ex1 As LogSavedException
         Throw ex1
      Catch ex As Exception
         SaveErrorInRemoteLogFile(ex)
         Throw New LogSavedException()
      Finally
         oDatosTecnicos = Nothing
      End Try

   End Sub

   Private Sub CargarTiposBaremacionSinIdioma()
      Try
         Dim opcache As New CacheBDCliente

         ' Loads into m_dSetTipos only the modules with a positive id and no end date, ordered by
         ' year descending and then by module.
         opcache.DameTabla(m_dSetTipos, "Tipos_Baremacion_Modulos", "Id_Modulo>0 And Fecha_Final is null order by ano desc, modulo")

      Catch ex1 As LogSavedException
         Throw ex1
      Catch ex As Exception
         SaveErrorInRemoteLogFile(ex)
         Throw New LogSavedException()

      End Try
   End Sub

#End Region

#Region "Reseteo de datos"

   'Resetea los controles del Cuadro de Diálogo.
   Private Sub ResetControles()
      Try
         ' The phase grid is rebound from the current Baremacion_Fases table, so phase rows stay
         ' visible while every other control is cleared.
         Call RellenarGridFases(m_dSetDatosTecnicos.Tables("Baremacion_Fases"))
         m_oFrm.comboTipoBaremacion.SelectedIndex = -1
         m_oFrm.textboxMcPositivo.Text = ""
         m_oFrm.textboxMcNegativo.Text = ""
         m_oFrm.textboxMcAnterior.Text = ""

         m_oFrm.comboModulos.SelectedIndex = -1

         m_oFrm.textboxPmbActual.Text = ""
         ' Of the boxes cleared here, only the current PMB box also has its numeric value set to
         ' 0; the others are cleared through Text alone.
         m_oFrm.textboxPmbActual.DecimalNumber = 0

         m_oFrm.textBoxPmbAplicacion.Text = ""
         m_oFrm.textBoxPmbEntrada.Text = ""
         m_oFrm.textboxCa.Text = ""
         m_oFrm.textboxCaAnual.Text = ""

         m_oFrm.textboxHonorariosFinales.Text = ""
         m_oFrm.textboxHonorariosReales.Text = ""
         m_oFrm.textboxHonorariosRec.Text = ""
         m_oFrm.comboMotivo.SelectedIndex = -1

      Catch ex1 As LogSavedException
         Throw ex1
      Catch ex As Exception
         SaveErrorInRemoteLogFile(ex)
         Throw New LogSavedException
      End Try
   End Sub

   'Resetea los datos del Dataset, mantiene los datos del grid de fases .
   Private Sub ResetDataSetDatosTecnicos()
      Try
         ' Does nothing when no data set has been loaded yet. Otherwise phase rows are kept and
         ' only their housing counts are blanked.
         If Not IsNothing(m_dSetDatosTecnicos) Then

            'mantiene los datos del grid de fases  y resetea el número de viviendas
            Dim iContad As Integer
            For iContad = 0 To m_dSetDatosTecnicos.Tables("Baremacion_Fases").Rows.Count - 1
               m_dSetDatosTecnicos.Tables("Baremacion_Fases").Rows(iContad).Item(6) = DBNull.Value 'Numero viviendas
               m_dSetDatosTecnicos.Tables("Baremacion_Fases").Rows(iContad).Item(7) = DBNull.Value 'Numero viviendas coef
            Next

            ' Budget and fee rows are removed outright rather than marked as deleted.
            m_dSetDatosTecnicos.Tables("BAREMACION_PRESUPUESTOS").Rows.Clear()
            m_dSetDatosTecnicos.Tables("Baremacion_Honorarios").Rows.Clear()
            ' AcceptChanges commits the blanked phase values as the unmodified state, so they no
            ' longer count as pending edits.
            m_dSetDatosTecnicos.AcceptChanges()
         End If

      Catch ex1 As LogSavedException
         Throw ex1
      Catch ex As Exception
         SaveErrorInRemoteLogFile(ex)
         Throw New LogSavedException
      End Try
   End Sub

#End Region

   'Saca la cadena con el detalle del calculo de los honorarios en la caja de texto de la línea de honorarios calculados.
   Private Sub MostrarDetalleCalculo()
      Try
         ' The detail label can appear only for complementary documentation or a modified document
         ' with reference fees above 0. Any other case hides it.
         If (m_bDocumentodeDocComplementaria OrElse m_bDocumentoDeModificado) AndAlso m_oFrm.textboxHonorariosRec.DecimalNumber > 0 Then
            m_oFrm.WinLabelDetalle.Visible = False
            m_oFrm.WinLabelDetalle.BackColor = System.Drawing.SystemColors.Info
            ' Motive 10 selects the formula text, 300*CA for complementary documentation and
            ' 600*CA for a modified document. If both flags are set, the modified text wins
            ' because it is assigned last. Any other motive leaves the label hidden.
            If m_bDocumentodeDocComplementaria AndAlso m_oFrm.comboMotivo.SelectedValue = 10 Then
               m_oFrm.WinLabelDetalle.Text = "B=" & 300.ToString & "*CA"
               m_oFrm.WinLabelDetalle.Visible = True
            End If
            If m_bDocumentoDeModificado AndAlso m_oFrm.comboMotivo.SelectedValue = 10 Then
               m_oFrm.WinLabelDetalle.Text = "B=" & 600.ToString & "*CA"
               m_oFrm.WinLabelDetalle.Visible = True
            End If
         Else
            m_oFrm.WinLabelDetalle.Visible = False
         End If

      Catch ex1 As LogSavedException
         Throw ex1
      Catch ex As Exception
         SaveErrorInRemoteLogFile(ex)
         Throw New LogSavedException()
      End Try
   End Sub

   'Rellenará los datos del cuadro de dialogo.
   Private Sub RellenarControles()
      Try

         ' The phase grid is bound before the form's layout is suspended, and RellenarGridFases
         ' suspends and resumes the grid's own layout.
         Call RellenarGridFases(m_dSetDatosTecnicos.Tables("Baremacion_Fases"))

         'Desactivamos el fliker
         m_oFrm.SuspendLayout()

         With m_dSetDatosTecnicos
            'hay documentos
            If m_bHayDocumentos Then
               ' When documents exist, row 0 of Baremacion_Documentos must be present, because
               ' each field is read from that row with no row-count check.
               If Not (.Tables("Baremacion_Documentos").Rows(0).Item(ID_TIPO_BAREMACION) Is DBNull.Value) Then
                  m_oFrm.comboTipoBaremacion.SelectedValue = .Tables("Baremacion_Documentos").Rows(0).Item(ID_TIPO_BAREMACION)
               Else
                  m_oFrm.comboTipoBaremacion.SelectedValue = Nothing
               End If
               m_oFrm.dtPickerFechaEntrada.Value = IsNull(.Tables("Baremacion_Documentos").Rows(0).Item("Fecha_Entrada"), Now())

               If Not .Tables("Baremacion_Documentos").Rows(0).Item("Sin_Basico_Visado") Is DBNull.Value Then
                  ' Any non-null value goes through CBool, so a nonzero number ticks the box.
                  m_oFrm.CheckBoxBasico.Checked = IIf(CBool(.Tables("Baremacion_Documentos").Rows(0).Item("Sin_Basico_Visado")), True, False)
               Else 'Esto nunca se dará si no cambiamos por codigo, si es null 2 opciones.
                  m_oFrm.CheckBoxBasico.Checked = False
               End If

            Else 'No hay documentos
               m_oFrm.comboTipoBaremacion.SelectedIndex = -1
               m_oFrm.dtPickerFechaEntrada.Value = Now()
            End If

            ' The MC values come from the Baremacion_Documentos row even though this branch is
            ' gated by the budgets flag. This branch therefore needs that row as well as budget
            ' row 0.
            If m_bHayPresupuestos Then
               m_oFrm.textboxMcPositivo.DecimalNumber = IsNull(.Tables("Baremacion_Documentos").Rows(0).Item("Mc_Positivo"), 0)
               m_oFrm.textboxMcNegativo.DecimalNumber = IsNull(.Tables("Baremacion_Documentos").Rows(0).Item("Mc_Negativo"), 0)
               m_oFrm.textboxMcAnterior.DecimalNumber = IsNull(.Tables("Baremacion_Documentos").Rows(0).Item("Mc_Anterior"), 0)

               m_oFrm.comboModulos.SelectedValue = IsNull(.Tables("BAREMACION_PRESUPUESTOS").Rows(0).Item(ID_MODULO), 0)

               m_oFrm.textboxPmbActual.DecimalNumber = IsNull(.Tables("BAREMACION_PRESUPUESTOS").Rows(0).Item("PMb"), 0)
               m_oFrm.textBoxPmbAplicacion.DecimalNumber = IsNull(.Tables("BAREMACION_PRESUPUESTOS").Rows(0).Item("PMb_Aplicacion"), 0)
               m_oFrm.textBoxPmbEntrada.DecimalNumber = IsNull(.Tables("BAREMACION_PRESUPUESTOS").Rows(0).Item("PMb_Entrada"), 0)
               m_oFrm.textboxCa.DecimalNumber = IsNull(.Tables("BAREMACION_PRESUPUESTOS").Rows(0).Item("Ca"), 0)
               m_oFrm.textboxCaAnual.DecimalNumber = IsNull(.Tables("BAREMACION_PRESUPUESTOS").Rows(0).Item("Ca_Anual"), 0)

            Else 'No hay documento nuevo (sólo doc de conf..)
               ' With no budget, every MC, PMB and CA box is blanked and no module stays selected.
               m_oFrm.textboxMcPositivo.Text = ""
               m_oFrm.textboxMcNegativo.Text = ""
               m_oFrm.textboxMcAnterior.Text = ""

               m_oFrm.comboModulos.SelectedIndex = -1

               m_oFrm.textboxPmbActual.Text = ""
               m_oFrm.textBoxPmbAplicacion.Text = ""
               m_oFrm.textBoxPmbEntrada.Text = ""
               m_oFrm.textboxCa.Text = ""
               m_oFrm.textboxCaAnual.Text = ""
            End If

            'Honorarios calculados
            If m_bHayHonorarios Then
               ' Fees and motive come from row 0 of Baremacion_Honorarios.
               m_oFrm.textboxHonorariosFinales.DecimalNumber = IsNull(.Tables("Baremacion_Honorarios").Rows(0).Item("Honorarios_Finales"), 0)
               m_oFrm.textboxHonorariosReales.DecimalNumber = IsNull(.Tables("Baremacion_Honorarios").Rows(0).Item("Honorarios_Reales"), 0)
               m_oFrm.textboxHonorariosRec.DecimalNumber = IsNull(.Tables("Baremacion_Honorarios").Rows(0).Item("Honorarios_Referencia"), 0)
               m_oFrm.comboMotivo.SelectedValue = IsNull(.Tables("Baremacion_Honorarios").Rows(0).Item("Id_Motivo"), 0)
            Else
               ' The reference fee's numeric value is zeroed before its text is cleared, because
               ' MostrarDetalleCalculo tests that numeric value to decide whether to show the
               ' detail label.
               m_oFrm.textboxHonorariosRec.DecimalNumber = 0
               m_oFrm.textboxHonorariosFinales.Text = ""
               m_oFrm.textboxHonorariosReales.Text = ""
               m_oFrm.textboxHonorariosRec.Text = ""
               m_oFrm.comboMotivo.SelectedIndex = -1

            End If

            'El número de viviendas es obligatorio o no.
            If m_bObligatorioEspecificarViviendas Then
               ' NotMandatory is the edition mode used here to make a field required. Under
               ' TORNERA, requiring housing counts also requires PEM.
               m_oFrm.textboxNumeroViviendas.CurrentEditionMode = Gui.EditionModes.NotMandatory
               If TORNERA Then  'visado reducido
                  m_oFrm.TextBoxPem.CurrentEditionMode = Gui.EditionModes.NotMandatory
               End If
            Else
               m_oFrm.textboxNumeroViviendas.CurrentEditionMode = Gui.EditionModes.None
            End If

            'El número de PEM y viviendas es obligatorio o no.
            If m_bObligatorioEspecificarPEM Then
               ' This block runs after the housing block and always sets the PEM mode. So with
               ' TORNERA and required housing but PEM not required, PEM ends up as None,
               ' overriding the assignment above.
               m_oFrm.TextBoxPem.CurrentEditionMode = Gui.EditionModes.NotMandatory
            Else
               m_oFrm.TextBoxPem.CurrentEditionMode = Gui.EditionModes.None
            End If

         End With

         ' The economic-data menu and the basic-visado checkbox are evaluated only after all
         ' controls above have been filled.
         ComprobarMenuDatosEconomicosVisado()
         ComprobarMostrarCheckBoxVisadoBasicoPrevio()

         'Reactivamos el flicker
         m_oFrm.ResumeLayout()

      Catch ex1 As LogSavedException
         Throw ex1
      Catch ex As Exception
         SaveErrorInRemoteLogFile(ex)
         Throw New LogSavedException

      End Try
   End Sub

   'Setteamos las cajas de texto con importe para que acepten metricas con décimas.
   Private Sub SetDecimalTextbox()
      Try
         ' Nine amount boxes are switched to store decimal numbers; the CA boxes are not changed
         ' here.
         m_oFrm.textboxHonorariosFinales.StoreDecimalNumber = True
         m_oFrm.textboxHonorariosReales.StoreDecimalNumber = True
         m_oFrm.textboxHonorariosRec.StoreDecimalNumber = True
         m_oFrm.textboxMcPositivo.StoreDecimalNumber = True
         m_oFrm.textboxMcAnterior.StoreDecimalNumber = True
         m_oFrm.textboxMcNegativo.StoreDecimalNumber = True
         m_oFrm.textboxPmbActual.StoreDecimalNumber = True
         m_oFrm.textBoxPmbAplicacion.StoreDecimalNumber = True
         m_oFrm.textBoxPmbEntrada.StoreDecimalNumber = True

      Catch ex1 As LogSavedException
         Throw ex1
      Catch ex As Exception
         SaveErrorInRemoteLogFile(ex)
         Throw New LogSavedException()

      End Try
   End Sub

#End Region

#Region "Eventos públicos"
   ''' <summary>
   ''' Antes de eliminar el conjunto de filas, primero habrá que ver si es superficie o planta para saber si los hijos se tienen que marcar para borrar
   ''' Esta rutina es llamada desde el FORM al recibir el evento OnBeforeRemoveConsecutiveRows del grid
   ''' </summary>
   ''' <remarks></remarks>
   Public Sub PreparaParaEliminarFilasConsecutivasEnVistaPlantas(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowRangeEventArgs)
      Try

         ' The removed row range is passed on only while the floors view is active. In the other
         ' view the event has no effect here.
         If m_bVistaPlantasActiva Then
            m_oSuperficiesTransformacion.MarcaSuperficiesParaEliminar(e.From, e.To)
         End If

      Catch ex1 As LogSavedException
         Throw ex1
      Catch ex As Exception
         SaveErrorInRemoteLogFile(ex)
         Throw New LogSavedException()

      End Try
   End Sub
#End Region

#Region "Configuraciones"

   'Rellena el grid de fases con el nombre corto de la fase.
   Private Sub RellenarGridFases(ByVal dTable As DataTable)
      Try
         ' Makes the phase grid read-only by turning off add, edit and remove before binding it to
         ' the given table.
         With m_oFrm.GridFases
            'Desactivamos el fliker
            .SuspendLayout()

            'DatosbinderDatos
            .EnableAddNew = False
            .EnableEdit = False
            .EnableRemove = False
            .Bind(dTable)

            ' Cell types are set for binder columns 0 through 7. Columns 2 and 3 are combos over
            ' the same phase table.
            .SetColumnCellType(0, Gui.Forms.WinDataGrid.CellTypes.TextBox)
            .SetColumnCellType(1, Gui.Forms.WinDataGrid.CellTypes.TextBox)
            .SetColumnCellType(2, Gui.Forms.WinDataGrid.CellTypes.ComboBox) 'oFase
            .SetColumnCellType(3, Gui.Forms.WinDataGrid.CellTypes.ComboBox) 'oFase
            .SetColumnCellType(4, Gui.Forms.WinDataGrid.CellTypes.CheckBox)
            .SetColumnCellType(5, Gui.Forms.WinDataGrid.CellTypes.TextBox)
            .SetColumnCellType(6, Gui.Forms.WinDataGrid.CellTypes.TextBox) 'Numero Viviendas
            .SetColumnCellType(7, Gui.Forms.WinDataGrid.CellTypes.TextBox) 'Numero Viviendas coef
            ' Columns 5 and 7 use the monetary format and column 6 uses the coefficient format.
            .Binder.InternalColumns(7).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA
            .Binder.InternalColumns(5).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA
            .Binder.InternalColumns(6).StyleInfo.Format = FORMATO_GRID_CELDA_CoeficienteC

            ' None of the eight columns can be clicked, which matches the grid's read-only setup.
            .Binder.InternalColumns(0).StyleInfo.Clickable = False
            .Binder.InternalColumns(1).StyleInfo.Clickable = False
            .Binder.InternalColumns(2).StyleInfo.Clickable = False
            .Binder.InternalColumns(3).StyleInfo.Clickable = False
            .Binder.InternalColumns(4).StyleInfo.Clickable = False
            .Binder.InternalColumns(5).StyleInfo.Clickable = False
            .Binder.InternalColumns(6).StyleInfo.Clickable = False
            .Binder.InternalColumns(7).StyleInfo.Clickable = False


            ' Both combo columns store Id_Fase as their value. Column 2 shows the full phase name
            ' and column 3 shows the short name.
            .Binder.InternalColumns(2).StyleInfo.DataSource = m_dSetTipos.Tables(TIPOS_FASES)
            .Binder.InternalColumns(2).StyleInfo.DisplayMember = m_dSetTipos.Tables(TIPOS_FASES).Columns(NOMBRE).ColumnName
            .Binder.InternalColumns(2).StyleInfo.ValueMember = m_dSetTipos.Tables(TIPOS_FASES).Columns("Tipos_Fases_Edificacion.Id_Fase").ColumnName

            .Binder.InternalColumns(3).StyleInfo.DataSource = m_dSetTipos.Tables(TIPOS_FASES)
            .Binder.InternalColumns(3).StyleInfo.DisplayMember = m_dSetTipos.Tables(TIPOS_FASES).Columns(NOMBRE_CORTO).ColumnName
            .Binder.InternalColumns(3).StyleInfo.ValueMember = m_dSetTipos.Tables(TIPOS_FASES).Columns("Tipos_Fases_Edificacion.Id_Fase").ColumnName

            'Ocultamos las columnas de los ids
            .SetColHidden(1, 2, True)

            'Quitamos el formateo automatico de tamaño del grid.
            .AllowResizeToFit = False
            ' Width and hide calls use grid column numbers. With the one-column offset the
            ' validators use, grid column 8 is binder column 7.
            .SetColWidth(3, 3, 180)
            .SetColWidth(6, 6, 50)
            .SetColWidth(5, 5, 30)
            .SetColWidth(4, 4, 50)
            .SetColWidth(8, 8, 85)

            ' Captions are applied from the shared resource manager after the columns are
            ' configured.
            .ChangeLanguage(Generic.Resources.ResourcesPool.Manager)

            'Activamos el fliker
            .ResumeLayout()

         End With

      Catch ex1 As LogSavedException
         Throw ex1
      Catch ex As Exception
         SaveErrorInRemoteLogFile(ex)
         Throw New LogSavedException
      End Try
   End Sub

#End Region

End Class
