Imports Generic
Imports System.Data
Imports Generic.Databases.Database
Imports Generic.Databases.Audit
Imports Generic.Resources
Imports Generic.MiEnvironment
Imports Generic.Reports
Imports Generic.WorkFlow
Imports Generic.Log.Server
Imports Generic.Serialization
Imports Generic.Log
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.Consultas
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports System
Imports System.Data.SqlClient
Imports System.Web
Imports System.Drawing.Bitmap

Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable

    ' NUEVAS SOBRECARGAS
    Public Function ActualizarProfesionalDeDocumento(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
                                            ByVal iIdProfesional As Integer, _
                                            ByVal fPorcentaje As Single, ByVal iFirma As Byte, ByVal sIdsFunciones As String, ByVal sUsuario As String) As Boolean
        ' Updates the professional's row on the document inside the caller's transaction, which is
        ' never committed here. Only when that update touched at least one row and sIdsFunciones
        ' is not empty does it then make the stored functions match the list: listed ids with no
        ' row are inserted, and stored rows whose id is not listed are deleted with the current
        ' time and user. The result is True exactly when the update affected a row, so a missing
        ' professional row returns False and leaves the functions unchanged.
        Dim dbCmdSave As IDbCommand
        Dim iRowsAffected As Integer = 0

        Try
            dbCmdSave = dbCmdUpdateProfesionalDocumento(iIdExpediente, iIdDocumento, _
                                                       iIdProfesional, fPorcentaje, _
                                                       iFirma, sUsuario)
            dbCmdSave.Transaction = dbTrans
            iRowsAffected = item("DBCentral").ExecuteQuery(dbCmdSave)

            ' Example: stored functions 2 and 5 with the list "2,3" give one insert for 3 and one
            ' delete for 5, and 2 is left alone.
            If iRowsAffected > 0 AndAlso sIdsFunciones <> "" Then
                'Funciones del profesional
                Dim sSQLColsProf As String = Nothing
                Dim sSQLValsProf As String = Nothing
                ' Audit columns are added to each function insert only when the schema has them;
                ' otherwise both strings stay Nothing and the insert builder gets Nothing for
                ' them.
                If Generic.Databases.Audit.IsAuditColumnsPresent Then
                    sSQLColsProf = Generic.Databases.Audit.GetSqlInsertIntoStringForAuditColumns
                    sSQLValsProf = Generic.Databases.Audit.GetSqlInsertValuesStringForAuditColumns(sUsuario)
                End If
                Dim dsFunciones As New DataSet
                ' The current function rows are read once, before any insert, and the table is not
                ' refreshed afterwards. The deletion loop below therefore sees only rows that
                ' existed before this call, never the ones just inserted.
                dbCmdSave = dbCmdSelectFuncionesProfesionalesEnDocumento(iIdExpediente, iIdDocumento, iIdProfesional)
                dbCmdSave.Transaction = dbTrans
                item("DBCentral").GetDataSetFromQuery(dbCmdSave, dsFunciones, "FuncionesProfesional")
                If sIdsFunciones <> "" Then
                    Dim sIdsFuncSeleccionadas() As String = sIdsFunciones.Split(CChar(","))
                    For pos_func As Integer = 0 To sIdsFuncSeleccionadas.Length - 1
                        ' Each list item is placed as it is into a DataTable.Select filter and
                        ' later converted with CInt, so every item must be an integer id.
                        If dsFunciones.Tables("FuncionesProfesional").Select("id_funcion=" & sIdsFuncSeleccionadas(pos_func)).GetLength(0) = 0 Then
                            'insertar funcion profesional                     
                            dbCmdSave = dbCmdInsertFuncionDeProfesional(iIdExpediente, iIdDocumento, _
                                                                        iIdProfesional, _
                                                                        CInt(sIdsFuncSeleccionadas(pos_func)), _
                                                                        sSQLColsProf, sSQLValsProf)
                            dbCmdSave.Transaction = dbTrans
                            item("DBCentral").ExecuteQuery(dbCmdSave)
                        End If
                    Next
                    ' The trailing comma added here and the leading comma added in the test make
                    ' IndexOf match whole ids only. With the list "12,3" the search text is
                    ' ",12,3,", and a stored id 2 looks for ",2,", which is not found, so 2 is
                    ' deleted and not mistaken for part of 12.
                    sIdsFunciones &= ","
                    For pos_func As Integer = 0 To dsFunciones.Tables("FuncionesProfesional").Rows.Count - 1
                        If ("," & sIdsFunciones).IndexOf("," & dsFunciones.Tables("FuncionesProfesional").Rows(pos_func).Item("id_funcion").ToString & ",") = -1 Then
                            'eliminar función
                            dbCmdSave = dbCmdDeleteFuncionesDeProfesional(iIdExpediente, iIdDocumento, _
                                                            iIdProfesional, _
                                                            CByte(dsFunciones.Tables("FuncionesProfesional").Rows(pos_func).Item("id_funcion")), Now, sUsuario)
                            ' The stored id reaches the delete command as a Byte, so only ids from
                            ' 0 to 255 can be converted there.
                            dbCmdSave.Transaction = dbTrans
                            item("DBCentral").ExecuteQuery(dbCmdSave)
                        End If

                    Next

                End If

            End If

            Return iRowsAffected > 0

        Catch oEx As LogSavedException
            Throw oEx
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function


    'No pyede haber una función publícia, añadiendo profesional de documento y función de profesional
    'Esta sólo tiene que ser para perfes


    Public Sub DardeAltaProfesionalDeDocumentoEnDocumentosCreadosaPartirEncomenda(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
                                                                                  ByVal iIdEntidad As Integer, _
                                                                                  ByVal iIdTipoProfesional As Byte, _
                                                                                  ByVal sUsuario As String)
        ' Acts only when the document's title id is 219, and then changes only the derived
        ' documents, not the source document. On each derived document with no approval date and
        ' no annulment it adds the entity as a professional with the fixed values 0 and 1 and an
        ' empty string, then recomputes equal percentages for that document. Nothing is passed as
        ' the transaction, so each helper call runs on its own.
        Dim drDocumento As DataRow
        Dim dsDocs As New DataSet

        Try
            If iDameIdTituloDocumento(Nothing, iIdExpediente, iIdDocumento) = 219 Then
                dsDocs = DameDocumentosCreadosAPartirEncomenda(Nothing, iIdExpediente, iIdDocumento)

                For Each drDocumento In dsDocs.Tables(0).Rows
                    ' A row is skipped if either column holds a value: an approved or an annulled
                    ' derived document keeps its professionals as they are.
                    If drDocumento("fecha_visado") Is DBNull.Value And drDocumento("Anulado") Is DBNull.Value Then
                        InsertarProfesionalDeDocumento(Nothing, iIdExpediente, drDocumento("id_documento"), _
                                                          iIdEntidad, iIdTipoProfesional, _
                                                          0, 1, "", New Object() {sUsuario})
                        'Actualizar los porcentajes a nivel de documento
                        ActualizaPorcentajeEquitativoProfesionales(Nothing, iIdExpediente, drDocumento("id_documento"), sUsuario)
                    End If
                Next
            End If

        Catch oEx As LogSavedException
            Throw oEx
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub


    ''' <summary>
    ''' Passing Nothing makes the other overload open, commit and close its own transaction.
    ''' </summary>
    Public Sub DarDeBajaEncarganteDeDocumento(ByVal iIdExpediente As Integer, _
                                            ByVal iIdDocumento As Integer, _
                                            ByVal iIdEncargante As Integer, _
                                            ByVal bPasarAlHistorico As Boolean, _
                                            ByVal oAuditValues() As Object)

        Try
            DarDeBajaEncarganteDeDocumento(Nothing, iIdExpediente, iIdDocumento, iIdEncargante, bPasarAlHistorico, oAuditValues)


        Catch oEx As LogSavedException
            Throw oEx
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Removes a client from a document and, for title id 219, from its unapproved derived
    ''' documents. With TORNERA it records each removal and, for negative ids, removes the
    ''' entity too.
    ''' </summary>
    Public Sub DarDeBajaEncarganteDeDocumento(ByVal dbTransGlobal As IDbTransaction, ByVal iIdExpediente As Integer, _
                                            ByVal iIdDocumento As Integer, _
                                            ByVal iIdEncargante As Integer, _
                                            ByVal bPasarAlHistorico As Boolean, _
                                            ByVal oAuditValues() As Object)
        Dim dbCmdSave As IDbCommand
        Dim sSQLAuditUpdate As String = Nothing
        Dim dbTrans As IDbTransaction
        Dim dbCon As IDbConnection
        Dim oEntidad As New Entidad
        Dim Dataset_Jalvario As DataSet
        Dim drDocumento As DataRow

        Try

            ' Under TORNERA the call does nothing at all when DameDocumentosEnvioCompleto
            ' returns non-zero, and no error is raised. Without the flag the removal always
            ' proceeds.
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA OrElse (SolteVan.ComponentesDeServidor.Constantes.TORNERA And DameDocumentosEnvioCompleto(iIdExpediente, iIdDocumento) = 0) Then

                If Generic.Databases.Audit.IsAuditColumnsPresent Then
                    sSQLAuditUpdate = Generic.Databases.Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
                End If

                ' With Nothing this call owns the transaction: it opens it, commits it and closes
                ' it in Finally. A caller's transaction is used for every command but is never
                ' committed, rolled back or closed here, so the caller decides the outcome.
                If dbTransGlobal Is Nothing Then
                    dbTrans = item("DBCentral").OpenTransaction
                    dbCon = dbTrans.Connection
                Else
                    dbTrans = dbTransGlobal
                    dbCon = dbTransGlobal.Connection
                End If

                ' This deletes the client link and that client's representatives on the document
                ' before the history row is handled.
                BorrarEncarganteDeDocumento(dbTrans, iIdExpediente, iIdDocumento, iIdEncargante)

                ' The flag chooses between updating the client's history row with the audit values
                ' and deleting that client's history rows for the document.
                If bPasarAlHistorico Then
                    dbCmdSave = dbCmdUpdateHistoricoEncargantesDocumento(iIdExpediente, iIdDocumento, _
                                                    iIdEncargante, sSQLAuditUpdate)
                    dbCmdSave.Transaction = dbTrans
                Else
                    dbCmdSave = dbCmdDeleteEncargantesHistoExpediente(iIdExpediente, iIdDocumento, iIdEncargante)
                    dbCmdSave.Transaction = dbTrans
                End If
                item("DBCentral").ExecuteQuery(dbCmdSave)
                If SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                    'insertamos el documento a eliminar
                    dbCmdSave = dbCmdInsertEntidadDeDocumentoEliminada(iIdExpediente, iIdDocumento, iIdEncargante, Now, Constantes.TipoEntidadDocumento.EncDocumento, CStr(oAuditValues(0)))
                    ' The record uses the first audit value as its user, so oAuditValues must hold
                    ' at least one element under TORNERA.
                    dbCmdSave.Transaction = dbTrans
                    item("DBCentral").ExecuteQuery(dbCmdSave)
                End If

                'Caso Aparejadores. Si el documento es de "Encomienda Profesional Externo" es decir 
                If iDameIdTituloDocumento(dbTrans, iIdExpediente, iIdDocumento) = 219 Then
                    ' The title is read inside dbTrans, so it sees the same state as the deletion
                    ' above. Derived documents lose the same client and, under TORNERA, get their
                    ' own deletion record, but their history rows are not touched.
                    Dataset_Jalvario = DameDocumentosCreadosAPartirEncomenda(dbTrans, iIdExpediente, iIdDocumento)
                    'para jalvario,hemos de eliminar a todos los encargantes qeu pueda tener la enomiend aen sus documentyos creados a partir de ella
                    For Each drDocumento In Dataset_Jalvario.Tables(0).Rows
                        If drDocumento("fecha_visado") Is DBNull.Value And drDocumento("Anulado") Is DBNull.Value Then
                            BorrarEncarganteDeDocumento(dbTrans, iIdExpediente, drDocumento("id_documento"), iIdEncargante)
                            If (SolteVan.ComponentesDeServidor.Constantes.TORNERA) Then
                                dbCmdSave = dbCmdInsertEntidadDeDocumentoEliminada(iIdExpediente, drDocumento("id_documento"), iIdEncargante, Now, Constantes.TipoEntidadDocumento.EncDocumento, CStr(oAuditValues(0)))
                                dbCmdSave.Transaction = dbTrans
                                item("DBCentral").ExecuteQuery(dbCmdSave)
                            End If
                        End If
                    Next
                    ' Entity rows are removed only without TORNERA and only when the
                    ' document came from Jalvario. The link row in Entidades_Propietarios goes
                    ' first, then the entity itself, both in the shared transaction.
                    If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA AndAlso DameValorCampoEnDocumento(dbTrans, iIdExpediente, iIdDocumento, "Id_Aplicacion_Origen") = TiposAplicacionesOrigen.Jalvario Then
                        'Borramos de Entidades
                        Try
                            Dim dbCmdEntidadJalvario As IDbCommand
                            dbCmdEntidadJalvario = Global.SolteVan.ComponentesDeServidor.Consultas.dbCmdDeleteGenerico(iIdEncargante, "Entidades_Propietarios", "Id_Entidad")
                            dbCmdEntidadJalvario.Transaction = dbTrans
                            item("DBCentral").ExecuteQuery(dbCmdEntidadJalvario)
                            'Borramos de entidades
                            oEntidad.BorrarEntidadEncargante(iIdEncargante, dbTrans)
                        Catch ex As Exception
                            ' The inner block only rethrows, so a failure here reaches the outer
                            ' handlers, which roll back an owned transaction and log the error.
                            Throw ex
                        End Try
                    End If
                End If

                ' The commit comes before the entity step below, so with an owned transaction the
                ' link removal stays saved even if that later step fails.
                If dbTransGlobal Is Nothing Then
                    dbTrans.Commit()
                End If

                ' For a negative client id under TORNERA an owned transaction is closed after the
                ' commit, and a new one is opened just for BorrarEntidadEncarganteTorneRa. A
                ' failure there rolls back only this second transaction. With a caller's
                ' transaction both steps share it instead.
                If SolteVan.ComponentesDeServidor.Constantes.TORNERA And iIdEncargante < 0 Then
                    'hemos de borrar su dato en entidades
                    If dbTransGlobal Is Nothing Then
                        item("DBCentral").CloseTransaction(dbTrans)
                        item("DBCentral").CloseConnection(dbCon)
                        dbTrans = Nothing
                        dbCon = Nothing
                        dbTrans = item("DBCentral").OpenTransaction
                        dbCon = dbTrans.Connection
                    Else
                        dbTrans = dbTransGlobal
                        dbCon = dbTransGlobal.Connection
                    End If

                    oEntidad.BorrarEntidadEncarganteTorneRa(iIdEncargante, dbTrans)
                    If dbTransGlobal Is Nothing Then
                        dbTrans.Commit()
                    End If
                End If
            End If

        Catch oEx As LogSavedException
            ' Only an owned transaction is rolled back; a caller's transaction is left in whatever
            ' state it has for the caller to handle.
            If dbTransGlobal Is Nothing Then
                If Not dbTrans Is Nothing Then dbTrans.Rollback()
            End If
            Throw oEx
        Catch ex As Exception
            If dbTransGlobal Is Nothing Then
                If Not dbTrans Is Nothing Then dbTrans.Rollback()
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oEntidad = Nothing
            ' The owned transaction and its connection are closed on every path, after commit or
            ' rollback, and a caller's ones are never closed here.
            If dbTransGlobal Is Nothing Then
                item("DBCentral").CloseTransaction(dbTrans)
                item("DBCentral").CloseConnection(dbCon)
            End If
        End Try

    End Sub


    ''' <summary>
    ''' Recomputes equal client percentages on the given document, then on each derived document
    ''' that has no approval date and whose titulo_complementario does not contain "[Anulado]".
    ''' Annulment is judged by that text marker here, not by the Anulado column used elsewhere, and
    ''' there is no title-219 check, so derived documents are looked up for any document. Everything
    ''' runs in the caller's transaction with oAuditValues(0) as the user, and nothing is committed
    ''' here.
    ''' </summary>
    Public Sub WebCeActualizarPromotorDeDocumentoPorcentajesEquitativos(ByVal dbTranslocal As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal oAuditValues As Object())
        Dim dsDocs As DataSet
        Dim drDocumento As DataRow
        Try
            'Actualizar los porcentajes 
            ActualizaPorcentajeEquitativoEncargantes(dbTranslocal, iIdExpediente, iIdDocumento, oAuditValues(0))
            dsDocs = DameDocumentosCreadosAPartirEncomenda(dbTranslocal, iIdExpediente, iIdDocumento)
            'Actualizamospoarcentajes en los documentos vinculados
            For Each drDocumento In dsDocs.Tables(0).Rows
                If drDocumento("fecha_visado") Is DBNull.Value And drDocumento("titulo_complementario").ToString.IndexOf("[Anulado]") = -1 Then
                    ActualizaPorcentajeEquitativoEncargantes(dbTranslocal, iIdExpediente, drDocumento("id_documento"), oAuditValues(0))
                End If
            Next
        Catch oEx As LogSavedException
            Throw oEx
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Passing Nothing makes the other overload own its transaction.
    ''' </summary>
    Public Sub DarDeBajaProfesionalDeDocumento(ByVal iIdExpediente As Integer, _
                                                ByVal iIdDocumento As Integer, _
                                                ByVal iIdProfesional As Integer, _
                                                ByVal oAuditValues() As Object)

        Try
            DarDeBajaProfesionalDeDocumento(Nothing, iIdExpediente, iIdDocumento, iIdProfesional, oAuditValues)


        Catch oEx As LogSavedException
            Throw oEx
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Public Sub DarDeBajaProfesionalDeDocumento(ByVal dbTransGlobal As IDbTransaction, ByVal iIdExpediente As Integer, _
                                            ByVal iIdDocumento As Integer, _
                                            ByVal iIdProfesional As Integer, _
                                            ByVal oAuditValues() As Object)
        ' Follows the same ownership pattern as the client removal but touches only the given
        ' document. It does not spread to derived documents and writes no history row.
        Dim dbCmdSave As IDbCommand
        Dim sSQLAuditUpdate As String = Nothing
        Dim dbTrans As IDbTransaction
        Dim dbCon As IDbConnection
        Dim oEntidad As New Entidad

        Try

            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA OrElse (SolteVan.ComponentesDeServidor.Constantes.TORNERA And DameDocumentosEnvioCompleto(iIdExpediente, iIdDocumento) = 0) Then

                If Generic.Databases.Audit.IsAuditColumnsPresent Then
                    sSQLAuditUpdate = Generic.Databases.Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
                End If
                If dbTransGlobal Is Nothing Then
                    dbTrans = item("DBCentral").OpenTransaction
                    dbCon = dbTrans.Connection
                Else
                    dbTrans = dbTransGlobal
                    dbCon = dbTransGlobal.Connection
                End If


                ' Function rows are deleted first, then the professional row, both under dbTrans.
                BorrarProfesionalDeDocumento(dbTrans, iIdExpediente, iIdDocumento, iIdProfesional)

                If SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                    'insertamos el documento a eliminar
                    dbCmdSave = dbCmdInsertEntidadDeDocumentoEliminada(iIdExpediente, iIdDocumento, iIdProfesional, Now, Constantes.TipoEntidadDocumento.ProfDocumento, oAuditValues(0))
                    ' The deletion record is typed ProfDocumento and uses the first audit value,
                    ' so oAuditValues needs at least one element under TORNERA.
                    dbCmdSave.Transaction = dbTrans
                    item("DBCentral").ExecuteQuery(dbCmdSave)
                End If

                ' The commit comes before the entity step, so the link removal stays saved if the
                ' entity removal later fails.
                If dbTransGlobal Is Nothing Then
                    dbTrans.Commit()
                End If
            End If

            ' Unlike the client removal, this step sits outside the complete-submission check.
            ' Under TORNERA a negative id therefore has its entity removed even when the
            ' document link above was left in place.
            If SolteVan.ComponentesDeServidor.Constantes.TORNERA And iIdProfesional < 0 Then
                'hemos de borrar su dato en entidades
                If dbTransGlobal Is Nothing Then
                    ' dbTrans is still Nothing here when the complete-submission check skipped the
                    ' block above. In that case only a new transaction is opened, and nothing is
                    ' closed first.
                    If Not dbTrans Is Nothing Then
                        item("DBCentral").CloseTransaction(dbTrans)
                        item("DBCentral").CloseConnection(dbCon)
                        dbTrans = Nothing
                        dbCon = Nothing
                    End If
                    dbTrans = item("DBCentral").OpenTransaction
                    dbCon = dbTrans.Connection
                Else
                    dbTrans = dbTransGlobal
                    dbCon = dbTransGlobal.Connection
                End If

                ' The professional entity is removed in the second transaction, or in the caller's
                ' one. With an owned transaction a failure here undoes only this step.
                oEntidad.BorrarEntidadProfesional(iIdProfesional, dbTrans)
                If dbTransGlobal Is Nothing Then
                    dbTrans.Commit()
                End If
            End If
        Catch oEx As LogSavedException
            If dbTransGlobal Is Nothing Then
                If Not dbTrans Is Nothing Then dbTrans.Rollback()
            End If
            Throw oEx
        Catch ex As Exception
            If dbTransGlobal Is Nothing Then
                If Not dbTrans Is Nothing Then dbTrans.Rollback()
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If dbTransGlobal Is Nothing Then
                item("DBCentral").CloseTransaction(dbTrans)
                item("DBCentral").CloseConnection(dbCon)
            End If
            oEntidad = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Always opens and owns its own transaction, and unlike the other removals has no
    ''' TORNERA check. For title id 219 the removal spreads to unapproved, unannulled
    ''' derived documents.
    ''' </summary>
    Public Sub DarDeBajaRepresentanteDeDocumento(ByVal iIdExpediente As Integer, _
                                            ByVal iIdDocumento As Integer, _
                                            ByVal iIdRepresentante As Integer, _
                                            ByVal oAuditValues() As Object)
        ' It always opens and owns its own transaction, so any caller transaction is not involved.
        Dim dbCmdSave As IDbCommand
        Dim sSQLAuditUpdate As String = Nothing
        Dim dbTrans As IDbTransaction
        Dim dbCon As IDbConnection
        Dim dsDocs As DataSet
        Dim drDocumento As DataRow

        Try
            If Generic.Databases.Audit.IsAuditColumnsPresent Then
                sSQLAuditUpdate = Generic.Databases.Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If

            dbTrans = item("DBCentral").OpenTransaction
            dbCon = dbTrans.Connection

            BorrarRepresentanteDeDocumento(dbTrans, iIdExpediente, iIdDocumento, iIdRepresentante)

            'Caso Aparejadores
            If iDameIdTituloDocumento(dbTrans, iIdExpediente, iIdDocumento) = 219 Then
                ' Derived documents are handled in the same transaction as the source document, so
                ' either all representative removals are committed or all are rolled back
                ' together.
                dsDocs = DameDocumentosCreadosAPartirEncomenda(dbTrans, iIdExpediente, iIdDocumento)

                For Each drDocumento In dsDocs.Tables(0).Rows
                    If drDocumento("fecha_visado") Is DBNull.Value And drDocumento("Anulado") Is DBNull.Value Then
                        BorrarRepresentanteDeDocumento(dbTrans, iIdExpediente, drDocumento("id_documento"), iIdRepresentante)
                    End If
                Next

            End If

            ' The commit runs only after every derived document is processed; any exception before
            ' it rolls everything back.
            dbTrans.Commit()

        Catch oEx As LogSavedException
            If Not dbTrans Is Nothing Then dbTrans.Rollback()
            Throw oEx
        Catch ex As Exception
            If Not dbTrans Is Nothing Then dbTrans.Rollback()
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            item("DBCentral").CloseTransaction(dbTrans)
            item("DBCentral").CloseConnection(dbCon)
        End Try

    End Sub



    ''' <summary>
    ''' Deletes the client's link to the document, then the representatives tied to that client on
    ''' the same document, in that order. A Nothing transaction is allowed: both commands then run
    ''' with no transaction attached.
    ''' </summary>
    Public Sub BorrarEncarganteDeDocumento(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEncargante As Integer)

        Try
            Dim dbCmdSave As IDbCommand

            'Borraos el encargante
            dbCmdSave = dbCmdDeleteEncarganteDocumento(iIdExpediente, iIdDocumento, iIdEncargante)
            If Not dbTrans Is Nothing Then dbCmdSave.Transaction = dbTrans
            item("DBCentral").ExecuteQuery(dbCmdSave)

            'Borramos los representantes
            dbCmdSave = dbCmdDeleteRepresentantesEncarganteDocumento(iIdExpediente, iIdDocumento, iIdEncargante)
            If Not dbTrans Is Nothing Then dbCmdSave.Transaction = dbTrans
            item("DBCentral").ExecuteQuery(dbCmdSave)

        Catch oEx As LogSavedException
            Throw oEx
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' No transaction is attached to either delete, so the two commands are not grouped by this
    ''' call.
    ''' </summary>
    Public Sub BorrarEncarganteDeDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
                                            ByVal iIdEncargante As Integer)

        Try
            BorrarEncarganteDeDocumento(Nothing, iIdExpediente, iIdDocumento, iIdEncargante)

        Catch oEx As LogSavedException
            Throw oEx
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Removes the professional's function rows on the document, then the professional row, using
    ''' whatever transaction is given.
    ''' </summary>
    Public Sub BorrarProfesionalDeDocumento(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, _
                                            ByVal iIdDocumento As Integer, ByVal iIdProfesional As Integer)

        Try
            Dim dbCmdSave As IDbCommand

            dbCmdSave = dbCmdDeleteFuncionesDeProfesional(iIdExpediente, iIdDocumento, iIdProfesional)
            dbCmdSave.Transaction = dbTrans
            item("DBCentral").ExecuteQuery(dbCmdSave)

            'luego el profesional
            dbCmdSave = dbCmdDeleteProfesionalDocumento(iIdExpediente, iIdDocumento, iIdProfesional)
            If Not dbTrans Is Nothing Then dbCmdSave.Transaction = dbTrans
            item("DBCentral").ExecuteQuery(dbCmdSave)

        Catch oEx As LogSavedException
            Throw oEx
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub


    ''' <summary>
    ''' Runs one delete for the representative's link on this document; nothing else is removed, and
    ''' the transaction is assigned even when it is Nothing.
    ''' </summary>
    Public Sub BorrarRepresentanteDeDocumento(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, _
                                            ByVal iIdDocumento As Integer, ByVal iIdRepresentante As Integer)

        Try
            Dim dbCmdSave As IDbCommand

            dbCmdSave = dbCmdDeleteRepresentanteDocumento(iIdExpediente, iIdDocumento, iIdRepresentante)
            dbCmdSave.Transaction = dbTrans
            item("DBCentral").ExecuteQuery(dbCmdSave)

        Catch oEx As LogSavedException
            Throw oEx
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub


    ''' <summary>
    ''' Returns the folder number the next document should use, inserting a folder when a new one is
    ''' needed, all in the caller's transaction. Without TORNERA it always inserts the maximum
    ''' folder number plus one. With TORNERA it reuses the folder of the last document that is not a
    ''' complete submission, unless there is no such folder or a higher folder already exists.
    ''' </summary>
    Public Overloads Function InsertarCarpeta(ByVal dbTrans As IDbTransaction, _
                                            ByVal iIdExpediente As Integer, _
                                            ByVal sDescripcionCarpeta As String, _
                                            ByVal oAuditValues() As Object) As Integer
        Dim dbCmdSave As IDbCommand
        Dim dbCmdDocumento As IDbCommand
        Dim idCarpeta As Integer
        Try

            If Constantes.TORNERA Then
                'Primero comprobamos el último documento del expediente
                dbCmdDocumento = dbCmdSelectCarpetaUltimoDocumentoNoEnvioCompleto(iIdExpediente)
                dbCmdDocumento.Transaction = dbTrans
                ' The MAX of no folder is null: 0, so the case file's first folder is number 1.
                idCarpeta = Val(item("DBCentral").GetScalarFromQuery(dbCmdDocumento).ToString())
                dbCmdSave = dbCmdSelectMaxIdCarpeta(iIdExpediente)
                dbCmdSave.Transaction = dbTrans
                Dim iIdCarpetaMax As Integer = Val(item("DBCentral").GetScalarFromQuery(dbCmdSave).ToString())
                'si no el documento que estamos añadiendo es un envio completo, 
                'sabemos que la carpeta en la que se va a añadir es |la carpeta del útimo documento|+1
                If idCarpeta = 0 Or iIdCarpetaMax > idCarpeta Then
                    iIdCarpetaMax += 1
                    dbCmdSave = dbCmdInsertCarpeta(iIdExpediente, iIdCarpetaMax, sDescripcionCarpeta, oAuditValues)
                    dbCmdSave.Transaction = dbTrans
                    item("DBCentral").ExecuteQuery(dbCmdSave)
                    idCarpeta = iIdCarpetaMax
                End If
            Else
                'sacamos el id max
                dbCmdSave = dbCmdSelectMaxIdCarpeta(iIdExpediente)
                dbCmdSave.Transaction = dbTrans
                ' As in the TORNERA branch: the MAX of no folder is null, 0, so the first folder is number 1.
                idCarpeta = Val(item("DBCentral").GetScalarFromQuery(dbCmdSave).ToString())
                ' A Val result of 0 for a case file with no folders makes the first new folder 1.
                idCarpeta += 1
                dbCmdSave = dbCmdInsertCarpeta(iIdExpediente, idCarpeta, sDescripcionCarpeta, oAuditValues)
                dbCmdSave.Transaction = dbTrans
                item("DBCentral").ExecuteQuery(dbCmdSave)
            End If


        Catch oEx As LogSavedException
            Throw oEx
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

        ' The value is returned only on success, because every failure path throws before reaching
        ' here.
        Return idCarpeta

    End Function

    ''' <summary>
    ''' Passes -1 as the seal id to the full overload, in the same transaction.
    ''' </summary>
    Public Overloads Sub MarcarDocumentoVisado(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer _
                                    , ByVal dtFechaVisado As DateTime, ByVal iIdEntidadVisador As Integer _
                                    , ByVal oAuditValues() As Object)

        Try
            MarcarDocumentoVisado(dbTrans, iIdExpediente, iIdDocumento, dtFechaVisado, iIdEntidadVisador, -1, oAuditValues)

        Catch oEx As LogSavedException
            Throw oEx
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub


    ''' <summary>
    ''' Writes the approval date, approving entity and seal in one update within the caller's
    ''' transaction and does not commit it.
    ''' </summary>
    Public Overloads Sub MarcarDocumentoVisado(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer _
                                    , ByVal dtFechaVisado As DateTime, ByVal iIdEntidadVisador As Integer _
                                    , ByVal iIdSello As Integer, ByVal oAuditValues() As Object)
        Dim dbCmdSave As IDbCommand

        Try
            dbCmdSave = dbCmdUpdateFechaVisado(iIdExpediente, iIdDocumento, dtFechaVisado, iIdEntidadVisador, iIdSello, oAuditValues)
            dbCmdSave.Transaction = dbTrans
            item("DBCentral").ExecuteQuery(dbCmdSave)
        Catch oEx As LogSavedException
            Throw oEx
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
    ''' <summary>
    ''' Calls the five-argument command builder with -1 and runs it with no transaction attached.
    ''' </summary>
    Public Overloads Sub MarcarDocumentoVisado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer _
                                    , ByVal dtFechaVisado As DateTime _
                                    , ByVal oAuditValues() As Object)
        Dim dbCmdSave As IDbCommand

        Try
            dbCmdSave = dbCmdUpdateFechaVisado(iIdExpediente, iIdDocumento, dtFechaVisado, -1, oAuditValues)
            item("DBCentral").ExecuteQuery(dbCmdSave)
        Catch oEx As LogSavedException
            Throw oEx
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub


End Class
