' Builds SQL commands for the "DBCentral" database that read economic summaries of two kinds,
' TORTAFEN liquidations and external summaries, along with their economic concepts and a member's
' entity id. Each function appends SQL text to a StringBuilder and embeds its arguments as
' literals formatted by the database's QueryLiteral helper. It then returns the unexecuted
' IDbCommand from NewCommand, which the caller runs and disposes. On any failure a function logs
' with SaveErrorInLogFile and throws a new LogSavedException. Shorter overloads forward to fuller
' ones, filling the extra arguments with -1 (and in one case True).
Option Strict Off
Imports System.Text
Imports Generic.Log.Server.LogServer
Imports Generic.Log
Imports Generic.Databases
Imports Generic.Databases.Database

Imports SolteVan.ComponentesDeServidor

Partial Public Module Consultas

  ''' <summary>
  ''' Builds a command for one TORTAFEN settlement summary with its member and name. The command
  ''' is returned undisposed, so the caller owns it and must dispose it.
  ''' </summary>
  Public Function dbCmdSelectResumenesTORTAFENGenerados(ByVal iIdResumen As Integer) As IDbCommand
    ' dbCmd is assigned only by NewCommand, so the Catch below disposes it only when the failure
    ' came after the command was created.
    Dim dbCmd As System.Data.IDbCommand
    Dim sbQuery As System.Text.StringBuilder
    Try
      ' 455 is only an initial capacity hint; the builder grows if the appended SQL is longer.
      sbQuery = New StringBuilder(455)
      sbQuery.Append(" SELECT ")
      ' Id_resumen, Importe, Fecha and the other unqualified columns rely on each name existing in
      ' just one of the joined tables; adding a table that has the same column makes the query
      ' ambiguous.
      sbQuery.Append(" Id_resumen,id_Entidad_colegiado,Liquidacion_Num as Num_Liq,Id_colegiado,")
      ' The CASE builds the display name by entity type: 1 gives "apellido1 apellido2, Nombre"
      ' from the person row, and 2 gives the organism name. Any other type has no ELSE branch, so
      ' Nombre is NULL.
      sbQuery.Append(" Nombre=Case de1.id_tipo_entidad When  1 then p1.apellido1+' '+p1.apellido2+', '+ p1.Nombre ")
      sbQuery.Append("                                  When  2 then o1.nombre")
      sbQuery.Append("        End, ")
      sbQuery.Append(" Importe,Fecha,Estatus_Resumen as Estatus,r.id_canal  ")
      sbQuery.Append(" FROM ")
      ' The tables are listed with commas and joined by the WHERE conditions, so every condition
      ' below acts as a join or a filter for the whole result.
      sbQuery.Append(" Resumenes_Economicos r, Resumenes_Tortafen_liquidaciones l,arq_colegiados a,")
      sbQuery.Append(" datos_Entidades_personas p1, datos_entidades_organismos o1, datos_entidades_entidades de1")
      sbQuery.Append(" Where ")
      sbQuery.Append(" r.Id_Resumen = l.id_Resumen_TORTAFEN ")
      sbQuery.Append(" AND l.Id_entidad_colegiado = a.id_entidad ")
      sbQuery.Append(" AND l.Id_entidad_colegiado = a.id_entidad ")
      sbQuery.Append(" AND l.id_entidad_colegiado = de1.id_entidad ")
      ' The T-SQL *= operator is an outer join that keeps the de1 row when no person or organism
      ' row matches. The CASE above therefore still gets a row, with NULL columns on the side that
      ' is missing.
      sbQuery.Append(" AND de1.id_entidad*=p1.id_entidad ")
      sbQuery.Append(" AND de1.id_entidad*=o1.id_entidad ")
      ' The id is written into the SQL text as a literal rather than bound as a parameter, so the
      ' command has no parameters for the caller to set.
      sbQuery.Append(" AND r.id_resumen= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdResumen))
      dbCmd = Database.Item("DBCentral").NewCommand(sbQuery.ToString)
      Return dbCmd
    Catch ex As Exception
      If Not dbCmd Is Nothing Then
        dbCmd.Dispose()
        dbCmd = Nothing
      End If
      ' The original exception is written to the log here. The thrown LogSavedException carries
      ' none of its detail, so callers must look in the log for the cause.
      SaveErrorInLogFile(ex)
      ' Throwing LogSavedException tells callers the error is already logged. The catch at the end
      ' of this module relies on that and rethrows it without logging it again.
      Throw New LogSavedException
    Finally
      ' Finally runs on both the return path and the throw path, so the builder is released either
      ' way.
      sbQuery = Nothing
    End Try
  End Function
  ''' <summary>
  ''' Same shape as the TORTAFEN lookup by id, but it joins Resumenes_externos on
  ''' id_Resumen_externo. It returns Resumen_Num as Num_Minuta, and id_delegacion and
  ''' id_Entidad_Encargante in place of the channel.
  ''' </summary>
  Public Function dbCmdSelectResumenesExternosGenerados(ByVal iIdResumen As Integer) As IDbCommand
    Dim dbCmd As System.Data.IDbCommand
    Dim sbQuery As System.Text.StringBuilder
    Try
      sbQuery = New StringBuilder(455)
      sbQuery.Append(" SELECT ")
      sbQuery.Append(" Id_resumen,id_Entidad_colegiado,Resumen_Num as Num_Minuta,Id_colegiado,")
      sbQuery.Append(" Nombre=Case de1.id_tipo_entidad When  1 then p1.apellido1+' '+p1.apellido2+', '+ p1.Nombre ")
      sbQuery.Append("                                  When  2 then o1.nombre")
      sbQuery.Append("        End, ")
      sbQuery.Append(" Importe,Fecha,Estatus_Resumen as Estatus,r.id_delegacion,id_Entidad_Encargante ")
      sbQuery.Append(" FROM ")
      sbQuery.Append(" Resumenes_Economicos r, Resumenes_externos l,arq_colegiados a,")
      sbQuery.Append(" datos_Entidades_personas p1, datos_entidades_organismos o1, datos_entidades_entidades de1")
      sbQuery.Append(" Where ")
      sbQuery.Append(" r.Id_Resumen = l.id_Resumen_externo ")
      sbQuery.Append(" AND l.Id_entidad_colegiado = a.id_entidad ")
      sbQuery.Append(" AND l.Id_entidad_colegiado = a.id_entidad ")
      sbQuery.Append(" AND l.id_entidad_colegiado = de1.id_entidad ")
      sbQuery.Append(" AND de1.id_entidad*=p1.id_entidad ")
      sbQuery.Append(" AND de1.id_entidad*=o1.id_entidad ")
      ' Only the summary with this id is returned. If no external summary row links to it, the
      ' result is empty.
      sbQuery.Append(" AND r.id_resumen= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdResumen))
      dbCmd = Database.Item("DBCentral").NewCommand(sbQuery.ToString)
      Return dbCmd
    Catch ex As Exception
      If Not dbCmd Is Nothing Then
        dbCmd.Dispose()
        dbCmd = Nothing
      End If
      SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbQuery = Nothing
    End Try
  End Function

  ''' <summary>
  ''' Lists TORTAFEN summaries for one status and office. It uses explicit joins, and the LEFT
  ''' OUTER JOINs keep members that have only a person row or only an organism row.
  ''' </summary>
  Public Function dbCmdSelectResumenesTORTAFENGenerados(ByVal sEstatus As String, ByVal iIdDelegacion As Integer) As IDbCommand
    ' Overload of the id lookup, chosen by its (String, Integer) signature. It returns every
    ' summary matching the status and office instead of a single summary.
    Dim dbCmd As System.Data.IDbCommand
    Dim sbQuery As System.Text.StringBuilder
    Try
      sbQuery = New StringBuilder(455)
      sbQuery.Append(" SELECT ")
      sbQuery.Append(" Id_resumen,id_Entidad_colegiado,Liquidacion_Num as Num_Liq,Id_colegiado,")
      sbQuery.Append(" Nombre=Case de1.id_tipo_entidad When  1 then p1.apellido1+' '+p1.apellido2+', '+ p1.Nombre ")
      sbQuery.Append("                                  When  2 then o1.nombre")
      sbQuery.Append("        End, ")
      sbQuery.Append(" Importe,Fecha,Estatus_Resumen as Estatus  ")
      sbQuery.Append(" FROM         Resumenes_Economicos r INNER JOIN ")
      sbQuery.Append("   Resumenes_Tortafen_Liquidaciones l ON r.Id_Resumen = l.Id_Resumen_Tortafen INNER JOIN ")
      sbQuery.Append(" ARQ_Colegiados a ON l.Id_Entidad_Colegiado = a.Id_Entidad AND l.Id_Entidad_Colegiado = a.Id_Entidad INNER JOIN ")
      sbQuery.Append(" DATOS_ENTIDADES_Entidades de1 ON a.Id_Entidad = de1.Id_Entidad LEFT OUTER JOIN ")
      sbQuery.Append(" DATOS_ENTIDADES_Personas p1 ON de1.Id_Entidad = p1.Id_Entidad LEFT OUTER JOIN ")
      sbQuery.Append(" DATOS_ENTIDADES_Organismos o1 ON de1.Id_Entidad = o1.Id_Entidad ")
      ' The status is compared as an exact string literal, so an empty sEstatus matches only
      ' summaries whose status is the empty string.
      sbQuery.Append(" WHERe r.estatus_resumen= " & Database.Item("DBCentral").QueryLiteral.FromString(sEstatus))
      ' With Option Strict Off, the Integer office id converts implicitly to a String before
      ' FromString formats it.
      sbQuery.Append(" AND r.id_delegacion= " & Database.Item("DBCentral").QueryLiteral.FromString(iIdDelegacion))
      dbCmd = Database.Item("DBCentral").NewCommand(sbQuery.ToString)
      Return dbCmd
    Catch ex As Exception
      If Not dbCmd Is Nothing Then
        dbCmd.Dispose()
        dbCmd = Nothing
      End If
      SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbQuery = Nothing
    End Try
  End Function

  ''' <summary>
  ''' General search over external summaries in one office. The optional filters are skipped by
  ''' sentinels: "" for sNifEncargante, sEstatus and sNumMinuta, -1 for iIdColegiado, and False for
  ''' the two flags. A status of "Z" also changes which date is returned and filtered.
  ''' </summary>
  Public Function dbCmdSelectResumenesExternosBusquedaGeneral(ByVal iIdDelegacion As Integer, ByVal sNifEncargante As String, ByVal iIdColegiado As Integer, _
                                                              ByVal sEstatus As String, _
                                                              ByVal sNumMinuta As String, _
                                                              ByVal bFiltrarFechas As Boolean, ByVal dtFechaInicial As Date, ByVal dtFechaFinal As Date, _
                                                              ByVal bFiltrarPendientesLiquidar As Boolean _
                                                              ) As IDbCommand
    Dim dbCmd As System.Data.IDbCommand
    Dim sbQuery As System.Text.StringBuilder
    Try
      ' The capacity of 855 is larger than in the other builders because this query is longer; it
      ' is only a starting size.
      sbQuery = New StringBuilder(855)
      sbQuery.Append(" SELECT ")
      ' f is outer joined, so Num_Colexiado_Iva can be NULL and isnull turns it into ''. For
      ' example, Resumen_Num "M1" with no invoice number gives "M1 " with a trailing space, while
      ' "M1" with "7" gives "M1 7".
      sbQuery.Append(" r.Id_resumen,id_Entidad_colegiado,id_Entidad_Encargante,l.Resumen_Num+' '+isnull(Num_Colexiado_Iva,'') as Minuta_Num,")
      sbQuery.Append(" Id_colegiado,")
      ' In SQL Server, concatenating a NULL yields NULL. When the person row is missing, the first
      ' argument is NULL and coalesce falls back to the organism name. The same applies to the
      ' client below.
      sbQuery.Append(" coalesce(p1.apellido1+' '+p1.apellido2+', '+ p1.Nombre,o1.nombre) as Colegiado,")
      sbQuery.Append(" de2.Nif as NifCliente,")
      sbQuery.Append(" coalesce(p2.apellido1+' '+p2.apellido2+', '+ p2.Nombre,o2.nombre) as Cliente,")
      ' Importe, Irpf and Iva come from the concept row, while Total is the amount stored on the
      ' summary itself.
      sbQuery.Append(" c.Importe, c.Importe_Irpf as Irpf,c.Iva,r.Importe as Total,")
      ' For status "Z" the date comes from the linked cobros_pagos row instead of the summary. The
      ' FROM, WHERE and date filter below make the same choice and must stay in step with this
      ' branch.
      If sEstatus = "Z" Then
        sbQuery.Append(" cp.Fecha,")
      Else
        sbQuery.Append(" r.Fecha,")
      End If

      ' Documento joins the file code and the numeric document id, converted to varchar, with a
      ' comma.
      sbQuery.Append(" Expediente_Codigo+','+convert(varchar,v.id_Documento) as Documento,r.estatus_resumen as Estatus ")
      sbQuery.Append(" FROM ")
      sbQuery.Append(" Resumenes_Economicos r, Resumenes_externos l,resumenes_conceptos_Economicos rc, conceptos_economicos c,")
      sbQuery.Append(" datos_Entidades_personas p1, datos_entidades_organismos o1, datos_entidades_entidades de1, arq_colegiados a,")
      sbQuery.Append(" datos_Entidades_personas p2, datos_entidades_organismos o2, datos_entidades_entidades de2,")
      sbQuery.Append(" facturas_externas f, conceptos_Economicos_visado v, expedientes e")
      If sEstatus = "Z" Then
        ' The leading comma continues the FROM list above. Without it the two payment tables would
        ' be read as aliases.
        sbQuery.Append(" ,resumenes_cobros_pagos rcp,cobros_pagos cp ")
      Else
        sbQuery.Append("")
      End If
      sbQuery.Append(" Where ")
      sbQuery.Append(" r.Id_Resumen = l.id_Resumen_externo ")
      ' These inner joins through conceptos_Economicos_visado and expedientes drop any concept
      ' that has no visado row or no file.
      sbQuery.Append(" AND v.id_concepto=c.id_Concepto ")
      sbQuery.Append(" AND v.id_expediente=e.id_expediente ")

      sbQuery.Append(" AND r.Id_Resumen = rc.id_Resumen ")
      sbQuery.Append(" AND rc.Id_concepto = c.id_concepto ")
      sbQuery.Append(" AND rc.id_factura*=f.id_factura ")
      sbQuery.Append(" AND l.Id_entidad_colegiado = a.id_entidad ")
      sbQuery.Append(" AND l.id_entidad_colegiado = de1.id_entidad ")
      sbQuery.Append(" AND de1.id_entidad*=p1.id_entidad ")
      sbQuery.Append(" AND de1.id_entidad*=o1.id_entidad ")
      sbQuery.Append(" AND l.id_entidad_encargante = de2.id_entidad ")
      sbQuery.Append(" AND de2.id_entidad*=p2.id_entidad ")
      sbQuery.Append(" AND de2.id_entidad*=o2.id_entidad ")

      If sEstatus = "Z" Then
        ' For "Z" these are inner joins. A summary with no linked payment drops out, and one with
        ' several payments appears once per payment.
        sbQuery.Append(" AND rcp.id_resumen=r.id_resumen ")
        sbQuery.Append(" AND rcp.id_cobro_pago=cp.id_cobro_pago ")
      Else
        sbQuery.Append("")
      End If

      ' The office filter is always applied. Unlike the other criteria, it has no sentinel that
      ' turns it off.
      sbQuery.Append(" AND r.id_Delegacion=" & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDelegacion))

      ' The minuta number is matched exactly against resumen_Num, not against the concatenated
      ' Minuta_Num returned to the caller.
      If sNumMinuta <> "" Then
        sbQuery.Append(" AND resumen_Num=  " & Database.Item("DBCentral").QueryLiteral.FromString(sNumMinuta))
      End If

      ' -1 means any member. Any other value filters on a.id_Colegiado, not on the entity id.
      If iIdColegiado <> -1 Then
        sbQuery.Append(" AND a.id_Colegiado=" & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado))
      End If
      If sNifEncargante <> "" Then
        sbQuery.Append(" AND de2.nif=" & Database.Item("DBCentral").QueryLiteral.FromString(sNifEncargante))
      End If
      If sEstatus <> "" Then
        sbQuery.Append(" AND r.estatus_resumen=" & Database.Item("DBCentral").QueryLiteral.FromString(sEstatus))
      End If
      ' Both ends of the range are inclusive. The column checked is cp.Fecha for "Z" and r.Fecha
      ' otherwise, matching the selected date column.
      If bFiltrarFechas = True Then
        If sEstatus = "Z" Then
          sbQuery.Append(" AND cp.Fecha>= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial))
          sbQuery.Append(" AND cp.Fecha<= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal))
        Else
          sbQuery.Append(" AND r.Fecha>= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial))
          sbQuery.Append(" AND r.Fecha<= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal))
        End If

      End If
      ' Keeps only concepts referenced as id_concepto_relacionado by some concept whose status is
      ' 'A' or 'P'.
      If bFiltrarPendientesLiquidar Then
        sbQuery.Append(" and c.id_concepto in   ")
        sbQuery.Append(" (select id_concepto_relacionado from conceptos_economicos ")
        sbQuery.Append(" where estatus_concepto in ('A','P'))")
      End If

      ' Sorting uses the same text as Minuta_Num, so the order is by string: "M10 " comes before
      ' "M2 ".
      sbQuery.Append(" order by l.Resumen_Num+' '+isnull(Num_Colexiado_Iva,'')")

      dbCmd = Database.Item("DBCentral").NewCommand(sbQuery.ToString)
      Return dbCmd
    Catch ex As Exception
      If Not dbCmd Is Nothing Then
        dbCmd.Dispose()
        dbCmd = Nothing
      End If
      SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbQuery = Nothing
    End Try
  End Function

  ''' <summary>
  ''' Full detail of one external summary, including the total of its advances. The aggregate means
  ''' every other column in the select must be repeated in the GROUP BY below.
  ''' </summary>
  Public Function dbCmdSelectResumenExterno(ByVal iIdResumen As Integer) As IDbCommand
    Dim dbCmd As System.Data.IDbCommand
    Dim sbQuery As System.Text.StringBuilder
    Try
      sbQuery = New StringBuilder(855)
      sbQuery.Append(" SELECT ")
      sbQuery.Append(" r.Id_resumen,id_Entidad_colegiado,id_Entidad_Encargante,Resumen_Num as Minuta_Num,")
      sbQuery.Append(" Id_colegiado,")
      sbQuery.Append(" coalesce(p1.apellido1+' '+p1.apellido2+', '+ p1.Nombre,o1.nombre) as Colegiado,")
      sbQuery.Append(" de2.Nif as NifCliente,")
      sbQuery.Append(" coalesce(p2.apellido1+' '+p2.apellido2+', '+ p2.Nombre,o2.nombre) as Cliente,")
      ' an is outer joined, so a summary with no advances gets NULL from sum and Isnull returns 0.
      ' Advances of 100 and 50 give 150.
      sbQuery.Append(" c.Importe, c.Importe_Irpf as Irpf,c.Iva,r.Importe as Total,Isnull(sum(an.importe),0) as Anticipos,r.Fecha,Estatus_Resumen as Estatus,ex.Expediente_codigo+','+convert(varchar,v.id_Documento) as Documento,Isnull(fe.num_colexiado_iva,'') as  num_colexiado_iva")
      sbQuery.Append(" FROM ")
      sbQuery.Append(" Resumenes_Economicos r, Resumenes_externos l,resumenes_conceptos_Economicos rc, conceptos_economicos c,conceptos_economicos_visado v,")
      sbQuery.Append(" datos_Entidades_personas p1, datos_entidades_organismos o1, datos_entidades_entidades de1, arq_colegiados a,")
      sbQuery.Append(" datos_Entidades_personas p2, datos_entidades_organismos o2, datos_entidades_entidades de2,")
      sbQuery.Append(" anticipos an,facturas f , facturas_externas fe, expedientes ex")
      sbQuery.Append(" Where ")
      sbQuery.Append(" r.Id_Resumen = l.id_Resumen_externo ")
      sbQuery.Append(" AND r.Id_Resumen = rc.id_Resumen ")
      sbQuery.Append(" AND c.Id_concepto = v.id_concepto ")
      sbQuery.Append(" AND ex.Id_expediente = v.id_expediente ")
      sbQuery.Append(" AND rc.Id_concepto = c.id_concepto ")
      sbQuery.Append(" AND l.Id_entidad_colegiado = a.id_entidad ")
      sbQuery.Append(" AND l.id_entidad_colegiado = de1.id_entidad ")
      sbQuery.Append(" AND de1.id_entidad*=p1.id_entidad ")
      sbQuery.Append(" AND de1.id_entidad*=o1.id_entidad ")
      sbQuery.Append(" AND l.id_entidad_encargante = de2.id_entidad ")
      sbQuery.Append(" AND de2.id_entidad*=p2.id_entidad ")
      sbQuery.Append(" AND de2.id_entidad*=o2.id_entidad ")
      ' The outer joins to anticipos and both invoice tables keep the summary's rows even when
      ' none of these exist.
      sbQuery.Append(" AND r.id_resumen*=an.id_resumen ")
      sbQuery.Append(" AND rc.id_Factura*=f.id_Factura")
      sbQuery.Append(" AND rc.id_Factura*=fe.id_Factura")
      sbQuery.Append(" AND r.id_resumen=" & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdResumen))
      ' SQL Server requires each non-aggregated select expression here. The coalesce and Documento
      ' expressions are therefore repeated verbatim, and any change to the select list has to be
      ' mirrored in this list.
      sbQuery.Append(" group by r.Id_resumen,id_Entidad_colegiado,id_Entidad_Encargante,l.resumen_Num, Id_colegiado,")
      sbQuery.Append(" de2.Nif,c.Importe, c.Importe_Irpf,c.Iva,r.importe,r.Fecha,Estatus_Resumen,ex.Expediente_codigo+','+convert(varchar,v.id_Documento),fe.num_colexiado_iva,  ")
      sbQuery.Append(" coalesce(p1.apellido1+' '+p1.apellido2+', '+ p1.Nombre, o1.nombre ),")
      sbQuery.Append(" coalesce(p2.apellido1+' '+p2.apellido2+', '+ p2.Nombre, o2.nombre )")

      dbCmd = Database.Item("DBCentral").NewCommand(sbQuery.ToString)
      Return dbCmd
    Catch ex As Exception
      If Not dbCmd Is Nothing Then
        dbCmd.Dispose()
        dbCmd = Nothing
      End If
      SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbQuery = Nothing
    End Try
  End Function


  ''' <summary>
  ''' Lists the concepts linked to a summary. An iIdentificador of -1 skips the Identificador
  ''' filter, so every concept of the summary is returned.
  ''' </summary>
  Public Function dbCmdSelectConceptosResumen(ByVal iIdResumen As Integer, ByVal iIdentificador As Integer) As IDbCommand
    Dim dbCmd As System.Data.IDbCommand
    Dim sbQuery As System.Text.StringBuilder
    Try
      sbQuery = New StringBuilder(455)
      sbQuery.Append(" Select ")
      sbQuery.Append(" v.Id_Expediente, v.Id_Documento,c.id_Concepto,c.id_tipo_concepto,t.Descripcion, Id_Entidad_Emisora, Id_Entidad_Destino, ")
      ' This Isnull column has no alias, unlike the Minuta_Num column in
      ' dbCmdSelectConceptosVisadoEnResumen. Readers have to take it by position.
      sbQuery.Append(" Importe, Importe_Irpf as irpf,Iva, c.Fecha , Estatus_concepto as Estatus, t.id_tipo_concepto, c.id_delegacion, t.ano, Isnull(m.minuta_num,''),c.Id_concepto_relacionado ")
      sbQuery.Append(" From ")
      sbQuery.Append(" Conceptos_Economicos c, Resumenes_Conceptos_Economicos r, Tipos_Conceptos_Economicos t, Conceptos_Economicos_Visado v , minutas m   ")
      sbQuery.Append(" Where ")
      sbQuery.Append(" c.Id_Concepto = r.Id_Concepto ")
      ' v and m are outer joined, so concepts without a visado or minuta still appear, with NULL
      ' Id_Expediente and Id_Documento and '' as the minuta.
      sbQuery.Append(" AND c.Id_Concepto *= v.Id_Concepto ")
      sbQuery.Append(" AND c.Id_Concepto *= m.Id_Concepto ")
      sbQuery.Append(" AND c.Id_Tipo_Concepto= t.Id_Tipo_Concepto ")
      sbQuery.Append(" AND r.id_concepto=c.id_concepto")
      sbQuery.Append(" AND Id_resumen= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdResumen))
      If iIdentificador <> -1 Then
        sbQuery.Append(" AND Identificador= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdentificador))
      End If
      sbQuery.Append("")
      dbCmd = Database.Item("DBCentral").NewCommand(sbQuery.ToString)
      Return dbCmd
    Catch ex As Exception
      If Not dbCmd Is Nothing Then
        dbCmd.Dispose()
        dbCmd = Nothing
      End If
      SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbQuery = Nothing
    End Try
  End Function
  ''' <summary>
  ''' Forwards -1 so that all concepts of the summary are returned, with no Identificador filter.
  ''' </summary>
  Public Function dbCmdSelectConceptosResumen(ByVal iIdResumen As Integer) As IDbCommand
    Try
      Return dbCmdSelectConceptosResumen(iIdResumen, -1)
    Catch ex As Exception
      SaveErrorInLogFile(ex)
      Throw New LogSavedException
    End Try
  End Function

  ''' <summary>
  ''' Unlike dbCmdSelectConceptosResumen, this version uses inner joins to the visado and
  ''' expedientes tables, so it returns only concepts that have a file. It also adds
  ''' Expediente_Codigo and id_delegacion_economica.
  ''' </summary>
  Public Function dbCmdSelectConceptosVisadoEnResumen(ByVal iIdResumen As Integer, ByVal iIdentificador As Integer) As IDbCommand
    Dim dbCmd As System.Data.IDbCommand
    Dim sbQuery As System.Text.StringBuilder
    Try
      sbQuery = New StringBuilder(455)
      sbQuery.Append(" Select ")
      sbQuery.Append(" v.Id_Expediente, v.Id_Documento,c.id_Concepto,c.id_tipo_concepto,t.Descripcion, Id_Entidad_Emisora, Id_Entidad_Destino, ")
      sbQuery.Append(" Importe, Importe_Irpf as irpf,Iva, c.Fecha , Estatus_concepto as Estatus, t.id_tipo_concepto, c.id_delegacion, t.ano, Isnull(m.minuta_num,'') as Minuta_Num,c.Id_concepto_relacionado,Expediente_Codigo,c.id_delegacion_economica  ")
      sbQuery.Append(" From ")
      sbQuery.Append(" Conceptos_Economicos c, Resumenes_Conceptos_Economicos r, Tipos_Conceptos_Economicos t, Conceptos_Economicos_Visado v , minutas m, expedientes e  ")
      sbQuery.Append(" Where ")
      sbQuery.Append(" c.Id_Concepto = r.Id_Concepto ")
      sbQuery.Append(" AND c.Id_Concepto = v.Id_Concepto ")
      sbQuery.Append(" AND e.Id_expediente = v.Id_expediente ")
      ' The minuta stays an outer join here, so visado concepts without a minuta get '' in
      ' Minuta_Num.
      sbQuery.Append(" AND c.Id_Concepto *= m.Id_Concepto ")
      sbQuery.Append(" AND c.Id_Tipo_Concepto= t.Id_Tipo_Concepto ")
      sbQuery.Append(" AND r.id_concepto=c.id_concepto")
      sbQuery.Append(" AND Id_resumen= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdResumen))
      If iIdentificador <> -1 Then
        sbQuery.Append(" AND Identificador= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdentificador))
      End If
      sbQuery.Append("")
      dbCmd = Database.Item("DBCentral").NewCommand(sbQuery.ToString)
      Return dbCmd
    Catch ex As Exception
      If Not dbCmd Is Nothing Then
        dbCmd.Dispose()
        dbCmd = Nothing
      End If
      SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbQuery = Nothing
    End Try
  End Function

  ''' <summary>
  ''' Returns the entity id for a member number. The member id arrives as a String and is quoted
  ''' through FromString. No match gives an empty result.
  ''' </summary>
  Public Function dbCmdSelectColegiadoEntidad(ByVal iIdColegiado As String) As IDbCommand
    Dim dbCmd As System.Data.IDbCommand
    Dim sbQuery As System.Text.StringBuilder
    Try
      sbQuery = New StringBuilder(120)
      sbQuery.Append(" SELECT ")
      sbQuery.Append(" Id_Entidad ")
      sbQuery.Append(" FROM ")
      sbQuery.Append(" Arq_Colegiados c ")
      sbQuery.Append(" WHERE ")
      sbQuery.Append(" c.Id_Colegiado = " & Database.Item("DBCentral").QueryLiteral.FromString(iIdColegiado))
      dbCmd = Database.Item("DBCentral").NewCommand(sbQuery.ToString)
      Return dbCmd
    Catch ex As Exception
      If Not dbCmd Is Nothing Then
        dbCmd.Dispose()
        dbCmd = Nothing
      End If
      SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbQuery = Nothing
    End Try
  End Function

  ''' <summary>
  ''' Transferred TORTAFEN summaries for one office whose payment date falls within the range,
  ''' with both ends inclusive.
  ''' </summary>
  Public Function dbCmdSelectResumenesTransferidosEntreFechas( _
                                                     ByVal dtFechaInicial As Date, ByVal dtFechaFinal As Date, _
                                                            ByVal iIdDelegacion As Integer) As IDbCommand
    ' Status 'T' is fixed in the WHERE clause below, so only summaries in that status are
    ' returned. The date comes from the linked cobros_pagos row.
    Dim dbCmd As System.Data.IDbCommand
    Dim sbQuery As System.Text.StringBuilder
    Try
      sbQuery = New StringBuilder(455)
      sbQuery.Append(" SELECT ")
      sbQuery.Append(" r.Id_resumen,id_Entidad_colegiado,Liquidacion_Num as Num_Liq,Id_colegiado,")
      sbQuery.Append(" Nombre=Case de1.id_tipo_entidad When  1 then p1.apellido1+' '+p1.apellido2+', '+ p1.Nombre ")
      sbQuery.Append("                                  When  2 then o1.nombre")
      sbQuery.Append("        End, ")
      sbQuery.Append(" r.Importe,c.Fecha as FechaPago,id_Canal,Estatus_Resumen as Estatus ")
      sbQuery.Append(" FROM ")
      ' These are inner joins to the payment tables. A summary with several linked payments
      ' returns one row per payment, each with its own FechaPago.
      sbQuery.Append(" Resumenes_Economicos r, Resumenes_Tortafen_liquidaciones l, arq_colegiados a, resumenes_cobros_pagos rc,cobros_pagos c,")
      sbQuery.Append(" datos_Entidades_personas p1, datos_entidades_organismos o1, datos_entidades_entidades de1")
      sbQuery.Append(" Where ")
      sbQuery.Append(" r.Id_Resumen = l.id_Resumen_TORTAFEN ")
      sbQuery.Append(" AND r.Id_Resumen = rc.id_Resumen ")
      sbQuery.Append(" AND rc.Id_cobro_pago = c.id_cobro_pago ")
      sbQuery.Append(" AND l.Id_entidad_colegiado = a.id_entidad ")
      sbQuery.Append(" AND l.Id_entidad_colegiado = a.id_entidad ")
      sbQuery.Append(" AND l.id_entidad_colegiado = de1.id_entidad ")
      sbQuery.Append(" AND de1.id_entidad*=p1.id_entidad ")
      sbQuery.Append(" AND de1.id_entidad*=o1.id_entidad ")
      sbQuery.Append(" AND estatus_resumen= 'T'")
      sbQuery.Append(" AND id_delegacion= " & Database.Item("DBCentral").QueryLiteral.FromString(iIdDelegacion))

      ' Style 103 turns c.Fecha into dd/mm/yyyy text and back, which drops the time part. A
      ' payment at 15:30 on the last day becomes 00:00 of that day and still passes the <= test
      ' against a final date at midnight.
      sbQuery.Append(" AND CONVERT(datetime,convert(varchar,c.Fecha,103),103)>= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial))
      sbQuery.Append(" AND CONVERT(datetime,convert(varchar,c.Fecha,103),103)<= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal))


      dbCmd = Database.Item("DBCentral").NewCommand(sbQuery.ToString)
      Return dbCmd
    Catch ex As Exception
      If Not dbCmd Is Nothing Then
        dbCmd.Dispose()
        dbCmd = Nothing
      End If
      SaveErrorInLogFile(ex)
      Throw New LogSavedException
    Finally
      sbQuery = Nothing
    End Try
  End Function


  ''' <summary>
  ''' Forwards to the seven-argument overload, passing -1 and True for the two extra arguments.
  ''' </summary>
  Public Function dbCmdSelectResumenesTransferidosBusquedaGeneral( _
                                                             ByVal sNumLiquidacion As String, ByVal dtFechaInicial As Date, ByVal dtFechaFinal As Date, _
                                                             ByVal iCanal As Integer, ByVal iIdDelegacion As Integer) As IDbCommand
    Try
      Return dbCmdSelectResumenesTransferidosBusquedaGeneral(sNumLiquidacion, dtFechaInicial, dtFechaFinal, iCanal, iIdDelegacion, -1, True)
    Catch ex As LogSavedException
      Throw ex
    Catch ex As Exception
      SaveErrorInLogFile(ex)
      Throw New LogSavedException
    End Try
  End Function

End Module
