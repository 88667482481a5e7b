' Builds and opens grid dialogs for adding, changing and logically removing the records of one
' colegiado or entity, such as specialties, titles, statuses, attributes, bank accounts, phones,
' mails, addresses and notices. Each public ABM method works the same way: it loads its lookup
' tables into a DataSet through the shared CacheBDCliente, resets the TablesManager received in
' the constructor, describes each column (key, filter, default, combo source, cell type),
' registers the edited table, sets size, permission, logical-delete rules and audit values, and
' finally calls ShowDialog against DBCentral. Permission flags are read once in the constructor
' and reused by every dialog. Logical deletion goes through pairs of private callbacks that stamp
' or clear an end-date column, and that column is the one the dialog's LogicDeleteFilter tests.
' Unexpected errors are written to the remote log and replaced by LogSavedException, which callers
' receive instead of the original exception.
Imports System.Text

Imports Generic.DataManager

Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Databases
Imports Generic.Resources
Imports Generic.Resources.LanguagesClass
Imports Generic.ServiceComponents
Imports Generic.DataManager.Client
Imports Gui.Forms

Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.Seguridad.Permisos


Public Class ConfiguracionABMsColegiado

#Region "MiembrosPrivados"

    'El acceso a la Base de Datos
    Private m_oTablesManager As TablesManager
    ''' <summary>
    ''' Lookup cache created in the constructor. Every GetMasterTables method fills its DataSet
    ''' through it, either from a language-specific type table or from an SQL text. In each case the
    ''' table name passed here is the exact name that the ABM methods later use as ForeignTableName,
    ''' so the two must be renamed together.
    ''' </summary>
    Private oCacheBDCliente As CacheBDCliente
    ''' <summary>
    ''' Query description of the accounts linked to one entity, rebuilt from scratch by
    ''' Configuracion_DataSetServer_Cuentas on every call; it keeps the last entity's filter until
    ''' that method runs again.
    ''' </summary>
    Private oTablesManagerDataCuentas As TablesManagerData

    ''' <summary>
    ''' Query description of ARQ_Cargos for one colegiado. Configuracion_DataSetServer_Cargos
    ''' replaces it, and GetMasterTablesIncompatibilidades reads its Tables, TablesOnlyForFilter,
    ''' Columns and ColumnsOnlyForFilter right after, so the build call must come first.
    ''' </summary>
    Private oTablesManagerDataCargos As TablesManagerData

    'Permisos para acceder a lo enciclopedia
    Private bPermisoGestionArquitecto As Boolean
    ''' <summary>
    ''' Flags cached by CargarPermisos when the object is built. The arquitecto flag controls most
    ''' dialogs, the document-registry flag controls bank accounts and cobros/pagos, and the
    ''' global-admin flag controls ABMOtrosDatos; a False flag opens that dialog disabled.
    ''' </summary>
    Private bPermisoGestionRegistroDocs As Boolean
    Private bPermisoGestionAdministradorGlobal As Boolean

#End Region

#Region "Constantes"

    ''' <summary>
    ''' Names of the edited tables. The dialogs that have a numbered key column also pass the same
    ''' name as that column's SequenceName.
    ''' </summary>
    Private Const TABLA_ESPECIALIDADES As String = "ARQ_Especialista"
    Private Const TABLA_INCOMPATIBILIDADES As String = "ARQ_Incompatibilidades"
    Private Const TABLA_SANCIONES As String = "ARQ_Sanciones"
    Private Const TABLA_TITULOS As String = "ARQ_Titulos"
    Private Const TABLA_HABILITADOS As String = "ARQ_ObrasHabilitados"
    Private Const TABLA_ESTATUS_LABORAL As String = "ARQ_Estatus_Laboral"
    Private Const TABLA_ESTATUS_COLEGIAL As String = "ARQ_Estatus_Colegial"
    Private Const TABLA_ESTATUS_PAGOS As String = "ARQ_Estatus_Pagos"
    Private Const TABLA_ESTATUS_HABILITADO As String = "ARQ_Estatus_Habilitado"
    ''' <summary>
    ''' Source of the cargo combo in the incompatibilities dialog: it is both the table the server
    ''' query reads and the ForeignTableName the combo points to.
    ''' </summary>
    Private Const TABLA_CARGOS As String = "ARQ_Cargos"

    Private Const TABLA_ENTIDADES_CUENTAS_BANCARIAS As String = "DATOS_ENTIDADES_Cuentas_Bancarias"
    Private Const TABLA_ENTIDADES_ENTIDADES_CUENTAS As String = "DATOS_ENTIDADES_Entidades_Cuentas_Bancarias"

    ''' <summary>
    ''' Shared by the public-data, other-data and data-protection dialogs; their rows are told apart
    ''' only by the Id_Ambito filter and default that each of those dialogs sets.
    ''' </summary>
    Private Const TABLA_ATRIBUTOS As String = "ARQ_Atributos"

    ''' <summary>
    ''' Area ids used as defaults for the country and region combos in the titles and addresses
    ''' dialogs; they are converted with CStr before being assigned.
    ''' </summary>
    Private Const ID_AREA_ESPAÑA As Integer = 100
    Private Const ID_AREA_GALICIA As Integer = 71

    Private Const ID_TIPO_EDIFICIO As Integer = 3
    ''' <summary>
    ''' Default for Id_Tipo_Titulo in ABMTitulos.
    ''' </summary>
    Private Const ID_TITULO_LICENCIADO As Integer = 3

    'Con este cuelgo los dataset que no agrupan con el DataSet de la tabla que leo
    Dim Tables_Cuentas As SortedList
    Dim Columns_Cuentas As ArrayList
    Dim Columns_Cuentas_Filtrado As ArrayList
    Dim Tables_Cuentas_Filtrado As ArrayList

#Region "Telefonos del colegiado"

    ''' <summary>
    ''' The telephone number itself lives in the first table and is tied to an entity through the
    ''' second; ABMTelefonos edits the link table and joins the first one only for filtering.
    ''' </summary>
    Private Const NOMBRE_TABLA_TELEFONOS As String = "DATOS_ENTIDADES_Telefonos"
    Private Const NOMBRE_TABLA_ENTIDADES_TELEFONOS As String = "DATOS_ENTIDADES_Entidades_Telefonos"

#End Region

#Region "Mails del colegiado"

    ''' <summary>
    ''' Same split as telephones: the address text is in the first table and the entity link, type
    ''' and dates are in the second, which is the one ABMMails edits.
    ''' </summary>
    Private Const NOMBRE_TABLA_MAILS As String = "DATOS_ENTIDADES_Mail"
    Private Const NOMBRE_TABLA_ENTIDADES_MAILS As String = "DATOS_ENTIDADES_Entidades_Mail"

#End Region

#Region "Direcciones del colegiado"

    ''' <summary>
    ''' Street data live in DATOS_Domicilios; DATOS_Objetos_Domicilios links an entity to an address
    ''' with type and dates and is the table ABMDomicilios edits.
    ''' </summary>
    Private Const NOMBRE_TABLA_DOMICILIOS As String = "DATOS_Domicilios"
    Private Const NOMBRE_TABLA_OBJETOS_DOMICILIOS As String = "DATOS_Objetos_Domicilios"

#End Region

#Region "Tablas de oficinas y bancos"

    ''' <summary>
    ''' NOMBRE_TABLA_BANCOS and NOMBRE_TABLA_OFICINAS name both the cached lookup tables filled by
    ''' GetMasterTablesCuentasBancarias and the filter-only tables joined in ABMCuentasBancarias, so
    ''' one name serves both roles.
    ''' </summary>
    Private Const NOMBRE_TABLA_BANCOS As String = "DATOS_ENTIDADES_Bancos"
    Private Const NOMBRE_TABLA_OFICINAS As String = "DATOS_ENTIDADES_Bancos_Oficinas"
    Private Const NOMBRE_TABLA_CUENTAS As String = "DATOS_ENTIDADES_Cuentas_Bancarias"
    Private Const NOMBRE_TABLA_ORGANISMOS As String = "DATOS_ENTIDADES_Organismos"
    Private Const NOMBRE_TABLA_ENTIDADES_CUENTAS As String = "DATOS_ENTIDADES_Entidades_Cuentas_Bancarias"

#End Region

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Keeps the caller's TablesManager, which every ABM method resets and reconfigures, so one
    ''' instance drives one dialog at a time. It also creates the lookup cache and loads the
    ''' permission flags. A LogSavedException passes through untouched, and any other failure is
    ''' logged remotely and replaced by a new LogSavedException, the pattern the rest of the class
    ''' repeats.
    ''' </summary>
    Public Sub New(ByVal oTablesManager As TablesManager)
        Try
            m_oTablesManager = oTablesManager
            oCacheBDCliente = New CacheBDCliente
            ' Permissions are read only here. Later changes to the user's permissions are not seen
            ' by dialogs opened through this instance, except the global-admin checks in the
            ' cobros/pagos code, which query PermisosUsuario directly each time.
            CargarPermisos()
        Catch ex As LogSavedException
            ' Already logged by the code that raised it, so it is passed on without a second log
            ' entry.
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try
    End Sub

#End Region

#Region "Permisos"

    ''' <summary>
    ''' Sets the three cached flags from PermisosUsuario. With no permission object, all three are
    ''' set to False, so every dialog of this class opens disabled. Errors are shown to the user
    ''' instead of rethrown, so construction still finishes; any flag not yet assigned when the
    ''' error happened keeps its default False.
    ''' </summary>
    Private Sub CargarPermisos()
        Try
            If PermisosUsuario IsNot Nothing Then
                bPermisoGestionArquitecto = PermisosUsuario.TienePermisosPara(Permisos.Funcionalidades.GestionDeArquitectos)
                bPermisoGestionRegistroDocs = PermisosUsuario.TienePermisosPara(Permisos.Funcionalidades.GestionYRegistroDeDocumentos)
                bPermisoGestionAdministradorGlobal = PermisosUsuario.TienePermisosPara(Permisos.Funcionalidades.AdministradorGlobal)
            Else
                bPermisoGestionArquitecto = False
                bPermisoGestionRegistroDocs = False
                bPermisoGestionAdministradorGlobal = False
            End If
        Catch ex As LogSavedException
            ' The exception is already logged, so only its message is shown next to the generic
            ' error text.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region '1. Permisos
#Region "ABM Especialidades"

#Region "2. Tipos"

#Region "2.1. Master Table"
    ''' <summary>
    ''' Returns a new DataSet holding the two lookups of the specialties grid, both in the current
    ''' interface language: specialty statuses and the specialty catalogue. Their table names are
    ''' the ForeignTableName values of the two combos in ABMEspecialistas, and the second argument
    ''' of each call names the id column the combo stores.
    ''' </summary>
    Private Function GetMasterTablesEspecialidades() As DataSet
        Dim ds As DataSet
        Dim iIdioma As Languages


        Try
            ds = New DataSet
            iIdioma = ResourcesPool.ActualLanguage

            'Obtenemos las MasterTable
            '1. Tipos_ARQ_Estatus_Especialistas.
            oCacheBDCliente.DameTablaEnIdioma(ds, "TIPOS_ARQ_Estatus_Especialistas", "Id_Estatus_Especialista", iIdioma)
            '2. Tipos_ARQ_Especialistas
            oCacheBDCliente.DameTablaEnIdioma(ds, "TIPOS_ARQ_Especialistas", "Id_Especialidad", iIdioma)


            Return ds

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        Finally
        End Try

    End Function

#End Region

#Region "2.2. ABM"

    ''' <summary>
    ''' Opens the specialties grid of one colegiado. Rows are filtered to that colegiado and new
    ''' rows receive its id through a hidden default. Each specialty shows its catalogue name and
    ''' status through combo columns, and deletion is logical through Fecha_Baja. The id text is
    ''' concatenated into the filter unquoted, so it is expected to be a plain number.
    ''' </summary>
    Public Function ABMEspecialistas(ByVal sIdColegiado As String)
        Dim dsMaster As DataSet 'Con las tablas maestras de la entidad
        Dim oColumn As TablesManagerColumn 'Columna que uso

        Try
            '1. Cargamos las master tables
            dsMaster = New DataSet
            dsMaster = GetMasterTablesEspecialidades()

            '2. Establecemos las columnas de las tablas.
            m_oTablesManager.Reset()

            '2.1. Id Colegiado.
            oColumn = New TablesManagerColumn
            ' Hidden key column that both filters and fills. For id 57 the filter text becomes " =
            ' 57 ", and SetDefaultValue with DefaultValue writes 57 into each new row, so every
            ' specialty added here belongs to the same colegiado. Width 0 keeps it off the grid as
            ' well.
            oColumn.ColumnName = "Id_Colegiado"
            oColumn.TableName = TABLA_ESPECIALIDADES
            oColumn.IsPK = True
            oColumn.Width = 0 'Para que no se vea en el Editor
            oColumn.Filter = " = " & sIdColegiado & " "
            'Valor por defecto
            oColumn.SetDefaultValue = True
            oColumn.DefaultValue = sIdColegiado
            'La visiblidad es para que no se muestre en pantalla
            oColumn.Visibility = TablesManagerColumn.iVisibility.Hidden
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)


            '2.2. Id Especialidad y Num_Especialidad (clave)
            oColumn = New TablesManagerColumn
            ' Number drawn from a sequence named after the table. It is hidden and read-only, and
            ' OrderBy makes the grid sort by it. Unlike the number columns of the other dialogs,
            ' it is not marked as key here.
            oColumn.ColumnName = "Num_Especialidad"
            oColumn.ColumnAlias = "Numero"
            oColumn.TableName = TABLA_ESPECIALIDADES
            oColumn.IsPK = False
            oColumn.OrderBy = True
            oColumn.IsIdentity = True
            oColumn.ReadOnly = True
            oColumn.Visibility = TablesManagerColumn.iVisibility.Hidden
            oColumn.SequenceName = TABLA_ESPECIALIDADES
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.2. ID_Especialidad (clave)
            oColumn = New TablesManagerColumn
            ' Key column edited through a combo over TIPOS_ARQ_Especialistas: the stored value is
            ' Id_Especialidad and the text shown is Nombre. ForeignColumnName is qualified with
            ' the table name, as in the other catalogue combos of this class.
            oColumn.ColumnName = "ID_Especialidad"
            oColumn.ColumnAlias = "Especialidad"
            oColumn.Width = 120
            oColumn.IsPK = True
            oColumn.TableName = TABLA_ESPECIALIDADES
            'La clave ajena que relaciona con la tabla con el catálogo oficial Tipos_ARQ.
            oColumn.ForeignTableName = "TIPOS_ARQ_Especialistas"
            oColumn.ForeignKey = True
            oColumn.ForeignDisplayMember = "Nombre"
            oColumn.ForeignColumnName = "TIPOS_ARQ_Especialistas.Id_Especialidad"
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.3. ID_Estatus_Especialista (clave)
            oColumn = New TablesManagerColumn
            ' Status combo over TIPOS_ARQ_Estatus_Especialistas; not part of the key, so the
            ' status of an existing specialty can be changed in place.
            oColumn.ColumnName = "ID_Estatus_Especialista"
            oColumn.ColumnAlias = "Estado_Especialidad"
            oColumn.TableName = TABLA_ESPECIALIDADES
            oColumn.Width = 90
            'La clave ajena que relaciona con la tabla con el catálogo oficial Tipos_ARQ_Estatus_Especialistas.
            oColumn.ForeignTableName = "TIPOS_ARQ_Estatus_Especialistas"
            oColumn.ForeignKey = True
            oColumn.ForeignDisplayMember = "Nombre"
            oColumn.ForeignColumnName = "TIPOS_ARQ_Estatus_Especialistas.Id_Estatus_Especialista"
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)


            '2.4. Fecha_Alta (clave)
            oColumn = New TablesManagerColumn
            ' Marked as key together with Id_Colegiado and ID_Especialidad. CStr(Now) is evaluated
            ' while the dialog is being configured, so every row added during one opening of the
            ' dialog gets the same default timestamp, not the time of its own insertion.
            oColumn.ColumnName = "Fecha_Alta"
            oColumn.TableName = TABLA_ESPECIALIDADES
            oColumn.ColumnType = WinDataGrid.CellTypes.MonthCalendar
            oColumn.IsPK = True
            oColumn.Width = 85
            oColumn.DefaultValue = CStr(Now)
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.5. Fecha_Baja 
            oColumn = New TablesManagerColumn
            ' Not edited by the delete action directly: DeletedRowsEspecialidades writes it,
            ' RestoreRowsEspecialidades clears it, and the logical-delete filter below tests it.
            oColumn.ColumnName = "Fecha_Baja"
            oColumn.TableName = TABLA_ESPECIALIDADES
            oColumn.Width = 85
            oColumn.ColumnType = WinDataGrid.CellTypes.MonthCalendar
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.6. Fecha_Cambio_Estatus 
            oColumn = New TablesManagerColumn
            oColumn.ColumnName = "Fecha_Cambio_Estatus"
            oColumn.TableName = TABLA_ESPECIALIDADES
            oColumn.Width = 85
            oColumn.ColumnType = WinDataGrid.CellTypes.MonthCalendar
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '3. Añadimos la tabla
            m_oTablesManager.AddTable(TABLA_ESPECIALIDADES, TABLA_ESPECIALIDADES, 1)

            '4. Cargamos las caracteristicas generales del diálogo
            m_oTablesManager.Height = 300
            m_oTablesManager.Width = 470

            ' Without the arquitecto permission the grid is disabled, but ShowDialog still runs,
            ' so the records are still displayed.
            If Not bPermisoGestionArquitecto Then
                m_oTablesManager.Enabled = False
            End If

            '5. Con Borrado lógico.
            m_oTablesManager.HasLogicDelete = True
            ' ADO.NET expression syntax: IsNull turns a missing Fecha_Baja into '' and Convert
            ' makes it text, so a row counts as deleted exactly when Fecha_Baja holds a date. A
            ' row with null Fecha_Baja evaluates '' <> '' as false and stays active; once the
            ' delete callback stamps the current time, it matches.
            m_oTablesManager.LogicDeleteFilter = " Convert(isNull(Fecha_Baja,''),System.String) <> '' "
            ' The library is given these callbacks instead of physically removing rows. The delete
            ' callback sets the same column the filter above tests and the restore callback clears
            ' it, so the filter and both callbacks must name the same column.
            m_oTablesManager.RestoreRowDelegate = New TablesManager.DeleteRestoreRow(AddressOf RestoreRowsEspecialidades)
            m_oTablesManager.DeleteRowDelegate = New TablesManager.DeleteRestoreRow(AddressOf DeletedRowsEspecialidades)

            '6. Añadimos las MasterTables
            m_oTablesManager.MasterTables = dsMaster

            '7. Actualizamos la tabla de auditoria
            m_oTablesManager.AuditDBValues = New Object() {EstadoDeUsuario.UsuarioConectado}

            '8. Cargamos el estilo
            m_oTablesManager.ResourceKeyForTitle = "TextEspecialidadesColegiado"
            ' Applied after sizes, permissions and the title key are set, right before the dialog
            ' is shown.
            m_oTablesManager.ApplyStyle(Constantes.oEstilo)

            '9. Mostramos el diálogo
            m_oTablesManager.ShowDialog("DBCentral")

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try

    End Function
    ''' <summary>
    ''' Logical-delete callback: instead of removing the row, it stamps Fecha_Baja with the current
    ''' date and time, which makes the row match the LogicDeleteFilter of ABMEspecialistas.
    ''' </summary>
    Private Function DeletedRowsEspecialidades(ByVal dRow As DataRow)
        Try
            'Cambiamos la Fecha_Baja.
            dRow.Item("Fecha_Baja") = Now

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Undo of the logical delete: DBNull in Fecha_Baja makes IsNull in the filter produce ''
    ''' again, so the row counts as active.
    ''' </summary>
    Private Function RestoreRowsEspecialidades(ByVal dRow As DataRow)
        Try
            'Cambiamos la Fecha_Baja.
            dRow.Item("Fecha_Baja") = DBNull.Value
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try
    End Function

#End Region

#End Region

#End Region

#Region "ABM Incompatibilidades"

#Region "2. Tipos"

#Region "2.1. Master Table"

    ''' <summary>
    ''' Builds the lookup set of the incompatibilities grid. The cargos come straight from the
    ''' server for this colegiado only: Configuracion_DataSetServer_Cargos fills
    ''' oTablesManagerDataCargos, and GetTable then reads that description, so the call order
    ''' matters. With no cargos, a BusinessException with the TextNoExistenCargas message is raised,
    ''' logged here and passed on, and the dialog is never built. Incompatibility types and
    ''' municipalities come from the cache.
    ''' </summary>
    Private Function GetMasterTablesIncompatibilidades(ByVal sIdColegiado As Integer) As DataSet
        Dim dsMasterAux As DataSet
        Dim dsMaster As DataSet
        Dim iIdioma As Languages
        Dim sb As StringBuilder

        Try

            iIdioma = ResourcesPool.ActualLanguage

            'Obtenemos las MasterTable
            dsMaster = New DataSet
            dsMasterAux = New DataSet
            Dim oTablesManagerServer As New Generic.DataManager.Server.TablesManagerServer

            ' Must run before GetTable: it replaces oTablesManagerDataCargos with a description
            ' filtered to this colegiado. Otherwise GetTable would read the previous colegiado's
            ' filter or an uninitialised field.
            Configuracion_DataSetServer_Cargos(sIdColegiado)
            'Obtenemos los cargos
            dsMaster.Tables.Add(oTablesManagerServer.GetTable("DBCentral", TABLA_CARGOS, oTablesManagerDataCargos.Tables, oTablesManagerDataCargos.TablesOnlyForFilter, oTablesManagerDataCargos.Columns, oTablesManagerDataCargos.ColumnsOnlyForFilter, 0, 1))
            ' The table is looked up by TABLA_CARGOS, so the table that GetTable returns must
            ' carry that name. An empty result stops the method here, before any further lookup is
            ' loaded.
            If dsMaster.Tables.Item(TABLA_CARGOS).Rows.Count <= 0 Then
                Throw New BusinessException(ResourcesPool.GetString("TextNoExistenCargas"))
            End If


            ' These table names match the ForeignTableName of the incompatibility-type and
            ' municipality columns in ABMIncompatibilidades.
            oCacheBDCliente.DameTablaEnIdioma(dsMaster, "TIPOS_ARQ_Incompatibilidades", "Id_Incompatibilidad", iIdioma)
            oCacheBDCliente.DameTablaSelect(dsMaster, "TIPOS_Municipios", Consultas.sQuerySelectAreasGeograficas(iIdioma, SolteVan.EvlaRex.Constantes.TipoAreaGeografica.Municipio))

            Return dsMaster

        Catch ex As BusinessException
            ' The log receives MessageForLog, while the original exception, with the message meant
            ' for the user, continues to the caller.
            LogClient.SaveErrorInRemoteLogFile(ex.MessageForLog)
            Throw ex
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try

    End Function

#End Region

