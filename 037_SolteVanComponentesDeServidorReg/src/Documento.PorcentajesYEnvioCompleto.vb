' Reads and writes document data in the central database: splitting participation shares among a
' document's members, seeding attributes, copying surfaces between documents, marking documents
' for resynchronisation, and reading documents, full-send flags and state lists. Write methods
' that take an IDbTransaction join it when one is given, and otherwise open, commit and close
' their own. CopiarSuperficies always opens its own transaction. Every method passes
' LogSavedException on unchanged, and logs any other exception before replacing it with a new
' LogSavedException, so callers see a single exception type. Reads build a command from Consultas
' and either fill a named DataSet table or fetch a scalar.
Imports System.Data
Imports Generic
Imports Generic.Databases
Imports Generic.ServiceComponents
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Log.Server
Imports Generic.WorkFlow
Imports Generic.Resources
Imports Generic.Reports
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Config
Imports SolteVan.ComponentesDeServidor.Expediente
Imports SolteVan.ComponentesDeServidor.Resources
Imports SolteVan.ComponentesDeServidor.Seguridad

Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable

    ''' <summary>
    ''' Actualiza el porcentaje que corresponde a cada colegiado de un documento.
    ''' </summary>
    ''' <param name="dbtrans">Transacción si se informa.</param>
    ''' <param name="iIdExpediente">Identificador del expediente.</param>
    ''' <param name="iIdDocumento">Identificador del documento.</param>
    ''' <param name="sUsuario">Usuario de sesión.</param>
    ''' <param name="dTableColegiados">Colegiados del documento.</param>
    ''' <remarks>10/11/2015</remarks>
    Public Sub ActualizaPorcentajeEquitativoColegiados(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sUsuario As String, Optional ByVal dTableColegiados As DataTable = Nothing)

        ' Every member of the document gets the same share, which is 100 divided by the row count.
        ' With three members each row is set to 100 / 3, about 33.33 as a Single, so the stored
        ' shares need not add up to exactly 100.
        Dim oDsColegiados As DataSet, i As Integer, oDbtrans As IDbTransaction, dbConnection As IDbConnection, _
               oDbCmd As IDbCommand, porcentajeEquitativo As Single, oAuditValues As Object(), sAuditValueString As String

        Try
            oAuditValues = New Object() {sUsuario}
            sAuditValueString = ""
            ' The audit fragment is built once and reused for every update. Without audit columns
            ' it stays empty.
            If Audit.IsAuditColumnsPresent() Then sAuditValueString = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)

            ' Without a table, the members are read with the caller's transaction, which may be
            ' Nothing here, because this method's own transaction is opened only afterwards.
            If dTableColegiados Is Nothing Then dTableColegiados = DameColegiadosDeDocumento(dbtrans, iIdExpediente, iIdDocumento).Tables(0)

            ' Cálculo del porcentaje equitativo.
            porcentajeEquitativo = 100 / dTableColegiados.Rows.Count

            ' A transaction from the caller is only joined, and committing, rolling back and
            ' closing are left to that caller. When none is given, the method opens, commits and
            ' closes its own.
            If dbtrans Is Nothing Then
                oDbtrans = Database("DBCentral").OpenTransaction()
            Else
                oDbtrans = dbtrans
            End If

            ' The connection is kept so the Finally block can close it together with the
            ' transaction opened here.
            dbConnection = oDbtrans.Connection

            ' An empty table makes this loop write nothing.
            For i = 0 To dTableColegiados.Rows.Count - 1
                'Ayuda provisional para aux migración Tend
                Dim iIdColegiado As Integer
                ' Member tables may name the id column either id_colegiado or id_colegiado_actual.
                ' The first name wins when both are present.
                If dTableColegiados.Columns.Contains("id_colegiado") Then
                    iIdColegiado = dTableColegiados.Rows(i).Item("id_colegiado")
                Else
                    iIdColegiado = dTableColegiados.Rows(i).Item("id_colegiado_actual")
                End If
                oDbCmd = Consultas.dbCmdUpdatePorcentajeColegiado(iIdExpediente, iIdDocumento, iIdColegiado, porcentajeEquitativo, sAuditValueString)

                ' Every update runs in the same transaction, so all the shares commit or roll back
                ' together.
                oDbCmd.Transaction = oDbtrans
                Database("DBCentral").ExecuteQuery(oDbCmd)
            Next

            If dbtrans Is Nothing Then oDbtrans.Commit()

        Catch exSaved As LogSavedException

            If dbtrans Is Nothing Then
                ' Only a transaction opened here is rolled back. A caller's transaction is left
                ' for the caller to undo.
                If Not oDbtrans Is Nothing Then oDbtrans.Rollback()
            End If
            Throw exSaved

        Catch ex As Exception

            If dbtrans Is Nothing Then
                If Not oDbtrans Is Nothing Then oDbtrans.Rollback()
            End If
            ' The error is logged once here and replaced by a bare LogSavedException, which the
            ' methods in this file pass on without logging it again.
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

            ' Resources are released only when this method created them.
            If dbtrans Is Nothing Then
                Database("DBCentral").CloseTransaction(oDbtrans)
                Database("DBCentral").CloseConnection(dbConnection)
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Actualiza el porcentaje que corresponde a cada colegiado de un documento.
    ''' </summary>
    ''' <param name="dbtrans">Transacción si se informa.</param>
    ''' <param name="iIdExpediente">Identificador del expediente.</param>
    ''' <param name="iIdDocumento">Identificador del documento.</param>
    ''' <param name="dTableColegiados">Tabla con los identificadores de los colegiados.</param>
    ''' <param name="sUsuario">Usuario de sesión.</param>
    Public Sub ActualizaPorcentajeColegiados(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal dTableColegiados As DataTable, ByVal sUsuario As String)

        ' Unlike the equal split, each share comes from the row's porcentaje column. The table
        ' must therefore carry id_tipo_colegiado, id_sociedad, id_colegiado and porcentaje.
        Dim i As Integer, oDbtrans As IDbTransaction, dbConnection As IDbConnection, _
               oDbCmd As IDbCommand, oAuditValues As Object(), sAuditValueString As String

        Try
            oAuditValues = New Object() {sUsuario}
            sAuditValueString = ""
            If Audit.IsAuditColumnsPresent() Then sAuditValueString = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)

            ' The same ownership rule applies as in the equal split: join a given transaction,
            ' otherwise open and finish one here.
            If dbtrans Is Nothing Then
                oDbtrans = Database("DBCentral").OpenTransaction()
            Else
                oDbtrans = dbtrans
            End If

            dbConnection = oDbtrans.Connection

            For i = 0 To dTableColegiados.Rows.Count - 1
                ' And binds tighter than OrElse, so a row is written when its type is 1 with
                ' id_sociedad 0, or when its type is above 1. For example, type 1 with id_sociedad
                ' 7 is skipped and keeps its previous share, and any type below 1 is skipped too.
                If dTableColegiados.Rows(i).Item("id_tipo_colegiado") = 1 And dTableColegiados.Rows(i).Item("id_sociedad") = 0 OrElse dTableColegiados.Rows(i).Item("id_tipo_colegiado") > 1 Then
                    oDbCmd = Consultas.dbCmdUpdatePorcentajeColegiado(iIdExpediente, iIdDocumento, dTableColegiados.Rows(i).Item("id_colegiado"), dTableColegiados.Rows(i).Item("porcentaje"), sAuditValueString)
                    oDbCmd.Transaction = oDbtrans
                    Database("DBCentral").ExecuteQuery(oDbCmd)
                End If
            Next

            If dbtrans Is Nothing Then oDbtrans.Commit()

        Catch exSaved As LogSavedException

            If dbtrans Is Nothing Then
                If Not oDbtrans Is Nothing Then oDbtrans.Rollback()
            End If
            Throw exSaved

        Catch ex As Exception

            If dbtrans Is Nothing Then
                If Not oDbtrans Is Nothing Then oDbtrans.Rollback()
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

            If dbtrans Is Nothing Then
                Database("DBCentral").CloseTransaction(oDbtrans)
                Database("DBCentral").CloseConnection(dbConnection)
            End If

        End Try

    End Sub


    ''' <summary>
    ''' Inserta los atributos de un nuevo documento empleando los vigentes en el momento de la inserción
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del expediente</param>
    ''' <param name="iIdDocumento">Identificador del documento</param>
    ''' <param name="iIdTipoDocumentoTitulo">Identificador del tipo de documento que reserva el TITULO</param>
    ''' <param name="dbtrans">Transacción si se informa</param>
    ''' <param name="oAuditValues">Datos de auditoría</param>
    ''' <remarks>Hay que estudiar una forma de controlar esto, porque la vigencia en el momento de la inserción no significa nada, la variable podia ser la fecha de modificación del documento en la aplicación (sin guardarla en bd)</remarks>
    Private Sub InicializaAtributosDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer _
                                             , ByVal iIdTipoDocumentoTitulo As Integer, ByVal dbtrans As IDbTransaction, ByVal oAuditValues As Object())
        ' Reads the attributes currently in force and inserts those that apply to the given title
        ' type for the new document. Each insert joins dbtrans when one is given.
        Dim dbCmd As IDbCommand
        Try

            Dim ds As New DataSet
            dbCmd = Consultas.dbCmdSelectAtributosDocumentoVigentes
            Database("DBCentral").GetDataSetFromQuery(dbCmd, ds, "Atributos")


            Dim i As Integer
            With ds.Tables("atributos")
                For i = 0 To .Rows.Count - 1
                    ' The double negation reduces to this: insert when
                    ' Ids_Tipos_Titulos_Documentos_Afectados is null or empty, or when the list,
                    ' with a comma put in front, contains the title id wrapped in commas. For
                    ' title 5, the list "3,5," becomes ",3,5," and matches ",5,", while "15,2,"
                    ' becomes ",15,2," and does not match.
                    If (Not (.Rows(i)("Ids_Tipos_Titulos_Documentos_Afectados") IsNot DBNull.Value AndAlso _
                        (.Rows(i)("Ids_Tipos_Titulos_Documentos_Afectados") Is DBNull.Value OrElse Not .Rows(i)("Ids_Tipos_Titulos_Documentos_Afectados") = "")) OrElse _
                            Not ("," & .Rows(i)("Ids_Tipos_Titulos_Documentos_Afectados").ToString()).IndexOf("," & iIdTipoDocumentoTitulo.ToString() + ",") = -1) Then
                        dbCmd = Consultas.dbCmdInsertAtributosDocumento(iIdExpediente, iIdDocumento, ds.Tables("atributos").Rows(i)("Id_Atributo") _
                                                            , IIf(ds.Tables("atributos").Rows(i)("Valor") Is DBNull.Value, "", ds.Tables("atributos").Rows(i)("Valor")), oAuditValues)
                        If Not dbtrans Is Nothing Then dbCmd.Transaction = dbtrans
                        Database("DBCentral").ExecuteQuery(dbCmd)
                    End If
                Next
            End With

        Catch expLog As LogSavedException

            Throw expLog

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Copia las superficies de transformación de un documento vigente al documento que desea anexar sup aut
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del expediente</param>
    ''' <param name="iIdDocumento">Identificador del documento</param>
    ''' <param name="ArrayListDocumentos">Lista de tipos de documentos con nº de documentos</param>
    ''' <param name="bAnexando">indica si se está anexando documentos o solo sincronizando</param>
    Public Sub CopiarSuperficies(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
                                 ByVal ArrayListDocumentos As ArrayList, ByVal bAnexando As Boolean, _
                                 ByVal bNegativas As Boolean, ByVal oAuditValues As Object())
        ' Copies surfaces and technical-supervision surfaces from each listed source document into
        ' the target. Everything runs in one transaction that this method always opens itself, so
        ' a failure in any source leaves the target unchanged.
        Dim i As Integer, j As Integer, i_Id_Superficie As Integer, i_Planta As Integer, i_Id_Tipo_Planta As Integer, _
            i_Id_Tipo_Superficie As Integer, i_Id_Coeficiente_Uso_Ct As Integer, i_Id_Coeficiente_Uso_Cu As Integer, _
            i_Numero_Plantas As Integer, d_Ct As Double, d_Cu As Double, d_Superficie As Double
        Dim ds As New DataSet
        Dim dbTrans As IDbTransaction
        Dim dbConexion As IDbConnection

        Try
            dbTrans = Database("DBCentral").OpenTransaction
            dbConexion = dbTrans.Connection

            ' When only synchronising, the target's existing supervision and baremar surfaces are
            ' deleted first, so the copy replaces them. When annexing, the copies are added to
            ' what is already there.
            If Not bAnexando Then
                EliminarSuperficiesSupervisionTecnicaDocumento(dbTrans, iIdExpediente, iIdDocumento, oAuditValues)
                EliminarSuperficiesBaremarDocumento(dbTrans, iIdExpediente, iIdDocumento, oAuditValues)
            End If

            For i = 0 To ArrayListDocumentos.Count - 1

                ' Each list entry is indexed with 0 and 1, and those two values become the first
                ' two arguments of the read, which runs inside the same transaction.
                ds = DameSuperficiesDeDocumento(ArrayListDocumentos(i)(0), ArrayListDocumentos(i)(1), dbTrans)

                ' A Nothing result skips that entry.
                If Not ds Is Nothing Then
                    Dim dtSupervisionTecnica As DataTable
                    If ds.Tables("Superficies").Rows.Count > 0 Then
                        For j = 0 To ds.Tables("Superficies").Rows.Count - 1
                            ' Every field is read by implicit conversion, so a null in any of
                            ' these columns fails the conversion and aborts the whole copy.
                            i_Id_Superficie = ds.Tables("Superficies").Rows(j)("Id_Superficie")
                            i_Planta = ds.Tables("Superficies").Rows(j)("Planta")
                            i_Id_Tipo_Planta = ds.Tables("Superficies").Rows(j)("Id_Tipo_Planta")
                            i_Id_Tipo_Superficie = ds.Tables("Superficies").Rows(j)("Id_Tipo_Superficie")
                            i_Id_Coeficiente_Uso_Ct = ds.Tables("Superficies").Rows(j)("Id_Coeficiente_Uso_Ct")
                            d_Ct = ds.Tables("Superficies").Rows(j)("Ct")
                            i_Id_Coeficiente_Uso_Cu = ds.Tables("Superficies").Rows(j)("Id_Coeficiente_Uso_Cu")
                            d_Cu = ds.Tables("Superficies").Rows(j)("Cu")
                            i_Numero_Plantas = ds.Tables("Superficies").Rows(j)("Numero_Plantas")
                            d_Superficie = ds.Tables("Superficies").Rows(j)("Superficie")

                            'Miramos si se copiarán con valores positivos o negativos
                            If bNegativas Then
                                ' Only positive areas are flipped: 120.5 becomes -120.5, while -30
                                ' and 0 are kept. A value that is already negative is never turned
                                ' back positive.
                                d_Superficie = IIf(d_Superficie > 0, -1 * d_Superficie, d_Superficie)
                            End If
                            GuardarSuperficieDeDocumento(dbTrans, iIdExpediente, iIdDocumento, i_Planta, i_Id_Tipo_Planta, i_Id_Tipo_Superficie, i_Id_Coeficiente_Uso_Ct, _
                                New Number(d_Ct), i_Id_Coeficiente_Uso_Cu, New Number(d_Cu), i_Numero_Plantas, New Number(d_Superficie), oAuditValues)
                        Next

                    End If
                    ' Supervision rows of a source are handled after its main surfaces, with the
                    ' same sign rule.
                    dtSupervisionTecnica = ds.Tables("SuperficiesSupervisionTecnica").Copy
                    If dtSupervisionTecnica.Rows.Count > 0 Then
                        Dim o_DatosTecnicos As DatosTecnicos = New DatosTecnicos
                        For j = 0 To dtSupervisionTecnica.Rows.Count - 1
                            d_Superficie = dtSupervisionTecnica.Rows(j)("Superficie")
                            If bNegativas Then
                                d_Superficie = IIf(d_Superficie > 0, -1 * d_Superficie, d_Superficie)
                            End If
                            ' The two zero arguments are passed as they stand, the first audit
                            ' value is passed as the user, and the insert joins dbTrans.
                            o_DatosTecnicos.InsertarSuperficieSupervisionTecnica(iIdExpediente, iIdDocumento, dtSupervisionTecnica.Rows(j)("Nivel"), 0, 0, _
                                                                                 dtSupervisionTecnica.Rows(j)("Id_Tipo_Planta"), dtSupervisionTecnica.Rows(j)("Id_Fila_Transformacion"), _
                                                                                 dtSupervisionTecnica.Rows(j)("Numero_Plantas"), dtSupervisionTecnica.Rows(j)("Id_Uso"), _
                                                                                 d_Superficie, oAuditValues(0), dbTrans)
                        Next
                        o_DatosTecnicos = Nothing
                    End If
                End If
            Next

            ' The commit comes only after every source is copied, which makes the copy
            ' all-or-nothing.
            dbTrans.Commit()

        Catch expLog As LogSavedException
            ' Rollback is attempted only while the transaction still holds a connection. An
            ' ADO.NET transaction gives up its connection once it has been committed or rolled
            ' back.
            If Not dbTrans Is Nothing Then
                If Not dbTrans.Connection Is Nothing Then
                    dbTrans.Rollback()
                End If
            End If
            Throw expLog
        Catch ex As Exception
            If Not dbTrans Is Nothing Then
                If Not dbTrans.Connection Is Nothing Then
                    dbTrans.Rollback()
                End If
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Closing runs in every case, since this method always owns the transaction.
            Database("DBCentral").CloseTransaction(dbTrans)
            Database("DBCentral").CloseConnection(dbConexion)
        End Try

    End Sub

    ''' <summary>
    ''' Builds a one-row table with state 0, the current time and no member (DBNull), and hands it
    ''' to ActualizaDocumentosResincronizacion. The other two overloads differ only in the member
    ''' and date they put in that row.
    ''' </summary>
    Public Sub MarcarDocumentoParaResincronizar(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
                                                ByVal oAuditValues As Object)
        Dim dTableaActualizar As DataTable

        Try
            dTableaActualizar = New DataTable
            ' Columns added without a type become String columns in a DataTable, so the ids and
            ' the state are held as text. Only Fecha_marcado is typed, as DateTime.
            dTableaActualizar.Columns.Add("Id_Expediente")
            dTableaActualizar.Columns.Add("Id_Documento")
            dTableaActualizar.Columns.Add("id_estado_resincronizacion")
            dTableaActualizar.Columns.Add("Fecha_marcado", Type.GetType("System.DateTime"))
            dTableaActualizar.Columns.Add("Id_colegiado")

            ' Values follow the column order: expediente, document, state 0, date, member.
            dTableaActualizar.Rows.Add(iIdExpediente, iIdDocumento, 0, Now, DBNull.Value)

            ActualizaDocumentosResincronizacion(dTableaActualizar, oAuditValues)

        Catch expLog As LogSavedException
            ' An already logged exception from the resynchronisation update passes through as it
            ' is.
            Throw expLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dTableaActualizar = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Same as the first overload, but the row records which member is marked.
    ''' </summary>
    Public Sub MarcarDocumentoParaResincronizar(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
                                               ByVal iIdColegiado As Integer, ByVal oAuditValues As Object)
        Dim dTable As DataTable

        Try
            dTable = New DataTable
            dTable.Columns.Add("Id_Expediente")
            dTable.Columns.Add("Id_Documento")
            dTable.Columns.Add("id_estado_resincronizacion")
            dTable.Columns.Add("Fecha_marcado", Type.GetType("System.DateTime"))
            dTable.Columns.Add("Id_colegiado")

            ' The member id fills the last column, where the first overload puts DBNull.
            dTable.Rows.Add(iIdExpediente, iIdDocumento, 0, Now, iIdColegiado)

            ActualizaDocumentosResincronizacion(dTable, oAuditValues)

        Catch expLog As LogSavedException
            Throw expLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dTable = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' The caller supplies the marking date instead of Now, and the member as well.
    ''' </summary>
    Public Sub MarcarDocumentoParaResincronizar(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
                                               ByVal iIdColegiado As Integer, ByVal dtFechaMarcado As DateTime, _
                                               ByVal oAuditValues As Object)
        Dim dTable As DataTable

        Try
            dTable = New DataTable
            dTable.Columns.Add("Id_Expediente")
            dTable.Columns.Add("Id_Documento")
            dTable.Columns.Add("id_estado_resincronizacion")
            dTable.Columns.Add("Fecha_marcado", Type.GetType("System.DateTime"))
            dTable.Columns.Add("Id_colegiado")

            ' The caller's date is stored unchanged in the DateTime column.
            dTable.Rows.Add(iIdExpediente, iIdDocumento, 0, dtFechaMarcado, iIdColegiado)

            ActualizaDocumentosResincronizacion(dTable, oAuditValues)

        Catch expLog As LogSavedException
            Throw expLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dTable = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' The function name doubles as the result variable, so the DataSet created here, holding the
    ''' Documentos table, is what is returned.
    ''' </summary>
    Public Function DameDocumentosDeExpediente(ByVal iIdExpediente As Integer) As DataSet
        Dim dbCmd As IDbCommand

        Try
            DameDocumentosDeExpediente = New DataSet
            dbCmd = Consultas.dbCmdSelectTablaDocumentosDeExpediente(iIdExpediente)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, DameDocumentosDeExpediente, "Documentos")

        Catch expLog As LogSavedException
            Throw expLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' The full-send filter value goes to the query as given, across all expedientes.
    ''' </summary>
    Public Function DameTodosDocumentosConEnvioCompleto(ByVal sEnvioCompleto As String) As DataSet
        Dim dbCmd As IDbCommand

        Try
            DameTodosDocumentosConEnvioCompleto = New DataSet
            dbCmd = Consultas.dbCmdSelectTodosDocumentosConEnvioCompleto(sEnvioCompleto)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, DameTodosDocumentosConEnvioCompleto, "Documentos")

        Catch expLog As LogSavedException
            Throw expLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Same read as above, limited to one expediente.
    ''' </summary>
    Public Function DameDocumentosConEnvioCompleto(ByVal iIdExpediente As Integer, ByVal sEnvioCompleto As String) As DataSet
        Dim dbCmd As IDbCommand

        Try
            DameDocumentosConEnvioCompleto = New DataSet
            dbCmd = Consultas.dbCmdSelectDocumentosConEnvioCompleto(iIdExpediente, sEnvioCompleto)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, DameDocumentosConEnvioCompleto, "Documentos")

        Catch expLog As LogSavedException
            Throw expLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' The scalar is converted to Integer on return. A value that cannot convert is logged and
    ''' comes back as LogSavedException.
    ''' </summary>
    Public Function DameDocumentosEnvioCompleto(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Integer
        Dim dbCmd As IDbCommand

        Try
            dbCmd = Consultas.dbCmdSelectDocumentoEnvioCompleto(iIdExpediente, iIdDocumento)
            Return Database("DBCentral").GetScalarFromQuery(dbCmd)
        Catch expLog As LogSavedException
            Throw expLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Shorthand for the two-argument overload with the filter value "1".
    ''' </summary>
    Public Function DameDocumentosConEnvioCompleto(ByVal iIdExpediente As Integer) As DataSet
        Try
            Return DameDocumentosConEnvioCompleto(iIdExpediente, "1")
        Catch expLog As LogSavedException
            Throw expLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' The cut-off date goes straight to the query. The result is filled into a Documentos table
    ''' like the other document reads.
    ''' </summary>
    Public Function DameDocumentosConEnvioCompletoDeDocumentosConTituloObsoletoEnTramite(ByVal dtFechaEntradaNuevoCalculo As DateTime) As DataSet
        Dim dbCmd As IDbCommand

        Try
            DameDocumentosConEnvioCompletoDeDocumentosConTituloObsoletoEnTramite = New DataSet
            dbCmd = Consultas.dbCmdSelectDocumentosEnvioCompletoConTituloObsoletoEnTramite(dtFechaEntradaNuevoCalculo)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, DameDocumentosConEnvioCompletoDeDocumentosConTituloObsoletoEnTramite, "Documentos")

        Catch expLog As LogSavedException
            Throw expLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Devuelve un campo de una tabla aplicando un filtro fácil
    ''' </summary>
    ''' <param name="dbtrans">Transaccion si se informa</param>
    ''' <param name="sTable">Tabla de la que se obtiene el valor</param>
    ''' <param name="sField">Campo que se desea obtener</param>
    ''' <param name="sFilter">Filtro </param>
    Public Function GetScalarFromTable(ByVal dbtrans As IDbTransaction, ByVal sTable As String, ByVal sField As String, ByVal sFilter As String) As Date

        ' The result is always converted with CDate, so the requested field must hold something
        ' convertible to a date. Anything else is logged and surfaces as LogSavedException.
        Dim dbCmd As IDbCommand
        Try
            dbCmd = Consultas.dbCmdSelectValueFromTableWithFilter(sTable, sField, sFilter)
            ' A Nothing transaction here runs the query outside any transaction.
            dbCmd.Transaction = dbtrans
            Return CDate(Database("DBCentral").GetScalarFromQuery(dbCmd))
        Catch expLog As LogSavedException
            Throw expLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' The arguments reach the query as expediente, then document, which is the reverse of this
    ''' method's parameter order.
    ''' </summary>
    Public Function DameEstadosDocumentoBarraProgreso(ByVal iIdDocumento As Integer, ByVal iIdExpediente As Integer, ByVal iIdioma As Integer) As DataTable

        Dim dbCmd As IDbCommand
        Try

            Dim oDataSet As New DataSet
            dbCmd = Consultas.dbCmdSelectEstadosDocumentoBarraProgreso(iIdExpediente, iIdDocumento, iIdioma)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, oDataSet, "Documento")
            ' The key on id_Estado_Documento lets callers look up a state with Rows.Find. A result
            ' with a repeated state id fails here and is logged.
            oDataSet.Tables("Documento").PrimaryKey = New DataColumn() {oDataSet.Tables("Documento").Columns("id_Estado_Documento")}
            Return oDataSet.Tables("Documento")

        Catch expLog As LogSavedException
            Throw expLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Reads every progress-bar state for a language and returns the whole DataSet, not just the
    ''' table.
    ''' </summary>
    Public Function DameTodosEstadosBarraProgreso(ByVal iIdioma As Integer) As DataSet
        Dim dbCmd As IDbCommand
        Try

            Dim oDataSet As New DataSet
            dbCmd = Consultas.dbCmdSelectTodosEstadosDocumentoBarraProgreso(iIdioma)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, oDataSet, "Documento")
            ' The same primary key is set as in the per-document read, so both results support
            ' lookup by state id.
            oDataSet.Tables("Documento").PrimaryKey = New DataColumn() {oDataSet.Tables("Documento").Columns("id_Estado_Documento")}
            Return oDataSet

        Catch expLog As LogSavedException
            Throw expLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
        End Try
    End Function

    Public Function DameEstadosDocumento(ByVal iIdDocumento As Integer, ByVal iIdExpediente As Integer, ByVal iIdioma As Integer) As DataTable
        Try
            ' Delegates to the overload below with no transaction.
            Return DameEstadosDocumento(Nothing, iIdDocumento, iIdExpediente, iIdioma)
        Catch expLog As LogSavedException
            Throw expLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Unlike the progress-bar reads, this passes the document id to the query before the
    ''' expediente id, and sets no primary key on the result.
    ''' </summary>
    Public Function DameEstadosDocumento(ByVal dbtrans As IDbTransaction, ByVal iIdDocumento As Integer, ByVal iIdExpediente As Integer, ByVal iIdioma As Integer) As DataTable

        Dim dbCmd As IDbCommand
        Try

            Dim oDataSet As New DataSet
            dbCmd = Consultas.dbCmdSelectEstadosDocumento(iIdDocumento, iIdExpediente, iIdioma)
            ' Setting the caller's transaction lets this read see uncommitted changes made in that
            ' transaction.
            dbCmd.Transaction = dbtrans
            Database("DBCentral").GetDataSetFromQuery(dbCmd, oDataSet, "Documento")
            Return oDataSet.Tables("Documento")

        Catch expLog As LogSavedException
            Throw expLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
        End Try
    End Function
End Class
