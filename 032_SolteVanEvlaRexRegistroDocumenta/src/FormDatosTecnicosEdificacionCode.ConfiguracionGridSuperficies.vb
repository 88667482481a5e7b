Imports Gui.Forms.WinFinalForm
Imports Generic.Security
Imports Gui.Forms
Imports Generic.Databases.Client
Imports Generic.SqlClause
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Avisos
Imports Gui.FormsC
Imports SolteVan.Entidades.AdministracionGeneral
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.Constantes
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.Entidades
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.DataManager
Imports Generic.DataManager.Client
Imports Generic.ServiceComponents
Imports System.Web.Services

''' <summary>
''' Clase del formulario para registrar datos técnicos del expediente.
''' </summary>
Partial Public Class FormDatosTecnicosEdificacionCode

    '+ Identificador del expediente de los datos técnicos a visualizar.

    '+ Identificador del documento de datos técnicos a visualizar.

    'almacenara coeficientes, uso e intensidad

    '+ Conjunto de datos con los tipos de baremación.

    '+ Conjunto de datos con los datos técnicos de arquitectos.

    '+ Indica si se debe pedir el número de viviendas afectadas por la intervención.

    '+ Conjunto de datos de las superficies filtradas en el grid

    '+ Indica si existe documento de datos técnicos arquitectos.

    '+ Objeto que gestiona el acceso a las tablas

    '+ Objeto que gestiona la tabla intermedia y final

#Region "Declaraciones de constantes"

    '+ Cte. texto tipos superficies

    '+ Cte. de la columna nombre

    '+ Cte. tabla de superficies

    '+ Cte. de la tabla de documentos de datos técnicos

    '+ Cte. de la tabla de tipos de plantas

    '+ Cte. de la tabla de coeficientes de CT

    '+ Cte. de la tabla de coeficientes de CU.

    '+ Cte. de la columna ID_SUPERFICIE

    '+ Cte. de la columna ID_EXPEDIENTE

    '+ Cte. de la columna ID_DOCUMENTO

    '+ Cte. de la columna NUMERO_PLANTAS

    '+ Cte. de la columna PLANTA

    '+ Cte. de la columna ID_COEFICIENTE_CT

    '+ Cte. de la columna ID_COEFICIENTE_CU

    '+ Cte. de la columna CT

    '+ Cte. de la columna CU

    '+ Cte. de la columna FECHA_ELIMINACION: imprescindible seleccionarla.

    '+ Cte. para la tabla de coeficientes.

    '+ Cte. para la columna nombre corto baremación.

    '+ Cte. de la columna PEM de la tabla de datos técnicos de arquitectos.

    '+ Cte. de la columna NUMERO_VIVIENDAS de la tabla de datos técnicos de arquitectos.

    '+ Cte. de la columna NUMERO_VIVIENDAS_AFECTADAS de la tabla de datos técnicos de arquitectos.

    '+ Constante ID de bloque CT12.

#End Region

#Region "Código que se llama desde el formulario "

    ''' <summary>
    ''' Función que controla que se hayan rellenado los campos obligatorios y se inserta o se actualiza en función de si ya existe 
    ''' documento o no.
    ''' </summary>
    Friend Sub buttonGuardarDatosTecnicos_Click()

        ' Save order: check the uses, save the surfaces, check the mandatory fields, check the
        ' dwellings, then save the document row. When ComprobarUsos returns False, the
        ' surfaces are not saved and the dwelling check is skipped. The document row is still
        ' saved if ComprobarCamposObligatoriosDatosTecnicos passes.
        Dim bContinuarInsertDocumentoDdtt As Boolean

        Dim oDocumento As New Documento

        Try

            'Si el expediente es estudio y no es el usuario de call
            'comprobamos que no se insertan datos nuevos en un documento de envío completo
            If Not (ComponentesDeServidor.Constantes.TORNERA AndAlso EstadoDeUsuario.UsuarioConectado.ToLower <> "userwebcall") OrElse ComponentesDeServidor.Constantes.TORNERA And oDocumento.DameDocumentosEnvioCompleto(m_iIdExpediente, m_iIdDocumento) = 0 Then

                'Comprobamos que los usos introducidos no sean 0 en ct y cu.
                bContinuarInsertDocumentoDdtt = ComprobarUsos()

                'Guardamos los datos de las superficies.
                If bContinuarInsertDocumentoDdtt Then GuardarSuperficies()

                'Control del PEM
                If ComprobarCamposObligatoriosDatosTecnicos() Then

                    'Control del Numero de Viviendas y Numero de Viviendas Afectadas
                    If bContinuarInsertDocumentoDdtt Then ControlHeuristicoViviendas()

                    'COMPROBACION DEL MODO DEL FORMULARIO. SI ES NEW SE GUARDA EL DOCUMENTO SI NO HAY QUE HACER UN UPDATE
                    GuardarDocumentoDatosTecnicos()

                End If

            Else

                ' Reached only when the study flag is set, the user is not userwebcall, and
                ' DameDocumentosEnvioCompleto returns a non-zero count for this document.
                ' Nothing is checked or saved on this path.
                Gui.Forms.WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDocumentoEnvioCompleto"))

            End If

        Catch ex As LogSavedException

            ' A LogSavedException has already been logged, so it is passed on untouched to
            ' avoid logging it twice.
            Throw ex

        Catch ex As Exception

            ' Any other exception is logged once here and replaced by LogSavedException.
            ' Callers then only need to rethrow it.
            LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New LogSavedException

        Finally

            oDocumento = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' Función que se llama cuando se pulsa el botón de guardar de la botonera de datos técnicos.
    ''' </summary>
    Private Function GuardarDocumentoDatosTecnicos()

        ' Chooses between insert and update with m_bHayDocumentoDatosTecnicos. The update path
        ' works on row 0 only, so the table holds this document's single row.
        Dim oDatosTecnicos As DatosTecnicos
        Dim oDataRow As DataRow

        Try

            oDatosTecnicos = New DatosTecnicos

            Dim oTabla As DataTable = m_dSetDatosTecnicos.Tables(DOCUMENTOS_DATOS_TECNICOS)

            'Calculo automático del número de viviendas afectadas
            If m_bDocumentoPedirViviendasAfectadas Then
                ' The affected dwellings are calculated only when that box is empty and the
                ' total dwellings box is not. A number the user typed is kept as it is.
                If m_oFrm.textboxNumeroViviendasAfectadas.Text.Trim = "" AndAlso Not m_oFrm.textboxNumeroViviendas.Text.Trim = "" Then
                    m_oFrm.textboxNumeroViviendasAfectadas.Text = CalculoViviendasAfectadasEnModificado()
                End If
            End If

            ' On update, each column is assigned only when the form value differs from the
            ' stored one or the stored one is DBNull. An unchanged form therefore leaves the
            ' row Unchanged, and the RowState check below sends nothing.
            If m_bHayDocumentoDatosTecnicos Then
                'UPDATE
                'Cambio de la columna del PEM.
                If m_oFrm.TextBoxPem.Text.Trim <> "" AndAlso
                        ((oTabla.Rows(0).Item(PEM) IsNot System.DBNull.Value AndAlso oTabla.Rows(0).Item(PEM) <> m_oFrm.TextBoxPem.DecimalNumber) OrElse oTabla.Rows(0).Item(PEM) Is System.DBNull.Value) Then
                    ' An empty text box leaves the stored value as it was. Clearing PEM or
                    ' either dwelling count in the form never clears it in the database.
                    oTabla.Rows(0).Item(PEM) = m_oFrm.TextBoxPem.DecimalNumber
                End If

                'Si esta vacio el número de viviendas no tocamos la base de datos.
                If m_oFrm.textboxNumeroViviendas.Text.Trim <> "" AndAlso
                        ((oTabla.Rows(0).Item(NUMERO_VIVIENDAS) IsNot System.DBNull.Value AndAlso oTabla.Rows(0).Item(NUMERO_VIVIENDAS) <> m_oFrm.textboxNumeroViviendas.Text) OrElse oTabla.Rows(0).Item(NUMERO_VIVIENDAS) Is System.DBNull.Value) Then
                    oTabla.Rows(0).Item(NUMERO_VIVIENDAS) = m_oFrm.textboxNumeroViviendas.Text
                End If

                'Si esta vacio el número de viviendas afectadas no tocamos la base de datos.
                If m_oFrm.textboxNumeroViviendasAfectadas.Text.Trim <> "" AndAlso
                        ((oTabla.Rows(0).Item(NUMERO_VIVIENDAS_AFECTADAS) IsNot System.DBNull.Value AndAlso oTabla.Rows(0).Item(NUMERO_VIVIENDAS_AFECTADAS) <> m_oFrm.textboxNumeroViviendasAfectadas.Text) OrElse oTabla.Rows(0).Item(NUMERO_VIVIENDAS_AFECTADAS) Is System.DBNull.Value) Then
                    oTabla.Rows(0).Item(NUMERO_VIVIENDAS_AFECTADAS) = m_oFrm.textboxNumeroViviendasAfectadas.Text
                End If

                ' Unlike the fields above, the surface has no empty-text check. It is compared
                ' with DecimalNumber on every save.
                If (oTabla.Rows(0).Item("Superficie") IsNot System.DBNull.Value AndAlso oTabla.Rows(0).Item("Superficie") <> m_oFrm.textBoxSuperficie.DecimalNumber) OrElse oTabla.Rows(0).Item("Superficie") Is System.DBNull.Value Then
                    oTabla.Rows(0).Item("Superficie") = m_oFrm.textBoxSuperficie.DecimalNumber
                End If

                'El estado sólo puede ser modified.
                If oTabla.Rows(0).RowState = DataRowState.Modified Then
                    ' Only a row that some assignment above has changed is sent. Saving twice
                    ' without changes makes no database call.
                    oDatosTecnicos.UpdateDocumentoDatosTecnicos(m_dSetDatosTecnicos.Tables(DOCUMENTOS_DATOS_TECNICOS), EstadoDeUsuario.UsuarioConectado)
                    ' Accepting the changes makes the saved values the new baseline. The next
                    ' save then compares against them, and a later RejectChanges does not undo
                    ' this save.
                    m_dSetDatosTecnicos.Tables(DOCUMENTOS_DATOS_TECNICOS).AcceptChanges()
                End If

            Else
                'INSERT
                oDataRow = oTabla.NewRow

                ' The expediente and document ids tie the new row to the document this form
                ' was opened for.
                oDataRow.Item(CAMPO_ID_EXPEDIENTE) = m_iIdExpediente
                oDataRow.Item(CAMPO_ID_DOCUMENTO) = m_iIdDocumento

                If m_oFrm.TextBoxPem.Text.Trim <> "" Then
                    oDataRow.Item(PEM) = m_oFrm.TextBoxPem.DecimalNumber
                Else
                    ' On insert an empty box is stored as DBNull, whereas on update it leaves
                    ' the column untouched.
                    oDataRow.Item(PEM) = DBNull.Value
                End If

                'Si esta vacio el número de viviendas no tocamos la base de datos.
                If m_oFrm.textboxNumeroViviendas.Text.Trim <> "" Then
                    oDataRow.Item(NUMERO_VIVIENDAS) = m_oFrm.textboxNumeroViviendas.Text
                Else
                    oDataRow.Item(NUMERO_VIVIENDAS) = DBNull.Value
                End If

                'Si esta vacio el número de viviendas afectadas no tocamos la base de datos.
                If m_oFrm.textboxNumeroViviendasAfectadas.Text.Trim <> "" Then
                    oDataRow.Item(NUMERO_VIVIENDAS_AFECTADAS) = m_oFrm.textboxNumeroViviendasAfectadas.Text
                Else
                    oDataRow.Item(NUMERO_VIVIENDAS_AFECTADAS) = DBNull.Value
                End If

                oDataRow.Item("Superficie") = m_oFrm.textBoxSuperficie.DecimalNumber
                oTabla.Rows.Add(oDataRow)

                ' The whole table is passed. After the Rows.Add above, the new row is the one
                ' in Added state.
                oDatosTecnicos.InsertDocumentoDatosTecnicos(m_dSetDatosTecnicos.Tables(DOCUMENTOS_DATOS_TECNICOS), EstadoDeUsuario.UsuarioConectado)

                m_dSetDatosTecnicos.Tables(DOCUMENTOS_DATOS_TECNICOS).AcceptChanges()

                ' From now on this form takes the update path, so a second click does not
                ' insert a second row for the same document.
                m_bHayDocumentoDatosTecnicos = True

            End If

            oTabla = Nothing

        Catch ex As LogSavedException

            ' Undoes the edits of this attempt, including a row added for an insert. The table
            ' then matches the last accepted values, and a retry recompares from there.
            m_dSetDatosTecnicos.Tables(DOCUMENTOS_DATOS_TECNICOS).RejectChanges()

            Throw ex

        Catch ex As Exception

            ' Same logging pattern as the save button: log once, then raise LogSavedException.
            m_dSetDatosTecnicos.Tables(DOCUMENTOS_DATOS_TECNICOS).RejectChanges()

            LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New LogSavedException

        Finally

            oDatosTecnicos = Nothing

        End Try

    End Function