#Region "2.2. ABM"

    ''' <summary>
    ''' Opens the incompatibilities grid of one colegiado. The lookups are loaded before Reset, so a
    ''' colegiado with no cargos fails before the shared TablesManager is touched. Besides text,
    ''' checkbox and date columns, the grid offers three combos: incompatibility type, the
    ''' colegiado's own cargos and the municipality. Deletion is logical through Fecha_Final.
    ''' </summary>
    Public Function ABMIncompatibilidades(ByVal sIdColegiado As String)
        Dim dsMaster As DataSet 'Con las tablas maestras de la entidad
        Dim oColumn As TablesManagerColumn 'Columna que uso

        Try
            '1. Cargamos las master tables
            dsMaster = GetMasterTablesIncompatibilidades(sIdColegiado)

            '2. Establecemos las columnas de las tablas.
            m_oTablesManager.Reset()

            '2.1. Id Colegiado.
            oColumn = New TablesManagerColumn
            ' Same hidden filter-and-default key as in the specialties dialog: the rows shown and
            ' the rows added both belong to this colegiado.
            oColumn.ColumnName = "Id_Colegiado"
            oColumn.TableName = TABLA_INCOMPATIBILIDADES
            oColumn.IsPK = True
            oColumn.Filter = " = " & sIdColegiado & " "
            'Valor por defecto
            oColumn.SetDefaultValue = True
            oColumn.DefaultValue = sIdColegiado
            'La visiblidad es para que no se muestre en pantalla
            oColumn.Visibility = TablesManagerColumn.iVisibility.Hidden
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.2. Num_Incompatibilidad (clave)
            oColumn = New TablesManagerColumn
            ' Sequence-numbered key, hidden and used for ordering; unlike the specialties number,
            ' it is part of the key and not marked read-only.
            oColumn.ColumnName = "Num_Incompatibilidad"
            oColumn.ColumnAlias = "Numero"
            oColumn.TableName = TABLA_INCOMPATIBILIDADES
            oColumn.IsPK = True
            oColumn.OrderBy = True
            oColumn.IsIdentity = True
            oColumn.Visibility = TablesManagerColumn.iVisibility.Hidden
            oColumn.SequenceName = TABLA_INCOMPATIBILIDADES
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.3. Descripcion
            oColumn = New TablesManagerColumn
            oColumn.ColumnName = "Descripcion"
            oColumn.Width = 95
            oColumn.TableName = TABLA_INCOMPATIBILIDADES
            oColumn.ColumnType = WinDataGrid.CellTypes.TextBox
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)


            '2.4. ID_Tipo_Incompatibilidad
            oColumn = New TablesManagerColumn
            oColumn.ColumnName = "ID_Tipo_Incompatibilidad"
            oColumn.ColumnAlias = "Tipo_Incompatibilidad"
            oColumn.TableName = TABLA_INCOMPATIBILIDADES
            oColumn.ForeignTableName = "TIPOS_ARQ_Incompatibilidades"
            oColumn.ForeignKey = True

            oColumn.Width = 130
            oColumn.ForeignDisplayMember = "Nombre"
            oColumn.ForeignColumnName = "TIPOS_ARQ_Incompatibilidades.Id_Incompatibilidad"
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.4. Num_Cargo
            oColumn = New TablesManagerColumn
            ' The values come from the cargos table loaded for this colegiado only, so only that
            ' colegiado's own cargos can be chosen. Num_Cargo is stored and the cargo's
            ' Descripcion is shown; these two names must match the columns set up in
            ' Configuracion_DataSetServer_Cargos.
            oColumn.ColumnName = "Num_Cargo"
            oColumn.ColumnAlias = "Cargo_Asociado"
            oColumn.TableName = TABLA_INCOMPATIBILIDADES
            oColumn.IsNotManage = True

            oColumn.Width = 105
            oColumn.ForeignKey = True
            oColumn.ForeignColumnName = "Num_Cargo"
            oColumn.ForeignTableName = TABLA_CARGOS
            oColumn.ForeignDisplayMember = "Descripcion"
            oColumn.Visibility = TablesManagerColumn.iVisibility.Visible
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.5. Observaciones
            oColumn = New TablesManagerColumn
            oColumn.ColumnName = "Observaciones"
            oColumn.Width = 95
            oColumn.TableName = TABLA_INCOMPATIBILIDADES
            oColumn.ColumnType = WinDataGrid.CellTypes.TextBox
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.6. EXCEDENCIA
            oColumn = New TablesManagerColumn
            ' Stored through a checkbox cell; no other column of this dialog depends on it.
            oColumn.ColumnName = "Excedencia"
            oColumn.Width = 80
            oColumn.TableName = TABLA_INCOMPATIBILIDADES
            oColumn.ColumnType = WinDataGrid.CellTypes.CheckBox

            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.7. ID_Municipio_Incompatibilidad
            oColumn = New TablesManagerColumn
            ' Stores the ID_Area of a row of the cached TIPOS_Municipios list; nothing in this
            ' dialog narrows that list by province.
            oColumn.ColumnName = "ID_Municipio"
            oColumn.Width = 85
            oColumn.TableName = TABLA_INCOMPATIBILIDADES
            'Añadimos la clave ajena que la asocia a la tabla de Municipios 
            oColumn.ForeignTableName = "TIPOS_Municipios"
            oColumn.ForeignKey = True

            oColumn.ForeignDisplayMember = "Nombre"
            oColumn.ForeignColumnName = "ID_Area"
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.8.3. Fecha_Alta
            oColumn = New TablesManagerColumn
            ' The default start is the moment the dialog was configured, shared by all rows added
            ' in one opening.
            oColumn.ColumnName = "Fecha_Inicial"
            oColumn.Width = 85
            oColumn.TableName = TABLA_INCOMPATIBILIDADES
            oColumn.ColumnType = WinDataGrid.CellTypes.MonthCalendar
            oColumn.DefaultValue = CStr(Now)
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.8.4. Fecha_Baja
            oColumn = New TablesManagerColumn
            oColumn.ColumnName = "Fecha_Final"
            oColumn.Width = 85
            oColumn.TableName = TABLA_INCOMPATIBILIDADES
            oColumn.ColumnType = WinDataGrid.CellTypes.MonthCalendar
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '3. Añadimos la tabla
            m_oTablesManager.AddTable(TABLA_INCOMPATIBILIDADES, TABLA_INCOMPATIBILIDADES, 1)

            '4. Cargamos las caracteristicas generales del diálogo
            m_oTablesManager.Height = 300
            m_oTablesManager.Width = 860

            If Not bPermisoGestionArquitecto Then
                m_oTablesManager.Enabled = False
            End If

            '5. Con Borrado lógico.
            m_oTablesManager.HasLogicDelete = True
            ' Same null test as the specialties filter, applied to Fecha_Final, the column the two
            ' callbacks of this dialog write.
            m_oTablesManager.LogicDeleteFilter = " Convert(isNull(Fecha_Final,''),System.String) <> '' "
            m_oTablesManager.RestoreRowDelegate = New TablesManager.DeleteRestoreRow(AddressOf RestoreRowsIncompatibilidades)
            m_oTablesManager.DeleteRowDelegate = New TablesManager.DeleteRestoreRow(AddressOf DeletedRowsIncompatibilidades)

            '6. Añadimos las MasterTables
            m_oTablesManager.MasterTables = dsMaster

            '7. Actualizamos la tabla de auditoria
            m_oTablesManager.AuditDBValues = New Object() {EstadoDeUsuario.UsuarioConectado}

            '8. Cargamos el estilo
            m_oTablesManager.ResourceKeyForTitle = "TextIncompatibilidadesColegiado"
            m_oTablesManager.ApplyStyle(Constantes.oEstilo)

            '9. Mostramos el diálogo
            m_oTablesManager.ShowDialog("DBCentral")

        Catch ex As BusinessException
            ' The BusinessException for a colegiado without cargos arrives here already logged and
            ' is passed on so its message can reach the user.
            Throw ex
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try

    End Function


    ''' <summary>
    ''' Logical delete for incompatibilities: stamps Fecha_Final with the current time so the row
    ''' matches the filter that tests Fecha_Final.
    ''' </summary>
    Private Function DeletedRowsIncompatibilidades(ByVal dRow As DataRow)
        Try
            'Cambiamos la Fecha_Final.
            dRow.Item("Fecha_Final") = Now

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try
    End Function


    ''' <summary>
    ''' Clears Fecha_Final, so the filter's IsNull yields '' again and the incompatibility counts as
    ''' active.
    ''' </summary>
    Private Function RestoreRowsIncompatibilidades(ByVal dRow As DataRow)
        Try
            'Cambiamos la Fecha_Final.
            dRow.Item("Fecha_Final") = DBNull.Value
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try
    End Function

#End Region

#End Region

#End Region

#Region "ABM Sanciones"

#Region "2. Tipos"

#Region "2.2. ABM"
    ''' <summary>
    ''' Opens the sanctions grid of one colegiado. No lookup table is loaded and MasterTables is
    ''' never set, because none of its columns is a foreign key: the grid holds a hidden number,
    ''' free text, start and end dates and the Inhabilita_IXMEVIO checkbox. Deletion is logical
    ''' through Fecha_Final.
    ''' </summary>
    Public Function ABMSanciones(ByVal sIdColegiado As String)
        Dim ds As DataSet
        Dim oColumn As TablesManagerColumn 'Columna que uso

        Try

            '2. Establecemos las columnas de las tablas.
            m_oTablesManager.Reset()

            '2.1. Id Colegiado.
            oColumn = New TablesManagerColumn
            ' Hidden key that restricts the grid to this colegiado and writes the same id into
            ' each new sanction.
            oColumn.ColumnName = "Id_Colegiado"
            oColumn.TableName = TABLA_SANCIONES
            oColumn.IsPK = True
            oColumn.Filter = " = " & sIdColegiado & " "
            'Valor por defecto
            oColumn.SetDefaultValue = True
            oColumn.DefaultValue = sIdColegiado
            'La visiblidad es para que no se muestre en pantalla
            oColumn.Visibility = TablesManagerColumn.iVisibility.Hidden
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)


            '2.2. Num_Sancion (clave)
            oColumn = New TablesManagerColumn
            ' Hidden, read-only, sequence-numbered key that also sets the sort order.
            oColumn.ColumnName = "Num_Sancion"
            oColumn.ColumnAlias = "Numero"
            oColumn.TableName = TABLA_SANCIONES
            oColumn.IsPK = True
            oColumn.OrderBy = True
            oColumn.IsIdentity = True
            oColumn.ReadOnly = True
            oColumn.Visibility = TablesManagerColumn.iVisibility.Hidden
            oColumn.SequenceName = TABLA_SANCIONES
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.3. Descripcion
            oColumn = New TablesManagerColumn
            oColumn.ColumnName = "Descripcion"
            oColumn.Width = 360
            oColumn.TableName = TABLA_SANCIONES
            oColumn.ColumnType = WinDataGrid.CellTypes.TextBox
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.8.3. Fecha_Alta
            oColumn = New TablesManagerColumn
            ' Default start date captured when the dialog is configured; Fecha_Final below starts
            ' empty, so a new sanction counts as active.
            oColumn.ColumnName = "Fecha_Inicial"
            oColumn.Width = 85
            oColumn.DefaultValue = CStr(Now)
            oColumn.TableName = TABLA_SANCIONES
            oColumn.ColumnType = WinDataGrid.CellTypes.MonthCalendar
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.8.4. Fecha_Baja
            oColumn = New TablesManagerColumn
            oColumn.ColumnName = "Fecha_Final"
            oColumn.Width = 85
            oColumn.TableName = TABLA_SANCIONES
            oColumn.ColumnType = WinDataGrid.CellTypes.MonthCalendar
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.8.5. Inhabilita_IXMEVIO
            oColumn = New TablesManagerColumn
            oColumn.ColumnName = "Inhabilita_IXMEVIO"
            oColumn.Width = ID_AREA_ESPAÑA
            oColumn.TableName = TABLA_SANCIONES
            oColumn.ColumnType = WinDataGrid.CellTypes.CheckBox
            oColumn.Visibility = TablesManagerColumn.iVisibility.Visible
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '3. Añadimos la tabla
            m_oTablesManager.AddTable(TABLA_SANCIONES, TABLA_SANCIONES, 1)

            '4. Cargamos las caracteristicas generales del diálogo
            m_oTablesManager.Height = 300
            ' This width does not survive: the dialog is resized again further down before the
            ' style is applied.
            m_oTablesManager.Width = 275

            If Not bPermisoGestionArquitecto Then
                m_oTablesManager.Enabled = False
            End If

            '5. Con Borrado lógico.
            m_oTablesManager.HasLogicDelete = True
            m_oTablesManager.LogicDeleteFilter = " Convert(isNull(Fecha_Final,''),System.String) <> '' "
            m_oTablesManager.RestoreRowDelegate = New TablesManager.DeleteRestoreRow(AddressOf RestoreRowsSanciones)
            m_oTablesManager.DeleteRowDelegate = New TablesManager.DeleteRestoreRow(AddressOf DeletedRowsSanciones)

            '7. Actualizamos la tabla de auditoria
            m_oTablesManager.AuditDBValues = New Object() {EstadoDeUsuario.UsuarioConectado}

            '8. Cargamos el estilo
            m_oTablesManager.ResourceKeyForTitle = "TextSancionesColegiado"
            ' CInt turns the literal into 700, replacing the 275 set earlier, so 700 is the width
            ' in effect when the style is applied and the dialog is shown.
            m_oTablesManager.Width = CInt("700")

            m_oTablesManager.ApplyStyle(Constantes.oEstilo)

            '9. Mostramos el diálogo
            m_oTablesManager.ShowDialog("DBCentral")

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try

    End Function
    ''' <summary>
    ''' Logical delete for sanctions: stamps Fecha_Final with the current time so the row falls
    ''' under the Fecha_Final filter.
    ''' </summary>
    Private Function DeletedRowsSanciones(ByVal dRow As DataRow)
        Try
            'Cambiamos la Fecha_Final.
            dRow.Item("Fecha_Final") = Now

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try
    End Function


    ''' <summary>
    ''' Clears Fecha_Final, returning the sanction to the active rows.
    ''' </summary>
    Private Function RestoreRowsSanciones(ByVal dRow As DataRow)
        Try
            'Cambiamos la Fecha_Final.
            dRow.Item("Fecha_Final") = DBNull.Value
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try
    End Function

#End Region


#End Region


#End Region

#Region "ABM Titulos"

#Region "2. Tipos"

#Region "2.1. Master Table"
    ''' <summary>
    ''' Loads the lookups of the titles grid: title types and academic bodies in the current
    ''' language, plus three geographic lists built by Consultas.sQuerySelectAreasGeograficas for
    ''' provinces, regions and countries. These are stored as Provincias, Regiones and Paises, the
    ''' alias names ABMTitulos uses for its cascading combos and filter-only joins.
    ''' </summary>
    Private Function GetMasterTablesTitulos(ByVal sIdColegiado As Integer) As DataSet
        Dim ds As DataSet
        Dim iIdioma As Languages

        Try

            ds = New DataSet
            iIdioma = ResourcesPool.ActualLanguage

            'Obtenemos las MasterTable
            '1. TIPOS_ARQ_TITULOS.
            oCacheBDCliente.DameTablaEnIdioma(ds, "TIPOS_ARQ_Titulos", "Id_Tipo_Titulo", iIdioma)

            '2.Tipos_Areas_Geograficas.
            'Provincias
            oCacheBDCliente.DameTablaSelect(ds, "Provincias", Consultas.sQuerySelectAreasGeograficas(iIdioma, SolteVan.EvlaRex.Constantes.TipoAreaGeografica.Provincia))
            ' Regions and countries are loaded as separate tables even though they come from the
            ' same area catalogue, so each combo gets a list of only one level.
            oCacheBDCliente.DameTablaSelect(ds, "Regiones", Consultas.sQuerySelectAreasGeograficas(iIdioma, SolteVan.EvlaRex.Constantes.TipoAreaGeografica.Region))
            oCacheBDCliente.DameTablaSelect(ds, "Paises", Consultas.sQuerySelectAreasGeograficas(iIdioma, SolteVan.EvlaRex.Constantes.TipoAreaGeografica.Pais))

            '3. TIPOS_ARQ_Entidades_Academicas.
            oCacheBDCliente.DameTablaEnIdioma(ds, "TIPOS_ARQ_Entidades_Academicas", "Id_Entidad_Academica", iIdioma)

            Return ds

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try

    End Function

#End Region

#Region "2.2. ABM"


    ''' <summary>
    ''' Opens the titles grid of one colegiado. Only Id_Provincia is stored in ARQ_Titulos. The
    ''' country and region columns sit on the Paises and Regiones aliases of Tipos_Areas_Geograficas
    ''' and are reached through a chain of filter-only joins, title to province to region to
    ''' country, so they show the hierarchy above the stored province. The region and province
    ''' combos reload from the column before them. Deletion is logical through Fecha_Baja.
    ''' </summary>
    Public Function ABMTitulos(ByVal sIdColegiado As String)
        Dim dsMaster As DataSet 'Con las tablas maestras de la entidad
        Dim oColumn As TablesManagerColumn 'Columna que uso

        Try
            '1. Cargamos las master tables
            dsMaster = GetMasterTablesTitulos(sIdColegiado)

            '2. Establecemos las columnas de las tablas.
            m_oTablesManager.Reset()

            '2.1. Id Colegiado.
            oColumn = New TablesManagerColumn
            ' Hidden key that restricts the grid to this colegiado and fills the id into each new
            ' title.
            oColumn.ColumnName = "Id_Colegiado"
            oColumn.TableName = TABLA_TITULOS
            oColumn.IsPK = True
            oColumn.Filter = " = " & sIdColegiado & " "
            'Valor por defecto
            oColumn.SetDefaultValue = True
            oColumn.DefaultValue = sIdColegiado
            'La visiblidad es para que no se muestre en pantalla
            oColumn.Visibility = TablesManagerColumn.iVisibility.Hidden
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)


            '2.2. Num_Titulo (clave)
            oColumn = New TablesManagerColumn
            ' Hidden, read-only, sequence-numbered key, also used to order the rows.
            oColumn.ColumnName = "Num_Titulo"
            oColumn.ColumnAlias = "Numero"
            oColumn.TableName = TABLA_TITULOS
            oColumn.OrderBy = True
            oColumn.IsPK = True
            oColumn.IsIdentity = True
            oColumn.ReadOnly = True
            oColumn.Visibility = TablesManagerColumn.iVisibility.Hidden
            oColumn.SequenceName = TABLA_TITULOS
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.2. ID_Tipo_Titulo
            oColumn = New TablesManagerColumn
            ' New titles start with ID_TITULO_LICENCIADO selected, converted to text like the
            ' other defaults in this class.
            oColumn.ColumnName = "Id_Tipo_Titulo"
            oColumn.TableName = TABLA_TITULOS
            oColumn.ForeignTableName = "TIPOS_ARQ_Titulos"
            oColumn.ForeignKey = True
            oColumn.Width = 85
            oColumn.ForeignDisplayMember = "Nombre"
            oColumn.ForeignColumnName = "TIPOS_ARQ_Titulos.Id_Tipo_Titulo"
            oColumn.DefaultValue = CStr(ID_TITULO_LICENCIADO)
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.3. Descripcion
            oColumn = New TablesManagerColumn
            oColumn.ColumnName = "Descripcion"
            oColumn.Width = ID_AREA_ESPAÑA
            oColumn.TableName = TABLA_TITULOS
            oColumn.ColumnType = WinDataGrid.CellTypes.TextBox
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.4. ID_Pais
            oColumn = New TablesManagerColumn
            ' Country column read from the Paises alias rather than from ARQ_Titulos, hence
            ' IsNotManage. It shows the country by name, and new rows start at ID_AREA_ESPAÑA.
            oColumn.ColumnName = "Id_Area"
            oColumn.ColumnAlias = "Id_Pais"
            oColumn.TableName = "Paises"
            oColumn.Width = 80
            oColumn.IsNotManage = True
            oColumn.ForeignKey = True

            oColumn.ForeignColumnName = "Id_Area"
            oColumn.ForeignTableName = "Paises"
            oColumn.ForeignDisplayMember = "Nombre"
            oColumn.DefaultValue = CStr(ID_AREA_ESPAÑA)
            oColumn.Visibility = TablesManagerColumn.iVisibility.Visible
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.4. ID_Region
            oColumn = New TablesManagerColumn
            ' ComboReloadFilterColumnValueIndex 5 lines up with the country column when this
            ' method's AddColumn calls are counted from one (Id_Colegiado 1, Num_Titulo 2, type 3,
            ' Descripcion 4, country 5). The region list is then narrowed to rows whose
            ' Id_Padre_Area equals that country. Adding or removing an AddColumn call above shifts
            ' this index; new rows start at ID_AREA_GALICIA.
            oColumn.ColumnName = "Id_Area"
            oColumn.Width = 80
            oColumn.ColumnAlias = "Id_Region"
            oColumn.TableName = "Regiones"
            oColumn.IsNotManage = True
            'Con esto le indico que hay q refrescar
            oColumn.ComboReload = True
            oColumn.ComboReloadFilterColumnName = "Id_Padre_Area"
            'La columna del array
            oColumn.ComboReloadFilterColumnValueIndex = 5
            oColumn.ColumnType = WinDataGrid.CellTypes.COMBOBOX
            oColumn.ForeignKey = True
            oColumn.ForeignColumnName = "Id_Area"
            oColumn.ForeignTableName = "Regiones"
            oColumn.DefaultValue = CStr(ID_AREA_GALICIA)
            oColumn.ForeignDisplayMember = "Nombre"
            oColumn.Visibility = TablesManagerColumn.iVisibility.Visible
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)


            '2.4. ID_Provincia
            oColumn = New TablesManagerColumn
            ' The one stored geographic column of ARQ_Titulos, hence IsNotManage False. Index 6 in
            ' the same one-based count is the region column, so provinces are narrowed to those
            ' whose Id_Padre_Area is the chosen region.
            oColumn.ColumnName = "Id_Provincia"
            oColumn.TableName = TABLA_TITULOS

            oColumn.Width = 80
            oColumn.IsNotManage = False
            'Con esto le indico que hay q refrescar
            oColumn.ComboReload = True
            oColumn.IsPK = True
            oColumn.ComboReloadFilterColumnName = "Id_Padre_Area"
            'La columna del array
            oColumn.ComboReloadFilterColumnValueIndex = 6
            oColumn.ColumnType = WinDataGrid.CellTypes.COMBOBOX
            oColumn.ForeignColumnName = "Id_Area"
            oColumn.ForeignTableName = "Provincias"
            oColumn.ForeignDisplayMember = "Nombre"
            oColumn.Visibility = TablesManagerColumn.iVisibility.Visible
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            'Para que haga la relación entre provincia y region
            oColumn = New TablesManagerColumn
            ' Filter-only join Provincias.Id_Padre_Area = Regiones.Id_Area, the middle link of the
            ' chain title to province to region to country. These AddColumnOnlyForFilter calls are
            ' left out when the reload indexes above are counted.
            oColumn.ColumnName = "Id_Padre_Area"
            oColumn.TableName = "Provincias"
            oColumn.AddJoinColumn("Regiones", "Id_Area")
            oColumn.Visibility = TablesManagerColumn.iVisibility.Visible
            m_oTablesManager.AddColumnOnlyForFilter(oColumn)

            'Para que haga la relación entre region y pais
            oColumn = New TablesManagerColumn
            ' Filter-only join Regiones.Id_Padre_Area = Paises.Id_Area, the last link of the chain
            ' that fills the country column.
            oColumn.ColumnName = "Id_Padre_Area"
            oColumn.TableName = "Regiones"
            oColumn.AddJoinColumn("Paises", "Id_Area")
            oColumn.Visibility = TablesManagerColumn.iVisibility.Visible
            m_oTablesManager.AddColumnOnlyForFilter(oColumn)

            'Para que haga la relación entre titulo y provincia
            oColumn = New TablesManagerColumn
            ' Ties the stored Id_Provincia to the Provincias alias, the first link of the chain
            ' that feeds the region and country columns.
            oColumn.ColumnName = "Id_Provincia"
            oColumn.TableName = TABLA_TITULOS
            oColumn.AddJoinColumn("Provincias", "Id_Area")
            m_oTablesManager.AddColumnOnlyForFilter(oColumn)


            '2.4. ID_Entidad_Academica
            oColumn = New TablesManagerColumn
            ' Academic-body combo over the cached TIPOS_ARQ_Entidades_Academicas list, showing
            ' Nombre.
            oColumn.ColumnName = "ID_Entidad_Academica"
            oColumn.TableName = TABLA_TITULOS
            oColumn.Width = 95
            oColumn.ForeignTableName = "TIPOS_ARQ_Entidades_Academicas"
            oColumn.ForeignKey = True
            oColumn.ForeignDisplayMember = "Nombre"
            oColumn.ForeignColumnName = "Tipos_ARQ_Entidades_Academicas.ID_Entidad_Academica"
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.8.1. Fecha_Concesion
            oColumn = New TablesManagerColumn
            ' Default concession date captured when the dialog is configured.
            oColumn.ColumnName = "Fecha_Concesion"
            oColumn.Width = 85
            oColumn.DefaultValue = CStr(Now)
            oColumn.TableName = TABLA_TITULOS
            oColumn.ColumnType = WinDataGrid.CellTypes.MonthCalendar
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.8.3. Fecha_Convalidación
            oColumn = New TablesManagerColumn
            oColumn.ColumnName = "Fecha_Convalidacion"
            oColumn.Width = 95
            oColumn.TableName = TABLA_TITULOS
            oColumn.ColumnType = WinDataGrid.CellTypes.MonthCalendar
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.8.4. Fecha_Baja
            oColumn = New TablesManagerColumn
            ' Logical-delete marker of titles, written and cleared by DeletedRowsTitulos and
            ' RestoreRowsTitulos.
            oColumn.ColumnName = "Fecha_Baja"
            oColumn.Width = 85
            oColumn.TableName = TABLA_TITULOS
            oColumn.ColumnType = WinDataGrid.CellTypes.MonthCalendar
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '3. Añadimos la tabla
            m_oTablesManager.AddTable(TABLA_TITULOS, TABLA_TITULOS, 1)

            ' Registers three aliases over the one physical table Tipos_Areas_Geograficas: the
            ' first argument is the real table and the second is the alias that the columns and
            ' joins above refer to.
            m_oTablesManager.AddTableOnlyForFilter("Tipos_Areas_Geograficas", "Paises")
            m_oTablesManager.AddTableOnlyForFilter("Tipos_Areas_Geograficas", "Regiones")
            m_oTablesManager.AddTableOnlyForFilter("Tipos_Areas_Geograficas", "Provincias")

            '4. Cargamos las caracteristicas generales del diálogo
            m_oTablesManager.Height = 300
            m_oTablesManager.Width = 885

            If Not bPermisoGestionArquitecto Then
                m_oTablesManager.Enabled = False
            End If

            '5. Con Borrado lógico.
            m_oTablesManager.HasLogicDelete = True
            ' Same null test as the other dialogs, on Fecha_Baja.
            m_oTablesManager.LogicDeleteFilter = " Convert(isNull(Fecha_Baja,''),System.String) <> '' "
            m_oTablesManager.RestoreRowDelegate = New TablesManager.DeleteRestoreRow(AddressOf RestoreRowsTitulos)
            m_oTablesManager.DeleteRowDelegate = New TablesManager.DeleteRestoreRow(AddressOf DeletedRowsTitulos)

            '6. Añadimos las MasterTables
            m_oTablesManager.MasterTables = dsMaster

            '7. Actualizamos la tabla de auditoria
            m_oTablesManager.AuditDBValues = New Object() {EstadoDeUsuario.UsuarioConectado}

            '8. Cargamos el estilo
            m_oTablesManager.ResourceKeyForTitle = "TextTitulosColegiados"
            m_oTablesManager.ApplyStyle(Constantes.oEstilo)

            '9. Mostramos el diálogo
            m_oTablesManager.ShowDialog("DBCentral")

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try

    End Function
    ''' <summary>
    ''' Logical delete for titles: stamps Fecha_Baja with the current time so the row matches the
    ''' Fecha_Baja filter.
    ''' </summary>
    Private Function DeletedRowsTitulos(ByVal dRow As DataRow)
        Try
            'Cambiamos la Fecha_Baja.
            dRow.Item("Fecha_Baja") = Now

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try
    End Function


    ''' <summary>
    ''' Clears Fecha_Baja so the title counts as active again.
    ''' </summary>
    Private Function RestoreRowsTitulos(ByVal dRow As DataRow)
        Try
            'Cambiamos la Fecha_Baja.
            dRow.Item("Fecha_Baja") = DBNull.Value
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try
    End Function

#End Region


#End Region


#End Region

#Region "ABM Obras Habilitado"

#Region "2. Tipos"

#Region "2.1. Master Table"

    ''' <summary>
    ''' Fills the municipalities and provinces from the cache under TIPOS_Municipios and
    ''' TIPOS_Provincias, the names used by the two combos of ABMObrasHabilitados. The Return comes
    ''' after the Try block, and every catch throws, so it runs only when both lookups succeeded.
    ''' </summary>
    Private Function GetMasterTablesObrasHabilitados(ByVal sIdColegiado As Integer) As DataSet
        Dim oCommand As SqlClient.SqlCommand
        Dim dsMaster As DataSet
        Dim iIdioma As Languages
        Dim sb As StringBuilder

        Try
            'Creamos el dataset
            dsMaster = New DataSet
            iIdioma = ResourcesPool.ActualLanguage


            oCacheBDCliente.DameTablaSelect(dsMaster, "TIPOS_Municipios", Consultas.sQuerySelectAreasGeograficas(iIdioma, SolteVan.EvlaRex.Constantes.TipoAreaGeografica.Municipio))
            oCacheBDCliente.DameTablaSelect(dsMaster, "TIPOS_Provincias", Consultas.sQuerySelectAreasGeograficas(iIdioma, SolteVan.EvlaRex.Constantes.TipoAreaGeografica.Provincia))
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        Finally
            If Not oCommand Is Nothing Then
                oCommand.Dispose()
            End If
        End Try
        Return dsMaster
    End Function

