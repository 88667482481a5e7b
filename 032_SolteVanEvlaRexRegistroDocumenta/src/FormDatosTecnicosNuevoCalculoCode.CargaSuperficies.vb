Imports Generic.Resources
Imports Generic.Resources.ResourcesPool
Imports Generic.Log
Imports Generic.Log.Client.LogClient
Imports Generic.Collections
Imports SolteVan.EvlaRex.Entidades.DocumentoDatosTecnicos
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports Gui.Forms
Imports Generic.Databases.ADO
Imports Syncfusion.Windows.Forms
Imports Syncfusion.Windows.Forms.Grid
Imports SolteVan.EvlaRex.RegistroDocumental.FormDatosTecnicosNuevoCalculo
Imports Syncfusion.Grid
Imports System.ComponentModel
Imports System.Text

Partial Public Class FormDatosTecnicosNuevoCalculoCode


#Region " Atributos "


    'Language


    'PARA GESTIONAR ID_FILA_TRANSFORMACION

#End Region

#Region " Constantes "

#End Region

#Region " Métodos Privados "

    Private Sub CargaDatosTecnicos()
        Try
            'DOC----------------------
            If m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows.Count > 0 Then
                ' Only the first row is read. A DBNull field clears the control, so no value of the
                ' document shown before stays on screen.
                If Not m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0)("PEM") Is DBNull.Value Then m_oFrm.txtPEM.Text = CStr(m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0)("PEM")) Else m_oFrm.txtPEM.Text = ""
                If Not m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0)("Numero_Viviendas") Is DBNull.Value Then m_oFrm.txtNumeroViviendas.Text = CStr(m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0)("Numero_Viviendas")) Else m_oFrm.txtNumeroViviendas.Text = ""
                If Not m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0)("Numero_Viviendas_Afectadas") Is DBNull.Value Then m_oFrm.txtNumeroViviendasAfectadas.Text = CStr(m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0)("Numero_Viviendas_Afectadas")) Else m_oFrm.txtNumeroViviendasAfectadas.Text = ""
                If Not m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0)("Superficie") Is DBNull.Value Then m_oFrm.txtSuperficie.Text = CStr(m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0)("Superficie")) Else m_oFrm.txtSuperficie.Text = ""
            Else
                m_oFrm.txtSuperficie.Text = ""
                m_oFrm.txtPEM.Text = ""
                m_oFrm.txtNumeroViviendas.Text = ""
                m_oFrm.txtNumeroViviendasAfectadas.Text = ""
            End If
            'HONORARIOS----------------
            If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows.Count > 0 Then
                If Not m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0)("Dificultad") Is DBNull.Value Then m_oFrm.txtCdv.Text = CStr(m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0)("Dificultad"))
                If Not m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0)("Dificultad_Final") Is DBNull.Value Then m_oFrm.txtCdvFinal.Text = CStr(m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0)("Dificultad_Final"))
                If Not m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0)("Precio") Is DBNull.Value Then m_oFrm.txtPrecio.Text = CStr(m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0)("Precio"))
                If Not m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0)("Precio_Final") Is DBNull.Value Then m_oFrm.txtPrecioFinal.Text = CStr(m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0)("Precio_Final"))
                If Not m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0)("Id_Motivo") Is DBNull.Value Then
                    m_oFrm.comboMotivo.SelectedValue = m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0)("Id_Motivo")
                    m_oFrm.labelMotivo.Visible = True
                Else
                    m_oFrm.comboMotivo.SelectedValue = Nothing
                    m_oFrm.labelMotivo.Visible = False
                End If
            Else
                'es un documento que no tiene calculo, pero actualizamos los datos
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
            ' This covers every path above: the label shows only if the combo actually ends up
            ' with a selection.
            If m_oFrm.comboMotivo.SelectedValue Is Nothing Then m_oFrm.labelMotivo.Visible = False
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Private Sub TransformaDataSetSuperficies()
        Try
            'REGULARIZAMOS LA TABLA
            'Creamos una nueva tabla con las columnas necesarias
            m_dtDatosTecnicosAdaptado = m_dSetDatosTecnicos.Tables(TABLA_SUPERFICIES).Clone
            ' Columns 9 and 10 reject DBNull in the adapted table, so Rows.Add throws if the
            ' copied source row has no value in them.
            m_dtDatosTecnicosAdaptado.Columns(10).AllowDBNull = False 'Tipo de planta (Para que se cargue con la de la 1ª fila)
            m_dtDatosTecnicosAdaptado.Columns(9).AllowDBNull = False 'Forjado (Para que se cargue con la de la 1ª fila)

            'Añadimos los usos posibles
            Dim sUso As String
            For Each sUso In m_UsosActivos
                ' Each active use becomes a Double column named by its short name, and
                ' m_UsosActivos order fixes the column order.
                m_dtDatosTecnicosAdaptado.Columns.Add(sUso, System.Type.GetType("System.Double"))
            Next

            'Rellenamos la nueva tabla
            Dim iIdFilaTransformacion As Integer = -1
            Dim rowOrig As DataRow
            Dim rowDest As DataRow
            For Each rowOrig In m_dSetDatosTecnicos.Tables(TABLA_SUPERFICIES).Rows
                'A) Ignoramos el registro si está eliminado
                If rowOrig("Fecha_Eliminacion") Is DBNull.Value Then
                    ' Only consecutive source rows sharing Id_Fila_Transformacion merge into one
                    ' grid row. If an id comes back after a different one, it starts a second grid
                    ' row. Example: (5, VIV, 120), (5, COM, 30), (7, VIV, 80) gives two rows: id 5
                    ' with VIV=120 and COM=30, and id 7 with VIV=80 and COM=0.
                    If CInt(rowOrig("Id_Fila_Transformacion")) <> iIdFilaTransformacion Then
                        'UNO NUEVO
                        'AÑADIMOS EL ANTERIOR AL SET
                        If iIdFilaTransformacion <> -1 Then
                            m_dtDatosTecnicosAdaptado.Rows.Add(rowDest)
                        End If
                        'CARGAMOS LO FIJO EN EL NUEVO
                        iIdFilaTransformacion = CInt(rowOrig("Id_Fila_Transformacion"))
                        rowDest = m_dtDatosTecnicosAdaptado.NewRow
                        ' Columns 0 to 13 are the fixed fields shared by source and adapted table.
                        ' Use columns start at index 14, and the loops over uses rely on that.
                        For x As Integer = 0 To 13 'Cargamos los datos de superficies
                            rowDest(x) = rowOrig(x)
                        Next
                        'RELLENAMOS A 0 LOS USOS
                        For Each sUso In m_UsosActivos
                            If sUso = rowOrig("Uso_Corto") Then
                                rowDest(sUso) = rowOrig("Superficie")
                            Else
                                rowDest(sUso) = 0
                            End If
                        Next
                    Else
                        'MAS DE UNO POR EL MISMO PADRE
                        '*CARGAMOS LOS USOS QUE NOS INTERESAN
                        rowDest(rowOrig("Uso_Corto")) = rowOrig("Superficie")
                    End If
                End If
            Next
            'EL DE ULTIMA ITERACION
            If Not rowDest Is Nothing Then
                m_dtDatosTecnicosAdaptado.Rows.Add(rowDest)
                ' rowOrig still holds the last row the loop visited, so this is the
                ' Id_Fila_Transformacion of the table's final row, whether or not that row was
                ' skipped as deleted.
                m_iIdFilaTransformacionUltimo = CInt(rowOrig("Id_Fila_Transformacion"))
            End If
            ' Every built row becomes Unchanged, so later edits show as Modified or Added against
            ' this baseline.
            m_dtDatosTecnicosAdaptado.AcceptChanges()

            'ACTUALIZAR EL INDICE DEL SET
            Dim dvDatosAd As DataView = m_dtDatosTecnicosAdaptado.DefaultView
            ' Binding to the table goes through DefaultView, so the grid lists rows ordered by
            ' Id_Tipo_Planta while the table's own row order is unchanged.
            dvDatosAd.Sort = "Id_Tipo_Planta"


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Private Sub CargarGridSuperficies()
        Dim j As Integer
        Dim dtActuacion As DataTable
        Try
            With m_oFrm.GridSuperficies
                .SuspendLayout()
                ' Painting is held until EndUpdate so the rebinding and styling below redraw only
                ' once.
                .BeginUpdate(BeginUpdateOptions.Invalidate)
                .Bind(dtActuacion)
                .Bind(m_dtDatosTecnicosAdaptado)
                .BorderStyle = BorderStyle.FixedSingle
                m_oFrm.Refresh()

                .SetRowHeight(0, 0, 35)
                .SetColumnCellType(10, WinDataGrid.CellTypes.ComboBox)
                .SetColumnCellType(11, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(12, WinDataGrid.CellTypes.TextBox)

                .Binder.InternalColumns(9).StyleInfo.HorizontalAlignment = GridHorizontalAlignment.Right
                .Binder.InternalColumns(11).StyleInfo.HorizontalAlignment = GridHorizontalAlignment.Right
                .Binder.InternalColumns(12).StyleInfo.HorizontalAlignment = GridHorizontalAlignment.Right

                ' Grid column numbers are data column indexes plus 1, because column 0 is the row
                ' header.
                .SetColHidden(1, 3, True) 'Id_Datos_Tecnicos, Id_Tipo_Informacion_Grafica, Archivo_Informacion_Grafica
                .SetColHidden(7, 9, True) 'Uso lo ocultamos porque se ha descompuesto en las columnas de usos que queremos, Estrato, Sistema_Estructural
                .SetColHidden(12, 12, True) 'Observaciones_Legales
                .SetColHidden(13, 13, True) 'Revision_Normativa
                .SetColHidden(14, 14, True) 'Id_Fila_Transformacion
                .SetColHidden(4, 5, True) 'Referencia catastral y descripción de la actuación

                ' The plant type column shows Nombre but stores Id_Tipo_Planta as Int32.
                ' ExclusiveChoiceList keeps entries to the listed types.
                .Binder.InternalColumns(10).StyleInfo.DataSource = m_dSetTipos.Tables(TABLA_TIPOS_PLANTAS)
                .Binder.InternalColumns(10).StyleInfo.DisplayMember = m_dSetTipos.Tables(TABLA_TIPOS_PLANTAS).Columns("Nombre").ColumnName
                .Binder.InternalColumns(10).StyleInfo.ValueMember = m_dSetTipos.Tables(TABLA_TIPOS_PLANTAS).Columns("Id_Tipo_Planta").ColumnName
                .Binder.InternalColumns(10).StyleInfo.CellValueType = System.Type.GetType("System.Int32")
                .Binder.InternalColumns(10).StyleInfo.ExclusiveChoiceList = True

                .Model.ColWidths(12) = 35
                .Model.ColWidths(10) = 35
                .Model.ColWidths(6) = 40
                .Model.ColWidths(11) = 130
                .Model.ColWidths(12) = 30
                ' Use columns show two decimals: 12.5 shows as 12.50 and 0.456 as 0.46.
                For j = 14 To .Binder.InternalColumns.Count - 1
                    .Binder.InternalColumns(j).StyleInfo.Format = FORMATO_GRID_CELDA_SUPERFICIE
                Next

                m_oFrm.Refresh()

                .ChangeLanguage(ResourcesPool.Manager)
                .EndUpdate(True)
                .ResumeLayout()
            End With
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Private Sub ActualizarUsosEnDataSetSuperficies(ByVal dtUsos As DataTable)
        Try
            'ACTUALIZAMOS LOS USOS
            'necesario actualizar lo datasets: dtdatostecnicosAtapdado y m_setdatostecnicos
            Dim drAmbos As DataRow

            Dim aUsosNuevos As New ArrayList
            'Miramos si se han creado nuevo usos
            For Each drAmbos In dtUsos.Rows
                aUsosNuevos.Add(drAmbos("Nombre_Corto"))
                'si se ha creado el uso agregarlo a la aray cunas columnas hay que llenarle de nuevos usos
                If Not m_UsosActivos.Contains(drAmbos("Nombre_Corto")) Then
                    m_UsosActivos.Add(drAmbos("Nombre_Corto"))
                End If
            Next

            'Miramos si se han eliminado usos
            Dim aUsosEliminados As New ArrayList
            ' Removal waits for the next loop, because removing from m_UsosActivos while
            ' enumerating it would throw InvalidOperationException.
            For Each Uso As String In m_UsosActivos
                'si el uso cargado esta dentro de los usos de la actuación, no hace nada
                If Not aUsosNuevos.Contains(Uso) Then
                    'hay que eliminar las columnas
                    aUsosEliminados.Add(Uso)
                End If
            Next
            'se eliminan en un bucle aparte, ya que si no, habría que modificar 2 veces en cada iteración
            For Each Uso As String In aUsosEliminados
                m_UsosActivos.Remove(Uso)
            Next

            Dim aUsosAEliminar As New ArrayList
            Dim iIdUsoEliminado As Integer
            Dim i As Integer
            Dim rowOrig As DataRow
            ' Any use column not in dtUsos is zeroed in every live row and queued once for
            ' removal. The column is only dropped after the loop, because the loop still reads
            ' Columns.
            For Each drAmbos In m_dtDatosTecnicosAdaptado.Rows
                For i = 14 To m_dtDatosTecnicosAdaptado.Columns.Count - 1
                    'Si la columna no está en los usos actuales, ponerla a 0 para que no captue superficie
                    'O su existe no proyectado por discrepancias de nomenclaturas
                    If aUsosNuevos.Contains(m_dtDatosTecnicosAdaptado.Columns(i).ColumnName) = False Then
                        If Not (drAmbos.RowState = DataRowState.Deleted) Then
                            drAmbos(m_dtDatosTecnicosAdaptado.Columns(i).ColumnName) = 0
                        Else
                            'Al final es mejor marcar todo el registro como borrado hay diferencias ya que puedo cambiar los "Uso_Corto"
                            '-----------dHacemos la discrepancia nomenclatura
                            'NO SE PUEDE HACER LA DISCREPANCIA POR QUE YA NO TENEMOS LOS DARA PORQUE MODIFICARLOS
                        End If
                        'si no está adentro y no se va a volver a meter, porque ya lo hemos marcado como borrado
                        If Not aUsosAEliminar.Contains(m_dtDatosTecnicosAdaptado.Columns(i).ColumnName) Then
                            aUsosAEliminar.Add(m_dtDatosTecnicosAdaptado.Columns(i).ColumnName)
                        End If
                    End If
                Next
            Next
            For i = 14 To m_dtDatosTecnicosAdaptado.Columns.Count - 1
                If Not aUsosNuevos.Contains(m_dtDatosTecnicosAdaptado.Columns(i).ColumnName) AndAlso Not aUsosAEliminar.Contains(m_dtDatosTecnicosAdaptado.Columns(i).ColumnName) Then
                    aUsosAEliminar.Add(m_dtDatosTecnicosAdaptado.Columns(i).ColumnName)
                End If
            Next
            For i = 0 To aUsosAEliminar.Count - 1
                m_dtDatosTecnicosAdaptado.Columns.Remove(aUsosAEliminar(i))
                'Como no lo he podido eliminar lo marco en el origial como iliminado para que no me lo pasa en el "TansformaDataSetSuperficies"
                iIdUsoEliminado = m_lUsos(aUsosAEliminar(i))
                For Each rowOrig In m_dSetDatosTecnicos.Tables(TABLA_SUPERFICIES).Rows
                    If rowOrig("Id_Uso") = iIdUsoEliminado Then
                        rowOrig("Fecha_Eliminacion") = Now
                    End If
                Next
                'SE PUEDE ELIMINAR SI SE HA DADO DE ALTA POR PRIMERA VEZ EN EL DOCUMENTO,
            Next

            '-----------Hay q recuperar el rowstate;
            'antes de actualizar el set por la nueva configuracion
            For i = 0 To m_UsosActivos.Count - 1
                If Not m_dtDatosTecnicosAdaptado.Columns.Contains(m_UsosActivos(i)) Then
                    'Y aqui añadimos los nuevos usos
                    m_dtDatosTecnicosAdaptado.Columns.Add(m_UsosActivos(i), System.Type.GetType("System.Double"))
                    ' Rows created after this point start at 0 in the new use column.
                    m_dtDatosTecnicosAdaptado.Columns(m_UsosActivos(i).ToString).DefaultValue = 0
                End If
            Next
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Private Sub CompletarTablaDatosConTodosLosTipos(ByVal sTablaDatos As String, ByVal sTablaTipos As String, ByVal sId As String)
        Try
            Dim rowTipo As DataRow
            Dim rowNewDatoTecnico As DataRow
            Dim rowsDuplicados As DataRow()
            Dim sNombreColumna As String

            For Each rowTipo In m_dSetTipos.Tables(sTablaTipos).Rows
                ' When the id is not the types table's first column, the value is read under the
                ' qualified name Table.Id.
                If Not m_dSetTipos.Tables(sTablaTipos).Columns(0).ColumnName = sId Then
                    sNombreColumna = sTablaTipos & "." & sId
                Else
                    sNombreColumna = sId
                End If
                rowsDuplicados = m_dSetDatosTecnicos.Tables(sTablaDatos).Select(sId & "=" & rowTipo(sNombreColumna))
                ' Each type missing from the data table gets a row with Valor 0. Types already
                ' present are left as they are, so no type is ever added twice.
                If rowsDuplicados.Length = 0 Then
                    'No está en los datos técnicos y lo añadimos con valor 0
                    rowNewDatoTecnico = m_dSetDatosTecnicos.Tables(sTablaDatos).NewRow
                    rowNewDatoTecnico(sId) = rowTipo(sNombreColumna)
                    rowNewDatoTecnico("Valor") = 0
                    m_dSetDatosTecnicos.Tables(sTablaDatos).Rows.Add(rowNewDatoTecnico)
                End If
            Next

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try

            ' Combos are rebuilt only when the language changed or on the first call, so the
            ' reload is skipped when nothing differs.
            If m_iCurrentLanguage <> ResourcesPool.ActualLanguage OrElse ( _
           Not m_bLenguajeCargado) Then
                Dim oCache As New CacheBDCliente
                'LOS COMBOS
                m_dSetTipos = New DataSet
                Dim iIdMotivo As Integer
                oCache.DameTablaEnIdioma(m_dSetTipos, TIPOS_MOTIVOS_HONORARIOS_MANUALES, "Id_Motivo", ResourcesPool.ActualLanguage)

                ' Plant types are filtered by the document's Fecha_Entrada, so the Documento table
                ' must already hold a row here.
                If Me.m_bFormLoad Then
                    ' The current motivo is read before m_dSetTipos is refilled so CargarCombo can
                    ' reselect it. Before the first Refrescar has loaded the form, iIdMotivo stays 0.
                    iIdMotivo = m_oFrm.comboMotivo.SelectedValue
                    CargaDataSetTipos()
                    'si se está cargando (el formulario), en el change language, cargar las plantas en el grid
                    oCache.DameTablaSelect(m_dSetTipos, TABLA_TIPOS_PLANTAS, dbCmdSelectPlantasVigentesSegunFecha(ResourcesPool.ActualLanguage, CDate(m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO).Rows(0)("Fecha_Entrada"))))
                End If
                CargarCombo(TIPOS_MOTIVOS_HONORARIOS_MANUALES, "NOMBRE", "Tipos_Baremacion_Motivos_Honorarios_Manuales.Id_Motivo", m_oFrm.comboMotivo, m_dSetTipos, iIdMotivo)
                'Marcamos el lenguaje como cargado con la variable booleana
                'ESTO SE HACE PARA QUE NO SE RECARGUEN LOS COMBOS SI NO ES NECESARIO
                m_bLenguajeCargado = True
                m_iCurrentLanguage = ResourcesPool.ActualLanguage
            End If

            'Control de textos
            m_oFrm.Text = ResourcesPool.GetString("TextDocDatosTecnicos") & " " & m_oFrm.ExpedienteCodigo

            'IdDocumento
            If Not m_dSetDatosTecnicos Is Nothing AndAlso m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO).Rows.Count > 0 Then
                ' The group title is set only when a Documento row exists, so a missing data set
                ' leaves it untouched.
                m_oFrm.GroupBoxTiposModificaciones.text = ResourcesPool.GetString("TextTipoDocumentoReg") & " " & m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO).Rows(0)("titulo")
            End If

            'LOS COMBOS
            'Cargamos los tipos de tipo de actuación:
            '-Obra de Manutención
            '-Obra de Reforma
            '-Obra de Nueva Edificación
            '-Obra Solución Constructiva Tradicional
            If m_bFormLoad Then
                CargarCheckListDocumentacionVisada()
                CargarCheckListReformasParciales()
                '--Mantenimiento instalaciones. 10/12/2009
                CargarCheckListReformasParcialesInstalaciones()
                CargarCheckListElementosSingulares()

                'Configurar Tooltip
                ConfigurarToolTip()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Private Function ComprobarFilaGridSuperficiesIntroducida(ByVal iIdFila As Integer) As Boolean
        Try
            Dim bFilaIntroducida As Boolean = True
            Dim i As Integer
            For i = 14 To m_oFrm.GridSuperficies.Binder.InternalColumns.Count - 1
                'Comprobamos si existe en alguna columna de usos
                If m_oFrm.GridSuperficies.Binder.DataSource.Columns(i).AllowDBNull AndAlso m_oFrm.GridSuperficies(iIdFila, i + 1).Text.Trim = "" Then
                    bFilaIntroducida = False
                End If
            Next
            Return bFilaIntroducida
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    'Devuelve cierto si se ha introducido alguna superficie que no es requerida con revision normativa
    Private Function ComprobarFilaGridSuperficiesNoRequierenRevisionNormativaIntroducidas() As Boolean
        Try
            Dim bFilaIntroducida As Boolean
            Dim iFilaNoRevisionNormativa As Integer
            For iFilaNoRevisionNormativa = 0 To m_oFrm.GridSuperficies.Binder.RecordCount - 1
                ' Grid column 13 is the hidden Revision_Normativa column, and row + 1 skips the
                ' header row. Any record holding "1" makes the result True. An empty grid returns
                ' False.
                If m_oFrm.GridSuperficies(iFilaNoRevisionNormativa + 1, 13).Text.Trim = "1" Then
                    bFilaIntroducida = True
                End If
            Next
            Return bFilaIntroducida
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

#End Region
End Class
