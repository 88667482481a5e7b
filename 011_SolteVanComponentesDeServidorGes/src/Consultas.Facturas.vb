Imports System
Imports System.Data
Imports System.Text
Imports SolteVan.ComponentesDeServicio
Imports Generic
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server

Partial Public Module Consultas

    '20060811
    ''' <summary>
    ''' Devuelve una consulta que devuelve los los domicilios y expedientes(titulo)
    ''' de la factura ,su idioma y  su entidad asociada 
    ''' </summary>
    ''' <param name="iIdFactura">Identificador de la factura</param>
    ''' <param name="iIdIdioma">Id del idioma</param>
    ''' <returns>Un objeto de tipo IDbCommand con la consulta de los titulares de los expedientes y entidades</returns>
    Public Function dbCmdSelectDomiciliosExpedientesEnFactura( _
            ByVal iIdFactura As Integer _
            , ByVal iIdIdioma As Integer _
        ) As IDbCommand
        ' A VB local without an initializer starts as Nothing.
        Dim _InternalC As IDbCommand
        Dim _InternalStringBuilder As StringBuilder
        Try
            ' This is only the starting capacity. The builder grows if the statement is longer.
            _InternalStringBuilder = New StringBuilder(928)
            ' Each part is wrapped in Isnull so one missing part does not make the whole Calle
            ' NULL. Calle 'Mayor', numero '5' and piso NULL give 'Mayor, 5 '.
            _InternalStringBuilder.Append("SELECT tdi.nombre AS TD , Isnull(rtrim(ded.calle),'') + ', ' + Isnull(rtrim(ded.numero),'') + ' ' + Isnull(rtrim(ded.piso),'') AS Calle ")
            _InternalStringBuilder.Append(", tagi_mun.nombre AS Municipio , tagi_loc.nombre AS Localidad  ")
            _InternalStringBuilder.Append(", Isnull(ded.codigo_postal,'') AS Cp,expediente_Codigo,titulo ")
            _InternalStringBuilder.Append("FROM DATOS_DOMICILIOS AS ded , DATOS_OBJETOS_DOMICILIOS ")
            _InternalStringBuilder.Append("AS deed , tipos_areas_geograficas_idiomas AS tagi_mun , tipos_areas_geograficas_idiomas ")
            _InternalStringBuilder.Append("AS tagi_loc , tipos_domicilios_idiomas AS tdi, expedientes e ")
            ' Only address links with no end date, meaning current addresses, are returned.
            _InternalStringBuilder.Append(" WHERE deed.id_domicilio = ded.id_domicilio AND deed.fecha_final IS NULL ")
            _InternalStringBuilder.Append(" AND tagi_mun.id_area = ded.id_municipio AND tagi_loc.id_area = ded.id_localidad ")
            ' The same language id is applied to the municipality, the locality and the address
            ' type. If any of the three has no translation in that language, the inner joins drop
            ' the address.
            _InternalStringBuilder.Append(" AND tagi_mun.id_idioma = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma))
            _InternalStringBuilder.Append(" AND TAGI_LOC.ID_IDIOMA = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma))
            _InternalStringBuilder.Append(" AND deed.id_tipo_domicilio= tdi.id_tipo_domicilio AND tdi.id_idioma = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma) & " ")
            ' Joining the expediente to the address owner keeps only addresses whose owning object
            ' is an expediente, and brings in its code and title.
            _InternalStringBuilder.Append(" AND e.id_Expediente=deed.id_objeto_con_domicilio ")

            ' The subquery restricts the result to expedientes with at least one concept in the
            ' invoice. Its alias e is separate from the outer e and is not correlated with it.
            _InternalStringBuilder.Append(" AND deed.id_objeto_con_domicilio in ")
            _InternalStringBuilder.Append(" ( ")
            _InternalStringBuilder.Append(" select distinct v.id_Expediente ")
            _InternalStringBuilder.Append(" from conceptos_Economicos c, conceptos_Economicos_visado v, resumenes_Conceptos_Economicos r,expedientes e ")
            _InternalStringBuilder.Append(" where ")
            _InternalStringBuilder.Append(" c.id_concepto = v.id_concepto ")
            _InternalStringBuilder.Append(" and r.id_concepto=c.id_concepto ")
            _InternalStringBuilder.Append(" and v.id_Expediente=e.id_Expediente  ")
            _InternalStringBuilder.Append(" and r.id_factura= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdFactura))
            _InternalStringBuilder.Append(" )")

            ' The command is returned undisposed. The caller owns it and must dispose it after
            ' running it.
            _InternalC = Database.Item("DBCentral").NewCommand(_InternalStringBuilder.ToString)
            Return _InternalC
        Catch ex As Exception
            If _InternalC IsNot Nothing Then
                _InternalC.Dispose()
                _InternalC = Nothing
            End If
            ' Only LogServer's log file keeps the original exception. The caller sees a bare
            ' LogSavedException.
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            _InternalStringBuilder = Nothing
        End Try
    End Function
    'End 20060811

    '28-07-2006
    ''' <summary>
    '''   Función que devuelve una sentencia para obtener los conceptos economicos(tortafen) 
    '''   que entran en la factura.
    ''' </summary>
    ''' <param name="iIdFactura">Identificador de la factura</param>
    ''' <returns>Un objeto de tipo IDbCommand con la consulta de los conceptos economicos PARA TORTAFEN que 
    '''   entran en la factura.
    ''' </returns>
    ''' <remarks>
    ''' <para>Fecha de creación: 21/12/2005</para>
    ''' </remarks>
    Public Function dbCmdSelectConceptosEconomicosEnFactura( _
            ByVal iIdFactura As Integer _
        ) As IDbCommand
        Dim _InternalC As IDbCommand
        Dim _InternalStringBuilder As StringBuilder
        Try
            _InternalStringBuilder = New StringBuilder(1802)
            ' convert is needed because + between varchar and int would try to turn the code into
            ' a number. Code 'E1' and document 12 give 'E1, 12'.
            _InternalStringBuilder.Append("SELECT v.id_expediente,v.id_documento, e.Expediente_Codigo+', '+convert(varchar,v.id_documento) as Expediente, c.importe,c.importe_irpf,c.iva,c.Id_Entidad_destino, c.descripcion,c.fecha,c.estatus_concepto,t.numcuenta,t.factura_serie  ")
            _InternalStringBuilder.Append(" FROM resumenes_conceptos_economicos r, conceptos_Economicos c, conceptos_economicos_visado v, expedientes e, tipos_Conceptos_economicos t")
            _InternalStringBuilder.Append(" WHERE r.id_concepto=c.id_concepto ")
            _InternalStringBuilder.Append(" AND c.id_tipo_concepto=t.id_tipo_concepto ")
            _InternalStringBuilder.Append(" AND c.id_concepto=v.id_concepto ")
            _InternalStringBuilder.Append(" AND v.id_Expediente=e.id_Expediente ")
            '20060810
            _InternalStringBuilder.Append(" AND t.facturable_tortafen = 1")
            _InternalStringBuilder.Append(" AND t.factura_essuplido=0")
            'End 20060810

            _InternalStringBuilder.Append(" AND r.id_factura = ")
            ' The id is an Integer, so its text is digits only and needs no quoting.
            _InternalStringBuilder.Append(iIdFactura)
            _InternalC = Database.Item("DBCentral").NewCommand(_InternalStringBuilder.ToString)
            ' The caller owns the returned command and must dispose it.
            Return _InternalC
        Catch ex As Exception
            If _InternalC IsNot Nothing Then
                _InternalC.Dispose()
                _InternalC = Nothing
            End If
            ' The original error is kept only in the log file, and callers receive
            ' LogSavedException with no inner exception.
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            _InternalStringBuilder = Nothing
        End Try
    End Function
    '16-11-2006
    Public Function dbCmdSelectConceptosEconomicosSuplidosEnFactura( _
            ByVal iIdFactura As Integer _
        ) As IDbCommand
        ' Lists the pass-through concepts of one invoice. It returns the same columns, in the same
        ' order, as dbCmdSelectConceptosEconomicosEnFactura, so callers can read both results the
        ' same way.
        Dim _InternalC As IDbCommand
        Dim _InternalStringBuilder As StringBuilder
        Try
            _InternalStringBuilder = New StringBuilder(1802)
            _InternalStringBuilder.Append("SELECT v.id_expediente,v.id_documento, e.Expediente_Codigo+', '+convert(varchar,v.id_documento) as Expediente,c.importe,c.importe_irpf,c.iva,c.Id_Entidad_destino, c.descripcion,c.fecha,c.estatus_concepto,t.numcuenta,t.factura_serie  ")
            _InternalStringBuilder.Append(" FROM resumenes_conceptos_economicos r, conceptos_Economicos c,tipos_Conceptos_economicos t, conceptos_Economicos_visado v, expedientes e ")
            _InternalStringBuilder.Append(" WHERE r.id_concepto=c.id_concepto ")
            _InternalStringBuilder.Append(" AND c.id_tipo_concepto=t.id_tipo_concepto ")
            _InternalStringBuilder.Append(" AND c.id_concepto=v.id_concepto ")
            _InternalStringBuilder.Append(" AND v.id_Expediente=e.id_Expediente ")

            ' These are the complement of the filter in dbCmdSelectConceptosEconomicosEnFactura:
            ' pass-through only, never billable.
            _InternalStringBuilder.Append(" AND t.facturable_tortafen=0")
            _InternalStringBuilder.Append(" AND t.factura_essuplido=1")


            _InternalStringBuilder.Append(" AND r.id_factura = ")
            _InternalStringBuilder.Append(iIdFactura)
            _InternalC = Database.Item("DBCentral").NewCommand(_InternalStringBuilder.ToString)
            Return _InternalC
        Catch ex As Exception
            If _InternalC IsNot Nothing Then
                _InternalC.Dispose()
                _InternalC = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            _InternalStringBuilder = Nothing
        End Try
    End Function
    '29-12-2005

    ''' <summary>
    '''   Función que devuelve una sentencia para obtener el último número de factura  
    '''   en el rango de numeros del Centro.
    ''' </summary>
    ''' <returns>Un objeto de tipo IDbCommand con la consulta del último número de factura
    '''    del Centro.
    ''' </returns>
    ''' <remarks>
    ''' <para>Fecha de creación: 21/12/2005</para>
    ''' </remarks>
    Public Function dbCmdSelectUltimoNumFactura(ByVal sCabecera As String, ByVal iNumCaracteresCabecera As Integer, ByVal lmin As Long, ByVal lmax As Long) As IDbCommand
        Dim _InternalC As IDbCommand
        Dim _InternalStringBuilder As StringBuilder
        Try
            _InternalStringBuilder = New StringBuilder(222)
            ' The numeric part starts right after the header and takes up to 15 characters. With
            ' header "AB" and a length of 2, "AB000457" yields 457. MAX returns NULL when no
            ' number matches, so callers must handle a null result for an empty range.
            _InternalStringBuilder.Append(" SELECT MAX(convert(int,substring(num_factura," & (iNumCaracteresCabecera + 1).ToString & ",15))) ")
            _InternalStringBuilder.Append(" FROM  facturas_tortafen ")
            ' iNumCaracteresCabecera should be the length of sCabecera. Both the prefix test and
            ' the start of the numeric part depend on it, so a mismatch compares the wrong
            ' characters. Every matching number needs a digit-only remainder that fits in int.
            _InternalStringBuilder.Append(" WHERE  substring(num_factura,1," & iNumCaracteresCabecera.ToString & ")= " & Database.Item("DBCentral").QueryLiteral.FromString(sCabecera) & " ")
            ' Numbers whose third character is 'A' are always left out, whatever the header
            ' length, so they never count toward the last number found here.
            _InternalStringBuilder.Append(" AND  substring(num_factura,3,1)<> 'A'  ") '20120313
            ' The range is inclusive at both ends. With lmin 1000 and lmax 1999, the result is the
            ' highest number from 1000 to 1999, or NULL if none exists yet.
            _InternalStringBuilder.Append(" AND convert(int,substring(num_factura," & (iNumCaracteresCabecera + 1).ToString & ",15)) >= " & Database.Item("DBCentral").QueryLiteral.FromNumber(lmin))
            _InternalStringBuilder.Append(" AND convert(int,substring(num_factura," & (iNumCaracteresCabecera + 1).ToString & ",15)) <=  " & Database.Item("DBCentral").QueryLiteral.FromNumber(lmax))

            ' The caller owns the returned command and must dispose it.
            _InternalC = Database.Item("DBCentral").NewCommand(_InternalStringBuilder.ToString)
            Return _InternalC
        Catch ex As Exception
            If _InternalC IsNot Nothing Then
                _InternalC.Dispose()
                _InternalC = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            _InternalStringBuilder = Nothing
        End Try
    End Function

    '09-01-2006
    ''' <summary>
    '''   Función que devuelve una sentencia para obtener datos de una factura o facturas. 
    ''' </summary>
    ''' <param name="iIdResumen">Identificador del resumen id_resumen.</param>
    ''' <returns>Un objeto de tipo IDbCommand con la consulta de los expedientes 
    ''' </returns>
    ''' <remarks>
    ''' <para>Fecha de creación: 21/12/2005</para>
    ''' </remarks>
    Public Function dbCmdSelectFacturasResumen( _
            ByVal iIdResumen As Integer _
        ) As IDbCommand
        Dim _InternalC As IDbCommand
        Dim _InternalStringBuilder As StringBuilder
        Try
            _InternalStringBuilder = New StringBuilder(182)
            ' The join yields one row per concept of the resumen, all repeating the invoice
            ' columns. TOP (1) cuts these down to a single row.
            _InternalStringBuilder.Append("SELECT top (1) f.*,isnull(c.num_factura,'')  as num_factura ")
            _InternalStringBuilder.Append("FROM resumenes_conceptos_economicos r , facturas f ,facturas_tortafen c ")
            ' *= is the old outer-join form that keeps f rows with no facturas_tortafen match. For
            ' those rows num_factura comes back as '' rather than NULL.
            _InternalStringBuilder.Append("WHERE r.id_factura = f.id_factura AND f.id_factura *= c.id_factura AND r.id_resumen = " + iIdResumen.ToString + "")
            _InternalStringBuilder.Append(" ")
            _InternalC = Database.Item("DBCentral").NewCommand(_InternalStringBuilder.ToString)
            Return _InternalC
        Catch ex As Exception
            If _InternalC IsNot Nothing Then
                _InternalC.Dispose()
                _InternalC = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            _InternalStringBuilder = Nothing
        End Try
    End Function

    '06-03-2106
    ''' <summary>
    '''   Función que devuelve una sentencia para obtener datos de una factura o facturas. 
    ''' </summary>
    ''' <param name="iIdFactura">Identificador de la factura id_factura.</param>
    ''' <returns>Un objeto de tipo IDbCommand con la consulta de los expedientes 
    ''' </returns>
    ''' <remarks>
    ''' <para>Fecha de creación: 21/12/2005</para>
    ''' </remarks>
    Public Function dbCmdSelectFacturaTortafen( _
            ByVal iIdFactura As Integer _
        ) As IDbCommand
        Dim _InternalC As IDbCommand
        Dim _InternalStringBuilder As StringBuilder
        Try
            _InternalStringBuilder = New StringBuilder(182)
            _InternalStringBuilder.Append("SELECT f.id_factura,id_emisor,id_entidad,nif_emisor,nif_entidad,fecha,fecha_anulacion,importe_total,importe_total_neto,importe_iva,importe_irpf,estatus,tipo_tratamiento_iva,f.ultima_modificacion_fecha,f.ultima_modificacion_usuario,isnull(c.num_factura,'')  as num_factura ")
            _InternalStringBuilder.Append("FROM facturas f ,facturas_tortafen c ")
            ' Invoices with no facturas_tortafen row are still returned, with num_factura as ''.
            ' An unknown id_factura returns no row.
            _InternalStringBuilder.Append("WHERE  f.id_factura *= c.id_factura AND f.id_factura = " + iIdFactura.ToString + "")
            _InternalStringBuilder.Append(" ")
            _InternalC = Database.Item("DBCentral").NewCommand(_InternalStringBuilder.ToString)
            Return _InternalC
        Catch ex As Exception
            If _InternalC IsNot Nothing Then
                _InternalC.Dispose()
                _InternalC = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            _InternalStringBuilder = Nothing
        End Try
    End Function
    '11-01-2006
    ''' <summary>
    '''   Función que devuelve una sentencia para obtener el id_resumen_tortafen
    '''   e  id_resumen_externo dado un id_resumen u otro valor si el resumen es
    '''    un resumen de los dos colegios ( resumen TORTAFEN y resumen externo) 
    ''' </summary>
    ''' <param name="iIdResumen">Identificador del resumen id_resumen.</param>
    ''' <returns>Un objeto de tipo IDbCommand con la consulta del caracter del
    '''   resumen.
    ''' </returns>
    ''' <remarks>
    ''' <para>Fecha de creación: 11/01/2006</para>
    ''' </remarks>
    Public Function dbCmdSelectCaracterResumen( _
            ByVal iIdResumen As Integer _
        ) As IDbCommand
        Dim _InternalC As IDbCommand
        Dim _InternalStringBuilder As StringBuilder
        Try
            _InternalStringBuilder = New StringBuilder(530)
            ' Both joins are outer joins, so each id column is NULL when the resumen has no row in
            ' that table. Both are filled when it has rows in both. An id_resumen missing from
            ' resumenes_economicos returns no row.
            _InternalStringBuilder.Append("SELECT resumenes_tortafen_liquidaciones.id_resumen_tortafen , resumenes_externos.id_resumen_externo ")
            _InternalStringBuilder.Append("FROM resumenes_economicos ")
            _InternalStringBuilder.Append("LEFT OUTER JOIN resumenes_tortafen_liquidaciones ON ")
            _InternalStringBuilder.Append("RESUMENES_ECONOMICOS.ID_RESUMEN = resumenes_tortafen_liquidaciones.id_resumen_tortafen ")
            _InternalStringBuilder.Append("LEFT OUTER JOIN resumenes_externos ON resumenes_economicos.id_resumen ")
            _InternalStringBuilder.Append("= resumenes_externos.id_resumen_externo ")
            _InternalStringBuilder.Append("WHERE ( resumenes_economicos.id_resumen = ")
            _InternalStringBuilder.Append(iIdResumen)
            _InternalStringBuilder.Append(" ) ")
            _InternalC = Database.Item("DBCentral").NewCommand(_InternalStringBuilder.ToString)
            Return _InternalC
        Catch ex As Exception
            If _InternalC IsNot Nothing Then
                _InternalC.Dispose()
                _InternalC = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            _InternalStringBuilder = Nothing
        End Try
    End Function
    '11-01-2006
    ''' <summary>
    '''   Función que devuelve si existe un resumen en 
    '''   la tabla de resumenes externos
    ''' </summary>
    ''' <param name="iIdResumen">Identificador del resumen id_resumen.</param>
    ''' <returns>Un valor 0 o mayor que cero si existe el resumen en la tabla
    '''   de resumenes externos.
    ''' </returns>
    ''' <remarks>
    ''' <para>Fecha de creación: 11/01/2006</para>
    ''' </remarks>
    Public Function dbCmdSelectExisteResumenExterno( _
            ByVal iIdResumen As Integer _
        ) As IDbCommand
        Dim _InternalC As IDbCommand
        Dim _InternalStringBuilder As StringBuilder
        Try
            _InternalStringBuilder = New StringBuilder(230)
            ' count(*) always returns exactly one row. 0 means the resumen is absent, so callers
            ' should test for greater than zero, not for equality with 1.
            _InternalStringBuilder.Append("SELECT count(*) ")
            _InternalStringBuilder.Append(" FROM resumenes_externos ")
            _InternalStringBuilder.Append(" WHERE ( resumenes_externos.id_resumen_externo = ")
            _InternalStringBuilder.Append(iIdResumen)
            _InternalStringBuilder.Append(" ) ")
            _InternalC = Database.Item("DBCentral").NewCommand(_InternalStringBuilder.ToString)
            Return _InternalC
        Catch ex As Exception
            If _InternalC IsNot Nothing Then
                _InternalC.Dispose()
                _InternalC = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            _InternalStringBuilder = Nothing
        End Try
    End Function
    '11-01-2006
    ''' <summary>
    '''   Función que devuelve si existe un resumen en 
    '''   la tabla de resumenes tortafen
    ''' </summary>
    ''' <param name="iIdResumen">Identificador del resumen id_resumen.</param>
    ''' <returns>Un valor 0 o mayor que cero si existe el resumen en la tabla
    '''   de resumenes tortafen.
    ''' </returns>
    ''' <remarks>
    ''' <para>Fecha de creación: 11/01/2006</para>
    ''' </remarks>
    Public Function dbCmdSelectExisteResumenTORTAFEN( _
            ByVal iIdResumen As Integer _
        ) As IDbCommand
        Dim _InternalC As IDbCommand
        Dim _InternalStringBuilder As StringBuilder
        Try
            _InternalStringBuilder = New StringBuilder(230)
            ' count(*) always returns exactly one row. Any value above zero means the resumen has
            ' a row in resumenes_tortafen_liquidaciones.
            _InternalStringBuilder.Append("SELECT count(*) ")
            _InternalStringBuilder.Append(" FROM resumenes_tortafen_liquidaciones ")
            _InternalStringBuilder.Append(" WHERE ( resumenes_tortafen_liquidaciones.id_resumen_tortafen = ")
            _InternalStringBuilder.Append(iIdResumen)
            _InternalStringBuilder.Append(" ) ")
            _InternalC = Database.Item("DBCentral").NewCommand(_InternalStringBuilder.ToString)
            Return _InternalC
        Catch ex As Exception
            If _InternalC IsNot Nothing Then
                _InternalC.Dispose()
                _InternalC = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            _InternalStringBuilder = Nothing
        End Try
    End Function
    '12-01-2006
    ''' <summary>
    '''   Función que devuele una sentencia para obtener la información 
    '''   de facturas de un resumen externo
    ''' </summary>
    ''' <param name="iIdResumen">Identificador del resumen id_resumen.</param>
    ''' <returns>Un objeto de tipo IDbCommand con la consulta de la información del
    '''   resumen externo.
    ''' </returns>
    ''' <remarks>
    ''' <para>Fecha de creación: 11/01/2006</para>
    ''' </remarks>
    Public Function dbCmdSelectInfoResumenExterno( _
            ByVal iIdResumen As Integer _
        ) As IDbCommand
        Dim _InternalC As IDbCommand
        Dim _InternalStringBuilder As StringBuilder
        Try
            _InternalStringBuilder = New StringBuilder(1214)
            _InternalStringBuilder.Append("SELECT resumenes_externos.id_entidad_colegiado as id_emisor  , resumenes_externos.id_entidad_encargante as id_entidad_cliente ")
            _InternalStringBuilder.Append(", sum ( conceptos_economicos.importe ) AS importe , ")
            _InternalStringBuilder.Append("sum ( conceptos_economicos.importe_irpf ) AS irpf , sum ( conceptos_economicos.iva ")
            ' MAX reports the highest rate when the summed concepts carry different IVA
            ' percentages.
            _InternalStringBuilder.Append(") AS iva , max ( DISTINCT tipos_conceptos_economicos.porcentajeiva ")
            _InternalStringBuilder.Append(") AS TIPO_IVA ")
            _InternalStringBuilder.Append("FROM resumenes_economicos ")
            _InternalStringBuilder.Append("INNER JOIN resumenes_externos ON resumenes_economicos.id_resumen ")
            _InternalStringBuilder.Append("= resumenes_externos.id_resumen_Externo ")
            _InternalStringBuilder.Append("INNER JOIN resumenes_conceptos_economicos ON resumenes_economicos.id_resumen ")
            _InternalStringBuilder.Append("= resumenes_conceptos_economicos.id_resumen ")
            _InternalStringBuilder.Append("INNER JOIN conceptos_economicos ON resumenes_conceptos_economicos.id_concepto ")
            _InternalStringBuilder.Append("= conceptos_economicos.id_concepto ")
            _InternalStringBuilder.Append("INNER JOIN tipos_conceptos_economicos ON conceptos_economicos.id_tipo_concepto ")
            _InternalStringBuilder.Append("= tipos_conceptos_economicos.id_tipo_concepto ")
            ' Only externally billable concept types are summed. A resumen with none of them
            ' returns no row, because of the GROUP BY.
            _InternalStringBuilder.Append("WHERE ( tipos_conceptos_economicos.facturable_externo = 1 ) AND ")
            _InternalStringBuilder.Append("( resumenes_conceptos_economicos.id_resumen = ")
            _InternalStringBuilder.Append(iIdResumen)
            _InternalStringBuilder.Append(" ) ")
            ' estatus_resumen is grouped on but not selected, so rows that differ only in status
            ' come back as separate rows with identical visible keys.
            _InternalStringBuilder.Append("GROUP BY resumenes_externos.id_entidad_colegiado , resumenes_economicos.estatus_resumen ")
            _InternalStringBuilder.Append(", resumenes_externos.id_entidad_encargante ")
            _InternalC = Database.Item("DBCentral").NewCommand(_InternalStringBuilder.ToString)
            Return _InternalC
        Catch ex As Exception
            If _InternalC IsNot Nothing Then
                _InternalC.Dispose()
                _InternalC = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            _InternalStringBuilder = Nothing
        End Try
    End Function
    '12-01-2006
    ''' <summary>
    '''   Función que devuelve una sentencia para obtener el último número de IVA para 
    '''   una entidad externa para un año
    ''' </summary>
    ''' <param name="iIdEntidad">Identificador de la entidad iIdEntidad.</param>
    ''' <returns>Un objeto de tipo IDbCommand con la consulta del ultimo número de iva de la  
    '''   entidad externa configurado para un año.
    ''' </returns>
    ''' <remarks>
    ''' <para>Fecha de creación: 11/01/2006</para>
    ''' </remarks>
    Public Function dbCmdSelectNumeroIVA( _
            ByVal iIdEntidad As Integer, _
            ByVal sIdDelegacion As String, _
            ByVal sAno As String _
        ) As IDbCommand
        Dim _InternalC As IDbCommand
        Dim _InternalStringBuilder As StringBuilder
        Try
            _InternalStringBuilder = New StringBuilder(322)
            ' No row comes back when no counter exists yet for this entity, delegation and year.
            ' dbCmdInsertInsertarContadorEcoEntidadExterna creates that counter.
            _InternalStringBuilder.Append("SELECT ultimo_numero_iva ")
            _InternalStringBuilder.Append("FROM eco_contadores_entidades_externas ")
            _InternalStringBuilder.Append("WHERE ( id_entidad = ")
            _InternalStringBuilder.Append(iIdEntidad)
            _InternalStringBuilder.Append(" ) AND ( id_delegacion = ")
            _InternalStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromString(sIdDelegacion))
            _InternalStringBuilder.Append(" ")
            _InternalStringBuilder.Append(") AND ( ano = ")
            _InternalStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromString(sAno))
            _InternalStringBuilder.Append(" ) ")
            _InternalC = Database.Item("DBCentral").NewCommand(_InternalStringBuilder.ToString)
            Return _InternalC
        Catch ex As Exception
            If _InternalC IsNot Nothing Then
                _InternalC.Dispose()
                _InternalC = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            _InternalStringBuilder = Nothing
        End Try
    End Function
    '20060818
    Public Function dbCmdSelectInfoResumenTORTAFEN(ByVal iIdResumen As Integer, ByVal sSerie As String, ByVal sIdDelegacion As String) As IDbCommand
        ' Totals the billable and pass-through concepts of one resumen that has a row in
        ' resumenes_tortafen_liquidaciones. It also returns the settlement number and the client
        ' entity. sSerie does not change the statement.
        Dim _InternalC As IDbCommand
        Dim _InternalStringBuilder As StringBuilder
        Try
            _InternalStringBuilder = New StringBuilder(1350)

            _InternalStringBuilder.Append("SELECT sum ( conceptos_economicos.importe ) AS importe , sum ( conceptos_economicos.importe_irpf ") '20120118
            _InternalStringBuilder.Append(") AS irpf , sum ( conceptos_economicos.iva ) AS iva , ") '20120118
            ' When the concepts carry different rates, only the highest IVA percentage is
            ' reported.
            _InternalStringBuilder.Append("max ( DISTINCT tipos_conceptos_economicos.porcentajeiva ) ")
            _InternalStringBuilder.Append("AS tipo_iva , resumenes_tortafen_liquidaciones.Liquidacion_Num as Liquidacion_Num, ")
            _InternalStringBuilder.Append("resumenes_tortafen_liquidaciones.id_entidad_colegiado ")
            _InternalStringBuilder.Append("AS id_entidad_cliente ")
            _InternalStringBuilder.Append("FROM resumenes_economicos ")
            _InternalStringBuilder.Append("INNER JOIN resumenes_conceptos_economicos ON resumenes_economicos.id_resumen ")
            _InternalStringBuilder.Append("= resumenes_conceptos_economicos.id_resumen ")
            _InternalStringBuilder.Append("INNER JOIN conceptos_economicos ON resumenes_conceptos_economicos.id_concepto ")
            _InternalStringBuilder.Append("= conceptos_economicos.id_concepto ")
            _InternalStringBuilder.Append("INNER JOIN tipos_conceptos_economicos ON conceptos_economicos.id_tipo_concepto ")
            _InternalStringBuilder.Append("= tipos_conceptos_economicos.id_tipo_concepto ")
            _InternalStringBuilder.Append("INNER JOIN resumenes_tortafen_liquidaciones ON resumenes_economicos.id_resumen ")
            _InternalStringBuilder.Append("= resumenes_tortafen_liquidaciones.id_resumen_tortafen ")
            ' The OR lets billable and pass-through concepts both count toward these totals. A
            ' type with both flags at 1 is summed here, even though neither per-invoice list
            ' returns it.
            _InternalStringBuilder.Append("WHERE ( tipos_conceptos_economicos.facturable_tortafen = 1 or tipos_conceptos_economicos.factura_essuplido=1)  ")

            _InternalStringBuilder.Append(" AND ( resumenes_conceptos_economicos.id_resumen = ")
            _InternalStringBuilder.Append(iIdResumen)
            _InternalStringBuilder.Append(" ) ")
            ' A blank or all-space delegation drops the filter, so concepts from every delegation
            ' are summed. A Nothing delegation makes Trim throw, which ends in the logged
            ' LogSavedException.
            If Not sIdDelegacion.Trim = "" Then
                _InternalStringBuilder.Append(" AND ")
                _InternalStringBuilder.Append("( conceptos_economicos.id_delegacion = ")
                _InternalStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromString(sIdDelegacion))
                _InternalStringBuilder.Append(" ) ")
            End If

            ' With GROUP BY, a resumen that has no qualifying concept returns no row at all,
            ' rather than a row of NULL sums.
            _InternalStringBuilder.Append("GROUP BY resumenes_economicos.estatus_resumen , resumenes_tortafen_liquidaciones.Liquidacion_Num ")
            _InternalStringBuilder.Append(", resumenes_tortafen_liquidaciones.id_entidad_colegiado ")
            _InternalC = Database.Item("DBCentral").NewCommand(_InternalStringBuilder.ToString)
            Return _InternalC
        Catch ex As Exception
            If _InternalC IsNot Nothing Then
                _InternalC.Dispose()
                _InternalC = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            _InternalStringBuilder = Nothing
        End Try
    End Function
    'End 20060818
    ''' <summary>
    '''   Función que devuelve una sentencia que ejecuta una inserción en facturas 
    '''   insertada desde la solicitud
    ''' </summary>
    ''' <param name="iIdFactura">Identificador de la factura iIdFactura.</param>
    ''' <returns>Un objeto de tipo IDbCommand con la sentencia que ejecuta la inserción
    '''   de la factura
    ''' </returns>
    ''' <remarks>
    ''' <para>Fecha de creación: 11/01/2006</para>
    ''' </remarks>
    Public Function dbCmdInsertInsercionFacturaGeneral( _
        ByVal iIdFactura As Integer, _
        ByVal iIdEmisor As Integer, _
        ByVal iIdEntidad As Integer, _
        ByVal sNIFEmisor As String, _
        ByVal sNIFEntidad As String, _
        ByVal dtFecha As DateTime, _
        ByVal dImporteTotal As Double, _
        ByVal dImporteTotalNeto As Double, _
        ByVal dImporteIva As Double, _
        ByVal dImporteIrpf As Double, _
        ByVal sEstatus As String, _
        ByVal iTipoTratamientoIva As Integer, _
        ByVal sTexto As String, _
        ByVal sUltimaModificacionUsuario As String _
        ) As IDbCommand


        Dim _InternalC As IDbCommand
        Dim _InternalStringBuilder As StringBuilder
        Try
            _InternalStringBuilder = New StringBuilder(1136)
            _InternalStringBuilder.Append("INSERT INTO facturas ( id_factura , id_emisor ")
            _InternalStringBuilder.Append(", id_entidad , NIF_Emisor, NIF_Entidad, fecha, importe_total , importe_total_neto , importe_iva ")
            _InternalStringBuilder.Append(", importe_irpf , estatus , tipo_tratamiento_iva  ")
            _InternalStringBuilder.Append(" ,texto, ultima_modificacion_fecha , ultima_modificacion_usuario ) VALUES ")
            _InternalStringBuilder.Append("( ")
            ' id_factura is supplied by the caller, not generated here. facturas_tortafen and
            ' facturas_externas rows are written with the same id, and the joins on id_factura
            ' depend on that.
            _InternalStringBuilder.Append(iIdFactura)
            _InternalStringBuilder.Append(" , ")
            _InternalStringBuilder.Append(iIdEmisor)
            _InternalStringBuilder.Append(" , ")
            _InternalStringBuilder.Append(iIdEntidad)
            _InternalStringBuilder.Append(" , ")

            _InternalStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromString(sNIFEmisor))
            _InternalStringBuilder.Append(" , ")
            _InternalStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromString(sNIFEntidad))
            _InternalStringBuilder.Append(" , ")
            ' fecha is the invoice date passed in. ultima_modificacion_fecha below is the time the
            ' statement is built.
            _InternalStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFecha))
            _InternalStringBuilder.Append(" , ")
            _InternalStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(dImporteTotal))
            _InternalStringBuilder.Append(" ")
            _InternalStringBuilder.Append(", ")
            _InternalStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(dImporteTotalNeto))
            _InternalStringBuilder.Append(" , ")
            _InternalStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(dImporteIva))
            _InternalStringBuilder.Append(" , ")
            _InternalStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(dImporteIrpf))
            _InternalStringBuilder.Append(" , ")

            _InternalStringBuilder.Append(sEstatus)
            _InternalStringBuilder.Append(", ")
            _InternalStringBuilder.Append(iTipoTratamientoIva)
            _InternalStringBuilder.Append(" , ")
            _InternalStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromString(sTexto))
            _InternalStringBuilder.Append(" , ")
            ' Now is the local time of this server when the statement is built, not when it runs.
            _InternalStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            _InternalStringBuilder.Append(", ")
            _InternalStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromString(sUltimaModificacionUsuario))
            _InternalStringBuilder.Append(" ) ")

            ' The caller owns the returned command and must dispose it. Nothing here runs it.
            _InternalC = Database.Item("DBCentral").NewCommand(_InternalStringBuilder.ToString)
            Return _InternalC
        Catch ex As Exception
            If _InternalC IsNot Nothing Then
                _InternalC.Dispose()
                _InternalC = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            _InternalStringBuilder = Nothing
        End Try
    End Function

    ''' <summary>
    '''   Función que devuelve una sentencia que ejecuta una inserción en facturas 
    '''   insertada desde la solicitud
    ''' </summary>
    ''' <param name="iIdFactura">Identificador de la factura iIdFactura.</param>
    ''' <returns>Un objeto de tipo IDbCommand con la sentencia que ejecuta la inserción
    '''   de la factura
    ''' </returns>
    ''' <remarks>
    ''' <para>Fecha de creación: 11/01/2006</para>
    ''' </remarks>
    Public Function dbCmdInsertInsercionFacturaTORTAFEN( _
        ByVal iIdFactura As Integer, _
        ByVal sNumfactura As String, _
        ByVal sSerie As String, _
        ByVal sNumIVA As String, _
        ByVal iTipoIVA As Integer, _
        ByVal sResena As String, _
        ByVal sUltimaModificacionUsuario As String _
        ) As IDbCommand

        Dim _InternalC As IDbCommand
        Dim _InternalStringBuilder As StringBuilder
        Try
            _InternalStringBuilder = New StringBuilder(661)
            ' This row extends the facturas row that has the same id_factura. The queries in this
            ' module return '' as the number for invoices without it.
            _InternalStringBuilder.Append("INSERT INTO facturas_tortafen ( id_factura , num_factura ")
            _InternalStringBuilder.Append(", serie , num_iva , tipo_iva , resena, ultima_modificacion_fecha , ultima_modificacion_usuario  ")
            _InternalStringBuilder.Append(") VALUES ( ")
            _InternalStringBuilder.Append(iIdFactura)
            _InternalStringBuilder.Append(" , ")
            _InternalStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromString(sNumfactura))
            _InternalStringBuilder.Append(" , ")
            _InternalStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromString(sSerie))
            _InternalStringBuilder.Append(" , ")
            _InternalStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromString(sNumIVA))
            _InternalStringBuilder.Append(" ")
            _InternalStringBuilder.Append(", ")
            _InternalStringBuilder.Append(iTipoIVA)
            _InternalStringBuilder.Append(", ")
            _InternalStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromString(sResena))
            _InternalStringBuilder.Append(", ")
            ' Now is the local time of this server at build time.
            _InternalStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            _InternalStringBuilder.Append(" , ")
            _InternalStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromString(sUltimaModificacionUsuario))
            _InternalStringBuilder.Append(" ")
            _InternalStringBuilder.Append(")")

            _InternalC = Database.Item("DBCentral").NewCommand(_InternalStringBuilder.ToString)
            Return _InternalC
        Catch ex As Exception
            If _InternalC IsNot Nothing Then
                _InternalC.Dispose()
                _InternalC = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            _InternalStringBuilder = Nothing
        End Try
    End Function

    ''' <summary>
    '''   Función que devuelve una sentencia que ejecuta una inserción en facturas 
    '''   externas que tienen un id_factura de una factura que fue insertada
    '''   desde la solicitud
    ''' </summary>
    ''' <param name="iIdFactura">Identificador de la factura iIdFactura.</param>
    ''' <returns>Un objeto de tipo IDbCommand con la sentencia que ejecuta la inserción
    '''   de la factura externa
    ''' </returns>
    ''' <remarks>
    ''' <para>Fecha de creación: 11/01/2006</para>
    ''' </remarks>
    Public Function dbCmdInsertInsercionFacturaExterna( _
        ByVal iIdFactura As Integer, _
        ByVal sNumfactura As String, _
        ByVal sSerie As String, _
        ByVal sNumIVA As String, _
        ByVal iTipoIVA As Integer, _
        ByVal sNumColexiadoIVA As String, _
        ByVal sUsuario As String _
    ) As IDbCommand

        Dim _InternalC As IDbCommand
        Dim _InternalStringBuilder As StringBuilder
        Try
            _InternalStringBuilder = New StringBuilder(661)
            ' This is the external counterpart of facturas_tortafen, keyed by the same id_factura
            ' as the facturas row.
            _InternalStringBuilder.Append("INSERT INTO facturas_externas ( id_factura , num_factura ")
            _InternalStringBuilder.Append(", serie , num_iva , tipo_iva , Num_Colexiado_IVA, ultima_modificacion_fecha , ultima_modificacion_usuario ")
            _InternalStringBuilder.Append(") VALUES ( ")
            _InternalStringBuilder.Append(iIdFactura)
            _InternalStringBuilder.Append(" , ")
            _InternalStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromString(sNumfactura))
            _InternalStringBuilder.Append(" , ")
            _InternalStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromString(sSerie))
            _InternalStringBuilder.Append(" , ")
            ' The IVA number is stored as text, in the same form as ultimo_numero_iva in the
            ' counters table.
            _InternalStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromString(sNumIVA))
            _InternalStringBuilder.Append(", ")
            _InternalStringBuilder.Append(iTipoIVA)
            _InternalStringBuilder.Append(" , ")
            _InternalStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromString(sNumColexiadoIVA))
            _InternalStringBuilder.Append(", ")
            _InternalStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            _InternalStringBuilder.Append(" , ")
            _InternalStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            _InternalStringBuilder.Append(")")


            _InternalC = Database.Item("DBCentral").NewCommand(_InternalStringBuilder.ToString)
            Return _InternalC
        Catch ex As Exception
            If _InternalC IsNot Nothing Then
                _InternalC.Dispose()
                _InternalC = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            _InternalStringBuilder = Nothing
        End Try
    End Function
    ''' <summary>
    '''   Función que devuelve una sentencia que ejecuta una inserción en contadores 
    '''   de entidades externas de la tabla ECO_CONTADORES_ENTIDADES_EXTERNAS
    ''' </summary>
    ''' <param name="identidad">Identificador de la entidad</param>
    ''' <param name="iddelegacion">Identificador de la delegación</param>
    ''' <param name="sAno">Año del contador.</param>
    ''' <param name="s_Numero_IVA">La última valor del número de IVA</param>
    ''' <param name="sUsuario">El usuaro que inserta</param>
    ''' <returns>Un objeto de tipo IDbCommand con la sentencia que ejecuta la inserción
    '''   de un elemento en la tabla contadores de entidades externas
    ''' </returns>
    ''' <remarks>
    ''' <para>Fecha de creación: 11/01/2006</para>
    ''' </remarks>
    Public Function dbCmdInsertInsertarContadorEcoEntidadExterna( _
        ByVal identidad As Integer, _
        ByVal iddelegacion As Integer, _
        ByVal sAno As String, _
        ByVal s_Numero_IVA As String, _
        ByVal sUsuario As String _
    ) As IDbCommand

        Dim _InternalC As IDbCommand
        Dim _InternalStringBuilder As StringBuilder
        Try
            _InternalStringBuilder = New StringBuilder(605)
            _InternalStringBuilder.Append("INSERT INTO eco_contadores_entidades_externas ( ")
            ' Each counter is kept per entity, delegation and year, and its last number is stored
            ' as a string. dbCmdSelectNumeroIVA reads it back by the same three keys.
            _InternalStringBuilder.Append("ID_ENTIDAD , id_delegacion , ano , ultimo_numero_iva , ultima_modificacion_fecha ")
            _InternalStringBuilder.Append(", ultima_modificacion_usuario ) VALUES ( ")
            _InternalStringBuilder.Append(identidad)
            _InternalStringBuilder.Append(" , ")
            _InternalStringBuilder.Append(iddelegacion)
            _InternalStringBuilder.Append(" ")
            _InternalStringBuilder.Append(", ")
            _InternalStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromString(sAno))
            _InternalStringBuilder.Append(" , ")
            _InternalStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromString(s_Numero_IVA))
            _InternalStringBuilder.Append(" , ")
            _InternalStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            _InternalStringBuilder.Append(" , ")
            _InternalStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            _InternalStringBuilder.Append(" ")
            _InternalStringBuilder.Append(") ")

            _InternalC = Database.Item("DBCentral").NewCommand(_InternalStringBuilder.ToString)
            Return _InternalC
        Catch ex As Exception
            If _InternalC IsNot Nothing Then
                _InternalC.Dispose()
                _InternalC = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            _InternalStringBuilder = Nothing
        End Try
    End Function

End Module
