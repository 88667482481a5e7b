' Allocates the next document number inside a case file, and writes the surfaces, phases,
' architects and commissioning parties linked to a document. It also reads surface, distribution,
' search, latest-document, web-detail and resync data back as DataSets. Most writers take an open
' transaction from the caller and attach it to each command they run, so several inserts for one
' document commit or roll back together; the caller owns that transaction. Every method handles
' errors the same way: a LogSavedException passes through untouched, and any other exception is
' written to the server log and replaced by a new LogSavedException. All queries go to the
' database registered as "DBCentral".
Imports Generic.Databases
Imports SolteVan.ComponentesDeServidor.Constantes
Imports Generic.ServiceComponents
Imports Generic.Log.Server
Imports System.Data.SqlTypes
Imports SolteVan.ComponentesDeServidor.Utilidades
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Generic.Log
Imports SolteVan.ComponentesDeServidor.Superficies
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports ZipForge
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports Generic.WorkFlow
Imports System.Configuration

Partial Public Class Documento
	Inherits MarshalByRefObject
       Implements IAvisable

#Region "Uso interno del componente en server provenientes de Visual"

       ''' <summary>
       ''' Returns the number the next document of iIdExpediente should take. The path depends on
       ''' three things: the TORNERA flag, whether the title type is marked
       ''' Tramitacion_Exclusiva_Fisica, and whether the processing delegation is 9. Each path reads
       ''' MAX(id_documento) and adds 1. The paths differ in which table they read, whether they
       ''' only count ids below 200, and whether the result is forced into the range starting at
       ''' 201. The number is computed, not reserved, so nothing is written here.
       ''' </summary>
       Public Function GetIdDocumentoNuevo(iIdExpediente As Integer, iIdTipoDocumentoTitulo As Integer, iIdDelegacionTramite As Integer) As Object

           Dim sSQLDocumento As String
           Dim dbcmd As IDbCommand

           Try
               Dim dsConsult As New DataSet
               Dim dt As IDbCommand
               ' Loads the title type row so its exclusive-physical flag can choose the numbering
               ' path below.
               dt = Consultas.dbCmdSelectTipoDocumentosTitulos(iIdTipoDocumentoTitulo)
               Database.Item("DBCentral").GetDataSetFromQuery(dt, dsConsult, "Tipo_Documento")


               Dim btramitacionExclusiva As Boolean

               ' A missing row, a null column or a non-numeric value makes the flag False instead
               ' of failing, so such title types take the ordinary numbering path.
               Try
                   btramitacionExclusiva = CInt(dsConsult.Tables("Tipo_Documento").Rows(0).Item("Tramitacion_Exclusiva_Fisica")) = 1
               Catch ex As Exception
                   btramitacionExclusiva = False
               End Try

               ' This path is used only when TORNERA is off, the title type is exclusive-physical
               ' and the delegation is 9. Every other combination falls to the Else branch.
               If TORNERA = False And btramitacionExclusiva = True And iIdDelegacionTramite = 9 Then

                   Dim iIdDocumento As Integer
                   sSQLDocumento = "SELECT MAX(id_documento) FROM " &
                             "documentos WHERE id_expediente = " & iIdExpediente

                   dbcmd = Database.Item("DBCentral").NewCommand(sSQLDocumento)
                   ' The maximum here covers every document of the file, including those numbered
                   ' above 200.
                   iIdDocumento = Database.Item("DBCentral").GetScalarFromQuery(dbcmd) + 1

                   ' Worked example: with a maximum of 205 the result is 206 and is kept. With a
                   ' maximum of 12 the result 13 is replaced by 201. So in this path the number is
                   ' never below 201.
                   If iIdDocumento > 200 Then
                       'Mantendremos los identificadores no contemplados en el rango y alguna tramitacion central que aun siendo exclusivamente fisica por delegacion tramite central directa
                       'no podremos contemplar el numero de identificador
                   Else
                       'doc exclusivamente fisico en tramitacion no central
                       iIdDocumento = 201
                   End If

                   Return iIdDocumento
               Else
                   'Cargamos los identificadores documento cambiando los contadores y vamos sumando 1
                   If TORNERA = False Then
                       ' For delegations other than 9, the next number is simply the file's
                       ' highest document plus one.
                       If iIdDelegacionTramite <> 9 Then
                           sSQLDocumento = "SELECT MAX(id_documento) FROM " &
                           "documentos WHERE id_expediente = " & iIdExpediente
                       Else
                           ' For delegation 9, ids of 200 and above are left out of the count.
                           ' Example: documents 3 and 201 give 4, which keeps ordinary documents
                           ' in the lower range.
                           sSQLDocumento = "SELECT MAX(id_documento) FROM " &
                          "documentos WHERE id_expediente = " & iIdExpediente & " AND Id_Documento < " & 200
                       End If

                       dbcmd = Database.Item("DBCentral").NewCommand(sSQLDocumento)
                       Dim iIdDoc As Integer = Database.Item("DBCentral").GetScalarFromQuery(dbcmd) + 1

                       Return iIdDoc

                   Else
                       Dim dbcontadores As IDbCommand
                       Dim iContador As Integer
                       ' In TORNERA mode the counter table documentos_contadores is read first,
                       ' limited to ids below 200. If building that command throws, the same
                       ' filtered maximum is read from documentos instead.
                       Try
                           sSQLDocumento = "SELECT MAX(id_documento) FROM documentos_contadores WHERE id_expediente = " & iIdExpediente &
                                                 " AND Id_Documento < " & 200
                           dbcontadores = Database.Item("DBCentral").NewCommand(sSQLDocumento)
                       Catch ex As Exception
                           sSQLDocumento = "SELECT MAX(id_documento) FROM " &
                             "documentos WHERE id_expediente = " & iIdExpediente & " AND Id_Documento < " & 200
                           dbcontadores = Database.Item("DBCentral").NewCommand(sSQLDocumento)
                       End Try


                       ' MAX is null while the case file has no document yet: its first one is number 1.
                       Dim oMaximo As Object = Database.Item("DBCentral").GetScalarFromQuery(dbcontadores)
                       iContador = If(IsDBNull(oMaximo), 0, CInt(oMaximo)) + 1

                       sSQLDocumento = "SELECT MAX(id_documento) FROM " &
                                     "documentos WHERE id_expediente = " & iIdExpediente
                       dbcmd = Database.Item("DBCentral").NewCommand(sSQLDocumento)

                       oMaximo = Database.Item("DBCentral").GetScalarFromQuery(dbcmd)
                       ' The counter is raised to the unfiltered maximum in documentos plus one
                       ' when that is larger. Example: counter maximum 7 gives 8. If documents go
                       ' up to 5, the result stays 8. If documents go up to 10, it becomes 11. The
                       ' returned number therefore never collides with an existing document id.
                       If Not IsDBNull(oMaximo) AndAlso iContador < oMaximo + 1 Then
                           iContador = oMaximo + 1
                       End If

                       Return iContador


                   End If

               End If

           Catch elogEx As LogSavedException
               ' An exception that has already been logged is rethrown unchanged, so it is not
               ' written to the log twice.
               Throw elogEx
           Catch ex As Exception
               LogServer.SaveErrorInLogFile(ex)
               Throw (New LogSavedException)
           Finally
           End Try
       End Function

       ''' <summary>
       ''' Inserts one surface row for a document inside the caller's transaction. Its id comes from
       ''' sequence 21 of DBCentral. The floor, floor type, surface type and the two use
       ''' coefficients with their values are passed straight to the insert builder, together with
       ''' the audit values.
       ''' </summary>
       Public Sub GuardarSuperficieDeDocumento(ByRef dbTrans As IDbTransaction, iIdExpediente As Integer, iIdDocumento As Integer, iPlanta As Integer, iIdTipoPlanta As Integer, iIdTipoSuperficie As Integer, iIdCoeficienteUsoCt As Integer, dCt As Number, iIdCoeficienteUsoCu As Integer, dCu As Number, iNumeroPlantas As Integer, dSuperficie As Number, oAuditValues() As Object)
           Dim dbcmd As IDbCommand
           Dim sDataColumns As String
           Dim sDataValues As String
           Dim dbConn As IDbConnection

           Try
               If Audit.IsAuditColumnsPresent() Then
                   sDataColumns = Audit.GetSqlInsertIntoStringForAuditColumns()
                   sDataValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
               End If

               ' The id is drawn from the sequence before the insert runs, so every call gets a
               ' distinct surface id.
               Dim iIdDocumentoSuperficie As Integer = Database.Item("DBCentral").Sequences.GetNextSequence(21)
               dbConn = dbTrans.Connection
               dbcmd = Consultas.dbCmdInsertSuperficieDocumento(iIdDocumentoSuperficie, iIdExpediente, iIdDocumento, iPlanta, iIdTipoPlanta, iIdTipoSuperficie, iIdCoeficienteUsoCt, dCt, iIdCoeficienteUsoCu, dCu, iNumeroPlantas, dSuperficie, oAuditValues)
               ' Binding the command to dbTrans makes the row part of the caller's unit of work.
               ' It is committed or rolled back with the other document writes.
               dbcmd.Transaction = dbTrans
               Database.Item("DBCentral").ExecuteQuery(dbcmd)

           Catch elogEx As LogSavedException
               Throw elogEx
           Catch ex As Exception
               LogServer.SaveErrorInLogFile(ex)
               Throw (New LogSavedException)
           Finally
           End Try
       End Sub
       ''' <summary>
       ''' Deletes the technical-supervision surfaces of one document inside the caller's
       ''' transaction. The audit values go to the delete builder.
       ''' </summary>
       Public Sub EliminarSuperficiesSupervisionTecnicaDocumento(ByRef dbTrans As IDbTransaction, iIdExpediente As Integer, iIdDocumento As Integer, oAuditValues() As Object)
           Dim dbcmd As IDbCommand

           Try
               dbcmd = Consultas.dbCmdDeleteDocumentosSuperficiesSupervisionTecnica(iIdExpediente, iIdDocumento, oAuditValues)
               dbcmd.Transaction = dbTrans
               Database.Item("DBCentral").ExecuteQuery(dbcmd)

           Catch elogEx As LogSavedException
               Throw elogEx
           Catch ex As Exception
               LogServer.SaveErrorInLogFile(ex)
               Throw (New LogSavedException)
           Finally
           End Try
       End Sub
       ''' <summary>
       ''' Deletes the document's surface rows used for the fee scale, inside the caller's
       ''' transaction. It uses a different builder from the technical-supervision delete above.
       ''' </summary>
       Public Sub EliminarSuperficiesBaremarDocumento(ByRef dbTrans As IDbTransaction, iIdExpediente As Integer, iIdDocumento As Integer, oAuditValues() As Object)
           Dim dbcmd As IDbCommand

           Try
               dbcmd = Consultas.dbCmdDeleteSuperficiesDocumento(iIdExpediente, iIdDocumento, oAuditValues)
               dbcmd.Transaction = dbTrans
               Database.Item("DBCentral").ExecuteQuery(dbcmd)

           Catch elogEx As LogSavedException
               Throw elogEx
           Catch ex As Exception
               LogServer.SaveErrorInLogFile(ex)
               Throw (New LogSavedException)
           Finally
           End Try
       End Sub
       ''' <summary>
       ''' Links an architect to a document. It works out the signature flag, the initial IRPF
       ''' percentage and the payment channel from the architect's own data, then inserts the link.
       ''' In TORNERA mode it may also store a review note. Finally it adds one function row and one
       ''' history row for each function id in the comma-separated list.
       ''' </summary>
       Public Sub InsertarColegiadoDeDocumento(ByRef dbTrans As IDbTransaction, iIdExpediente As Integer, iIdDocumento As Integer, iIdColegiado As Integer, sIdsFunciones As String, fPorcentaje As Single, iGestionCobro As Integer,
                                               iIdDelegacion As Integer, iFirma As Byte, oAuditValues() As Object)
           Dim dbcmd As IDbCommand
           Dim sDataColumns As String
           Dim sDataValues As String
           Dim dbConn As IDbConnection
           Dim oArquitecto As Arquitecto
           Dim iPorcentajeIRPFColegiado As Integer
           Dim oC As ConceptosEconomicos
           Dim sResena As String
           Dim iTipoColegiado As Integer

           Try
               If Audit.IsAuditColumnsPresent() Then
                   sDataColumns = Audit.GetSqlInsertIntoStringForAuditColumns()
                   sDataValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
               End If
               oArquitecto = New Arquitecto

               iTipoColegiado = oArquitecto.DameTipoColegiado(iIdColegiado)

               ' The caller's iFirma is overwritten only for types 2, 3 and 4. Every other type
               ' keeps the value passed in.
               If iTipoColegiado = 2 Or iTipoColegiado = 4 Or iTipoColegiado = 3 Then
                   'Se trata de un estudiante o arquitecto en prácticas, no se llenará por defecto la firma.
                   iFirma = 0

               Else

               End If




               ' The IRPF percentage and the payment channel for this delegation are looked up,
               ' not taken from the caller. So the inserted row reflects the architect's current
               ' settings.
               iPorcentajeIRPFColegiado = oArquitecto.GetColegiadoIdPorcentajeIrpfInicial(iIdColegiado)
               oC = New ConceptosEconomicos
               dbcmd = Consultas.dbCmdInsertColegiadoDeDocumento(iIdExpediente, iIdDocumento, iIdColegiado, fPorcentaje, iGestionCobro, iFirma, iPorcentajeIRPFColegiado, oC.DameCanalPagoColegiado(iIdColegiado, iIdDelegacion), sDataColumns, sDataValues)
               dbcmd.Transaction = dbTrans
               Database.Item("DBCentral").ExecuteQuery(dbcmd)

               ' Only in TORNERA mode, and only when the DatosEconomicosResena attribute is
               ' non-empty, the economic info of the inserted architect is updated with that note
               ' in the same transaction.
               If TORNERA Then
                   sResena = DameValorDeAtributo("DatosEconomicosResena")

                   If sResena <> "" Then
                       dbcmd = Consultas.dbCmdUpdateConceptoEconomicosInfoColegiadosResena(iIdExpediente, iIdDocumento, iIdColegiado, sResena)
                       dbcmd.Transaction = dbTrans
                       Database.Item("DBCentral").ExecuteQuery(dbcmd)
                   End If
               End If
               Dim bNuevoCalculoComplejidad = False

               ' The cut-over moment comes from the FechaEntradaNuevoCalculoComplejidad
               ' application setting. From that moment on, the rule below applies.
               If Date.Compare(Now, ConfigurationSettings.AppSettings.Get("FechaEntradaNuevoCalculoComplejidad")) >= 0 Then
                   bNuevoCalculoComplejidad = True
               Else
                   bNuevoCalculoComplejidad = False
               End If
               ' Worked example: after the cut-over, an architect of type 1 keeps their functions,
               ' while one of type 2 has the list emptied. No function or history rows are then
               ' written for type 2.
               If bNuevoCalculoComplejidad And iTipoColegiado > 1 Then
                   sIdsFunciones = ""
               End If
               If sIdsFunciones <> "" Then
                   Dim i As Integer
                   Dim aFunciones() As String  ' Array que contendra los IdsFunciones del control multiselección
                   ' Example: "3,5" gives two passes, each writing a function row and a history
                   ' row. The parts are passed as strings exactly as split, without trimming.
                   aFunciones = sIdsFunciones.Split(",")
                   For i = 0 To aFunciones.Length - 1
                       dbcmd = Consultas.dbCmdInsertFuncionDeColegiado(iIdExpediente, iIdDocumento, iIdColegiado, aFunciones(i), sDataColumns, sDataValues)
                       dbcmd.Transaction = dbTrans
                       Database.Item("DBCentral").ExecuteQuery(dbcmd)
                       dbcmd = Consultas.dbCmdInsertColegiadoEnHistorico(iIdExpediente, iIdDocumento, iIdColegiado, aFunciones(i), sDataColumns, sDataValues)
                       dbcmd.Transaction = dbTrans
                       Database.Item("DBCentral").ExecuteQuery(dbcmd)

                   Next
               End If
           Catch elogEx As LogSavedException
               Throw elogEx
           Catch ex As Exception
               LogServer.SaveErrorInLogFile(ex)
               Throw (New LogSavedException)
           Finally
               ' The helper objects are released whether the inserts succeed or fail.
               oArquitecto = Nothing
               oC = Nothing
           End Try
       End Sub
       ''' <summary>
       ''' Links a commissioning party to a document. It first reads the party's entity type inside
       ''' the same transaction. Then it writes the link row and its history row.
       ''' </summary>
       Public Sub InsertarEncarganteDeDocumento(ByRef dbTrans As IDbTransaction, iIdExpediente As Integer, iIdDocumento As Integer, iIdEncargante As Integer, fPorcentaje As Single, oAuditValues() As Object)
           Dim dbcmd As IDbCommand
           Dim sDataColumns As String
           Dim sDataValues As String
           Dim oEntidad As Entidad
           Dim bTipoPFEncargante As Byte

           Try
               If Audit.IsAuditColumnsPresent() Then
                   sDataColumns = Audit.GetSqlInsertIntoStringForAuditColumns()
                   sDataValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
               End If
               oEntidad = New Entidad
               ' The person-type flag is 1 only for the PFS entity type. Otherwise it keeps the
               ' Byte default of 0.
               If oEntidad.GetTipoEntidad(iIdEncargante, dbTrans) = SolteVan.ComponentesDeServidor.Constantes.TiposEntidades.PFS Then
                   bTipoPFEncargante = 1
               End If
               dbcmd = Consultas.dbCmdInsertEncarganteDocumento(iIdExpediente, iIdDocumento, iIdEncargante, fPorcentaje, bTipoPFEncargante, sDataColumns, sDataValues)
               dbcmd.Transaction = dbTrans
               Database.Item("DBCentral").ExecuteQuery(dbcmd)

               ' The history row is written after the link row and reuses the same audit columns
               ' and values.
               dbcmd = Consultas.dbCmdInsertEncarganteEnHistorico(iIdExpediente, iIdDocumento, iIdEncargante, sDataColumns, sDataValues)
               dbcmd.Transaction = dbTrans
               Database.Item("DBCentral").ExecuteQuery(dbcmd)
           Catch elogEx As LogSavedException
               Throw elogEx
           Catch ex As Exception
               LogServer.SaveErrorInLogFile(ex)
               Throw (New LogSavedException)
           Finally
               oEntidad = Nothing
           End Try
       End Sub
       ''' <summary>
       ''' Overload without a transaction. It passes a Nothing transaction to the main overload,
       ''' which assigns it to the entity lookup and to both insert commands.
       ''' </summary>
       Public Sub InsertarEncarganteDeDocumento(iIdExpediente As Integer, iIdDocumento As Integer, iIdEncargante As Integer, fPorcentaje As Single, oAuditValues() As Object)
           Try
               Dim trans As IDbTransaction = Nothing
               InsertarEncarganteDeDocumento(trans, iIdExpediente, iIdDocumento, iIdEncargante, fPorcentaje, oAuditValues)
           Catch elogEx As LogSavedException
               Throw elogEx
           Catch ex As Exception
               LogServer.SaveErrorInLogFile(ex)
               Throw (New LogSavedException)
           Finally
           End Try
       End Sub

       ''' <summary>
       ''' Returns a detached copy of the document's surfaces in two tables: "Superficies" for the
       ''' fee-scale rows and "SuperficiesSupervisionTecnica" for the technical-supervision rows.
       ''' The working DataSet is disposed in Finally, after Copy has duplicated its tables and rows
       ''' into the returned one.
       ''' </summary>
       Public Function DameSuperficiesDeDocumentoClonado(Id_Expediente As Integer, Id_Documento As Integer) As Data.DataSet
           Dim dbcmd As IDbCommand
           Dim dsdatos As DataSet = Nothing
           Try
               dsdatos = New DataSet
               dbcmd = Consultas.dbCmdSelectDocumentos_Superficies_Baremar(Id_Expediente, Id_Documento, True)
               Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, dsdatos, "Superficies")

               'Valores de Supervision Tecnica
               dbcmd = Consultas.dbCmdSelectDocumentoSuperficies(Id_Expediente, Id_Documento, 2)
               Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, dsdatos, "SuperficiesSupervisionTecnica")

               Return dsdatos.Copy
           Catch elogEx As LogSavedException
               Throw elogEx
           Catch ex As Exception
               LogServer.SaveErrorInLogFile(ex)
               Throw (New LogSavedException)
           Finally
               If dsdatos IsNot Nothing Then
                   dsdatos.Dispose()
                   dsdatos = Nothing
               End If
           End Try
       End Function
       ''' <summary>
       ''' Reads the same two surface tables as the cloned variant. When dbtrans is given, both
       ''' queries join it, so they can see rows written earlier in that still-open transaction.
       ''' </summary>
       Public Function DameSuperficiesDeDocumento(Id_Expediente As Integer, Id_Documento As Integer, dbtrans As IDbTransaction) As Data.DataSet
           Dim dbcmd As IDbCommand
           Dim dsdatos As DataSet = Nothing
           Try
               dsdatos = New DataSet
               dbcmd = Consultas.dbCmdSelectDocumentos_Superficies_Baremar(Id_Expediente, Id_Documento, True)
               If dbtrans IsNot Nothing Then dbcmd.Transaction = dbtrans
               Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, dsdatos, "Superficies")

               'Valores de Supervision Tecnica
               dbcmd = Consultas.dbCmdSelectDocumentoSuperficies(Id_Expediente, Id_Documento, 2)
               If dbtrans IsNot Nothing Then dbcmd.Transaction = dbtrans
               Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, dsdatos, "SuperficiesSupervisionTecnica")

               Return dsdatos
           Catch elogEx As LogSavedException
               Throw elogEx
           Catch ex As Exception
               LogServer.SaveErrorInLogFile(ex)
               Throw (New LogSavedException)
           Finally
               If dsdatos IsNot Nothing Then
                   dsdatos.Dispose()
                   dsdatos = Nothing
               End If
           End Try
       End Function

       ''' <summary>
       ''' Inserts one phase row for a document inside the caller's transaction. The row records
       ''' whether the phase is an installation, its percentage and its group.
       ''' </summary>
       Public Function GuardarFaseDeDocumento(ByRef dbTrans As IDbTransaction, iIdExpediente As Integer, iIdDocumento As Integer,
                                              iIdFase As Integer, bInstalacion As Boolean, dPorcentaje As Number, iGrupo As Integer,
                                              oAuditValues() As Object)
           Dim dbcmd As IDbCommand
           Dim sDataColumns As String
           Dim sDataValues As String
           Dim dbConn As IDbConnection

           Try
               If Audit.IsAuditColumnsPresent() Then
                   sDataColumns = Audit.GetSqlInsertIntoStringForAuditColumns()
                   sDataValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
               End If
               dbConn = dbTrans.Connection
               dbcmd = Consultas.dbCmdInsertFaseDeDocumento(iIdExpediente, iIdDocumento, iIdFase, bInstalacion, dPorcentaje, iGrupo, oAuditValues)
               dbcmd.Transaction = dbTrans
               Database.Item("DBCentral").ExecuteQuery(dbcmd)
           Catch elogEx As LogSavedException
               Throw elogEx
           Catch ex As Exception
               LogServer.SaveErrorInLogFile(ex)
               Throw (New LogSavedException)
           Finally
           End Try
       End Function


       ''' <summary>
       ''' Loads the distribution settings into a DataSet table named "RepartoVD". The caller can
       ''' edit it and hand it back to ActualizaRepartoVD.
       ''' </summary>
       Public Function GetDatosRepartoVD()
           Dim dbcmd As IDbCommand
           Try
               Dim ds As New DataSet
               dbcmd = Consultas.dbCmdGetDatosNuevoRepartoVD()
               Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, ds, "RepartoVD")
               Return ds
           Catch elogEx As LogSavedException
               Throw elogEx
           Catch ex As Exception
               LogServer.SaveErrorInLogFile(ex)
               Throw (New LogSavedException)
           End Try
       End Function
       ''' <summary>
       ''' Writes back only the rows whose RowState is Modified, one update per row, stamped with
       ''' sUsuario. Added and deleted rows are ignored. Example: three rows with one edited produce
       ''' a single update. No transaction is used, so if a later update fails, the earlier ones
       ''' stay applied.
       ''' </summary>
       Public Function ActualizaRepartoVD(dTable As DataTable, sUsuario As String)
           Dim dbcmd As IDbCommand
           Try

               Dim dRowIni As DataRow
               For Each dRowIni In dTable.Rows
                   If dRowIni.RowState = DataRowState.Modified Then
                       dbcmd = Consultas.dbCmdUpdateNuevoRepartoVD(dRowIni, {sUsuario})
                       Database.Item("DBCentral").ExecuteQuery(dbcmd)
                   End If

               Next
           Catch elogEx As LogSavedException
               Throw elogEx
           Catch ex As Exception
               LogServer.SaveErrorInLogFile(ex)
               Throw (New LogSavedException)
           End Try
       End Function

