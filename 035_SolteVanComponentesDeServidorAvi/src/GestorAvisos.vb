' Reads and writes notices (avisos) in the DBCentral database and creates new ones through the
' Aviso class. Query methods build commands with Consultas and load the results into DataSets
' under fixed table names such as Avisos, AvisosPendientes and AvisosEnviados. ConfirmarAviso
' moves a queued notice into history in one transaction. The generators reached from the workflow
' first turn a workflow object id into an expediente and a document, then call an overload that
' picks recipients (colegiados, profesionales, encargantes, a municipality or a college), looks up
' an XSL template and calls GeneraAvisoCanal, often after checking pending and sent notices so the
' same recipient, object and series is not notified twice. The class holds no fields besides
' constants, so each call builds its own commands and DataSets, and most methods rethrow
' LogSavedException, log any other exception through LogServer and throw a new LogSavedException
' in its place.
Imports System.Web.Services
Imports System.Web.Services.Protocols

Imports System.IO
Imports System.Security


Imports MailChimp.Net
Imports MailChimp.Net.Interfaces
Imports MailChimp.Net.Core
Imports MailChimp.Net.Models



Imports Generic.Databases
Imports Generic.Databases.QueryLiteral
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.InformesEImpresion
Imports Constantes = SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes
Imports Generic.ServiceComponents
Imports Generic.Log.Server

''' <summary>
''' Inherits MarshalByRefObject, so when an instance is passed across an application-domain or
''' remoting boundary, callers hold a proxy and every call runs on the instance where it was
''' created.
''' </summary>
Public Class GestorAvisos
    Inherits MarshalByRefObject

#Region " Constantes "

    ''' <summary>
    ''' Compared with the Tipo_Gestion_Cobro column of Conceptos_Economicos_Info_Colegiados in
    ''' dSetGeneraAvisosEconomicosDocumento; a colegiado row with this value takes the first of the
    ''' two fee-management branches there.
    ''' </summary>
    Private Const GESTION_COBRO_ARQUITECTO As Integer = 1
    ''' <summary>
    ''' Second Tipo_Gestion_Cobro value. A colegiado row with it makes
    ''' dSetGeneraAvisosEconomicosDocumento check the encargantes' open minutas, once per call. A
    ''' row with any value other than 1 or 2 takes neither branch and goes straight to the e-mail
    ''' step.
    ''' </summary>
    Private Const GESTION_COBRO_TORTAFEN As Integer = 2

    ''' <summary>
    ''' Upper bound for [Identificador Concepto] in GenerarSerieConsecutivaAvisosArquitectos. A
    ''' document row survives only if it has at least one active concept whose identifier is 4 or
    ''' lower, so a document whose only active concept is 5 is dropped and gets no notice.
    ''' </summary>
    Private Const CONCEPTO_MAXIMO_PAGAR_VISADO As Integer = 4

    ''' <summary>
    ''' Name of the appSettings key whose value is recorded as the registering user on notices
    ''' created by GeneraAvisosComplementarios and ReplicarAvisosOtrasEntidadesColegiados. If the
    ''' key is missing, AppSettings.Get yields Nothing and that value is passed on unchanged.
    ''' </summary>
    Private Const KEY_USUARIO_SISTEMA As String = "NombreUsuarioQueRegistraCuandoElSistemaMandaAvisos"

#End Region


