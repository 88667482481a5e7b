' Maintains the economic concepts attached to a document of a case file, together with their
' minutas, as part of ResumenesEconomicos. The public
' ActualizarConceptosEconomicosEditablesDocumento walks a table of edited concepts and inserts,
' updates or deletes each one, then commits two transactions it opens on DBCentral. Most private
' helpers build a command through Consultas, bind it to the transaction passed in, and run it on
' DBCentral, so the caller decides what commits together. Deletion of provisional concepts filters
' a document's concepts with a DataTable.Select expression and, for each match, removes the minuta
' (adjusting the minuta counter) before removing the concept. Every method logs an unexpected
' error once and rethrows it as LogSavedException.
Imports Generic.Databases
Imports Generic.Log.Server
Imports System.Web.Services
Imports Generic.Log
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Documentos
Imports Generic.ServiceComponents


Partial Public Class ResumenesEconomicos
    Inherits MarshalByRefObject

    ''' <summary>
    ''' Sequence name InsertaMinuta uses to draw the new minuta id.
    ''' </summary>
    Private Const TABLA_MINUTAS As String = "Minutas"

    ''' <summary>
    ''' Column names read from the rows of the edited concepts table when building descriptions and
    ''' link rows.
    ''' </summary>
    Private Const ID_EXPEDIENTE As String = "Id_Expediente"
    Private Const EXPEDIENTE_CODIGO As String = "Expediente_Codigo"
    Private Const ID_DOCUMENTO As String = "Id_Documento"

    ''' <summary>
    ''' Both of these are read from the row and passed to the concept insert.
    ''' </summary>
    Private Const ID_CONCEPTO_RELACIONADO As String = "id_concepto_relacionado"
    Private Const ID_CONCEPTO_DELEGACION_ECONOMICA As String = "id_Delegacion_Economica"
    ''' <summary>
    ''' Column of the minuta query result holding the minuta number, whose characters EliminaMinuta
    ''' slices by position.
    ''' </summary>
    Private Const MINUTA_NUM As String = "Minuta_Num"

    ''' <summary>
    ''' Same column name as ID_CONCEPTO_DELEGACION_ECONOMICA; this constant is used when a new
    ''' concept row is prepared before insert.
    ''' </summary>
    Private Const ID_DELEGACION_ECONOMICA_CONCEPTO As String = "Id_Delegacion_Economica"
    ''' <summary>
    ''' Column InsertaMinuta reads from the minuta row.
    ''' </summary>
    Private Const ID_IRPF As String = "ID_IRPF"

    ''' <summary>
    ''' Deletes a concept in three steps on the caller's transaction: its link to the document, the
    ''' concept row, and then the minuta keyed by the same concept id. Nothing is committed here, so
    ''' on failure the caller decides whether to roll back.
    ''' </summary>
    Private Sub EliminaConceptoEconomico(ByVal iIdConcepto As Integer, ByVal dbtrans As IDbTransaction)

        Dim dbcmd As IDbCommand 'Comando que vamos a ejecutar

        Try
            dbcmd = Consultas.dbCmdDeleteConceptoEconomicoDocumento(iIdConcepto)
            dbcmd.Transaction = dbtrans

            Database.Item("DBCentral").ExecuteQuery(dbcmd)

            dbcmd = Consultas.dbCmdDeleteConceptoEconomico(iIdConcepto)
            dbcmd.Transaction = dbtrans

            Database.Item("DBCentral").ExecuteQuery(dbcmd)

            dbcmd = Consultas.dbCmdDeleteMinuta(iIdConcepto)
            dbcmd.Transaction = dbtrans

            Database.Item("DBCentral").ExecuteQuery(dbcmd)

        Catch ex As Generic.Log.LogSavedException
            ' A LogSavedException was already logged deeper in the call chain and passes through
            ' unchanged. Any other exception is logged here and replaced, so each failure appears
            ' in the log once.
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dbcmd = Nothing
        End Try

    End Sub

    'Para el visado, eliminar el concepto provisional del Resumen de Minutas
    Private Sub EliminaConceptoEconomicoRelacionadoResumenMinuta(ByVal iIdResumenMinuta As Integer, ByVal dbtrans As IDbTransaction)

        Dim dbcmd As IDbCommand 'Comando que vamos a ejecutar

        Try
            Dim dset As New DataSet
            dset = dSetGetConceptosResumen(iIdResumenMinuta, 5, dbtrans)


            ' Only the first row of the resumen is used; further rows are ignored.
            dbcmd = Consultas.dbCmdSelectConceptoEconomicoRelacionado(dset.Tables(CONCEPTOS_ECONOMICOS_RESUMEN).Rows(0)("id_concepto"))
            dbcmd.Transaction = dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, dset, "ConceptoRelacionadoMinuta")

            'Eliminar el concepto economico de la minuta, el TASADO que es el que estaba ligado a la Resumen de Minuta 
            EliminaConceptoEconomico(dset.Tables("ConceptoRelacionadoMinuta").Rows(0)("id_concepto"), dbtrans)

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dbcmd = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Removes the minuta of a concept and, when the minuta holds the latest number issued for its
    ''' year, delegation and series, moves the counter back by one. The minuta is read with dbtrans.
    ''' The counter check, the counter update and the delete all run on dbtransVisado, so these
    ''' steps commit or roll back with that transaction.
    ''' </summary>
    Private Sub EliminaMinuta(ByVal iIdConcepto As Integer, ByVal dbtrans As IDbTransaction, ByVal dbtransVisado As IDbTransaction, ByVal sUsuario As String)

        Dim dbcmd As IDbCommand 'Comando que vamos a ejecutar
        Dim dSet As DataSet
        Dim bTortafen As Boolean

        Try
            dSet = New DataSet

            ' The Nav variant of the query is used when TORNERA is False.
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                dbcmd = Consultas.dbCmdSelectConceptoEconomicoMinutaNav(iIdConcepto)
            Else
                dbcmd = Consultas.dbCmdSelectConceptoEconomicoMinuta(iIdConcepto)
            End If
            dbcmd.Transaction = dbtrans
            ' The result goes into a table named Minuta. The later lookups as MINUTA still find it
            ' because DataSet table names match case-insensitively when only one table differs by
            ' case.
            Database.Item("DBCentralNavision").GetDataSetFromQuery(dbcmd, dSet, "Minuta")

            ' If no minuta row is found, there is nothing to undo: neither the counter nor the
            ' delete runs.
            If dSet.Tables("Minuta").Rows.Count > 0 Then
                ' A null or empty number means the minuta was never numbered. The counter is left
                ' alone, but the row is still deleted below.
                If Not (dSet.Tables("MINUTA").Rows(0)(MINUTA_NUM) Is DBNull.Value OrElse _
                    CStr(dSet.Tables("MINUTA").Rows(0)(MINUTA_NUM)) = "") Then
                    Dim sYear As String
                    Dim iDeleg As Integer
                    Dim iUltimoCodMinuta As Integer

                    'Si es el mismo concepto indica que la minuta estaba creada y le restamos ´una unidad al contador
                    'Eliminar la minuta
                    If CStr(dSet.Tables("MINUTA").Rows(0)(MINUTA_NUM)).Substring(4, 1) = "O" Then
                        bTortafen = True
                    End If

                    Dim dteFechaMinuta As Date = dSet.Tables("MINUTA").Rows(0)("Fecha")
                    ' The counter is kept per year of the minuta date. The Integer year is stored
                    ' as a string and converted back for the update.
                    sYear = dteFechaMinuta.Year
                    iDeleg = dSet.Tables("MINUTA").Rows(0)(ID_CONCEPTO_DELEGACION)

                    'Si no se sigue la bolsa de la administración, sino que se sigue un caso particular
                    'de bolsa (a peticion o bajo petición con colectividad), se cambia la delegación por
                    'la delegación digital
                    If dSet.Tables("MINUTA").Rows(0)(ID_CONCEPTO_DELEGACION) = 0 Then
                        ' Delegation 0 is replaced by the CodDelegacionDigital application
                        ' setting, converted implicitly to Integer; a non-numeric setting throws.
                        iDeleg = System.Configuration.ConfigurationSettings.AppSettings.Get("CodDelegacionDigital")
                    End If

                    dbcmd = Consultas.dbCmdSelectUltimoCodigoMinuta(sYear, iDeleg, bTortafen)
                    dbcmd.Transaction = dbtransVisado
                    ' Reads the latest code issued for that year, delegation and series inside the
                    ' visado transaction, so it sees counter changes already made there.
                    iUltimoCodMinuta = Database.Item("DBCentral").GetScalarFromQuery(dbcmd)

                    'Si el ultimo codigo de la minuta creada (con dbtrans) es el que le corresponde al concepto
                    'provisional declinado, le restamos una unidad al contador y al valor de la minuta
                    'Si no es el ultimo debe dejar que aumente sin reutilizar el numero de la minuta para que no
                    'provoque descuadres con la contabilidad

                    If iUltimoCodMinuta = CStr(dSet.Tables("MINUTA").Rows(0)(MINUTA_NUM)).Substring(5, 5) Then
                        dbcmd = Consultas.dbCmdUpdateContadorMinuta(CType(sYear, Integer), iDeleg, bTortafen, -1, sUsuario)
                        dbcmd.Transaction = dbtransVisado
                        Database.Item("DBCentral").ExecuteQuery(dbcmd)
                    End If

                End If

                ' Runs whenever a minuta row was found, whether it was numbered or not.
                dbcmd = Consultas.dbCmdDeleteMinuta(iIdConcepto)
                dbcmd.Transaction = dbtransVisado
                Database.Item("DBCentral").ExecuteQuery(dbcmd)
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dbcmd = Nothing
            dSet = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Loads the document's provisional concepts, keeps those matching the DataTable.Select filter,
    ''' and deletes each one from the last match to the first. Both transactions are passed on, so
    ''' the concept deletes and the minuta deletes commit separately.
    ''' </summary>
    Private Sub EliminaConceptosEconomicosProvisionalesDocumento(ByVal iIdExpediente As Integer, _
                                                                ByVal iIdDocumento As Integer, _
                                                                    ByVal dbtrans As IDbTransaction, _
                                                                        ByVal dbtransVisado As IDbTransaction, _
                                                                            ByVal sfiltro As String, _
                                                                                ByVal sUsuario As String)

        Dim dbcmd As IDbCommand 'Comando que vamos a ejecutar

        Try
            Dim drowActa() As DataRow
            Dim dtableConceptos As New DataTable
            dtableConceptos = dTableGetConceptosEconomicosProvisionalesDocumento(iIdExpediente, iIdDocumento, True, dbtrans)

            ' An empty filter string returns every row; a malformed expression throws and ends as
            ' LogSavedException.
            drowActa = dtableConceptos.Select(sfiltro)

            For iDefecto As Integer = drowActa.GetLength(0) - 1 To 0 Step -1
                ' EliminaMinuta must run first. It reads the minuta number to decide on the
                ' counter, and EliminaConceptoEconomico also deletes the minuta row under dbtrans.
                EliminaMinuta(drowActa(iDefecto)(ID_CONCEPTO), dbtrans, dbtransVisado, sUsuario)
                EliminaConceptoEconomico(drowActa(iDefecto)(ID_CONCEPTO), dbtrans)
            Next iDefecto

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dbcmd = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Restricts the caller's filter to automatic concepts and hands it to the TORNERA or Nav
    ''' deletion routine. For example, identificador='5' becomes identificador='5' And automatico=1,
    ''' and an empty filter becomes automatico=1.
    ''' </summary>
    Private Sub EliminaConceptosEconomicosAutomaticosProvisionalesDocumento(ByVal iIdExpediente As Integer, _
                                                                ByVal iIdDocumento As Integer, _
                                                                    ByVal dbtrans As IDbTransaction, _
                                                                        ByVal dbtransVisado As IDbTransaction, _
                                                                            ByVal sfiltro As String, _
                                                                                ByVal sUsuario As String)

        Try
            ' Both branches build the same filter; only the deletion routine differs.
            If ComponentesDeServidor.Constantes.TORNERA Then
                If sfiltro <> "" Then
                    sfiltro = sfiltro & " And automatico=1"
                Else
                    sfiltro = " automatico=1"
                End If
                EliminaConceptosEconomicosProvisionalesDocumento(iIdExpediente, iIdDocumento, dbtrans, dbtransVisado, sfiltro, sUsuario)
            Else
                If sfiltro <> "" Then
                    sfiltro = sfiltro & " And automatico=1"
                Else
                    sfiltro = " automatico=1"
                End If
                EliminaConceptosEconomicosProvisionalesDocumentoNav(iIdExpediente, iIdDocumento, dbtrans, dbtransVisado, sfiltro, sUsuario)
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Adds identificador='5' to the caller's filter and then chooses the deletion routine by
    ''' TORNERA. The integer 5 is concatenated inside quotes, so automatico=1 becomes automatico=1
    ''' And identificador='5'.
    ''' </summary>
    Private Sub EliminaConceptosEconomicosMinutasProvisionalesDocumento(ByVal iIdExpediente As Integer, _
                                                        ByVal iIdDocumento As Integer, _
                                                            ByVal dbtrans As IDbTransaction, _
                                                                ByVal dbtransVisado As IDbTransaction, _
                                                                    ByVal sfiltro As String, _
                                                                        ByVal sUsuario As String)

        Try
            If sfiltro <> "" Then
                sfiltro = sfiltro & " And identificador='" & 5 & "'"
            Else
                sfiltro = " identificador='" & 5 & "'"
            End If
            If ComponentesDeServidor.Constantes.TORNERA Then
                EliminaConceptosEconomicosProvisionalesDocumento(iIdExpediente, iIdDocumento, dbtrans, dbtransVisado, sfiltro, sUsuario)
            Else
                EliminaConceptosEconomicosProvisionalesDocumentoNav(iIdExpediente, iIdDocumento, dbtrans, dbtransVisado, sfiltro, sUsuario)
            End If


        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Inserts the concept and, when it belongs to a case file, its link to the expediente and
    ''' document. InsertaConceptoEconomico must run first because it writes the new concept id into
    ''' the row, and the link insert reads that id.
    ''' </summary>
    Private Sub InsertaConceptoEconomicoDocumento(ByVal dRowConcepto As DataRow, ByRef dbtrans As IDbTransaction, ByVal sUsuario As String)

        Try
            InsertaConceptoEconomico(dRowConcepto, dbtrans, sUsuario)

            If Not IsDBNull(dRowConcepto(ID_EXPEDIENTE)) Then
                InsertaConceptoEconomicoVisado(dRowConcepto, dbtrans, sUsuario)
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Private Sub InsertaConceptoEconomico(ByVal dRowConcepto As DataRow, ByRef dbtrans As IDbTransaction, ByVal sUsuario As String)

        Dim dbcmd As IDbCommand 'Comando que vamos a ejecutar

        Try
            ' The new id is written back into the caller's row, so after this call the row carries
            ' the key that the link insert and the caller use.
            dRowConcepto(ID_CONCEPTO) = Database.Item("DBCentral").Sequences.GetNextSequence(TABLA_CONCEPTOS_ECONOMICOS)

            ' The related concept and the economic delegation are passed wrapped in Number, unlike
            ' the other columns.
            dbcmd = Consultas.dbCmdInsertConceptoEconomico(dRowConcepto(ID_CONCEPTO), _
                                                        dRowConcepto(ID_TIPO_CONCEPTO), _
                                                        dRowConcepto(ID_ENTIDAD_EMISORA), _
                                                        dRowConcepto(ID_ENTIDAD_DESTINO), _
                                                        dRowConcepto("Descripcion"), _
                                                        dRowConcepto("Importe"), _
                                                        dRowConcepto(IMPORTEIRPF), _
                                                        dRowConcepto(IVA), _
                                                        dRowConcepto(ESTATUS_CONCEPTO), _
                                                        dRowConcepto("Fecha"), _
                                                        New Number(dRowConcepto(ID_CONCEPTO_RELACIONADO)), _
                                                        dRowConcepto("Id_Delegacion"), _
                                                        New Number(dRowConcepto(ID_CONCEPTO_DELEGACION_ECONOMICA)), _
                                                        sUsuario)

            dbcmd.Transaction = dbtrans

            Database.Item("DBCentral").ExecuteQuery(dbcmd)


        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dbcmd = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Updates a concept's editable columns on the caller's transaction. The related concept,
    ''' delegation and economic delegation are not passed to this command.
    ''' </summary>
    Private Sub ActualizaConceptoEconomico(ByVal drow As DataRow, _
                                                ByVal dbtrans As IDbTransaction, _
                                                    ByVal sUsuario As String)

        Dim dbcmd As IDbCommand 'Comando que vamos a ejecutar

        Try

            dbcmd = Consultas.dbCmdUpdateConceptoEconomico(drow(ID_CONCEPTO), _
                                                        drow(ID_TIPO_CONCEPTO), _
                                                        drow(ID_ENTIDAD_EMISORA), _
                                                        drow(ID_ENTIDAD_DESTINO), _
                                                        drow("Descripcion"), _
                                                        drow("Importe"), _
                                                        drow(IMPORTEIRPF), _
                                                        drow(IVA), _
                                                        drow(ESTATUS_CONCEPTO), _
                                                        drow("Fecha"), _
                                                        sUsuario)
            dbcmd.Transaction = dbtrans


            Database.Item("DBCentral").ExecuteQuery(dbcmd)

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dbcmd = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Adds the row linking the concept to its expediente and document. A row without an expediente
    ''' does nothing. ID_CONCEPTO must already be set, as InsertaConceptoEconomico does.
    ''' </summary>
    Private Sub InsertaConceptoEconomicoVisado(ByVal drowconcepto As DataRow, ByVal dbtrans As IDbTransaction, ByVal sUsuario As String)

        Dim dbcmd As IDbCommand 'Comando que vamos a ejecutar

        Try

            If Not IsDBNull(drowconcepto(ID_EXPEDIENTE)) Then
                dbcmd = Consultas.dbCmdInsertConceptoEconomicoDocumento(drowconcepto(ID_CONCEPTO), _
                                                                drowconcepto(ID_EXPEDIENTE), _
                                                                drowconcepto(ID_DOCUMENTO), _
                                                                sUsuario)

                dbcmd.Transaction = dbtrans

                Database.Item("DBCentral").ExecuteQuery(dbcmd)

            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dbcmd = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Inserts a minuta for the concept using a new id from the Minutas sequence, the row's date
    ''' and IRPF id, and empty strings for three text values.
    ''' </summary>
    Private Sub InsertaMinuta(ByVal drowMinuta As DataRow, _
                                                            ByVal dbtrans As IDbTransaction, _
                                                            ByVal sUsuario As String)
        Dim dbcmd As IDbCommand 'Comando que vamos a ejecutar

        Try

            dbcmd = Consultas.dbCmdInsertMinuta(Database.Item("DBCentral").Sequences.GetNextSequence(TABLA_MINUTAS), drowMinuta(ID_CONCEPTO), "", "", _
            drowMinuta("Fecha"), "", drowMinuta(ID_IRPF), sUsuario)

            dbcmd.Transaction = dbtrans


            Database.Item("DBCentral").ExecuteQuery(dbcmd)

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dbcmd = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Applies a table of edited concepts for a document. Two transactions are opened on DBCentral,
    ''' and every row's insert, update or delete goes through them. Both are committed only after
    ''' the loop, so changes for all rows become visible together.
    ''' </summary>
    Public Sub ActualizarConceptosEconomicosEditablesDocumento(ByVal dTableConceptosEditables As DataTable, ByVal sUsuario As String, ByVal iIdDelegacionTramite As Integer)

        Dim dbtransConexion As IDbConnection
        Dim dbtrans As IDbTransaction
        Dim dbtransNav As IDbTransaction
        Dim dbtransNavConexion As IDbConnection

        Try
            ' The connections are kept in their own variables so Finally can close them after
            ' closing the transactions.
            dbtrans = Database.Item("DBCentral").OpenTransaction()
            dbtransConexion = dbtrans.Connection
            dbtransNav = Database.Item("DBCentral").OpenTransaction()
            dbtransNavConexion = dbtransNav.Connection

            ' Only rows in Modified state are processed. Added, Deleted and Unchanged rows are
            ' ignored.
            For i As Integer = 0 To dTableConceptosEditables.Rows.Count - 1

                Dim dRowConcepto As DataRow = dTableConceptosEditables.Rows(i)

                If dRowConcepto.RowState = DataRowState.Modified Then

                    ' A null concept id marks a row that has no stored concept yet.
                    If IsDBNull(dRowConcepto(ID_CONCEPTO)) Then
                        ' Si el concepto es nuevo, actualizamos su numero de expediente y documento 
                        ' Insertamos los conceptos nuevos en funcion de la actividad que se esta tramitando y
                        ' si el tramite para ese documento cuesta dinero

                        'Si tiene un importe en positivo hacemos la inserción en la DBCentral y la DBNavision
                        If Not IsDBNull(dRowConcepto("Importe")) AndAlso _
                            dRowConcepto("Importe") > 0 Then
                            'Actualizamos valores para el concepto economico por defecto
                            dRowConcepto(ID_ENTIDAD_EMISORA) = 0
                            dRowConcepto(IVA) = 0
                            dRowConcepto(ESTATUS_CONCEPTO) = "A"
                            dRowConcepto(IMPORTEIRPF) = 0
                            dRowConcepto("Fecha") = Now
                            dRowConcepto("Id_Delegacion") = iIdDelegacionTramite
                            ' The expediente code and document id are appended to the description.
                            ' For example, Copia with code E-12 and document 7 becomes Copia E-12,
                            ' 7.
                            dRowConcepto("Descripcion") = dRowConcepto("Descripcion") & " " & dRowConcepto(EXPEDIENTE_CODIGO) & ", " & dRowConcepto(ID_DOCUMENTO)
                            ' The economic delegation copies the delegation just set, which is
                            ' iIdDelegacionTramite.
                            dRowConcepto(ID_DELEGACION_ECONOMICA_CONCEPTO) = dRowConcepto("Id_Delegacion")

                            ' A new row whose importe is null, zero or negative never reaches this
                            ' insert and stays unsaved.
                            InsertaConceptoEconomicoDocumentoNav(dRowConcepto, dbtrans, dbtransNav, sUsuario)

                        End If
                    Else

                        Dim sEstado As String

                        ' The status is read outside both transactions. Rows with any status other
                        ' than A or P are left untouched.
                        sEstado = DameEstatusConcepto(dRowConcepto(ID_CONCEPTO))

                        'Modificamos conceptos que esten en estado A ó P
                        If sEstado = "A" _
                                Or sEstado = "P" Then
                            'Actualizamos el concepto economico

                            If sEstado = "P" Then
                                'Cuando se cambia un importe, si se hace pendiente se debe eliminar el resumen de minuta
                                'con el concepto del grupo de conceptos visado que vaya a modificarse
                                EliminarResumenesTORTAFENProvisionalesEntidad(dRowConcepto(ID_ENTIDAD_DESTINO), iIdDelegacionTramite, dbtrans, sUsuario)
                            End If

                            'Si se ha dado de baja, la cambiamos de estado y de fecha. Si se ha eliminado su importe y su anotacion 
                            'igualmente lo damos de baja
                            If Not IsDBNull(dRowConcepto("Importe")) AndAlso dRowConcepto("Importe") > 0 Then
                                ' An update resets the status to A and the date to now, even for a
                                ' concept that was P.
                                dRowConcepto("Fecha") = Now
                                dRowConcepto(ESTATUS_CONCEPTO) = "A"
                                ActualizaConceptoEconomicoNav(dRowConcepto, dbtrans, sUsuario)
                            Else
                                ' An existing concept whose importe was cleared or set to zero or
                                ' below is deleted rather than updated.
                                EliminaConceptoEconomicoNav(dRowConcepto(ID_CONCEPTO), dbtrans, dbtransNav)
                            End If

                        End If

                    End If

                End If

            Next i

            ' All inserts, updates and deletes above belong to dbtrans or dbtransNav and become
            ' visible only with these commits.
            dbtrans.Commit()
            ' The two commits are separate, and dbtrans is committed before this one.
            dbtransNav.Commit()

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            ' Rollback happens only here, for exceptions not yet logged. Each transaction is
            ' checked for Nothing because OpenTransaction may have failed before assigning it.
            If Not dbtrans Is Nothing Then dbtrans.Rollback()
            If Not dbtransNav Is Nothing Then dbtransNav.Rollback()
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally

            ' The Nav transaction and its connection are closed before the main ones. Both blocks
            ' are guarded because a failed OpenTransaction leaves the variables unset.
            If Not dbtransNav Is Nothing Then
                Database.Item("DBCentral").CloseTransaction(dbtransNav)
                Database.Item("DBCentral").CloseConnection(dbtransNavConexion)
            End If

            If Not dbtrans Is Nothing Then
                Database.Item("DBCentral").CloseTransaction(dbtrans)
                Database.Item("DBCentral").CloseConnection(dbtransConexion)
            End If

        End Try

    End Sub


End Class