#End Region

#Region "Uso del componente remoto en cliente servicios provenientes de Visual "


       ''' <summary>
       ''' Runs a document search, passing every filter straight to the query builder. The results
       ''' come back in a table named "documentos". The command is disposed in Finally once the
       ''' DataSet has been filled.
       ''' </summary>
       Public Function EncuentraDocumento(iIdColegiado As Integer, iIdioma As Integer, scodigoExpediente As String, scodigodocumento As String,
                                  itipotramitacion As Number, iestadovisado As Number,
                                  sentrefechaentrada As String, syfechaentrada As String, sentrefechavisado As String,
                                  syfechavisado As String, stipotitulo As String, stitulo As String, stipoincidencias As String,
                                  sincidencias As String, inumreg As Integer) As DataSet
           Dim dbcmd As IDbCommand
           Dim dsDatos As DataSet

           Try
               dsDatos = New DataSet
               dbcmd = Consultas.dbCmdEncuentraDocumentos(iIdColegiado, iIdioma, scodigoExpediente, scodigodocumento, itipotramitacion, iestadovisado, sentrefechaentrada, syfechaentrada, sentrefechavisado, syfechavisado, stipotitulo, stitulo, stipoincidencias, sincidencias, inumreg)
               Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, dsDatos, "documentos")

               Return dsDatos
           Catch elogEx As LogSavedException
               Throw elogEx
           Catch ex As Exception
               LogServer.SaveErrorInLogFile(ex)
               Throw (New LogSavedException)
           Finally
               If dbcmd IsNot Nothing Then
                   CType(dbcmd, IDisposable).Dispose()
                   dbcmd = Nothing
               End If
           End Try
       End Function

       ''' <summary>
       ''' Returns the most recent documents for an architect's user, filtered by parent state and a
       ''' list of states, in a table named "UltimosDocumentos".
       ''' </summary>
       Public Function DameUltimosdocumentos(sUsuarioColegiado As String, iEstadoDocumentoPadre As Integer, sEstados As String, iNumeroUltimosDocumentos As Integer, iIdColegiado As Integer) As DataSet
           Dim dbcmd As IDbCommand
           Dim dsDatos As DataSet
           Try
               dsDatos = New DataSet
               dbcmd = Consultas.dbCmdSelectUltimosDocumentos(sUsuarioColegiado, iEstadoDocumentoPadre, sEstados, iNumeroUltimosDocumentos, iIdColegiado)
               Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, dsDatos, "UltimosDocumentos")
           Catch elogEx As LogSavedException
               Throw elogEx
           Catch ex As Exception
               LogServer.SaveErrorInLogFile(ex)
               Throw (New LogSavedException)
           Finally
               If dbcmd IsNot Nothing Then dbcmd.Dispose()
           End Try

           Return dsDatos
       End Function

       ''' <summary>
       ''' Builds the web view of one document from two queries: its main data in "Estado" and the
       ''' notices sent for it in "Avisos". The three -1 arguments are passed to the notices query
       ''' as they stand.
       ''' </summary>
       Public Function DameDocumentoweb(iIdioma As Integer, iIdExpediente As Integer, iIdDocumento As Integer) As DataSet
           Dim dbcmd As IDbCommand
           Dim dbcmd2 As IDbCommand
           Dim dsDatos As DataSet

           Try
               dsDatos = New DataSet
               'Consutamos los datos principales del documento
               dbcmd = Consultas.dbCmdMuestradatosdocumentoweb(iIdExpediente, iIdDocumento)
               dbcmd2 = Consultas.dbCmdSelectAvisosEnviadosweb(iIdExpediente, iIdDocumento, -1, -1, -1)
               Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, dsDatos, "Estado")
               Database.Item("DBCentral").GetDataSetFromQuery(dbcmd2, dsDatos, "Avisos")
           Catch elogEx As LogSavedException
               Throw elogEx
           Catch ex As Exception
               LogServer.SaveErrorInLogFile(ex)
               Throw (New LogSavedException)
           Finally
               If dbcmd IsNot Nothing Then dbcmd.Dispose()

           End Try
           Return dsDatos
       End Function

       ''' <summary>
       ''' Gathers what a resync needs in one DataSet. The "Documentos" table holds the file's
       ''' document numbers and titles, and is filled only when iIdExpediente is positive.
       ''' "DocumentosReSincronizar" holds the documents to resend within the date range.
       ''' "DocumentosEstadosReSincronizar" holds the list of states.
       ''' </summary>
       Public Function dSetGetDocumentosReSincronizar(iIdExpediente As Integer, sCodDelegacionTramite As String, dtFechaInicial As Date, dtFechaFinal As Date) As DataSet
           Dim dsDocumentBatch As DataSet
           Dim dbcmd As IDbCommand
           Dim oExpediente As Expediente

           Try
               dsDocumentBatch = New DataSet
               oExpediente = New Expediente

               If iIdExpediente > 0 Then
                   dbcmd = Consultas.dbCmdSelectNumeroYTituloDeDocumentosEnExpediente(iIdExpediente)
                   Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, dsDocumentBatch, "Documentos")
               End If

               ' Abre y rellena con los documentos que hay que reenviar. A final date of
               ' Date.MinValue (#12:00:00 AM#, as the resync screen passes) leaves the range open.
               dbcmd = Consultas.dbCmdSelectDocumentosReSincronizar(iIdExpediente, -1, dtFechaInicial, If(dtFechaFinal = Date.MinValue, Nothing, CObj(dtFechaFinal)))
               Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, dsDocumentBatch, "DocumentosReSincronizar")

               ' The states query takes no filter, so it is read on every call, whatever file or
               ' dates are given.
               dbcmd = Consultas.dbCmdSelectDocumentosEstadosReSincronizar()
               Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, dsDocumentBatch, "DocumentosEstadosReSincronizar")

           Catch elogEx As LogSavedException
               Throw elogEx
           Catch ex As Exception
               LogServer.SaveErrorInLogFile(ex)
               Throw (New LogSavedException)
           Finally
           End Try

           ' The DataSet is returned after the Try, so the caller receives all three tables that
           ' were filled.
           Return dsDocumentBatch

       End Function

#End Region

   End Class
