' Builds SQL SELECT commands, most of them over the dynamicsnav table of economic concepts for an
' expediente's document, plus three over notice history, pending notices and call records. Each
' public function assembles the text in a StringBuilder, embeds its arguments as literals through
' Database.Item(...).QueryLiteral or the private list helper, and returns an unexecuted command
' from NewCommand on the DBCentral or DBCentralNavision connection. Comma-separated id lists go
' through ListaLiteralesParaSelectIn, which rebuilds each element as a number or quoted literal
' before it enters an IN clause. The functions share no state and can be called in any order. Any
' failure while building is logged and rethrown as a LogSavedException.
Imports System.Text
Imports Generic.DataTools
Imports Generic.Databases
Imports Generic.Log.Server
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports Generic.ServiceComponents.Common
Imports Generic

Partial Public Module Consultas

    ''' <summary>
    ''' Returns one row per concept of the document, shaped for recalculation: it always excludes
    ''' rows whose status is 'A' unless they are invoiced, and can optionally keep only automatic
    ''' and/or editable concepts. The command is returned unexecuted, so disposing it is left to the
    ''' caller.
    ''' </summary>
    Public Function dbCmdSelectConceptosEconomicosDocumentoExistentesParaRecalculoNavision(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal bSoloAutomaticos As Boolean, ByVal bSoloEditables As Boolean) As IDbCommand
        Dim sql As StringBuilder = Nothing
        Dim cmd As IDbCommand = Nothing

        Try

            sql = New StringBuilder(1182)


            sql.Append(" Select ")
            ' The constant empty Entidad column, together with the null Id_Concepto_Relacionado
            ' added later, keeps the result in the column layout the reader expects, even though
            ' this query has no value for either.
            sql.Append(" [Id Expediente] As Id_Expediente, [Id Documento] as Id_Documento, [Id Concepto Económico] as Id_Concepto, [Id Tipo Concepto] as Id_Tipo_Concepto,[Id Entidad Emisora] as Id_entidad_emisora,[Id Entidad Destino] as id_entidad_destino,  '' as Entidad,  ")
            ' Emite and Recibe swap by identifier: when the identifier is 5, the colegiado emits
            ' and the encargante receives; for any other identifier the fixed literal 'TORTAFEN'
            ' emits and the colegiado receives.
            sql.Append("  Emite = case [Identificador Concepto] ")
            sql.Append("WHEN  " & 5 & " THEN  [Nombre Colegiado]")
            sql.Append("ELSE  'TORTAFEN' end, ")
            sql.Append("  Recibe = case [Identificador Concepto] ")
            sql.Append("WHEN  " & 5 & " THEN [Nombre Encargante] ")
            sql.Append("ELSE [Nombre Colegiado] end, ")
            ' Total is net of withholding: Importe - IRPF + IVA, so Importe 100, IRPF 15 and IVA
            ' 21 give 106. Several later queries compute a different Total, so the same concept
            ' can show different totals depending on which query reads it.
            sql.Append(" Descripción as Descripcion, Importe, [Importe IRPF] as Irpf, [Importe IVA] as iva, Importe-[Importe IRPF]+[Importe IVA] as Total, [Estatus Concepto] as Estatus, [Fecha Concepto] as Fecha,")
            sql.Append(" convert(int,[Delegación tramitación]) as id_delegacion, null as Id_Concepto_Relacionado, [Identificador Concepto] as identificador, Automatico,convert(int,[Delegación ingreso]) as id_delegacion_economica ")
            sql.Append("  FROM ")
            sql.Append(" dynamicsnav..[TORTAFEN$TORTAFEN File Concept] ")
            sql.Append(" WHERE ")
            ' The ids are written into the text as numeric literals rather than bound as
            ' parameters, so each distinct expediente and documento pair produces a distinct SQL
            ' string.
            sql.Append("  [ID EXPEDIENTE] = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sql.Append(" AND [ID DOCUMENTO] = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            ' The parentheses matter: without them the OR would escape the expediente and
            ' documento filters and bring in every invoiced row in the table.
            sql.Append(" AND ( [Estatus Concepto]<> 'A' Or Facturado=1 )")
            If bSoloAutomaticos Then
                sql.Append(" AND AUTOMATICO = 1")
            End If
            If bSoloEditables Then
                sql.Append(" AND EDITABLE = 1")
            End If
            ' SQL Server lets ORDER BY use the select alias Recibe, so rows sort by the computed
            ' receiver name and not by any stored column.
            sql.Append(" order by Recibe, descripcion ")

            Return Database.Item("DBCentral").NewCommand(sql.ToString)

        Catch ex As Exception
            If cmd IsNot Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
            ' The original exception is written to the log first, and then a new LogSavedException
            ' is raised without it as an argument, so callers see that an error was already logged
            ' rather than the underlying error. Every function below handles failures this way.
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException


        Finally
            sql = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Lists the distinct concept ids of a document with their colegiado and destination entity,
    ''' optionally narrowed to automatic or editable rows and to a list of concept identifiers.
    ''' </summary>
    Public Function dbCmdSelectDocumentoConceptosEconomicosNav(ByVal idExpediente As Integer, ByVal IdDocumento As Integer, ByVal bAutomaticos As Boolean, ByVal bEditables As Boolean, Optional ByVal sidentificadores As String = "") As IDbCommand

        Dim sql As System.Text.StringBuilder
        Dim cmd As IDbCommand = Nothing

        Try

            sql = New System.Text.StringBuilder(274)

            sql.Append("SELECT DISTINCT c.[Id Concepto Económico] as id_concepto, [ID Colegiado] as Id_Colegiado , [Id Entidad Destino] as Id_Entidad_Destino ")
            sql.Append(" FROM dynamicsnav..[TORTAFEN$TORTAFEN File Concept]  c")
            sql.Append(" WHERE ")
            sql.Append("  [Id Expediente] = " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(idExpediente))
            sql.Append(" AND  [Id Documento] = " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(IdDocumento))
            If bAutomaticos Then
                sql.Append(" AND Automatico = 1")
            End If
            If bEditables Then
                sql.Append(" AND Editable = 1")
            End If

            ' An empty identifier list means no identifier filter. A non-empty list that contains
            ' anything other than integers or quoted strings makes the helper throw, and that
            ' exception is logged and rethrown like any other failure.
            If sidentificadores <> "" Then
                sql.Append(" AND [Identificador Concepto] in ( " & ListaLiteralesParaSelectIn(sidentificadores, "DBCentralNavision") & ")")
            End If
            Return Database.Item("DBCentralNavision").NewCommand(sql.ToString)

        Catch ex As Exception
            If cmd IsNot Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            sql = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns a single scalar: the sum of Importe - IRPF + IVA over the document's concepts whose
    ''' identifier is in the list. SQL SUM gives NULL rather than 0 when no row matches.
    ''' </summary>
    Public Function dbCmdSelectDocumentoConceptosEconomicosAportacionesNav(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, sIdentificadores As String) As System.Data.IDbCommand

        Dim sql As System.Text.StringBuilder
        Dim cmd As System.Data.IDbCommand = Nothing

        Try

            sql = New System.Text.StringBuilder(253)

            sql.Append("SELECT  sum(Importe-[Importe IRPF]+[Importe IVA]) ")
            sql.Append(" FROM dynamicsnav..[TORTAFEN$TORTAFEN File Concept]  ")
            sql.Append(" WHERE  ")
            sql.Append("  [Id Expediente] = " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdExpediente))
            sql.Append(" AND  [Id Documento] = " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdDocumento))
            ' Unlike the functions around it, this one has no guard for an empty list. An empty
            ' sIdentificadores therefore reaches the helper, which throws ArgumentException, so
            ' the call fails with a LogSavedException.
            sql.Append(" AND [Identificador Concepto] in ( " & ListaLiteralesParaSelectIn(sIdentificadores, "DBCentralNavision") & ")")

            Return Database.Item("DBCentralNavision").NewCommand(sql.ToString)

        Catch ex As Exception
            If cmd IsNot Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            sql = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Compone el SQL que selecciona los conceptos existentes de los Documentos con conceptos económicos seleccionados para Retirar
    ''' </summary>
    ''' <param name="sIdConceptoParaSelectIn"> Cadena con los IdConceptos en formato para SELECT IN </param>
    ''' <returns> Objeto Command de BBDD con el SQL de selección de conceptos existentes para Retirar</returns>     
    Public Function dbCmdSelectDatosEfectosDocumentosPendientesRetirar(ByVal sIdConceptoParaSelectIn As String) As IDbCommand
        ' Sums Importe Inicial for the given concept ids that have no minuta number, returning one
        ' row per expediente and documento for each combination of Retirada Aceptada (A) and
        ' Facturado (F).
        Dim sql As System.Text.StringBuilder
        Dim cmd As System.Data.IDbCommand = Nothing
        Try
            sql = New System.Text.StringBuilder(249)
            sql.Append(" SELECT    [Id Expediente],[Id Documento], ")
            sql.Append("dynamicsnav..[TORTAFEN$TORTAFEN File Concept] .[Retirada Aceptada] as A, ")
            sql.Append("dynamicsnav..[TORTAFEN$TORTAFEN File Concept] .Facturado as F, sum([Importe Inicial]) as Importe_Inicial ")
            sql.Append(" FROM   ")
            sql.Append("dynamicsnav..[TORTAFEN$TORTAFEN File Concept]  ")
            sql.Append(" WHERE  ")
            ' The alternative branch is needed because T-SQL rejects an empty IN (). Comparing
            ' against the literal -1000 keeps the WHERE clause valid when the list is empty.
            If sIdConceptoParaSelectIn <> "" Then
                sql.Append(" [Id Concepto Económico] in (" & ListaLiteralesParaSelectIn(sIdConceptoParaSelectIn, "DBCentralNavision") & ")")
            Else
                sql.Append(" [Id Concepto Económico]=-1000")
            End If
            ' [Minuta Num_]='' keeps only rows whose minuta number is the empty string. A NULL in
            ' that column does not satisfy the equality, so such rows are left out too.
            sql.Append(" And [Minuta Num_]='' ")
            sql.Append(" GROUP by [Id Expediente], [Id Documento],   ")
            ' Cobrado is grouped on but not selected, so when Cobrado values differ, one
            ' expediente and documento can come back as two rows with identical A and F values and
            ' separate sums.
            sql.Append("  dynamicsnav..[TORTAFEN$TORTAFEN File Concept].[Retirada Aceptada],dynamicsnav..[TORTAFEN$TORTAFEN File Concept].Cobrado,dynamicsnav..[TORTAFEN$TORTAFEN File Concept].Facturado ")

            Return Database.Item("DBCentralNavision").NewCommand(sql.ToString)

        Catch ex As Exception
            If cmd IsNot Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            sql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds a comma-separated list as literals for an IN clause. Each element is trimmed. An
    ''' integer is re-emitted in invariant form, so " +7" becomes 7 and "-3" stays -3. An element
    ''' wrapped in single quotes has its doubled quotes collapsed and is then re-quoted by the
    ''' database's FromString, so 'ab''c' is re-quoted from the text ab'c. Anything else throws
    ''' ArgumentException.
    ''' </summary>
    Private Function ListaLiteralesParaSelectIn(ByVal sLista As String, ByVal sBaseDatos As String) As String
        Dim partes As New System.Collections.Generic.List(Of String)
        ' Split ignores quotes, so a quoted value that contains a comma is broken into two
        ' unbalanced pieces and rejected. An empty input yields one empty element, which also
        ' throws.
        For Each sElemento As String In sLista.Split(","c)
            Dim sValor As String = sElemento.Trim()
            Dim lValor As Long
            ' Only a leading sign is accepted, with no thousands separators or decimals, and the
            ' invariant culture keeps parsing independent of the server locale. Values beyond the
            ' Long range fail to parse and fall through to the quoted-string check.
            If Long.TryParse(sValor, System.Globalization.NumberStyles.AllowLeadingSign, System.Globalization.CultureInfo.InvariantCulture, lValor) Then
                partes.Add(lValor.ToString(System.Globalization.CultureInfo.InvariantCulture))
            ElseIf sValor.Length >= 2 AndAlso sValor.StartsWith("'") AndAlso sValor.EndsWith("'") Then
                partes.Add(Database.Item(sBaseDatos).QueryLiteral.FromString(sValor.Substring(1, sValor.Length - 2).Replace("''", "'")))
            Else
                Throw New ArgumentException("Lista de valores no válida para SELECT IN", "sLista")
            End If
        Next
        Return String.Join(",", partes)
    End Function

    ''' <summary>
    ''' Returns the document's automatic or editable concepts that were sent to the given colegiado
    ''' by entity 0, and only those whose Diferencia column is not zero, sorted by upper-cased
    ''' description.
    ''' </summary>
    Public Function dbCmdSelectXMLConceptosEconomicosDocumentoNav(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEntidadColegiado As Integer) As System.Data.IDbCommand

        Dim sql As System.Text.StringBuilder
        Dim cmd As System.Data.IDbCommand = Nothing

        Try

            sql = New System.Text.StringBuilder(1182)

            sql.Append(" Select distinct ")
            sql.Append(" [Id Expediente], [Id Documento], [Id Concepto Económico], [Id Entidad Emisora] as Id_Entidad_Emisora,[Id Entidad Destino] as Id_Entidad_Destino,  ")
            sql.Append(" convert(decimal(12,2),Importe) as Importe,convert(decimal(12,2),[Importe IRPF]) as Irpf, convert(decimal(12,2),[Importe IVA]) as Iva, ")
            ' This Total is Importe + IVA with IRPF left out. Each part is first rounded to two
            ' decimals, so the sum is made of already-rounded values.
            sql.Append(" convert(decimal(12,2),Importe)+ convert(decimal(12,2),[Importe IVA]) as Total, ")
            ' The unnamed null column holds a position in the result set, so readers that access
            ' columns by ordinal see the later columns where they expect them.
            sql.Append(" UPPER(Descripción) as Descripcion,[Fecha Concepto] as Fecha , [Estatus Concepto] as Estatus,Automatico,[Id Tipo Concepto] as Id_Tipo_Concepto,[Identificador Concepto] as Identificador,null,[Delegación tramitación] as id_Delegacion,")
            ' A zero percentage is returned as NULL instead of 0.00; any other value is rounded to
            ' decimal(6,2).
            sql.Append(" case [Porcentaje Cuota] ")
            sql.Append(" when 0 then null ")
            sql.Append(" else convert(decimal(6,2),[Porcentaje Cuota])")
            sql.Append(" end as Porcentaje ")
            ' Diferencia is (IVA + Importe) minus (IVA scaled by 0.18/0.21, rounded, plus
            ' Importe), which reduces to IVA minus the scaled IVA. For example, Importe 100 and
            ' IVA 21.00 give 121 - (18.00 + 100) = 3.00.
            sql.Append(" ,[Minuta Num_] ,Facturado,  convert(decimal(15,2),([Importe IVA]+Importe)-(convert(decimal(15,2),[Importe IVA]*0.180000/0.210000)+Importe)) as Diferencia ")
            sql.Append(" FROM ")
            sql.Append("dynamicsnav..[TORTAFEN$TORTAFEN File Concept] ")
            sql.Append(" WHERE ")
            sql.Append("  [Id Expediente] = " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdExpediente))
            sql.Append(" AND  [Id Documento] = " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdDocumento))
            sql.Append(" AND (AUTOMATICO = 1 or EDITABLE=1) ")
            sql.Append(" AND [Id Entidad Destino]= " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdEntidadColegiado))
            sql.Append(" AND [Id Entidad Emisora]= " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(0))
            ' This repeats the Diferencia expression in WHERE, because SQL Server cannot filter on
            ' a select alias. Rows with IVA 0 always give Diferencia 0, so they are always
            ' excluded.
            sql.Append(" AND  ([Importe IVA]+Importe)-(convert(decimal(15,2),[Importe IVA]*0.180000/0.210000)+Importe)<>0 ")
            sql.Append(" Order by UPPER(Descripción) ")

            Return Database.Item("DBCentralNavision").NewCommand(sql.ToString)

        Catch ex As Exception
            If cmd IsNot Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            sql = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Adds Importe + IVA over the same automatic or editable concepts, sent from entity 0 to the
    ''' colegiado, as the list query above, optionally for a single status. The Diferencia filter is
    ''' not applied here, so this total can include rows the list query leaves out.
    ''' </summary>
    Public Function dbCmdSelectXMLConceptosEconomicosDocumentoImporteTotalNav(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEntidadColegiado As Integer, ByVal sEstatus As String) As System.Data.IDbCommand

        Dim sql As System.Text.StringBuilder
        Dim cmd As System.Data.IDbCommand = Nothing

        Try

            sql = New System.Text.StringBuilder(1182)

            sql.Append(" Select ")
            ' SUM adds every concept's amount, so two concepts of
            ' 100.00 + 21.00 each give a Total of 242.00.
            sql.Append(" sum( convert(decimal(12,2), [Importe])+ convert(decimal(12,2), [Importe IVA])) as Total ")
            sql.Append(" FROM ")
            sql.Append("dynamicsnav..[TORTAFEN$TORTAFEN File Concept]  ")
            sql.Append(" WHERE ")
            sql.Append("  [Id Expediente] = " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdExpediente))
            sql.Append(" AND  [Id Documento] = " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdDocumento))
            sql.Append(" AND ( AUTOMATICO = 1 or EDITABLE = 1) ")
            sql.Append(" AND [Id Entidad Destino]= " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdEntidadColegiado))
            sql.Append(" AND [Id Entidad Emisora]= " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(0))
            ' An empty sEstatus leaves status unfiltered; any other value is embedded as a quoted
            ' string literal.
            If sEstatus <> "" Then
                sql.Append(" AND [Estatus Concepto]= " & Database.Item("DBCentralNavision").QueryLiteral.FromString(sEstatus))
            End If

            Return Database.Item("DBCentralNavision").NewCommand(sql.ToString)

        Catch ex As Exception
            If cmd IsNot Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            sql = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Lists the minuta rows with identifier 5 addressed to the given encargante. Their Total
    ''' subtracts IRPF: Importe 100, IVA 21 and IRPF 15 give 106.00.
    ''' </summary>
    Public Function dbCmdSelectXMLMinutasEncarganteNav(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEntidadEncargante As Integer) As System.Data.IDbCommand


        Dim sql As System.Text.StringBuilder
        Dim cmd As System.Data.IDbCommand = Nothing

        Try


            sql = New System.Text.StringBuilder(1182)

            sql.Append(" Select ")
            sql.Append(" [Minuta Num_] as Minuta_Num, ")
            sql.Append(" convert(decimal(12,2),Importe) as Importe, ")
            sql.Append(" convert(decimal(12,2),[Importe IRPF]) as Importe_Irpf,")
            sql.Append(" convert(decimal(12,2),[Importe IVA]) as Iva ,")
            sql.Append(" convert(decimal(12,2),Importe)+ convert(decimal(12,2),[Importe IVA])-convert(decimal(12,2),[Importe IRPF]) as Total,[Estatus Concepto] ")
            sql.Append(" FROM ")
            sql.Append("dynamicsnav..[TORTAFEN$TORTAFEN File Concept]  ")
            sql.Append(" WHERE ")
            sql.Append("  [Id Expediente] = " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdExpediente))
            sql.Append(" AND  [Id Documento] = " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdDocumento))
            ' The 5 is concatenated as text into the SQL, so the same number appears in every
            ' query that selects minutas.
            sql.Append(" AND [Identificador Concepto]=" & 5 & "")
            sql.Append(" AND [Id Entidad Destino]= " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdEntidadEncargante))

            Return Database.Item("DBCentralNavision").NewCommand(sql.ToString)

        Catch ex As Exception
            If cmd IsNot Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            sql = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns the summed Total from the encargante minuta list as one scalar, using the same
    ''' filters and formula so the two agree; it is NULL when there are no rows.
    ''' </summary>
    Public Function dbCmdSelectXMLMinutasEncarganteImporteTotalNav(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEntidadEncargante As Integer) As System.Data.IDbCommand


        Dim sql As System.Text.StringBuilder
        Dim cmd As System.Data.IDbCommand = Nothing

        Try


            sql = New System.Text.StringBuilder(1182)

            sql.Append(" Select ")
            sql.Append(" sum(convert(decimal(12,2),Importe)+ convert(decimal(12,2),[Importe IVA])-convert(decimal(12,2),[Importe IRPF])) as Total ")
            sql.Append(" FROM ")
            sql.Append("dynamicsnav..[TORTAFEN$TORTAFEN File Concept] ")
            sql.Append(" WHERE ")
            sql.Append("  [Id Expediente] = " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdExpediente))
            sql.Append(" AND  [Id Documento] = " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdDocumento))
            sql.Append(" AND [Identificador Concepto]=" & 5 & "")
            sql.Append(" AND [Id Entidad Destino]= " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdEntidadEncargante))

            Return Database.Item("DBCentralNavision").NewCommand(sql.ToString)

        Catch ex As Exception
            If cmd IsNot Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            sql = Nothing
        End Try

    End Function

    'Importe total de minutas del colegiado:las pendientes de cobrar serán las emitidas NO liquidadas
    Public Function dbCmdSelectXMLMinutasColegiado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEntidadColegiado As Integer, ByVal sEstatus As String) As System.Data.IDbCommand

        Dim sql As System.Text.StringBuilder
        Dim cmd As System.Data.IDbCommand = Nothing

        Try


            sql = New System.Text.StringBuilder(1182)

            sql.Append(" SELECT     [Nombre Encargante] AS Nombre, [CIF_NIF Encargante] as NIF,  ")
            ' ISNULL makes a missing document or client number group together with an empty one,
            ' so both collapse into the same output row.
            sql.Append(" ISNULL(dynamicsnav..[TORTAFEN$TORTAFEN Economic Concept].[Nº Documento NAVISION], '') AS Documento_Navision, ")
            sql.Append(" ISNULL(dynamicsnav..[TORTAFEN$TORTAFEN Economic Concept].[Nº Cliente], '') AS N_Cliente, ")
            ' Style 03 formats the latest registration date as dd/mm/yy text. ABS drops the sign
            ' of the summed amount, so a negative balance is reported as a positive Total.
            sql.Append(" CONVERT(varchar, MAX(c.[Fecha registro]), 03) AS Fecha,  convert(decimal(15,2),ABS(SUM(dynamicsnav..[TORTAFEN$TORTAFEN Economic Concept].Importe))) AS Total ")
            sql.Append(" FROM  dynamicsnav..[TORTAFEN$TORTAFEN File Concept] c INNER JOIN ")
            ' This is an inner join, so a minuta with no matching economic-concept record is left
            ' out of the result entirely.
            sql.Append(" dynamicsnav..[TORTAFEN$TORTAFEN Economic Concept]  ON c.[Id Concepto Económico] = dynamicsnav..[TORTAFEN$TORTAFEN Economic Concept].[Nº documento TORTAFEN]  ")
            sql.Append(" WHERE  ")
            sql.Append("  c.[Id Expediente] = " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdExpediente))
            sql.Append(" AND  c.[Id Documento] = " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdDocumento))
            sql.Append(" AND [Identificador Concepto]=" & 5 & "")
            sql.Append(" AND c.[Id Entidad Emisora]= " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdEntidadColegiado))
            sql.Append(" AND c.[Estatus Concepto]<> 'A'")
            ' Rows that are already settled or have status 'A' are left out, whatever value
            ' sEstatus has.
            sql.Append(" AND Liquidación=0 ") 'Conceptos sin Liquidar.
            sql.Append(" AND [Identificador Concepto]=" & 5 & "")
            sql.Append(" AND c.[Id Entidad Emisora]= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidadColegiado))

            If sEstatus <> "" Then
                sql.Append(" AND c.[Estatus Concepto]= " & Database.Item("DBCentralNavision").QueryLiteral.FromString(sEstatus))
            End If

            sql.Append(" GROUP BY [Nombre Encargante], [CIF_NIF Encargante], ")
            sql.Append(" ISNULL(dynamicsnav..[TORTAFEN$TORTAFEN Economic Concept].[Nº Cliente], ''), ")
            sql.Append(" ISNULL(dynamicsnav..[TORTAFEN$TORTAFEN Economic Concept].[Nº Documento NAVISION], '') ")


            Return Database.Item("DBCentralNavision").NewCommand(sql.ToString)

        Catch ex As Exception
            If cmd IsNot Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            sql = Nothing
        End Try

    End Function


    'Importe total de minutas del colegiado:las pendientes de cobrar serán las emitidas NO liquidadas
    Public Function dbCmdSelectXMLMinutasColegiadoImporteTotal(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEntidadColegiado As Integer, ByVal sEstatus As String) As System.Data.IDbCommand

        Dim sql As System.Text.StringBuilder
        Dim cmd As System.Data.IDbCommand = Nothing

        Try


            sql = New System.Text.StringBuilder(1182)

            sql.Append(" SELECT      ")
            sql.Append("  convert(decimal(15,2),ABS(SUM(Importe+[Importe IVA]-[Importe IRPF]))) AS Total ")
            sql.Append(" FROM  dynamicsnav..[TORTAFEN$TORTAFEN File Concept] c ")
            sql.Append(" WHERE  ")
            sql.Append("  c.[Id Expediente] = " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdExpediente))
            sql.Append(" AND  c.[Id Documento] = " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdDocumento))
            sql.Append(" AND [Identificador Concepto]=" & 5 & "")
            sql.Append(" AND c.[Id Entidad Emisora]= " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdEntidadColegiado))

            If sEstatus <> "" Then
                sql.Append(" AND c.[Estatus Concepto]=" & Database.Item("DBCentralNavision").QueryLiteral.FromString(sEstatus))
            End If

            Return Database.Item("DBCentralNavision").NewCommand(sql.ToString)

        Catch ex As Exception
            If cmd IsNot Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            sql = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Compone el SQL que selecciona los avisos de una entidad que ya han sido enviados
    ''' </summary>

    Public Function dbCmdSelectAvisosEnviadosEntidadObjetoAvisable(ByVal iIdObjetoUnicoAvisable As Integer, ByVal iIdEntidad As Integer, ByVal iIdTipoCanal As Integer, ByVal iIdTipoSerie As Integer) As IDbCommand
        Dim sql As StringBuilder
        Dim cmd As IDbCommand = Nothing
        Try
            sql = New StringBuilder(449)
            sql.Append("SELECT id_aviso , id_tipo_serie , id_tipo_canal , id_tipo_formato_aviso ")
            sql.Append(", id_entidad , convert(varchar,fecha_generacion,03) as fecha_generacion , convert(varchar,fecha_aviso,03) as fecha_aviso , usuario_registra ")
            sql.Append("FROM histo_avisos ")
            sql.Append("WHERE ( id_entidad = ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))
            sql.Append(" ) ")
            ' -1 is the value meaning any channel, and the same holds for the series below; every
            ' other value, 0 included, adds an equality filter.
            If iIdTipoCanal <> -1 Then
                sql.Append(" AND ( id_tipo_canal = ")
                sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoCanal))
                sql.Append(") ")
            End If
            If iIdTipoSerie <> -1 Then
                sql.Append(" AND ( id_tipo_serie = ")
                sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoSerie))
                sql.Append(" ) ")
            End If
            sql.Append(" AND (Id_objeto_unico_avisable= ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdObjetoUnicoAvisable))
            ' Qualifying the column with the table name makes the sort use the stored datetime and
            ' not the dd/mm/yy text alias, so rows come out in chronological order across months
            ' and years.
            sql.Append(" ) Order by histo_avisos.fecha_generacion ")
            Return Database.Item("DBCentral").NewCommand(sql.ToString)
        Catch ex As Exception
            If cmd IsNot Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Compone el SQL que selecciona los avisos de una entidad que no han sido enviados
    ''' </summary>
    Public Function dbCmdSelectAvisosPendientesEntidadObjetoAvisable(ByVal iIdObjetoUnicoAvisable As Integer, ByVal iIdEntidad As Integer, ByVal iIdTipoCanal As Integer, ByVal iIdTipoSerie As Integer) As IDbCommand
        Dim sql As StringBuilder
        Dim cmd As IDbCommand = Nothing
        Try
            sql = New StringBuilder(449)
            sql.Append("SELECT id_aviso , id_tipo_serie , id_tipo_canal , id_tipo_formato_aviso ")
            sql.Append(", id_entidad , convert(varchar,fecha_generacion,03) as fecha_generacion   ")
            sql.Append("FROM cola_avisos_pendientes ")
            sql.Append("WHERE ( id_entidad = ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))
            sql.Append(" ) ")
            If iIdTipoCanal <> -1 Then
                sql.Append(" AND ( id_tipo_canal = ")
                sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoCanal))
                sql.Append(") ")
            End If
            If iIdTipoSerie <> -1 Then
                sql.Append(" AND ( id_tipo_serie = ")
                sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoSerie))
                sql.Append(" ) ")
            End If
            sql.Append(" AND (Id_objeto_unico_avisable= ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdObjetoUnicoAvisable))
            sql.Append(" ) Order by cola_avisos_pendientes.fecha_generacion ")
            Return Database.Item("DBCentral").NewCommand(sql.ToString)
        Catch ex As Exception
            If cmd IsNot Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sql = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Compone el SQL que selecciona las llamadas pendientes
    ''' </summary>        

    Public Function dbCmdSelectLlamadasPendientes(ByVal usuario_receptor As String, ByVal estado As String, ByVal solosinleer As Boolean, ByVal solosincerrar As Boolean) As IDbCommand
        Dim sql As StringBuilder
        Dim cmd As IDbCommand = Nothing
        Try
            sql = New StringBuilder(1488)
            sql.Append("SELECT    Registro_Llamadas.* ")
            sql.Append(" FROM    WEB..Registro_Llamadas ")
            ' WHERE 1=1 lets each optional condition below begin with AND, whichever of them are
            ' present.
            sql.Append("WHERE  1=1 ")

            ' In VB, comparing a String with Nothing treats Nothing as "", so both a null and an
            ' empty argument leave the receiver and status unfiltered.
            If usuario_receptor <> Nothing Then
                sql.Append(" AND ")
                sql.Append("dbo. Registro_Llamadas.usuario_receptor = ")
                sql.Append(Database.Item("DBCentral").QueryLiteral.FromString(usuario_receptor))
            End If

            If estado <> Nothing Then
                sql.Append(" AND ")
                sql.Append("dbo. Registro_Llamadas.estado = ")
                sql.Append(Database.Item("DBCentral").QueryLiteral.FromString((estado)))
            End If

            If solosinleer Then
                sql.Append(" AND ")
                sql.Append("dbo. Registro_Llamadas.fecha_recepcion is null ")
            End If

            ' Not closed also requires the call to have been received. Passing both flags as true
            ' then requires fecha_recepcion to be both null and not null, so no row can match.
            If solosincerrar Then
                sql.Append(" AND ")
                sql.Append("dbo. Registro_Llamadas.fecha_cierre is null ")

                sql.Append(" AND ")
                sql.Append("dbo. Registro_Llamadas.fecha_recepcion is not null ")
            End If

            Return Database.Item("DBCentral").NewCommand(sql.ToString)
        Catch ex As Exception
            If cmd IsNot Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sql = Nothing
        End Try
    End Function

End Module
