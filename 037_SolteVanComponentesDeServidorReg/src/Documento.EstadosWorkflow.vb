Imports SolteVan.ComponentesDeServidor.GestionEconomica

Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Generic
Imports Generic.Databases
Imports Generic.ServiceComponents
Imports WorkFlow = SolteVan.ComponentesDeServidor.WorkFlow

Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable

#Region " Miembros "

    ''' <summary>
    ''' Devuelve la fecha inicial del último estado de un documento.
    ''' </summary>
    Public Function DameFechaInicialUltimoEstado(ByVal dbTrans As System.Data.IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iEstado As Constantes.EstadosDocumento) As Date
        Dim dbCmd As System.Data.IDbCommand

        Try
            dbCmd = Consultas.dbCmdSelectFechaInicialUltimoEstado(iIdExpediente, iIdDocumento, iEstado)
            ' This ties the read to the caller's transaction, so it sees rows the caller has
            ' written but not yet committed. The caller owns the transaction and must commit or
            ' roll it back.
            dbCmd.Transaction = dbTrans
            ' The scalar is converted implicitly to Date on return.
            DameFechaInicialUltimoEstado = Database.item("DBCentral").GetScalarFromQuery(dbCmd)
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            ' Any other exception is logged here and replaced by a LogSavedException. Callers
            ' never receive the original exception, and its details exist only in the log.
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            ' dbCmd is still Nothing if the query builder threw. The check stops Finally from
            ' throwing a NullReferenceException over the exception already logged.
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
        End Try
    End Function
#End Region

#Region "Miembros relacionados con Workflow"

    ''' <summary>
    ''' Devuelve un dataset con los documentos que no han abandonado un estado (se encuentran en el)
    ''' </summary>
    ''' <param name="iEstado">Estado</param>
    ''' <returns>Datset</returns>
    ''' <remarks>En la tabla se devielven los campos:
    ''' ID_EXPEDIENTE INTEGER
    ''' ID_DOCUMENTO INTEGER</remarks>
    Public Function DameDocumentosEnEstado(ByVal iEstado As Constantes.EstadosDocumento) As DataSet
        Dim dbCmd As System.Data.IDbCommand
        Try
            Dim dsDocumentos As New DataSet

            dbCmd = Consultas.dbCmdSelectDocumentosConEstado(iEstado)
            ' The rows land in a table named "Documento", which holds the file and document ids.
            Database.item("DBCentral").GetDataSetFromQuery(dbCmd, dsDocumentos, "Documento")

            Return dsDocumentos
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Se devuelve el numero de documentos que tiene el estado
    ''' </summary>
    ''' <param name="iEstado"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DameNumeroDocumentosEnEstado(ByVal iEstado As Constantes.EstadosDocumento) As Integer
        Dim dbCmd As System.Data.IDbCommand
        Try
            dbCmd = Consultas.dbCmdSelectNumeroDocumentosConEstado(iEstado)
            ' The scalar count is converted implicitly to Integer on return.
            DameNumeroDocumentosEnEstado = Database.item("DBCentral").GetScalarFromQuery(dbCmd)
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Devuelve un datset con los documentos en un estado determinado y la informacion del worklfow
    ''' </summary>
    ''' <param name="iEstado">Estado Workflow</param>
    ''' <returns>DatsetDatatable. Señala el estado</returns>
    ''' <remarks>En la tabla se devielven los campos:
    ''' ID_EXPEDIENTE INTEGER
    ''' ID_DOCUMENTO INTEGER
    ''' ID_DELEGACION INTEGER
    ''' FECHA_ENTRADA_ESTADO DATE
    ''' ID_ESTADO_WORKFLOW WorkFlow.Constantes.EstadosWorkflow
    ''' MARCA_AVISO BOOL</remarks>
    Public Function DameDocumentosEstadosWorkFlowInfo(ByVal iEstado As Constantes.EstadosWorkflow, ByVal iIdDelegacion As Number) As DataSet
        Try
            ' Empty date strings reach the eight-argument overload, so its end-date shift does not
            ' happen.
            Return DameDocumentosEstadosWorkFlowInfo(iEstado, iIdDelegacion, "", "")
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Devuelve un datset con los documentos en un estado determinado y la informacion del worklfow
    ''' </summary>
    ''' <param name="iEstado">Estado Workflow</param>
    ''' <returns>DatsetDatatable. Señala el estado</returns>
    ''' <remarks>En la tabla se devielven los campos:
    ''' ID_EXPEDIENTE INTEGER
    ''' ID_DOCUMENTO INTEGER
    ''' ID_DELEGACION INTEGER
    ''' FECHA_ENTRADA_ESTADO DATE
    ''' ID_ESTADO_WORKFLOW WorkFlow.Constantes.EstadosWorkflow
    ''' El dataset contiene las siguientes tablas:
    ''' Documento: Documentos 
    ''' Workflow_Procesos: Los procesos de workflow
    ''' Estados_Documento: Los estados de los documentos</remarks>
    Public Function DameDocumentosEstadosWorkFlowInfo(ByVal iEstado As Constantes.EstadosWorkflow, ByVal iIdDelegacion As Number, ByVal sdtFechaInicial As String, ByVal sdtFechaFinal As String) As DataSet
        Dim dbCmd As System.Data.IDbCommand
        Try
            Dim dsDocumentos As New DataSet
            Dim dt As Date

            ' Only this overload moves the end date; every other overload passes it through
            ' unchanged. An empty string skips the shift entirely. A non-empty string is parsed
            ' with the current culture, and text that cannot be parsed is logged and rethrown as
            ' LogSavedException.
            If sdtFechaFinal <> "" Then
                ' This assignment relies on implicit string-to-Date conversion, so the day and
                ' month order follows the server culture, not the caller's.
                dt = sdtFechaFinal
                ' This moves the end bound to midnight at the start of the next day. For example,
                ' an end date of the 31st becomes the 1st of the next month. An entry stamped at
                ' any time on the 31st then still falls before the bound.
                dt = dt.AddDays(1)
                ' ToShortDateString formats with the current culture again, so the text handed on
                ' drops any time part and keeps the same format that was parsed.
                sdtFechaFinal = dt.ToShortDateString
            End If

            ' The table is copied because a DataTable can belong to only one DataSet, and the
            ' original already belongs to the one returned by the inner call. Adding it directly
            ' would throw. The copy keeps the table name "Documento". This chain ends at the
            ' overload that passes 0 for the user, so this result is never filtered by user.
            dsDocumentos.Tables.Add(DameDocumentosEnEstadoWorkFlow(iEstado, iIdDelegacion, sdtFechaInicial, sdtFechaFinal).Tables(0).Copy)

            ' Workflow_Procesos is added to the same DataSet after the document rows.
            dbCmd = Consultas.dbCmdSelectWorkflowProcesos()
            Database.item("DBCentral").GetDataSetFromQuery(dbCmd, dsDocumentos, "Workflow_Procesos")
            dbCmd.Dispose()
            dbCmd = Nothing

            ' The document state types are added as a third table so callers can resolve state ids
            ' without another round trip.
            dbCmd = Consultas.dbCmdSelectTiposEstadosDocumento()
            Database.item("DBCentral").GetDataSetFromQuery(dbCmd, dsDocumentos, "Estados_Documento")

            Return dsDocumentos
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Devuelve un dataset con los documentos en un estado determinado del workflow
    ''' </summary>
    ''' <param name="iEstado">Estado de workflow a consultar</param>
    ''' <param name="iEstadosWorkflowIn">Estados de workflow que tienen que estar con el estado principal</param>
    ''' <param name="iEstadosWorkflowNotIn">Estados de workflow que no tienen que estar con el estado principal</param>
    ''' <returns>DatsetDatatable</returns>
    ''' <remarks>En la tabla se devielven los campos:
    ''' ID_EXPEDIENTE INTEGER
    ''' ID_DOCUMENTO INTEGER
    ''' ID_DELEGACION INTEGER
    ''' FECHA_ENTRADA_ESTADO DATE
    ''' ID_ESTADO_WORKFLOW WorkFlow.Constantes.EstadosWorkflow</remarks>
    Public Function DameDocumentosEnEstadoWorkFlow(ByVal iEstado As Constantes.EstadosWorkflow, ByVal iEstadosWorkflowIn() As Constantes.EstadosWorkflow, ByVal iEstadosWorkflownotIn() As Constantes.EstadosWorkflow, ByVal iIdDelegacion As Number, ByVal sDtFechaEntradaInicial As String, ByVal sDtFechaEntradaFinal As String) As DataSet
        ' Passing 0 for the user means the document list is not filtered by user.
        Return DameDocumentosEnEstadoWorkFlow(iEstado, iEstadosWorkflowIn, iEstadosWorkflownotIn, iIdDelegacion, sDtFechaEntradaInicial, sDtFechaEntradaFinal, 0)
    End Function

    ''' <summary>
    ''' Devuelve un dataset con los documentos en un estado determinado del workflow
    ''' </summary>
    ''' <param name="iEstado">Estado de workflow a consultar</param>
    ''' <param name="iEstadosWorkflowIn">Estados de workflow que tienen que estar con el estado principal</param>
    ''' <param name="iEstadosWorkflowNotIn">Estados de workflow que no tienen que estar con el estado principal</param>
    ''' <returns>DatsetDatatable</returns>
    ''' <remarks>En la tabla se devielven los campos:
    ''' ID_EXPEDIENTE INTEGER
    ''' ID_DOCUMENTO INTEGER
    ''' ID_DELEGACION INTEGER
    ''' FECHA_ENTRADA_ESTADO DATE
    ''' ID_ESTADO_WORKFLOW WorkFlow.Constantes.EstadosWorkflow</remarks>
    Public Function DameDocumentosEnEstadoWorkFlow(ByVal iEstado As Constantes.EstadosWorkflow, ByVal iEstadosWorkflowIn() As Constantes.EstadosWorkflow, ByVal iEstadosWorkflownotIn() As Constantes.EstadosWorkflow, ByVal iIdDelegacion As Number, ByVal sDtFechaEntradaInicial As String, ByVal sDtFechaEntradaFinal As String, ByVal iIdEntidadUsuario As Integer) As DataSet
        Dim dbCmd As System.Data.IDbCommand
        Try
            Dim dsDocumentos As New DataSet

            ' Se aniade la informacion de los documentos
            If iIdEntidadUsuario <> 0 Then
                dbCmd = Consultas.dbCmdSelectEstadosWorkFlowDocumento(iEstado, iEstadosWorkflowIn, iEstadosWorkflownotIn, iIdDelegacion, sDtFechaEntradaInicial, sDtFechaEntradaFinal, -1, -1, iIdEntidadUsuario)
                Database.item("DBCentral").GetDataSetFromQuery(dbCmd, dsDocumentos, "Documento")
            Else
                dbCmd = Consultas.dbCmdSelectEstadosWorkFlowDocumento(iEstado, iEstadosWorkflowIn, iEstadosWorkflownotIn, iIdDelegacion, sDtFechaEntradaInicial, sDtFechaEntradaFinal, -1, -1)
                Database.item("DBCentral").GetDataSetFromQuery(dbCmd, dsDocumentos, "Documento")
            End If

            Return dsDocumentos
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Devuelve un dataset con los documentos en un estado determinado del workflow
    ''' </summary>
    ''' <param name="iEstado"></param>
    ''' <param name="iIdDelegacion"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DameDocumentosEnEstadoWorkFlow(ByVal iEstado As Constantes.EstadosWorkflow, ByVal iIdDelegacion As Number) As DataSet
        Try
            ' Nothing for both state lists and empty strings for both dates are the same defaults
            ' every shorthand overload here passes.
            Return DameDocumentosEnEstadoWorkFlow(iEstado, Nothing, Nothing, iIdDelegacion, "", "")
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Devuelve un dataset con los documentos en un estado determinado del workflow
    ''' </summary>
    ''' <param name="iEstado"></param>
    ''' <param name="iIdDelegacion"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DameDocumentosEnEstadoWorkFlow(ByVal iEstado As Constantes.EstadosWorkflow, ByVal iIdDelegacion As Number, ByVal sDtFechaEntradaInicial As String, ByVal sDtFechaEntradaFinal As String, ByVal iIdEntidadUsuario As Integer) As DataSet
        Try
            ' This forwards all arguments unchanged; the dates are not shifted as they are in the
            ' workflow info overload.
            Return DameDocumentosEnEstadoWorkFlow(iEstado, Nothing, Nothing, iIdDelegacion, sDtFechaEntradaInicial, sDtFechaEntradaFinal, iIdEntidadUsuario)
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Devuelve un dataset con los documentos en un estado determinado del workflow
    ''' </summary>
    ''' <param name="iEstado"></param>
    ''' <param name="iIdDelegacion"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DameDocumentosEnEstadoWorkFlow(ByVal iEstado As Constantes.EstadosWorkflow, ByVal iIdDelegacion As Number, ByVal sDtFechaEntradaInicial As String, ByVal sDtFechaEntradaFinal As String) As DataSet
        Try
            ' This goes through the six-argument overload, which adds 0 as the user, so there is
            ' no user filter.
            Return DameDocumentosEnEstadoWorkFlow(iEstado, Nothing, Nothing, iIdDelegacion, sDtFechaEntradaInicial, sDtFechaEntradaFinal)
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Devuelve un dataset con los documentos en un estado determinado del workflow
    ''' </summary>
    ''' <param name="iEstado"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DameDocumentosEnEstadoWorkFlow(ByVal iEstado As Constantes.EstadosWorkflow, ByVal sDtFechaEntradaInicial As String, ByVal sDtFechaEntradaFinal As String) As DataSet
        Try
            ' A default Number is passed as the office, the same value the overload with only a
            ' state uses, whose summary says it ignores the user's office.
            Return DameDocumentosEnEstadoWorkFlow(iEstado, Nothing, Nothing, New Number(), sDtFechaEntradaInicial, sDtFechaEntradaFinal)
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Devuelve un dataset con los documentos en un estado determinado del workflow sin tener en cuenta 
    ''' la delegación del usuario.
    ''' </summary>
    ''' <param name="iEstado"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DameDocumentosEnEstadoWorkFlow(ByVal iEstado As Constantes.EstadosWorkflow) As DataSet
        Try
            ' A default Number as the office and 0 as the user leave both office and user
            ' unfiltered, per this method's summary.
            Return DameDocumentosEnEstadoWorkFlow(iEstado, Nothing, Nothing, New Number, "", "", 0)
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Devuelve el numero de documentos en un estado 
    ''' </summary>
    ''' <param name="iEstado">Estado de Workflow</param>
    ''' <param name="iEstadosWorkflowIn">Estados de Workflow que se consideraran</param>
    ''' <param name="iEstadosWorkflowNotIn">Estados de Workflow que no se consideraran</param>
    ''' <param name="iIdDelegacion">Delegación del documento</param>
    ''' <returns>Número de solicitudes</returns>
    ''' <remarks>Esta funcion atiende a los filtros de configuracion
    ''' de cada tipo de servicio para determinar cuantos registros tienen solicitad</remarks>
    Public Function DameNumeroDocumentosEnEstadoWorkFlow(ByVal iEstado As Constantes.EstadosWorkflow, ByVal iEstadosWorkflowIn() As Constantes.EstadosWorkflow, ByVal iEstadosWorkflowNotIn() As Constantes.EstadosWorkflow, ByVal iIdDelegacion As Number, ByVal sDtFechaEntradaInicial As String, ByVal sDtFechaEntradaFinal As String) As Integer
        Try
            ' Passing 0 for the user means the count is not filtered by user.
            Return DameNumeroDocumentosEnEstadoWorkFlow(iEstado, iEstadosWorkflowIn, iEstadosWorkflowNotIn, iIdDelegacion, sDtFechaEntradaInicial, sDtFechaEntradaFinal, 0)
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Devuelve el numero de documentos en un estado 
    ''' </summary>
    ''' <param name="iEstado">Estado de Workflow</param>
    ''' <param name="iEstadosWorkflowIn">Estados de Workflow que se consideraran</param>
    ''' <param name="iEstadosWorkflowNotIn">Estados de Workflow que no se consideraran</param>
    ''' <param name="iIdDelegacion">Delegación del documento</param>
    ''' <returns>Número de solicitudes</returns>
    ''' <remarks>Esta funcion atiende a los filtros de configuracion
    ''' de cada tipo de servicio para determinar cuantos registros tienen solicitad</remarks>
    Public Function DameNumeroDocumentosEnEstadoWorkFlow(ByVal iEstado As Constantes.EstadosWorkflow, ByVal iEstadosWorkflowIn() As Constantes.EstadosWorkflow, ByVal iEstadosWorkflowNotIn() As Constantes.EstadosWorkflow, ByVal iIdDelegacion As Number, ByVal sDtFechaEntradaInicial As String, ByVal sDtFechaEntradaFinal As String, ByVal iIdEntidadUsuario As Integer) As Integer
        Dim dbCmd As System.Data.IDbCommand
        Try
            ' Unlike the list query, this count builder takes the user id in every call, including
            ' the value 0.
            dbCmd = Consultas.dbCmdSelectNumeroEstadosWorkFlowDocumentos(iEstado, iEstadosWorkflowIn, iEstadosWorkflowNotIn, iIdDelegacion, sDtFechaEntradaInicial, sDtFechaEntradaFinal, iIdEntidadUsuario)
            ' The scalar count is converted implicitly to Integer on return.
            DameNumeroDocumentosEnEstadoWorkFlow = Database.item("DBCentral").GetScalarFromQuery(dbCmd)
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Devuelve los documentos cuyo último estado tiene estos estados.
    ''' </summary>
    ''' <param name="iEstado"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DameDocumentosCuyoEstado(ByVal iEstado As Constantes.EstadosDocumento, ByVal iEstadosIn() As Integer, ByVal iEstadosNotIn() As Integer, ByVal sDtFechaEstadoInicial As String, ByVal sDtFechaEstadoFinal As String, ByVal iIdDelegacion As Integer) As DataSet
        Try
            ' Passing -1 as the file id means this overload searches across all files.
            Return DameDocumentosCuyoEstado(-1, iEstado, iEstadosIn, iEstadosNotIn, sDtFechaEstadoInicial, sDtFechaEstadoFinal, iIdDelegacion)
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Devuelve los documentos que en su último estado tienen estos estados.
    ''' </summary>
    ''' <param name="iEstado"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DameDocumentosCuyoEstado(ByVal iEstado As Constantes.EstadosDocumento, ByVal iEstadosIn() As Integer, ByVal iEstadosNotIn() As Integer, ByVal sDtFechaEstadoInicial As String, ByVal sDtFechaEstadoFinal As String) As DataSet
        Try
            ' Passing -1 for both the file id and the office is how this overload omits those two
            ' filters.
            Return DameDocumentosCuyoEstado(-1, iEstado, iEstadosIn, iEstadosNotIn, sDtFechaEstadoInicial, sDtFechaEstadoFinal, -1)
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Devuelve los documentos que en su último estado tienen estos estados.
    ''' </summary>
    ''' <param name="iIdExpediente"></param>
    ''' <param name="iEstado"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DameDocumentosCuyoEstado(ByVal iIdExpediente As Integer, ByVal iEstado As Constantes.EstadosDocumento, ByVal iEstadosIn() As Integer, ByVal iEstadosNotIn() As Integer, ByVal sDtFechaEstadoInicial As String, ByVal sDtFechaEstadoFinal As String) As DataSet
        Try
            ' Passing -1 as the office means the search is limited to one file only.
            Return DameDocumentosCuyoEstado(iIdExpediente, iEstado, iEstadosIn, iEstadosNotIn, sDtFechaEstadoInicial, sDtFechaEstadoFinal, -1)
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Devuelve los documentos cuyo ultimo estado tiene unos estados.
    ''' </summary>
    ''' <param name="iEstado"></param>
    ''' <returns>DatsetDatatable. Señala el estado</returns>
    ''' <remarks>En la tabla se devielven los campos:
    ''' ID_EXPEDIENTE INTEGER
    ''' ID_DOCUMENTO INTEGER
    ''' ID_DELEGACION INTEGER</remarks>
    Public Function DameDocumentosCuyoEstado(ByVal iIdExpediente As Integer, ByVal iEstado As Constantes.EstadosDocumento, ByVal iEstadosIn() As Integer, ByVal iEstadosNotIn() As Integer, ByVal sDtFechaEstadoInicial As String, ByVal sDtFechaEstadoFinal As String, ByVal iIdDelegacion As Integer) As DataSet
        Dim dbCmd As System.Data.IDbCommand
        Try
            Dim dsDocumentos As New DataSet

            ' The office id comes first in this builder call, while this method takes the file id
            ' first. Both are Integer, so swapping them still compiles but filters on the wrong
            ' column.
            dbCmd = Consultas.dbCmdSelectDocumentosCuyoUltimoEstado(iIdDelegacion, iIdExpediente, iEstado, iEstadosIn, iEstadosNotIn, sDtFechaEstadoInicial, sDtFechaEstadoFinal)
            ' This table is named "Documentos", whereas the workflow queries name theirs
            ' "Documento". Code that reads tables by name must use the right one.
            Database.item("DBCentral").GetDataSetFromQuery(dbCmd, dsDocumentos, "Documentos")
            dbCmd.Dispose()
            dbCmd = Nothing

            ' The state type lookup goes in the same DataSet as a second table,
            ' "Estados_Documento".
            dbCmd = Consultas.dbCmdSelectTiposEstadosDocumento()
            Database.item("DBCentral").GetDataSetFromQuery(dbCmd, dsDocumentos, "Estados_Documento")

            Return dsDocumentos
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Devuelve el numero de documentos en un estado 
    ''' </summary>
    ''' <param name="iEstado">Estado de Workflow que se consideraran</param>
    ''' <returns>Número de solicitudes</returns>
    ''' <remarks>Esta funcion atiende a los filtros de configuracion
    ''' de cada tipo de servicio para determinar cuantos documentos estan en un estado workflow</remarks>
    Public Function DameNumeroDocumentosEnEstadoWorkFlow(ByVal iEstado As Constantes.EstadosWorkflow, ByVal iIdDelegacion As Number, ByVal sDtFechaEntradaInicial As String, ByVal sDtFechaEntradaFinal As String, ByVal iIdEntidadUsuario As Integer) As Integer
        Try
            ' Nothing for both state lists keeps only the main workflow state as a filter.
            Return DameNumeroDocumentosEnEstadoWorkFlow(iEstado, Nothing, Nothing, iIdDelegacion, sDtFechaEntradaInicial, sDtFechaEntradaFinal, iIdEntidadUsuario)
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Devuelve el numero de documentos en un estado 
    ''' </summary>
    ''' <param name="iEstado">Estado de Workflow que se consideraran</param>
    ''' <returns>Número de solicitudes</returns>
    ''' <remarks>Esta funcion atiende a los filtros de configuracion
    ''' de cada tipo de servicio para determinar cuantos documentos estan en un estado workflow</remarks>
    Public Function DameNumeroDocumentosEnEstadoWorkFlow(ByVal iEstado As Constantes.EstadosWorkflow, ByVal iIdDelegacion As Number, ByVal sDtFechaEntradaInicial As String, ByVal sDtFechaEntradaFinal As String) As Integer
        Try
            ' This goes through the six-argument overload, which adds 0 as the user.
            Return DameNumeroDocumentosEnEstadoWorkFlow(iEstado, Nothing, Nothing, iIdDelegacion, sDtFechaEntradaInicial, sDtFechaEntradaFinal)
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Devuelve el numero de documentos en un estado 
    ''' </summary>
    ''' <param name="iEstado">Estado de Workflow que se consideraran</param>
    ''' <returns>Número de solicitudes</returns>
    ''' <remarks>Esta funcion atiende a los filtros de configuracion
    ''' de cada tipo de servicio para determinar cuantos documentos estan en un estado workflow</remarks>
    Public Function DameNumeroDocumentosEnEstadoWorkFlow(ByVal iEstado As Constantes.EstadosWorkflow, ByVal iIdDelegacion As Number) As Integer
        Try
            ' Empty date strings are passed straight through, with no end-date shift in this path.
            Return DameNumeroDocumentosEnEstadoWorkFlow(iEstado, Nothing, Nothing, iIdDelegacion, "", "")
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Devuelve el numero de documentos en un estado 
    ''' </summary>
    ''' <param name="iEstado">Estado de Workflow que se consideraran</param>
    ''' <returns>Número de solicitudes</returns>
    ''' <remarks>Esta funcion atiende a los filtros de configuracion
    ''' de cada tipo de servicio para determinar cuantos documentos estan en un estado workflow</remarks>
    Public Function DameNumeroDocumentosEnEstadoWorkFlow(ByVal iEstado As Constantes.EstadosWorkflow, ByVal sDtFechaEntradaInicial As String, ByVal sDtFechaEntradaFinal As String) As Integer
        Dim dbCmd As System.Data.IDbCommand
        Try
            ' A default Number as the office and 0 as the user are applied further down the chain.
            Return DameNumeroDocumentosEnEstadoWorkFlow(iEstado, Nothing, Nothing, New Number, sDtFechaEntradaInicial, sDtFechaEntradaFinal)
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Devuelve el numero de documentos en un estado 
    ''' </summary>
    ''' <param name="iEstado">Estado de Workflow que se consideraran</param>
    ''' <returns>Número de solicitudes</returns>
    ''' <remarks>Esta funcion atiende a los filtros de configuracion
    ''' de cada tipo de servicio para determinar cuantos documentos estan en un estado workflow</remarks>
    Public Function DameNumeroDocumentosEnEstadoWorkFlow(ByVal iEstado As Constantes.EstadosWorkflow) As Integer
        Dim dbCmd As System.Data.IDbCommand
        Try
            ' All filters except the state are left at their default values.
            Return DameNumeroDocumentosEnEstadoWorkFlow(iEstado, Nothing, Nothing, New Number, "", "")
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Devuelve el numero de documentos que se encuentras en un estado final del workflow
    ''' </summary>
    ''' <param name="iEstado">Estado de Workflow que se consideraran</param>
    ''' <returns>Número de solicitudes</returns>
    ''' <remarks>Esta funcion es como las anteriores pero solo considera  los ultimos estados workflow</remarks>
    Public Function DameNumeroDocumentosEnEstadoFinalWorkFlow(ByVal iEstado As Constantes.EstadosWorkflow, ByVal iIdDelegacion As Number, ByVal iIdEntidadUsuario As Integer) As Integer
        Try
            ' Empty date strings are passed to the full overload while the office and user are
            ' kept.
            Return DameNumeroDocumentosEnEstadoFinalWorkFlow(iEstado, iIdDelegacion, "", "", iIdEntidadUsuario)
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Devuelve el numero de documentos que se encuentras en un estado final del workflow
    ''' </summary>
    ''' <param name="iEstado">Estado de Workflow que se consideraran</param>
    ''' <returns>Número de solicitudes</returns>
    ''' <remarks>Esta funcion es como las anteriores pero solo considera  los ultimos estados workflow</remarks>
    Public Function DameNumeroDocumentosEnEstadoFinalWorkFlow(ByVal iEstado As Constantes.EstadosWorkflow, ByVal iIdDelegacion As Number, ByVal sDtFechaEntradaInicial As String, ByVal sDtFechaEntradaFinal As String, ByVal iIdEntidadUsuario As Integer) As Integer
        Dim dbCmd As System.Data.IDbCommand
        Try
            ' This builder counts only final workflow states, so its total can differ from the
            ' general count for the same state.
            dbCmd = Consultas.dbCmdSelectNumeroEstadosFinalesWorkFlowDocumentos(iEstado, iIdDelegacion, sDtFechaEntradaInicial, sDtFechaEntradaFinal, iIdEntidadUsuario)
            ' The scalar count is converted implicitly to Integer on return.
            DameNumeroDocumentosEnEstadoFinalWorkFlow = Database.item("DBCentral").GetScalarFromQuery(dbCmd)
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Devuelve el numero de documentos que se encuentras en un estado final del workflow
    ''' </summary>
    ''' <param name="iEstado">Estado de Workflow que se consideraran</param>
    ''' <returns>Número de solicitudes</returns>
    ''' <remarks>Esta funcion es como las anteriores pero solo considera  los ultimos estados workflow</remarks>
    Public Function DameNumeroDocumentosEnEstadoFinalWorkFlow(ByVal iEstado As Constantes.EstadosWorkflow, ByVal sDtFechaEntradaInicial As String, ByVal sDtFechaEntradaFinal As String) As Integer
        Dim dbCmd As System.Data.IDbCommand
        Try
            ' Passing 0 for the user and a default Number for the office leaves only the state and
            ' dates as filters.
            Return DameNumeroDocumentosEnEstadoFinalWorkFlow(iEstado, New Number, sDtFechaEntradaInicial, sDtFechaEntradaFinal, 0)
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Dice si un documento tiene en workflow todos los estados activos.
    ''' </summary>
    ''' <param name="iIdExpediente"></param>
    ''' <param name="iIdDocumento"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function TieneTodosLosEstadosActivosEnWorkflow(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Boolean
        Dim id As System.Data.IDbCommand
        Try
            Dim li As Integer


            ' The query takes the file id and the document id together, so both are needed to
            ' identify one document.
            id = Consultas.dbCmdSelectWorkFlowProcesosObjetosActivo(iIdExpediente, iIdDocumento)
            li = Database.item("DBCentral").GetScalarFromQuery(id)
            ' The result is True only when the scalar is exactly 1. Any other value, such as 0 or
            ' 2, gives False.
            TieneTodosLosEstadosActivosEnWorkflow = (li = 1)
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            ' The file and document ids are written with the error so the failing document can be
            ' traced from the log alone.
            Log.Server.LogServer.SaveErrorInLogFile(ex, {iIdExpediente.ToString, iIdDocumento.ToString})
            Throw New Log.LogSavedException
        Finally
            If id IsNot Nothing Then id.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Devuelve si el 'último' estado del documento es el este.
    ''' </summary>
    ''' <param name="iIdExpediente"></param>
    ''' <param name="iIdDocumento"></param>
    ''' <param name="iEstado"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ComprobarEstados(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iEstado As Constantes.EstadosDocumento) As Boolean
        Try
            ' The single state is wrapped in a one-element array, so it follows the same rules as
            ' the overload that checks a list of states.
            Return ComprobarEstados(iIdExpediente, iIdDocumento, {iEstado})
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function
#End Region

End Class
