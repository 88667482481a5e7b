' Builds SQL commands against the "DBCentral" database for the addresses, georeferences, phones
' and mails linked to an entity, but never runs them. Each function puts together SQL text in a
' StringBuilder, inserts values through that database's QueryLiteral helpers and returns the
' result of NewCommand. The caller then runs and disposes the command. Throughout, a row counts as
' current when its Fecha_Final is null, and removing georeferences sets that date instead of
' deleting rows. Every function handles an exception the same way: it writes the exception with
' LogServer.SaveErrorInLogFile and then throws a new Generic.Log.LogSavedException, so callers see
' that type rather than the original one.
Imports System.Text
Imports Generic.Databases
Imports SolteVan.ComponentesDeServidor.Constantes
Imports Generic.Log.Server
Imports System.Data
Imports System.Data.SqlClient

Partial Public Module Consultas

#Region "Objetos con domicilios"

    ''' <summary>
    ''' Crea un comando SqlClient que permite obtener los domicilios no finalizados para un objeto dado
    ''' incluyendo el municipio, provincia, región y país del domicilio
    ''' </summary>
    ''' <param name="iIdEntidad">Id. del objeto con domicilio</param>        
    ''' <param name="iIdIdioma">Id. del idioma en que se quieren recuperar los datos</param>
    ''' <remarks></remarks>
    Friend Function dbCmdSelectDomiciliosCompleto(ByVal iIdEntidad As Integer, _
                                              ByVal iIdIdioma As Integer) As IDbCommand

        ' Walks up the area tree from the address's municipality. The municipality's Id_Padre_Area
        ' gives the province, the province's gives the region, and the region's gives the country.
        ' Each of the four levels joins to its own name table. Every join is INNER, so an address
        ' is dropped from the result if any of these is missing: the municipality, one of the
        ' three parent levels, a name in the requested language, or the address type link in
        ' DATOS_Objetos_Domicilios.
        Dim sbSqlSelect As StringBuilder

        Try
            ' The number is only the starting buffer size. The builder grows as needed, so
            ' changing the SQL needs no matching change here.
            sbSqlSelect = New StringBuilder(728)

            ' Every name (municipality, province, region, country and address type) is read in the
            ' language asked for in the WHERE below, so each address comes back once.
            sbSqlSelect.Append(" Select DISTINCT ")
            sbSqlSelect.Append(" DATOS_Domicilios.Id_Domicilio, TIPOS_Domicilios_Idiomas.Nombre AS TipoDomicilio, DATOS_Domicilios.Calle, DATOS_Domicilios.Numero,  ")
            sbSqlSelect.Append("DATOS_Domicilios.Piso, DATOS_Domicilios.Codigo_Postal AS cp, TIPOS_Areas_Geograficas_Idiomas.Nombre AS Municipio,  ")
            sbSqlSelect.Append("tipos_areas_geograficas_idiomas_provincias.Nombre AS Provincia, tipos_areas_geograficas_idiomas_region.Nombre AS Region,  ")
            sbSqlSelect.Append("tipos_areas_geograficas_idiomas_pais.Nombre AS Pais,DATOS_Objetos_Domicilios.Fecha_Inicial, DATOS_Objetos_Domicilios.Fecha_Final, DATOS_Domicilios.Id_Municipio,   ")
            sbSqlSelect.Append("TIPOS_Areas_Geograficas_Idiomas.Id_Area AS id_area_municipio, tipos_areas_geograficas_idiomas_provincias.Id_Area AS id_area_provincia,  ")
            sbSqlSelect.Append("tipos_areas_geograficas_idiomas_region.Id_Area AS id_area_region, tipos_areas_geograficas_idiomas_pais.Id_Area AS id_area_pais, TIPOS_Domicilios.Id_Tipo_Domicilio,MandarFactura,alias ")
            sbSqlSelect.Append(" FROM ((((((((DATOS_Domicilios INNER JOIN Tipos_Areas_Geograficas ON DATOS_Domicilios.Id_Municipio = Tipos_Areas_Geograficas.Id_Area) ")
            sbSqlSelect.Append(" INNER JOIN TIPOS_Areas_Geograficas_Idiomas ")
            sbSqlSelect.Append(" ON Tipos_Areas_Geograficas.Id_Area = TIPOS_Areas_Geograficas_Idiomas.Id_Area) ")
            sbSqlSelect.Append(" INNER JOIN Tipos_Areas_Geograficas AS Tipos_Areas_Geograficas_Provincia ")
            sbSqlSelect.Append(" ON Tipos_Areas_Geograficas.Id_Padre_Area = Tipos_Areas_Geograficas_Provincia.Id_Area) ")
            sbSqlSelect.Append(" INNER JOIN TIPOS_Areas_Geograficas_Idiomas AS TIPOS_Areas_Geograficas_Idiomas_Provincias ")
            sbSqlSelect.Append(" ON Tipos_Areas_Geograficas_Provincia.Id_Area = TIPOS_Areas_Geograficas_Idiomas_Provincias.Id_Area) ")
            sbSqlSelect.Append(" INNER JOIN Tipos_Areas_Geograficas AS Tipos_Areas_Geograficas_Region ")
            sbSqlSelect.Append(" ON Tipos_Areas_Geograficas_Provincia.Id_Padre_Area = Tipos_Areas_Geograficas_Region.Id_Area) ")
            sbSqlSelect.Append(" INNER JOIN TIPOS_Areas_Geograficas_Idiomas AS TIPOS_Areas_Geograficas_Idiomas_Region ")
            sbSqlSelect.Append(" ON Tipos_Areas_Geograficas_Region.Id_Area = TIPOS_Areas_Geograficas_Idiomas_Region.Id_Area) ")
            sbSqlSelect.Append(" INNER JOIN Tipos_Areas_Geograficas AS Tipos_Areas_Geograficas_Pais ")
            sbSqlSelect.Append(" ON Tipos_Areas_Geograficas_Region.Id_Padre_Area = Tipos_Areas_Geograficas_Pais.Id_Area) ")
            sbSqlSelect.Append(" INNER JOIN TIPOS_Areas_Geograficas_Idiomas AS TIPOS_Areas_Geograficas_Idiomas_Pais ")
            sbSqlSelect.Append(" ON Tipos_Areas_Geograficas_Pais.Id_Area = TIPOS_Areas_Geograficas_Idiomas_Pais.Id_Area) ")
            sbSqlSelect.Append(" INNER JOIN ((DATOS_Objetos_Domicilios INNER JOIN TIPOS_Domicilios ")
            sbSqlSelect.Append(" ON DATOS_Objetos_Domicilios.Id_Tipo_Domicilio = TIPOS_Domicilios.Id_Tipo_Domicilio) ")
            sbSqlSelect.Append(" INNER JOIN TIPOS_Domicilios_Idiomas ON TIPOS_Domicilios.Id_Tipo_Domicilio = TIPOS_Domicilios_Idiomas.Id_Tipo_Domicilio) ")
            sbSqlSelect.Append(" ON DATOS_Domicilios.Id_Domicilio = DATOS_Objetos_Domicilios.Id_Domicilio ")
            ' Restricts the rows to the one object. No condition on Fecha_Inicial or Fecha_Final
            ' is added anywhere in the WHERE, so both dates come back as plain columns.
            sbSqlSelect.Append("WHERE ( datos_Objetos_Domicilios.id_objeto_con_domicilio = " & _
                               Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")


            ' Only the municipality's name table is compared with iIdIdioma directly. The next
            ' line makes every other name table equal to it.
            sbSqlSelect.Append(") AND (tipos_areas_geograficas_idiomas.id_idioma = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma) & ")")
            ' Ties the address type name and the province, region and country names to the
            ' municipality's language. For example, with iIdIdioma = 2 every name table must have
            ' Id_Idioma 2. A level with no name in language 2 removes the whole address row,
            ' because the joins are INNER.
            sbSqlSelect.Append(" AND TIPOS_Domicilios_Idiomas.Id_Idioma = TIPOS_Areas_Geograficas_Idiomas.Id_Idioma AND TIPOS_Areas_Geograficas_Idiomas_Provincias.Id_Idioma = TIPOS_Areas_Geograficas_Idiomas.Id_Idioma AND TIPOS_Areas_Geograficas_Idiomas_Region.Id_Idioma = TIPOS_Areas_Geograficas_Idiomas.Id_Idioma AND TIPOS_Areas_Geograficas_Idiomas_Pais.Id_Idioma = TIPOS_Areas_Geograficas_Idiomas.Id_Idioma")

            ' The returned command has not been run. The caller owns it and must run and dispose
            ' it.
            Return Database.Item("DBCentral").NewCommand(sbSqlSelect.ToString)

        Catch Ex As Exception
            If Not dbCmdSelectDomiciliosCompleto Is Nothing Then dbCmdSelectDomiciliosCompleto.Dispose()
            dbCmdSelectDomiciliosCompleto = Nothing
            ' Writes the original exception to the log before it is replaced by LogSavedException,
            ' so the log is the only place its details remain.
            LogServer.SaveErrorInLogFile(Ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbSqlSelect = Nothing
        End Try

    End Function
#End Region
#Region "Datos de Georeferencia"
    ''' <summary>
    ''' Returns the Georeferencia text of the current georeference rows of one address. If several
    ''' rows for that address have a null Fecha_Final, the command returns all of them, because
    ''' nothing limits the count.
    ''' </summary>
    Public Function dbCmdSelectGeoreferencias(ByVal iIdDomicilio As Integer) As IDbCommand

        Dim sbSqlSelect As StringBuilder

        Try
            sbSqlSelect = New StringBuilder

            ' Only the georeference text is selected. dbCmdSelectDatosGeoreferencias below uses
            ' the same filter but also selects longitud and latitud.
            sbSqlSelect.Append("SELECT  Georeferencia ")
            sbSqlSelect.Append(" FROM Datos_Domicilios_Georeferencias ")
            ' The Fecha_Final IS NULL condition is what makes these the current rows.
            ' dbCmdDeleteGeoreferenciasDomicilio fills in that date, and the insert commands leave
            ' it null.
            sbSqlSelect.Append(" WHERE id_domicilio=" _
                               & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDomicilio) & " AND Fecha_Final is null")

            Return Database.Item("DBCentral").NewCommand(sbSqlSelect.ToString)
        Catch Ex As Exception
            If Not dbCmdSelectGeoreferencias Is Nothing Then dbCmdSelectGeoreferencias.Dispose()
            dbCmdSelectGeoreferencias = Nothing
            LogServer.SaveErrorInLogFile(Ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbSqlSelect = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Crea un comando para recuperar la georeferencia, longitud y latitud vigentes de un domicilio
    ''' </summary>
    ''' <param name="iIdDomicilio"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function dbCmdSelectDatosGeoreferencias(ByVal iIdDomicilio As Integer) As IDbCommand

        ' Uses the same filter as dbCmdSelectGeoreferencias but adds the two coordinate columns.
        ' The coordinates are stored as the text that the insert and update commands below write.
        Dim sbSqlSelect As StringBuilder

        Try
            sbSqlSelect = New StringBuilder

            sbSqlSelect.Append("SELECT  Georeferencia,longitud,latitud ")
            sbSqlSelect.Append(" FROM Datos_Domicilios_Georeferencias ")
            sbSqlSelect.Append(" WHERE id_domicilio=" _
                               & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDomicilio) & " AND Fecha_Final is null")

            Return Database.Item("DBCentral").NewCommand(sbSqlSelect.ToString)

        Catch Ex As Exception
            If Not dbCmdSelectDatosGeoreferencias Is Nothing Then dbCmdSelectDatosGeoreferencias.Dispose()
            dbCmdSelectDatosGeoreferencias = Nothing
            LogServer.SaveErrorInLogFile(Ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbSqlSelect = Nothing
        End Try

    End Function
    ''' <summary>
    ''' In this overload the caller supplies the audit fragments already built. Longitud and latitud
    ''' are not in the column list, so the new row gets whatever defaults the table defines for
    ''' them.
    ''' </summary>
    Public Function dbCmdInsertGeoreferencia( _
                   ByVal iIdDomicilio As Integer, _
                   ByVal Georeferencia As String, _
                   ByVal sAuditInsertInto As String, ByVal sAuditInsertValues As String) As IDbCommand

        Dim sbSqlInsert As StringBuilder

        Try

            sbSqlInsert = New StringBuilder

            sbSqlInsert.Append("INSERT INTO Datos_Domicilios_Georeferencias ")
            ' sAuditInsertInto is pasted straight after Fecha_Final. It must therefore be empty or
            ' begin with a comma, and it must name as many columns as sAuditInsertValues supplies
            ' values.
            sbSqlInsert.Append("(Id_Domicilio,Georeferencia,Fecha_Final " & sAuditInsertInto & ") ")
            sbSqlInsert.Append("VALUES (" _
                                & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDomicilio) & ", ")
            ' Fecha_Final is written as a literal null, so the new row becomes a current row for
            ' the select commands above.
            sbSqlInsert.Append(Database.Item("DBCentral").QueryLiteral.FromString(Georeferencia) & ",null ")
            ' sAuditInsertValues follows the null directly, so it also has to be empty or begin
            ' with a comma.
            sbSqlInsert.Append(sAuditInsertValues & " ) ")

            Return Database.Item("DBCentral").NewCommand(sbSqlInsert.ToString)

        Catch Ex As Exception
            If Not dbCmdInsertGeoreferencia Is Nothing Then dbCmdInsertGeoreferencia.Dispose()
            dbCmdInsertGeoreferencia = Nothing
            LogServer.SaveErrorInLogFile(Ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbSqlInsert = Nothing
        End Try

    End Function
    ''' <summary>
    ''' This overload takes coordinates as strings and builds the audit fragments itself from
    ''' oAuditValues. Its normalisation steps match dbCmdUpdateGeoreferencia, so the two should be
    ''' changed together.
    ''' </summary>
    Friend Function dbCmdInsertGeoreferencia( _
                   ByVal iIdDomicilio As Integer, _
                   ByVal Georeferencia As String, _
                   ByVal sLongitud As String, _
                   ByVal sLatitud As String, _
                   ByVal oAuditValues() As Object) As IDbCommand

        Dim sbSqlInsert As StringBuilder
        Dim sAuditInsertInto As String = ""
        Dim sAuditInsertValues As String = ""

        Try
            ' The audit fragments are filled only when the audit columns exist. Otherwise they
            ' stay empty, and the column and value lists end at Fecha_Final.
            If Generic.Databases.Audit.IsAuditColumnsPresent() Then
                sAuditInsertInto = Generic.Databases.Audit.GetSqlInsertIntoStringForAuditColumns()
                sAuditInsertValues = Generic.Databases.Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If
            sbSqlInsert = New StringBuilder
            ' In Visual Basic, comparing a string with "" is also true for Nothing. An empty or
            ' missing coordinate therefore ends up as Nothing here.
            If sLongitud = "" Then
                sLongitud = Nothing
            End If

            If sLatitud = "" Then
                sLatitud = Nothing
            End If

            ' A coordinate of exactly "0" is treated as missing. Only that exact text matches:
            ' "0,0" or "0.0" passes through unchanged.
            If sLongitud = "0" Then
                sLongitud = Nothing
            End If

            If sLatitud = "0" Then
                sLatitud = Nothing
            End If

            ' A decimal comma becomes a dot, so "-3,7" is written as "-3.7". The check for Nothing
            ' comes first because calling Replace on Nothing would throw.
            If sLongitud Is Nothing = False Then sLongitud = sLongitud.Replace(",", ".")
            If sLatitud Is Nothing = False Then sLatitud = sLatitud.Replace(",", ".")
            sbSqlInsert.Append("INSERT INTO Datos_Domicilios_Georeferencias ")
            sbSqlInsert.Append("(Id_Domicilio,Georeferencia,longitud, latitud, Fecha_Final " & sAuditInsertInto & ") ")
            sbSqlInsert.Append("VALUES (" _
                                & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDomicilio) & ", ")
            ' A missing Georeferencia is written as an empty string, so only the coordinates can
            ' reach FromString as Nothing.
            sbSqlInsert.Append(Database.Item("DBCentral").QueryLiteral.FromString(IIf(Georeferencia Is Nothing, "", Georeferencia)) & ",")
            ' The coordinates go through FromString, so they are written as string literals and
            ' not as numbers.
            sbSqlInsert.Append(Database.Item("DBCentral").QueryLiteral.FromString(sLongitud) & ",")
            sbSqlInsert.Append(Database.Item("DBCentral").QueryLiteral.FromString(sLatitud) & ",null ")
            sbSqlInsert.Append(sAuditInsertValues & " ) ")
            Return Database.Item("DBCentral").NewCommand(sbSqlInsert.ToString)

        Catch Ex As Exception
            If Not dbCmdInsertGeoreferencia Is Nothing Then dbCmdInsertGeoreferencia.Dispose()
            dbCmdInsertGeoreferencia = Nothing
            LogServer.SaveErrorInLogFile(Ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbSqlInsert = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Rewrites the text and both coordinates of the current georeference rows of an address. If no
    ''' row has a null Fecha_Final, the command changes nothing.
    ''' </summary>
    Public Function dbCmdUpdateGeoreferencia( _
            ByVal iIdDomicilio As Integer, _
            ByVal sGeoreferencia As String, _
            ByVal sLongitud As String, _
            ByVal sLatitud As String, _
            ByVal sAuditUpdateString As String) As IDbCommand

        Dim sbSqlUpdate As StringBuilder

        Try

            sbSqlUpdate = New StringBuilder

            sbSqlUpdate.Append("UPDATE Datos_Domicilios_Georeferencias SET ")
            ' Here too, a missing georeference becomes an empty string, as in the insert overload.
            sbSqlUpdate.Append("Georeferencia = " & Database.Item("DBCentral").QueryLiteral.FromString(IIf(sGeoreferencia Is Nothing, "", sGeoreferencia)) & ", ")
            ' Uses the same normalisation as the insert overload: "" or "0" becomes Nothing, and a
            ' comma becomes a dot. The SET clause therefore writes the same forms that an insert
            ' would.
            If sLongitud = "" Then
                sLongitud = Nothing
            End If

            If sLatitud = "" Then
                sLatitud = Nothing
            End If

            If sLongitud = "0" Then
                sLongitud = Nothing
            End If

            If sLatitud = "0" Then
                sLatitud = Nothing
            End If

            If sLongitud Is Nothing = False Then sLongitud = sLongitud.Replace(",", ".")
            If sLatitud Is Nothing = False Then sLatitud = sLatitud.Replace(",", ".")
            sbSqlUpdate.Append("Longitud = " & Database.Item("DBCentral").QueryLiteral.FromString(sLongitud) & ", ")

            sbSqlUpdate.Append("Latitud = " & Database.Item("DBCentral").QueryLiteral.FromString(sLatitud) & " ")
            ' The audit fragment follows the Latitud value directly. It must be empty or begin
            ' with a comma so the SET list stays valid.
            sbSqlUpdate.Append(sAuditUpdateString)

            ' Limiting the update to rows with a null Fecha_Final leaves closed history rows
            ' unchanged.
            sbSqlUpdate.Append(" WHERE Id_Domicilio = " _
                                & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDomicilio) & " AND Fecha_Final is null")

            Return Database.Item("DBCentral").NewCommand(sbSqlUpdate.ToString)

        Catch Ex As Exception
            If Not dbCmdUpdateGeoreferencia Is Nothing Then dbCmdUpdateGeoreferencia.Dispose()
            dbCmdUpdateGeoreferencia = Nothing
            LogServer.SaveErrorInLogFile(Ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbSqlUpdate = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Closes georeferences instead of deleting them. Once the command runs, the select and update
    ''' commands above find no current row for the address until an insert adds a new one.
    ''' </summary>
    Friend Function dbCmdDeleteGeoreferenciasDomicilio( _
                   ByVal iIdDomicilio As Integer, _
                   ByVal sAuditUpdateString As String) As IDbCommand

        Dim sbSqlUpdate As StringBuilder

        Try

            sbSqlUpdate = New StringBuilder

            sbSqlUpdate.Append("UPDATE Datos_Domicilios_Georeferencias SET ")
            ' The closing date is the local clock of the process building the command, taken when
            ' the command is built, not when it runs.
            sbSqlUpdate.Append("Fecha_Final = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Microsoft.VisualBasic.Now) & " ")
            sbSqlUpdate.Append(sAuditUpdateString)

            ' There is no condition on Fecha_Final. Every georeference row of the address,
            ' including rows already closed, gets the new date.
            sbSqlUpdate.Append(" WHERE Id_Domicilio = " _
                                & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDomicilio))

            Return Database.Item("DBCentral").NewCommand(sbSqlUpdate.ToString)

        Catch Ex As Exception
            If Not dbCmdDeleteGeoreferenciasDomicilio Is Nothing Then dbCmdDeleteGeoreferenciasDomicilio.Dispose()
            dbCmdDeleteGeoreferenciasDomicilio = Nothing
            LogServer.SaveErrorInLogFile(Ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbSqlUpdate = Nothing
        End Try

    End Function
#End Region
#Region "Comandos Domicilios"
    ''' <summary>
    ''' Crea un SqlClient.SqlCommand para recuperar un domicilio de un objeto con domicilios
    ''' </summary>
    ''' <param name="iIdEntidad"></param>
    ''' <remarks></remarks>
    Public Function dbCmdSelectDatosDomicilios(ByVal iIdEntidad As Integer) As IDbCommand

        ' Returns every column of both the address table and the object–address link for one
        ' entity, taking only links with a null Fecha_Final. An entity with several current
        ' addresses yields several rows.
        Dim sbSqlSelect As StringBuilder

        Try
            sbSqlSelect = New StringBuilder(728)

            sbSqlSelect.Append("SELECT * ")
            ' This is an implicit join. The address and link tables are matched by the condition
            ' on id_domicilio in the WHERE, not by a JOIN clause.
            sbSqlSelect.Append(" FROM Datos_Domicilios d, Datos_objetos_domicilios o ")
            sbSqlSelect.Append(" WHERE o.id_objeto_con_domicilio=" _
                               & iIdEntidad.ToString)
            sbSqlSelect.Append(" AND d.id_domicilio=o.id_domicilio  ")
            sbSqlSelect.Append(" AND Fecha_Final is null  ")

            Return Database.Item("DBCentral").NewCommand(sbSqlSelect.ToString)

        Catch Ex As Exception
            If Not dbCmdSelectDatosDomicilios Is Nothing Then dbCmdSelectDatosDomicilios.Dispose()
            dbCmdSelectDatosDomicilios = Nothing
            LogServer.SaveErrorInLogFile(Ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbSqlSelect = Nothing
        End Try

    End Function

#End Region

#Region "Comandos Telefonos"

    ''' <summary>
    ''' Crea un SqlClient.SqlCommand para recuperar los telefonos de una oferta dada
    ''' </summary>
    ''' <param name="iIdEntidad"></param>
    ''' <param name="iIdIdioma"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function dbCmdSelectTelefonos(ByVal iIdEntidad As Integer, _
                                 ByVal iIdIdioma As Integer) As IDbCommand

        ' Lists the current phone links of an entity. Each row holds the phone type name in the
        ' requested language (column TT) and the number (column Telefono).
        Dim sbSqlSelect As StringBuilder

        Try
            sbSqlSelect = New StringBuilder(373)

            sbSqlSelect.Append("SELECT tti.nombre AS TT , det.telefono AS Telefono ")
            ' The three tables are joined in the WHERE. A link is left out if its type has no name
            ' in iIdIdioma, and an entity with no current links gives an empty result.
            sbSqlSelect.Append("FROM datos_entidades_entidades_telefonos AS deet , datos_entidades_telefonos ")
            sbSqlSelect.Append("AS det , tipos_telefonos_idiomas AS tti ")
            sbSqlSelect.Append("WHERE deet.id_entidad = " _
                               & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " AND ")
            sbSqlSelect.Append("DEET.ID_TELEFONO = det.id_telefono AND deet.id_tipo_telefono = tti.id_tipo_telefono ")
            sbSqlSelect.Append("AND tti.id_idioma = " _
                                & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma) & " AND deet.fecha_final ")
            sbSqlSelect.Append("IS NULL ")

            Return Database.Item("DBCentral").NewCommand(sbSqlSelect.ToString)

        Catch Ex As Exception
            If Not dbCmdSelectTelefonos Is Nothing Then dbCmdSelectTelefonos.Dispose()
            dbCmdSelectTelefonos = Nothing
            LogServer.SaveErrorInLogFile(Ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbSqlSelect = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Crea un SqlClient.SqlCommand para recuperar el telefono vigente de una entidad dada
    ''' </summary>
    ''' <param name="iIdEntidad"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function dbCmdSelectTelefonoVigente(ByVal iIdEntidad As Integer, _
                                     ByVal iIdTipoTelefono As TiposTelefonos) As IDbCommand

        ' Returns the number of every current link of one phone type. Nothing limits the result to
        ' a single row, so an entity with two open links of that type returns two numbers.
        Dim sbSqlSelect As StringBuilder

        Try
            sbSqlSelect = New StringBuilder(373)

            sbSqlSelect.Append("SELECT  det.telefono AS Telefono ")
            sbSqlSelect.Append("FROM datos_entidades_entidades_telefonos AS deet , datos_entidades_telefonos ")
            ' tipos_telefonos is joined only to filter on the type id. No names are read, so the
            ' language plays no part here.
            sbSqlSelect.Append("AS det , tipos_telefonos AS tt ")
            sbSqlSelect.Append("WHERE deet.id_entidad = " _
                               & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " AND ")
            sbSqlSelect.Append(" DEET.ID_TELEFONO = det.id_telefono AND deet.id_tipo_telefono = tt.id_tipo_telefono ")
            sbSqlSelect.Append(" AND deet.fecha_final IS NULL ")
            sbSqlSelect.Append(" AND tt.id_tipo_telefono = " _
                                & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoTelefono) & " ")

            Return Database.Item("DBCentral").NewCommand(sbSqlSelect.ToString)

        Catch Ex As Exception
            If Not dbCmdSelectTelefonoVigente Is Nothing Then dbCmdSelectTelefonoVigente.Dispose()
            dbCmdSelectTelefonoVigente = Nothing
            LogServer.SaveErrorInLogFile(Ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbSqlSelect = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Crea un SqlClient.SqlCommand para recuperar id del telefono vigente de una entidad dada
    ''' </summary>
    ''' <param name="iIdEntidad"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function dbCmdSelectIdTelefonoVigente(ByVal iIdEntidad As Integer, _
                                     ByVal iIdTipoTelefono As TiposTelefonos) As IDbCommand

        ' Uses the same tables and WHERE as dbCmdSelectTelefonoVigente but returns
        ' det.Id_Telefono. The two should keep the same conditions so the id and the number refer
        ' to the same rows.
        Dim sbSqlSelect As StringBuilder

        Try
            sbSqlSelect = New StringBuilder(373)

            sbSqlSelect.Append("SELECT  det.Id_Telefono  ")
            sbSqlSelect.Append("FROM datos_entidades_entidades_telefonos AS deet , datos_entidades_telefonos ")
            sbSqlSelect.Append("AS det , tipos_telefonos AS tt ")
            sbSqlSelect.Append("WHERE deet.id_entidad = " _
                               & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " AND ")
            sbSqlSelect.Append(" DEET.ID_TELEFONO = det.id_telefono AND deet.id_tipo_telefono = tt.id_tipo_telefono ")
            sbSqlSelect.Append(" AND deet.fecha_final IS NULL ")
            sbSqlSelect.Append(" AND tt.id_tipo_telefono = " _
                                & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoTelefono) & " ")

            Return Database.Item("DBCentral").NewCommand(sbSqlSelect.ToString)

        Catch Ex As Exception
            If Not dbCmdSelectIdTelefonoVigente Is Nothing Then dbCmdSelectIdTelefonoVigente.Dispose()
            dbCmdSelectIdTelefonoVigente = Nothing
            LogServer.SaveErrorInLogFile(Ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbSqlSelect = Nothing
        End Try

    End Function

#End Region

#Region "Comandos Mail"

    ''' <summary>
    ''' Crea un SqlClient.SqlCommand para recuperar los mails de una oferta dada
    ''' </summary>
    ''' <param name="iIdEntidad"></param>
    ''' <param name="iIdIdioma"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function dbCmdSelectMails(ByVal iIdEntidad As Integer, _
                                 ByVal iIdIdioma As Integer) As IDbCommand

        ' Lists the current mail links of an entity, with the mail type name in the requested
        ' language (column TM) and the address (column Mail).
        Dim sbSqlSelect As StringBuilder

        Try
            sbSqlSelect = New StringBuilder(331)
            sbSqlSelect.Append("SELECT tmi.nombre AS TM , dem.mail AS Mail ")
            sbSqlSelect.Append("FROM datos_entidades_entidades_mail AS deem , datos_entidades_mail ")
            sbSqlSelect.Append("AS dem , tipos_mail_idiomas AS tmi ")
            sbSqlSelect.Append("WHERE deem.id_entidad = " _
                               & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " AND ")
            sbSqlSelect.Append("DEEM.ID_MAIL = dem.id_mail AND deem.id_tipo_mail = tmi.id_tipo_mail ")
            sbSqlSelect.Append("AND tmi.id_idioma = " _
                                & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma) & " AND deem.fecha_final IS NULL ")
            ' Rows whose mail type id is 4 are left out of this listing only. The two mail-by-type
            ' queries below apply no such exclusion.
            sbSqlSelect.Append("AND deem.id_tipo_mail<>4 ")


            Return Database.Item("DBCentral").NewCommand(sbSqlSelect.ToString)

        Catch Ex As Exception
            If Not dbCmdSelectMails Is Nothing Then dbCmdSelectMails.Dispose()
            dbCmdSelectMails = Nothing
            LogServer.SaveErrorInLogFile(Ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbSqlSelect = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Crea un SqlClient.SqlCommand para recuperar los mails de una entidad segun su tipo
    ''' </summary>
    ''' <param name="iIdEntidad"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function dbCmdSelectMailVigente(ByVal iIdEntidad As Integer, _
                                     ByVal iIdTipoMail As TiposMail) As IDbCommand

        ' Returns the address of every current mail link of one type. As with phones, more than
        ' one row can come back.
        Dim sbSqlSelect As StringBuilder

        Try
            sbSqlSelect = New StringBuilder(331)

            sbSqlSelect.Append("Select  dem.mail As Mail ")
            sbSqlSelect.Append("FROM datos_entidades_entidades_mail As deem , datos_entidades_mail ")
            sbSqlSelect.Append("As dem , tipos_mail As tm ")
            sbSqlSelect.Append("WHERE deem.id_entidad = " _
                                & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & "  ")
            sbSqlSelect.Append(" And DEEM.ID_MAIL = dem.id_mail And deem.id_tipo_mail = tm.id_tipo_mail ")
            sbSqlSelect.Append(" And tm.id_tipo_mail = " _
                                & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoMail) & " ")
            sbSqlSelect.Append(" And deem.fecha_final  Is NULL ")
            ' Link rows whose id_mail is not positive are skipped. That keeps such links out of
            ' the result even when they are current.
            sbSqlSelect.Append(" And deem.id_mail>0 ")

            Return Database.Item("DBCentral").NewCommand(sbSqlSelect.ToString)

        Catch Ex As Exception
            If Not dbCmdSelectMailVigente Is Nothing Then dbCmdSelectMailVigente.Dispose()
            dbCmdSelectMailVigente = Nothing
            LogServer.SaveErrorInLogFile(Ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbSqlSelect = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Crea un SqlClient.SqlCommand para recuperar el id de los mails de una entidad segun su tipo
    ''' </summary>
    ''' <param name="iIdEntidad"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function dbCmdSelectIdMailVigente(ByVal iIdEntidad As Integer, _
                                    ByVal iIdTipoMail As TiposMail) As IDbCommand

        ' Uses the same conditions as dbCmdSelectMailVigente but returns dem.Id_Mail. Keep the two
        ' WHERE clauses the same so they agree on which links count.
        Dim sbSqlSelect As StringBuilder

        Try
            sbSqlSelect = New StringBuilder(331)

            sbSqlSelect.Append("Select  dem.Id_Mail  ")
            sbSqlSelect.Append("FROM datos_entidades_entidades_mail As deem , datos_entidades_mail ")
            sbSqlSelect.Append("As dem , tipos_mail As tm ")
            sbSqlSelect.Append("WHERE deem.id_entidad = " _
                                & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & "  ")
            sbSqlSelect.Append(" And DEEM.ID_MAIL = dem.id_mail And deem.id_tipo_mail = tm.id_tipo_mail ")
            sbSqlSelect.Append(" And tm.id_tipo_mail = " _
                                & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoMail) & " ")
            sbSqlSelect.Append(" And deem.fecha_final  Is NULL ")
            sbSqlSelect.Append(" And deem.id_mail>0 ")

            Return Database.Item("DBCentral").NewCommand(sbSqlSelect.ToString)

        Catch Ex As Exception
            If Not dbCmdSelectIdMailVigente Is Nothing Then dbCmdSelectIdMailVigente.Dispose()
            dbCmdSelectIdMailVigente = Nothing
            LogServer.SaveErrorInLogFile(Ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbSqlSelect = Nothing
        End Try

    End Function


#End Region

    ''' <summary>
    ''' Crea un comando SqlClient que permite insertar en la tabla Datos_Entidades_Mails
    ''' </summary>
    ''' <param name="iIdMail">Id. del mail</param>
    ''' <param name="sMail">Mail</param>
    ''' <returns>Un objeto que implementa IDbCommand</returns>
    ''' <remarks></remarks>
    Friend Function dbCmdInsertDatosEntidadesMails(ByVal iIdMail As Integer, _
                                                 ByVal sMail As String, _
                                                 ByVal sAuditInsertInto As String, ByVal sAuditInsertValues As String _
                                                 ) As IDbCommand

        ' id_mail is written from iIdMail, so the caller must choose the id before building this
        ' command.
        Dim sbSqlInsert As StringBuilder
        Dim sqlCmd As IDbCommand

        Try
            sbSqlInsert = New StringBuilder(324)

            ' sAuditInsertInto comes right after the mail column, so it must be empty or begin
            ' with a comma. sAuditInsertValues, added after the mail value, follows the same rule.
            sbSqlInsert.Append("INSERT INTO datos_entidades_mail ( id_mail , mail " & sAuditInsertInto & " ")

            sbSqlInsert.Append(") VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdMail) & " ")

            sbSqlInsert.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(sMail) & " ")

            sbSqlInsert.Append(sAuditInsertValues & " ) ")

            sqlCmd = Database.Item("DBCentral").NewCommand(sbSqlInsert.ToString)

            Return sqlCmd

        Catch Ex As Exception
            If sqlCmd Is Nothing = False Then
                sqlCmd.Dispose()
                sqlCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(Ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbSqlInsert = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Changes the text of one mail row, found by id. Because link rows point to a mail by id_mail,
    ''' every entity link that points to that id sees the new text.
    ''' </summary>
    Friend Function dbCmdUpdateDatosEntidadesMails(ByVal iIdMail As Integer, _
                                                ByVal sMail As String, _
                                                ByVal sAuditUpdateString As String) As IDbCommand

        Dim sbSqlUpdate As StringBuilder
        Dim sqlCmd As IDbCommand

        Try

            sbSqlUpdate = New StringBuilder(268)

            sbSqlUpdate.Append("UPDATE datos_entidades_mail Set   mail = " & Database.Item("DBCentral").QueryLiteral.FromString(sMail) & " ")
            ' The WHERE that follows has no leading space. A non-empty audit fragment must
            ' therefore begin with a comma and end with whitespace to keep the SQL valid.
            sbSqlUpdate.Append(sAuditUpdateString)
            sbSqlUpdate.Append("WHERE ( id_mail = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdMail) & " ")

            sbSqlUpdate.Append(") ")

            sqlCmd = Database.Item("DBCentral").NewCommand(sbSqlUpdate.ToString)

            Return sqlCmd

        Catch Ex As Exception
            If sqlCmd Is Nothing = False Then
                sqlCmd.Dispose()
                sqlCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(Ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbSqlUpdate = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Sets the mandar_aviso value on the current link that matches all three of entity, mail and
    ''' mail type. Closed links and links of other types keep their value.
    ''' </summary>
    Friend Function dbCmdUpdateDatosEntidadesEntidadesMails(ByVal iIdEntidad As Integer, _
                                                ByVal iIdMail As Integer, _
                                                ByVal iIdTipoMail As Integer, _
                                                ByVal iMandarAvisoMail As Integer, _
                                                ByVal sAuditUpdateString As String) As IDbCommand

        Dim sbSqlUpdate As StringBuilder
        Dim sqlCmd As IDbCommand

        Try
            sbSqlUpdate = New StringBuilder(492)

            sbSqlUpdate.Append("UPDATE datos_entidades_entidades_mail Set mandar_aviso ")
            ' The flag is written as the given integer. No range check is done here.
            sbSqlUpdate.Append("= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iMandarAvisoMail) & " ")
            ' As in dbCmdUpdateDatosEntidadesMails, the WHERE is appended with no leading space.
            ' The audit fragment must be empty or begin with a comma and end with whitespace.
            sbSqlUpdate.Append(sAuditUpdateString)
            sbSqlUpdate.Append("WHERE ( id_entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
            sbSqlUpdate.Append(") And ( id_mail = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdMail) & " ")
            sbSqlUpdate.Append(") And ( id_tipo_mail = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoMail) & " ")

            ' The fecha_final IS NULL condition limits the change to the current link, leaving
            ' history rows with their old value.
            sbSqlUpdate.Append(") And ( fecha_final Is NULL ) ")

            sqlCmd = Database.Item("DBCentral").NewCommand(sbSqlUpdate.ToString)

            Return sqlCmd

        Catch Ex As Exception
            If sqlCmd Is Nothing = False Then
                sqlCmd.Dispose()
                sqlCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(Ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbSqlUpdate = Nothing
        End Try

    End Function


End Module
