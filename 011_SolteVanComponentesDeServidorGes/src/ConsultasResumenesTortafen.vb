Imports System.Text
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server

''' <summary>
''' The queries ResumenesEconomicos calls and no file of Consultas held: the searches of TORTAFEN
''' summaries (liquidations) and of a member's external summaries, and the liquidation of a collected
''' minuta. The values go as parameters.
''' </summary>
Partial Public Module Consultas

    ''' <summary>Columns of a TORTAFEN summary as dbCmdSelectResumenesTORTAFENGenerados gives them.</summary>
    Private Const SELECT_RESUMENES_TORTAFEN As String =
        " SELECT r.Id_Resumen, l.Id_Entidad_Colegiado, l.Liquidacion_Num AS Num_Liq, a.Id_Colegiado," &
        " COALESCE(p1.Apellido1 + ' ' + p1.Apellido2 + ', ' + p1.Nombre, o1.Nombre) AS Nombre," &
        " r.Importe, r.Fecha, r.Estatus_Resumen AS Estatus, r.Id_Canal" &
        " FROM Resumenes_Economicos r" &
        " INNER JOIN Resumenes_Tortafen_Liquidaciones l ON r.Id_Resumen = l.Id_Resumen_Tortafen" &
        " INNER JOIN ARQ_Colegiados a ON l.Id_Entidad_Colegiado = a.Id_Entidad" &
        " LEFT OUTER JOIN DATOS_ENTIDADES_Personas p1 ON a.Id_Entidad = p1.Id_Entidad" &
        " LEFT OUTER JOIN DATOS_ENTIDADES_Organismos o1 ON a.Id_Entidad = o1.Id_Entidad" &
        " WHERE r.Id_Delegacion = {0}"

    ''' <summary>
    ''' General search of TORTAFEN summaries of a delegation: -1 is any member, "" any status or
    ''' number (with bBuscarNumFactura the number is that of the summary's invoice), dates only with
    ''' bFiltrarFechas, iSaldo 1 only those to collect (amount above 0), -1 only those to transfer
    ''' (below 0), 0 all; bDomiciliado only those on direct debit (channel 4).
    ''' </summary>
    Public Function dbCmdSelectResumenesTORTAFENBusquedaGeneral(ByVal iIdDelegacion As Integer, ByVal iIdColegiado As Integer, ByVal sEstatus As String,
                                                               ByVal sNumLiquidacion As String, ByVal bFiltrarFechas As Boolean,
                                                               ByVal dtFechaInicial As Date, ByVal dtFechaFinal As Date, ByVal iSaldo As Integer,
                                                               ByVal bDomiciliado As Boolean, ByVal bBuscarNumFactura As Boolean) As IDbCommand
        Try
            Dim sbQuery As New StringBuilder(SELECT_RESUMENES_TORTAFEN)
            Dim alValores As New ArrayList
            alValores.Add(iIdDelegacion)
            If iIdColegiado <> -1 Then sbQuery.Append(" AND a.Id_Colegiado = " & Marca(alValores, iIdColegiado))
            If sEstatus <> "" Then sbQuery.Append(" AND r.Estatus_Resumen = " & Marca(alValores, sEstatus))
            If sNumLiquidacion <> "" Then
                If bBuscarNumFactura Then
                    sbQuery.Append(" AND r.Id_Resumen IN (SELECT rc.Id_Resumen FROM Resumenes_Conceptos_Economicos rc INNER JOIN Facturas f ON rc.Id_Factura = f.Id_Factura WHERE f.Num_Factura = " & Marca(alValores, sNumLiquidacion) & ")")
                Else
                    sbQuery.Append(" AND l.Liquidacion_Num = " & Marca(alValores, sNumLiquidacion))
                End If
            End If
            If bFiltrarFechas Then
                sbQuery.Append(" AND r.Fecha >= " & Marca(alValores, dtFechaInicial.Date))
                sbQuery.Append(" AND r.Fecha < " & Marca(alValores, dtFechaFinal.Date.AddDays(1)))
            End If
            If iSaldo > 0 Then sbQuery.Append(" AND r.Importe > 0")
            If iSaldo < 0 Then sbQuery.Append(" AND r.Importe < 0")
            If bDomiciliado Then sbQuery.Append(" AND r.Id_Canal = " & Marca(alValores, CInt(ComponentesDeServidor.Constantes.iTiposCanalesEconomicos.Domiciliacion)))
            sbQuery.Append(" ORDER BY r.Fecha, r.Id_Resumen")
            Return ComandoConParametros("DBCentral", sbQuery.ToString(), alValores)
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>A member's TORTAFEN summaries of a delegation between two dates, of any status (-1 any member).</summary>
    Public Function dbCmdSelectResumenesTORTAFENGeneradosMaxi(ByVal iIdColegiado As Integer, ByVal iIdDelegacion As Integer,
                                                             ByVal dtFechaInicial As Date, ByVal dtFechaFinal As Date) As IDbCommand
        Return dbCmdSelectResumenesTORTAFENBusquedaGeneral(iIdDelegacion, iIdColegiado, "", "", True, dtFechaInicial, dtFechaFinal, 0, False, False)
    End Function

    ''' <summary>An entity's TORTAFEN summaries of a status in a delegation; iSaldo as in the general search, iTipoCanalEconomico -1 any channel.</summary>
    Public Function dbCmdSelectResumenesTORTAFENGeneradosEntidad(ByVal iIdEntidad As Integer, ByVal sEstatus As String, ByVal iIdDelegacion As Integer,
                                                                ByVal iSaldo As Integer, ByVal iTipoCanalEconomico As Integer) As IDbCommand
        Try
            Dim sbQuery As New StringBuilder(SELECT_RESUMENES_TORTAFEN)
            Dim alValores As New ArrayList
            alValores.Add(iIdDelegacion)
            sbQuery.Append(" AND l.Id_Entidad_Colegiado = " & Marca(alValores, iIdEntidad))
            sbQuery.Append(" AND r.Estatus_Resumen = " & Marca(alValores, sEstatus))
            If iSaldo > 0 Then sbQuery.Append(" AND r.Importe > 0")
            If iSaldo < 0 Then sbQuery.Append(" AND r.Importe < 0")
            If iTipoCanalEconomico <> -1 Then sbQuery.Append(" AND r.Id_Canal = " & Marca(alValores, iTipoCanalEconomico))
            sbQuery.Append(" ORDER BY r.Fecha, r.Id_Resumen")
            Return ComandoConParametros("DBCentral", sbQuery.ToString(), alValores)
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>A member entity's external summaries (minutas) of a status in a delegation, with the columns of dbCmdSelectResumenesExternosGenerados.</summary>
    Public Function dbCmdSelectResumenesExternosGeneradosEntidad(ByVal iIdEntidad As Integer, ByVal sEstatus As String, ByVal iIdDelegacion As Integer) As IDbCommand
        Try
            Dim alValores As New ArrayList
            Dim sbQuery As New StringBuilder(" SELECT r.Id_Resumen, l.Id_Entidad_Colegiado, l.Resumen_Num AS Num_Minuta, a.Id_Colegiado,")
            sbQuery.Append(" COALESCE(p1.Apellido1 + ' ' + p1.Apellido2 + ', ' + p1.Nombre, o1.Nombre) AS Nombre,")
            sbQuery.Append(" r.Importe, r.Fecha, r.Estatus_Resumen AS Estatus, r.Id_Delegacion, l.Id_Entidad_Encargante")
            sbQuery.Append(" FROM Resumenes_Economicos r")
            sbQuery.Append(" INNER JOIN Resumenes_Externos l ON r.Id_Resumen = l.Id_Resumen_Externo")
            sbQuery.Append(" INNER JOIN ARQ_Colegiados a ON l.Id_Entidad_Colegiado = a.Id_Entidad")
            sbQuery.Append(" LEFT OUTER JOIN DATOS_ENTIDADES_Personas p1 ON a.Id_Entidad = p1.Id_Entidad")
            sbQuery.Append(" LEFT OUTER JOIN DATOS_ENTIDADES_Organismos o1 ON a.Id_Entidad = o1.Id_Entidad")
            sbQuery.Append(" WHERE l.Id_Entidad_Colegiado = " & Marca(alValores, iIdEntidad))
            sbQuery.Append(" AND r.Estatus_Resumen = " & Marca(alValores, sEstatus))
            sbQuery.Append(" AND r.Id_Delegacion = " & Marca(alValores, iIdDelegacion))
            sbQuery.Append(" ORDER BY r.Fecha, r.Id_Resumen")
            Return ComandoConParametros("DBCentral", sbQuery.ToString(), alValores)
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' The TORTAFEN liquidation holding the fees (concepts related to the minuta) of an external
    ''' summary's minuta: its id, number and status.
    ''' </summary>
    Public Function dbCmdSelectLiquidacionDeMinutaCobrada(ByVal iIdResumen As Integer) As IDbCommand
        Try
            Dim alValores As New ArrayList
            Dim sbQuery As New StringBuilder(" SELECT DISTINCT l.Id_Resumen_Tortafen, l.Liquidacion_Num, r.Estatus_Resumen")
            sbQuery.Append(" FROM Resumenes_Conceptos_Economicos rm")
            sbQuery.Append(" INNER JOIN Conceptos_Economicos c ON c.Id_Concepto_Relacionado = rm.Id_Concepto")
            sbQuery.Append(" INNER JOIN Resumenes_Conceptos_Economicos rl ON rl.Id_Concepto = c.Id_Concepto")
            sbQuery.Append(" INNER JOIN Resumenes_Tortafen_Liquidaciones l ON l.Id_Resumen_Tortafen = rl.Id_Resumen")
            sbQuery.Append(" INNER JOIN Resumenes_Economicos r ON r.Id_Resumen = l.Id_Resumen_Tortafen")
            sbQuery.Append(" WHERE rm.Id_Resumen = " & Marca(alValores, iIdResumen))
            Return ComandoConParametros("DBCentral", sbQuery.ToString(), alValores)
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>The entity of a member number.</summary>
    Public Function dbCmdSelectEntidadDeColegiado(ByVal iIdColegiado As Integer) As IDbCommand
        Try
            Dim alValores As New ArrayList
            Return ComandoConParametros("DBCentral", " SELECT Id_Entidad FROM ARQ_Colegiados WHERE Id_Colegiado = " & Marca(alValores, iIdColegiado), alValores)
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>The invoice of a summary's concepts (the greatest, when there are several).</summary>
    Public Function dbCmdSelectFacturaDeResumen(ByVal iIdResumen As Integer) As IDbCommand
        Try
            Dim alValores As New ArrayList
            Return ComandoConParametros("DBCentral", " SELECT MAX(Id_Factura) FROM Resumenes_Conceptos_Economicos WHERE Id_Resumen = " & Marca(alValores, iIdResumen), alValores)
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' The lines of a minuta (external summary): amounts (Importe, Irpf, Iva), number (Minuta_Num),
    ''' status, document (expediente code, document) and the member's IVA number of its invoice.
    ''' </summary>
    Public Function dbCmdSelectLineasMinuta(ByVal iIdResumen As Integer) As IDbCommand
        Try
            Dim alValores As New ArrayList
            Dim sbQuery As New StringBuilder(" SELECT c.Importe, c.Importe_Irpf AS Irpf, c.Iva, l.Resumen_Num AS Minuta_Num, r.Estatus_Resumen AS Estatus,")
            sbQuery.Append(" e.Expediente_Codigo + ',' + CONVERT(varchar, v.Id_Documento) AS Documento, COALESCE(fe.Num_Colexiado_IVA, '') AS Num_Colexiado_IVA")
            sbQuery.Append(" FROM Resumenes_Economicos r")
            sbQuery.Append(" INNER JOIN Resumenes_Externos l ON r.Id_Resumen = l.Id_Resumen_Externo")
            sbQuery.Append(" INNER JOIN Resumenes_Conceptos_Economicos rc ON r.Id_Resumen = rc.Id_Resumen")
            sbQuery.Append(" INNER JOIN Conceptos_Economicos c ON rc.Id_Concepto = c.Id_Concepto")
            sbQuery.Append(" LEFT OUTER JOIN Conceptos_Economicos_Visado v ON c.Id_Concepto = v.Id_Concepto")
            sbQuery.Append(" LEFT OUTER JOIN Expedientes e ON v.Id_Expediente = e.Id_Expediente")
            sbQuery.Append(" LEFT OUTER JOIN Facturas_Externas fe ON rc.Id_Factura = fe.Id_Factura")
            sbQuery.Append(" WHERE r.Id_Resumen = " & Marca(alValores, iIdResumen))
            Return ComandoConParametros("DBCentral", sbQuery.ToString(), alValores)
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>Adds the value to the list and returns its mark {n}.</summary>
    Private Function Marca(ByVal alValores As ArrayList, ByVal oValor As Object) As String
        alValores.Add(oValor)
        Return "{" & (alValores.Count - 1).ToString() & "}"
    End Function

    ''' <summary>A command whose {n} marks are parameters holding the values: @pn, or ? on the Access file's OleDb.</summary>
    Private Function ComandoConParametros(ByVal sBaseDatos As String, ByVal sQuery As String, ByVal alValores As ArrayList) As IDbCommand
        Dim oBaseDatos As DBProvider = Database.Item(sBaseDatos)
        Dim dbCmd As IDbCommand = oBaseDatos.NewCommand()
        Dim aoMarcas(alValores.Count - 1) As Object
        For i As Integer = 0 To alValores.Count - 1
            Dim dbParam As IDbDataParameter = dbCmd.CreateParameter()
            dbParam.ParameterName = "@p" & i
            dbParam.Value = alValores(i)
            dbCmd.Parameters.Add(dbParam)
            aoMarcas(i) = If(oBaseDatos.CurrentDBProvider = Database.SupportedDBProviders.OleDB, "?", "@p" & i)
        Next
        dbCmd.CommandText = String.Format(sQuery, aoMarcas)
        Return dbCmd
    End Function

End Module