#End Region

#Region "2.2. ABM"
    ''' <summary>
    ''' Opens the grid of works in which the colegiado is habilitado: free-text description, site,
    ''' client and client NIF, comment, a province combo and a municipality combo narrowed by it,
    ''' and habilitation dates. Deletion is logical through Fecha_Inhabilitacion rather than a
    ''' Fecha_Final column.
    ''' </summary>
    Public Function ABMObrasHabilitados(ByVal sIdColegiado As String)
        Dim dsMaster As DataSet 'Con las tablas maestras de la entidad
        Dim oColumn As TablesManagerColumn 'Columna que uso

        Try
            '1. Cargamos las master tables
            dsMaster = GetMasterTablesObrasHabilitados(sIdColegiado)

            '2. Establecemos las columnas de las tablas.
            m_oTablesManager.Reset()

            '2.1. Id Colegiado.
            oColumn = New TablesManagerColumn
            ' Hidden key that restricts the grid to this colegiado and fills the id into each new
            ' work.
            oColumn.ColumnName = "Id_Colegiado"
            oColumn.TableName = TABLA_HABILITADOS
            oColumn.IsPK = True
            oColumn.Filter = " = " & sIdColegiado & " "
            'Valor por defecto
            oColumn.SetDefaultValue = True
            oColumn.DefaultValue = sIdColegiado
            'La visiblidad es para que no se muestre en pantalla
            oColumn.Visibility = TablesManagerColumn.iVisibility.Hidden
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.2. Num_Obra (clave)
            oColumn = New TablesManagerColumn
            ' Hidden, read-only, sequence-numbered key, also used to order the rows.
            oColumn.ColumnName = "Num_Obra"
            oColumn.ColumnAlias = "Numero"
            oColumn.TableName = TABLA_HABILITADOS
            oColumn.IsPK = True
            oColumn.OrderBy = True
            oColumn.ReadOnly = True
            oColumn.IsIdentity = True
            oColumn.Visibility = TablesManagerColumn.iVisibility.Hidden
            oColumn.SequenceName = TABLA_HABILITADOS
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)


            '2.3. Descripcion
            oColumn = New TablesManagerColumn
            oColumn.ColumnName = "Descripcion"
            oColumn.Width = 90
            oColumn.TableName = TABLA_HABILITADOS
            oColumn.ColumnType = WinDataGrid.CellTypes.TextBox
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.4. Emplazamiento
            oColumn = New TablesManagerColumn
            oColumn.ColumnName = "Emplazamiento"
            oColumn.Width = ID_AREA_ESPAÑA
            oColumn.TableName = TABLA_HABILITADOS
            oColumn.ColumnType = WinDataGrid.CellTypes.TextBox
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)


            '2.4. Encargante
            oColumn = New TablesManagerColumn
            oColumn.ColumnName = "Encargante"
            oColumn.Width = ID_AREA_ESPAÑA
            oColumn.TableName = TABLA_HABILITADOS
            oColumn.ColumnType = WinDataGrid.CellTypes.TextBox
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.4. NIF_Encargante
            oColumn = New TablesManagerColumn
            oColumn.Width = 90
            oColumn.ColumnName = "NIF_Encargante"
            oColumn.TableName = TABLA_HABILITADOS
            oColumn.ColumnType = WinDataGrid.CellTypes.TextBox
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.4. Comentario
            oColumn = New TablesManagerColumn
            oColumn.ColumnName = "Comentario"
            oColumn.Width = 90
            oColumn.TableName = TABLA_HABILITADOS
            oColumn.ColumnType = WinDataGrid.CellTypes.TextBox
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.4. ID_Provincia
            oColumn = New TablesManagerColumn
            ' Stored province of the work; it is also the parent value that the municipality combo
            ' is filtered by.
            oColumn.ColumnName = "ID_Provincia"
            oColumn.Width = 85
            oColumn.TableName = TABLA_HABILITADOS
            'Añadimos la clave ajena que la asocia a la tabla de Provincias
            oColumn.ForeignTableName = "TIPOS_Provincias"
            oColumn.ForeignKey = True

            oColumn.ForeignDisplayMember = "Nombre"
            oColumn.ForeignColumnName = "ID_Area"
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.4. ID_Municipio
            oColumn = New TablesManagerColumn
            ' Counting this method's AddColumn calls from one (Id_Colegiado 1 up to Comentario 7),
            ' ID_Provincia is column 8, the index set below, so the municipality list is narrowed
            ' to those whose ID_Padre_Area is the chosen province. Part of the key.
            oColumn.ColumnName = "Id_Municipio"
            oColumn.TableName = TABLA_HABILITADOS
            oColumn.IsPK = True
            oColumn.Width = ID_AREA_ESPAÑA
            'Con esto le indico que hay q refrescar
            oColumn.ComboReload = True
            oColumn.ComboReloadFilterColumnName = "ID_Padre_Area"
            'El 7 es la provincia
            oColumn.ComboReloadFilterColumnValueIndex = 8
            oColumn.ColumnType = WinDataGrid.CellTypes.COMBOBOX
            oColumn.ForeignKey = True
            oColumn.ForeignColumnName = "Id_Area"
            oColumn.ForeignTableName = "TIPOS_Municipios"
            oColumn.ForeignDisplayMember = "Nombre"
            oColumn.Visibility = TablesManagerColumn.iVisibility.Visible
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)


            '2.8.1. Fecha_Habilitacion
            oColumn = New TablesManagerColumn
            ' Default habilitation date captured when the dialog is configured.
            oColumn.ColumnName = "Fecha_Habilitacion"
            oColumn.TableName = TABLA_HABILITADOS
            oColumn.Width = 108
            oColumn.DefaultValue = CStr(Now)
            oColumn.ColumnType = WinDataGrid.CellTypes.MonthCalendar
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.8.2. Fecha_Inhabilitacion
            oColumn = New TablesManagerColumn
            oColumn.Width = 105
            oColumn.ColumnName = "Fecha_Inhabilitacion"
            oColumn.TableName = TABLA_HABILITADOS
            oColumn.ColumnType = WinDataGrid.CellTypes.MonthCalendar
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '3. Añadimos la tabla
            m_oTablesManager.AddTable(TABLA_HABILITADOS, TABLA_HABILITADOS, 1)

            '4. Cargamos las caracteristicas generales del diálogo
            m_oTablesManager.Height = 300
            m_oTablesManager.Width = 940

            If Not bPermisoGestionArquitecto Then
                m_oTablesManager.Enabled = False
            End If

            '5. Con Borrado lógico.
            m_oTablesManager.HasLogicDelete = True
            ' The null test runs on Fecha_Inhabilitacion, the column the delete and restore
            ' callbacks of this dialog write.
            m_oTablesManager.LogicDeleteFilter = " Convert(isNull(Fecha_Inhabilitacion,''),System.String) <> '' "
            m_oTablesManager.RestoreRowDelegate = New TablesManager.DeleteRestoreRow(AddressOf RestoreRowsObrasHabilitados)
            m_oTablesManager.DeleteRowDelegate = New TablesManager.DeleteRestoreRow(AddressOf DeletedRowsObrasHabilitados)

            '6. Añadimos las MasterTables
            m_oTablesManager.MasterTables = dsMaster

            '7. Actualizamos la tabla de auditoria
            m_oTablesManager.AuditDBValues = New Object() {EstadoDeUsuario.UsuarioConectado}

            '8. Cargamos el estilo
            m_oTablesManager.ResourceKeyForTitle = "TextObrasHabilitadasColegiado"
            m_oTablesManager.ApplyStyle(Constantes.oEstilo)

            '9. Mostramos el diálogo
            m_oTablesManager.ShowDialog("DBCentral")

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try

    End Function
    ''' <summary>
    ''' Logical delete for works: stamps Fecha_Inhabilitacion with the current time, the column the
    ''' filter of ABMObrasHabilitados tests.
    ''' </summary>
    Private Function DeletedRowsObrasHabilitados(ByVal dRow As DataRow)
        Try
            'Cambiamos la Fecha_Inhabilitacion.
            dRow.Item("Fecha_Inhabilitacion") = Now
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try
    End Function
    ''' <summary>
    ''' Clears Fecha_Inhabilitacion so the work is shown as active again.
    ''' </summary>
    Private Function RestoreRowsObrasHabilitados(ByVal dRow As DataRow)
        Try
            'Cambiamos la Fecha_Inhabilitacion.
            dRow.Item("Fecha_Inhabilitacion") = DBNull.Value
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try
    End Function

#End Region
#End Region
#End Region

#Region "ABM Estado Laboral"

#Region "2. Tipos"


#Region "2.1. Master Table"

    ''' <summary>
    ''' Single lookup: employment statuses in the current language, stored under the name the status
    ''' combo refers to.
    ''' </summary>
    Private Function GetMasterTablesEstatusLaboral() As DataSet
        Dim oCommand As SqlClient.SqlCommand
        Dim ds As DataSet
        Dim iIdioma As Languages
        Dim sb As StringBuilder

        Try
            iIdioma = ResourcesPool.ActualLanguage

            'Obtenemos las MasterTable
            ds = New DataSet

            oCacheBDCliente.DameTablaEnIdioma(ds, "TIPOS_ARQ_Estatus_Laboral", "Id_Estatus_Laboral", iIdioma)

            Return ds

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        Finally
            If Not oCommand Is Nothing Then
                oCommand.Dispose()
            End If
        End Try

    End Function
#End Region

#Region "2.2. ABM"

    ''' <summary>
    ''' Opens the employment-status history of one colegiado: a status combo, Fecha_Inicial as part
    ''' of the key, Fecha_Final as the logical-delete marker, and an end-date check with its own
    ''' error text.
    ''' </summary>
    Public Function ABMEstatusLaboral(ByVal sIdColegiado As String)
        Dim dsMaster As DataSet 'Con las tablas maestras de la entidad
        Dim oColumn As TablesManagerColumn 'Columna que uso

        Try
            '1. Cargamos las master tables
            dsMaster = New DataSet
            dsMaster = GetMasterTablesEstatusLaboral()

            '2. Establecemos las columnas de las tablas.
            m_oTablesManager.Reset()
            '2.1. Id Colegiado.
            oColumn = New TablesManagerColumn
            ' Hidden key that restricts the grid to this colegiado and fills the id into each new
            ' period.
            oColumn.ColumnName = "Id_Colegiado"
            oColumn.TableName = TABLA_ESTATUS_LABORAL
            oColumn.IsPK = True
            oColumn.Filter = " = " & sIdColegiado & " "
            'Valor por defecto
            oColumn.SetDefaultValue = True
            oColumn.DefaultValue = sIdColegiado
            'La visiblidad es para que no se muestre en pantalla
            oColumn.Visibility = TablesManagerColumn.iVisibility.Hidden
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '3. ID_Estatus_Laboral (clave)
            oColumn = New TablesManagerColumn
            ' Status combo over TIPOS_ARQ_Estatus_Laboral; it is not part of the key, so one
            ' period's status can be edited in place.
            oColumn.ColumnName = "ID_Estatus_Laboral"
            oColumn.Width = ID_AREA_ESPAÑA
            oColumn.TableName = TABLA_ESTATUS_LABORAL
            'La clave ajena que relaciona con la tabla con el catálogo oficial TIPOS_ARQ_Estatus_Laboral.
            oColumn.ForeignTableName = "TIPOS_ARQ_Estatus_Laboral"
            oColumn.ForeignKey = True
            oColumn.ForeignDisplayMember = "Nombre"
            oColumn.ForeignColumnName = "TIPOS_ARQ_Estatus_Laboral.Id_Estatus_Laboral"
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '4. Fecha_Inicial (clave)
            oColumn = New TablesManagerColumn
            ' Key together with Id_Colegiado, so one colegiado can hold several status periods
            ' told apart by their start date; the default is the time the dialog was configured.
            oColumn.ColumnName = "Fecha_Inicial"
            oColumn.TableName = TABLA_ESTATUS_LABORAL
            oColumn.DefaultValue = CStr(Now)
            oColumn.IsPK = True
            oColumn.Width = 85
            oColumn.ColumnType = WinDataGrid.CellTypes.MonthCalendar
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '5. Fecha_Final 
            oColumn = New TablesManagerColumn
            oColumn.ColumnName = "Fecha_Final"
            oColumn.Width = 85
            oColumn.TableName = TABLA_ESTATUS_LABORAL
            oColumn.ColumnType = WinDataGrid.CellTypes.MonthCalendar
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '6. Añadimos la tabla
            m_oTablesManager.AddTable(TABLA_ESTATUS_LABORAL, TABLA_ESTATUS_LABORAL, 1)

            '7. Cargamos las caracteristicas generales del diálogo

            '7.1. Posición en pantalla.
            m_oTablesManager.Height = 300
            m_oTablesManager.Width = 240

            If Not bPermisoGestionArquitecto Then
                m_oTablesManager.Enabled = False
            End If

            '7.2. Con Borrado lógico.
            m_oTablesManager.HasLogicDelete = True
            m_oTablesManager.LogicDeleteFilter = " Convert(isNull(Fecha_Final,''),System.String) <> '' "
            'Activo el comprobar no ponga la fecha hasta en a fecha de inicio
            m_oTablesManager.CheckEndDate = True
            ' Resource key of the message used when the end-date check enabled just above fails;
            ' the other status dialogs turn the check on without naming a key.
            m_oTablesManager.ResourceKeyForDateCheckError = "TextErrorEstadoLaboralActivo"

            m_oTablesManager.RestoreRowDelegate = New TablesManager.DeleteRestoreRow(AddressOf RestoreRowsEstatusLaboral)
            m_oTablesManager.DeleteRowDelegate = New TablesManager.DeleteRestoreRow(AddressOf DeletedRowsEstatusLaboral)

            '8. Añadimos las MasterTables
            m_oTablesManager.MasterTables = dsMaster

            '9. Actualizamos la tabla de auditoria
            m_oTablesManager.AuditDBValues = New Object() {EstadoDeUsuario.UsuarioConectado}

            '10. Cargamos el estilo
            m_oTablesManager.ResourceKeyForTitle = "TextEstadoLaboralColegiado"
            m_oTablesManager.ApplyStyle(Constantes.oEstilo)

            '11. Mostramos el diálogo
            m_oTablesManager.ShowDialog("DBCentral")

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try

    End Function
    ''' <summary>
    ''' Logical delete for employment periods: stamps Fecha_Final with the current time, which
    ''' closes the period and matches the Fecha_Final filter.
    ''' </summary>
    Private Function DeletedRowsEstatusLaboral(ByVal dRow As DataRow)
        Try
            'Cambiamos la Fecha_Final.
            dRow.Item("Fecha_Final") = Now
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try
    End Function
    ''' <summary>
    ''' Clears Fecha_Final, reopening the period and making it active again.
    ''' </summary>
    Private Function RestoreRowsEstatusLaboral(ByVal dRow As DataRow)
        Try
            'Cambiamos la Fecha_Final.
            dRow.Item("Fecha_Final") = DBNull.Value
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try
    End Function

#End Region


#End Region
#End Region

#Region "ABM Estado Colegial"

#Region "2. Tipos"

#Region "2.1. Master Table"

    ''' <summary>
    ''' Returns a fixed query for delegation ids and codes. The 89 passed to StringBuilder is only
    ''' its starting capacity, and the builder grows if the text is longer.
    ''' </summary>
    Private Function sQuerySelectDelegaciones() As String
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(89)
            sb.Append("SELECT Id_Entidad_Delegacion , Codigo_Delegacion ")
            sb.Append("FROM Datos_Entidades_Colegios_Delegaciones  ")

            Return sb.ToString
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Three lookups: colegial statuses and change types from the language cache, and delegations
    ''' with their organism names from a join query. The delegation table is stored as
    ''' DATOS_ENTIDADES_Colegios_Delegaciones with columns ID_Entidad_Delegacion and Nombre, exactly
    ''' what the ID_Residencia combo names.
    ''' </summary>
    Private Function GetMasterTablesEstatusColegial() As DataSet
        Dim oCommand As SqlClient.SqlCommand
        Dim ds As DataSet
        Dim iIdioma As Languages
        Dim sSQLAux As String
        Dim sb As StringBuilder

        Try
            'Creamos el dataSet
            ds = New DataSet

            iIdioma = ResourcesPool.ActualLanguage

            'Obtenemos las MasterTable
            '1. Estado Colegial.
            oCacheBDCliente.DameTablaEnIdioma(ds, "TIPOS_ARQ_Estatus_Colegial", "Id_Estatus_Colegial", iIdioma)
            '2. Tipos Baja.
            oCacheBDCliente.DameTablaEnIdioma(ds, "TIPOS_ARQ_Bajas_Estatus_Colegial", "Id_Tipo_Cambio", iIdioma)
            '3. Delegaciones
            sSQLAux = "Select d.ID_Entidad_Delegacion as ID_Entidad_Delegacion,o.Nombre as Nombre from " & _
                        "DATOS_ENTIDADES_Colegios_Delegaciones d, Datos_Entidades_Organismos o  " & _
                        "WHERE d.ID_Entidad_Delegacion = o.Id_Entidad  "

            ' Joins delegations to organisms on the entity id to get Nombre; unlike the
            ' cobros/pagos variant, no delegation restriction is added here.
            oCacheBDCliente.DameTablaSelect(ds, "DATOS_ENTIDADES_Colegios_Delegaciones", sSQLAux)

            Return ds
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        Finally
            If Not oCommand Is Nothing Then
                oCommand.Dispose()
            End If
        End Try

    End Function
#End Region

#Region "2.2. ABM"
    ''' <summary>
    ''' Opens the colegial-status history of one colegiado: status, change type, residence
    ''' delegation, and start and end dates with the end-date check. The residence column stores a
    ''' delegation entity id and shows the delegation's organism name.
    ''' </summary>
    Public Function ABMEstatusColegial(ByVal sIdColegiado As String)
        Dim dsMaster As DataSet 'Con las tablas maestras de la entidad
        Dim oColumn As TablesManagerColumn 'Columna que uso

        Try
            '1. Cargamos las master tables
            dsMaster = GetMasterTablesEstatusColegial()

            '2. Establecemos las columnas de las tablas.
            m_oTablesManager.Reset()

            '2.1. Id Colegiado.
            oColumn = New TablesManagerColumn
            ' Hidden key that restricts the grid to this colegiado and fills the id into each new
            ' status row.
            oColumn.ColumnName = "Id_Colegiado"
            oColumn.TableName = TABLA_ESTATUS_COLEGIAL
            oColumn.IsPK = True
            oColumn.Filter = " = " & sIdColegiado & " "
            'Valor por defecto
            oColumn.SetDefaultValue = True
            oColumn.DefaultValue = sIdColegiado
            'La visiblidad es para que no se muestre en pantalla
            oColumn.Visibility = TablesManagerColumn.iVisibility.Hidden
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '3. ID_Estatus_Colegial (clave)
            oColumn = New TablesManagerColumn
            ' Status combo over TIPOS_ARQ_Estatus_Colegial; not part of the key.
            oColumn.ColumnName = "ID_Estatus_Colegial"
            oColumn.TableName = TABLA_ESTATUS_COLEGIAL

            oColumn.ForeignTableName = "TIPOS_ARQ_Estatus_Colegial"
            oColumn.ForeignKey = True
            oColumn.Width = 120
            oColumn.ForeignDisplayMember = "Nombre"
            oColumn.ForeignColumnName = "TIPOS_ARQ_Estatus_Colegial.Id_Estatus_Colegial"
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)


            '. ID_Tipo_Cambio
            oColumn = New TablesManagerColumn
            ' Change-type combo over TIPOS_ARQ_Bajas_Estatus_Colegial, loaded in
            ' GetMasterTablesEstatusColegial under that same name.
            oColumn.ColumnName = "ID_Tipo_Cambio"
            oColumn.Width = 115
            oColumn.ColumnAlias = "TIPOS_Baja"
            oColumn.TableName = TABLA_ESTATUS_COLEGIAL
            'La clave ajena que relaciona con la tabla con el catálogo oficial Tipos_ARQ.
            oColumn.ForeignTableName = "TIPOS_ARQ_Bajas_Estatus_Colegial"
            oColumn.ForeignKey = True
            oColumn.ForeignDisplayMember = "Nombre"
            oColumn.ForeignColumnName = "TIPOS_ARQ_Bajas_Estatus_Colegial.Id_Tipo_Cambio"
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)


            '4. ID_Residencia
            oColumn = New TablesManagerColumn
            ' Stores a delegation id and shows its organism name from the joined lookup; the
            ' ID_Entidad_Delegacion column name must match the alias in the lookup query.
            oColumn.ColumnName = "ID_Residencia"
            oColumn.ColumnAlias = "Delegacion"
            oColumn.Width = 150
            oColumn.TableName = TABLA_ESTATUS_COLEGIAL
            oColumn.ForeignTableName = "DATOS_ENTIDADES_Colegios_Delegaciones"
            oColumn.ForeignKey = True
            oColumn.ForeignDisplayMember = "Nombre"
            oColumn.ForeignColumnName = "ID_Entidad_Delegacion"
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '5. Fecha_Inicial (clave)
            oColumn = New TablesManagerColumn
            ' Key together with Id_Colegiado; it defaults to the time the dialog was configured.
            oColumn.ColumnName = "Fecha_Inicial"
            oColumn.TableName = TABLA_ESTATUS_COLEGIAL
            oColumn.IsPK = True
            oColumn.Width = 85
            oColumn.ColumnType = WinDataGrid.CellTypes.MonthCalendar
            oColumn.DefaultValue = CStr(Now)
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '6. Fecha_Final 
            oColumn = New TablesManagerColumn
            oColumn.ColumnName = "Fecha_Final"
            oColumn.Width = 85
            oColumn.TableName = TABLA_ESTATUS_COLEGIAL
            oColumn.ColumnType = WinDataGrid.CellTypes.MonthCalendar
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '7. Añadimos la tabla
            m_oTablesManager.AddTable(TABLA_ESTATUS_COLEGIAL, TABLA_ESTATUS_COLEGIAL, 1)

            '8. Cargamos las caracteristicas generales del diálogo

            '8.1. Posición en pantalla.
            m_oTablesManager.Height = 300
            m_oTablesManager.Width = 380

            '8.2. Permisos.
            If Not bPermisoGestionArquitecto Then
                m_oTablesManager.Enabled = False
            End If


            '8.3. Con Borrado lógico.
            m_oTablesManager.HasLogicDelete = True
            ' The null test on Fecha_Final decides which status rows count as logically deleted.
            m_oTablesManager.LogicDeleteFilter = " Convert(isNull(Fecha_Final,''),System.String) <> '' "
            'Activo el comprobar no ponga la fecha hasta en a fecha de inicio
            m_oTablesManager.CheckEndDate = True
            m_oTablesManager.RestoreRowDelegate = New TablesManager.DeleteRestoreRow(AddressOf RestoreRowsEstatusColegial)
            m_oTablesManager.DeleteRowDelegate = New TablesManager.DeleteRestoreRow(AddressOf DeletedRowsEstatusColegial)

            '9. Añadimos las MasterTables
            m_oTablesManager.MasterTables = dsMaster

            '10. Actualizamos la tabla de auditoria
            m_oTablesManager.AuditDBValues = New Object() {EstadoDeUsuario.UsuarioConectado}

            '11. Cargamos el estilo
            m_oTablesManager.ResourceKeyForTitle = "TextEstadoColegialColegiado"
            m_oTablesManager.ApplyStyle(Constantes.oEstilo)

            '12. Mostramos el diálogo
            m_oTablesManager.ShowDialog("DBCentral")

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try

    End Function
    ''' <summary>
    ''' Logical delete for colegial status: stamps Fecha_Final with the current time so the row
    ''' matches the Fecha_Final filter.
    ''' </summary>
    Private Function DeletedRowsEstatusColegial(ByVal dRow As DataRow)
        Try
            'Cambiamos la Fecha_Final.
            dRow.Item("Fecha_Final") = Now
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Clears Fecha_Final so the status row counts as active again.
    ''' </summary>
    Private Function RestoreRowsEstatusColegial(ByVal dRow As DataRow)
        Try
            'Cambiamos la Fecha_Final.
            dRow.Item("Fecha_Final") = DBNull.Value
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try
    End Function

#End Region

#End Region

#End Region

#Region "ABM EstadoPagos"

#Region "2. Tipos"

#Region "2.1. Master Table"

    ''' <summary>
    ''' Single lookup: payment statuses in the current language, stored under the name the status
    ''' combo of ABMEstatusPagos refers to.
    ''' </summary>
    Private Function GetMasterTablesEstatusPagos() As DataSet
        Dim oCommand As SqlClient.SqlCommand
        Dim ds As DataSet
        Dim iIdioma As Languages
        Dim sb As StringBuilder

        Try
            'Creamos el dataset
            ds = New DataSet
            iIdioma = ResourcesPool.ActualLanguage

            'Obtenemos las MasterTable
            oCacheBDCliente.DameTablaEnIdioma(ds, "TIPOS_ARQ_Estatus_Pagos", "Id_Estatus_Pagos", iIdioma)

            Return ds

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        Finally
            If Not oCommand Is Nothing Then
                oCommand.Dispose()
            End If
        End Try
    End Function

#End Region

#Region "2.2. ABM"

    ''' <summary>
    ''' Opens the payment-status history of one colegiado with the same layout as the other status
    ''' dialogs: hidden colegiado key, status combo, Fecha_Inicial key, Fecha_Final as the
    ''' logical-delete marker and the end-date check turned on.
    ''' </summary>
    Public Function ABMEstatusPagos(ByVal sIdColegiado As String)
        Dim dsMaster As DataSet 'Con las tablas maestras de la entidad
        Dim oColumn As TablesManagerColumn 'Columna que uso

        Try
            '1. Cargamos las master tables
            dsMaster = GetMasterTablesEstatusPagos()

            '2. Establecemos las columnas de las tablas.
            m_oTablesManager.Reset()

            '2.1. Id Colegiado.
            oColumn = New TablesManagerColumn
            ' Hidden key that restricts the grid to this colegiado and fills the id into each new
            ' row.
            oColumn.ColumnName = "Id_Colegiado"
            oColumn.TableName = TABLA_ESTATUS_PAGOS
            oColumn.IsPK = True
            oColumn.Filter = " = " & sIdColegiado & " "
            'Valor por defecto
            oColumn.SetDefaultValue = True
            oColumn.DefaultValue = sIdColegiado
            'La visiblidad es para que no se muestre en pantalla
            oColumn.Visibility = TablesManagerColumn.iVisibility.Hidden
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)


            '3. ID_Estatus_Pagos (clave)
            oColumn = New TablesManagerColumn
            ' Payment-status combo over TIPOS_ARQ_Estatus_Pagos; not part of the key.
            oColumn.ColumnName = "ID_Estatus_Pagos"
            oColumn.Width = ID_AREA_ESPAÑA
            oColumn.TableName = TABLA_ESTATUS_PAGOS
            oColumn.ForeignTableName = "TIPOS_ARQ_Estatus_Pagos"
            oColumn.ForeignKey = True
            oColumn.ForeignDisplayMember = "Nombre"
            oColumn.ForeignColumnName = "TIPOS_ARQ_Estatus_Pagos.Id_Estatus_Pagos"
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)


            '4. Fecha_Inicial (clave)
            oColumn = New TablesManagerColumn
            oColumn.ColumnName = "Fecha_Inicial"
            oColumn.Width = 85
            oColumn.TableName = TABLA_ESTATUS_PAGOS
            ' Default built by Database.QueryLiteral.FromDateTime instead of CStr(Now), so its
            ' text follows that helper's format; it is still captured once, when the dialog is
            ' configured.
            oColumn.DefaultValue = Database.QueryLiteral.FromDateTime(Now)
            oColumn.IsPK = True
            oColumn.ColumnType = WinDataGrid.CellTypes.MonthCalendar
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '5. Fecha_Final 
            oColumn = New TablesManagerColumn
            oColumn.ColumnName = "Fecha_Final"
            oColumn.TableName = TABLA_ESTATUS_PAGOS
            oColumn.ColumnType = WinDataGrid.CellTypes.MonthCalendar
            oColumn.Width = 85
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '6. Añadimos la tabla
            m_oTablesManager.AddTable(TABLA_ESTATUS_PAGOS, TABLA_ESTATUS_PAGOS, 1)

            '7. Cargamos las caracteristicas generales del diálogo

            '7.1. Posición en pantalla.
            m_oTablesManager.Height = 300
            m_oTablesManager.Width = 285

            '7.2. Permisos.
            If Not bPermisoGestionArquitecto Then
                m_oTablesManager.Enabled = False
            End If

            '7.3. Con Borrado lógico.
            m_oTablesManager.HasLogicDelete = True
            ' The null test on Fecha_Final decides which payment-status rows count as logically
            ' deleted.
            m_oTablesManager.LogicDeleteFilter = " Convert(isNull(Fecha_Final,''),System.String) <> '' "
            'Activo el comprobar no ponga la fecha hasta en a fecha de inicio
            m_oTablesManager.CheckEndDate = True
            m_oTablesManager.RestoreRowDelegate = New TablesManager.DeleteRestoreRow(AddressOf RestoreRowsEstatusPagos)
            m_oTablesManager.DeleteRowDelegate = New TablesManager.DeleteRestoreRow(AddressOf DeletedRowsEstatusPagos)

            '8. Añadimos las MasterTables
            m_oTablesManager.MasterTables = dsMaster

            '9. Actualizamos la tabla de auditoria
            m_oTablesManager.AuditDBValues = New Object() {EstadoDeUsuario.UsuarioConectado}

            '10. Cargamos el estilo
            m_oTablesManager.ResourceKeyForTitle = "TextEstadoPagosColegiado"
            m_oTablesManager.ApplyStyle(Constantes.oEstilo)

            '11. Mostramos el diálogo

            m_oTablesManager.ShowDialog("DBCentral")

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try

    End Function
    ''' <summary>
    ''' Logical delete for payment status: stamps Fecha_Final with the current time.
    ''' </summary>
    Private Function DeletedRowsEstatusPagos(ByVal dRow As DataRow)
        Try
            'Cambiamos la Fecha_Final.
            dRow.Item("Fecha_Final") = Now
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try
    End Function
    ''' <summary>
    ''' Clears Fecha_Final so the payment status row is active again.
    ''' </summary>
    Private Function RestoreRowsEstatusPagos(ByVal dRow As DataRow)
        Try
            'Cambiamos la Fecha_Final.
            dRow.Item("Fecha_Final") = DBNull.Value
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try
    End Function
