' Builds, without running them, the SQL commands used for expedients, their safety-and-health
' study records, and their order and incident books, all on the connection registered as
' "DBCentral". Each function assembles its statement in a StringBuilder, turns every argument into
' a literal through that connection's QueryLiteral formatter, and passes the text to NewCommand.
' The caller gets an unexecuted command and has to run and dispose it. Every builder fails the
' same way: the exception is written to the server log file, any command already created is
' disposed, and a Generic.Log.LogSavedException is thrown in its place. The yearly order-number
' lookup picks a SQL Server or OleDB statement from the connection's current provider. The insert
' and the update add audit column fragments only when the audit module reports that those columns
' exist.
Imports System.Text
Imports Generic.Databases
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.Arquitectos.Constantes
Imports SolteVan.ComponentesDeServidor.GestionEconomica.Constantes
Imports SolteVan.ComponentesDeServidor.Seguridad.Constantes
Imports Generic.Log.Server

Partial Public Module Consultas

#Region "Estudios de Seguridad y Salud."
#Region "Eliminar"

    'Borra los colegiados de un documento de un registro de estudios de seguridad y salud.
    Public Function dbCmdDeleteEstudio_Seguridad_Salud_Colegiados(ByVal iIdExpediente As Integer, ByVal iIdFase As Integer, ByVal iNumeroOrden As Integer, ByVal iIdColegiado As Integer) As IDbCommand
        ' Builds a DELETE on estudios_seguridad_salud_colegiados keyed by expedient, phase and
        ' order number. iIdColegiado either narrows it to one colegiado or, when it is -1, leaves
        ' that filter out.
        Dim oSbSqlQuery As StringBuilder
        Dim oDBCommand As IDbCommand = Nothing

        Try
            ' The capacity is only an initial size hint. The builder grows if the text runs
            ' longer, so the number does not limit the statement.
            oSbSqlQuery = New StringBuilder(387)
            oSbSqlQuery.Append("DELETE ")
            oSbSqlQuery.Append("FROM estudios_seguridad_salud_colegiados ")
            oSbSqlQuery.Append("WHERE id_expediente = ")
            oSbSqlQuery.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oSbSqlQuery.Append(" AND id_fase_ss = ")
            oSbSqlQuery.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdFase))
            oSbSqlQuery.Append(" AND num_orden ")
            oSbSqlQuery.Append("= ")
            oSbSqlQuery.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iNumeroOrden))
            ' Here -1 works as a wildcard. With arguments (10, 2, 3, -1) the statement ends at
            ' "num_orden = 3" and removes every colegiado row of that document. With (10, 2, 3,
            ' 45) it adds "AND id_colegiado = 45" and removes only rows for colegiado 45.
            If iIdColegiado <> -1 Then
                oSbSqlQuery.Append(" AND id_colegiado = ")
                oSbSqlQuery.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado))
                oSbSqlQuery.Append(" ")
            End If
            ' This only creates the command and executes nothing. Running it and disposing it are
            ' left to the caller.
            oDBCommand = Database.Item("DBCentral").NewCommand(oSbSqlQuery.ToString)

        Catch ex As Exception
            ' A command created before a failure is disposed before the rethrow, so a failed build
            ' never hands a command object back to the caller.
            If Not oDBCommand Is Nothing Then
                oDBCommand.Dispose()
                oDBCommand = Nothing
            End If
            ' The original exception is recorded only in the log file. Callers receive
            ' LogSavedException, so they cannot inspect the original type or message.
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            ' Clearing the builder reference has no effect on the command returned below.
            oSbSqlQuery = Nothing
        End Try
        Return oDBCommand
    End Function

    'Borra el registro de estudios de seguridad y salud.
    Public Function dbCmdDeleteEstudio_Seguridad_Salud(ByVal iIdExpediente As Integer, ByVal iIdFase As Integer, ByVal iNumeroOrden As Integer) As IDbCommand
        ' Deletes the study row itself. Unlike the colegiados delete, it matches the order-number
        ' argument against id_orden rather than num_orden, and it has no optional filter. The two
        ' deletes are separate commands, and this module does not run them or fix their order.
        Dim oSbSqlQuery As StringBuilder
        Dim oDBCommand As IDbCommand = Nothing

        Try
            oSbSqlQuery = New StringBuilder(387)
            oSbSqlQuery.Append("DELETE ")
            oSbSqlQuery.Append("FROM estudios_seguridad_salud ")
            oSbSqlQuery.Append("WHERE id_expediente = ")
            oSbSqlQuery.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oSbSqlQuery.Append(" AND id_fase_ss = ")
            oSbSqlQuery.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdFase))
            oSbSqlQuery.Append(" AND id_orden ")
            oSbSqlQuery.Append("= ")
            oSbSqlQuery.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iNumeroOrden))
            oDBCommand = Database.Item("DBCentral").NewCommand(oSbSqlQuery.ToString)

        Catch ex As Exception
            If Not oDBCommand Is Nothing Then
                oDBCommand.Dispose()
                oDBCommand = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oSbSqlQuery = Nothing
        End Try
        Return oDBCommand
    End Function

