Imports System.Data
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.RepartoCarga
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports Generic.WorkFlow
Imports Generic.ServiceComponents
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Resources
Imports Generic.Reports
Imports SolteVan.ComponentesDeServidor
Imports Generic.Log.Server
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.ValoresPorDefecto
Imports SolteVan.ComponentesDeServidor.Arquitectos

Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable

    'metodos privados 
    Private Function sCodigoArchivoExpedienteFromIdExpediente(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer)
        Try
            Dim dbCmdConsulta As IDbCommand
            Dim sCodigoArchivo As String
            dbCmdConsulta = Consultas.dbCmdSelectCodigoArchivoExpediente(iIdExpediente)
            ' Bound only when one is given, so the overload without a transaction can pass
            ' Nothing.
            If Not dbtrans Is Nothing Then dbCmdConsulta.Transaction = dbtrans
            sCodigoArchivo = Database.Item("DBCentral").GetScalarFromQuery(dbCmdConsulta)
            Return sCodigoArchivo
        Catch ex As LogSavedException
            ' Already logged where it was raised. It is rethrown as is so the error is written
            ' to the log only once.
            Throw ex
        Catch ex As Exception
            ' The original exception survives only in the log. The caller receives a
            ' LogSavedException without its details.
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function
    Private Function sCodigoArchivoExpedienteFromIdExpediente(ByVal iIdExpediente As Integer)
        Try
            Return sCodigoArchivoExpedienteFromIdExpediente(Nothing, iIdExpediente)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Returns the title type the document should keep. The new type is returned only when the
    ''' current type is the sentinel, or when it differs, the document has no fee rows and
    ''' ComprobarEstados is false for AprobadoTecnico. Every other path returns the current type
    ''' unchanged.
    ''' </summary>
    Private Function iCompruebaCambioTitulo(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer,
                                            ByVal iIdNuevoTipoDocumentoTitulo As Integer,
                                            ByVal iIdTipoDocumentoTituloActual As Integer) As Integer

        Dim dbCmdConsulta As IDbCommand
        Dim DataSetHonorarios As DataSet
        Dim iIdTipoDocumentoTitulo As Integer

        Try
            ' Starts from the current type, so a blocked change, or a new type equal to the
            ' current one, returns the same value.
            iIdTipoDocumentoTitulo = iIdTipoDocumentoTituloActual

            If iIdTipoDocumentoTituloActual <> CODIGO_TIPO_DOCUMENTO_TITULO_INEXISTENTE Then

                If iIdNuevoTipoDocumentoTitulo <> iIdTipoDocumentoTituloActual Then
                    'Sólo compruebo
                    '1. Que el expediente NO TENGA HONORARIOS
                    '2. Que el visado no esté en estados posteriores a aprobado técnico (bandeja salida)

                    DataSetHonorarios = New DataSet
                    dbCmdConsulta = Consultas.dbCmdSelectDocumentoHonorarios(iIdExpediente, iIdDocumento)
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdConsulta, DataSetHonorarios, "Honorarios")

                    ' A single fee row is enough to block the change, whatever the state.
                    If DataSetHonorarios.Tables("Honorarios").Rows.Count <> 0 Then
                        iIdTipoDocumentoTitulo = iIdTipoDocumentoTituloActual
                    ElseIf ComprobarEstados(iIdExpediente, iIdDocumento,
                                            Constantes.EstadosDocumento.AprobadoTecnico) Then
                        'Imposible modificar el tipo de documento del visado porque la tarea ya ha sido finalizada
                        'y está en Sellar, Aprobado técnico o Almacenado o ya se ha comunicado al cliente
                        iIdTipoDocumentoTitulo = iIdTipoDocumentoTituloActual
                    Else
                        iIdTipoDocumentoTitulo = iIdNuevoTipoDocumentoTitulo
                    End If
                End If
            Else 'el visado no tiene expediente
                '	 el visado se incorprora al expediente
                iIdTipoDocumentoTitulo = iIdNuevoTipoDocumentoTitulo
            End If

            Return iIdTipoDocumentoTitulo
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            ' Cleared on every exit, including after the return value has been taken.
            DataSetHonorarios = Nothing
            dbCmdConsulta = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Método que devuelve las colas de trabajo. Para cada aspecto se indicará el número de elementos sobre los que tiene tareas pendientes.
    ''' </summary>
    ''' <param name="iIdDelegacion">Identificador de la delegación sobre la que se van a mostrar las colas de trabajo.</param>
    ''' <param name="sDtFechaEntradaInicial">Filtro por fecha de entrada, valor inicial.</param>
    ''' <param name="sDtFechaEntradaFinal">Filtro por fecha de entrada, valor final.</param>
    ''' <param name="iIdEntidadUsuario">Identificador de la entidad del usuario.</param>
    ''' <returns>DataSet con las definiciones de las colas de trabajo.</returns>
    Public Function ObtenerColasTrabajo(ByVal iIdDelegacion As Number, ByVal sDtFechaEntradaInicial As String, ByVal sDtFechaEntradaFinal As String, ByVal iIdEntidadUsuario As Integer) As DataSet
        Try
            ' Assigning the function name builds the result. Each query below adds one table,
            ' and the callers read the tables by these names. If any query fails, no DataSet
            ' is returned.
            ObtenerColasTrabajo = New DataSet

            'PENDIENTE INCORPORAR A GESTION
            Dim dbCmdConsulta = Consultas.dbCmdSelectNumeroEstadosWorkFlowDocumentos(Constantes.EstadosWorkflow.Entregado, Nothing, Nothing, iIdDelegacion, sDtFechaEntradaInicial, sDtFechaEntradaFinal, iIdEntidadUsuario)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdConsulta, ObtenerColasTrabajo, "PendienteIncorporarAGestion")
            'PENDIENTE REGISTRAR
            dbCmdConsulta = Consultas.dbCmdSelectNumeroEstadosWorkFlowDocumentos(Constantes.EstadosWorkflow.IncorpadoAGestion, Nothing, Nothing, iIdDelegacion, sDtFechaEntradaInicial, sDtFechaEntradaFinal, iIdEntidadUsuario)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdConsulta, ObtenerColasTrabajo, "PendienteRegistrar")
            'PENDIENTE EN TRAMITE
            dbCmdConsulta = Consultas.dbCmdSelectNumeroEstadosWorkFlowDocumentos(Constantes.EstadosWorkflow.Registrado, Nothing, Nothing, iIdDelegacion, sDtFechaEntradaInicial, sDtFechaEntradaFinal, iIdEntidadUsuario)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdConsulta, ObtenerColasTrabajo, "PendienteEnTramite")
            'PENDIENTE REVISAR
            dbCmdConsulta = Consultas.dbCmdSelectNumeroEstadosWorkFlowDocumentos(Constantes.EstadosWorkflow.PendienteDeRevisar, Nothing, Nothing, iIdDelegacion, sDtFechaEntradaInicial, sDtFechaEntradaFinal, iIdEntidadUsuario)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdConsulta, ObtenerColasTrabajo, "PendienteRevisar")
            'PENDIENTE APROBACION TECNICO
            dbCmdConsulta = Consultas.dbCmdSelectNumeroEstadosWorkFlowDocumentos(Constantes.EstadosWorkflow.PendienteAprobadoTecnico, Nothing, Nothing, iIdDelegacion, sDtFechaEntradaInicial, sDtFechaEntradaFinal, iIdEntidadUsuario)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdConsulta, ObtenerColasTrabajo, "PendienteAprobadoTecnico")
            'PENDIENTE APROBACION TECNICO II
            dbCmdConsulta = Consultas.dbCmdSelectNumeroEstadosWorkFlowDocumentos(Constantes.EstadosWorkflow.PendienteAprobadoTecnico, {Constantes.EstadosWorkflow.PendienteModificacionTecnica}, Nothing, iIdDelegacion, sDtFechaEntradaInicial, sDtFechaEntradaFinal, iIdEntidadUsuario)
            ' Same workflow state as the previous queue, with PendienteModificacionTecnica
            ' passed as the second argument. Both tables must stay, because they are separate
            ' queues.
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdConsulta, ObtenerColasTrabajo, "PendienteAprobadoTecnicoII")
            ' PENDIENTE DE MODIFICACIÓNES TÉCNICAS
            dbCmdConsulta = Consultas.dbCmdSelectNumeroEstadosWorkFlowDocumentos(Constantes.EstadosWorkflow.PendienteModificacionTecnica, Nothing, {Constantes.EstadosWorkflow.PendienteModificacionTecnica}, iIdDelegacion, sDtFechaEntradaInicial, sDtFechaEntradaFinal, iIdEntidadUsuario)
            ' PendienteModificacionTecnica is passed as both the state and the third argument.
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdConsulta, ObtenerColasTrabajo, "PendienteModificacionesTecnicas")
            'PENDIENTE BAREMAR
            dbCmdConsulta = Consultas.dbCmdSelectNumeroEstadosWorkFlowDocumentos(Constantes.EstadosWorkflow.PendienteBaremacion, Nothing, Nothing, iIdDelegacion, sDtFechaEntradaInicial, sDtFechaEntradaFinal, iIdEntidadUsuario)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdConsulta, ObtenerColasTrabajo, "PendienteBaremar")
            'PENDIENTE DATOS ECONOMICOS
            dbCmdConsulta = Consultas.dbCmdSelectNumeroEstadosWorkFlowDocumentos(Constantes.EstadosWorkflow.PendienteDatosEconomicos, Nothing, Nothing, iIdDelegacion, sDtFechaEntradaInicial, sDtFechaEntradaFinal, iIdEntidadUsuario)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdConsulta, ObtenerColasTrabajo, "PendienteDatosEconomicos")
            'PENDIENTE SELLAR
            dbCmdConsulta = Consultas.dbCmdSelectNumeroEstadosWorkFlowDocumentos(Constantes.EstadosWorkflow.PendienteSellar, Nothing, Nothing, iIdDelegacion, sDtFechaEntradaInicial, sDtFechaEntradaFinal, iIdEntidadUsuario)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdConsulta, ObtenerColasTrabajo, "PendienteSellar")
            'PENDIENTE RETIRAR DEL COLEG
            dbCmdConsulta = Consultas.dbCmdSelectNumeroEstadosWorkFlowDocumentos(Constantes.EstadosWorkflow.EsperandoARetirar, Nothing, Nothing, iIdDelegacion, sDtFechaEntradaInicial, sDtFechaEntradaFinal, iIdEntidadUsuario)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdConsulta, ObtenerColasTrabajo, "PendienteRetirar")
            'PENDIENTE ALMACENAR
            dbCmdConsulta = Consultas.dbCmdSelectNumeroEstadosWorkFlowDocumentos(Constantes.EstadosWorkflow.EsperandoAAlmacenar, Nothing, Nothing, iIdDelegacion, sDtFechaEntradaInicial, sDtFechaEntradaFinal, iIdEntidadUsuario)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdConsulta, ObtenerColasTrabajo, "PendienteAlmacenar")
            'DOCUMENTACION ARCHIVO
            dbCmdConsulta = Consultas.dbCmdSelectNumeroEstadosWorkFlowDocumentos(Constantes.EstadosWorkflow.Retirado, Nothing, Nothing, iIdDelegacion, sDtFechaEntradaInicial, sDtFechaEntradaFinal, iIdEntidadUsuario)
            ' The archive view is split in two tables, Retirado and Almacenado.
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdConsulta, ObtenerColasTrabajo, "RetiradoFinal")
            dbCmdConsulta = Consultas.dbCmdSelectNumeroEstadosWorkFlowDocumentos(Constantes.EstadosWorkflow.Almacenado, Nothing, Nothing, iIdDelegacion, sDtFechaEntradaInicial, sDtFechaEntradaFinal, iIdEntidadUsuario)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdConsulta, ObtenerColasTrabajo, "AlmacenadoFinal")

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function
    ''' <summary>
    ''' <para> Método que devuelve las colas de trabajo. Para cada aspecto se indicará el número de elementos sobre los que tiene tareas pendientes.</para>
    ''' </summary>
    ''' <param name="iIdDelegacion">Identificador de la delegación sobre la que se van a mostrar las colas de trabajo.</param>
    ''' <param name="sDtFechaEntradaInicial">Filtro por fecha de entrada, valor inicial.</param>
    ''' <param name="sDtFechaEntradaFinal">Filtro por fecha de entrada, valor final.</param>
    ''' <returns>DataSet con las definiciones de las colas de trabajo.</returns>
    Public Function ObtenerColasTrabajo(ByVal iIdDelegacion As Number, ByVal sDtFechaEntradaInicial As String, ByVal sDtFechaEntradaFinal As String) As DataSet
        Try
            ' Passes 0 as the user entity.
            Return ObtenerColasTrabajo(iIdDelegacion, sDtFechaEntradaInicial, sDtFechaEntradaFinal, 0)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Devuelve los documentos con tareas pendientes de Retirar en una delegación
    ''' </summary>
    Public Function DameDocumentosPendientesRetirar(ByVal iIdDelegacion As Number, ByVal sdtFechaEntradaInicial As String, ByVal sdtFechaEntradaFinal As String) As DataSet
        Dim DocumentosRetiro As DataSet
        Dim DatosParaVisualizar As DataSet
        Dim oNav As New GestionEconomica.Navision()

        Try
            Dim dbCmdConsulta As IDbCommand
            DocumentosRetiro = New DataSet
            DatosParaVisualizar = New DataSet

            dbCmdConsulta = Consultas.dbCmdSelectDocumentosParaColaRetirado(Constantes.EstadosWorkflow.EsperandoARetirar, iIdDelegacion, sdtFechaEntradaInicial, sdtFechaEntradaFinal)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdConsulta, DocumentosRetiro, "Documento")

            ' These columns don't come from the query. They are filled row by row below, with
            ' F and S as Byte flags.
            DocumentosRetiro.Tables("Documento").Columns.Add("Importe Inicial", Type.GetType("System.Double"))
            DocumentosRetiro.Tables("Documento").Columns.Add("F", Type.GetType("System.Byte"))
            DocumentosRetiro.Tables("Documento").Columns.Add("S", Type.GetType("System.Byte"))

            'Paso intermedio: Los Id de Expediente y documento los paso a String para usar en el In
            Dim DBRowDocumento As DataRow
            Dim sIdExpCompleto As String = ""

            For Each DBRowDocumento In DocumentosRetiro.Tables(0).Rows
                'pongo entre comillas simples los id de Expediente para pasarlos concatenados a la consulta siguiente
                sIdExpCompleto = sIdExpCompleto & "'" & DBRowDocumento("id_expediente") & "," & DBRowDocumento("id_documento") & "'" & ","
            Next

            If sIdExpCompleto.Length > 0 Then
                ' Drops the trailing comma. With no documents the string stays empty and is
                ' passed on empty.
                sIdExpCompleto = sIdExpCompleto.Substring(0, sIdExpCompleto.Length - 1)
            End If

            'Se calculan todos los efectos que contengan documentos en estado esperando a Retirar
            'El problema es que ahora distintos tipos de documento pueden estar en ese estado en un mismo efecto
            'lo que implica que NO hay un único estado donde visualizar el efecto. Puede estar pendiente de Retirar y
            'de Firmar a la vez. Pensándolo mucho por el momento lo va a tener clarito sólo el Coleg, y no va a verlo ni desglosada
            'la revisora de Contraintervencion
            dbCmdConsulta = Consultas.dbCmdSelectEfectosVisadoDeDocumentosEnEstadosWorkFlow(Constantes.EstadosWorkflow.EsperandoARetirar, iIdDelegacion, sdtFechaEntradaInicial, sdtFechaEntradaFinal)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdConsulta, DatosParaVisualizar, "Conceptos")

            Dim sIdConcepto As String = ""
            Dim DBRowConcepto As DataRow
            For Each DBRowConcepto In DatosParaVisualizar.Tables("Conceptos").Rows
                'pongo sin comillas simples los id de Concepto para pasarlos concatenados a la consulta siguiente
                sIdConcepto = sIdConcepto & DBRowConcepto("id_concepto") & ","
            Next

            If sIdConcepto.Length > 0 Then
                sIdConcepto = sIdConcepto.Substring(0, sIdConcepto.Length - 1)
            End If

            'Calculo los efectos de cada documento
            dbCmdConsulta = Consultas.dbCmdSelectDatosEfectosDocumentosPendientesRetirar(sIdConcepto)
            ' This query runs against DBCentralNavision, not DBCentral. Its result is added to
            ' the same DataSet as "Conceptos".
            Database.Item("DBCentralNavision").GetDataSetFromQuery(dbCmdConsulta, DatosParaVisualizar, "EfectosPendientesRetirar")

            'Rellemos los efectos en la de documentos
            Dim RowsEF() As DataRow

            For Each DBRowDocumento In DocumentosRetiro.Tables("Documento").Rows
                Try
                    'este Select es por si el expediente está en AC y F
                    RowsEF = DatosParaVisualizar.Tables("EfectosPendientesRetirar").Select("[Id Expediente]=" & DBRowDocumento("id_expediente").ToString & " And [Id Documento]=" & DBRowDocumento("id_Documento").ToString)
                    ' Defaults are set before the lookup, so a document with no matching
                    ' effect gets Importe Inicial 0 and F 0. When several effects match, only
                    ' the first one is used.
                    DBRowDocumento("Importe Inicial") = 0
                    DBRowDocumento("F") = 0

                    If RowsEF.GetLength(0) > 0 Then
                        DBRowDocumento("Importe Inicial") = RowsEF(0).Item("Importe_Inicial")
                        DBRowDocumento("F") = RowsEF(0).Item("F")
                    End If
                Catch ex As Exception
                    LogServer.SaveErrorInLogFile(ex)
                    Throw New LogSavedException()
                End Try

            Next

            ' Copy is needed because a DataTable that already belongs to one DataSet cannot be
            ' added to another. The Select below looks the table up by the name
            ' "RequisitosEconomicosDocumentoSatisfechos", so that name must match.
            DatosParaVisualizar.Tables.Add(oNav.dTableDocumentoRequisitosEcoSatisfechos(sIdExpCompleto).Copy)

            Dim Rows() As DataRow
            For Each DBRowDocumento In DocumentosRetiro.Tables("Documento").Rows
                ' Cleared so a match from the previous document can't carry over.
                Rows = Nothing
                Try
                    Rows = DatosParaVisualizar.Tables("RequisitosEconomicosDocumentoSatisfechos").Select("[Id Expediente]=" & DBRowDocumento("Id_Expediente").ToString & " And [Id Documento]=" & DBRowDocumento("id_Documento").ToString)
                    DBRowDocumento("S") = 0
                    If Rows.GetLength(0) > 0 Then
                        ' S becomes 1 only when column 5 of the first match differs from the
                        ' literal "01/01/1753". The check depends on that column's position
                        ' and on its text form.
                        If Rows(0)(5) <> "01/01/1753" Then DBRowDocumento("S") = 1
                    End If

                    ' A zero Importe Inicial always sets S to 1, even when no requirements row
                    ' was found. This includes the zero default given to documents without
                    ' effects.
                    If DBRowDocumento("Importe Inicial") = 0 Then DBRowDocumento("S") = 1
                Catch ex As Exception
                    LogServer.SaveErrorInLogFile(ex)
                    Throw New LogSavedException()
                End Try
            Next

            ' Filling the added columns marked every row Modified. This resets them to
            ' Unchanged so callers don't see them as edits.
            DocumentosRetiro.Tables("Documento").AcceptChanges()

            Return DocumentosRetiro

        Catch exbs As BusinessException
            ' Business errors are logged and then rethrown unchanged, not wrapped, so the
            ' caller keeps the message.
            LogServer.SaveErrorInLogFile(exbs)
            Throw exbs
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            DocumentosRetiro = Nothing
            DatosParaVisualizar = Nothing
            oNav = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Devuelve los documentos pendientes de sellar colegial que haya en el sistema
    ''' </summary>
    Public Function DameDocumentosPendientesSellarColegial(ByVal iIdDelegacion As Number, ByVal sdtFechaEntradaInicial As String, ByVal sdtFechaEntradaFinal As String) As DataSet
        Dim DocumentosSellar As DataSet
        Dim DatosParaVisualizar As DataSet

        Try
            Dim dbCmdConsulta As IDbCommand
            DocumentosSellar = New DataSet
            DatosParaVisualizar = New DataSet
            dbCmdConsulta = Consultas.dbCmdSelectDocumentosParaColaSelladoCopias(Constantes.EstadosWorkflow.PendienteSellar, iIdDelegacion, sdtFechaEntradaInicial, sdtFechaEntradaFinal)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdConsulta, DocumentosSellar, "Documento")

            Dim DBRowDocumento As DataRow

            ' Keeps only rows whose copias is numeric and greater than 1. For example, "3" is
            ' kept, while "1", "0", "abc", empty and null are dropped.
            For Each DBRowDocumento In DocumentosSellar.Tables("Documento").Rows
                ' AndAlso stops before comparing a DBNull with "".
                If (DBRowDocumento("copias") IsNot DBNull.Value _
                AndAlso Not DBRowDocumento("copias") = "") Then

                    If IsNumeric(DBRowDocumento("copias")) Then
                        If DBRowDocumento("copias") <= 1 Then
                            ' Rows loaded by a fill are Unchanged, so Delete only marks them
                            ' Deleted and the For Each over the same collection keeps working.
                            ' AcceptChanges below is what actually removes them.
                            DBRowDocumento.Delete()
                        End If
                    Else
                        DBRowDocumento.Delete()
                    End If
                Else
                    DBRowDocumento.Delete()
                End If
            Next

            ' Without this the deleted rows would still be returned with RowState Deleted.
            DocumentosSellar.Tables("Documento").AcceptChanges()

            Return DocumentosSellar

        Catch exbs As BusinessException
            LogServer.SaveErrorInLogFile(exbs)
            Throw exbs
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            DocumentosSellar = Nothing
            DatosParaVisualizar = Nothing
        End Try

    End Function

    Public Function ComprobarVisado(dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataTable
        Try
            Dim dbCmdConsulta As IDbCommand
            Dim dsVISADO As New DataSet

            'Lanzamos la consulta
            dbCmdConsulta = Consultas.dbCmdSelectVisadoDocumentos(iIdExpediente, iIdDocumento)
            ' Assigned even when dbTrans is Nothing, so the query then runs with no
            ' transaction.
            dbCmdConsulta.Transaction = dbTrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdConsulta, dsVISADO, "VISADO")

            ' Returns only the "VISADO" table, which is empty when the document has no rows.
            Return dsVISADO.Tables("VISADO")

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function

    Public Function VisarGrupoDocumentos(ByVal iIdExpediente As Integer, ByVal IdsDocumentos As ArrayList, ByVal iIdSello As Integer, ByVal sMotivoVisado As String, ByVal iEstadoVisado As Constantes.EstadosDocumento, ByVal iEstadoMotivoVisado As Constantes.EstadosDocumento, ByVal dtFechaVisado As Date, ByVal sFirma As String, ByVal iIdTransformacion As Integer, ByVal iIdCertificado As Integer, ByVal iIdEntidad As Integer, ByVal oAuditValues() As Object) As Boolean

        Dim dbtrans As IDbTransaction
        Dim cnEntorno As IDbConnection
        Dim iIdDocumento As Integer

        Try
            'creamos el enlace a la BBDD
            dbtrans = Database.Item("DBCentral").OpenTransaction(System.Data.IsolationLevel.ReadCommitted)
            ' The connection is kept apart so the Finally can close it after both commit and
            ' rollback.
            cnEntorno = dbtrans.Connection

            ' Elements of the ArrayList are converted to Integer. An element that can't be
            ' converted throws and rolls back like any other failure. An empty list commits
            ' without calling Visar.
            For Each iIdDocumento In IdsDocumentos
                Visar(iIdExpediente, iIdDocumento, iIdSello, sMotivoVisado, iEstadoVisado, iEstadoMotivoVisado, dtFechaVisado, sFirma, iIdTransformacion, iIdCertificado, iIdEntidad, oAuditValues)
            Next

            ' Reached only when every Visar call has returned without an exception.
            dbtrans.Commit()
            VisarGrupoDocumentos = True

        Catch exBS As BusinessException
            ' Every failure path rolls back. A BusinessException is rethrown unchanged so its
            ' message reaches the caller, and it is not logged here.
            If Not dbtrans Is Nothing Then dbtrans.Rollback()
            Throw exBS
        Catch ex As LogSavedException
            If Not dbtrans Is Nothing Then dbtrans.Rollback()
            Throw ex
        Catch ex As Exception
            If Not dbtrans Is Nothing Then dbtrans.Rollback()
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            ' Runs on success and on failure, closing the transaction and then its connection.
            Database.Item("DBCentral").CloseTransaction(dbtrans)
            Database.Item("DBCentral").CloseConnection(cnEntorno)
        End Try
    End Function
End Class
