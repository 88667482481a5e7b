' Builds SQL text for lookups and updates against two named connections, "DBCentral" and
' "DBCentralNavision", and returns each statement as an unexecuted IDbCommand created by that
' connection's NewCommand. Every builder follows the same pattern: it appends fragments to a
' StringBuilder, turns optional arguments into extra AND conditions and creates the command. On
' any exception it disposes a command already created, logs the error through LogServer and throws
' LogSavedException in its place. The caller executes the returned command and is responsible for
' disposing it. Optional filters are switched off with -1 for integers, and with an empty string
' or Nothing for text, depending on the method.
Imports System.Text
Imports Generic
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Databases
Imports SolteVan.Constantes
Imports SolteVan.DocumentElements
Imports SolteVan.ComponentesDeServidor
Imports System.Data.SqlClient
Imports SolteVan.Elementos.Datos
Imports SolteVan

Partial Public Module Consultas

#Region " Consultas relativas a clases completas"
    ''' <summary>
    ''' Returns a command that reads the identificador column of tipos_conceptos_economicos for one
    ''' id_tipo_concepto on DBCentral. The id is formatted through that connection's
    ''' QueryLiteral.FromNumber rather than concatenated directly.
    ''' </summary>
    Public Function dbCmdSelectIdentificadorConceptoFromIdTipoConcepto(ByVal idTipoConcepto As Integer) As IDbCommand
        Dim dbCmd As IDbCommand = Nothing
        Dim sdbSelect As StringBuilder
        Try
            ' The StringBuilder argument is only an initial capacity. Appending more text grows
            ' the builder, so this number does not have to match the statement length.
            sdbSelect = New StringBuilder(274)
            sdbSelect.Append("SELECT identificador ")
            sdbSelect.Append("FROM tipos_conceptos_economicos ")
            sdbSelect.Append("WHERE id_tipo_concepto = " & Database.Item("DBCentral").QueryLiteral.FromNumber(idTipoConcepto))

            dbCmd = Database.Item("DBCentral").NewCommand(sdbSelect.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            ' Callers receive LogSavedException in place of the original exception, which is only
            ' written to the log here, so the details of a failure have to be read from the log.
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sdbSelect = Nothing
        End Try

        Return dbCmd
    End Function
    ''' <summary>
    ''' Single-filter shortcut that forwards to the three-argument overload with -1 for both integer
    ''' arguments and passes sFiltro through unchanged. Any error from that call is also logged here
    ''' and replaced by LogSavedException.
    ''' </summary>
    Public Function dbCmdSelectConceptoEconomicosDocumentoNav(ByVal sFiltro As String) As IDbCommand
        Try

            Return dbCmdSelectConceptoEconomicosDocumentoNav(-1, -1, sFiltro)

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Reads id_canal from documentos_colegiados on DBCentral for the row that matches document,
    ''' file and colegiado together. The three integers are appended as decimal text, so a call with
    ''' 7, 12 and 3 gives id_documento = 3 AND id_expediente = 12 AND id_colegiado = 7.
    ''' </summary>
    Friend Function dbCmdSelectCanalPagoColegiadoEnDocumento(ByVal iIdColegiado As Integer, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand

        Dim dbCmd As IDbCommand
        Dim sdbSelect As StringBuilder

        Try

            sdbSelect = New StringBuilder(986)
            sdbSelect.Append("SELECT  ")
            sdbSelect.Append(" id_canal ")
            sdbSelect.Append("FROM  ")
            sdbSelect.Append("documentos_colegiados  ")
            sdbSelect.Append("WHERE documentos_colegiados.id_documento = ")
            sdbSelect.Append(iIdDocumento)
            sdbSelect.Append(" AND documentos_colegiados.id_expediente = ")
            sdbSelect.Append(iIdExpediente)
            sdbSelect.Append(" AND documentos_colegiados.id_colegiado = ")
            sdbSelect.Append(iIdColegiado)
            dbCmd = Database.Item("DBCentral").NewCommand(sdbSelect.ToString)

        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sdbSelect = Nothing
        End Try

        Return dbCmd

    End Function
    ''' <summary>
    ''' Lists pending charges from the File Concept table on DBCentralNavision for one delegación,
    ''' from dtFecha_Inicial onward. Rows are grouped by file, document, colegiado, destination
    ''' entity and concept date, and Importe is the sum of [Importe a Registrar] in each group. Two
    ''' concepts of 100 and 50 for the same document and day therefore come back as one row of 150,
    ''' while the same pair on different days gives two rows.
    ''' </summary>
    Public Function dbCmdSelectCobrosPendientesNav(ByVal iIdDelegacion As Integer, ByVal dtFecha_Inicial As Date, ByVal iIdIdioma As Integer) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sdbSelect As StringBuilder
        Try
            sdbSelect = New StringBuilder(9792)

            sdbSelect.Append("SELECT DISTINCT [Id Expediente] , [Id Documento] ")
            ' Documento_Codigo joins the file code and the document id with a comma, so code
            ' 'EXP12' with document 3 gives 'EXP12,3'. The GROUP BY repeats the same expression
            ' because SQL Server requires every non-aggregate expression to appear there.
            sdbSelect.Append(", [Expediente Codigo] +  ")
            sdbSelect.Append("',' ")
            sdbSelect.Append("+ CONVERT ( varchar , [Id Documento] ) AS Documento_Codigo ")
            ' Documento, Colegiado and Emplazamiento are returned as empty strings, which keeps
            ' those columns in the result set.
            sdbSelect.Append(" , '' as Documento, [ID Colegiado] as id_colegiado ")
            sdbSelect.Append(",'' AS Colegiado   ")
            sdbSelect.Append(",'' AS Emplazamiento   ")
            sdbSelect.Append(", [Id Entidad Destino] as Id_Entidad ")
            sdbSelect.Append(",  dynamicsnav..[TORTAFEN$TORTAFEN File Concept].[Fecha Concepto] AS Fecha ")
            sdbSelect.Append(", sum ( dynamicsnav..[TORTAFEN$TORTAFEN File Concept].[Importe a Registrar] ) as Importe ")
            sdbSelect.Append(" FROM      ")
            sdbSelect.Append(" dynamicsnav..[TORTAFEN$TORTAFEN File Concept]  ")
            ' The start date is inclusive (>=). The date goes through QueryLiteral.FromDate, while
            ' the delegación number is concatenated directly.
            sdbSelect.Append("WHERE ( dynamicsnav..[TORTAFEN$TORTAFEN File Concept].[Fecha Concepto] > = " & Database.Item("DBCentral").QueryLiteral.FromDate(dtFecha_Inicial) & ")")
            sdbSelect.Append(" AND ( dynamicsnav..[TORTAFEN$TORTAFEN File Concept].[Delegación tramitación] = " & iIdDelegacion & ")")
            ' Only concepts with status P or A, issuing entity 0 and Facturado 0 are counted.
            ' These literals are fixed in the text and no argument changes them.
            sdbSelect.Append(" AND (dynamicsnav..[TORTAFEN$TORTAFEN File Concept].[Estatus Concepto]  IN ('P','A') ) ")
            sdbSelect.Append(" AND (dynamicsnav..[TORTAFEN$TORTAFEN File Concept].[Id Entidad Emisora]= " & 0 & ")")
            sdbSelect.Append(" AND (dynamicsnav..[TORTAFEN$TORTAFEN File Concept].[Facturado]=0) ")
            sdbSelect.Append(" GROUP by [Id Expediente] , [Id Documento] , ")
            sdbSelect.Append(" [Expediente Codigo] +  ',' + CONVERT ( varchar , [Id Documento] )  , ")
            sdbSelect.Append(" [ID colegiado] ,")
            sdbSelect.Append(" [Id Entidad Destino],dynamicsnav..[TORTAFEN$TORTAFEN File Concept].[Fecha Concepto]")

            dbCmd = Database.Item("DBCentralNavision").NewCommand(sdbSelect.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sdbSelect = Nothing
        End Try

        Return dbCmd
    End Function
    ''' <summary>
    ''' Uses the same source table and the same date and delegación filters as
    ''' dbCmdSelectCobrosPendientesNav, but without grouping, so each matching concept is its own
    ''' row with its own [Importe a Registrar]. It keeps only status A, [Identificador Concepto] 5
    ''' and a non-empty [Minuta Num_]. DISTINCT still collapses concepts whose selected columns,
    ''' amount included, are identical, such as two concepts of 40 for the same document and date.
    ''' </summary>
    Public Function dbCmdSelectCobrosPendientesMinutasnav(ByVal iIdDelegacion As Integer, ByVal dtFecha_Inicial As Date, ByVal iIdIdioma As Integer) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sdbSelect As StringBuilder
        Try
            sdbSelect = New StringBuilder(9792)

            sdbSelect.Append("SELECT DISTINCT [Id Expediente] , [Id Documento] ")
            sdbSelect.Append(", [Expediente Codigo] +  ")
            sdbSelect.Append("',' ")
            sdbSelect.Append("+ CONVERT ( varchar , [Id documento] ) AS Documento_Codigo")
            sdbSelect.Append(" , '' as Documento ")
            sdbSelect.Append(" ,[Id Colegiado] ")
            sdbSelect.Append(" ,'' AS Colegiado ")
            '------------- NO esta informado -------------
            sdbSelect.Append(", '' AS Encargante ")
            '---------------------------------------------
            sdbSelect.Append(", '' AS Emplazamiento ,  [Id Entidad Destino] as id_entidad")
            sdbSelect.Append(",  dynamicsnav..[TORTAFEN$TORTAFEN File Concept].[Fecha Concepto] AS Fecha ")
            sdbSelect.Append(",  dynamicsnav..[TORTAFEN$TORTAFEN File Concept].[Importe a Registrar] AS Importe ")

            sdbSelect.Append("FROM   ")
            sdbSelect.Append(" dynamicsnav..[TORTAFEN$TORTAFEN File Concept] ")
            sdbSelect.Append(" WHERE    ")
            sdbSelect.Append("  (dynamicsnav..[TORTAFEN$TORTAFEN File Concept].[Fecha Concepto] >= " & Database.Item("DBCentral").QueryLiteral.FromDate(dtFecha_Inicial) & " )  ")
            sdbSelect.Append(" AND (dynamicsnav..[TORTAFEN$TORTAFEN File Concept].[Delegación tramitación] = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDelegacion) & ") ")
            sdbSelect.Append(" AND (dynamicsnav..[TORTAFEN$TORTAFEN File Concept].[Estatus Concepto]  = 'A')  ")
            sdbSelect.Append(" AND (dynamicsnav..[TORTAFEN$TORTAFEN File Concept].[Identificador Concepto] = " & 5 & " ) ")
            sdbSelect.Append(" AND (dynamicsnav..[TORTAFEN$TORTAFEN File Concept].[Minuta Num_] <>'' ) ")
            ' Ordering by file, document and colegiado lets a caller walk the rows document by
            ' document without sorting them again.
            sdbSelect.Append("ORDER BY [Id Expediente] , [Id Documento] ,[ID Colegiado] ")

            dbCmd = Database.Item("DBCentralNavision").NewCommand(sdbSelect.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sdbSelect = Nothing
        End Try

        Return dbCmd
    End Function
    ''' <summary>
    ''' Finds documents in the Economic Concept table whose [PDF File Path] is still empty for the
    ''' requested document type. DISTINCT yields one row per client and document-number pair, even
    ''' when several concepts share that pair.
    ''' </summary>
    Friend Function dbCmdSelectDocumentosSinImprimir(ByVal iIdTipoDoc As Navision.TiposDoc) As IDbCommand
        Dim dbCmd As IDbCommand

        Dim sdbSelect As StringBuilder

        Try
            sdbSelect = New StringBuilder(986)
            ' Concatenating the Navision.TiposDoc value places its underlying number in the SQL,
            ' not the member name.
            sdbSelect.Append("SELECT distinct [Nº Cliente],[Nº Documento NAVISION] FROM dynamicsnav..[TORTAFEN$TORTAFEN Economic Concept] " & _
                " WHERE [PDF File Path]='' And [Tipo documento]=" & iIdTipoDoc)

            dbCmd = Database.Item("DBCentralNavision").NewCommand(sdbSelect.ToString)

        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sdbSelect = Nothing
        End Try

        Return dbCmd
    End Function
    ''' <summary>
    ''' Returns each file and document pair that still has at least one File Concept row with an
    ''' empty [Nº Cliente]. dbCmdSelectConceptosEconomicosNavision uses the opposite condition, [Nº
    ''' Cliente] &lt;&gt; ''.
    ''' </summary>
    Public Function dbCmdSelectEfectosSinValidar() As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sdbSelect As StringBuilder
        Try
            sdbSelect = New StringBuilder(149)
            sdbSelect.Append("SELECT DISTINCT [Id Expediente],[Id Documento] ")
            sdbSelect.Append("FROM ")
            sdbSelect.Append(" dynamicsnav..[TORTAFEN$TORTAFEN File Concept]  ")
            sdbSelect.Append("WHERE ")
            sdbSelect.Append(" dynamicsnav..[TORTAFEN$TORTAFEN File Concept].[Nº Cliente]= '' ")

            dbCmd = Database.Item("DBCentralNavision").NewCommand(sdbSelect.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sdbSelect = Nothing
        End Try

        Return dbCmd
    End Function
    ''' <summary>
    ''' Reads Codigo from [Cliente Conf_ Colegial] for one configuration type and one colegiado
    ''' number, keeping only rows where Activo is 1. Both integers are inserted into the text with
    ''' ToString.
    ''' </summary>
    Public Function dbCmdSelectValorTipoConfiguracionColegiado(ByVal Numcol As Integer, ByVal iTipoConfiguracion As Integer) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sdbSelect As StringBuilder
        Try
            sdbSelect = New StringBuilder(149)
            sdbSelect.Append("SELECT Codigo ")
            sdbSelect.Append("FROM ")
            sdbSelect.Append(" dynamicsnav..[TORTAFEN$Cliente Conf_ Colegial]  ")
            sdbSelect.Append("WHERE ")
            sdbSelect.Append(" Tipo= " & iTipoConfiguracion.ToString)
            sdbSelect.Append(" AND NumCol= " & Numcol.ToString)
            sdbSelect.Append(" AND Activo= 1 ")

            dbCmd = Database.Item("DBCentralNavision").NewCommand(sdbSelect.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sdbSelect = Nothing
        End Try

        Return dbCmd
    End Function
    ''' <summary>
    ''' Reads every column of [Satisfied Economic Req_] for a list of file,document pairs. The
    ''' argument must already be a comma-separated list of quoted SQL strings, because each row is
    ''' compared as convert(varchar,[Id Expediente]) + ',' + convert(varchar,[Id Documento]). File
    ''' 10 with document 2 matches only the entry '10,2', written without spaces.
    ''' </summary>
    Public Function dbCmdSelectDocumentosRequisitosEcoSatisfechos(ByVal sIdExpedienteIdDocumentoParaSelectIn As String) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sdbSelect As StringBuilder
        Try
            sdbSelect = New StringBuilder(249)
            sdbSelect.Append(" SELECT   * ")
            sdbSelect.Append(" FROM   ")
            sdbSelect.Append("dynamicsnav..[TORTAFEN$TORTAFEN Satisfied Economic Req_]  ")
            sdbSelect.Append(" WHERE  ")
            If sIdExpedienteIdDocumentoParaSelectIn <> "" Then
                sdbSelect.Append(" convert(varchar,[Id Expediente]) + ','+ convert(varchar,[Id Documento]) in (" & sIdExpedienteIdDocumentoParaSelectIn & ")")
            Else
                ' An empty list would leave either IN () or a bare WHERE, and both are invalid
                ' SQL. A fixed condition [Id Expediente] = -1000 is written instead so the
                ' statement stays valid.
                sdbSelect.Append(" [Id Expediente]=-1000")
            End If
            dbCmd = Database.Item("DBCentralNavision").NewCommand(sdbSelect.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sdbSelect = Nothing
        End Try
        Return dbCmd
    End Function
    ''' <summary>
    ''' Builds the history of posted documents by joining File Concept f to Economic Concept e on
    ''' f.[Id Concepto Económico] = e.[Nº documento TORTAFEN]. Each e.Importe is converted to
    ''' decimal(15,2), and the values are summed per registration date, document number, colegiado,
    ''' client and PDF path.
    ''' </summary>
    Public Function dbCmdSelectHistoricoDocumentosNavision(ByVal sIdDelegacion As String, ByVal sDocumentoNavision As String, ByVal iIdColegiado As Integer, _
                                                 ByVal sdtFechaInicial As String, ByVal sdtFechaFinal As String, _
                                                 ByVal sExpediente As String, ByVal siIdDocumento As String, ByVal sFiltro As String) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sdbSelect As StringBuilder

        Try
            sdbSelect = New StringBuilder(149)
            sdbSelect.Append(" SELECT  e.[Nº Documento Navision],convert(int,[ID Colegiado]) as [ID Colegiado], e.[Nº Cliente], e.[Fecha registro] as Fecha,sum(convert(decimal(15,2),e.Importe)) as Importe, [PDF File Path]")
            sdbSelect.Append(" FROM dynamicsnav..[TORTAFEN$TORTAFEN File Concept]f INNER JOIN dynamicsnav..[TORTAFEN$TORTAFEN Economic Concept] e  ON f.[Id Concepto Económico]=e.[Nº documento TORTAFEN] ")
            ' When sFiltro is given, it becomes the opening WHERE condition; otherwise WHERE 1=1
            ' is written. Either way, every later filter can start with And, whichever of them are
            ' present.
            If sFiltro <> "" Then sdbSelect.Append(" WHERE " & sFiltro) Else sdbSelect.Append(" WHERE 1=1")
            If sIdDelegacion <> "" Then sdbSelect.Append(" And [Delegación Tramitación]=" & Database.Item("DBCentralNavision").QueryLiteral.FromString(sIdDelegacion))
            ' Passing -1 switches the colegiado filter off. The date filters below are skipped
            ' only when the value is Nothing, so an empty string still reaches
            ' QueryLiteral.FromDate.
            If iIdColegiado <> -1 Then sdbSelect.Append(" And [Id Colegiado]=" & iIdColegiado.ToString & "")
            If Not sdtFechaInicial Is Nothing Then sdbSelect.Append(" And e.[Fecha registro]>=" & Database.Item("DBCentralNavision").QueryLiteral.FromDate(sdtFechaInicial))
            If Not sdtFechaFinal Is Nothing Then sdbSelect.Append(" And e.[Fecha registro]<=" & Database.Item("DBCentralNavision").QueryLiteral.FromDate(sdtFechaFinal))
            If sDocumentoNavision <> "" Then sdbSelect.Append(" And [Nº Documento Navision]=" & Database.Item("DBCentralNavision").QueryLiteral.FromString(sDocumentoNavision))
            ' The file code filters through a subquery on Economic Concept that collects matching
            ' document numbers. siIdDocumento narrows only that subquery, so it has no effect when
            ' sExpediente is empty.
            If sExpediente <> "" Then
                sdbSelect.Append(" And [Nº Documento Navision] in ")
                sdbSelect.Append(" ( Select [Nº Documento Navision] From dynamicsnav..[TORTAFEN$TORTAFEN Economic Concept]")
                sdbSelect.Append(" Where [Expediente Código]=" & Database.Item("DBCentralNavision").QueryLiteral.FromString(sExpediente))
                If siIdDocumento <> "" Then sdbSelect.Append(" And [Id Documento]=" & Database.Item("DBCentralNavision").QueryLiteral.FromString(siIdDocumento))
                sdbSelect.Append(" )")
            End If
            ' The group list must hold every non-aggregate column of the SELECT, including the
            ' convert(int,[ID Colegiado]) expression exactly as it is written there.
            sdbSelect.Append(" group by e.[Fecha registro],e.[Nº Documento Navision],convert(int,[ID Colegiado]),e.[Nº Cliente], [PDF File Path] ")
            dbCmd = Database.Item("DBCentralNavision").NewCommand(sdbSelect.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sdbSelect = Nothing
        End Try
        Return dbCmd
    End Function
    ''' <summary>
    ''' Lists economic concepts that already have a client, one row per concept date, colegiado,
    ''' client and reference. Importe is the group sum of Importe minus [Importe Irpf] plus [Importe
    ''' IVA], converted to decimal(15,2), so a concept of 100 with 15 withheld and 21 of VAT gives
    ''' 106. [PDF File Path] is returned empty, which mirrors the six-column layout of
    ''' dbCmdSelectHistoricoDocumentosNavision.
    ''' </summary>
    Public Function dbCmdSelectConceptosEconomicosNavision(ByVal sIdDelegacion As String, ByVal iIdColegiado As Integer, _
                                                 ByVal sdtFechaInicial As String, ByVal sdtFechaFinal As String, _
                                                 ByVal sExpediente As String, ByVal siIdDocumento As String, ByVal sFiltro As String) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sdbSelect As StringBuilder

        Try
            sdbSelect = New StringBuilder(149)
            ' Referencia has the same file-code,document form as Documento_Codigo in the
            ' pending-charge queries, for example 'EXP12,3'.
            sdbSelect.Append(" SELECT distinct [Expediente Código]+','+convert(varchar,[Id documento]) as Referencia, convert(int,[ID Colegiado]) as [ID Colegiado], [Nº Cliente], [Fecha Concepto] as Fecha,convert(decimal(15,2),sum(Importe-[Importe Irpf]+[Importe IVA])) as Importe,'' as [PDF File Path] ")
            sdbSelect.Append(" FROM  navision..[TORTAFEN$TORTAFEN File Concept] ")
            sdbSelect.Append(" WHERE  [Nº Cliente]<>'' ")
            If sIdDelegacion <> "" Then sdbSelect.Append(" And [Delegación Tramitación]=" & Database.Item("DBCentralNavision").QueryLiteral.FromString(sIdDelegacion))
            If iIdColegiado <> -1 Then sdbSelect.Append(" And [Id Colegiado]=" & iIdColegiado.ToString & "")
            If Not sdtFechaInicial Is Nothing Then sdbSelect.Append(" And [Fecha Concepto]>=" & Database.Item("DBCentralNavision").QueryLiteral.FromDate(sdtFechaInicial))
            If Not sdtFechaFinal Is Nothing Then sdbSelect.Append(" And [Fecha Concepto]<=" & Database.Item("DBCentralNavision").QueryLiteral.FromDate(sdtFechaFinal))
            ' Unlike the history query, this method appends sFiltro with And after the fixed [Nº
            ' Cliente] condition. sFiltro must therefore be a complete condition without a leading
            ' WHERE or And.
            If sFiltro <> "" Then sdbSelect.Append(" And " & sFiltro)
            If sExpediente <> "" Then sdbSelect.Append(" And [Expediente Código]=" & Database.Item("DBCentralNavision").QueryLiteral.FromString(sExpediente))
            ' Here siIdDocumento is applied on its own, independent of sExpediente, and is
            ' formatted as a string literal before being compared with [Id Documento].
            If siIdDocumento <> "" Then sdbSelect.Append(" And [Id Documento]=" & Database.Item("DBCentralNavision").QueryLiteral.FromString(siIdDocumento))
            sdbSelect.Append(" group by [Fecha Concepto],convert(int,[ID Colegiado]),[Nº Cliente],[Expediente Código]+','+convert(varchar,[Id documento]) ")
            dbCmd = Database.Item("DBCentralNavision").NewCommand(sdbSelect.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sdbSelect = Nothing
        End Try
        Return dbCmd
    End Function
    ''' <summary>
    ''' Returns bank accounts of the given colegiados by joining [Customer Bank Account] to
    ''' [Customer] on the customer number. This overload wraps the argument in single quotes, so
    ''' several numbers must be separated by ',' inside the string. Passing 101','102 yields IN
    ''' ('101','102'), while 101,102 is matched as a single value.
    ''' </summary>
    Public Function dbCmdSelectCuentasColegiadosNavision(ByVal sNumColegiados As String) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sdbSelect As StringBuilder
        Try
            sdbSelect = New StringBuilder(149)
            sdbSelect.Append(" SELECT     NumColegiado as Id_Colegiado, [CCC No_] as Cuenta,  Code As Tipo ")
            sdbSelect.Append(" FROM  dynamicsnav..[TORTAFEN$Customer Bank Account] INNER JOIN ")
            sdbSelect.Append(" dynamicsnav..[TORTAFEN$Customer] ON dynamicsnav..[TORTAFEN$Customer Bank Account].[Customer No_] = dynamicsnav..[TORTAFEN$Customer].No_ ")
            sdbSelect.Append(" WHERE     NumColegiado in ('" & sNumColegiados & "')")
            dbCmd = Database.Item("DBCentralNavision").NewCommand(sdbSelect.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sdbSelect = Nothing
        End Try
        Return dbCmd
    End Function
    ''' <summary>
    ''' Reads the [Solicita domiciliacion] flag for each colegiado. Here the list is inserted
    ''' without quotes, so the caller passes plain comma-separated numbers such as 101,102.
    ''' </summary>
    Public Function dbCmdSelectColegiadosSocilitanDomiciliacion(ByVal sNumColegiados As String) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sdbSelect As StringBuilder
        Try
            sdbSelect = New StringBuilder(149)
            sdbSelect.Append(" SELECT     NumColegiado as Id_Colegiado, [Solicita domiciliacion] as Solicita_Domiciliacion ")
            sdbSelect.Append(" FROM  dynamicsnav..[TORTAFEN$Customer]")
            sdbSelect.Append(" WHERE     NumColegiado in (" & sNumColegiados & ")")
            dbCmd = Database.Item("DBCentralNavision").NewCommand(sdbSelect.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sdbSelect = Nothing
        End Try
        Return dbCmd
    End Function
    ''' <summary>
    ''' Looks up customers by [VAT Registration No_] equal to sNif instead of by colegiado number.
    ''' It returns the colegiado, the [Solicita domiciliacion] flag and [Banco domiciliacion], with
    ''' one row for each customer that shares that value.
    ''' </summary>
    Public Function dbCmdSelectEntidadDatosDomiciliacion(ByVal sNif As String) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sdbSelect As StringBuilder
        Try
            sdbSelect = New StringBuilder(149)
            sdbSelect.Append(" SELECT     NumColegiado as Id_Colegiado, [Solicita domiciliacion] as Solicita_Domiciliacion, [Banco domiciliacion] ")
            sdbSelect.Append(" FROM  dynamicsnav..[TORTAFEN$Customer]")
            sdbSelect.Append(" WHERE     [VAT Registration No_]=" & Database.Item("DBCentralNavision").QueryLiteral.FromString(sNif))
            dbCmd = Database.Item("DBCentralNavision").NewCommand(sdbSelect.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sdbSelect = Nothing
        End Try
        Return dbCmd
    End Function
    ''' <summary>
    ''' Uses the same join as the one-argument overload, narrowed to accounts whose Code equals
    ''' sTipoCuenta. Unlike that overload, sNumColegiados is inserted without added quotes, as in
    ''' 101,102.
    ''' </summary>
    Public Function dbCmdSelectCuentasColegiadosNavision(ByVal sNumColegiados As String, ByVal sTipoCuenta As String) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sdbSelect As StringBuilder
        Try
            sdbSelect = New StringBuilder(149)
            sdbSelect.Append(" SELECT     NumColegiado as Id_Colegiado, [CCC No_] as Cuenta,  Code As Tipo ")
            sdbSelect.Append(" FROM  dynamicsnav..[TORTAFEN$Customer Bank Account] INNER JOIN ")
            sdbSelect.Append(" dynamicsnav..[TORTAFEN$Customer] ON dynamicsnav..[TORTAFEN$Customer Bank Account].[Customer No_] = dynamicsnav..[TORTAFEN$Customer].No_ ")
            sdbSelect.Append(" WHERE     NumColegiado in (" & sNumColegiados & ") AND Code = " & Database.Item("DBCentralNavision").QueryLiteral.FromString(sTipoCuenta))
            dbCmd = Database.Item("DBCentralNavision").NewCommand(sdbSelect.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sdbSelect = Nothing
        End Try
        Return dbCmd
    End Function
    ''' <summary>
    ''' Writes iAcepta into [Retirada aceptada] on every File Concept row of one file and document,
    ''' so all concepts of that document change together once the caller executes the command.
    ''' </summary>
    Public Function dbCmdUpdateRetiradaAceptadaEfectosdeDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iAcepta As Byte) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sdbUpdate As StringBuilder
        Try
            sdbUpdate = New StringBuilder(149)
            sdbUpdate.Append(" UPDATE dynamicsnav..[TORTAFEN$TORTAFEN File Concept]")
            ' ToString writes the byte as a plain number from 0 to 255.
            sdbUpdate.Append(" SET  [Retirada aceptada]=" & iAcepta.ToString & " ")
            sdbUpdate.Append(" WHERE  [Id Expediente] =" & iIdExpediente.ToString & " And [Id Documento]=  " & iIdDocumento.ToString & "")
            dbCmd = Database.Item("DBCentralNavision").NewCommand(sdbUpdate.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sdbUpdate = Nothing
        End Try
        Return dbCmd
    End Function
    ''' <summary>
    ''' Has the same shape as dbCmdUpdateRetiradaAceptadaEfectosdeDocumento, but for the [Retirado]
    ''' column: every concept of the file and document receives iRetirado.
    ''' </summary>
    Public Function dbCmdUpdateRetiradoEfectosdeDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iRetirado As Byte) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sdbUpdate As StringBuilder
        Try
            sdbUpdate = New StringBuilder(149)
            sdbUpdate.Append(" UPDATE dynamicsnav..[TORTAFEN$TORTAFEN File Concept]")
            sdbUpdate.Append(" SET  [Retirado]=" & iRetirado.ToString & " ")
            sdbUpdate.Append(" WHERE  [Id Expediente] =" & iIdExpediente.ToString & " And [Id Documento]=  " & iIdDocumento.ToString & "")
            dbCmd = Database.Item("DBCentralNavision").NewCommand(sdbUpdate.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sdbUpdate = Nothing
        End Try
        Return dbCmd
    End Function
#End Region
#Region " Consultas relativas a campos concretos de las clases"
    ''' <summary>
    ''' Declared without an As clause, so its return type is Object. It forwards -1 to the typed
    ''' overload, which drops the colegiado condition and lists every customer with [Visado
    ''' bloqueado] = 1.
    ''' </summary>
    Public Function dbCmdSelectColegiadosVisadoBloqueadoTesoreria()
        Try

            Return dbCmdSelectColegiadosVisadoBloqueadoTesoreria(-1)

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Returns NumColegiado for customers whose [Visado bloqueado] is 1. Any value other than -1
    ''' adds a condition restricting the result to that colegiado number.
    ''' </summary>
    Public Function dbCmdSelectColegiadosVisadoBloqueadoTesoreria(ByVal iIdColegiado As Integer) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sdbSelect As StringBuilder
        Try
            sdbSelect = New StringBuilder(149)
            sdbSelect.Append(" SELECT     NumColegiado ")
            sdbSelect.Append(" FROM  dynamicsnav..[TORTAFEN$Customer] ")
            sdbSelect.Append(" WHERE     [Visado bloqueado]= 1 ")
            If iIdColegiado <> -1 Then sdbSelect.Append(" AND    NumColegiado= " & iIdColegiado.ToString & "")
            dbCmd = Database.Item("DBCentralNavision").NewCommand(sdbSelect.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sdbSelect = Nothing
        End Try
        Return dbCmd
    End Function
#End Region
End Module
