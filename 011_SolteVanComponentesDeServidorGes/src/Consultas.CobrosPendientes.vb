' Builds, without running them, the SQL commands for pending collections, billing addresses, bank
' offices, delegation settings and document/colegiado data on the "DBCentral" database. Each
' builder appends the statement text to a StringBuilder, turns it into a command through that
' database's NewCommand and returns it; the caller executes and disposes it. Values reach the text
' either through the database's QueryLiteral helpers or as plain numbers appended directly. The
' builders that take -1 or Nothing leave out the matching filter, and the short overloads pass
' those values to their full versions. On any failure a builder disposes any command it already
' holds, writes the error to the server log and throws LogSavedException instead of the original
' exception.
Imports Generic.Databases
Imports System.Text
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.ServiceComponents

Partial Public Module Consultas
    ''' <summary>
    ''' Returns the distinct entity/expediente/document rows of every document whose visado concepts
    ''' belong to the given economic summary, ordered by expediente and then document. Encargante is
    ''' the person's two surnames, or the organism name when the surname concatenation is null; for
    ''' example, an entity with no person row gets null from the + expression and coalesce falls
    ''' back to datos_entidades_organismos.nombre.
    ''' </summary>
    Public Function dbCmdSelectDocumentosEncargantesEnResumen(ByVal iIdResumen As Integer) As System.Data.IDbCommand

        Dim dbCmClausulas As IDbCommand
        Dim sCm As System.Text.StringBuilder

        ' The command is only created, never executed here, so a bad statement surfaces when the
        ' caller runs it, not inside this Try.
        Try
            sCm = New System.Text.StringBuilder(1919)
            sCm.Append("SELECT DISTINCT  ")
            ' DISTINCT together with id_encargante makes one row per document and encargante, so a
            ' document with two encargantes comes back twice.
            sCm.Append(" id_encargante,documentos.id_expediente,documentos.id_documento,expedientes.expediente_codigo, expedientes.Titulo as Expediente_Titulo  ")
            sCm.Append(", documentos.titulo ")
            sCm.Append(", coalesce ( datos_entidades_personas.apellido1 + ' ' + datos_entidades_personas.apellido2 ")
            sCm.Append(", datos_entidades_organismos.nombre ) as Encargante ")
            sCm.Append("FROM resumenes_economicos ")
            sCm.Append("INNER JOIN resumenes_conceptos_economicos ON resumenes_economicos.id_resumen ")
            sCm.Append("= resumenes_conceptos_economicos.id_resumen ")
            sCm.Append("INNER JOIN conceptos_economicos ON resumenes_conceptos_economicos.id_concepto ")
            sCm.Append("= conceptos_economicos.id_concepto ")
            sCm.Append("INNER JOIN conceptos_economicos_visado ON conceptos_economicos.id_concepto ")
            sCm.Append("= conceptos_economicos_visado.id_concepto ")
            sCm.Append("INNER JOIN documentos ON conceptos_economicos_visado.id_expediente ")
            sCm.Append("= documentos.id_expediente AND conceptos_economicos_visado.id_documento ")
            sCm.Append("= documentos.id_documento ")
            sCm.Append("INNER JOIN expedientes ON documentos.id_expediente ")
            sCm.Append("= expedientes.id_expediente ")
            sCm.Append("INNER JOIN documentos_encargantes ON documentos.id_expediente ")
            sCm.Append("= documentos_encargantes.id_expediente AND documentos.id_documento ")
            sCm.Append("= documentos_encargantes.id_documento ")
            sCm.Append("INNER JOIN datos_entidades_entidades ON documentos_encargantes.id_encargante ")
            sCm.Append("= datos_entidades_entidades.id_entidad ")
            sCm.Append("LEFT OUTER JOIN datos_entidades_organismos ON datos_entidades_entidades.id_entidad ")
            sCm.Append("= datos_entidades_organismos.id_entidad ")
            sCm.Append("LEFT OUTER JOIN datos_entidades_personas ON datos_entidades_entidades.id_entidad ")
            sCm.Append("= datos_entidades_personas.id_entidad ")
            ' iIdResumen is an Integer, so ToString yields only digits (and a leading minus for
            ' negatives) that are placed straight into the text.
            sCm.Append("WHERE ( resumenes_economicos.id_resumen = " & iIdResumen.ToString() & " ) ")
            sCm.Append(" order by documentos.id_expediente,documentos.id_documento")
            dbCmClausulas = Database.Item("DBCentral").NewCommand(sCm.ToString())
            Return dbCmClausulas

        Catch erError As Exception
            ' The command is assigned only after NewCommand succeeds, so this dispose matters only
            ' when the failure comes after that assignment.
            If Not dbCmClausulas Is Nothing Then
                dbCmClausulas.Dispose()
                dbCmClausulas = Nothing
            End If
            LogServer.SaveErrorInLogFile(erError)
            ' The original exception reaches callers only through the log; they receive
            ' LogSavedException.
            Throw New LogSavedException()
        Finally
            ' Clearing the builder in Finally runs on both the return path and the throw path.
            sCm = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists the current addresses of an object (iIdEntidad matches deed.id_objeto_con_domicilio),
    ''' with address type, municipality, locality and province names all in language iIdioma. The
    ''' tables are joined by comma with the conditions in WHERE, so an address missing any of the
    ''' four name rows in that language is dropped.
    ''' </summary>
    Public Function dbCmdSelectDomiciliosEntidad(ByVal iIdEntidad As Integer, ByVal iIdioma As Integer, ByVal iTipoDomicilio As Integer, ByVal bMandarFactura As Boolean) As System.Data.IDbCommand

        Dim dbCmClausulas As IDbCommand
        Dim sCm As System.Text.StringBuilder

        Try
            sCm = New System.Text.StringBuilder(928)
            ' ISNULL keeps Calle from turning null when a part is missing: calle 'Mayor', numero
            ' '3', piso null gives 'Mayor, 3 '.
            sCm.Append("SELECT tdi.nombre AS TD , Isnull(ded.calle,'') + ', ' + Isnull(ded.numero,'') + ' ' + Isnull(ded.piso,'') AS Calle ")
            sCm.Append(", tagi_mun.nombre AS Municipio , tagi_loc.nombre AS Localidad ")
            sCm.Append(", Isnull(ded.codigo_postal,'') AS Cp, tagi_prov.Nombre as Provincia ")
            ' tipos_areas_geograficas_idiomas appears three times under different aliases, once
            ' each for municipality, locality and province names.
            sCm.Append("FROM DATOS_DOMICILIOS AS ded , DATOS_OBJETOS_DOMICILIOS AS deed , tipos_domicilios_idiomas AS tdi,")
            sCm.Append("tipos_areas_geograficas_idiomas AS tagi_mun , tipos_areas_geograficas_idiomas AS tagi_loc,")
            sCm.Append("tipos_areas_geograficas_idiomas as tagi_prov, tipos_areas_geograficas as tag_prov ")
            ' A null fecha_final keeps only the address links that are still open.
            sCm.Append(" WHERE deed.id_domicilio = ded.id_domicilio AND deed.fecha_final IS NULL ")
            sCm.Append(" AND tagi_mun.id_area = ded.id_municipio AND tagi_loc.id_area = ded.id_localidad ")
            sCm.Append(" AND tagi_mun.id_idioma = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdioma))
            sCm.Append(" AND TAGI_LOC.ID_IDIOMA = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdioma))
            sCm.Append(" AND deed.id_tipo_domicilio= tdi.id_tipo_domicilio AND tdi.id_idioma = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdioma) & " ")
            ' The province is reached as the parent area of the municipality: the municipality's
            ' area row supplies id_padre_area, which then selects the province name.
            sCm.Append(" AND ded.id_municipio= tag_prov.id_area ")
            sCm.Append(" AND tag_prov.id_padre_area= tagi_prov.id_area ")
            sCm.Append(" AND tagi_prov.id_idioma= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdioma))
            ' -1 means any address type; every other value, including 0, becomes a filter.
            If iTipoDomicilio <> -1 Then sCm.Append(" AND tdi.Id_Tipo_Domicilio = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iTipoDomicilio))
            ' False adds no condition at all, so it returns addresses with any mandarfactura value
            ' rather than only those with 0.
            If bMandarFactura Then sCm.Append(" AND deed.mandarfactura =1 ")
            sCm.Append(" AND deed.id_objeto_con_domicilio= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))
            dbCmClausulas = Database.Item("DBCentral").NewCommand(sCm.ToString())
            Return dbCmClausulas

        Catch erError As Exception
            If Not dbCmClausulas Is Nothing Then
                dbCmClausulas.Dispose()
                dbCmClausulas = Nothing
            End If
            LogServer.SaveErrorInLogFile(erError)
            Throw New LogSavedException()
        Finally
            sCm = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns the bank account, office and bank data registered in the operation channels of
    ''' colegiado entity iIdEntidad; each optional filter is skipped when its argument is -1.
    ''' </summary>
    Public Function dbCmdSelectOficinaEntidadOperacion(ByVal iIdEntidad As Integer, ByVal iIdTipoPago As Integer, ByVal iIdDelegacion As Integer, ByVal iIdCanal As Integer) As System.Data.IDbCommand

        Dim dbCmClausulas As IDbCommand
        Dim sCm As System.Text.StringBuilder

        Try
            sCm = New System.Text.StringBuilder(905)
            ' Both organism names come back as a column called nombre, office name first and bank
            ' name second, so callers must tell them apart by position.
            sCm.Append("SELECT a.id_entidad , numero_entidad , numero_oficina , dc.numero_dc ,dc.numero_cuenta , ob.nombre , oo.nombre  ")
            sCm.Append("FROM arq_colegiados a , datos_entidades_cuentas_bancarias dc , datos_entidades_operaciones_canales_economicos c , ")
            sCm.Append("datos_entidades_bancos_oficinas bo , datos_entidades_bancos b , ")
            sCm.Append("Datos_entidades_organismos ob , datos_entidades_organismos oo ")
            sCm.Append(" WHERE  ")
            sCm.Append(" a.id_entidad = c.id_entidad")
            sCm.Append(" AND dc.id_cuenta = c.id_cuenta")
            sCm.Append(" AND dc.id_entidad_oficina= bo.id_entidad_oficina")
            sCm.Append(" AND bo.id_entidad_banco = b.id_entidad_banco ")
            ' oo is joined on the bank entity and ob on the office entity, which is how the same
            ' organisms table yields two different names.
            sCm.Append(" AND b.Id_entidad_Banco = oo.id_entidad")
            sCm.Append(" AND bo.id_entidad_oficina = ob.id_entidad")
            sCm.Append(" AND a.id_entidad= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))
            ' id_pago and id_delegacion are unqualified, so they resolve only while exactly one
            ' joined table has each column; adding a table with the same column name would make
            ' the query ambiguous.
            If iIdTipoPago <> -1 Then sCm.Append(" AND id_pago= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoPago))
            If iIdDelegacion <> -1 Then sCm.Append(" AND id_delegacion= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDelegacion))
            If iIdCanal <> -1 Then sCm.Append(" AND c.id_canal= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdCanal))
            dbCmClausulas = Database.Item("DBCentral").NewCommand(sCm.ToString())
            Return dbCmClausulas

        Catch erError As Exception

            If Not dbCmClausulas Is Nothing Then
                dbCmClausulas.Dispose()
                dbCmClausulas = Nothing
            End If
            LogServer.SaveErrorInLogFile(erError)
            Throw New LogSavedException()
        Finally
            sCm = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Shortcut that passes -1 for the payment type, delegation and channel, so none of those
    ''' filters is applied.
    ''' </summary>
    Public Function dbCmdSelectOficinaEntidadOperacion(ByVal iIdEntidad As Integer) As System.Data.IDbCommand

        Try
            Return dbCmdSelectOficinaEntidadOperacion(iIdEntidad, -1, -1, -1)

        Catch erError As Exception
            LogServer.SaveErrorInLogFile(erError)
            Throw New LogSavedException()
        End Try
    End Function


    ''' <summary>
    ''' Shortcut that filters by payment type only, passing -1 for delegation and channel.
    ''' </summary>
    Public Function dbCmdSelectOficinaEntidadOperacion(ByVal iIdEntidad As Integer, ByVal iIdTipopago As Integer) As System.Data.IDbCommand

        Try
            Return dbCmdSelectOficinaEntidadOperacion(iIdEntidad, iIdTipopago, -1, -1)

        Catch erError As Exception

            LogServer.SaveErrorInLogFile(erError)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Totals the net pending amount per visado document and destination colegiado for a
    ''' delegation, counting concepts dated on or after dtFecha_Inicial with status 'P' or 'A'. Each
    ''' group also carries the document code, titles, the colegiado's display name and the
    ''' expediente's current location.
    ''' </summary>
    Public Function dbCmdSelectCobrosPendientes(ByVal iIdDelegacion As Number, ByVal dtFecha_Inicial As Date, ByVal iIdIdioma As Integer) As System.Data.IDbCommand
        Dim dbCmClausulas As IDbCommand
        Dim sCm As System.Text.StringBuilder

        Try
            sCm = New System.Text.StringBuilder(9792)
            sCm.Append("SELECT DISTINCT expedientes.id_expediente , documentos.id_documento ")
            sCm.Append(", expedientes.expediente_codigo +  ")
            sCm.Append("',' ")
            ' Documento_Codigo is the expediente code, a comma and the document number, e.g. code
            ' 'E-10' with document 2 gives 'E-10,2'.
            sCm.Append("+ CONVERT ( varchar , documentos.id_documento ) ")
            sCm.Append("AS Documento_Codigo , documentos.titulo +  ")
            sCm.Append("' '")
            sCm.Append("+ isnull(documentos.titulo_complementario,'') AS Documento , arq_colegiados.id_colegiado,  ")
            sCm.Append(" coalesce ( datos_entidades_personas_1.apellido1 ")
            sCm.Append("+ ' '")
            sCm.Append(" ")
            sCm.Append("+ datos_entidades_personas_1.apellido2 +  ")
            sCm.Append("', ' ")
            ' The colegiado name is 'apellido1 apellido2, nombre' for a person; when any of those
            ' parts is null the + result is null and the organism name is used instead.
            sCm.Append("+ datos_entidades_personas_1.nombre , datos_entidades_organismos_1.nombre ")
            sCm.Append(") AS Colegiado ,  ")
            sCm.Append(" tipos_areas_geograficas_idiomas.nombre ")
            sCm.Append("+ ': '  ")
            sCm.Append("+ datos_domicilios.calle +  ")
            sCm.Append("' ' ")
            ' numero and piso fall back to a single space, while calle and the municipality name
            ' are used as stored.
            sCm.Append("+ isnull ( datos_domicilios.numero ,' ') +  ")
            sCm.Append("' '")
            sCm.Append("+ isnull ( datos_domicilios.piso ,' ') AS Emplazamiento , arq_colegiados.id_entidad ")
            ' Net amount per group: importe + iva - importe_irpf summed over its concepts, e.g.
            ' (100 + 21 - 15) + (50 + 10.5 - 7.5) = 159.
            sCm.Append(", sum ( conceptos_economicos.importe + conceptos_economicos.iva ")
            sCm.Append("- conceptos_economicos.importe_irpf ) AS importe ")

            sCm.Append(" FROM         Conceptos_Economicos_Visado INNER JOIN ")
            sCm.Append(" Expedientes ON Conceptos_Economicos_Visado.Id_Expediente = Expedientes.Id_Expediente INNER JOIN ")
            sCm.Append(" Documentos ON Conceptos_Economicos_Visado.Id_Expediente = Documentos.Id_Expediente AND  ")
            sCm.Append(" Conceptos_Economicos_Visado.Id_Documento = Documentos.Id_Documento INNER JOIN ")
            sCm.Append(" Conceptos_Economicos ON Conceptos_Economicos_Visado.Id_Concepto = Conceptos_Economicos.id_Concepto INNER JOIN ")
            ' The colegiado here is the concept's destination entity (Id_Entidad_Destino), unlike
            ' the minutes query, which uses the issuing entity.
            sCm.Append(" ARQ_Colegiados ON Conceptos_Economicos.Id_Entidad_Destino = ARQ_Colegiados.Id_Entidad INNER JOIN ")
            ' The expediente id is matched as the object owning a domicile, so an expediente with
            ' two current addresses is split into two groups, one per Emplazamiento.
            sCm.Append(" DATOS_Objetos_Domicilios ON Expedientes.Id_Expediente = DATOS_Objetos_Domicilios.id_Objeto_Con_Domicilio INNER JOIN ")
            sCm.Append(" DATOS_Domicilios ON DATOS_Objetos_Domicilios.Id_Domicilio = DATOS_Domicilios.Id_Domicilio INNER JOIN ")
            sCm.Append(" TIPOS_Areas_Geograficas_Idiomas ON DATOS_Domicilios.Id_Municipio = TIPOS_Areas_Geograficas_Idiomas.Id_Area LEFT OUTER JOIN")
            sCm.Append(" DATOS_ENTIDADES_Personas datos_entidades_personas_1 ON ")
            sCm.Append(" ARQ_Colegiados.Id_Entidad = datos_entidades_personas_1.Id_Entidad LEFT OUTER JOIN ")
            sCm.Append(" DATOS_ENTIDADES_Organismos datos_entidades_organismos_1 ON ")
            sCm.Append(" ARQ_Colegiados.Id_Entidad = datos_entidades_organismos_1.Id_Entidad ")

            ' The bound is inclusive, so concepts dated exactly on dtFecha_Inicial are counted.
            sCm.Append("WHERE ( conceptos_economicos.fecha > = ")
            sCm.Append(Database.Item("DBCentral").QueryLiteral.FromDate(dtFecha_Inicial))
            sCm.Append(") AND ( ")
            sCm.Append(" conceptos_economicos.id_delegacion = ")
            ' iIdDelegacion and iIdIdioma are appended directly instead of through QueryLiteral,
            ' so the text is whatever Append produces for those values.
            sCm.Append(iIdDelegacion)
            sCm.Append(" ) AND ( ")
            sCm.Append("CONCEPTOS_ECONOMICOS.ESTATUS_CONCEPTO  IN ('P','A') ")

            sCm.Append(") AND ( tipos_areas_geograficas_idiomas.id_idioma ")
            sCm.Append("= ")
            sCm.Append(iIdIdioma)
            ' Only documents with a fecha_visado are considered.
            sCm.Append(" ) AND ( documentos.fecha_visado IS NOT NULL ) ")
            sCm.Append(" AND (DATOS_Objetos_Domicilios.Fecha_Final IS NULL) ")
            ' The GROUP BY repeats every non-aggregated SELECT expression word for word; changing
            ' one of those expressions in the SELECT needs the same change here or the statement
            ' fails.
            sCm.Append(" GROUP by expedientes.id_expediente , documentos.id_documento , ")
            sCm.Append(" expedientes.expediente_codigo +  ',' + CONVERT ( varchar , documentos.id_documento )  , ")
            sCm.Append(" documentos.titulo +  ' '+ isnull(documentos.titulo_complementario,'')  ,arq_colegiados.id_colegiado ,")
            sCm.Append(" coalesce ( datos_entidades_personas_1.apellido1 + ' ' + datos_entidades_personas_1.apellido2 +  ', ' + datos_entidades_personas_1.nombre , datos_entidades_organismos_1.nombre ) , ")
            sCm.Append(" tipos_areas_geograficas_idiomas.nombre + ': '  + datos_domicilios.calle +  ' ' + isnull ( datos_domicilios.numero ,' ') +  ' '+ isnull ( datos_domicilios.piso ,' ')  , ")
            sCm.Append(" arq_colegiados.id_entidad ")

            dbCmClausulas = Database.Item("DBCentral").NewCommand(sCm.ToString())
            Return dbCmClausulas
        Catch erError As Exception
            If Not dbCmClausulas Is Nothing Then
                dbCmClausulas.Dispose()
                dbCmClausulas = Nothing
            End If
            LogServer.SaveErrorInLogFile(erError)
            Throw New LogSavedException()
        Finally
            sCm = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Lists, one row per concept and without totals, the pending concepts (status 'P' only) of the
    ''' fixed concept-type identifier 5 that a colegiado issued to an encargante on visado
    ''' documents. Each row carries the encargante's NIF and name, the location, and the net amount
    ''' of that single concept.
    ''' </summary>
    Public Function dbCmdSelectCobrosPendientesMinutas(ByVal iIdDelegacion As Number, ByVal dtFecha_Inicial As Date, ByVal iIdIdioma As Integer) As System.Data.IDbCommand
        Dim dbCmClausulas As IDbCommand
        Dim sCm As System.Text.StringBuilder

        Try
            sCm = New System.Text.StringBuilder(9792)
            sCm.Append("SELECT DISTINCT expedientes.id_expediente , documentos.id_documento ")
            sCm.Append(", expedientes.expediente_codigo +  ")
            sCm.Append("',' ")
            sCm.Append("+ CONVERT ( varchar , documentos.id_documento ) ")
            sCm.Append("AS Documento_Codigo , documentos.titulo + ' '")
            sCm.Append(" ")
            sCm.Append("+ isnull(documentos.titulo_complementario,'') AS Documento , arq_colegiados.id_colegiado, ")
            sCm.Append(" coalesce ( datos_entidades_personas_1.apellido1 ")
            sCm.Append("+ ' '")
            sCm.Append(" ")
            sCm.Append("+ datos_entidades_personas_1.apellido2 +  ")
            sCm.Append("', ' ")
            sCm.Append("+ datos_entidades_personas_1.nombre , datos_entidades_organismos_1.nombre ")
            ' Encargante is NIF, ':' and the person or organism name, built with the same null
            ' fallback as the colegiado name.
            sCm.Append(") AS Colegiado , datos_entidades_entidades.nif + ':'+ coalesce ( datos_entidades_personas_2.apellido1 ")
            sCm.Append("+ ' '")
            sCm.Append(" ")
            sCm.Append("+ datos_entidades_personas_2.apellido2 +  ")
            sCm.Append("', ' ")
            sCm.Append("+ datos_entidades_personas_2.nombre , datos_entidades_organismos_2.nombre ")
            sCm.Append(") AS Encargante , tipos_areas_geograficas_idiomas.nombre ")
            sCm.Append("+ ': '  ")
            sCm.Append("+ datos_domicilios.calle +  ")
            sCm.Append("' '")
            sCm.Append("+ isnull ( datos_domicilios.numero , ' ') +  ")
            sCm.Append("' '")
            ' id_entidad here is the encargante, not the colegiado, even though the column name
            ' matches the one in dbCmdSelectCobrosPendientes.
            sCm.Append("+ isnull ( datos_domicilios.piso , ' ') AS Emplazamiento ,  encargantes.id_encargante as id_entidad")
            ' No SUM is used, so each concept gives its own row; DISTINCT then merges rows that
            ' match in every column, such as two concepts of 106 on the same document, colegiado
            ' and encargante.
            sCm.Append(", ( conceptos_economicos.importe + conceptos_economicos.iva - conceptos_economicos.importe_irpf ")
            sCm.Append(") AS importe ")
            sCm.Append("FROM         Encargantes INNER JOIN ")
            sCm.Append("  DATOS_Objetos_Domicilios INNER JOIN ")
            sCm.Append(" Expedientes ON DATOS_Objetos_Domicilios.id_Objeto_Con_Domicilio = Expedientes.Id_Expediente INNER JOIN ")
            sCm.Append(" DATOS_Domicilios ON DATOS_Objetos_Domicilios.Id_Domicilio = DATOS_Domicilios.Id_Domicilio INNER JOIN ")
            sCm.Append(" TIPOS_Areas_Geograficas_Idiomas ON DATOS_Domicilios.Id_Municipio = TIPOS_Areas_Geograficas_Idiomas.Id_Area INNER JOIN ")
            sCm.Append(" Conceptos_Economicos_Visado INNER JOIN ")
            sCm.Append(" Documentos ON Conceptos_Economicos_Visado.Id_Expediente = Documentos.Id_Expediente AND  ")
            sCm.Append(" Conceptos_Economicos_Visado.Id_Documento = Documentos.Id_Documento INNER JOIN ")
            sCm.Append(" Conceptos_Economicos ON Conceptos_Economicos_Visado.Id_Concepto = Conceptos_Economicos.id_Concepto ON  ")
            sCm.Append(" Expedientes.Id_Expediente = Documentos.Id_Expediente INNER JOIN ")
            ' Here the colegiado is the issuing entity of the concept.
            sCm.Append(" ARQ_Colegiados ON Conceptos_Economicos.Id_Entidad_Emisora = ARQ_Colegiados.Id_Entidad ON  ")
            sCm.Append(" Encargantes.id_Encargante = Conceptos_Economicos.Id_Entidad_Destino INNER JOIN ")
            sCm.Append(" Tipos_Conceptos_Economicos ON Conceptos_Economicos.Id_Tipo_Concepto = Tipos_Conceptos_Economicos.id_Tipo_Concepto INNER JOIN ")
            ' The join through TIPOS_Conceptos_Economicos_Identificadores also drops concept types
            ' whose identifier has no row in that table.
            sCm.Append(" TIPOS_Conceptos_Economicos_Identificadores ON  ")
            sCm.Append(" Tipos_Conceptos_Economicos.Identificador = TIPOS_Conceptos_Economicos_Identificadores.Identificador INNER JOIN ")
            sCm.Append(" DATOS_ENTIDADES_Entidades ON Encargantes.id_Encargante = DATOS_ENTIDADES_Entidades.Id_Entidad LEFT OUTER JOIN ")
            sCm.Append(" DATOS_ENTIDADES_Organismos DATOS_ENTIDADES_Organismos_2 ON  ")
            sCm.Append(" DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Organismos_2.Id_Entidad LEFT OUTER JOIN ")
            sCm.Append(" DATOS_ENTIDADES_Personas DATOS_ENTIDADES_Personas_2 ON  ")
            sCm.Append(" DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas_2.Id_Entidad LEFT OUTER JOIN ")
            sCm.Append(" DATOS_ENTIDADES_Organismos DATOS_ENTIDADES_Organismos_1 ON  ")
            sCm.Append(" ARQ_Colegiados.Id_Entidad = DATOS_ENTIDADES_Organismos_1.Id_Entidad LEFT OUTER JOIN ")
            sCm.Append(" DATOS_ENTIDADES_Personas DATOS_ENTIDADES_Personas_1 ON ")
            sCm.Append(" ARQ_Colegiados.Id_Entidad = DATOS_ENTIDADES_Personas_1.Id_Entidad ")
            sCm.Append(" WHERE  (TIPOS_Areas_Geograficas_Idiomas.Id_Idioma =  " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma) & ") AND (Documentos.Fecha_Visado IS NOT NULL)   ")
            sCm.Append(" AND (Conceptos_Economicos.Fecha >= " & Database.Item("DBCentral").QueryLiteral.FromDate(dtFecha_Inicial) & " )  ")
            sCm.Append(" AND (Conceptos_Economicos.id_delegacion = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDelegacion) & ") ")
            sCm.Append(" AND (Conceptos_Economicos.Estatus_Concepto = 'P')  ")
            ' The identifier is concatenated as the number 5, giving the text "= 5".
            sCm.Append(" AND (Tipos_Conceptos_Economicos.Identificador = " & 5 & " ) ")
            sCm.Append(" AND (DATOS_Objetos_Domicilios.Fecha_Final IS NULL) ")
            ' The ordering groups rows by expediente, then document, then colegiado, so callers
            ' reading in sequence see each document's concepts together.
            sCm.Append("ORDER BY expedientes.id_expediente , documentos.id_documento , arq_colegiados.id_colegiado ")

            dbCmClausulas = Database.Item("DBCentral").NewCommand(sCm.ToString())
            Return dbCmClausulas
        Catch erError As Exception
            If Not dbCmClausulas Is Nothing Then
                dbCmClausulas.Dispose()
                dbCmClausulas = Nothing
            End If
            LogServer.SaveErrorInLogFile(erError)
            Throw New LogSavedException()
        Finally
            sCm = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Reads Configuracion_Delegacion rows for delegation entity iIdEntidad; -1 as language means
    ''' any language, and Nothing as key means any key.
    ''' </summary>
    Public Function dbCmdSelectConfiguracionDelegacion(ByVal iIdEntidad As Integer, ByVal iIdIdioma As Integer, ByVal sClave As String) As System.Data.IDbCommand
        Dim dbCmClausulas As IDbCommand
        Dim sCm As System.Text.StringBuilder
        Try
            sCm = New System.Text.StringBuilder(322)
            sCm.Append("SELECT * ")
            sCm.Append("FROM Configuracion_Delegacion ")
            sCm.Append("WHERE id_entidad_delegacion = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))
            If iIdIdioma <> -1 Then sCm.Append(" AND id_idioma = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma))
            ' Only Nothing skips the key filter; any other string value, including empty text, is
            ' compared through FromString.
            If sClave IsNot Nothing Then sCm.Append(" AND clave = " & Database.Item("DBCentral").QueryLiteral.FromString(sClave))
            dbCmClausulas = Database.Item("DBCentral").NewCommand(sCm.ToString())
            Return dbCmClausulas
        Catch erError As Exception
            If Not dbCmClausulas Is Nothing Then
                dbCmClausulas.Dispose()
                dbCmClausulas = Nothing
            End If
            LogServer.SaveErrorInLogFile(erError)
            Throw New LogSavedException()
        Finally
            sCm = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Shortcut that passes -1 so rows of every language are returned for the given key.
    ''' </summary>
    Public Function dbCmdSelectConfiguracionDelegacion(ByVal iIdEntidad As Integer, ByVal sClave As String) As System.Data.IDbCommand
        Try
            Return dbCmdSelectConfiguracionDelegacion(iIdEntidad, -1, sClave)
        Catch erError As Exception
            LogServer.SaveErrorInLogFile(erError)
            Throw New LogSavedException()
        End Try
    End Function


    ''' <summary>
    ''' Returns each different review text on the documents of colegiado iIdColegiado that are
    ''' reached through the visado concepts of summary iIdResumen.
    ''' </summary>
    Public Function dbCmdSelectResenaColegiadoEnResumen(ByVal iIdColegiado As Integer, ByVal iIdResumen As Integer) As System.Data.IDbCommand
        Dim dbCmClausulas As IDbCommand
        Dim sCm As System.Text.StringBuilder
        Try
            sCm = New System.Text.StringBuilder(322)
            ' ISNULL turns a missing review into empty text, and DISTINCT then collapses identical
            ' texts, so a null review and an empty review share one row.
            sCm.Append("SELECT DISTINCT isnull(Documentos_Colegiados.Resena,'') ")
            sCm.Append(" FROM         Resumenes_Conceptos_Economicos INNER JOIN ")
            sCm.Append(" Conceptos_Economicos_Visado ON Resumenes_Conceptos_Economicos.Id_Concepto = Conceptos_Economicos_Visado.Id_Concepto INNER JOIN ")
            sCm.Append(" Documentos_Colegiados ON Conceptos_Economicos_Visado.Id_Expediente = Documentos_Colegiados.Id_Expediente AND  ")
            sCm.Append(" Conceptos_Economicos_Visado.Id_Documento = Documentos_Colegiados.Id_Documento ")
            sCm.Append("WHERE id_colegiado = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado))
            sCm.Append(" AND Resumenes_Conceptos_Economicos.id_resumen = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdResumen))
            dbCmClausulas = Database.Item("DBCentral").NewCommand(sCm.ToString())
            Return dbCmClausulas
        Catch erError As Exception
            If Not dbCmClausulas Is Nothing Then
                dbCmClausulas.Dispose()
                dbCmClausulas = Nothing
            End If
            LogServer.SaveErrorInLogFile(erError)
            Throw New LogSavedException()
        Finally
            sCm = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Looks up the collection-management id that Documentos_Colegiados holds for one document and
    ''' the colegiado entity iIdentidad.
    ''' </summary>
    Public Function dbCmdSelectDocumentoColegiadoGestionCobro(ByVal IdExpediente As String, ByVal IdDocumento As String, ByVal iIdentidad As Integer) As System.Data.IDbCommand
        Dim dbCmClausulas As IDbCommand
        Dim sCm As System.Text.StringBuilder
        Try
            sCm = New System.Text.StringBuilder(1100)
            sCm.Append(" SELECT  Documentos_Colegiados.id_gestion_cobro ")
            sCm.Append(" FROM   ARQ_Colegiados  INNER JOIN ")
            ' The document's colegiado is matched through Id_Colegiado_actual, so the entity
            ' filter applies to the colegiado's current record.
            sCm.Append(" Documentos_Colegiados  ON ARQ_Colegiados.Id_Colegiado_actual = Documentos_Colegiados.Id_Colegiado ")
            sCm.Append(" WHERE  ")
            ' The ids arrive as strings and go through CDbl; text such as '12' becomes 12, while
            ' non-numeric text throws here and ends in the log-and-rethrow path.
            sCm.Append("  id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(IdExpediente)))
            sCm.Append(" AND id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(IdDocumento)))
            sCm.Append(" AND id_entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdentidad))
            sCm.Append(" ")

            dbCmClausulas = Database.Item("DBCentral").NewCommand(sCm.ToString())
            Return dbCmClausulas
        Catch erError As Exception
            If Not dbCmClausulas Is Nothing Then
                dbCmClausulas.Dispose()
                dbCmClausulas = Nothing
            End If
            LogServer.SaveErrorInLogFile(erError)
            Throw New LogSavedException()
        Finally
            sCm = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sets the payment channel of the document rows belonging to colegiado entity iIdEntidad, and
    ''' stamps the modification date and user.
    ''' </summary>
    Public Function dbCmdUpdateCanalPagoColegiadoEnDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEntidad As Integer, ByVal iIdCanal As Integer, ByVal sUsuario As String) As System.Data.IDbCommand

        Dim dbCmClausulas As IDbCommand
        Dim sCm As System.Text.StringBuilder

        Try
            sCm = New System.Text.StringBuilder(509)
            sCm.Append("UPDATE documentos_colegiados SET ")
            ' The channel number is written as a string literal, e.g. 3 becomes '3', leaving the
            ' conversion to the database.
            sCm.Append(" id_canal= " & Database.Item("DBCentral").QueryLiteral.FromString(CStr(iIdCanal)))
            ' Now is taken when the command is built, so the stored modification time is the build
            ' time, not the execution time.
            sCm.Append(" ,documentos_colegiados.ultima_modificacion_fecha=" & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sCm.Append(" ,documentos_colegiados.ultima_modificacion_usuario=" & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            ' The UPDATE ... FROM join limits the update to Documentos_Colegiados rows whose
            ' colegiado's current record has the given id_entidad; every matching row for that
            ' document is changed.
            sCm.Append(" FROM  ARQ_Colegiados INNER JOIN ")
            sCm.Append(" Documentos_Colegiados ON ARQ_Colegiados.Id_colegiado_actual = Documentos_Colegiados.Id_Colegiado ")
            sCm.Append(" WHERE id_expediente = ")
            ' The three ids are Integers appended as plain digits without QueryLiteral.
            sCm.Append(iIdExpediente)
            sCm.Append(" AND id_documento = ")
            sCm.Append(iIdDocumento)
            sCm.Append(" ")
            sCm.Append(" AND id_entidad = ")
            sCm.Append(iIdEntidad)
            sCm.Append(" ")
            dbCmClausulas = Database.Item("DBCentral").NewCommand(sCm.ToString())
            Return dbCmClausulas

        Catch erError As Exception
            If Not dbCmClausulas Is Nothing Then
                dbCmClausulas.Dispose()
                dbCmClausulas = Nothing
            End If
            LogServer.SaveErrorInLogFile(erError)
            Throw New LogSavedException()
        Finally
            sCm = Nothing
        End Try
    End Function

End Module