#End Region
#Region "Seleccionar"

    'Obtiene el Id del Expediente asociado al Codigo de Expediente.
    Public Function dbCmdSelectExpedienteCodigo(ByVal sExpedienteCodigo As String) As IDbCommand
        ' Looks up the numeric expedient id from its textual code. The code is quoted through
        ' FromString. A code with no matching row gives an empty result set, not an error here.
        Dim oSbSqlQuery As StringBuilder
        Dim oDBCommand As IDbCommand = Nothing

        Try
            oSbSqlQuery = New StringBuilder(149)
            oSbSqlQuery.Append("SELECT ")
            oSbSqlQuery.Append("ID_EXPEDIENTE ")
            oSbSqlQuery.Append("FROM ")
            oSbSqlQuery.Append("EXPEDIENTES ")
            oSbSqlQuery.Append("WHERE ")
            oSbSqlQuery.Append("EXPEDIENTE_CODIGO ")
            oSbSqlQuery.Append("= ")
            oSbSqlQuery.Append(Database.Item("DBCentral").QueryLiteral.FromString(sExpedienteCodigo))
            oDBCommand = Database.Item("DBCentral").NewCommand(oSbSqlQuery.ToString)

        Catch ex As Exception
            If Not oDBCommand Is Nothing Then
                oDBCommand.Dispose()
                oDBCommand = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oSbSqlQuery = Nothing
        End Try
        Return oDBCommand
    End Function

    'Obtiene el Código del Expediente.
    Public Function dbCmdSelectExpediente_Codigo(ByVal iIdExpediente As String) As IDbCommand
        ' Takes the id as a String and converts it with CDbl before formatting. A non-numeric
        ' value such as "abc" makes CDbl throw, and that exception goes down the logging path and
        ' reaches the caller as LogSavedException.
        Dim oSbSqlQuery As StringBuilder
        Dim oDBCommand As IDbCommand = Nothing

        Try
            oSbSqlQuery = New StringBuilder(149)
            oSbSqlQuery.Append("SELECT ")
            oSbSqlQuery.Append("EXPEDIENTE_CODIGO ")
            oSbSqlQuery.Append("FROM ")
            oSbSqlQuery.Append("EXPEDIENTES ")
            oSbSqlQuery.Append("WHERE ")
            oSbSqlQuery.Append("ID_EXPEDIENTE ")
            oSbSqlQuery.Append("= ")
            ' The id reaches FromNumber as a Double, so the text "15" is sent as the number 15.
            ' The exact literal text depends on FromNumber.
            oSbSqlQuery.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(iIdExpediente)))
            oDBCommand = Database.Item("DBCentral").NewCommand(oSbSqlQuery.ToString)

        Catch ex As Exception
            If Not oDBCommand Is Nothing Then
                oDBCommand.Dispose()
                oDBCommand = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oSbSqlQuery = Nothing
        End Try
        Return oDBCommand
    End Function

    'Obtiene Código de Estudio
    Public Function dbCmdSelectExpediente_CodigoEstudio(ByVal iIdExpediente As String) As IDbCommand
        ' Has the same shape as the code lookup above but returns EXPEDIENTE_CODIGO_ESTUDIO. The
        ' String id goes through the same CDbl conversion and fails the same way on non-numeric
        ' text.
        Dim oSbSqlQuery As StringBuilder
        Dim oDBCommand As IDbCommand = Nothing

        Try
            oSbSqlQuery = New StringBuilder(149)
            oSbSqlQuery.Append("SELECT ")
            oSbSqlQuery.Append("EXPEDIENTE_CODIGO_ESTUDIO ")
            oSbSqlQuery.Append("FROM ")
            oSbSqlQuery.Append("EXPEDIENTES ")
            oSbSqlQuery.Append("WHERE ")
            oSbSqlQuery.Append("ID_EXPEDIENTE ")
            oSbSqlQuery.Append("= ")
            oSbSqlQuery.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(iIdExpediente)))
            oDBCommand = Database.Item("DBCentral").NewCommand(oSbSqlQuery.ToString)

        Catch ex As Exception
            If Not oDBCommand Is Nothing Then
                oDBCommand.Dispose()
                oDBCommand = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oSbSqlQuery = Nothing
        End Try
        Return oDBCommand
    End Function

    'Obtiene el Título del Expediente.
    Public Function dbCmdSelectExpediente_Titulo(ByVal iIdExpediente As String) As IDbCommand
        ' Returns the expedient's TITULO. The id argument goes through CDbl, as in the sibling
        ' lookups, so non-numeric text fails during conversion.
        Dim oSbSqlQuery As StringBuilder
        Dim oDBCommand As IDbCommand = Nothing

        Try
            oSbSqlQuery = New StringBuilder(149)
            oSbSqlQuery.Append("SELECT ")
            oSbSqlQuery.Append("TITULO ")
            oSbSqlQuery.Append("FROM ")
            oSbSqlQuery.Append("EXPEDIENTES ")
            oSbSqlQuery.Append("WHERE ")
            oSbSqlQuery.Append("ID_EXPEDIENTE ")
            oSbSqlQuery.Append("= ")
            oSbSqlQuery.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(iIdExpediente)))
            oDBCommand = Database.Item("DBCentral").NewCommand(oSbSqlQuery.ToString)

        Catch ex As Exception
            If Not oDBCommand Is Nothing Then
                oDBCommand.Dispose()
                oDBCommand = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oSbSqlQuery = Nothing
        End Try
        Return oDBCommand
    End Function

    Public Function dbCmdSelectExpediente_Codigo_Archivo(ByVal iIdExpediente As String) As IDbCommand
        ' Returns EXPEDIENTE_CODIGO_ARCHIVO for an expedient id passed as text.
        ' dbCmdSelectCodigoArchivoExpediente builds the same SELECT from an Integer id with no
        ' text conversion.
        Dim oSbSqlQuery As StringBuilder
        Dim oDBCommand As IDbCommand = Nothing

        Try
            oSbSqlQuery = New StringBuilder(149)
            oSbSqlQuery.Append("SELECT ")
            oSbSqlQuery.Append("EXPEDIENTE_CODIGO_ARCHIVO ")
            oSbSqlQuery.Append("FROM ")
            oSbSqlQuery.Append("EXPEDIENTES ")
            oSbSqlQuery.Append("WHERE ")
            oSbSqlQuery.Append("ID_EXPEDIENTE ")
            oSbSqlQuery.Append("= ")
            oSbSqlQuery.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(iIdExpediente)))
            oDBCommand = Database.Item("DBCentral").NewCommand(oSbSqlQuery.ToString)

        Catch ex As Exception
            If Not oDBCommand Is Nothing Then
                oDBCommand.Dispose()
                oDBCommand = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oSbSqlQuery = Nothing
        End Try
        Return oDBCommand
    End Function

