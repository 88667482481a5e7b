' Builds IDbCommand objects for the DBCentral database by assembling SQL text. The statements
' cover configuration lookups, generic single-column selects, phone and mail links of entities,
' geographic area names, bank accounts and object addresses. Each builder assembles its statement
' in a StringBuilder, formats parameter values through DBCentral's QueryLiteral helpers
' (FromNumber, FromString, FromDateTime, FromBoolean) and passes the finished text to NewCommand
' without running it. Audit fragments, table names, column names and raw filter conditions passed
' in as strings are spliced into the text exactly as given. When a builder fails, it writes the
' error through LogServer and throws LogSavedException, and the bank-account listing picks its SQL
' dialect from the provider DBCentral reports.
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server

Partial Public Module Consultas

#Region " Referencias a recursos "

#End Region

#Region " Funciones auxiliares "

    ''' <summary>
    ''' Selects the valor column of Configuracion_Servidor for one id_clave; because the key is a
    ''' Byte, only keys 0 to 255 can be requested.
    ''' </summary>
    Friend Function dbCmdSelectValorConfiguracionServidor(ByVal iIdClave As Byte) As IDbCommand

        Dim sbQuery As System.Text.StringBuilder

        Try

            ' The capacity given here is only the starting buffer size; longer text simply grows
            ' it, so the number does not limit the query.
            sbQuery = New System.Text.StringBuilder(251)
            sbQuery.Append("Select valor From Configuracion_Servidor ")
            sbQuery.Append("WHERE id_clave = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdClave))

            ' NewCommand only creates the command from the text; nothing here executes it or
            ' disposes it once it has been returned.
            Return Database.Item("DBCentral").NewCommand(sbQuery.ToString)

        Catch oExcepcion As Exception

            ' Shared failure path used by every builder: any command held in the function's
            ' implicit return variable is disposed and cleared before the error is logged.
            If Not dbCmdSelectValorConfiguracionServidor Is Nothing Then
                dbCmdSelectValorConfiguracionServidor.Dispose()
                dbCmdSelectValorConfiguracionServidor = Nothing
            End If

            ' LogSavedException is created with no arguments, so the original exception is not
            ' carried along; its details exist only in the server log file written here.
            LogServer.SaveErrorInLogFile(oExcepcion)
            Throw New LogSavedException

        Finally
            sbQuery = Nothing
        End Try

    End Function

#End Region

#Region " Configuración Cliente "

#End Region

#Region " Configuración Servidor "

#End Region

#Region " Tipos Canales Colegiados "

#End Region


#Region " Tablas de Valores "

    ''' <summary>
    ''' Reads one column from any table. Table and column names are inserted verbatim and only
    ''' sFiltro is quoted, through FromString. Example: ("t", "c", "k", "7") gives Select c FROM t
    ''' WHERE k = followed by the string literal for 7.
    ''' </summary>
    Friend Function dbCmdSelectValorCampoEnTabla(ByVal sTabla As String,
                                                  ByVal sCampo As String,
                                                  ByVal sCampoFiltro As String,
                                                  ByVal sFiltro As String) As IDbCommand

        Dim sbQuery As System.Text.StringBuilder

        Try

            sbQuery = New System.Text.StringBuilder

            sbQuery.Append(" Select " & sCampo & " ")
            sbQuery.Append("FROM " & sTabla & " ")
            ' VB compares a Nothing string as equal to "", so Nothing in either filter argument
            ' also drops the WHERE clause and the command returns every row of the table.
            If sFiltro <> "" And sCampoFiltro <> "" Then sbQuery.Append("WHERE " & sCampoFiltro & " = " & Database.Item("DBCentral").QueryLiteral.FromString(sFiltro))

            Return Database.Item("DBCentral").NewCommand(sbQuery.ToString)

        Catch oExcepcion As Exception

            If Not dbCmdSelectValorCampoEnTabla Is Nothing Then
                dbCmdSelectValorCampoEnTabla.Dispose()
                dbCmdSelectValorCampoEnTabla = Nothing
            End If

            LogServer.SaveErrorInLogFile(oExcepcion)
            Throw New LogSavedException

        Finally
            sbQuery = Nothing
        End Try

    End Function

    ' Añadimos método sobrecargado
    Friend Function dbCmdSelectValorCampoEnTabla(ByVal sTabla As String,
                                                  ByVal sCampo As String,
                                                  ByVal sFiltro As String) As IDbCommand

        Dim sbQuery As System.Text.StringBuilder

        Try

            sbQuery = New System.Text.StringBuilder

            sbQuery.Append(" Select " & sCampo & " ")
            sbQuery.Append("FROM " & sTabla & " ")
            ' In this overload sFiltro is a complete condition appended raw after WHERE, with no
            ' quoting, so the caller must pass valid SQL such as a = 1 And b = 2; an empty or
            ' Nothing sFiltro selects the whole table.
            If sFiltro <> "" Then sbQuery.Append(" WHERE " & sFiltro & "")

            Return Database.Item("DBCentral").NewCommand(sbQuery.ToString)

        Catch oExcepcion As Exception

            If Not dbCmdSelectValorCampoEnTabla Is Nothing Then
                dbCmdSelectValorCampoEnTabla.Dispose()
                dbCmdSelectValorCampoEnTabla = Nothing
            End If

            LogServer.SaveErrorInLogFile(oExcepcion)
            Throw New LogSavedException

        Finally
            sbQuery = Nothing
        End Try

    End Function

#End Region

#Region " Telefonos de empresas "

    ''' <summary>
    ''' Links an entity to a mail id in datos_entidades_entidades_mail, with fecha_inicial set from
    ''' Now and fecha_final written as Null.
    ''' </summary>
    Friend Function dbCmdInsertDatosEntidadesEntidadesMails(ByVal iIdEntidad As Integer, ByVal iIdMail As Integer, ByVal iIdTipoMail As Integer, ByVal iMandarAvisoMail As Integer, ByVal sAuditInsertInto As String, ByVal sAuditInsertValues As String) As IDbCommand

        Dim sbQuery As System.Text.StringBuilder

        Try

            sbQuery = New System.Text.StringBuilder(544)
            sbQuery.Append("INSERT INTO datos_entidades_entidades_mail ( id_entidad ")
            ' The audit column list is appended straight after mandar_aviso, and the audit value
            ' list straight after the last value, with no comma added. Each must therefore be
            ' empty or begin with its own comma, and both must name the same columns in the same
            ' order.
            sbQuery.Append(", id_mail, id_tipo_mail, fecha_inicial, fecha_final, mandar_aviso " & sAuditInsertInto & " ")
            sbQuery.Append(") VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
            sbQuery.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdMail) & " ")
            sbQuery.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoMail) & " ")
            ' Now is read when the command is built, not when it runs, so a command executed later
            ' still records the build time.
            sbQuery.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
            sbQuery.Append(", Null ")
            sbQuery.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iMandarAvisoMail) & " ")
            sbQuery.Append(" " & sAuditInsertValues & " ) ")

            Return Database.Item("DBCentral").NewCommand(sbQuery.ToString)

        Catch oExcepcion As Exception

            If Not dbCmdInsertDatosEntidadesEntidadesMails Is Nothing Then
                dbCmdInsertDatosEntidadesEntidadesMails.Dispose()
                dbCmdInsertDatosEntidadesEntidadesMails = Nothing
            End If

            LogServer.SaveErrorInLogFile(oExcepcion)
            Throw New LogSavedException

        Finally
            sbQuery = Nothing
        End Try

    End Function

#End Region

#Region " betatest "
    ''' <summary>
    ''' Inserts a phone row whose id_telefono is supplied by the caller, not generated here; the
    ''' number itself is quoted through FromString and the audit fragments follow the same
    ''' leading-comma rule as the mail link insert.
    ''' </summary>
    Friend Function dbCmdInsertDatosEntidadesTelefonos(ByVal iIdTelefono As Integer, ByVal sTelefono As String, ByVal sAuditInsertInto As String, ByVal sAuditInsertValues As String) As IDbCommand

        Dim sbQuery As System.Text.StringBuilder

        Try

            sbQuery = New System.Text.StringBuilder(324)
            sbQuery.Append("INSERT INTO datos_entidades_telefonos ( id_telefono , telefono " & sAuditInsertInto & " ")
            sbQuery.Append(") VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTelefono) & " ")
            sbQuery.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(sTelefono) & " ")
            sbQuery.Append(sAuditInsertValues & " ) ")

            Return Database.Item("DBCentral").NewCommand(sbQuery.ToString)

        Catch oExcepcion As Exception

            If Not dbCmdInsertDatosEntidadesTelefonos Is Nothing Then
                dbCmdInsertDatosEntidadesTelefonos.Dispose()
                dbCmdInsertDatosEntidadesTelefonos = Nothing
            End If

            LogServer.SaveErrorInLogFile(oExcepcion)
            Throw New LogSavedException

        Finally
            sbQuery = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Updates one phone row by id. The SET list always begins by assigning id_telefono its own
    ''' value, which keeps the list non-empty even when the phone number is left out.
    ''' </summary>
    Friend Function dbCmdUpdateDatosEntidadesTelefonos(ByVal iIdTelefono As Integer, ByVal sTelefono As String, ByVal sAuditUpdateString As String) As IDbCommand

        Dim sbQuery As System.Text.StringBuilder

        Try

            sbQuery = New System.Text.StringBuilder(289)
            sbQuery.Append("UPDATE datos_entidades_telefonos Set id_telefono = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTelefono) & " ")

            ' Only Nothing skips the number; an empty string is still written as an empty literal.
            ' Example: (5, Nothing, "") yields Set id_telefono = 5 WHERE ( id_telefono = 5 ),
            ' using the numeric literals for 5.
            If Not sTelefono Is Nothing Then
                sbQuery.Append(" ,telefono = " & Database.Item("DBCentral").QueryLiteral.FromString(sTelefono) & " ")
            End If

            ' The audit text goes between the SET list and WHERE with nothing appended after it,
            ' so it must be empty or end with a space for WHERE to remain a separate word.
            sbQuery.Append(sAuditUpdateString)
            sbQuery.Append("WHERE ( id_telefono = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTelefono) & " ")
            sbQuery.Append(") ")

            Return Database.Item("DBCentral").NewCommand(sbQuery.ToString)

        Catch oExcepcion As Exception

            If Not dbCmdUpdateDatosEntidadesTelefonos Is Nothing Then
                dbCmdUpdateDatosEntidadesTelefonos.Dispose()
                dbCmdUpdateDatosEntidadesTelefonos = Nothing
            End If

            LogServer.SaveErrorInLogFile(oExcepcion)
            Throw New LogSavedException

        Finally
            sbQuery = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Phone counterpart of the mail link insert: same column order, fecha_inicial from Now at
    ''' build time, fecha_final Null, a mandar_aviso flag and the same audit fragment rules.
    ''' </summary>
    Friend Function dbCmdInsertDatosEntidadesEntidadesTelefonos(ByVal iIdEntidad As Integer, ByVal iIdTelefono As Integer, ByVal iIdTipoTelefono As Integer, ByVal iMandarAvisoTelefono As Integer, ByVal sAuditInsertInto As String, ByVal sAuditInsertValues As String) As IDbCommand

        Dim sbQuery As System.Text.StringBuilder

        Try

            sbQuery = New System.Text.StringBuilder(544)
            sbQuery.Append("INSERT INTO datos_entidades_entidades_telefonos ( id_entidad ")
            sbQuery.Append(", id_telefono , id_tipo_telefono , fecha_inicial , fecha_final , mandar_aviso " & sAuditInsertInto & " ")
            sbQuery.Append(") VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
            sbQuery.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTelefono) & " ")
            sbQuery.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoTelefono) & " ")
            sbQuery.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
            sbQuery.Append(", Null ")
            sbQuery.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iMandarAvisoTelefono) & " ")
            sbQuery.Append(" " & sAuditInsertValues & " ) ")

            Return Database.Item("DBCentral").NewCommand(sbQuery.ToString)

        Catch oExcepcion As Exception

            If Not dbCmdInsertDatosEntidadesEntidadesTelefonos Is Nothing Then
                dbCmdInsertDatosEntidadesEntidadesTelefonos.Dispose()
                dbCmdInsertDatosEntidadesEntidadesTelefonos = Nothing
            End If

            LogServer.SaveErrorInLogFile(oExcepcion)
            Throw New LogSavedException

        Finally
            sbQuery = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Changes only mandar_aviso. The match needs entity, phone and phone type together, and only
    ''' rows whose fecha_final is NULL, so links with an end date are left alone. A row just written
    ''' by dbCmdInsertDatosEntidadesEntidadesTelefonos qualifies because it starts with fecha_final
    ''' Null.
    ''' </summary>
    Friend Function dbCmdUpdateDatosEntidadesEntidadesTelefonos(ByVal iIdEntidad As Integer, ByVal iIdTelefono As Integer, ByVal iIdTipoTelefono As Integer, ByVal iMandarAviso As Integer, ByVal sAuditUpdateString As String) As IDbCommand

        Dim sbQuery As System.Text.StringBuilder

        Try

            sbQuery = New System.Text.StringBuilder(509)
            sbQuery.Append("UPDATE datos_entidades_entidades_telefonos Set mandar_aviso ")
            sbQuery.Append("= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iMandarAviso) & " ")
            ' Same placement and spacing rule for the audit text as in the phone update: it sits
            ' between the SET assignment and WHERE.
            sbQuery.Append(sAuditUpdateString)
            sbQuery.Append("WHERE ( id_entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
            sbQuery.Append(") And ( id_telefono = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTelefono) & " ")
            sbQuery.Append(") And ( id_tipo_telefono = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoTelefono) & " ")
            sbQuery.Append(") And ( fecha_final Is NULL ) ")


            Return Database.Item("DBCentral").NewCommand(sbQuery.ToString)

        Catch oExcepcion As Exception

            If Not dbCmdUpdateDatosEntidadesEntidadesTelefonos Is Nothing Then
                dbCmdUpdateDatosEntidadesEntidadesTelefonos.Dispose()
                dbCmdUpdateDatosEntidadesEntidadesTelefonos = Nothing
            End If

            LogServer.SaveErrorInLogFile(oExcepcion)
            Throw New LogSavedException

        Finally
            sbQuery = Nothing
        End Try

    End Function
#End Region

    ''' <summary>
    ''' Returns the nif of one entity. The id is appended through StringBuilder.Append as plain
    ''' integer text instead of QueryLiteral, so 42 produces WHERE ( id_entidad = 42 ).
    ''' </summary>
    Friend Function dbCmdSelectNIFDeEntidad(ByVal iIdentidad As Integer) As IDbCommand

        Dim sbQuery As System.Text.StringBuilder

        Try

            sbQuery = New System.Text.StringBuilder(162)
            sbQuery.Append("Select nif ")
            sbQuery.Append("FROM datos_entidades_entidades ")
            sbQuery.Append("WHERE ( id_entidad = ")
            sbQuery.Append(iIdentidad)
            sbQuery.Append(" ) ")

            Return Database.Item("DBCentral").NewCommand(sbQuery.ToString)

        Catch oExcepcion As Exception

            If Not dbCmdSelectNIFDeEntidad Is Nothing Then
                dbCmdSelectNIFDeEntidad.Dispose()
                dbCmdSelectNIFDeEntidad = Nothing
            End If

            LogServer.SaveErrorInLogFile(oExcepcion)
            Throw New LogSavedException

        Finally
            sbQuery = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Finds area ids by exact name within one ambit, reading names from
    ''' tipos_areas_geograficas_idiomas with id_idioma fixed to 1. A name shared by several areas of
    ''' that ambit returns several rows; an unknown name returns none.
    ''' </summary>
    Friend Function dbCmdSelectIdAreaDeNombreGeografico(ByVal sNombre As String, ByVal iIdTipoArea As Constantes.AmbitosAreasGeograficas) As IDbCommand

        Dim sbQuery As System.Text.StringBuilder

        Try

            sbQuery = New System.Text.StringBuilder(162)
            sbQuery.Append("Select t.id_area ")
            sbQuery.Append("FROM tipos_areas_geograficas t INNER JOIN tipos_areas_geograficas_idiomas ti On t.id_area=ti.id_Area ")
            sbQuery.Append(" WHERE ti.id_idioma=" & 1)
            ' The enum goes in as its underlying integer through CInt rather than through
            ' QueryLiteral.
            sbQuery.Append(" And id_ambito_area=" & CInt(iIdTipoArea))
            sbQuery.Append(" And Nombre=" & Database.Item("DBCentral").QueryLiteral.FromString(sNombre) & "")

            Return Database.Item("DBCentral").NewCommand(sbQuery.ToString)

        Catch oExcepcion As Exception

            If Not dbCmdSelectIdAreaDeNombreGeografico Is Nothing Then
                dbCmdSelectIdAreaDeNombreGeografico.Dispose()
                dbCmdSelectIdAreaDeNombreGeografico = Nothing
            End If

            LogServer.SaveErrorInLogFile(oExcepcion)
            Throw New LogSavedException

        Finally
            sbQuery = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Reverse of the previous lookup: for one id_area it returns the Nombre stored for id_idioma
    ''' 1. An area with no row in that language gives an empty result.
    ''' </summary>
    Friend Function dbCmdSelectNombreDeIdAreaGeografica(ByVal iIdArea As Integer) As IDbCommand

        Dim sbQuery As System.Text.StringBuilder

        Try

            sbQuery = New System.Text.StringBuilder(162)
            sbQuery.Append("Select Nombre ")
            sbQuery.Append("FROM tipos_areas_geograficas t INNER JOIN tipos_areas_geograficas_idiomas ti On t.id_area=ti.id_Area ")
            sbQuery.Append(" WHERE ti.id_idioma=" & 1)
            sbQuery.Append(" And ti.id_area=" & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdArea) & "")

            Return Database.Item("DBCentral").NewCommand(sbQuery.ToString)

        Catch oExcepcion As Exception

            If Not dbCmdSelectNombreDeIdAreaGeografica Is Nothing Then
                dbCmdSelectNombreDeIdAreaGeografica.Dispose()
                dbCmdSelectNombreDeIdAreaGeografica = Nothing
            End If

            LogServer.SaveErrorInLogFile(oExcepcion)
            Throw New LogSavedException

        Finally
            sbQuery = Nothing
        End Try

    End Function

#Region " Cuentas bancarias de colegiados "

    ''' <summary>
    ''' Finds the account number, bank name and office name a colegiado uses for one payment type.
    ''' Seven tables are joined by equality conditions in WHERE, and datos_entidades_organismos
    ''' appears twice: as Do for the office name and as db for the bank name.
    ''' </summary>
    Friend Function dbCmdSelectEntidadBancariaColegiado(ByVal iIdEntidadColegiado As Integer, ByVal iIdTipoPago As String, ByVal iidCanal As Integer, ByVal sCobroPago As String, ByVal iIdDelegacion As Integer) As IDbCommand

        Dim sbQuery As System.Text.StringBuilder

        Try

            sbQuery = New System.Text.StringBuilder(332)
            sbQuery.Append("Select d.id_pago,d.id_canal,d.cobro_pago,numero_entidad,numero_oficina,numero_dc,numero_cuenta, Cuenta_Completa,db.nombre As banco,Do.nombre As oficina")
            sbQuery.Append(" from   DATOS_ENTIDADES_Operaciones_Canales_Economicos d,datos_Entidades_cuentas_bancarias c, datos_entidades_Bancos b,")
            sbQuery.Append(" datos_entidades_Bancos_oficinas o, datos_entidades_organismos Do, datos_entidades_organismos db,arq_Colegiados a ")
            sbQuery.Append(" WHERE ")
            sbQuery.Append(" a.id_Entidad = d.id_entidad ")
            sbQuery.Append(" And d.id_cuenta=c.id_cuenta ")
            sbQuery.Append(" And c.id_entidad_oficina=o.id_entidad_oficina ")
            sbQuery.Append(" And o.id_entidad_banco=b.id_entidad_banco ")
            sbQuery.Append(" And o.id_entidad_oficina=Do.id_entidad ")
            sbQuery.Append(" And b.id_entidad_banco=db.id_entidad ")
            sbQuery.Append(" And a.id_entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidadColegiado) & " ")
            ' iIdTipoPago arrives as a String and is made numeric with CDbl. Non-numeric text
            ' throws InvalidCastException, which the Catch below logs and turns into
            ' LogSavedException.
            sbQuery.Append(" And d.id_pago = " & Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(iIdTipoPago)) & " ")
            ' Optional filters: an empty sCobroPago, iIdDelegacion = -1 or iidCanal = -1 each
            ' leave that condition out. Example: (10, "2", 3, "", -1) keeps the entity and
            ' payment-type conditions, adds only d.id_canal = 3, and applies no cobro_pago or
            ' delegacion filter.
            If sCobroPago <> "" Then sbQuery.Append(" And d.cobro_pago = " & Database.Item("DBCentral").QueryLiteral.FromString(sCobroPago) & " ")
            If Not iIdDelegacion = -1 Then sbQuery.Append(" And d.id_delegacion = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDelegacion) & " ")
            If Not iidCanal = -1 Then sbQuery.Append(" And d.id_canal = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iidCanal) & " ")
            ' Only operations with no end date or an end date not yet passed are kept; Now is
            ' fixed at build time, and >= still admits an operation ending exactly at that moment.
            sbQuery.Append(" And (d.Fecha_Final Is null Or d.Fecha_final>= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " )")

            Return Database.Item("DBCentral").NewCommand(sbQuery.ToString)

        Catch oExcepcion As Exception

            If Not dbCmdSelectEntidadBancariaColegiado Is Nothing Then
                dbCmdSelectEntidadBancariaColegiado.Dispose()
                dbCmdSelectEntidadBancariaColegiado = Nothing
            End If

            LogServer.SaveErrorInLogFile(oExcepcion)
            Throw New LogSavedException

        Finally
            sbQuery = Nothing
        End Try

    End Function

#End Region

#Region " en realidad es de cuentas bancarias "

#Region " Consultas "

    ''' <summary>
    ''' Picks the dialect-specific account list for the provider DBCentral reports. For a provider
    ''' other than SqlServer or OleDB neither branch runs and the function returns Nothing, so the
    ''' caller gets no command and no exception.
    ''' </summary>
    Friend Function dbCmdSelectEntidadCuentas(ByVal iIdEntidad As Integer) As IDbCommand

        If Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer Then
            dbCmdSelectEntidadCuentas = dbCmdSelectEntidadCuentasSqlServer(iIdEntidad)
        ElseIf Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.OleDB Then
            dbCmdSelectEntidadCuentas = dbCmdSelectEntidadCuentasOleDB(iIdEntidad)
        End If

    End Function

    ''' <summary>
    ''' SQL Server form of an entity's account list. Numero_Entidad and Numero_Oficina are cut from
    ''' cuenta_Completa as characters 1-4 and 5-8, so a cuenta_Completa beginning 12345678 gives
    ''' 1234 and 5678.
    ''' </summary>
    Friend Function dbCmdSelectEntidadCuentasSqlServer(ByVal iIdEntidad As Integer) As IDbCommand

        Dim sbQuery As System.Text.StringBuilder

        Try

            sbQuery = New System.Text.StringBuilder(367)
            sbQuery.Append(" Select c.id_cuenta,de.Id_Entidad, ")
            ' isnull turns a missing value into an empty string, and convert to Char(4) pads a
            ' shorter result with spaces to four characters.
            sbQuery.Append(" isnull(convert(Char(4),substring(cuenta_Completa,1,4)),'') as Numero_Entidad, ")
            sbQuery.Append(" isnull(convert(char(4),substring(cuenta_Completa,5,4)),'') as Numero_Oficina, ")
            sbQuery.Append(" isnull(Numero_Dc,'') as Numero_Dc,isnull(Numero_cuenta,'') as Numero_Cuenta,db.Nombre as Banco,do.Nombre as Oficina,Cuenta_Completa, ")
            ' Both dates come from the link table ce, so each row gives the start and end of this
            ' entity's link to the account.
            sbQuery.Append(" ce.Fecha_inicial, ce.Fecha_Final ")
            sbQuery.Append(" From   datos_Entidades_entidades_cuentas_bancarias ce, datos_Entidades_cuentas_bancarias c, ")
            sbQuery.Append(" datos_entidades_Bancos b, datos_entidades_Bancos_oficinas o, datos_entidades_organismos do, ")
            sbQuery.Append(" datos_entidades_organismos db,datos_entidades_entidades de ")
            sbQuery.Append(" WHERE c.id_entidad_oficina = o.id_entidad_oficina ")
            sbQuery.Append(" AND o.id_entidad_banco=b.id_entidad_banco ")
            sbQuery.Append(" AND o.id_entidad_oficina=do.id_entidad ")
            sbQuery.Append(" AND b.id_entidad_banco=db.id_entidad ")
            sbQuery.Append(" And de.id_entidad=ce.id_entidad ")
            sbQuery.Append(" And c.id_cuenta=ce.id_cuenta ")
            sbQuery.Append(" AND de.ID_entidad= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))

            Return Database.Item("DBCentral").NewCommand(sbQuery.ToString)

        Catch oExcepcion As Exception

            If Not dbCmdSelectEntidadCuentasSqlServer Is Nothing Then
                dbCmdSelectEntidadCuentasSqlServer.Dispose()
                dbCmdSelectEntidadCuentasSqlServer = Nothing
            End If

            LogServer.SaveErrorInLogFile(oExcepcion)
            Throw New LogSavedException

        Finally
            sbQuery = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Lists an entity's linked account ids and numbers. A link with a non-null Fecha_Final gets
    ''' the string literal " - B" appended to its number, so account 0001 with an end date shows as
    ''' 0001 - B and without one shows as 0001.
    ''' </summary>
    Friend Function dbCmdSelectEntidadCuentasCobrosPagos(ByVal iIdEntidad As Integer) As IDbCommand

        Dim sbQuery As System.Text.StringBuilder

        Try

            sbQuery = New System.Text.StringBuilder(450)
            sbQuery.Append("  Select DATOS_ENTIDADES_Cuentas_Bancarias.Id_Cuenta as Id_Cuenta , ")
            sbQuery.Append("  CASE WHEN Fecha_Final Is null then  DATOS_ENTIDADES_Cuentas_Bancarias.Numero_Cuenta ")
            sbQuery.Append(" ELSE DATOS_ENTIDADES_Cuentas_Bancarias.Numero_Cuenta + " & Database.Item("DBCentral").QueryLiteral.FromString(" - B") & "")
            sbQuery.Append(" end as Numero_Cuenta, ")
            sbQuery.Append(" DATOS_ENTIDADES_Entidades_Cuentas_Bancarias.Fecha_Final as Fecha_Final ")
            sbQuery.Append(" FROM DATOS_ENTIDADES_Cuentas_Bancarias DATOS_ENTIDADES_Cuentas_Bancarias , ")
            sbQuery.Append(" DATOS_ENTIDADES_Entidades_Cuentas_Bancarias DATOS_ENTIDADES_Entidades_Cuentas_Bancarias ")
            sbQuery.Append(" WHERE ")
            sbQuery.Append(" DATOS_ENTIDADES_Cuentas_Bancarias.Id_Cuenta = DATOS_ENTIDADES_Entidades_Cuentas_Bancarias.Id_Cuenta ")
            sbQuery.Append(" AND DATOS_ENTIDADES_Entidades_Cuentas_Bancarias.id_entidad= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))

            Return Database.Item("DBCentral").NewCommand(sbQuery.ToString)

        Catch oExcepcion As Exception

            If Not dbCmdSelectEntidadCuentasCobrosPagos Is Nothing Then
                dbCmdSelectEntidadCuentasCobrosPagos.Dispose()
                dbCmdSelectEntidadCuentasCobrosPagos = Nothing
            End If

            LogServer.SaveErrorInLogFile(oExcepcion)
            Throw New LogSavedException

        Finally
            sbQuery = Nothing
        End Try

    End Function

    ''' <summary>
    ''' OleDB form of the same list. It uses Mid in place of substring and has no isnull wrapping,
    ''' so missing parts come back as nulls instead of empty strings. Its column aliases match the
    ''' SQL Server form.
    ''' </summary>
    Friend Function dbCmdSelectEntidadCuentasOleDB(ByVal iIdEntidad As Integer) As IDbCommand

        Dim sbQuery As System.Text.StringBuilder

        Try

            sbQuery = New System.Text.StringBuilder(367)
            sbQuery.Append(" select c.id_cuenta,de.Id_Entidad, ")
            sbQuery.Append(" Mid(cuenta_Completa,1,4) as Numero_Entidad, ")
            sbQuery.Append(" Mid(cuenta_Completa,5,4) as Numero_Oficina, ")
            sbQuery.Append(" Numero_Dc,Numero_cuenta,db.Nombre as Banco,do.Nombre as Oficina,Cuenta_Completa, ")
            sbQuery.Append(" ce.Fecha_inicial, ce.Fecha_Final ")
            sbQuery.Append(" From   datos_Entidades_entidades_cuentas_bancarias ce, datos_Entidades_cuentas_bancarias c, ")
            sbQuery.Append(" datos_entidades_Bancos b, datos_entidades_Bancos_oficinas o, datos_entidades_organismos do, ")
            sbQuery.Append(" datos_entidades_organismos db,datos_entidades_entidades de ")
            sbQuery.Append(" WHERE c.id_entidad_oficina = o.id_entidad_oficina ")
            sbQuery.Append(" AND o.id_entidad_banco=b.id_entidad_banco ")
            sbQuery.Append(" AND o.id_entidad_oficina=do.id_entidad ")
            sbQuery.Append(" AND b.id_entidad_banco=db.id_entidad ")
            sbQuery.Append(" And de.id_entidad=ce.id_entidad ")
            sbQuery.Append(" And c.id_cuenta=ce.id_cuenta ")
            sbQuery.Append(" AND de.ID_entidad= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))

            Return Database.Item("DBCentral").NewCommand(sbQuery.ToString)

        Catch oExcepcion As Exception

            If Not dbCmdSelectEntidadCuentasOleDB Is Nothing Then
                dbCmdSelectEntidadCuentasOleDB.Dispose()
                dbCmdSelectEntidadCuentasOleDB = Nothing
            End If

            LogServer.SaveErrorInLogFile(oExcepcion)
            Throw New LogSavedException

        Finally
            sbQuery = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Links an entity to an account from dtFechaInicial onward. Unlike the phone and mail link
    ''' inserts, fecha_final is not Null but whatever FromDateTime produces for DateTime.MinValue,
    ''' and the account id is a String quoted through FromString.
    ''' </summary>
    Friend Function dbCmdInsertEntidadCuentaBancaria(ByVal iIdEntidad As Integer, ByVal iIdCuenta As String, ByVal dtFechaInicial As DateTime, ByVal sAuditInsertInto As String, ByVal sAuditInsertValues As String) As IDbCommand

        Dim sbQuery As System.Text.StringBuilder

        Try

            sbQuery = New System.Text.StringBuilder(250)
            sbQuery.Append("INSERT INTO datos_Entidades_Entidades_cuentas_bancarias ( id_entidad, id_cuenta, fecha_inicial, fecha_final " & sAuditInsertInto & ")")
            sbQuery.Append(" VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " , " & Database.Item("DBCentral").QueryLiteral.FromString(iIdCuenta) & " ")
            sbQuery.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial) & " , " & Database.Item("DBCentral").QueryLiteral.FromDateTime(DateTime.MinValue) & " ")
            sbQuery.Append(" " & sAuditInsertValues & " ) ")

            Return Database.Item("DBCentral").NewCommand(sbQuery.ToString)

        Catch oExcepcion As Exception

            If Not dbCmdInsertEntidadCuentaBancaria Is Nothing Then
                dbCmdInsertEntidadCuentaBancaria.Dispose()
                dbCmdInsertEntidadCuentaBancaria = Nothing
            End If

            LogServer.SaveErrorInLogFile(oExcepcion)
            Throw New LogSavedException

        Finally
            sbQuery = Nothing
        End Try

    End Function

#End Region

#End Region

#Region " Domicilios de empresas "

#Region " Consultas "

    ''' <summary>
    ''' Inserts an address link for an object and writes no fecha_final column. Unlike the other
    ''' inserts, it builds its own audit fragments from oAuditValues when Audit reports audit
    ''' columns present. Otherwise both fragments stay empty and only the five listed columns are
    ''' written.
    ''' </summary>
    Friend Function dbCmdInsertDatosObjetosDomicilios(ByVal iIdEntidad As Integer, ByVal iIdDomicilio As String, ByVal iIdTipoDomicilio As String, ByVal bMandarFactura As Boolean, ByVal dtFechaInicial As DateTime, ByVal oAuditValues() As Object) As IDbCommand

        Dim sbQuery As System.Text.StringBuilder

        Try

            Dim sAuditInsertInto As String = ""
            Dim sAuditInsertValues As String = ""

            If Audit.IsAuditColumnsPresent() Then
                sAuditInsertInto = Audit.GetSqlInsertIntoStringForAuditColumns()
                sAuditInsertValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            sbQuery = New System.Text.StringBuilder(250)
            sbQuery.Append("INSERT INTO datos_Objetos_Domicilios( id_objeto_con_domicilio, id_domicilio, id_tipo_domicilio, mandarfactura, fecha_inicial  " & sAuditInsertInto & ")")
            ' iIdDomicilio and iIdTipoDomicilio are strings converted with CDbl, so non-numeric
            ' text fails here, is logged and surfaces as LogSavedException.
            sbQuery.Append(" VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " , " & Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(iIdDomicilio)) & " ")
            ' FromBoolean decides how true and false are written for mandarfactura, so the literal
            ' follows the database DBCentral points at.
            sbQuery.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(iIdTipoDomicilio)) & " , " & Database.Item("DBCentral").QueryLiteral.FromBoolean(bMandarFactura) & " ")
            sbQuery.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial) & " ")
            sbQuery.Append(" " & sAuditInsertValues & " ) ")

            Return Database.Item("DBCentral").NewCommand(sbQuery.ToString)

        Catch oExcepcion As Exception

            If Not dbCmdInsertDatosObjetosDomicilios Is Nothing Then
                dbCmdInsertDatosObjetosDomicilios.Dispose()
                dbCmdInsertDatosObjetosDomicilios = Nothing
            End If

            LogServer.SaveErrorInLogFile(oExcepcion)
            Throw New LogSavedException

        Finally
            sbQuery = Nothing
        End Try

    End Function

#End Region

#End Region

End Module
