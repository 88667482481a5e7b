' Builds SQL commands against the "DBCentral" database for the documents of an expediente, their
' technical data and surfaces, the order and incident book entries, and browsing between
' neighbouring documents or expedientes. Each function writes its statement text into a
' StringBuilder, turns values into literals through the DBCentral QueryLiteral helpers and passes
' the text to NewCommand. None of them executes the command, so the caller runs it and disposes
' it. Every function ends in the same error path: it logs the exception and throws
' LogSavedException. The navigation functions use iNextPrevious = 1 for next and -1 for previous.
Imports System.Data.SqlClient
Imports SolteVan.ComponentesDeServidor
Imports Generic
Imports Generic.Databases
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.GestionEconomica


Partial Public Module Consultas


    ''' <summary>
    ''' Returns the technical-data row of one document: PEM, the two dwelling counts and the
    ''' surface. The statement is fixed text apart from the two key literals that FromNumber
    ''' produces.
    ''' </summary>
    Public Function dbCmdSelectDocumentoDatosTecnicos(ByVal IdExpediente As Integer, ByVal IdDocumento As String) As IDbCommand
        Dim sdb As System.Text.StringBuilder
        Dim dbCmd As IDbCommand
        Try
            ' Capacities such as 183 are only starting buffer sizes. A longer statement simply
            ' makes the StringBuilder grow, so changing the SQL text never needs these numbers
            ' adjusted.
            sdb = New System.Text.StringBuilder(183)


            sdb.Append("Select id_Expediente, id_Documento, PEM, Numero_Viviendas, Numero_Viviendas_Afectadas, Superficie ")

            sdb.Append("FROM Documentos_DatosTecnicos ")
            sdb.Append(" WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(IdExpediente))
            sdb.Append(" And id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(IdDocumento))

            dbCmd = Database.Item("DBCentral").NewCommand(sdb.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sdb = Nothing
        End Try
        Return dbCmd
    End Function

    ''' <summary>
    ''' Same columns as dbCmdSelectDocumentoDatosTecnicos, but for every document of the expediente
    ''' with a lower id_documento, in ascending order. For document 5 it returns whichever of
    ''' documents 1 to 4 have technical data, and the last row read is the closest earlier one.
    ''' </summary>
    Public Function dbCmdSelectDocumentoDatosTecnicosAnteriores(ByVal IdExpediente As Integer, ByVal IdDocumento As String) As IDbCommand
        Dim sdb As System.Text.StringBuilder
        Dim dbCmd As IDbCommand
        Try
            sdb = New System.Text.StringBuilder(183)


            sdb.Append("Select id_Expediente, id_Documento, PEM, Numero_Viviendas, Numero_Viviendas_Afectadas, Superficie ")

            sdb.Append("FROM Documentos_DatosTecnicos ")
            sdb.Append(" WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(IdExpediente))
            sdb.Append(" And id_documento < " & Database.Item("DBCentral").QueryLiteral.FromNumber(IdDocumento))
            sdb.Append("  order by id_Documento ")
            dbCmd = Database.Item("DBCentral").NewCommand(sdb.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sdb = Nothing
        End Try
        Return dbCmd
    End Function

    ''' <summary>
    ''' Lists the earlier documents of the expediente in ascending order and leaves out those whose
    ''' titulo_complementario contains "Anulado]" anywhere, since the % wildcards match on both
    ''' sides. It reads Documentos rather than Documentos_DatosTecnicos, so documents without
    ''' technical data are included.
    ''' </summary>
    Public Function dbCmdSelectDocumentosAnteriores(ByVal IdExpediente As Integer, ByVal IdDocumento As String) As IDbCommand
        Dim sdb As System.Text.StringBuilder
        Dim dbCmd As IDbCommand
        Try
            sdb = New System.Text.StringBuilder(183)


            sdb.Append("Select id_Expediente, id_Documento ")

            sdb.Append("FROM Documentos ")
            sdb.Append(" WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(IdExpediente))
            sdb.Append(" And id_documento < " & Database.Item("DBCentral").QueryLiteral.FromNumber(IdDocumento))
            sdb.Append(" And titulo_complementario Not Like '%Anulado]%' ")
            sdb.Append("  order by id_Documento ")

            dbCmd = Database.Item("DBCentral").NewCommand(sdb.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sdb = Nothing
        End Try
        Return dbCmd
    End Function
    ''' <summary>
    ''' Counterpart for later documents: those with an id_documento greater than the given one, in
    ''' ascending order, with their title and the workflow and notification object ids. Here no
    ''' annulment filter is applied, so annulled documents are returned as well.
    ''' </summary>
    Public Function dbCmdSelectDocumentosPosteriores(ByVal IdExpediente As Integer, ByVal IdDocumento As String) As IDbCommand
        Dim sdb As System.Text.StringBuilder
        Dim dbCmd As IDbCommand
        Try
            sdb = New System.Text.StringBuilder(183)


            sdb.Append("Select id_Expediente, id_Documento, titulo, id_objeto_unico_avisable, id_tipo_rama,id_objeto_unico_workflow ")

            sdb.Append("FROM Documentos ")
            sdb.Append(" WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(IdExpediente))
            sdb.Append(" And id_documento > " & Database.Item("DBCentral").QueryLiteral.FromNumber(IdDocumento))
            sdb.Append("  order by id_Documento ")
            dbCmd = Database.Item("DBCentral").NewCommand(sdb.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sdb = Nothing
        End Try
        Return dbCmd
    End Function
    ''' <summary>
    ''' Returns the expediente code next to the document's title and its entry and visado dates. The
    ''' condition e.id_expediente = d.id_expediente works as an inner join, so a document whose
    ''' expediente row is missing gives no row at all.
    ''' </summary>
    Public Function dbCmdSelectDocumentoEnExpediente(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim sdb As System.Text.StringBuilder
        Dim dbCmd As IDbCommand
        Try
            sdb = New System.Text.StringBuilder(234)
            sdb.Append("Select e.Id_Expediente, Expediente_Codigo, d.Id_Documento, d.Titulo, d.Fecha_Entrada, d.Fecha_Visado  ")
            sdb.Append("FROM documentos As d , expedientes e ")
            sdb.Append("WHERE d.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sdb.Append(" And d.id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            sdb.Append(" And e.id_expediente  = d.id_expediente ")
            dbCmd = Database.Item("DBCentral").NewCommand(sdb.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sdb = Nothing
        End Try
        Return dbCmd
    End Function


    ''' <summary>
    ''' Returns all columns of the expediente's documents whose anulado is null, ordered by id. An
    ''' IdDocumento of "-1" skips the id_documento condition, so every non-annulled document is
    ''' returned. Any other value narrows the result to that one document. The single-argument
    ''' overload relies on this.
    ''' </summary>
    Public Function dbCmdSelectDocumentos(ByVal IdExpediente As Integer, ByVal IdDocumento As String) As IDbCommand
        Dim sdb As System.Text.StringBuilder
        Dim dbCmd As IDbCommand
        Try
            sdb = New System.Text.StringBuilder(183)
            sdb.Append("Select * ")
            sdb.Append("FROM Documentos ")
            sdb.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(IdExpediente))
            If IdDocumento <> -1 Then
                sdb.Append("And id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(IdDocumento))
            End If
            sdb.Append(" and anulado is null ")
            sdb.Append(" order by id_documento ")
            dbCmd = Database.Item("DBCentral").NewCommand(sdb.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sdb = Nothing
        End Try
        Return dbCmd
    End Function


    ''' <summary>
    ''' Looks documents up by their workflow object id alone, with no expediente or annulment
    ''' condition and no ORDER BY. Every matching row is returned in whatever order the database
    ''' gives.
    ''' </summary>
    Public Function dbCmdSelectDocumentoDeObjetoWorkflow(ByVal iIdObjetoWorkflow As Integer) As IDbCommand
        Dim sdb As System.Text.StringBuilder
        Dim dbCmd As IDbCommand
        Try
            sdb = New System.Text.StringBuilder(183)
            sdb.Append("Select * ")
            sdb.Append("FROM Documentos ")
            sdb.Append("WHERE id_objeto_unico_workflow = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdObjetoWorkflow))
            dbCmd = Database.Item("DBCentral").NewCommand(sdb.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sdb = Nothing
        End Try
        Return dbCmd
    End Function
    ''' <summary>
    ''' Passes CStr(-1), the string "-1", so the other overload takes its all-documents branch. An
    ''' error from that call arrives here already as a LogSavedException. It is logged a second time
    ''' and replaced by a new LogSavedException.
    ''' </summary>
    Public Function dbCmdSelectDocumentos(ByVal IdExpediente As Integer) As IDbCommand
        Try
            Return dbCmdSelectDocumentos(IdExpediente, CStr(-1))
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Builds the query behind next/previous document browsing. With 1 it selects later documents
    ''' in ascending order, and with -1 earlier ones in descending order, so in both cases the first
    ''' row is the immediate neighbour. From document 7, with documents 3, 5 and 9 present, next
    ''' gives 9 first and previous gives 5 first. Any other value selects the document itself, with
    ''' no ordering.
    ''' </summary>
    Public Function dbCmdSelectNextPreviousDocumentos(ByVal IdExpediente As Integer, ByVal IdDocumento As String, ByVal iNextPrevious As Integer) As IDbCommand
        Dim sdb As System.Text.StringBuilder
        Dim dbCmd As IDbCommand
        Try
            sdb = New System.Text.StringBuilder(183)
            sdb.Append("Select * ")
            sdb.Append("FROM Documentos ")
            sdb.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(IdExpediente))

            ' Which documents count depends on Constantes.TORNERA. When it is set, only rows with
            ' anulado null are kept. Otherwise FILTRO_EXCLUIR_BORRADORES_WEBCE is appended as raw
            ' SQL after " And ", so that constant must hold a complete boolean condition.
            If Constantes.TORNERA Then
                sdb.Append("And anulado is null ")
            Else
                sdb.Append(" And " & Constantes.FILTRO_EXCLUIR_BORRADORES_WEBCE & "")
            End If

            If iNextPrevious = 1 Then
                sdb.Append("And id_documento > " & Database.Item("DBCentral").QueryLiteral.FromNumber(IdDocumento))
                sdb.Append(" order by id_documento")
            ElseIf iNextPrevious = -1 Then
                sdb.Append("And id_documento < " & Database.Item("DBCentral").QueryLiteral.FromNumber(IdDocumento))
                sdb.Append(" order by id_documento desc")
            Else
                sdb.Append("And id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(IdDocumento))
            End If
            dbCmd = Database.Item("DBCentral").NewCommand(sdb.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sdb = Nothing
        End Try
        Return dbCmd
    End Function

    ''' <summary>
    ''' Steps through expedientes by their archive code. The first four characters of
    ''' expediente_codigo_archivo must equal sDelAno, and characters 5 to 13 are read as an integer
    ''' counter. With 1 the smallest counter above iContadorDelAno comes first, with -1 the largest
    ''' counter below it, and TOP 1 keeps only that row.
    ''' </summary>
    Public Function dbCmdSelectNextPreviousExpedientesEnArchivo(ByVal iContadorDelAno As Integer, ByVal sDelAno As String, ByVal iNextPrevious As Integer) As IDbCommand
        Dim sdb As System.Text.StringBuilder
        Dim dbCmd As IDbCommand
        Try
            sdb = New System.Text.StringBuilder(183)
            ' Worked example: for the code "ABCD000000042", substring(code,5,9) gives "000000042".
            ' CONVERT(int, ...) turns that into 42, so comparisons and ordering are numeric rather
            ' than textual. A code whose characters 5 to 13 are not digits can make that
            ' conversion fail when the query runs.
            Dim sContadorArchivo As String = "substring(expediente_codigo_archivo," & (5).ToString() & "," & (9).ToString() & ")"
            If iNextPrevious = 1 Then
                sdb.Append("Select top 1 id_expediente," & sContadorArchivo & "")
            Else
                sdb.Append("Select top 1 id_expediente," & sContadorArchivo & "")
            End If
            sdb.Append("FROM Expedientes ")
            sdb.Append("WHERE substring(expediente_codigo_archivo,1," & (4).ToString() & " )= " & Database.Item("DBCentral").QueryLiteral.FromString(sDelAno))

            ' When iNextPrevious is neither 1 nor -1, no counter condition is added and the
            ' ordering stays ascending. The query then returns the lowest counter under that
            ' prefix.
            If iNextPrevious = 1 Then
                sdb.Append("And convert(int," & sContadorArchivo & ")" & " > " & Database.Item("DBCentral").QueryLiteral.FromNumber(iContadorDelAno))
            ElseIf iNextPrevious = -1 Then
                sdb.Append("And convert(int," & sContadorArchivo & ")" & " < " & Database.Item("DBCentral").QueryLiteral.FromNumber(iContadorDelAno))
            End If
            sdb.Append(" order by convert(int," & sContadorArchivo & ")")
            If iNextPrevious = -1 Then
                sdb.Append(" desc ")
            End If

            dbCmd = Database.Item("DBCentral").NewCommand(sdb.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sdb = Nothing
        End Try
        Return dbCmd
    End Function
    ''' <summary>
    ''' Same stepping over the main expediente code. The first two characters must equal sDel, and
    ''' characters 3 to 9 form the counter. For example, "XY0000123" has prefix "XY" and counter
    ''' 123. With 1 the query returns the next higher counter, with -1 the next lower one, and with
    ''' any other value the lowest counter of the prefix.
    ''' </summary>
    Public Function dbCmdSelectNextPreviousExpedientes(ByVal iContadorDelAno As Integer, ByVal sDel As String, ByVal iNextPrevious As Integer) As IDbCommand
        Dim sdb As System.Text.StringBuilder
        Dim dbCmd As IDbCommand
        Try
            sdb = New System.Text.StringBuilder(183)
            Dim sContador As String = "substring(expediente_codigo," & (3).ToString() & "," & (7).ToString() & ")"
            If iNextPrevious = 1 Then
                sdb.Append("Select top 1 id_expediente," & sContador & "")
            Else
                sdb.Append("Select top 1 id_expediente," & sContador & "")
            End If
            sdb.Append("FROM Expedientes ")
            sdb.Append("WHERE substring(expediente_codigo,1," & (2).ToString() & " )= " & Database.Item("DBCentral").QueryLiteral.FromString(sDel))

            If iNextPrevious = 1 Then
                sdb.Append("And convert(int," & sContador & ")" & " > " & Database.Item("DBCentral").QueryLiteral.FromNumber(iContadorDelAno))
            ElseIf iNextPrevious = -1 Then
                sdb.Append("And convert(int," & sContador & ")" & " < " & Database.Item("DBCentral").QueryLiteral.FromNumber(iContadorDelAno))
            End If
            sdb.Append(" order by  convert(int, " & sContador & ")")
            If iNextPrevious = -1 Then
                sdb.Append(" desc ")
            End If

            dbCmd = Database.Item("DBCentral").NewCommand(sdb.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sdb = Nothing
        End Try
        Return dbCmd
    End Function
    ''' <summary>
    ''' Navigates by the raw id_expediente, with no code or prefix filter. Next is the MIN of the
    ''' ids above iIdExpediente, and previous is the MAX of those below it. An aggregate always
    ''' yields one row, holding NULL when there is no neighbour, for example when asking for the
    ''' next of the highest id. Callers therefore test for DBNull, not for an empty result. With any
    ''' other iNextPrevious no WHERE is added, and the MAX over all expedientes is returned.
    ''' </summary>
    Public Function dbCmdSelectNextPreviousExpedientesTorneRa(ByVal iIdExpediente As Integer, ByVal iNextPrevious As Integer) As IDbCommand
        Dim sdb As System.Text.StringBuilder
        Dim dbCmd As IDbCommand
        Try
            sdb = New System.Text.StringBuilder(183)
            If iNextPrevious = 1 Then
                sdb.Append("Select min(id_expediente) ")
            Else
                sdb.Append("Select max(id_expediente) ")
            End If
            sdb.Append("FROM Expedientes ")
            If iNextPrevious = 1 Then
                sdb.Append("  WHERE Id_expediente> " & iIdExpediente.ToString())
            ElseIf iNextPrevious = -1 Then
                sdb.Append("  WHERE Id_expediente< " & iIdExpediente.ToString())
            End If
            dbCmd = Database.Item("DBCentral").NewCommand(sdb.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sdb = Nothing
        End Try
        Return dbCmd
    End Function


    ''' <summary>
    ''' Removes the technical-data row of one document and leaves the document itself untouched. The
    ''' command affects zero rows when no such row exists.
    ''' </summary>
    Public Function dbCmdDeleteDocumentoDatosTecnicos(ByVal IdExpediente As Integer, ByVal IdDocumento As Integer) As IDbCommand
        Dim sdb As System.Text.StringBuilder
        Dim dbCmd As IDbCommand
        Try
            sdb = New System.Text.StringBuilder(122)
            sdb.Append("DELETE From Documentos_DatosTecnicos ")
            sdb.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(IdExpediente))
            sdb.Append("And id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(IdDocumento))
            dbCmd = Database.Item("DBCentral").NewCommand(sdb.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sdb = Nothing
        End Try
        Return dbCmd
    End Function
    ''' <summary>
    ''' Deletes one order-book entry, identified by the expediente and id_Orden together.
    ''' </summary>
    Public Function dbCmdDeleteLibroOrdenes(ByVal IdExpediente As Integer, ByVal iOrden As Integer) As IDbCommand
        Dim sdb As System.Text.StringBuilder
        Dim dbCmd As IDbCommand
        Try
            sdb = New System.Text.StringBuilder(122)
            sdb.Append("DELETE from Libro_Ordenes ")
            sdb.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(IdExpediente))
            sdb.Append("And id_Orden = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iOrden))
            dbCmd = Database.Item("DBCentral").NewCommand(sdb.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sdb = Nothing
        End Try
        Return dbCmd
    End Function


    ''' <summary>
    ''' Deletes one incident-book entry, identified by the expediente and id_incidencia together.
    ''' </summary>
    Public Function dbCmdDeleteLibroIncidencias(ByVal IdExpediente As Integer, ByVal iIncidencia As Integer) As IDbCommand
        Dim sdb As System.Text.StringBuilder
        Dim dbCmd As IDbCommand
        Try
            sdb = New System.Text.StringBuilder(122)
            sdb.Append("DELETE from Libro_Incidencias ")
            sdb.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(IdExpediente))
            sdb.Append("And id_incidencia = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIncidencia))
            dbCmd = Database.Item("DBCentral").NewCommand(sdb.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sdb = Nothing
        End Try
        Return dbCmd
    End Function

    ''' <summary>
    ''' Overwrites all four technical values of an existing row. It stamps ultima_modificacion_fecha
    ''' with Now(), which is the clock of the machine running this code and not the database
    ''' server's, and records sUsuario as the user. No row is created when the document has none;
    ''' dbCmdInsertDocumentoDatosTecnicos covers that case.
    ''' </summary>
    Public Function dbCmdUpdateDocumentoDatosTecnicos(ByVal idExpediente As Integer, ByVal idDocumento As Integer, _
                                                      ByVal dPem As [Number], ByVal iNumeroViviendas As [Number], _
                                                      ByVal iNumeroViviendasAfectadas As [Number], ByVal dSuperficie As [Number], _
                                                      ByVal sUsuario As String) As IDbCommand
        Dim sdb As System.Text.StringBuilder
        Dim dbCmd As IDbCommand
        Try
            sdb = New System.Text.StringBuilder(253)
            sdb.Append("UPDATE Documentos_DatosTecnicos")
            sdb.Append(" Set Pem= " & Database.Item("DBCentral").QueryLiteral.FromNumber(dPem) & ",")
            sdb.Append(" numero_viviendas= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iNumeroViviendas) & ",")
            sdb.Append(" numero_viviendas_afectadas= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iNumeroViviendasAfectadas) & ",")
            sdb.Append(" Superficie= " & Database.Item("DBCentral").QueryLiteral.FromNumber(dSuperficie) & ",")

            sdb.Append(" ultima_modificacion_fecha=" & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now()) & ",")
            sdb.Append(" ultima_modificacion_usuario=" & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))

            sdb.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(idExpediente))
            sdb.Append("And id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(idDocumento))
            dbCmd = Database.Item("DBCentral").NewCommand(sdb.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sdb = Nothing
        End Try
        Return dbCmd
    End Function

    ''' <summary>
    ''' Creates the technical-data row with the same values and modification stamp as the update.
    ''' The VALUES literals follow the column list one for one, so a new column needs its literal
    ''' added at the matching position.
    ''' </summary>
    Public Function dbCmdInsertDocumentoDatosTecnicos(ByVal idExpediente As Integer, ByVal idDocumento As Integer, _
                                                      ByVal dPem As [Number], ByVal iNumeroViviendas As [Number], _
                                                      ByVal iNumeroViviendasAfectadas As [Number], ByVal dSuperficie As [Number], _
                                                      ByVal sUsuario As String) As IDbCommand
        Dim sdb As System.Text.StringBuilder
        Dim dbCmd As IDbCommand
        Try
            sdb = New System.Text.StringBuilder(423)
            sdb.Append("INSERT INTO Documentos_DatosTecnicos ( id_expediente, id_documento, pem, numero_viviendas, numero_viviendas_afectadas,superficie")

            sdb.Append(", ultima_modificacion_fecha , ultima_modificacion_usuario ")

            sdb.Append(") VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(idExpediente) & " ")
            sdb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(idDocumento) & " ")
            sdb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(dPem) & " ")
            sdb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iNumeroViviendas) & " ")
            sdb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iNumeroViviendasAfectadas) & " ")
            sdb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(dSuperficie) & " ")
            sdb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now()) & " ")
            sdb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & " ")
            sdb.Append(") ")

            dbCmd = Database.Item("DBCentral").NewCommand(sdb.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sdb = Nothing
        End Try
        Return dbCmd
    End Function

    ''' <summary>
    ''' Inserts one surface row for a document: twelve fixed columns, plus the audit columns when
    ''' present. The caller supplies iIdSuperficie, since no id is generated here.
    ''' </summary>
    Public Function dbCmdInsertSuperficieDocumento(ByVal iIdSuperficie As Integer, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iPlanta As String, _
                                                    ByVal iIdTipoPlanta As Integer, ByVal iIdTipoSuperficie As Integer, ByVal iIdCoeficienteUsoCt As Integer, _
                                                    ByVal dCt As [Number], ByVal iIdCoeficienteUsoCu As Integer, ByVal dCu As [Number], _
                                                    ByVal dNumeroPlantas As Integer, ByVal dSuperficie As [Number], ByVal oAuditValues() As Object) As IDbCommand
        Dim sdb As System.Text.StringBuilder
        Dim dbCmd As IDbCommand
        Try

            ' Both audit fragments stay empty unless Audit reports the columns as present, so the
            ' same method works on tables with or without them. oAuditValues is only read in that
            ' case. The column fragment goes after superficie in the column list, and the value
            ' fragment goes after dSuperficie in the values, keeping the positions aligned.
            Dim insercionAuditoria As String = ""
            Dim valoresAuditoria As String = ""

            If Generic.Databases.Audit.IsAuditColumnsPresent() Then
                insercionAuditoria = Generic.Databases.Audit.GetSqlInsertIntoStringForAuditColumns()
                valoresAuditoria = Generic.Databases.Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            sdb = New System.Text.StringBuilder(935)
            sdb.Append("INSERT INTO documentos_superficies_baremar ( id_superficie , id_expediente ")
            sdb.Append(", id_documento , planta , id_tipo_planta , id_tipo_superficie, id_coeficiente_uso_ct , ")

            sdb.Append("ct , id_coeficiente_uso_cu , cu , numero_plantas , superficie  " & insercionAuditoria & ") ")
            sdb.Append("VALUES ( ")

            ' The twelve values are written in column order: superficie id, expediente, documento,
            ' planta, tipo de planta, tipo de superficie, the ct coefficient id and ct, the cu
            ' coefficient id and cu, then numero_plantas and superficie.
            sdb.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdSuperficie))
            sdb.Append(" , ")
            sdb.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))

            sdb.Append(" , ")
            sdb.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            sdb.Append(" , ")
            ' iPlanta arrives as a string and is converted with CDbl, so a numeric string such as
            ' "3" is written as 3. A non-numeric value throws InvalidCastException, which the
            ' catch below logs and replaces with LogSavedException.
            sdb.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(iPlanta)))
            sdb.Append(" ")


            sdb.Append(", ")
            sdb.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoPlanta))
            sdb.Append(" , ")
            sdb.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoSuperficie))
            sdb.Append(" , ")
            sdb.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdCoeficienteUsoCt))
            sdb.Append(" , ")
            sdb.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(dCt))
            sdb.Append(" , ")
            sdb.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdCoeficienteUsoCu))

            sdb.Append(" ")
            sdb.Append(", ")
            sdb.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(dCu))

            sdb.Append(" , ")
            sdb.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(dNumeroPlantas))
            sdb.Append(" , ")
            sdb.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(dSuperficie))

            sdb.Append(" " & valoresAuditoria)

            sdb.Append(") ")
            dbCmd = Database.Item("DBCentral").NewCommand(sdb.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sdb = Nothing
        End Try
        Return dbCmd
    End Function


End Module
