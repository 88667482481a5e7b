' Creates new documents inside an expediente on the DBCentral database, keeps a per-expediente
' document sequence row in step with the documents that exist, and adds colegiados to a document.
' The two sequence methods lock this instance and run a serializable transaction. Each reads the
' stored sequence and the highest document number below 200, then moves the sequence back after a
' deletion or forward to hand out a new number. GuardarDocumentoNuevo and
' GuardarDocumentoNuevoLOLI share one flow: resolve delegations, take numbers from database
' sequences, create the folder, insert the document with its side rows and entrega, commit, and
' only then start the workflow through OperacionesAltaDocumento. Much of the behaviour branches on
' Constantes.TORNERA, and errors are logged once and rethrown as LogSavedException, which callers
' pass on unchanged.
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Generic.ServiceComponents
Imports Generic.Log
Imports System.Data.SqlClient
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports Generic.Databases
Imports Generic.WorkFlow
Imports ZipForge
Imports Generic.Resources
Imports Generic.Reports
Imports SolteVan.ComponentesDeServidor.GestionEconomica

Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable

#Region "Referentes a la entrega de documentos"

#Region "Db"

    ''' <summary>
    ''' Moves the stored sequence back by one after a deletion. It does so only when the deleted
    ''' number equals the current sequence and no document numbered below 200 reaches the deleted
    ''' number. Example: sequence 7, deleted 7, highest remaining 6 stores and returns 6. With
    ''' sequence 8 and deleted 7 nothing is written and 0 is returned, as it is whenever the rewind
    ''' is skipped.
    ''' </summary>
    Public Function GetPreviousSequenceDocumentoEnExpediente(ByVal iIdExpediente As Integer, ByVal iNumDocEliminado As Byte, _
                                                         ByVal sLog As String, ByVal sUsuario As String) _
                                                    As Integer
        Dim iNumDocSiguienteEnExpediente As Integer
        Dim iNumDocMaxExpediente As Integer
        Dim dbCmd As IDbCommand = Nothing
        Dim dbCmdUpdate As IDbCommand = Nothing
        Dim dbTrans As IDbTransaction
        Dim dbConn As IDbConnection
        Dim sQuery As String
        Dim iSequence As Integer = 0
        Try
            ' The lock on the instance plus Serializable isolation keeps this read-compare-write
            ' from interleaving with other sequence calls on this object or with other
            ' transactions.
            SyncLock Me
                dbTrans = Database.Item("DBCentral").OpenTransaction(IsolationLevel.Serializable)
                dbConn = dbTrans.Connection

                dbCmd = Consultas.dbCmdSelectCurrentSequenceDocumentoEnExpediente(iIdExpediente)
                dbCmd.Transaction = dbTrans
                iNumDocSiguienteEnExpediente = Database.Item("DBCentral").GetScalarFromQuery(dbCmd)

                If iNumDocSiguienteEnExpediente = iNumDocEliminado Then
                    ' Only document numbers below 200 count as the highest existing number;
                    ' iIdExpediente is an Integer, so the concatenation only ever inserts digits.
                    sQuery = "select max(id_Documento) from documentos where id_expediente=" & iIdExpediente.ToString & " And id_Documento<" & 200
                    dbCmd = Database.Item("DBCentral").NewCommand(sQuery)
                    dbCmd.Transaction = dbTrans
                    iNumDocMaxExpediente = Database.Item("DBCentral").GetScalarFromQuery(dbCmd)

                    ' A highest number below the deleted one means the deleted document was the
                    ' last, so its number can be handed out again.
                    If iNumDocMaxExpediente < iNumDocEliminado Then 'No existe ningún doc eliminado en el cliente.
                        iSequence = iNumDocEliminado - 1

                        dbCmdUpdate = Consultas.dbCmdUpdateSequenceDocumentoEnExpediente(iIdExpediente, iSequence, sLog, sUsuario)
                        dbCmdUpdate.Transaction = dbTrans
                        Database.Item("DBCentral").ExecuteQuery(dbCmdUpdate)
                    End If
                End If

                dbTrans.Commit()
            End SyncLock
        Catch ex As LogSavedException
            ' LogSavedException means the error was already logged, so only the rollback is done
            ' before rethrowing it unchanged.
            If Not dbTrans Is Nothing Then dbTrans.Rollback()

            Throw ex
        Catch ex As Exception
            ' Other errors are logged with the expediente id, rolled back, and replaced by
            ' LogSavedException so callers further up do not log them a second time.
            Server.LogServer.SaveErrorInLogFile(ex, iIdExpediente)
            If Not dbTrans Is Nothing Then dbTrans.Rollback()

            Throw New LogSavedException
        Finally
            ' dbCmd holds only the last command assigned to it, so this disposes that one; the
            ' update command is disposed separately below.
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            If Not dbCmdUpdate Is Nothing Then
                dbCmdUpdate.Dispose()
                dbCmdUpdate = Nothing
            End If

            ' Transaction and connection are closed here on every path, after the Commit or
            ' Rollback already done in the Try or Catch.
            Database.Item("DBCentral").CloseTransaction(dbTrans)
            Database.Item("DBCentral").CloseConnection(dbConn)
        End Try
        Return iSequence
    End Function

    ''' <summary>
    ''' Reserves and stores the next document number for an expediente and returns it. The candidate
    ''' is the stored sequence plus one, or 1 when the highest existing number below 200 is 0. The
    ''' client's proposed number replaces it when larger, and the result is then pushed past the
    ''' highest existing number. Example: stored 4, highest 6, client 3 gives 5, stays 5, then
    ''' becomes 7; highest 0 with client 3 gives 1, then 3.
    ''' </summary>
    Public Function GetNextSequenceDocumentoEnExpediente(ByVal iIdExpediente As Integer, ByVal iNumDocSiguienteEnCliente As Byte, _
                                                         ByVal sLog As String, ByVal sUsuario As String) _
                                                    As Integer
        Dim iNumDocSiguienteEnExpediente As Integer
        Dim iNumDocMaxExpediente As Integer = 0
        Dim dbCmd As IDbCommand = Nothing
        Dim dbCmdUpdate As IDbCommand = Nothing
        Dim dbCmdInsert As IDbCommand
        Dim dbTrans As IDbTransaction
        Dim dbConn As IDbConnection

        Dim iNumFilasAfectadas As Byte
        Dim sQuery As String
        Try
            ' A non-positive id leaves the Try at once; the Finally still runs and the method
            ' returns 0 without reading or writing the sequence.
            If Not iIdExpediente > 0 Then Exit Try
            SyncLock Me
                dbTrans = Database.Item("DBCentral").OpenTransaction(IsolationLevel.Serializable)
                dbConn = dbTrans.Connection

                dbCmd = Consultas.dbCmdSelectCurrentSequenceDocumentoEnExpediente(iIdExpediente)
                dbCmd.Transaction = dbTrans
                iNumDocSiguienteEnExpediente = Database.Item("DBCentral").GetScalarFromQuery(dbCmd)


                sQuery = "Select MAX(id_documento) From documentos Where id_expediente = " & iIdExpediente & " And id_documento < " & 200
                dbCmd = Database.Item("DBCentral").NewCommand(sQuery)
                dbCmd.Transaction = dbTrans
                iNumDocMaxExpediente = Database.Item("DBCentral").GetScalarFromQuery(dbCmd)
                ' A highest number of 0 is taken as an empty expediente, so the stored sequence is
                ' ignored and numbering starts at 1.
                If iNumDocMaxExpediente = 0 Then '(si es el 1er elemento)
                    iNumDocSiguienteEnExpediente = 1
                Else
                    iNumDocSiguienteEnExpediente += 1
                End If

                ' The client's number wins when higher, so a number the client already holds is
                ' not replaced by a lower one.
                If iNumDocSiguienteEnCliente > iNumDocSiguienteEnExpediente Then iNumDocSiguienteEnExpediente = iNumDocSiguienteEnCliente

                ' Last guard, so the returned number is never one already used by an existing
                ' document below 200.
                If iNumDocMaxExpediente >= iNumDocSiguienteEnExpediente Then iNumDocSiguienteEnExpediente = iNumDocMaxExpediente + 1

                dbCmdUpdate = Consultas.dbCmdUpdateSequenceDocumentoEnExpediente(iIdExpediente, iNumDocSiguienteEnExpediente, sLog, sUsuario)
                dbCmdUpdate.Transaction = dbTrans
                iNumFilasAfectadas = Database.Item("DBCentral").ExecuteQuery(dbCmdUpdate)

                ' No row updated means the expediente has no sequence row yet, so one is inserted
                ' with the same value inside the same transaction.
                If iNumFilasAfectadas = 0 Then
                    dbCmdInsert = Consultas.dbCmdInsertSequenceDocumentoEnExpediente(iIdExpediente, iNumDocSiguienteEnExpediente, sLog, sUsuario)
                    dbCmdInsert.Transaction = dbTrans
                    Database.Item("DBCentral").ExecuteQuery(dbCmdInsert)
                End If

                dbTrans.Commit()
            End SyncLock
        Catch ex As LogSavedException
            If Not dbTrans Is Nothing Then dbTrans.Rollback()

            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex, iIdExpediente)
            If Not dbTrans Is Nothing Then dbTrans.Rollback()

            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            If Not dbCmdUpdate Is Nothing Then
                dbCmdUpdate.Dispose()
                dbCmdUpdate = Nothing
            End If

            Database.Item("DBCentral").CloseTransaction(dbTrans)
            Database.Item("DBCentral").CloseConnection(dbConn)
        End Try
        ' Holds 0 when the expediente id was not positive.
        Return iNumDocSiguienteEnExpediente
    End Function

    'Se utiliza para guardar documentos nuevos, sin entregar nada
    Public Function GuardarDocumentoNuevo(ByVal iIdExpediente As Integer, ByVal iTratamientoFormato As Integer, _
                                    ByVal iIdTipoDocumentoTitulo As Integer, _
                                    ByVal sTitulo As String, _
                                    ByVal sTituloComplementario As String, _
                                    ByVal sObservaciones As String, ByVal iIdTipoTrabajo As Integer, _
                                    ByVal iIdVisadoTramite As Integer, ByVal dtFechaEntrada As Date, _
                                    ByVal iIdCarpeta As Integer, ByVal sCarpeta As String, ByVal dSetDocumento As DataSet, _
                                    ByVal iIdDelegacionTramite As Integer, ByVal iEnvioAdministracion As Byte, _
                                    ByVal oAuditValues() As Object, ByVal iIdioma As Integer) As DataSet

        ' Returns the new document as read back by DameDocumentoNuevo. The document row,
        ' attributes, delegation, modification types, descargable flag and entrega are written in
        ' one transaction. The workflow start, phases, TORNERA counters and CFO start come after
        ' the commit, so a failure in those later steps cannot roll back the saved document.
        Dim iNumDocSiguienteEnExpediente As Integer 'Número único por expediente
        Dim iNumDocSiguienteEnTodoElExpediente As Integer 'Número siguiente de documento en todo el expediente
        Dim dbCmdInsert As IDbCommand
        Dim iIsRegistrada As Integer
        Dim dbTrans As IDbTransaction
        Dim estrucDocumental As EstructuraDocumental
        Dim iIdDelegacionEconomica As Integer
        Dim dbConn As IDbConnection
        Dim sCodigoArchivoExpediente As String
        Dim iIdDocumentoTitulo As Integer
        Dim dbCmd As IDbCommand
        Dim dSetTipoDocumento As DataSet
        Dim bIsTrabajoExclusivoFisico As Boolean

            Try
                ' Outside TORNERA the caller's iIdDelegacionTramite is replaced by the delegation
                ' whose code is the first two characters of the expediente's archive code, so that
                ' code needs at least two characters or the save ends in LogSavedException.
                If Not Constantes.TORNERA Then
                    'Deberíamos buscar el valor a insertar en Delegación enviada
                    sCodigoArchivoExpediente = Me.sCodigoArchivoExpedienteFromIdExpediente(iIdExpediente)
                    iIdDelegacionTramite = Database.Item("DBCentral").GetScalarFromQuery(ComponentesDeServidor.Consultas.dbCmdSelectCodigoDelegacion(sCodigoArchivoExpediente.Substring(0, 2)))
                End If

                ' The economic delegation is resolved before the transaction opens, from the
                ' tramitación delegation just settled.
                iIdDelegacionEconomica = DameDelegacionEconomicaDeDocumento(iIdExpediente, iIdDelegacionTramite)

                dbTrans = Database.Item("DBCentral").OpenTransaction()
                dbConn = dbTrans.Connection


                ' Both numbers come from database-wide sequences read by key, not from the
                ' per-expediente sequence methods above; the first is also the workflow object id
                ' passed to OperacionesAltaDocumento after the commit.
                iNumDocSiguienteEnExpediente = Database.Item("DBCentral").Sequences.GetNextSequence(15)
                iNumDocSiguienteEnTodoElExpediente = Database.Item("DBCentral").Sequences.GetNextSequence(25)
                iIdDocumentoTitulo = GetIdDocumentoNuevo(iIdExpediente, iIdTipoDocumentoTitulo, iIdDelegacionTramite)

                dSetTipoDocumento = New DataSet
                ' Comprobamos si es del tipo documento exclusivo físico
                dbCmd = Consultas.dbCmdSelectTipoDocumentosTitulos(iIdTipoDocumentoTitulo)
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetTipoDocumento, "Tipo_Documento")
                ' Any failure reading the flag, such as no type row or a null or non-numeric
                ' value, leaves the document as not exclusively physical.
                Try
                    bIsTrabajoExclusivoFisico = (CInt(dSetTipoDocumento.Tables("Tipo_Documento").Rows(0)("Tramitacion_Exclusiva_Fisica")) = 1)
                Catch ex As Exception
                    bIsTrabajoExclusivoFisico = False
                End Try


                ' This must run before iIsRegistrada is decided, because that decision compares
                ' the possibly overridden iTratamientoFormato.
                If bIsTrabajoExclusivoFisico And Not Constantes.TORNERA Then
                    iTratamientoFormato = 1
                End If

                ' In VB a String compared with Nothing is compared as "", so Nothing and "" both
                ' take the default name; either way a folder is inserted and the passed iIdCarpeta
                ' is discarded.
                If sCarpeta <> Nothing And Not sCarpeta = "" Then
                    iIdCarpeta = InsertarCarpeta(dbTrans, iIdExpediente, sCarpeta, oAuditValues)
                Else
                    If Constantes.TORNERA Then
                        sCarpeta = "Provisional"
                    Else
                        ' The default name is "Entrega " followed by the entry date as two-digit
                        ' day, two-digit month and four-digit year separated by slashes.
                        sCarpeta = "Entrega " & dtFechaEntrada.ToString("dd/MM/yyyy")
                    End If
                    iIdCarpeta = InsertarCarpeta(dbTrans, iIdExpediente, sCarpeta, oAuditValues)
                End If

                ' Documents saved in TORNERA or sent to administration start
                ' unregistered; all others start registered.
                If Constantes.TORNERA Or iTratamientoFormato = TiposTratamientoFormato.envio_a_administracion Then
                    iIsRegistrada = 0
                Else
                    iIsRegistrada = 1
                End If

                'El documento que guardamos no puede entrar con datos de tramitación
                dbCmdInsert = Consultas.dbCmdInsertDocumento(iIdExpediente, iIdTipoDocumentoTitulo, sTitulo, sTituloComplementario, _
                                                             iTratamientoFormato, iIdTipoTrabajo, _
                                                             sObservaciones, iNumDocSiguienteEnExpediente, iNumDocSiguienteEnTodoElExpediente, _
                                                             iIdVisadoTramite, dtFechaEntrada.ToShortDateString, iIdCarpeta, iIsRegistrada, iIdDocumentoTitulo, iIdDelegacionTramite, iIdDelegacionEconomica, oAuditValues)
                dbCmdInsert.Transaction = dbTrans
                ' The entry date reaches the insert as ToShortDateString, so its text follows the
                ' server's current culture.
                Database.Item("DBCentral").ExecuteQuery(dbCmdInsert)

                If Not ComponentesDeServidor.Constantes.TORNERA Then
                    ' The first audit value is recorded as the document's initial user.
                    dbCmd = Consultas.dbCmdUpdateDocumentoAuditoriaUsuarioInicial(iIdExpediente, iIdDocumentoTitulo, oAuditValues(0), ComponentesDeServidor.Constantes.TiposAplicacionesOrigen.NINGUNO, 0)
                    dbCmd.Transaction = dbTrans
                    Database.Item("DBCentral").ExecuteQuery(dbCmd)
                End If

                ' Atributos is optional; without dSetDocumento or that table no attributes are
                ' written.
                If (Not dSetDocumento Is Nothing) AndAlso Not dSetDocumento.Tables("Atributos") Is Nothing Then ActualizaAtributosDocumento(iIdExpediente, iIdDocumentoTitulo, dSetDocumento.Tables("Atributos"), dbTrans, oAuditValues)

                If iTratamientoFormato = TiposTratamientoFormato.envio_a_administracion Then ActualizarDocumentoEnvioAdministracion(dbTrans, iIdExpediente, iIdDocumentoTitulo, iEnvioAdministracion, oAuditValues)
                ' Only the first row of Delegacion_entrega is used, and only outside TORNERA.
                If Not Constantes.TORNERA Then If Not dSetDocumento Is Nothing Then If Not dSetDocumento.Tables("Delegacion_entrega") Is Nothing Then If dSetDocumento.Tables("Delegacion_entrega").Rows.Count > 0 Then ActualizarDocumentoDelegacionEntrega(dbTrans, iIdExpediente, iIdDocumentoTitulo, New Number(dSetDocumento.Tables("Delegacion_entrega").Rows(0)("Id_delegacion_entrega")), oAuditValues)
                ActualizarDocumentoTiposModificaciones(dbTrans, iIdExpediente, iIdDocumentoTitulo, dSetDocumento.Tables("tipos_modificaciones"), oAuditValues)
                ' si es exclusivo físico,  current document not descargable
                If Not ComponentesDeServidor.Constantes.TORNERA And bIsTrabajoExclusivoFisico Then
                    dbCmd = Consultas.dbCmdUpdateDocumentoDescargable(iIdExpediente, iIdDocumentoTitulo, 0, oAuditValues)
                    dbCmd.Transaction = dbTrans
                    Database.Item("DBCentral").ExecuteQuery(dbCmd)
                End If

                'Una vez insertado el documento, creamos la entrega!!!!!!!!!!!!!!!!!!!!!!!!!!!!
                estrucDocumental = New EstructuraDocumental
                ' The entrega is created in the same transaction, so it is rolled back together
                ' with the document if anything before Commit fails.
                estrucDocumental.CrearEntrega(dbTrans, iIdExpediente, iIdDocumentoTitulo, oAuditValues)

                dbTrans.Commit()
                ' Runs after the commit with no transaction, passing the database sequence number
                ' rather than the document id as the workflow object.
                OperacionesAltaDocumento(iIdExpediente, iNumDocSiguienteEnExpediente)

                InsertarFasesSegunDocumentoTitulo(dbTrans, iIdExpediente, iIdDocumentoTitulo, iIdTipoDocumentoTitulo, oAuditValues)
                Try
                    ' Counters are inserted only in TORNERA, outside the transaction, and any
                    ' error is discarded so the save still succeeds.
                    If ComponentesDeServidor.Constantes.TORNERA Then Database.Item("DBCentral").ExecuteQuery(Consultas.dbCmdInsertDocumentoContadores(iIdExpediente, iIdDocumentoTitulo, oAuditValues))
                Catch ex As Exception
                End Try
                ' Si el documento es un "Certificado Final De Obra", iniciamos el circuito de tramitación por TORTAFEN
                If Not ComponentesDeServidor.Constantes.TORNERA Then
                    If ComponentesDeServidor.Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra(iIdTipoDocumentoTitulo) Then
                        IniciarCFOTramitePorTORTAFEN(dbTrans, iIdExpediente, iIdDocumentoTitulo, oAuditValues(0))
                    End If
                End If

                ' The result is read back in the requested language.
                Return DameDocumentoNuevo(iIdioma, iIdExpediente, iIdDocumentoTitulo)

            Catch ex As LogSavedException
                ' Rollback only undoes work done before Commit; errors raised after it leave the
                ' new document in place, and the Connection check skips Rollback for a transaction
                ' that has no connection.
                If Not dbTrans Is Nothing AndAlso Not dbTrans.Connection Is Nothing Then dbTrans.Rollback()

                Throw (ex)
            Catch ex As Exception
                If Not dbTrans Is Nothing AndAlso Not dbTrans.Connection Is Nothing Then dbTrans.Rollback()

                 Server.LogServer.SaveErrorInLogFile(ex)

                Throw New LogSavedException
            Finally
                Database.Item("DBCentral").CloseTransaction(dbTrans)
                Database.Item("DBCentral").CloseConnection(dbConn)
        End Try
    End Function

    ''' <summary>
    ''' Same save flow as GuardarDocumentoNuevo up to the descargable update, then fixes several
    ''' document fields to set values and links the document to the expediente's encomenda
    ''' communication. It also clones colegiados and encargantes and returns the new document with
    ''' an extra EntregaActual table. It inserts no phases or TORNERA counters and starts no CFO
    ''' tramitación.
    ''' </summary>
    Public Function GuardarDocumentoNuevoLOLI(ByVal iIdExpediente As Integer, ByVal iTratamientoFormato As Integer, _
                                   ByVal iIdTipoDocumentoTitulo As Integer, _
                                   ByVal sTitulo As String, _
                                   ByVal sTituloComplementario As String, _
                                   ByVal sObservaciones As String, ByVal iIdTipoTrabajo As Integer, _
                                   ByVal iIdVisadoTramite As Integer, ByVal dtFechaEntrada As Date, _
                                   ByVal iIdCarpeta As Integer, ByVal sCarpeta As String, ByVal dSetDocumento As DataSet, _
                                   ByVal iIdDelegacionTramite As Integer, ByVal iEnvioAdministracion As Byte, _
                                   ByVal oAuditValues() As Object, ByVal iIdioma As Integer) As DataSet

        Dim iNumDocSiguienteEnExpediente As Integer 'Número único por expediente
        Dim iNumDocSiguienteEnTodoElExpediente As Integer 'Número siguiente de documento en todo el expediente
        Dim dbCmdInsert As IDbCommand
        Dim iIsRegistrada As Integer
        Dim estrucDocumental As EstructuraDocumental
        Dim iIdDelegacionEconomica As Integer
        Dim dbConn As IDbConnection
        Dim sCodigoArchivoExpediente As String
        Dim iIdDocumentoTitulo As Integer
        Dim dbTrans As IDbTransaction
        Dim dbCmd As IDbCommand
        Dim dSetTipoDocumento As DataSet
        Dim bIsTrabajoExclusivoFisico As Boolean
        ' Used only to look up the encomenda; released in the Finally.
        Dim oExpedi As Expediente = New Expediente
        Dim iIdEncomenda As Integer
        Dim iIdEstructuraDocumento As Integer
        Dim dSet As DataSet
        Try
            If Not Constantes.TORNERA Then
                'Deberíamos buscar el valor a insertar en Delegación enviada
                sCodigoArchivoExpediente = Me.sCodigoArchivoExpedienteFromIdExpediente(iIdExpediente)
                iIdDelegacionTramite = Database.Item("DBCentral").GetScalarFromQuery(ComponentesDeServidor.Consultas.dbCmdSelectCodigoDelegacion(sCodigoArchivoExpediente.Substring(0, 2)))
            End If

            iIdDelegacionEconomica = DameDelegacionEconomicaDeDocumento(iIdExpediente, iIdDelegacionTramite)

            dbTrans = Database.Item("DBCentral").OpenTransaction()
            dbConn = dbTrans.Connection

            iNumDocSiguienteEnExpediente = Database.Item("DBCentral").Sequences.GetNextSequence(15)
            iNumDocSiguienteEnTodoElExpediente = Database.Item("DBCentral").Sequences.GetNextSequence(25)
            iIdDocumentoTitulo = GetIdDocumentoNuevo(iIdExpediente, iIdTipoDocumentoTitulo, iIdDelegacionTramite)

            dSetTipoDocumento = New DataSet
            ' Comprobamos si es del tipo documento exclusivo físico
            dbCmd = Consultas.dbCmdSelectTipoDocumentosTitulos(iIdTipoDocumentoTitulo)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetTipoDocumento, "Tipo_Documento")
            Try
                bIsTrabajoExclusivoFisico = (CInt(dSetTipoDocumento.Tables("Tipo_Documento").Rows(0)("Tramitacion_Exclusiva_Fisica")) = 1)
            Catch ex As Exception
                bIsTrabajoExclusivoFisico = False
            End Try


            If bIsTrabajoExclusivoFisico And Not Constantes.TORNERA Then
                iTratamientoFormato = 1
            End If

            If sCarpeta <> Nothing And Not sCarpeta = "" Then
                iIdCarpeta = InsertarCarpeta(dbTrans, iIdExpediente, sCarpeta, oAuditValues)
            Else
                If Constantes.TORNERA Then
                    sCarpeta = "Provisional"
                Else
                    sCarpeta = "Entrega " & dtFechaEntrada.ToString("dd/MM/yyyy")
                End If
                iIdCarpeta = InsertarCarpeta(dbTrans, iIdExpediente, sCarpeta, oAuditValues)
            End If

            If Constantes.TORNERA Or iTratamientoFormato = TiposTratamientoFormato.envio_a_administracion Then
                iIsRegistrada = 0
            Else
                iIsRegistrada = 1
            End If

            'El documento que guardamos no puede entrar con datos de tramitación
            dbCmdInsert = Consultas.dbCmdInsertDocumento(iIdExpediente, iIdTipoDocumentoTitulo, sTitulo, sTituloComplementario, _
                                                         iTratamientoFormato, iIdTipoTrabajo, _
                                                         sObservaciones, iNumDocSiguienteEnExpediente, iNumDocSiguienteEnTodoElExpediente, _
                                                         iIdVisadoTramite, dtFechaEntrada.ToShortDateString, iIdCarpeta, iIsRegistrada, iIdDocumentoTitulo, iIdDelegacionTramite, iIdDelegacionEconomica, oAuditValues)
            dbCmdInsert.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbCmdInsert)

            If Not ComponentesDeServidor.Constantes.TORNERA Then
                dbCmd = Consultas.dbCmdUpdateDocumentoAuditoriaUsuarioInicial(iIdExpediente, iIdDocumentoTitulo, oAuditValues(0), ComponentesDeServidor.Constantes.TiposAplicacionesOrigen.NINGUNO, 0)
                dbCmd.Transaction = dbTrans
                Database.Item("DBCentral").ExecuteQuery(dbCmd)
            End If

            If (Not dSetDocumento Is Nothing) AndAlso Not dSetDocumento.Tables("Atributos") Is Nothing Then ActualizaAtributosDocumento(iIdExpediente, iIdDocumentoTitulo, dSetDocumento.Tables("Atributos"), dbTrans, oAuditValues)

            If iTratamientoFormato = TiposTratamientoFormato.envio_a_administracion Then ActualizarDocumentoEnvioAdministracion(dbTrans, iIdExpediente, iIdDocumentoTitulo, iEnvioAdministracion, oAuditValues)
            If Not Constantes.TORNERA Then If Not dSetDocumento Is Nothing Then If Not dSetDocumento.Tables("Delegacion_entrega") Is Nothing Then If dSetDocumento.Tables("Delegacion_entrega").Rows.Count > 0 Then ActualizarDocumentoDelegacionEntrega(dbTrans, iIdExpediente, iIdDocumentoTitulo, New Generic.ServiceComponents.Number(dSetDocumento.Tables("Delegacion_entrega").Rows(0)("Id_delegacion_entrega")), oAuditValues)
            ActualizarDocumentoTiposModificaciones(dbTrans, iIdExpediente, iIdDocumentoTitulo, dSetDocumento.Tables("tipos_modificaciones"), oAuditValues)
            ' si es exclusivo físico,  current document not descargable
            If Not ComponentesDeServidor.Constantes.TORNERA And bIsTrabajoExclusivoFisico Then
                dbCmd = Consultas.dbCmdUpdateDocumentoDescargable(iIdExpediente, iIdDocumentoTitulo, 0, oAuditValues)
                dbCmd.Transaction = dbTrans
                Database.Item("DBCentral").ExecuteQuery(dbCmd)
            End If
            'los pone tipo de obra 1-nueva, municipal=1,presentada=2 
            UpdateValorCampoEnDocumento(dbTrans, iIdExpediente, iIdDocumentoTitulo, "Id_tipo_grupo_obra", CommonAttributeValues.Tipo_Grupo_Obra.Obra_nueva, oAuditValues(0))
            UpdateValorCampoEnDocumento(dbTrans, iIdExpediente, iIdDocumentoTitulo, "Id_tipo_autorizacion_municipal", 1, oAuditValues(0))
            UpdateValorCampoEnDocumento(dbTrans, iIdExpediente, iIdDocumentoTitulo, "Id_visado_tramite", 2, oAuditValues(0))
            UpdateValorCampoEnDocumento(dbTrans, iIdExpediente, iIdDocumentoTitulo, "Id_tipo_fase", 3, oAuditValues(0))
            ' The encomenda id found here is stored in Id_doc_encomenda and also passed to both
            ' cloning calls below.
            iIdEncomenda = oExpedi.ComprobarExisteComunicacionEncomenda(dbTrans, iIdExpediente, False, True, False, 0)
            UpdateValorCampoEnDocumento(dbTrans, iIdExpediente, iIdDocumentoTitulo, "Id_doc_encomenda", iIdEncomenda, oAuditValues(0))
            UpdateValorCampoEnDocumento(dbTrans, iIdExpediente, iIdDocumentoTitulo, "presentado", "1", oAuditValues(0))
            
            ' Cloning runs inside the transaction and before the entrega is created.
            ClonarColegiados(dbTrans, iIdExpediente, iIdDocumentoTitulo, 2, oAuditValues, iIdEncomenda, ComponentesDeServidor.Constantes.TiposAplicacionesOrigen.NINGUNO)
            ClonarEncargantes(dbTrans, iIdExpediente, iIdDocumentoTitulo, 2, oAuditValues, iIdEncomenda)
            'Una vez insertado el documento, creamos la entrega!!!!!!!!!!!!!!!!!!!!!!!!!!!!
            estrucDocumental = New EstructuraDocumental
            ' The structure id returned by CrearEntrega is kept for the EntregaActual table added
            ' to the result.
            iIdEstructuraDocumento = estrucDocumental.CrearEntrega(dbTrans, iIdExpediente, iIdDocumentoTitulo, oAuditValues)

            dbTrans.Commit()
            ' Runs after the commit with no transaction, so a workflow failure here cannot undo
            ' the saved document.
            OperacionesAltaDocumento(iIdExpediente, iNumDocSiguienteEnExpediente)

            ' A one-row table EntregaActual with an Int32 column id_estructura is appended, so the
            ' caller gets the entrega just created along with the document.
            dSet = DameDocumentoNuevo(iIdioma, iIdExpediente, iIdDocumentoTitulo)
            dSet.Tables.Add("EntregaActual")
            dSet.Tables("EntregaActual").Columns.Add("id_estructura", System.Type.GetType("System.Int32"))
            dSet.Tables("EntregaActual").Rows.Add(iIdEstructuraDocumento)
            Return dSet
        Catch ex As LogSavedException
            ' Same rollback and logging rules as GuardarDocumentoNuevo: only work before Commit is
            ' undone.
            If Not dbTrans Is Nothing AndAlso Not dbTrans.Connection Is Nothing Then dbTrans.Rollback()
            Throw (ex)
        Catch ex As Exception
            If Not dbTrans Is Nothing AndAlso Not dbTrans.Connection Is Nothing Then dbTrans.Rollback()
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            Database.Item("DBCentral").CloseTransaction(dbTrans)
            Database.Item("DBCentral").CloseConnection(dbConn)
            oExpedi = Nothing
        End Try
    End Function

    'Esta función realiza las operaciones que se han de realizar al dar de alta un documento:
    'Dar de alta el proceso en Workflow
    Private Sub OperacionesAltaDocumento(ByVal iIdExpediente As Integer, ByVal iIdObjetoWorkflow As Integer)
        ' Does nothing in TORNERA. It takes no transaction, and both callers invoke it
        ' after commit.
        Try
            ' Starts the tramitación process in the Administrativo area for the given object id,
            ' then moves the expediente to the current store. Errors are logged and rethrown as
            ' LogSavedException, which reaches the caller after its commit has already happened.
            If Not Constantes.TORNERA Then
                Dim flow As New WorkFlowEngine
                flow.InsertObjectInitialProcess(iIdObjetoWorkflow, ComponentesDeServidor.Constantes.TipoProceso.tramitacion, _
                                                ComponentesDeServidor.Constantes.TiposAreas.Administrativo)
                Dim estrucDocumental As New EstructuraDocumental
                estrucDocumental.MoverExpedienteaAlmacenActual(iIdExpediente)

            End If
           
        Catch ex As LogSavedException
            
            Throw ex
        Catch ex As Exception
            
            Server.LogServer.SaveErrorInLogFile(ex)
            
            Throw New LogSavedException
        Finally
            
        End Try
    End Sub

    ''' <summary>
    ''' Passes Nothing as the transaction, so the other overload opens, commits and closes its own.
    ''' The Integer iIdFuncion is implicitly converted to the String sIdsFunciones parameter, so a
    ''' function id of 4 arrives as "4".
    ''' </summary>
    Public Sub InsertarColegiadoDeDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdColegiado As Integer, _
                                            ByVal iIdFuncion As Integer, ByVal fPorcentaje As Single, _
                                            ByVal iGestionCobro As Integer, ByVal dTableColegiadosSociedad As DataTable, _
                                            ByVal iIdDelegacion As Integer, ByVal oAuditValues() As Object)
        Try
            InsertarColegiadoDeDocumento(Nothing, iIdExpediente, iIdDocumento, iIdColegiado, iIdFuncion, fPorcentaje, _
                                         iGestionCobro, dTableColegiadosSociedad, iIdDelegacion, oAuditValues)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Adds a colegiado to a document once, inside the caller's transaction when one is passed,
    ''' otherwise in one opened here. If the colegiado is already on the document nothing is
    ''' written, including functions and society members.
    ''' </summary>
    Public Sub InsertarColegiadoDeDocumento(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdColegiado As Integer, _
                                            ByVal sIdsFunciones As String, ByVal fPorcentaje As Single, _
                                            ByVal iGestionCobro As Integer, ByVal dTableColegiadosSociedad As DataTable, _
                                            ByVal iIdDelegacion As Integer, ByVal oAuditValues() As Object)
        Dim dbCmd As IDbCommand
        Dim dbTransaction As IDbTransaction

        Dim sFieldNames As String
        Dim sFieldValues As String
        Dim dbConn As IDbConnection
        Dim iColegiadoObligado As Integer
        Dim iTipoColegiado As Integer
        Dim iIdPorcentajeIrpf As Integer
        Dim oArq As SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto
        Dim conceptosEconomicos As ConceptosEconomicos
        Dim sValor As String
        Try
            ' Without audit columns sFieldNames and sFieldValues stay Nothing and are passed that
            ' way to the insert builder.
            If Audit.IsAuditColumnsPresent Then
                sFieldNames = Audit.GetSqlInsertIntoStringForAuditColumns
                sFieldValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            oArq = New SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto

            ' External, other-college and UECAC colegiados are recorded as not obligated; every
            ' other type as obligated.
            iTipoColegiado = oArq.DameTipoColegiado(iIdColegiado)
            If (iTipoColegiado = Constantes.TiposColegiado.externo Or iTipoColegiado = Constantes.TiposColegiado.OtroColegio Or iTipoColegiado = Constantes.TiposColegiado.UECAC) Then
                iColegiadoObligado = Constantes.TiposColegiadoObligado.NoObligado
            Else
                iColegiadoObligado = Constantes.TiposColegiadoObligado.Obligado
            End If

            ' The Arquitecto lookups run before any transaction is chosen, so they are not part of
            ' it.
            iIdPorcentajeIrpf = oArq.GetColegiadoIdPorcentajeIrpfInicial(iIdColegiado)

            ' Ownership rule: only a transaction opened here is committed, rolled back and closed
            ' by this method; a caller's transaction is left to the caller.
            If dbTrans Is Nothing Then
                dbTransaction = Database.Item("DBCentral").OpenTransaction()
            Else
                dbTransaction = dbTrans
            End If

            dbConn = dbTransaction.Connection

            conceptosEconomicos = New ConceptosEconomicos
            Dim dSet As New DataSet
            dbCmd = Consultas.dbCmdSelectColegiadoEnDocumento(iIdColegiado, iIdExpediente, iIdDocumento)
            dbCmd.Transaction = dbTransaction
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, "Colegiado")
            ' Duplicate guard: an existing row for this colegiado, expediente and document skips
            ' every write below.
            If dSet.Tables("Colegiado").Rows.Count = 0 Then
                ' The payment channel is resolved for this colegiado and delegation at insert
                ' time.
                dbCmd = Consultas.dbCmdInsertColegiadoDeDocumento(iIdExpediente, iIdDocumento, iIdColegiado, _
                                                              fPorcentaje, iGestionCobro, iColegiadoObligado, iIdPorcentajeIrpf, conceptosEconomicos.DameCanalPagoColegiado(iIdColegiado, iIdDelegacion), sFieldNames, sFieldValues)
                dbCmd.Transaction = dbTransaction
                Database.Item("DBCentral").ExecuteQuery(dbCmd)
                If Constantes.TORNERA Then
                    sValor = ComponentesDeServidor.Utilidades.DameValorDeAtributo("DatosEconomicosResena")
                    ' Reseña data is applied only in TORNERA and only when the attribute
                    ' has a value.
                    If Not sValor Is Nothing Then
                        dbCmd = Consultas.dbCmdUpdateConceptoEconomicosInfoColegiadosResena(iIdExpediente, iIdDocumento, iIdColegiado, sValor)
                        dbCmd.Transaction = dbTransaction
                        Database.Item("DBCentral").ExecuteQuery(dbCmd)
                    End If

                End If
                'Si tiene sociedad se añaden al resto de miembros a la coautoría
                If Not dTableColegiadosSociedad Is Nothing Then
                    InsertarColegiadosSociedadDeDocumento(dbTransaction, iIdExpediente, iIdDocumento, dTableColegiadosSociedad, sIdsFunciones, oAuditValues)
                    InsertarDocumentosFuncionesColegiado(dbTransaction, iIdExpediente, iIdDocumento, iIdColegiado, sIdsFunciones, oAuditValues)
                Else
                    InsertarDocumentosFuncionesColegiado(dbTransaction, iIdExpediente, iIdDocumento, iIdColegiado, sIdsFunciones, oAuditValues)
                End If
            End If
            
            ' Committed only when this method opened the transaction.
            If dbTrans Is Nothing Then dbTransaction.Commit()

        Catch ex As LogSavedException
            ' With a caller-owned transaction nothing is rolled back here; the exception goes back
            ' to the caller, who decides.
            If dbTrans Is Nothing And Not dbTransaction Is Nothing Then dbTransaction.Rollback()

            Throw ex
        Catch ex As Exception
            If dbTrans Is Nothing And Not dbTransaction Is Nothing Then dbTransaction.Rollback()

            Server.LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        Finally
            ' Closing follows the same ownership rule, so a caller's transaction and connection
            ' stay open.
            If dbTrans Is Nothing And Not dbTransaction Is Nothing Then
                Database.Item("DBCentral").CloseTransaction(dbTransaction)
                Database.Item("DBCentral").CloseConnection(dbConn)
            End If
            oArq = Nothing
        End Try
    End Sub


#End Region

#End Region

End Class