#End Region

#Region "Configuración del grid de superficies"

    ''' <summary>
    ''' función que configura la consulta que selecciona los datos a visualizar en el grid.
    ''' </summary>
    Private Sub ConfiguracionConsultaDinamicaSuperficies()

        ' Builds the column list that TablesManagerData uses to read
        ' Documentos_Superficies_Baremar. ConfiguracionGridSuperficies addresses these columns
        ' by position, and their InternalColumns index follows the order of AddColumn: 0
        ' Id_Superficie, 1 Id_Expediente, 2 Id_Documento, 3 Planta, 4 Id_Tipo_Planta, 5
        ' Id_Tipo_Superficie, 6 CT id, 7 Ct, 8 CU id, 9 Cu, 10 Numero_Plantas, 11 Superficie,
        ' 12 Fecha_Eliminacion. Inserting, removing or reordering a column shifts every index
        ' used there.
        Dim column As Generic.DataManager.TablesManagerColumn

        Try

            'creo el acceso a las tablas
            oTablesManagerData = New TablesManagerData

            'Columnas de la tabla de superficies
            oTablesManagerData.AddTable(TABLA_SUPERFICIES, TABLA_SUPERFICIES, 1)

            column = New Generic.DataManager.TablesManagerColumn
            With column
                .ColumnName = CAMPO_ID_SUPERFICIE
                .IsPK = True
                .TableName = TABLA_SUPERFICIES
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerData.AddColumn(column)

            'Configuración de la columna ID_EXPEDIENTE
            column = New Generic.DataManager.TablesManagerColumn
            With column
                .ColumnName = CAMPO_ID_EXPEDIENTE
                .IsPK = True
                .TableName = TABLA_SUPERFICIES
                ' Only the expediente and document ids carry a filter, so the grid holds only
                ' this document's surfaces. The integer is appended to the text, e.g. id 1234
                ' gives "= 1234".
                .Filter = "= " & m_iIdExpediente
                .IsIdentity = False
            End With
            oTablesManagerData.AddColumn(column)

            'Configuración de la columna ID_DOCUMENTO
            column = New Generic.DataManager.TablesManagerColumn
            With column
                .ColumnName = CAMPO_ID_DOCUMENTO
                .IsPK = True
                .TableName = TABLA_SUPERFICIES
                .Filter = "= " & m_iIdDocumento
                .IsIdentity = False
            End With
            oTablesManagerData.AddColumn(column)

            column = New Generic.DataManager.TablesManagerColumn
            With column
                .ColumnName = CAMPO_PLANTA
                .IsPK = True
                .TableName = TABLA_SUPERFICIES
                .Filter = ""
                .IsIdentity = False
                ' Planta, Id_Tipo_Planta and Id_Tipo_Superficie are the columns marked for
                ' ordering the rows.
                .OrderBy = True
            End With
            oTablesManagerData.AddColumn(column)

            column = New Generic.DataManager.TablesManagerColumn
            With column
                .ColumnName = "Id_Tipo_Planta"
                .IsPK = True
                .TableName = TABLA_SUPERFICIES
                .Filter = ""
                .IsIdentity = False
                .OrderBy = True
            End With
            oTablesManagerData.AddColumn(column)

            column = New Generic.DataManager.TablesManagerColumn
            With column
                .ColumnName = "Id_Tipo_Superficie"
                .IsPK = True
                .TableName = TABLA_SUPERFICIES
                .Filter = ""
                .IsIdentity = False
                .OrderBy = True
            End With
            oTablesManagerData.AddColumn(column)

            'Configuración del campo Id_Coeficiente
            column = New Generic.DataManager.TablesManagerColumn
            With column
                .ColumnName = CAMPO_ID_COEFICIENTE_CT
                .IsPK = True
                .TableName = TABLA_SUPERFICIES
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerData.AddColumn(column)

            column = New Generic.DataManager.TablesManagerColumn
            With column
                .ColumnName = CAMPO_CT
                .IsPK = False
                .TableName = TABLA_SUPERFICIES
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerData.AddColumn(column)

            column = New Generic.DataManager.TablesManagerColumn
            With column
                .ColumnName = CAMPO_ID_COEFICIENTE_CU
                .IsPK = True
                .TableName = TABLA_SUPERFICIES
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerData.AddColumn(column)

            column = New Generic.DataManager.TablesManagerColumn
            With column
                .ColumnName = CAMPO_CU
                .IsPK = False
                .TableName = TABLA_SUPERFICIES
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerData.AddColumn(column)

            'Configuración del campo Numero_Plantas
            column = New Generic.DataManager.TablesManagerColumn
            With column
                .ColumnName = CAMPO_NUMERO_PLANTAS
                .IsPK = False
                .TableName = TABLA_SUPERFICIES
                .Filter = ""
                .IsIdentity = False
                ' New rows start with one floor unless the user enters another number.
                .DefaultValue = "1"
            End With
            oTablesManagerData.AddColumn(column)

            column = New Generic.DataManager.TablesManagerColumn
            With column
                .ColumnName = "Superficie"
                .IsPK = False
                .TableName = TABLA_SUPERFICIES
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerData.AddColumn(column)

            ' This column has to be read even though it is never shown. The grid's RowFilter
            ' "Fecha_Eliminacion is null" refers to it, and a DataView filter naming a missing
            ' column fails.
            column = New Generic.DataManager.TablesManagerColumn
            With column
                .ColumnName = CAMPO_FECHA_ELIMINACION
                .IsPK = False
                .TableName = TABLA_SUPERFICIES
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerData.AddColumn(column)

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New LogSavedException

        Finally

            column = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' Función que configura el grid de superficies
    ''' </summary>
    Private Sub ConfiguracionGridSuperficies()

        ' Sets up GridSuperficies on m_dSetSuperficies. It reads the combo lists from
        ' m_dSetTipos, so both data sets must be loaded before this runs.
        Try

            With m_oFrm.GridSuperficies

                .Focus()

                .BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate)

                .ChangeDisplayMode(Gui.DisplayModes.View)

                .EnableAddNew = True
                .EnableEdit = True
                .EnableRemove = False

                'Asociamos las columnas definidas en la transición con las del DataGrid
                .Bind(New DataView(m_dSetSuperficies.Tables(TABLA_SUPERFICIES)))

                ' Rows with a deletion date stay in the table but are hidden from the grid.
                ' With EnableRemove False, rows are never removed through the grid.
                DirectCast(.DataSource, DataView).RowFilter = "Fecha_Eliminacion is null"

                .SetColumnCellType(0, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(1, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(2, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(10, WinDataGrid.CellTypes.ComboBox)
                .SetColumnCellType(3, WinDataGrid.CellTypes.ComboBox)

                .SetColumnCellType(5, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(4, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(6, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(8, WinDataGrid.CellTypes.TextBox)

                .SetColumnCellType(7, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(9, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(CT12, WinDataGrid.CellTypes.TextBox)

                'Formateamos los decimales que se van a visualizar
                .Binder.InternalColumns(11).StyleInfo.Format = FORMATO_GRID_CELDA_SUPERFICIE

                'deshabilitamos los click en el grid para que no seleccionen ninguna celda
                .Binder.InternalColumns(0).StyleInfo.Clickable = False
                .Binder.InternalColumns(1).StyleInfo.Clickable = False
                .Binder.InternalColumns(2).StyleInfo.Clickable = False


                'Configuración del tipo de planta
                .Binder.InternalColumns(4).StyleInfo.DataSource = m_dSetTipos.Tables(TIPOS_PLANTAS)
                .Binder.InternalColumns(4).StyleInfo.DisplayMember = m_dSetTipos.Tables(TIPOS_PLANTAS).Columns(NOMBRE).ColumnName
                .Binder.InternalColumns(4).StyleInfo.ValueMember = m_dSetTipos.Tables(TIPOS_PLANTAS).Columns("Id_Tipo_Planta").ColumnName

                'Configuración del Tipo de Superficie
                .Binder.InternalColumns(5).StyleInfo.DataSource = m_dSetTipos.Tables(TIPOS_SUPERFICIES)
                .Binder.InternalColumns(5).StyleInfo.DisplayMember = m_dSetTipos.Tables(TIPOS_SUPERFICIES).Columns(NOMBRE_CORTO_BAREMACION).ColumnName
                .Binder.InternalColumns(5).StyleInfo.ValueMember = m_dSetTipos.Tables(TIPOS_SUPERFICIES).Columns("Id_Tipo_Superficie").ColumnName

                'configuración del uso de los Coeficientes CT
                .Binder.InternalColumns(6).StyleInfo.DataSource = m_dSetTipos.Tables(TIPOS_CT)
                .Binder.InternalColumns(6).StyleInfo.DisplayMember = m_dSetTipos.Tables(TIPOS_CT).Columns(NOMBRE).ColumnName
                .Binder.InternalColumns(6).StyleInfo.ValueMember = m_dSetTipos.Tables(TIPOS_CT).Columns(ID_COEFICIENTE_USO).ColumnName

                'configuración del uso de los Coeficientes CU
                .Binder.InternalColumns(8).StyleInfo.DataSource = m_dSetTipos.Tables(TIPOS_CU)
                .Binder.InternalColumns(8).StyleInfo.DisplayMember = m_dSetTipos.Tables(TIPOS_CU).Columns(NOMBRE).ColumnName
                .Binder.InternalColumns(8).StyleInfo.ValueMember = m_dSetTipos.Tables(TIPOS_CU).Columns(ID_COEFICIENTE_USO).ColumnName

                'Permitir/Impedir que las columnas no ocupen todo el espacio del grid/control.
                .AllowResizeToFit = False

                'Ancho de las columnas.
                .SetColWidth(4, 4, 28)
                .SetColWidth(5, 5, 100)
                .SetColWidth(8, 8, 30)
                .SetColWidth(10, 10, 30)

                .SetColWidth(7, 7, 177)
                .SetColWidth(9, 9, 180)

                .SetColWidth(11, 11, 40)
                .SetColWidth(CT12, CT12, 60)
                .SetColWidth(6, 6, 40)

                'Las columnas de la tabla.
                .SetColHidden(1, 3, True)
                .SetColHidden(13, 13, True)

                .ChangeLanguage(ResourcesPool.Manager)

                'Pone el foco en la celda
                .CurrentCell.Activate(.Binder.RecordCount + 1, 4)
                .CurrentCell.ActivateOnGotFocus = True

                .Refresh()

                ' EndUpdate closes the BeginUpdate above. Any change added between them is
                ' drawn only once this runs.
                .EndUpdate(True)

            End With

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New LogSavedException

        End Try

    End Sub

    ''' <summary>
    ''' Función que configura el grid donde se haran los calculos de superficie por planta.
    ''' </summary>
    Private Sub ConfiguracionGridSuperficiesPlanta()

        ' Binds GridSuperficiesPlanta to dTableFinal of m_oSuperficiesTransformacion, which
        ' must be built before this runs. The number of columns is not fixed, so widths and
        ' formats past column 7 are applied up to InternalColumns.Count.
        Dim iCont As Integer

        With m_oFrm.GridSuperficiesPlanta

            Try

                .SuspendLayout()

                .BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate)

                .ChangeDisplayMode(Gui.DisplayModes.View)

                .EnableAddNew = True
                .EnableEdit = True
                .EnableRemove = False

                'Asociamos las columnas definidas en la transición con las del DataGrid
                'estas son las columnas sin los usos y sin las columnas planta.
                DirectCast(m_oFrm.GridSuperficiesPlanta, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).DataSource = Nothing

                'Asociamos la nueva tabla final
                m_oFrm.GridSuperficiesPlanta.Bind(m_oSuperficiesTransformacion.dTableFinal)

                ' Row 0 is the header row. Only its height changes.
                .SetRowHeight(0, 0, HEIGHT_ROW_HEADER)

                .SetColumnCellType(0, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(6, WinDataGrid.CellTypes.ComboBox)
                .SetColumnCellType(1, WinDataGrid.CellTypes.ComboBox)

                .SetColumnCellType(2, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(3, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(4, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(5, WinDataGrid.CellTypes.TextBox)

                'Configuración del tipo de planta
                .Binder.InternalColumns(2).StyleInfo.DataSource = m_dSetTipos.Tables(TIPOS_PLANTAS)
                .Binder.InternalColumns(2).StyleInfo.DisplayMember = m_dSetTipos.Tables(TIPOS_PLANTAS).Columns(NOMBRE).ColumnName
                .Binder.InternalColumns(2).StyleInfo.ValueMember = m_dSetTipos.Tables(TIPOS_PLANTAS).Columns("Id_Tipo_Planta").ColumnName
                'configuración del uso de los Coeficientes CT
                .Binder.InternalColumns(4).StyleInfo.DataSource = m_dSetTipos.Tables(TIPOS_CT)
                .Binder.InternalColumns(4).StyleInfo.DisplayMember = m_dSetTipos.Tables(TIPOS_CT).Columns(NOMBRE).ColumnName
                .Binder.InternalColumns(4).StyleInfo.ValueMember = m_dSetTipos.Tables(TIPOS_CT).Columns(ID_COEFICIENTE_USO).ColumnName
                'Configuración del Tipo de Superficie
                .Binder.InternalColumns(3).StyleInfo.DataSource = m_dSetTipos.Tables(TIPOS_SUPERFICIES)
                .Binder.InternalColumns(3).StyleInfo.DisplayMember = m_dSetTipos.Tables(TIPOS_SUPERFICIES).Columns(NOMBRE_CORTO_BAREMACION).ColumnName
                .Binder.InternalColumns(3).StyleInfo.ValueMember = m_dSetTipos.Tables(TIPOS_SUPERFICIES).Columns("Id_Tipo_Superficie").ColumnName

                'Ancho de las columnas.
                .SetColWidth(2, 2, 28)
                .SetColWidth(3, 3, 100)
                .SetColWidth(6, 6, 30)
                .SetColWidth(5, 5, 177)
                .SetColWidth(7, 7, 40)
                .SetColWidth(4, 4, 40)
                ' Every grid column from 8 to the last gets the same width of 60, however many
                ' columns the final table has.
                .SetColWidth(8, .Binder.InternalColumns.Count, 60)


                '6 columnas iniciales, 1 imaginaria, y dos de la tabla divididas.
                For iCont = 7 To .Binder.InternalColumns.Count - 1

                    .Binder.InternalColumns(iCont).StyleInfo.Format = FORMATO_GRID_CELDA_SUPERFICIE

                Next

                'Las columnas de la tabla.
                .SetColHidden(1, 1, True)

                .ChangeLanguage(ResourcesPool.Manager)

                .Refresh()

                .EndUpdate(True)

                'PONEMOS EL ORIGEN DE DATOS Y CARGAMOS LAS COLUMNAS DE LA TABLA INTERMEDIA
                m_oFrm.WinDataGrid1.Binder.DataSource = m_oSuperficiesTransformacion.dTableIntermedio

                ' Pairs with the SuspendLayout above. The form lays out this grid again only
                ' after the binding and column setup are done.
                .ResumeLayout()

            Catch ex As LogSavedException

                Throw ex

            Catch ex As Exception

                LogClient.SaveErrorInRemoteLogFile(ex)

                Throw New LogSavedException

            End Try

        End With

    End Sub

#End Region

End Class