#End Region
#End Region
#Region "Generar Registro"
#Region "Seleccionar."
    'Obtiene el código de un expediente.
    Friend Function dbCmdSelectCodigoExpediente(ByVal iIdExpediente As Integer) As IDbCommand
        ' Integer-typed counterpart of dbCmdSelectExpediente_Codigo, with the same column and
        ' filter. The id goes straight to FromNumber, so this version has no parsing step that
        ' could fail.
        Dim oSbSqlCommand As StringBuilder
        Dim oDBCommand As IDbCommand = Nothing

        Try
            oSbSqlCommand = New StringBuilder(218)
            oSbSqlCommand.Append("SELECT Expediente_Codigo ")
            oSbSqlCommand.Append("FROM Expedientes ")
            oSbSqlCommand.Append("WHERE Id_Expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            oDBCommand = Database.Item("DBCentral").NewCommand(oSbSqlCommand.ToString)

        Catch ex As Exception
            If Not oDBCommand Is Nothing Then
                oDBCommand.Dispose()
                oDBCommand = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oSbSqlCommand = Nothing
        End Try
        Return oDBCommand
    End Function

    'Obtiene el código del archivo del expediente.
    Friend Function dbCmdSelectCodigoArchivoExpediente(ByVal iIdExpediente As Integer) As IDbCommand
        ' Integer-typed counterpart of dbCmdSelectExpediente_Codigo_Archivo, returning
        ' Expediente_Codigo_Archivo for one expedient id.
        Dim oSbSqlCommand As StringBuilder
        Dim oDBCommand As IDbCommand = Nothing

        Try
            oSbSqlCommand = New StringBuilder(218)
            oSbSqlCommand.Append("SELECT Expediente_Codigo_Archivo ")
            oSbSqlCommand.Append("FROM Expedientes ")
            oSbSqlCommand.Append("WHERE Id_Expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            oDBCommand = Database.Item("DBCentral").NewCommand(oSbSqlCommand.ToString)

        Catch ex As Exception
            If Not oDBCommand Is Nothing Then
                oDBCommand.Dispose()
                oDBCommand = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oSbSqlCommand = Nothing
        End Try
        Return oDBCommand
    End Function

    'Obtiene el siguiente número de orden anual del libro de ordenes.
    Public Function dbCmdSelectSiguienteNumOrdAnualLOrdenes() As IDbCommand
        ' Dispatches on the provider of the DBCentral connection because the two variants use
        ' different SQL. For any provider other than SqlServer or OleDB neither branch runs and
        ' Nothing is returned, so callers have to handle a null command. This dispatcher has no
        ' Try block, so errors from the variants pass through as they are thrown.
        Dim oDBCommand As IDbCommand = Nothing
        If Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer Then
            oDBCommand = dbCmdSelectSiguienteNumOrdAnualLOrdenesSqlServer()
        ElseIf Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.OleDB Then
            oDBCommand = dbCmdSelectSiguienteNumOrdAnualLOrdenesOleDB()
        End If
        Return oDBCommand
    End Function

    'Obtiene el número de orden anual del año actual del libro de órdenes.
    Public Function dbCmdSelectSiguienteNumOrdAnualLOrdenesSqlServer() As IDbCommand
        ' Keeps only rows whose Fecha_Expedicion falls in the current year, using SQL Server's
        ' DatePart(yyyy, ...), and returns MAX(num_ord_anual). If no row exists for that year the
        ' aggregate still returns one row, holding NULL, which the caller reads as DBNull.
        Dim oSbSqlQuery As StringBuilder
        Dim oDBCommand As IDbCommand = Nothing
        Dim dFechaInicio As String = Nothing
        Dim dFechaFin As String = Nothing

        Try
            oSbSqlQuery = New StringBuilder(120)
            oSbSqlQuery.Append("SELECT max ( num_ord_anual ) ")
            oSbSqlQuery.Append("FROM libro_ordenes ")
            ' Now.Year is appended as a bare integer, so for a current year Y the clause reads
            ' "DatePart(yyyy,Fecha_Expedicion)= Y". The year comes from the clock of the machine
            ' running this code, not from the database.
            oSbSqlQuery.Append("WHERE DatePart(yyyy,Fecha_Expedicion)= " & Now.Year & " ")
            oDBCommand = Database.Item("DBCentral").NewCommand(oSbSqlQuery.ToString)

            ' Return sits inside Try, and the returned value is captured before Finally runs.
            ' Setting oDBCommand to Nothing in Finally therefore does not null the command the
            ' caller receives.
            Return oDBCommand
        Catch ex As Exception
            If Not oDBCommand Is Nothing Then
                oDBCommand.Dispose()
                oDBCommand = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oSbSqlQuery = Nothing
            oDBCommand = Nothing
            dFechaInicio = Nothing
            dFechaFin = Nothing
        End Try
    End Function

    'Obtiene el número de orden anual del año actual del libro de órdenes.
    Public Function dbCmdSelectSiguienteNumOrdAnualLOrdenesOleDB() As IDbCommand
        ' This OleDB variant avoids DatePart and filters Fecha_Expedicion into a half-open range
        ' of dates built by FromDateTime. It returns MIN(num_ord_anual) over rows whose
        ' num_ord_anual is negative, so non-negative numbers play no part. When the year has no
        ' negative value, the single result is NULL. Its aggregate and filter differ from the SQL
        ' Server variant's MAX over every row of the year.
        Dim oSbSqlQuery As StringBuilder
        Dim oDBCommand As IDbCommand = Nothing
        Dim dFechaInicio As Date
        Dim dFechaFin As Date

        Try
            ' Day and month are both 01, so the string parses to 1 January whatever the culture's
            ' day and month order. AddYears(1) then gives 1 January of the following year as the
            ' exclusive upper bound.
            dFechaInicio = CDate("01/01/" & Now.Year.ToString)
            dFechaFin = dFechaInicio.AddYears(1)

            oSbSqlQuery = New StringBuilder(120)
            oSbSqlQuery.Append("SELECT min ( num_ord_anual ) ")
            oSbSqlQuery.Append("FROM libro_ordenes ")
            ' The "=" OR ">" pair acts like ">=" on the start date, making the lower bound
            ' inclusive. The "<" below keeps the upper bound exclusive, so a row stamped late on
            ' 31 December is still counted and one at midnight on 1 January of the next year is
            ' not.
            oSbSqlQuery.Append("WHERE (fecha_expedicion = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dFechaInicio) & " ")
            oSbSqlQuery.Append(" OR fecha_expedicion > " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dFechaInicio) & ") ")
            oSbSqlQuery.Append("AND fecha_expedicion< " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dFechaFin) & " ")
            oSbSqlQuery.Append(" AND num_ord_anual<0 ")
            oDBCommand = Database.Item("DBCentral").NewCommand(oSbSqlQuery.ToString)

        Catch ex As Exception
            If Not oDBCommand Is Nothing Then
                oDBCommand.Dispose()
                oDBCommand = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oSbSqlQuery = Nothing
        End Try
        Return oDBCommand
    End Function

#End Region
#End Region
#Region "Generar libro de ordenes"
#Region "INSERT"

    'Genera una nueva Orden en el libro de ordenes de un expediente.
    Public Function dbCmdInsertLibroOrdenes(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdOrden As Integer, ByVal iNumOrdenAnual As Integer, ByVal iNumOrdenLO As Integer, ByVal iNumOrdenLOActivos As Integer, ByVal sCodigoBase As String, ByVal sTitulo As String, ByVal dFechaInicioObra As Date, ByVal dFechaLicencia As Date, ByVal sAparejador As String, ByVal sConstructor As String, ByVal sArquitecto As String, ByVal sPropietario As String, ByVal sCoordinadorSS As String, ByVal sProyectista As String, ByVal iImpresion As Integer, ByVal iEstado As TiposEstadosLibroOrdenes, ByVal iIdTipoFormato As Integer, ByVal sMotivoSolicitud As String, ByVal oAuditValues() As Object) As IDbCommand
        ' Builds a single INSERT into Libro_Ordenes. The column list and the VALUES list are
        ' positional, so any new column must go at the same position in both. The SQL order is not
        ' the parameter order: Id_Orden comes first and Id_Tipo_Formato comes before Titulo.
        Dim oSbSqlQuery As StringBuilder
        Dim oDBCommand As IDbCommand = Nothing
        Dim sAuditInsertInto As String
        Dim sAuditInsertValues As String

        Try
            sAuditInsertInto = ""
            sAuditInsertValues = ""

            ' Both audit fragments stay empty strings unless the audit module reports the columns
            ' are present. This lets the same statement work on schemas with and without audit
            ' columns.
            If Generic.Databases.Audit.IsAuditColumnsPresent Then

                ' The column-name fragment is appended right after Fecha_Final, and the value
                ' fragment right after the closing NULL of VALUES. Their column and value counts
                ' therefore have to agree.
                sAuditInsertInto = Generic.Databases.Audit.GetSqlInsertIntoStringForAuditColumns()
                sAuditInsertValues = Generic.Databases.Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)

            End If

            oSbSqlQuery = New StringBuilder(935)
            oSbSqlQuery.Append("INSERT INTO Libro_Ordenes (Id_Orden, id_expediente, id_documento, Num_Ord_Anual, Orden, Orden_Activos, Id_Tipo_Formato, Titulo, Fecha_Expedicion, Fecha_Inicio_Obra, Fecha_Licencia, Aparejador, Constructor, ")
            oSbSqlQuery.Append("Arquitecto, Propietario, Coordinador_SS, Proyectista, Impresion, Codigo_Base, Fecha_Recepcion_TORTAFEN, Estado, Motivo_Solicitud, Fecha_Final " & sAuditInsertInto)
            oSbSqlQuery.Append(") VALUES (")
            ' The order id is supplied by the caller and written as-is, because nothing here
            ' generates it.
            oSbSqlQuery.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdOrden))
            oSbSqlQuery.Append(", ")
            oSbSqlQuery.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oSbSqlQuery.Append(", ")
            oSbSqlQuery.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            oSbSqlQuery.Append(", ")
            oSbSqlQuery.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iNumOrdenAnual))
            oSbSqlQuery.Append(", ")
            oSbSqlQuery.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iNumOrdenLO))
            oSbSqlQuery.Append(", ")
            oSbSqlQuery.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iNumOrdenLOActivos))
            oSbSqlQuery.Append(", ")
            ' Id_Tipo_Formato sits before Titulo in the column list, which is why iIdTipoFormato
            ' is appended here even though it comes late among the parameters.
            oSbSqlQuery.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoFormato))
            oSbSqlQuery.Append(", ")
            oSbSqlQuery.Append(Database.Item("DBCentral").QueryLiteral.FromString(sTitulo))
            oSbSqlQuery.Append(", ")
            ' Fecha_Expedicion is always this process's current date and time, not a parameter. It
            ' is also the column the yearly order-number queries filter on, so a new row counts
            ' towards the year in which it is inserted.
            oSbSqlQuery.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            oSbSqlQuery.Append(", ")
            oSbSqlQuery.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dFechaInicioObra))
            oSbSqlQuery.Append(", ")
            oSbSqlQuery.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dFechaLicencia))
            oSbSqlQuery.Append(", ")
            oSbSqlQuery.Append(Database.Item("DBCentral").QueryLiteral.FromString(sAparejador))
            oSbSqlQuery.Append(", ")
            oSbSqlQuery.Append(Database.Item("DBCentral").QueryLiteral.FromString(sConstructor))
            oSbSqlQuery.Append(", ")
            oSbSqlQuery.Append(Database.Item("DBCentral").QueryLiteral.FromString(sArquitecto))
            oSbSqlQuery.Append(", ")
            oSbSqlQuery.Append(Database.Item("DBCentral").QueryLiteral.FromString(sPropietario))
            oSbSqlQuery.Append(", ")
            oSbSqlQuery.Append(Database.Item("DBCentral").QueryLiteral.FromString(sCoordinadorSS))
            oSbSqlQuery.Append(", ")
            oSbSqlQuery.Append(Database.Item("DBCentral").QueryLiteral.FromString(sProyectista))
            oSbSqlQuery.Append(", ")
            oSbSqlQuery.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iImpresion))
            oSbSqlQuery.Append(", ")
            oSbSqlQuery.Append(Database.Item("DBCentral").QueryLiteral.FromString(sCodigoBase))
            ' Fecha_Recepcion_TORTAFEN starts as NULL on insert.
            oSbSqlQuery.Append(", NULL ")
            oSbSqlQuery.Append(", ")
            ' The state enum is stored as its underlying Integer value.
            oSbSqlQuery.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(CInt(iEstado)))
            oSbSqlQuery.Append(", ")
            oSbSqlQuery.Append(Database.Item("DBCentral").QueryLiteral.FromString(sMotivoSolicitud))
            ' Fecha_Final also starts as NULL. New rows therefore pass the "Fecha_Final IS NULL"
            ' filter in dbCmdSelectLibrosOrdenesColegiado until something sets that column.
            oSbSqlQuery.Append(", NULL ")
            oSbSqlQuery.Append(sAuditInsertValues)
            oSbSqlQuery.Append(") ")
            oDBCommand = Database.Item("DBCentral").NewCommand(oSbSqlQuery.ToString)

        Catch ex As Exception
            If Not oDBCommand Is Nothing Then
                oDBCommand.Dispose()
                oDBCommand = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oSbSqlQuery = Nothing
        End Try
        Return oDBCommand
    End Function