#Region " Metodos "

    ''' <summary>
    ''' Archives one queued notice. It copies the row into history, with an optional replacement
    ''' text, stamps the current time and sUsuarioQueRegistra, and deletes the row from the queue.
    ''' An e-mail notice that is still waiting is left untouched, and an id with no queue row does
    ''' nothing at all.
    ''' </summary>
    Public Sub ConfirmarAviso(ByVal idAviso As Integer, ByVal sUsuarioQueRegistra As String, Optional ByVal sNuevoMensaje As String = "")

        ' cmds(1) declares two slots: index 0 for the history insert and index 1 for the queue
        ' delete, so both reach ExecuteTransaction in a single call.
        Dim cmds(1) As IDbCommand
        Dim cmd As IDbCommand
        Dim newDataSet As New DataSet
        Dim drow As DataRow
        Dim sMensaje As String
        Dim bEsquemaNoClienteWeb As Boolean

        Try
            ' Starts True so that every notice found is archived, unless the e-mail-and-waiting
            ' test below turns it off.
            bEsquemaNoClienteWeb = True

            '  Select aviso
            cmd = Consultas.dbCmdSelectAviso(idAviso)
            ' The notice is read from the queue through dbCmdSelectAviso and lands in table
            ' Avisos; only the first row is used below.
            Database("DBCentral").GetDataSetFromQuery(cmd, newDataSet, "Avisos")

            ' With no row the method ends silently. Calling it twice for the same id therefore
            ' archives once, and the second call does nothing.
            If newDataSet.Tables("Avisos").Rows.Count > 0 Then

                drow = newDataSet.Tables("Avisos").Rows.Item(0)

                'Si no ha cambiado el mensaje, cojo el mismo del original
                If sNuevoMensaje = "" Then
                    ' An empty sNuevoMensaje (the default) keeps the stored text. An empty string
                    ' cannot be used to request an empty replacement message, because it means
                    ' "keep the original".
                    sMensaje = drow.Item("Mensaje")
                Else
                    sMensaje = sNuevoMensaje
                End If

                'Si el aviso es de este canal y esta en espera no se archiva en el historico ya que lo hará el programa
                If drow.Item("Id_Tipo_Canal") = Constantes.ETipoCanal.CorreoElectronico And drow.Item("En_Espera") Then
                    bEsquemaNoClienteWeb = False
                End If

                ' Example: an e-mail notice with En_Espera true skips this block and stays queued.
                ' The same notice on the web channel, or an e-mail notice already released, is
                ' archived and deleted.
                If bEsquemaNoClienteWeb = True Then


                    ' Insert el aviso en el historico
                    cmds(0) = Consultas.dbCmdInsertAvisoHistorico(CInt(drow.Item("Id_Aviso")),
                                                                  drow.Item("Id_Tipo_Serie"),
                                                                  drow.Item("Id_Tipo_Canal"),
                                                                  drow.Item("Id_Tipo_Formato_Aviso"),
                                                                  drow.Item("Id_Entidad"),
                                                                  drow.Item("Fecha_Generacion"),
                                                                  sMensaje,
                                                                  Date.Now,
                                                                  drow.Item("Ultima_Modificacion_Usuario"),
                                                                  New Generic.ServiceComponents.Number(drow.Item("Id_Objeto_Unico_Avisable")),
                                                                  sUsuarioQueRegistra,
                                                                  New Generic.ServiceComponents.Number(drow.Item("Acuse_Recibo")),
                                                                  IIf(drow.Item("Adjuntos") Is DBNull.Value, "", drow.Item("Adjuntos"))
                                                                  )


                    '  Delete el aviso
                    cmds(1) = Consultas.dbCmdDeleteAviso(idAviso)

                    Try
                        ' Both commands are handed to ExecuteTransaction together, the history
                        ' insert first and the queue delete second, so they run as one transaction
                        ' rather than as two separate statements.
                        Database("DBCentral").ExecuteTransaction(cmds)
                    Catch ex As Exception
                        ' Rethrows unchanged. The outer handlers then write it to the log and
                        ' replace it with LogSavedException.
                        Throw
                    End Try
                End If

            End If

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog

        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            ' The original exception goes to the log file and is replaced by a new
            ' LogSavedException that carries none of its details, so callers learn only that an
            ' error was logged. The same pattern closes almost every method here.
            Throw New Generic.Log.LogSavedException

        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Returns the pending notices selected by the Consultas query, loaded as table Avisos. No
    ''' filter is added in this method.
    ''' </summary>
    Public Function ObtenerAvisosPendientes() As DataSet

        Dim cmd As IDbCommand
        Dim dsDatos As DataSet

        Try
            dsDatos = New DataSet
            cmd = Consultas.dbCmdSelectAvisosPendientes
            Database("DBCentral").GetDataSetFromQuery(cmd, dsDatos, "Avisos")

            Return dsDatos

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog

        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException

        End Try

    End Function


    ''' <summary>
    ''' Shortcut for the two-argument overload, with -1 as the delegation id.
    ''' </summary>
    Public Function ObtenerAvisosPendientesParaVentana(ByVal iIdIdioma As Integer) As DataSet

        Dim cmd As IDbCommand
        Dim dsDatos As DataSet

        Try

            Return ObtenerAvisosPendientesParaVentana(iIdIdioma, -1)

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog

        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Single-query variant. It passes ETipoSerie.Todas as the series and -1 cast to ETipoCanal as
    ''' the channel, unlike the four-argument overload, which runs separate document and expediente
    ''' queries.
    ''' </summary>
    Public Function ObtenerAvisosPendientesParaVentana(ByVal iIdIdioma As Integer, ByVal idDelegacionTramiteDocumento As Integer) As DataSet

        Dim cmd As IDbCommand
        Dim dsDatos As DataSet

        Try
            dsDatos = New DataSet

            cmd = Consultas.dbCmdSelectAvisosPendientesParaVentana(iIdIdioma, idDelegacionTramiteDocumento, ETipoSerie.Todas, CType(-1, ETipoCanal))
            Database("DBCentral").GetDataSetFromQuery(cmd, dsDatos, "Avisos")

            Return dsDatos

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog

        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Loads two query results under one table name, Avisos: document-level notices filtered by
    ''' delegation id, then expediente-level notices filtered by delegation code. The code is
    ''' fetched first because the expediente query takes a code, not an id.
    ''' </summary>
    Public Function ObtenerAvisosPendientesParaVentana(ByVal iIdIdioma As Integer, ByVal idDelegacionTramiteDocumento As Integer, ByVal iIdSerie As Integer, ByVal iIdCanal As Integer) As DataSet

        Dim cmd As IDbCommand
        Dim dsDatos As DataSet

        Try
            ' Scalar lookup of the delegation code for the given id. Only the expediente query
            ' below uses it.
            Dim sCodDelegacion As String = Database("DBCentral").GetScalarFromQuery(SolteVan.ComponentesDeServidor.Consultas.dbCmdSelectCodigoDelegacion(idDelegacionTramiteDocumento))

            dsDatos = New DataSet

            ' Rellenando el dataset con avisos pendientes documento
            cmd = Consultas.dbCmdSelectAvisosPendientesObjetoAvisableDocumentoParaVentanaSqlServer(iIdIdioma, idDelegacionTramiteDocumento, iIdSerie, iIdCanal, "")
            ' This overload gives the document query an empty name filter.
            Database("DBCentral").GetDataSetFromQuery(cmd, dsDatos, "Avisos")

            ' Rellenando el dataset con avisos pendientes expediente
            cmd = Consultas.dbCmdSelectAvisosPendientesObjetoAvisableExpedienteParaVentanaSqlServer(iIdIdioma, sCodDelegacion, iIdSerie, iIdCanal)
            ' Second fill into the same table name as the document query. The order is document
            ' first, expediente second; the five-argument overload reverses it.
            Database("DBCentral").GetDataSetFromQuery(cmd, dsDatos, "Avisos")

            Return dsDatos

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog

        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException

        End Try

    End Function


    ''' <summary>
    ''' Same as the four-argument overload, but the expediente query runs first and snombre is
    ''' passed only to the document query, so the name filter does not narrow expediente-level
    ''' notices.
    ''' </summary>
    Public Function ObtenerAvisosPendientesParaVentana(ByVal iIdIdioma As Integer, ByVal idDelegacionTramiteDocumento As Integer, ByVal iIdSerie As Integer, ByVal iIdCanal As Integer, ByVal snombre As String) As DataSet

        Dim cmd As IDbCommand
        Dim dsDatos As DataSet

        Try

            Dim sCodDelegacion As String = Database("DBCentral").GetScalarFromQuery(SolteVan.ComponentesDeServidor.Consultas.dbCmdSelectCodigoDelegacion(idDelegacionTramiteDocumento))

            dsDatos = New DataSet

            ' Rellenando el dataset con avisos pendientes expediente
            cmd = Consultas.dbCmdSelectAvisosPendientesObjetoAvisableExpedienteParaVentanaSqlServer(iIdIdioma, sCodDelegacion, iIdSerie, iIdCanal)
            Database("DBCentral").GetDataSetFromQuery(cmd, dsDatos, "Avisos")

            ' Rellenando el dataset con avisos pendientes documento
            cmd = Consultas.dbCmdSelectAvisosPendientesObjetoAvisableDocumentoParaVentanaSqlServer(iIdIdioma, idDelegacionTramiteDocumento, iIdSerie, iIdCanal, snombre)

            Database("DBCentral").GetDataSetFromQuery(cmd, dsDatos, "Avisos")

            ' Clears ReadOnly on Acuse_Recibo so callers can change that column in the returned
            ' table. Without this, assigning a value to that column raises ReadOnlyException.
            dsDatos.Tables("Avisos").Columns("Acuse_Recibo").ReadOnly = False

            Return dsDatos

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog

        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException

        End Try
    End Function

    ''' <summary>
    ''' History counterpart of the pending window. It resolves the delegation code, then loads
    ''' expediente-level history filtered by code and document-level history filtered by id, both as
    ''' table Avisos, with the same filter object applied to each.
    ''' </summary>
    Public Function ObtenerAvisosHistorico(ByVal oFiltrosAvisosHistorico As FiltrosAvisosHistorico, ByVal idIdioma As Integer, ByVal iIdDelegacion As Integer) As DataSet
        Dim cmd As IDbCommand
        Dim dsDatos As DataSet

        Try
            dsDatos = New DataSet

            Dim sCodDelegacion As String = Database("DBCentral").GetScalarFromQuery(SolteVan.ComponentesDeServidor.Consultas.dbCmdSelectCodigoDelegacion(iIdDelegacion))

            ' Rellenando el dataset con avisos de historico expediente
            cmd = Consultas.dbCmdSelectAvisosHistoricoObjetoExpedienteFiltroSqlServer(oFiltrosAvisosHistorico, idIdioma, sCodDelegacion)
            Database("DBCentral").GetDataSetFromQuery(cmd, dsDatos, "Avisos")

            'Rellenando el dataset con avisos de historico documento
            cmd = Consultas.dbCmdSelectAvisosHistoricoObjetoDocumentoFiltroSqlServer(oFiltrosAvisosHistorico, idIdioma, iIdDelegacion)
            Database("DBCentral").GetDataSetFromQuery(cmd, dsDatos, "Avisos")

            Return dsDatos

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog

        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException

        End Try
    End Function


    ''' <summary>
    ''' Shortcut with -1 as the delegation id, so the code lookup also runs for -1.
    ''' </summary>
    Public Function ObtenerAvisosHistorico(ByVal oFiltrosAvisosHistorico As FiltrosAvisosHistorico, ByVal idIdioma As Integer) As DataSet
        Try
            Return ObtenerAvisosHistorico(oFiltrosAvisosHistorico, idIdioma, -1)
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Manual pending notices for the window, filtered by a Number delegation id and the language,
    ''' loaded as table Avisos.
    ''' </summary>
    Public Function ObtenerAvisosPendientesManualesParaVentana(ByVal iIdIdioma As Integer, ByVal iIdDelegacion As Number) As DataSet
        Dim cmd As IDbCommand
        Dim dsDatos As DataSet

        Try
            dsDatos = New DataSet

            cmd = Consultas.dbCmdSelectAvisosPendientesManualesParaVentana(iIdIdioma, iIdDelegacion)
            Database("DBCentral").GetDataSetFromQuery(cmd, dsDatos, "Avisos")

            Return dsDatos

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog

        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException

        End Try
    End Function

    ''' <summary>
    ''' Returns the count produced by the Consultas query, converted to Integer on return.
    ''' </summary>
    Public Function DameNumeroAvisosPendientesManuales(ByVal iIDDelegacion As Number) As Integer
        Try
            Dim drvNumAvisos As DataRowView
            Dim cmd As IDbCommand
            Dim dsDatos As DataSet

            dsDatos = New DataSet

            cmd = Consultas.dbCmdSelectCountAvisosPendientesManuales(iIDDelegacion)
            Return Database("DBCentral").GetScalarFromQuery(cmd)

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog

        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException

        End Try
    End Function

    ''' <summary>
    ''' Manual notices still in the queue for an expediente or a document. With iIdDocumento = 0, it
    ''' loads expediente-level notices and then document-level ones. With any other value, only the
    ''' document query runs. Example: (expediente 10, document 0) runs both queries; (10, 5) runs
    ''' one.
    ''' </summary>
    Public Function ObtenerAvisosManualesParaCola(ByVal iIdExpediente As Integer, _
                                                  ByVal iIdDocumento As Integer, _
                                                  ByVal iIdIdioma As Integer, _
                                                  ByVal iEntidad As Integer, _
                                                  ByVal aSeries() As ETipoSerie) As DataSet
        Dim cmd As IDbCommand
        Dim dsDatos As DataSet

        Try
            dsDatos = New DataSet

            ' Only the value 0 selects the extra expediente query. A negative document id runs the
            ' document query alone.
            If iIdDocumento = 0 Then
                cmd = Consultas.dbCmdSelectAvisosManualesObjetoExpedienteParaCola(iIdIdioma, iIdExpediente, iEntidad, aSeries)
                Database("DBCentral").GetDataSetFromQuery(cmd, dsDatos, "Avisos")
            End If

            ' Runs in both cases, including when iIdDocumento is 0.
            cmd = Consultas.dbCmdSelectAvisosManualesObjetoDocumentoParaCola(iIdIdioma, iIdExpediente, iIdDocumento, iEntidad, aSeries)
            Database("DBCentral").GetDataSetFromQuery(cmd, dsDatos, "Avisos")

            Return dsDatos

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog

        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException

        Finally

        End Try
    End Function

    ''' <summary>
    ''' History version of ObtenerAvisosManualesParaCola, with the same document-zero rule, followed
    ''' by a derived AR column that names the receipt state of each row.
    ''' </summary>
    Public Function ObtenerAvisosManualesParaHistorico(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdIdioma As Integer, ByVal iEntidad As Integer, ByVal aSeries() As ETipoSerie) As DataSet
        Dim cmd As IDbCommand
        Dim dsDatos As DataSet

        Try
            dsDatos = New DataSet

            If iIdDocumento = 0 Then
                cmd = Consultas.dbCmdSelectAvisosManualesObjetoExpedienteParaHistorico(iIdIdioma, iIdExpediente, iEntidad, aSeries)
                Database("DBCentral").GetDataSetFromQuery(cmd, dsDatos, "Avisos")
            End If

            cmd = Consultas.dbCmdSelectAvisosManualesObjetoDocumentoParaHistorico(iIdIdioma, iIdExpediente, iIdDocumento, iEntidad, aSeries)
            Database("DBCentral").GetDataSetFromQuery(cmd, dsDatos, "Avisos")

            ' Must run after both fills, because it adds AR to Tables(0) and only the rows present
            ' at that moment receive a value.
            Call InsertaColumnaEstadoAcuseEnHistorico(dsDatos)

            Return dsDatos

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog

        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException

        End Try
    End Function
    ''' <summary>
    ''' Adds a text column AR to the first table and fills it from acuse_recibo: 0 gives the name of
    ''' EnEspera, 1 Positivo, 2 Negativo. A null or any other value leaves AR null. The DataSet is
    ''' changed in place, so the caller sees the change through the shared object whether or not the
    ''' parameter is ByRef.
    ''' </summary>
    Private Sub InsertaColumnaEstadoAcuseEnHistorico(ByRef dSetAvisosHistorico As DataSet)

        Try

            Dim drow As DataRow

            ' Columns.Add with only a name creates a String column. Calling it a second time on
            ' the same table would throw DuplicateNameException, so this must run once per
            ' DataSet.
            dSetAvisosHistorico.Tables(0).Columns.Add("AR")

            For Each drow In dSetAvisosHistorico.Tables(0).Rows

                ' The null check comes first, because comparing DBNull with a number would throw.
                If Not drow.Item("acuse_recibo") Is DBNull.Value Then

                    ' The three If blocks are independent tests, and at most one matches because
                    ' acuse_recibo holds a single value. Example: acuse_recibo = 2 sets AR to the
                    ' text of Negativo.
                    If drow.Item("acuse_recibo") = 0 Then
                        drow.Item("AR") = Constantes.TiposEstadoAvisosConAcusesRecibo.EnEspera.ToString
                    End If

                    If drow.Item("acuse_recibo") = 1 Then
                        drow.Item("AR") = Constantes.TiposEstadoAvisosConAcusesRecibo.Positivo.ToString
                    End If

                    If drow.Item("acuse_recibo") = 2 Then
                        drow.Item("AR") = Constantes.TiposEstadoAvisosConAcusesRecibo.Negativo.ToString
                    End If
                End If

            Next

            ' Marks the new AR values as original, so the table does not report them as pending
            ' changes to whoever saves it later.
            dSetAvisosHistorico.Tables(0).AcceptChanges()

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub
    ''' <summary>
    ''' Shortcut that creates a waiting notice (bEspera True) with the Values array {"Concello",
    ''' current time as text}; how Aviso uses those values is decided inside Aviso.
    ''' </summary>
    Public Function GeneraAvisoCanal( _
                                ByVal iIdEntidadArquitecto As Integer,
                                ByVal iIdExpediente As Integer,
                                ByVal iIdDocumento As Integer,
                                ByVal ETipoCanal As Constantes.ETipoCanal,
                                ByVal ETipoFormatoAviso As Constantes.ETipoFormatoAviso,
                                ByVal ETipoSerieAviso As Constantes.ETipoSerie,
                                ByVal iTipoPlantilla As Integer,
                                ByVal sUsuario As String
                                ) As Integer


        Dim iIdAviso As Integer

        Try
            ' Arguments are forwarded unchanged, apart from the added True and the Values array.
            iIdAviso = GeneraAvisoCanal(iIdEntidadArquitecto, iIdExpediente, iIdDocumento, ETipoCanal, ETipoFormatoAviso, ETipoSerieAviso, iTipoPlantilla, True, sUsuario, New Object() {"Concello", Now.ToString})

            Return iIdAviso
        Catch exNeg As Generic.ServiceComponents.BusinessException
            Throw exNeg
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Resolves the notifiable object of the expediente or the document, builds an Aviso on it and
    ''' returns the id that Aviso reports. The parameters ETipoCanal, ETipoFormatoAviso and
    ''' ETipoSerieAviso share names with enum types, so inside this method those bare names mean the
    ''' parameters.
    ''' </summary>
    Public Function GeneraAvisoCanal( _
                                ByVal iIdEntidadArquitecto As Integer,
                                ByVal iIdExpediente As Integer,
                                ByVal iIdDocumento As Integer,
                                ByVal ETipoCanal As Constantes.ETipoCanal,
                                ByVal ETipoFormatoAviso As Constantes.ETipoFormatoAviso,
                                ByVal ETipoSerieAviso As Constantes.ETipoSerie,
                                ByVal iTipoPlantilla As Integer,
                                ByVal bEspera As Boolean,
                                ByVal sUsuario As [String],
                                ByVal Values() As Object
                                ) As Integer

        Dim cmd As IDbCommand
        Dim iIdObjetoAvisable As Integer
        Dim aviso As Aviso

        Try
            ' A positive document id targets that document, with object type 0. A document id of 0
            ' or below targets the expediente, with object type 1. Example: (expediente 10,
            ' document 3) looks up the object of document 3; (10, 0) looks up that of expediente
            ' 10.
            If iIdDocumento > 0 Then
                ' generar un aviso con id_objeto_avisable = iIdObjetoRenunciado 
                cmd = Consultas.dbCmdSelectIdObjetoAvisable(iIdExpediente, iIdDocumento)
                iIdObjetoAvisable = Database("DBCentral").GetScalarFromQuery(cmd)

                ' No attachments and an empty Number for the receipt state. Only the 12-argument
                ' overload passes real values for those two.
                aviso = New Aviso(ETipoSerieAviso, ETipoCanal, ETipoFormatoAviso, iIdEntidadArquitecto, sUsuario, iIdObjetoAvisable, 0, iTipoPlantilla, bEspera, "", New Generic.ServiceComponents.Number(Nothing), Values)
            Else
                cmd = Consultas.dbCmdSelectIdObjetoAvisable(iIdExpediente)
                iIdObjetoAvisable = Database("DBCentral").GetScalarFromQuery(cmd)
                aviso = New Aviso(ETipoSerieAviso, ETipoCanal, ETipoFormatoAviso, iIdEntidadArquitecto, sUsuario, iIdObjetoAvisable, 1, iTipoPlantilla, bEspera, "", New Generic.ServiceComponents.Number(Nothing), Values)
            End If

            ' The id is read from the Aviso object built above.
            Return aviso.IdAviso
        Catch exNeg As Generic.ServiceComponents.BusinessException
            Throw exNeg
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException
        Finally
            ' Runs after the return value has been taken, so disposing the command does not affect
            ' the id the caller receives.
            aviso = Nothing
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If

        End Try
    End Function

    ''' <summary>
    ''' Full form used by the renunciation, book and copy generators. It applies the same
    ''' expediente/document rule as the 10-argument overload, plus attachment paths and a receipt
    ''' state passed straight to Aviso.
    ''' </summary>
    Public Function GeneraAvisoCanal(
                                ByVal iIdEntidadArquitecto As Integer,
                                ByVal iIdExpediente As Integer,
                                ByVal iIdDocumento As Integer,
                                ByVal ETipoCanal As Constantes.ETipoCanal,
                                ByVal ETipoFormatoAviso As Constantes.ETipoFormatoAviso,
                                ByVal ETipoSerieAviso As Constantes.ETipoSerie,
                                ByVal iTipoPlantilla As Integer,
                                ByVal bEspera As Boolean,
                                ByVal sUsuario As [String],
                                ByVal sFicherosAdjuntos As [String],
                                ByVal iAcuseRecibo As Generic.ServiceComponents.Number,
                                ByVal Values() As Object
                                ) As Integer

        Dim cmd As IDbCommand
        Dim iIdObjetoAvisable As Integer
        Dim aviso As Aviso

        Try
            If iIdDocumento > 0 Then
                ' generar un aviso con id_objeto_avisable = iIdObjetoRenunciado 
                cmd = Consultas.dbCmdSelectIdObjetoAvisable(iIdExpediente, iIdDocumento)
                iIdObjetoAvisable = Database("DBCentral").GetScalarFromQuery(cmd)

                ' sFicherosAdjuntos and iAcuseRecibo reach the Aviso here. Callers pass " |
                ' "-separated paths, and New Number(Nothing) when no receipt is wanted.
                aviso = New Aviso(ETipoSerieAviso, ETipoCanal, ETipoFormatoAviso, iIdEntidadArquitecto, sUsuario, iIdObjetoAvisable, 0, iTipoPlantilla, bEspera, sFicherosAdjuntos, iAcuseRecibo, Values)
            Else
                cmd = Consultas.dbCmdSelectIdObjetoAvisable(iIdExpediente)
                iIdObjetoAvisable = Database("DBCentral").GetScalarFromQuery(cmd)
                aviso = New Aviso(ETipoSerieAviso, ETipoCanal, ETipoFormatoAviso, iIdEntidadArquitecto, sUsuario, iIdObjetoAvisable, 1, iTipoPlantilla, bEspera, sFicherosAdjuntos, iAcuseRecibo, Values)
            End If

            Return aviso.IdAviso
        Catch exNeg As Generic.ServiceComponents.BusinessException
            Throw exNeg
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException
        Finally
            aviso = Nothing
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
        End Try
    End Function


    ''' <summary>
    ''' Shortcut with Values = Nothing. The retention and diligence generators use it.
    ''' </summary>
    Public Function GeneraAvisoCanal( _
                                                 ByVal iIdArquitecto As Integer, _
                                                 ByVal iIdExpediente As Integer, _
                                                 ByVal iIdDocumento As Integer, _
                                                 ByVal ETipoCanal As Constantes.ETipoCanal, _
                                                 ByVal ETipoFormatoAviso As Constantes.ETipoFormatoAviso, _
                                                 ByVal ETipoSerieAviso As Constantes.ETipoSerie, _
                                                 ByVal iTipoPlantilla As Integer, _
                                                 ByVal bEspera As Boolean,
                                                 ByVal sUsuario As [String]) As Integer

        Dim iIdAviso As Integer

        Try

            iIdAviso = GeneraAvisoCanal(iIdArquitecto, iIdExpediente, iIdDocumento, ETipoCanal, ETipoFormatoAviso, ETipoSerieAviso, iTipoPlantilla, bEspera, sUsuario, Nothing)
            Return iIdAviso
        Catch exNeg As Generic.ServiceComponents.BusinessException
            Throw exNeg
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Replaces the text of a queued notice. The update command also carries the audit values
    ''' supplied by the caller.
    ''' </summary>
    Public Sub CanbiarTextoDeAvisoEnEspera(ByVal idAviso As Integer, ByVal sNuevoMensaje As String, oAuditValues() As Object)

        Try
            Dim cmd As IDbCommand
            cmd = Consultas.dbCmdUpdateAvisoEnEspera(idAviso, sNuevoMensaje, oAuditValues)
            Database("DBCentral").ExecuteQuery(cmd)

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog

        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException

        End Try
    End Sub

    ''' <summary>
    ''' Sets or clears the waiting flag of a notice with a single update command, stamped with the
    ''' caller's audit values.
    ''' </summary>
    Public Sub CambiarEstadoAviso(ByVal idAviso As Integer, ByVal bEnEspera As Boolean, oAuditValues() As Object)
        Try
            Dim cmd As IDbCommand

            cmd = Consultas.dbCmdUpdateEstadoAviso(idAviso, bEnEspera, oAuditValues)
            Database("DBCentral").ExecuteQuery(cmd)

        Catch exNeg As Generic.ServiceComponents.BusinessException
            Throw exNeg

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog

        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException

        End Try
    End Sub

    ''' <summary>
    ''' Writes the same receipt state twice, once through the pending-queue update and once through
    ''' the sent-notice update, so the state is set whichever table currently holds the id.
    ''' </summary>
    Public Sub CambiarEstadoAcuseReciboAviso(ByVal idAviso As Integer, ByVal iIdEstadoAcuseRecibo As Constantes.TiposEstadoAvisosConAcusesRecibo, oAuditValues() As Object)
        Try
            Dim cmd As IDbCommand

            cmd = Consultas.dbCmdUpdateEstadoAcuseReciboAvisoPendiente(idAviso, iIdEstadoAcuseRecibo, oAuditValues)
            Database("DBCentral").ExecuteQuery(cmd)
            cmd = Consultas.dbCmdUpdateEstadoAcuseReciboAvisoEnviado(idAviso, iIdEstadoAcuseRecibo, oAuditValues)
            Database("DBCentral").ExecuteQuery(cmd)

        Catch exNeg As Generic.ServiceComponents.BusinessException
            Throw exNeg

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog

        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException

        End Try
    End Sub

    ''' <summary>
    ''' Removes a queued notice together with its destination rows. The destination delete comes
    ''' first in the array, and both go to a single ExecuteTransaction call.
    ''' </summary>
    Public Sub BorrarAvisoEnEspera(ByVal idAviso As Integer)

        Dim cmds(1) As IDbCommand

        Try

            'DeleteDestinoAviso
            cmds(0) = Consultas.dbCmdDeleteDestinoAviso(idAviso)

            'DeleteAviso
            cmds(1) = Consultas.dbCmdDeleteAviso(idAviso)

            Database("DBCentral").ExecuteTransaction(cmds)

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog

        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException

        Finally


        End Try
    End Sub

    ''' <summary>
    ''' Deletes the notice from history with one statement, outside any transaction.
    ''' </summary>
    Public Sub BorrarHistoAviso(idAviso As Integer)

        Try

            'Delete avisos
            Dim cmds As IDbCommand
            cmds = Consultas.dbCmdDeleteHistoAviso(idAviso)
            Database("DBCentral").ExecuteQuery(cmds)


        Catch exLog As Generic.Log.LogSavedException
            Throw exLog

        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException

        Finally


        End Try
    End Sub

    ''' <summary>
    ''' Loads the history rows and then the queue rows of one document under table Avisos, and
    ''' appends the table returned by DameDelegacionTramite. Unlike the Cola and Historico methods,
    ''' no expediente-level query runs here, even when iIdDocumento is 0.
    ''' </summary>
    Public Function ObtenerAvisosManuales(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
                                     ByVal iIdIdioma As Integer, ByVal iEntidad As Integer, ByVal aSerie() As ETipoSerie) As DataSet

        Dim cmd As IDbCommand
        Dim dsDatosAvisos As DataSet
        Dim oDocumento As New Documento

        Try
            dsDatosAvisos = New DataSet

            cmd = Consultas.dbCmdSelectAvisosManualesObjetoDocumentoParaHistorico(iIdIdioma, iIdExpediente, iIdDocumento, iEntidad, aSerie)
            Database("DBCentral").GetDataSetFromQuery(cmd, dsDatosAvisos, "Avisos")

            cmd = Consultas.dbCmdSelectAvisosManualesObjetoDocumentoParaCola(iIdIdioma, iIdExpediente, iIdDocumento, iEntidad, aSerie)
            Database("DBCentral").GetDataSetFromQuery(cmd, dsDatosAvisos, "Avisos")

            ' Tables.Add throws ArgumentException if the returned table already belongs to another
            ' DataSet, and DuplicateNameException if its name matches a table already present.
            dsDatosAvisos.Tables.Add(oDocumento.DameDelegacionTramite(iIdExpediente, iIdDocumento))


            Return dsDatosAvisos

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog

        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException

        End Try
    End Function
    ''' <summary>
    ''' Creates the next notice series for architects. It loads documents whose previous series was
    ''' EAnteriorSerieGenerada within the date window, and drops those with no active economic
    ''' concept (identifier 4 or lower) for the entity. For each remaining row, it creates an
    ''' ENuevaSerieGenerar notice unless one is already pending or sent for that entity, object and
    ''' channel. Returns how many notices were created.
    ''' </summary>
    Public Function GenerarSerieConsecutivaAvisosArquitectos( _
            ByVal EAnteriorSerieGenerada As ETipoSerie, _
            ByVal ENuevaSerieGenerar As ETipoSerie, _
            ByVal iIdConceptoMaximo As Integer, _
            ByVal dtFechaDesde As Date, _
            ByVal dtFechaHasta As Date, _
            ByVal iNumeroDias As Integer, _
            ByVal ETipoCanal As Constantes.ETipoCanal, _
            ByVal ETipoFormatoAviso As Constantes.ETipoFormatoAviso, _
            ByVal iTipoPlantilla As Integer, _
            ByVal iIdDelegacionTramite As Integer, _
            ByVal sUsuario As String) As Integer

        Dim aviso As Aviso
        Dim cmd As IDbCommand
        Dim dsDatosAvisosEntidadesObjetoLiq As DataSet
        Dim iNumeroLiq As Integer
        Dim iNumeroAvisos As Integer

        Dim iIdEntidad As Integer
        Dim iIdObjeto As Integer
        Dim dsAvisosGeneradosEntidadObjetoAvisable As DataSet
        Dim gest As New ResumenesEconomicos

        Dim drow As DataRow
        Dim dtableACosteSinTotal As DataTable
        Dim drows() As DataRow
        Dim i As Integer

        Try
            dsDatosAvisosEntidadesObjetoLiq = New DataSet

            ' The leading 1 is passed to the query as is. Rows come back as table
            ' AvisosPendientes.
            cmd = Consultas.dbCmdSelectDocumentosGeneracionAutomaticaAvisosArquitectos(1, EAnteriorSerieGenerada, dtFechaDesde, dtFechaHasta, iNumeroDias, iIdDelegacionTramite)
            Database("DBCentral").GetDataSetFromQuery(cmd, dsDatosAvisosEntidadesObjetoLiq, "AvisosPendientes")

            Dim FinalDataTable As DataTable

            ' The loop walks a copy, so deleting rows from the original below does not change the
            ' collection being enumerated.
            FinalDataTable = dsDatosAvisosEntidadesObjetoLiq.Tables("AvisosPendientes").Copy

            For Each drow In FinalDataTable.Rows
                ' conceptos economicos en estado activo


                dtableACosteSinTotal = gest.dTableGetConceptosEconomicosDocumentoFiltroNav("[Expediente Codigo]= '" & drow("Expediente_Codigo") & "' And [Id Documento]= " & drow("id_documento") & " And [Estatus Concepto] ='" & "A" & "' And [Id Entidad Destino]=" & drow("Id_entidad") & " And [Identificador Concepto]<=" & CONCEPTO_MAXIMO_PAGAR_VISADO)

                If dtableACosteSinTotal.Rows.Count = 0 Then
                    ' borramos el registro de dataset
                    drows = dsDatosAvisosEntidadesObjetoLiq.Tables("AvisosPendientes").Select("Expediente_Codigo= " & "'" & drow("Expediente_Codigo") & "' And Id_Documento= " & drow("id_documento") & " And Id_Entidad=" & drow("Id_entidad"))
                    For i = 0 To drows.GetLength(0) - 1
                        drows(i).Delete()
                    Next
                End If

            Next

            ' Commits the deletions, so the row count and the indexes used below cover only the
            ' surviving rows.
            dsDatosAvisosEntidadesObjetoLiq.Tables("AvisosPendientes").AcceptChanges()

            iNumeroAvisos = 0

            ' Guard before the table is indexed.
            If Not dsDatosAvisosEntidadesObjetoLiq.Tables("AvisosPendientes") Is Nothing Then

                For iNumeroLiq = 0 To dsDatosAvisosEntidadesObjetoLiq.Tables("AvisosPendientes").Rows.Count - 1

                    iIdEntidad = dsDatosAvisosEntidadesObjetoLiq.Tables("AvisosPendientes").Rows(iNumeroLiq).Item("id_entidad")
                    iIdObjeto = dsDatosAvisosEntidadesObjetoLiq.Tables("AvisosPendientes").Rows(iNumeroLiq).Item("id_objeto_unico_avisable")

                    ' Obtenemos los avisos pendientes y enviados para esa entidad y objeto para el canal 3
                    dsAvisosGeneradosEntidadObjetoAvisable = dSetAvisosGeneradosEntidadObjetoAvisable(iIdObjeto, iIdEntidad, ENuevaSerieGenerar, ETipoCanal)

                    ' A notice is created only when both the pending table and the sent table are
                    ' empty. Example: one pending and zero sent for entity 55 on object 9 means no
                    ' new notice and no increment.
                    If dsAvisosGeneradosEntidadObjetoAvisable.Tables("AvisosPendientes").Rows.Count = 0 AndAlso dsAvisosGeneradosEntidadObjetoAvisable.Tables("AvisosEnviados").Rows.Count = 0 Then

                        ' Eight-argument constructor with object type Expediente. The counter
                        ' rises only after the constructor returns without throwing.
                        aviso = New Aviso(ENuevaSerieGenerar, ETipoCanal, ETipoFormatoAviso, iIdEntidad, sUsuario, iIdObjeto, Constantes.ETipoObjetoAvisable.Expediente, iTipoPlantilla)
                        iNumeroAvisos += 1
                    End If
                Next
            End If

            ' Returns 0 when no document qualified, or when every recipient already had the
            ' series.
            Return iNumeroAvisos

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog

        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException

        Finally
            ' The locals are cleared after the return value has been taken, so the caller still
            ' receives the count.
            aviso = Nothing
            dsDatosAvisosEntidadesObjetoLiq = Nothing
            dsAvisosGeneradosEntidadObjetoAvisable = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Encargante counterpart of GenerarSerieConsecutivaAvisosArquitectos. The recipient is
    ''' id_encargante, and the concept filter requires an active encargo concept instead of an
    ''' identifier of 4 or lower. For AvisoPagoMinutaAEntidad, the notice gets extra arguments
    ''' (receipt state EnEspera, Values {0, 0}); other series use the short constructor.
    ''' </summary>
    Public Function GenerarSerieConsecutivaAvisosEncargantes( _
                            ByVal EAnteriorSerieGenerada As ETipoSerie, _
                            ByVal ENuevaSerieGenerar As ETipoSerie, _
                            ByVal dtFechaDesde As Date, _
                            ByVal dtFechaHasta As Date, _
                            ByVal iNumeroDias As Integer, _
                            ByVal ETipoCanal As Constantes.ETipoCanal, _
                            ByVal ETipoFormatoAviso As Constantes.ETipoFormatoAviso, _
                            ByVal iTipoPlantilla As Integer, _
                            ByVal iIdDelegacionTramite As Integer, _
                            ByVal sUsuario As String) As Integer

        Dim aviso As Aviso
        Dim cmd As IDbCommand
        Dim dsDatosAvisosEntidadesObjetoLiq As DataSet
        Dim iNumeroLiq As Integer
        Dim iNumeroAvisos As Integer

        Dim iIdEntidad As Integer
        Dim iIdObjeto As Integer
        Dim dsAvisosGeneradosEntidadObjetoAvisable As DataSet
        Dim gest As New ResumenesEconomicos

        Dim drow As DataRow
        Dim dtableACosteSinTotal As DataTable
        Dim drows() As DataRow
        Dim i As Integer

        Try
            dsDatosAvisosEntidadesObjetoLiq = New DataSet
            ' Constraints are off here and the primary key is cleared below, so rows repeating a
            ' key can stay in the table and be marked deleted one by one.
            dsDatosAvisosEntidadesObjetoLiq.EnforceConstraints = False
            cmd = Consultas.dbCmdSelectDocumentosGeneracionAutomaticaAvisosEncargantes( _
                                                                                                                                                   EAnteriorSerieGenerada, _
                                                                                                                                                   dtFechaDesde, _
                                                                                                                                                   dtFechaHasta, _
                                                                                                                                                   iNumeroDias, iIdDelegacionTramite)


            Database("DBCentral").GetDataSetFromQuery(cmd, dsDatosAvisosEntidadesObjetoLiq, "AvisosPendientes")


            dsDatosAvisosEntidadesObjetoLiq.Tables("AvisosPendientes").PrimaryKey = Nothing
            ' After this AcceptChanges every row is Unchanged. Delete in the loop then only marks
            ' rows as Deleted, and the For Each keeps enumerating the same collection.
            dsDatosAvisosEntidadesObjetoLiq.Tables("AvisosPendientes").AcceptChanges()

            For Each drow In dsDatosAvisosEntidadesObjetoLiq.Tables("AvisosPendientes").Rows

                ' A row already marked Deleted by an earlier match must be skipped, because
                ' reading its columns would throw DeletedRowInaccessibleException.
                If Not (drow.RowState = DataRowState.Deleted) Then

                    ' conceptos economicos en estado activo
                    dtableACosteSinTotal = gest.dTableGetConceptosEconomicosDocumentoFiltroNav("[Expediente Codigo]= '" & drow("Expediente_Codigo") & "' And [Id Documento]= " & drow("id_documento") & " And [Estatus Concepto] ='" & "A" & "' And [Id Entidad Destino]=" & drow("Id_encargante") & " And [Identificador Concepto]=" & Constantes.iTiposConceptosEconomicos.eEncargo)

                    ' No active encargo concept for this encargante: every row with the same code,
                    ' document and encargante is marked deleted.
                    If dtableACosteSinTotal.Rows.Count = 0 Then
                        ' borramos el registro de dataset
                        drows = dsDatosAvisosEntidadesObjetoLiq.Tables("AvisosPendientes").Select("Expediente_Codigo= " & "'" & drow("Expediente_Codigo") & "' And Id_Documento= " & drow("id_documento") & " And Id_encargante=" & drow("Id_encargante"))
                        For i = 0 To drows.GetLength(0) - 1
                            drows(i).Delete()
                        Next
                    End If

                End If

            Next

            ' Removes the rows marked Deleted, so the indexed loop below sees only the surviving
            ' rows.
            dsDatosAvisosEntidadesObjetoLiq.Tables("AvisosPendientes").AcceptChanges()

            iNumeroAvisos = 0

            If Not dsDatosAvisosEntidadesObjetoLiq.Tables("AvisosPendientes") Is Nothing Then

                For iNumeroLiq = 0 To dsDatosAvisosEntidadesObjetoLiq.Tables("AvisosPendientes").Rows.Count - 1

                    ' The recipient here is the encargante, not id_entidad.
                    iIdEntidad = dsDatosAvisosEntidadesObjetoLiq.Tables("AvisosPendientes").Rows(iNumeroLiq).Item("id_encargante")
                    iIdObjeto = dsDatosAvisosEntidadesObjetoLiq.Tables("AvisosPendientes").Rows(iNumeroLiq).Item("id_objeto_unico_avisable")

                    ' Obtenemos los avisos pendientes y enviados para esa entidad y objeto para el canal 3
                    dsAvisosGeneradosEntidadObjetoAvisable = dSetAvisosGeneradosEntidadObjetoAvisable(iIdObjeto, iIdEntidad, ENuevaSerieGenerar, ETipoCanal)

                    If dsAvisosGeneradosEntidadObjetoAvisable.Tables("AvisosPendientes").Rows.Count = 0 AndAlso dsAvisosGeneradosEntidadObjetoAvisable.Tables("AvisosEnviados").Rows.Count = 0 Then
                        ' Aviso de tramitacion de Pago de min de encargo a Propietario o avisos del resto de entidades ( Propiedades,  minuta ,  ayuntamientos , Colegios  )
                        If ENuevaSerieGenerar = ETipoSerie.AvisoPagoMinutaAEntidad Then
                            ' This constructor call adds True, an empty attachment string, receipt
                            ' state EnEspera and Values {0, 0}. Other series use the
                            ' eight-argument form below.
                            aviso = New Aviso(ENuevaSerieGenerar, ETipoCanal, ETipoFormatoAviso, iIdEntidad, sUsuario, iIdObjeto, Constantes.ETipoObjetoAvisable.Expediente, iTipoPlantilla, True, "", New Generic.ServiceComponents.Number(Constantes.TiposEstadoAvisosConAcusesRecibo.EnEspera), New Object() {0, 0})

                            iNumeroAvisos += 1
                        Else
                            aviso = New Aviso(ENuevaSerieGenerar, ETipoCanal, ETipoFormatoAviso, iIdEntidad, sUsuario, iIdObjeto, Constantes.ETipoObjetoAvisable.Expediente, iTipoPlantilla)
                            iNumeroAvisos += 1
                        End If

                    End If
                Next
            End If

            ' Number of notices created across both branches.
            Return iNumeroAvisos

        Catch exNeg As Generic.ServiceComponents.BusinessException
            Throw exNeg

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog

        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException

        Finally
            aviso = Nothing
            dsDatosAvisosEntidadesObjetoLiq = Nothing
            dsAvisosGeneradosEntidadObjetoAvisable = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Sent notices for one object, entity, series and channel, returned as table AvisosEnviados.
    ''' </summary>
    Public Function dSetAvisosEnviadosEntidadObjetoAvisable(ByVal iIdObjetoUnicoAvisable As Integer, ByVal iIdEntidad As Integer, ByVal ETipoSerieAviso As Constantes.ETipoSerie, ByVal ETipoCanal As Constantes.ETipoCanal) As DataSet
        Dim dsDatosAvisos As DataSet
        Dim cmd As IDbCommand

        Try
            dsDatosAvisos = New DataSet
            cmd = Consultas.dbCmdSelectAvisosEnviadosEntidadObjetoAvisable(iIdObjetoUnicoAvisable, iIdEntidad, ETipoSerieAviso, ETipoCanal)
            Database("DBCentral").GetDataSetFromQuery(cmd, dsDatosAvisos, "AvisosEnviados")

            Return dsDatosAvisos

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog

        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException

        Finally
            ' Clears only the local variable. The DataSet already returned to the caller is
            ' unaffected.
            dsDatosAvisos = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Pending notices for one object, entity, series and channel, returned as table
    ''' AvisosPendientes.
    ''' </summary>
    Public Function dSetAvisosPendientesEntidadObjetoAvisable(ByVal iIdObjetoUnicoAvisable As Integer, ByVal iIdEntidad As Integer, ByVal ETipoSerieAviso As Constantes.ETipoSerie, ByVal ETipoCanal As Constantes.ETipoCanal) As DataSet
        Dim dsDatosAvisos As DataSet
        Dim cmd As IDbCommand

        Try
            dsDatosAvisos = New DataSet
            cmd = Consultas.dbCmdSelectAvisosPendientesEntidadObjetoAvisable(iIdObjetoUnicoAvisable, iIdEntidad, ETipoSerieAviso, ETipoCanal)
            Database("DBCentral").GetDataSetFromQuery(cmd, dsDatosAvisos, "AvisosPendientes")

            Return dsDatosAvisos

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog

        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException

        Finally
            dsDatosAvisos = Nothing
        End Try
    End Function


    Public Function iCountAvisosPendientesEntidadObjetoAvisable(ByVal iIdObjetoUnicoAvisable As Integer, ByVal iIdEntidad As Integer, ByVal ETipoSerieAviso As Constantes.ETipoSerie, ByVal ETipoCanal As Constantes.ETipoCanal) As Integer
        Dim iNumAvisos As Integer
        Try

            ' Counts the rows of Tables(0), which is AvisosPendientes because it is the only table
            ' in the returned DataSet.
            iNumAvisos = dSetAvisosPendientesEntidadObjetoAvisable(iIdObjetoUnicoAvisable, iIdEntidad, ETipoSerieAviso, ETipoCanal).Tables(0).Rows.Count
            Return iNumAvisos

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog

        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException

        Finally

        End Try
    End Function

    ''' <summary>
    ''' Same count over sent notices. The economic and withdrawal generators use it as the duplicate
    ''' check before each e-mail.
    ''' </summary>
    Public Function iCountAvisosEnviadosEntidadObjetoAvisable(ByVal iIdObjetoUnicoAvisable As Integer, ByVal iIdEntidad As Integer, ByVal ETipoSerieAviso As Constantes.ETipoSerie, ByVal ETipoCanal As Constantes.ETipoCanal) As Integer
        Dim iNumAvisos As Integer
        Try

            iNumAvisos = dSetAvisosEnviadosEntidadObjetoAvisable(iIdObjetoUnicoAvisable, iIdEntidad, ETipoSerieAviso, ETipoCanal).Tables(0).Rows.Count
            Return iNumAvisos

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog

        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException

        Finally

        End Try
    End Function

    ''' <summary>
    ''' Reports whether any notice was generated or sent after dtFechaRetencion for this object,
    ''' entity and channel. Example: with the retention at day 10, one pending notice generated on
    ''' day 12 returns True. A notice dated exactly at the retention instant does not count, because
    ''' the comparison requires a strictly later date.
    ''' </summary>
    Public Function bHayAvisosGeneradosOEnviadosDeRetencionEntidadObjetoAvisableTrasRetencion(ByVal iIdObjetoUnicoAvisable As Integer, ByVal iIdEntidad As Integer, ByVal ETipoCanal As Constantes.ETipoCanal, ByVal dtFechaRetencion As DateTime) As Boolean
        Dim dsAvisos As New DataSet
        Dim drowAviso As DataRow
        Dim dtFechaUltimoAviso As DateTime
        Dim bHayAvisos As Boolean

        Try
            ' The series argument is fixed at 3 in this call. Only the object, entity and channel
            ' come from the parameters.
            dsAvisos = dSetAvisosGeneradosEntidadObjetoAvisable(iIdObjetoUnicoAvisable, iIdEntidad, 3, ETipoCanal)

            For Each drowAviso In dsAvisos.Tables("AvisosPendientes").Rows
                dtFechaUltimoAviso = drowAviso.Item("fecha_generacion")

                ' Pending rows are compared on fecha_generacion. A DBNull date would fail the
                ' assignment above and surface as LogSavedException.
                If DateTime.Compare(dtFechaUltimoAviso, dtFechaRetencion) > 0 Then
                    bHayAvisos = True
                    Exit For
                End If
            Next


            ' Sent rows are compared on fecha_aviso. This loop runs even when the pending loop
            ' already found a match, which leaves the result unchanged.
            For Each drowAviso In dsAvisos.Tables("AvisosEnviados").Rows
                dtFechaUltimoAviso = drowAviso.Item("fecha_aviso")

                If DateTime.Compare(dtFechaUltimoAviso, dtFechaRetencion) > 0 Then
                    bHayAvisos = True
                    Exit For
                End If
            Next

            ' False when both tables are empty or when no date is later than the retention date.
            Return bHayAvisos

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog

        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException

        Finally

        End Try
    End Function


    ''' <summary>
    ''' Loads pending and sent notices for the same filters into one DataSet, as tables
    ''' AvisosPendientes and AvisosEnviados. The series generators require both to be empty before
    ''' creating a notice.
    ''' </summary>
    Public Function dSetAvisosGeneradosEntidadObjetoAvisable(ByVal iIdObjetoUnicoAvisable As Integer, ByVal iIdEntidad As Integer, ByVal ETipoSerieAviso As Constantes.ETipoSerie, ByVal ETipoCanal As Constantes.ETipoCanal) As DataSet
        Dim dsDatosAvisos As DataSet
        Dim cmd As IDbCommand

        Try
            dsDatosAvisos = New DataSet
            cmd = Consultas.dbCmdSelectAvisosPendientesEntidadObjetoAvisable(iIdObjetoUnicoAvisable, iIdEntidad, ETipoSerieAviso, ETipoCanal)
            Database("DBCentral").GetDataSetFromQuery(cmd, dsDatosAvisos, "AvisosPendientes")

            cmd = Consultas.dbCmdSelectAvisosEnviadosEntidadObjetoAvisable(iIdObjetoUnicoAvisable, iIdEntidad, ETipoSerieAviso, ETipoCanal)
            Database("DBCentral").GetDataSetFromQuery(cmd, dsDatosAvisos, "AvisosEnviados")

            Return dsDatosAvisos

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog

        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException

        Finally
            dsDatosAvisos = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Avisos económicos que se generan en el workflow. Si se añade algo se puedo aprovechar el funcionamiento del workflow
    ''' </summary>
    ''' <param name="iIdObjetoWorkflow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GeneraAvisosEconomicosDocumento(ByVal iIdObjetoWorkflow As Integer, ByVal sUsuario As String) As DataSet
        Dim dsDatosDocumento As DataSet
        Dim cmd As IDbCommand
        Dim iIdExpediente As Integer
        Dim iIdDocumento As Integer
        Dim iIdDelegacion As Integer
        Dim iIdObjetoUnicoAvisable As Integer
        Dim iIdDocumentoFormato As Constantes.TiposFormatos
        Dim iInterterritoial As Integer


        Try
            dsDatosDocumento = New DataSet

            ' Obtenemos el identificador de entidad asociado al identificador de objeto de workflow
            cmd = SolteVan.ComponentesDeServidor.RegistroDocumental.Consultas.dbCmdSelectDocumentoDeIdWorkflow(iIdObjetoWorkflow)
            ' Resolves expediente, document, delegation, notifiable object and format for the
            ' workflow object into table InfoFromWorkflow. An unknown workflow id returns no rows,
            ' and the method then does nothing.
            Database("DBCentral").GetDataSetFromQuery(cmd, dsDatosDocumento, "InfoFromWorkflow")

            If dsDatosDocumento.Tables("InfoFromWorkflow").Rows.Count > 0 Then
                ' Tables(0) is InfoFromWorkflow, the only table in this fresh DataSet. Only its
                ' first row is read.
                iIdExpediente = dsDatosDocumento.Tables(0).Rows(0).Item("id_expediente")
                iIdDocumento = dsDatosDocumento.Tables(0).Rows(0).Item("id_documento")
                iIdDelegacion = dsDatosDocumento.Tables(0).Rows(0).Item("id_delegacion_tramite")
                iIdObjetoUnicoAvisable = dsDatosDocumento.Tables(0).Rows(0).Item("id_objeto_unico_avisable")
                iIdDocumentoFormato = dsDatosDocumento.Tables(0).Rows(0).Item("id_tratamiento_Formato")
                ' Interterritorial documents are skipped: null or 0 goes on, any other value
                ' stops. OrElse keeps DBNull away from the numeric comparison.
                If dsDatosDocumento.Tables(0).Rows(0).Item("Interterritorial") Is DBNull.Value OrElse dsDatosDocumento.Tables(0).Rows(0).Item("Interterritorial") = 0 Then
                    dSetGeneraAvisosEconomicosDocumento(iIdExpediente, iIdDocumento, iIdObjetoUnicoAvisable, iIdDocumentoFormato, sUsuario)
                End If
            End If

        Catch exNeg As Generic.ServiceComponents.BusinessException
            Throw exNeg

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog

        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException

        Finally
            dsDatosDocumento = Nothing
            cmd = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Workflow entry for the withdrawal notices. It uses the same lookup and interterritorial rule
    ''' as GeneraAvisosEconomicosDocumento, but the worker it calls does not take the format.
    ''' </summary>
    Public Function GeneraAvisosRetirarDocumento(ByVal iIdObjetoWorkflow As Integer, ByVal sUsuario As String) As DataSet
        Dim dsDatosDocumento As DataSet
        Dim cmd As IDbCommand
        Dim iIdExpediente As Integer
        Dim iIdDocumento As Integer
        Dim iIdDelegacion As Integer
        Dim iIdObjetoUnicoAvisable As Integer
        Dim iIdDocumentoFormato As Integer
        Dim iInterterritoial As Integer


        Try
            dsDatosDocumento = New DataSet

            ' Obtenemos el identificador de entidad asociado al identificador de objeto de workflow
            cmd = SolteVan.ComponentesDeServidor.RegistroDocumental.Consultas.dbCmdSelectDocumentoDeIdWorkflow(iIdObjetoWorkflow)
            Database("DBCentral").GetDataSetFromQuery(cmd, dsDatosDocumento, "InfoFromWorkflow")

            If dsDatosDocumento.Tables("InfoFromWorkflow").Rows.Count > 0 Then
                iIdExpediente = dsDatosDocumento.Tables(0).Rows(0).Item("id_expediente")
                iIdDocumento = dsDatosDocumento.Tables(0).Rows(0).Item("id_documento")
                iIdDelegacion = dsDatosDocumento.Tables(0).Rows(0).Item("id_delegacion_tramite")
                iIdObjetoUnicoAvisable = dsDatosDocumento.Tables(0).Rows(0).Item("id_objeto_unico_avisable")
                iIdDocumentoFormato = dsDatosDocumento.Tables(0).Rows(0).Item("id_tratamiento_Formato")
                If dsDatosDocumento.Tables(0).Rows(0).Item("Interterritorial") Is DBNull.Value OrElse dsDatosDocumento.Tables(0).Rows(0).Item("Interterritorial") = 0 Then
                    dSetGeneraAvisosRetirarDocumento(iIdExpediente, iIdDocumento, iIdObjetoUnicoAvisable, sUsuario)
                End If
            End If

        Catch exNeg As Generic.ServiceComponents.BusinessException
            Throw exNeg

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog

        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException

        Finally
            dsDatosDocumento = Nothing
            cmd = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Economic notices for one document. Each colegiado with a positive percentage gets a
    ''' released visado-payment e-mail (template 19). Under TORTAFEN fee management, encargantes
    ''' with open minutas get a web notice. Final-work certificates repeat the e-mail for the
    ''' professionals.
    ''' </summary>
    Private Function dSetGeneraAvisosEconomicosDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdObjetoUnicoAvisable As Integer, ByVal iIdDocumentoFormato As Constantes.TiposFormatos, ByVal sUsuario As String)
        Dim gestionEconomica As ConceptosEconomicos
        Dim gestorArq As Arquitecto
        Dim gestorDoc As Documento

        Dim i As Integer
        Dim k As Integer
        Dim dstReturn As DataSet
        Dim ArrayDocumentosEnviadosRC As New ArrayList()
        Dim bComprobado As Boolean
        Dim bCobroNoAplazadoConConceptos As Boolean
        Try
            gestorArq = New Arquitecto
            gestionEconomica = New ConceptosEconomicos
            ' One call returns every table the rest of the method relies on:
            ' Conceptos_Economicos_Info_Colegiados, _Documento_Automaticos, _Info_Encargantes,
            ' _Info_Minutas and _Info_Profesionales.
            dstReturn = gestionEconomica.dSetGetConceptosEconomicosInfoParaAvisosAutomaticos(iIdExpediente, iIdDocumento)
            gestorDoc = New Documento

            ' True only when payment is not deferred and the document has generated concepts.
            ' AndAlso skips the second query when payment is deferred. For non-digital documents,
            ' the visado e-mail is sent only when this flag is True.
            If gestorDoc.bDocumentoComprobarCobroAplazado(Nothing, iIdExpediente, iIdDocumento) = False AndAlso gestionEconomica.bHayConceptosGeneradosEnDocumento(iIdExpediente, iIdDocumento) Then
                bCobroNoAplazadoConConceptos = True
            Else
                bCobroNoAplazadoConConceptos = False
            End If

            For i = 0 To dstReturn.Tables("Conceptos_Economicos_Info_Colegiados").Rows.Count - 1

                ' Colegiados with a percentage of 0 or below get nothing from this loop.
                If dstReturn.Tables("Conceptos_Economicos_Info_Colegiados").Rows(i).Item("porcentaje") > 0 Then
                    Dim iIdEntidadDestino As Integer
                    Dim rows() As DataRow
                    Dim sWhere As String
                    Dim row As DataRow
                    Dim avis As Aviso
                    iIdEntidadDestino = dstReturn.Tables("Conceptos_Economicos_Info_Colegiados").Rows(i).Item("Id_entidad")

                    sWhere = "id_entidad_destino=" & iIdEntidadDestino.ToString & " And Estatus not in ('C','Z','T')"
                    rows = dstReturn.Tables("Conceptos_Economicos_Documento_Automaticos").Select(sWhere)

                    ' Fee-management types 1 and 2 take different branches. Any other value goes
                    ' straight to the e-mail step further down.
                    If dstReturn.Tables("Conceptos_Economicos_Info_Colegiados").Rows(i).Item("Tipo_Gestion_Cobro") = GESTION_COBRO_ARQUITECTO Then

                        If iIdDocumentoFormato = Constantes.TiposFormatos.Digital Then

                            If iCountAvisosPendientesEntidadObjetoAvisable(iIdObjetoUnicoAvisable, iIdEntidadDestino, ETipoSerie.AvisoPagoVisadoCierreArquitecto, ETipoCanal.eNotificacionWeb) = 0 AndAlso iCountAvisosEnviadosEntidadObjetoAvisable(iIdObjetoUnicoAvisable, iIdEntidadDestino, ETipoSerie.AvisoPagoVisadoCierreArquitecto, ETipoCanal.eNotificacionWeb) = 0 Then

                            End If
                        End If


                    ElseIf dstReturn.Tables("Conceptos_Economicos_Info_Colegiados").Rows(i).Item("Tipo_Gestion_Cobro") = GESTION_COBRO_TORTAFEN Then
                        ' bComprobado limits the encargante minuta check to once per call,
                        ' however many colegiados have TORTAFEN fee management.
                        If bComprobado = False Then

                            ' Each encargante with at least one minuta outside statuses C, Z and T
                            ' receives a web notice of series AvisoPagoMinutaAdeudoAEntidad with
                            ' template 9, unless one is already pending or sent for that
                            ' encargante and object.
                            For k = 0 To dstReturn.Tables("Conceptos_Economicos_Info_Encargantes").Rows.Count - 1
                                Dim iIdEntidadEncargante As Integer
                                Dim sWhere_Minutas As String
                                Dim rows_Minutas() As DataRow

                                iIdEntidadEncargante = dstReturn.Tables("Conceptos_Economicos_Info_Encargantes").Rows(k).Item("Id_encargante")
                                sWhere = "id_entidad_destino=" & iIdEntidadEncargante.ToString & " And Estatus not in ('C','Z','T')"
                                rows_Minutas = dstReturn.Tables("Conceptos_Economicos_Info_Minutas").Select(sWhere)

                                If rows_Minutas.GetLength(0) > 0 Then
                                    If iCountAvisosPendientesEntidadObjetoAvisable(iIdObjetoUnicoAvisable, iIdEntidadEncargante, ETipoSerie.AvisoPagoMinutaAdeudoAEntidad, ETipoCanal.eNotificacionWeb) = 0 AndAlso iCountAvisosEnviadosEntidadObjetoAvisable(iIdObjetoUnicoAvisable, iIdEntidadEncargante, ETipoSerie.AvisoPagoMinutaAdeudoAEntidad, ETipoCanal.eNotificacionWeb) = 0 Then
                                        avis = New Aviso(ETipoSerie.AvisoPagoMinutaAdeudoAEntidad, ETipoCanal.eNotificacionWeb, ETipoFormatoAviso.Texto, iIdEntidadEncargante, sUsuario, iIdObjetoUnicoAvisable, ETipoObjetoAvisable.Expediente, 9)
                                    End If
                                End If
                            Next
                            bComprobado = True
                        End If
                    End If

                    ' Digital documents get the e-mail whenever none has been sent yet. Other
                    ' formats also need bCobroNoAplazadoConConceptos. Only sent e-mails are
                    ' counted in this check; pending ones are not.
                    If iIdDocumentoFormato = Constantes.TiposFormatos.Digital Then

                        If iCountAvisosEnviadosEntidadObjetoAvisable(iIdObjetoUnicoAvisable, iIdEntidadDestino, ETipoSerie.AvisoPagoVisadoCierreArquitecto, ETipoCanal.CorreoElectronico) = 0 Then
                            ' The inner Try discards any failure for this one notice, so the loop
                            ' continues with the next colegiado.
                            Try
                                ' Se genera  un aviso de pago de visado por cada arquitecto tecnico que intervenga en el expediente 
                                avis = New Aviso(ETipoSerie.AvisoPagoVisadoCierreArquitecto, ETipoCanal.CorreoElectronico, ETipoFormatoAviso.Texto, iIdEntidadDestino, sUsuario, iIdObjetoUnicoAvisable, ETipoObjetoAvisable.Expediente, 19, False)
                            Catch ex As Exception

                            End Try

                        End If

                    Else
                        If bCobroNoAplazadoConConceptos = True Then
                            If iCountAvisosEnviadosEntidadObjetoAvisable(iIdObjetoUnicoAvisable, iIdEntidadDestino, ETipoSerie.AvisoPagoVisadoCierreArquitecto, ETipoCanal.CorreoElectronico) = 0 Then
                                Try
                                    ' Se genera  un aviso de pago de visado por cada arquitecto tecnico que intervenga en el expediente 
                                    avis = New Aviso(ETipoSerie.AvisoPagoVisadoCierreArquitecto, ETipoCanal.CorreoElectronico, ETipoFormatoAviso.Texto, iIdEntidadDestino, sUsuario, iIdObjetoUnicoAvisable, ETipoObjetoAvisable.Expediente, 19, False)
                                Catch ex As Exception

                                End Try

                            End If
                        End If
                    End If

                End If
            Next i

            ' Se generan aviso para los arquitecto que hayan visado el documento
            If Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra(gestorDoc.iDameIdTituloDocumento(iIdExpediente, iIdDocumento)) Then
                ' For certificado final de obra titles, the same e-mail rules are repeated for
                ' each professional with a positive percentage, keyed by Id_profesional.
                For i = 0 To dstReturn.Tables("Conceptos_Economicos_Info_Profesionales").Rows.Count - 1

                    If dstReturn.Tables("Conceptos_Economicos_Info_Profesionales").Rows(i).Item("porcentaje") > 0 Then
                        Dim iIdEntidadDestino As Integer
                        Dim avis As Aviso

                        iIdEntidadDestino = dstReturn.Tables("Conceptos_Economicos_Info_Profesionales").Rows(i).Item("Id_profesional")

                        If iIdDocumentoFormato = Constantes.TiposFormatos.Digital Then

                            If iCountAvisosPendientesEntidadObjetoAvisable(iIdObjetoUnicoAvisable, iIdEntidadDestino, ETipoSerie.AvisoPagoVisadoCierreArquitecto, ETipoCanal.eNotificacionWeb) = 0 AndAlso iCountAvisosEnviadosEntidadObjetoAvisable(iIdObjetoUnicoAvisable, iIdEntidadDestino, ETipoSerie.AvisoPagoVisadoCierreArquitecto, ETipoCanal.eNotificacionWeb) = 0 Then

                            End If
                        End If

                        ' Same digital/non-digital rule as for colegiados.
                        If iIdDocumentoFormato = Constantes.TiposFormatos.Digital Then
                            If iCountAvisosEnviadosEntidadObjetoAvisable(iIdObjetoUnicoAvisable, iIdEntidadDestino, ETipoSerie.AvisoPagoVisadoCierreArquitecto, ETipoCanal.CorreoElectronico) = 0 Then
                                Try
                                    ' Se genera  un aviso de pago de visado por cada arquitecto tecnico que intervenga en el expediente 
                                    avis = New Aviso(ETipoSerie.AvisoPagoVisadoCierreArquitecto, ETipoCanal.CorreoElectronico, ETipoFormatoAviso.Texto, iIdEntidadDestino, sUsuario, iIdObjetoUnicoAvisable, ETipoObjetoAvisable.Expediente, 19, False)
                                Catch ex As Exception
                                End Try
                            End If

                        Else
                            If bCobroNoAplazadoConConceptos = True Then
                                If iCountAvisosEnviadosEntidadObjetoAvisable(iIdObjetoUnicoAvisable, iIdEntidadDestino, ETipoSerie.AvisoPagoVisadoCierreArquitecto, ETipoCanal.CorreoElectronico) = 0 Then
                                    Try
                                        ' Se genera  un aviso de pago de visado por cada arquitecto tecnico que intervenga en el expediente 
                                        avis = New Aviso(ETipoSerie.AvisoPagoVisadoCierreArquitecto, ETipoCanal.CorreoElectronico, ETipoFormatoAviso.Texto, iIdEntidadDestino, sUsuario, iIdObjetoUnicoAvisable, ETipoObjetoAvisable.Expediente, 19, False)
                                    Catch ex As Exception
                                    End Try
                                End If
                            End If
                        End If


                    End If
                Next i
            End If


        Catch exNeg As Generic.ServiceComponents.BusinessException
            Throw exNeg

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog

        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException

        Finally
            gestionEconomica = Nothing
            gestorArq = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Withdrawal notices. Each colegiado with a positive percentage, and for certificado final de
    ''' obra each professional with a positive percentage, gets an e-mail of series
    ''' AvisoPagoRenunciaTecnicosRetirarDocumento with template 20, released at once, unless one was
    ''' already sent. Unlike the economic notices, format and payment deferral play no part.
    ''' </summary>
    Private Function dSetGeneraAvisosRetirarDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdObjetoUnicoAvisable As Integer, ByVal sUsuario As String)
        Dim gestionEconomica As ConceptosEconomicos
        Dim gestorDoc As New Documento
        Dim dstReturn As DataSet
        Dim i As Integer


        Try
            gestionEconomica = New ConceptosEconomicos
            dstReturn = gestionEconomica.dSetGetConceptosEconomicosInfoParaAvisosAutomaticos(iIdExpediente, iIdDocumento)

            For i = 0 To dstReturn.Tables("Conceptos_Economicos_Info_Colegiados").Rows.Count - 1

                If dstReturn.Tables("Conceptos_Economicos_Info_Colegiados").Rows(i).Item("porcentaje") > 0 Then
                    Dim iIdEntidadDestino As Integer
                    Dim avis As Aviso
                    iIdEntidadDestino = dstReturn.Tables("Conceptos_Economicos_Info_Colegiados").Rows(i).Item("Id_entidad")

                    If iCountAvisosEnviadosEntidadObjetoAvisable(iIdObjetoUnicoAvisable, iIdEntidadDestino, ETipoSerie.AvisoPagoRenunciaTecnicosRetirarDocumento, ETipoCanal.CorreoElectronico) = 0 Then
                        ' A failure for one recipient is discarded and the loop continues.
                        Try
                            ' Se genera  un aviso de pago de visado por cada arquitecto tecnico que intervenga en el expediente 
                            avis = New Aviso(ETipoSerie.AvisoPagoRenunciaTecnicosRetirarDocumento, ETipoCanal.CorreoElectronico, ETipoFormatoAviso.Texto, iIdEntidadDestino, sUsuario, iIdObjetoUnicoAvisable, ETipoObjetoAvisable.Expediente, 20, False)
                        Catch ex As Exception
                        End Try
                    End If
                End If
            Next i

            ' Se generan aviso para los arquitecto que hayan visado el documento
            If Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra(gestorDoc.iDameIdTituloDocumento(iIdExpediente, iIdDocumento)) Then
                For i = 0 To dstReturn.Tables("Conceptos_Economicos_Info_Profesionales").Rows.Count - 1

                    If dstReturn.Tables("Conceptos_Economicos_Info_Profesionales").Rows(i).Item("porcentaje") > 0 Then
                        Dim iIdEntidadDestino As Integer
                        Dim avis As Aviso

                        iIdEntidadDestino = dstReturn.Tables("Conceptos_Economicos_Info_Profesionales").Rows(i).Item("Id_profesional")

                        If iCountAvisosEnviadosEntidadObjetoAvisable(iIdObjetoUnicoAvisable, iIdEntidadDestino, ETipoSerie.AvisoPagoRenunciaTecnicosRetirarDocumento, ETipoCanal.CorreoElectronico) = 0 Then
                            Try
                                ' Se genera  un aviso de pago de visado por cada arquitecto tecnico que intervenga en el expediente 
                                avis = New Aviso(ETipoSerie.AvisoPagoRenunciaTecnicosRetirarDocumento, ETipoCanal.CorreoElectronico, ETipoFormatoAviso.Texto, iIdEntidadDestino, sUsuario, iIdObjetoUnicoAvisable, ETipoObjetoAvisable.Expediente, 20, False)
                            Catch ex As Exception
                            End Try
                        End If

                    End If
                Next i
            End If


        Catch exNeg As Generic.ServiceComponents.BusinessException
            Throw exNeg

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog

        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException

        Finally
        End Try

    End Function

    ''' <summary>
    ''' Se encarga de generar los avisos cuando se visa en CFO para los coaats. Todos los coaats visarán el documento. En el proceso se genera A1 y A2
    ''' </summary>
    ''' <param name="iIdObjetoWorkflow"></param>
    ''' <param name="sUsuario"></param>
    ''' <remarks></remarks>
    Public Sub GenerarAvisoCfoVisadoParaBellarex(ByVal iIdObjetoWorkflow As Integer, ByVal sUsuario As String)
        Dim dsDatosDocumento As DataSet
        Dim cmd As IDbCommand
        Dim iIdExpediente As Integer
        Dim iIdDocumento As Integer
        Dim iIdDelegacion As Integer
        Dim iIdObjetoUnicoAvisable As Integer
        Dim iIdDocumentoFormato As Integer
        Dim iInterterritoial As Integer


        Try
            dsDatosDocumento = New DataSet

            ' Obtenemos el identificador de entidad asociado al identificador de objeto de workflow
            cmd = SolteVan.ComponentesDeServidor.RegistroDocumental.Consultas.dbCmdSelectDocumentoDeIdWorkflow(iIdObjetoWorkflow)
            ' Resolves the document for the workflow object. Nothing happens when the lookup
            ' returns no row.
            Database("DBCentral").GetDataSetFromQuery(cmd, dsDatosDocumento, "InfoFromWorkflow")

            If dsDatosDocumento.Tables("InfoFromWorkflow").Rows.Count > 0 Then
                iIdExpediente = dsDatosDocumento.Tables(0).Rows(0).Item("id_expediente")
                iIdDocumento = dsDatosDocumento.Tables(0).Rows(0).Item("id_documento")
                iIdDocumentoFormato = dsDatosDocumento.Tables(0).Rows(0).Item("id_tratamiento_Formato")
                ' Only documents whose id_tratamiento_Formato is Digital go on; any other value
                ' does nothing.
                If iIdDocumentoFormato = Constantes.TiposFormatos.Digital Then
                    Call GenerarAvisoCfoVisadoParaBellarex(iIdExpediente, iIdDocumento, sUsuario)
                End If
            End If
        Catch exNeg As Generic.ServiceComponents.BusinessException
            Throw exNeg

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog

        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException

        Finally
            dsDatosDocumento = Nothing
            cmd = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Se encarga de generar los avisos cuando se visa en CFO para los coaats. Todos los coaats visarán el documento. En el proceso se genera A1 y A2
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub GenerarAvisoCfoVisadoParaBellarex(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sUsuario As String)
        ' Looks only at the first row of CFO_Diligencias. When its status is Opcional, one e-mail
        ' of series AvisoDiligenciaPendienteVerOVisar goes to id_entidad_diligencia, released at
        ' once. Any other status, or an empty table, creates nothing.
        Dim gestDocumento As Documento
        Dim dsDatosDiligenciaResult As DataSet

        Try
            gestDocumento = New Documento
            dsDatosDiligenciaResult = New DataSet


            ' Obtenemos los datos de las ultimas diligencias que se han tao tenido en cuenta para el aiviso 
            dsDatosDiligenciaResult = gestDocumento.dSetGetDiligencia(iIdExpediente, iIdDocumento)

            If dsDatosDiligenciaResult.Tables("CFO_Diligencias").Rows.Count > 0 Then
                If dsDatosDiligenciaResult.Tables("CFO_Diligencias").Rows(0).Item("id_estatus_diligencia") = Constantes.TipoEstatusDiligencia.Opcional Then
                    ' The series value is also passed as the template type, converted from the
                    ' enum to Integer. The nine-argument overload supplies Values = Nothing.
                    GeneraAvisoCanal(dsDatosDiligenciaResult.Tables("CFO_Diligencias").Rows(0).Item("id_entidad_diligencia"), iIdExpediente, iIdDocumento, Constantes.ETipoCanal.CorreoElectronico, Constantes.ETipoFormatoAviso.Texto, Constantes.ETipoSerie.AvisoDiligenciaPendienteVerOVisar, Constantes.ETipoSerie.AvisoDiligenciaPendienteVerOVisar, False, sUsuario)
                End If
            End If


        Catch exNeg As Generic.ServiceComponents.BusinessException
            Throw exNeg

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog

        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException

        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Reads one queued notice. When it is a released web notice of series
    ''' AvisoRetencionDocumentos, it inserts an e-mail copy with the same entity, message and
    ''' object, stamped with the system user and the current time, not waiting. An id with no queue
    ''' row has no Rows(0), so the access throws and surfaces as LogSavedException.
    ''' </summary>
    Private Sub GeneraAvisosComplementarios(ByVal iIdAviso As Integer)
        Dim sIdUsuarioSistema As String
        Dim cmd As IDbCommand
        Dim dsAvisoOriginal As DataSet
        Dim avis As Aviso

        Try
            sIdUsuarioSistema = System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_USUARIO_SISTEMA)

            dsAvisoOriginal = New DataSet

            cmd = Consultas.dbCmdSelectAviso(iIdAviso)
            Database("DBCentral").GetDataSetFromQuery(cmd, dsAvisoOriginal, "Aviso")

            ' Al borrar un aviso de tipo 3 en el canal 4 se genera otro aviso en el canal 3 ( del mismo subtipo ) en estado espera
            If dsAvisoOriginal.Tables("Aviso").Rows(0).Item("id_tipo_serie") = Constantes.ETipoSerie.AvisoRetencionDocumentos And dsAvisoOriginal.Tables("Aviso").Rows(0).Item("id_tipo_canal") = Constantes.ETipoCanal.eNotificacionWeb And dsAvisoOriginal.Tables("Aviso").Rows(0).Item("en_espera") = 0 Then
                ' Unlike the generators, this path inserts the message text copied from the
                ' original notice rather than building a new one from a template.
                avis = New Aviso()
                avis.InsertAviso(Nothing, Constantes.ETipoSerie.AvisoRetencionDocumentos, Constantes.ETipoCanal.CorreoElectronico, Constantes.ETipoFormatoAviso.Texto, dsAvisoOriginal.Tables("Aviso").Rows(0).Item("id_entidad"), Now(), dsAvisoOriginal.Tables("Aviso").Rows(0).Item("mensaje"), sIdUsuarioSistema, New Generic.ServiceComponents.Number(dsAvisoOriginal.Tables("Aviso").Rows(0).Item("id_objeto_unico_avisable")), False)
            End If

        Catch exNeg As Generic.ServiceComponents.BusinessException
            Throw exNeg
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException
        Finally


        End Try
    End Sub
    ''' <summary>
    ''' Sends a plain log e-mail through SendMail and returns "OK". Any failure ends in
    ''' LogSavedException instead of a different return string. An empty sender, recipient or server
    ''' falls back to appSettings.
    ''' </summary>
    Public Function NotificaLogPorCorreoElectronico(ByVal sDestino As String,
                                                ByVal sRemitente As String,
                                                ByVal sSubject As String,
                                                ByVal iEnumFormato As Integer,
                                                ByVal sServidor As String,
                                                ByVal sFicheroAdjunto As String,
                                                ByVal sLog1 As String,
                                                ByVal sLog2 As String,
                                                ByVal sLog3 As String,
                                                ByVal sLog4 As String
                                                    ) As String


        Dim iDestinoNulo As Integer
        Dim iDestinoExplicito As Integer
        Dim iServidorNulo As Integer
        Dim iFromNulo As Integer
        Dim iServidorConfig As Integer
        Dim iDestinoConfig As Integer
        Dim os As String
        Dim oMessage As Generic.ServiceComponents.Server.SendMail

        Try


            'Leer variables de web.config
            If sRemitente = "" Then sRemitente = System.Configuration.ConfigurationSettings.AppSettings.Get("CuentaCorreoFromSincro")
            ' Sender and recipient both default to the CuentaCorreoFromSincro setting, so when
            ' both are left empty the mail goes to the same account it is sent from.
            If sDestino = "" Then sDestino = System.Configuration.ConfigurationSettings.AppSettings.Get("CuentaCorreoFromSincro")
            If sServidor = "" Then sServidor = System.Configuration.ConfigurationSettings.AppSettings.Get("ServidorCorreo")

            ' Instantiate the server control

            oMessage = New Generic.ServiceComponents.Server.SendMail()


            oMessage.From = sRemitente

            oMessage.Subject = sSubject

            oMessage.ToPerson = sDestino

            oMessage.MailServer = sServidor

            'OJO! SI VA HTML LOS SALTOS DE LINEA HAY QUE PONERLOS CON UN BR ASI: CHR(13) & CHR(10) & "<BR>"

            If sFicheroAdjunto <> "" Then
                ' An attachment is added only when a path is given.
                oMessage.AddAttachment(sFicheroAdjunto)
            End If

            ' Example: logs A, B, C, D give A, a line holding one space, an empty line, B, an
            ' empty line, " C", an empty line, " D". In an HTML message these CRLFs do not show as
            ' breaks, as the note above says.
            oMessage.Message = sLog1 & Chr(13) & Chr(10) & " " & Chr(13) & Chr(10) & Chr(13) & Chr(10) & sLog2 & Chr(13) & Chr(10) & Chr(13) & Chr(10) & _
                " " & sLog3 & Chr(13) & Chr(10) & Chr(13) & Chr(10) & " " & sLog4

            ' iEnumFormato is assigned without checking. The short overload passes 1.
            oMessage.MessageType = iEnumFormato
            oMessage.Send()

            NotificaLogPorCorreoElectronico = "OK"

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException
        Finally
            oMessage = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Short form: format 1, the configured mail server and no attachment.
    ''' </summary>
    Public Function NotificaLogPorCorreoElectronico(ByVal sDestino As String,
                                                ByVal sRemitente As String,
                                                ByVal sSubject As String,
                                                ByVal sLog1 As String,
                                                ByVal sLog2 As String,
                                                ByVal sLog3 As String,
                                                ByVal sLog4 As String
                                                    ) As String

        Try
            NotificaLogPorCorreoElectronico = NotificaLogPorCorreoElectronico(sDestino, sRemitente, sSubject, 1, "", "", sLog1, sLog2, sLog3, sLog4)
            Return NotificaLogPorCorreoElectronico

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Copies one notice as an e-mail of series AvisoRetencionDocumentos to every entity in
    ''' dtableEntidadesCol except the notice's own entity, with the same message and object, not
    ''' waiting, under the system user. Example: a notice for entity 50 and table rows 50, 60, 70
    ''' create copies for 60 and 70.
    ''' </summary>
    Public Function ReplicarAvisosOtrasEntidadesColegiados(ByVal iIdAviso As Integer, ByVal dtableEntidadesCol As DataTable) As Integer
        Dim cmd As IDbCommand
        Dim iNumero As Integer
        Dim dsDatosAviso As DataSet
        Dim sIdUsuarioSistema As String
        Dim avis As Aviso
        Dim iIdEntidadMunicipio As Integer
        Dim iTipoPLantilla As Integer

        Try

            sIdUsuarioSistema = System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_USUARIO_SISTEMA)

            dsDatosAviso = New DataSet

            ' Seleccionamos el aviso de aviso original
            cmd = Consultas.dbCmdSelectAviso(iIdAviso)
            Database("DBCentral").GetDataSetFromQuery(cmd, dsDatosAviso, "Aviso")

            If dsDatosAviso.Tables(0).Rows.Count > 0 Then

                iIdEntidadMunicipio = dsDatosAviso.Tables("Aviso").Rows(0).Item("id_entidad")

                ' Obtenemos el tipo de plantilla
                cmd = Consultas.dbCmdSelectTiposPlantillas(TiposIdiomas.Galego, dsDatosAviso.Tables("Aviso").Rows(0).Item("id_tipo_serie"), dsDatosAviso.Tables("Aviso").Rows(0).Item("id_tipo_canal"), dsDatosAviso.Tables("Aviso").Rows(0).Item("id_tipo_formato_aviso"))
                ' The template lookup lands in table Plantillas of the same DataSet; Tables(0) is
                ' still Aviso. iTipoPLantilla stays 0 when no template row is found.
                Database("DBCentral").GetDataSetFromQuery(cmd, dsDatosAviso, "Plantillas")
                If dsDatosAviso.Tables("Plantillas").Rows.Count > 0 Then
                    iTipoPLantilla = dsDatosAviso.Tables("Plantillas").Rows(0).Item("id_tipo_plantilla_xsl")
                End If

                For iNumero = 0 To dtableEntidadesCol.Rows.Count - 1

                    ' The test runs per row, so an entity listed twice in the table gets two
                    ' copies.
                    If iIdEntidadMunicipio <> dtableEntidadesCol.Rows(iNumero).Item("id_entidad") Then
                        avis = New Aviso()
                        avis.InsertAviso(Nothing, ETipoSerie.AvisoRetencionDocumentos, ETipoCanal.CorreoElectronico, ETipoFormatoAviso.Texto, dtableEntidadesCol.Rows(iNumero).Item("id_entidad"), Now(), dsDatosAviso.Tables("Aviso").Rows(0).Item("mensaje"), sIdUsuarioSistema, New Generic.ServiceComponents.Number(dsDatosAviso.Tables("Aviso").Rows(0).Item("id_objeto_unico_avisable")), False)
                    End If

                Next

            End If

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Shortcut that passes True as bEnEspera.
    ''' </summary>
    Public Function GenerarAvisosRenunciaDocumento(ByVal iIdExpediente As Integer,
                        ByVal iIdDocumento As Integer,
                        ByVal oArrayTiposSeriesRenuncia As ArrayList,
                        iIdEntidadAyuntamiento As Integer,
                        iIdEntidadCOAA As Integer,
                        iIdObjetoUnicoAsume As Integer,
                        ByVal sAdjuntos As String,
                        sUsuario As String) As Integer

        Try
            GenerarAvisosRenunciaDocumento = GenerarAvisosRenunciaDocumento(iIdExpediente, iIdDocumento, oArrayTiposSeriesRenuncia, iIdEntidadAyuntamiento, iIdEntidadCOAA, iIdObjetoUnicoAsume, True, sAdjuntos, sUsuario)
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Renunciation notices for a document. Colegiados get an e-mail when the list holds
    ''' AvisoRenunciaArquitectoTecnico and renunciations exist. Encargantes, the municipality and
    ''' the college are notified only when at least one colegiado renounced with mandar_aviso = 1,
    ''' and each only if its series is in oArrayTiposSeriesRenuncia.
    ''' </summary>
    Public Function GenerarAvisosRenunciaDocumento(ByVal iIdExpediente As Integer,
                        ByVal iIdDocumento As Integer,
                        ByVal oArrayTiposSeriesRenuncia As ArrayList,
                        iIdEntidadAyuntamiento As Integer,
                        iIdEntidadCOAA As Integer,
                        iIdObjetoUnicoAsume As Integer,
                        bEnEspera As Boolean,
                        ByVal sAdjuntos As String,
                        sUsuario As String) As Integer
        Dim dstDatosRenunciados As New DataSet

        Dim o As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
        Dim dstDatos As New DataSet
        Dim cmd As IDbCommand
        Dim row As DataRow

        Dim iNumOtros As Integer
        Dim iNumTecnicos As Integer
        Dim dtDelegacionTramite As DataTable

        Dim iIdEntidadColegiadoOEncargante As Integer
        Dim iTipoPlantilla As Integer
        Dim surlAdjunto As String = ""
        Dim oEntidad As Entidad
        Dim iVisado As Integer
        Dim sln As String
        Dim i As Integer
        Dim iidColegiado As Integer
        Dim idEntidadColegioArquitectoTecnico As Integer

        Dim bHayRenunciadosConVisado As Boolean

        Try

            ' Copied because a table owned by one DataSet cannot be added to another.
            dstDatos.Tables.Add(o.DameColegiadosDeDocumento(iIdExpediente, iIdDocumento).Tables("Colegiados").Copy)

            ' Each colegiado's renunciations go into a new DataSet. The flag turns True when the
            ' first row for any colegiado has mandar_aviso = 1, and stays True for the rest of the
            ' loop.
            For i = 0 To dstDatos.Tables("Colegiados").Rows.Count - 1
                dstDatosRenunciados = New DataSet
                cmd = SolteVan.ComponentesDeServidor.RegistroDocumental.Consultas.dbCmdSelectRenunciasFuncionesDeColegiado(iIdExpediente, iIdDocumento, dstDatos.Tables("Colegiados").Rows(i).Item("id_colegiado_actual"))
                Database("DBCentral").GetDataSetFromQuery(cmd, dstDatosRenunciados, "Documentos_Renuncias_funciones_Colegiados")
                If dstDatosRenunciados.Tables("Documentos_Renuncias_funciones_Colegiados").Rows.Count > 0 AndAlso dstDatosRenunciados.Tables("Documentos_Renuncias_funciones_Colegiados").Rows(0).Item("mandar_aviso") = 1 Then
                    bHayRenunciadosConVisado = True
                End If
            Next

            ' dstDatosRenunciados now holds the DataSet of the last colegiado in the loop, so this
            ' test looks only at that colegiado's renunciations.
            If dstDatosRenunciados.Tables("Documentos_Renuncias_funciones_Colegiados").Rows.Count > 0 Then

                ' se han renunciado copias de visado
                If oArrayTiposSeriesRenuncia.Contains(ETipoSerie.AvisoRenunciaArquitectoTecnico) Then
                    ' Every colegiado of the document is notified, not only those who renounced.
                    For i = 0 To dstDatos.Tables("Colegiados").Rows.Count - 1 ' numero de colegiados renunciados


                        iIdEntidadColegiadoOEncargante = CInt(dstDatos.Tables("Colegiados").Rows(i).Item("id_entidad"))
                        iidColegiado = iIdEntidadColegiadoOEncargante
                        Try
                            ' Galician template for e-mail, format 2. The template id is read from
                            ' Rows(0).
                            Database("DBCentral").GetDataSetFromQuery(Consultas.dbCmdSelectTiposPlantillas(TiposIdiomas.Galego, ETipoSerie.AvisoRenunciaArquitectoTecnico, Constantes.ETipoCanal.CorreoElectronico, 2), dstDatos, "PlantillasXSLRenunciaTORTAFENColegiadoMail")

                            ' Values carry the colegiado entity and the assuming object. The inner
                            ' Try discards a failure for one colegiado and moves on.
                            GeneraAvisoCanal(iIdEntidadColegiadoOEncargante, iIdExpediente, iIdDocumento, Constantes.ETipoCanal.CorreoElectronico, Constantes.ETipoFormatoAviso.Texto, Constantes.ETipoSerie.AvisoRenunciaArquitectoTecnico, dstDatos.Tables("PlantillasXSLRenunciaTORTAFENColegiadoMail").Rows(0).Item("id_tipo_plantilla_xsl"), bEnEspera, sUsuario, sAdjuntos, New Generic.ServiceComponents.Number(Nothing), New Object() {iidColegiado, iIdObjetoUnicoAsume})
                        Catch ex As Exception
                        End Try
                    Next
                End If

            End If

            ' Example: with two colegiados, a mandar_aviso = 1 on the second alone is enough for
            ' the encargante, municipality and college notices.
            If bHayRenunciadosConVisado = True Then

                If oArrayTiposSeriesRenuncia.Contains(ETipoSerie.RenunciaTORTAFENPropiedade) Then
                    ' se generan avisos para cada uno de los propietarios y developer
                    '//////////////////////
                    '/// Obtiene los encargantes asociados al documento
                    '////////////////////
                    dstDatos.Tables.Add(o.DameEncargantesDeDocumento(iIdExpediente, iIdDocumento, True).Tables("Encargantes").Copy)

                    ' Each encargante gets a web notice that waits whatever bEnEspera says (True
                    ' is passed), with receipt state EnEspera and Values {0, assuming object}.
                    For i = 0 To dstDatos.Tables("Encargantes").Rows.Count - 1 ' numero de encargantes
                        iIdEntidadColegiadoOEncargante = CInt(dstDatos.Tables("Encargantes").Rows(i).Item("id_encargante"))

                        iidColegiado = 0
                        ' cambiar la plantilla de destino de aviso
                        Try
                            Database("DBCentral").GetDataSetFromQuery(Consultas.dbCmdSelectTiposPlantillas(TiposIdiomas.Galego, ETipoSerie.RenunciaTORTAFENPropiedade, Constantes.ETipoCanal.eNotificacionWeb, Constantes.ETipoFormatoAviso.Texto), dstDatos, "PlantillaXSLRenunciaTORTAFENPropiedade")

                            GeneraAvisoCanal(iIdEntidadColegiadoOEncargante, iIdExpediente, iIdDocumento, Constantes.ETipoCanal.eNotificacionWeb, Constantes.ETipoFormatoAviso.Texto, Constantes.ETipoSerie.RenunciaTORTAFENPropiedade, dstDatos.Tables("PlantillaXSLRenunciaTORTAFENPropiedade").Rows(0).Item("id_tipo_plantilla_xsl"), True, sUsuario, sAdjuntos, New Generic.ServiceComponents.Number(Constantes.TiposEstadoAvisosConAcusesRecibo.EnEspera), New Object() {iidColegiado, iIdObjetoUnicoAsume})
                        Catch ex As Exception
                        End Try
                    Next


                    ' se generan avisos a ayuntamientos por renuncia de derecho a UECE, que tendrán los ayuntamientos que revisan cuando se les piden licencias
                End If
                ' The municipality notice has no inner Try. A failure here skips the college
                ' notices and becomes LogSavedException.
                If oArrayTiposSeriesRenuncia.Contains(ETipoSerie.RenunciaTORTAFENAyuntamiento) Then
                    '//////////////////////
                    '/// Obtiene la corporacion del ayuntamiento asociado al documento 
                    '////////////////////

                    iIdEntidadColegiadoOEncargante = iIdEntidadAyuntamiento
                    iidColegiado = 0

                    Database("DBCentral").GetDataSetFromQuery(Consultas.dbCmdSelectTiposPlantillas(TiposIdiomas.Galego, ETipoSerie.RenunciaTORTAFENAyuntamiento, Constantes.ETipoCanal.eNotificacionWeb, Constantes.ETipoFormatoAviso.Texto), dstDatos, "PlantillasXSLRenunciaTORTAFENAyuntamiento")

                    GeneraAvisoCanal(iIdEntidadColegiadoOEncargante, iIdExpediente, iIdDocumento, Constantes.ETipoCanal.eNotificacionWeb, Constantes.ETipoFormatoAviso.Texto, Constantes.ETipoSerie.RenunciaTORTAFENAyuntamiento, dstDatos.Tables("PlantillasXSLRenunciaTORTAFENAyuntamiento").Rows(0).Item("id_tipo_plantilla_xsl"), True, sUsuario, sAdjuntos, New Generic.ServiceComponents.Number(Constantes.TiposEstadoAvisosConAcusesRecibo.EnEspera), New Object() {iidColegiado, iIdObjetoUnicoAsume})
                End If

                If oArrayTiposSeriesRenuncia.Contains(ETipoSerie.RenunciaCOAGCOAAT) Then
                    '//////////////////////
                    '/// Obtiene el colegio de arquitectos asociado al BELLAREX
                    '////////////////////
                    iIdEntidadColegiadoOEncargante = iIdEntidadCOAA
                    ' The college is notified only for a positive entity id. 0 or -1 skips both of
                    ' its notices.
                    If iIdEntidadColegiadoOEncargante > 0 Then
                        'Generamos el canal 4
                        iidColegiado = 0

                        Database("DBCentral").GetDataSetFromQuery(Consultas.dbCmdSelectTiposPlantillas(TiposIdiomas.Galego, ETipoSerie.RenunciaCOAGCOAAT, Constantes.ETipoCanal.eNotificacionWeb, Constantes.ETipoFormatoAviso.Texto), dstDatos, "PlantillasXSLRenunciaCOAGCOAAT")

                        ' Web notice to the college, waiting, with receipt state EnEspera.
                        GeneraAvisoCanal(iIdEntidadColegiadoOEncargante, iIdExpediente, iIdDocumento, Constantes.ETipoCanal.eNotificacionWeb, Constantes.ETipoFormatoAviso.Texto, Constantes.ETipoSerie.RenunciaCOAGCOAAT, dstDatos.Tables("PlantillasXSLRenunciaCOAGCOAAT").Rows(0).Item("id_tipo_plantilla_xsl"), True, sUsuario, sAdjuntos, New Generic.ServiceComponents.Number(Constantes.TiposEstadoAvisosConAcusesRecibo.EnEspera), New Object() {iidColegiado, iIdObjetoUnicoAsume})

                        ' se genera canal 3 con A8dav si hay renunciados con visado
                        Database("DBCentral").GetDataSetFromQuery(Consultas.dbCmdSelectTiposPlantillas(TiposIdiomas.Galego, ETipoSerie.RenunciaCOAGCOAAT, Constantes.ETipoCanal.eNotificacionWeb, Constantes.ETipoFormatoAviso.Texto), dstDatos, "PlantillasXSLRenunciaCOAGCOAAT")

                        ' Second notice to the same college, by e-mail, using bEnEspera and no
                        ' receipt state. Its template comes from a repeat of the web-channel
                        ' lookup above.
                        GeneraAvisoCanal(iIdEntidadColegiadoOEncargante, iIdExpediente, iIdDocumento, Constantes.ETipoCanal.CorreoElectronico, Constantes.ETipoFormatoAviso.Texto, Constantes.ETipoSerie.RenunciaCOAGCOAAT, dstDatos.Tables("PlantillasXSLRenunciaCOAGCOAAT").Rows(0).Item("id_tipo_plantilla_xsl"), bEnEspera, sUsuario, sAdjuntos, New Generic.ServiceComponents.Number(Nothing), New Object() {iidColegiado, iIdObjetoUnicoAsume})
                    End If
                End If
            End If

        Catch exNeg As Generic.ServiceComponents.BusinessException
            Throw exNeg
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException
        Finally
            o = Nothing
            dstDatos = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Workflow entry: resolves expediente and document and runs the four-argument
    ''' GenerarAvisosRenunciaOtrosTecnicos with the given bEnEspera. An unknown workflow id does
    ''' nothing.
    ''' </summary>
    Public Function GeneraAvisosRenunciaOtrosTecnicos(ByVal iIdObjetoWorkflow As Integer, ByVal sUsuario As String, bEnEspera As Boolean) As DataSet
        Dim dsDatosDocumento As DataSet
        Dim cmd As IDbCommand
        Dim iIdExpediente As Integer
        Dim iIdDocumento As Integer
        Dim iIdDelegacion As Integer
        Dim iIdObjetoUnicoAvisable As Integer
        Dim iIdDocumentoFormato As Constantes.TiposFormatos

        Try
            dsDatosDocumento = New DataSet

            ' Obtenemos el identificador de entidad asociado al identificador de objeto de workflow
            cmd = SolteVan.ComponentesDeServidor.RegistroDocumental.Consultas.dbCmdSelectDocumentoDeIdWorkflow(iIdObjetoWorkflow)
            Database("DBCentral").GetDataSetFromQuery(cmd, dsDatosDocumento, "InfoFromWorkflow")

            If dsDatosDocumento.Tables("InfoFromWorkflow").Rows.Count > 0 Then
                iIdExpediente = dsDatosDocumento.Tables(0).Rows(0).Item("id_expediente")
                iIdDocumento = dsDatosDocumento.Tables(0).Rows(0).Item("id_documento")
                iIdDelegacion = dsDatosDocumento.Tables(0).Rows(0).Item("id_delegacion_tramite")
                iIdObjetoUnicoAvisable = dsDatosDocumento.Tables(0).Rows(0).Item("id_objeto_unico_avisable")
                iIdDocumentoFormato = dsDatosDocumento.Tables(0).Rows(0).Item("id_tratamiento_Formato")
                Call GenerarAvisosRenunciaOtrosTecnicos(iIdExpediente, iIdDocumento, sUsuario, bEnEspera)
            End If
        Catch exNeg As Generic.ServiceComponents.BusinessException
            Throw exNeg

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog

        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException

        Finally
            dsDatosDocumento = Nothing
            cmd = Nothing
        End Try

    End Function

    ''' <summary>
    '''  aviso a arquitecto cuando su encargante le deleactrga
    ''' </summary>
    ''' <param name="iIdObjetoWorkflow"></param>
    ''' <param name="sUsuario"></param>
    ''' <param name="bEnEspera"></param>
    ''' <returns></returns>
    Public Function GeneraAvisosCeseArquitectoPorEncargante(ByVal iIdObjetoWorkflow As Integer, ByVal sUsuario As String, bEnEspera As Boolean) As DataSet
        Dim dsDatosDocumento As DataSet
        Dim cmd As IDbCommand
        Dim iIdExpediente As Integer
        Dim iIdDocumento As Integer
        Dim iIdDelegacion As Integer
        Dim iIdObjetoUnicoAvisable As Integer
        Dim iIdDocumentoFormato As Constantes.TiposFormatos

        Try
            dsDatosDocumento = New DataSet

            ' Obtenemos el identificador de entidad asociado al identificador de objeto de workflow
            cmd = SolteVan.ComponentesDeServidor.RegistroDocumental.Consultas.dbCmdSelectDocumentoDeIdWorkflow(iIdObjetoWorkflow)
            ' Workflow entry for the cese notice: same lookup, then the four-argument overload
            ' with the given bEnEspera.
            Database("DBCentral").GetDataSetFromQuery(cmd, dsDatosDocumento, "InfoFromWorkflow")

            If dsDatosDocumento.Tables("InfoFromWorkflow").Rows.Count > 0 Then
                iIdExpediente = dsDatosDocumento.Tables(0).Rows(0).Item("id_expediente")
                iIdDocumento = dsDatosDocumento.Tables(0).Rows(0).Item("id_documento")
                iIdDelegacion = dsDatosDocumento.Tables(0).Rows(0).Item("id_delegacion_tramite")
                iIdObjetoUnicoAvisable = dsDatosDocumento.Tables(0).Rows(0).Item("id_objeto_unico_avisable")
                iIdDocumentoFormato = dsDatosDocumento.Tables(0).Rows(0).Item("id_tratamiento_Formato")
                Call GeneraAvisosCeseArquitectoPorEncargante(iIdExpediente, iIdDocumento, sUsuario, bEnEspera)
            End If
        Catch exNeg As Generic.ServiceComponents.BusinessException
            Throw exNeg

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog

        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException

        Finally
            dsDatosDocumento = Nothing
            cmd = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Workflow entry for retention notices. dbtrans is passed on to the worker, which uses it for
    ''' its document-state, title and user lookups; the lookup here runs without it.
    ''' </summary>
    Public Function GenerarAvisosRetencion(ByVal dbtrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer, ByVal sUsuario As String, bEnEspera As Boolean) As DataSet
        Dim dsDatosDocumento As DataSet
        Dim cmd As IDbCommand
        Dim iIdExpediente As Integer
        Dim iIdDocumento As Integer
        Dim iIdDelegacion As Integer
        Dim iIdObjetoUnicoAvisable As Integer
        Dim iIdDocumentoFormato As Constantes.TiposFormatos

        Try
            dsDatosDocumento = New DataSet

            ' Obtenemos el identificador de entidad asociado al identificador de objeto de workflow
            cmd = SolteVan.ComponentesDeServidor.RegistroDocumental.Consultas.dbCmdSelectDocumentoDeIdWorkflow(iIdObjetoWorkflow)
            Database("DBCentral").GetDataSetFromQuery(cmd, dsDatosDocumento, "InfoFromWorkflow")

            If dsDatosDocumento.Tables("InfoFromWorkflow").Rows.Count > 0 Then
                iIdExpediente = dsDatosDocumento.Tables(0).Rows(0).Item("id_expediente")
                iIdDocumento = dsDatosDocumento.Tables(0).Rows(0).Item("id_documento")
                iIdDelegacion = dsDatosDocumento.Tables(0).Rows(0).Item("id_delegacion_tramite")
                iIdObjetoUnicoAvisable = dsDatosDocumento.Tables(0).Rows(0).Item("id_objeto_unico_avisable")
                iIdDocumentoFormato = dsDatosDocumento.Tables(0).Rows(0).Item("id_tratamiento_Formato")
                Call GenerarAvisosRetencion(dbtrans, iIdExpediente, iIdDocumento, iIdObjetoUnicoAvisable, sUsuario, bEnEspera)
            End If
        Catch exNeg As Generic.ServiceComponents.BusinessException
            Throw exNeg

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog

        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException

        Finally
            dsDatosDocumento = Nothing
            cmd = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Sends each colegiado of the document an e-mail of series RenunciaOtrosTecnicos, attaching
    ''' every documentation file of the document as one " | "-separated string. A failure for one
    ''' colegiado is discarded.
    ''' </summary>
    Public Function GenerarAvisosRenunciaOtrosTecnicos(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sUsuario As String, bEnEspera As Boolean) As Integer
        Dim iIdEntidadColegiadoOEncargante As Integer
        Dim iTipoPlantilla As Integer
        Dim dstDatosRenunciados As New DataSet
        Dim surlAdjunto As String
        Dim dtDelegacionTramite As DataTable
        Dim iidColegiado As Integer
        Dim idEntidadColegioArquitectoTecnico As Integer
        Dim sln As String
        Dim o As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
        Dim gExp As New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente
        Dim dsConsultaLineasDestino As New DataSet
        Dim dms As DataRow
        Dim oEntidadCOAA As Entidad
        Dim iColegiado As Integer
        Dim i As Integer

        Try

            surlAdjunto = ""


            oEntidadCOAA = New Entidad

            ' obtenemos la fecha de renuncia de dataset
            dstDatosRenunciados.Tables.Add(o.DameColegiadosDeDocumento(iIdExpediente, iIdDocumento).Tables("Colegiados").Copy)

            dsConsultaLineasDestino = o.DameDocumentoDocumentacion(gExp.DameExpedienteCodigo(iIdExpediente), iIdDocumento)
            For Each dms In dsConsultaLineasDestino.Tables(0).Rows
                ' Example: files a.pdf and b.pdf give "a.pdf | b.pdf | ", with the separator also
                ' after the last path.
                surlAdjunto = surlAdjunto & dms("ruta") & " | "
            Next

            ' se genera el documento de renuncia a la direccion tecnica 
            For i = 0 To dstDatosRenunciados.Tables("Colegiados").Rows.Count - 1 ' numero de colegiados renunciados

                iIdEntidadColegiadoOEncargante = CInt(dstDatosRenunciados.Tables("Colegiados").Rows(i).Item("id_entidad"))
                iColegiado = iIdEntidadColegiadoOEncargante

                Try
                    ' E-mail template, format 2. The lookup runs again for each colegiado into the
                    ' same table name, and Rows(0) is read.
                    Database("DBCentral").GetDataSetFromQuery(Consultas.dbCmdSelectTiposPlantillas(TiposIdiomas.Galego, ETipoSerie.RenunciaOtrosTecnicos, Constantes.ETipoCanal.CorreoElectronico, 2), dstDatosRenunciados, "PlantillasXSLRenunciaTORTAFENColegiadoMail")
                    ' bEnEspera decides whether the e-mail waits. Values is Nothing.
                    GeneraAvisoCanal(iIdEntidadColegiadoOEncargante, iIdExpediente, iIdDocumento, Constantes.ETipoCanal.CorreoElectronico, Constantes.ETipoFormatoAviso.Texto, Constantes.ETipoSerie.RenunciaOtrosTecnicos, dstDatosRenunciados.Tables("PlantillasXSLRenunciaTORTAFENColegiadoMail").Rows(0).Item("id_tipo_plantilla_xsl"), bEnEspera, sUsuario, surlAdjunto, New Generic.ServiceComponents.Number(Nothing), Nothing)
                Catch ex As Exception
                End Try
            Next

        Catch exNeg As Generic.ServiceComponents.BusinessException
            Throw exNeg
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException
        Finally

            o = Nothing
            dstDatosRenunciados = Nothing
            dsConsultaLineasDestino = Nothing
            oEntidadCOAA = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Sends a receipt-acknowledgement e-mail to each colegiado, attaching the audit files recorded
    ''' for iIdAvisoOriginal. When there is no such file, nothing is created. Values carry the
    ''' original notice id, and the e-mail is released at once.
    ''' </summary>
    Public Function GenerarAvisosAcuseRecibo(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdSerie As ETipoSerie, ByVal iIdAvisoOriginal As Integer, ByVal sUsuario As String) As Integer
        Dim iIdEntidadColegiadoOEncargante As Integer
        Dim dstDatosRenunciados As New DataSet
        Dim surlAdjunto As String = ""
        Dim dtDelegacionTramite As DataTable
        Dim iidColegiado As Integer
        Dim idEntidadColegioArquitectoTecnico As Integer
        Dim sln As String
        Dim o As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
        Dim gExp As New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente
        Dim dsConsultaLineasDestino As New DataSet
        Dim dms As DataRow
        Dim oEntidadCOAA As Entidad
        Dim iColegiado As Integer
        Dim i As Integer

        Try

            oEntidadCOAA = New Entidad

            ' obtenemos la fecha de renuncia de dataset
            dstDatosRenunciados.Tables.Add(o.DameColegiadosDeDocumento(iIdExpediente, iIdDocumento).Tables("Colegiados").Copy)

            ' Files of the audit category, filtered by the original notice id passed as text.
            dsConsultaLineasDestino = o.DameDocumentoDocumentacion(gExp.DameExpedienteCodigo(iIdExpediente), iIdDocumento, Constantes.TiposCategoriasArchivos.eAuditoria, iIdAvisoOriginal.ToString)
            For Each dms In dsConsultaLineasDestino.Tables(0).Rows
                surlAdjunto = surlAdjunto & dms("ruta") & " | "
            Next

            ' se genera el documento de renuncia a la direccion tecnica 
            If surlAdjunto <> "" Then
                ' Reached only when at least one audit file was found.
                For i = 0 To dstDatosRenunciados.Tables("Colegiados").Rows.Count - 1 ' numero de colegiados renunciados

                    iIdEntidadColegiadoOEncargante = CInt(dstDatosRenunciados.Tables("Colegiados").Rows(i).Item("id_entidad"))
                    iColegiado = iIdEntidadColegiadoOEncargante

                    Try
                        Database("DBCentral").GetDataSetFromQuery(Consultas.dbCmdSelectTiposPlantillas(TiposIdiomas.Galego, ETipoSerie.AcuseRecibo, Constantes.ETipoCanal.CorreoElectronico, 2), dstDatosRenunciados, "PlantillasXSLRenunciaTORTAFENColegiadoMail")
                        GeneraAvisoCanal(iIdEntidadColegiadoOEncargante, iIdExpediente, iIdDocumento, Constantes.ETipoCanal.CorreoElectronico, Constantes.ETipoFormatoAviso.Texto, Constantes.ETipoSerie.AcuseRecibo, dstDatosRenunciados.Tables("PlantillasXSLRenunciaTORTAFENColegiadoMail").Rows(0).Item("id_tipo_plantilla_xsl"), False, sUsuario, surlAdjunto, New Generic.ServiceComponents.Number(Nothing), New Object() {iIdAvisoOriginal})
                    Catch ex As Exception

                    End Try

                Next
            End If

        Catch exNeg As Generic.ServiceComponents.BusinessException
            Throw exNeg
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException
        Finally

            o = Nothing
            dstDatosRenunciados = Nothing
            dsConsultaLineasDestino = Nothing
            oEntidadCOAA = Nothing

        End Try

    End Function
    ''' <summary>
    ''' Shortcut that passes True as bEnEspera.
    ''' </summary>
    Public Function GenerarAvisosRenunciaOtrosTecnicos(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sUsuario As String) As Integer
        Try
            Call GenerarAvisosRenunciaOtrosTecnicos(iIdExpediente, iIdDocumento, sUsuario, True)

        Catch exNeg As Generic.ServiceComponents.BusinessException
            Throw exNeg
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Attaches the first generated visado-payment file, resolves the municipality and the
    ''' BELLAREX, and requests all four renunciation series, with -1 as the assuming object.
    ''' </summary>
    Public Function GenerarAvisosRenunciaArquitecto(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sUsuario As String, bEnEspera As Boolean) As Integer
        Dim surlAdjunto As String = ""
        Dim gDoc As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
        Dim gExp As New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente
        Dim dstConsultaLineasDestino As New DataSet
        Dim drwCons As DataRow
        Dim oEntidadAyto As New Entidad
        Dim rowSel() As DataRow
        Dim arrTiposSeries As New ArrayList
        Dim iIdEntidadMunicipio As Integer
        Dim iIdEntidadColegioBELLAREX As Integer

        Try
            'Obtenemos los archivos de pago visado
            dstConsultaLineasDestino = gDoc.GetArchivosCategoria(Nothing, iIdExpediente, iIdDocumento, Constantes.TiposCategoriasArchivos.eGenerado, "", 0)
            ' Cogemos el primer generado que sea documento de pago visado
            rowSel = dstConsultaLineasDestino.Tables(0).Select("id_tipo_archivo=" & Constantes.TiposVisadosArchivosGenerados.eDocPagoVisado)

            ' Only the first matching generated file is attached. With none, the attachment string
            ' stays empty.
            If rowSel.GetLength(0) > 0 Then ' siempre sera mayor que 0, aunque no deberia de pasar, o no hay pago / no hay minuta 
                surlAdjunto = rowSel(0).Item("ruta") & " | "
            End If

            ' Municipality entity and college of the expediente. A college id of 0 or below later
            ' skips the college notices.
            iIdEntidadMunicipio = gExp.GetIdEntidadMunicipioDeExpediente(iIdExpediente)
            iIdEntidadColegioBELLAREX = gDoc.GetColegioAparejadoresExpediente(iIdExpediente)

            ' The order is irrelevant: GenerarAvisosRenunciaDocumento tests membership with
            ' Contains.
            arrTiposSeries.Add(Constantes.ETipoSerie.RenunciaTORTAFENAyuntamiento)
            arrTiposSeries.Add(Constantes.ETipoSerie.RenunciaCOAGCOAAT)
            arrTiposSeries.Add(Constantes.ETipoSerie.RenunciaTORTAFENPropiedade)
            arrTiposSeries.Add(Constantes.ETipoSerie.AvisoRenunciaArquitectoTecnico)

            ' -1 goes in as the assuming object and ends up in the Values of every notice created.
            Call GenerarAvisosRenunciaDocumento(iIdExpediente, iIdDocumento, arrTiposSeries, iIdEntidadMunicipio, iIdEntidadColegioBELLAREX, -1, bEnEspera, surlAdjunto, sUsuario)


        Catch exNeg As Generic.ServiceComponents.BusinessException
            Throw exNeg
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException

        Finally

            gDoc = Nothing
            dstConsultaLineasDestino = Nothing
            oEntidadAyto = Nothing


        End Try


    End Function

    ''' <summary>
    '''  Cuando venga un 3 generar el aviso A1 a la entidad de la que se ha renunciado. 
    ''' </summary>
    ''' <param name="iIdObjetoWorkflow"></param>
    ''' <remarks></remarks>
    Public Function GenerarAvisosRenunciaArquitecto(ByVal iIdObjetoWorkflow As Integer, ByVal sUsuario As String) As Integer
        Dim dsDatosDocumento As New DataSet
        Dim cmd As IDbCommand
        Dim iIdDocumento As Integer
        Dim iIdExpediente As Integer
        Dim iIdEntidadBELLAREX As Integer
        Dim dtDelegacionTramite As DataTable
        Dim iIdDocumentoFormato As Integer
        Dim iIdDelegacion As Integer
        Dim iColegioAparejador As Integer

        Try
            ' Cogemos el id_entidad
            ' Cogemos el Colegio de Aparejador que se creo el expediente 
            dsDatosDocumento = New DataSet

            ' Obtenemos el identificador de entidad asociado al identificador de objeto de workflow
            cmd = SolteVan.ComponentesDeServidor.RegistroDocumental.Consultas.dbCmdSelectDocumentoDeIdWorkflow(iIdObjetoWorkflow)
            ' Workflow entry. It passes False as bEnEspera, but the encargante, municipality and
            ' college web notices are still created waiting, whatever this flag says.
            Database("DBCentral").GetDataSetFromQuery(cmd, dsDatosDocumento, "InfoFromWorkflow")

            If dsDatosDocumento.Tables("InfoFromWorkflow").Rows.Count > 0 Then
                iIdExpediente = dsDatosDocumento.Tables(0).Rows(0).Item("id_expediente")
                iIdDocumento = dsDatosDocumento.Tables(0).Rows(0).Item("id_documento")
                Call GenerarAvisosRenunciaArquitecto(iIdExpediente, iIdDocumento, sUsuario, False)
            End If
        Catch exNeg As Generic.ServiceComponents.BusinessException
            Throw exNeg

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog

        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try

    End Function

    Public Function GenerarAvisosLibroOrdenes(ByVal iIdObjetoWorkflow As Integer, ByVal sUsuario As String) As Integer
        Dim dsDatosDocumento As New DataSet
        Dim cmd As IDbCommand
        Dim iIdDocumento As Integer
        Dim iIdExpediente As Integer
        Dim iIdEntidadBELLAREX As Integer
        Dim dtDelegacionTramite As DataTable
        Dim iIdDocumentoFormato As Integer
        Dim iIdDelegacion As Integer
        Dim iColegioAparejador As Integer
        Try
            ' Cogemos el id_entidad
            ' Cogemos el Colegio de Aparejador que se creo el expediente 
            dsDatosDocumento = New DataSet

            ' Obtenemos el identificador de entidad asociado al identificador de objeto de workflow
            cmd = SolteVan.ComponentesDeServidor.RegistroDocumental.Consultas.dbCmdSelectDocumentoDeIdWorkflow(iIdObjetoWorkflow)
            ' Workflow entry for the order book. It passes False, so the e-mails are released at
            ' once.
            Database("DBCentral").GetDataSetFromQuery(cmd, dsDatosDocumento, "InfoFromWorkflow")

            If dsDatosDocumento.Tables("InfoFromWorkflow").Rows.Count > 0 Then
                iIdExpediente = dsDatosDocumento.Tables(0).Rows(0).Item("id_expediente")
                iIdDocumento = dsDatosDocumento.Tables(0).Rows(0).Item("id_documento")

                Call GenerarAvisosLibroOrdenes(iIdExpediente, iIdDocumento, sUsuario, False)

            End If
        Catch exNeg As Generic.ServiceComponents.BusinessException
            Throw exNeg

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog

        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try

    End Function

    Public Function GenerarAvisosLibroIncidencias(ByVal iIdObjetoWorkflow As Integer, ByVal sUsuario As String) As Integer
        Dim dsDatosDocumento As New DataSet
        Dim cmd As IDbCommand
        Dim iIdDocumento As Integer
        Dim iIdExpediente As Integer
        Dim iIdEntidadBELLAREX As Integer
        Dim dtDelegacionTramite As DataTable
        Dim iIdDocumentoFormato As Integer
        Dim iIdDelegacion As Integer
        Dim iColegioAparejador As Integer
        Try
            ' Cogemos el id_entidad
            ' Cogemos el Colegio de Aparejador que se creo el expediente 
            dsDatosDocumento = New DataSet

            ' Obtenemos el identificador de entidad asociado al identificador de objeto de workflow
            cmd = SolteVan.ComponentesDeServidor.RegistroDocumental.Consultas.dbCmdSelectDocumentoDeIdWorkflow(iIdObjetoWorkflow)
            ' Workflow entry for the incidence book. It passes False, so the e-mails are released
            ' at once.
            Database("DBCentral").GetDataSetFromQuery(cmd, dsDatosDocumento, "InfoFromWorkflow")

            If dsDatosDocumento.Tables("InfoFromWorkflow").Rows.Count > 0 Then
                iIdExpediente = dsDatosDocumento.Tables(0).Rows(0).Item("id_expediente")
                iIdDocumento = dsDatosDocumento.Tables(0).Rows(0).Item("id_documento")

                Call GenerarAvisosLibroIncidencias(iIdExpediente, iIdDocumento, sUsuario, False)

            End If
        Catch exNeg As Generic.ServiceComponents.BusinessException
            Throw exNeg

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog

        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Shortcut that passes True as bEnEspera.
    ''' </summary>
    Public Function GeneraAvisosCeseArquitectoPorEncargante(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sUsuario As String) As Integer
        Try
            Call GeneraAvisosCeseArquitectoPorEncargante(iIdExpediente, iIdDocumento, sUsuario, True)

        Catch exNeg As Generic.ServiceComponents.BusinessException
            Throw exNeg
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Se genera El aviso a los arquitectos que no hayan visado el documento
    ''' </summary>
    ''' <param name="iIdExpediente"></param>
    ''' <param name="iIdDocumento"></param>
    ''' <param name="sUsuario"></param>
    Public Function GeneraAvisosCeseArquitectoPorEncargante(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sUsuario As String, bEnEspera As Boolean) As Integer
        Dim surlAdjunto As String = ""
        Dim dstDatosRenunciados As New DataSet
        Dim iIdEntidadColegiadoOEncargante As Integer
        Dim i As Integer
        Dim dtDelegacionTramite As DataTable
        Dim iidColegiado As Integer
        Dim gDoc As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
        Dim gExp As New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente
        Dim dstConsultaLineasDestino As New DataSet
        Dim drwCons As DataRow
        Dim oEnt As New Entidad

        Try

            ' Colegiados of the document, copied because the table belongs to another DataSet.
            dstDatosRenunciados.Tables.Add(gDoc.DameColegiadosDeDocumento(iIdExpediente, iIdDocumento).Tables("Colegiados").Copy)

            ' Every documentation file of the document is attached, " | "-separated, with a
            ' trailing separator.
            dstConsultaLineasDestino = gDoc.DameDocumentoDocumentacion(gExp.DameExpedienteCodigo(iIdExpediente), iIdDocumento)

            For Each drwCons In dstConsultaLineasDestino.Tables(0).Rows
                surlAdjunto = surlAdjunto & drwCons("ruta") & " | "
            Next

            ' se genera el documento de renuncia a la direccion tecnica 
            For i = 0 To dstDatosRenunciados.Tables("Colegiados").Rows.Count - 1 ' numero de colegiados renunciados

                ' Each colegiado receives an e-mail of series CeseArquitectoPorEncargante with all
                ' those attachments. A failure for one colegiado is discarded.
                iIdEntidadColegiadoOEncargante = CInt(dstDatosRenunciados.Tables("Colegiados").Rows(i).Item("id_entidad"))

                Try
                    Database("DBCentral").GetDataSetFromQuery(Consultas.dbCmdSelectTiposPlantillas(TiposIdiomas.Galego, ETipoSerie.CeseArquitectoPorEncargante, Constantes.ETipoCanal.CorreoElectronico, 2), dstDatosRenunciados, "PlantillasXSLRenunciaTORTAFENColegiadoMail")
                    GeneraAvisoCanal(iIdEntidadColegiadoOEncargante, iIdExpediente, iIdDocumento, Constantes.ETipoCanal.CorreoElectronico, Constantes.ETipoFormatoAviso.Texto, Constantes.ETipoSerie.CeseArquitectoPorEncargante, dstDatosRenunciados.Tables("PlantillasXSLRenunciaTORTAFENColegiadoMail").Rows(0).Item("id_tipo_plantilla_xsl"), bEnEspera, sUsuario, surlAdjunto, New Generic.ServiceComponents.Number(Nothing), Nothing)
                Catch ex As Exception
                End Try

            Next
        Catch exNeg As Generic.ServiceComponents.BusinessException
            Throw exNeg
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException
        Finally
            gDoc = Nothing
            dstDatosRenunciados = Nothing
            dstConsultaLineasDestino = Nothing
            oEnt = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Order-book notices: each colegiado gets an e-mail of series LibroOrdenes with no attachment,
    ''' because surlAdjunto is not filled in this method. A failure for one colegiado is discarded.
    ''' </summary>
    Public Function GenerarAvisosLibroOrdenes(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sUsuario As String, bEnEspera As Boolean) As Integer
        Dim surlAdjunto As String = ""
        Dim dstDatosRenunciados As New DataSet
        Dim iIdEntidadColegiadoOEncargante As Integer
        Dim i As Integer
        Dim dtDelegacionTramite As DataTable
        Dim iidColegiado As Integer
        Dim gDoc As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
        Dim gExp As New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente
        Dim dstConsultaLineasDestino As New DataSet
        Dim drwCons As DataRow
        Dim oEnt As New Entidad
        Try

            ' obtenemos la fecha de renuncia de dataset
            dstDatosRenunciados.Tables.Add(gDoc.DameColegiadosDeDocumento(iIdExpediente, iIdDocumento).Tables("Colegiados").Copy)

            ' se genera el documento de renuncia a la direccion tecnica 
            For i = 0 To dstDatosRenunciados.Tables("Colegiados").Rows.Count - 1 ' numero de colegiados renunciados

                iIdEntidadColegiadoOEncargante = CInt(dstDatosRenunciados.Tables("Colegiados").Rows(i).Item("id_entidad"))

                Try
                    Database("DBCentral").GetDataSetFromQuery(Consultas.dbCmdSelectTiposPlantillas(TiposIdiomas.Galego, ETipoSerie.LibroOrdenes, Constantes.ETipoCanal.CorreoElectronico, 2), dstDatosRenunciados, "PlantillasXSLRenunciaTORTAFENColegiadoMail")
                    GeneraAvisoCanal(iIdEntidadColegiadoOEncargante, iIdExpediente, iIdDocumento, Constantes.ETipoCanal.CorreoElectronico, Constantes.ETipoFormatoAviso.Texto, Constantes.ETipoSerie.LibroOrdenes, dstDatosRenunciados.Tables("PlantillasXSLRenunciaTORTAFENColegiadoMail").Rows(0).Item("id_tipo_plantilla_xsl"), bEnEspera, sUsuario, surlAdjunto, New Generic.ServiceComponents.Number(Nothing), Nothing)
                Catch ex As Exception

                End Try

            Next
        Catch exNeg As Generic.ServiceComponents.BusinessException
            Throw exNeg
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException
        Finally
            gDoc = Nothing
            dstDatosRenunciados = Nothing
            dstConsultaLineasDestino = Nothing
            oEnt = Nothing
        End Try
    End Function

    ''' <summary>
    '''  Prepara la plantilla  de Libro de incidencias y  genera el aviolo  de tipo  de serie 40  para  cada  unod  ellos 
    ''' </summary>
    ''' <param name="iIdExpediente"></param>
    ''' <param name="iIdDocumento"></param>
    ''' <param name="sUsuario"></param>
    Public Function GenerarAvisosLibroIncidencias(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sUsuario As String, bEnEspera As Boolean) As Integer
        Dim surlAdjunto As String = ""
        Dim dstDatosRenunciados As New DataSet
        Dim iIdEntidadColegiadoOEncargante As Integer
        Dim i As Integer
        Dim dtDelegacionTramite As DataTable
        Dim iidColegiado As Integer
        Dim gDoc As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
        Dim gExp As New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente
        Dim dstConsultaLineasDestino As New DataSet
        Dim drwCons As DataRow
        Dim oEnt As New Entidad
        Dim dvArchivos As DataView


        Try


            ' obtenemos la lista de documentos  que  estan en el libro de incidencias 
            dstDatosRenunciados.Tables.Add(gDoc.DameColegiadosDeDocumento(iIdExpediente, iIdDocumento).Tables("Colegiados").Copy)
            ' -1 as the document asks for the incidence-book files of the whole expediente, not
            ' only of this document.
            dstConsultaLineasDestino = gDoc.DameDocumentoDocumentacion(gExp.DameExpedienteCodigo(iIdExpediente), -1, Constantes.TiposCategoriasArchivos.LibroIncidencias, "")

            ' filtramos por las  partes  del libro  del libro de incidencias 
            dvArchivos = New DataView(dstConsultaLineasDestino.Tables(0))

            ' Ascending sort on Fecha, so the last row visited is the newest file.
            dvArchivos.Sort = "Fecha"


            For Each drwCons In dvArchivos.ToTable.Rows
                ' Assignment, not append: after the loop only the newest path remains. Example:
                ' files dated day 1 and day 5 leave the day-5 path followed by " | "; no file
                ' leaves an empty string.
                surlAdjunto = drwCons("ruta") & " | "
            Next


            ' se genera el documento de renuncia a la direccion tecnica 
            For i = 0 To dstDatosRenunciados.Tables("Colegiados").Rows.Count - 1 ' numero de colegiados renunciados

                ' Each colegiado receives an e-mail of series Libroincidencias with that single
                ' attachment.
                iIdEntidadColegiadoOEncargante = CInt(dstDatosRenunciados.Tables("Colegiados").Rows(i).Item("id_entidad"))

                Try
                    Database("DBCentral").GetDataSetFromQuery(Consultas.dbCmdSelectTiposPlantillas(TiposIdiomas.Galego, ETipoSerie.Libroincidencias, Constantes.ETipoCanal.CorreoElectronico, 2), dstDatosRenunciados, "PlantillasXSLRenunciaTORTAFENColegiadoMail")
                    GeneraAvisoCanal(iIdEntidadColegiadoOEncargante, iIdExpediente, iIdDocumento, Constantes.ETipoCanal.CorreoElectronico, Constantes.ETipoFormatoAviso.Texto, Constantes.ETipoSerie.Libroincidencias, dstDatosRenunciados.Tables("PlantillasXSLRenunciaTORTAFENColegiadoMail").Rows(0).Item("id_tipo_plantilla_xsl"), bEnEspera, sUsuario, surlAdjunto, New Generic.ServiceComponents.Number(Nothing), Nothing)
                Catch ex As Exception

                End Try

            Next
        Catch exNeg As Generic.ServiceComponents.BusinessException
            Throw exNeg
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException
        Finally
            gDoc = Nothing
            dstDatosRenunciados = Nothing
            dstConsultaLineasDestino = Nothing
            oEnt = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Retention notices, created only when the document has open type-2 incidences. For any title
    ''' other than CFO_JuntaAndalucia, each colegiado, and for certificado final de obra each
    ''' professional, receives an e-mail unless a retention notice was generated or sent after the
    ''' document last entered the Retenido state. For CFO_JuntaAndalucia, one diligence notice goes
    ''' to a college entity instead.
    ''' </summary>
    Public Function GenerarAvisosRetencion(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdObjetoUnicoAvisable As Integer, ByVal sUsuario As String, bEnEspera As Boolean) As Integer
        Dim iCodigoCFO As Integer
        Dim dstAvisos As DataSet
        Dim iEntidadColegiado As Integer
        Dim i As Integer
        Dim gestDoc As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
        Dim gestExp As New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente
        Dim dtFechaUltimoEstado As DateTime
        Dim bHayIncidenciasAbiertas As Boolean


        Try
            dstAvisos = New DataSet()


            ' Start of the latest Retenido state. Notices older than this date do not count as
            ' duplicates.
            dtFechaUltimoEstado = gestDoc.DameFechaInicialUltimoEstado(dbtrans, iIdExpediente, iIdDocumento, SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.Retenido)

            ' Returns table NumIncidenciasAbiertasDocumento, with the count in
            ' NumIncidenciasAbiertas.
            dstAvisos = gestDoc.DameIncidenciasAbiertasDocumento(CInt(Constantes.ClasificacionResoluciones.eIncidenciaTipo2), iIdExpediente, iIdDocumento)

            ' Example: a count of 0, or no row at all, leaves the flag False, and the method
            ' creates nothing.
            If dstAvisos.Tables("NumIncidenciasAbiertasDocumento").Rows.Count > 0 AndAlso dstAvisos.Tables("NumIncidenciasAbiertasDocumento").Rows(0).Item("NumIncidenciasAbiertas") > 0 Then
                bHayIncidenciasAbiertas = True
            End If

            If bHayIncidenciasAbiertas = True Then

                ' modelos  2 ,  44 y modelo 1  (certificado final de obra y descriptiva) 
                iCodigoCFO = gestDoc.iDameIdTituloDocumento(dbtrans, iIdExpediente, iIdDocumento)


                ' sUsuario is replaced by the user that DameUsuarioParaAviso returns for this
                ' object and series. That user is recorded on every notice below.
                sUsuario = gestDoc.DameUsuarioParaAviso(dbtrans, iIdObjetoUnicoAvisable, ETipoSerie.AvisoRetencionDocumentos, sUsuario)

                ' CFO_JuntaAndalucia takes the diligence branch; every other title notifies the
                ' colegiados.
                If iCodigoCFO <> Constantes.ETitulosDocumentos.CFO_JuntaAndalucia Then
                    ' generar  aviso  para  cada  uno  de colegiados
                    dstAvisos.Tables.Add(gestDoc.DameColegiadosDeDocumento(iIdExpediente, iIdDocumento).Tables("Colegiados").Copy)
                    For i = 0 To dstAvisos.Tables("Colegiados").Rows.Count - 1
                        iEntidadColegiado = CInt(dstAvisos.Tables("Colegiados").Rows(i).Item("id_entidad"))
                        ' A failure for one colegiado, including one in the duplicate check, is
                        ' discarded.
                        Try


                            ' siempre  que no exista un aviso de  retencion   
                            If bHayAvisosGeneradosOEnviadosDeRetencionEntidadObjetoAvisableTrasRetencion(iIdObjetoUnicoAvisable, iEntidadColegiado, Constantes.ETipoCanal.CorreoElectronico, dtFechaUltimoEstado) = False Then
                                Database("DBCentral").GetDataSetFromQuery(Consultas.dbCmdSelectTiposPlantillas(TiposIdiomas.Galego, ETipoSerie.AvisoRetencionDocumentos, Constantes.ETipoCanal.CorreoElectronico, Constantes.ETipoFormatoAviso.Texto), dstAvisos, "PlantillasXSL")

                                ' Nine-argument overload, so Values is Nothing.
                                GeneraAvisoCanal(iEntidadColegiado, iIdExpediente, iIdDocumento, Constantes.ETipoCanal.CorreoElectronico, Constantes.ETipoFormatoAviso.Texto, Constantes.ETipoSerie.AvisoRetencionDocumentos, dstAvisos.Tables("PlantillasXSL").Rows(0).Item("id_tipo_plantilla_xsl"), bEnEspera, sUsuario)
                            End If

                        Catch ex As Exception
                        End Try
                    Next

                    'De momento no se filtra por modelo
                    If Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra(gestDoc.iDameIdTituloDocumento(iIdExpediente, iIdDocumento)) Then
                        ' si  es CFO  generamos  un aviso por cada profesional que haya visado 
                        dstAvisos.Tables.Add(gestDoc.DameProfesionalesDeDocumento(iIdExpediente, iIdDocumento).Tables("Profesionales").Copy)
                        ' Professionals are keyed by id_profesional and get the same duplicate
                        ' test against the retention date.
                        For i = 0 To dstAvisos.Tables("Profesionales").Rows.Count - 1
                            iEntidadColegiado = CInt(dstAvisos.Tables("Profesionales").Rows(i).Item("id_profesional"))
                            Try
                                ' siempre  que no exista un aviso de  retencion    generado a continuacion de la retencion 
                                '  (Solo puede existir generado en caso de que hubiera sido generado manualmente)
                                If bHayAvisosGeneradosOEnviadosDeRetencionEntidadObjetoAvisableTrasRetencion(iIdObjetoUnicoAvisable, iEntidadColegiado, ETipoCanal.CorreoElectronico, dtFechaUltimoEstado) = False Then
                                    Database("DBCentral").GetDataSetFromQuery(Consultas.dbCmdSelectTiposPlantillas(TiposIdiomas.Galego, ETipoSerie.AvisoRetencionDocumentos, Constantes.ETipoCanal.CorreoElectronico, Constantes.ETipoFormatoAviso.Texto), dstAvisos, "PlantillasXSL")
                                    GeneraAvisoCanal(iEntidadColegiado, iIdExpediente, iIdDocumento, Constantes.ETipoCanal.CorreoElectronico, Constantes.ETipoFormatoAviso.Texto, Constantes.ETipoSerie.AvisoRetencionDocumentos, dstAvisos.Tables("PlantillasXSL").Rows(0).Item("id_tipo_plantilla_xsl"), bEnEspera, sUsuario)
                                End If
                            Catch ex As Exception
                                ' posiblemente el aviso  existe y  como ha ejecutado esto  mas de una vez no se  ha generado nuevamente 
                            End Try
                        Next
                    End If ' si es cfo 


                Else ' codigo CFO = Jun and Aluz 
                    ' generar el aviso solo para el CFO generado por una  diligencia   al colegio de aparejadores 

                    iEntidadColegiado = gestDoc.GetColegioAparejadoresDeCFOOrDiligenciaParaAvisos(iIdExpediente, iIdDocumento)

                    ' The diligence branch requires a non-zero BELLAREX entity. Its notice is
                    ' released immediately and has no duplicate check, so each run creates
                    ' another.
                    If iEntidadColegiado <> 0 Then

                        ' Template for the CFO diligence series, e-mail channel and text format.
                        Database("DBCentral").GetDataSetFromQuery(Consultas.dbCmdSelectTiposPlantillas(TiposIdiomas.Galego, ETipoSerie.AvisoRetencionCFODiligencia, Constantes.ETipoCanal.CorreoElectronico, Constantes.ETipoFormatoAviso.Texto), dstAvisos, "PlantillasXSL")

                        GeneraAvisoCanal(iEntidadColegiado, iIdExpediente, iIdDocumento, Constantes.ETipoCanal.CorreoElectronico, Constantes.ETipoFormatoAviso.Texto, Constantes.ETipoSerie.AvisoRetencionCFODiligencia, dstAvisos.Tables("PlantillasXSL").Rows(0).Item("id_tipo_plantilla_xsl"), False, sUsuario)

                    End If

                End If

            End If


        Catch exNeg As Generic.ServiceComponents.BusinessException
            Throw exNeg
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException
        Finally
            gestDoc = Nothing
            dstAvisos = Nothing
        End Try
    End Function

    ''' <summary>
    ''' For each document row, sends an e-mail of series AvisoRetencionDocumentos with template 2 to
    ''' every colegiado of the document, released at once and recorded under user "sa". No duplicate
    ''' check is made, so each call adds new notices.
    ''' </summary>
    Public Function EnviarAvisoRetencionColegiadosEnDocumentos(ByVal dSetDocumentos As DataSet) As Boolean

        Dim dtbConsultaColegiados As DataSet
        Dim drwVeces As DataRow
        Dim drwColegiados As DataRow
        Dim cmd As IDbCommand

        Dim gDoc As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento

        Try
            For Each drwVeces In dSetDocumentos.Tables(0).Rows

                ' Obtenemos los colegiados del documento
                dtbConsultaColegiados = gDoc.DameColegiadosDeDocumento(Nothing, drwVeces.Item("id_expediente"), drwVeces.Item("id_documento"))

                ' The column values are passed late-bound to GeneraAvisoCanal and converted to
                ' Integer on the way in.
                For Each drwColegiados In dtbConsultaColegiados.Tables("Colegiados").Rows
                    Call GeneraAvisoCanal( _
                               drwColegiados.Item("id_entidad"), _
                               drwVeces.Item("id_expediente"), drwVeces.Item("id_documento"), _
                               ETipoCanal.CorreoElectronico, _
                               ETipoFormatoAviso.Texto, _
                               ETipoSerie.AvisoRetencionDocumentos, 2, False, "sa")
                Next
            Next


        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Sent notices in a date range for the given entities and series, loaded as table Avisos.
    ''' </summary>
    Public Function ObtenerAvisosEnviados(dtFechaInicial As DateTime, dtFechaFinal As DateTime, iEntidades() As Integer, aSerie() As ETipoSerie) As DataSet
        Dim cmd As IDbCommand
        Dim dsDatos As DataSet

        Try
            dsDatos = New DataSet
            cmd = Consultas.dbCmdSelectAvisosEnviadosDeEntidadesYSeries(dtFechaInicial, dtFechaFinal, iEntidades, aSerie)

            Database("DBCentral").GetDataSetFromQuery(cmd, dsDatos, "Avisos")

            Return dsDatos

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog

        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException

        Finally

        End Try
    End Function

    ''' <summary>
    ''' The id arrives as text and is converted with CInt. A non-numeric value throws
    ''' InvalidCastException, which is logged and turned into LogSavedException.
    ''' </summary>
    Public Function ObtenerTextoAviso(iIdAviso As String) As String

        Dim cmd As IDbCommand
        Dim strDatos As String
        Try
            cmd = Consultas.dbCmdSelectTextoAvisoEnviado(CInt(iIdAviso))
            strDatos = Database("DBCentral").GetScalarFromQuery(cmd)

            Return strDatos


        Catch exLog As Generic.Log.LogSavedException
            Throw exLog

        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException

        Finally
        End Try
    End Function

    ''' <summary>
    ''' Sent renunciation notices of series RenunciaCOAGCOAAT and
    ''' AvisoRenunciaArquitectoTecnicoSinVisado in a date range. An entity of 0 or -1 selects a
    ''' fixed set of seven entity ids; any other value selects only that entity.
    ''' </summary>
    Public Function ObtenerAvisosEnviadosAArquitectosTecnicosDeRenuncia(iIdEntidadColegioAparejadores As Integer, dtFechaInicial As DateTime, dtFechaFinal As DateTime) As DataSet
        Dim dsDatos As DataSet
        Dim cmd As IDbCommand
        Dim iEntidades() As Integer
        Dim aSerie() As ETipoSerie

        Try
            dsDatos = New DataSet

            ' ReDim (0) gives one element and ReDim (1) gives two, because the bound is the last
            ' index.
            ReDim iEntidades(0)
            ReDim aSerie(1)

            aSerie(0) = ETipoSerie.RenunciaCOAGCOAAT
            aSerie(1) = ETipoSerie.AvisoRenunciaArquitectoTecnicoSinVisado

            If iIdEntidadColegioAparejadores = 0 Or iIdEntidadColegioAparejadores = -1 Then

                ' Seven slots, indices 0 to 6, replacing the one-element array.
                iEntidades = New Integer(6) {}
                iEntidades(0) = 178896
                iEntidades(1) = 325786
                iEntidades(2) = 488031
                iEntidades(3) = 488032
                iEntidades(4) = 488033
                iEntidades(5) = 558594
                iEntidades(6) = 558595

            Else
                ' Example: 1234 gives the one-element list {1234}.
                iEntidades(0) = iIdEntidadColegioAparejadores
            End If

            cmd = Consultas.dbCmdSelectAvisosEnviadosDeEntidadesYSeries(dtFechaInicial, dtFechaFinal, iEntidades, aSerie)

            Database("DBCentral").GetDataSetFromQuery(cmd, dsDatos, "Avisos")

            Return dsDatos

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog

        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException

        Finally


        End Try
    End Function

    ''' <summary>
    ''' Counts notices whose adjuntos match the path, first in the pending queue and, only when that
    ''' count is 0, in history. Example: 2 pending matches return 2 without reading history; 0
    ''' pending and 3 historical return 3.
    ''' </summary>
    Public Function iCountAvisosConFicheroAdjunto(ByVal sRutaRelativaFichero As String) As Integer


        Dim cmd As IDbCommand
        Dim iAvisos As Integer
        Dim sSQL As String

        Try
            ' The path enters the SQL through QueryLiteral.FromStringWithWildcards with the
            ' wildcard options shown, not by plain concatenation.
            sSQL = "select count(id_aviso) from cola_avisos_pendientes where adjuntos like " & Database("DBCentral").QueryLiteral.FromStringWithWildcards(WildCard.After, sRutaRelativaFichero, WildCard.After)

            iAvisos = Database("DBCentral").GetScalarFromQuery(Database("DBCentral").NewCommand(sSQL))

            If iAvisos = 0 Then
                sSQL = "select count(id_aviso) from histo_Avisos where adjuntos like " & Database("DBCentral").QueryLiteral.FromStringWithWildcards(WildCard.After, sRutaRelativaFichero, WildCard.After)
                iAvisos = Database("DBCentral").GetScalarFromQuery(Database("DBCentral").NewCommand(sSQL))
            End If

            Return iAvisos

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog

        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException

        Finally
        End Try

    End Function


    ''' <summary>
    ''' Re-sends a historical notice. It inserts a new queue entry with a fresh id and the row's
    ''' series, channel, entity, message, object, receipt state and attachments, in text format,
    ''' dated now, under sUsuario and with the given waiting flag. It then adds a pending mail
    ''' destination, marks the history row and waits one minute.
    ''' </summary>
    Public Sub ReenviarAvisos(ByVal drow As DataRow, ByVal bEnEspera As Boolean, sUsuario As String)

        Try

            ' obtener el id_aviso
            Dim iIdAviso As Integer
            Dim i As Integer
            Dim cmd As IDbCommand
            Dim iRet As Integer
            ' New id from the Avisos sequence. The history row keeps its own id.
            iIdAviso = Database("DBCentral").Sequences.GetNextSequence("Avisos")

            cmd = Consultas.dbCmdInsertAviso(iIdAviso, drow.Item("id_tipo_serie"), drow.Item("id_tipo_canal"), Constantes.ETipoFormatoAviso.Texto, drow.Item("id_entidad"), Now, drow.Item("mensaje"), sUsuario, New Generic.ServiceComponents.Number(drow.Item("id_objeto_unico_avisable")), bEnEspera, New Generic.ServiceComponents.Number(drow.Item("acuse_recibo")), drow.Item("adjuntos"))

            iRet = Database("DBCentral").ExecuteQuery(cmd)

            ' The destination argument is an empty string, passed as is.
            cmd = Consultas.dbCmdInsertAvisosDestinatariosPendientesMail(iIdAviso, "")

            Database("DBCentral").ExecuteQuery(cmd)

            ' Appends 'reenviado' with no separator: "usuario" becomes "usuarioreenviado", and a
            ' second resend appends it again. The id goes through CInt before it is placed in the
            ' SQL text.
            cmd = Database("DBCentral").NewCommand("update histo_avisos set ultima_modificacion_usuario= ultima_modificacion_usuario + 'reenviado' where id_aviso=" & CInt(drow.Item("id_aviso")))
            Database("DBCentral").ExecuteQuery(cmd)

            ' Blocks the calling thread for 60000 ms, so resending N notices in a loop takes at
            ' least N minutes.
            System.Threading.Thread.Sleep(60000)

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog

        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException

        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Authenticated copy. When a file name is given, it copies the PDF from the
    ''' CopiaAutenticadaPdfsLeidosPath folder into the expediente's folder under
    ''' DocumentacionDocumentos. It then sends the colegiado an e-mail with that relative path
    ''' attached and Values {copy id, generated document id}.
    ''' </summary>
    Public Sub GenerarEnvioCopiaAutenticada(ByVal iCodCol As Integer, ByVal iIdExpediente As Integer, ByVal iIdCopia As Integer, ByVal sNombreArchivoAdjunto As String, ByVal iIdDocumentoGenerado As Integer)
        Dim sRutaOrigen As String = ""
        Dim sRutaDestino As String = ""
        Dim expCodigo As String
        Dim oExpediente As Expediente
        Dim oColegiado As Arquitecto
        Dim oEntidad As Entidad

        Try


            oExpediente = New Expediente
            oColegiado = New Arquitecto
            oEntidad = New Entidad

            'Suponemos que hay archivo
            If sNombreArchivoAdjunto <> "" Then
                ' Source path = configured folder + file name.
                sRutaOrigen = System.IO.Path.Combine(System.Configuration.ConfigurationSettings.AppSettings("CopiaAutenticadaPdfsLeidosPath"), sNombreArchivoAdjunto)
                expCodigo = oExpediente.DameExpedienteCodigo(iIdExpediente)

                ' The attachment path is relative, expediente code\file name, and is rooted at
                ' DocumentacionDocumentos when the file is copied.
                sRutaDestino = System.IO.Path.Combine(expCodigo, sNombreArchivoAdjunto)

                ' The folder is created only when missing. CreateDirectory would also succeed for
                ' an existing folder.
                If System.IO.Directory.Exists(System.IO.Path.Combine(CStr(oEntidad.GetPathConfig("DocumentacionDocumentos")), expCodigo)) = False Then
                    System.IO.Directory.CreateDirectory(System.IO.Path.Combine(CStr(oEntidad.GetPathConfig("DocumentacionDocumentos")), expCodigo))
                End If

                ' File.Copy without the overwrite flag throws IOException if the file already
                ' exists in the expediente folder; the notice below is then not created.
                System.IO.File.Copy(sRutaOrigen, System.IO.Path.Combine(CStr(oEntidad.GetPathConfig("DocumentacionDocumentos")), sRutaDestino))

            End If

            ' Document 0 sends the notice on the expediente's object. The series doubles as the
            ' template type, the user is "sa", and the notice is not waiting. With no file name,
            ' the attachment is an empty string.
            GeneraAvisoCanal(oColegiado.GetIdEntidadFromIdColegiado(iCodCol), iIdExpediente, 0, Constantes.ETipoCanal.CorreoElectronico, Constantes.ETipoFormatoAviso.Texto, Constantes.ETipoSerie.CopiaAutenticada, Constantes.ETipoSerie.CopiaAutenticada, False, "sa", sRutaDestino, New Generic.ServiceComponents.Number(Nothing), New Object() {iIdCopia, iIdDocumentoGenerado})

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog

        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException

        Finally
            oExpediente = Nothing
            oColegiado = Nothing

        End Try

    End Sub


    ''' <summary>
    ''' Sent notices for the web client. It builds the response table, loads the requested language
    ''' into the thread, queries table AvisosEnviados and, when content is requested, cleans
    ''' contenido. The response table is appended in Finally even after an error has been written
    ''' into it, but the caller receives the DataSet only on success.
    ''' </summary>
    Public Function WebCedSetAvisosEnviadosEntidadDestino(ByVal iIdAviso As Integer, ByVal iIdObjetoUnicoAvisable As Integer, ByVal bTodos As Boolean, ByVal bMostrarContenido As Boolean, idIdioma As Byte, ByVal iIdEntidadPropietario As Integer, sUsuario As String) As DataSet

        Dim dsDatos As DataSet = New DataSet
        Dim cmd As IDbCommand
        ' Crea la tabla de datos que se devuelven al cliente (agente scae)
        Dim oTablaWebCe As DataTable = New DataTable
        Dim bErrorGeneracionTabla As Boolean
        Dim drow As DataRow


        Try

            ' Crea la tabla de datos que se devuelven al cliente (agente scae)
            oTablaWebCe = Utilidades.WebCeMensajesProcesadoGenerarTabla()

            'Establecemos el idioma en el hilo de ejecucion
            Utilidades.CargarRecursosEnIdioma(idIdioma)

            ' bErrorGeneracionTabla keeps its default False here, so the query always runs.
            If bErrorGeneracionTabla = False Then


                cmd = Consultas.dbCmdSelectWebCeAvisosEnviadosEntidadDestino(iIdAviso, iIdEntidadPropietario, iIdObjetoUnicoAvisable, bTodos, idIdioma, bMostrarContenido)
                Database("DBCentral").GetDataSetFromQuery(cmd, dsDatos, "AvisosEnviados")

                If bMostrarContenido Then
                    ' The column is made writable before the rows are edited.
                    dsDatos.Tables("AvisosEnviados").Columns("contenido").ReadOnly = False

                    ' Reemplazar caracteres en el mensaje
                    For Each drow In dsDatos.Tables("AvisosEnviados").Rows
                        ' Example: a contenido of x, tab, y, CRLF, "z" becomes xy'z'. vbNewLine is
                        ' CR+LF, so a lone CR or LF stays.
                        drow("contenido") = drow("contenido").replace(Microsoft.VisualBasic.vbNullChar, "")
                        drow("contenido") = drow("contenido").replace(Microsoft.VisualBasic.vbTab, "")
                        drow("contenido") = drow("contenido").replace(Microsoft.VisualBasic.vbNewLine, "")
                        drow("contenido") = drow("contenido").replace(""""c, "'"c)
                    Next

                    ' Accepts the edits, so the returned rows show no pending changes.
                    dsDatos.Tables("AvisosEnviados").AcceptChanges()

                End If

            End If


        Catch exLog As Generic.Log.LogSavedException
            ' The error text is written into the response table before the rethrow.
            Utilidades.WebCeMensajesProcesadoError(oTablaWebCe, exLog.Message)
            Throw exLog

        Catch exc As Exception
            Utilidades.WebCeMensajesProcesadoError(oTablaWebCe, exc.Message)
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException

        Finally

            ' Completamos la tabla de respuesta con los datos de la caronologia
            dsDatos.Tables.Add(oTablaWebCe.Copy)

        End Try

        ' Reached only when no exception escaped. The response table was already added in Finally.
        Return dsDatos

    End Function
    ''' <summary>
    ''' Marks a notice as opened (sAbierto) for the owner entity and returns a DataSet that holds
    ''' only the response table.
    ''' </summary>
    Public Function WebCeUpdateAvisoLeidoDeEntidad(ByVal iIdAviso As Integer, ByVal sAbierto As String, idIdioma As Byte, ByVal iIdEntidadPropietario As Integer, sUsuario As String) As DataSet

        Dim cmd As IDbCommand
        Dim dsDatos As DataSet = New DataSet
        ' Crea la tabla de datos que se devuelven al cliente (agente scae)
        Dim oTablaWebCe As DataTable = New DataTable
        Dim bErrorGeneracionTabla As Boolean

        Try

            ' Crea la tabla de datos que se devuelven al cliente (agente scae)
            oTablaWebCe = Utilidades.WebCeMensajesProcesadoGenerarTabla()

            'Establecemos el idioma en el hilo de ejecucion
            Utilidades.CargarRecursosEnIdioma(idIdioma)

            If bErrorGeneracionTabla = False Then
                ' sUsuario and the owner entity go into the update command.
                cmd = Consultas.dbCmdUpdateWebCeAvisoAbierto(iIdAviso, iIdEntidadPropietario, sAbierto, sUsuario)
                Database("DBCentral").ExecuteQuery(cmd)

            End If

        Catch exLog As Generic.Log.LogSavedException
            Utilidades.WebCeMensajesProcesadoError(oTablaWebCe, exLog.Message)
            Throw exLog

        Catch exc As Exception
            Utilidades.WebCeMensajesProcesadoError(oTablaWebCe, exc.Message)
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException

        Finally

            ' Completamos la tabla de respuesta con los datos de la caronologia
            dsDatos.Tables.Add(oTablaWebCe.Copy)

        End Try

        Return dsDatos

    End Function

    ''' <summary>
    ''' Notices sent in one calendar month. It filters histo_avisos on the year and month of
    ''' fecha_aviso with the SQL Server DATEPART function. Example: ano Y and mes 3 give
    ''' datepart(yy,fecha_aviso)=Y and datepart(MM,fecha_aviso) =3.
    ''' </summary>
    Public Function Histoavisos(ByVal ano As Integer, ByVal mes As Integer) As DataSet

        Dim cmd As IDbCommand
        Dim strDatos As String
        Dim vPendientes As DataView

        Dim oDsAvisos As DataSet = New DataSet


        Try
            oDsAvisos = New DataSet
            ' Year and month are Integers formatted into the SQL text, so only digits and a sign
            ' can reach it.
            cmd = Database("DBCentral").NewCommand("SELECT id_Aviso,Id_Tipo_Serie,Id_Tipo_Formato_Aviso,Id_Entidad, Mensaje,Id_Objeto_Unico_Avisable FROM histo_avisos where datepart(yy,fecha_aviso)=" & ano.ToString & " and datepart(MM,fecha_aviso) =" & mes.ToString & "")
            Database("DBCentral").GetDataSetFromQuery(cmd, oDsAvisos, "Avisos")

            Return oDsAvisos

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog

        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException

        Finally

        End Try
    End Function
#End Region



End Class
