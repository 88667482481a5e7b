' Adds members (colegiados) to the documents of a file (expediente) in the DBCentral database and
' removes them again, covering their function rows, history rows and firm (sociedad) member rows.
' Public entry points either open their own transaction or join a caller's, then run their inserts
' or deletes through the shared Database("DBCentral") helper. When a document's title id is 219,
' they repeat the same step on each derived document that has no fecha_visado and is not marked
' cancelled. Low-level helpers never commit; only the method that opened a transaction commits,
' rolls back and closes it. Failures reach callers as LogSavedException, and any other exception
' is logged once before being replaced. Removal also deletes provisional economic concepts in
' DBCentralNavision under a second transaction and can flag the document for resynchronisation.
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.AdministradorEvento
Imports Generic.Databases
Imports Generic.ServiceComponents
Imports Generic.Log.Server
Imports Generic.Log
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports System.Data.DataRelation
Imports System.Configuration
Imports SolteVan.ComponentesDeServidor.Procurador
Imports Generic.Reports.Server
Imports System.Web

Partial Public Class Documento
    Inherits MarshalByRefObject


#Region "Modificacion 9 de Enero de 2007"
#Region "Colegiados de Documentos"

#Region "Colegiados de Documentos"

    ''' <summary>
    ''' Adds a member to a document inside a transaction it always opens itself. The insert, the
    ''' optional equal-share recalculation and the copies on derived documents are therefore
    ''' committed together or rolled back together. oAuditValues must hold at least one element when
    ''' bPorcentajesEquitativos is True, because its first element is passed to the percentage
    ''' update.
    ''' </summary>
    Public Sub DardeAltaColegiadoDeDocumento(ByVal iIdExpediente As Integer, _
            ByVal iIdDocumento As Integer, _
            ByVal iIdColegiado As Integer, _
            ByVal sIdsFunciones As String, _
            ByVal fPorcentaje As Single, _
            ByVal iGestionCobro As Integer, _
            ByVal dTableColegiadosSociedad As DataTable, _
            ByVal iIdDelegacion As Integer, _
            ByVal bPorcentajesEquitativos As Boolean, _
            ByVal oAuditValues() As Object)
        ' dbtrans starts as Nothing so the Catch blocks can tell whether a transaction was
        ' actually opened before the failure.
        Dim dbtrans As IDbTransaction = Nothing
        Dim dbconexion As IDbConnection
        Dim arq As Arquitecto

        Try
            ' The connection is read from the transaction opened here so that the Finally block
            ' can close both.
            dbtrans = Database("DBCentral").OpenTransaction
            dbconexion = dbtrans.Connection

            'insertar el colegiado en el documento
            InsertarColegiadoDeDocumento(dbtrans, iIdExpediente, iIdDocumento, iIdColegiado, sIdsFunciones, fPorcentaje, iGestionCobro, dTableColegiadosSociedad, iIdDelegacion, oAuditValues)

            ' The recalculation runs after the insert so the new member is counted in the equal
            ' split.
            If bPorcentajesEquitativos Then
                ActualizaPorcentajeEquitativoColegiados(dbtrans, iIdExpediente, iIdDocumento, oAuditValues(0), Nothing)
            End If

            'Si se trata de una encomienda, hay que dar de alta al nuevo colegiado en los documentos creados a partir de ella.
            If Me.iDameIdTituloDocumento(dbtrans, iIdExpediente, iIdDocumento) = 219 Then
                ' The title check and the derived-document query are given the same transaction,
                ' so they see the insert made above before it is committed.
                Dim dsDocumentosEncomendados As DataSet = DameDocumentosCreadosAPartirEncomenda(dbtrans, iIdExpediente, iIdDocumento)
                For Each drRowDocumentosEncomendados As DataRow In dsDocumentosEncomendados.Tables(0).Rows
                    ' A derived document gets the member only when both fecha_visado and Anulado
                    ' are null; a row with either value set is skipped.
                    If (drRowDocumentosEncomendados.Item("fecha_visado") Is System.DBNull.Value) And (drRowDocumentosEncomendados.Item("Anulado") Is System.DBNull.Value) Then
                        Dim iIdDocumentoCreadoEncomienda As Integer = CInt(drRowDocumentosEncomendados.Item("id_documento"))

                        ' Each derived document receives the same functions, percentage, billing
                        ' value and firm table as the original, and keeps the original file id.
                        InsertarColegiadoDeDocumento(dbtrans, iIdExpediente, iIdDocumentoCreadoEncomienda, iIdColegiado, sIdsFunciones, fPorcentaje, iGestionCobro, dTableColegiadosSociedad, iIdDelegacion, oAuditValues)

                        If bPorcentajesEquitativos Then
                            ActualizaPorcentajeEquitativoColegiados(dbtrans, iIdExpediente, iIdDocumentoCreadoEncomienda, oAuditValues(0), Nothing)
                        End If
                    End If
                Next
            End If

            ' The commit comes only after every document has been processed, so a failure on any
            ' derived document also undoes the insert on the original.
            dbtrans.Commit()
        Catch ex As LogSavedException
            If dbtrans IsNot Nothing Then dbtrans.Rollback()
            Throw ex
        Catch exc As Exception
            If dbtrans IsNot Nothing Then dbtrans.Rollback()
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        Finally
            ' Finally runs on success and on failure, releasing the transaction and connection
            ' this method opened.
            Database("DBCentral").CloseTransaction(dbtrans)
            Database("DBCentral").CloseConnection(dbconexion)
            arq = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same steps as the overload above but joins dbTransGlobal when one is given. In that
    ''' case it neither commits, rolls back nor closes anything, and leaves all of that to the
    ''' caller that owns the transaction. When dbTransGlobal is Nothing, it opens, commits and
    ''' closes its own transaction exactly like the other overload.
    ''' </summary>
    Public Sub DardeAltaColegiadoDeDocumento(ByVal dbTransGlobal As IDbTransaction, _
            ByVal iIdExpediente As Integer, _
            ByVal iIdDocumento As Integer, _
            ByVal iIdColegiado As Integer, _
            ByVal sIdsFunciones As String, _
            ByVal fPorcentaje As Single, _
            ByVal iGestionCobro As Integer, _
            ByVal dTableColegiadosSociedad As DataTable, _
            ByVal iIdDelegacion As Integer, _
            ByVal bPorcentajesEquitativos As Boolean, _
            ByVal oAuditValues() As Object)
        Dim dbtrans As IDbTransaction = Nothing
        Dim dbconexion As IDbConnection
        Dim arq As Arquitecto

        Try
            ' Ownership is decided once here, and every later commit, rollback and close is
            ' guarded by the same dbTransGlobal Is Nothing test.
            If dbTransGlobal Is Nothing Then
                dbtrans = Database("DBCentral").OpenTransaction
            Else
                dbtrans = dbTransGlobal
            End If
            dbconexion = dbtrans.Connection

            'insertar el colegiado en el documento
            InsertarColegiadoDeDocumento(dbtrans, iIdExpediente, iIdDocumento, iIdColegiado, sIdsFunciones, fPorcentaje, iGestionCobro, dTableColegiadosSociedad, iIdDelegacion, oAuditValues)

            If bPorcentajesEquitativos Then
                ActualizaPorcentajeEquitativoColegiados(dbtrans, iIdExpediente, iIdDocumento, oAuditValues(0), Nothing)
            End If

            'Si se trata de una encomienda, hay que dar de alta al nuevo colegiado en los documentos creados a partir de ella.
            If Me.iDameIdTituloDocumento(dbtrans, iIdExpediente, iIdDocumento) = 219 Then
                Dim dsDocumentosEncomendados As DataSet = DameDocumentosCreadosAPartirEncomenda(dbtrans, iIdExpediente, iIdDocumento)
                For Each drRowDocumentosEncomendados As DataRow In dsDocumentosEncomendados.Tables(0).Rows
                    If (drRowDocumentosEncomendados.Item("fecha_visado") Is System.DBNull.Value) And (drRowDocumentosEncomendados.Item("Anulado") Is System.DBNull.Value) Then
                        Dim iIdDocumentoCreadoEncomienda As Integer = CInt(drRowDocumentosEncomendados.Item("id_documento"))

                        ' As in the overload without a transaction, equitable percentages
                        ' are recomputed on each derived document as well.
                        InsertarColegiadoDeDocumento(dbtrans, iIdExpediente, iIdDocumentoCreadoEncomienda, iIdColegiado, sIdsFunciones, fPorcentaje, iGestionCobro, dTableColegiadosSociedad, iIdDelegacion, oAuditValues)

                        If bPorcentajesEquitativos Then
                            ActualizaPorcentajeEquitativoColegiados(dbtrans, iIdExpediente, iIdDocumentoCreadoEncomienda, oAuditValues(0), Nothing)
                        End If
                    End If
                Next
            End If

            ' With a caller's transaction the work stays uncommitted, so the caller can combine it
            ' with other steps or undo it.
            If dbTransGlobal Is Nothing Then dbtrans.Commit()
        Catch ex As LogSavedException
            ' Inside a caller's transaction nothing is rolled back here; the exception still
            ' propagates so the caller can roll back the whole unit.
            If dbTransGlobal Is Nothing AndAlso dbtrans IsNot Nothing Then dbtrans.Rollback()
            Throw ex
        Catch exc As Exception
            If dbTransGlobal Is Nothing AndAlso dbtrans IsNot Nothing Then dbtrans.Rollback()
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        Finally
            ' A caller-owned transaction and its connection must stay open for the caller, so they
            ' are closed only when they were opened here.
            If dbTransGlobal Is Nothing Then
                Database("DBCentral").CloseTransaction(dbtrans)
                Database("DBCentral").CloseConnection(dbconexion)
            End If
            arq = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' For each comma-separated function id, writes one function row and one history row for a
    ''' member on a document, always under the caller's transaction and never committing. For
    ''' example, sIdsFunciones "2,5" gives two function inserts and two history inserts. When the
    ''' complexity date has been reached and the member's type is not 1, the list is ignored and a
    ''' single history row with the value 30 as its function argument is written instead.
    ''' </summary>
    Private Sub InsertarDocumentosFuncionesColegiado( _
        ByVal dbtrans As IDbTransaction, _
        ByVal iIdExpediente As Integer, _
        ByVal iIdDocumento As Integer, _
        ByVal iIdColegiado As Integer, _
        ByVal sIdsFunciones As String, _
        ByVal oAuditValues() As Object)

        Dim dbcommand As IDbCommand
        Dim vFunciones() As String
        Dim contador As Integer
        Dim sColumnasAuditoriaInsert As String
        Dim sColumnasAuditoriaValues As String
        Dim bCalcularComplejidadTareasPendientes As Boolean
        Dim arq As New Arquitecto

        Try
            ' The audit column names and values are built once and appended to every insert below;
            ' when the audit columns are absent, both strings stay Nothing.
            If Generic.Databases.Audit.IsAuditColumnsPresent Then
                sColumnasAuditoriaInsert = Generic.Databases.Audit.GetSqlInsertIntoStringForAuditColumns
                sColumnasAuditoriaValues = Generic.Databases.Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            ' The flag turns on once the current time reaches the date in the
            ' FechaEntradaNuevoCalculoComplejidad app setting; before that date the per-function
            ' path is used for every member. For example, with the setting one day in the past,
            ' Now is not earlier than it, so the flag becomes True.
            If Not (Now < CDate(ConfigurationSettings.AppSettings.Get("FechaEntradaNuevoCalculoComplejidad"))) Then
                bCalcularComplejidadTareasPendientes = True
            End If

            'Si no hay que calcular la complejidad o el colegiado es abogado
            If Not bCalcularComplejidadTareasPendientes Or arq.DameTipoColegiado(iIdColegiado) = 1 Then
                ' A Nothing list writes nothing. An empty string is not Nothing and splits into
                ' one empty element, so one insert pair is issued with an empty function id.
                If sIdsFunciones IsNot Nothing Then
                    'Pasar la cadena de las funciones a un array
                    vFunciones = sIdsFunciones.Split(",")
                    For contador = 0 To vFunciones.Length - 1
                        dbcommand = dbCmdInsertFuncionDeColegiado(iIdExpediente, iIdDocumento, iIdColegiado, vFunciones(contador), _
                            sColumnasAuditoriaInsert, sColumnasAuditoriaValues)
                        ' Each command is bound to the caller's transaction before it runs, so all
                        ' rows belong to the same unit of work.
                        dbcommand.Transaction = dbtrans
                        Database("DBCentral").ExecuteQuery(dbcommand)
                        'inserto el colegiado en el historico tambien
                        dbcommand = dbCmdInsertColegiadoEnHistorico(iIdExpediente, iIdDocumento, iIdColegiado, vFunciones(contador), sColumnasAuditoriaInsert, sColumnasAuditoriaValues)
                        dbcommand.Transaction = dbtrans
                        Database("DBCentral").ExecuteQuery(dbcommand)
                    Next
                End If
            Else
                'inserto el colegiado en el historico tambien
                dbcommand = dbCmdInsertColegiadoEnHistorico(iIdExpediente, iIdDocumento, iIdColegiado, 30, sColumnasAuditoriaInsert, sColumnasAuditoriaValues)
                dbcommand.Transaction = dbtrans
                Database("DBCentral").ExecuteQuery(dbcommand)
            End If


        Catch ex As LogSavedException
            Throw ex
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        Finally
            'Se deja la conexión abierta
        End Try
    End Sub

    ''' <summary>
    ''' Writes one firm-function row per comma-separated function id for a member acting within a
    ''' firm on a document. It writes no history row and does not use the date switch seen in the
    ''' other helpers. A Nothing list writes no rows.
    ''' </summary>
    Private Sub InsertarDocumentosFuncionesColegiadoEnSociedad(ByVal dbtrans As IDbTransaction, _
        ByVal iIdExpediente As Integer, _
        ByVal iIdDocumento As Integer, _
        ByVal iIdColegiadoSociedad As Integer, _
        ByVal iIdColegiado As Integer, _
        ByVal sIdsFunciones As String, _
        ByVal oAuditValues() As Object)

        Dim dbcommand As IDbCommand
        Dim vFunciones() As String
        Dim contador As Integer
        Dim sColumnasAuditoriaInsert As String
        Dim sColumnasAuditoriaValues As String

        Try
            If Generic.Databases.Audit.IsAuditColumnsPresent Then
                sColumnasAuditoriaInsert = Generic.Databases.Audit.GetSqlInsertIntoStringForAuditColumns
                sColumnasAuditoriaValues = Generic.Databases.Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            If sIdsFunciones IsNot Nothing Then
                'Pasar la cadena de las funciones a un array
                vFunciones = sIdsFunciones.Split(",")
                For contador = 0 To vFunciones.Length - 1
                    dbcommand = dbCmdInsertFuncionDeColegiadoEnSociedad(iIdExpediente, _
                        iIdDocumento, _
                        iIdColegiadoSociedad, _
                        iIdColegiado, _
                        vFunciones(contador), _
                        sColumnasAuditoriaInsert, _
                        sColumnasAuditoriaValues)
                    dbcommand.Transaction = dbtrans
                    Database("DBCentral").ExecuteQuery(dbcommand)
                Next
            End If


        Catch ex As LogSavedException
            Throw ex
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        Finally
            'Se deja la conexión abierta
        End Try
    End Sub

    ''' <summary>
    ''' Inserts one firm-member row with its percentage and signature value. Then, only when the
    ''' complexity date has been reached and a non-empty function list is given, it inserts one
    ''' firm-function row per id. dbtrans may be Nothing, in which case no transaction is set on the
    ''' member command.
    ''' </summary>
    Public Sub InsertarColegiadoSociedadDeDocumento(ByVal dbtrans As IDbTransaction, _
        ByVal iIdExpediente As Integer, _
        ByVal iIdDocumento As Integer, _
        ByVal iIdSociedad As Integer, _
        ByVal iIdColegiado As Integer, _
        ByVal fPorcentaje As Single, _
        ByVal iFirma As Integer, _
        ByVal sIdsFunciones As String, _
        ByVal oAuditValues() As Object)
        Dim dbcommand As IDbCommand
        Dim bCalcularComplejidadTareasPendientes As Boolean
        Dim ua As Audit
        Dim sColumnasAuditoriaInsert As String
        Dim sColumnasAuditoriaValues As String
        Dim vFunciones() As String
        Dim contador As Integer


        Try

            ' This is the same date switch as in InsertarDocumentosFuncionesColegiado, but here it
            ' gates the firm-function rows rather than choosing the history path.
            If Not (Now < CDate(ConfigurationSettings.AppSettings.Get("FechaEntradaNuevoCalculoComplejidad"))) Then
                bCalcularComplejidadTareasPendientes = True
            End If

            If Generic.Databases.Audit.IsAuditColumnsPresent Then
                sColumnasAuditoriaInsert = Generic.Databases.Audit.GetSqlInsertIntoStringForAuditColumns
                sColumnasAuditoriaValues = Generic.Databases.Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            dbcommand = dbCmdInsertColegiadoSociedadDeDocumento(iIdExpediente, _
                iIdDocumento, _
                iIdSociedad, _
                iIdColegiado, _
                fPorcentaje, _
                iFirma, _
                sColumnasAuditoriaInsert, _
                sColumnasAuditoriaValues)

            ' The member command is given a transaction only when one exists; the function
            ' commands below assign dbtrans directly, whatever its value.
            If dbtrans IsNot Nothing Then
                dbcommand.Transaction = dbtrans
            End If
            Database("DBCentral").ExecuteQuery(dbcommand)


            If bCalcularComplejidadTareasPendientes Then
                ' Both Nothing and "" skip the function rows here. For example, the overload that
                ' passes "" never creates firm-function rows through this branch.
                If sIdsFunciones IsNot Nothing AndAlso Not sIdsFunciones = "" Then
                    'Pasar la cadena de las funciones a un array
                    vFunciones = sIdsFunciones.Split(",")
                    For contador = 0 To vFunciones.Length - 1
                        dbcommand = dbCmdInsertFuncionDeColegiadoEnSociedad(iIdExpediente, _
                            iIdDocumento, _
                            iIdSociedad, _
                            iIdColegiado, _
                            vFunciones(contador), _
                            sColumnasAuditoriaInsert, _
                            sColumnasAuditoriaValues)
                        dbcommand.Transaction = dbtrans
                        Database("DBCentral").ExecuteQuery(dbcommand)
                    Next
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Inserts every row of the firm table as a firm member of the document, delegating each row to
    ''' InsertarColegiadoSociedadDeDocumento. Rows are read by column name, so the table needs
    ''' id_sociedad, porcentaje and Firma in either of its two shapes.
    ''' </summary>
    Public Sub InsertarColegiadosSociedadDeDocumento(ByVal dbtrans As IDbTransaction, _
        ByVal iIdExpediente As Integer, _
        ByVal iIdDocumento As Integer, _
        ByVal dTableColegiadosSociedad As DataTable, _
        ByVal sIdsFunciones As String, _
        ByVal oAuditValues() As Object)

        Try
            Dim indice As Integer

            ' When the table carries both id_colegiado_actual and ids_funciones, each row supplies
            ' its own member id and function list and sIdsFunciones is ignored. Otherwise every
            ' row uses id_colegiado together with the shared sIdsFunciones. DataTable column names
            ' match case-insensitively, so id_colegiado_Actual below finds the same column, and
            ' cell values are converted implicitly to the parameter types.
            If dTableColegiadosSociedad.Columns.Contains("id_colegiado_actual") And dTableColegiadosSociedad.Columns.Contains("ids_funciones") Then
                ' An empty table inserts nothing and raises no error.
                For indice = 0 To dTableColegiadosSociedad.Rows.Count - 1
                    InsertarColegiadoSociedadDeDocumento(dbtrans, _
                        iIdExpediente, _
                        iIdDocumento, _
                        dTableColegiadosSociedad.Rows(indice).Item("id_sociedad"), _
                        dTableColegiadosSociedad.Rows(indice).Item("id_colegiado_Actual"), _
                        dTableColegiadosSociedad.Rows(indice).Item("porcentaje"), _
                        dTableColegiadosSociedad.Rows(indice).Item("Firma"), dTableColegiadosSociedad.Rows(indice).Item("ids_funciones"), oAuditValues)
                Next
            Else
                For indice = 0 To dTableColegiadosSociedad.Rows.Count - 1
                    InsertarColegiadoSociedadDeDocumento(dbtrans, _
                        iIdExpediente, _
                        iIdDocumento, _
                        dTableColegiadosSociedad.Rows(indice).Item("id_sociedad"), _
                        dTableColegiadosSociedad.Rows(indice).Item("id_colegiado"), _
                        dTableColegiadosSociedad.Rows(indice).Item("porcentaje"), _
                        dTableColegiadosSociedad.Rows(indice).Item("Firma"), sIdsFunciones, oAuditValues)
                Next
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Shorthand that passes "" as the function list, so a table without per-row function lists
    ''' produces member rows only.
    ''' </summary>
    Public Sub InsertarColegiadosSociedadDeDocumento(ByVal dbtrans As IDbTransaction, _
        ByVal iIdExpediente As Integer, _
        ByVal iIdDocumento As Integer, _
        ByVal dTableColegiadosSociedad As DataTable, _
        ByVal oAuditValues() As Object)
        Try
            InsertarColegiadosSociedadDeDocumento(dbtrans, _
                iIdExpediente, iIdDocumento, dTableColegiadosSociedad, "", oAuditValues)
        Catch ex As LogSavedException
            Throw ex
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Shorthand that passes Nothing as the transaction, which InsertarColegiadoSociedadDeDocumento
    ''' then leaves unset on each member command.
    ''' </summary>
    Public Sub InsertarColegiadosSociedadDeDocumento(ByVal iIdExpediente As Integer, _
        ByVal iIdDocumento As Integer, _
        ByVal dTableColegiadosSociedad As DataTable, _
        ByVal oAuditValues() As Object)

        Try
            InsertarColegiadosSociedadDeDocumento(Nothing, _
                iIdExpediente, iIdDocumento, dTableColegiadosSociedad, oAuditValues)
        Catch ex As LogSavedException
            Throw ex
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Diga de baja un colegiado de un documento
    ''' </summary>
    ''' <param name="bPasarAlHistorico">Si el colegiado se da de baja porque renuncia o porque no se acepta pasará al historico, si no se hace una actualización para que no aparezca tampoco en el historico</param>
    ''' <history>
    ''' 26/07/2007	Se obtiene el id_Entidad del colegiado que se va a dar de baja y se eliminan los conceptos economicos facturables añadidos en el documento 
    '''	desde Colegios. Por lo tanto dejan de existir los conceptos facturables de los abogados con el mismo id_entidad del colegiado 
    '''	que se da de baja.
    ''' </history>
    Public Sub DarDeBajaColegiadoDeDocumento(ByVal iIdExpediente As Integer, _
        ByVal iIdDocumento As Integer, _
        ByVal iIdColegiado As Integer, _
        ByVal bPasarAlHistorico As Boolean, _
        ByVal iIdTipoBaja As Integer, _
        ByVal oAuditValues() As Object)

        ' Delegates with no caller transaction and bIgnorarResincro set to False, so the removal
        ' owns its transaction and marks the document for resynchronisation when TORNERA is off.
        Try
            DarDeBajaColegiadoDeDocumento(Nothing, iIdExpediente, iIdDocumento, iIdColegiado, bPasarAlHistorico, iIdTipoBaja, oAuditValues, False)
        Catch ex As LogSavedException
            Throw ex
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Actualiza los porcentajes equitativos de todos los colegiados de un documento
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del expediente</param>
    ''' <param name="iIdDocumento">Identificador del documento</param>
    ''' <param name="oAuditValues">Array de objetos que contiene los datos necesarios para almacenar en las columnas de auditoria </param>
    Public Sub WebCeActualizarColegiadosDeDocumentoPorcentajesEquitativos(ByVal dbtransGlobal As IDbTransaction, _
        ByVal iIdExpediente As Integer, _
        ByVal iIdDocumento As Integer, _
        ByVal oAuditValues() As Object)
        Dim dsDocumentosEncomendados As DataSet
        Dim drRowDocumentosEncomendados As DataRow

        Try
            ' dbtransGlobal is passed through unchanged and may be Nothing; this method opens,
            ' commits and closes nothing itself.
            ActualizaPorcentajeEquitativoColegiados(dbtransGlobal, iIdExpediente, iIdDocumento, oAuditValues(0), Nothing)

            'Se actualizan los porcentajes equitativos de los colegiados en los documentos creados a partir del documento
            dsDocumentosEncomendados = DameDocumentosCreadosAPartirEncomenda(dbtransGlobal, iIdExpediente, iIdDocumento)
            ' No title-219 check is made here. A derived document counts as cancelled when
            ' titulo_complementario contains "[Anulado]", not through an Anulado column. For
            ' example, a row with a null fecha_visado and a complementary title "Reforma" is
            ' updated, one titled "Reforma [Anulado]" is skipped, and a null title becomes "" and
            ' is updated.
            For Each drRowDocumentosEncomendados In dsDocumentosEncomendados.Tables(0).Rows
                If (drRowDocumentosEncomendados.Item("fecha_visado") Is System.DBNull.Value) And _
                 (drRowDocumentosEncomendados.Item("titulo_complementario").ToString.IndexOf("[Anulado]") = -1) Then
                    ' id_documento arrives as Object and is converted implicitly to the integer
                    ' parameter.
                    ActualizaPorcentajeEquitativoColegiados(dbtransGlobal, iIdExpediente, drRowDocumentosEncomendados.Item("id_documento"), oAuditValues(0), Nothing)
                End If
            Next


        Catch ex As LogSavedException
            Throw ex
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Removes a member from a document, together with its history entry, and repeats the removal
    ''' on open derived documents when the title id is 219. When TORNERA is off, it also deletes the
    ''' member's provisional economic concepts in DBCentralNavision and then flags the document for
    ''' resynchronisation. When TORNERA is on, the whole removal is skipped if
    ''' DameDocumentosEnvioCompleto returns a non-zero value. The central transaction follows the
    ''' same ownership rule as the add overload.
    ''' </summary>
    Public Sub DarDeBajaColegiadoDeDocumento(ByVal dbtransGlobal As IDbTransaction, _
        ByVal iIdExpediente As Integer, _
        ByVal iIdDocumento As Integer, _
        ByVal iIdColegiado As Integer, _
        ByVal bPasarAlHistorico As Boolean, _
        ByVal iIdTipoBaja As Integer, _
        ByVal oAuditValues() As Object, _
        Optional ByVal bIgnorarResincro As Boolean = False)
        Dim dbcommand As IDbCommand
        ' Both transactions start as Nothing so the Catch and Finally blocks act only on the ones
        ' actually opened.
        Dim dbtrans As IDbTransaction = Nothing
        Dim dbtransCentralNav As IDbTransaction = Nothing
        Dim sAuditValues As String = Nothing
        Dim dbconexion As IDbConnection
        Dim dbconexionCentralNav As IDbConnection = Nothing
        Dim iIdEntidad As Integer
        Dim resumEcon As ResumenesEconomicos
        Dim arq As Arquitecto
        Dim dtstDocumentosEncomiendaCrearDoc As DataSet
        Dim drowEncomiendaCrearDoc As DataRow

        Try
            'Si no se trata de estos colegios o si se trata de ellos, comprobar si el documento está en estado de envío completo
            If ((Not Constantes.TORNERA)) OrElse (Constantes.TORNERA And DameDocumentosEnvioCompleto(iIdExpediente, iIdDocumento) = 0) Then
                'Damos de baja el colegiado de Documento
                If Audit.IsAuditColumnsPresent Then
                    ' The audit values are built as an update fragment because, when
                    ' bPasarAlHistorico is True, the history row is updated rather than inserted;
                    ' they stay Nothing when the audit columns are absent.
                    sAuditValues = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
                End If

                If dbtransGlobal Is Nothing Then
                    dbtrans = Database("DBCentral").OpenTransaction
                    dbconexion = dbtrans.Connection
                Else
                    dbtrans = dbtransGlobal
                    dbconexion = dbtransGlobal.Connection
                End If

                ' The member's rows are removed first, in the same transaction as the history
                ' change below, so the document and its history change together.
                EliminarColegiadoDeDocumento(dbtrans, iIdExpediente, iIdDocumento, iIdColegiado)

                ' With bPasarAlHistorico True, the history row is kept and iIdTipoBaja is recorded
                ' on it; with False, the member's history rows for this document are deleted.
                If bPasarAlHistorico Then
                    dbcommand = dbCmdUpdateHistoricoColegiadosDocumento(iIdExpediente, _
                        iIdDocumento, _
                        iIdColegiado, _
                        iIdTipoBaja, _
                        sAuditValues)
                    dbcommand.Transaction = dbtrans
                Else
                    dbcommand = dbCmdDeleteColegiadosHistoExpediente(iIdExpediente, _
                        iIdDocumento, _
                        iIdColegiado)
                    dbcommand.Transaction = dbtrans
                End If
                ' Exactly one history command runs, whichever branch built it.
                Database("DBCentral").ExecuteQuery(dbcommand)

                If Constantes.TORNERA Then
                    'Se guarda el registro del colegiado dado de baja para poder recalcular los CP totales en los documentos
                    'que estén esperando a la finalización del derecho para ser calculados
                    dbcommand = dbCmdInsertEntidadDeDocumentoEliminada(iIdExpediente, iIdDocumento, _
                        iIdColegiado, Now, 1, oAuditValues(0))
                    dbcommand.Transaction = dbtrans
                    Database("DBCentral").ExecuteQuery(dbcommand)
                End If

                'Dar de baja colegiado en encomiendas creadas al generar decumento
                If Me.iDameIdTituloDocumento(dbtrans, iIdExpediente, iIdDocumento) = 219 Then
                    dtstDocumentosEncomiendaCrearDoc = DameDocumentosCreadosAPartirEncomenda(dbtrans, iIdExpediente, iIdDocumento)
                    For Each drowEncomiendaCrearDoc In dtstDocumentosEncomiendaCrearDoc.Tables(0).Rows
                        ' The filter matches the one used when adding: no fecha_visado and a null
                        ' Anulado. Only EliminarColegiadoDeDocumento runs on each matching derived
                        ' document, so no history command is issued for them.
                        If (drowEncomiendaCrearDoc.Item("fecha_visado") Is System.DBNull.Value And drowEncomiendaCrearDoc.Item("Anulado") Is System.DBNull.Value) Then
                            EliminarColegiadoDeDocumento(dbtrans, iIdExpediente, CInt(drowEncomiendaCrearDoc.Item("id_documento")), iIdColegiado)
                            If Constantes.TORNERA Then
                                'Se guarda el registro del colegiado dado de baja para poder recalcular los CP totales en los documentos
                                'que estén esperando a la finalización del derecho para ser calculados
                                dbcommand = dbCmdInsertEntidadDeDocumentoEliminada(iIdExpediente, CInt(drowEncomiendaCrearDoc.Item("id_documento")), _
                                    iIdColegiado, Now, 1, oAuditValues(0))
                                dbcommand.Transaction = dbtrans
                                Database("DBCentral").ExecuteQuery(dbcommand)
                            End If
                        End If
                    Next
                End If

                If Not Constantes.TORNERA Then
                    'Obtenemos el id_entidad del colegiado que se va a dar de baja
                    arq = New Arquitecto()
                    iIdEntidad = arq.GetIdEntidadFromIdColegiado(iIdColegiado)

                    'Eliminamos los conceptos economicos facturables del colegiado dado de baja
                    dbtransCentralNav = Database("DBCentralNavision").OpenTransaction
                    dbconexionCentralNav = dbtransCentralNav.Connection
                    resumEcon = New ResumenesEconomicos
                    ' Two passes remove the concepts where the member's entity is the destination
                    ' and where it is the issuer. For example, entity 15 gives the filters
                    ' "id_entidad_destino =15" and "id_entidad_emisora =15".
                    resumEcon.EliminaConceptosEconomicosProvisionalesEnDocumentoNav(iIdExpediente, iIdDocumento, "id_entidad_destino =" & iIdEntidad.ToString, dbtransCentralNav, dbtrans, oAuditValues(0))
                    resumEcon.EliminaConceptosEconomicosProvisionalesEnDocumentoNav(iIdExpediente, iIdDocumento, "id_entidad_emisora =" & iIdEntidad.ToString, dbtransCentralNav, dbtrans, oAuditValues(0))
                    ' The Navision transaction is committed here, before the central commit below.
                    dbtransCentralNav.Commit()

                End If

                If dbtransGlobal Is Nothing Then dbtrans.Commit()
                ' No transaction is passed to the resynchronisation call. When the central
                ' transaction is owned here, the call comes after its commit; with a caller's
                ' transaction, it runs before the caller commits.
                If (Not Constantes.TORNERA) And (Not bIgnorarResincro) Then MarcarDocumentoParaResincronizar(iIdExpediente, iIdDocumento, oAuditValues)
            End If
        Catch ex As LogSavedException
            ' The Navision transaction is rolled back only while its Connection is still set, and
            ' the central one only when it is owned here.
            If dbtransCentralNav IsNot Nothing AndAlso dbtransCentralNav.Connection IsNot Nothing Then dbtransCentralNav.Rollback()
            If dbtransGlobal Is Nothing Then If dbtrans IsNot Nothing AndAlso dbtrans.Connection IsNot Nothing Then dbtrans.Rollback()
            Throw ex
        Catch exc As Exception
            If dbtransCentralNav IsNot Nothing AndAlso dbtransCentralNav.Connection IsNot Nothing Then dbtransCentralNav.Rollback()
            If dbtransGlobal Is Nothing Then If dbtrans IsNot Nothing AndAlso dbtrans.Connection IsNot Nothing Then dbtrans.Rollback()
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        Finally
            ' Central resources are closed only when they were opened here; the Navision ones are
            ' closed whenever that transaction was opened.
            If dbtransGlobal Is Nothing Then
                If dbtrans IsNot Nothing Then
                    Database("DBCentral").CloseTransaction(dbtrans)
                    Database("DBCentral").CloseConnection(dbconexion)
                End If
            End If
            If dbtransCentralNav IsNot Nothing Then
                Database("DBCentralNavision").CloseTransaction(dbtransCentralNav)
                Database("DBCentralNavision").CloseConnection(dbconexionCentralNav)
            End If
            resumEcon = Nothing
            arq = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Borra los colegiados de todas las tablas involucradas en los documentos
    ''' </summary>
    ''' <param name="dbTrans">Transacción que se encarga de realizar la operaciones de dar de baja al colegiado de un documento</param>
    ''' <param name="iIdExpediente">Identificador del expediente</param>
    ''' <param name="iIdDocumento">Identificador del documento</param>
    ''' <param name="iIdColegiado">Identificador del colegiado</param>
    Public Sub EliminarColegiadoDeDocumento(ByVal dbTrans As IDbTransaction, _
        ByVal iIdExpediente As Integer, _
        ByVal iIdDocumento As Integer, _
        ByVal iIdColegiado As Integer)
        ' Keep this order. The function, firm-function, firm-membership and renunciation rows
        ' go first and the document's member row last. Renunciations are only removed when
        ' TORNERA is off.
        Dim dbcommand As IDbCommand

        ' Every delete joins the caller's transaction and nothing is committed here, so a failure
        ' lets the caller roll all of them back together.
        Try

            'Eliminar las funciones de los colegiados en el documento 
            dbcommand = dbCmdDeleteFuncionesDeColegiado(iIdExpediente, _
                    iIdDocumento, _
                    iIdColegiado)
            dbcommand.Transaction = dbTrans
            Database("DBCentral").ExecuteQuery(dbcommand)

            'Eliminar las funciones de colegiados en sociedades presentes en el documento
            dbcommand = dbCmdDeleteFuncionesDeColegiadoEnSociedad(iIdExpediente, _
                    iIdDocumento, _
                    iIdColegiado, _
                    -1)
            dbcommand.Transaction = dbTrans
            Database("DBCentral").ExecuteQuery(dbcommand)

            'Eliminar colegiados en sociedades del documento
            dbcommand = dbCmdDeleteColegiadosSociedadesDeDocumento(iIdExpediente, _
                iIdDocumento, _
                iIdColegiado)
            dbcommand.Transaction = dbTrans
            Database("DBCentral").ExecuteQuery(dbcommand)

            If Not Constantes.TORNERA Then
                'Se borran las renuncias a funciones mandadas para el colegiado
                dbcommand = dbCmdDeleteRenunciasFuncionesDeColegiado(iIdExpediente, iIdDocumento, iIdColegiado)
                dbcommand.Transaction = dbTrans
                Database("DBCentral").ExecuteQuery(dbcommand)
            End If

            'Eliminamos el colegiado del documento 
            dbcommand = dbCmdDeleteColegiadosDeDocumento(iIdExpediente, _
                    iIdDocumento, _
                    iIdColegiado)
            dbcommand.Transaction = dbTrans
            Database("DBCentral").ExecuteQuery(dbcommand)
        Catch ex As LogSavedException
            Throw ex
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#End Region

#End Region

End Class
