Imports Generic.Resources.ResourcesPool
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports Gui.Forms
Imports Syncfusion.Windows.Forms.Grid
Imports SolteVan.EvlaRex.Entidades

Partial Public Class FormDatosTecnicosCode

#Region "Constantes y atributos"

#End Region

#Region "Métodos   Privados"
    ''' <summary>
    ''' Rellena los campos del formulario con los datos técnicos cargados desde la BBDD.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CargaDatosTecnicos()
        Try

            If m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows.Count > 0 Then
                ' A null field leaves its text box as it was; only a missing row clears all four.
                If (m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0).Item("PEM") IsNot System.DBNull.Value) Then m_oFrm.txtPEM.Text = CStr(m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0).Item("PEM"))
                If (m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0).Item("Numero_Viviendas") IsNot System.DBNull.Value) Then m_oFrm.txtNumeroViviendas.Text = CStr(m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0).Item("Numero_Viviendas"))
                If (m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0).Item("Numero_Viviendas_Afectadas") IsNot System.DBNull.Value) Then m_oFrm.txtNumeroViviendasAfectadas.Text = CStr(m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0).Item("Numero_Viviendas_Afectadas"))
                If (m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0).Item("Superficie") IsNot System.DBNull.Value) Then m_oFrm.txtSuperficie.Text = CStr(m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0).Item("Superficie"))
            Else
                m_oFrm.txtSuperficie.Text = ""
                m_oFrm.txtPEM.Text = ""
                m_oFrm.txtNumeroViviendas.Text = ""
                m_oFrm.txtNumeroViviendasAfectadas.Text = ""
            End If


            If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows.Count > 0 Then
                If (m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Dificultad") IsNot System.DBNull.Value) Then m_oFrm.txtCdv.Text = CStr(m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Dificultad"))
                If (m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Dificultad_Final") IsNot System.DBNull.Value) Then m_oFrm.txtCdvFinal.Text = CStr(m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Dificultad_Final"))
                If (m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Precio") IsNot System.DBNull.Value) Then m_oFrm.txtPrecio.Text = CStr(m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Precio"))
                If (m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Precio_Final") IsNot System.DBNull.Value) Then m_oFrm.txtPrecioFinal.Text = CStr(m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Precio_Final"))

                If (m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Id_Motivo") IsNot System.DBNull.Value) Then
                    m_oFrm.comboMotivo.SelectedValue = m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Id_Motivo")
                    m_oFrm.labelMotivo.Visible = True
                Else
                    m_oFrm.comboMotivo.SelectedValue = Nothing
                    m_oFrm.labelMotivo.Visible = False
                End If
            Else
                m_oFrm.txtCdv.DecimalNumber = 0
                m_oFrm.txtPrecioFinal.DecimalNumber = 0
                m_oFrm.txtCdvFinal.DecimalNumber = 0
                m_oFrm.txtPrecio.DecimalNumber = 0
                m_oFrm.txtCdv.Text = ""
                m_oFrm.txtPrecioFinal.Text = ""
                m_oFrm.txtCdvFinal.Text = ""
                m_oFrm.txtPrecio.Text = ""
                m_oFrm.comboMotivo.SelectedValue = Nothing
            End If

            ' Also covers the branch with no fee row, where the label is not set otherwise, so it
            ' only shows with a selected motive.
            If m_oFrm.comboMotivo.SelectedValue Is Nothing Then
                m_oFrm.labelMotivo.Visible = False
            End If

        Catch ex As LogSavedException
            ' An exception already logged passes through; any other is logged here and replaced,
            ' so each error is logged once.
            Throw ex
        Catch Exc As Exception
            LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Creamos el dataTable adaptado a pasar al grid 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub TransformaDataSetSuperficies()
        Try
            Dim oRowOrigen As DataRow
            Dim oRowDestino As DataRow
            Dim oView As DataView
            Dim i As Integer
            Dim iFilaIdentificador As Integer
            Dim sUsoCodigo As String

            ' Creamos la tabla y las columnas de colores sobre la que se enlazará el grid
            ' ****************************************************************************
            m_dtDatosTecnicosAdaptado = m_dSetDatosTecnicos.Tables(TABLA_SUPERFICIES).Clone

            ' Rows are added with this constraint enforced, so a source row with null in column 9
            ' or 10 makes Rows.Add throw.
            m_dtDatosTecnicosAdaptado.Columns(10).AllowDBNull = False
            m_dtDatosTecnicosAdaptado.Columns(9).AllowDBNull = False

            ' Columnas dinámicas para cada uso.
            ' ***********************************
            For Each sUsoCodigo In m_UsosActivos
                m_dtDatosTecnicosAdaptado.Columns.Add(sUsoCodigo, Type.GetType("System.Double"))
            Next

            ' Volcamos la información del dataset a una forma adecuada para enlazar con el grid
            ' **********************************************************************************
            iFilaIdentificador = -1
            ' Source rows with the same Id_Fila_Transformacion merge into one grid row with one
            ' column per use, so rows must arrive grouped by that id; a split group gives two grid
            ' rows. Example: (5, V, 120), (5, C, 30), (6, V, 80) give row 5 with V=120 and C=30,
            ' and row 6 with V=80, all other uses 0.
            For Each oRowOrigen In m_dSetDatosTecnicos.Tables(TABLA_SUPERFICIES).Rows

                ' Solo se vuelcan los que no tienen fecha de eliminación
                If oRowOrigen.Item("Fecha_Eliminacion") Is DBNull.Value Then
                    ' Si hemos obtenido un nuevo Identificador consistente con una nueva porción de planta almacenada
                    If CInt(oRowOrigen("Id_Fila_Transformacion")) <> iFilaIdentificador Then
                        ' Volcamos la fila anterior si corresponde
                        If iFilaIdentificador <> -1 Then
                            ' -1 means no row pending yet, so a group is added only once the next
                            ' one starts; the last group is added after the loop.
                            m_dtDatosTecnicosAdaptado.Rows.Add(oRowDestino)
                        End If
                        ' Obtenemos los datos de la nueva fila
                        iFilaIdentificador = CInt(oRowOrigen("Id_Fila_Transformacion"))
                        oRowDestino = m_dtDatosTecnicosAdaptado.NewRow

                        ' Columns 0 to 13 are the fixed source fields; use columns start at 14,
                        ' the same boundary the formatting loop, the use sync and the row check
                        ' rely on.
                        For i = 0 To 13
                            oRowDestino.Item(i) = oRowOrigen.Item(i)
                        Next

                        For Each sUsoCodigo In m_UsosActivos
                            ' For the first row of a group only an active use gets its surface;
                            ' every other use column starts at 0.
                            If sUsoCodigo = oRowOrigen.Item("Uso_Corto") Then
                                oRowDestino.Item(sUsoCodigo) = oRowOrigen.Item("Superficie")
                            Else
                                oRowDestino.Item(sUsoCodigo) = 0
                            End If
                        Next

                    Else
                        ' Later rows of the group write into the column named by Uso_Corto; a use
                        ' that is not active has no column and the assignment throws.
                        oRowDestino.Item(oRowOrigen.Item("Uso_Corto")) = oRowOrigen.Item("Superficie")
                    End If
                End If
            Next

            ' Volcado la última fila tomando como iIdentificador el último leido
            If oRowDestino IsNot Nothing Then

                m_dtDatosTecnicosAdaptado.Rows.Add(oRowDestino)

                ' oRowOrigen here is the last source row read, even one skipped for having a
                ' deletion date, so this id can belong to a row not shown in the grid.
                m_iIdFilaTransformacionUltimo = CInt(oRowOrigen("Id_Fila_Transformacion"))

            End If

            ' Accepting changes marks every built row as unchanged, so later grid edits are the
            ' only pending changes.
            m_dtDatosTecnicosAdaptado.AcceptChanges()

            ' Ordenamos por tipo de planta
            ' ****************************
            oView = m_dtDatosTecnicosAdaptado.DefaultView
            ' Only the default view is sorted; the rows in the table keep their load order.
            oView.Sort = "Id_Tipo_Planta"

        Catch ex As LogSavedException
            Throw ex
        Catch Exc As Exception
            LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Carga el grid de superficies para dotarlo de propiedades que no se pueden asignar desde el diseñador de formularios
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CargarGridSuperficies()
        Try
            Dim i As Integer
            Dim dtTipos As DataTable
            Dim oGrid As WinDataGrid


            oGrid = m_oFrm.GridSuperficies

            ' Layout and painting stay suspended until EndUpdate and ResumeLayout at the end, so
            ' the column setup is drawn once.
            oGrid.SuspendLayout()
            oGrid.BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate)

            ' Enlazamos con el dataSource del grid
            ' ************************************
            oGrid.Bind(dtTipos)
            oGrid.Bind(m_dtDatosTecnicosAdaptado)
            oGrid.BorderStyle = BorderStyle.FixedSingle
            m_oFrm.Refresh()

            ' Propiedades a cargar
            ' *********************

            ' Alto filas.
            oGrid.SetRowHeight(0, 0, 35)

            ' Tipo elementos.
            oGrid.SetColumnCellType(10, WinDataGrid.CellTypes.ComboBox)
            oGrid.SetColumnCellType(11, WinDataGrid.CellTypes.CheckBox)
            oGrid.SetColumnCellType(12, WinDataGrid.CellTypes.CheckBox)

            ' Relativas a columnas
            oGrid.Binder.InternalColumns(9).StyleInfo.HorizontalAlignment = GridHorizontalAlignment.Center
            oGrid.Binder.InternalColumns(11).StyleInfo.HorizontalAlignment = GridHorizontalAlignment.Center
            oGrid.Binder.InternalColumns(12).StyleInfo.HorizontalAlignment = GridHorizontalAlignment.Center

            oGrid.SetColHidden(1, 3, True)
            oGrid.SetColHidden(7, 9, True)
            oGrid.SetColHidden(12, 12, True)

            ' Ocultamos las dos últimas columnas que actualmente utilizamos como identificadores en la relación entre los grids
            oGrid.SetColHidden(13, 13, True)
            oGrid.SetColHidden(14, 14, True)

            ' Ocultamos los campos de plantas totales y bajo rasante que sobran
            oGrid.SetColHidden(4, 5, True)

            ' Enlazamos el combo del tipo de elemento
            oGrid.Binder.InternalColumns(10).StyleInfo.DataSource = m_dSetTipos.Tables(TABLA_TIPOS_PLANTAS)
            oGrid.Binder.InternalColumns(10).StyleInfo.DisplayMember = m_dSetTipos.Tables(TABLA_TIPOS_PLANTAS).Columns("Nombre").ColumnName
            oGrid.Binder.InternalColumns(10).StyleInfo.ValueMember = m_dSetTipos.Tables(TABLA_TIPOS_PLANTAS).Columns("Id_Tipo_Planta").ColumnName
            oGrid.Binder.InternalColumns(10).StyleInfo.CellValueType = Type.GetType("System.Int32")
            oGrid.Binder.InternalColumns(10).StyleInfo.ExclusiveChoiceList = True

            ' Tamaños de columnas
            oGrid.Model.ColWidths(12) = 35
            oGrid.Model.ColWidths(10) = 35
            oGrid.Model.ColWidths(6) = 40
            oGrid.Model.ColWidths(11) = 130
            oGrid.Model.ColWidths(12) = 30

            ' Formateamos las columnas que se corresponden a las superficies de planta por uso
            For i = 14 To oGrid.Binder.InternalColumns.Count - 1
                oGrid.Binder.InternalColumns(i).StyleInfo.Format = FORMATO_GRID_CELDA_SUPERFICIE
            Next

            ' Sin el refresh no enlaza bien usos
            m_oFrm.Refresh()

            oGrid.ChangeLanguage(ResourcesPool.Manager)

            oGrid.EndUpdate(True)
            oGrid.ResumeLayout()
            oGrid = Nothing

        Catch ex As LogSavedException
            Throw ex
        Catch Exc As Exception
            LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Brings m_UsosActivos and the grid columns in line with the uses in dtUsos: missing use
    ''' columns are added, columns of uses no longer present are removed and their source rows get a
    ''' deletion date.
    ''' </summary>
    Private Sub ActualizarUsosEnDataSetSuperficies(ByVal dtUsos As DataTable)
        Try
            Dim oRow As DataRow
            Dim aIdUsosActuales As ArrayList 'Contendrá el id de los usos actuales
            Dim aUsosEliminados As ArrayList 'Contendrá el id de los usos a borrar
            Dim aUsosNuevos As ArrayList 'Contendrá el nombre de los usos cuyas columnas hay que eliminar

            Dim sUso As String
            Dim iUsoId As Integer
            Dim i As Integer

            'Eliminamos los usos que ya no estén activos
            '*********************************************
            aIdUsosActuales = New ArrayList()

            'obtenemos los id de los usos actuales
            For Each oRow In dtUsos.Rows
                ' After this loop and the removal below, m_UsosActivos holds exactly the
                ' Nombre_Corto values of dtUsos: kept uses keep their order and new ones are
                ' appended.
                aIdUsosActuales.Add(oRow.Item("Nombre_Corto"))
                If Not m_UsosActivos.Contains(oRow.Item("Nombre_Corto")) Then
                    m_UsosActivos.Add(oRow.Item("Nombre_Corto"))
                End If

            Next

            ' Removals are collected first and applied afterwards because removing from
            ' m_UsosActivos while enumerating it would throw.
            aUsosEliminados = New ArrayList()

            'buscamos los usos que no estan en la lista de usos actuales
            For Each sUso In m_UsosActivos
                If Not aIdUsosActuales.Contains(sUso) Then
                    aUsosEliminados.Add(sUso)
                End If
            Next

            'eliminamos los usos de la lista de los usos activos
            For Each sUso In aUsosEliminados

                m_UsosActivos.Remove(sUso)

            Next

            'Cargamos las superficies en el DataTable del grid
            '***************************************************

            aUsosNuevos = New ArrayList

            'Cargamos los nuevos valores de superficie
            For Each oRow In m_dtDatosTecnicosAdaptado.Rows
                'Buscamos los usos del grid que ya no están activos
                For i = 14 To m_dtDatosTecnicosAdaptado.Columns.Count - 1

                    'Si el uso del dataTable del grid no está en la tabla de usos, lo eliminamos
                    If Not aIdUsosActuales.Contains(m_dtDatosTecnicosAdaptado.Columns(i).ColumnName) Then

                        'ponemos las superficies para ese uso a 0.
                        'Solo ponemos los usos a 0 si no estan eliminados.
                        If oRow.RowState <> DataRowState.Deleted Then
                            oRow(m_dtDatosTecnicosAdaptado.Columns(i).ColumnName) = 0
                        End If

                        'Añadimos el nombre del uso al array de usosNuevos para mas adelante actualizar el dataset
                        If Not aUsosNuevos.Contains(m_dtDatosTecnicosAdaptado.Columns(i).ColumnName) Then
                            aUsosNuevos.Add(m_dtDatosTecnicosAdaptado.Columns(i).ColumnName)
                        End If
                    End If
                Next
            Next

            'Eliminamos las columnas correspondientes a los usos que ya no están activos
            For i = 0 To aUsosNuevos.Count - 1

                'Eliminamos la columna
                m_dtDatosTecnicosAdaptado.Columns.Remove(aUsosNuevos(i))

                'Obtenemos el ID del uso a partir del nombre
                iUsoId = CInt(m_lUsos.Item(aUsosNuevos.Item(i)))

                'Buscamos en la tabla de superficies 
                For Each oRow In m_dSetDatosTecnicos.Tables(TABLA_SUPERFICIES).Rows
                    If oRow.Item("Id_Uso") = iUsoId Then
                        ' Rows of a use no longer active are not deleted but dated in
                        ' Fecha_Eliminacion, which makes TransformaDataSetSuperficies skip them on
                        ' the next build.
                        oRow.Item("Fecha_Eliminacion") = Now
                    End If
                Next
            Next


            'Buscamos los nuevos usos que hay que añadir
            For i = 0 To m_UsosActivos.Count - 1

                'Si el uso leido de la tabla de usos no está en el dataTable del grid, lo añadimos
                If Not m_dtDatosTecnicosAdaptado.Columns.Contains(m_UsosActivos(i)) Then
                    'añadimos la columna
                    m_dtDatosTecnicosAdaptado.Columns.Add(m_UsosActivos(i), Type.GetType("System.Double"))
                    'establecemos el valor por defecto
                    m_dtDatosTecnicosAdaptado.Columns(m_UsosActivos(i).ToString).DefaultValue = 0

                End If
            Next

        Catch ex As LogSavedException
            Throw ex
        Catch Exc As Exception
            LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Completa los datos del DataSet con toda la información de la tabla Tipos y para los datos que falten por existir inicializalos a valores por defecto (0)
    ''' </summary>
    ''' <param name="sTablaDatos">Nombre de la tabla de datos del DataSet a completar</param>
    ''' <param name="sTablaTipos">Nombre de la tabla de tipos del DataSet a los que se hace referencia</param>
    ''' <param name="sId">Nombre del campo Codigo del que se inicializarán los datos</param>
    ''' <remarks></remarks>
    Private Sub CompletarTablaDatosConTodosLosTipos(ByVal sTablaDatos As String, ByVal sTablaTipos As String, ByVal sId As String)
        Try
            Dim oRowTipos As DataRow
            Dim aRowsDatos() As DataRow
            Dim oRowNuevo As DataRow
            Dim scriterio As String

            For Each oRowTipos In m_dSetTipos.Tables(sTablaTipos).Rows

                ' When the first column of the type table is not named sId, the id is read from
                ' the qualified column, e.g. sTablaTipos "T" and sId "Id" read column "T.Id".
                If m_dSetTipos.Tables(sTablaTipos).Columns.Item(0).ColumnName <> sId Then
                    scriterio = sTablaTipos & "." & sId
                Else
                    scriterio = sId
                End If

                'Miramos si las hay rellenadas actualmente
                aRowsDatos = m_dSetDatosTecnicos.Tables(sTablaDatos).Select(sId & "=" & oRowTipos(scriterio))
                ' The filter joins the id without quotes, so it only matches numeric ids. A type
                ' with no data row gets one with Valor 0.
                If aRowsDatos.Length = 0 Then
                    oRowNuevo = m_dSetDatosTecnicos.Tables(sTablaDatos).NewRow
                    oRowNuevo.Item(sId) = oRowTipos(scriterio)
                    oRowNuevo.Item("Valor") = 0
                    m_dSetDatosTecnicos.Tables(sTablaDatos).Rows.Add(oRowNuevo)
                End If
            Next

        Catch ex As LogSavedException
            Throw ex
        Catch Exc As Exception
            LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "Métodos   Friend"
    ''' <summary>
    ''' Rellena los checkboxes y radiobuttons con las opciones permitidas, en el idioma en curso.
    ''' </summary>
    ''' <param name="oMultiLanguage"></param>
    ''' <remarks></remarks>
    Friend Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try

            Dim iCdvMotivoSeleccionado As Integer

            ' Lookup tables are rebuilt only on a language change or the first call; the title and
            ' check lists below are refreshed on every call.
            If m_iCurrentLanguage <> ActualLanguage OrElse Not m_bLenguajeCargado Then

                Dim oCacheBDCliente As CacheBDCliente
                oCacheBDCliente = New CacheBDCliente()

                ' Recargar los combos y checkBoxe
                '*********************************
                ' Dataset donde se recogen los tipos.
                m_dSetTipos = New DataSet

                ' CARGA LOS MOTIVOS HONORARIOS POR TRABAJOS MANUALES
                oCacheBDCliente.DameTablaEnIdioma(m_dSetTipos, TIPOS_MOTIVOS_HONORARIOS_MANUALES, "Id_Motivo", ActualLanguage)

                ' si m_bFormLoad = false quiere decir que no se ha cargado ningun registro por lo que para que no 
                ' nos cargue todos los tipos de plantas activos 
                If m_bFormLoad Then
                    ' Guardamos el motivo honorario por trabajos manuales seleccionado
                    iCdvMotivoSeleccionado = CInt(m_oFrm.comboMotivo.SelectedValue)

                    CargaDataSetTipos()

                    ' Plant types are those in force at the document entry date, so this needs a
                    ' Documento row, which is only read once m_bFormLoad is set.
                    oCacheBDCliente.DameTablaSelect(m_dSetTipos, TABLA_TIPOS_PLANTAS, dbCmdSelectPlantasVigentesSegunFecha(ActualLanguage, CDate(m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO).Rows(0).Item("Fecha_Entrada"))))

                End If

                ' cargamos los motivos honorarios por trabajos manuales
                CargarCombo(TIPOS_MOTIVOS_HONORARIOS_MANUALES, "NOMBRE", "Tipos_Baremacion_Motivos_Honorarios_Manuales.Id_Motivo", m_oFrm.comboMotivo, m_dSetTipos, iCdvMotivoSeleccionado)

                ' The flags are set last, so if any load throws, the next call loads again.
                m_bLenguajeCargado = True
                m_iCurrentLanguage = ActualLanguage
            End If

            ' Configuracion de labels y el groupBox para los X idiomas
            m_oFrm.Text = GetString("TextDocDatosTecnicos") & " " & m_oFrm.ExpedienteCodigo

            If Not m_dSetDatosTecnicos Is Nothing AndAlso m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO).Rows.Count > 0 Then
                'cargamos el tipo de documento de registro
                m_oFrm.GroupBoxTiposModificaciones.text = GetString("TextTipoDocumentoReg") & ": " & m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO).Rows(0).Item("titulo")
            End If


            If m_bFormLoad Then

                CargarCheckListDocumentacionVisada()
                CargarCheckListReformasParciales()
                CargarCheckListReformasParcialesInstalaciones()
                CargarCheckListElementosSingulares()

                ConfigurarToolTip()

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch Exc As Exception
            LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' comprobar los que han entrado en la columna entre 0 y 13, 
    ''' por lo tanto solo les exigimos que introduzcan la superficie de uso
    ''' DEVULEVE UN BOOLEANO 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ComprobarFilaGridSuperficiesIntroducida(ByVal iIdFila As Integer) As Boolean
        Try
            Dim iColumna As Integer
            Dim bResultado As Boolean

            bResultado = True
            For iColumna = 14 To m_oFrm.GridSuperficies.Binder.InternalColumns.Count - 1
                ' The grid cell is read at iColumna + 1, one past the data column index. Only
                ' columns that allow null are checked; the use columns allow null, so any blank
                ' use cell makes the row fail.
                If m_oFrm.GridSuperficies.Binder.DataSource.Columns(iColumna).AllowDBNull AndAlso m_oFrm.GridSuperficies.Item(iIdFila, iColumna + 1).Text.Trim = "" Then

                    bResultado = False

                End If
            Next

            Return bResultado

        Catch ex As LogSavedException
            Throw ex
        Catch Exc As Exception
            LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' True if at least one grid row holds "1" in grid column 13; False for an empty grid or when
    ''' none does.
    ''' </summary>
    Private Function ComprobarFilaGridSuperficiesNoRequierenRevisionNormativaIntroducidas() As Boolean
        Try
            Dim iFila As Integer
            Dim bResultado As Boolean

            For iFila = 0 To m_oFrm.GridSuperficies.Binder.RecordCount - 1

                ' Grid row iFila + 1 holds record iFila, row 0 being the header.
                If m_oFrm.GridSuperficies.Item(iFila + 1, 13).Text.Trim = "1" Then

                    bResultado = True

                End If

            Next

            Return bResultado

        Catch ex As LogSavedException
            Throw ex
        Catch Exc As Exception
            LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New LogSavedException
        End Try

    End Function
#End Region

End Class
