' Builds the argument array for a dynamically invoked workflow method. A caller creates it with
' the parameter source (condition or action), the method id and a value id, then calls
' ConstructParamArrayWithObject. That call puts the fixed arguments first, optionally the
' transaction and then the object id, and has oConstructParamArray append the stored parameter
' values. These come from the query built by dbCmdSelectParameters, read into a DataSet and copied
' in Orden order. Failures are logged once and raised as LogSavedException.
Imports System.Text
Imports Generic.Databases
Imports Generic.Log

Public Class ParamMethodConstructor

    Public Enum SourceParameter
        ParameterCondition = 0
        ParameterAction = 1
    End Enum

    Public ValueSourceParameter As SourceParameter
    Public MethodId As Integer
    ''' <summary>
    ''' Transition id for conditions, process id for actions; the query's WHERE clause uses it to
    ''' pick the stored values.
    ''' </summary>
    Public ValueId As Integer

    Public Sub New(eValueSourceParameter As SourceParameter, iMethodId As Integer, iValueId As Integer)
        ValueSourceParameter = eValueSourceParameter
        MethodId = iMethodId
        ValueId = iValueId
    End Sub

    Public Function ConstructParamArrayWithObject(ByVal dbTrans As IDbTransaction,
                                                  ByRef iIdObject As Integer) As Object
        ' Upper bound 1 gives two slots: index 0 holds the transaction and index 1 the object id,
        ' with stored values after them.
        Dim oParameters(1) As Object
        Try
            oParameters(0) = dbTrans
            oParameters(1) = iIdObject
            ' Passed ByRef because ReDim Preserve there replaces the array with a larger one, so
            ' this local ends up holding the grown array.
            oConstructParamArray(oParameters)
        Catch olse As LogSavedException
            Throw olse
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
        Return oParameters
    End Function

    Public Function ConstructParamArrayWithObject(ByRef iIdObject As Integer) As Object
        ' Variant without a transaction: one slot for the object id, so stored values start at
        ' index 1.
        Dim oParameters(0) As Object
        Try
            oParameters(0) = iIdObject
            oConstructParamArray(oParameters)
        Catch olse As LogSavedException
            Throw olse
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
        Return oParameters
    End Function

    Private Function dbCmdSelectParameters(ByVal iValueSourceParameter As SourceParameter,
                                           ByVal iMethodId As Integer,
                                           ByVal iValueId As Integer) As IDbCommand
        Dim dbCmd As IDbCommand = Nothing
        Dim sbQuery As StringBuilder
        Try
            ' 7 is only the initial capacity; the builder grows as the appends need.
            sbQuery = New StringBuilder(7)
            ' Both branches join the value table to the method-parameter table on Id_Parametro and
            ' Id_Metodo. They filter by method id and value id and sort by Orden, so row order is
            ' argument order. Ids are written through the configured provider's
            ' QueryLiteral.FromNumber.
            If iValueSourceParameter = SourceParameter.ParameterAction Then
                sbQuery.Append("SELECT WORKFLOW_Valores_Parametros_Acciones.Valor, LLAMADAS_DINAMICAS_Parametros_Codigo_Fuente.Orden")
                sbQuery.Append(" FROM WORKFLOW_Valores_Parametros_Acciones, LLAMADAS_DINAMICAS_Parametros_Codigo_Fuente")
                sbQuery.Append(" WHERE WORKFLOW_Valores_Parametros_Acciones.Id_Metodo = " & Database.Item(WorkFlowEngine.dbProvider).QueryLiteral.FromNumber(iMethodId))
                sbQuery.Append(" AND WORKFLOW_Valores_Parametros_Acciones.Id_Proceso = " & Database.Item(WorkFlowEngine.dbProvider).QueryLiteral.FromNumber(iValueId))
                sbQuery.Append(" AND WORKFLOW_Valores_Parametros_Acciones.Id_Parametro = LLAMADAS_DINAMICAS_Parametros_Codigo_Fuente.Id_Parametro")
                sbQuery.Append(" AND WORKFLOW_Valores_Parametros_Acciones.Id_Metodo = LLAMADAS_DINAMICAS_Parametros_Codigo_Fuente.Id_Metodo")
                sbQuery.Append(" ORDER BY LLAMADAS_DINAMICAS_Parametros_Codigo_Fuente.Orden")
            ElseIf iValueSourceParameter = SourceParameter.ParameterCondition Then
                sbQuery.Append("SELECT WORKFLOW_Valores_Parametros_Condiciones.Valor, LLAMADAS_DINAMICAS_Parametros_Codigo_Fuente.Orden")
                sbQuery.Append(" FROM WORKFLOW_Valores_Parametros_Condiciones, LLAMADAS_DINAMICAS_Parametros_Codigo_Fuente")
                sbQuery.Append(" WHERE WORKFLOW_Valores_Parametros_Condiciones.Id_Metodo = " & Database.Item(WorkFlowEngine.dbProvider).QueryLiteral.FromNumber(iMethodId))
                sbQuery.Append(" AND WORKFLOW_Valores_Parametros_Condiciones.Id_Transicion = " & Database.Item(WorkFlowEngine.dbProvider).QueryLiteral.FromNumber(iValueId))
                sbQuery.Append(" AND WORKFLOW_Valores_Parametros_Condiciones.Id_Parametro = LLAMADAS_DINAMICAS_Parametros_Codigo_Fuente.Id_Parametro")
                sbQuery.Append(" AND WORKFLOW_Valores_Parametros_Condiciones.Id_Metodo = LLAMADAS_DINAMICAS_Parametros_Codigo_Fuente.Id_Metodo")
                sbQuery.Append(" ORDER BY LLAMADAS_DINAMICAS_Parametros_Codigo_Fuente.Orden")
            End If
            dbCmd = Database.Item(WorkFlowEngine.dbProvider).NewCommand(sbQuery.ToString())
        Catch olse As LogSavedException
            Throw olse
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            Server.LogServer.SaveErrorInLogFile(ex, New String() {CStr(iValueSourceParameter), CStr(iMethodId), CStr(iValueId)})
            Throw New LogSavedException()
        Finally
            sbQuery = Nothing
        End Try
        Return dbCmd
    End Function

    Private Sub oConstructParamArray(ByRef oParameters() As Object)
        Dim dbCmd As IDbCommand = Nothing
        Dim dsParameters As DataSet = Nothing
        Dim oRow As DataRow
        Dim iIndex As Integer
        Dim oValue As Object
        Try
            dbCmd = dbCmdSelectParameters(ValueSourceParameter, MethodId, ValueId)
            dsParameters = New DataSet()
            ' The filled table is named after the source's parameter-value table, and later steps
            ' read it as Tables(0).
            If Not dbCmd Is Nothing AndAlso ValueSourceParameter = SourceParameter.ParameterCondition Then
                Database.Item(WorkFlowEngine.dbProvider).GetDataSetFromQuery(dbCmd, dsParameters, DBConstants.TABLE_WORKFLOW_CONDITIONS_PARAMETERS_VALUES)
            ElseIf Not dbCmd Is Nothing AndAlso ValueSourceParameter = SourceParameter.ParameterAction Then
                Database.Item(WorkFlowEngine.dbProvider).GetDataSetFromQuery(dbCmd, dsParameters, DBConstants.TABLE_WORKFLOW_ACTIONS_PARAMETERS_VALUES)
            End If
        Catch olse As LogSavedException
            Throw olse
        Catch ex As Exception
            If Not dsParameters Is Nothing Then
                dsParameters.Dispose()
                dsParameters = Nothing
            End If
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try

        Try
            ' Counts the fixed arguments already present (2 or 1). A Nothing array throws here and
            ' counts as 0.
            iIndex = oParameters.Length
        Catch olse As LogSavedException
            Throw olse
        Catch ex As Exception
            iIndex = 0
        End Try

        Try
            ' Keeps the existing slots and adds one per row. With 2 fixed slots and 3 rows, the
            ' upper bound is 3 - 1 + 2 = 4, giving 5 slots; with no rows the size is unchanged. If
            ' no table was filled, Tables(0) throws and is logged below.
            ReDim Preserve oParameters(dsParameters.Tables(0).Rows.Count - 1 + iIndex)
            For Each oRow In dsParameters.Tables(0).Rows
                ' Only the first column, Valor, is copied, as the query returned it.
                oValue = oRow.ItemArray(0)
                oParameters(iIndex) = oValue
                iIndex += 1
            Next
        Catch olse As LogSavedException
            Throw olse
        Catch ex As Exception
            ' Because oParameters is ByRef, the caller's array is cleared too before the exception
            ' leaves.
            oParameters = Nothing
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If Not dsParameters Is Nothing Then
                dsParameters.Dispose()
                dsParameters = Nothing
            End If
        End Try
    End Sub
End Class