#End Region

#End Region

#End Region

#Region "ABM EstadoHabilitado"

#Region "2. Tipos"

#Region "2.1. Master Table"

    ''' <summary>
    ''' Single lookup: habilitation statuses in the current language, stored under the name the
    ''' ID_Estatus_Habilitado combo refers to.
    ''' </summary>
    Private Function GetMasterTablesEstatusHabilitado() As DataSet
        Dim oCommand As SqlClient.SqlCommand
        Dim ds As DataSet
        Dim iIdioma As Languages
        Dim sb As StringBuilder

        Try
            'Creamos el dataset
            ds = New DataSet
            iIdioma = ResourcesPool.ActualLanguage

            'Obtenemos las MasterTable
            oCacheBDCliente.DameTablaEnIdioma(ds, "TIPOS_ARQ_Estatus_Habilitado", "Id_Estatus_Habilitado", iIdioma)

            Return ds
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        Finally
            If Not oCommand Is Nothing Then
                oCommand.Dispose()
            End If
        End Try
    End Function

#End Region

#Region "2.2. ABM"


    ''' <summary>
    ''' Same layout as the payment and employment status dialogs, but ID_Estatus_Habilitado is also
    ''' part of the key and the function returns the Boolean that ShowDialog gives back, so the
    ''' caller receives the dialog's result.
    ''' </summary>
    Public Function ABMEstatusHabilitado(ByVal sIdColegiado As String) As Boolean
        Dim dsMaster As DataSet 'Con las tablas maestras de la entidad
        Dim oColumn As TablesManagerColumn 'Columna que uso

        Try
            '1. Cargamos las master tables
            dsMaster = GetMasterTablesEstatusHabilitado()

            '2. Establecemos las columnas de las tablas.
            m_oTablesManager.Reset()

            '2.1. Id Colegiado.
            oColumn = New TablesManagerColumn
            ' Hidden key that restricts the grid to this colegiado and fills the id into each new
            ' row.
            oColumn.ColumnName = "Id_Colegiado"
            oColumn.TableName = TABLA_ESTATUS_HABILITADO
            oColumn.IsPK = True
            oColumn.Filter = " = " & sIdColegiado & " "
            'Valor por defecto
            oColumn.SetDefaultValue = True
            oColumn.DefaultValue = sIdColegiado
            'La visiblidad es para que no se muestre en pantalla
            oColumn.Visibility = TablesManagerColumn.iVisibility.Hidden
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)


            '3. ID_Estatus_Habilitado 
            oColumn = New TablesManagerColumn
            oColumn.ColumnName = "ID_Estatus_Habilitado"
            oColumn.TableName = TABLA_ESTATUS_HABILITADO
            oColumn.Width = ID_AREA_ESPAÑA
            oColumn.ForeignTableName = "TIPOS_ARQ_Estatus_Habilitado"
            oColumn.ForeignKey = True
            ' Together with Id_Colegiado and Fecha_Inicial it forms a three-part key, so the same
            ' start date can hold different statuses.
            oColumn.IsPK = True
            oColumn.ForeignDisplayMember = "Nombre"
            oColumn.ForeignColumnName = "TIPOS_ARQ_Estatus_Habilitado.Id_Estatus_Habilitado"
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '4. Fecha_Inicial (clave)
            oColumn = New TablesManagerColumn
            oColumn.ColumnName = "Fecha_Inicial"
            oColumn.Width = 85
            oColumn.IsPK = True
            oColumn.TableName = TABLA_ESTATUS_HABILITADO
            oColumn.ColumnType = WinDataGrid.CellTypes.MonthCalendar
            oColumn.DefaultValue = CStr(Now)
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '5. Fecha_Final 
            oColumn = New TablesManagerColumn
            oColumn.ColumnName = "Fecha_Final"
            oColumn.Width = 85
            oColumn.TableName = TABLA_ESTATUS_HABILITADO
            oColumn.ColumnType = WinDataGrid.CellTypes.MonthCalendar
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '6. Añadimos la tabla
            m_oTablesManager.AddTable(TABLA_ESTATUS_HABILITADO, TABLA_ESTATUS_HABILITADO, 1)

            '7. Cargamos las caracteristicas generales del diálogo

            '7.1. Posición en pantalla.
            m_oTablesManager.Height = 300
            m_oTablesManager.Width = 210

            '7.2. Permisos.
            If Not bPermisoGestionArquitecto Then
                m_oTablesManager.Enabled = False
            End If

            '7.3. Con Borrado lógico.
            m_oTablesManager.HasLogicDelete = True
            ' The null test on Fecha_Final decides which habilitation rows count as logically
            ' deleted.
            m_oTablesManager.LogicDeleteFilter = " Convert(isNull(Fecha_Final,''),System.String) <> '' "
            'Activo el comprobar no ponga la fecha hasta en a fecha de inicio
            m_oTablesManager.CheckEndDate = True
            m_oTablesManager.RestoreRowDelegate = New TablesManager.DeleteRestoreRow(AddressOf RestoreRowsEstatusHabilitado)
            m_oTablesManager.DeleteRowDelegate = New TablesManager.DeleteRestoreRow(AddressOf DeletedRowsEstatusHabilitado)

            '8. Añadimos las MasterTables
            m_oTablesManager.MasterTables = dsMaster

            '9. Actualizamos la tabla de auditoria
            m_oTablesManager.AuditDBValues = New Object() {EstadoDeUsuario.UsuarioConectado}

            '10. Cargamos el estilo
            m_oTablesManager.ResourceKeyForTitle = "TextEstadoHabilitadoColegiado"
            m_oTablesManager.ApplyStyle(Constantes.oEstilo)

            '11. Mostramos el diálogo con los datos que nos devuelve

            Return m_oTablesManager.ShowDialog("DBCentral")

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try

    End Function
    ''' <summary>
    ''' Logical delete for habilitation status: stamps Fecha_Final with the current time.
    ''' </summary>
    Private Function DeletedRowsEstatusHabilitado(ByVal dRow As DataRow)
        Try
            'Cambiamos la Fecha_Final.
            dRow.Item("Fecha_Final") = Now
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Clears Fecha_Final so the habilitation row is active again.
    ''' </summary>
    Private Function RestoreRowsEstatusHabilitado(ByVal dRow As DataRow)
        Try
            'Cambiamos la Fecha_Final.
            dRow.Item("Fecha_Final") = DBNull.Value
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try
    End Function
#End Region

#End Region


#End Region

#Region "ABM Datos Publicos del Colegiado"

#Region "2. Tipos"

#Region "2.1. Master Table"

    ''' <summary>
    ''' Loads only the attribute names of the public-web ambit, in the current language, through
    ''' sQuerySelectAtributosporAmbito. The set is stored as TIPOS_DatosPublicos, the name the
    ''' Id_Atributo combo uses.
    ''' </summary>
    Private Function GetMasterTablesDatosPublicos(ByVal sIdColegiado As Integer) As DataSet
        Dim oCommand As SqlClient.SqlCommand
        Dim ds As DataSet
        Dim iIdioma As Languages
        Dim sb As StringBuilder

        Try
            'Creamos el dataSEt
            ds = New DataSet
            iIdioma = ResourcesPool.ActualLanguage

            'Obtenemos las MasterTable

            'Tipos_Datos_publicos.
            oCacheBDCliente.DameTablaSelect(ds, "TIPOS_DatosPublicos", sQuerySelectAtributosporAmbito(iIdioma, ComponentesDeServidor.Constantes.AmbitosAtributosColegiados.DatosPublicosWeb))
            Return ds

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        Finally
            If Not oCommand Is Nothing Then
                oCommand.Dispose()
            End If
        End Try

    End Function
#End Region

#Region "2.2. ABM"

    ''' <summary>
    ''' Edits the public-web attributes of one colegiado held in ARQ_Atributos. The rows are fixed:
    ''' insertion and deletion are off and there is no logical delete, so the user can only tick the
    ''' Valor checkbox of attributes that already exist. Two hidden key columns filter and default
    ''' the rows to this colegiado and to the DatosPublicosWeb ambit.
    ''' </summary>
    Public Function ABMDatosPublicos(ByVal sIdColegiado As String)
        Dim dsMaster As DataSet 'Con las tablas maestras de la entidad
        Dim oColumn As TablesManagerColumn 'Columna que uso

        Try
            '1. Cargamos las master tables
            dsMaster = GetMasterTablesDatosPublicos(sIdColegiado)

            '2. Establecemos las columnas de las tablas.
            m_oTablesManager.Reset()

            '2.1. Id Colegiado.
            oColumn = New TablesManagerColumn
            ' Hidden key that restricts the grid to this colegiado.
            oColumn.ColumnName = "Id_Colegiado"
            oColumn.TableName = TABLA_ATRIBUTOS
            oColumn.IsPK = True
            oColumn.Filter = " = " & sIdColegiado & " "
            'Valor por defecto
            oColumn.SetDefaultValue = True
            oColumn.DefaultValue = sIdColegiado
            'La visiblidad es para que no se muestre en pantalla
            oColumn.Visibility = TablesManagerColumn.iVisibility.Hidden
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.2. Id Ambito.
            oColumn = New TablesManagerColumn
            oColumn.ColumnName = "Id_Ambito"
            oColumn.TableName = TABLA_ATRIBUTOS
            oColumn.IsPK = True
            ' The ambit filter and default use the same constant as the lookup query, so the rows
            ' shown and the attribute names available belong to the same ambit. The enum is
            ' concatenated as its number.
            oColumn.Filter = " =" & ComponentesDeServidor.Constantes.AmbitosAtributosColegiados.DatosPublicosWeb
            'Valor por defecto
            oColumn.SetDefaultValue = True
            oColumn.DefaultValue = ComponentesDeServidor.Constantes.AmbitosAtributosColegiados.DatosPublicosWeb
            'La visiblidad es para que no se muestre en pantalla
            oColumn.Visibility = TablesManagerColumn.iVisibility.Hidden
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            ' 2.3.  Id_Atributo (clave)
            oColumn = New TablesManagerColumn
            ' Read-only, so users cannot change which attribute a row is; the combo only turns the
            ' stored Id_Atributo into its name.
            oColumn.ColumnName = "Id_Atributo"
            oColumn.Width = 160
            oColumn.TableName = TABLA_ATRIBUTOS
            oColumn.ReadOnly = True
            oColumn.IsPK = True
            oColumn.IsIdentity = True
            oColumn.ColumnAlias = "Descripcion_Atributo"
            'La clave ajena que relaciona con la tabla con el catálogo oficial Tipos_datos_publicos.
            oColumn.ForeignTableName = "TIPOS_DatosPublicos"
            oColumn.ForeignKey = True
            oColumn.ForeignDisplayMember = "Nombre"
            oColumn.ForeignColumnName = "Id_Atributo"
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.5. Valor 
            oColumn = New TablesManagerColumn
            oColumn.ColumnName = "Valor"
            oColumn.Width = 50
            oColumn.TableName = TABLA_ATRIBUTOS
            oColumn.ColumnType = WinDataGrid.CellTypes.CheckBox
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)


            '3. Añadimos la tabla
            m_oTablesManager.AddTable(TABLA_ATRIBUTOS, TABLA_ATRIBUTOS, 1)

            '4. Cargamos las caracteristicas generales del diálogo

            '4.1. Posición en pantalla.
            m_oTablesManager.CanInsert = False
            ' With inserts and deletes off, the attribute rows for this colegiado have to exist
            ' already; this dialog only changes their values.
            m_oTablesManager.CanDelete = False
            m_oTablesManager.Height = 300
            m_oTablesManager.Width = 180

            '4.2. Permisos.
            If Not bPermisoGestionArquitecto Then
                m_oTablesManager.Enabled = False
            End If

            '4.3. Sin Borrado lógico.
            m_oTablesManager.HasLogicDelete = False

            m_oTablesManager.HasPagination = False

            '5. Añadimos las MasterTables
            m_oTablesManager.MasterTables = dsMaster

            '6. Actualizamos la tabla de auditoria
            m_oTablesManager.AuditDBValues = New Object() {EstadoDeUsuario.UsuarioConectado}

            '7. Cargamos el estilo
            m_oTablesManager.ResourceKeyForTitle = "TextDatosPublicosColegiado"
            m_oTablesManager.ApplyStyle(Constantes.oEstilo)

            '8. Mostramos el diálogo

            m_oTablesManager.ShowDialog("DBCentral")

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try

    End Function

#End Region

#End Region

#End Region

#Region "ABM Otros Datos"

#Region "2. Tipos"

