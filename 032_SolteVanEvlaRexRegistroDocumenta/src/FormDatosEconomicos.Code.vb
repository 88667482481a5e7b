Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Entidades
Imports Generic.Resources
Imports Generic.DataManager.ObjectManager
Imports System.Text
Imports Generic.Databases
Imports Generic.Log.Client.LogClient
Imports Generic.Log
Imports Generic.Security
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.EvlaRex.Seguridad


Partial Public Class FormDatosEconomicosCode


#Region "Declaraciones"


    'tablas


    'Formatos tipos para celdas

#End Region

#Region "Métodos rellenar grid"


    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''   Rellena el grid del formulario con la información pasada en el DataTable.
    ''' </summary>
    ''' <param name="dTable">DataTable para utilizar como origen de datos.</param>
    ''' -----------------------------------------------------------------------------
    ''' 
    Private Sub RellenarGridConceptos(ByVal dTable As DataTable)
        ' Errors already logged (LogSavedException) are rethrown as they are so they are logged
        ' only once. Any other error is sent to the remote log and replaced by a fresh
        ' LogSavedException, so callers never see the original exception.
        Try

            Dim i As Integer


            With m_oForm.GridConceptos
                .SuspendLayout()
                .BeginUpdate()
                'Rellenamos el origen de datos
                .EnableAddNew = False
                .EnableEdit = False
                .EnableRemove = False

                .Binder.DataSource = dTable

                'Desactivamos las líneas verticales y horizontales
                .Properties.DisplayHorzLines = False
                .Properties.DisplayVertLines = False

                'Ocultamos la 1ª columna del grid
                .SetColHidden(0, 0, True)


                'Configuramos el relleno de las celdas para que se registre un sólo clic
                .BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
                .BackColor = System.Drawing.Color.White
                For i = 0 To .Binder.InternalColumns.Count - 1
                    .Binder.InternalColumns(i).StyleInfo.Clickable = True

                    'Ponemos las columnas de solo lectura
                    .Binder.InternalColumns(i).StyleInfo.ReadOnly = True

                    'Poning el grid en prot Gui.Forms.WinDataGrid para que el estilo de selección sea distinto
                    .SetColumnCellType(i, Gui.Forms.WinDataGrid.CellTypes.DropDownGrid)
                Next

                'Ocultamos las columnas que no necesitamos
                '---------------------------------------
                .SetColHidden(1, .Binder.InternalColumns.Count, True)

                'las mostramos el número del concepto, el concepto económico, IRPf y iva
                .SetColHidden(8, 15, False)

                'Ocultamos la columna de iva soportido y deducible
                .SetColHidden(11, 11, True)

                'la columna justificado y la estación
                .SetColHidden(17, 17, True)

                ' Columns 14 to 16 are shown only once the concepts are generated. The width of
                ' column 8 is the same in both branches.
                If m_bConceptosEconomicosGenerados Then
                    'la columna testeada
                    .ShowHandCursor = True
                    .SetColWidth(16, 16, 70)
                    .SetColHidden(16, 16, False)
                    .SetColHidden(15, 15, False)
                    .SetColHidden(14, 14, False)
                    'la alucnosidad
                    .SetColWidth(8, 8, 190)
                Else
                    'si están generados las columnas: testeada, honorarios previos y toolbox para adjuntar 
                    .ShowHandCursor = False
                    .SetColHidden(16, 16, True)
                    .SetColHidden(15, 15, True)
                    .SetColHidden(14, 14, True)
                    'la alucnosidad
                    .SetColWidth(8, 8, 190)
                End If

                'Establecemos formato a las celdas  de importe e iva  y Irpf
                .Binder.InternalColumns(9).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA_EDICION
                .Binder.InternalColumns(11).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA_EDICION

                .Binder.InternalColumns(12).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA

                .Binder.InternalColumns(13).StyleInfo.Format = FORMATO_GRID_CELDA_DATE

                'Establecemos anchos de columna

                .SetColWidth(9, 9, 185)
                .SetColWidth(14, 14, 50)
                .SetColWidth(15, 15, 20)

                .SetColWidth(12, 12, 60)
                .SetColWidth(13, 13, 85)
                .SetColWidth(10, 10, 65)


                'Refrescamos el cambio de idioma
                .ChangeLanguage(ResourcesPool.Manager)

                .EndUpdate(True)
                .ResumeLayout()

                'solo si este tortafen permite el envio y la recepcion se muestran los catachos
                If ComponentesDeServidor.Constantes.TORNERA = False Then

                    If m_bConceptosEconomicosGenerados Then
                        .SetColWidth(20, 20, 20)
                        .SetColHidden(20, 20, False)
                    End If

                End If


            End With

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    ''' <summary>
    ''' Same layout steps as RellenarGridConceptos, but columns 7 to 15 are shown, with column
    ''' headers and edit formats on 9 to 11.
    ''' </summary>
    Private Sub RellenarGridConceptosMinutas(ByVal dTable As DataTable)
        Try

            Dim i As Integer

            With m_oForm.GridConceptosMinutas
                .SuspendLayout()
                .BeginUpdate()
                'Rellenamos el origen de datos
                .EnableAddNew = False
                .EnableEdit = False
                .EnableRemove = False

                .Binder.DataSource = dTable
                .ChangeLanguage(Generic.Resources.ResourcesPool.Manager)
                'Desactivamos las líneas verticales y horizontales
                .Properties.DisplayHorzLines = False
                .Properties.DisplayVertLines = False

                'Ocultamos la 1ª columna del grid
                .SetColHidden(0, 0, True)


                'Configuramos el relleno de las celdas para que se registre un sólo clic
                .BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
                .BackColor = System.Drawing.Color.White
                For i = 0 To .Binder.InternalColumns.Count - 1

                    .Binder.InternalColumns(i).StyleInfo.Clickable = True

                    'Ponemos las columnas de solo lectura
                    .Binder.InternalColumns(i).StyleInfo.ReadOnly = True

                    'Poning el grid en prot Gui.Forms.WinDataGrid para que el estilo de selección sea distinto
                    .SetColumnCellType(i, Gui.Forms.WinDataGrid.CellTypes.DropDownGrid)

                Next

                'Ocultamos las columnas que no necesitamos
                '---------------------------------------
                .SetColHidden(1, .Binder.InternalColumns.Count, True)


                'mostramos las columnas concepto y las de estado
                .SetColHidden(7, 15, False)

                If m_bConceptosEconomicosGenerados Then
                    .ShowHandCursor = True
                    .SetColHidden(16, 16, False)
                    .SetColWidth(16, 16, 70)
                    .SetColHidden(15, 15, False)
                    .SetColHidden(14, 14, False)
                    .SetColWidth(8, 8, 120)
                    .SetColWidth(7, 7, 130)
                Else
                    .ShowHandCursor = False
                    .SetColHidden(16, 16, True)
                    .SetColHidden(15, 15, True)
                    .SetColHidden(14, 14, True)
                    ' Sets columns 7 and 8 to 200, then column 8 to 170, so the net result is 7 at
                    ' 200 and 8 at 170. Swapping the two calls would leave 8 at 200.
                    .SetColWidth(7, 8, 200)
                    .SetColWidth(8, 8, 170)
                End If


                'Establecemos formato a las celdas  de importe e iva  y Irpf
                .Binder.InternalColumns(9).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA_EDICION
                .Binder.InternalColumns(10).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA_EDICION
                .Binder.InternalColumns(11).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA_EDICION

                .Binder.InternalColumns(12).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA

                .Binder.InternalColumns(13).StyleInfo.Format = FORMATO_GRID_CELDA_DATE


                'establecemos anchos de las columnas
                .SetColWidth(9, 9, 85)

                .SetColWidth(14, 14, 50)
                .SetColWidth(15, 15, 20)

                .SetColWidth(11, 11, 60)

                .SetColWidth(12, 12, 60)
                .SetColWidth(13, 13, 80)
                .SetColWidth(10, 10, 70)
                .Properties.ColHeaders = True

                .Refresh()
                .EndUpdate(True)
                .ResumeLayout()
            End With

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region
    Private Sub CargarTablasTipos() 'para traernos las descripciones e id's de los tipos de gestión_cobro existentes
        Try
            m_oCache = New CacheBDCliente
            m_dSetTipos = New DataSet

            Dim language As LanguagesClass.Languages = ResourcesPool.ActualLanguage
            m_oCache.DameTablaEnIdioma(m_dSetTipos, TIPOS_GESTION_COBRO, ID_GESTION_COBRO, language)
            m_oCache.DameTablaEnIdioma(m_dSetTipos, TIPOS_CONCEPTOS_ECONOMICOS, ID_TIPO_CONCEPTO, language)
            ' IRPF rates are read untranslated, unlike the other lookups; the filter keeps only
            ' rows with no end date (the current rates), sorted by percentage.
            m_oCache.DameTabla(m_dSetTipos, TIPOS_IRPF, "Fecha_Final is null order by Porcentaje")
            m_oCache.DameTablaEnIdioma(m_dSetTipos, TIPOS_CANAL, ID_CANAL, language)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            ' The cache lives only while the lookups load, so any later use of m_oCache must
            ' create a new one.
            m_oCache = Nothing
        End Try
    End Sub 'cargamos las tablas que contiene los últimos tipos de gestión_cobro y de conceptos existentes, para ello creamos un objeto de tipo caché que nos dará en base a lautilización de las tablas que se eleccione las más recientes rellenando el conjunto de datos que le pasemos

    Private Sub CambiarIdiomaDescripcionesGrid()
        'este metodo sirve para configurar los combos de cada grid a partir de las tablas de tipos cargadas de la bd

        Try

            'Se configura el combo del grid de colegiados , asociado al tipo de gestión cobro
            With m_oForm.GridColegiadosInfo
                'indicamos el combo a visualizar al editar la celda.
                'Solo se puede hacer si el grid contiene datos , asi que antes se comprobará que lo contiene o no. 
                If Not IsNothing((.Binder.DataSource)) Then
                    ' Needs CargarTablasTipos to have run first, since m_dSetTipos is read here.
                    ' Grids with no DataSource are skipped, so call this again after binding to
                    ' get the combos.
                    .Binder.InternalColumns(7).StyleInfo.DataSource = m_dSetTipos.Tables(TIPOS_GESTION_COBRO)
                    .Binder.InternalColumns(7).StyleInfo.DisplayMember = m_dSetTipos.Tables(TIPOS_GESTION_COBRO).Columns(NOMBRE).ColumnName
                    ' The value member is found by its table-qualified column name. If the loaded
                    ' table names the column otherwise, Columns returns Nothing and reading
                    ' ColumnName throws.
                    .Binder.InternalColumns(7).StyleInfo.ValueMember = m_dSetTipos.Tables(TIPOS_GESTION_COBRO).Columns("Tipos_Gestion_cobro.Id_Gestion_Cobro").ColumnName
                    .Refresh()
                End If
            End With


            With m_oForm.GridConceptosEditables
                'indicamos el combo a visualizar al editar la celda.
                'Solo se puede hacer si el grid contiene datos , asi que antes se comprobará que lo contiene o no. 
                If Not IsNothing((.Binder.DataSource)) Then
                    .Binder.InternalColumns(8).StyleInfo.DataSource = m_dSetTipos.Tables(TIPOS_CONCEPTOS_ECONOMICOS)
                    .Binder.InternalColumns(8).StyleInfo.DisplayMember = m_dSetTipos.Tables(TIPOS_CONCEPTOS_ECONOMICOS).Columns(NOMBRE).ColumnName
                    .Binder.InternalColumns(8).StyleInfo.ValueMember = m_dSetTipos.Tables(TIPOS_CONCEPTOS_ECONOMICOS).Columns("Tipos_Conceptos_Economicos.Id_Tipo_Concepto").ColumnName
                    .Refresh()
                End If
            End With

            With m_oForm.GridConceptos
                'indicamos el combo a visualizar al editar la celda.
                'Solo se puede hacer si el grid contiene datos , asi que antes se comprobará que lo contiene o no. 
                If Not IsNothing((.Binder.DataSource)) Then
                    .Binder.InternalColumns(8).StyleInfo.DataSource = m_dSetTipos.Tables(TIPOS_CONCEPTOS_ECONOMICOS)
                    .Binder.InternalColumns(8).StyleInfo.DisplayMember = m_dSetTipos.Tables(TIPOS_CONCEPTOS_ECONOMICOS).Columns(NOMBRE).ColumnName
                    .Binder.InternalColumns(8).StyleInfo.ValueMember = m_dSetTipos.Tables(TIPOS_CONCEPTOS_ECONOMICOS).Columns("Tipos_Conceptos_Economicos.Id_Tipo_Concepto").ColumnName
                    .Refresh()
                End If
            End With

            With m_oForm.GridConceptosMinutas
                'indicamos el combo a visualizar al editar la celda.
                'Solo se puede hacer si el grid contiene datos , asi que antes se comprobará que lo contiene o no. 
                If Not IsNothing((.Binder.DataSource)) Then
                    .Binder.InternalColumns(8).StyleInfo.DataSource = m_dSetTipos.Tables(TIPOS_CONCEPTOS_ECONOMICOS)
                    .Binder.InternalColumns(8).StyleInfo.DisplayMember = m_dSetTipos.Tables(TIPOS_CONCEPTOS_ECONOMICOS).Columns(NOMBRE).ColumnName
                    .Binder.InternalColumns(8).StyleInfo.ValueMember = m_dSetTipos.Tables(TIPOS_CONCEPTOS_ECONOMICOS).Columns("Tipos_Conceptos_Economicos.Id_Tipo_Concepto").ColumnName
                    .Refresh()
                End If
            End With

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Only DBNull counts as null; Nothing is returned unchanged. The result is a String, so a
    ''' numeric default such as 0 comes back as "0" and is converted again by the target column.
    ''' </summary>
    Private Function IsNull(objeto As Object, ValorSiEsNulo As String) As String
        'este método comprueba si el objeto pasado es nulo o no y en caso de que lo sea devolverá el valor de ValorsiEsNulo y si no lo es , devolverá el propio valor del objeto

        If IsDBNull(objeto) = False Then
            Return objeto
        Else
            Return ValorSiEsNulo
        End If
    End Function

    Private Sub ConfigurarToolTip()

        Try

            ' Every "linea" in the resource text becomes "minuta"; VB Replace compares case by
            ' case by default, so "Linea" is left as it is.
            m_oForm.ToolTipEco.SetToolTip(m_oForm.WinLinkLabelEliminarLinea, Utilidades.FormateoToolTip(Replace(ResourcesPool.GetString("TextExplicacionEliminarLineaGrid"), "linea", "minuta")))
            ' AutoPopDelay is in milliseconds: 30000 keeps the tip visible for 30 seconds.
            m_oForm.ToolTipEco.AutoPopDelay = 30000
            m_oForm.ToolTipEco.Active = True

        Catch ex As Exception
            'No se añade aviso porque no es critico
        End Try

    End Sub


    ''' <summary>
    ''' Rebuilds m_dTableMinutasInfo from scratch on every call, dropping any earlier rows. Needs
    ''' m_dSetConceptosInfo to hold the Conceptos_Economicos_Info_Minutas table.
    ''' </summary>
    Private Function CreaYRellenaTablaMinutasInfo()
        'Este objeto se usa para consultar qué colegiados participan en el estudio como
        'encargantes para generar una minuta automática a cada uno de ellos

        Try

            'Creamos la tabla
            m_dTableMinutasInfo = New DataTable
            m_dTableMinutasInfo.Columns.Add("id_entidad_emisora", Type.GetType("System.Int32"))
            m_dTableMinutasInfo.Columns.Add("id_entidad_destino", Type.GetType("System.Int32"))
            m_dTableMinutasInfo.Columns.Add("Importe", Type.GetType("System.Double"))
            ' Id_Irpf is a Byte column, so any value outside 0 to 255 fails on conversion.
            m_dTableMinutasInfo.Columns.Add(ID_IRPF, Type.GetType("System.Byte"))
            m_dTableMinutasInfo.Columns.Add("Estatus", Type.GetType("System.String"))
            m_dTableMinutasInfo.Columns.Add("id_concepto", Type.GetType("System.Int32"))
            m_dTableMinutasInfo.Columns.Add("Iva", Type.GetType("System.Double"))
            m_dTableMinutasInfo.Columns.Add("Irpf", Type.GetType("System.Double"))
            m_dTableMinutasInfo.Columns.Add("Descripcion", Type.GetType("System.String"))
            m_dTableMinutasInfo.Columns.Add("id_tipo_concepto", Type.GetType("System.Int32"))
            m_dTableMinutasInfo.Columns.Add("id_expediente", Type.GetType("System.Int32"))
            m_dTableMinutasInfo.Columns.Add("id_documento", Type.GetType("System.Int32"))

            ' DataTable column lookup ignores case, so "importe" and "id_irpf" resolve to the
            ' columns added above as "Importe" and Id_Irpf.
            m_dTableMinutasInfo.Columns("importe").AllowDBNull = False
            m_dTableMinutasInfo.Columns("id_entidad_emisora").AllowDBNull = False
            m_dTableMinutasInfo.Columns("id_entidad_destino").AllowDBNull = False
            m_dTableMinutasInfo.Columns("id_irpf").AllowDBNull = False

            RellenaTablaMinutasInfo(m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Minutas"))


            ' Marks every copied row as Unchanged, so later change tracking starts from the loaded
            ' state.
            m_dTableMinutasInfo.AcceptChanges()


        Catch new_ex As LogSavedException
            Throw new_ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    Private Function RellenaTablaMinutasInfo(ByVal dTableSource As DataTable)

        Dim i As Integer
        Dim oRow As DataRow

        Try
            'Vamos rellenando la tabla
            With dTableSource
                ' Copies one row per source row with no de-duplication; repeated member/client
                ' pairs are found by CompruebaExistenColegiadosEncargantesRepetidosEnMinutas.
                For i = 0 To .Rows.Count - 1


                    oRow = m_dTableMinutasInfo.NewRow

                    oRow.Item("id_entidad_emisora") = .Rows(i).Item("id_entidad_emisora")
                    oRow.Item("id_entidad_destino") = .Rows(i).Item("id_entidad_destino")
                    oRow.Item("importe") = .Rows(i).Item("importe")
                    ' Only id_Irpf gets a default; importe, id_entidad_emisora and
                    ' id_entidad_destino have AllowDBNull = False, so a DBNull in any of them
                    ' makes Rows.Add throw.
                    oRow.Item(ID_IRPF) = IsNull(.Rows(i).Item("id_Irpf"), 0)
                    oRow.Item("estatus") = .Rows(i).Item("estatus")
                    oRow.Item("id_concepto") = .Rows(i).Item("id_concepto")
                    oRow.Item("iva") = .Rows(i).Item("iva")
                    oRow.Item("Irpf") = .Rows(i).Item("irpf")
                    oRow.Item("descripcion") = .Rows(i).Item("descripcion")
                    oRow.Item("id_tipo_concepto") = .Rows(i).Item("id_tipo_concepto")
                    oRow.Item("id_expediente") = .Rows(i).Item("id_expediente")
                    oRow.Item("id_documento") = .Rows(i).Item("id_documento")
                    m_dTableMinutasInfo.Rows.Add(oRow)
                Next
            End With


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    Private Function CompruebaExisteColegiadoEncargante(ByVal iIdEntidadColegiado As Integer, ByVal iIdEntidadEncargante As Integer) As Boolean
        Dim oRows As DataRow()
        Try
            'Obtenemos las filas             

            oRows = m_dTableMinutasInfo.Select("id_entidad_emisora=" & iIdEntidadColegiado.ToString & " and  id_entidad_destino=" & iIdEntidadEncargante.ToString)


            If oRows.GetLength(0) > 0 Then
                Return True
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    Private Function CompruebaExistenColegiadosEncargantesRepetidosEnMinutas() As Boolean
        'Este método mira si ya está metido en la tabla m_dTableMinutasInfo el colegiado y encargante que nos están pasando

        Dim i As Integer
        Dim j As Integer
        Try
            ' A repeat needs at least two rows, so with 0 or 1 the result stays False.
            If m_dTableMinutasInfo.Rows.Count > 1 Then
                Dim iIdEntidad As Integer
                Dim iIdEntidadEncargante As Integer
                Dim oRows As DataRow()
                'Recorremos todos los colegiados
                For i = 0 To m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Colegiados").Rows.Count - 1
                    iIdEntidad = CType(m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Colegiados").Rows(i).Item("id_entidad"), Integer)

                    'Recorremos todos los encargantes
                    For j = 0 To m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Encargantes").Rows.Count - 1
                        iIdEntidadEncargante = CType(m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Encargantes").Rows(j).Item("id_encargante"), Integer)

                        'Obtenemos las filas
                        oRows = m_dTableMinutasInfo.Select("id_entidad_emisora=" & iIdEntidad.ToString & " and  id_entidad_destino=" & iIdEntidadEncargante.ToString)

                        If oRows.GetLength(0) > 1 Then
                            CompruebaExistenColegiadosEncargantesRepetidosEnMinutas = True
                        End If
                    Next
                Next
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try


    End Function
    ''' <summary>
    ''' Needs m_dTableMinutasInfo to be built first; otherwise Select is called on Nothing.
    ''' </summary>
    Private Sub ActualizadTableGestionCobroColegiados()
        'recorremos el m_dSetConceptosInfo hasta llegar a la tabla de colegiados , y para cada uno iremos mirando si /tiene o no minuta, seteando su columna gestión de cobro liberal o no liberal


        Try
            Dim i As Integer
            Dim iIdEntidad As Integer
            Dim rowList() As DataRow
            'Recorremos todos los colegiados
            For i = 0 To m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Colegiados").Rows.Count - 1
                iIdEntidad = CType(m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Colegiados").Rows(i).Item("id_entidad"), Integer)

                'buscamos si está en la tabla de la minutas
                rowList = m_dTableMinutasInfo.Select("id_entidad_emisora=" & iIdEntidad.ToString & " ")

                If Not rowList.GetLength(0) > 0 Then
                    'No está

                    m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Colegiados").Rows(i).Item(7) = 1

                Else
                    m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Colegiados").Rows(i).Item(7) = 2

                End If


            Next
            'actualizamos el grid de colegiados
            m_oForm.GridColegiadosInfo.Refresh()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub


End Class