#End Region
#Region "SELECT"
    'Obtiene las Ordenes del Libro de Ordenes
    Public Function dbCmdSelectLibroOrdenes(ByVal iIdExpediente As Integer) As IDbCommand
        ' Lists every order of one expedient together with any archived files attached to it.
        ' Archivos_Proteccion is inner-joined to the file-category rows, and that result is
        ' right-outer-joined to Libro_Ordenes. An order with no files still appears once with null
        ' file columns, and an order with three files appears as three rows. Rows come newest
        ' order first, and the files inside one order come in ascending aclo.Orden, so consecutive
        ' rows can be grouped by Id_Orden.
        Dim oSbSqlQuery As StringBuilder
        Dim oDBCommand As IDbCommand = Nothing

        Try
            oSbSqlQuery = New StringBuilder(120)
            ' Orden exists in both Libro_Ordenes and the file-category table. The aliases
            ' Orden_Archivo and OrdenLO are what keep the two apart when columns are read by name.
            oSbSqlQuery.Append("SELECT lo.Id_Orden, Id_Expediente, Num_Ord_Anual, Titulo, Fecha_Expedicion, Fecha_Inicio_Obra, Aparejador, Constructor, Arquitecto, Propietario, Estado, Fecha_Final, aclo.Id_Archivo, ")
            oSbSqlQuery.Append("aclo.Orden AS Orden_Archivo, Pagina_Inicial, Pagina_Final, Fecha_Licencia, Fecha_Recepcion_TORTAFEN, Fecha_Finalizacion, Coordinador_SS, Codigo_Base, lo.Orden AS OrdenLO, ")
            oSbSqlQuery.Append("Orden_Activos, Motivo_Solicitud, Impresion, Archivos_Proteccion.CVE AS Codigo, lo.Motivo_Anulacion, Proyectista, Id_Documento, Id_Tipo_Formato ")
            oSbSqlQuery.Append("FROM Archivos_Proteccion INNER JOIN ")
            oSbSqlQuery.Append("Archivos_Categorias_Libro_Ordenes AS aclo ON Archivos_Proteccion.Id_Archivo = aclo.Id_Archivo RIGHT OUTER JOIN Libro_Ordenes AS lo ON aclo.Id_Orden = lo.Id_Orden ")
            oSbSqlQuery.Append("WHERE Id_Expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oSbSqlQuery.Append(" ORDER BY lo.Orden DESC, aclo.Orden")
            oDBCommand = Database.Item("DBCentral").NewCommand(oSbSqlQuery.ToString)

            Return oDBCommand
        Catch ex As Exception
            If Not oDBCommand Is Nothing Then
                oDBCommand.Dispose()
                oDBCommand = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oSbSqlQuery = Nothing
            oDBCommand = Nothing
        End Try
    End Function

    'Obtiene las Incidencias del Libro de Incidencias
    Public Function dbCmdSelectLibroIncidencias(ByVal iIdExpediente As Integer) As IDbCommand
        ' Uses the same structure as the order-book query, but over Libro_Incidencias and
        ' Archivos_Categorias_Libro_Incidencias. The right outer join keeps incidents that have no
        ' files. Rows come newest incident first, with each incident's files in ascending order.
        Dim oSbSqlQuery As StringBuilder
        Dim oDBCommand As IDbCommand = Nothing

        Try
            oSbSqlQuery = New StringBuilder(120)
            oSbSqlQuery.Append("SELECT li.Id_Incidencia, Id_Expediente, Id_Documento, Num_Ord_Anual, Titulo,  Autor_Plan_Seguridad, Constructor, Direccion_Facultativa, Propietario, Estado, Fecha_Final, ")
            ' The incident's own Orden is returned as OrdenLI and the file order as Orden_Archivo,
            ' so the two columns can be told apart by name.
            oSbSqlQuery.Append("acli.Id_Archivo, acli.Orden AS Orden_Archivo, Pagina_Inicial, Pagina_Final,Fecha_Presentacion, Fecha_Aprobacion, Fecha, CoordinadorSS, Autoridad_Laboral_Receptora, Codigo_Base, li.Orden AS OrdenLI, ")
            oSbSqlQuery.Append("Orden_Activos, Motivo_Solicitud, Impresion, Archivos_Proteccion.CVE AS Codigo, li.Motivo_Anulacion, Proyectista, Id_Tipo_Formato, Colegio, Delegacion, ")
            oSbSqlQuery.Append("Oficina_Supervision, CoordinadorSS_Proyecto, AutorSS_Proyecto, Director_Ejecucion ")
            oSbSqlQuery.Append("FROM Archivos_Proteccion INNER JOIN ")
            oSbSqlQuery.Append("Archivos_Categorias_Libro_Incidencias AS acli ON Archivos_Proteccion.Id_Archivo = acli.Id_Archivo ")
            oSbSqlQuery.Append("RIGHT OUTER JOIN Libro_Incidencias AS li ON acli.Id_Incidencia = li.Id_Incidencia ")
            oSbSqlQuery.Append("WHERE Id_Expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oSbSqlQuery.Append(" ORDER BY li.Orden DESC, acli.Orden")
            oDBCommand = Database.Item("DBCentral").NewCommand(oSbSqlQuery.ToString)

            Return oDBCommand

        Catch ex As Exception
            If Not oDBCommand Is Nothing Then
                oDBCommand.Dispose()
                oDBCommand = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oSbSqlQuery = Nothing
            oDBCommand = Nothing
        End Try
    End Function

    'Obtiene los libro de ordenes de los expedientes de un colegiado.
    Public Function dbCmdSelectLibrosOrdenesColegiado(ByVal iIdColegiado As Integer, ByVal dFechaInicio As Date) As IDbCommand
        ' Finds the order books of expedients where a given colegiado signed a document, either
        ' personally (Documentos_Colegiados) or through a society
        ' (Documentos_Colegiados_Sociedades). Both branches require Firma = 1 and keep only books
        ' whose Fecha_Final is NULL. UNION merges the branches and drops duplicate rows, so a book
        ' reached through both paths appears once.
        Dim oSbSqlQuery As StringBuilder
        Dim oDBCommand As IDbCommand = Nothing

        Try
            oSbSqlQuery = New StringBuilder(120)
            oSbSqlQuery.Append("SELECT DISTINCT Expedientes.Expediente_Codigo, Expedientes.Id_Expediente, Libro_Ordenes.Titulo, Libro_Ordenes.Orden_Activos, Libro_Ordenes.Fecha_Expedicion ")
            oSbSqlQuery.Append("FROM Documentos INNER JOIN ")
            oSbSqlQuery.Append("Expedientes ON Documentos.Id_Expediente = Expedientes.Id_Expediente INNER JOIN ")
            oSbSqlQuery.Append("Documentos_Colegiados ON Documentos.Id_Expediente = Documentos_Colegiados.Id_Expediente AND ")
            oSbSqlQuery.Append("Documentos.Id_Documento = Documentos_Colegiados.Id_Documento INNER JOIN ")
            oSbSqlQuery.Append("ARQ_Colegiados ON Documentos_Colegiados.Id_Colegiado = ARQ_Colegiados.Id_Colegiado INNER JOIN ")
            oSbSqlQuery.Append("Libro_Ordenes ON Expedientes.Id_Expediente = Libro_Ordenes.Id_Expediente ")
            ' The match is on Id_Colegiado_Actual rather than Id_Colegiado. A document linked to
            ' any colegiado row whose current id equals iIdColegiado is therefore included.
            oSbSqlQuery.Append("WHERE ARQ_Colegiados.Id_Colegiado_Actual = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado))
            oSbSqlQuery.Append(" AND Documentos_Colegiados.Firma = 1 AND Libro_Ordenes.Fecha_Final IS NULL ")
            ' Passing the default Date value (Nothing) skips the date filter, and any other date
            ' keeps only books expedited on or after it. The same test is repeated in the second
            ' branch; without it, the two halves of the UNION would filter differently.
            If Not dFechaInicio.Equals(Nothing) Then oSbSqlQuery.Append("AND Libro_Ordenes.Fecha_Expedicion >= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dFechaInicio))

            ' UNION, as opposed to UNION ALL, removes rows that appear in both branches.
            oSbSqlQuery.Append(" UNION ")

            oSbSqlQuery.Append("SELECT DISTINCT Expedientes.Expediente_Codigo, Expedientes.Id_Expediente, Libro_Ordenes.Titulo, Libro_Ordenes.Orden_Activos, Libro_Ordenes.Fecha_Expedicion ")
            oSbSqlQuery.Append("FROM Documentos INNER JOIN ")
            oSbSqlQuery.Append("Expedientes ON Documentos.Id_Expediente = Expedientes.Id_Expediente INNER JOIN ")
            oSbSqlQuery.Append("Documentos_Colegiados_Sociedades ON Documentos.Id_Expediente = Documentos_Colegiados_Sociedades.Id_Expediente AND ")
            oSbSqlQuery.Append("Documentos.Id_Documento = Documentos_Colegiados_Sociedades.Id_Documento INNER JOIN ")
            oSbSqlQuery.Append("ARQ_Colegiados ON Documentos_Colegiados_Sociedades.Id_Colegiado = ARQ_Colegiados.Id_Colegiado INNER JOIN ")
            oSbSqlQuery.Append("Libro_Ordenes ON Expedientes.Id_Expediente = Libro_Ordenes.Id_Expediente ")
            oSbSqlQuery.Append("WHERE ARQ_Colegiados.Id_Colegiado_Actual = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado))
            oSbSqlQuery.Append(" AND Documentos_Colegiados_Sociedades.Firma = 1 AND Libro_Ordenes.Fecha_Final IS NULL ")
            If Not dFechaInicio.Equals(Nothing) Then oSbSqlQuery.Append("AND Libro_Ordenes.Fecha_Expedicion >= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dFechaInicio))
            ' A single ORDER BY after the last branch sorts the whole combined result, newest
            ' expedition date first.
            oSbSqlQuery.Append("ORDER BY Libro_Ordenes.Fecha_Expedicion DESC")
            oDBCommand = Database.Item("DBCentral").NewCommand(oSbSqlQuery.ToString)

            Return oDBCommand
        Catch ex As Exception
            If Not oDBCommand Is Nothing Then
                oDBCommand.Dispose()
                oDBCommand = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oSbSqlQuery = Nothing
            oDBCommand = Nothing
        End Try
    End Function

#End Region
#Region "UPDATE"

    'Actualiza el estado de la orden expedida.
    Friend Function dbCmdUpdateEstadolibroOrdenes(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iEstado As TiposEstadosLibroOrdenes, ByVal sMotivoAnulacion As String, ByVal oAuditUpdate() As Object) As IDbCommand
        ' Sets the state of order-book rows for one expedient and document. Every row matching
        ' both ids is updated, not just a single order.
        Dim oSbSqlCommand As StringBuilder
        Dim oDBCommand As IDbCommand = Nothing
        Dim sAuditUpdate As String

        Try
            oSbSqlCommand = New StringBuilder(153)

            sAuditUpdate = ""

            ' The audit SET fragment is added only when audit columns exist. It goes after the
            ' optional Motivo_Anulacion assignment and before the WHERE clause.
            If Generic.Databases.Audit.IsAuditColumnsPresent Then

                sAuditUpdate = Generic.Databases.Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditUpdate)

            End If


            oSbSqlCommand.Append("UPDATE Libro_Ordenes SET ")
            oSbSqlCommand.Append(" Estado = " & Database.Item("DBCentral").QueryLiteral.FromNumber(CInt(iEstado)) & " ")
            ' An empty reason leaves Motivo_Anulacion untouched instead of blanking it. In Visual
            ' Basic, Nothing compares equal to "" here, so a null reason is skipped as well.
            If sMotivoAnulacion <> "" Then
                oSbSqlCommand.Append(", Motivo_Anulacion = " & Database.Item("DBCentral").QueryLiteral.FromString(sMotivoAnulacion) & " ")
            End If
            oSbSqlCommand.Append(sAuditUpdate)
            oSbSqlCommand.Append("WHERE id_expediente = ")
            oSbSqlCommand.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oSbSqlCommand.Append(" AND id_documento = ")
            oSbSqlCommand.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            oDBCommand = Database.Item("DBCentral").NewCommand(oSbSqlCommand.ToString)

        Catch ex As Exception
            If Not oDBCommand Is Nothing Then
                oDBCommand.Dispose()
                oDBCommand = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oSbSqlCommand = Nothing
        End Try
        Return oDBCommand
    End Function
#End Region
#End Region
End Module
