' Builds IDbCommand objects for the DBCentral database, each assembling its SQL by appending
' fragments to a StringBuilder and then handing the text to NewCommand. The searches cover
' trabajos, arquitectos, encargantes and profesionales, plus the documents of one expediente. Each
' function only creates the command; executing it, reading its columns by alias and disposing it
' are left to the caller. Search text goes through the database's QueryLiteral helper with
' WildCard.Both on each side, while integer ids are written straight into the text. Three
' functions take a flag that swaps the column list for count(*) and drops the ORDER BY, keeping
' the same joins and filters.
Imports System.Text
Imports SolteVan.ComponentesDeServidor.RegistroDocumentalCe
Imports SolteVan.ComponentesDeServidor.SeguridadCe
Imports SolteVan.ComponentesDeServidor.Seguridad

Imports SolteVan.ComponentesDeServidor
Imports SolteVan.CommonClassLibrary
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Tipos
Imports Generic
Imports Generic.Databases
Imports Generic.DirectoryServices

Partial Public Module Consultas


#Region "Funciones internas"

#Region "UniversoWEBCE"

    ''' <summary>
    ''' Returns a command listing non-annulled documents with Id_Tratamiento_Formato 2 whose
    ''' Documentos_Colegiados_Sociedades row points to a colegiado of entity iIdEntidadPropietario,
    ''' ordered by entry date. sFiltro is matched with LIKE against the promotor name, NIF, address
    ''' text, both titles and both expediente codes. This block is appended even when sFiltro is
    ''' empty, unlike the filters in the other functions.
    ''' </summary>
    Friend Function dbCmdSelectTrabajosEnSociedadUniversoWebCe(ByVal iIdEntidadPropietario As Integer, _
                                                                    ByVal sFiltro As String) As IDbCommand

        ' Stays Nothing until NewCommand succeeds, which is why the Catch checks it before
        ' disposing.
        Dim dbCmdSelectFiltrosConsultas As IDbCommand
        Dim osbCadena As StringBuilder

        Try

            ' 384 is only the starting capacity; the builder grows as the long fragments are
            ' appended.
            osbCadena = New StringBuilder(384)

            osbCadena.Append(" Select  DISTINCT ")
            ' Promotor is built as 'Apellido1 Apellido2, Nombre' and falls back through COALESCE
            ' to the organismo name when the person concatenation is NULL. With Apellido1 'A',
            ' Apellido2 '' and Nombre 'N', RTRIM removes the trailing space and gives 'A, N'.
            osbCadena.Append(" Expedientes.Id_Expediente,Documentos.Id_Objeto_Unico_Workflow,Expedientes.Expediente_Codigo, Expedientes.Expediente_Codigo_Estudio,  documentos.id_documento as Id_Trabajo,documentos.Fecha_Entrada,Fecha_Visado,documentos.Titulo as Titulo_Documento,Expedientes.Titulo AS Titulo_Expediente,  COALESCE(rtrim(DATOS_ENTIDADES_Personas.Apellido1 + ' ' + DATOS_ENTIDADES_Personas.Apellido2) + ', ' + DATOS_ENTIDADES_Personas.Nombre,   DATOS_ENTIDADES_Organismos.Nombre) as Promotor,  TIPOS_Areas_Geograficas_Idiomas.Nombre as Concello, ")
            ' ISNULL turns a missing Numero or Piso into '' instead of nulling the whole text.
            ' Calle 'C', Numero '3', Piso NULL and Codigo_Postal 'P' give 'C 3 P'; a NULL Calle
            ' still makes Emplazamiento NULL.
            osbCadena.Append(" DATOS_Domicilios.Calle + ' ' +ltrim(ISNULL(DATOS_Domicilios.Numero + ' ', ''))  + ltrim(ISNULL(DATOS_Domicilios.Piso+ ' ','')) + ISNULL(DATOS_Domicilios.Codigo_Postal, '')  AS Emplazamiento ")

            ' The joins are nested: each 'X INNER JOIN' opened here is closed by one of the
            ' stacked ON clauses appended after Documentos, from the innermost outward. A fragment
            ' cannot be moved or removed alone without re-pairing those ON clauses.
            osbCadena.Append(" From DATOS_Domicilios INNER Join ")
            osbCadena.Append(" TIPOS_Areas_Geograficas_Idiomas On DATOS_Domicilios.Id_Municipio = TIPOS_Areas_Geograficas_Idiomas.Id_Area RIGHT OUTER Join ")
            osbCadena.Append("  DATOS_Objetos_Domicilios INNER Join ")
            osbCadena.Append(" Expedientes On DATOS_Objetos_Domicilios.id_Objeto_Con_Domicilio = Expedientes.Id_Expediente ON DATOS_Domicilios.Id_Domicilio = DATOS_Objetos_Domicilios.Id_Domicilio FULL OUTER Join ")
            osbCadena.Append(" TIPOS_Organismos_Idiomas INNER Join ")
            osbCadena.Append(" DATOS_ENTIDADES_Organismos On TIPOS_Organismos_Idiomas.Id_Tipo_Organismo = DATOS_ENTIDADES_Organismos.Id_Tipo_Organismo FULL OUTER Join ")
            osbCadena.Append(" Documentos_Colegiados_Sociedades INNER Join ")
            osbCadena.Append(" ARQ_Colegiados On Documentos_Colegiados_Sociedades.Id_Colegiado = ARQ_Colegiados.Id_Colegiado RIGHT OUTER Join ")
            osbCadena.Append(" Encargantes INNER Join ")
            osbCadena.Append(" DATOS_ENTIDADES_Entidades  On Encargantes.id_Encargante = DATOS_ENTIDADES_Entidades.Id_Entidad INNER Join ")
            osbCadena.Append(" Documentos_Encargantes On Encargantes.id_Encargante = Documentos_Encargantes.id_Encargante INNER Join ")
            osbCadena.Append(" Documentos On Documentos_Encargantes.Id_Expediente = Documentos.Id_Expediente And Documentos_Encargantes.Id_Documento = Documentos.Id_Documento ON  ")
            osbCadena.Append(" Documentos_Colegiados_Sociedades.Id_Expediente = Documentos.Id_Expediente And Documentos_Colegiados_Sociedades.Id_Documento = Documentos.Id_Documento On  ")
            osbCadena.Append(" DATOS_ENTIDADES_Organismos.Id_Entidad = DATOS_ENTIDADES_Entidades.Id_Entidad On Expedientes.Id_Expediente = Documentos.Id_Expediente FULL OUTER JOIN ")
            osbCadena.Append(" DATOS_ENTIDADES_Personas ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad ")

            ' These tests sit in WHERE, so rows with no matching language or colegiado row fail
            ' them despite the outer joins. Fecha_Final IS NULL is the exception, since it also
            ' passes when no address link exists.
            osbCadena.Append(" WHERE        (DATOS_Objetos_Domicilios.Fecha_Final Is NULL) And (TIPOS_Areas_Geograficas_Idiomas.Id_Idioma = 2)  ")

            ' The owner id is an Integer, so ToString writes it into the SQL as a bare number.
            osbCadena.Append(" And arq_colegiados.id_entidad = " & iIdEntidadPropietario.ToString & "")

            osbCadena.Append(" And Documentos.id_tratamiento_formato=2 ")
            osbCadena.Append(" And Documentos.anulado is null ")

            osbCadena.Append(" And (")
            ' Unlike the Promotor column, this expression has no RTRIM. With Apellido2 '' it
            ' compares 'A , N', not the 'A, N' shown in the result.
            osbCadena.Append(" COALESCE(DATOS_ENTIDADES_Personas.Apellido1 + ' ' + DATOS_ENTIDADES_Personas.Apellido2 + ', ' + DATOS_ENTIDADES_Personas.Nombre,   DATOS_ENTIDADES_Organismos.Nombre) LIKE " & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.Both, sFiltro, QueryLiteral.WildCard.Both) & " ")

            osbCadena.Append(" Or  DATOS_ENTIDADES_Entidades.NIF LIKE " & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.Both, sFiltro, QueryLiteral.WildCard.Both) & " ")
            ' The address is matched as concello name, space, then Calle with Numero joined
            ' directly. Concello 'M', Calle 'C', Numero '3', Piso NULL and Codigo_Postal 'P' give
            ' 'M C3 P'.
            osbCadena.Append(" Or (TIPOS_Areas_Geograficas_Idiomas.Nombre + ' ' + DATOS_Domicilios.Calle + ISNULL(DATOS_Domicilios.Numero, '')  + ' ' + ISNULL(DATOS_Domicilios.Piso, '') + ISNULL(DATOS_Domicilios.Codigo_Postal, '') ) LIKE " & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.Both, sFiltro, QueryLiteral.WildCard.Both) & " ")
            osbCadena.Append(" Or eXPEDIENTES.TITULO  LIKE " & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.Both, sFiltro, QueryLiteral.WildCard.Both) & " ")
            osbCadena.Append(" Or DOCUMENTOS.TITULO LIKE " & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.Both, sFiltro, QueryLiteral.WildCard.Both) & " ")
            ' EXPEDIENTE_CODIGO and EXPEDIENTE_CODIGO_eSTUDIO are unqualified, so they must stay
            ' unique among the joined tables or SQL Server rejects the statement as ambiguous.
            osbCadena.Append(" Or EXPEDIENTE_CODIGO LIKE " & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.Both, sFiltro, QueryLiteral.WildCard.Both) & " ")

            osbCadena.Append(" Or EXPEDIENTE_CODIGO_eSTUDIO LIKE " & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.Both, sFiltro, QueryLiteral.WildCard.Both) & " ")

            osbCadena.Append(" ) ")
            ' With SELECT DISTINCT, SQL Server requires ORDER BY items to appear in the select
            ' list. Documentos.Fecha_Entrada does, so dropping it from the columns would break the
            ' query.
            osbCadena.Append(" order by documentos.fecha_entrada ")


            ' The whole filter is literal SQL text; the command carries no parameters.
            dbCmdSelectFiltrosConsultas = Generic.Databases.Database.Item("DBCentral").NewCommand(osbCadena.ToString)

        Catch oEx As Exception
            ' A command already created is disposed. The original exception is written to the log
            ' file, and the caller receives a LogSavedException instead.
            If (dbCmdSelectFiltrosConsultas IsNot Nothing) Then
                dbCmdSelectFiltrosConsultas.Dispose()
                dbCmdSelectFiltrosConsultas = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(oEx)
            Throw New Generic.Log.LogSavedException()
        Finally
            osbCadena = Nothing
        End Try

        ' The caller owns the returned command and must dispose it.
        Return dbCmdSelectFiltrosConsultas
    End Function

    ''' <summary>
    ''' Lists colegiados that have an open colegial and laboral status, excluding colegial status 2,
    ''' with the colegiado type named in language iIdioma. When bDevolverSoloNumeroRegistros is
    ''' True, it returns a single count of the same joined rows instead. Persons and organismos are
    ''' left-joined so either can supply the name.
    ''' </summary>
    Friend Function dbCmdSelecArquitectosUniversoWebCe(ByVal iIdioma As Byte, ByVal sFiltro As String, Optional ByVal bDevolverSoloNumeroRegistros As Boolean = False) As IDbCommand

        Dim dbCmdSelectFiltrosConsultas As IDbCommand
        Dim osbCadena As StringBuilder

        Try

            osbCadena = New StringBuilder(384)

            If bDevolverSoloNumeroRegistros = False Then

                ' The full name here is 'Nombre Apellido1 Apellido2', each part RTRIMmed.
                ' Id_Colegiado_Actual is exposed under the alias Id_Colegiado.
                osbCadena.Append(" Select distinct Arq_colegiados.Id_Entidad, Id_Colegiado_Actual as Id_Colegiado,Nif,cOALESCE(RTrim(datos_entidades_personas.Nombre) + ' '+rtrim(datos_entidades_personas.Apellido1) + ' ' + rtrim(datos_entidades_personas.Apellido2), rtrim(datos_entidades_organismos.Nombre))  As Nombre_Completo,COALESCE(DATOS_ENTIDADES_Personas.Nombre,  DATOS_ENTIDADES_Organismos.Nombre) As Nombre,  DATOS_ENTIDADES_Personas.Apellido1 , DATOS_ENTIDADES_Personas.Apellido2, TIPOS_ARQ_Colegiados_Idiomas.Id_Tipo_Colegiado, TIPOS_ARQ_Colegiados_Idiomas.Nombre as Tipo_Colegiado ")
            Else
                ' count(*) has no DISTINCT, so it counts joined rows. A colegiado with two open
                ' status rows counts twice but appears once in the list form.
                osbCadena.Append(" Select count(*) as Numero_Total_Registros  ")
            End If
            osbCadena.Append(" From ARQ_Colegiados INNER Join ")
            osbCadena.Append("  TIPOS_ARQ_Colegiados_Idiomas On ARQ_Colegiados.Id_Tipo_Colegiado = TIPOS_ARQ_Colegiados_Idiomas.Id_Tipo_Colegiado INNER Join ")
            ' Inner joins to both status tables exclude colegiados that have no status row of
            ' either kind.
            osbCadena.Append("  ARQ_Estatus_Colegial On ARQ_Colegiados.Id_Colegiado = ARQ_Estatus_Colegial.Id_Colegiado INNER Join ")
            osbCadena.Append(" ARQ_Estatus_Laboral On ARQ_Colegiados.Id_Colegiado = ARQ_Estatus_Laboral.Id_Colegiado INNER Join ")
            osbCadena.Append(" DATOS_ENTIDADES_Entidades On ARQ_Colegiados.Id_Entidad = DATOS_ENTIDADES_Entidades.Id_Entidad LEFT OUTER Join ")
            osbCadena.Append(" DATOS_ENTIDADES_Personas On ARQ_Colegiados.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad LEFT OUTER Join ")
            osbCadena.Append(" DATOS_ENTIDADES_Organismos On ARQ_Colegiados.Id_Entidad = DATOS_ENTIDADES_Organismos.Id_Entidad ")

            ' iIdioma is a Byte, so the value written is a bare number from 0 to 255.
            osbCadena.Append(" WHERE TIPOS_ARQ_Colegiados_Idiomas.Id_idioma=  " & iIdioma.ToString())


            ' Only status rows without Fecha_final take part, so closed past statuses neither add
            ' nor exclude colegiados.
            osbCadena.Append(" And ARQ_Estatus_Colegial.Fecha_final Is null")
            osbCadena.Append(" And ARQ_Estatus_Laboral.Fecha_final Is null")
            osbCadena.Append(" And ARQ_Estatus_Colegial.id_estatus_colegial <> 2 ")



            'Añadimos las condiciones
            'Si se ha informado el filtro lo aplicamos
            If sFiltro.Trim() <> "" Then
                ' The filter is skipped when sFiltro is empty or only spaces. A Nothing sFiltro
                ' makes Trim throw, which the Catch logs and rethrows as LogSavedException, so
                ' callers pass "" for no filter.
                osbCadena.Append(" And (")
                osbCadena.Append(" cOALESCE(RTrim(datos_entidades_personas.Nombre) + ' '+rtrim(datos_entidades_personas.Apellido1) + ' ' + rtrim(datos_entidades_personas.Apellido2), rtrim(datos_entidades_organismos.Nombre))   LIKE " & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.Both, sFiltro, QueryLiteral.WildCard.Both) & " ")
                ' The number is compared exactly after trimming, so '12' matches colegiado 12 but
                ' not 120, while the name test above matches any part. Single quotes are doubled
                ' to keep the value inside its quoted literal.
                osbCadena.Append(" OR convert(varchar,arq_colegiados.id_colegiado_Actual)= '" & sFiltro.Trim().Replace("'", "''") & "'   ")
                osbCadena.Append("  ) ")
            End If

            ' ORDER BY is left out of the count form; SQL Server rejects ordering a bare count(*)
            ' by a column that is neither aggregated nor grouped.
            If bDevolverSoloNumeroRegistros = False Then
                osbCadena.Append(" order by Id_Colegiado ")
            End If

            dbCmdSelectFiltrosConsultas = Generic.Databases.Database.Item("DBCentral").NewCommand(osbCadena.ToString)

        Catch oEx As Exception
            If (dbCmdSelectFiltrosConsultas IsNot Nothing) Then
                dbCmdSelectFiltrosConsultas.Dispose()
                dbCmdSelectFiltrosConsultas = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(oEx)
            Throw New Generic.Log.LogSavedException()
        Finally
            osbCadena = Nothing
        End Try

        Return dbCmdSelectFiltrosConsultas
    End Function

    ''' <summary>
    ''' Lists encargantes owned by iIdEntidadPropietario that have an open address link of
    ''' Id_Tipo_Domicilio 1, with address parts and the names of municipality, province, autonomía
    ''' and country. The optional filter matches full name or NIF. Geographic names use id_idioma 2,
    ''' and the count flag behaves as in the arquitectos query.
    ''' </summary>
    Friend Function dbCmdSelectEncargantesUniversoWebCe(ByVal iIdEntidadPropietario As Integer, ByVal iIdioma As Byte, _
                                                            ByVal sFiltro As String, Optional ByVal bDevolverSoloNumeroRegistros As Boolean = False) As IDbCommand

        Dim dbCmdSelectFiltrosConsultas As IDbCommand
        Dim osbCadena As StringBuilder

        Try

            osbCadena = New StringBuilder(384)

            If bDevolverSoloNumeroRegistros = False Then

                ' Apellido1 and Apellido2 are ISNULLed to '' here, so these two columns are never
                ' NULL in this result, unlike the other lists.
                osbCadena.Append(" Select distinct datos_entidades_entidades.Id_Entidad, DATOS_ENTIDADES_Entidades.Nif,cOALESCE (rtrim(datos_entidades_personas.Nombre)+ ' '+rtrim(datos_entidades_personas.Apellido1) + ' ' + rtrim(datos_entidades_personas.Apellido2), rtrim(datos_entidades_organismos.Nombre))  As Nombre_Completo,COALESCE(DATOS_ENTIDADES_Personas.Nombre,  DATOS_ENTIDADES_Organismos.Nombre) As Nombre,  Isnull(DATOS_ENTIDADES_Personas.Apellido1,'') as Apellido1 , Isnull(DATOS_ENTIDADES_Personas.Apellido2,'') as Apellido2,    Calle, Numero, Piso, Codigo_postal ")
                ' Id_Pais is read from Paises.Id_Padre_Area, not from a Paises_Idiomas row.
                osbCadena.Append(" ,Concellos_Idiomas.Nombre AS Concello, Provincias_Idiomas.Nombre As Provincia,  Autonomias_Idiomas.Nombre AS Autonomia, Paises_Idiomas.Nombre AS Pais,Concellos_idiomas.id_area as Id_Concello,Provincias_idiomas.Id_Area As Id_Provincia, Autonomias_Idiomas.Id_Area As Id_Autonomia, Paises.Id_Padre_Area As Id_Pais,Id_Tipo_Entidad ")

            Else
                osbCadena.Append(" Select count(*) As Numero_Total_Registros ")
            End If

            ' Each alias names the level its parent gives. 'Provincias' is the municipality's own
            ' row, and its Id_Padre_Area finds Provincias_Idiomas; 'Autonomias' is that province's
            ' row, whose parent finds Autonomias_Idiomas; 'Paises' is the autonomía's row, whose
            ' parent finds Paises_Idiomas.
            osbCadena.Append(" From Tipos_Areas_Geograficas As Autonomias INNER Join  ")
            osbCadena.Append(" Tipos_Areas_Geograficas As Provincias INNER Join  ")
            osbCadena.Append(" TIPOS_Areas_Geograficas_Idiomas As Provincias_Idiomas On Provincias.Id_Padre_Area = Provincias_Idiomas.Id_Area On Autonomias.Id_Area = Provincias.Id_Padre_Area INNER Join  ")
            osbCadena.Append(" TIPOS_Areas_Geograficas_Idiomas As Autonomias_Idiomas On Autonomias.Id_Padre_Area = Autonomias_Idiomas.Id_Area INNER Join  ")
            osbCadena.Append(" Tipos_Areas_Geograficas As Paises On Autonomias.Id_Padre_Area = Paises.Id_Area INNER Join ")
            osbCadena.Append(" TIPOS_Areas_Geograficas_Idiomas As Paises_Idiomas On Paises.Id_Padre_Area = Paises_Idiomas.Id_Area RIGHT OUTER Join  ")
            osbCadena.Append(" TIPOS_Areas_Geograficas_Idiomas As Concellos_Idiomas INNER Join  ")
            osbCadena.Append(" DATOS_Domicilios On Concellos_Idiomas.Id_Area = DATOS_Domicilios.Id_Municipio On Provincias.Id_Area = Concellos_Idiomas.Id_Area RIGHT OUTER Join  ")
            ' These RIGHT OUTER joins keep every encargante row. However, the WHERE tests on
            ' Id_Tipo_Domicilio and the four id_idioma values then drop entities lacking such an
            ' address or any of the four names.
            osbCadena.Append(" DATOS_Objetos_Domicilios On DATOS_Domicilios.Id_Domicilio = DATOS_Objetos_Domicilios.Id_Domicilio RIGHT OUTER Join ")
            osbCadena.Append(" Encargantes INNER Join Entidades_Propietarios On Encargantes.id_Encargante = Entidades_Propietarios.Id_Entidad INNER Join ")
            osbCadena.Append(" DATOS_ENTIDADES_Entidades On Encargantes.id_Encargante = DATOS_ENTIDADES_Entidades.Id_Entidad LEFT OUTER Join ")
            osbCadena.Append(" DATOS_ENTIDADES_Personas On DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad LEFT OUTER Join ")
            osbCadena.Append(" TIPOS_Organismos_Idiomas INNER Join  ")
            osbCadena.Append(" DATOS_ENTIDADES_Organismos On TIPOS_Organismos_Idiomas.Id_Tipo_Organismo = DATOS_ENTIDADES_Organismos.Id_Tipo_Organismo On  ")
            osbCadena.Append(" DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Organismos.Id_Entidad On DATOS_Objetos_Domicilios.id_Objeto_Con_Domicilio = DATOS_ENTIDADES_Entidades.Id_Entidad ")

            osbCadena.Append(" WHERE (DATOS_Objetos_Domicilios.Fecha_Final Is NULL) And (DATOS_Objetos_Domicilios.Id_Tipo_Domicilio = 1) And Concellos_Idiomas.id_idioma=2  And Provincias_idiomas.id_idioma=2 And Autonomias_idiomas.id_idioma=2 And Paises_idiomas.id_idioma=2 ")

            ' id_entidad_propietario and id_entidad_actual are unqualified. SQL Server resolves
            ' each to the single joined table holding it and fails as ambiguous if another table
            ' adds the same column.
            osbCadena.Append(" And id_entidad_propietario= " & iIdEntidadPropietario.ToString() & "")
            osbCadena.Append(" And Entidades_Propietarios.id_entidad=  id_entidad_actual ")


            'Si se ha informado el filtro lo aplicamos
            If sFiltro <> "" Then
                ' VB compares Nothing as equal to "", so a Nothing filter is skipped here. A
                ' filter of only spaces is not trimmed and is applied as is.
                osbCadena.Append(" And ( ")
                osbCadena.Append(" cOALESCE (rtrim(datos_entidades_personas.Nombre)+ ' '+rtrim(datos_entidades_personas.Apellido1) + ' ' + rtrim(datos_entidades_personas.Apellido2), rtrim(datos_entidades_organismos.Nombre)) LIKE " & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.Both, sFiltro, QueryLiteral.WildCard.Both) & " ")
                ' nif is unqualified and must remain unique across the joined tables.
                osbCadena.Append(" OR nif LIKE " & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.Both, sFiltro, QueryLiteral.WildCard.Both) & "   ")
                osbCadena.Append("  ) ")
            End If

            If bDevolverSoloNumeroRegistros = False Then
                ' Sorts by the Nombre alias (first name or organismo name), not by the full name.
                osbCadena.Append(" order by Nombre ")
            End If

            dbCmdSelectFiltrosConsultas = Generic.Databases.Database.Item("DBCentral").NewCommand(osbCadena.ToString)

        Catch oEx As Exception
            If (dbCmdSelectFiltrosConsultas IsNot Nothing) Then
                dbCmdSelectFiltrosConsultas.Dispose()
                dbCmdSelectFiltrosConsultas = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(oEx)
            Throw New Generic.Log.LogSavedException()
        Finally
            osbCadena = Nothing
        End Try

        Return dbCmdSelectFiltrosConsultas
    End Function

    ''' <summary>
    ''' Lists profesionales owned by iIdEntidadPropietario, with their type named in language
    ''' iIdioma, their colegiado number and mail, optionally filtered by name or NIF. The count flag
    ''' behaves as in the other lists.
    ''' </summary>
    Friend Function dbCmdSelectProfesionalesUniversoWebCe(ByVal iIdEntidadPropietario As Integer, ByVal iIdioma As Byte, _
                                                               ByVal sFiltro As String, Optional ByVal bDevolverSoloNumeroRegistros As Boolean = False) As IDbCommand

        Dim dbCmdSelectFiltrosConsultas As IDbCommand
        Dim osbCadena As StringBuilder

        Try

            osbCadena = New StringBuilder(384)

            If bDevolverSoloNumeroRegistros = False Then
                ' Id_Colegiado, Mail and Id_Tipo_Entidad are unqualified and resolve to whichever
                ' joined table holds them.
                osbCadena.Append(" Select distinct datos_entidades_entidades.Id_Entidad, Tipos_profesionales_idiomas.Id_Tipo_Profesional as Id_Tipo_Agente,Nif,Tipos_profesionales_Idiomas.Nombre as Tipo_Agente,Id_Colegiado as Numero_colegiado, cOALESCE (rtrim(datos_entidades_personas.Nombre)+ ' '+rtrim(datos_entidades_personas.Apellido1) + ' ' + rtrim(datos_entidades_personas.Apellido2), rtrim(datos_entidades_organismos.Nombre))  As Nombre_Completo, COALESCE(DATOS_ENTIDADES_Personas.Nombre,  DATOS_ENTIDADES_Organismos.Nombre) As Nombre,  DATOS_ENTIDADES_Personas.Apellido1 , DATOS_ENTIDADES_Personas.Apellido2,   Mail , Id_Tipo_Entidad  ")
            Else
                ' The count alias here is Numero_Registros_Totales, not the Numero_Total_Registros
                ' used by the other functions, so callers reading by name must use this one.
                osbCadena.Append(" select count(*) as Numero_Registros_Totales ")
            End If

            osbCadena.Append(" From DATOS_ENTIDADES_Organismos RIGHT OUTER Join ")
            osbCadena.Append(" Profesionales INNER Join ")
            osbCadena.Append(" Entidades_Propietarios On Profesionales.Id_Profesional = Entidades_Propietarios.Id_Entidad INNER Join ")
            osbCadena.Append(" Tipos_Profesionales_Idiomas On Profesionales.Id_Tipo_Profesional = Tipos_Profesionales_Idiomas.Id_Tipo_Profesional INNER Join ")
            osbCadena.Append(" DATOS_ENTIDADES_Entidades On Entidades_Propietarios.Id_Entidad = DATOS_ENTIDADES_Entidades.Id_Entidad ON  ")
            osbCadena.Append(" DATOS_ENTIDADES_Organismos.Id_Entidad = DATOS_ENTIDADES_Entidades.Id_Entidad LEFT OUTER JOIN ")
            osbCadena.Append(" DATOS_ENTIDADES_Personas ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad LEFT OUTER JOIN ")
            ' DATOS_ENTIDADES_Mail is right-joined to DATOS_ENTIDADES_Entidades_Mail, and that
            ' pair is closed by the trailing ON against the entity.
            osbCadena.Append(" DATOS_ENTIDADES_Mail Right OUTER JOIN ")
            osbCadena.Append(" DATOS_ENTIDADES_Entidades_Mail ON DATOS_ENTIDADES_Mail.id_Mail = DATOS_ENTIDADES_Entidades_Mail.Id_Mail ON  ")
            osbCadena.Append(" DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Entidades_Mail.Id_Entidad ")

            osbCadena.Append(" WHERE  Tipos_Profesionales_Idiomas.id_idioma= " & iIdioma.ToString() & " ")

            osbCadena.Append(" And id_entidad_propietario= " & iIdEntidadPropietario.ToString() & "")
            ' An entity passes this test when it has an open mail link or no mail link at all,
            ' since the outer join then yields NULL. An entity whose only links are closed is
            ' dropped, and one with two open links appears once per mail.
            osbCadena.Append(" And DATOS_ENTIDADES_Entidades_Mail.fecha_final Is null ")

            osbCadena.Append(" And Entidades_Propietarios.id_entidad=  id_entidad_actual ")

            'Si se ha informado el filtro lo aplicamos
            If sFiltro <> "" Then
                ' As in the encargantes query, a Nothing or empty filter skips this block, and
                ' spaces are not trimmed.
                osbCadena.Append(" And ( ")
                osbCadena.Append(" cOALESCE (rtrim(datos_entidades_personas.Nombre)+ ' '+rtrim(datos_entidades_personas.Apellido1) + ' ' + rtrim(datos_entidades_personas.Apellido2), rtrim(datos_entidades_organismos.Nombre))  LIKE " & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.Both, sFiltro, QueryLiteral.WildCard.Both) & " ")
                osbCadena.Append(" OR nif LIKE " & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.Both, sFiltro, QueryLiteral.WildCard.Both) & "   ")
                osbCadena.Append("  ) ")
            End If


            If bDevolverSoloNumeroRegistros = False Then
                osbCadena.Append(" order by Nombre ")

            End If

            dbCmdSelectFiltrosConsultas = Generic.Databases.Database.Item("DBCentral").NewCommand(osbCadena.ToString)

        Catch oEx As Exception
            If (dbCmdSelectFiltrosConsultas IsNot Nothing) Then
                dbCmdSelectFiltrosConsultas.Dispose()
                dbCmdSelectFiltrosConsultas = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(oEx)
            Throw New Generic.Log.LogSavedException()
        Finally
            osbCadena = Nothing
        End Try

        Return dbCmdSelectFiltrosConsultas
    End Function

    ''' <summary>
    ''' Returns the documents of one expediente linked to colegiado iIdColegiado through
    ''' Documentos_Colegiados or Documentos_Colegiados_sociedades, combined with UNION and ordered
    ''' by document id. Passing iIdDocumento -1 returns every document rather than one.
    ''' </summary>
    Friend Function dbCmdSelectDocumentosEstructuraDocumentalWEbCe(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdColegiado As Integer) As IDbCommand

        Dim dbCmdSelectPasosGrupo As IDbCommand
        Dim osbCadena As StringBuilder

        Try

            ' 189 is only the initial capacity; the builder grows past it.
            osbCadena = New StringBuilder(189)

            osbCadena.Append("Select documentos.Id_Expediente, documentos.id_documento as Id_Trabajo, documentos.id_tipo_grupo_obra As Id_Tipo_Grupo_Tematico, documentos.Id_Tipo_Autorizacion_Municipal, Id_Tipo_Fase, Id_Tipo_Documento_Titulo As Id_Tipo_Trabajo, id_visado_tramite As Id_Tipo_Tramite, Id_Tratamiento_Formato, Titulo, Titulo_Complementario, Fecha_Entrada, Fecha_Visado as Fecha_Tramitacion, enviocompleto  As Entrega_Cerrada, nuevo_documento, modificaciones, sustancial, afectan_edificacion,no_afectan_edificacion,documentacion_adicional,requerido_Administracion,   Envio_Administracion,Documentos_Observaciones_Estudio.Observaciones,documentos.Id_doc_encomenda As Id_Trabajo_Encomenda,Id_Objeto_Unico_Workflow as Id_Objeto_Workflow, Id_Objeto_Unico_Avisable as Id_Objeto_Avisable,  documentos.Ultima_Modificacion_Fecha, documentos.presentado as Presentado, En_Revision  ")
            ' The correlated count looks only at rows for this very document, so it can only be 0
            ' or 1. A document with one or more open estructura rows of type 1 or 2 gets
            ' Tiene_Carpetas 1.
            osbCadena.Append(", (select  count (distinct id_documento) from estructura_documental where estructura_documental.id_documento=documentos.id_documento And estructura_documental.id_expediente=documentos.id_expediente And fecha_final Is null And id_tipo_estructura<=2) as Tiene_Carpetas  ")
            osbCadena.Append(" From Documentos INNER Join ")
            ' The LEFT joins keep documents that have no observaciones or modificaciones row,
            ' leaving NULL in the columns those tables supply.
            osbCadena.Append(" Documentos_Colegiados On Documentos.Id_Expediente = Documentos_Colegiados.Id_Expediente And Documentos.Id_Documento = Documentos_Colegiados.Id_Documento LEFT OUTER Join  ")
            osbCadena.Append(" Documentos_Observaciones_Estudio On Documentos.Id_Expediente = Documentos_Observaciones_Estudio .Id_Expediente And Documentos.Id_Documento = Documentos_Observaciones_Estudio.Id_Documento LEFT OUTER Join  ")
            osbCadena.Append(" Documentos_Tipos_Modificaciones On Documentos.Id_Expediente = Documentos_Tipos_Modificaciones.Id_Expediente And Documentos.Id_Documento = Documentos_Tipos_Modificaciones.Id_Documento  ")
            ' The expediente id goes through QueryLiteral.FromNumber, while the colegiado id below
            ' is written with ToString.
            osbCadena.Append(" WHERE documentos.id_expediente = " & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")

            ' For expediente 8 this branch always filters on colegiado 1, whatever iIdColegiado
            ' is; the second UNION branch has no such switch.
            If iIdExpediente <> 8 Then
                osbCadena.Append(" And Documentos_Colegiados.id_colegiado = " & iIdColegiado.ToString() & "  ")
            Else
                osbCadena.Append(" And Documentos_Colegiados.id_colegiado = " & 1 & "  ")
            End If

            ' Documents with id 200 or above never appear. Passing iIdDocumento 250, for example,
            ' returns no rows.
            osbCadena.Append(" And documentos.anulado Is null And documentos.id_documento<200")

            ' -1 means no document filter; any other value restricts both branches to that single
            ' document.
            If iIdDocumento <> -1 Then
                osbCadena.Append(" And documentos.id_documento =  " & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")

            End If


            ' UNION removes duplicate rows and takes column names from the first SELECT. The
            ' result therefore exposes Fecha_Tramitacion and Entrega_Cerrada even though this
            ' branch aliases them differently, and both branches must keep the same number and
            ' order of columns.
            osbCadena.Append("  union ")
            osbCadena.Append("Select documentos.Id_Expediente, documentos.id_documento As Id_Trabajo, documentos.id_tipo_grupo_obra As Id_Tipo_Grupo_Tematico, documentos.Id_Tipo_Autorizacion_Municipal, Id_Tipo_Fase, Id_Tipo_Documento_Titulo As Id_Tipo_Trabajo, id_visado_tramite As Id_Tipo_Tramite, Id_Tratamiento_Formato,Titulo, Titulo_Complementario, Fecha_Entrada, Fecha_Visado, enviocompleto  As Envio_Completo, nuevo_documento, modificaciones, sustancial, afectan_edificacion, no_afectan_edificacion, documentacion_adicional, requerido_Administracion, Envio_administracion, Documentos_Observaciones_Estudio.Observaciones, documentos.Id_doc_encomenda As Id_Trabajo_Encomenda, Id_Objeto_Unico_Workflow As Id_Objeto_Workflow, Id_Objeto_Unico_Avisable As Id_Objeto_Avisable, documentos.Ultima_Modificacion_Fecha, documentos.Presentado, En_Revision   ")
            osbCadena.Append(", (select  count (distinct id_documento) from estructura_documental where estructura_documental.id_documento=documentos.id_documento And estructura_documental.id_expediente=documentos.id_expediente And fecha_final Is null And id_tipo_estructura<=2) As Tiene_Carpetas ")
            osbCadena.Append(" FROM   Documentos INNER JOIN ")
            ' This branch finds documents through Documentos_Colegiados_sociedades instead of
            ' Documentos_Colegiados.
            osbCadena.Append("     Documentos_Colegiados_sociedades On Documentos.Id_Expediente = Documentos_Colegiados_sociedades.Id_Expediente And Documentos.Id_Documento = Documentos_Colegiados_sociedades.Id_Documento LEFT OUTER JOIN ")
            osbCadena.Append(" Documentos_Observaciones_Estudio On Documentos.Id_Expediente = Documentos_Observaciones_Estudio .Id_Expediente And Documentos.Id_Documento = Documentos_Observaciones_Estudio.Id_Documento LEFT OUTER Join  ")
            osbCadena.Append(" Documentos_Tipos_Modificaciones On Documentos.Id_Expediente = Documentos_Tipos_Modificaciones.Id_Expediente And Documentos.Id_Documento = Documentos_Tipos_Modificaciones.Id_Documento ")
            osbCadena.Append(" WHERE documentos.id_expediente = " & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            osbCadena.Append(" And Documentos_Colegiados_sociedades.id_colegiado = " & iIdColegiado.ToString() & " ")


            osbCadena.Append(" And documentos.anulado Is null And documentos.id_documento<200")

            ' This document filter repeats the one in the first branch, so the two must be changed
            ' together.
            If iIdDocumento <> -1 Then
                osbCadena.Append(" And documentos.id_documento =  " & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")

            End If

            ' This ORDER BY sorts the combined UNION result, not only the second SELECT.
            osbCadena.Append(" ORDER BY documentos.id_documento ")

            dbCmdSelectPasosGrupo = Generic.Databases.Database.Item("DBCentral").NewCommand(osbCadena.ToString)


        Catch oEx As Exception
            ' As in the other functions, a created command is disposed, the error is logged and
            ' LogSavedException is thrown.
            If (dbCmdSelectPasosGrupo IsNot Nothing) Then
                dbCmdSelectPasosGrupo.Dispose()
                dbCmdSelectPasosGrupo = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(oEx)
            Throw New Generic.Log.LogSavedException()
        Finally
            osbCadena = Nothing
        End Try

        Return dbCmdSelectPasosGrupo
    End Function
#End Region

#End Region

End Module