#Region "2.1. Master Table"

    ''' <summary>
    ''' Same as the public-data lookup but for the DatosEditablesColegiado ambit. It reuses the
    ''' table name TIPOS_DatosPublicos, which the Id_Atributo combo of ABMOtrosDatos also names, so
    ''' the two must stay in step.
    ''' </summary>
    Private Function GetMasterTablesOtrosDatos(ByVal sIdColegiado As Integer) As DataSet
        Dim oCommand As SqlClient.SqlCommand
        Dim ds As DataSet
        Dim iIdioma As Languages
        Dim sb As StringBuilder

        Try
            'Creamos el dataSEt
            ds = New DataSet
            iIdioma = ResourcesPool.ActualLanguage

            oCacheBDCliente.DameTablaSelect(ds, "TIPOS_DatosPublicos", sQuerySelectAtributosporAmbito(iIdioma, ComponentesDeServidor.Constantes.AmbitosAtributosColegiados.DatosEditablesColegiado))

            Return ds

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        Finally
            If Not oCommand Is Nothing Then
                oCommand.Dispose()
            End If
        End Try

    End Function

#End Region
#Region "2.2. ABM"

    ''' <summary>
    ''' Fixed-row attribute grid like ABMDatosPublicos, for the DatosEditablesColegiado ambit. Here
    ''' Valor is a free-text box, and editing depends on the global-admin flag instead of the
    ''' arquitecto one.
    ''' </summary>
    Public Function ABMOtrosDatos(ByVal sIdColegiado As String)
        Dim dsMaster As DataSet 'Con las tablas maestras de la entidad
        Dim oColumn As TablesManagerColumn 'Columna que uso

        Try
            '1. Cargamos las master tables
            dsMaster = GetMasterTablesOtrosDatos(sIdColegiado)

            '2. Establecemos las columnas de las tablas.
            m_oTablesManager.Reset()

            '2.1. Id Colegiado.
            oColumn = New TablesManagerColumn
            ' Hidden key that restricts the grid to this colegiado.
            oColumn.ColumnName = "Id_Colegiado"
            oColumn.TableName = TABLA_ATRIBUTOS
            oColumn.IsPK = True
            oColumn.Filter = " = " & sIdColegiado & " "
            'Valor por defecto
            oColumn.SetDefaultValue = True
            oColumn.DefaultValue = sIdColegiado
            'La visiblidad es para que no se muestre en pantalla
            oColumn.Visibility = TablesManagerColumn.iVisibility.Hidden
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.2. Id Ambito.
            oColumn = New TablesManagerColumn
            oColumn.ColumnName = "Id_Ambito"
            oColumn.TableName = TABLA_ATRIBUTOS
            oColumn.IsPK = True
            ' Ambit filter and default tied to DatosEditablesColegiado, the same constant used by
            ' GetMasterTablesOtrosDatos.
            oColumn.Filter = " =" & ComponentesDeServidor.Constantes.AmbitosAtributosColegiados.DatosEditablesColegiado
            'Valor por defecto
            oColumn.SetDefaultValue = True
            oColumn.DefaultValue = ComponentesDeServidor.Constantes.AmbitosAtributosColegiados.DatosEditablesColegiado
            'La visiblidad es para que no se muestre en pantalla
            oColumn.Visibility = TablesManagerColumn.iVisibility.Hidden
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            ' 2.3.  Id_Atributo (clave)
            oColumn = New TablesManagerColumn
            ' Read-only attribute key; the combo shows the name loaded for the editable-data
            ' ambit.
            oColumn.ColumnName = "Id_Atributo"
            oColumn.Width = 140
            oColumn.TableName = TABLA_ATRIBUTOS
            oColumn.ReadOnly = True
            oColumn.IsPK = True
            oColumn.IsIdentity = True
            oColumn.ColumnAlias = "Descripcion_Atributo"
            'La clave ajena que relaciona con la tabla con el catálogo oficial .
            oColumn.ForeignTableName = "TIPOS_DatosPublicos"
            oColumn.ForeignKey = True
            oColumn.ForeignDisplayMember = "Nombre"
            oColumn.ForeignColumnName = "Id_Atributo"
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.5. Valor 
            oColumn = New TablesManagerColumn
            ' Free text rather than a checkbox, because these attributes hold values instead of
            ' yes/no flags.
            oColumn.ColumnName = "Valor"
            oColumn.Width = 220
            oColumn.TableName = TABLA_ATRIBUTOS
            oColumn.ColumnType = WinDataGrid.CellTypes.TextBox
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '3. Añadimos la tabla
            m_oTablesManager.AddTable(TABLA_ATRIBUTOS, TABLA_ATRIBUTOS, 1)

            '4. Cargamos las caracteristicas generales del diálogo

            '4.1. Posición en pantalla.
            m_oTablesManager.CanInsert = False
            m_oTablesManager.CanDelete = False
            m_oTablesManager.Height = 300
            m_oTablesManager.Width = 180

            '4.2. Sin Borrado lógico.
            m_oTablesManager.HasLogicDelete = False

            m_oTablesManager.HasPagination = False

            '4.3. Permisos.
            If Not bPermisoGestionAdministradorGlobal Then
                ' Only global administrators may edit these values; everyone else gets a disabled
                ' grid.
                m_oTablesManager.Enabled = False
            End If

            '5. Añadimos las MasterTables
            m_oTablesManager.MasterTables = dsMaster

            '6. Actualizamos la tabla de auditoria
            m_oTablesManager.AuditDBValues = New Object() {EstadoDeUsuario.UsuarioConectado}

            '7. Cargamos el estilo
            m_oTablesManager.ResourceKeyForTitle = "TextDatosWeb"
            m_oTablesManager.ApplyStyle(Constantes.oEstilo)

            '8. Mostramos el diálogo

            m_oTablesManager.ShowDialog("DBCentral")

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try

    End Function

#End Region

#End Region

    ''' <summary>
    ''' Returns the SQL that lists the active attributes of one ambit with their names in one
    ''' language. It joins attributes to their language rows on Id_Atributo and Id_Ambito, keeps the
    ''' requested ambit and language, and keeps only rows already started (Fecha_Inicial before now)
    ''' and not ended (Fecha_Final null). Numbers and the date are written through
    ''' Database.QueryLiteral. It is public and feeds the three attribute lookups of this class.
    ''' </summary>
    Public Function sQuerySelectAtributosporAmbito(ByVal iIdiomaActual As Integer, ByVal iAmbitoAtributo As Integer) As String

        Dim sb As StringBuilder

        Try
            ' 68 is only the starting capacity; the query text is longer, and the builder grows as
            ' it is appended.
            sb = New StringBuilder(68)


            sb.Append("SELECT Tipos_ARQ_Atributos.Id_Atributo as Id_Atributo, ")
            sb.Append("Tipos_ARQ_Atributos_Idiomas.Nombre as Nombre ")
            sb.Append(" FROM TIPOS_ARQ_Atributos ")
            sb.Append(" INNER JOIN Tipos_ARQ_Atributos_Idiomas ON ")
            sb.Append(" TIPOS_ARQ_Atributos.Id_Atributo = ")
            sb.Append(" TIPOS_ARQ_Atributos_Idiomas.Id_Atributo ")
            ' Both the ambit and the language are written through QueryLiteral.FromNumber rather
            ' than concatenated raw.
            sb.Append(" WHERE Tipos_ARQ_Atributos.Id_Ambito = " & Database.QueryLiteral.FromNumber(iAmbitoAtributo))
            sb.Append(" AND TIPOS_ARQ_Atributos_Idiomas.Id_Idioma = " & Database.QueryLiteral.FromNumber(iIdiomaActual))
            ' The second join condition stops a language row of another ambit with the same
            ' Id_Atributo from matching.
            sb.Append(" and TIPOS_ARQ_Atributos.Id_Ambito =  TIPOS_ARQ_Atributos_Idiomas.Id_Ambito ")
            ' Now is read when the text is built, so the cutoff is the moment the lookup is
            ' requested.
            sb.Append(" AND TIPOS_ARQ_Atributos.Fecha_Inicial < " & Database.QueryLiteral.FromDateTime(Now))
            sb.Append(" AND TIPOS_ARQ_Atributos.Fecha_Final is Null ")


        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try

        ' Every path through the Catch throws, so sb is always assigned when this line runs.
        Return sb.ToString
    End Function

#End Region

#Region "ABM Protección de datos"

#Region "2. Tipos"

    ''' <summary>
    ''' Loads the attribute names of the ProteccionDeDatos ambit under TIPOS_ProtecciondeDatos, the
    ''' name the Id_Atributo combo of ABMProtecciondeDatos uses.
    ''' </summary>
    Private Function GetMasterTablesProtecciondeDatos(ByVal sIdColegiado As Integer) As DataSet
        Dim oCommand As SqlClient.SqlCommand
        Dim ds As DataSet
        Dim iIdioma As Languages
        Dim sb As StringBuilder

        Try
            'Creamos el dataSEt
            ds = New DataSet
            iIdioma = ResourcesPool.ActualLanguage
            oCacheBDCliente.DameTablaSelect(ds, "TIPOS_ProtecciondeDatos", sQuerySelectAtributosporAmbito(iIdioma, ComponentesDeServidor.Constantes.AmbitosAtributosColegiados.ProteccionDeDatos))

            Return ds

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        Finally
            If Not oCommand Is Nothing Then
                oCommand.Dispose()
            End If
        End Try

    End Function

#End Region

#Region "2.2. ABM"

    ''' <summary>
    ''' Fixed-row attribute grid for the ProteccionDeDatos ambit with a checkbox Valor. CanModify is
    ''' set explicitly while inserts and deletes stay off, and the arquitecto flag controls editing.
    ''' </summary>
    Public Function ABMProtecciondeDatos(ByVal sIdColegiado As String)
        Dim dsMaster As DataSet 'Con las tablas maestras de la entidad
        Dim oColumn As TablesManagerColumn 'Columna que uso

        Try
            '1. Cargamos las master tables
            dsMaster = GetMasterTablesProtecciondeDatos(sIdColegiado)

            '2. Establecemos las columnas de las tablas.
            m_oTablesManager.Reset()

            '2.1. Id Colegiado.
            oColumn = New TablesManagerColumn
            ' Hidden key that restricts the grid to this colegiado.
            oColumn.ColumnName = "Id_Colegiado"
            oColumn.TableName = TABLA_ATRIBUTOS
            oColumn.IsPK = True
            oColumn.Filter = " = " & sIdColegiado & " "
            'Valor por defecto
            oColumn.SetDefaultValue = True
            oColumn.DefaultValue = sIdColegiado
            'La visiblidad es para que no se muestre en pantalla
            oColumn.Visibility = TablesManagerColumn.iVisibility.Hidden
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.2. Id Ambito.
            oColumn = New TablesManagerColumn
            oColumn.ColumnName = "Id_Ambito"
            oColumn.TableName = TABLA_ATRIBUTOS
            oColumn.IsPK = True
            ' Ambit filter and default tied to ProteccionDeDatos, the same constant used by
            ' GetMasterTablesProtecciondeDatos.
            oColumn.Filter = " =" & ComponentesDeServidor.Constantes.AmbitosAtributosColegiados.ProteccionDeDatos
            'Valor por defecto
            oColumn.SetDefaultValue = True
            oColumn.DefaultValue = ComponentesDeServidor.Constantes.AmbitosAtributosColegiados.ProteccionDeDatos
            'La visiblidad es para que no se muestre en pantalla
            oColumn.Visibility = TablesManagerColumn.iVisibility.Hidden
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            ' 2.3.  Id_Atributo (clave)
            oColumn = New TablesManagerColumn
            ' Read-only attribute key shown by name from the data-protection lookup.
            oColumn.ColumnName = "Id_Atributo"
            oColumn.IsPK = True
            oColumn.IsIdentity = True
            oColumn.ColumnAlias = "Descripcion_Atributo"
            oColumn.Width = 160
            oColumn.ReadOnly = True
            oColumn.TableName = TABLA_ATRIBUTOS
            'La clave ajena que relaciona con la tabla con el catálogo oficial de protección de datos.
            oColumn.ForeignTableName = "TIPOS_ProtecciondeDatos"
            oColumn.ForeignKey = True
            oColumn.ForeignDisplayMember = "Nombre"
            oColumn.ForeignColumnName = "Id_Atributo"
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)
            '2.5. Valor 
            oColumn = New TablesManagerColumn
            oColumn.ColumnName = "Valor"
            oColumn.Width = 50
            oColumn.TableName = TABLA_ATRIBUTOS
            ' The checkbox column's default is given as the text "0".
            oColumn.DefaultValue = "0"
            oColumn.ColumnType = WinDataGrid.CellTypes.CheckBox
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)


            '3. Añadimos la tabla
            m_oTablesManager.AddTable(TABLA_ATRIBUTOS, TABLA_ATRIBUTOS, 1)

            '4. Cargamos las caracteristicas generales del diálogo

            '4.1. Posición en pantalla.
            m_oTablesManager.Height = 300
            m_oTablesManager.Width = 180
            'Funcionalidad de Tabla.
            m_oTablesManager.CanInsert = False
            m_oTablesManager.CanModify = True
            m_oTablesManager.CanDelete = False
            '4.2. Sin Borrado lógico.
            m_oTablesManager.HasLogicDelete = False

            m_oTablesManager.HasPagination = False

            '4.3. Permisos.
            If Not bPermisoGestionArquitecto Then
                m_oTablesManager.Enabled = False
            End If

            '5. Añadimos las MasterTables
            m_oTablesManager.MasterTables = dsMaster

            '6. Actualizamos la tabla de auditoria
            m_oTablesManager.AuditDBValues = New Object() {EstadoDeUsuario.UsuarioConectado}

            '7. Cargamos el estilo
            m_oTablesManager.ResourceKeyForTitle = "TextProteccionDatosColegiado"
            m_oTablesManager.ApplyStyle(Constantes.oEstilo)

            '8. Mostramos el diálogo

            m_oTablesManager.ShowDialog("DBCentral")

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try

    End Function

#End Region

#End Region

#Region "ABM CobrosPagos"

#Region "2. Tipos"

#Region "2.1. Master Table"

    ''' <summary>
    ''' Builds in memory, without any query, the two-row lookup behind the Cobro_Pago combo: id 'c'
    ''' shown as Cobro and id 'p' shown as Pago. Both columns are read-only and unique, so a second
    ''' row with the same id or the same text would be rejected when added.
    ''' </summary>
    Private Function GetMasterTableCobroPago() As DataTable
        Dim oDataTable As DataTable
        Dim oDataColumn As DataColumn
        Dim oDataRow As DataRow

        Try

            '1) Creamos el la tabla que vamos a devolver.
            oDataTable = New DataTable("Tipos_CobroPago")

            '2.1) Columnas de la tabla con el cobro/pago
            '2.1.1) Columna 1
            oDataColumn = New DataColumn()
            With oDataColumn
                ' A System.Char column, so the stored id is a single character, 'c' or 'p'.
                .DataType = System.Type.GetType("System.Char")
                .ColumnName = "Id_CobroPago"
                .ReadOnly = True
                .Unique = True
            End With
            'Añadimos la columna
            oDataTable.Columns.Add(oDataColumn)
            '2.1.2) Columna 2
            oDataColumn = New DataColumn()
            With oDataColumn
                .DataType = System.Type.GetType("System.String")
                .ColumnName = "CobroPago"
                .ReadOnly = True
                .Unique = True
            End With
            'Añadimos la columna
            oDataTable.Columns.Add(oDataColumn)

            '2.2) Rellenamos la tabla con los dos datos cobro pago.
            '2.2.1) Primer registro cobro.
            oDataRow = oDataTable.NewRow()
            ' Values can still be set here because the row is detached until Rows.Add; after that
            ' the read-only columns reject changes.
            oDataRow("Id_CobroPago") = "c"c
            oDataRow("CobroPago") = "Cobro"
            oDataTable.Rows.Add(oDataRow)
            '2.2.2) Segundo registro Pago.
            oDataRow = oDataTable.NewRow()
            oDataRow("Id_CobroPago") = "p"c
            oDataRow("CobroPago") = "Pago"

            oDataTable.Rows.Add(oDataRow)

            'Devolvemos
            Return oDataTable


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Collects the lookups of the cobros/pagos channel grid of one entity: its bank accounts from
    ''' the server component, channel and payment types in the given language, the delegations and
    ''' the in-memory cobro/pago table. It fails with a BusinessException when the entity has no
    ''' accounts, so ABMCobrosPagos never shows a grid whose account combo would be empty. Users
    ''' without global-admin permission only get their own delegation in the list.
    ''' </summary>
    Private Function GetMasterTablesCobrosPagosCanales(ByVal iIEntidad As Integer, ByVal iIdiomaActual As Integer) As DataSet
        Dim dsMaster As DataSet
        Dim dsMasterAux As DataSet
        Dim oColegiado As SolteVan.ComponentesDeServidor.Entidad
        Dim oTablesManagerServer As Generic.DataManager.Server.TablesManagerServer
        Dim sSQLAux As String

        Try
            'Inicializamos los dataset
            dsMaster = New DataSet("MasterTables")
            dsMasterAux = New DataSet
            'Creamos el TableManager.
            oTablesManagerServer = New Generic.DataManager.Server.TablesManagerServer
            'Creamos el componente de entidad.
            oColegiado = New SolteVan.ComponentesDeServidor.Entidad
            'Obtenemos las cuentas del colegiado.
            dsMaster.Tables.Add(oColegiado.dSetGetEntidadCuentasBancariasCobrosPagos(iIEntidad).Tables(0).Copy)
            '1. Comprobamos que el colegiado tiene cuentas para mostrar.
            If dsMaster.Tables("Cuentas").Rows.Count = 0 Then
                ' The accounts table is looked up as Cuentas, so the first table returned by the
                ' server component must bear that name. Copy is needed because a DataTable that
                ' already belongs to one DataSet cannot be added to another. Zero accounts ends
                ' the method here, with TextNoExistenCuentas for the user and a separate text for
                ' the log.
                Throw New BusinessException(ResourcesPool.GetString("TextNoExistenCuentas"), "El colegiado no tiene cuentas asociadas, luego no se abre cobros/pagos")
            End If

            '2. Canales
            oCacheBDCliente.DameTablaEnIdioma(dsMaster, "TIPOS_Canales_Operaciones", "Id_Canal", iIdiomaActual)
            ' The combos of ABMCobrosPagos refer to these names, TIPOS_Canales_Operaciones and
            ' TIPOS_Pagos, and to their Id_Canal and Id_Pago columns.
            oCacheBDCliente.DameTablaEnIdioma(dsMaster, "TIPOS_Pagos", "Id_Pago", iIdiomaActual)
            '3. Delegaciones
            sSQLAux = "Select d.ID_Entidad_Delegacion as ID_Entidad_Delegacion,o.Nombre as Nombre from " & _
                        "DATOS_ENTIDADES_Colegios_Delegaciones d, Datos_Entidades_Organismos o  " & _
                        "WHERE d.ID_Entidad_Delegacion = o.Id_Entidad "
            ' Checked live rather than through the cached flags. Non-admins get an extra condition
            ' that limits the list to EstadoDeUsuario.CodigoDelegacion, the same value
            ' ABMCobrosPagos uses as the column filter.
            If Not PermisosUsuario.TienePermisosPara(Permisos.Funcionalidades.AdministradorGlobal) Then
                sSQLAux = sSQLAux & "And d.Id_Entidad_Delegacion=" & EstadoDeUsuario.CodigoDelegacion
            End If
            ' Stored under the same name as in the status and notices lookups, which is the name
            ' the Id_Delegacion column references.
            oCacheBDCliente.DameTablaSelect(dsMaster, "DATOS_ENTIDADES_Colegios_Delegaciones", sSQLAux)
            '4. Lo nuevo poner cobro pago, como solo será una no necesito consultar.
            dsMaster.Tables.Add(GetMasterTableCobroPago())
            ' Returns one DataSet holding Cuentas, TIPOS_Canales_Operaciones, TIPOS_Pagos, the
            ' delegations and Tipos_CobroPago.
            Return dsMaster

        Catch ex As BusinessException
            LogClient.SaveErrorInRemoteLogFile(ex.MessageForLog)
            Throw ex
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try

    End Function


#End Region

#Region "2.2. ABM"
    ''' <summary>
    ''' Opens the economic-channel operations of an entity and returns ShowDialog's result. Here
    ''' Reset runs before the lookups. Editing depends on the document-registry flag, and users
    ''' without global-admin permission have the delegation column filtered to their own delegation.
    ''' A BusinessException from the lookups (no accounts) is passed on with its message.
    ''' </summary>
    Public Function ABMCobrosPagos(ByVal sIdEntidad As String) As Boolean
        Dim dsMaster As DataSet 'Con las tablas maestras de la entidad
        Dim oColumn As TablesManagerColumn 'Columna que uso
        Dim iIdiomaActual As Languages

        Try
            'Obtenemos el identificador del idioma
            iIdiomaActual = Generic.Resources.ResourcesPool.ActualLanguage
            'Vaciamos los parámetros.
            m_oTablesManager.Reset()
            'Obtenemos la Master Table.
            dsMaster = GetMasterTablesCobrosPagosCanales(sIdEntidad, iIdiomaActual)
            'Establecemos las columnas de las tablas.
            '2.1. Identificador de la entidad
            oColumn = New TablesManagerColumn
            ' Hidden key that restricts the grid to this entity and fills the id into each new
            ' row.
            oColumn.ColumnName = "Id_Entidad"
            oColumn.TableName = "DATOS_ENTIDADES_Operaciones_Canales_Economicos"
            oColumn.SetDefaultValue = True
            oColumn.DefaultValue = sIdEntidad
            oColumn.IsPK = True
            ' For entity 57 this gives " = 57"; unlike the colegiado filters, there is no trailing
            ' space.
            oColumn.Filter = " = " & sIdEntidad
            oColumn.Visibility = TablesManagerColumn.iVisibility.Hidden
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)
            '2.2. Identificador del canal
            oColumn = New TablesManagerColumn
            ' Channel combo; together with Id_Entidad, Id_Pago and Fecha_Inicial it forms the key
            ' of an operation row.
            oColumn.ColumnName = "Id_Canal"
            oColumn.Width = 95
            oColumn.TableName = "DATOS_ENTIDADES_Operaciones_Canales_Economicos"
            oColumn.ForeignTableName = "TIPOS_Canales_Operaciones"
            oColumn.ForeignKey = True
            oColumn.IsPK = True
            oColumn.ForeignDisplayMember = "Nombre"
            oColumn.ForeignColumnName = "TIPOS_Canales_Operaciones.Id_Canal"
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)
            '2.3. Identificador del pago
            oColumn = New TablesManagerColumn
            ' Payment-type combo over TIPOS_Pagos, also part of the key.
            oColumn.ColumnName = "Id_Pago"
            oColumn.Width = 105
            oColumn.TableName = "DATOS_ENTIDADES_Operaciones_Canales_Economicos"
            oColumn.ForeignTableName = "TIPOS_Pagos"
            oColumn.ForeignKey = True
            oColumn.IsPK = True
            oColumn.ForeignDisplayMember = "Nombre"
            oColumn.ForeignColumnName = "TIPOS_Pagos.Id_Pago"
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)
            '2.5. Identificador de la cuenta
            oColumn = New TablesManagerColumn
            ' Combo over the Cuentas table copied from the server component, so only this entity's
            ' accounts can be chosen; the stored value is Id_Cuenta and the text shown is
            ' Numero_Cuenta.
            oColumn.ColumnName = "Id_Cuenta"
            oColumn.Width = 190
            oColumn.TableName = "DATOS_ENTIDADES_Operaciones_Canales_Economicos"
            oColumn.ForeignTableName = "Cuentas"
            oColumn.ForeignKey = True
            oColumn.ForeignDisplayMember = "Numero_Cuenta"
            oColumn.ForeignColumnName = "Id_Cuenta"
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)
            '2.6. Cobro/Pago
            oColumn = New TablesManagerColumn
            ' Stores the one-character id from the in-memory table and shows Cobro or Pago.
            oColumn.ColumnName = "Cobro_Pago"
            oColumn.Width = 80
            oColumn.TableName = "DATOS_ENTIDADES_Operaciones_Canales_Economicos"
            oColumn.ForeignTableName = "TIPOS_CobroPago"
            oColumn.ForeignKey = True
            oColumn.ForeignDisplayMember = "CobroPago"
            oColumn.ForeignColumnName = "Id_CobroPago"
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.7. Identificador de la delegación.
            oColumn = New TablesManagerColumn
            ' Delegation combo over the list built in GetMasterTablesCobrosPagosCanales; for
            ' non-admins that list already holds a single delegation.
            oColumn.ColumnName = "Id_Delegacion"
            oColumn.Width = 160
            oColumn.TableName = "DATOS_ENTIDADES_Operaciones_Canales_Economicos"
            oColumn.ForeignTableName = "DATOS_ENTIDADES_Colegios_Delegaciones"
            oColumn.ForeignKey = True
            oColumn.ForeignDisplayMember = "Nombre"
            oColumn.ForeignColumnName = "ID_Entidad_Delegacion"
            'Por defecto si no el admin global se pone la suya
            If Not PermisosUsuario.TienePermisosPara(Permisos.Funcionalidades.AdministradorGlobal) Then
                ' Non-admins only see rows of their own delegation, which matches the
                ' single-delegation list loaded for them.
                oColumn.Filter = " = " & EstadoDeUsuario.CodigoDelegacion
            End If
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.8.1. Fecha_Alta
            oColumn = New TablesManagerColumn
            oColumn.ColumnName = "Fecha_Inicial"
            oColumn.Width = 85
            oColumn.TableName = "DATOS_ENTIDADES_Operaciones_Canales_Economicos"
            ' Default start date written by the query-literal helper and captured when the dialog
            ' is configured.
            oColumn.DefaultValue = Database.QueryLiteral.FromDateTime(Now)
            oColumn.IsPK = True
            oColumn.ColumnType = WinDataGrid.CellTypes.MonthCalendar
            oColumn.Visibility = TablesManagerColumn.iVisibility.Visible
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.8.2. Fecha_Baja
            oColumn = New TablesManagerColumn
            oColumn.ColumnName = "Fecha_Final"
            oColumn.Width = 85
            oColumn.TableName = "DATOS_ENTIDADES_Operaciones_Canales_Economicos"
            oColumn.ColumnType = WinDataGrid.CellTypes.MonthCalendar
            oColumn.Visibility = TablesManagerColumn.iVisibility.Visible

            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '3. Añadimos la tabla.
            m_oTablesManager.AddTable("DATOS_ENTIDADES_Operaciones_Canales_Economicos", "DATOS_ENTIDADES_Operaciones_Canales_Economicos", 1)
            '4. Añadimos las MasterTables
            m_oTablesManager.MasterTables = dsMaster
            '5. Actualizamos la tabla de auditoria
            m_oTablesManager.AuditDBValues = New Object() {EstadoDeUsuario.UsuarioConectado}
            '6. Borrado lógico.
            m_oTablesManager.HasLogicDelete = True
            ' The null test on Fecha_Final decides which operation rows count as logically
            ' deleted.
            m_oTablesManager.LogicDeleteFilter = " Convert(isNull(Fecha_Final,''),System.String) <> '' "
            m_oTablesManager.RestoreRowDelegate = New TablesManager.DeleteRestoreRow(AddressOf Me.RestoreRowsCobrosPagos)
            m_oTablesManager.DeleteRowDelegate = New TablesManager.DeleteRestoreRow(AddressOf Me.DeletedRowsCobrosPagos)
            '7. Cargamos las caracteristicas generales del diálogo
            m_oTablesManager.Width = 890
            m_oTablesManager.Height = 300
            ' Cobros/pagos editing depends on the document-registry permission rather than the
            ' arquitecto one.
            If Not bPermisoGestionRegistroDocs Then
                m_oTablesManager.Enabled = False
            End If
            'Cargamos el estilo
            m_oTablesManager.ResourceKeyForTitle = "TextCobrosPagosCanalesColegiado"
            m_oTablesManager.ApplyStyle(Constantes.oEstilo)

            'Retornamos el formulario
            Return m_oTablesManager.ShowDialog("DBCentral")

        Catch ex As BusinessException
            Throw ex
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Logical delete for channel operations: stamps Fecha_Final with the current time.
    ''' </summary>
    Private Function DeletedRowsCobrosPagos(ByVal dRow As DataRow)
        Try
            'Cambiamos la Fecha_Final.
            dRow.Item("Fecha_Final") = Now
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Clears Fecha_Final so the channel operation is active again.
    ''' </summary>
    Private Function RestoreRowsCobrosPagos(ByVal dRow As DataRow)
        Try
            'Cambiamos la Fecha_Final.
            dRow.Item("Fecha_Final") = DBNull.Value
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try
    End Function

#End Region

#End Region

#End Region

#Region "ABM Descuentos Personales"

#Region "2. Tipos"

    ''' <summary>
    ''' Returns the SQL that lists the personal economic concept identifiers (Personal = 1) with
    ''' their names in the given language, limited to rows already started and not ended. Its
    ''' Identificador and Nombre columns are the ones the Concepto combo of ABMDescuentosPersonales
    ''' stores and shows.
    ''' </summary>
    Private Function sQuerySelectDescuentosPersonales(ByVal iIdiomaActual As Integer) As String

        Dim sb As StringBuilder

        Try
            ' Starting capacity only; the builder grows to fit the whole query.
            sb = New StringBuilder(68)

            'Hemos creado un t nuevo EnComponentesdeServidor que es la misma que la de conceptos economicos pero solo con los tipos y conceptos personales
            sb.Append("SELECT Tipos_Conceptos_Economicos_Identificadores.identificador as Identificador, ")
            sb.Append("Tipos_Conceptos_Economicos_Identificadores_Idiomas.Nombre as Nombre ")
            sb.Append(" FROM TIPOS_Conceptos_Economicos_Identificadores ")
            sb.Append(" INNER JOIN Tipos_Conceptos_Economicos_Identificadores_Idiomas ON ")
            sb.Append(" TIPOS_Conceptos_Economicos_Identificadores.Identificador = ")
            sb.Append(" TIPOS_Conceptos_Economicos_Identificadores_Idiomas.Identificador ")
            sb.Append(" WHERE Tipos_Conceptos_Economicos_Identificadores.Personal = " & Database.QueryLiteral.FromNumber(1))
            sb.Append(" AND TIPOS_Conceptos_Economicos_Identificadores_Idiomas.Id_Idioma = " & Database.QueryLiteral.FromNumber(iIdiomaActual))
            ' The cutoff is the current time, read when the text is built.
            sb.Append(" AND TIPOS_Conceptos_Economicos_Identificadores.Fecha_Inicial < " & Database.QueryLiteral.FromDateTime(Now))
            sb.Append(" AND TIPOS_Conceptos_Economicos_Identificadores.Fecha_Final is Null ")

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try

        Return sb.ToString
    End Function

    ''' <summary>
    ''' Single lookup stored as DescuentosPersonales, the ForeignTableName of the discount concept
    ''' column.
    ''' </summary>
    Private Function GetMasterTablesDescuentosPersonales() As DataSet

        Dim dsMaster As DataSet
        Dim iIdioma As Languages

        Try

            'Obtenemos los descuentos personales.
            dsMaster = New DataSet
            'Identificador del idioma actual.
            iIdioma = Generic.Resources.ResourcesPool.ActualLanguage
            oCacheBDCliente.DameTablaSelect(dsMaster, "DescuentosPersonales", sQuerySelectDescuentosPersonales(iIdioma))

            Return dsMaster

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try

    End Function


#End Region

#Region "2.2. ABM"

    ''' <summary>
    ''' Opens the personal discounts of one colegiado: a concept combo that is part of the key, the
    ''' percentage as free text, start and end dates, and logical delete through Fecha_Final.
    ''' Insertion is allowed explicitly.
    ''' </summary>
    Public Function ABMDescuentosPersonales(ByVal sIdColegiado As String)
        Dim dsMaster As DataSet 'Con las tablas maestras de la entidad
        Dim oColumn As TablesManagerColumn 'Columna que uso

        Try
            '1. Cargamos las master tables
            dsMaster = GetMasterTablesDescuentosPersonales()

            '2. Establecemos las columnas de las tablas.
            m_oTablesManager.Reset()

            '2.1. Id Colegiado.
            oColumn = New TablesManagerColumn
            ' Hidden key that restricts the grid to this colegiado and fills the id into each new
            ' discount.
            oColumn.ColumnName = "Id_Colegiado"
            oColumn.TableName = "ARQ_Descuentos_Personales"
            oColumn.IsPK = True
            oColumn.Filter = " = " & sIdColegiado & " "
            'Valor por defecto
            oColumn.SetDefaultValue = True
            oColumn.DefaultValue = sIdColegiado
            'La visiblidad es para que no se muestre en pantalla
            oColumn.Visibility = TablesManagerColumn.iVisibility.Hidden
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.3.Identificador Concepto Personal del Descuento
            oColumn = New TablesManagerColumn
            ' Key column stored as Identificador and shown by Nombre, so the same concept cannot
            ' be entered twice for one colegiado under this key.
            oColumn.ColumnName = "Identificador_descuento"
            oColumn.ColumnAlias = "Concepto"
            oColumn.Width = 180
            oColumn.IsPK = True
            oColumn.TableName = "ARQ_Descuentos_Personales"
            oColumn.ForeignTableName = "DescuentosPersonales"
            oColumn.ForeignKey = True
            oColumn.ForeignDisplayMember = "Nombre"
            oColumn.ForeignColumnName = "Identificador"
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.2. porcentaje 
            oColumn = New TablesManagerColumn
            oColumn.Width = 90
            oColumn.ColumnName = "Porcentaje_Descuento"
            oColumn.TableName = "ARQ_Descuentos_Personales"
            oColumn.ColumnType = WinDataGrid.CellTypes.TextBox
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)


            '2.4. Fecha_Inicial
            oColumn = New TablesManagerColumn
            ' Default start date captured when the dialog is configured; not part of the key here.
            oColumn.ColumnName = "Fecha_Inicial"
            oColumn.TableName = "ARQ_Descuentos_Personales"

            oColumn.Width = 85
            oColumn.DefaultValue = CStr(Now)
            oColumn.ColumnType = WinDataGrid.CellTypes.MonthCalendar
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.5. Fecha_Final 
            oColumn = New TablesManagerColumn
            oColumn.ColumnName = "Fecha_Final"
            oColumn.Width = 85
            oColumn.TableName = "ARQ_Descuentos_Personales"
            oColumn.ColumnType = WinDataGrid.CellTypes.MonthCalendar
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '3. Añadimos la tabla
            m_oTablesManager.AddTable("ARQ_Descuentos_Personales", "ARQ_Descuentos_Personales", 1)
            '4. Cargamos las caracteristicas generales del diálogo

            '4.1. Posición en pantalla.
            m_oTablesManager.Height = 300
            m_oTablesManager.Width = 410
            'Con esto lo permite insertar.
            m_oTablesManager.CanInsert = True

            '4.2. Permisos.
            If Not bPermisoGestionArquitecto Then
                m_oTablesManager.Enabled = False
            End If

            '4.3. Con Borrado lógico.
            m_oTablesManager.HasLogicDelete = True
            ' The null test on Fecha_Final decides which discounts count as logically deleted.
            m_oTablesManager.LogicDeleteFilter = " Convert(isNull(Fecha_Final,''),System.String) <> '' "
            m_oTablesManager.RestoreRowDelegate = New TablesManager.DeleteRestoreRow(AddressOf RestoreRowsDescuentos)
            m_oTablesManager.DeleteRowDelegate = New TablesManager.DeleteRestoreRow(AddressOf DeletedRowsDescuentos)

            '5. Añadimos las MasterTables
            m_oTablesManager.MasterTables = dsMaster

            '6. Actualizamos la tabla de auditoria
            m_oTablesManager.AuditDBValues = New Object() {EstadoDeUsuario.UsuarioConectado}

            '7. Cargamos el estilo
            m_oTablesManager.ResourceKeyForTitle = "TextDescuentosPersonalesColegiado"
            m_oTablesManager.ApplyStyle(Constantes.oEstilo)

            '8. Mostramos el diálogo

            m_oTablesManager.ShowDialog("DBCentral")

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try

    End Function
    ''' <summary>
    ''' Logical delete for personal discounts: stamps Fecha_Final with the current time.
    ''' </summary>
    Private Function DeletedRowsDescuentos(ByVal dRow As DataRow)
        Try
            'Cambiamos la Fecha_Final.
            dRow.Item("Fecha_Final") = Now
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try
    End Function
    ''' <summary>
    ''' Clears Fecha_Final so the discount is active again.
    ''' </summary>
    Private Function RestoreRowsDescuentos(ByVal dRow As DataRow)
        Try
            'Cambiamos la Fecha_Final.
            dRow.Item("Fecha_Final") = DBNull.Value
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try
    End Function

