' Tasks are listed, created and deleted through the ComandosFichas helpers on DBCentral. GetTareas
' builds its WHERE clause with the same Filtro pattern as the SGC incidences, numbering value
' markers as it goes. InsertarTarea first reads the next free Id_Tarea, then hands every value to
' dbCmdInsertTareas, with TareaNumero turning -1 ids into empty Number values. Each public method
' logs unexpected errors once and rethrows them as LogSavedException.
Imports Generic.Log
Imports Generic
Imports Generic.ServiceComponents

''' <summary>
''' The tasks (table Tareas) that EvlaRex's tasks screen (028 FormTareas) lists, registers and deletes;
''' a task is written by Consultas.dbCmdInsertTareas. An id of -1 means none.
''' </summary>
Partial Public Class Persona

    ''' <summary>
    ''' The tasks that pass every filter given (-1, "" or Nothing: no filter), by Id_Tarea. The dates
    ''' bound the task's start day: from sdtFechaInicial to sdtFechaFinal, both days included.
    ''' </summary>
    Public Function GetTareas(ByVal iIdEstado As Integer, ByVal iIdEntidad As Integer, ByVal iIdUsuario As Integer, ByVal iIdColegiado As Integer, _
                              ByVal iIdTipo As Integer, ByVal iIdAmbito As Integer, ByVal sAsunto As String, ByVal sDescripcion As String, _
                              ByVal sExpedienteCodigo As String, ByVal iIdDocumento As Integer, ByVal sdtFechaInicial As String, ByVal sdtFechaFinal As String) As DataSet
        Dim dSet As New DataSet
        Dim sWhere As New System.Text.StringBuilder
        Dim aoValores As New List(Of Object)
        Try
            ' Each filter appends its condition with the marker numbered by the values already
            ' stored, then stores its value, so marker n always matches aoValores(n).
            Dim Filtro = Sub(sCondicion As String, oValor As Object)
                             sWhere.Append(If(sWhere.Length = 0, " WHERE ", " AND ")).Append(String.Format(sCondicion, "{" & aoValores.Count & "}"))
                             aoValores.Add(oValor)
                         End Sub
            If iIdEstado <> -1 Then Filtro("Id_Estado = {0}", iIdEstado)
            If iIdEntidad <> -1 Then Filtro("Id_Entidad = {0}", iIdEntidad)
            If iIdUsuario <> -1 Then Filtro("Id_Usuario = {0}", iIdUsuario)
            If iIdColegiado <> -1 Then Filtro("Id_Colegiado = {0}", iIdColegiado)
            If iIdTipo <> -1 Then Filtro("Id_Tipo = {0}", iIdTipo)
            If iIdAmbito <> -1 Then Filtro("Id_Ambito = {0}", iIdAmbito)
            If Not String.IsNullOrEmpty(sAsunto) Then Filtro("Asunto LIKE {0}", "%" & sAsunto & "%")
            If Not String.IsNullOrEmpty(sDescripcion) Then Filtro("Descripcion LIKE {0}", "%" & sDescripcion & "%")
            If Not String.IsNullOrEmpty(sExpedienteCodigo) Then Filtro("Expediente_Codigo = {0}", sExpedienteCodigo)
            If iIdDocumento <> -1 Then Filtro("Id_Documento = {0}", iIdDocumento)
            ' .Date drops the time, so the range starts at midnight of the first day.
            If Not String.IsNullOrEmpty(sdtFechaInicial) Then Filtro("Fecha_Inicial >= {0}", CDate(sdtFechaInicial).Date)
            ' The day after the final date, with "<", takes in the whole final day. A range from
            ' day D to day E covers D 00:00 up to, but not including, midnight that starts the day
            ' after E.
            If Not String.IsNullOrEmpty(sdtFechaFinal) Then Filtro("Fecha_Inicial < {0}", CDate(sdtFechaFinal).Date.AddDays(1))
            ' Expediente_Codigo is filtered as a column of Tareas itself, with no join. With no
            ' filters, every task is returned.
            Leer(dSet, "Tareas", "SELECT Id_Tarea, Id_Estado, Asunto, Descripcion, Id_Entidad, Id_Colegiado, Id_Usuario, Fecha_Inicial, Fecha_Final, " & _
                                 "Prioridad, Id_Tipo, Id_Ambito, Expediente_Codigo, Id_Documento, Duracion FROM Tareas" & sWhere.ToString() & " ORDER BY Id_Tarea", aoValores.ToArray())
            Return dSet
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex, sAsunto)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>Registers a new task for the entity iIdEntidad, created by the user iIdUsuario; returns its id.</summary>
    Public Function InsertarTarea(ByVal iIdEntidad As Integer, ByVal iIdColegiado As Integer, ByVal iIdUsuario As Integer, ByVal sAsunto As String, _
                                  ByVal sDescripcion As String, ByVal dtFechaInicial As Date, ByVal dtFechaFinal As Date, ByVal iIdEstado As Integer, _
                                  ByVal iIdTipo As Integer, ByVal iIdAmbito As Integer, ByVal sExpedienteCodigo As String, ByVal iIdDocumento As Integer, _
                                  ByVal sUsuario As String) As Integer
        Dim iIdTarea As Integer
        Try
            ' The next id is MAX + 1, or 1 on an empty table, and it is read before the insert
            ' command runs.
            iIdTarea = CInt(Escalar("SELECT COALESCE(MAX(Id_Tarea), 0) + 1 FROM Tareas"))
            ' Arguments go by position. The two New Number() values fill those slots empty, and
            ' iIdEstado is passed as it is, without TareaNumero, so -1 stays -1 there.
            Ejecutar(dbCmdInsertTareas(iIdTarea, iIdEntidad, TareaNumero(iIdColegiado), TareaNumero(iIdUsuario), sAsunto, sDescripcion, dtFechaInicial, dtFechaFinal, _
                                       iIdEstado, New Number(), TareaNumero(iIdTipo), TareaNumero(iIdAmbito), sExpedienteCodigo, TareaNumero(iIdDocumento), New Number(), sUsuario))
            Return iIdTarea
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex, sAsunto)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>Deletes the task.</summary>
    Public Sub EliminarTarea(ByVal iIdTarea As Integer)
        Try
            ' An id with no task deletes no rows.
            Ejecutar(Comando("DELETE FROM Tareas WHERE Id_Tarea = {0}", iIdTarea))
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex, iIdTarea)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>-1 (none chosen) goes to the database as NULL.</summary>
    Private Shared Function TareaNumero(ByVal iId As Integer) As Number
        If iId = -1 Then Return New Number()
        ' This relies on an implicit conversion from Integer to Number.
        Return iId
    End Function

End Class
