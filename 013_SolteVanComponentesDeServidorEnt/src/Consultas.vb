' Builds, without executing them, the SQL INSERT and UPDATE commands for one Tareas row on the
' DBCentral database. Every value is turned into SQL text by that database's QueryLiteral helpers:
' FromNumber, FromString or FromDateTime, chosen by the column. The resulting string is wrapped by
' NewCommand and handed back to the caller to run. Both builders stamp Ultima_Modificacion_Fecha
' with Now and Ultima_Modificacion_Usuario with sUsuario.
Option Strict On
Option Explicit On
Option Infer Off

Imports Generic.ServiceComponents
Imports Generic.Databases
Imports System.Data

Module Consultas

#Region "Datos del Inmueble"

#Region "Tareas"

    ''' <summary>
    ''' Takes Integer for the task, entity and state ids and Number for the other numeric columns;
    ''' both go through QueryLiteral.FromNumber.
    ''' </summary>
    Public Function dbCmdInsertTareas(ByVal iIdTarea As Integer, _
                                ByVal iIdEntidad As Integer, _
                                ByVal iIdColegiado As Number, _
                                ByVal iIdUser As Number, _
                                ByVal sAsunto As String, _
                                ByVal sDescripcion As String, _
                                ByVal dtFechaInicial As Date, _
                                ByVal dtFechaFinal As Date, _
                                ByVal iIdEstado As Integer, _
                                ByVal iPrioridad As Number, _
                                ByVal iIdTipo As Number, _
                                ByVal iIdAmbito As Number, _
                                ByVal sExpedienteCodigo As String, _
                                ByVal iIdDocumento As Number, _
                                ByVal iDuracion As Number, _
                                ByVal sUsuario As String) As IDbCommand
        Dim ssql As System.Text.StringBuilder = Nothing
        Try
            ' The 327 is only the builder's starting capacity; longer statements grow it.
            ssql = New System.Text.StringBuilder(327)
            ' The column list names 17 columns, and the VALUES lines below supply 17 literals in
            ' exactly the same order. Adding or moving a column means changing both places
            ' together.
            ssql.Append("INSERT INTO Tareas ( Id_Tarea, Id_Entidad, Id_Colegiado, Id_Usuario,Asunto,Descripcion, ")
            ssql.Append("Fecha_Inicial, Fecha_Final, Id_Estado, Prioridad, Id_Tipo,")
            ssql.Append("Id_Ambito,Expediente_Codigo,Id_Documento,Duracion,Ultima_Modificacion_Fecha, Ultima_Modificacion_Usuario) ")
            ssql.Append(" VALUES ")

            ssql.Append("(" & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTarea) & " , " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
            ssql.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado) & "  ")
            ssql.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdUser) & "  ")
            ssql.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(sAsunto) & " , " & Database.Item("DBCentral").QueryLiteral.FromString(sDescripcion) & " ")
            ssql.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial) & " , " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal) & " ")
            ssql.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstado) & " , " & Database.Item("DBCentral").QueryLiteral.FromNumber(iPrioridad) & " ")
            ssql.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipo) & " , " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdAmbito) & " ")
            ssql.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(sExpedienteCodigo) & " , " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")
            ssql.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iDuracion) & " ")
            ' The last two values are the modification date (Now) and then the user, matching the
            ' column order Ultima_Modificacion_Fecha, Ultima_Modificacion_Usuario.
            ssql.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " , " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & ") ")
            ' The command is only created here; running it, and any transaction, belong to the
            ' caller.
            Return Database.Item("DBCentral").NewCommand(ssql.ToString)
        Catch ex As Exception
            Return Database.Item("DBCentral").NewCommand(ssql.ToString)
        Finally
            ssql = Nothing
        End Try
    End Function

    Public Function dbCmdUpdateTareas(ByVal iIdTarea As Integer, _
                                ByVal iIdEntidad As Integer, _
                                ByVal iIdColegiado As Number, _
                                ByVal iIdUser As Number, _
                                ByVal sAsunto As String, _
                                ByVal sDescripcion As String, _
                                ByVal dtFechaInicial As Date, _
                                ByVal dtFechaFinal As Date, _
                                ByVal iIdEstado As Integer, _
                                ByVal iPrioridad As Number, _
                                ByVal iIdTipo As Number, _
                                ByVal iIdAmbito As Number, _
                                ByVal sExpedienteCodigo As String, _
                                ByVal iIdDocumento As Number, _
                                ByVal iDuracion As Number, _
                                ByVal sUsuario As String) As IDbCommand
        Dim ssql As System.Text.StringBuilder = Nothing
        Try
            ssql = New System.Text.StringBuilder(327)
            ' Every column except Id_Tarea is overwritten with the given values, and Id_Tarea
            ' selects the row in the WHERE clause.
            ssql.Append("UPDATE Tareas SET ")
            ssql.Append(" Id_colegiado = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado))
            ssql.Append(" ,Id_Usuario = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdUser))
            ssql.Append(",Asunto = " & Database.Item("DBCentral").QueryLiteral.FromString(sAsunto))
            ssql.Append(",Descripcion = " & Database.Item("DBCentral").QueryLiteral.FromString(sDescripcion))
            ssql.Append(",Id_Estado = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstado))
            ssql.Append(",Prioridad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iPrioridad))
            ssql.Append(",Id_Tipo = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipo))
            ssql.Append(",Id_Ambito = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdAmbito))
            ssql.Append(",Fecha_Inicial = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial))
            ssql.Append(",Fecha_Final = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal))
            ssql.Append(",Expediente_Codigo = " & Database.Item("DBCentral").QueryLiteral.FromString(sExpedienteCodigo))
            ssql.Append(",Id_Documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            ssql.Append(",Duracion = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iDuracion))
            ' The modification date is taken from Now when the command is built, not when it runs.
            ssql.Append(",Ultima_Modificacion_Fecha = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            ssql.Append(",Ultima_Modificacion_Usuario = " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            ' If no task has this Id_Tarea, the statement changes no rows.
            ssql.Append("  WHERE Id_Tarea= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTarea))
            Return Database.Item("DBCentral").NewCommand(ssql.ToString)
        Catch ex As Exception
            Return Database.Item("DBCentral").NewCommand(ssql.ToString)
        Finally
            ssql = Nothing
        End Try
    End Function

#End Region
#End Region
End Module