#End Region


#End Region

#Region "Cuenta Bancaria"

#Region "2.1. Master Table"
    ''' <summary>
    ''' Builds in oTablesManagerDataCuentas a query description of the accounts of one entity: the
    ''' main table DATOS_ENTIDADES_Cuentas_Bancarias is joined on Id_Cuenta to the link table
    ''' filtered by Id_Entidad equal to the given id, and Id_Cuenta and Numero_Cuenta are returned.
    ''' It has the same shape that GetMasterTablesIncompatibilidades passes to
    ''' TablesManagerServer.GetTable for cargos.
    ''' </summary>
    Private Function Configuracion_DataSetServer_Cuentas(ByVal m_sIEntidad As String) As Boolean

        Dim Column As Generic.DataManager.TablesManagerColumn


        Try
            'Creamos al tableManager 
            oTablesManagerDataCuentas = New Generic.DataManager.Client.TablesManagerData
            Column = New Generic.DataManager.TablesManagerColumn

            'Añadimos las cuentas de la entidad 
            With oTablesManagerDataCuentas
                'La tabla principal 
                .AddTable("DATOS_ENTIDADES_Cuentas_Bancarias", "DATOS_ENTIDADES_Cuentas_Bancarias", 1)
                'Las tablas para los filtros 
                .AddTableOnlyForFilter("DATOS_ENTIDADES_Entidades_Cuentas_Bancarias", "DATOS_ENTIDADES_Entidades_Cuentas_Bancarias")

            End With

            'Añadimos las columnas para los filtros 
            'Columna 1 Id_Cuenta
            Column = New Generic.DataManager.TablesManagerColumn
            With Column
                .ColumnName = "Id_Cuenta"
                .IsPK = True
                ' Filter-only join from accounts to their entity links on Id_Cuenta, needed so
                ' that the Id_Entidad filter below can restrict the accounts.
                .AddJoinColumn("DATOS_ENTIDADES_Entidades_Cuentas_Bancarias", "Id_Cuenta")
                .TableName = "DATOS_ENTIDADES_Cuentas_Bancarias"
                .IsIdentity = True

            End With
            oTablesManagerDataCuentas.AddColumnOnlyForFilter(Column)

            'Columna 2 Id_entidad
            Column = New Generic.DataManager.TablesManagerColumn
            With Column
                .ColumnName = "Id_Entidad"
                .IsPK = True
                .TableName = "DATOS_ENTIDADES_Entidades_Cuentas_Bancarias"
                ' "=" & id gives, for entity 57, "=57", so only the accounts linked to that entity
                ' remain.
                .Filter = "=" & m_sIEntidad
                .IsIdentity = True

            End With
            oTablesManagerDataCuentas.AddColumnOnlyForFilter(Column)

            'Columnas normales 
            Column = New Generic.DataManager.TablesManagerColumn
            With Column
                .ColumnName = "Id_Cuenta"
                .IsPK = True
                .TableName = "DATOS_ENTIDADES_Cuentas_Bancarias"
            End With
            ' Returned columns: the account id as key and the number used as display text.
            oTablesManagerDataCuentas.AddColumn(Column)

            Column = New Generic.DataManager.TablesManagerColumn
            With Column
                .ColumnName = "Numero_Cuenta"
                .IsPK = False
                .TableName = "DATOS_ENTIDADES_Cuentas_Bancarias"
                .IsIdentity = True
            End With
            oTablesManagerDataCuentas.AddColumn(Column)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try

    End Function


#End Region

#Region "2.2. ABM"

    ''' <summary>
    ''' Banks with their number and the organism name, joined on the bank's entity id.
    ''' Id_Entidad_Banco is the value the bank combo stores, and the offices query returns it too.
    ''' </summary>
    Private Function sQuerySelectBancos() As String
        Dim sb As StringBuilder

        Try
            ' Starting capacity only; the builder grows to fit the whole query.
            sb = New StringBuilder(89)
            sb.Append("SELECT Id_Entidad_Banco , Numero_Entidad , Nombre ")
            sb.Append("FROM DATOS_ENTIDADES_Bancos ")
            sb.Append(" INNER JOIN DATOS_ENTIDADES_Organismos ")
            sb.Append(" ON ")
            sb.Append("DATOS_ENTIDADES_Bancos.Id_Entidad_Banco = ")
            sb.Append("DATOS_ENTIDADES_Organismos.Id_Entidad")

            Return sb.ToString
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Offices with their bank id, number and organism name. Returning Id_Entidad_Banco lets the
    ''' office combo of ABMCuentasBancarias be narrowed to the offices of the chosen bank.
    ''' </summary>
    Private Function sQuerySelectOficinas() As String
        Dim sb As StringBuilder

        Try
            sb = New StringBuilder(124)

            sb.Append("SELECT DATOS_ENTIDADES_Bancos_Oficinas.Id_Entidad_Oficina, DATOS_ENTIDADES_Bancos_Oficinas.Id_Entidad_Banco, DATOS_ENTIDADES_Bancos_Oficinas.Numero_Oficina, ")
            sb.Append("DATOS_ENTIDADES_Organismos.Nombre ")

            sb.Append("FROM DATOS_ENTIDADES_Bancos_Oficinas ")

            sb.Append("INNER JOIN DATOS_ENTIDADES_Organismos ")
            sb.Append("ON DATOS_ENTIDADES_Organismos.Id_Entidad = ")
            sb.Append("DATOS_ENTIDADES_Bancos_Oficinas.Id_Entidad_Oficina")
            Return sb.ToString
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Fills banks and offices under NOMBRE_TABLA_BANCOS and NOMBRE_TABLA_OFICINAS, the names
    ''' ABMCuentasBancarias uses both as foreign tables and as filter-only tables.
    ''' </summary>
    Private Function GetMasterTablesCuentasBancarias() As DataSet

        Dim dsMaster As DataSet

        Try
            'Obtenemos los datos de las cuentas bancarias del colegiado
            dsMaster = New DataSet("MasterTables")
            oCacheBDCliente.DameTablaSelect(dsMaster, NOMBRE_TABLA_BANCOS, sQuerySelectBancos())
            oCacheBDCliente.DameTablaSelect(dsMaster, NOMBRE_TABLA_OFICINAS, sQuerySelectOficinas())

            Return dsMaster
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Opens the bank accounts of an entity and returns ShowDialog's result. The edited table is
    ''' the link table (entity, account, dates); the account data sit in
    ''' DATOS_ENTIDADES_Cuentas_Bancarias and are reached through a filter-only join on Id_Cuenta.
    ''' The office column carries the GetValueInServer settings that write a new account on the
    ''' server, under the Cuentas sequence, and link it through Id_Cuenta. The bank column narrows
    ''' the office combo.
    ''' </summary>
    Public Function ABMCuentasBancarias(ByVal sIdEntidad As String) As Boolean
        Dim dsMaster As DataSet 'Con las tablas maestras de la entidad
        Dim oColumn As TablesManagerColumn 'Columna que uso

        Try
            m_oTablesManager.Reset()

            '2.1. Obtenemos la MasterTables.

            dsMaster = GetMasterTablesCuentasBancarias()

            '3. Creamos las diferentes columnas.

            ' 3.3.  Id_Cuenta (relación con las cuentas)
            oColumn = New TablesManagerColumn
            ' Joins the link table to the accounts table on Id_Cuenta; the office, DC and account
            ' number columns below live on that joined table.
            oColumn.ColumnName = "Id_Cuenta"
            oColumn.TableName = "DATOS_ENTIDADES_Entidades_Cuentas_Bancarias"
            oColumn.AddJoinColumn("DATOS_ENTIDADES_Cuentas_Bancarias", "Id_Cuenta")
            m_oTablesManager.AddColumnOnlyForFilter(oColumn)

            '3.1. Id_Entidad.
            oColumn = New TablesManagerColumn
            ' Hidden filter-and-default on the entity, so only this entity's links are shown and
            ' new links belong to it.
            oColumn.ColumnName = "Id_Entidad"
            oColumn.TableName = "DATOS_ENTIDADES_Entidades_Cuentas_Bancarias"
            oColumn.SetDefaultValue = True
            oColumn.DefaultValue = sIdEntidad
            oColumn.Filter = " = " & sIdEntidad
            oColumn.Visibility = TablesManagerColumn.iVisibility.Hidden
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)
            ''1. Id del banco

            oColumn = New TablesManagerColumn
            ' Bank shown from the Bancos filter table, which is joined to the offices on
            ' Id_Entidad_Banco; IsNotManage is set because the value is only displayed from the
            ' joined table, not stored in the edited one.
            oColumn.ColumnName = "Id_Entidad_Banco"
            oColumn.Width = 110
            oColumn.TableName = NOMBRE_TABLA_BANCOS
            oColumn.IsNotManage = True
            oColumn.ForeignKey = True
            oColumn.ForeignColumnName = "Id_Entidad_Banco"
            oColumn.ForeignTableName = NOMBRE_TABLA_BANCOS
            oColumn.ForeignDisplayMember = "Nombre"
            oColumn.Visibility = TablesManagerColumn.iVisibility.Visible
            oColumn.AddJoinColumn(NOMBRE_TABLA_OFICINAS, "Id_Entidad_Banco")


            m_oTablesManager.AddColumn(oColumn)
            '2. Id de la oficina

            oColumn = New TablesManagerColumn
            ' Office of the account, part of the key. Its GetValueInServer settings name the
            ' accounts table as source and the link table as target, Id_Cuenta as the linking
            ' column, Cuentas as the sequence, and Numero_DC and Numero_Cuenta as the extra key
            ' columns of the account row.
            oColumn.ColumnName = "Id_Entidad_Oficina"
            oColumn.Width = 190
            oColumn.TableName = "DATOS_ENTIDADES_Cuentas_Bancarias"

            oColumn.IsPK = True
            oColumn.ForeignKey = True
            oColumn.ForeignColumnName = "Id_Entidad_Oficina"
            oColumn.ForeignTableName = NOMBRE_TABLA_OFICINAS
            oColumn.ForeignDisplayMember = "Nombre"
            oColumn.Visibility = TablesManagerColumn.iVisibility.Visible
            oColumn.GetValueInServer = True
            oColumn.GetValueInServerTableFrom = "DATOS_ENTIDADES_Cuentas_Bancarias"
            oColumn.GetValueInServerTableTo = "DATOS_ENTIDADES_Entidades_Cuentas_Bancarias"
            oColumn.GetValueInServerColumnFrom = "Id_Cuenta"
            ' Replaces the 190 set above, so the office column is 90 wide.
            oColumn.Width = 90
            oColumn.GetValueInServerColumnTo = "Id_Cuenta"
            oColumn.GetValueInServerColumnValue = "Id_Entidad_Oficina"
            oColumn.GetValueInServerSecuence = "Cuentas"
            oColumn.Visibility = TablesManagerColumn.iVisibility.Visible
            oColumn.AddGetValueInServerColumnPKName("Numero_DC")
            oColumn.AddGetValueInServerColumnPKName("Numero_Cuenta")
            oColumn.ComboReload = True

            oColumn.ComboReloadFilterColumnName = "Id_Entidad_Banco"
            ' Counting AddColumn calls from one, Id_Entidad is column 1 and the bank column is 2,
            ' so the office list is narrowed to rows whose Id_Entidad_Banco matches the chosen
            ' bank.
            oColumn.ComboReloadFilterColumnValueIndex = 2

            oColumn.AddJoinColumn(NOMBRE_TABLA_OFICINAS, "Id_Entidad_Oficina")
            m_oTablesManager.AddColumn(oColumn)

            ''4. Cuenta           
            ''4.2. 'Codigo_DC (clave)
            oColumn = New TablesManagerColumn
            ' Control digits of the account; key of the account row and named in the server
            ' settings of the office column.
            oColumn.ColumnName = "Numero_DC"
            oColumn.Width = 50
            oColumn.TableName = "DATOS_ENTIDADES_Cuentas_Bancarias"
            oColumn.IsPK = True
            oColumn.IsNotManage = True
            m_oTablesManager.AddColumn(oColumn)

            ''4.3. Cuenta
            oColumn = New TablesManagerColumn
            ' Account number, the other key part named in the office column's server settings.
            oColumn.ColumnName = "Numero_Cuenta"
            oColumn.Width = 95
            oColumn.TableName = "DATOS_ENTIDADES_Cuentas_Bancarias"
            oColumn.IsPK = True
            oColumn.IsNotManage = True
            m_oTablesManager.AddColumn(oColumn)

            '2.8.3.1. Fecha_Inicial
            oColumn = New TablesManagerColumn
            ' Start date of the link between entity and account, defaulting to the time the dialog
            ' was configured.
            oColumn.ColumnName = "Fecha_Inicial"
            oColumn.Width = 85
            oColumn.TableName = "DATOS_ENTIDADES_Entidades_Cuentas_Bancarias"
            oColumn.ColumnType = WinDataGrid.CellTypes.MonthCalendar
            oColumn.DefaultValue = CStr(Now)
            oColumn.Visibility = TablesManagerColumn.iVisibility.Visible
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.8.4. Fecha_Baja
            oColumn = New TablesManagerColumn
            ' Logical-delete marker of the link; deleting only ends the link, while the account
            ' row itself stays.
            oColumn.ColumnName = "Fecha_Final"
            oColumn.Width = 85
            oColumn.TableName = "DATOS_ENTIDADES_Entidades_Cuentas_Bancarias"
            oColumn.ColumnType = WinDataGrid.CellTypes.MonthCalendar
            oColumn.Visibility = TablesManagerColumn.iVisibility.Visible
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)


            '4. Añadimos las tablas.
            m_oTablesManager.AddTable("DATOS_ENTIDADES_Entidades_Cuentas_Bancarias", "DATOS_ENTIDADES_Entidades_Cuentas_Bancarias", 0)

            'AddTableOnlyForFilter
            m_oTablesManager.AddTableOnlyForFilter("DATOS_ENTIDADES_Cuentas_Bancarias", "DATOS_ENTIDADES_Cuentas_Bancarias")
            ' Banks and offices take part only for filtering and display; their rows are not
            ' edited here.
            m_oTablesManager.AddTableOnlyForFilter(NOMBRE_TABLA_BANCOS, NOMBRE_TABLA_BANCOS)
            m_oTablesManager.AddTableOnlyForFilter(NOMBRE_TABLA_OFICINAS, NOMBRE_TABLA_OFICINAS)


            m_oTablesManager.MasterTables = dsMaster

            m_oTablesManager.CanInsert = True
            '3. Actualizamos la tabla de auditoria
            m_oTablesManager.AuditDBValues = New Object() {EstadoDeUsuario.UsuarioConectado}

            '4. Con Borrado lógico.
            m_oTablesManager.HasLogicDelete = True
            ' The null test on the link's Fecha_Final decides which accounts count as logically
            ' deleted.
            m_oTablesManager.LogicDeleteFilter = " Convert(isNull(Fecha_Final,''),System.String) <> '' "
            m_oTablesManager.RestoreRowDelegate = New TablesManager.DeleteRestoreRow(AddressOf RestoreRowsCuenta)
            m_oTablesManager.DeleteRowDelegate = New TablesManager.DeleteRestoreRow(AddressOf DeletedRowsCuenta)

            m_oTablesManager.Width = 740
            m_oTablesManager.Height = 300
            ' Bank-account editing depends on the document-registry permission, like cobros/pagos.
            If Not bPermisoGestionRegistroDocs Then
                m_oTablesManager.Enabled = False
            End If
            m_oTablesManager.ResourceKeyForTitle = "TextCuentasBancarias"
            m_oTablesManager.ApplyStyle(Constantes.oEstilo)

            Return m_oTablesManager.ShowDialog("DBCentral")



        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Logical delete for account links: stamps Fecha_Final with the current time.
    ''' </summary>
    Private Function DeletedRowsCuenta(ByVal dRow As DataRow)
        Try
            'Cambiamos la Fecha_Final.
            dRow.Item("Fecha_Final") = Now
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Clears Fecha_Final so the account link is active again.
    ''' </summary>
    Private Function RestoreRowsCuenta(ByVal dRow As DataRow)
        Try
            'Cambiamos la Fecha_Final.
            dRow.Item("Fecha_Final") = DBNull.Value
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try
    End Function


#End Region

#End Region

#Region "Cargos con titularidad y representación"


#Region "2.2. ABM"

    ''' <summary>
    ''' Replaces oTablesManagerDataCargos with a description of ARQ_Cargos for one colegiado:
    ''' Id_Colegiado with the filter "=" &amp; id (for id 57, "=57"), plus Num_Cargo and
    ''' Descripcion. These two are the ForeignColumnName and ForeignDisplayMember of the cargo combo
    ''' in ABMIncompatibilidades, so renaming one side breaks that combo.
    ''' </summary>
    Private Function Configuracion_DataSetServer_Cargos(ByVal m_sColegiado As String) As Boolean

        Dim Column As Generic.DataManager.TablesManagerColumn
        Try
            Column = New Generic.DataManager.TablesManagerColumn

            'Creamos al tableManager Server
            oTablesManagerDataCargos = New Generic.DataManager.Client.TablesManagerData

            'Añadimos las titularidades del colegiado y las representativas
            oTablesManagerDataCargos.AddTable(TABLA_CARGOS, TABLA_CARGOS, 1)

            Column = New Generic.DataManager.TablesManagerColumn
            With Column
                .ColumnName = "Id_Colegiado"
                .IsPK = True
                .TableName = TABLA_CARGOS
                .IsIdentity = True
                ' This filter keeps the cargo list limited to the colegiado whose
                ' incompatibilities are being edited.
                .Filter = "=" & m_sColegiado
            End With
            oTablesManagerDataCargos.AddColumn(Column)

            Column = New Generic.DataManager.TablesManagerColumn
            With Column
                .ColumnName = "Num_Cargo"
                .IsPK = True
                .TableName = TABLA_CARGOS
                .IsIdentity = True
            End With
            oTablesManagerDataCargos.AddColumn(Column)

            Column = New Generic.DataManager.TablesManagerColumn
            With Column
                .ColumnName = "Descripcion"
                .IsPK = True
                .TableName = TABLA_CARGOS
                .IsIdentity = True
            End With
            oTablesManagerDataCargos.AddColumn(Column)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try

    End Function


#End Region
#End Region

#Region "ABM Telefonos"

#Region "2. Tipos"
    ''' <summary>
    ''' Single lookup: telephone types in the current language, stored as TIPOS_Telefonos for the
    ''' type combo.
    ''' </summary>
    Private Function GetMasterTablesTelefonos() As DataSet
        Dim dsMaster As DataSet

        Try
            'Creamos el dataset
            dsMaster = New DataSet

            'Tipos Telefonos
            oCacheBDCliente.DameTablaEnIdioma(dsMaster, "TIPOS_Telefonos", "Id_Tipo_Telefono", ResourcesPool.ActualLanguage)
            Return dsMaster

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try

    End Function

#Region "ABM Telefono"

    ''' <summary>
    ''' Opens the telephone numbers of an entity and returns ShowDialog's result. The edited table
    ''' links entity, telephone id, dates, type and the notice flag. The number itself is in
    ''' DATOS_ENTIDADES_Telefonos, joined through Id_Telefono and written on the server when new,
    ''' under the Telefonos sequence. Each number entered is checked by CheckTelefono through the
    ''' column's ValidateFunction.
    ''' </summary>
    Public Function ABMTelefonos(ByVal sIdEntidad As String) As Boolean
        Dim dsMaster As DataSet 'Con las tablas maestras de la entidad
        Dim oColumn As TablesManagerColumn 'Columna que uso

        Try

            m_oTablesManager.Reset() 'Para init all
            'Obtenemos la MasterTables.
            dsMaster = GetMasterTablesTelefonos()

            'Establecemos las columnas de las tablas.

            '2.1. Identificador del Telefono.
            oColumn = New TablesManagerColumn
            ' Filter-only join between the numbers table and the link table on Id_Telefono;
            ' OrderBy sorts the rows by telephone id.
            oColumn.ColumnName = "Id_Telefono"
            oColumn.Width = ID_AREA_ESPAÑA
            oColumn.TableName = NOMBRE_TABLA_TELEFONOS
            oColumn.IsPK = True
            oColumn.AddJoinColumn(NOMBRE_TABLA_ENTIDADES_TELEFONOS, "Id_Telefono")
            oColumn.OrderBy = True
            m_oTablesManager.AddColumnOnlyForFilter(oColumn)
            '2.2. Identificador de la entidad
            oColumn = New TablesManagerColumn
            ' Hidden filter-and-default on the entity, so only its links are shown and new links
            ' belong to it.
            oColumn.ColumnName = "Id_Entidad"
            oColumn.TableName = NOMBRE_TABLA_ENTIDADES_TELEFONOS
            oColumn.IsPK = True
            oColumn.Width = 0
            oColumn.SetDefaultValue = True
            oColumn.DefaultValue = sIdEntidad
            oColumn.Filter = " = " & sIdEntidad
            oColumn.Visibility = TablesManagerColumn.iVisibility.Hidden
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)


            '2.3. Telefono.
            oColumn = New TablesManagerColumn
            oColumn.ColumnName = "Telefono"
            oColumn.Width = 150
            oColumn.TableName = NOMBRE_TABLA_TELEFONOS
            ' Delegate to CheckTelefono, which receives the cell value as Object.
            oColumn.ValidateFunction = New TablesManagerColumn.Validate(AddressOf Me.CheckTelefono)
            oColumn.ColumnType = WinDataGrid.CellTypes.TextBox
            oColumn.IsPK = True
            'Al añadir un nuevo campo hay que almacenarlo por esto en el servidor
            oColumn.GetValueInServer = True
            ' Names the numbers table as source, the link table as target, Id_Telefono as the
            ' linking column and Telefonos as the sequence for new numbers.
            oColumn.GetValueInServerTableFrom = NOMBRE_TABLA_TELEFONOS
            oColumn.GetValueInServerTableTo = NOMBRE_TABLA_ENTIDADES_TELEFONOS
            oColumn.GetValueInServerColumnFrom = "Id_Telefono"
            oColumn.GetValueInServerColumnTo = "Id_Telefono"
            oColumn.GetValueInServerColumnValue = "Telefono"
            oColumn.GetValueInServerSecuence = "Telefonos"
            oColumn.Visibility = TablesManagerColumn.iVisibility.Visible
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.4. Fecha Inicial
            oColumn = New TablesManagerColumn
            ' Default start date captured when the dialog is configured.
            oColumn.ColumnName = "Fecha_Inicial"
            oColumn.Width = 85
            oColumn.TableName = NOMBRE_TABLA_ENTIDADES_TELEFONOS
            oColumn.Visibility = TablesManagerColumn.iVisibility.Visible
            oColumn.DefaultValue = CStr(Now)
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.5. Fecha Final
            oColumn = New TablesManagerColumn
            oColumn.ColumnName = "Fecha_Final"
            oColumn.Width = 85
            oColumn.TableName = NOMBRE_TABLA_ENTIDADES_TELEFONOS
            oColumn.Visibility = TablesManagerColumn.iVisibility.Visible

            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.6. Identificador del tipo telefono.
            oColumn = New TablesManagerColumn
            ' Type combo that is also part of the key, so the same number can be linked under
            ' different types.
            oColumn.ColumnName = "Id_Tipo_Telefono"
            oColumn.TableName = NOMBRE_TABLA_ENTIDADES_TELEFONOS
            oColumn.IsPK = True
            oColumn.ForeignKey = True
            oColumn.ForeignColumnName = "TIPOS_Telefonos.Id_Tipo_Telefono"
            oColumn.ForeignTableName = "TIPOS_Telefonos"
            oColumn.Width = 95
            oColumn.ForeignDisplayMember = "Nombre"
            oColumn.Visibility = TablesManagerColumn.iVisibility.Visible
            'Lo Añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.7. Mandar Aviso
            oColumn = New TablesManagerColumn
            ' Checkbox stored on the link, so the flag belongs to this entity's use of the number,
            ' not to the number itself.
            oColumn.ColumnName = "Mandar_Aviso"
            oColumn.Width = 80
            oColumn.TableName = NOMBRE_TABLA_ENTIDADES_TELEFONOS
            oColumn.ColumnType = WinDataGrid.CellTypes.CheckBox
            oColumn.Visibility = TablesManagerColumn.iVisibility.Visible
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '3. Añadimos la tabla de filtro
            'Hay que añadir la tabla de filtro.
            m_oTablesManager.AddTableOnlyForFilter(NOMBRE_TABLA_TELEFONOS, NOMBRE_TABLA_TELEFONOS)
            'Tiene q ir antes de la otra
            m_oTablesManager.AddTable(NOMBRE_TABLA_ENTIDADES_TELEFONOS, NOMBRE_TABLA_ENTIDADES_TELEFONOS, 1)

            '4. Cargamos las caracteristicas generales del diálogo
            m_oTablesManager.Height = 300
            m_oTablesManager.Width = 600

            If Not bPermisoGestionArquitecto Then
                m_oTablesManager.Enabled = False
            End If

            m_oTablesManager.MasterTables = dsMaster
            m_oTablesManager.CanInsert = True
            '5. Con Borrado lógico.
            m_oTablesManager.HasLogicDelete = True
            ' The null test on the link's Fecha_Final decides which telephones count as logically
            ' deleted.
            m_oTablesManager.LogicDeleteFilter = " Convert(isNull(Fecha_Final,''),System.String) <> '' "
            m_oTablesManager.RestoreRowDelegate = New TablesManager.DeleteRestoreRow(AddressOf RestoreRowsTelefono)
            m_oTablesManager.DeleteRowDelegate = New TablesManager.DeleteRestoreRow(AddressOf DeletedRowsTelefono)
            '6. Actualizamos la tabla de auditoria
            m_oTablesManager.AuditDBValues = New Object() {EstadoDeUsuario.UsuarioConectado}
            '7. Cargamos el estilo
            m_oTablesManager.ResourceKeyForTitle = "TextTelefonos"
            m_oTablesManager.ApplyStyle(Constantes.oEstilo)

            '8. Mostramos el formulario y retornamos el resultado final.
            Return m_oTablesManager.ShowDialog("DBCentral")

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try
    End Function
    'Añadimos la validacion para que solo permita numeros
    Private Function CheckTelefono(ByVal o As Object) As Boolean
        ' Delegates to RegExpValidation with the Telephone pattern and returns its result
        ' unchanged. There is no Try here, so a failure inside the validator propagates to the
        ' caller.
        Dim oVal As New RegExpValidation
        Dim bTel As Boolean
        bTel = oVal.Validate(o, RegExpValidation.TypeValidation.Telephone)
        Return bTel

    End Function
    ''' <summary>
    ''' Logical delete for telephone links: stamps Fecha_Final with the current time, leaving the
    ''' number row in place.
    ''' </summary>
    Private Function DeletedRowsTelefono(ByVal dRow As DataRow)
        Try
            'Cambiamos la Fecha_Final.
            dRow.Item("Fecha_Final") = Now
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try
    End Function


    ''' <summary>
    ''' Clears Fecha_Final so the telephone link is active again.
    ''' </summary>
    Private Function RestoreRowsTelefono(ByVal dRow As DataRow)
        Try
            'Cambiamos la Fecha_Final.
            dRow.Item("Fecha_Final") = DBNull.Value
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try
    End Function

#End Region

#End Region


#End Region

#Region "ABM Emails"

#Region "2. Tipos"

    ''' <summary>
    ''' Single lookup: mail types in the current language, stored as TIPOS_Mail for the type combo.
    ''' </summary>
    Private Function GetMasterTablesMails() As DataSet
        Dim dsMaster As DataSet

        Try
            'Creamos el dataset
            dsMaster = New DataSet

            'Tipos Mail
            oCacheBDCliente.DameTablaEnIdioma(dsMaster, "TIPOS_Mail", "Id_Tipo_Mail", ResourcesPool.ActualLanguage)

            Return dsMaster

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Opens the mail addresses of an entity and returns ShowDialog's result. It mirrors
    ''' ABMTelefonos: the edited table is the link table, the address text sits in
    ''' DATOS_ENTIDADES_Mail joined on Id_Mail and is written on the server under the Mails
    ''' sequence, and each address is checked by CheckMail.
    ''' </summary>
    Public Function ABMMails(ByVal sIdEntidad As String) As Boolean
        Dim dsMaster As DataSet 'Con las tablas maestras de la entidad
        Dim oColumn As TablesManagerColumn 'Columna que uso

        Try

            'Establecemos las columnas de las tablas.
            m_oTablesManager.Reset()

            '1. Obtenemos la MasterTable.
            dsMaster = GetMasterTablesMails()


            '2. Id_Mail
            oColumn = New TablesManagerColumn
            ' Filter-only join between the mail table and the link table on Id_Mail; OrderBy sorts
            ' by mail id.
            oColumn.ColumnName = "Id_Mail"
            oColumn.TableName = NOMBRE_TABLA_MAILS
            oColumn.IsPK = True
            oColumn.AddJoinColumn(NOMBRE_TABLA_ENTIDADES_MAILS, "Id_Mail")
            oColumn.OrderBy = True
            m_oTablesManager.AddColumnOnlyForFilter(oColumn)
            '2.1. Identificador de la entidad
            oColumn = New TablesManagerColumn
            ' Hidden filter-and-default on the entity.
            oColumn.ColumnName = "Id_Entidad"
            oColumn.TableName = NOMBRE_TABLA_ENTIDADES_MAILS
            oColumn.IsPK = True
            oColumn.SetDefaultValue = True
            oColumn.DefaultValue = sIdEntidad
            oColumn.Filter = " = " & sIdEntidad
            oColumn.Visibility = TablesManagerColumn.iVisibility.Hidden
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.2. Mail.
            oColumn = New TablesManagerColumn
            oColumn.ColumnName = "Mail"
            oColumn.Width = 170
            oColumn.TableName = NOMBRE_TABLA_MAILS
            ' Delegate to CheckMail, which receives the cell value as Object.
            oColumn.ValidateFunction = New TablesManagerColumn.Validate(AddressOf Me.CheckMail)
            oColumn.ColumnType = WinDataGrid.CellTypes.TextBox
            oColumn.IsPK = True
            'Al añadir un nuevo campo hay que almacenarlo por esto en el servidor
            oColumn.GetValueInServer = True
            ' Names the mail table as source, the link table as target, Id_Mail as the linking
            ' column and Mails as the sequence for new addresses.
            oColumn.GetValueInServerTableFrom = NOMBRE_TABLA_MAILS
            oColumn.GetValueInServerTableTo = NOMBRE_TABLA_ENTIDADES_MAILS
            oColumn.GetValueInServerColumnFrom = "Id_Mail"
            oColumn.GetValueInServerColumnTo = "Id_Mail"
            oColumn.GetValueInServerColumnValue = "Mail"
            oColumn.GetValueInServerSecuence = "Mails"
            oColumn.Visibility = TablesManagerColumn.iVisibility.Visible
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.4.1. Fecha Inicial
            oColumn = New TablesManagerColumn
            ' Default start date captured when the dialog is configured.
            oColumn.ColumnName = "Fecha_Inicial"
            oColumn.Width = 85
            oColumn.TableName = NOMBRE_TABLA_ENTIDADES_MAILS

            oColumn.ColumnType = WinDataGrid.CellTypes.MonthCalendar
            oColumn.DefaultValue = CStr(Now)
            oColumn.Visibility = TablesManagerColumn.iVisibility.Visible
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.4.2. Fecha Final
            oColumn = New TablesManagerColumn
            oColumn.ColumnName = "Fecha_Final"
            oColumn.Width = 85
            oColumn.TableName = NOMBRE_TABLA_ENTIDADES_MAILS

            oColumn.ColumnType = WinDataGrid.CellTypes.MonthCalendar
            oColumn.Visibility = TablesManagerColumn.iVisibility.Visible
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.5. Identificador del tipo mail.
            oColumn = New TablesManagerColumn
            ' Type combo that is also part of the key, so one address can be linked under several
            ' types.
            oColumn.ColumnName = "Id_Tipo_Mail"
            oColumn.Width = 90
            oColumn.TableName = NOMBRE_TABLA_ENTIDADES_MAILS
            oColumn.IsPK = True
            oColumn.ForeignKey = True
            oColumn.ForeignColumnName = "TIPOS_Mail.Id_Tipo_Mail"
            oColumn.ForeignTableName = "TIPOS_Mail"
            oColumn.ForeignDisplayMember = "Nombre"
            oColumn.Visibility = TablesManagerColumn.iVisibility.Visible
            'Lo Añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.6. Mandar Aviso
            oColumn = New TablesManagerColumn
            oColumn.ColumnName = "Mandar_Aviso"
            oColumn.Width = 80
            oColumn.TableName = NOMBRE_TABLA_ENTIDADES_MAILS
            oColumn.ColumnType = WinDataGrid.CellTypes.CheckBox
            oColumn.Visibility = TablesManagerColumn.iVisibility.Visible
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '3. Añadimos la tabla de filtro
            'Hay que añadir la tabla de filtro.
            m_oTablesManager.AddTableOnlyForFilter(NOMBRE_TABLA_MAILS, NOMBRE_TABLA_MAILS)
            'Tiene q ir antes de la otra
            m_oTablesManager.AddTable(NOMBRE_TABLA_ENTIDADES_MAILS, NOMBRE_TABLA_ENTIDADES_MAILS, 1)

            '4. Cargamos las caracteristicas generales del diálogo
            m_oTablesManager.Height = 300
            m_oTablesManager.Width = 600

            If Not bPermisoGestionArquitecto Then
                m_oTablesManager.Enabled = False
            End If

            m_oTablesManager.MasterTables = dsMaster
            m_oTablesManager.CanInsert = True
            '5. Con Borrado lógico.
            m_oTablesManager.HasLogicDelete = True
            ' The null test on the link's Fecha_Final decides which addresses count as logically
            ' deleted.
            m_oTablesManager.LogicDeleteFilter = " Convert(isNull(Fecha_Final,''),System.String) <> '' "
            m_oTablesManager.RestoreRowDelegate = New TablesManager.DeleteRestoreRow(AddressOf RestoreRowsMail)
            m_oTablesManager.DeleteRowDelegate = New TablesManager.DeleteRestoreRow(AddressOf DeletedRowsMail)
            '6. Actualizamos la tabla de auditoria
            m_oTablesManager.AuditDBValues = New Object() {EstadoDeUsuario.UsuarioConectado}
            '7. Cargamos el estilo
            m_oTablesManager.ResourceKeyForTitle = "TextMails"
            m_oTablesManager.ApplyStyle(Constantes.oEstilo)

            Return m_oTablesManager.ShowDialog("DBCentral")

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Returns the RegExpValidation result for the Mail pattern; it is attached to the Mail column
    ''' through ValidateFunction and has no Try of its own.
    ''' </summary>
    Private Function CheckMail(ByVal o As Object) As Boolean
        Dim oVal As New RegExpValidation
        Dim bMail As Boolean
        bMail = oVal.Validate(o, RegExpValidation.TypeValidation.Mail)
        Return bMail

    End Function
    ''' <summary>
    ''' Logical delete for mail links: stamps Fecha_Final with the current time.
    ''' </summary>
    Private Function DeletedRowsMail(ByVal dRow As DataRow)
        Try
            'Cambiamos la Fecha_Final.
            dRow.Item("Fecha_Final") = Now
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try
    End Function


    ''' <summary>
    ''' Clears Fecha_Final so the mail link is active again.
    ''' </summary>
    Private Function RestoreRowsMail(ByVal dRow As DataRow)
        Try
            'Cambiamos la Fecha_Final.
            dRow.Item("Fecha_Final") = DBNull.Value
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try
    End Function

