' Builds document and case file data for the Expediente class against the "DBCentral" database. It
' produces a per-document table of state flags, open incident counts and pending amounts. It
' copies a document's surface rows into the case file inside one transaction, resolves case file
' ids from codes through fallback queries, and assembles a per-document technical summary. Every
' public member follows the same error contract: a LogSavedException is rethrown untouched, and
' any other exception is written with LogServer.SaveErrorInLogFile and replaced by a new
' LogSavedException. The Constantes.TORNERA flag switches off both the pending amount columns and
' the antecedent lookup.
Option Strict Off
Option Explicit On

Imports Generic
Imports Generic.Util
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.WorkFlow
Imports Generic.Databases
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Comun
Imports SolteVan.ComponentesDeServidor.Personas
Imports SolteVan.ComponentesDeServidor.Tramites
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports System.Web

Partial Public Class Expediente
    Inherits MarshalByRefObject
    Implements IAvisable


#Region " DEFINICIONES "
#End Region

#Region " GET "

#Region " GET DOCUMENTOS "

    ''' <summary>
    ''' Returns the documents of one case file matching iIdDocumento, each enriched with computed
    ''' columns. The loop works row by row: it counts open incidents with a scalar query, sums the
    ''' pending amounts when TORNERA is off, and sets six Boolean state flags by asking
    ''' Documento.ComprobarEstados about one state each.
    ''' </summary>
    Public Function GetDocumentoDeExpediente(ByVal iIdExpediente As Integer, _
                                             ByVal iIdDocumento As Integer) As DataTable

        Dim oDbCmd As IDbCommand
        Dim oDs As DataSet
        Dim iCont As Integer
        Dim iNumIncidencias As Integer
        Dim iCont2 As Integer
        Dim oDocumento As RegistroDocumental.Documento
        Dim oResumenesEconomicos As GestionEconomica.ResumenesEconomicos

        Try
            oDs = New DataSet()

            ' The loop below handles however many rows this query returns; if it returns none, the
            ' table comes back with the added columns and no rows.
            oDbCmd = Consultas.dbCmdSelectDocumentoDeExpediente(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(oDbCmd, oDs, TABLA_DOCUMENTOS)

            ' The computed columns are appended after the fill, so they hold DBNull until the loop
            ' assigns them for each row.
            oDs.Tables(TABLA_DOCUMENTOS).Columns.Add("Retenido", Type.GetType("System.Boolean"))
            oDs.Tables(TABLA_DOCUMENTOS).Columns.Add("Preparado", Type.GetType("System.Boolean"))
            oDs.Tables(TABLA_DOCUMENTOS).Columns.Add("Retirado", Type.GetType("System.Boolean"))
            oDs.Tables(TABLA_DOCUMENTOS).Columns.Add("PendienteAprobadoTecnico", Type.GetType("System.Boolean"))
            oDs.Tables(TABLA_DOCUMENTOS).Columns.Add("Baremado", Type.GetType("System.Boolean"))
            oDs.Tables(TABLA_DOCUMENTOS).Columns.Add("DatosEconomicosIntroducidos", Type.GetType("System.Boolean"))
            ' Incidencias is typed Int16, while the count is read into an Integer and converted
            ' implicitly on assignment under Option Strict Off.
            oDs.Tables(TABLA_DOCUMENTOS).Columns.Add("Incidencias", Type.GetType("System.Int16"))

            ' Both pending amount columns exist only when TORNERA is off. Code reading
            ' them must check the same flag.
            If Not (Constantes.TORNERA) Then
                oDs.Tables(TABLA_DOCUMENTOS).Columns.Add("PendienteCols", Type.GetType("System.String"))
                oDs.Tables(TABLA_DOCUMENTOS).Columns.Add("PendienteEncs", Type.GetType("System.String"))
            End If

            ' A single Documento instance serves the state checks of every row.
            oDocumento = New RegistroDocumental.Documento

            For iCont = 0 To oDs.Tables(TABLA_DOCUMENTOS).Rows.Count - 1

                'sacamos el número de incidencias abiertas de este documento
                oDbCmd = Consultas.dbCmdSelectNumIncidenciasAbiertasDocumento(iIdExpediente, _
                                                                              oDs.Tables(TABLA_DOCUMENTOS).Rows(iCont).Item("id_documento"))
                ' The scalar result is converted implicitly to Integer because Option Strict is
                ' Off.
                iNumIncidencias = Database.Item("DBCentral").GetScalarFromQuery(oDbCmd)
                oDs.Tables(TABLA_DOCUMENTOS).Rows(iCont).Item("Incidencias") = iNumIncidencias

                'sacamos los conceptos pendientes de liquidar
                If Not (Constantes.TORNERA) Then
                    ' A fresh ResumenesEconomicos is created for every document row.
                    oResumenesEconomicos = New GestionEconomica.ResumenesEconomicos

                    Dim oTablaCe As New DataTable
                    ' The empty Catch lets a failure in fetching or summing concepts leave this
                    ' row's PendienteCols and PendienteEncs as DBNull. The state flags below are
                    ' still computed and the loop continues.
                    Try
                        ' The concepts are requested for this row's id_documento, with False and
                        ' Nothing passed as the last two arguments.
                        oTablaCe = oResumenesEconomicos.dTableGetConceptosEconomicosProvisionalesDocumentoNav(iIdExpediente,
                                                                                                     oDs.Tables(TABLA_DOCUMENTOS).Rows(iCont).Item("id_documento"),
                                                                                                     False, Nothing)

                        ' The accumulators are declared inside the loop, so each document starts
                        ' from zero.
                        Dim dPendienteLiquidarCols As Double = 0
                        Dim dPendienteLiquidarEncs As Double = 0
                        For iCont2 = 0 To oTablaCe.Rows.Count - 1
                            ' Concepts with id_entidad_emisora 0 accumulate into the Cols total
                            ' and all others into the Encs total. Each adds Importe minus
                            ' Importe_Irpf plus Iva; for example 100 - 15 + 21 adds 106.
                            If oTablaCe.Rows(iCont2).Item("id_entidad_emisora") = 0 Then
                                dPendienteLiquidarCols += oTablaCe.Rows(iCont2).Item("Importe") - oTablaCe.Rows(iCont2).Item("Importe_Irpf") + oTablaCe.Rows(iCont2).Item("Iva")
                            Else
                                dPendienteLiquidarEncs += oTablaCe.Rows(iCont2).Item("Importe") - oTablaCe.Rows(iCont2).Item("Importe_Irpf") + oTablaCe.Rows(iCont2).Item("Iva")
                            End If
                        Next

                        ' Both totals are rounded to two decimals with the "C" mode and stored in
                        ' String columns.
                        oDs.Tables(TABLA_DOCUMENTOS).Rows(iCont).Item("PendienteCols") = Utilities.Round(dPendienteLiquidarCols, 2, "C")
                        oDs.Tables(TABLA_DOCUMENTOS).Rows(iCont).Item("PendienteEncs") = Utilities.Round(dPendienteLiquidarEncs, 2, "C")

                    Catch ex As Exception

                    End Try
                End If

                'retenido
                oDs.Tables(TABLA_DOCUMENTOS).Rows(iCont).Item("Retenido") = oDocumento.ComprobarEstados(iIdExpediente, _
                                                                                                        oDs.Tables(TABLA_DOCUMENTOS).Rows(iCont).Item("id_documento"), _
                                                                                                        Constantes.EstadosDocumento.PendienteModificacionTecnica)

                'preparado
                oDs.Tables(TABLA_DOCUMENTOS).Rows(iCont).Item("Preparado") = oDocumento.ComprobarEstados(iIdExpediente, _
                                                                                                          oDs.Tables(TABLA_DOCUMENTOS).Rows(iCont).Item("id_documento"), _
                                                                                                          Constantes.EstadosDocumento.PreparadoParaRetirar)

                'retirado
                oDs.Tables(TABLA_DOCUMENTOS).Rows(iCont).Item("Retirado") = oDocumento.ComprobarEstados(iIdExpediente, _
                                                                                                       oDs.Tables(TABLA_DOCUMENTOS).Rows(iCont).Item("id_documento"), _
                                                                                                       Constantes.EstadosDocumento.Retirado)
                'pendienteaprobadotécnico
                oDs.Tables(TABLA_DOCUMENTOS).Rows(iCont).Item("PendienteAprobadoTecnico") = oDocumento.ComprobarEstados(iIdExpediente, _
                                                                                                                         oDs.Tables(TABLA_DOCUMENTOS).Rows(iCont).Item("id_documento"), _
                                                                                                                         Constantes.EstadosDocumento.PendienteAprobadoTecnico)

                'baremado
                oDs.Tables(TABLA_DOCUMENTOS).Rows(iCont).Item("baremado") = oDocumento.ComprobarEstados(iIdExpediente, _
                                                                                                        oDs.Tables(TABLA_DOCUMENTOS).Rows(iCont).Item("id_documento"), _
                                                                                                        Constantes.EstadosDocumento.Baremado)

                'datoseconomicosintroducidos
                oDs.Tables(TABLA_DOCUMENTOS).Rows(iCont).Item("datoseconomicosintroducidos") = oDocumento.ComprobarEstados(iIdExpediente, _
                                                                                                        oDs.Tables(TABLA_DOCUMENTOS).Rows(iCont).Item("id_documento"), _
                                                                                                        Constantes.EstadosDocumento.DatosEconomicosIntroducidos)
            Next


            ' Only the table is returned; clearing oDs in Finally drops the local reference but
            ' not the caller's table.
            Return oDs.Tables(TABLA_DOCUMENTOS)

        Catch ex As LogSavedException
            ' Passing a LogSavedException straight through keeps an error already logged further
            ' down from being logged twice.
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            ' The new LogSavedException carries no inner exception, so the detail survives only in
            ' the log file.
            Throw New LogSavedException
        Finally
            oDs = Nothing
            oDocumento = Nothing
            ' When TORNERA is on, oResumenesEconomicos is never assigned; setting it to Nothing
            ' here is harmless.
            oResumenesEconomicos = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Copies every surface row of one document into the case file's surfaces. It opens a DBCentral
    ''' transaction, reads the rows through Documento.DameSuperficiesDeDocumento within that
    ''' transaction, and writes each row via GuardarSuperficieDeExpediente with the same
    ''' transaction. The commit happens only after all rows are written, so one failing row rolls
    ''' back every insert.
    ''' </summary>
    Public Sub ImportarSuperficiesDocumento(ByVal iIdExpediente As Integer, _
                                  ByVal iIdDocumento As Integer, _
                                  ByVal oAuditValues() As Object)

        Dim oDb As IDbConnection
        Dim oTrans As IDbTransaction
        Dim iCont As Integer
        Dim iPlanta As Integer
        Dim iIdPlanta As Integer
        Dim iTipoPlantaId As Integer
        Dim iCoeficienteCtId As Integer
        Dim iCoeficienteCuId As Integer
        Dim dCt As Double
        Dim dCu As Double
        Dim iNumeroPlantas As Integer
        Dim dSuperficie As Double
        Dim iHistoricoId As Integer
        Dim iTipoSuperficieId As Integer

        Dim oDsSuperficies As DataSet
        Dim oDocumento As RegistroDocumental.Documento

        Try

            ' This empty DataSet is replaced by the one returned from DameSuperficiesDeDocumento.
            oDsSuperficies = New DataSet()
            oTrans = Database.Item("DBCentral").OpenTransaction
            ' The connection is kept separately so that Finally can close it after the transaction
            ' is closed.
            oDb = oTrans.Connection

            oDocumento = New RegistroDocumental.Documento
            ' Passing oTrans makes the read run inside the same transaction as the inserts that
            ' follow.
            oDsSuperficies = oDocumento.DameSuperficiesDeDocumento(iIdExpediente, iIdDocumento, oTrans)

            ' When no DataSet or no rows come back, nothing is written, but the empty transaction
            ' is still committed.
            If Not oDsSuperficies Is Nothing Then
                If oDsSuperficies.Tables("Superficies").Rows.Count > 0 Then
                    For iCont = 0 To oDsSuperficies.Tables("Superficies").Rows.Count - 1
                        iIdPlanta = oDsSuperficies.Tables("Superficies").Rows(iCont).Item("Id_Superficie")
                        iPlanta = oDsSuperficies.Tables("Superficies").Rows(iCont).Item("Planta")
                        iTipoPlantaId = oDsSuperficies.Tables("Superficies").Rows(iCont).Item("Id_Tipo_Planta")
                        iCoeficienteCtId = oDsSuperficies.Tables("Superficies").Rows(iCont).Item("Id_Coeficiente_Uso_Ct")
                        dCt = oDsSuperficies.Tables("Superficies").Rows(iCont).Item("Ct")
                        iCoeficienteCuId = oDsSuperficies.Tables("Superficies").Rows(iCont).Item("Id_Coeficiente_Uso_Cu")
                        dCu = oDsSuperficies.Tables("Superficies").Rows(iCont).Item("Cu")
                        iNumeroPlantas = oDsSuperficies.Tables("Superficies").Rows(iCont).Item("Numero_Plantas")
                        dSuperficie = oDsSuperficies.Tables("Superficies").Rows(iCont).Item("Superficie")
                        ' Imported rows are always saved with historico id 0.
                        iHistoricoId = 0
                        iTipoSuperficieId = oDsSuperficies.Tables("Superficies").Rows(iCont).Item("id_tipo_superficie")

                        ' The document id and the three decimal values are wrapped in Number
                        ' objects before the call; the integer ids are passed as they are.
                        GuardarSuperficieDeExpediente(oTrans, iIdExpediente, _
                                                      New Number(iIdDocumento), iPlanta, _
                                                      iTipoPlantaId, iCoeficienteCtId, _
                                                      New Number(dCt), iCoeficienteCuId, _
                                                      New Number(dCu), iNumeroPlantas, _
                                                      New Number(dSuperficie), iHistoricoId, _
                                                      iTipoSuperficieId, oAuditValues)

                    Next
                End If
            End If

            ' The commit is reached only after every row is saved; any exception before it skips
            ' the commit.
            oTrans.Commit()

        Catch ex As LogSavedException
            ' Rollback runs only when the transaction was opened and still has a connection; if
            ' OpenTransaction itself failed, oTrans is Nothing.
            If (Not oTrans Is Nothing) AndAlso (Not oTrans.Connection Is Nothing) Then oTrans.Rollback()
            Throw ex
        Catch ex As Exception
            ' Rollback happens before logging, so the log write is not part of the discarded work.
            If (Not oTrans Is Nothing) AndAlso (Not oTrans.Connection Is Nothing) Then oTrans.Rollback()
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' The transaction and then the connection are closed on both the success path and the
            ' failure path.
            Database.Item("DBCentral").CloseTransaction(oTrans)
            Database.Item("DBCentral").CloseConnection(oDb)
            oDocumento = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Inserts one surface row for a document into a caller-owned transaction and never commits or
    ''' rolls back itself. The caller must open dbTrans beforehand and decide its outcome
    ''' afterwards.
    ''' </summary>
    Public Sub GuardarSuperficieExpediente(ByRef dbTrans As IDbTransaction, _
                                           ByVal iIdExpediente As Integer, _
                                           ByVal iIdDocumento As Integer, _
                                           ByVal iPlanta As Integer, _
                                           ByVal iIdTipoPlanta As Integer, _
                                           ByVal iIdTipoSuperficie As Integer, _
                                           ByVal iIdCoeficienteUsoCt As Integer, _
                                           ByVal dCt As Number, _
                                           ByVal iIdCoeficienteUsoCu As Integer, _
                                           ByVal dCu As Number, _
                                           ByVal iNumeroPlantas As Integer, _
                                           ByVal dSuperficie As Number, _
                                           ByVal iIdHistorico As Integer, _
                                           ByVal oAuditValues() As Object)


        Dim oDbCmd As IDbCommand
        Dim iId As Integer
        Dim oDbConnection As IDbConnection
        Dim sStringInto As String
        Dim sStringValues As String
        Try
            If (Audit.IsAuditColumnsPresent) Then
                sStringInto = Audit.GetSqlInsertIntoStringForAuditColumns
                sStringValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            ' The new row id comes from sequence 21 of DBCentral before the insert is built.
            iId = Database.Item("DBCentral").Sequences.GetNextSequence(21)
            oDbConnection = dbTrans.Connection

            oDbCmd = Consultas.dbCmdInsertSuperficieDocumento(iId, iIdExpediente, iIdDocumento, iPlanta, iIdTipoPlanta, iIdTipoSuperficie, iIdCoeficienteUsoCt, dCt, iIdCoeficienteUsoCu, dCu, iNumeroPlantas, dSuperficie, oAuditValues)
            ' Binding the command to dbTrans makes the insert commit or roll back together with
            ' the caller's other work.
            oDbCmd.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(oDbCmd)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Resolves a case file id from a study code, running the query inside the caller's transaction
    ''' so that uncommitted rows from that transaction are visible.
    ''' </summary>
    Public Function GetIdExpedienteCodigoEstudio(ByVal dbTrans As IDbTransaction, _
                                                 ByVal sCodigoEstudio As String) As Integer


        Dim oDbCmd As IDbCommand
        Dim iIdExpediente As Integer

        Try
            oDbCmd = Consultas.dbCmdSelectIdExpedienteCodigoEstudio(sCodigoEstudio)
            oDbCmd.Transaction = dbTrans

            ' The scalar is converted implicitly to Integer and returned as it is.
            iIdExpediente = Database.Item("DBCentral").GetScalarFromQuery(oDbCmd)

            Return iIdExpediente
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Resolves a case file id from its code, falling back to the archive code query only when the
    ''' first lookup yields 0.
    ''' </summary>
    Public Function GetIdExpedienteCodigo(ByVal sCodigoExpediente As String) As Integer

        Dim oDbCmd As IDbCommand
        Dim iId As Integer

        Try
            oDbCmd = Consultas.dbCmdSelectIdExpedienteCodigo(sCodigoExpediente)
            iId = Database.Item("DBCentral").GetScalarFromQuery(oDbCmd)
            ' The empty Catch means a failing archive lookup returns the 0 from the first query
            ' instead of raising an error.
            Try
                If iId = 0 Then
                    oDbCmd = Consultas.dbCmdSelectIdExpedienteCodigoArchivo(sCodigoExpediente)
                    iId = Database.Item("DBCentral").GetScalarFromQuery(oDbCmd)
                End If
            Catch ex As Exception

            End Try

            Return iId
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Returns a two-element array: element 0 is the case file id and element 1 is its antecedent's
    ''' id. The main id is sought by code, then by archive code, then by study code, and each step
    ''' runs only while the previous one gave 0. For example, a code known only as a study code
    ''' takes all three queries.
    ''' </summary>
    Public Function GetIdsExpedienteCodigoYAntecedente(ByVal sCodigoExpediente As String) As Integer()

        Dim oDbCmd As IDbCommand
        Dim iId, iIdExp As Integer
        Dim oDsExp As New DataSet
        ' Declaring the bound as 1 gives indices 0 and 1, and both start at 0.
        Dim aDevolver(1) As Integer

        Try
            oDbCmd = Consultas.dbCmdSelectIdExpedienteCodigo(sCodigoExpediente)
            iId = Database.Item("DBCentral").GetScalarFromQuery(oDbCmd)
            If iId = 0 Then
                oDbCmd = Consultas.dbCmdSelectIdExpedienteCodigoArchivo(sCodigoExpediente)
                iId = Database.Item("DBCentral").GetScalarFromQuery(oDbCmd)
            End If
            If iId = 0 Then
                oDbCmd = Consultas.dbCmdSelectIdExpedienteCodigoEstudio(sCodigoExpediente)
                iId = Database.Item("DBCentral").GetScalarFromQuery(oDbCmd)
            End If

            ' The case file row is loaded for whatever id was resolved, including 0 when no lookup
            ' matched.
            oDbCmd = Consultas.dbCmdSelectExpedientes(iId)
            Database.Item("DBCentral").GetDataSetFromQuery(oDbCmd, oDsExp, TABLA_EXPEDIENTE)

            ' The antecedent is only looked up when TORNERA is off, the case file row
            ' exists and its antecedente is neither null nor empty. In every other case element 1
            ' stays 0.
            If Not Constantes.TORNERA Then
                If oDsExp.Tables(TABLA_EXPEDIENTE).Rows.Count > 0 Then
                    If Not oDsExp.Tables(TABLA_EXPEDIENTE).Rows(0).Item("antecedente") Is DBNull.Value AndAlso _
                       oDsExp.Tables(TABLA_EXPEDIENTE).Rows(0).Item("antecedente") <> "" Then
                        ' The antecedent code is resolved by code and then by archive code only;
                        ' unlike the main id, no study code fallback is tried.
                        iIdExp = Database.Item("DBCentral").GetScalarFromQuery(Consultas.dbCmdSelectIdExpedienteCodigo(oDsExp.Tables(TABLA_EXPEDIENTE).Rows(0).Item("antecedente")))
                        If iIdExp = 0 Then
                            iIdExp = Database.Item("DBCentral").GetScalarFromQuery(Consultas.dbCmdSelectIdExpedienteCodigoArchivo(oDsExp.Tables(TABLA_EXPEDIENTE).Rows(0).Item("antecedente")))
                        End If
                    End If
                End If
            End If

            ' A return of {id, 0} can mean TORNERA is on, the case file has no antecedent, or the
            ' antecedent code matched nothing.
            aDevolver(0) = iId
            aDevolver(1) = iIdExp

            Return aDevolver
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oDsExp = Nothing
        End Try
    End Function

#End Region

#Region " DATATABLE "

    ''' <summary>
    ''' Builds a ResumenDatosTecnicos table with one row per document of the case file. Each row
    ''' combines the label and dates from the document list with the figures from Documento's
    ''' per-document summary.
    ''' </summary>
    Public Function dTableGetResumenDatosTecnicosDocumentosEnExpediente(iIdExpediente As Integer) As DataTable

        Dim i As Integer
        Dim oDbCmd As IDbCommand
        Dim oDs As DataSet
        Dim oDocumento As RegistroDocumental.Documento
        Dim iIdDocumento As Integer
        Dim oTabla As DataTable
        Dim oTablaNueva As DataTable
        Dim iCont2 As Integer
        Dim oFila As DataRow

        Try
            oDs = New DataSet()
            oDbCmd = Consultas.dbCmdSelectDocumentosDeExpediente(iIdExpediente)
            ' The documents are read back through Tables(0), which is the table just filled under
            ' TABLA_DOCUMENTOS in this new DataSet.
            Database.Item("DBCentral").GetDataSetFromQuery(oDbCmd, oDs, TABLA_DOCUMENTOS)

            oDocumento = New RegistroDocumental.Documento

            oTablaNueva = New DataTable
            oTablaNueva.TableName = "ResumenDatosTecnicos"
            oTablaNueva.Columns.Add("Documento", Type.GetType("System.String"))
            oTablaNueva.Columns.Add(FECHA_ENTRADA, Type.GetType("System.DateTime"))
            oTablaNueva.Columns.Add("Fecha_Visado", Type.GetType("System.DateTime"))
            oTablaNueva.Columns.Add("Numero_Viviendas", Type.GetType("System.String"))
            oTablaNueva.Columns.Add("Superficie", Type.GetType("System.String"))
            oTablaNueva.Columns.Add("PEM", Type.GetType("System.String"))
            oTablaNueva.Columns.Add("Honorarios_Finales", Type.GetType("System.String"))
            oTablaNueva.Columns.Add("Honorarios_Reales", Type.GetType("System.String"))
            oTablaNueva.Columns.Add("Precio_Final", Type.GetType("System.String"))
            oTablaNueva.Columns.Add("Aportaciones", Type.GetType("System.String"))
            oTablaNueva.Columns.Add("Minutas", Type.GetType("System.String"))
            oTablaNueva.Columns.Add("Asemas", Type.GetType("System.String"))

            For i = 0 To oDs.Tables(0).Rows.Count - 1

                iIdDocumento = oDs.Tables(0).Rows(i).Item("id_documento")
                ' Copy keeps the added columns out of the table Documento returned. Only Rows(0)
                ' is read, so a document whose summary has no rows raises an error, which ends up
                ' as a LogSavedException.
                oTabla = oDocumento.dTableGetResumenDatosTecnicosAportacionesMinutasEnDocumento(iIdExpediente, iIdDocumento).Copy()

                oTabla.Columns.Add("Documento")
                oTabla.Columns.Add(FECHA_ENTRADA)
                oTabla.Columns.Add("Fecha_Visado")
                ' The label joins id and title with a hyphen; for example id 12 and title "Obra"
                ' give "12-Obra".
                oTabla.Rows(0).Item("documento") = oDs.Tables(0).Rows(i).Item("id_Documento") & "-" & oDs.Tables(0).Rows(i).Item("titulo")
                oTabla.Rows(0).Item(FECHA_ENTRADA) = oDs.Tables(0).Rows(i).Item(FECHA_ENTRADA)
                oTabla.Rows(0).Item("Fecha_Visado") = oDs.Tables(0).Rows(i).Item("Fecha_Visado")

                oFila = oTablaNueva.NewRow

                ' Every pass assigns the same values from row 0, so the finished row does not
                ' depend on how many columns oTabla has.
                For iCont2 = 0 To oTabla.Columns.Count - 1
                    oFila.Item("Documento") = oTabla.Rows(0).Item("Documento")
                    ' The dates are taken directly from the document list row rather than from the
                    ' copies made above.
                    oFila.Item(FECHA_ENTRADA) = oDs.Tables(0).Rows(i).Item(FECHA_ENTRADA)
                    oFila.Item("Fecha_Visado") = oDs.Tables(0).Rows(i).Item("Fecha_Visado")
                    oFila.Item("Numero_Viviendas") = oTabla.Rows(0).Item("Numero_Viviendas")
                    oFila.Item("Superficie") = oTabla.Rows(0).Item("Superficie")
                    oFila.Item("PEM") = oTabla.Rows(0).Item("PEM")
                    oFila.Item("Honorarios_Finales") = oTabla.Rows(0).Item("Honorarios_Finales")
                    oFila.Item("Honorarios_Reales") = oTabla.Rows(0).Item("Honorarios_Reales")
                    oFila.Item("Precio_Final") = oTabla.Rows(0).Item("Precio_Final")
                    ' The summary names this column "Aport.", while the output column is named
                    ' Aportaciones.
                    oFila.Item("Aportaciones") = oTabla.Rows(0).Item("Aport.")
                    oFila.Item("Minutas") = oTabla.Rows(0).Item("Minutas")
                    oFila.Item("Asemas") = oTabla.Rows(0).Item("Asemas")
                Next

                ' A case file with no documents yields an empty table that still has all twelve
                ' columns.
                oTablaNueva.Rows.Add(oFila)

            Next

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try

        ' This line is reached only when no exception occurred, since both Catch branches throw.
        Return oTablaNueva
    End Function

#End Region

#Region " CLONAR "

    ''' <summary>
    ''' Clones a case file by calling the longer ClonarExpediente overload with sExpedienteCodigo
    ''' supplied for both of its code arguments.
    ''' </summary>
    Public Function ClonarExpediente(ByVal iIdExpedienteOriginal As Integer, _
                                     ByVal iIdioma As Integer, _
                                     ByVal sExpedienteCodigo As String, _
                                     ByVal sTitulo As String, _
                                     ByVal dtFechaEntrada As DateTime, _
                                     ByVal oArrayDocs As ArrayList, _
                                     ByVal iIdDelegacionTramite As Integer, _
                                     ByVal bSuperficies As Boolean, _
                                     ByVal oAuditValues() As Object) As Integer

        Try
            ' The same code value fills the fourth and fifth arguments; all other arguments pass
            ' through unchanged.
            Return ClonarExpediente(iIdExpedienteOriginal, iIdioma, sExpedienteCodigo, sExpedienteCodigo, _
                                    sTitulo, dtFechaEntrada, oArrayDocs, iIdDelegacionTramite, bSuperficies, oAuditValues)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function

#End Region

#End Region

End Class
