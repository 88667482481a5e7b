' Builds the editing grids for an entity's telephones, e-mail addresses and postal addresses, and
' a grid form for certificates, all by reconfiguring the single TablesManager handed to the
' constructor. Each public ABM method resets that manager, loads lookup tables into a DataSet
' through a CacheBDCliente, declares filter-only and editable columns and tables, and sets size,
' insert permission, audit values and title. It then either shows the grid modally against
' DBCentral or returns the built form. The telephone, e-mail and address grids share one
' logic-delete scheme: deleting stamps Fecha_Final, restoring clears it, and a filter expression
' recognises stamped rows. Unexpected exceptions are logged remotely and rethrown as
' LogSavedException, while one already of that type passes through untouched, so each error is
' logged once.
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client
Imports Gui.Forms
Imports Generic.DataManager
Imports SolteVan.ComponentesDeServidor
Imports Generic.ServiceComponents
Imports Generic.DataManager.Client
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Generic.Security
Imports Generic.Databases

Public Class ConfiguracionABMs

    ''' <summary>
    ''' Shared by every ABM method, so each configuration overwrites the previous one; the methods
    ''' call Reset before adding anything to it.
    ''' </summary>
    Private m_oTablesManager As TablesManager
    ''' <summary>
    ''' Created once in the constructor and used by every GetMasterTables method to fill the lookup
    ''' DataSet handed to the grid as MasterTables.
    ''' </summary>
    Private oCacheBDCliente As CacheBDCliente

    ''' <summary>
    ''' Default country for new addresses (Id_Pais column) in ABMDomicilios; its value 100 is also
    ''' reused as a column width in the telephone and certificate grids.
    ''' </summary>
    Private Const ID_AREA_ESPAÑA As Integer = 100
    ''' <summary>
    ''' Default region for new addresses (Id_Region column) in ABMDomicilios.
    ''' </summary>
    Private Const ID_AREA_GALICIA As Integer = 71

    ''' <summary>
    ''' Default Id_Tipo_Domicilio when the grouping type is DespachosProfesionales.
    ''' </summary>
    Private Const ID_TIPO_EDIFICIO As Integer = 3
    ''' <summary>
    ''' Default Id_Tipo_Domicilio when the grouping type is Colegiado.
    ''' </summary>
    Private Const ID_TIPO_DOMICILIO_PARTICULAR As Integer = 1


    ' Definicion de nombres de tablas 
    Private Const NOMBRE_TABLA_TELEFONOS As String = "DATOS_ENTIDADES_Telefonos"
    ''' <summary>
    ''' Link table between entities and telephones; it is the editable table of the telephone grid,
    ''' while the telephone table itself is only joined for filtering.
    ''' </summary>
    Private Const NOMBRE_TABLA_ENTIDADES_TELEFONOS As String = "DATOS_ENTIDADES_Entidades_Telefonos"
    Private Const NOMBRE_TABLA_MAILS As String = "DATOS_ENTIDADES_Mail"
    Private Const NOMBRE_TABLA_ENTIDADES_MAILS As String = "DATOS_ENTIDADES_Entidades_Mail"
    Private Const NOMBRE_TABLA_DOMICILIOS As String = "DATOS_Domicilios"
    ''' <summary>
    ''' Link table between objects and addresses; editable table of the address grid, filtered by
    ''' Id_Objeto_Con_Domicilio.
    ''' </summary>
    Private Const NOMBRE_TABLA_OBJETOS_DOMICILIOS As String = "DATOS_Objetos_Domicilios"
    ''' <summary>
    ''' Only table added as editable in ABMCertificados; its name is also used as the identity
    ''' sequence name for Id_Certificado.
    ''' </summary>
    Private Const NOMBRE_TABLA_CERTIFICADOS As String = "Certificados"
    ''' <summary>
    ''' Foreign table of the certificate NIF column, whose lookup rows come from the table loaded by
    ''' DameTablaEntidades.
    ''' </summary>
    Private Const NOMBRE_TABLA_DATOS_ENTIDADES As String = "DATOS_ENTIDADES_Entidades"
    Private Const NOMBRE_TABLA_TIPOS_USO_CERTIFICADOS As String = "TIPOS_Uso_Certificado"
    Private Const NOMBRE_TABLA_TIPOS_AUTORIDADES_CERTIFICACION As String = "TIPOS_Autoridades_Certificacion"

    ''' <summary>
    ''' Keeps the caller's TablesManager rather than creating one, so whatever setup the caller did
    ''' on it before is what Reset acts on in each ABM method.
    ''' </summary>
    Public Sub New(ByVal oTablesManager As TablesManager)
        MyBase.New()

        Try
            m_oTablesManager = oTablesManager
            oCacheBDCliente = New CacheBDCliente

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try

    End Sub


#Region " Telefonos "
    ''' <summary>
    ''' Returns a new DataSet holding TIPOS_Telefonos in the current interface language, keyed by
    ''' Id_Tipo_Telefono; the Id_Tipo_Telefono column of ABMTelefonos resolves its Nombre from this
    ''' table.
    ''' </summary>
    Private Function GetMasterTablesTelefonos() As DataSet
        Try
            Dim oMasterTables As New DataSet

            oCacheBDCliente.DameTablaEnIdioma(oMasterTables, "TIPOS_Telefonos", "Id_Tipo_Telefono", ResourcesPool.ActualLanguage)

            Return oMasterTables

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Function


    ''' <summary>
    ''' Shows the modal telephone grid for one entity and returns ShowDialog's Boolean unchanged.
    ''' Rows are edited in the link table; the telephone number itself lives in the telephone table
    ''' and is tied to the link row through Id_Telefono.
    ''' </summary>
    Public Function ABMTelefonos(ByVal sIdEntidad As String) As Boolean
        Try
            ' Must come first: the manager is shared with the other ABM methods and would
            ' otherwise still hold their columns and delegates.
            m_oTablesManager.Reset()

            'Obtenemos los datos maestros
            Dim oMasterTables As DataSet = GetMasterTablesTelefonos()
            Dim oCol As TablesManagerColumn

            'Se definen las columnas de la tabla Telefonos que se utilizaran para filtrar.
            oCol = New TablesManagerColumn
            ' Filter-only key that joins the telephone table to the link table on Id_Telefono and
            ' orders the rows; its width reuses ID_AREA_ESPAÑA, which is 100.
            oCol.ColumnName = "Id_Telefono"
            oCol.Width = ID_AREA_ESPAÑA
            oCol.TableName = NOMBRE_TABLA_TELEFONOS
            oCol.IsPK = True
            oCol.AddJoinColumn(NOMBRE_TABLA_ENTIDADES_TELEFONOS, "Id_Telefono")
            oCol.OrderBy = True
            m_oTablesManager.AddColumnOnlyForFilter(oCol)

            'Se definen las columnas que se quieren mostrar de la tabla Entidades_Telefonos.
            oCol = New TablesManagerColumn
            ' Hidden key column that scopes the grid to one entity: with sIdEntidad "42" the
            ' filter becomes " = 42", and new rows get 42 as Id_Entidad by default, so inserted
            ' telephones belong to the same entity the grid shows.
            oCol.ColumnName = "Id_Entidad"
            oCol.TableName = NOMBRE_TABLA_ENTIDADES_TELEFONOS
            oCol.IsPK = True
            oCol.Width = 0
            oCol.SetDefaultValue = True
            oCol.DefaultValue = sIdEntidad
            oCol.Filter = " = " & sIdEntidad
            oCol.Visibility = TablesManagerColumn.iVisibility.Hidden
            m_oTablesManager.AddColumn(oCol)

            oCol = New TablesManagerColumn
            ' Visible number column validated by CheckTelefono. The GetValueInServer settings pair
            ' the telephone table (from) with the link table (to) through Id_Telefono on both
            ' sides, with Telefono as the value column and the sequence name Telefonos.
            oCol.ColumnName = "Telefono"
            oCol.Width = 150
            oCol.TableName = NOMBRE_TABLA_TELEFONOS
            oCol.ValidateFunction = AddressOf CheckTelefono
            oCol.ColumnType = WinDataGrid.CellTypes.TextBox
            oCol.IsPK = True
            oCol.GetValueInServer = True
            oCol.GetValueInServerTableFrom = NOMBRE_TABLA_TELEFONOS
            oCol.GetValueInServerTableTo = NOMBRE_TABLA_ENTIDADES_TELEFONOS
            oCol.GetValueInServerColumnFrom = "Id_Telefono"
            oCol.GetValueInServerColumnTo = "Id_Telefono"
            oCol.GetValueInServerColumnValue = "Telefono"
            oCol.GetValueInServerSecuence = "Telefonos"
            oCol.Visibility = TablesManagerColumn.iVisibility.Visible
            m_oTablesManager.AddColumn(oCol)

            oCol = New TablesManagerColumn
            oCol.ColumnName = "Fecha_Inicial"
            oCol.Width = 85
            oCol.TableName = NOMBRE_TABLA_ENTIDADES_TELEFONOS
            oCol.Visibility = TablesManagerColumn.iVisibility.Visible
            ' QueryLiteral.FromDate turns the current date into a query literal, so a new link row
            ' starts on the day it is entered.
            oCol.DefaultValue = Database.QueryLiteral.FromDate(Now)
            m_oTablesManager.AddColumn(oCol)

            oCol = New TablesManagerColumn
            ' No default: an empty Fecha_Final marks the link as active, and DeletedRowsTelefono
            ' fills it to delete the row logically.
            oCol.ColumnName = "Fecha_Final"
            oCol.Width = 85
            oCol.TableName = NOMBRE_TABLA_ENTIDADES_TELEFONOS
            oCol.Visibility = TablesManagerColumn.iVisibility.Visible
            m_oTablesManager.AddColumn(oCol)

            oCol = New TablesManagerColumn
            ' Telephone type, part of the key, shown through the Nombre of TIPOS_Telefonos from
            ' the master tables loaded above; the foreign table name must match the name used in
            ' GetMasterTablesTelefonos.
            oCol.ColumnName = "Id_Tipo_Telefono"
            oCol.TableName = NOMBRE_TABLA_ENTIDADES_TELEFONOS
            oCol.IsPK = True
            oCol.ForeignKey = True
            oCol.ForeignColumnName = "TIPOS_Telefonos.Id_Tipo_Telefono"
            oCol.ForeignTableName = "TIPOS_Telefonos"
            oCol.Width = 95
            oCol.ForeignDisplayMember = "Nombre"
            oCol.Visibility = TablesManagerColumn.iVisibility.Visible
            m_oTablesManager.AddColumn(oCol)

            oCol = New TablesManagerColumn
            oCol.ColumnName = "Mandar_Aviso"
            oCol.Width = 80
            oCol.TableName = NOMBRE_TABLA_ENTIDADES_TELEFONOS
            oCol.ColumnType = WinDataGrid.CellTypes.CheckBox
            oCol.Visibility = TablesManagerColumn.iVisibility.Visible
            m_oTablesManager.AddColumn(oCol)

            ' The telephone table is joined only to filter and display, while the link table is
            ' the one added as editable.
            m_oTablesManager.AddTableOnlyForFilter(NOMBRE_TABLA_TELEFONOS, NOMBRE_TABLA_TELEFONOS)
            m_oTablesManager.AddTable(NOMBRE_TABLA_ENTIDADES_TELEFONOS, NOMBRE_TABLA_ENTIDADES_TELEFONOS, 1)

            m_oTablesManager.Height = 300
            m_oTablesManager.Width = 600
            m_oTablesManager.MasterTables = oMasterTables
            m_oTablesManager.CanInsert = True
            m_oTablesManager.HasLogicDelete = True
            ' Matches rows whose Fecha_Final, with null turned into an empty string, is non-empty;
            ' that is exactly the state DeletedRowsTelefono leaves a row in and
            ' RestoreRowsTelefono removes.
            m_oTablesManager.LogicDeleteFilter = " Convert(isNull(Fecha_Final,''),System.String) <> '' "
            m_oTablesManager.RestoreRowDelegate = AddressOf RestoreRowsTelefono
            m_oTablesManager.DeleteRowDelegate = AddressOf DeletedRowsTelefono
            ' Audit values written with changes hold the connected user taken from EstadoDeUsuario
            ' at the moment the grid is configured.
            m_oTablesManager.AuditDBValues = New Object() {EstadoDeUsuario.UsuarioConectado}
            m_oTablesManager.ResourceKeyForTitle = "TextTelefonos"

            ' Style is applied after all columns and tables are declared, just before the dialog
            ' opens.
            m_oTablesManager.ApplyStyle(Constantes.oEstilo)
            Return m_oTablesManager.ShowDialog("DBCentral")

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try

    End Function

    ''' <summary>
    ''' Validation delegate of the Telefono column; a new RegExpValidation is built on every call
    ''' and the cell value is checked against its Telephone pattern.
    ''' </summary>
    Private Function CheckTelefono(ByVal o As Object) As Boolean
        Dim oRegExpValidation As New RegExpValidation

        Return oRegExpValidation.Validate(o, RegExpValidation.TypeValidation.Telephone)

    End Function

    ''' <summary>
    ''' Delete delegate: rather than removing the DataRow it stamps Fecha_Final with the current
    ''' date and time, so the row stays and then matches LogicDeleteFilter.
    ''' </summary>
    Private Function DeletedRowsTelefono(ByVal dRow As DataRow)
        'Se hace el borrado logico del registro
        Try
            dRow.Item("Fecha_Final") = Now
        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Function

    ''' <summary>
    ''' Restore delegate: sets Fecha_Final back to DBNull, which turns the filter expression's
    ''' isNull into an empty string, so the row no longer counts as deleted.
    ''' </summary>
    Private Function RestoreRowsTelefono(ByVal dRow As DataRow)
        'Se restaura la fila borrada-logicamente.
        Try
            dRow.Item("Fecha_Final") = DBNull.Value
        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Function

#End Region

#Region " Mail "
    ''' <summary>
    ''' Returns a new DataSet holding TIPOS_Mail in the current language keyed by Id_Tipo_Mail,
    ''' which the Id_Tipo_Mail column of ABMMails reads its Nombre from.
    ''' </summary>
    Private Function GetMasterTablesMails() As DataSet
        Try
            Dim oMasterTables As New DataSet

            oCacheBDCliente.DameTablaEnIdioma(oMasterTables, "TIPOS_Mail", "Id_Tipo_Mail", ResourcesPool.ActualLanguage)

            Return oMasterTables

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Function


    ''' <summary>
    ''' Shows the modal e-mail grid for one entity and returns ShowDialog's result. It mirrors
    ''' ABMTelefonos with the mail tables, the Mails sequence and CheckMail, and uses a calendar
    ''' cell for both dates.
    ''' </summary>
    Public Function ABMMails(ByVal sIdEntidad As String) As Boolean
        Try

            m_oTablesManager.Reset()

            'Obtenemos los datos maestros
            Dim oMasterTables As DataSet = GetMasterTablesMails()
            Dim oCol As TablesManagerColumn

            'Se definen las columnas de la tabla Mail que se utilizaran para filtrar.
            oCol = New TablesManagerColumn
            oCol.ColumnName = "Id_Mail"
            oCol.TableName = NOMBRE_TABLA_MAILS
            oCol.IsPK = True
            oCol.AddJoinColumn(NOMBRE_TABLA_ENTIDADES_MAILS, "Id_Mail")
            oCol.OrderBy = True
            m_oTablesManager.AddColumnOnlyForFilter(oCol)

            oCol = New TablesManagerColumn
            oCol.ColumnName = "Id_Entidad"
            oCol.TableName = NOMBRE_TABLA_ENTIDADES_MAILS
            oCol.IsPK = True
            oCol.SetDefaultValue = True
            oCol.DefaultValue = sIdEntidad
            ' The entity id is concatenated straight into the filter text, so sIdEntidad "42"
            ' yields " = 42"; the same value is the default for inserted rows.
            oCol.Filter = " = " & sIdEntidad
            oCol.Visibility = TablesManagerColumn.iVisibility.Hidden
            m_oTablesManager.AddColumn(oCol)


            oCol = New TablesManagerColumn
            ' GetValueInServer links the mail table to the link table through Id_Mail, with Mail
            ' as the value column and the sequence name Mails.
            oCol.ColumnName = "Mail"
            oCol.Width = 170
            oCol.TableName = NOMBRE_TABLA_MAILS
            oCol.ValidateFunction = AddressOf CheckMail
            oCol.ColumnType = WinDataGrid.CellTypes.TextBox
            oCol.IsPK = True
            oCol.GetValueInServer = True
            oCol.GetValueInServerTableFrom = NOMBRE_TABLA_MAILS
            oCol.GetValueInServerTableTo = NOMBRE_TABLA_ENTIDADES_MAILS
            oCol.GetValueInServerColumnFrom = "Id_Mail"
            oCol.GetValueInServerColumnTo = "Id_Mail"
            oCol.GetValueInServerColumnValue = "Mail"
            oCol.GetValueInServerSecuence = "Mails"
            oCol.Visibility = TablesManagerColumn.iVisibility.Visible
            m_oTablesManager.AddColumn(oCol)

            oCol = New TablesManagerColumn
            oCol.ColumnName = "Fecha_Inicial"
            oCol.Width = 85
            oCol.TableName = NOMBRE_TABLA_ENTIDADES_MAILS
            oCol.ColumnType = WinDataGrid.CellTypes.MonthCalendar
            oCol.DefaultValue = Database.QueryLiteral.FromDate(Now)
            oCol.Visibility = TablesManagerColumn.iVisibility.Visible
            m_oTablesManager.AddColumn(oCol)

            oCol = New TablesManagerColumn
            oCol.ColumnName = "Fecha_Final"
            oCol.Width = 85
            oCol.TableName = NOMBRE_TABLA_ENTIDADES_MAILS
            oCol.ColumnType = WinDataGrid.CellTypes.MonthCalendar
            oCol.Visibility = TablesManagerColumn.iVisibility.Visible
            m_oTablesManager.AddColumn(oCol)

            oCol = New TablesManagerColumn
            oCol.ColumnName = "Id_Tipo_Mail"
            oCol.Width = 90
            oCol.TableName = NOMBRE_TABLA_ENTIDADES_MAILS
            oCol.IsPK = True
            oCol.ForeignKey = True
            oCol.ForeignColumnName = "TIPOS_Mail.Id_Tipo_Mail"
            oCol.ForeignTableName = "TIPOS_Mail"
            oCol.ForeignDisplayMember = "Nombre"
            oCol.Visibility = TablesManagerColumn.iVisibility.Visible
            m_oTablesManager.AddColumn(oCol)

            oCol = New TablesManagerColumn
            oCol.ColumnName = "Mandar_Aviso"
            oCol.Width = 80
            oCol.TableName = NOMBRE_TABLA_ENTIDADES_MAILS
            oCol.ColumnType = WinDataGrid.CellTypes.CheckBox

            oCol.Visibility = TablesManagerColumn.iVisibility.Visible
            m_oTablesManager.AddColumn(oCol)


            m_oTablesManager.AddTableOnlyForFilter(NOMBRE_TABLA_MAILS, NOMBRE_TABLA_MAILS)
            m_oTablesManager.AddTable(NOMBRE_TABLA_ENTIDADES_MAILS, NOMBRE_TABLA_ENTIDADES_MAILS, 1)


            m_oTablesManager.Height = 300
            m_oTablesManager.Width = 600
            m_oTablesManager.MasterTables = oMasterTables
            m_oTablesManager.CanInsert = True
            m_oTablesManager.HasLogicDelete = True
            ' Same expression as the telephone grid: a row counts as deleted once DeletedRowsMail
            ' has stamped Fecha_Final.
            m_oTablesManager.LogicDeleteFilter = " Convert(isNull(Fecha_Final,''),System.String) <> '' "
            m_oTablesManager.RestoreRowDelegate = AddressOf RestoreRowsMail
            m_oTablesManager.DeleteRowDelegate = AddressOf DeletedRowsMail
            m_oTablesManager.AuditDBValues = New Object() {EstadoDeUsuario.UsuarioConectado}
            m_oTablesManager.ResourceKeyForTitle = "TextMails"

            m_oTablesManager.ApplyStyle(Constantes.oEstilo)
            Return m_oTablesManager.ShowDialog("DBCentral")

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Function

    ''' <summary>
    ''' Validation delegate of the Mail column, checking the value against RegExpValidation's Mail
    ''' pattern.
    ''' </summary>
    Private Function CheckMail(ByVal o As Object) As Boolean
        Dim oRegExpValidation As New RegExpValidation

        Return oRegExpValidation.Validate(o, RegExpValidation.TypeValidation.Mail)

    End Function

    ''' <summary>
    ''' Logic delete for mail links: stamps Fecha_Final with the current moment instead of removing
    ''' the row.
    ''' </summary>
    Private Function DeletedRowsMail(ByVal dRow As DataRow)
        'Se hace el borrado logico del registro
        Try
            dRow.Item("Fecha_Final") = Now
        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Function

    ''' <summary>
    ''' Undoes DeletedRowsMail by clearing Fecha_Final to DBNull.
    ''' </summary>
    Private Function RestoreRowsMail(ByVal dRow As DataRow)
        'Se restaura la fila borrada-logicamente.
        Try
            dRow.Item("Fecha_Final") = DBNull.Value
        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Function
#End Region

#Region " Domicilios "

    ''' <summary>
    ''' Fills a DataSet with the address types grouped by iIdEntidadAgrupadora in the current
    ''' language and five area lists, each from Consultas.sQuerySelectAreasGeograficas with a level
    ''' argument running from 5 for Localidades down to 1 for Paises. The table names set here are
    ''' the ForeignTableName values used by ABMDomicilios.
    ''' </summary>
    Private Function GetMasterTablesDomicilios(ByVal iIdEntidadAgrupadora As ComponentesDeServidor.Constantes.AgrupadoresTipos) As DataSet
        Try
            Dim iLangAltas As LanguagesClass.Languages
            Dim oMasterTables As DataSet

            ' The language is read once and reused for all five area queries.
            iLangAltas = ResourcesPool.ActualLanguage
            oMasterTables = New DataSet

            'Se trata del idioma de altas para las areas geograficas.
            oCacheBDCliente.DameTablaAgrupadaEnIdioma(oMasterTables, "TIPOS_Domicilios", "ID_TIPO_DOMICILIO", ResourcesPool.ActualLanguage, iIdEntidadAgrupadora)
            oCacheBDCliente.DameTablaSelect(oMasterTables, "Localidades", Consultas.sQuerySelectAreasGeograficas(iLangAltas, 5))
            oCacheBDCliente.DameTablaSelect(oMasterTables, "TIPOS_Municipios", Consultas.sQuerySelectAreasGeograficas(iLangAltas, 4))
            oCacheBDCliente.DameTablaSelect(oMasterTables, "TIPOS_Provincias", Consultas.sQuerySelectAreasGeograficas(iLangAltas, 3))
            oCacheBDCliente.DameTablaSelect(oMasterTables, "Regiones", Consultas.sQuerySelectAreasGeograficas(iLangAltas, 2))
            oCacheBDCliente.DameTablaSelect(oMasterTables, "Paises", Consultas.sQuerySelectAreasGeograficas(iLangAltas, 1))

            Return oMasterTables
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Function


    ''' <summary>
    ''' Shows the modal address grid for one object and returns ShowDialog's result. The grouping
    ''' type chooses both the address types loaded and the default Id_Tipo_Domicilio, and the area
    ''' columns walk up from municipality through the alias tables to the country.
    ''' </summary>
    Public Function ABMDomicilios(ByVal sIdEntidad As String, ByVal iIdEntidadAgrupadora As ComponentesDeServidor.Constantes.AgrupadoresTipos) As Boolean
        Dim oMasterTables As DataSet
        Dim oCol As TablesManagerColumn
        Try
            m_oTablesManager.Reset()

            'Obtenemos los datos maestros
            oMasterTables = GetMasterTablesDomicilios(iIdEntidadAgrupadora)

            'Se definen las columnas de la tabla Domicilios que se utilizaran para filtrar.
            oCol = New TablesManagerColumn
            ' Filter-only join from the address table to the link table on Id_Domicilio; unlike
            ' the other grids, ordering is set on Calle instead of this key.
            oCol.ColumnName = "Id_Domicilio"
            oCol.TableName = NOMBRE_TABLA_DOMICILIOS
            oCol.IsPK = True
            oCol.AddJoinColumn(NOMBRE_TABLA_OBJETOS_DOMICILIOS, "Id_Domicilio")
            m_oTablesManager.AddColumnOnlyForFilter(oCol)

            oCol = New TablesManagerColumn
            ' Hidden key that scopes the grid to sIdEntidad, both as filter text and as default
            ' value of new link rows.
            oCol.ColumnName = "Id_Objeto_Con_Domicilio"
            oCol.TableName = NOMBRE_TABLA_OBJETOS_DOMICILIOS
            oCol.IsPK = True
            oCol.SetDefaultValue = True
            oCol.DefaultValue = sIdEntidad
            oCol.Filter = " = " & sIdEntidad
            oCol.Visibility = TablesManagerColumn.iVisibility.Hidden
            m_oTablesManager.AddColumn(oCol)

            oCol = New TablesManagerColumn
            ' Street column, linking the address table to the link table through Id_Domicilio with
            ' the Domicilios sequence. Five further columns are registered as key names, so
            ' Numero, Piso, Codigo_Postal, Id_Municipio and Id_Localidad take part alongside
            ' Calle; those five are declared IsNotManage below.
            oCol.ColumnName = "Calle"
            oCol.Width = 230
            oCol.TableName = NOMBRE_TABLA_DOMICILIOS
            oCol.IsPK = True
            oCol.OrderBy = True
            oCol.GetValueInServer = True
            oCol.GetValueInServerTableFrom = NOMBRE_TABLA_DOMICILIOS
            oCol.GetValueInServerTableTo = NOMBRE_TABLA_OBJETOS_DOMICILIOS
            oCol.GetValueInServerColumnFrom = "Id_Domicilio"
            oCol.GetValueInServerColumnTo = "Id_Domicilio"
            oCol.GetValueInServerColumnValue = "Calle"
            oCol.GetValueInServerSecuence = "Domicilios"
            oCol.Visibility = TablesManagerColumn.iVisibility.Visible
            oCol.AddGetValueInServerColumnPKName("Numero")
            oCol.AddGetValueInServerColumnPKName("Piso")
            oCol.AddGetValueInServerColumnPKName("Codigo_Postal")
            oCol.AddGetValueInServerColumnPKName("Id_Municipio")
            oCol.AddGetValueInServerColumnPKName("Id_Localidad")
            m_oTablesManager.AddColumn(oCol)

            oCol = New TablesManagerColumn
            oCol.ColumnName = "Numero"
            oCol.TableName = NOMBRE_TABLA_DOMICILIOS
            oCol.Width = 40
            oCol.IsNotManage = True
            oCol.Visibility = TablesManagerColumn.iVisibility.Visible
            m_oTablesManager.AddColumn(oCol)

            oCol = New TablesManagerColumn
            oCol.ColumnName = "Piso"
            oCol.Width = 55
            oCol.TableName = NOMBRE_TABLA_DOMICILIOS
            oCol.IsNotManage = True
            oCol.Visibility = TablesManagerColumn.iVisibility.Visible
            m_oTablesManager.AddColumn(oCol)

            oCol = New TablesManagerColumn
            ' Id_Padre_Area of the Provincias alias, shown as Id_Provincia from TIPOS_Provincias
            ' and joined to Regiones.Id_Area; its combo reloads with a filter on ID_Padre_Area.
            oCol.ColumnName = "Id_Padre_Area"
            oCol.Width = 95
            oCol.ColumnAlias = "Id_Provincia"
            oCol.TableName = "Provincias"
            oCol.IsNotManage = True
            oCol.ComboReload = True
            oCol.ComboReloadFilterColumnName = "ID_Padre_Area"
            oCol.ComboReloadFilterColumnValueIndex = 13
            oCol.ColumnType = WinDataGrid.CellTypes.ComboBox
            oCol.ForeignKey = True
            oCol.ForeignColumnName = "Id_Area"
            oCol.ForeignTableName = "TIPOS_Provincias"
            oCol.ForeignDisplayMember = "Nombre"
            oCol.Visibility = TablesManagerColumn.iVisibility.Visible
            oCol.AddJoinColumn("Regiones", "Id_Area")
            m_oTablesManager.AddColumn(oCol)

            oCol = New TablesManagerColumn
            ' Municipality key, joined to Provincias.Id_Area so the area chain can be followed
            ' upwards; its combo reloads filtered on ID_Padre_Area and displays names from
            ' TIPOS_Municipios.
            oCol.ColumnName = "Id_Municipio"
            oCol.Width = 95
            oCol.TableName = NOMBRE_TABLA_DOMICILIOS
            oCol.IsPK = True
            oCol.IsNotManage = True
            oCol.ComboReload = True
            oCol.ComboReloadFilterColumnName = "ID_Padre_Area"
            oCol.ComboReloadFilterColumnValueIndex = 5
            oCol.ColumnType = WinDataGrid.CellTypes.ComboBox
            oCol.ForeignKey = True
            oCol.ForeignColumnName = "Id_Area"
            oCol.ForeignTableName = "TIPOS_Municipios"
            oCol.ForeignDisplayMember = "Nombre"
            oCol.AddJoinColumn("Provincias", "Id_Area")
            oCol.Visibility = TablesManagerColumn.iVisibility.Visible
            m_oTablesManager.AddColumn(oCol)

            oCol = New TablesManagerColumn
            oCol.ColumnName = "Codigo_Postal"
            oCol.Width = 65
            oCol.TableName = NOMBRE_TABLA_DOMICILIOS
            oCol.IsPK = False
            oCol.IsNotManage = True
            oCol.Visibility = TablesManagerColumn.iVisibility.Visible
            m_oTablesManager.AddColumn(oCol)


            oCol = New TablesManagerColumn
            ' Hidden key column whose default is 50000, so new addresses get that Id_Localidad
            ' without the user picking one.
            oCol.ColumnName = "Id_Localidad"
            oCol.TableName = NOMBRE_TABLA_DOMICILIOS
            oCol.IsPK = True
            oCol.Width = 95
            oCol.IsNotManage = True
            oCol.ForeignKey = True
            oCol.DefaultValue = 50000 ' Valor por defecto.
            oCol.ForeignColumnName = "Id_Area"
            oCol.ForeignTableName = "Localidades"
            oCol.ForeignDisplayMember = "Nombre"
            oCol.Visibility = TablesManagerColumn.iVisibility.Hidden
            m_oTablesManager.AddColumn(oCol)

            oCol = New TablesManagerColumn
            oCol.ColumnName = "Fecha_Inicial"
            oCol.Width = 85
            oCol.TableName = NOMBRE_TABLA_OBJETOS_DOMICILIOS
            oCol.ColumnType = WinDataGrid.CellTypes.MonthCalendar
            ' Outside TORNERA, new addresses start on the user's working date for
            ' registrations rather than on today's date.
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                ' QueryLiteral.FromDate turns the chosen date into a query literal for the
                ' default.
                oCol.DefaultValue = Database.QueryLiteral.FromDate(ValoresTrabajoUsuario.FechaTrabajoAltas)
            Else
                oCol.DefaultValue = Database.QueryLiteral.FromDate(Now)
            End If
            oCol.Visibility = TablesManagerColumn.iVisibility.Visible
            m_oTablesManager.AddColumn(oCol)

            oCol = New TablesManagerColumn
            oCol.ColumnName = "Fecha_Final"
            oCol.Width = 85
            oCol.TableName = NOMBRE_TABLA_OBJETOS_DOMICILIOS
            oCol.ColumnType = WinDataGrid.CellTypes.MonthCalendar
            oCol.Visibility = TablesManagerColumn.iVisibility.Visible
            m_oTablesManager.AddColumn(oCol)

            oCol = New TablesManagerColumn
            oCol.ColumnName = "Id_Tipo_Domicilio"
            oCol.ColumnAlias = "Id_Tipo_Domicilio"
            oCol.TableName = NOMBRE_TABLA_OBJETOS_DOMICILIOS
            oCol.Width = 60
            oCol.ForeignKey = True
            oCol.IsPK = True
            ' Part of the key and shown via TIPOS_Domicilios, which is loaded grouped by
            ' iIdEntidadAgrupadora.
            oCol.ForeignColumnName = "TIPOS_Domicilios.Id_Tipo_Domicilio"
            oCol.ForeignTableName = "TIPOS_Domicilios"
            oCol.ForeignDisplayMember = "Nombre"
            ' Default by grouping: DespachosProfesionales gives 3 and Colegiado gives 1; any other
            ' grouping leaves no default and the user must choose.
            If iIdEntidadAgrupadora = ComponentesDeServidor.Constantes.AgrupadoresTipos.DespachosProfesionales Then
                oCol.DefaultValue = ID_TIPO_EDIFICIO ' despacho
            End If
            If iIdEntidadAgrupadora = ComponentesDeServidor.Constantes.AgrupadoresTipos.Colegiado Then
                oCol.DefaultValue = ID_TIPO_DOMICILIO_PARTICULAR  ' Valor por defecto a particular o principal
            End If
            oCol.Visibility = TablesManagerColumn.iVisibility.Visible
            m_oTablesManager.AddColumn(oCol)

            oCol = New TablesManagerColumn
            oCol.Width = 85
            ' Id_Padre_Area of the Paises alias, shown as Id_Pais with names from Paises,
            ' defaulting to ID_AREA_ESPAÑA.
            oCol.ColumnName = "Id_Padre_Area"
            oCol.ColumnAlias = "Id_Pais"
            oCol.TableName = "Paises"
            oCol.IsNotManage = True
            oCol.ForeignKey = True
            oCol.ForeignColumnName = "Id_Area"
            oCol.ForeignTableName = "Paises"
            oCol.ForeignDisplayMember = "Nombre"
            oCol.DefaultValue = ID_AREA_ESPAÑA ' Valor por defecto.
            oCol.Visibility = TablesManagerColumn.iVisibility.Visible
            m_oTablesManager.AddColumn(oCol)

            oCol = New TablesManagerColumn
            ' Id_Padre_Area of the Regiones alias, shown as Id_Region and joined to
            ' Paises.Id_Area, defaulting to ID_AREA_GALICIA; its combo reloads filtered on
            ' ID_Padre_Area.
            oCol.ColumnName = "Id_Padre_Area"
            oCol.ColumnAlias = "Id_Region"
            oCol.Width = 85
            oCol.TableName = "Regiones"
            oCol.IsNotManage = True
            oCol.ComboReload = True
            oCol.ComboReloadFilterColumnName = "ID_Padre_Area"
            oCol.ComboReloadFilterColumnValueIndex = 12
            oCol.ColumnType = WinDataGrid.CellTypes.ComboBox
            oCol.ForeignKey = True
            oCol.ForeignColumnName = "Id_Area"
            oCol.ForeignTableName = "Regiones"
            oCol.ForeignDisplayMember = "Nombre"
            oCol.DefaultValue = ID_AREA_GALICIA ' Valor por defecto.
            oCol.Visibility = TablesManagerColumn.iVisibility.Visible
            oCol.AddJoinColumn("Paises", "Id_Area")
            m_oTablesManager.AddColumn(oCol)

            m_oTablesManager.AddTableOnlyForFilter(NOMBRE_TABLA_DOMICILIOS, NOMBRE_TABLA_DOMICILIOS)
            ' The one Tipos_Areas_Geograficas table is added three times under the aliases Paises,
            ' Provincias and Regiones, giving each step of the parent chain its own join; the
            ' alias names must match the TableName and AddJoinColumn values above.
            m_oTablesManager.AddTableOnlyForFilter("Tipos_Areas_Geograficas", "Paises")
            m_oTablesManager.AddTableOnlyForFilter("Tipos_Areas_Geograficas", "Provincias")
            m_oTablesManager.AddTableOnlyForFilter("Tipos_Areas_Geograficas", "Regiones")
            m_oTablesManager.AddTable(NOMBRE_TABLA_OBJETOS_DOMICILIOS, NOMBRE_TABLA_OBJETOS_DOMICILIOS, 1)


            m_oTablesManager.Height = 300
            ' Wider than the telephone and e-mail grids to fit the extra address and area columns.
            m_oTablesManager.Width = 850
            m_oTablesManager.MasterTables = oMasterTables
            m_oTablesManager.CanInsert = True
            m_oTablesManager.HasLogicDelete = True
            ' Same logic-delete expression as the other grids, driven by DeletedRowsDomicilio and
            ' RestoreRowsDomicilio.
            m_oTablesManager.LogicDeleteFilter = " Convert(isNull(Fecha_Final,''),System.String) <> '' "
            m_oTablesManager.RestoreRowDelegate = AddressOf RestoreRowsDomicilio
            m_oTablesManager.DeleteRowDelegate = AddressOf DeletedRowsDomicilio
            m_oTablesManager.AuditDBValues = New Object() {EstadoDeUsuario.UsuarioConectado}
            m_oTablesManager.ResourceKeyForTitle = "TextEmplazamiento"

            m_oTablesManager.ApplyStyle(Constantes.oEstilo)
            Return m_oTablesManager.ShowDialog("DBCentral")

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Function

    ''' <summary>
    ''' Logic delete for address links: stamps Fecha_Final with the current moment so the row
    ''' matches LogicDeleteFilter.
    ''' </summary>
    Private Function DeletedRowsDomicilio(ByVal dRow As DataRow)
        'Se hace el borrado logico del registro
        Try
            dRow.Item("Fecha_Final") = Now
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Function

    ''' <summary>
    ''' Clears Fecha_Final to DBNull so the address link is active again.
    ''' </summary>
    Private Function RestoreRowsDomicilio(ByVal dRow As DataRow)
        'Se restaura la fila borrada-logicamente.
        Try
            dRow.Item("Fecha_Final") = DBNull.Value
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Function

#End Region

#Region " Certificados "
    ''' <summary>
    ''' Loads certificate use types in the current language, the certification authorities as
    ''' stored, and the entity table from DameTablaEntidades; the certificate grid's foreign keys
    ''' read their display values from these three.
    ''' </summary>
    Private Function GetMasterTablesCertificados() As DataSet
        Try
            Dim oMasterTables As New DataSet

            oCacheBDCliente.DameTablaEnIdioma(oMasterTables, NOMBRE_TABLA_TIPOS_USO_CERTIFICADOS, "Id_Tipo_Uso_Certificado", ResourcesPool.ActualLanguage)

            oCacheBDCliente.DameTabla(oMasterTables, NOMBRE_TABLA_TIPOS_AUTORIDADES_CERTIFICACION)

            ' The entity table is added to the DataSet directly rather than through the cache.
            oMasterTables.Tables.Add(DameTablaEntidades())

            Return oMasterTables

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Function

    ''' <summary>
    ''' Returns the DataTable that DameEntidadesColegiadosOPersonas builds on a new Entidad, used as
    ''' lookup for the NIF column.
    ''' </summary>
    Private Function DameTablaEntidades() As System.Data.DataTable
        Try
            Dim oEntidad As Entidad = New Entidad()
            Return oEntidad.DameEntidadesColegiadosOPersonas() ' Colegiados y responsables de sesiones del colegio
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Function


    ''' <summary>
    ''' Unlike the other editors it returns the configured form from GetForm instead of showing a
    ''' dialog, applies no style and sets no logic delete or delete delegates, so showing and
    ''' closing the form is left to the caller. It lists every certificate with no entity filter.
    ''' </summary>
    Public Function ABMCertificados() As WinForm
        Try
            m_oTablesManager.Reset()

            Dim oMasterTables As DataSet = GetMasterTablesCertificados()
            Dim oCol As TablesManagerColumn

            oCol = New TablesManagerColumn
            ' Hidden, read-only identity key ordered first; new ids come from the sequence named
            ' after the certificate table.
            oCol.ColumnName = "Id_Certificado"
            oCol.TableName = NOMBRE_TABLA_CERTIFICADOS
            oCol.IsPK = True
            oCol.OrderBy = True
            oCol.IsIdentity = True
            oCol.ReadOnly = True
            oCol.Visibility = TablesManagerColumn.iVisibility.Hidden
            oCol.SequenceName = NOMBRE_TABLA_CERTIFICADOS
            m_oTablesManager.AddColumn(oCol)

            oCol = New TablesManagerColumn
            ' Stores id_entidad but displays the entity's nif, looked up in the entity master
            ' table by id_entidad.
            oCol.ColumnName = "id_entidad"
            oCol.ColumnAlias = "NIF_Entidad"
            oCol.Width = 95
            oCol.TableName = NOMBRE_TABLA_CERTIFICADOS
            oCol.ForeignTableName = NOMBRE_TABLA_DATOS_ENTIDADES
            oCol.ForeignKey = True
            oCol.ForeignDisplayMember = "nif"
            oCol.ForeignColumnName = "id_entidad"
            m_oTablesManager.AddColumn(oCol)

            oCol = New TablesManagerColumn
            oCol.ColumnName = "NombreContenedor"
            oCol.ColumnAlias = "Contenedor_fisico"
            oCol.Width = 85
            oCol.TableName = NOMBRE_TABLA_CERTIFICADOS
            m_oTablesManager.AddColumn(oCol)

            oCol = New TablesManagerColumn
            oCol.ColumnName = "Numero_Serie"
            ' Width reuses ID_AREA_ESPAÑA, giving 100.
            oCol.Width = ID_AREA_ESPAÑA
            oCol.ColumnAlias = "Numero_Serie"
            oCol.TableName = NOMBRE_TABLA_CERTIFICADOS
            m_oTablesManager.AddColumn(oCol)

            oCol = New TablesManagerColumn
            oCol.ColumnName = "Id_Autoridad_Certificacion"
            oCol.Width = 120
            oCol.TableName = NOMBRE_TABLA_CERTIFICADOS
            oCol.ForeignTableName = NOMBRE_TABLA_TIPOS_AUTORIDADES_CERTIFICACION
            oCol.ForeignKey = True
            oCol.ForeignDisplayMember = "Nombre"
            oCol.ForeignColumnName = "Id_Autoridad_Certificacion"
            m_oTablesManager.AddColumn(oCol)

            oCol = New TablesManagerColumn
            oCol.ColumnName = "Fecha_Inicio_Validez"
            oCol.Width = 85
            oCol.TableName = NOMBRE_TABLA_CERTIFICADOS
            ' New certificates start their validity on the current date; Fecha_Fin_Validez has no
            ' default.
            oCol.DefaultValue = Database.QueryLiteral.FromDate(Now)
            oCol.ColumnType = WinDataGrid.CellTypes.MonthCalendar
            m_oTablesManager.AddColumn(oCol)

            oCol = New TablesManagerColumn
            oCol.Width = 85
            oCol.ColumnName = "Fecha_Fin_Validez"
            oCol.TableName = NOMBRE_TABLA_CERTIFICADOS
            oCol.ColumnType = WinDataGrid.CellTypes.MonthCalendar
            m_oTablesManager.AddColumn(oCol)

            oCol = New TablesManagerColumn
            oCol.ColumnName = "Id_Tipo_Uso_Certificado"
            oCol.ColumnAlias = "Uso"
            oCol.Width = 140
            oCol.TableName = NOMBRE_TABLA_CERTIFICADOS
            oCol.ForeignTableName = NOMBRE_TABLA_TIPOS_USO_CERTIFICADOS
            oCol.ForeignKey = True
            oCol.ForeignDisplayMember = "Nombre"
            ' The foreign column is qualified with the table name, as in the other type lookups,
            ' while the display member is Nombre.
            oCol.ForeignColumnName = "TIPOS_Uso_Certificado.Id_Tipo_Uso_Certificado"
            m_oTablesManager.AddColumn(oCol)

            oCol = New TablesManagerColumn
            oCol.ColumnName = "Ruta_Certificado"
            oCol.Width = 120
            oCol.TableName = NOMBRE_TABLA_CERTIFICADOS
            oCol.ColumnType = WinDataGrid.CellTypes.TextBox
            m_oTablesManager.AddColumn(oCol)

            ' The certificate table is the only table added here, editable and with no filter-only
            ' joins.
            m_oTablesManager.AddTable(NOMBRE_TABLA_CERTIFICADOS, NOMBRE_TABLA_CERTIFICADOS, 1)

            m_oTablesManager.Height = 300
            m_oTablesManager.Width = 860
            m_oTablesManager.MasterTables = oMasterTables
            m_oTablesManager.CanInsert = True
            m_oTablesManager.AuditDBValues = New Object() {EstadoDeUsuario.UsuarioConectado}
            m_oTablesManager.ResourceKeyForTitle = "TextCertificados"
            Return m_oTablesManager.GetForm("DBCentral")

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try

    End Function


#End Region


End Class