#End Region

#End Region

#Region "ABM Domicilios Entidades"

#Region "2. Tipos"
    ''' <summary>
    ''' Loads the address lookups: address types filtered by the grouping passed in, and five levels
    ''' of geographic areas, localities to countries, built by
    ''' Consultas.sQuerySelectAreasGeograficas. The table names match the foreign tables of
    ''' ABMDomicilios.
    ''' </summary>
    Private Function GetMasterTablesDomicilios(ByVal iIdEntidadAgrupadora As SolteVan.ComponentesDeServidor.Constantes.AgrupadoresTipos) As DataSet

        Try
            'Obtenemos los dataSet con las MasterTables.

            '2.1. Construimos el dataSet con las MasterTable.
            Dim iIdioma As Languages
            Dim dsMaster As DataSet

            iIdioma = ResourcesPool.ActualLanguage
            dsMaster = New DataSet
            'Tipos Domicilio
            oCacheBDCliente.DameTablaAgrupadaEnIdioma(dsMaster, "TIPOS_Domicilios", "ID_TIPO_DOMICILIO", ResourcesPool.ActualLanguage, iIdEntidadAgrupadora)
            ' Poblaciones
            oCacheBDCliente.DameTablaSelect(dsMaster, "Localidades", Consultas.sQuerySelectAreasGeograficas(iIdioma, SolteVan.EvlaRex.Constantes.TipoAreaGeografica.Localidad))
            ' Municipios
            oCacheBDCliente.DameTablaSelect(dsMaster, "TIPOS_Municipios", Consultas.sQuerySelectAreasGeograficas(iIdioma, SolteVan.EvlaRex.Constantes.TipoAreaGeografica.Municipio))
            ' Provincias
            oCacheBDCliente.DameTablaSelect(dsMaster, "TIPOS_Provincias", Consultas.sQuerySelectAreasGeograficas(iIdioma, SolteVan.EvlaRex.Constantes.TipoAreaGeografica.Provincia))
            ' Regiones
            oCacheBDCliente.DameTablaSelect(dsMaster, "Regiones", Consultas.sQuerySelectAreasGeograficas(iIdioma, SolteVan.EvlaRex.Constantes.TipoAreaGeografica.Region))
            ' Paises
            oCacheBDCliente.DameTablaSelect(dsMaster, "Paises", Consultas.sQuerySelectAreasGeograficas(iIdioma, SolteVan.EvlaRex.Constantes.TipoAreaGeografica.Pais))

            Return dsMaster
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try
    End Function
    ''' <summary>
    ''' Opens the addresses of an entity and returns ShowDialog's result. The edited table links the
    ''' entity to an address with dates and type; street, number, floor, postcode, municipality and
    ''' locality sit in DATOS_Domicilios and are written on the server through Calle's settings.
    ''' Province, region and country come from three aliases of Tipos_Areas_Geograficas, each joined
    ''' one level below its name, and the combos cascade from country down to municipality.
    ''' </summary>
    Public Function ABMDomicilios(ByVal sIdEntidad As String, ByVal iIdEntidadAgrupadora As SolteVan.ComponentesDeServidor.Constantes.AgrupadoresTipos) As Boolean
        Dim dsMaster As DataSet 'Con las tablas maestras de la entidad
        Dim oColumn As TablesManagerColumn 'Columna que uso

        Try

            m_oTablesManager.Reset()
            'Obtenemos la MasterTables.
            dsMaster = GetMasterTablesDomicilios(iIdEntidadAgrupadora)


            '1. Identificador del domicilio.
            oColumn = New TablesManagerColumn
            ' Filter-only join between the addresses table and the link table on Id_Domicilio.
            oColumn.ColumnName = "Id_Domicilio"
            oColumn.TableName = NOMBRE_TABLA_DOMICILIOS
            oColumn.IsPK = True
            oColumn.AddJoinColumn(NOMBRE_TABLA_OBJETOS_DOMICILIOS, "Id_Domicilio")
            m_oTablesManager.AddColumnOnlyForFilter(oColumn)

            '2. Identificador de la entidad
            oColumn = New TablesManagerColumn
            ' Hidden filter-and-default on the entity, here called Id_Objeto_Con_Domicilio.
            oColumn.ColumnName = "Id_Objeto_Con_Domicilio"
            oColumn.TableName = NOMBRE_TABLA_OBJETOS_DOMICILIOS
            oColumn.IsPK = True
            oColumn.SetDefaultValue = True
            oColumn.DefaultValue = sIdEntidad
            oColumn.Filter = " = " & sIdEntidad
            oColumn.Visibility = TablesManagerColumn.iVisibility.Hidden
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)
            '2.5. Calle

            oColumn = New TablesManagerColumn
            oColumn.ColumnName = "Calle"
            oColumn.Width = 230
            oColumn.TableName = NOMBRE_TABLA_DOMICILIOS
            oColumn.IsPK = True
            oColumn.OrderBy = True
            ' Names the address table as source, the link table as target, Id_Domicilio as the
            ' linking column and Domicilios as the sequence for new addresses.
            oColumn.GetValueInServer = True
            oColumn.GetValueInServerTableFrom = NOMBRE_TABLA_DOMICILIOS
            oColumn.GetValueInServerTableTo = NOMBRE_TABLA_OBJETOS_DOMICILIOS
            oColumn.GetValueInServerColumnFrom = "Id_Domicilio"
            oColumn.GetValueInServerColumnTo = "Id_Domicilio"
            oColumn.GetValueInServerColumnValue = "Calle"
            oColumn.GetValueInServerSecuence = "Domicilios"
            oColumn.Visibility = TablesManagerColumn.iVisibility.Visible
            ' These names, together with Calle, are registered as the key columns used by the
            ' server-side write of the address row.
            oColumn.AddGetValueInServerColumnPKName("Numero")
            oColumn.AddGetValueInServerColumnPKName("Piso")
            oColumn.AddGetValueInServerColumnPKName("Codigo_Postal")
            oColumn.AddGetValueInServerColumnPKName("Id_Municipio")
            oColumn.AddGetValueInServerColumnPKName("Id_Localidad")
            m_oTablesManager.AddColumn(oColumn)

            '2.6. Número
            oColumn = New TablesManagerColumn
            oColumn.ColumnName = "Numero"
            oColumn.TableName = NOMBRE_TABLA_DOMICILIOS
            ' The default is a single space rather than an empty string, both here and for Piso,
            ' so these key columns start with a value.
            oColumn.DefaultValue = " "
            oColumn.IsPK = True
            oColumn.Width = 40
            oColumn.IsNotManage = True
            oColumn.Visibility = TablesManagerColumn.iVisibility.Visible
            m_oTablesManager.AddColumn(oColumn)
            '2.7 Piso
            oColumn = New TablesManagerColumn
            oColumn.ColumnName = "Piso"
            oColumn.Width = 55
            oColumn.TableName = NOMBRE_TABLA_DOMICILIOS
            oColumn.DefaultValue = " "
            oColumn.IsPK = True
            oColumn.IsNotManage = True
            oColumn.Visibility = TablesManagerColumn.iVisibility.Visible
            m_oTablesManager.AddColumn(oColumn)

            '2.8 Provincia
            oColumn = New TablesManagerColumn
            ' The Provincias alias is joined to the municipality's own area row (see Id_Municipio
            ' below), so its Id_Padre_Area is the province; this column shows it by name. Counting
            ' AddColumn calls from one, index 13 is the region column that narrows this list. The
            ' join to Regiones on Id_Area moves one level up.
            oColumn.ColumnName = "Id_Padre_Area"
            oColumn.Width = 95
            oColumn.ColumnAlias = "Id_Provincia"
            oColumn.TableName = "Provincias"
            oColumn.IsNotManage = True
            'Con esto le indico que hay q refrescar
            oColumn.ComboReload = True
            oColumn.ComboReloadFilterColumnName = "ID_Padre_Area"
            'El 13 es la region
            oColumn.ComboReloadFilterColumnValueIndex = 13
            oColumn.ColumnType = WinDataGrid.CellTypes.COMBOBOX
            oColumn.ForeignKey = True
            oColumn.ForeignColumnName = "Id_Area"
            oColumn.ForeignTableName = "TIPOS_Provincias"
            oColumn.ForeignDisplayMember = "Nombre"
            oColumn.Visibility = TablesManagerColumn.iVisibility.Visible
            'Lo añadimos
            oColumn.AddJoinColumn("Regiones", "Id_Area")
            m_oTablesManager.AddColumn(oColumn)


            '2.9. ID_Municipio
            oColumn = New TablesManagerColumn
            ' Counting AddColumn calls from one, index 5 is the province column above, so
            ' municipalities are narrowed to that province. The join to Provincias on Id_Area
            ' makes the Provincias alias the municipality's own area row.
            oColumn.ColumnName = "Id_Municipio"
            oColumn.Width = 95
            oColumn.TableName = NOMBRE_TABLA_DOMICILIOS
            oColumn.IsPK = True
            oColumn.IsNotManage = True
            'Con esto le indico que hay q refrescar
            oColumn.ComboReload = True
            oColumn.ComboReloadFilterColumnName = "ID_Padre_Area"
            'La columna del array
            oColumn.ComboReloadFilterColumnValueIndex = 5
            oColumn.ColumnType = WinDataGrid.CellTypes.COMBOBOX
            oColumn.ForeignKey = True
            oColumn.ForeignColumnName = "Id_Area"
            oColumn.ForeignTableName = "TIPOS_Municipios"
            oColumn.ForeignDisplayMember = "Nombre"
            oColumn.AddJoinColumn("Provincias", "Id_Area")
            oColumn.Visibility = TablesManagerColumn.iVisibility.Visible
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)


            '5.8.10. Código_Postal

            oColumn = New TablesManagerColumn
            ' Stored on the address row, not part of its key here, yet named among the server-side
            ' key columns of Calle.
            oColumn.ColumnName = "Codigo_Postal"
            oColumn.Width = 65
            oColumn.TableName = NOMBRE_TABLA_DOMICILIOS
            oColumn.IsPK = False
            oColumn.IsNotManage = True
            oColumn.Visibility = TablesManagerColumn.iVisibility.Visible
            m_oTablesManager.AddColumn(oColumn)

            '5.8.8. ID_Localidad
            oColumn = New TablesManagerColumn
            oColumn.ColumnName = "Id_Localidad"
            oColumn.TableName = NOMBRE_TABLA_DOMICILIOS
            oColumn.IsPK = True
            oColumn.Width = 95

            oColumn.IsNotManage = True
            'Añadimos la clave ajena que la asocia a la tabla de Localidades
            oColumn.ForeignKey = True
            ' Hidden, so new addresses keep this fixed default for the locality key column.
            oColumn.DefaultValue = CStr(50000)
            oColumn.ForeignColumnName = "Id_Area"
            oColumn.ForeignTableName = "Localidades"
            oColumn.ForeignDisplayMember = "Nombre"
            oColumn.Visibility = TablesManagerColumn.iVisibility.Hidden
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.8.3. Fecha_Alta
            oColumn = New TablesManagerColumn
            ' Start date of the link between entity and address, defaulting to the time the dialog
            ' was configured.
            oColumn.ColumnName = "Fecha_Inicial"
            oColumn.Width = 85
            oColumn.TableName = NOMBRE_TABLA_OBJETOS_DOMICILIOS
            oColumn.ColumnType = WinDataGrid.CellTypes.MonthCalendar
            oColumn.DefaultValue = CStr(Now)
            oColumn.Visibility = TablesManagerColumn.iVisibility.Visible

            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.8.4. Fecha_Baja
            oColumn = New TablesManagerColumn
            ' Logical-delete marker of the link; deleting ends the link while the address row
            ' stays.
            oColumn.ColumnName = "Fecha_Final"
            oColumn.Width = 85
            oColumn.TableName = NOMBRE_TABLA_OBJETOS_DOMICILIOS
            oColumn.ColumnType = WinDataGrid.CellTypes.MonthCalendar
            oColumn.Visibility = TablesManagerColumn.iVisibility.Visible
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            'Tipo de domicilio
            oColumn = New TablesManagerColumn
            ' Part of the link's key, so the same address can be held under different types. Only
            ' the Colegiado grouping gets a default type; other groupings start empty.
            oColumn.ColumnName = "Id_Tipo_Domicilio"
            oColumn.ColumnAlias = "Id_Tipo_Domicilio"
            oColumn.TableName = NOMBRE_TABLA_OBJETOS_DOMICILIOS
            oColumn.Width = 60
            oColumn.ForeignKey = True
            oColumn.IsPK = True
            oColumn.ForeignColumnName = "TIPOS_Domicilios.Id_Tipo_Domicilio"
            oColumn.ForeignTableName = "TIPOS_Domicilios"
            oColumn.ForeignDisplayMember = "Nombre"
            If iIdEntidadAgrupadora = SolteVan.ComponentesDeServidor.Constantes.AgrupadoresTipos.Colegiado Then
                oColumn.DefaultValue = CStr(3) ' La dirección profesional
            End If
            oColumn.Visibility = TablesManagerColumn.iVisibility.Visible
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.8.11.2. ID_Pais
            oColumn = New TablesManagerColumn
            ' The Paises alias is joined to the region's area row (see the region column), so its
            ' Id_Padre_Area is the country. New rows start at ID_AREA_ESPAÑA.
            oColumn.Width = 85
            oColumn.ColumnName = "Id_Padre_Area"
            oColumn.ColumnAlias = "Id_Pais"
            oColumn.TableName = "Paises"
            oColumn.IsNotManage = True
            oColumn.ForeignKey = True
            oColumn.ForeignColumnName = "Id_Area"
            oColumn.ForeignTableName = "Paises"
            oColumn.ForeignDisplayMember = "Nombre"
            oColumn.DefaultValue = CStr(ID_AREA_ESPAÑA)
            oColumn.Visibility = TablesManagerColumn.iVisibility.Visible
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)


            '2.5. ID_Region
            oColumn = New TablesManagerColumn
            ' The Regiones alias is joined to the province's area row, so Id_Padre_Area here is
            ' the region. Index 12 in the one-based AddColumn count is the country column; the
            ' join to Paises on Id_Area links the next level up. New rows start at
            ' ID_AREA_GALICIA.
            oColumn.ColumnName = "Id_Padre_Area"
            oColumn.ColumnAlias = "Id_Region"
            oColumn.Width = 85
            oColumn.TableName = "Regiones"
            oColumn.IsNotManage = True
            'Con esto le indico que hay q refrescar
            oColumn.ComboReload = True
            oColumn.ComboReloadFilterColumnName = "ID_Padre_Area"
            'La columna del array
            oColumn.ComboReloadFilterColumnValueIndex = 12
            oColumn.ColumnType = WinDataGrid.CellTypes.COMBOBOX
            oColumn.ForeignKey = True
            oColumn.ForeignColumnName = "Id_Area"
            oColumn.ForeignTableName = "Regiones"
            oColumn.ForeignDisplayMember = "Nombre"
            oColumn.DefaultValue = CStr(ID_AREA_GALICIA)
            oColumn.Visibility = TablesManagerColumn.iVisibility.Visible

            oColumn.AddJoinColumn("Paises", "Id_Area")
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '3. Añadimos la tabla de filtro
            'Hay que añadir la tabla de filtro.
            m_oTablesManager.AddTableOnlyForFilter(NOMBRE_TABLA_DOMICILIOS, NOMBRE_TABLA_DOMICILIOS)


            ' Three aliases over one physical table; the join columns above give each alias its
            ' own row of the area hierarchy.
            m_oTablesManager.AddTableOnlyForFilter("Tipos_Areas_Geograficas", "Paises")
            m_oTablesManager.AddTableOnlyForFilter("Tipos_Areas_Geograficas", "Provincias")
            m_oTablesManager.AddTableOnlyForFilter("Tipos_Areas_Geograficas", "Regiones")

            'Tiene q ir antes de la otra
            m_oTablesManager.AddTable(NOMBRE_TABLA_OBJETOS_DOMICILIOS, NOMBRE_TABLA_OBJETOS_DOMICILIOS, 1)

            '4. Cargamos las caracteristicas generales del diálogo
            m_oTablesManager.Height = 300
            m_oTablesManager.Width = 850

            If Not bPermisoGestionArquitecto Then
                m_oTablesManager.Enabled = False
            End If

            m_oTablesManager.MasterTables = dsMaster
            m_oTablesManager.CanInsert = True
            '5. Con Borrado lógico.
            m_oTablesManager.HasLogicDelete = True
            ' The null test on the link's Fecha_Final decides which addresses count as logically
            ' deleted.
            m_oTablesManager.LogicDeleteFilter = " Convert(isNull(Fecha_Final,''),System.String) <> '' "
            m_oTablesManager.RestoreRowDelegate = New TablesManager.DeleteRestoreRow(AddressOf RestoreRowsDomicilio)
            m_oTablesManager.DeleteRowDelegate = New TablesManager.DeleteRestoreRow(AddressOf DeletedRowsDomicilio)
            '6. Actualizamos la tabla de auditoria
            m_oTablesManager.AuditDBValues = New Object() {EstadoDeUsuario.UsuarioConectado}
            '7. Cargamos el estilo
            m_oTablesManager.ResourceKeyForTitle = "TextDomicilios"
            m_oTablesManager.ApplyStyle(Constantes.oEstilo)

            Return m_oTablesManager.ShowDialog("DBCentral")

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try
    End Function
    ''' <summary>
    ''' Logical delete for address links: stamps Fecha_Final with the current time.
    ''' </summary>
    Private Function DeletedRowsDomicilio(ByVal dRow As DataRow)
        Try
            'Cambiamos la Fecha_Final.
            dRow.Item("Fecha_Final") = Now
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try
    End Function


    ''' <summary>
    ''' Clears Fecha_Final so the address link is active again.
    ''' </summary>
    Private Function RestoreRowsDomicilio(ByVal dRow As DataRow)
        Try

            'Cambiamos la Fecha_Final.
            dRow.Item("Fecha_Final") = DBNull.Value
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try
    End Function

#End Region

#End Region


#Region "ABM Avisos"

#Region "2. Tipos"
    ''' <summary>
    ''' Notice types from the language cache, and the full delegation list under the name the
    ''' ID_Delegacion column references; unlike cobros/pagos, there is no restriction by delegation.
    ''' </summary>
    Private Function GetMasterTablesAvisos() As DataSet
        Dim dsMaster As DataSet, sSQLAux As String

        Try
            'Creamos el dataset
            dsMaster = New DataSet

            'Tipos Avisos
            oCacheBDCliente.DameTablaEnIdioma(dsMaster, "TIPOS_ARQ_Avisos", "Id_Tipo_Aviso", ResourcesPool.ActualLanguage)
            sSQLAux = "Select d.ID_Entidad_Delegacion as ID_Entidad_Delegacion,o.Nombre as Nombre from " & _
                        "DATOS_ENTIDADES_Colegios_Delegaciones d, Datos_Entidades_Organismos o  " & _
                        "WHERE d.ID_Entidad_Delegacion = o.Id_Entidad"
            oCacheBDCliente.DameTablaSelect(dsMaster, "DATOS_ENTIDADES_Colegios_Delegaciones", sSQLAux)
            Return dsMaster

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Opens the notices of one colegiado and returns ShowDialog's result: description, type,
    ''' delegation and Fecha_Alta/Fecha_Baja. Unlike the other dialogs, its logical-delete filter
    ''' depends on today's date as well as on the end date, so notices that have not started yet are
    ''' also treated as deleted.
    ''' </summary>
    Public Function ABMAvisos(ByVal sIdColegiado As String) As Boolean
        Dim dsMaster As DataSet 'Con las tablas maestras de la entidad
        Dim oColumn As TablesManagerColumn 'Columna que uso

        Try
            'Cargamos las master tables
            dsMaster = GetMasterTablesAvisos()

            '2. Establecemos las columnas de las tablas.
            m_oTablesManager.Reset()

            '2.1. Id Colegiado.
            oColumn = New TablesManagerColumn
            ' Hidden key that restricts the grid to this colegiado and fills the id into each new
            ' notice.
            oColumn.ColumnName = "Id_Colegiado"
            oColumn.TableName = "Arq_Avisos"
            oColumn.IsPK = True
            oColumn.Filter = " = " & sIdColegiado & " "
            'Valor por defecto
            oColumn.SetDefaultValue = True
            oColumn.DefaultValue = sIdColegiado
            'La visiblidad es para que no se muestre en pantalla
            oColumn.Visibility = TablesManagerColumn.iVisibility.Hidden
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.2. Num_Aviso (clave)
            oColumn = New TablesManagerColumn
            ' Hidden, read-only, sequence-numbered key, also used to order the notices.
            oColumn.ColumnName = "Num_Aviso"
            oColumn.ColumnAlias = "Numero"
            oColumn.TableName = "Arq_Avisos"
            oColumn.IsPK = True
            oColumn.Visibility = TablesManagerColumn.iVisibility.Hidden
            oColumn.OrderBy = True
            oColumn.IsIdentity = True
            oColumn.SequenceName = "Arq_Avisos"
            oColumn.ReadOnly = True
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.3. Descripcion 
            oColumn = New TablesManagerColumn
            oColumn.ColumnName = "Descripcion"
            oColumn.TableName = "Arq_Avisos"
            oColumn.ColumnType = WinDataGrid.CellTypes.TextBox
            oColumn.Width = 120
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)
            '2.4. ID_Tipo_Aviso
            oColumn = New TablesManagerColumn
            oColumn.ColumnName = "ID_Tipo_Aviso"
            oColumn.TableName = "Arq_Avisos"
            oColumn.ForeignTableName = "TIPOS_ARQ_Avisos"
            oColumn.Width = 95
            oColumn.ForeignKey = True
            oColumn.ForeignDisplayMember = "Nombre"
            oColumn.ForeignColumnName = "TIPOS_ARQ_Avisos.Id_Tipo_Aviso"
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.8.3. Fecha_Alta
            oColumn = New TablesManagerColumn
            ' Default start captured when the dialog is configured, and compared with today's date
            ' by the filter below.
            oColumn.ColumnName = "Fecha_Alta"
            oColumn.TableName = "Arq_Avisos"
            oColumn.Width = 85
            oColumn.DefaultValue = CStr(Now)
            oColumn.ColumnType = WinDataGrid.CellTypes.MonthCalendar
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.8.4. Fecha_Baja
            oColumn = New TablesManagerColumn
            oColumn.ColumnName = "Fecha_Baja"
            oColumn.Width = 85
            oColumn.TableName = "Arq_Avisos"

            oColumn.ColumnType = WinDataGrid.CellTypes.MonthCalendar
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '2.6. ID_Delegacion
            oColumn = New TablesManagerColumn
            ' Delegation combo over the unrestricted delegation list.
            oColumn.ColumnName = "ID_Delegacion"
            oColumn.Width = 120
            oColumn.TableName = "Arq_Avisos"
            oColumn.ForeignTableName = "DATOS_ENTIDADES_Colegios_Delegaciones"
            oColumn.ForeignKey = True
            oColumn.ForeignDisplayMember = "Nombre"
            oColumn.ForeignColumnName = "ID_Entidad_Delegacion"
            'Lo añadimos
            m_oTablesManager.AddColumn(oColumn)

            '3. Añadimos la tabla
            m_oTablesManager.AddTable("Arq_Avisos", "Arq_Avisos", 1)

            '4. Cargamos las caracteristicas generales del diálogo
            m_oTablesManager.Height = 300
            m_oTablesManager.Width = 420

            If Not bPermisoGestionArquitecto Then
                m_oTablesManager.Enabled = False
            End If

            '5. Con Borrado lógico.
            m_oTablesManager.HasLogicDelete = True
            'Se consideran borrados los avisos ya dados de baja o que aún no han empezado
            m_oTablesManager.LogicDeleteFilter = "  ( Convert(isNull(Fecha_baja,''),System.String) <> '' and fecha_baja < '" & Now.ToShortDateString() & "') or (fecha_alta>'" & Now.ToShortDateString() & "') "

            ' Worked example for the filter above, with today as 10 May: a notice with Fecha_Alta
            ' 1 May and no Fecha_Baja is active; one with Fecha_Baja 9 May matches the first
            ' branch and counts as deleted; one with Fecha_Alta 12 May matches the second branch
            ' until that day. The date text comes from ToShortDateString, so it follows the
            ' current culture's short date format.
            m_oTablesManager.RestoreRowDelegate = New TablesManager.DeleteRestoreRow(AddressOf RestoreRowsAvisos)
            m_oTablesManager.DeleteRowDelegate = New TablesManager.DeleteRestoreRow(AddressOf DeletedRowsAvisos)

            '6. Añadimos las MasterTables
            m_oTablesManager.MasterTables = dsMaster
            ' Insertion is allowed explicitly for notices.
            m_oTablesManager.CanInsert = True
            '7. Actualizamos la tabla de auditoria
            m_oTablesManager.AuditDBValues = New Object() {EstadoDeUsuario.UsuarioConectado}


            '8. Cargamos el estilo
            m_oTablesManager.ResourceKeyForTitle = "TextObservaciones"
            m_oTablesManager.ApplyStyle(Constantes.oEstilo)

            Return m_oTablesManager.ShowDialog("DBCentral")

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try

    End Function
    ''' <summary>
    ''' Logical delete for notices: stamps Fecha_Baja with the current time, feeding the first
    ''' branch of the date filter.
    ''' </summary>
    Private Function DeletedRowsAvisos(ByVal dRow As DataRow)
        Try
            'Cambiamos la Fecha_Baja.
            dRow.Item("Fecha_Baja") = Now
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try
    End Function


    ''' <summary>
    ''' Clears Fecha_Baja only, so a notice whose Fecha_Alta is still in the future keeps matching
    ''' the second branch of the filter and stays among the deleted rows.
    ''' </summary>
    Private Function RestoreRowsAvisos(ByVal dRow As DataRow)
        Try
            'Cambiamos la Fecha_Baja.
            dRow.Item("Fecha_Baja") = DBNull.Value
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Añadimos al log local
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Lanzamos excepcion
            Throw New LogSavedException()
        End Try
    End Function

#End Region

#End Region

End Class
