#Region "Imports"

Imports System.Text

Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server


#End Region

''' <summary>
''' Each function only builds a command against the "DBCentral" database and returns it unexecuted.
''' The caller runs it and disposes it. On any failure the error is written to the log file, and a
''' LogSavedException without the original exception is thrown instead.
''' </summary>
Partial Public Module Consultas

#Region "Consultas a la tabla entidades_propietario"

    ''' <summary>
    ''' Constuir el commando para Insertar la entidad propietaria
    ''' </summary>
    ''' <param name="iIdEntidad">identificacidor de la entidad</param>
    ''' <param name="iIdEntidadPropietario">Identificador de la entidad propietario</param>
    ''' <param name="iIdEntidadActual">Identificador de la entidad actual</param>
    ''' <param name="sUsuario">usuario que realiza la operacion</param>
    ''' <param name="sContexto">Contexto de la llamada</param>
    ''' <param name="sLog">Accion que se desarrolla</param>
    ''' <returns>Commando con la consulta creada.</returns>
    ''' <remarks>
    ''' </remarks>
    Friend Function dbCmdInsertEntidadesPropietario(ByVal iIdEntidad As Integer, ByVal iIdEntidadPropietario As Integer, ByVal iIdEntidadActual As Integer, ByVal sUsuario As String,
                                                    ByVal sContexto As String, ByVal sLog As String) As IDbCommand

        Dim oSB As StringBuilder
        Dim db As System.Data.IDbCommand

        Try

            ' The capacity is only a starting size. The builder grows if the values make the text
            ' longer.
            oSB = New StringBuilder(165)

            oSB.Append("INSERT INTO entidades_propietarios ( id_entidad, id_entidad_propietario , id_entidad_actual, fecha_inicial, ultima_modificacion_fecha, ultima_modificacion_usuario) ")

            oSB.Append("  VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")

            oSB.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidadPropietario) & " , " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidadActual) & "")


            ' Both timestamps come from this process's clock through separate calls to Now, so
            ' they can differ slightly. The update builders below use getdate(), the database
            ' server's clock.
            oSB.Append(" ," & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & "," & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & "," & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & ") ")

            db = Database.Item("DBCentral").NewCommand(oSB.ToString)

            Return db

        Catch ex As Exception

            If db IsNot Nothing Then

                db.Dispose()
                db = Nothing

            End If
            ' The thrown LogSavedException carries nothing from ex, so this log entry is the only
            ' record of the cause.
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        Finally
            oSB = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Borrar logicamente los datos de la entidad propietario de la Base de datos
    ''' </summary>
    ''' <param name="iIdEntidad">identificacidor de la entidad</param>
    ''' <param name="iIdEntidadPropietario">Identificador de la entidad propietario</param>
    ''' <param name="sUsuario">Nombre del usuario</param>
    ''' <param name="sContexto">Contexto del metodo</param>
    ''' <param name="sAccion">Accion </param>
    ''' <returns>Commando con la consulta creada.</returns>
    ''' <remarks>
    ''' </remarks>
    Friend Function dbCmdDeleteLogicoEntidadesPropietario(ByVal iIdEntidad As Integer, ByVal iIdEntidadPropietario As Integer, ByVal sUsuario As String, ByVal sContexto As String, ByVal sAccion As String) As IDbCommand

        Dim oSB As StringBuilder
        Dim db As System.Data.IDbCommand

        Try

            oSB = New StringBuilder(165)

            ' A logical delete closes the record by setting fecha_final instead of removing the
            ' row, so the ownership history is kept.
            oSB.Append("update entidades_propietarios set fecha_final=getdate(), ultima_modificacion_fecha=getdate(), ultima_modificacion_usuario= " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & "")
            oSB.Append(", accion = " & Database.Item("DBCentral").QueryLiteral.FromString(sAccion) & "")
            oSB.Append(", contexto = " & Database.Item("DBCentral").QueryLiteral.FromString(sContexto) & "")

            oSB.Append(" WHERE ")

            oSB.Append("  id_entidad_propietario = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidadPropietario) & " ")
            oSB.Append(" And id_entidad= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
            ' Only a still-open record is closed. Records already closed keep their end date, and
            ' the command affects zero rows when no open record exists.
            oSB.Append(" And fecha_final Is null ")
            db = Database.Item("DBCentral").NewCommand(oSB.ToString)

            Return db

        Catch ex As Exception

            If db IsNot Nothing Then
                db.Dispose()
                db = Nothing

            End If
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        Finally
            oSB = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Actualizar el campo de la fecha de consolidacion.
    ''' </summary>
    ''' <param name="iIdEntidad">identificacidor de la entidad</param>
    ''' <param name="iIdEntidadPropietario">Identificador de la entidad propietario</param> 
    ''' <param name="sUsuario">usuario que realiza la operacion</param>     
    ''' <returns>Commando con la consulta creada.</returns>
    ''' <remarks>
    ''' </remarks>    
    Friend Function dbCmdUpdateEntidadesPropietariosFechaConsolidacion(ByVal iIdEntidad As Integer, ByVal iIdEntidadPropietario As Integer, ByVal sUsuario As String) As IDbCommand

        Dim oSB As StringBuilder
        Dim db As System.Data.IDbCommand

        Try

            oSB = New StringBuilder(165)

            ' This has no fecha_final filter, so closed records of the entity are stamped as
            ' consolidated too.
            oSB.Append("update entidades_propietarios Set fecha_consolidacion=getdate(),  ultima_modificacion_fecha= getdate(), ultima_modificacion_usuario= " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & "")
            oSB.Append(" WHERE ")
            oSB.Append("  id_entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")

            ' -1 means "any owner". Every record of the entity is then updated, not just the one
            ' for a single owner.
            If Not iIdEntidadPropietario = -1 Then
                oSB.Append(" And id_entidad_propietario= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidadPropietario) & " ")
            End If

            db = Database.Item("DBCentral").NewCommand(oSB.ToString)

            Return db

        Catch ex As Exception

            If db IsNot Nothing Then

                db.Dispose()
                db = Nothing

            End If
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        Finally
            oSB = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Actualizar la ultima modificacion de los cambios realizados en las repsonsabilidades de autonomos
    ''' </summary>
    ''' <param name="iIdEntidad">identificacidor de la entidad</param>
    ''' <param name="iIdEntidadPropietario">Identificador de la entidad propietario</param>
    ''' <param name="sContexto">Contexto del metodo</param>
    ''' <param name="sLog">Accion </param>
    ''' <returns>Commando con la consulta creada.</returns>
    ''' <remarks>
    ''' </remarks>
    Friend Function dbCmdUpdateEntidadesPropietariosLog(ByVal iIdEntidad As Integer, ByVal iIdEntidadPropietario As Integer, ByVal sContexto As String, ByVal sLog As String) As IDbCommand

        Dim oSB As StringBuilder
        Dim db As System.Data.IDbCommand

        Try

            oSB = New StringBuilder(165)

            ' The context is stored with a leading space: "alta" is saved as " alta".
            ' sLog.ToString() fails when sLog is Nothing, which ends in the logged
            ' LogSavedException. Unlike the other updates, ultima_modificacion_usuario is left
            ' unchanged.
            oSB.Append("update entidades_propietarios Set ultima_modificacion_fecha=getdate()," & "contexto=" & Database.Item("DBCentral").QueryLiteral.FromString(" " & sContexto) & " ," & "accion = " & Database.Item("DBCentral").QueryLiteral.FromString(sLog.ToString()) & " ")
            oSB.Append(" WHERE ")
            ' Only open records (fecha_final null) get the new context and action.
            oSB.Append(" Fecha_final is null And id_entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")

            ' As in the consolidation update, -1 widens the change to every open record of the
            ' entity.
            If Not iIdEntidadPropietario = -1 Then
                oSB.Append(" And id_entidad_propietario= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidadPropietario) & " ")
            End If
            db = Database.Item("DBCentral").NewCommand(oSB.ToString)

            Return db

        Catch ex As Exception

            If db IsNot Nothing Then

                db.Dispose()
                db = Nothing

            End If
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        Finally
            oSB = Nothing
        End Try
    End Function

#End Region

#Region "Consultas a la tabla Profesionales"

    ''' <summary>
    ''' Insertar la informacion del profesional en la base de datos
    ''' </summary>
    ''' <param name="iIdEntidad">identificacidor de la entidad</param>
    ''' <param name="iIdTipoProfesional">Id del tipo de profesional: Odontologo, oftalmologo etc.</param>
    ''' <param name="sNumColegiado">Numero de colegiado</param>
    ''' <param name="sUsuario">Usuario de la operacion.</param>
    ''' <returns>Commando con la consulta creada.</returns>
    ''' <remarks>
    '''   NUEVA 21/11/2006
    ''' </remarks>
    Friend Function dbCmdInsertProfesionales(ByVal iIdEntidad As Integer, ByVal iIdTipoProfesional As Integer, ByVal sNumColegiado As String, ByVal sUsuario As String) As IDbCommand

        Dim oSB As StringBuilder
        Dim db As System.Data.IDbCommand


        Try

            oSB = New StringBuilder(165)

            ' The entity identifier is stored as id_profesional, so a professional row shares its
            ' key with its entity.
            oSB.Append("INSERT INTO profesionales ( id_profesional , id_tipo_profesional , id_colegiado, ultima_modificacion_fecha ")
            oSB.Append(", ultima_modificacion_usuario ) VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
            ' The licence number is written as a string literal, so leading zeros and letters are
            ' kept as given.
            oSB.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoProfesional) & ", " & Database.Item("DBCentral").QueryLiteral.FromString(sNumColegiado) & ", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
            oSB.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & " ) ")

            db = Database.Item("DBCentral").NewCommand(oSB.ToString)

        Catch ex As Exception
            If db IsNot Nothing Then
                db.Dispose()
                db = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            oSB = Nothing

        End Try
        ' This is reached only on success. Every failure path above throws before getting here.
        Return db
    End Function

    ''' <summary>
    ''' Seleccionar el numero de profesionales que hay
    ''' </summary>
    ''' <param name="iIdProfesional">Entidad que representa al profesional.</param>
    ''' <returns>Commando con la consulta creada.</returns>
    ''' <remarks>
    ''' </remarks>
    Friend Function dbCmdSelectCountProfesional(ByVal iIdProfesional As Integer) As IDbCommand

        Dim oSB As StringBuilder
        Dim db As System.Data.IDbCommand

        Try

            oSB = New StringBuilder(130)
            ' The count is 0 when the entity has no professional row. Because the row is keyed by
            ' id_profesional, more than 1 can only come from duplicates of that key.
            oSB.Append("Select Count(*) ")
            oSB.Append("FROM Profesionales ")
            oSB.Append("WHERE id_profesional= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdProfesional) & " ")

            db = Database.Item("DBCentral").NewCommand(oSB.ToString)

        Catch ex As Exception
            If db IsNot Nothing Then
                db.Dispose()
                db = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSB = Nothing

        End Try
        Return db
    End Function

    ''' <summary>
    ''' Modificar la informacion del profesional en la base de datos
    ''' </summary>
    ''' <param name="iIdEntidad">identificacidor de la entidad</param>
    ''' <param name="iIdTipoProfesional">Id del tipo de profesional: Odontologo, oftalmologo etc.</param>
    ''' <param name="sNumColegiado">Numero de colegiado</param>
    ''' <param name="sUsuario">Usuario de la operacion.</param>
    ''' <returns>Commando con la consulta creada.</returns>
    ''' <remarks>
    ''' </remarks>
    Friend Function dbCmdUpdateProfesionales(ByVal iIdEntidad As Integer, ByVal iIdTipoProfesional As Integer, ByVal sNumColegiado As String, ByVal sUsuario As String) As IDbCommand

        Dim oSB As StringBuilder
        Dim db As System.Data.IDbCommand

        Try

            oSB = New StringBuilder(161)

            oSB.Append("UPDATE profesionales SET id_tipo_profesional = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoProfesional) & " ")
            oSB.Append(", id_Colegiado = " & Database.Item("DBCentral").QueryLiteral.FromString(sNumColegiado) & " ")
            oSB.Append(", ultima_modificacion_fecha = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
            oSB.Append(", ultima_modificacion_usuario = " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & " ")
            ' The row is matched on the entity identifier. If no professional row exists, the
            ' update affects zero rows and does not insert one.
            oSB.Append("WHERE id_profesional = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")

            db = Database.Item("DBCentral").NewCommand(oSB.ToString)

        Catch ex As Exception
            If db IsNot Nothing Then
                db.Dispose()
                db = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            oSB = Nothing
        End Try

        Return db
    End Function

#End Region


End Module
