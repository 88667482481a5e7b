Imports System.Text
Imports Generic.Databases
Imports Generic.Log.Server

Partial Public Module Consultas


#Region "Mails"

    ''' <summary>
    ''' Devuelve el comando necesario para obtener los mails de una entidad
    ''' </summary>
    ''' <param name="sIdsEntidades">Ids de las entidades</param>
    ''' <returns>Comando para obtener los mails de la entidad</returns>
    Friend Function dbCmdSelectMails(ByVal sIdsEntidades As String, ByVal iIdIdioma As Integer) As System.Data.IDbCommand

        Dim oSqlCommand As System.Data.IDbCommand
        Dim sbSQL As StringBuilder

        Try
            sbSQL = New StringBuilder(331)

            'Consulto el Mail de la entidad ( para más de una entidad)
            sbSQL.Append("Select dem.Id_Mail, tmi.nombre As TM , dem.mail As Mail, deem.id_tipo_mail, deem.id_entidad ")
            sbSQL.Append("FROM datos_entidades_entidades_mail As deem , datos_entidades_mail ")
            sbSQL.Append("As dem , tipos_mail_idiomas As tmi ")
            sbSQL.Append("WHERE deem.id_entidad In " & ListaIdsEntidadesSQL(sIdsEntidades) & " And ")
            sbSQL.Append("DEEM.ID_MAIL = dem.id_mail And deem.id_tipo_mail = tmi.id_tipo_mail ")
            sbSQL.Append("And tmi.id_idioma = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma) & " And deem.fecha_final ")
            sbSQL.Append("Is NULL ")

            oSqlCommand = Database.Item("DBCentral").NewCommand(sbSQL.ToString())

        Catch ex As System.Exception
            ' Si salta cualquier tipo de excepción:

            ' Liberar recursos y evitar que se devuelva una instancia promocionable 
            ' a "Nothing" para que el sistema libere la referencia y quede 
            ' recolectable por el GarbageCollector
            If Not oSqlCommand Is Nothing Then
                oSqlCommand.Dispose()
                oSqlCommand = Nothing
            End If

            ' Guardar el error
            LogServer.SaveErrorInLogFile(ex)

            ' Lanzar excepción controlada
            Throw New Generic.Log.LogSavedException()

        Finally
            ' Liberación de recursos
            sbSQL = Nothing

        End Try

        Return oSqlCommand

    End Function

#End Region

#Region "Teléfonos"

    ''' <summary>
    ''' Devuelve el comando necesario para obtener los telefonos de una entidad
    ''' </summary>
    ''' <param name="sIdsEntidades">ids de las entidades</param>
    ''' <returns>Comando para obtener los telefonos de la entidad</returns>
    Friend Function dbCmdSelectTelefonos(ByVal sIdsEntidades As String, ByVal iIdIdioma As Integer) As System.Data.IDbCommand

        Dim oSqlCommand As System.Data.IDbCommand
        Dim sbSQL As StringBuilder

        Try
            sbSQL = New StringBuilder(373)

            'Consulto el Teléfono de la entidad
            sbSQL.Append("Select det.Id_Telefono, tti.nombre As TT , det.telefono As Telefono, deet.id_tipo_telefono, deet.id_entidad ")
            sbSQL.Append("FROM datos_entidades_entidades_telefonos As deet , datos_entidades_telefonos ")
            sbSQL.Append("As det , tipos_telefonos_idiomas As tti ")
            sbSQL.Append("WHERE deet.id_entidad In " & ListaIdsEntidadesSQL(sIdsEntidades) & " And ")
            sbSQL.Append("DEET.ID_TELEFONO = det.id_telefono And deet.id_tipo_telefono = tti.id_tipo_telefono ")
            sbSQL.Append("And tti.id_idioma = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma) & " And deet.fecha_final ")
            sbSQL.Append("Is NULL ")

            oSqlCommand = Database.Item("DBCentral").NewCommand(sbSQL.ToString())

        Catch ex As System.Exception
            ' Si salta cualquier tipo de excepción:

            ' Liberar recursos y evitar que se devuelva una instancia promocionable 
            ' a "Nothing" para que el sistema libere la referencia y quede 
            ' recolectable por el GarbageCollector
            If Not oSqlCommand Is Nothing Then oSqlCommand.Dispose()
            oSqlCommand = Nothing

            ' Guardar el error
            LogServer.SaveErrorInLogFile(ex)

            ' Lanzar excepción controlada
            Throw New Generic.Log.LogSavedException()

        Finally
            ' Liberación de recursos
            sbSQL = Nothing

        End Try

        Return oSqlCommand

    End Function

#End Region


#Region "ColaboracionesEntreEntidades"

    ''' <summary>
    ''' Comando que devuelve los ids de las entidades colaboradoras de una entidad
    ''' </summary>     
    ''' <returns>Id_Entidad_Colaboradora</returns>
    Friend Function dbCmdSelectIdsEntidadesColaboradorasDeEntidad(ByVal iIdEntidad As Integer) As System.Data.IDbCommand

        Dim sbSQL As New StringBuilder
        Dim oSqlCommand As System.Data.IDbCommand

        Try

            sbSQL.Append(" Select DATOS_ENTIDADES_Colaboradoras.Id_Entidad_Colaboradora ")
            sbSQL.Append(" FROM datos_entidades_entidades ")
            sbSQL.Append(" INNER JOIN DATOS_ENTIDADES_Colaboradoras ")
            sbSQL.Append(" On datos_entidades_entidades.Id_Entidad = DATOS_ENTIDADES_Colaboradoras.Id_Entidad_Colaboradora ")
            sbSQL.Append(" LEFT JOIN ARQ_Colegiados ")
            sbSQL.Append(" On ARQ_Colegiados.Id_Entidad = datos_entidades_entidades.Id_Entidad  And  ARQ_Colegiados.Id_Colegiado_Actual = ARQ_Colegiados.Id_Colegiado ")
            sbSQL.Append(" LEFT JOIN datos_entidades_personas ")
            sbSQL.Append(" On datos_entidades_personas.Id_Entidad = datos_entidades_entidades.Id_Entidad ")
            sbSQL.Append(" LEFT JOIN datos_entidades_organismos ")
            sbSQL.Append(" On datos_entidades_organismos.Id_Entidad = datos_entidades_entidades.Id_Entidad ")
            sbSQL.Append(" WHERE DATOS_ENTIDADES_Colaboradoras.Id_Entidad =  " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))

            oSqlCommand = Database.Item("DBCentral").NewCommand(sbSQL.ToString())


        Catch ex As System.Exception
            ' Si salta cualquier tipo de excepción:

            ' Liberar recursos y evitar que se devuelva una instancia promocionable 
            ' a "Nothing" para que el sistema libere la referencia y quede 
            ' recolectable por el GarbageCollector
            If Not oSqlCommand Is Nothing Then
                oSqlCommand.Dispose()
                oSqlCommand = Nothing
            End If

            ' Guardar el error
            LogServer.SaveErrorInLogFile(ex, ex.Message)

            ' Lanzar excepción controlada
            Throw New Generic.Log.LogSavedException()

        Finally
            ' Liberación de recursos
            sbSQL = Nothing

        End Try

        Return oSqlCommand


    End Function

    ''' <summary>
    ''' Comando que devuelve las entidades colaboradoras de una entidad
    ''' </summary>     
    ''' <returns>Id_Entidad_Colaboradora</returns>
    Friend Function dbCmdSelectEntidadesColaboradorasDeEntidad(ByVal iIdEntidad As Integer) As System.Data.IDbCommand
        Dim sbSQL As New StringBuilder
        Dim oSqlCommand As System.Data.IDbCommand

        Try

            sbSQL.Append(" Select DATOS_ENTIDADES_Colaboradoras.Id_Entidad, DATOS_ENTIDADES_Colaboradoras.Id_Entidad_Colaboradora,  COALESCE (datos_entidades_personas.Apellido1 + '  ' + datos_entidades_personas.Apellido2 + ',  ' + datos_entidades_personas.Nombre, datos_entidades_organismos.Nombre) AS Denominacion, Confirmada, ARQ_Colegiados.Id_Tipo_Colegiado, Fecha_Inicio, Fecha_Fin ")
            sbSQL.Append(" FROM datos_entidades_entidades INNER JOIN DATOS_ENTIDADES_Colaboradoras ON datos_entidades_entidades.Id_Entidad = DATOS_ENTIDADES_Colaboradoras.Id_Entidad_Colaboradora  ")
            sbSQL.Append(" LEFT JOIN ARQ_Colegiados  ON ARQ_Colegiados.Id_Entidad = datos_entidades_entidades.Id_Entidad AND ARQ_Colegiados.Id_Colegiado_Actual = ARQ_Colegiados.Id_Colegiado  ")
            sbSQL.Append(" LEFT JOIN ARQ_Sociedades ON ARQ_Colegiados.Id_Colegiado_Actual = ARQ_Sociedades.Id_Colegiado_Sociedad  ")
            sbSQL.Append(" LEFT JOIN datos_entidades_personas ON datos_entidades_personas.Id_Entidad = datos_entidades_entidades.Id_Entidad  ")
            sbSQL.Append(" LEFT JOIN datos_entidades_organismos ON datos_entidades_organismos.Id_Entidad = datos_entidades_entidades.Id_Entidad ")
            sbSQL.Append(" INNER JOIN  TIPOS_ARQ_Colegiados ON ARQ_Colegiados.Id_Tipo_Colegiado = TIPOS_ARQ_Colegiados.Id_Tipo_Colegiado ")
            sbSQL.Append(" WHERE DATOS_ENTIDADES_Colaboradoras.Id_Entidad =  " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))

            oSqlCommand = Database.Item("DBCentral").NewCommand(sbSQL.ToString())


        Catch ex As System.Exception
            ' Si salta cualquier tipo de excepción:

            ' Liberar recursos y evitar que se devuelva una instancia promocionable 
            ' a "Nothing" para que el sistema libere la referencia y quede 
            ' recolectable por el GarbageCollector
            If Not oSqlCommand Is Nothing Then
                oSqlCommand.Dispose()
                oSqlCommand = Nothing
            End If

            ' Guardar el error
            LogServer.SaveErrorInLogFile(ex, ex.Message)

            ' Lanzar excepción controlada
            Throw New Generic.Log.LogSavedException()

        Finally
            ' Liberación de recursos
            sbSQL = Nothing

        End Try

        Return oSqlCommand
    End Function

    ''' <summary>
    ''' Comando que devuelve la entidad colaboradora de una entidad
    ''' </summary>     
    ''' <returns>Id_Entidad_Colaboradora</returns>
    Friend Function dbCmdSelectEntidadColaboradoraDeEntidad(ByVal iIdEntidad As Integer, ByVal iIdEntidadColaboradora As Integer) As System.Data.IDbCommand
        Dim sbSQL As New StringBuilder
        Dim oSqlCommand As System.Data.IDbCommand

        Try

            sbSQL.Append(" SELECT DATOS_ENTIDADES_Colaboradoras.Id_Entidad, DATOS_ENTIDADES_Colaboradoras.Id_Entidad_Colaboradora,  COALESCE (datos_entidades_personas.Apellido1 + '  ' + datos_entidades_personas.Apellido2 + ',  ' + datos_entidades_personas.Nombre, datos_entidades_organismos.Nombre) AS Denominacion, Confirmada, ARQ_Colegiados.Id_Tipo_Colegiado, Fecha_Inicio, Fecha_Fin ")
            sbSQL.Append(" FROM datos_entidades_entidades INNER JOIN DATOS_ENTIDADES_Colaboradoras ON datos_entidades_entidades.Id_Entidad = DATOS_ENTIDADES_Colaboradoras.Id_Entidad_Colaboradora  ")
            sbSQL.Append(" LEFT JOIN ARQ_Colegiados  ON ARQ_Colegiados.Id_Entidad = datos_entidades_entidades.Id_Entidad AND ARQ_Colegiados.Id_Colegiado_Actual = ARQ_Colegiados.Id_Colegiado  ")
            sbSQL.Append(" LEFT JOIN ARQ_Sociedades ON ARQ_Colegiados.Id_Colegiado_Actual = ARQ_Sociedades.Id_Colegiado_Sociedad  ")
            sbSQL.Append(" LEFT JOIN datos_entidades_personas ON datos_entidades_personas.Id_Entidad = datos_entidades_entidades.Id_Entidad  ")
            sbSQL.Append(" LEFT JOIN datos_entidades_organismos ON datos_entidades_organismos.Id_Entidad = datos_entidades_entidades.Id_Entidad ")
            sbSQL.Append(" INNER JOIN  TIPOS_ARQ_Colegiados ON ARQ_Colegiados.Id_Tipo_Colegiado = TIPOS_ARQ_Colegiados.Id_Tipo_Colegiado ")
            sbSQL.Append(" WHERE DATOS_ENTIDADES_Colaboradoras.Id_Entidad =  " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))
            sbSQL.Append(" AND DATOS_ENTIDADES_Colaboradoras.Id_Entidad_Colaboradora=  " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidadColaboradora))

            oSqlCommand = Database.Item("DBCentral").NewCommand(sbSQL.ToString())


        Catch ex As System.Exception
            ' Si salta cualquier tipo de excepción:

            ' Liberar recursos y evitar que se devuelva una instancia promocionable 
            ' a "Nothing" para que el sistema libere la referencia y quede 
            ' recolectable por el GarbageCollector
            If Not oSqlCommand Is Nothing Then
                oSqlCommand.Dispose()
                oSqlCommand = Nothing
            End If

            ' Guardar el error
            LogServer.SaveErrorInLogFile(ex, ex.Message)

            ' Lanzar excepción controlada
            Throw New Generic.Log.LogSavedException()

        Finally
            ' Liberación de recursos
            sbSQL = Nothing

        End Try

        Return oSqlCommand
    End Function


    ''' <summary>
    ''' Comando que actualiza las fechas de inicio y fin de colaboración de dos entidades
    ''' </summary>     
    Friend Function dbCmdUpdateEntidadesColaboradorasDeEntidad(ByVal iIdEntidad As Integer, ByVal iIdEntidadColaboradora As Integer, ByVal Fecha_Inicio As Date, ByVal Fecha_Fin As Date, ByVal _
     sAuditUpdateString As String) As System.Data.IDbCommand

        Dim sbSQL As New StringBuilder
        Dim oSqlCommand As System.Data.IDbCommand

        Try
            sbSQL.Append(" UPDATE DATOS_ENTIDADES_Colaboradoras ")
            sbSQL.Append(" SET Fecha_Inicio = " & Database.Item("DBCentral").QueryLiteral.FromDate(Fecha_Inicio))
            sbSQL.Append(" ,Fecha_Fin = " & Database.Item("DBCentral").QueryLiteral.FromDate(Fecha_Fin))
            sbSQL.Append(sAuditUpdateString)
            sbSQL.Append(" WHERE Id_Entidad =  " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " AND Id_Entidad_Colaboradora =  " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidadColaboradora))

            oSqlCommand = Database.Item("DBCentral").NewCommand(sbSQL.ToString())


        Catch ex As System.Exception
            ' Si salta cualquier tipo de excepción:

            ' Liberar recursos y evitar que se devuelva una instancia promocionable 
            ' a "Nothing" para que el sistema libere la referencia y quede 
            ' recolectable por el GarbageCollector
            If Not oSqlCommand Is Nothing Then
                oSqlCommand.Dispose()
                oSqlCommand = Nothing
            End If

            ' Guardar el error
            LogServer.SaveErrorInLogFile(ex, ex.Message)

            ' Lanzar excepción controlada
            Throw New Generic.Log.LogSavedException()

        Finally
            ' Liberación de recursos
            sbSQL = Nothing

        End Try

        Return oSqlCommand
    End Function

    ''' <summary>
    ''' Comando que inserta un nuevo registro de colaboración de entidades
    ''' </summary>     
    Friend Function dbCmdInsertEntidadesColaboradorasDeEntidad(ByVal iIdEntidad As Integer, ByVal iIdEntidadColaboradora As Integer, ByVal Fecha_Inicio As Date, ByVal Fecha_Fin As Date, _
     ByVal sAuditInsertInto As String, ByVal sAuditInsertValues As String) As System.Data.IDbCommand

        Dim sbSQL As New StringBuilder
        Dim oSqlCommand As System.Data.IDbCommand

        Try

            sbSQL.Append(" INSERT INTO DATOS_ENTIDADES_Colaboradoras (Id_Entidad, Id_Entidad_Colaboradora, Fecha_Inicio, Fecha_Fin," & sAuditInsertInto & ")")
            sbSQL.Append(" VALUES (" & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & "," & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidadColaboradora) & "," & Database.Item("DBCentral").QueryLiteral.FromDate(Fecha_Inicio) & "," & Database.Item("DBCentral").QueryLiteral.FromDate(Fecha_Fin) & "," & sAuditInsertValues & ")")

            oSqlCommand = Database.Item("DBCentral").NewCommand(sbSQL.ToString())


        Catch ex As System.Exception
            ' Si salta cualquier tipo de excepción:

            ' Liberar recursos y evitar que se devuelva una instancia promocionable 
            ' a "Nothing" para que el sistema libere la referencia y quede 
            ' recolectable por el GarbageCollector
            If Not oSqlCommand Is Nothing Then
                oSqlCommand.Dispose()
                oSqlCommand = Nothing
            End If

            ' Guardar el error
            LogServer.SaveErrorInLogFile(ex, ex.Message)

            ' Lanzar excepción controlada
            Throw New Generic.Log.LogSavedException()

        Finally
            ' Liberación de recursos
            sbSQL = Nothing

        End Try

        Return oSqlCommand
    End Function

    ''' <summary>
    ''' Comando que elimina una entidadColaboradora
    ''' </summary>
    Friend Function dbCmdEliminarEntidadColaboradoraDeEntidad(ByVal iIdEntidad As Integer, ByVal iIdEntidadColaboradora As Integer) As System.Data.IDbCommand

        Dim oSqlCommand As System.Data.IDbCommand
        Dim sbSQL As StringBuilder

        Try
            sbSQL = New StringBuilder

            sbSQL.Append("DELETE FROM DATOS_ENTIDADES_Colaboradoras ")
            sbSQL.Append("WHERE id_entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " and id_entidad_colaboradora = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidadColaboradora))

            oSqlCommand = Database.Item("DBCentral").NewCommand(sbSQL.ToString())

        Catch ex As System.Exception
            ' Si salta cualquier tipo de excepción:

            ' Liberar recursos y evitar que se devuelva una instancia promocionable 
            ' a "Nothing" para que el sistema libere la referencia y quede 
            ' recolectable por el GarbageCollector
            If Not oSqlCommand Is Nothing Then
                oSqlCommand.Dispose()
                oSqlCommand = Nothing
            End If

            ' Guardar el error
            LogServer.SaveErrorInLogFile(ex)

            ' Lanzar excepción controlada
            Throw New Generic.Log.LogSavedException()

        Finally
            ' Liberación de recursos
            sbSQL = Nothing

        End Try

        Return oSqlCommand

    End Function

#End Region

#Region "Servicios Web CSW"

    ''' <summary>
    ''' Devuelve el comando necesario para obtener los usuarios web CSW
    ''' </summary>
    ''' <param name="sLogin">Login proporcionado por el usuario</param>
    ''' <param name="sPass">Password proporcionado por el usuario</param>
    ''' <returns>comando</returns>
    Friend Function dbCmdUsuariosWebCE(ByVal sLogin As String, ByVal sPass As String) As System.Data.IDbCommand

        Dim oSqlCommand As System.Data.IDbCommand
        Dim sbSQL As StringBuilder

        Try
            sbSQL = New StringBuilder

            sbSQL.Append(" SELECT  [Id],[Usuario] ,[Contrasinal] ,[Consulta_datos_non_personalizados] ,[Consulta_datos_personalizados] ,[Consulta_cambio_datos_persoais] ,[Forzar_cambio_contrasinal] ,[Data_caducidade],[Observacions], COALESCE (datos_entidades_personas.Apellido1 + '  ' + datos_entidades_personas.Apellido2 + ',  ' + datos_entidades_personas.Nombre, datos_entidades_organismos.Nombre) AS Denominacion, datos_entidades_personas.Id_Entidad ")
            sbSQL.Append(" FROM datos_entidades_entidades ")
            sbSQL.Append(" INNER JOIN ARQ_Colegiados ")
            sbSQL.Append(" ON ARQ_Colegiados.Id_Entidad = datos_entidades_entidades.Id_Entidad  AND  ARQ_Colegiados.Id_Colegiado_Actual = ARQ_Colegiados.Id_Colegiado ")
            sbSQL.Append(" INNER JOIN Validacion_Usuarios ")
            sbSQL.Append(" ON CAST(ARQ_Colegiados.Id_Colegiado AS VARCHAR(10))= CAST(Validacion_Usuarios.Id AS VARCHAR(10)) AND ARQ_Colegiados.Id_Entidad =  Validacion_Usuarios.IdEntidad")
            sbSQL.Append(" LEFT JOIN datos_entidades_personas ")
            sbSQL.Append(" ON datos_entidades_personas.Id_Entidad = datos_entidades_entidades.Id_Entidad ")
            sbSQL.Append(" LEFT JOIN datos_entidades_organismos ")
            sbSQL.Append(" ON datos_entidades_organismos.Id_Entidad = datos_entidades_entidades.Id_Entidad ")

            sbSQL.Append(" WHERE Usuario = '" & Replace(sLogin, "'", "''") & "' AND ")
            sbSQL.Append(" upper(Contrasinal) = upper(substring(master.dbo.fn_varbintohexstr(HashBytes('MD5', '" & Replace(sPass, "'", "''") & "')),3,32))")

            oSqlCommand = Database.Item("DBCentral").NewCommand(sbSQL.ToString())

        Catch ex As System.Exception
            ' Si salta cualquier tipo de excepción:

            ' Liberar recursos y evitar que se devuelva una instancia promocionable 
            ' a "Nothing" para que el sistema libere la referencia y quede 
            ' recolectable por el GarbageCollector
            If Not oSqlCommand Is Nothing Then
                oSqlCommand.Dispose()
                oSqlCommand = Nothing
            End If

            ' Guardar el error
            LogServer.SaveErrorInLogFile(ex)

            ' Lanzar excepción controlada
            Throw New Generic.Log.LogSavedException()

        Finally
            ' Liberación de recursos
            sbSQL = Nothing

        End Try

        Return oSqlCommand

    End Function

#End Region

#Region "Códigos de Tablas de Tipos"

    ''' <summary>
    ''' Devuelve el comando necesario para obtener los datos de una tabla de tipos
    ''' </summary>
    ''' <param name="sNombreTabla">Nombre de la tabla de la que vamos a obtener los datos</param>
    ''' <param name="sNombreColumnaJoin">Nombre de la columna por la que vamos a hacer join</param>
    ''' <param name="bDescartarDadosBaja"> Va a descartar o no los elementos dados de baja</param>
    ''' <returns>Comando</returns>
    Friend Function dbCmdSelectTablaTipos(ByVal sNombreTabla As String, ByVal sNombreColumnaJoin As String, ByVal bDescartarDadosBaja As Boolean) As System.Data.IDbCommand

        Return dbCmdSelectTablaTipos(sNombreTabla, sNombreColumnaJoin, bDescartarDadosBaja, "")

    End Function

    ''' <summary>
    ''' Devuelve el comando necesario para obtener los datos de una tabla de tipos
    ''' </summary>
    ''' <param name="sNombreTabla">Nombre de la tabla de la que vamos a obtener los datos</param>
    ''' <param name="sNombreColumnaJoin">Nombre de la columna por la que vamos a hacer join</param>
    ''' <param name="bDescartarDadosBaja"> Va a descartar o no los elementos dados de baja</param>
    ''' <param name="sWhere"> Añade clausulas a la consulta</param>
    ''' <returns>Comando</returns>
    Friend Function dbCmdSelectTablaTipos(ByVal sNombreTabla As String, ByVal sNombreColumnaJoin As String, ByVal bDescartarDadosBaja As Boolean, ByVal sWhere As String) As System.Data.IDbCommand

        Dim oSqlCommand As System.Data.IDbCommand
        Dim sbSQL As StringBuilder

        Try

            sbSQL = New StringBuilder

            sbSQL.Append("SELECT  " & sNombreTabla & ".*  ")
            sbSQL.Append("FROM " & sNombreTabla & " ")
            If sNombreColumnaJoin <> "" Then
                sbSQL.Append("INNER JOIN " & sNombreTabla & "_Idiomas ")
                sbSQL.Append("ON " & sNombreTabla & "." & sNombreColumnaJoin)
                sbSQL.Append(" = " & sNombreTabla & "_Idiomas." & sNombreColumnaJoin & " ")
            End If

            ' Si se solicitan los datos no dados de baja
            If bDescartarDadosBaja = True Then
                sbSQL.Append(" WHERE Fecha_Final is NULL ")
            End If

            ' Si se proporcionado cualquier condición se añade a la consulta
            If sWhere <> "" Then
                If bDescartarDadosBaja = False Then
                    sbSQL.Append(" WHERE " & sWhere)
                Else
                    sbSQL.Append(" AND " & sWhere)
                End If
            End If

            oSqlCommand = Database.Item("DBCentral").NewCommand(sbSQL.ToString())

        Catch ex As System.Exception
            ' Si salta cualquier tipo de excepción:

            ' Liberar recursos y evitar que se devuelva una instancia promocionable 
            ' a "Nothing" para que el sistema libere la referencia y quede 
            ' recolectable por el GarbageCollector
            If Not oSqlCommand Is Nothing Then
                oSqlCommand.Dispose()
                oSqlCommand = Nothing
            End If

            ' Guardar el error
            LogServer.SaveErrorInLogFile(ex)

            ' Lanzar excepción controlada
            Throw New Generic.Log.LogSavedException()

        Finally
            ' Liberación de recursos
            sbSQL = Nothing

        End Try

        Return oSqlCommand

    End Function

    ''' <summary>
    ''' Devuelve el comando necesario para obtener los datos de una tabla de tipos en un idioma determinado
    ''' </summary>
    ''' <param name="sNombreTabla">Nombre de la tabla de la que vamos a obtener los datos</param>
    ''' <param name="sNombreColumnaJoin">Nombre de la columna por la que vamos a hacer join</param>
    ''' <param name="bDescartarDadosBaja">Va a descartar o no los elementos dados de baja</param>
    ''' <param name="iIdioma">Id del idioma por el que se van a filtrar los resultados</param>
    ''' <returns>Comando</returns>
    Friend Function dbCmdSelectTablaTiposConIdioma(ByVal sNombreTabla As String, ByVal sNombreColumnaJoin As String, ByVal bDescartarDadosBaja As Boolean, ByVal iIdioma As Byte) As System.Data.IDbCommand

        Dim oSqlCommand As System.Data.IDbCommand
        Dim sbSQL As StringBuilder

        Try

            sbSQL = New StringBuilder

            sbSQL.Append("SELECT  " & sNombreTabla & ".*,  " & sNombreTabla & "_idiomas.* ")
            sbSQL.Append("FROM " & sNombreTabla & " ")
            sbSQL.Append("INNER JOIN " & sNombreTabla & "_Idiomas ")
            sbSQL.Append("On " & sNombreTabla & "." & sNombreColumnaJoin)
            sbSQL.Append(" = " & sNombreTabla & "_Idiomas." & sNombreColumnaJoin & " ")

            ' Si se están solicitando los elementos vigentes
            If bDescartarDadosBaja = True Then
                sbSQL.Append(" WHERE ")
                Dim bPrimeraClausula As Boolean = True

                ' Se solicitan sólo los elementos vigentes
                If bDescartarDadosBaja = True Then
                    If bPrimeraClausula = True Then
                        bPrimeraClausula = False
                    Else
                        sbSQL.Append("And ")
                    End If
                    sbSQL.Append("Fecha_Final Is NULL ")
                End If
            End If
            sbSQL.Append(" AND Id_idioma  = " & iIdioma.ToString)

            oSqlCommand = Database.Item("DBCentral").NewCommand(sbSQL.ToString())

        Catch ex As System.Exception
            ' Si salta cualquier tipo de excepción:

            ' Liberar recursos y evitar que se devuelva una instancia promocionable 
            ' a "Nothing" para que el sistema libere la referencia y quede 
            ' recolectable por el GarbageCollector
            If Not oSqlCommand Is Nothing Then oSqlCommand.Dispose()
            oSqlCommand = Nothing

            ' Guardar el error
            LogServer.SaveErrorInLogFile(ex)

            ' Lanzar excepción controlada
            Throw New Generic.Log.LogSavedException()

        Finally
            ' Liberación de recursos
            sbSQL = Nothing

        End Try

        Return oSqlCommand

    End Function

    ''' <summary>
    ''' Devuelve el comando necesario para obtener el tipo de entidad
    ''' a partir del id_Entidad y sus colaboradoras
    ''' </summary>
    ''' <param name="iIdEntidad">id entidad</param>
    ''' <returns>Comando</returns>
    Friend Function dbCmdSelectEntidadCSW(ByVal iIdEntidad As Integer) As System.Data.IDbCommand
        Dim oSqlCommand As System.Data.IDbCommand
        Dim sbSQL As StringBuilder

        Try
            sbSQL = New StringBuilder

            'Seleccionamos el tipo de entidad, de las entidades gestoras por la tabla encargantes
            sbSQL.Append("Select dee.id_entidad As Id_Entidad, dee.Id_Tipo_Entidad As Id_Tipo_Entidad, dee.Observaciones As Observaciones ")
            sbSQL.Append("FROM datos_entidades_entidades As dee ")
            sbSQL.Append("INNER JOIN Encargantes As e On dee.Id_Entidad = e.Id_Encargante ")
            sbSQL.Append("WHERE dee.Id_Entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))
            sbSQL.Append(" UNION ")
            sbSQL.Append(" Select DATOS_ENTIDADES_Colaboradoras.Id_Entidad_Colaboradora As Id_Entidad, ")
            sbSQL.Append(" Case When ARQ_Colegiados.Id_Tipo_Colegiado = 1 Then 3 Else 4 End As Id_Tipo_Entidad, ")
            'Si es Individual 3, En caso de Sociedad 4
            sbSQL.Append(" datos_entidades_entidades.Observaciones As Observaciones")
            sbSQL.Append(" FROM datos_entidades_entidades ")
            sbSQL.Append(" INNER JOIN DATOS_ENTIDADES_Colaboradoras ")
            sbSQL.Append(" On datos_entidades_entidades.Id_Entidad = DATOS_ENTIDADES_Colaboradoras.Id_Entidad_Colaboradora ")
            sbSQL.Append(" LEFT JOIN ARQ_Colegiados ")
            sbSQL.Append(" On ARQ_Colegiados.Id_Entidad = datos_entidades_entidades.Id_Entidad  And  ARQ_Colegiados.Id_Colegiado_Actual = ARQ_Colegiados.Id_Colegiado ")
            sbSQL.Append(" LEFT JOIN datos_entidades_personas ")
            sbSQL.Append(" On datos_entidades_personas.Id_Entidad = datos_entidades_entidades.Id_Entidad ")
            sbSQL.Append(" LEFT JOIN datos_entidades_organismos ")
            sbSQL.Append(" On datos_entidades_organismos.Id_Entidad = datos_entidades_entidades.Id_Entidad ")
            sbSQL.Append(" WHERE DATOS_ENTIDADES_Colaboradoras.Id_Entidad =  " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))

            oSqlCommand = Database.Item("DBCentral").NewCommand(sbSQL.ToString())

        Catch ex As System.Exception
            ' Si salta cualquier tipo de excepción:

            ' Liberar recursos y evitar que se devuelva una instancia promocionable 
            ' a "Nothing" para que el sistema libere la referencia y quede 
            ' recolectable por el GarbageCollector
            If Not oSqlCommand Is Nothing Then oSqlCommand.Dispose()
            oSqlCommand = Nothing

            ' Guardar el error
            LogServer.SaveErrorInLogFile(ex)

            ' Lanzar excepción controlada
            Throw New Generic.Log.LogSavedException()

        Finally
            ' Liberación de recursos
            sbSQL = Nothing

        End Try

        Return oSqlCommand


    End Function

    ''' <summary>
    ''' Devuelve el comando necesario para obtener el tipo de entidad a partir de una serie de ids de entidades
    ''' </summary>
    ''' <param name="sIdsEntidades">cadena con los ids separado por comas</param>
    ''' <returns>Comando</returns>
    Friend Function dbCmdSelectEntidadesCSW(ByVal sIdsEntidades As String) As System.Data.IDbCommand
        Dim oSqlCommand As System.Data.IDbCommand
        Dim sbSQL As StringBuilder

        Try
            sbSQL = New StringBuilder

            'Seleccionamos el tipo de entidad, de las entidades gestoras por la tabla encargantes
            sbSQL.Append(" Select dee.id_entidad As Id_Entidad, dee.Id_Tipo_Entidad As Id_Tipo_Entidad, dee.Observaciones As Observaciones ")
            sbSQL.Append(" FROM datos_entidades_entidades As dee ")
            sbSQL.Append(" INNER JOIN Encargantes As e On dee.Id_Entidad = e.Id_Encargante ")
            sbSQL.Append(" WHERE dee.Id_Entidad In " & ListaIdsEntidadesSQL(sIdsEntidades))
            sbSQL.Append(" UNION ")
            sbSQL.Append(" Select DATOS_ENTIDADES_ENTIDADES.Id_Entidad As Id_Entidad, ")
            sbSQL.Append(" Case When ARQ_Colegiados.Id_Tipo_Colegiado = 1 Then 3 Else 4 End As Id_Tipo_Entidad, ")
            'Si es Individual 3, En caso de Sociedad 4
            sbSQL.Append(" datos_entidades_entidades.Observaciones As Observaciones ")
            sbSQL.Append(" FROM datos_entidades_entidades ")
            sbSQL.Append(" LEFT JOIN ARQ_Colegiados ")
            sbSQL.Append(" On ARQ_Colegiados.Id_Entidad = datos_entidades_entidades.Id_Entidad")
            sbSQL.Append(" LEFT JOIN datos_entidades_personas ")
            sbSQL.Append(" On datos_entidades_personas.Id_Entidad = datos_entidades_entidades.Id_Entidad ")
            sbSQL.Append(" LEFT JOIN datos_entidades_organismos ")
            sbSQL.Append(" On datos_entidades_organismos.Id_Entidad = datos_entidades_entidades.Id_Entidad ")
            sbSQL.Append(" WHERE DATOS_ENTIDADES_ENTIDADES.Id_Entidad In " & ListaIdsEntidadesSQL(sIdsEntidades) & " And (ARQ_Colegiados.Id_Colegiado_Actual = ARQ_Colegiados.Id_Colegiado)")

            oSqlCommand = Database.Item("DBCentral").NewCommand(sbSQL.ToString())

        Catch ex As System.Exception
            ' Si salta cualquier tipo de excepción:

            ' Liberar recursos y evitar que se devuelva una instancia promocionable 
            ' a "Nothing" para que el sistema libere la referencia y quede 
            ' recolectable por el GarbageCollector
            If Not oSqlCommand Is Nothing Then oSqlCommand.Dispose()
            oSqlCommand = Nothing

            ' Guardar el error
            LogServer.SaveErrorInLogFile(ex)

            ' Lanzar excepción controlada
            Throw New Generic.Log.LogSavedException()

        Finally
            ' Liberación de recursos
            sbSQL = Nothing

        End Try

        Return oSqlCommand

    End Function

    ''' <summary>
    ''' Devuelve el comando necesario para obtener los ids de los encargantes de una entidad
    ''' </summary>
    ''' <param name="iIdPropietario">Id de la entidad propietaria de los encargantes</param>
    ''' <returns>Comando</returns>
    Friend Function dbCmdSelectIdsEncargantesCSW(ByVal iIdPropietario As Integer) As System.Data.IDbCommand

        Dim oSqlCommand As System.Data.IDbCommand
        Dim sbSQL As StringBuilder

        Try
            sbSQL = New StringBuilder

            'Busca el id_entidad de las personas de la entidad propietaria
            sbSQL.Append(" Select dep.Id_Entidad")
            sbSQL.Append(" FROM DATOS_ENTIDADES_Entidades As dee INNER JOIN ")
            sbSQL.Append(" DATOS_ENTIDADES_Personas As dep On dee.Id_Entidad = dep.Id_Entidad ")
            sbSQL.Append(" WHERE(dee.Id_Propietario = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdPropietario) & ")")
            sbSQL.Append(" UNION ")
            sbSQL.Append(" Select deo.Id_Entidad")
            sbSQL.Append(" FROM   DATOS_ENTIDADES_Organismos As deo INNER JOIN")
            sbSQL.Append(" DATOS_ENTIDADES_Entidades As dee On deo.Id_Entidad = dee.Id_Entidad")
            sbSQL.Append(" WHERE(dee.Id_Propietario = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdPropietario) & ") ")

            oSqlCommand = Database.Item("DBCentral").NewCommand(sbSQL.ToString())

        Catch ex As System.Exception
            ' Si salta cualquier tipo de excepción:

            ' Liberar recursos y evitar que se devuelva una instancia promocionable 
            ' a "Nothing" para que el sistema libere la referencia y quede 
            ' recolectable por el GarbageCollector
            If Not oSqlCommand Is Nothing Then oSqlCommand.Dispose()
            oSqlCommand = Nothing

            ' Guardar el error
            LogServer.SaveErrorInLogFile(ex)

            ' Lanzar excepción controlada
            Throw New Generic.Log.LogSavedException()

        Finally
            ' Liberación de recursos
            sbSQL = Nothing

        End Try

        Return oSqlCommand

    End Function

    ''' <summary>
    ''' Devuelve el comando necesario para obtener los datos de la persona en Central
    ''' a partir de varios id_Entidades
    ''' </summary>
    ''' <param name="sIdsEntidades">cadena de texto con los ids separados por comas</param>
    ''' <returns>Comando</returns>
    Friend Function dbCmdSelectPersonasCSW(ByVal sIdsEntidades As String) As System.Data.IDbCommand

        Dim oSqlCommand As System.Data.IDbCommand
        Dim sbSQL As StringBuilder

        Try
            sbSQL = New StringBuilder

            sbSQL.Append(" Select dep.id_Entidad, dep.Nombre, dep.Apellido1, dep.Apellido2, dep.Fecha_Nacimiento, dep.Sexo, dee.NIF, dee.Id_Propietario, dee.Observaciones As Observaciones ")
            sbSQL.Append(" FROM datos_entidades_entidades As dee , datos_entidades_personas As dep ")
            sbSQL.Append(" WHERE dee.id_entidad = dep.id_entidad ")
            sbSQL.Append(" And dep.Id_Entidad In " & ListaIdsEntidadesSQL(sIdsEntidades))

            oSqlCommand = Database.Item("DBCentral").NewCommand(sbSQL.ToString())

        Catch ex As System.Exception
            ' Si salta cualquier tipo de excepción:

            ' Liberar recursos y evitar que se devuelva una instancia promocionable 
            ' a "Nothing" para que el sistema libere la referencia y quede 
            ' recolectable por el GarbageCollector
            If Not oSqlCommand Is Nothing Then oSqlCommand.Dispose()
            oSqlCommand = Nothing

            ' Guardar el error
            LogServer.SaveErrorInLogFile(ex)

            ' Lanzar excepción controlada
            Throw New Generic.Log.LogSavedException()

        Finally
            ' Liberación de recursos
            sbSQL = Nothing

        End Try

        Return oSqlCommand

    End Function

    ''' <summary>
    ''' Reconstruye la lista de ids de entidades como literales numéricos entre paréntesis
    ''' </summary>
    ''' <param name="sIdsEntidades">cadena con los ids separados por comas</param>
    ''' <returns>Lista de ids para una cláusula IN</returns>
    Private Function ListaIdsEntidadesSQL(ByVal sIdsEntidades As String) As String
        Dim sbIds As New StringBuilder
        For Each sId As String In sIdsEntidades.Trim().TrimStart("("c).TrimEnd(")"c).Split(","c)
            If sId.Trim() <> "" Then
                If sbIds.Length > 0 Then sbIds.Append(",")
                sbIds.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(Integer.Parse(sId.Trim(), System.Globalization.CultureInfo.InvariantCulture)))
            End If
        Next
        Return "(" & sbIds.ToString() & ")"
    End Function

#End Region
End Module
