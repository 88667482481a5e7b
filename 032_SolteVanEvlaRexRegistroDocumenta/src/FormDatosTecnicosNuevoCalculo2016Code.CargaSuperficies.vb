Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Security
Imports Generic.DataManager
Imports Generic.UtilityForms
Imports Gui.Forms
Imports System.Windows.Forms
Imports Gui
Imports System.Drawing
Imports SolteVan.EvlaRex.Seguridad
Imports Syncfusion.Windows.Forms.Grid

Partial Public Class FormDatosTecnicosNuevoCalculo2016Code

    '***************************************************************************
#Region "variables privadas"


#End Region

#Region "constantes"

#End Region

#Region "cargaGrids"

    Private Sub CargaDatosTecnicos()
        Try
            ' Only the first row of each table is shown.
            If m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows.Count > 0 Then
                If Not m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0).Item("PEM") Is DBNull.Value Then
                    m_oFrm.txtPEM.Text = m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0).Item("PEM")
                Else
                    m_oFrm.txtPEM.Text = ""
                End If
                If Not m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0).Item("Numero_Viviendas") Is DBNull.Value Then
                    m_oFrm.txtNumeroViviendas.Text = m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0).Item("Numero_Viviendas")
                Else
                    m_oFrm.txtNumeroViviendas.Text = ""
                End If
                If Not m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0).Item("Numero_Viviendas_Afectadas") Is DBNull.Value Then
                    m_oFrm.txtNumeroViviendasAfectadas.Text = m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0).Item("Numero_Viviendas_Afectadas")
                Else
                    m_oFrm.txtNumeroViviendasAfectadas.Text = ""
                End If
                If Not m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0).Item("Superficie") Is DBNull.Value Then
                    m_oFrm.txtSuperficie.Text = m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0).Item("Superficie")
                Else
                    m_oFrm.txtSuperficie.Text = ""
                End If
            Else 'PARA QUE NO QUEDEN LOS TEXTBOX CON LOS MISMOS DATOS AL CAMBIAR DE DOCUMENTO
                ' Clearing the fields stops values from the previously shown document from
                ' staying on screen.
                m_oFrm.txtSuperficie.Text = ""
                m_oFrm.txtPEM.Text = ""
                m_oFrm.txtNumeroViviendas.Text = ""
                m_oFrm.txtNumeroViviendasAfectadas.Text = ""
            End If


            If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows.Count > 0 Then
                'dificultad
                If Not m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Dificultad") Is DBNull.Value Then
                    m_oFrm.txtCdv.Text = m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Dificultad")
                End If
                'dificultad final
                If Not m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Dificultad_Final") Is DBNull.Value Then
                    m_oFrm.txtCdvFinal.Text = m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Dificultad_Final")
                End If
                'precio
                If Not m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Precio") Is DBNull.Value Then
                    m_oFrm.txtPrecio.Text = m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Precio")
                End If
                'precio final
                If Not m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Precio_Final") Is DBNull.Value Then
                    m_oFrm.txtPrecioFinal.Text = m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Precio_Final")
                End If
                'motivo
                If Not m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Id_Motivo") Is DBNull.Value Then
                    m_oFrm.comboMotivo.SelectedValue = m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Id_Motivo")
                    m_oFrm.labelMotivo.Visible = True
                Else
                    m_oFrm.comboMotivo.SelectedValue = Nothing
                    m_oFrm.labelMotivo.Visible = False
                End If
            Else
                'PARA QUE NO QUEDEN LOS TEXTBOX CON LOS MISMOS DATOS AL CAMBIAR DE DOCUMENTO
                m_oFrm.txtCdv.DecimalNumber = 0
                ' The numeric value is zeroed as well as the text, so these fields do not keep
                ' the last document's fee.
                m_oFrm.txtPrecioFinal.DecimalNumber = 0
                m_oFrm.txtCdvFinal.DecimalNumber = 0
                m_oFrm.txtPrecio.DecimalNumber = 0
                m_oFrm.txtCdv.Text = ""
                m_oFrm.txtPrecioFinal.Text = ""
                m_oFrm.txtCdvFinal.Text = ""
                m_oFrm.txtPrecio.Text = ""

                m_oFrm.comboMotivo.SelectedValue = Nothing

            End If

            ' Checked after both branches, so the label is hidden whenever no motive ends up
            ' selected.
            If m_oFrm.comboMotivo.SelectedValue Is Nothing Then
                m_oFrm.labelMotivo.Visible = False
            End If


        Catch oExc As LogSavedException
            ' An exception that is already logged is passed on unchanged. Any other exception
            ' is logged once and replaced by LogSavedException.
            Throw oExc
        Catch oExc As Exception
            LogClient.SaveErrorInRemoteLogFile(oExc)
            Throw New LogSavedException()
        End Try

    End Sub

    'necesitamos transformar la tabla, porque una fila almacena el valor de un objeto, de forma
    'que si tiene 3 usos en la misma fila del grid estará almacenado en 3 filas del datatable que contiene los datos de las superficies
    'Esta funcion transforma la información de los datos técnicos de forma que cada objeto del grid coincide con una fila del datatable
    Private Sub TransformaDataSetSuperficies()
        Dim drNewRow As DataRow = Nothing
        Dim drRowActual As DataRow
        Dim dv As DataView
        Dim iId_Fila_Transformacion As Integer
        Dim iIndice As Integer
        Try

            ' Clone copies only the schema of the superficie table, with no rows.
            m_dtDatosTecnicosAdaptado = m_dSetDatosTecnicos.Tables(TABLA_SUPERFICIES).Clone()

            'cambiamos el allow deny null, porque en esta table las columnas usos y superficie van a ser una QapliaCombo 
            'y no un textCombo
            m_dtDatosTecnicosAdaptado.Columns(10).AllowDBNull = False
            ' Columns 9 and 10 hold values picked from a list in the grid, so they must not be
            ' null.
            m_dtDatosTecnicosAdaptado.Columns(9).AllowDBNull = False

            ' creamos las columnas correspondientes a cada uso 
            Dim stUso As String
            For Each stUso In m_UsosActivos
                ' Each active use becomes a Double column named after it. A duplicate name in
                ' m_UsosActivos makes Add throw.
                m_dtDatosTecnicosAdaptado.Columns.Add(stUso, Type.GetType("System.Double"))
            Next

            ''A momento no se borran linas, solo se actulizad

            iId_Fila_Transformacion = -1
            For Each drRowActual In m_dSetDatosTecnicos.Tables(TABLA_SUPERFICIES).Rows
                'actualizamos las filas del datasetFichero en funcion de los datos
                'del datasetTransformacion
                If drRowActual("Fecha_Eliminacion") Is DBNull.Value Then
                    ' Rows sharing an Id_Fila_Transformacion must come one after another,
                    ' because a new grid row starts whenever the id changes. For example, (5,
                    ' use A, 30) then (5, use B, 20) gives one row with A=30, B=20 and every
                    ' other use 0. The start value of -1 means no group is open yet.
                    If CInt(drRowActual("Id_Fila_Transformacion")) <> iId_Fila_Transformacion Then
                        If iId_Fila_Transformacion <> -1 Then
                            'añadimos la fila al fichero
                            m_dtDatosTecnicosAdaptado.Rows.Add(drNewRow)
                        End If
                        iId_Fila_Transformacion = CInt(drRowActual("Id_Fila_Transformacion"))
                        drNewRow = m_dtDatosTecnicosAdaptado.NewRow()

                        'ahora copiamos los datos de la primera fila
                        For iIndice = 0 To 17
                            ' Only data columns 0 to 17 are copied, from the first row of each
                            ' group. Superficie and use values come from every row through the
                            ' use columns.
                            drNewRow(iIndice) = drRowActual(iIndice)
                        Next
                        'el uso actual de la row actual almacena la superficie
                        'los otros usos los rellenamos con 0
                        For Each stUso In m_UsosActivos
                            If stUso = drRowActual("Uso_Corto") Then 'actualizo "Uso"
                                drNewRow.Item(stUso) = drRowActual("Superficie")
                            Else
                                drNewRow.Item(stUso) = 0
                            End If
                        Next
                    Else
                        'las otras lineas de transformación solo añaden usos al datarow
                        drNewRow.Item(drRowActual("Uso_Corto")) = drRowActual("Superficie")
                    End If
                End If

            Next

            ' drNewRow stays Nothing when every row is removed. Then the table is left empty
            ' and m_iIdFilaTransformacionUltimo keeps its previous value.
            If Not drNewRow Is Nothing Then
                'hay linea de datos metemos la ultima linea
                m_dtDatosTecnicosAdaptado.Rows.Add(drNewRow)
                m_iIdFilaTransformacionUltimo = drRowActual("Id_Fila_Transformacion")
            End If

            ' Accepting the changes marks the built rows as unchanged, so only later edits in
            ' the grid count as changes.
            m_dtDatosTecnicosAdaptado.AcceptChanges()

            dv = m_dtDatosTecnicosAdaptado.DefaultView
            ' Only the view is sorted. Row order in the table stays as built.
            dv.Sort = "Id_Tipo_Planta"
        Catch oExc As LogSavedException
            Throw oExc
        Catch oExc As Exception
            LogClient.SaveErrorInRemoteLogFile(oExc)
            Throw New LogSavedException()
        End Try
    End Sub

    'configura y muestra los datos del grid
    Private Sub CargarGridSuperficies()
        Dim dtDatos As DataTable = Nothing
        Dim i As Integer

        Try
            With m_oFrm.GridSuperficies
                .SuspendLayout()

                ' Binding Nothing first drops the old columns, so the use columns added or
                ' removed since the last bind are rebuilt from the adapted table.
                .BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate)
                'quitamos todas las columnas, para asignar las nuevas
                .Bind(dtDatos)

                .Bind(m_dtDatosTecnicosAdaptado)

                .BorderStyle = BorderStyle.FixedSingle


                'forzamos que se repinte, antes que el bind se complete, para que se repinte hasta primera posición si es necesario
                m_oFrm.Refresh()


                ' Sets the height of the header row.
                .SetRowHeight(0, 0, 40)

                'La columna del tipo de planta será de tipo cell type QuapliaCombo.
                .SetColumnCellType(10, WinDataGrid.CellTypes.ComboBox)
                'configuramos las columnas de modificacion del numero de plantas, para que sean editables
                .SetColumnCellType(11, WinDataGrid.CellTypes.TextBox)

                .SetColumnCellType(14, WinDataGrid.CellTypes.TextBox)


                .SetColumnCellType(13, WinDataGrid.CellTypes.TextBox)

                .SetColumnCellType(12, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(16, WinDataGrid.CellTypes.TextBox)

                .SetColumnCellType(15, WinDataGrid.CellTypes.TextBox)

                .Binder.InternalColumns(9).StyleInfo.HorizontalAlignment = GridHorizontalAlignment.Right

                .SetColHidden(1, 3, True)
                .SetColHidden(7, 9, True)
                .SetColHidden(18, 18, True)
                .SetColHidden(4, 5, True)

                ' The plant type column shows Nombre and stores Id_Tipo_Planta as Int32. Only
                ' values in the list can be chosen.
                .Binder.InternalColumns(10).StyleInfo.DataSource = m_dSetTipos.Tables(TABLA_TIPOS_PLANTAS)
                .Binder.InternalColumns(10).StyleInfo.DisplayMember = m_dSetTipos.Tables(TABLA_TIPOS_PLANTAS).Columns("Nombre").ColumnName
                .Binder.InternalColumns(10).StyleInfo.ValueMember = m_dSetTipos.Tables(TABLA_TIPOS_PLANTAS).Columns("Id_Tipo_Planta").ColumnName
                .Binder.InternalColumns(10).StyleInfo.CellValueType = Type.GetType("System.Int32")


                .Binder.InternalColumns(10).StyleInfo.ExclusiveChoiceList = True


                'tenemos que configurar el ancho de las columnas

                'en el grid de superficies
                .Model.ColWidths(10) = 35
                .Model.ColWidths(6) = 40
                .Model.ColWidths(11) = 105
                .Model.ColWidths(13) = 60
                .Model.ColWidths(15) = 65
                .Model.ColWidths(16) = 72
                .Model.ColWidths(17) = 60
                ' Needs a Documento row with a non-null Fecha_Entrada. For entries from 2018
                ' on, column 14 is unhidden with a width of 0.
                If (m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO).Rows(0)("Fecha_Entrada").year >= 2018) Then
                    .Model.ColWidths(14) = 0
                    .SetColHidden(14, 14, False)

                End If

                ' Data column i appears as grid column i + 1 because grid column 0 is the row
                ' header. That is why the width is set on i + 1, and why the hidden column
                ' numbers elsewhere are one above the data columns.
                For i = 18 To .Binder.InternalColumns.Count - 1
                    .Binder.InternalColumns(i).StyleInfo.Format = FORMATO_GRID_CELDA_SUPERFICIE
                    'ancho con letra pequeña
                    .Model.ColWidths(i + 1) = 58

                Next

                ' Column 12 is shown explicitly after the columns are hidden above.
                .SetColHidden(12, 12, False)

                .ChangeLanguage(ResourcesPool.Manager)



                .EndUpdate(True)
                .ResumeLayout()

            End With

        Catch oExc As LogSavedException
            Throw oExc
        Catch oExc As Exception
            LogClient.SaveErrorInRemoteLogFile(oExc)
            Throw New LogSavedException()
        End Try

    End Sub

    Private Sub ActualizarUsosEnDataSetSuperficies(ByVal dtUsos As DataTable)
        Dim drRow As DataRow
        Dim ArrayUsosQueVienen As ArrayList
        Dim sUsoBorrado As String
        Dim iIndice As Integer
        Dim iId_Uso As Integer

        Dim arrayAuxEliminados As ArrayList
        Try


            ArrayUsosQueVienen = New ArrayList
            For Each drRow In dtUsos.Rows
                'creamos un datatable con las columnas, para que el GRID sepa el tipo de cada columna y se puedan bindar los datos
                'guardamos la id
                ArrayUsosQueVienen.Add(drRow("ID"))
                'comprobamos que esta añadido a los usos activos
                If Not m_UsosActivos.Contains(drRow("ID")) Then
                    'lo añadimos
                    m_UsosActivos.Add(drRow("ID"))
                End If

            Next


            'Buscamos usos que se han borrado al salvar, ya que slavar elimina los usos borrados.
            arrayAuxEliminados = New ArrayList
            ' Removals are collected into a separate list first, because removing items from
            ' m_UsosActivos while enumerating it with For Each would throw.
            For Each sUsoBorrado In m_UsosActivos
                If Not ArrayUsosQueVienen.Contains(sUsoBorrado) Then
                    'uso borrado
                    arrayAuxEliminados.Add(sUsoBorrado)
                End If
            Next

            'Si se ha borrado algúin uso, lo eliminamos de la lista de usos activos
            'y eliminamos la columa correspondiente al DT mostrado en la malla
            'no eliminamos los usos activos feos.
            For Each sUsoBorrado In arrayAuxEliminados
                'eliminamos de la matriz de usos activos
                m_UsosActivos.Remove(sUsoBorrado)

            Next


            'buscamos todas las columas de uso
            Dim arrayColumnasEliminar As ArrayList
            arrayColumnasEliminar = New ArrayList


            'ahora quitamos los usos que se han borrado del dtDocumentoActual y del dataset de documento para los usos no vigentes
            For Each drRow In m_dtDatosTecnicosAdaptado.Rows
                ' Use columns start at data column 18, after the 18 copied base columns. Their
                ' names must equal the "ID" values of dtUsos, because the check below compares
                ' column names against that list.
                For iIndice = 18 To m_dtDatosTecnicosAdaptado.Columns.Count - 1
                    'borramos las columnas en el nuevo datatable

                    If Not ArrayUsosQueVienen.Contains(m_dtDatosTecnicosAdaptado.Columns(iIndice).ColumnName) Then
                        'el uso no esta activo, si la fila no ha sido modificada(borrada), lo borramos de la lista
                        If Not drRow.RowState = DataRowState.Deleted Then
                            ' Deleted rows are skipped because reading or writing their values
                            ' throws. Live rows are zeroed before the column is dropped.
                            drRow(m_dtDatosTecnicosAdaptado.Columns(iIndice).ColumnName) = 0
                        End If
                        If Not arrayColumnasEliminar.Contains(m_dtDatosTecnicosAdaptado.Columns(iIndice).ColumnName) Then
                            arrayColumnasEliminar.Add(m_dtDatosTecnicosAdaptado.Columns(iIndice).ColumnName)
                        End If
                    End If
                Next

            Next
            For iIndice = 0 To arrayColumnasEliminar.Count - 1
                ' m_lUsos is keyed by the use column name and gives the Id_Uso. Every
                ' superficie row with that use gets a Fecha_Eliminacion, so
                ' TransformaDataSetSuperficies skips those rows on the next build.
                m_dtDatosTecnicosAdaptado.Columns.Remove(arrayColumnasEliminar(iIndice))
                'borramos los usos eliminados del dataset que actualizaremos al salvar
                iId_Uso = CInt(m_lUsos.Item(arrayColumnasEliminar(iIndice))) 'guardamos la id del uso que se quiere borrar
                'ahora buscamos la fila que tiene este uso como uso
                'en el dataset
                For Each drRow In m_dSetDatosTecnicos.Tables(TABLA_SUPERFICIES).Rows
                    'actualizamos las filas del datasetFichero en funcion de los datos
                    'del datasetTransformacion
                    If drRow("Id_Uso") = iId_Uso Then
                        'lo marcamos para borrado
                        drRow("Fecha_Eliminacion") = Now
                    End If
                Next
            Next

            'ahora añadimos los usos activos que no se encuentran en el dtTransformacion
            For iIndice = 0 To m_UsosActivos.Count - 1
                If Not m_dtDatosTecnicosAdaptado.Columns.Contains(CStr(m_UsosActivos(iIndice))) Then
                    m_dtDatosTecnicosAdaptado.Columns.Add(CStr(m_UsosActivos(iIndice)), Type.GetType("System.Double"))
                    ' The default of 0 applies to rows created after this point.
                    m_dtDatosTecnicosAdaptado.Columns(m_UsosActivos(iIndice).ToString).DefaultValue = 0
                End If
            Next
        Catch oExc As LogSavedException
            Throw oExc
        Catch oExc As Exception
            LogClient.SaveErrorInRemoteLogFile(oExc)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region

    Private Sub CompletarTablaDatosConTodosLosTipos(ByVal sTablaDatos As String, ByVal sTablaTipos As String, ByVal sId As String)
        Try

            Dim drTipo As DataRow
            Dim campoTipo As String
            Dim arraydr As DataRow()


            For Each drTipo In m_dSetTipos.Tables(sTablaTipos).Rows
                ' When the type table's first column is not named sId, the id is read through
                ' the qualified name "table.id". Both forms must match a real column.
                If m_dSetTipos.Tables(sTablaTipos).Columns(0).ColumnName = sId Then
                    campoTipo = sId
                Else
                    campoTipo = sTablaTipos & "." & sId
                End If
                ' The filter is built by concatenating the id value, so the id must be a value
                ' the Select expression can read, such as a number. Types that already have a
                ' row are left as they are, so calling this again adds nothing.
                arraydr = m_dSetDatosTecnicos.Tables(sTablaDatos).Select(sId & "=" & drTipo.Item(campoTipo))
                If arraydr.Length = 0 Then
                    Dim drNuevo As DataRow = m_dSetDatosTecnicos.Tables(sTablaDatos).NewRow()
                    drNuevo.Item(sId) = drTipo.Item(campoTipo)
                    drNuevo.Item("Valor") = 0
                    m_dSetDatosTecnicos.Tables(sTablaDatos).Rows.Add(drNuevo)

                End If
            Next
        Catch oExc As LogSavedException
            Throw oExc
        Catch oExc As Exception
            LogClient.SaveErrorInRemoteLogFile(oExc)
            Throw New LogSavedException()
        End Try

    End Sub

    'esta función rellena los idiomas de los combos, llamamos a la función de langugajes
    'indicando la tabla del combo, columna de nombre a cargar en el combo, columna de id
    Friend Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try
            Dim iMotivoSeleccionado As Integer

            ' Lookups are rebuilt only on the first call or after a language change. The title
            ' and tooltip below are refreshed on every call.
            If Not m_iCurrentLanguage = ResourcesPool.ActualLanguage OrElse Not m_bLenguajeCargado Then

                Dim cacheCliente As New CacheBDCliente
                m_dSetTipos = New DataSet

                cacheCliente.DameTablaEnIdioma(m_dSetTipos, TIPOS_MOTIVOS_HONORARIOS_MANUALES, "Id_Motivo", ResourcesPool.ActualLanguage)

                If m_bFormLoad Then
                    ' The current motive is read before the combos are reloaded so that
                    ' CargarCombo can select it again. With no selection CInt gives 0, and it
                    ' also stays 0 when the form is not loaded.
                    iMotivoSeleccionado = CInt(m_oFrm.comboMotivo.SelectedValue)
                    ' Plant types are limited to those in force on the document's
                    ' Fecha_Entrada, so a Documento row is required here.
                    CargaDataSetTipos()
                    'cargamos los tipos de plantas vigentes en la fecha de entrada
                    cacheCliente.DameTablaSelect(m_dSetTipos, TABLA_TIPOS_PLANTAS, dbCmdSelectPlantasVigentesSegunFecha(ResourcesPool.ActualLanguage, m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO).Rows(0).Item("Fecha_Entrada")))
                End If


                CargarCombo(TIPOS_MOTIVOS_HONORARIOS_MANUALES, "NOMBRE", "Tipos_Baremacion_Motivos_Honorarios_Manuales.Id_Motivo", m_oFrm.comboMotivo, m_dSetTipos, iMotivoSeleccionado)

                ' The flags are set only after the lookups load, so a failed load is retried
                ' on the next call.
                m_bLenguajeCargado = True
                m_iCurrentLanguage = ResourcesPool.ActualLanguage

            End If

            'cargamos el texto
            m_oFrm.Text = ResourcesPool.GetString("TextDocDatosTecnicos") & " " & m_oFrm.ExpedienteCodigo

            ' The title is set only when the dataset exists and has a document row.
            If Not m_dSetDatosTecnicos Is Nothing Then
                If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO).Rows.Count > 0 Then

                    m_oFrm.GroupBoxTiposModificaciones.text = ResourcesPool.GetString("TextTipoDocumentoReg") & ": " & m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO).Rows(0).Item("titulo")
                End If
            End If

            If m_bFormLoad Then
                ConfigurarToolTip()
            End If


        Catch oExc As LogSavedException
            Throw oExc
        Catch oExc As Exception
            LogClient.SaveErrorInRemoteLogFile(oExc)
            Throw New LogSavedException()
        End Try
    End Sub

    Private Function ComprobarFilaGridSuperficiesIntroducida(ByVal iIdFila As Integer) As Boolean
        Dim bRes As Boolean
        Dim iIndice As Integer

        Try
            bRes = True
            For iIndice = 18 To m_oFrm.GridSuperficies.Binder.InternalColumns.Count - 1
                ' Only columns that allow nulls are checked. Use columns are added with the
                ' default, which allows nulls, so every use cell is required. With no use
                ' columns the result is True.
                If m_oFrm.GridSuperficies.Binder.DataSource.Columns(iIndice).allowDBNull AndAlso (m_oFrm.GridSuperficies(iIdFila, iIndice + 1).Text.Trim = "") Then
                    'si estamos mirando el dato que tiene que estar rellenado
                    bRes = False
                End If
            Next
            Return bRes
        Catch oExc As LogSavedException
            Throw oExc
        Catch oExc As Exception
            LogClient.SaveErrorInRemoteLogFile(oExc)
            Throw New LogSavedException()
        End Try
    End Function

End Class
