' Incidences are read with Leer and written as lists of commands that Ejecutar runs in one
' transaction, all against DBCentral through the ComandosFichas helpers. Each query is text with
' {0}, {1}... markers whose values travel separately, so Comando can turn them into parameters.
' Writes always put the main incidence command first and then the commands from
' SGCComandosAccionesUsuarios, which delete and re-insert the incidence's actions and users. SGCId
' and SGCFecha turn the form's "nothing chosen" values (-1, empty date text) into database NULLs
' before they reach Comando.
Imports Generic.Log
Imports Generic
Imports Generic.Databases

''' <summary>
''' The quality system's incidences (SGC) that FormGC lists and FormGCEdicion edits: tables SGC_Incidencias,
''' SGC_Incidencias_Acciones, SGC_Incidencias_Usuarios and the Tipos_SGC_* lists. An id of -1 means none.
''' </summary>
Partial Public Class Persona

    ''' <summary>
    ''' The LEFT JOIN keeps incidences that have no expediente; for those, Expediente_Codigo comes
    ''' back NULL. The list and the single read share this text, so both return the same columns in
    ''' the same order.
    ''' </summary>
    Private Const SGC_SELECT_INCIDENCIAS As String = _
        "SELECT i.Id_Incidencia, i.Id_Usuario_Apertura, i.Id_Usuario_Actual, i.Id_Usuario_Cierre, i.Id_Usuario_Revisor, i.Fecha_Inicio, i.Fecha_Fin, " & _
        "i.Id_Colegiado, i.Id_Expediente, i.Id_Documento, i.Id_Tipo_Deteccion, i.Id_Ambito, i.Id_Proceso, i.Id_Estado, i.Id_Estado_Resolucion, i.Id_Prioridad, " & _
        "i.Id_Objeto_Unico_Avisable, i.Descripcion, i.Causas, i.Comunicado_Solucion, i.Observaciones, i.Eficaz, i.Nc_Relacionada, e.Expediente_Codigo " & _
        "FROM SGC_Incidencias i LEFT JOIN Expedientes e ON e.Id_Expediente = i.Id_Expediente"

    ''' <summary>The incidences that pass every filter given (-1, "" or Nothing: no filter), in the column order FormGC's grid uses.</summary>
    Public Function SGCGetIncidencias(ByVal iIdIncidencia As Integer, ByVal iIdUsuarioActual As Integer, ByVal iIdUsuarioApertura As Integer, ByVal iIdUsuarioCierre As Integer, _
                                      ByVal iIdUsuarioRevisor As Integer, ByVal iIdColegiado As Integer, ByVal sCodExpediente As String, ByVal iIdDocumento As Integer, _
                                      ByVal iIdTipoDeteccion As Integer, ByVal iIdAmbito As Integer, ByVal iIdProceso As Integer, ByVal iIdEstado As Integer, _
                                      ByVal iIdEstadoResolucion As Integer, ByVal iIdPrioridad As Integer, ByVal sDescripcion As String, ByVal sCausas As String, _
                                      ByVal sComunicadoSolucion As String, ByVal sObservaciones As String, ByVal sdtFechaInicial As String, ByVal sdtFechaFinal As String, _
                                      ByVal sdtFechaFinDesde As String, ByVal sdtFechaFinHasta As String, ByVal iEficaz As Integer, ByVal sNCRelacionada As String) As DataSet
        ' dSet, sWhere and aoValores live outside Try because the Filtro lambda captures sWhere
        ' and aoValores.
        Dim dSet As New DataSet
        Dim sWhere As New System.Text.StringBuilder
        Dim aoValores As New List(Of Object)
        Try
            ' Each call adds " WHERE " the first time and " AND " after that. It replaces the
            ' condition's {0} with a marker numbered by how many values are already stored, then
            ' stores the value, so marker n always matches aoValores(n). With iIdIncidencia = 5
            ' and sDescripcion = "fuga", the result is " WHERE i.Id_Incidencia = {0} AND
            ' i.Descripcion LIKE {1}" with values {5, "%fuga%"}. Comando later turns those markers
            ' into parameters.
            Dim Filtro = Sub(sCondicion As String, oValor As Object)
                             sWhere.Append(If(sWhere.Length = 0, " WHERE ", " AND ")).Append(String.Format(sCondicion, "{" & aoValores.Count & "}"))
                             aoValores.Add(oValor)
                         End Sub
            If iIdIncidencia <> -1 Then Filtro("i.Id_Incidencia = {0}", iIdIncidencia)
            If iIdUsuarioActual <> -1 Then Filtro("i.Id_Usuario_Actual = {0}", iIdUsuarioActual)
            If iIdUsuarioApertura <> -1 Then Filtro("i.Id_Usuario_Apertura = {0}", iIdUsuarioApertura)
            If iIdUsuarioCierre <> -1 Then Filtro("i.Id_Usuario_Cierre = {0}", iIdUsuarioCierre)
            If iIdUsuarioRevisor <> -1 Then Filtro("i.Id_Usuario_Revisor = {0}", iIdUsuarioRevisor)
            If iIdColegiado <> -1 Then Filtro("i.Id_Colegiado = {0}", iIdColegiado)
            ' The expediente is matched by its code through the joined Expedientes row, not by
            ' Id_Expediente.
            If Not String.IsNullOrEmpty(sCodExpediente) Then Filtro("e.Expediente_Codigo = {0}", sCodExpediente)
            If iIdDocumento <> -1 Then Filtro("i.Id_Documento = {0}", iIdDocumento)
            If iIdTipoDeteccion <> -1 Then Filtro("i.Id_Tipo_Deteccion = {0}", iIdTipoDeteccion)
            If iIdAmbito <> -1 Then Filtro("i.Id_Ambito = {0}", iIdAmbito)
            If iIdProceso <> -1 Then Filtro("i.Id_Proceso = {0}", iIdProceso)
            If iIdEstado <> -1 Then Filtro("i.Id_Estado = {0}", iIdEstado)
            If iIdEstadoResolucion <> -1 Then Filtro("i.Id_Estado_Resolucion = {0}", iIdEstadoResolucion)
            If iIdPrioridad <> -1 Then Filtro("i.Id_Prioridad = {0}", iIdPrioridad)
            ' The text is wrapped in % on both sides, so any row whose column contains it matches.
            If Not String.IsNullOrEmpty(sDescripcion) Then Filtro("i.Descripcion LIKE {0}", "%" & sDescripcion & "%")
            If Not String.IsNullOrEmpty(sCausas) Then Filtro("i.Causas LIKE {0}", "%" & sCausas & "%")
            If Not String.IsNullOrEmpty(sComunicadoSolucion) Then Filtro("i.Comunicado_Solucion LIKE {0}", "%" & sComunicadoSolucion & "%")
            If Not String.IsNullOrEmpty(sObservaciones) Then Filtro("i.Observaciones LIKE {0}", "%" & sObservaciones & "%")
            ' CDate parses the text with the current culture, and text it cannot read throws,
            ' which is logged below. These bounds are compared as full date-times on Fecha_Inicio.
            If Not String.IsNullOrEmpty(sdtFechaInicial) Then Filtro("i.Fecha_Inicio >= {0}", CDate(sdtFechaInicial))
            If Not String.IsNullOrEmpty(sdtFechaFinal) Then Filtro("i.Fecha_Inicio <= {0}", CDate(sdtFechaFinal))
            ' This range is on Fecha_Fin, separate from the Fecha_Inicio range above. Rows with a
            ' NULL Fecha_Fin never pass it.
            If Not String.IsNullOrEmpty(sdtFechaFinDesde) Then Filtro("i.Fecha_Fin >= {0}", CDate(sdtFechaFinDesde))
            If Not String.IsNullOrEmpty(sdtFechaFinHasta) Then Filtro("i.Fecha_Fin <= {0}", CDate(sdtFechaFinHasta))
            ' -1 means no filter; any other value is compared as it is.
            If iEficaz <> -1 Then Filtro("i.Eficaz = {0}", iEficaz)
            If Not String.IsNullOrEmpty(sNCRelacionada) Then Filtro("i.Nc_Relacionada LIKE {0}", "%" & sNCRelacionada & "%")
            ' With no filters, sWhere is empty and every incidence is returned. The array fills
            ' Comando's ParamArray in marker order.
            Leer(dSet, "SGC_Incidencias", SGC_SELECT_INCIDENCIAS & sWhere.ToString() & " ORDER BY i.Id_Incidencia", aoValores.ToArray())
            Return dSet
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex, iIdIncidencia)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>The incidence (first table), its actions and its responsible users; for -1, the three tables empty.</summary>
    Public Function SGCGetIncidenciasAccionesUsuarios(ByVal iIdIncidencia As Integer) As DataSet
        Dim dSet As New DataSet
        Try
            ' This reads only the incidence row. The two helpers return their own DataSets, and
            ' Merge adds their tables by name, so the result holds three tables.
            Leer(dSet, "SGC_Incidencias", SGC_SELECT_INCIDENCIAS & " WHERE i.Id_Incidencia = {0}", iIdIncidencia)
            dSet.Merge(SGCGetAccionesIncidencia(iIdIncidencia))
            dSet.Merge(SGCGetUsuariosIncidencia(iIdIncidencia))
            Return dSet
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex, iIdIncidencia)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>The actions of the incidence, in the column order of FormGCEdicion's ColumnasAcciones.</summary>
    Public Function SGCGetAccionesIncidencia(ByVal iIdIncidencia As Integer) As DataSet
        Dim dSet As New DataSet
        ' This method has no Try of its own. A database error reaches the caller unlogged unless
        ' the caller, such as SGCGetIncidenciasAccionesUsuarios, logs it.
        Leer(dSet, "SGC_Incidencias_Acciones", "SELECT Id_Incidencia, Id_Accion, Accion, Id_Usuario_Responsable, Fecha_Inicio, Fecha_Fin, Motivo_Baja, Duracion " & _
             "FROM SGC_Incidencias_Acciones WHERE Id_Incidencia = {0} ORDER BY Id_Accion", iIdIncidencia)
        Return dSet
    End Function

    ''' <summary>The responsible users of the incidence, in the column order of ColumnasUsuariosInc.</summary>
    Public Function SGCGetUsuariosIncidencia(ByVal iIdIncidencia As Integer) As DataSet
        Dim dSet As New DataSet
        Leer(dSet, "SGC_Incidencias_Usuarios", "SELECT Id_Incidencia, Id_Usuario, Fecha_Inicio, Fecha_Fin FROM SGC_Incidencias_Usuarios " & _
             "WHERE Id_Incidencia = {0} ORDER BY Fecha_Inicio", iIdIncidencia)
        Return dSet
    End Function

    ''' <summary>The lists of states, resolution states, detection types, scopes, priorities and processes in the language.</summary>
    Public Function SGCgetTiposIncidencias(ByVal iIdIdioma As Integer) As DataSet
        Dim dSet As New DataSet
        ' Each pair is a table name and its id column. The names come from this fixed list and go
        ' straight into the SQL; only the language is a parameter. The result has six tables, each
        ' named after its source table.
        For Each asTipo As String() In New String()() {New String() {"Tipos_SGC_Estados", "Id_Estado"}, New String() {"Tipos_SGC_Estados_Resolucion", "Id_Estado_Resolucion"}, _
                                                         New String() {"Tipos_SGC_Deteccion", "Id_Tipo_Deteccion"}, New String() {"Tipos_SGC_Ambitos", "Id_Ambito"}, _
                                                         New String() {"Tipos_SGC_Prioridades", "Id_Prioridad"}, New String() {"Tipos_SGC_Procesos", "Id_Proceso"}}
            Leer(dSet, asTipo(0), "SELECT " & asTipo(1) & ", Descripcion FROM " & asTipo(0) & " WHERE Id_Idioma = {0} ORDER BY " & asTipo(1), iIdIdioma)
        Next
        Return dSet
    End Function

    ''' <summary>Registers a new incidence with the actions and users of dSet; returns its id, the code given when it is one (a positive number), else the next.</summary>
    Public Function SGCInsertarIncidencia(ByVal sCodigoIncidencia As String, ByVal iIdUsuarioApertura As Integer, ByVal iIdUsuarioActual As Integer, ByVal iIdUsuarioCierre As Integer, _
                                          ByVal iIdUsuarioRevisor As Integer, ByVal iIdColegiado As Integer, ByVal sCodExpediente As String, ByVal iIdDocumento As Integer, _
                                          ByVal iIdTipoDeteccion As Integer, ByVal iIdAmbito As Integer, ByVal iIdProceso As Integer, ByVal iIdEstado As Integer, _
                                          ByVal iIdEstadoResolucion As Integer, ByVal iIdPrioridad As Integer, ByVal sDescripcion As String, ByVal sCausas As String, _
                                          ByVal sComunicadoSolucion As String, ByVal sObservaciones As String, ByVal sFechaApertura As String, ByVal sFechaCierre As String, _
                                          ByVal bEficaz As Byte, ByVal sNCRelacionada As String, ByVal dSet As DataSet, ByVal sUsuario As String) As Integer
        Dim iIdIncidencia As Integer
        Dim dbCmds As New List(Of IDbCommand)
        Try
            ' "12" gives id 12. "0", "-3", "" or "abc" fail the test and take MAX + 1 instead; on
            ' an empty table, COALESCE turns the NULL MAX into 0, giving 1. The next id is read
            ' before Ejecutar opens its transaction.
            If IsNumeric(sCodigoIncidencia) AndAlso CInt(sCodigoIncidencia) > 0 Then
                iIdIncidencia = CInt(sCodigoIncidencia)
            Else
                iIdIncidencia = CInt(Escalar("SELECT COALESCE(MAX(Id_Incidencia), 0) + 1 FROM SGC_Incidencias"))
            End If
            ' The values must follow marker order {0}..{23}. The subquery turns the expediente
            ' code into its id; if no expediente has that code, the column is NULL. Nothing values
            ' become DBNull in Comando. The opening date goes into Fecha_Inicio and the closing
            ' date into Fecha_Fin.
            dbCmds.Add(Comando("INSERT INTO SGC_Incidencias (Id_Incidencia, Id_Usuario_Apertura, Id_Usuario_Actual, Id_Usuario_Cierre, Id_Usuario_Revisor, Fecha_Inicio, Fecha_Fin, " & _
                               "Id_Colegiado, Id_Expediente, Id_Documento, Id_Tipo_Deteccion, Id_Ambito, Id_Proceso, Id_Estado, Id_Estado_Resolucion, Id_Prioridad, Descripcion, Causas, " & _
                               "Comunicado_Solucion, Observaciones, Eficaz, Nc_Relacionada, Ultima_Modificacion_Usuario, Ultima_Modificacion_Fecha) VALUES ({0}, {1}, {2}, {3}, {4}, {5}, {6}, {7}, " & _
                               "(SELECT Id_Expediente FROM Expedientes WHERE Expediente_Codigo = {8}), {9}, {10}, {11}, {12}, {13}, {14}, {15}, {16}, {17}, {18}, {19}, {20}, {21}, {22}, {23})", _
                               iIdIncidencia, SGCId(iIdUsuarioApertura), SGCId(iIdUsuarioActual), SGCId(iIdUsuarioCierre), SGCId(iIdUsuarioRevisor), SGCFecha(sFechaApertura), SGCFecha(sFechaCierre), _
                               SGCId(iIdColegiado), sCodExpediente, SGCId(iIdDocumento), SGCId(iIdTipoDeteccion), SGCId(iIdAmbito), SGCId(iIdProceso), SGCId(iIdEstado), SGCId(iIdEstadoResolucion), _
                               SGCId(iIdPrioridad), sDescripcion, sCausas, sComunicadoSolucion, sObservaciones, bEficaz, sNCRelacionada, sUsuario, Now))
            ' The child commands come after the INSERT, so the incidence row exists before its
            ' actions and users are written in the same transaction.
            SGCComandosAccionesUsuarios(iIdIncidencia, dSet, dbCmds)
            ' Ejecutar disposes every command, whether or not the transaction succeeds.
            Ejecutar(dbCmds.ToArray())
            Return iIdIncidencia
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex, sDescripcion)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>Saves the incidence's data and replaces its actions and users with those of dSet.</summary>
    Public Sub SGCUpdateIncidencia(ByVal iIdIncidencia As Integer, ByVal iIdUsuarioCierre As Integer, ByVal iIdUsuarioRevisor As Integer, ByVal iIdColegiado As Integer, _
                                   ByVal sCodExpediente As String, ByVal iIdDocumento As Integer, ByVal iIdTipoDeteccion As Integer, ByVal iIdAmbito As Integer, _
                                   ByVal iIdProceso As Integer, ByVal iIdEstado As Integer, ByVal iIdEstadoResolucion As Integer, ByVal iIdPrioridad As Integer, _
                                   ByVal sDescripcion As String, ByVal sCausas As String, ByVal sComunicadoSolucion As String, ByVal sObservaciones As String, _
                                   ByVal sFechaApertura As String, ByVal sFechaCierre As String, ByVal bEficaz As Byte, ByVal sNCRelacionada As String, _
                                   ByVal dSet As DataSet, ByVal sUsuario As String)
        Dim dbCmds As New List(Of IDbCommand)
        Try
            ' The opening and current users are not in the SET list, so an update never changes
            ' them. The values match markers {0}..{21}, with the incidence id last for the WHERE
            ' clause.
            dbCmds.Add(Comando("UPDATE SGC_Incidencias SET Id_Usuario_Cierre = {0}, Id_Usuario_Revisor = {1}, Id_Colegiado = {2}, " & _
                               "Id_Expediente = (SELECT Id_Expediente FROM Expedientes WHERE Expediente_Codigo = {3}), Id_Documento = {4}, Id_Tipo_Deteccion = {5}, Id_Ambito = {6}, " & _
                               "Id_Proceso = {7}, Id_Estado = {8}, Id_Estado_Resolucion = {9}, Id_Prioridad = {10}, Descripcion = {11}, Causas = {12}, Comunicado_Solucion = {13}, " & _
                               "Observaciones = {14}, Fecha_Inicio = {15}, Fecha_Fin = {16}, Eficaz = {17}, Nc_Relacionada = {18}, Ultima_Modificacion_Usuario = {19}, " & _
                               "Ultima_Modificacion_Fecha = {20} WHERE Id_Incidencia = {21}", _
                               SGCId(iIdUsuarioCierre), SGCId(iIdUsuarioRevisor), SGCId(iIdColegiado), sCodExpediente, SGCId(iIdDocumento), SGCId(iIdTipoDeteccion), SGCId(iIdAmbito), _
                               SGCId(iIdProceso), SGCId(iIdEstado), SGCId(iIdEstadoResolucion), SGCId(iIdPrioridad), sDescripcion, sCausas, sComunicadoSolucion, sObservaciones, _
                               SGCFecha(sFechaApertura), SGCFecha(sFechaCierre), bEficaz, sNCRelacionada, sUsuario, Now, iIdIncidencia))
            ' If dSet is Nothing or lacks a table, the stored actions or users of that kind are
            ' left as they are.
            SGCComandosAccionesUsuarios(iIdIncidencia, dSet, dbCmds)
            Ejecutar(dbCmds.ToArray())
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex, iIdIncidencia)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>Closes the incidence: closed state and, if it had none, today's end date.</summary>
    Public Sub SGCCerrarIncidencia(ByVal iIdIncidencia As Integer, ByVal sUsuario As String)
        Try
            ' COALESCE keeps an end date the incidence already has. Now fills a missing end date
            ' and also the modification date.
            Ejecutar(Comando("UPDATE SGC_Incidencias SET Id_Estado = {0}, Fecha_Fin = COALESCE(Fecha_Fin, {1}), Ultima_Modificacion_Usuario = {2}, " & _
                             "Ultima_Modificacion_Fecha = {1} WHERE Id_Incidencia = {3}", ID_ESTADO_INCIDENCIA_CERRADA, Now, sUsuario, iIdIncidencia))
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex, iIdIncidencia)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>Deletes the incidence with its actions and users.</summary>
    Public Sub SGCEliminarIncidencia(ByVal iIdIncidencia As Integer)
        Try
            ' Actions and users are deleted before the incidence row. All three run in one
            ' transaction through Ejecutar.
            Ejecutar(Comando("DELETE FROM SGC_Incidencias_Acciones WHERE Id_Incidencia = {0}", iIdIncidencia), _
                     Comando("DELETE FROM SGC_Incidencias_Usuarios WHERE Id_Incidencia = {0}", iIdIncidencia), _
                     Comando("DELETE FROM SGC_Incidencias WHERE Id_Incidencia = {0}", iIdIncidencia))
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex, iIdIncidencia)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>The id of the incidence before iIdIncidencia, or -1.</summary>
    Public Function CompruebaSGCIncidenciaAnterior(ByVal iIdIncidencia As Integer) As Integer
        ' MAX over smaller ids skips gaps: with ids 3, 7 and 9, asking from 7 gives 3. With no
        ' smaller id, MAX is NULL and the result is -1.
        Dim oId As Object = Escalar("SELECT MAX(Id_Incidencia) FROM SGC_Incidencias WHERE Id_Incidencia < {0}", iIdIncidencia)
        Return If(oId Is Nothing OrElse oId Is DBNull.Value, -1, CInt(oId))
    End Function

    ''' <summary>The id of the incidence after iIdIncidencia, or -1.</summary>
    Public Function CompruebaSGCIncidenciaSiguiente(ByVal iIdIncidencia As Integer) As Integer
        ' With ids 3, 7 and 9, asking from 7 gives 9. Asking from 9 finds nothing, so MIN is NULL
        ' and the result is -1.
        Dim oId As Object = Escalar("SELECT MIN(Id_Incidencia) FROM SGC_Incidencias WHERE Id_Incidencia > {0}", iIdIncidencia)
        Return If(oId Is Nothing OrElse oId Is DBNull.Value, -1, CInt(oId))
    End Function

    ''' <summary>The commands that replace the incidence's actions and users with the rows of dSet.</summary>
    Private Sub SGCComandosAccionesUsuarios(ByVal iIdIncidencia As Integer, ByVal dSet As DataSet, ByVal dbCmds As List(Of IDbCommand))
        ' Nothing means the children are not touched. A table that is present but empty deletes
        ' every row of that kind and inserts none.
        If dSet Is Nothing Then Exit Sub
        If dSet.Tables.Contains("SGC_Incidencias_Acciones") Then
            dbCmds.Add(Comando("DELETE FROM SGC_Incidencias_Acciones WHERE Id_Incidencia = {0}", iIdIncidencia))
            For Each dRow As DataRow In dSet.Tables("SGC_Incidencias_Acciones").Rows
                ' Reading the fields of a Deleted DataRow throws in ADO.NET. Those rows are
                ' skipped, and since the DELETE above has already removed the stored rows,
                ' skipping them is enough to drop them.
                If dRow.RowState = DataRowState.Deleted Then Continue For
                ' Id_Accion is taken from the row as it is, so numbering the actions is left to
                ' the caller. DBNull fields are written as NULL.
                dbCmds.Add(Comando("INSERT INTO SGC_Incidencias_Acciones (Id_Incidencia, Id_Accion, Accion, Id_Usuario_Responsable, Fecha_Inicio, Fecha_Fin, Motivo_Baja, Duracion) " & _
                                   "VALUES ({0}, {1}, {2}, {3}, {4}, {5}, {6}, {7})", iIdIncidencia, dRow("Id_Accion"), dRow("Accion"), dRow("Id_Usuario_Responsable"), _
                                   dRow("Fecha_Inicio"), dRow("Fecha_Fin"), dRow("Motivo_Baja"), dRow("Duracion")))
            Next
        End If
        If dSet.Tables.Contains("SGC_Incidencias_Usuarios") Then
            dbCmds.Add(Comando("DELETE FROM SGC_Incidencias_Usuarios WHERE Id_Incidencia = {0}", iIdIncidencia))
            For Each dRow As DataRow In dSet.Tables("SGC_Incidencias_Usuarios").Rows
                If dRow.RowState = DataRowState.Deleted Then Continue For
                ' Each user row is written with the incidence's id, not whatever Id_Incidencia the
                ' row holds.
                dbCmds.Add(Comando("INSERT INTO SGC_Incidencias_Usuarios (Id_Incidencia, Id_Usuario, Fecha_Inicio, Fecha_Fin) VALUES ({0}, {1}, {2}, {3})", _
                                   iIdIncidencia, dRow("Id_Usuario"), dRow("Fecha_Inicio"), dRow("Fecha_Fin")))
            Next
        End If
    End Sub

    ''' <summary>-1 (none chosen) goes to the database as NULL.</summary>
    Private Shared Function SGCId(ByVal iId As Integer) As Object
        ' Only -1 maps to NULL; 0 and other values are stored as given.
        If iId = -1 Then Return DBNull.Value
        Return iId
    End Function

    ''' <summary>The form's date text (Nothing when the picker is unchecked) as a date or NULL.</summary>
    Private Shared Function SGCFecha(ByVal sFecha As String) As Object
        ' Non-empty text is parsed by CDate in the current culture, and text it cannot read
        ' throws.
        If String.IsNullOrEmpty(sFecha) Then Return DBNull.Value
        Return CDate(sFecha)
    End Function

End Class
