' Builds, without running them, the SQL commands on the DBCentral database that create, change,
' read and delete collections and payments (cobros_pagos), their links to economic summaries,
' advances (anticipos) and the invoices tied to those summaries. Every function assembles the SQL
' text in a StringBuilder, turns it into a command with NewCommand and returns it, so the caller
' executes it, picks any transaction and disposes it. Several commands find their rows through the
' resumenes_cobros_pagos link rows or through resumenes_conceptos_economicos.id_factura. When
' undoing a collection, the caller must therefore run those commands before the ones that delete
' the link rows or clear id_factura.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text
Imports Generic
Imports Generic.Security
Imports Generic.Data
Imports Generic.Data.QueryEncoders
Imports Generic.Exceptions
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.ServiceComponents
Imports Generic.Databases
Imports Generic.Databases.Extensions

Imports SolteVan.WebService.Servicios
Imports SolteVan.ComponentesDeServicio.Servicios
Imports SolteVan.ComponentesDeServicio.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Servicios
Imports SolteVan.ComponentesDeServidor.GestionClientes
Imports SolteVan.Tipos.GestionEconomica
Imports SolteVan.Tipos.GestionClientes

Partial Public Module Consultas


#Region " ESPECIFICAS "

    ''' <summary>
    ''' Deletes facturas_externas rows whose id_factura appears on a summary-concept row of any
    ''' summary linked to the collection in resumenes_cobros_pagos. For example, collection 12
    ''' linked to summary 5, whose concept rows carry invoices 40 and 41, removes external invoices
    ''' 40 and 41. The match needs both the link row and the id_factura values. Run it before
    ''' dbCmdDeleteResumenesCobroPago and dbCmdUpdateResumenesConceptosEconomicosCobroEliminado;
    ''' once those have run, the subquery yields nothing and no row is deleted.
    ''' </summary>
    Public Function dbCmdDeleteFacturasExternasCobro(ByVal iIdCobro As Integer) As IDbCommand
        Dim dbCmd As IDbCommand = Nothing
        Dim sSql As StringBuilder
        Try
            sSql = New StringBuilder(311)
            ' DELETE table FROM table is the Transact-SQL form; the FROM only names the target
            ' here, and the IN subquery does all the filtering.
            sSql.Append("DELETE facturas_externas ")
            sSql.Append("FROM facturas_externas ")
            sSql.Append("WHERE id_factura IN ( ")
            sSql.Append("SELECT DISTINCT id_factura ")
            sSql.Append(" FROM resumenes_conceptos_economicos r,resumenes_cobros_pagos c ")
            sSql.Append(" WHERE  r.id_resumen=c.id_resumen ")
            sSql.Append(" AND id_cobro_pago = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdCobro) & ")")
            dbCmd = Database.Item("DBCentral").NewCommand(sSql.ToString())
            Return dbCmd
        Catch ex As System.Exception
            ' On any failure, a command that was already assigned is disposed, the exception is
            ' written to the server log and LogSavedException is thrown in its place. Callers
            ' therefore receive only the signal that the error was recorded. Every function in
            ' this module handles errors the same way.
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Uses the same subquery as dbCmdDeleteFacturasExternasCobro but deletes from facturas. The
    ''' two commands are independent, so the caller decides whether both run for a collection, and
    ''' the same ordering rule applies.
    ''' </summary>
    Public Function dbCmdDeleteFacturasCobro(ByVal iIdCobro As Integer) As IDbCommand
        Dim dbCmd As IDbCommand = Nothing
        Dim sSql As StringBuilder
        Try
            sSql = New StringBuilder(311)
            sSql.Append("DELETE facturas ")
            sSql.Append("FROM facturas ")
            sSql.Append("WHERE id_factura IN ( ")
            sSql.Append("SELECT DISTINCT id_factura ")
            sSql.Append(" FROM resumenes_conceptos_economicos r,resumenes_cobros_pagos c ")
            sSql.Append(" WHERE  r.id_resumen=c.id_resumen ")
            sSql.Append(" AND id_cobro_pago = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdCobro) & ")")

            dbCmd = Database.Item("DBCentral").NewCommand(sSql.ToString())
            Return dbCmd
        Catch ex As System.Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSql = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Clears id_factura on every summary-concept row, in any summary, whose invoice is also used
    ''' by summary iIdResumen. For example, if summary 7 holds invoice 40 and summary 8 also points
    ''' to 40, both lose the reference. After this has run, dbCmdDeleteFacturasResumen for summary 7
    ''' finds no invoice, because its subquery reads these same id_factura values.
    ''' </summary>
    Public Function dbCmdUpdateResumenesConceptosEconomicosFactura(ByVal iIdResumen As Integer) As IDbCommand
        Dim dbCmd As IDbCommand = Nothing
        Dim sSql As StringBuilder
        Try
            sSql = New StringBuilder(319)
            sSql.Append("UPDATE resumenes_conceptos_economicos SET id_factura = NULL ")
            sSql.Append("WHERE id_factura IN ( ")
            sSql.Append("SELECT DISTINCT id_factura ")
            sSql.Append("FROM resumenes_conceptos_economicos r ")
            ' The id is concatenated through Integer.ToString rather than the QueryLiteral
            ' encoder; an Integer renders as plain digits with an optional sign, e.g. 7 or -7.
            sSql.Append("WHERE r.id_resumen = " & iIdResumen.ToString() & " ) ")
            sSql.Append("")

            dbCmd = Database.Item("DBCentral").NewCommand(sSql.ToString())
            Return dbCmd
        Catch ex As System.Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSql = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Deletes the facturas rows referenced by the concept rows of summary iIdResumen; for example,
    ''' summary 7 with invoices 40 and 41 removes those two. Concept rows whose id_factura is NULL
    ''' add no match, so this depends on id_factura still being set when it runs.
    ''' </summary>
    Public Function dbCmdDeleteFacturasResumen(ByVal iIdResumen As Integer) As IDbCommand
        Dim dbCmd As IDbCommand = Nothing
        Dim sSql As StringBuilder
        Try
            sSql = New StringBuilder(300)
            sSql.Append("DELETE facturas ")
            sSql.Append("FROM facturas ")
            sSql.Append("WHERE id_factura IN ( ")
            sSql.Append("SELECT DISTINCT id_factura ")
            sSql.Append("FROM resumenes_conceptos_economicos r  ")
            sSql.Append("WHERE r.id_resumen = " & iIdResumen.ToString() & "")
            sSql.Append(") ")

            dbCmd = Database.Item("DBCentral").NewCommand(sSql.ToString())
            Return dbCmd
        Catch ex As System.Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sets estatus_resumen to 'P' on each summary linked to the collection through
    ''' resumenes_cobros_pagos, using the UPDATE ... FROM join form. A collection with no link rows
    ''' updates nothing, so this has to run while the link rows still exist.
    ''' </summary>
    Public Function dbCmdUpdateResumenesCobroEliminado(ByVal iIdCobro As Integer) As IDbCommand
        Dim dbCmd As IDbCommand = Nothing
        Dim sSql As StringBuilder
        Try
            sSql = New StringBuilder(275)
            sSql.Append("UPDATE resumenes_economicos SET estatus_resumen = 'P'  ")
            sSql.Append(" FROM resumenes_economicos r , resumenes_cobros_pagos c ")
            sSql.Append(" WHERE r.id_resumen = c.id_resumen AND id_cobro_pago = " & iIdCobro.ToString() & "")
            dbCmd = Database.Item("DBCentral").NewCommand(sSql.ToString())
            Return dbCmd
        Catch ex As System.Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSql = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Clears id_factura on every concept row of every summary linked to the collection. For
    ''' example, collection 12 linked to summaries 5 and 6 clears the invoice reference on all
    ''' concept rows of both. The invoice-deleting commands for the collection read these values, so
    ''' they must run before this one.
    ''' </summary>
    Public Function dbCmdUpdateResumenesConceptosEconomicosCobroEliminado(ByVal iIdCobro As Integer) As IDbCommand
        Dim dbCmd As IDbCommand = Nothing
        Dim sSql As StringBuilder
        Try
            sSql = New StringBuilder(275)
            sSql.Append("UPDATE resumenes_conceptos_economicos SET id_factura = NULL ")
            sSql.Append(" FROM resumenes_conceptos_economicos r , resumenes_cobros_pagos c ")
            sSql.Append(" WHERE r.id_resumen = c.id_resumen AND id_cobro_pago = " & iIdCobro.ToString() & "")
            dbCmd = Database.Item("DBCentral").NewCommand(sSql.ToString())
            Return dbCmd
        Catch ex As System.Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSql = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Sets estatus_concepto to 'P' through the chain of link row, summary, summary-concept row and
    ''' concept. Like the other status updates, it only reaches rows while resumenes_cobros_pagos
    ''' still links the collection.
    ''' </summary>
    Public Function dbCmdUpdateConceptosEconomicosCobroEliminado(ByVal iIdCobro As Integer) As IDbCommand
        Dim dbCmd As IDbCommand = Nothing
        Dim sSql As StringBuilder
        Try
            sSql = New StringBuilder(275)
            sSql.Append("UPDATE conceptos_economicos SET estatus_concepto = 'P' ")
            sSql.Append(" FROM resumenes_economicos r , resumenes_cobros_pagos c, resumenes_conceptos_Economicos rc,conceptos_Economicos ce ")
            sSql.Append(" WHERE r.id_resumen = c.id_resumen ")
            sSql.Append(" AND rc.id_resumen = r.id_resumen ")
            sSql.Append(" AND rc.id_concepto = ce.id_concepto ")
            sSql.Append(" AND id_cobro_pago = " & iIdCobro.ToString() & "")
            dbCmd = Database.Item("DBCentral").NewCommand(sSql.ToString())
            Return dbCmd
        Catch ex As System.Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSql = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns every column of the concepts whose id_concepto_relacionado equals the given id.
    ''' These are the concepts that point at that id, not the concept that has that id.
    ''' </summary>
    Public Function dbCmdSelectConceptoEconomicoRelacionado(ByVal iidConceptoRelacionado As Integer) As IDbCommand
        Dim dbCmd As IDbCommand = Nothing
        Dim sSql As StringBuilder
        Try
            sSql = New StringBuilder(271)
            sSql.Append("SELECT conceptos_economicos.* ")
            ' The tab character inside the FROM clause is only whitespace to SQL and does not
            ' change the query.
            sSql.Append(" FROM  conceptos_economicos " & vbTab & " ")
            sSql.Append(" WHERE ")
            sSql.Append(" conceptos_economicos.id_concepto_relacionado ")
            sSql.Append("  = " & iidConceptoRelacionado.ToString())

            dbCmd = Database.Item("DBCentral").NewCommand(sSql.ToString())
            Return dbCmd
        Catch ex As System.Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSql = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Inserts one line of a collection. The caller supplies both id_cobro_pago and
    ''' id_cobro_pago_linea, so no key is generated here, and the VALUES list follows the column
    ''' list position by position. The modification stamp uses Now at the moment the command is
    ''' built, so a command executed later still carries the build time.
    ''' </summary>
    Public Function dbCmdInsertCobrosPagos(ByVal iIdCobroPago As Integer, _
                                           ByVal iIdCobroPagoLinea As Integer, _
                                           ByVal iIdCanal As Integer, _
                                           ByVal sCuenta As String, _
                                           ByVal dtFecha As Date, _
                                           ByVal dImporte As Double, _
                                           ByVal sConcepto As String, _
                                           ByVal iNumTalon As Number, _
                                           ByVal iEstatusCSB As Number, _
                                           ByVal sUsuario As String) As IDbCommand
        Dim dbCmd As IDbCommand = Nothing
        Dim sSql As StringBuilder
        Try
            sSql = New StringBuilder(357)
            sSql.Append("INSERT INTO cobros_pagos ")
            sSql.Append("( id_cobro_pago,id_cobro_pago_linea, id_canal, cuenta,fecha, importe, concepto,Numero_Talon,Estatus_Csb,")
            sSql.Append(" ultima_modificacion_fecha ,ultima_modificacion_usuario )")
            sSql.Append(" VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdCobroPago))

            ' The line number goes through CStr and then FromString, so it reaches the database as
            ' a string literal of its digits rather than as a numeric literal.
            sSql.Append("," & Database.Item("DBCentral").QueryLiteral.FromString(CStr(iIdCobroPagoLinea)))
            sSql.Append("," & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdCanal))
            sSql.Append("," & Database.Item("DBCentral").QueryLiteral.FromString(sCuenta))
            sSql.Append("," & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFecha))
            sSql.Append("," & Database.Item("DBCentral").QueryLiteral.FromNumber(dImporte))
            sSql.Append("," & Database.Item("DBCentral").QueryLiteral.FromString(sConcepto))
            sSql.Append("," & Database.Item("DBCentral").QueryLiteral.FromNumber(iNumTalon))
            sSql.Append("," & Database.Item("DBCentral").QueryLiteral.FromNumber(iEstatusCSB))
            sSql.Append("," & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sSql.Append("," & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & ")")

            dbCmd = Database.Item("DBCentral").NewCommand(sSql.ToString())
            Return dbCmd
        Catch ex As System.Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Links a summary to a collection by inserting the resumenes_cobros_pagos row. Every
    ''' collection-based status, invoice and select command in this module joins through this row.
    ''' </summary>
    Public Function dbCmdInsertResumenCobrosPagos(ByVal iIdResumen As Integer, _
                                           ByVal iIdCobroPago As Integer, _
                                           ByVal sUsuario As String) As IDbCommand
        Dim dbCmd As IDbCommand = Nothing
        Dim sSql As StringBuilder
        Try
            sSql = New StringBuilder(332)
            sSql.Append("INSERT INTO resumenes_cobros_pagos ")
            sSql.Append("( id_resumen, id_cobro_pago, ")
            sSql.Append(" ultima_modificacion_fecha ,ultima_modificacion_usuario )")
            sSql.Append(" VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdResumen))

            sSql.Append("," & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdCobroPago))
            sSql.Append("," & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sSql.Append("," & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & ")")

            dbCmd = Database.Item("DBCentral").NewCommand(sSql.ToString())
            Return dbCmd
        Catch ex As System.Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Inserts an advance for a summary under a caller-chosen id_anticipo. fecha holds the advance
    ''' date passed in, while ultima_modificacion_fecha is stamped with Now when the command is
    ''' built.
    ''' </summary>
    Public Function dbCmdInsertAnticiposResumen(ByVal iIdAnticipo As Integer, _
                             ByVal iIdResumen As Integer, _
                             ByVal dImporte As Double, _
                             ByVal dtFecha As Date, _
                             ByVal sUsuario As String) As IDbCommand
        Dim dbCmd As IDbCommand = Nothing
        Dim sSql As StringBuilder
        Try
            sSql = New StringBuilder(357)
            sSql.Append("INSERT INTO anticipos ")
            sSql.Append("( id_anticipo, id_Resumen,importe, " & " fecha,")
            sSql.Append(" ultima_modificacion_fecha ,ultima_modificacion_usuario )")
            sSql.Append(" VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdAnticipo))

            sSql.Append("," & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdResumen))
            sSql.Append("," & Database.Item("DBCentral").QueryLiteral.FromNumber(dImporte))
            sSql.Append("," & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFecha))
            sSql.Append("," & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sSql.Append("," & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & ")")

            dbCmd = Database.Item("DBCentral").NewCommand(sSql.ToString())
            Return dbCmd
        Catch ex As System.Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Changes the amount and date of one advance, matched by id_anticipo, and restamps the
    ''' modification fields. id_resumen is left unchanged, so this command cannot move an advance to
    ''' another summary. An id that matches no row updates nothing.
    ''' </summary>
    Public Function dbCmdUpdateAnticipo(ByVal iIdAnticipo As Integer, _
                     ByVal dImporte As Double, _
                     ByVal dtFecha As Date, _
                      ByVal sUsuario As String) As IDbCommand

        Dim dbCmd As IDbCommand = Nothing
        Dim sSql As StringBuilder


        Try
            sSql = New StringBuilder(200)
            sSql.Append("update anticipos ")
            sSql.Append(" set importe =" & Database.Item("DBCentral").QueryLiteral.FromNumber(dImporte))
            sSql.Append(" ,fecha =" & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFecha))
            sSql.Append(",ultima_modificacion_fecha=" & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sSql.Append(",ultima_modificacion_usuario=" & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))

            ' The WHERE clause starts with a space because the previous fragment ends directly
            ' after the user literal.
            sSql.Append(" WHERE Id_anticipo=" & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdAnticipo))

            dbCmd = Database.Item("DBCentral").NewCommand(sSql.ToString())
            Return dbCmd

        Catch ex As System.Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSql = Nothing
        End Try

    End Function

    Public Function dbCmdUpdateCobrosPagos(ByVal iIdCobroPago As Integer, _
                     ByVal iIdCobroPagoLinea As Integer, _
                    ByVal iIdCanal As Integer, _
                     ByVal dImporte As Double, _
                     ByVal dtFecha As Date, _
                     ByVal sDescripcion As String, _
                      ByVal sUsuario As String) As IDbCommand

        Dim dbCmd As IDbCommand = Nothing
        Dim sSql As StringBuilder


        Try
            sSql = New StringBuilder(250)
            sSql.Append("update cobros_pagos ")
            sSql.Append(" set importe =" & Database.Item("DBCentral").QueryLiteral.FromNumber(dImporte))
            sSql.Append(" ,fecha =" & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFecha))
            sSql.Append(" ,id_canal =" & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdCanal))
            sSql.Append(" ,concepto =" & Database.Item("DBCentral").QueryLiteral.FromString(sDescripcion))
            sSql.Append(",ultima_modificacion_fecha=" & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sSql.Append(",ultima_modificacion_usuario=" & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))

            sSql.Append(" WHERE Id_cobro_pago=" & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdCobroPago))
            sSql.Append(" and Id_cobro_pago_linea=" & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdCobroPagoLinea))
            dbCmd = Database.Item("DBCentral").NewCommand(sSql.ToString())
            Return dbCmd

        Catch ex As System.Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSql = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Changes only the account and the modification stamp of a single collection line, using the
    ''' same two-part key as dbCmdUpdateCobrosPagos.
    ''' </summary>
    Public Function dbCmdUpdateCobrosPagosCuenta(ByVal iIdCobroPago As Integer, _
                     ByVal iIdCobroPagoLinea As Integer, _
                     ByVal sCuenta As String, _
                      ByVal sUsuario As String) As IDbCommand

        Dim dbCmd As IDbCommand = Nothing
        Dim sSql As StringBuilder


        Try
            sSql = New StringBuilder(250)
            sSql.Append("update cobros_pagos ")
            sSql.Append(" set cuenta =" & Database.Item("DBCentral").QueryLiteral.FromString(sCuenta))
            sSql.Append(",ultima_modificacion_fecha=" & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sSql.Append(",ultima_modificacion_usuario=" & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))

            sSql.Append(" WHERE Id_cobro_pago=" & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdCobroPago))
            sSql.Append(" and Id_cobro_pago_linea=" & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdCobroPagoLinea))
            dbCmd = Database.Item("DBCentral").NewCommand(sSql.ToString())
            Return dbCmd

        Catch ex As System.Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSql = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Selects the id, summary, amount and date of each advance of one summary, without the
    ''' modification fields. An empty result means the summary has no advances.
    ''' </summary>
    Public Function dbCmdSelectAnticiposResumen(ByVal iIdResumen As Integer) As IDbCommand

        Dim dbCmd As IDbCommand = Nothing
        Dim sSql As StringBuilder

        Try
            sSql = New StringBuilder(222)

            sSql.Append("SELECT Id_Anticipo, id_Resumen, Importe, " & " Fecha ")
            sSql.Append(" FROM Anticipos")

            sSql.Append(" WHERE id_Resumen = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdResumen) & " ")

            dbCmd = Database.Item("DBCentral").NewCommand(sSql.ToString())
            Return dbCmd

        Catch ex As System.Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSql = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Removes every advance of the summary in one statement. dbCmdDeleteAnticipo below removes by
    ''' id_anticipo instead.
    ''' </summary>
    Public Function dbCmdDeleteAnticiposResumen(ByVal iIdResumen As Integer) As IDbCommand
        Dim dbCmd As IDbCommand = Nothing
        Dim sSql As StringBuilder
        Try
            sSql = New StringBuilder(222)
            sSql.Append("DELETE " & "")
            sSql.Append(" FROM Anticipos ")
            sSql.Append(" WHERE id_resumen = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdResumen) & " ")
            dbCmd = Database.Item("DBCentral").NewCommand(sSql.ToString())
            Return dbCmd
        Catch ex As System.Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSql = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Deletes by id_anticipo. An id with no matching row simply deletes nothing when the caller
    ''' executes the command.
    ''' </summary>
    Public Function dbCmdDeleteAnticipo(ByVal iIdAnticipo As Integer) As IDbCommand
        Dim dbCmd As IDbCommand = Nothing
        Dim sSql As StringBuilder
        Try
            sSql = New StringBuilder(222)
            sSql.Append("DELETE " & "")
            sSql.Append(" FROM Anticipos ")
            sSql.Append(" WHERE id_anticipo = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdAnticipo) & " ")
            dbCmd = Database.Item("DBCentral").NewCommand(sSql.ToString())
            Return dbCmd
        Catch ex As System.Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSql = Nothing
        End Try
    End Function
    Public Function dbCmdDeleteCobroPago(ByVal iIdCobroPago As Integer) As IDbCommand
        Dim dbCmd As IDbCommand = Nothing
        Dim sSql As StringBuilder
        Try
            sSql = New StringBuilder(222)
            sSql.Append("DELETE " & "")
            sSql.Append(" FROM Cobros_Pagos ")
            sSql.Append(" WHERE id_cobro_pago = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdCobroPago) & " ")
            dbCmd = Database.Item("DBCentral").NewCommand(sSql.ToString())
            Return dbCmd
        Catch ex As System.Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSql = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Removes the links between the collection and its summaries. The status and invoice commands
    ''' for a collection all find their summaries through these rows, so they have to run before
    ''' this one.
    ''' </summary>
    Public Function dbCmdDeleteResumenesCobroPago(ByVal iIdCobroPago As Integer) As IDbCommand
        Dim dbCmd As IDbCommand = Nothing
        Dim sSql As StringBuilder
        Try
            sSql = New StringBuilder(222)
            sSql.Append("DELETE " & "")
            sSql.Append(" FROM Resumenes_Cobros_Pagos ")
            sSql.Append(" WHERE id_cobro_pago = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdCobroPago) & " ")
            dbCmd = Database.Item("DBCentral").NewCommand(sSql.ToString())
            Return dbCmd
        Catch ex As System.Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSql = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns all lines of the collection, one row per id_cobro_pago_linea, without Cuenta,
    ''' Numero_Talon or Estatus_Csb. The alias "Concepto as Concepto" keeps the column name
    ''' unchanged.
    ''' </summary>
    Public Function dbCmdSelectCobrosPagos(ByVal iIdCobroPago As Integer) As IDbCommand

        Dim dbCmd As IDbCommand = Nothing
        Dim sSql As StringBuilder

        Try
            sSql = New StringBuilder(222)

            sSql.Append("SELECT Id_Cobro_Pago,Id_Cobro_Pago_Linea,Id_Canal,Fecha,Importe,Concepto as Concepto ")
            sSql.Append(" FROM cobros_pagos ")

            sSql.Append(" WHERE id_cobro_pago = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdCobroPago) & " ")

            dbCmd = Database.Item("DBCentral").NewCommand(sSql.ToString())
            Return dbCmd

        Catch ex As System.Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSql = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns one row per summary linked to the collection, with the summary's own amount and date
    ''' next to the collection date. Both joined tables have a Fecha column, which is why the
    ''' aliases Fecha_Cobro and Fecha_Resumen are used.
    ''' </summary>
    Public Function dbCmdSelectResumenesCobrosPagos(ByVal iIdCobroPago As Integer) As IDbCommand
        Dim dbCmd As IDbCommand = Nothing
        Dim sSql As StringBuilder
        Try
            sSql = New StringBuilder(422)
            ' Id_Entidad_Colegiado takes the value from resumenes_Externos when present and
            ' otherwise from resumenes_tortafen_liquidaciones. It is NULL when neither table
            ' holds the summary.
            sSql.Append("SELECT c.Id_Cobro_Pago,rc.Id_Resumen, r.Importe, " & " c.Fecha  as Fecha_Cobro, r.Fecha as Fecha_Resumen, r.id_delegacion, COALESCE(e.id_entidad_colegiado,l.id_entidad_colegiado) as Id_Entidad_Colegiado ")
            sSql.Append(" FROM cobros_pagos c,resumenes_cobros_pagos rc, resumenes_economicos r,resumenes_tortafen_liquidaciones l, resumenes_Externos e ")

            sSql.Append(" WHERE c.id_cobro_pago = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdCobroPago) & " ")
            sSql.Append(" AND rc.id_resumen= r.id_resumen ")
            sSql.Append(" AND rc.id_cobro_pago=c.id_cobro_pago ")
            sSql.Append(" AND r.id_resumen= r.id_resumen ")
            ' *= is the older SQL Server left-outer-join syntax. Summaries missing from
            ' resumenes_Externos or resumenes_tortafen_liquidaciones are kept, with NULL in those
            ' tables' columns. For example, summary 5 present only in the tortafen table still
            ' returns its row, with e's columns NULL.
            sSql.Append(" AND r.id_resumen*= e.id_resumen_externo ")
            sSql.Append(" AND r.id_resumen*= l.id_resumen_tortafen ")



            dbCmd = Database.Item("DBCentral").NewCommand(sSql.ToString())
            Return dbCmd
        Catch ex As System.Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSql = Nothing
        End Try
    End Function

    Public Function dbCmdSelectCobrosPagosResumen(ByVal iIdResumen As Integer) As IDbCommand
        Dim dbCmd As IDbCommand = Nothing
        Dim sSql As StringBuilder
        Try
            sSql = New StringBuilder(222)
            sSql.Append("SELECT r.Id_Cobro_Pago,c.id_Cobro_Pago_Linea, r.Id_Resumen,c.Cuenta, c.Fecha,c.Importe")
            sSql.Append(" FROM resumenes_cobros_pagos r, cobros_pagos c ")
            sSql.Append(" WHERE r.id_resumen = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdResumen) & " ")
            sSql.Append(" AND c.id_cobro_pago= r.id_cobro_pago ")
            dbCmd = Database.Item("DBCentral").NewCommand(sSql.ToString())
            Return dbCmd
        Catch ex As System.Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSql = Nothing
        End Try
    End Function

#End Region

End Module
