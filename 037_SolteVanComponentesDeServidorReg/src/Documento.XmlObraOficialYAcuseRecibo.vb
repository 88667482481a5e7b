' Fills a caller-supplied DataSet with named tables from the "DBCentral" database for two kinds of
' XML notice. One kind is keyed to a document and its works data; the other is an acknowledgement
' tied to an earlier notice. Each method builds commands through Consultas and loads each result
' into dSetResult under a fixed table name. The first row of the "Documento" table supplies the
' ids (expediente, documento, delegacion) that the later queries need, so the document query must
' run first. Both methods either run on the caller's transaction or open, commit and close their
' own, then append a single-row "InfoAdicional" table. Any failure rolls back an uncommitted
' internal transaction and surfaces as LogSavedException.
Option Explicit On
Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Web
Imports Generic
Imports Generic.Log
Imports Generic.Databases
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports Generic.WorkFlow
Imports System.Data.OleDb
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports ZipForge
Imports System.Web.UI.WebControls
Imports System.Web.Mail
Imports Generic.Reports
Imports SolteVan.ComponentesDeServidor.HojasDatos
Imports System.Net.Mail
Imports SolteVan.ComponentesDeServidor.HojasFaena




Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable

#Region "Partial 24"

#Region "DataSS"

    ''' <summary>
    ''' Loads the tables for the document iObjetoUnico and the entity iIdEntidad in two phases.
    ''' Commands that need only the input ids are built first. Commands that need values read from
    ''' "Documento" are built after it is loaded. With a caller transaction, nothing is committed
    ''' here; without one, an internal transaction is opened and committed after the last query. The
    ''' two branches run the same queries into the same table names, so a change to one must be
    ''' mirrored in the other.
    ''' </summary>
    Private Sub ObtenDataSetXMLRevisionObraOficial(ByRef dbTrans As IDbTransaction, ByVal iIdEntidad As Number, ByRef dSetResult As DataSet, ByVal iObjetoUnico As Integer)

        Dim dbCmd As IDbCommand = Nothing
        Dim dbCmdTelefono As IDbCommand
        Dim dbCmdDirecciones As IDbCommand
        Dim dbCmdFax As IDbCommand
        Dim dbCmdSituacion As IDbCommand
        Dim dbCmdNifEntidad As IDbCommand
        Dim dbCmdDomicilios As IDbCommand
        Dim dbCmdTelefonosDelegacion As IDbCommand
        Dim dbCmdConfiguracionDelegacion As IDbCommand
        Dim dbCmdEncargante As IDbCommand
        Dim dbCmdHonorarios As IDbCommand
        Dim dbCmdDatosTecnicos As IDbCommand
        Dim dbCmdDatosComplementarios As IDbCommand
        Dim dbCmdDatosEcoFases As IDbCommand
        Dim dbCmdDatosEcoFasesTotal As IDbCommand
        Dim dbCmdColegiade As IDbCommand

        ' dbTransInterno is set only when the caller passes no transaction.
        ' bTransInternoConfirmada records whether it was committed, so the catch blocks roll back
        ' only an internal transaction that is still pending.
        Dim dbTransInterno As IDbTransaction
        Dim bTransInternoConfirmada As Boolean
        Dim dbCnxInterno As IDbConnection


        ' These keep their defaults (0 or Nothing) when "Documento" has no rows, and the dependent
        ' queries then run with those defaults rather than being skipped.
        Dim iIdExpediente As Integer
        Dim iIdDocumento As Integer
        Dim iIdDelegacion As Integer
        Dim sCodEstudio As String

        Try
            ' Commands that depend only on the method's parameters are created before the
            ' transaction choice, so both branches share them.
            dbCmd = Consultas.dbCmdSelectXMLDocumento(iObjetoUnico)
            dbCmdHonorarios = Consultas.dbCmdSelectXMLDocumentoHonorarios(iObjetoUnico)
            dbCmdTelefono = Consultas.dbCmdSelectDatosXMLTelefonos(iIdEntidad)
            dbCmdDirecciones = Consultas.dbCmdSelectDatosXMLDirecciones(iIdEntidad, TiposDomicilios.Profesional)
            dbCmdFax = Consultas.dbCmdSelectDatosXMLFaxes(iIdEntidad)
            dbCmdEncargante = Consultas.dbCmdSelectXMLEncargantesDocumento(iObjetoUnico)
            dbCmdSituacion = Consultas.dbCmdSelectXMLSituacionExpediente(iObjetoUnico)
            dbCmdColegiade = Consultas.dbCmdSelectXMLColegiadoDocumento(iObjetoUnico, iIdEntidad.Value)

            ' Caller-transaction branch: each command is enlisted on dbTrans before it runs, and
            ' each result lands in dSetResult under the given table name. dbTrans is not committed
            ' or closed anywhere in this method.
            If dbTrans IsNot Nothing Then
                dbCmd.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetResult, "Documento")

                dbCmdHonorarios.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdHonorarios, dSetResult, "Honorarios")

                dbCmdTelefono.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdTelefono, dSetResult, "Telefonos")

                dbCmdDirecciones.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdDirecciones, dSetResult, "DireccionesEntidadAviso")

                dbCmdFax.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdFax, dSetResult, "Faxes")

                dbCmdEncargante.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdEncargante, dSetResult, "Encargantes")

                dbCmdSituacion.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSituacion, dSetResult, "Situacion")

                dbCmdColegiade.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdColegiade, dSetResult, "Colegiado")

                ' Only the first row of "Documento" is read; if the query returned two rows, the
                ' second row's ids would be ignored by every later query.
                If dSetResult.Tables("Documento").Rows.Count > 0 Then
                    iIdExpediente = dSetResult.Tables("Documento").Rows(0).Item("id_expediente")
                    iIdDocumento = dSetResult.Tables("Documento").Rows(0).Item("id_documento")
                    iIdDelegacion = dSetResult.Tables("Documento").Rows(0).Item("id_delegacion_tramite")
                    sCodEstudio = dSetResult.Tables("Documento").Rows(0).Item("expediente_codigo_estudio")
                End If

                ' From here on, every command takes ids read from "Documento", so these calls must
                ' stay after the document query at the top of the branch.
                dbCmdDatosTecnicos = Consultas.dbCmdSelectDocumentoDatosTecnicosObraOficial(iIdExpediente, iIdDocumento)
                dbCmdDatosTecnicos.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdDatosTecnicos, dSetResult, "DatosTecnicosObraOficial")

                ' "ConceptosTotal" and "Conceptos" use the same key (expediente, documento and the
                ' entity's Value), and both come from this second phase.
                dbCmdDatosEcoFasesTotal = Consultas.dbCmdSelectDatosComplementariosObraOficialEcoFasesTotal(iIdExpediente, iIdDocumento, iIdEntidad.Value)
                dbCmdDatosEcoFasesTotal.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdDatosEcoFasesTotal, dSetResult, "ConceptosTotal")

                ' The delegacion id comes from the document's id_delegacion_tramite, not from
                ' iIdEntidad; the next four delegacion tables all use it.
                dbCmdNifEntidad = Consultas.dbCmdSelectXMLNifEntidad(iIdDelegacion)
                dbCmdNifEntidad.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdNifEntidad, dSetResult, "Delegacion")

                dbCmdDatosComplementarios = Consultas.dbCmdSelectDatosComplementariosObraOficial(sCodEstudio)
                dbCmdDatosComplementarios.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdDatosComplementarios, dSetResult, "DatosComplementariosObraOficial")

                dbCmdDatosEcoFases = Consultas.dbCmdSelectDatosComplementariosObraOficialEcoFases(iIdExpediente, iIdDocumento, iIdEntidad.Value)
                dbCmdDatosEcoFases.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdDatosEcoFases, dSetResult, "Conceptos")

                dbCmdDomicilios = Consultas.dbCmdSelectXMLDomiciliosEntidad(iIdDelegacion, TiposDomicilios.Profesional)
                dbCmdDomicilios.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdDomicilios, dSetResult, "DireccionDelegacion")

                dbCmdTelefonosDelegacion = Consultas.dbCmdSelectXMLTelefonos(iIdDelegacion)
                dbCmdTelefonosDelegacion.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdTelefonosDelegacion, dSetResult, "TelefonoDelegacion")

                dbCmdConfiguracionDelegacion = Consultas.dbCmdSelectXMLConfiguracionDelegacion(iIdDelegacion, TiposDomicilios.Profesional)
                dbCmdConfiguracionDelegacion.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdConfiguracionDelegacion, dSetResult, "ConfiguracionDelegacion")
            Else
                ' Internal branch: the connection is taken from the new transaction so the Finally
                ' block can close both. The ByRef dbTrans is left as Nothing for the caller.
                dbTransInterno = Database.Item("DBCentral").OpenTransaction()
                dbCnxInterno = dbTransInterno.Connection

                dbCmd.Transaction = dbTransInterno
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetResult, "Documento")

                dbCmdHonorarios.Transaction = dbTransInterno
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdHonorarios, dSetResult, "Honorarios")

                dbCmdTelefono.Transaction = dbTransInterno
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdTelefono, dSetResult, "Telefonos")

                dbCmdDirecciones.Transaction = dbTransInterno
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdDirecciones, dSetResult, "DireccionesEntidadAviso")

                dbCmdFax.Transaction = dbTransInterno
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdFax, dSetResult, "Faxes")

                dbCmdEncargante.Transaction = dbTransInterno
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdEncargante, dSetResult, "Encargantes")

                dbCmdNifEntidad = Consultas.dbCmdSelectXMLNifEntidad(iIdDelegacion)
                ' Same query order and table names as the caller-transaction branch, but enlisted
                ' on the internal transaction.
                dbCmdSituacion.Transaction = dbTransInterno
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSituacion, dSetResult, "Situacion")

                dbCmdColegiade.Transaction = dbTransInterno
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdColegiade, dSetResult, "Colegiado")

                ' As in the other branch, only the first document row feeds the second-phase
                ' queries.
                If dSetResult.Tables("Documento").Rows.Count > 0 Then
                    iIdExpediente = dSetResult.Tables("Documento").Rows(0).Item("id_expediente")
                    iIdDocumento = dSetResult.Tables("Documento").Rows(0).Item("id_documento")
                    iIdDelegacion = dSetResult.Tables("Documento").Rows(0).Item("id_delegacion_tramite")
                    sCodEstudio = dSetResult.Tables("Documento").Rows(0).Item("expediente_codigo_estudio")
                End If

                dbCmdDatosTecnicos = Consultas.dbCmdSelectDocumentoDatosTecnicosObraOficial(iIdExpediente, iIdDocumento)
                dbCmdDatosTecnicos.Transaction = dbTransInterno
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdDatosTecnicos, dSetResult, "DatosTecnicosObraOficial")

                dbCmdDatosEcoFasesTotal = Consultas.dbCmdSelectDatosComplementariosObraOficialEcoFasesTotal(iIdExpediente, iIdDocumento, iIdEntidad.Value)
                dbCmdDatosEcoFasesTotal.Transaction = dbTransInterno
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdDatosEcoFasesTotal, dSetResult, "ConceptosTotal")

                dbCmdNifEntidad = Consultas.dbCmdSelectXMLNifEntidad(iIdDelegacion)
                dbCmdNifEntidad.Transaction = dbTransInterno
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdNifEntidad, dSetResult, "Delegacion")

                dbCmdDatosComplementarios = Consultas.dbCmdSelectDatosComplementariosObraOficial(sCodEstudio)
                dbCmdDatosComplementarios.Transaction = dbTransInterno
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdDatosComplementarios, dSetResult, "DatosComplementariosObraOficial")

                dbCmdDatosEcoFases = Consultas.dbCmdSelectDatosComplementariosObraOficialEcoFases(iIdExpediente, iIdDocumento, iIdEntidad.Value)
                dbCmdDatosEcoFases.Transaction = dbTransInterno
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdDatosEcoFases, dSetResult, "Conceptos")

                dbCmdDomicilios = Consultas.dbCmdSelectXMLDomiciliosEntidad(iIdDelegacion, TiposDomicilios.Profesional)
                dbCmdDomicilios.Transaction = dbTransInterno
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdDomicilios, dSetResult, "DireccionDelegacion")

                dbCmdTelefonosDelegacion = Consultas.dbCmdSelectXMLTelefonos(iIdDelegacion)
                dbCmdTelefonosDelegacion.Transaction = dbTransInterno
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdTelefonosDelegacion, dSetResult, "TelefonoDelegacion")

                dbCmdConfiguracionDelegacion = Consultas.dbCmdSelectXMLConfiguracionDelegacion(iIdDelegacion, TiposDomicilios.Profesional)
                dbCmdConfiguracionDelegacion.Transaction = dbTransInterno
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdConfiguracionDelegacion, dSetResult, "ConfiguracionDelegacion")

                ' Commit comes after the last read, and the flag is set immediately. A later
                ' failure, for example while building "InfoAdicional", therefore does not try to
                ' roll back a transaction that is already committed.
                dbTransInterno.Commit()
                bTransInternoConfirmada = True
            End If

            'Ahora añadimos una tabla con un par de datos que faltan en el XML
            Dim dtTabla As New DataTable("InfoAdicional")
            ' All four columns are strings, so the dates are stored as already-formatted text
            ' rather than DateTime values.
            dtTabla.Columns.Add("Fecha_Aviso", Type.GetType("System.String"))
            dtTabla.Columns.Add("Fecha_Aviso_Plazo_Primero", Type.GetType("System.String"))
            dtTabla.Columns.Add("Fecha_Aviso_Plazo_Segundo", Type.GetType("System.String"))
            dtTabla.Columns.Add("Fecha_Aviso_Plazo_Tercero", Type.GetType("System.String"))

            Dim drTablaFila As DataRow
            drTablaFila = dtTabla.NewRow
            ' The date is assembled by hand as day/month/year with no zero padding: day 5 of month
            ' 3 yields "5/3/" followed by the four-digit year.
            drTablaFila("Fecha_Aviso") = Now.Day.ToString() & "/" & Now.Month.ToString() & "/" & Now.Year.ToString()
            ' Each deadline is today plus a whole number of days taken from the app settings.
            ' AddDays carries over month and year boundaries: a setting of 30 read on the 20th of
            ' a 31-day month gives the 19th of the next month. A non-numeric setting makes CInt
            ' throw InvalidCastException, which the generic catch logs.
            drTablaFila("Fecha_Aviso_Plazo_Primero") = Now.AddDays(CInt(ConfigurationSettings.AppSettings.Get("PlazoDiasPagosAvisosDevengo_Primero"))).Day.ToString() & "/" & Now.AddDays(CInt(ConfigurationSettings.AppSettings.Get("PlazoDiasPagosAvisosDevengo_Primero"))).Month.ToString() & "/" & Now.AddDays(CInt(ConfigurationSettings.AppSettings.Get("PlazoDiasPagosAvisosDevengo_Primero"))).Year.ToString()
            ' Same construction as the first deadline, using the second settings key; the three
            ' deadlines are independent and need not be in increasing order.
            drTablaFila("Fecha_Aviso_Plazo_Segundo") = Now.AddDays(CInt(ConfigurationSettings.AppSettings.Get("PlazoDiasPagosAvisosDevengo_Segundo"))).Day.ToString() & "/" & Now.AddDays(CInt(ConfigurationSettings.AppSettings.Get("PlazoDiasPagosAvisosDevengo_Segundo"))).Month.ToString() & "/" & Now.AddDays(CInt(ConfigurationSettings.AppSettings.Get("PlazoDiasPagosAvisosDevengo_Segundo"))).Year.ToString()
            ' Third deadline, same day/month/year text format as the other three columns.
            drTablaFila("Fecha_Aviso_Plazo_Tercero") = Now.AddDays(CInt(ConfigurationSettings.AppSettings.Get("PlazoDiasPagosAvisosDevengo_Tercero"))).Day.ToString() & "/" & Now.AddDays(CInt(ConfigurationSettings.AppSettings.Get("PlazoDiasPagosAvisosDevengo_Tercero"))).Month.ToString() & "/" & Now.AddDays(CInt(ConfigurationSettings.AppSettings.Get("PlazoDiasPagosAvisosDevengo_Tercero"))).Year.ToString()
            dtTabla.Rows.Add(drTablaFila)

            dSetResult.Tables.Add(dtTabla)

        Catch ex As LogSavedException
            If dbTransInterno IsNot Nothing AndAlso Not bTransInternoConfirmada Then
                dbTransInterno.Rollback()
            End If

            Throw ex
        Catch ex As Exception
            If dbTransInterno IsNot Nothing AndAlso Not bTransInternoConfirmada Then
                dbTransInterno.Rollback()
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally
            ' The Finally block runs on both branches. In the caller-transaction path,
            ' dbTransInterno and dbCnxInterno are Nothing, and dbTrans is never passed to these
            ' calls.
            Database.Item("DBCentral").CloseTransaction(dbTransInterno)
            Database.Item("DBCentral").CloseConnection(dbCnxInterno)
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            dbCmdNifEntidad = Nothing
            dbCmdDomicilios = Nothing
            dbCmdTelefonosDelegacion = Nothing
            dbCmdConfiguracionDelegacion = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Loads the tables for an acknowledgement of the earlier notice iIdAvisoOriginal, using the
    ''' same two-branch transaction pattern as the method above. The entity address is looked up as
    ''' Fiscal and falls back to Profesional when none is found. All colegiados of the document are
    ''' loaded, and the first one keys the renuncias query. InfoAdicional carries the original
    ''' notice's entry date, entity address, acuse_recibo and series.
    ''' </summary>
    Private Sub ObtenDataSetXMLAcuseRecibo(ByRef dbTrans As IDbTransaction, ByVal iIdEntidad As Number, ByRef dSetResult As DataSet, ByVal iObjetoUnico As Integer, ByVal iIdAvisoOriginal As Integer)

        Dim dbCmd As IDbCommand = Nothing
        Dim dbCmdTelefono As IDbCommand
        Dim dbCmdDirecciones As IDbCommand
        Dim dbCmdFax As IDbCommand
        Dim dbCmdSituacion As IDbCommand
        Dim dbCmdNifEntidad As IDbCommand
        Dim dbCmdDomicilios As IDbCommand
        Dim dbCmdTelefonosDelegacion As IDbCommand
        Dim dbCmdConfiguracionDelegacion As IDbCommand
        Dim dbCmdColegiados As IDbCommand
        Dim dbCmdEncargante As IDbCommand


        Dim dbTransInterno As IDbTransaction
        Dim bTransInternoConfirmada As Boolean
        Dim dbCnxInterno As IDbConnection


        Dim iIdDelegacion As Integer
        ' Entity that received the original notice, looked up in histo_Avisos; it may differ from
        ' iIdEntidad, and its fiscal addresses go into a separate table.
        Dim iIdEntidadOriginal As Integer

        Dim dtTabla As DataTable
        Dim drTablaFila As DataRow

        Dim iIdExpediente As Integer
        Dim iIdDocumento As Integer

        ' Entry date of the original notice, copied as text from the first "Documento" row.
        Dim sFechaEntradaAvisoOriginal As String

        ' Stays 0 when "ColegiadosDocumento" is empty, and the renuncias query then runs with 0.
        Dim iColegiadoOriginal As Integer

        Dim dbCmdFuncionesRenuncia As IDbCommand

        Try
            ' Here the "Documento" table is filled by the retention query rather than the document
            ' query used by the method above, and its first row must supply id_expediente,
            ' id_documento, id_delegacion_tramite and Fecha_Entrada.
            dbCmd = Consultas.dbCmdSelectDatosXMLRetencion(iObjetoUnico)
            dbCmdTelefono = Consultas.dbCmdSelectDatosXMLTelefonos(iIdEntidad)
            dbCmdDirecciones = Consultas.dbCmdSelectDatosXMLDirecciones(iIdEntidad, TiposDomicilios.Fiscal)
            dbCmdFax = Consultas.dbCmdSelectDatosXMLFaxes(iIdEntidad)
            dbCmdEncargante = Consultas.dbCmdSelectXMLEncargantesDocumento(iObjetoUnico)
            dbCmdSituacion = Consultas.dbCmdSelectXMLSituacionExpediente(iObjetoUnico)
            dbCmdColegiados = Consultas.dbCmdSelectXMLColegiadosDocumento(iObjetoUnico)

            If dbTrans IsNot Nothing Then
                dbCmd.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetResult, "Documento")

                ' Unlike the method above, the expediente and documento ids are read right after
                ' the document query; only the renuncias query at the end uses them.
                If dSetResult.Tables("Documento").Rows.Count > 0 Then
                    iIdExpediente = dSetResult.Tables("Documento").Rows(0).Item("id_expediente")
                    iIdDocumento = dSetResult.Tables("Documento").Rows(0).Item("id_documento")
                End If

                dbCmdTelefono.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdTelefono, dSetResult, "Telefonos")

                dbCmdDirecciones.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdDirecciones, dSetResult, "DireccionesEntidadAviso")

                ' Fallback: when the entity has no fiscal address, its professional addresses are
                ' queried into the same table name. The Profesional query runs only after the
                ' Fiscal one has returned zero rows.
                If dSetResult.Tables("DireccionesEntidadAviso").Rows.Count = 0 Then
                    dbCmdDirecciones = Consultas.dbCmdSelectDatosXMLDirecciones(iIdEntidad, TiposDomicilios.Profesional)
                    dbCmdDirecciones.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdDirecciones, dSetResult, "DireccionesEntidadAviso")
                End If

                dbCmdFax.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdFax, dSetResult, "Faxes")

                dbCmdEncargante.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdEncargante, dSetResult, "Encargantes")

                dbCmdSituacion.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSituacion, dSetResult, "Situacion")

                dbCmdColegiados.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdColegiados, dSetResult, "ColegiadosDocumento")

                ' Only the first colegiado row is used; with several colegiados on the document,
                ' the others appear in "ColegiadosDocumento" but do not affect
                ' "FuncionesRenuncia".
                If dSetResult.Tables("ColegiadosDocumento").Rows.Count > 0 Then
                    iColegiadoOriginal = dSetResult.Tables("ColegiadosDocumento").Rows(0).Item("id_colegiado")
                End If

                ' The delegacion id is read late, just before the four delegacion queries that
                ' depend on it.
                If dSetResult.Tables("Documento").Rows.Count > 0 Then
                    iIdDelegacion = dSetResult.Tables("Documento").Rows(0).Item("id_delegacion_tramite")
                End If
                dbCmdNifEntidad = Consultas.dbCmdSelectXMLNifEntidad(iIdDelegacion)
                dbCmdNifEntidad.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdNifEntidad, dSetResult, "Delegacion")

                dbCmdDomicilios = Consultas.dbCmdSelectXMLDomiciliosEntidad(iIdDelegacion, TiposDomicilios.Profesional)
                dbCmdDomicilios.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdDomicilios, dSetResult, "DireccionDelegacion")

                dbCmdTelefonosDelegacion = Consultas.dbCmdSelectXMLTelefonos(iIdDelegacion)
                dbCmdTelefonosDelegacion.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdTelefonosDelegacion, dSetResult, "TelefonoDelegacion")

                dbCmdConfiguracionDelegacion = Consultas.dbCmdSelectXMLConfiguracionDelegacion(iIdDelegacion, TiposDomicilios.Profesional)
                dbCmdConfiguracionDelegacion.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdConfiguracionDelegacion, dSetResult, "ConfiguracionDelegacion")

                ' Needs expediente, documento and the chosen colegiado, so it must stay after both
                ' the "Documento" and "ColegiadosDocumento" loads.
                dbCmdFuncionesRenuncia = Consultas.dbCmdSelectRenunciasFuncionesDeColegiado(iIdExpediente, iIdDocumento, iColegiadoOriginal)
                dbCmdFuncionesRenuncia.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdFuncionesRenuncia, dSetResult, "FuncionesRenuncia")

            Else
                ' Internal branch: same sequence, with the transaction and connection kept for the
                ' Finally block.
                dbTransInterno = Database.Item("DBCentral").OpenTransaction()
                dbCnxInterno = dbTransInterno.Connection

                dbCmd.Transaction = dbTransInterno
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetResult, "Documento")

                If dSetResult.Tables("Documento").Rows.Count > 0 Then
                    iIdExpediente = dSetResult.Tables("Documento").Rows(0).Item("id_expediente")
                    iIdDocumento = dSetResult.Tables("Documento").Rows(0).Item("id_documento")
                End If

                dbCmdTelefono.Transaction = dbTransInterno
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdTelefono, dSetResult, "Telefonos")

                dbCmdDirecciones.Transaction = dbTransInterno
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdDirecciones, dSetResult, "DireccionesEntidadAviso")
                ' Same Fiscal-to-Profesional fallback as in the caller-transaction branch.
                If dSetResult.Tables("DireccionesEntidadAviso").Rows.Count = 0 Then
                    dbCmdDirecciones = Consultas.dbCmdSelectDatosXMLDirecciones(iIdEntidad, TiposDomicilios.Profesional)
                    dbCmdDirecciones.Transaction = dbTransInterno
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdDirecciones, dSetResult, "DireccionesEntidadAviso")
                End If

                dbCmdFax.Transaction = dbTransInterno
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdFax, dSetResult, "Faxes")

                dbCmdEncargante.Transaction = dbTransInterno
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdEncargante, dSetResult, "Encargantes")

                dbCmdNifEntidad = Consultas.dbCmdSelectXMLNifEntidad(iIdDelegacion)
                dbCmdSituacion.Transaction = dbTransInterno
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSituacion, dSetResult, "Situacion")

                dbCmdColegiados.Transaction = dbTransInterno
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdColegiados, dSetResult, "ColegiadosDocumento")

                ' First colegiado again; 0 if none.
                If dSetResult.Tables("ColegiadosDocumento").Rows.Count > 0 Then
                    iColegiadoOriginal = dSetResult.Tables("ColegiadosDocumento").Rows(0).Item("id_colegiado")
                End If

                If dSetResult.Tables("Documento").Rows.Count > 0 Then
                    iIdDelegacion = dSetResult.Tables("Documento").Rows(0).Item("id_delegacion_tramite")
                End If
                dbCmdNifEntidad = Consultas.dbCmdSelectXMLNifEntidad(iIdDelegacion)
                dbCmdNifEntidad.Transaction = dbTransInterno
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdNifEntidad, dSetResult, "Delegacion")

                dbCmdDomicilios = Consultas.dbCmdSelectXMLDomiciliosEntidad(iIdDelegacion, TiposDomicilios.Profesional)
                dbCmdDomicilios.Transaction = dbTransInterno
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdDomicilios, dSetResult, "DireccionDelegacion")

                dbCmdTelefonosDelegacion = Consultas.dbCmdSelectXMLTelefonos(iIdDelegacion)
                dbCmdTelefonosDelegacion.Transaction = dbTransInterno
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdTelefonosDelegacion, dSetResult, "TelefonoDelegacion")

                dbCmdConfiguracionDelegacion = Consultas.dbCmdSelectXMLConfiguracionDelegacion(iIdDelegacion, TiposDomicilios.Profesional)
                dbCmdConfiguracionDelegacion.Transaction = dbTransInterno
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdConfiguracionDelegacion, dSetResult, "ConfiguracionDelegacion")

                ' Last query before the commit, so all tables loaded inside the internal
                ' transaction come from a single transaction.
                dbCmdFuncionesRenuncia = Consultas.dbCmdSelectRenunciasFuncionesDeColegiado(iIdExpediente, iIdDocumento, iColegiadoOriginal)
                dbCmdFuncionesRenuncia.Transaction = dbTransInterno
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdFuncionesRenuncia, dSetResult, "FuncionesRenuncia")

                ' Committed before InfoAdicional is built; the scalar queries below run outside
                ' this transaction.
                dbTransInterno.Commit()
                bTransInternoConfirmada = True

            End If

            ' Built after the branch in both paths and added last; the same duplicate-name rule
            ' applies when it is added to dSetResult.
            dtTabla = New DataTable("InfoAdicional")

            dtTabla.Columns.Add("Fecha_Aviso", Type.GetType("System.String"))
            dtTabla.Columns.Add("Fecha_Entrada_Aviso", Type.GetType("System.String"))
            dtTabla.Columns.Add("Autores", Type.GetType("System.String"))
            dtTabla.Columns.Add("Acuse_Recibo", Type.GetType("System.String"))
            dtTabla.Columns.Add("Serie_Original", Type.GetType("System.String"))

            ' Reads Rows(0) with no row-count check: if "Documento" is empty, this throws
            ' IndexOutOfRangeException, which the generic catch logs and turns into
            ' LogSavedException.
            sFechaEntradaAvisoOriginal = dSetResult.Tables("Documento").Rows(0).Item("Fecha_Entrada")

            drTablaFila = dtTabla.NewRow
            ' ToShortDateString follows the current culture's short date pattern, unlike the
            ' hand-built day/month/year text in the method above.
            drTablaFila("Fecha_Aviso") = Now.ToShortDateString
            drTablaFila("Fecha_Entrada_Aviso") = sFechaEntradaAvisoOriginal

            ' Runs without any transaction. The notice id is an Integer concatenated into the SQL
            ' text, so only its digits and sign reach the query.
            iIdEntidadOriginal = CType(Database.Item("DBCentral").GetScalarFromQuery(Database.Item("DBCentral").NewCommand("Select id_entidad from histo_Avisos where id_aviso=" & iIdAvisoOriginal.ToString)), Integer)

            'Hay que buscar ahora la dirección en la que se hizo el aviso original
            dbCmdDirecciones = Consultas.dbCmdSelectDatosXMLDirecciones(New Number(iIdEntidadOriginal), TiposDomicilios.Fiscal)
            ' Enlisted on dbTrans, which is Nothing in the internal-transaction path, where the
            ' internal transaction has already been committed.
            dbCmdDirecciones.Transaction = dbTrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdDirecciones, dSetResult, "DireccionesEntidadAvisoOriginal")


            ' A count above 0 means the original notice is still in cola_avisos_pendientes, so
            ' acuse_recibo and id_tipo_serie are read from there. With a count of 0 they are read
            ' from histo_Avisos. For example, a count of 1 takes the pending-queue values.
            If Database.Item("DBCentral").GetScalarFromQuery(Database.Item("DBCentral").NewCommand("Select count(id_Aviso) from cola_avisos_pendientes where id_aviso=" & iIdAvisoOriginal.ToString)) > 0 Then
                drTablaFila("Acuse_Recibo") = Database.Item("DBCentral").GetScalarFromQuery(Database.Item("DBCentral").NewCommand("Select acuse_recibo from cola_avisos_pendientes where id_aviso=" & iIdAvisoOriginal.ToString))
                drTablaFila("Serie_Original") = Database.Item("DBCentral").GetScalarFromQuery(Database.Item("DBCentral").NewCommand("Select id_tipo_serie from cola_avisos_pendientes where id_aviso=" & iIdAvisoOriginal.ToString))
            Else
                ' History path: each of the two values is a separate scalar query against
                ' histo_Avisos by the same notice id.
                drTablaFila("Acuse_Recibo") = Database.Item("DBCentral").GetScalarFromQuery(Database.Item("DBCentral").NewCommand("Select acuse_recibo from histo_Avisos where id_aviso=" & iIdAvisoOriginal.ToString))
                drTablaFila("Serie_Original") = Database.Item("DBCentral").GetScalarFromQuery(Database.Item("DBCentral").NewCommand("Select id_tipo_serie from histo_Avisos where id_aviso=" & iIdAvisoOriginal.ToString))
            End If


            ' The single row holds both dates plus the two values read for the original notice;
            ' the Autores column is never assigned and stays DBNull.
            dtTabla.Rows.Add(drTablaFila)

            dSetResult.Tables.Add(dtTabla)

        Catch ex As LogSavedException
            ' Same rollback rule as the method above: only a pending internal transaction is
            ' rolled back before rethrowing.
            If dbTransInterno IsNot Nothing AndAlso Not bTransInternoConfirmada Then
                dbTransInterno.Rollback()
            End If

            Throw ex
        Catch ex As Exception
            ' Other exceptions are logged once here and replaced by LogSavedException.
            If dbTransInterno IsNot Nothing AndAlso Not bTransInternoConfirmada Then
                dbTransInterno.Rollback()
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally
            ' Runs on both branches; in the caller-transaction path these receive Nothing, and the
            ' caller's transaction and connection are left for the caller to manage.
            Database.Item("DBCentral").CloseTransaction(dbTransInterno)
            Database.Item("DBCentral").CloseConnection(dbCnxInterno)
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            dbCmdNifEntidad = Nothing
            dbCmdDomicilios = Nothing
            dbCmdTelefonosDelegacion = Nothing
            dbCmdConfiguracionDelegacion = Nothing
        End Try

    End Sub

#End Region


#End Region

End Class
