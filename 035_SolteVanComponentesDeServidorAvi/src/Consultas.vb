Option Explicit On

Imports Generic.Databases
Imports Generic.ServiceComponents
Imports Generic.Log.Server

''' <summary>
''' Builds the SQL text of every notice command for the DBCentral connection and returns it as an
''' unexecuted IDbCommand. The caller runs it and disposes it. Values are put into the text itself,
''' through QueryLiteral or as plain integers; none of these builders adds command parameters, so
''' each one yields a complete statement. Every builder writes any failure to the error log and
''' throws LogSavedException in its place, so callers never see the original exception type.
''' </summary>
Module Consultas
    ''' <summary>
    ''' Column name of the waiting flag in the pending queue. The SqlServer window queries return
    ''' the same column under the alias 'E.'.
    ''' </summary>
    Public Const EN_ESPERA As String = "En_Espera"


    'Constantes de campos
    Public Const ID_AVISO As String = "Id_Aviso"
    Public Const ID_TIPO_SERIE As String = "Id_Tipo_Serie"
    Public Const ID_TIPO_CANAL As String = "Id_Tipo_Canal"
    Public Const ID_TIPO_FORMATO_AVISO As String = "Id_Tipo_Formato_Aviso"
    Public Const ID_ENTIDAD As String = "Id_Entidad"
    Public Const FECHA_GENERACION As String = "Fecha_Generacion"
    Public Const MENSAJE As String = "Mensaje"
    Public Const FECHA_AVISO As String = "Fecha_Aviso"
    Public Const USUARIO_REGISTRA As String = "Usuario_Registra"
    Public Const ID_OBJETO_AVISABLE As String = "Id_Objeto_Unico_Avisable"
    Public Const ULTIMA_MODIFICACION_FECHA As String = "Ultima_Modificacion_Fecha"
    Public Const ULTIMA_MODIFICACION_USUARIO As String = "Ultima_Modificacion_Usuario"
    Public Const ACUSE_RECIBO As String = "Acuse_Recibo"
    Public Const ADJUNTOS As String = "Adjuntos"

    'Contante que se usa cuando se crea un aviso por canal Mail
    Private Const TIPO_MAIL_AVISO As Int32 = 3

    ''' <summary>
    ''' Crea el comando que consulta los datos del usuario
    ''' </summary>
    ''' <param name="iIdIdioma">Identificador del idioma de la Aplicación</param>
    ''' <param name="sUsuario">
    ''' Cadena que contiene el usuario al que se le van a consultar los datos
    ''' del usuario
    ''' </param>
    ''' <returns>El comando</returns>
    Public Function dbCmdSelectInfoUsuarioParaAvisos(ByVal iIdIdioma As Integer, _
            ByVal sUsuario As String) As System.Data.IDbCommand
        Dim oStringBuilder As System.Text.StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing

        Try
            ' The capacity is only a starting size; the builder grows if the text turns out
            ' longer.
            oStringBuilder = New System.Text.StringBuilder(986)

            ' Returns one row per active configuration key of the user (fecha_final IS NULL) in
            ' the given language. The display name is repeated on every row. An empty result
            ' therefore cannot tell an unknown user from a user with no active keys.
            oStringBuilder.Append("SELECT configuracion_usuarios.clave , configuracion_usuarios.valor ")
            ' The person name is tried first and the organisation name is the fallback, the
            ' opposite order from the window queries. Under the default SQL Server setting, '+'
            ' with a NULL part gives NULL. A person missing either surname therefore falls through
            ' to the organisation name, or to NULL when there is none.
            oStringBuilder.Append(", coalesce ( datos_entidades_personas.nombre ")
            oStringBuilder.Append("+ ' ' + datos_entidades_personas.apellido1 + ' ' + datos_entidades_personas.apellido2 ")
            oStringBuilder.Append(", datos_entidades_organismos.nombre ) AS nombre ")
            oStringBuilder.Append("FROM seg_usuarios ")
            ' The INNER JOIN with configuracion_usuarios drops users that have no configuration
            ' rows at all.
            oStringBuilder.Append("INNER JOIN configuracion_usuarios ON seg_usuarios.id_entidad ")
            oStringBuilder.Append("= configuracion_usuarios.id_entidad_usuario ")
            oStringBuilder.Append("LEFT OUTER JOIN datos_entidades_organismos ON seg_usuarios.id_entidad ")
            oStringBuilder.Append("= datos_entidades_organismos.id_entidad ")
            oStringBuilder.Append("LEFT OUTER JOIN datos_entidades_personas ON seg_usuarios.id_entidad ")
            oStringBuilder.Append("= datos_entidades_personas.id_entidad ")
            oStringBuilder.Append( _
            "WHERE ( configuracion_usuarios.fecha_final IS NULL ) AND ( configuracion_usuarios.id_idioma ")
            oStringBuilder.Append("= ")
            ' The language id is written as a plain integer, not through QueryLiteral.
            oStringBuilder.Append(iIdIdioma)
            oStringBuilder.Append(" ) AND ( seg_usuarios.id_nombre_usuario = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            oStringBuilder.Append(" ")
            oStringBuilder.Append(") ")

            ' The user name goes through QueryLiteral.FromString, so quotes in it are handled by
            ' that helper rather than here.
            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception

            ' Any command already built is disposed before the failure is logged and
            ' LogSavedException replaces the original exception. This pattern repeats in every
            ' builder below.
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Función que crea el comando para seleccionar de la tabla
    ''' cola Cola_Avisos_Pendientes todos los avisos pendientes
    ''' </summary>
    ''' <returns>El oCommand creado</returns>
    Public Function dbCmdSelectAvisosPendientes() As System.Data.IDbCommand
        Dim oStringBuilder As System.Text.StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing

        Try
            oStringBuilder = New System.Text.StringBuilder(56)

            ' Returns every column of every queued notice, with no language, delegation or
            ' ordering. Row order is whatever the database returns.
            oStringBuilder.Append("SELECT * ")
            oStringBuilder.Append("FROM Cola_Avisos_Pendientes ")

            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' This is the unfiltered window. The values -1 for delegation, series and channel turn off
    ''' each of those filters in the SqlServer builder.
    ''' </summary>
    Public Function dbCmdSelectAvisosPendientesParaVentana(ByVal iIdIdioma As Integer) As System.Data.IDbCommand

        Dim dbCmd As System.Data.IDbCommand = Nothing

        Try
            ' -1 is the "no filter" value for delegation, series and channel.
            Return dbCmdSelectAvisosPendientesParaVentana(iIdIdioma, -1, -1, -1)

        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        End Try

    End Function
    ''' <summary>
    ''' Crea el oComando que obtiene de la base de datos los datos de todos los avisos
    ''' pendientes para poder hacer una ventana
    ''' </summary>
    ''' <param name="iIdIdioma">Identificador del idioma</param>
    ''' <returns>Objeto comando</returns>
    Public Function dbCmdSelectAvisosPendientesParaVentana(ByVal iIdIdioma As Integer, ByVal iIdDelegacionTramiteDocumento As Integer, ByVal iIdSerie As Constantes.ETipoSerie, ByVal iIdCanal As Constantes.ETipoCanal) As System.Data.IDbCommand

        Dim dbCmd As System.Data.IDbCommand = Nothing

        ' Only OleDB and SqlClient are handled. With any other provider no command is built, and
        ' Nothing is returned without an error.
        Try
            'Según el proveedor, llamaremos a la función
            'correspondiente
            If Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.OleDB Then
                ' The OleDB query has no delegation, series, channel or user filter, so those
                ' arguments only affect the SqlClient path.
                dbCmd = dbCmdSelectAvisosPendientesParaVentanaOleDB(iIdIdioma, -1)
            ElseIf Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer Then
                ' The delegation id is converted to text because the SqlServer builder takes it as
                ' a string. The empty name leaves out the last-modifying-user filter.
                dbCmd = dbCmdSelectAvisosPendientesObjetoAvisableDocumentoParaVentanaSqlServer(iIdIdioma, CStr(iIdDelegacionTramiteDocumento), iIdSerie, iIdCanal, "")
            End If
        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        End Try

        Return dbCmd
    End Function


    ''' <summary>
    ''' Same as the four-argument form plus snombre, which filters by the user who last modified the
    ''' notice. An empty snombre means every user.
    ''' </summary>
    Public Function dbCmdSelectAvisosPendientesParaVentana(ByVal iIdIdioma As Integer, ByVal iIdDelegacionTramiteDocumento As Integer, ByVal iIdSerie As Constantes.ETipoSerie, ByVal iIdCanal As Constantes.ETipoCanal, ByVal snombre As String) As System.Data.IDbCommand

        Dim dbCmd As System.Data.IDbCommand = Nothing

        Try
            'Según el proveedor, llamaremos a la función
            'correspondiente
            If Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.OleDB Then
                dbCmd = dbCmdSelectAvisosPendientesParaVentanaOleDB(iIdIdioma, -1)
            ElseIf Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer Then
                ' snombre is passed through as it is; the SqlServer builder treats empty and
                ' Nothing alike.
                dbCmd = dbCmdSelectAvisosPendientesObjetoAvisableDocumentoParaVentanaSqlServer(iIdIdioma, CStr(iIdDelegacionTramiteDocumento), iIdSerie, iIdCanal, snombre)
            End If
        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Crea el oComando que obtiene de la base de datos los datos de todos los avisos
    ''' pendientes para poder hacer una ventana
    ''' </summary>
    ''' <param name="iIdIdioma">Identificador del idioma</param>
    ''' <returns>Objeto comando</returns>
    Public Function dbCmdSelectAvisosPendientesObjetoAvisableDocumentoParaVentanaSqlServer(ByVal iIdIdioma As Integer, ByVal iIdDelegacionTramiteDocumento As String, ByVal iIdSerie As Integer, ByVal iIdCanal As Integer, ByVal snombre As String) As System.Data.IDbCommand
        Dim oStringBuilder As System.Text.StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing

        Try
            oStringBuilder = New System.Text.StringBuilder(1744)
            ' Lists queued notices attached to a document. The column list matches the file-level
            ' variant column for column; there, Id_Documento is 0. The two results can therefore
            ' be shown in the same grid.
            oStringBuilder.Append("SELECT cola_avisos_pendientes.id_entidad, cola_avisos_pendientes.id_aviso ,  cola_avisos_pendientes.fecha_generacion ")
            oStringBuilder.Append(", tipos_canales_idiomas.nombre AS tipo_canal , ")
            ' 'E.' is the waiting flag, under a short grid header.
            oStringBuilder.Append("tipos_formatos_avisos.nombre AS tipo_formato , cola_avisos_pendientes.en_espera as 'E.'")
            ' The organisation name wins, and the person name is the fallback. Under the default
            ' SQL Server setting, that person name is NULL if any of its three parts is NULL.
            oStringBuilder.Append(", isnull ( organismos.nombre , personas.nombre ")
            oStringBuilder.Append("+ ' ' + personas.apellido1 + ' ' + personas.apellido2 ) AS Destinatario ")
            oStringBuilder.Append(", cola_avisos_pendientes.mensaje , tipos_series_idiomas.nombre ")
            ' Referencia is the file code, a comma and the document id. For example, file 'AB12'
            ' with document 7 gives 'AB12,7'.
            oStringBuilder.Append("AS Serie , Expedientes.Expediente_Codigo+','+convert(varchar,documentos.id_documento) as Referencia,documentos.id_Expediente,documentos.id_Documento,tipos_canales_idiomas.id_tipo_Canal, Adjuntos as Adj, Acuse_Recibo  ")
            oStringBuilder.Append(" FROM Documentos INNER JOIN ")
            oStringBuilder.Append(" Expedientes ON Documentos.Id_Expediente = Expedientes.Id_Expediente INNER JOIN ")
            ' Nested join. The queue and its type tables are joined first, and the ON that follows
            ' them ties that group to Documentos. Because the join is INNER, only notices whose
            ' avisable object is a document are listed.
            oStringBuilder.Append(" Cola_Avisos_Pendientes INNER JOIN ")
            oStringBuilder.Append(" Tipos_Canales_Idiomas ON Cola_Avisos_Pendientes.Id_Tipo_Canal = Tipos_Canales_Idiomas.Id_Tipo_Canal INNER JOIN ")
            oStringBuilder.Append(" TIPOS_Formatos_Avisos ON Cola_Avisos_Pendientes.Id_Tipo_Formato_Aviso = TIPOS_Formatos_Avisos.Id_Tipo_Formato_Aviso INNER JOIN ")
            oStringBuilder.Append(" TIPOS_Series_Idiomas ON Cola_Avisos_Pendientes.Id_Tipo_Serie = TIPOS_Series_Idiomas.Id_Tipo_Serie ON  ")
            oStringBuilder.Append(" Documentos.Id_Objeto_Unico_Avisable = Cola_Avisos_Pendientes.Id_Objeto_Unico_Avisable LEFT OUTER JOIN ")
            ' Organisations and persons are both optional. A recipient found in neither table
            ' still appears, with a NULL Destinatario.
            oStringBuilder.Append(" DATOS_ENTIDADES_Organismos organismos ON Cola_Avisos_Pendientes.Id_Entidad = organismos.Id_Entidad LEFT OUTER JOIN ")
            oStringBuilder.Append(" DATOS_ENTIDADES_Personas personas ON Cola_Avisos_Pendientes.Id_Entidad = personas.Id_Entidad ")
            oStringBuilder.Append(" WHERE ")
            ' Both type tables hold one row per language. Filtering both on the same language
            ' gives one row per notice. A language missing from either table hides the notice.
            oStringBuilder.Append( _
                    " ( tipos_canales_idiomas.id_idioma = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma) & ") ")
            oStringBuilder.Append( _
                    "  AND ( tipos_series_idiomas.id_idioma = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma) & ") ")
            ' The delegation arrives as text and is compared numerically with -1. So '-1', which
            ' the overloads pass, turns the filter off. Text that is not a number makes the
            ' comparison itself throw, and that ends in LogSavedException.
            If iIdDelegacionTramiteDocumento <> -1 Then
                oStringBuilder.Append( _
                    " and documentos.id_delegacion_tramite= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDelegacionTramiteDocumento))
            End If
            ' Channel and series ids are appended as plain integers, and -1 leaves each filter
            ' out.
            If iIdCanal <> -1 Then
                oStringBuilder.Append( _
                    " and cola_avisos_pendientes.id_tipo_canal=  " & iIdCanal.ToString & "")
            End If
            If iIdSerie <> -1 Then
                oStringBuilder.Append( _
            " and cola_avisos_pendientes.id_tipo_serie=  " & iIdSerie.ToString & "")
            End If
            ' snombre is matched exactly against the last modifying user. An empty string, or
            ' Nothing (which VB compares as equal to ""), leaves the filter out.
            If snombre <> "" Then
                oStringBuilder.Append( _
            " and cola_avisos_pendientes.ultima_modificacion_usuario=  " & Database.Item("DBCentral").QueryLiteral.FromString(snombre))
            End If
            ' Newest generation first, then by series name and channel name in the chosen
            ' language.
            oStringBuilder.Append("ORDER BY cola_avisos_pendientes.fecha_generacion DESC , tipos_series_idiomas.nombre ")
            oStringBuilder.Append(", tipos_canales_idiomas.nombre ")

            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd
    End Function


    ''' <summary>
    ''' Crea el oComando que obtiene de la base de datos los datos de todos los avisos
    ''' pendientes para poder hacer una ventana
    ''' </summary>
    ''' <param name="iIdIdioma">Identificador del idioma</param>
    ''' <returns>Objeto comando</returns>
    Public Function dbCmdSelectAvisosPendientesObjetoAvisableExpedienteParaVentanaSqlServer(ByVal iIdIdioma As Integer, _
                ByVal sCodigoDelegacionTramite As String, ByVal iIdSerie As Integer, ByVal iIdCanal As Integer) As System.Data.IDbCommand
        Dim oStringBuilder As System.Text.StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing

        Try
            oStringBuilder = New System.Text.StringBuilder(1744)
            ' Same columns as the document variant. Id_Documento is the constant 0, and Referencia
            ' is the file code followed by three spaces.
            oStringBuilder.Append("SELECT cola_avisos_pendientes.id_entidad ,cola_avisos_pendientes.id_aviso , cola_avisos_pendientes.fecha_generacion ")
            oStringBuilder.Append(", tipos_canales_idiomas.nombre AS tipo_canal , ")
            oStringBuilder.Append("tipos_formatos_avisos.nombre AS tipo_formato , cola_avisos_pendientes.en_espera as 'E.'")
            oStringBuilder.Append(", isnull ( organismos.nombre , personas.nombre ")
            oStringBuilder.Append("+ ' ' + personas.apellido1 + ' ' + personas.apellido2 ) AS Destinatario ")
            oStringBuilder.Append(", cola_avisos_pendientes.mensaje , tipos_series_idiomas.nombre ")
            oStringBuilder.Append(" AS Serie , Expedientes.Expediente_Codigo + '   ' as Referencia,expedientes.id_Expediente,0 as Id_Documento,tipos_canales_idiomas.id_tipo_Canal, Adjuntos as Adj, Acuse_Recibo ")
            ' Same nested join as the document variant, but tied to Expedientes. Only notices
            ' whose avisable object is a file itself are listed.
            oStringBuilder.Append(" FROM         Expedientes INNER JOIN ")
            oStringBuilder.Append(" Cola_Avisos_Pendientes INNER JOIN ")
            oStringBuilder.Append(" Tipos_Canales_Idiomas ON Cola_Avisos_Pendientes.Id_Tipo_Canal = Tipos_Canales_Idiomas.Id_Tipo_Canal INNER JOIN ")
            oStringBuilder.Append(" TIPOS_Formatos_Avisos ON Cola_Avisos_Pendientes.Id_Tipo_Formato_Aviso = TIPOS_Formatos_Avisos.Id_Tipo_Formato_Aviso INNER JOIN ")
            oStringBuilder.Append(" TIPOS_Series_Idiomas ON Cola_Avisos_Pendientes.Id_Tipo_Serie = TIPOS_Series_Idiomas.Id_Tipo_Serie ON  ")
            oStringBuilder.Append(" Expedientes.Id_Objeto_Unico_Avisable = Cola_Avisos_Pendientes.Id_Objeto_Unico_Avisable LEFT OUTER JOIN ")
            oStringBuilder.Append(" DATOS_ENTIDADES_Organismos AS organismos ON Cola_Avisos_Pendientes.Id_Entidad = organismos.Id_Entidad LEFT OUTER JOIN ")
            oStringBuilder.Append(" DATOS_ENTIDADES_Personas AS personas ON Cola_Avisos_Pendientes.Id_Entidad = personas.Id_Entidad ")
            oStringBuilder.Append("WHERE ")
            oStringBuilder.Append( _
                    " ( tipos_canales_idiomas.id_idioma = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma) & ") ")
            oStringBuilder.Append( _
                    "  AND ( tipos_series_idiomas.id_idioma = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma) & ") ")
            ' The delegation code is compared with the first two characters of the file code, so
            ' only a two-character code can match. For example, '03' matches every file code
            ' beginning with '03'. An empty code skips the filter.
            If sCodigoDelegacionTramite <> "" Then
                oStringBuilder.Append( _
                    " and substring(expediente_codigo,1,2)= " & Database.Item("DBCentral").QueryLiteral.FromString(sCodigoDelegacionTramite))
            End If
            If iIdCanal <> -1 Then
                oStringBuilder.Append( _
                     " and cola_avisos_pendientes.id_tipo_canal=  " & iIdCanal.ToString & "")
            End If
            If iIdSerie <> -1 Then
                oStringBuilder.Append( _
            " and cola_avisos_pendientes.id_tipo_serie=  " & iIdSerie.ToString & "")
            End If
            oStringBuilder.Append("ORDER BY cola_avisos_pendientes.fecha_generacion DESC , tipos_series_idiomas.nombre ")
            oStringBuilder.Append(", tipos_canales_idiomas.nombre ")

            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Crea el oComando que obtiene de la base de datos los datos de todos los avisos
    ''' pendientes para poder hacer una ventana (proveedor OleDB)
    ''' </summary>
    ''' <param name="iIdIdioma">Identificador del idioma</param>
    ''' <param name="iIdDelegacionTramiteDocumento">Identificador de la delegación trámite del 
    ''' pendiente de avisos</param>
    ''' <returns>Objeto comando</returns>
    Public Function dbCmdSelectAvisosPendientesParaVentanaOleDB(ByVal iIdIdioma As Integer, ByVal iIdDelegacionTramiteDocumento As Integer) As System.Data.IDbCommand
        Dim oStringBuilder As System.Text.StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing

        Try
            oStringBuilder = New System.Text.StringBuilder(1327)

            ' Jet variant of the window. It has no Referencia and no ids other than id_aviso, and
            ' it applies only the language filter.
            oStringBuilder.Append("SELECT cola_avisos_pendientes.id_aviso,cola_avisos_pendientes.fecha_generacion , tipos_canales_idiomas.nombre ")
            oStringBuilder.Append("AS tipo_canal , tipos_formatos_avisos.nombre AS tipo_formato , cola_avisos_pendientes.En_Espera,")
            ' Jet has no two-argument ISNULL, so iif chooses between the organisation name and the
            ' built person name.
            oStringBuilder.Append("iif (not isnull(organismos.nombre) ,organismos.nombre , personas.nombre + ' ' ")
            oStringBuilder.Append("+ personas.apellido1 + ' ' ")
            oStringBuilder.Append("+ personas.apellido2 ) AS Destinatario , cola_avisos_pendientes.mensaje ")
            oStringBuilder.Append(", tipos_series_idiomas.nombre as Serie ")
            ' Jet needs each additional join wrapped in parentheses. That is why the text opens
            ' with '((((' and puts a ')' before each later JOIN.
            oStringBuilder.Append("FROM (((( cola_avisos_pendientes ")
            oStringBuilder.Append("INNER JOIN tipos_canales_idiomas ON cola_avisos_pendientes.id_tipo_canal ")
            oStringBuilder.Append("= tipos_canales_idiomas.id_tipo_canal ")
            oStringBuilder.Append(" )INNER JOIN tipos_formatos_avisos ON cola_avisos_pendientes.id_tipo_formato_aviso ")
            oStringBuilder.Append("= tipos_formatos_avisos.id_tipo_formato_aviso ")
            oStringBuilder.Append(" )INNER JOIN tipos_series_idiomas ON cola_avisos_pendientes.id_tipo_serie ")
            oStringBuilder.Append("= tipos_series_idiomas.id_tipo_serie ")
            oStringBuilder.Append(" )LEFT OUTER JOIN datos_entidades_organismos organismos ")
            oStringBuilder.Append("ON cola_avisos_pendientes.id_entidad = organismos.id_entidad ")
            oStringBuilder.Append(" )LEFT OUTER JOIN datos_entidades_personas personas ")
            oStringBuilder.Append("ON cola_avisos_pendientes.id_entidad = personas.id_entidad ")
            oStringBuilder.Append("WHERE  ")
            oStringBuilder.Append( _
                " ( tipos_canales_idiomas.id_idioma = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma) & " ")
            oStringBuilder.Append( _
                ") AND ( tipos_series_idiomas.id_idioma = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma) & " ")
            oStringBuilder.Append(") ")


            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Crea el oComando que obtiene de la base de datos los datos de todos las comunicaciones
    ''' manuales pendientes que hay registradas en la BDs
    ''' </summary>
    ''' <param name="iIdIdioma">Identificador del idioma de la aplicación</param>
    ''' <returns>Objeto comando</returns>
    Public Function dbCmdSelectAvisosPendientesManualesParaVentana(ByVal iIdIdioma As Integer, ByVal iIdDelegacion As Number) As System.Data.IDbCommand
        Dim oStringBuilder As System.Text.StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing

        Try
            oStringBuilder = New System.Text.StringBuilder(1573)

            oStringBuilder.Append("SELECT cola_avisos_pendientes.id_aviso , cola_avisos_pendientes.fecha_generacion ")
            oStringBuilder.Append(", cola_avisos_pendientes.mensaje , tipos_canales_idiomas.nombre ")
            oStringBuilder.Append("AS tipo_canal , isnull ( organismos.nombre , personas.nombre + ' '")
            oStringBuilder.Append(" + PERSONAS.APELLIDO1 + ' ' + ")
            oStringBuilder.Append("PERSONAS.APELLIDO2 ) AS nombre_entidad , tipos_series_idiomas.nombre ")
            oStringBuilder.Append("AS tipo_serie ")
            ' Starting from arq_colegiados with an INNER JOIN keeps only notices whose recipient
            ' is a colegiado. The delegation filter uses that colegiado's last residence.
            oStringBuilder.Append("FROM arq_colegiados ")
            oStringBuilder.Append("INNER JOIN cola_avisos_pendientes ON arq_colegiados.id_entidad ")
            oStringBuilder.Append("= cola_avisos_pendientes.id_entidad ")
            oStringBuilder.Append("INNER JOIN tipos_canales_idiomas ON cola_avisos_pendientes.id_tipo_canal ")
            oStringBuilder.Append("= tipos_canales_idiomas.id_tipo_canal ")
            oStringBuilder.Append("INNER JOIN tipos_formatos_avisos ON cola_avisos_pendientes.id_tipo_formato_aviso ")
            oStringBuilder.Append("= tipos_formatos_avisos.id_tipo_formato_aviso ")
            oStringBuilder.Append("INNER JOIN tipos_series_idiomas ON cola_avisos_pendientes.id_tipo_serie ")
            oStringBuilder.Append("= tipos_series_idiomas.id_tipo_serie ")
            oStringBuilder.Append("LEFT OUTER JOIN datos_entidades_organismos organismos ")
            oStringBuilder.Append("ON cola_avisos_pendientes.id_entidad = organismos.id_entidad ")
            oStringBuilder.Append("LEFT OUTER JOIN datos_entidades_personas personas ")
            oStringBuilder.Append("ON cola_avisos_pendientes.id_entidad = personas.id_entidad ")

            'El identificado del canal es 1 (correo postal) o 4 (fax), dependiendo
            'de para los avisos del arquitecto
            oStringBuilder.Append("WHERE ( tipos_canales_idiomas.id_idioma = " & _
                    Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma) & " ")
            oStringBuilder.Append(") AND ( cola_avisos_pendientes.id_tipo_canal IN ( 1 , 4 ) ) AND ")
            ' Unlike the count below, this builder does not check for a missing delegation before
            ' applying it.
            oStringBuilder.Append("( arq_colegiados.id_ultima_residencia = " & _
                    Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDelegacion) & " ")
            oStringBuilder.Append( _
                ") AND ( tipos_series_idiomas.id_idioma = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma) & " ")
            oStringBuilder.Append(") ")

            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Crea el comando que Cuenta los avisos pendientes manuales
    ''' </summary>
    ''' <param name="iIDDelegacion">Identificador de la delegación del usuario</param>
    ''' <returns>Objeto comando creado</returns>
    Public Function dbCmdSelectCountAvisosPendientesManuales(ByVal iIDDelegacion As Number) As System.Data.IDbCommand
        Dim oStringBuilder As System.Text.StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing

        Try
            oStringBuilder = New System.Text.StringBuilder(56)

            ' Counts queued notices on channels 1 and 4 whose recipient is a colegiado. It has no
            ' joins to the type tables and no language filter.
            oStringBuilder.Append("SELECT Count (Cola_Avisos_Pendientes.id_Entidad) ")
            oStringBuilder.Append("FROM arq_colegiados,Cola_Avisos_Pendientes ")
            oStringBuilder.Append("WHERE arq_colegiados.id_Entidad = cola_avisos_pendientes.Id_Entidad ")
            oStringBuilder.Append("AND cola_avisos_pendientes.id_Tipo_Canal IN (1, 4) ")
            ' A delegation that IsNothing drops the residence filter and counts every delegation.
            ' Otherwise its Value is appended as it is.
            If Not iIDDelegacion.IsNothing Then
                oStringBuilder.Append("AND ARQ_Colegiados.id_Ultima_Residencia = " & iIDDelegacion.Value)
            End If

            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Función que crea el comando para seleccionar de la tabla
    ''' histórico de aviso los históricos de aviso
    ''' </summary>
    ''' <returns>El oCommand creado</returns>
    Public Function dbCmdSelectAvisosHistoricoObjetoDocumento(ByVal oFiltrosAvisosHistorico As FiltrosAvisosHistorico, ByVal iIdIdioma As Integer, ByVal iIdDelegacion As Integer) As System.Data.IDbCommand

        Dim dbCmd As System.Data.IDbCommand = Nothing

        ' Only OleDB and SqlClient are handled. Any other provider leaves dbCmd as Nothing, and
        ' Nothing is returned.
        Try
            If (Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.OleDB) Then
                ' The OleDB builder takes no delegation, so iIdDelegacion only matters on the
                ' SqlClient path.
                dbCmd = dbCmdSelectAvisosHistoricoFiltroOleDB(oFiltrosAvisosHistorico, iIdIdioma)
            ElseIf (Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer) Then
                ' The delegation number is handed on as a number. That builder compares it with
                ' documentos.id_delegacion_tramite.
                dbCmd = dbCmdSelectAvisosHistoricoObjetoDocumentoFiltroSqlServer(oFiltrosAvisosHistorico, iIdIdioma, iIdDelegacion)
            End If

            Return dbCmd
        Catch ex As Exception


            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Crea el Comando que obtiene los avisos enviados de los históricos de avisos
    ''' aplicando el filtro
    ''' </summary>
    ''' <param name="oFiltrosAvisosHistorico">Objeto que contiene los criterios de búsqueda</param>
    ''' <param name="iIdIdioma">Identificador del idioma</param>
    ''' <returns>Objeto comando</returns>
    Public Function dbCmdSelectAvisosHistoricoFiltroOleDB(ByVal oFiltrosAvisosHistorico As FiltrosAvisosHistorico, ByVal iIdIdioma As Integer) As System.Data.IDbCommand

        Dim oStringBuilder As System.Text.StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing
        Dim sValorParametro As String

        Try
            oStringBuilder = New System.Text.StringBuilder

            ' Jet form of the history search. Its entity filter works on the recipient's name, and
            ' its Fecha_aviso filter uses only the Desde day.
            oStringBuilder.Append("SELECT histo_avisos.id_aviso , histo_avisos.fecha_aviso  " & " ")
            oStringBuilder.Append(", tipos_canales_idiomas.nombre AS tipo_canal , ")
            oStringBuilder.Append("tipos_series_idiomas.nombre AS tipo_serie , tipos_formatos_avisos.nombre ")
            oStringBuilder.Append("AS tipo_formato , iif ( not isnull(datos_entidades_organismos.nombre) , datos_entidades_organismos.nombre ")
            oStringBuilder.Append(", datos_entidades_personas.nombre + ' ' + datos_entidades_personas.apellido1 ")
            oStringBuilder.Append("+ ' ' + datos_entidades_personas.apellido2 ) AS ")
            oStringBuilder.Append("NOMBRE_ENTIDAD , histo_avisos.usuario_registra ")
            oStringBuilder.Append("FROM ( ( ( ( histo_avisos ")
            oStringBuilder.Append("INNER JOIN tipos_canales_idiomas ON histo_avisos.id_tipo_canal ")
            oStringBuilder.Append("= tipos_canales_idiomas.id_tipo_canal ) ")
            oStringBuilder.Append("INNER JOIN tipos_formatos_avisos ON histo_avisos.id_tipo_formato_aviso ")
            oStringBuilder.Append("= tipos_formatos_avisos.id_tipo_formato_aviso ) ")
            oStringBuilder.Append("INNER JOIN tipos_series_idiomas ON histo_avisos.id_tipo_serie ")
            oStringBuilder.Append("= tipos_series_idiomas.id_tipo_serie ) ")
            oStringBuilder.Append("LEFT OUTER JOIN datos_entidades_organismos ON histo_avisos.id_entidad ")
            oStringBuilder.Append("= datos_entidades_organismos.id_entidad ) ")
            oStringBuilder.Append("LEFT OUTER JOIN datos_entidades_personas ON histo_avisos.id_entidad ")
            oStringBuilder.Append("= datos_entidades_personas.id_entidad ")

            'Aplicamos los filtros que no correspondan al tipo Fecha o a NIF
            'Necesitamos que se cumplan todas las condiciones, por lo que todos
            'están unidos por and
            oStringBuilder.Append(" Where (TIPOS_Canales_Idiomas.Id_Idioma = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma) & " ) ")

            oStringBuilder.Append(" AND (TIPOS_Series_Idiomas.Id_Idioma = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma) & " ) ")

            'Aplicamos el filtro Id_Tipo_Serie, si procede.
            If oFiltrosAvisosHistorico.bIncluirIdTipoSerie Then
                ' Each enabled bIncluir flag adds one AND condition. A disabled flag leaves the
                ' matching field unread.
                oStringBuilder.Append(" AND ")
                oStringBuilder.Append("Histo_Avisos.Id_Tipo_Serie = ")
                oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(oFiltrosAvisosHistorico.iIdTipoSerie))
                oStringBuilder.Append(" ")
            End If

            'Aplicamos el filtro Id_Tipo_Canal, si procede.
            If oFiltrosAvisosHistorico.bIncluirIdTipoCanal Then
                oStringBuilder.Append(" AND ")
                oStringBuilder.Append("Histo_Avisos.Id_Tipo_Canal = ")
                oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(oFiltrosAvisosHistorico.iIdTipoCanal))
                oStringBuilder.Append(" ")
            End If

            'Aplicamos el filtro Id_Tipo_Formato_Aviso, si procede.
            If oFiltrosAvisosHistorico.bIncluirIdTipoFormatoAviso Then
                oStringBuilder.Append(" AND ")
                oStringBuilder.Append("Histo_Avisos.Id_Tipo_Formato_Aviso = ")
                oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(oFiltrosAvisosHistorico.iIdTipoFormatoAviso))
                oStringBuilder.Append(" ")
            End If

            'Aplicamos el filtro Entidad, si procede.
            If oFiltrosAvisosHistorico.bIncluirEntidad Then

                'Comparar cadenas con wildcars.
                oStringBuilder.Append(" AND ")
                'Nombre (separado por "," ) del organismo o persona jurídica de la entidad
                oStringBuilder.Append("iif(Not IsNull(DATOS_ENTIDADES_Organismos.Nombre),DATOS_ENTIDADES_Organismos.Nombre, " & _
                "DATOS_ENTIDADES_Personas.Nombre + ' ' + DATOS_ENTIDADES_Personas.Apellido1 + ' ' + DATOS_ENTIDADES_Personas.Apellido2)")
                ' Here sEntidad is matched anywhere inside the recipient's display name, with
                ' wildcards on both sides. The SqlServer builders compare the same field with the
                ' NIF for exact equality, so callers must fill sEntidad according to the provider.
                oStringBuilder.Append(" LIKE ")
                oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards( _
                QueryLiteral.WildCard.Both, _
                oFiltrosAvisosHistorico.sEntidad, _
                QueryLiteral.WildCard.Both))
                oStringBuilder.Append(" ")

            End If

            'Aplicamos el filtro FechaGeneracion, si procede.
            If oFiltrosAvisosHistorico.bIncluirFechaGeneracion Then
                oStringBuilder.Append(" AND ")
                oStringBuilder.Append("Fecha_Generacion = ")
                oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromDate(oFiltrosAvisosHistorico.dFechaGeneracion))
                oStringBuilder.Append(" ")
            End If

            'Aplicamos el filtro Mensaje, si procede.
            If oFiltrosAvisosHistorico.bIncluirMensaje Then
                oStringBuilder.Append(" AND ")

                'Comparar cadenas con wildcars.
                oStringBuilder.Append("Mensaje LIKE ")
                oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards( _
                QueryLiteral.WildCard.Both, _
                oFiltrosAvisosHistorico.sMensaje, _
                QueryLiteral.WildCard.Both))
                oStringBuilder.Append(" ")
            End If

            'Aplicamos el filtro FechaAviso, si procede.
            If oFiltrosAvisosHistorico.bIncluirFechaAviso Then
                ' Only dFechaAvisoDesde is used here. Year, month and day are compared separately,
                ' so the time of Fecha_aviso is ignored and the whole day matches. The literal is
                ' built once and reused in all three conditions.
                sValorParametro = Database.Item("DBCentral").QueryLiteral.FromDate(oFiltrosAvisosHistorico.dFechaAvisoDesde)

                oStringBuilder.Append("AND year(Fecha_aviso) = year(" & sValorParametro & ") ")
                oStringBuilder.Append("AND month(Fecha_aviso) = month(" & sValorParametro & ") ")
                oStringBuilder.Append("AND day(Fecha_aviso) = day(" & sValorParametro & ") ")

            End If

            'Aplicamos el filtro UsuarioRegistra, si procede.
            If oFiltrosAvisosHistorico.bIncluirUsuarioRegistra Then
                oStringBuilder.Append(" AND ")

                'Comparar cadenas con wildcars.
                oStringBuilder.Append("Usuario_Registra LIKE ")
                oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards( _
                QueryLiteral.WildCard.Both, _
                oFiltrosAvisosHistorico.sUsuarioRegistra, _
                QueryLiteral.WildCard.Both))
                oStringBuilder.Append(" ")
            End If


            'Obtenemos el comando.
            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Crea el Comando que obtiene los avisos enviados de los históricos de avisos
    ''' aplicando el filtro
    ''' </summary>
    ''' <param name="oFiltrosAvisosHistorico">Objeto que contiene los criterios de búsqueda</param>
    ''' <param name="iIdIdioma">Identificador del idioma</param>
    ''' <returns>Objeto comando</returns>
    Public Function dbCmdSelectAvisosHistoricoObjetoDocumentoFiltroSqlServer(ByVal oFiltrosAvisosHistorico As FiltrosAvisosHistorico, ByVal iIdIdioma As Integer, ByVal iIdDelegacion As Integer) As System.Data.IDbCommand

        Dim oStringBuilder As System.Text.StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing

        Try
            oStringBuilder = New System.Text.StringBuilder

            ' The column list matches the file-level variant. Here Referencia is 'code, docId',
            ' for example 'AB12, 7'. In the file-level variant it is the code followed by four
            ' spaces, and id_documento is 0.
            oStringBuilder.Append("SELECT Histo_Avisos.Id_Aviso,  Histo_Avisos.Id_entidad,Expedientes.id_expediente,documentos.id_documento,Histo_Avisos.Fecha_aviso,    TIPOS_Canales_Idiomas.Nombre As Tipo_Canal, ")
            oStringBuilder.Append(" ISNULL(DATOS_ENTIDADES_Organismos.Nombre, ")
            oStringBuilder.Append("DATOS_ENTIDADES_Personas.Nombre + ' ' + DATOS_ENTIDADES_Personas.Apellido1 + ' ' + DATOS_ENTIDADES_Personas.Apellido2) ")
            oStringBuilder.Append("AS Destinatario, TIPOS_Series_Idiomas.Nombre as Tipo_Serie,Histo_Avisos.Usuario_Registra, Histo_Avisos.Id_Tipo_Canal,Histo_Avisos.Mensaje, Expedientes.Expediente_Codigo+ ', '+convert(varchar,documentos.id_documento) as Referencia,   Adjuntos , Acuse_Recibo,documentos.id_objeto_unico_avisable,histo_avisos.id_tipo_serie ")
            oStringBuilder.Append("FROM Histo_Avisos INNER JOIN ")
            oStringBuilder.Append(" Tipos_Canales_Idiomas ON Histo_Avisos.Id_Tipo_Canal = Tipos_Canales_Idiomas.Id_Tipo_Canal INNER JOIN ")
            oStringBuilder.Append(" TIPOS_Formatos_Avisos ON Histo_Avisos.Id_Tipo_Formato_Aviso = TIPOS_Formatos_Avisos.Id_Tipo_Formato_Aviso INNER JOIN ")
            oStringBuilder.Append(" TIPOS_Series_Idiomas ON Histo_Avisos.Id_Tipo_Serie = TIPOS_Series_Idiomas.Id_Tipo_Serie INNER JOIN ")
            ' The INNER JOIN with Documentos keeps only notices on documents. The recipient must
            ' also exist in DATOS_ENTIDADES_Entidades, which holds the NIF used by the entity
            ' filter.
            oStringBuilder.Append(" Documentos ON Histo_Avisos.Id_Objeto_Unico_Avisable = Documentos.Id_Objeto_Unico_Avisable lEFT OUTER JOIN ")
            oStringBuilder.Append(" Expedientes ON Documentos.Id_Expediente = Expedientes.Id_Expediente INNER JOIN ")
            oStringBuilder.Append(" DATOS_ENTIDADES_Entidades ON Histo_Avisos.Id_Entidad = DATOS_ENTIDADES_Entidades.Id_Entidad LEFT OUTER JOIN ")
            oStringBuilder.Append(" DATOS_ENTIDADES_Personas ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad LEFT OUTER JOIN ")
            oStringBuilder.Append(" DATOS_ENTIDADES_Organismos ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Organismos.Id_Entidad ")

            'Aplicamos los filtros que no correspondan al tipo Fecha o a NIF
            'Necesitamos que se cumplan todas las condiciones, por lo que todos
            'están unidos por and
            oStringBuilder.Append(" Where (TIPOS_Canales_Idiomas.Id_Idioma = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma) & " ) ")

            oStringBuilder.Append(" AND (TIPOS_Series_Idiomas.Id_Idioma = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma) & " ) ")

            'Aplicamos el filtro Id_Tipo_Serie, si procede.
            If oFiltrosAvisosHistorico.bIncluirIdTipoSerie Then
                oStringBuilder.Append(" AND ")
                oStringBuilder.Append("Histo_Avisos.Id_Tipo_Serie = ")
                oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(oFiltrosAvisosHistorico.iIdTipoSerie))
                oStringBuilder.Append(" ")
            End If

            'Aplicamos el filtro Id_Tipo_Canal, si procede.
            If oFiltrosAvisosHistorico.bIncluirIdTipoCanal Then
                oStringBuilder.Append(" AND ")
                oStringBuilder.Append("Histo_Avisos.Id_Tipo_Canal = ")
                oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(oFiltrosAvisosHistorico.iIdTipoCanal))
                oStringBuilder.Append(" ")
            End If

            'Aplicamos el filtro Id_Tipo_Formato_Aviso, si procede.
            If oFiltrosAvisosHistorico.bIncluirIdTipoFormatoAviso Then
                oStringBuilder.Append(" AND ")
                oStringBuilder.Append("Histo_Avisos.Id_Tipo_Formato_Aviso = ")
                oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(oFiltrosAvisosHistorico.iIdTipoFormatoAviso))
                oStringBuilder.Append(" ")
            End If

            'Aplicamos el filtro Entidad, si procede.
            If oFiltrosAvisosHistorico.bIncluirEntidad Then

                oStringBuilder.Append(" AND ")
                'NIF de la entidad
                oStringBuilder.Append("DATOS_ENTIDADES_ENTIDADES.NIF")
                ' sEntidad must be the whole NIF: this is plain equality with no wildcards. The
                ' OleDB builder uses the same field as a partial name instead.
                oStringBuilder.Append(" = ")
                oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromString(oFiltrosAvisosHistorico.sEntidad) & "")
                oStringBuilder.Append(" ")

            End If

            'Aplicamos el filtro FechaGeneracion, si procede.
            If oFiltrosAvisosHistorico.bIncluirFechaGeneracion Then
                oStringBuilder.Append(" AND ")
                oStringBuilder.Append("Fecha_Generacion = ")
                oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromDate(oFiltrosAvisosHistorico.dFechaGeneracion))
                oStringBuilder.Append(" ")
            End If

            'Aplicamos el filtro Mensaje, si procede.
            If oFiltrosAvisosHistorico.bIncluirMensaje Then
                oStringBuilder.Append(" AND ")

                'Comparar cadenas con wildcars.
                oStringBuilder.Append("Mensaje LIKE ")
                oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards( _
                QueryLiteral.WildCard.Both, _
                oFiltrosAvisosHistorico.sMensaje, _
                QueryLiteral.WildCard.Both))
                oStringBuilder.Append(" ")
            End If

            'Aplicamos el filtro FechaAviso, si procede.
            If oFiltrosAvisosHistorico.bIncluirFechaAviso Then
                oStringBuilder.Append(" AND  Histo_Avisos.Fecha_Aviso ")
                ' The lower bound is the start of Desde's day. ToShortDateString drops the time,
                ' and CDate reads the text back at midnight using the current culture. SQL Server
                ' then receives it as a datetime literal.
                oStringBuilder.Append(" >=  " & Database.Item("DBCentral").QueryLiteral.FromDateTime(CDate(oFiltrosAvisosHistorico.dFechaAvisoDesde.ToShortDateString)))
                oStringBuilder.Append(" AND Histo_Avisos.Fecha_Aviso ")
                ' The upper bound is midnight after Hasta, and it is exclusive, so every hour of
                ' Hasta's day is included.
                oStringBuilder.Append(" <  " & Database.Item("DBCentral").QueryLiteral.FromDateTime(CDate(oFiltrosAvisosHistorico.dFechaAvisoHasta.AddDays(1).ToShortDateString)))
            End If

            'Aplicamos el filtro UsuarioRegistra, si procede.
            If oFiltrosAvisosHistorico.bIncluirUsuarioRegistra Then
                oStringBuilder.Append(" AND ")

                'Comparar cadenas con wildcars.
                oStringBuilder.Append("Usuario_Registra LIKE ")
                oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards( _
                QueryLiteral.WildCard.Both, _
                oFiltrosAvisosHistorico.sUsuarioRegistra, _
                QueryLiteral.WildCard.Both))
                oStringBuilder.Append(" ")
            End If

            'Aplicamos el filtro de delegación
            If iIdDelegacion <> -1 Then
                ' -1 means every delegation. Any other id is appended as a plain integer.
                oStringBuilder.Append(" And documentos.id_delegacion_Tramite=" & iIdDelegacion.ToString & "")
            End If

            ' Oldest notice first, then by series id, unlike the window queries, which put the
            ' newest first.
            oStringBuilder.Append(" order by Histo_Avisos.fecha_aviso,Histo_Avisos.id_Tipo_serie ")

            'Obtenemos el comando.
            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Crea el Comando que obtiene los avisos enviados de los históricos de Objeto Expediente de avisos
    ''' aplicando el filtro
    ''' </summary>
    ''' <param name="oFiltrosAvisosHistorico">Objeto que contiene los criterios de búsqueda</param>
    ''' <param name="iIdIdioma">Identificador del idioma</param>
    ''' <returns>Objeto comando</returns>
    Public Function dbCmdSelectAvisosHistoricoObjetoExpedienteFiltroSqlServer(ByVal oFiltrosAvisosHistorico As FiltrosAvisosHistorico, ByVal iIdIdioma As Integer, ByVal sCodigoDelegacionTramite As String) As System.Data.IDbCommand

        Dim oStringBuilder As System.Text.StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing

        Try
            oStringBuilder = New System.Text.StringBuilder

            ' File-level counterpart of the previous builder. It returns the same columns, with
            ' id_documento fixed at 0.
            oStringBuilder.Append("SELECT Histo_Avisos.Id_Aviso,  Histo_Avisos.Id_entidad,Expedientes.id_expediente,0 as id_documento,Histo_Avisos.Fecha_aviso,    TIPOS_Canales_Idiomas.Nombre As Tipo_Canal, ")
            oStringBuilder.Append(" ISNULL(DATOS_ENTIDADES_Organismos.Nombre, ")
            oStringBuilder.Append("DATOS_ENTIDADES_Personas.Nombre + ' ' + DATOS_ENTIDADES_Personas.Apellido1 + ' ' + DATOS_ENTIDADES_Personas.Apellido2) ")
            oStringBuilder.Append("AS Destinatario, TIPOS_Series_Idiomas.Nombre as Tipo_Serie,Histo_Avisos.Usuario_Registra, Histo_Avisos.Id_Tipo_Canal,  Histo_Avisos.Mensaje, Expedientes.Expediente_Codigo + '    ' as Referencia,   Adjuntos,   Acuse_Recibo,expedientes.id_objeto_unico_avisable,histo_avisos.id_tipo_serie ")
            oStringBuilder.Append("FROM Histo_Avisos INNER JOIN ")
            oStringBuilder.Append(" Tipos_Canales_Idiomas ON Histo_Avisos.Id_Tipo_Canal = Tipos_Canales_Idiomas.Id_Tipo_Canal INNER JOIN ")
            oStringBuilder.Append(" TIPOS_Formatos_Avisos ON Histo_Avisos.Id_Tipo_Formato_Aviso = TIPOS_Formatos_Avisos.Id_Tipo_Formato_Aviso INNER JOIN ")
            oStringBuilder.Append(" TIPOS_Series_Idiomas ON Histo_Avisos.Id_Tipo_Serie = TIPOS_Series_Idiomas.Id_Tipo_Serie INNER JOIN ")
            ' The INNER JOIN with Expedientes keeps only notices whose avisable object is a file.
            ' The entity tables are outer-joined here.
            oStringBuilder.Append(" Expedientes ON Histo_Avisos.Id_Objeto_Unico_Avisable = Expedientes.Id_Objeto_Unico_Avisable lEFT OUTER JOIN ")
            oStringBuilder.Append(" DATOS_ENTIDADES_Entidades ON Histo_Avisos.Id_Entidad = DATOS_ENTIDADES_Entidades.Id_Entidad LEFT OUTER JOIN ")
            oStringBuilder.Append(" DATOS_ENTIDADES_Personas ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad LEFT OUTER JOIN ")
            oStringBuilder.Append(" DATOS_ENTIDADES_Organismos ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Organismos.Id_Entidad ")

            'Aplicamos los filtros que no correspondan al tipo Fecha o a NIF
            'Necesitamos que se cumplan todas las condiciones, por lo que todos
            'están unidos por and
            oStringBuilder.Append(" Where (TIPOS_Canales_Idiomas.Id_Idioma = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma) & " ) ")

            oStringBuilder.Append(" AND (TIPOS_Series_Idiomas.Id_Idioma = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma) & " ) ")

            'Aplicamos el filtro Id_Tipo_Serie, si procede.
            If oFiltrosAvisosHistorico.bIncluirIdTipoSerie Then
                oStringBuilder.Append(" AND ")
                oStringBuilder.Append("Histo_Avisos.Id_Tipo_Serie = ")
                oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(oFiltrosAvisosHistorico.iIdTipoSerie))
                oStringBuilder.Append(" ")
            End If

            'Aplicamos el filtro Id_Tipo_Canal, si procede.
            If oFiltrosAvisosHistorico.bIncluirIdTipoCanal Then
                oStringBuilder.Append(" AND ")
                oStringBuilder.Append("Histo_Avisos.Id_Tipo_Canal = ")
                oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(oFiltrosAvisosHistorico.iIdTipoCanal))
                oStringBuilder.Append(" ")
            End If

            'Aplicamos el filtro Id_Tipo_Formato_Aviso, si procede.
            If oFiltrosAvisosHistorico.bIncluirIdTipoFormatoAviso Then
                oStringBuilder.Append(" AND ")
                oStringBuilder.Append("Histo_Avisos.Id_Tipo_Formato_Aviso = ")
                oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(oFiltrosAvisosHistorico.iIdTipoFormatoAviso))
                oStringBuilder.Append(" ")
            End If

            'Aplicamos el filtro Entidad, si procede.
            If oFiltrosAvisosHistorico.bIncluirEntidad Then

                oStringBuilder.Append(" AND ")
                'NIF de la entidad
                oStringBuilder.Append("DATOS_ENTIDADES_ENTIDADES.NIF")
                oStringBuilder.Append(" = ")
                oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromString(oFiltrosAvisosHistorico.sEntidad) & "")
                oStringBuilder.Append(" ")

            End If

            'Aplicamos el filtro FechaGeneracion, si procede.
            If oFiltrosAvisosHistorico.bIncluirFechaGeneracion Then
                oStringBuilder.Append(" AND ")
                oStringBuilder.Append("Fecha_Generacion = ")
                oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromDate(oFiltrosAvisosHistorico.dFechaGeneracion))
                oStringBuilder.Append(" ")
            End If

            'Aplicamos el filtro Mensaje, si procede.
            If oFiltrosAvisosHistorico.bIncluirMensaje Then
                oStringBuilder.Append(" AND ")

                'Comparar cadenas con wildcars.
                oStringBuilder.Append("Mensaje LIKE ")
                oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards( _
                QueryLiteral.WildCard.Both, _
                oFiltrosAvisosHistorico.sMensaje, _
                QueryLiteral.WildCard.Both))
                oStringBuilder.Append(" ")
            End If

            'Aplicamos el filtro FechaAviso, si procede.
            If oFiltrosAvisosHistorico.bIncluirFechaAviso Then
                oStringBuilder.Append(" AND Histo_Avisos.Fecha_Aviso ")
                ' Worked example: Desde at day D 14:30 and Hasta at day D+2 give a range from D
                ' 00:00 inclusive to D+3 00:00 exclusive. That covers three whole days whatever
                ' the stored hours.
                oStringBuilder.Append(" >=  " & Database.Item("DBCentral").QueryLiteral.FromDateTime(CDate(oFiltrosAvisosHistorico.dFechaAvisoDesde.ToShortDateString)))
                oStringBuilder.Append(" AND Histo_Avisos.Fecha_Aviso ")
                'Para que funcione la consulta con el filtro fecha aviso hay que saber que
                'Fecha aviso en la tabla histo_avisos tiene informada la fecha y la hora.
                'El paso de la fecha que nos viene en el filtro se convierte a DateTime por lo que
                'su hora se inicializa a 00:00:00. Por eso nosotros sumamos un día y hacemos que
                'la fecha aviso sea menor (que quiere decir fecha_aviso.date< dfechaaviso.date+1) 
                oStringBuilder.Append(" <  " & Database.Item("DBCentral").QueryLiteral.FromDateTime(CDate(oFiltrosAvisosHistorico.dFechaAvisoHasta.AddDays(1).ToShortDateString)))
            End If

            'Aplicamos el filtro UsuarioRegistra, si procede.
            If oFiltrosAvisosHistorico.bIncluirUsuarioRegistra Then
                oStringBuilder.Append(" AND ")

                'Comparar cadenas con wildcars.
                oStringBuilder.Append("Usuario_Registra LIKE ")
                oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards( _
                QueryLiteral.WildCard.Both, _
                oFiltrosAvisosHistorico.sUsuarioRegistra, _
                QueryLiteral.WildCard.Both))
                oStringBuilder.Append(" ")
            End If

            'Aplicamos el filtro de delegación
            If sCodigoDelegacionTramite <> "" Then
                ' The delegation code is compared with the first two characters of
                ' expediente_codigo. An empty code skips the filter.
                oStringBuilder.Append(" and substring(expediente_codigo,1,2)= " & Database.Item("DBCentral").QueryLiteral.FromString(sCodigoDelegacionTramite))
            End If

            oStringBuilder.Append(" order by Histo_Avisos.fecha_aviso,Histo_Avisos.id_Tipo_serie ")

            'Obtenemos el comando.
            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Crea el comando que inserta un aviso pendiente en la BD
    ''' </summary>
    ''' <param name="iIdAviso">Identificador del aviso</param>
    ''' <param name="iIdTipoSerie">Identificador del tipo de serie</param>
    ''' <param name="iIdTipoCanal">Identificador del tipo de canal</param>
    ''' <param name="iIdTipoFormatoAviso">Identificador del tipo formato del aviso</param>
    ''' <param name="iIdEntidad">Identificador de entidad</param>
    ''' <param name="dFechaGeneracion">Fecha y hora de la generación del aviso</param>
    ''' <param name="sMensaje">Texto del mensaje del aviso</param>
    ''' <param name="sUsuario">Cadena que representa el usuario para el registro de auditoría</param>
    ''' <returns>Objeto comando creado</returns>
    ''' <remarks>El identificador del aviso tiene que venir informado porque no va a ser
    ''' autoincremental</remarks>
    Public Function dbCmdInsertAviso(ByVal iIdAviso As Integer, ByVal iIdTipoSerie As Integer, _
            ByVal iIdTipoCanal As Integer, ByVal iIdTipoFormatoAviso As Integer, _
            ByVal iIdEntidad As Integer, ByVal dFechaGeneracion As DateTime, _
            ByVal sMensaje As String, ByVal sUsuario As String, ByVal iIdObjetoUnicoAvisable As Number, ByVal bEnEspera As Boolean, ByVal iAcuseRecibo As Number, ByVal sAdjuntos As String) As System.Data.IDbCommand

        Dim oStringBuilder As System.Text.StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing

        Try
            oStringBuilder = New System.Text.StringBuilder(825)

            ' The audit column names go inside the column list, and their values go inside VALUES.
            ' Both fragments come from Audit and must stay at the same relative place so that
            ' names and values line up.
            oStringBuilder.Append("INSERT INTO cola_avisos_pendientes ( id_aviso , id_tipo_serie , id_tipo_canal ")
            oStringBuilder.Append(", id_tipo_formato_aviso , id_entidad , fecha_generacion , mensaje, En_Espera, Id_Objeto_Unico_Avisable, acuse_recibo, adjuntos ")
            oStringBuilder.Append(Audit.GetSqlInsertIntoStringForAuditColumns())
            oStringBuilder.Append(" ) VALUES ")
            oStringBuilder.Append("( ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdAviso))
            oStringBuilder.Append(" , ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoSerie))
            oStringBuilder.Append(" , ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoCanal))
            oStringBuilder.Append(" , ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoFormatoAviso))
            oStringBuilder.Append(" , ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))
            oStringBuilder.Append(" , ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dFechaGeneracion))
            oStringBuilder.Append(" , ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromString(sMensaje))
            oStringBuilder.Append(" , ")
            ' The waiting state is set at creation. dbCmdUpdateEstadoAviso changes it later
            ' without leaving the queue.
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromBoolean(bEnEspera))
            oStringBuilder.Append(" , ")
            ' This id links the notice to a document or a file. The window and history queries
            ' reach the notice only through that link.
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdObjetoUnicoAvisable))
            oStringBuilder.Append(" , ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iAcuseRecibo))
            oStringBuilder.Append(" , ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromString(sAdjuntos))
            oStringBuilder.Append(Audit.GetSqlInsertValuesStringForAuditColumns(sUsuario))
            oStringBuilder.Append(" ) ")

            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Crea el comando que obtiene de la base de datos los datos de un aviso
    ''' pendiente que hay registrada según el identificador de aviso que se
    ''' le pasa por parámetro
    ''' </summary>
    ''' <param name="iIdAviso">Identificador del aviso</param>
    ''' <returns>Objeto comando</returns>
    Public Function dbCmdSelectAviso(ByVal iIdAviso As Integer) As System.Data.IDbCommand

        Dim oStringBuilder As System.Text.StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing

        Try
            oStringBuilder = New System.Text.StringBuilder(116)

            ' Looks only in the pending queue; histo_avisos is not searched.
            oStringBuilder.Append("SELECT * ")
            oStringBuilder.Append("FROM Cola_Avisos_Pendientes ")
            oStringBuilder.Append("WHERE id_aviso = ")
            oStringBuilder.Append(iIdAviso)
            oStringBuilder.Append(" ")

            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Crea el comando que inserta un aviso histórico en la tabla histo avisos
    ''' </summary>
    ''' <param name="iIdAviso">Identificador del aviso</param>
    ''' <param name="iIdTipoSerie">Identificador de la serie</param>
    ''' <param name="iIdTipoCanal">Identificador del canal de aviso</param>
    ''' <param name="iIdTipoFormato">Identificador del formato del aviso</param>
    ''' <param name="iIdEntidad">Identificador de la entidad</param>
    ''' <param name="dFechaGeneracion">Fecha y hora de generación del aviso</param>
    ''' <param name="sMensaje">Texto del mesaje del aviso</param>
    ''' <param name="dFechaAviso">Fecha de la generación del histórico de aviso</param>
    ''' <param name="sUsuarioRegistra">Cadena que representa el nombre del usuario que registra</param>
    ''' <returns>Objeto comando creado</returns>
    Public Function dbCmdInsertAvisoHistorico(ByVal iIdAviso As Integer, ByVal iIdTipoSerie As Integer, _
            ByVal iIdTipoCanal As Integer, ByVal iIdTipoFormato As Integer, ByVal iIdEntidad As Integer, _
            ByVal dFechaGeneracion As DateTime, ByVal sMensaje As String, ByVal dFechaAviso As DateTime, _
            ByVal sUsuarioRegistra As String, ByVal iIdObjetoUnicoAvisable As Number, ByVal sUsuario As String, ByVal iAcuseRecibo As Number, ByVal sAdjunto As String) As System.Data.IDbCommand

        Dim oStringBuilder As System.Text.StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing

        Try
            oStringBuilder = New System.Text.StringBuilder(848)

            ' Same shape as the queue insert plus fecha_aviso and usuario_registra. id_aviso is
            ' supplied by the caller, so the history row can carry the same id the notice had in
            ' the queue.
            oStringBuilder.Append("INSERT INTO histo_avisos ( id_aviso , id_tipo_serie , id_tipo_canal , ")
            oStringBuilder.Append("id_tipo_formato_aviso , id_entidad , fecha_generacion , mensaje , ")
            oStringBuilder.Append("fecha_aviso , usuario_registra , Id_Objeto_Unico_Avisable, Acuse_Recibo, Adjuntos")
            oStringBuilder.Append(Audit.GetSqlInsertIntoStringForAuditColumns())
            oStringBuilder.Append(" ) VALUES ( ")
            oStringBuilder.Append(iIdAviso)
            oStringBuilder.Append(" , ")
            oStringBuilder.Append(iIdTipoSerie)
            oStringBuilder.Append(" , ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoCanal))
            oStringBuilder.Append(" , ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoFormato))
            oStringBuilder.Append(" ")
            oStringBuilder.Append(", ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))
            oStringBuilder.Append(" , ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dFechaGeneracion))
            oStringBuilder.Append(" , ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromString(sMensaje))
            oStringBuilder.Append(" , ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dFechaAviso))
            oStringBuilder.Append(" , ")
            ' usuario_registra is filled from sUsuario, while sUsuarioRegistra goes to the audit
            ' columns further down.
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            oStringBuilder.Append(" , ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdObjetoUnicoAvisable))
            oStringBuilder.Append(" , ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iAcuseRecibo))
            oStringBuilder.Append(" , ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromString(sAdjunto))
            oStringBuilder.Append(Audit.GetSqlInsertValuesStringForAuditColumns(sUsuarioRegistra))
            oStringBuilder.Append(" ) ")

            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' Crea el comando que borra un aviso pendiente dado su identificador
    ''' </summary>
    ''' <param name="iIdAviso">Identificador del aviso pendiente</param>
    ''' <returns>Objeto comando creado</returns>
    Public Function dbCmdDeleteAviso(ByVal iIdAviso As Integer) As System.Data.IDbCommand

        Dim oStringBuilder As System.Text.StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing

        Try
            oStringBuilder = New System.Text.StringBuilder(129)
            ' Removes only the queue row. Pending destination rows are removed by
            ' dbCmdDeleteDestinoAviso.
            oStringBuilder.Append("DELETE ")
            oStringBuilder.Append("FROM cola_avisos_pendientes ")
            oStringBuilder.Append("WHERE id_aviso = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdAviso))
            oStringBuilder.Append(" ")

            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd
    End Function


    ''' <summary>
    ''' Crea el comando que borra un aviso histórico de la tabla histo_avisos dado su identificador
    ''' </summary>
    ''' <param name="iIdAviso">Identificador del aviso</param>
    ''' <returns>Objeto comando creado</returns>
    Public Function dbCmdDeleteHistoAviso(ByVal iIdAviso As Integer) As System.Data.IDbCommand

        Dim oStringBuilder As System.Text.StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing

        Try
            oStringBuilder = New System.Text.StringBuilder(129)
            ' Deletes the sent notice from history; the queue is not touched.
            oStringBuilder.Append("DELETE ")
            oStringBuilder.Append("FROM histo_avisos ")
            oStringBuilder.Append("WHERE id_aviso = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdAviso))
            oStringBuilder.Append(" ")

            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Crea el comando que obtiene los destinos pendientes de un aviso
    ''' junto con sus adjuntos
    ''' </summary>
    ''' <param name="iIdAviso">Identificador del aviso</param>
    ''' <returns>Objeto comando</returns>
    Public Function dbCmdSelectDestinosAvisos(ByVal iIdAviso As Integer) As System.Data.IDbCommand

        Dim oStringBuilder As System.Text.StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing

        Try
            oStringBuilder = New System.Text.StringBuilder(151)
            ' One row per pending destination, with the notice's adjuntos repeated on each row. A
            ' notice with no destinations returns no rows, even though the notice exists.
            oStringBuilder.Append("SELECT destino , cola_avisos_pendientes.adjuntos as adjuntos ")
            oStringBuilder.Append("FROM cola_avisos_destinos_pendientes, cola_avisos_pendientes ")
            oStringBuilder.Append("WHERE cola_avisos_destinos_pendientes.id_aviso=cola_avisos_pendientes.id_aviso and  cola_avisos_destinos_pendientes.id_aviso = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdAviso))
            oStringBuilder.Append(" ")

            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Crea el comando que borra un destino de aviso pendiente teniendo en cuenta
    ''' el identificador del aviso y el del destino
    ''' </summary>
    ''' <param name="iIdAviso">Identificador del aviso</param>
    ''' <param name="sDestino">Cadena que representa el destino del aviso</param>
    ''' <returns>Objeto comando</returns>
    Public Function dbCmdDeleteDestinoAviso(ByVal iIdAviso As Integer, _
            ByVal sDestino As String) As System.Data.IDbCommand

        Dim oStringBuilder As System.Text.StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing

        Try
            oStringBuilder = New System.Text.StringBuilder(213)
            ' Deletes one destination matched exactly by its text. If the same destination text
            ' appears twice for the notice, both rows go.
            oStringBuilder.Append("DELETE ")
            oStringBuilder.Append("FROM cola_avisos_destinos_pendientes ")
            oStringBuilder.Append("WHERE id_aviso = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdAviso))
            oStringBuilder.Append(" AND destino = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromString(sDestino))
            oStringBuilder.Append(" ")

            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Crea el comando que borra un destino de aviso pendiente teniendo en cuenta
    ''' el identificador del aviso 
    ''' </summary>
    ''' <param name="iIdAviso">Identificador del aviso</param>
    ''' <returns>Objeto comando</returns>
    Public Function dbCmdDeleteDestinoAviso(ByVal iIdAviso As Integer) As System.Data.IDbCommand

        Dim oStringBuilder As System.Text.StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing

        Try
            oStringBuilder = New System.Text.StringBuilder(213)
            ' Deletes every pending destination of the notice at once.
            oStringBuilder.Append("DELETE ")
            oStringBuilder.Append("FROM cola_avisos_destinos_pendientes ")
            oStringBuilder.Append("WHERE id_aviso = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdAviso))

            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd
    End Function


    ''' <summary>
    ''' Crea el comando que obtiene los datos de los canales seleccionados que el
    ''' usuario ha seleccionado
    ''' </summary>
    ''' <param name="iIdEntidad">Identificador de la entidad del usuario</param>
    ''' <param name="iIdTipoSerie">Identificador de la serie del aviso</param>
    ''' <returns>Objeto comando</returns>
    Public Function dbCmdSelectCanalesSeleccionadosPosibles(ByVal iIdEntidad As Integer, _
            ByVal iIdTipoSerie As Integer) As System.Data.IDbCommand

        Dim oStringBuilder As System.Text.StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing

        Try
            oStringBuilder = New System.Text.StringBuilder(1259)
            ' For each channel and format the entity selected in the series, returns the path of
            ' the group's default template in the language stored with that selection. Comma joins
            ' behave as inner joins, so a selection with no permitted channel, group or template
            ' in that language gives no row.
            oStringBuilder.Append("SELECT cseleccionados.id_tipo_serie , cseleccionados.id_entidad ")
            oStringBuilder.Append(", cseleccionados.id_tipo_canal , cseleccionados.id_tipo_formato_aviso ")
            oStringBuilder.Append(", rutas.Ruta AS ruta_xsl ")
            oStringBuilder.Append("FROM canales_seleccionados AS cseleccionados , canales_permitidos AS ")
            oStringBuilder.Append("CPERMITIDOS , tipos_plantillas_xsl_idiomas AS rutas , tipos_plantillas_xsl ")
            oStringBuilder.Append("AS plantillas , tipos_plantillas_xsl_grupos AS grupos ")
            oStringBuilder.Append("WHERE cpermitidos.id_tipo_serie = cseleccionados.id_tipo_serie AND cpermitidos.id_tipo_canal ")
            oStringBuilder.Append("= cseleccionados.id_tipo_canal AND cpermitidos.id_tipo_formato_aviso = ")
            oStringBuilder.Append("CSELECCIONADOS.ID_TIPO_FORMATO_AVISO AND cseleccionados.id_idioma = rutas.id_idioma ")
            oStringBuilder.Append("AND cpermitidos.id_tipo_grupo_plantilla_xsl = grupos.id_tipo_grupo_plantilla_xsl ")
            oStringBuilder.Append("AND grupos.id_tipo_grupo_plantilla_xsl = plantillas.id_tipo_grupo_plantilla_xsl ")
            oStringBuilder.Append("AND plantillas.id_tipo_grupo_plantilla_xsl = cpermitidos.id_tipo_grupo_plantilla_xsl ")
            ' id_tipo_plantilla_xsl_defecto narrows the group's templates down to its default one.
            oStringBuilder.Append("AND grupos.id_tipo_plantilla_xsl_defecto = rutas.id_tipo_plantilla_xsl ")
            oStringBuilder.Append("AND plantillas.id_tipo_plantilla_xsl = rutas.id_tipo_plantilla_xsl AND ")
            oStringBuilder.Append("CSELECCIONADOS.ID_ENTIDAD = ")
            ' Entity and series are appended as plain integers.
            oStringBuilder.Append(iIdEntidad)
            oStringBuilder.Append(" AND cseleccionados.id_tipo_serie ")
            oStringBuilder.Append("= ")
            oStringBuilder.Append(iIdTipoSerie)
            oStringBuilder.Append(" ")

            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Crea el Comando que obtiene los canales permitidos dado un conjunto de identificadores
    ''' de serie
    ''' </summary>
    ''' <param name="oArrayTiposSeriesAviso">Identificadores de los tipos de serie</param>
    ''' <returns>Objeto comando creado</returns>
    Public Function dbCmdSelectCanalesPermitidosSerie(ByVal oArrayTiposSeriesAviso As ArrayList) As System.Data.IDbCommand
        Dim oStringBuilder As System.Text.StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing
        Dim iBucle As Integer

        Try
            oStringBuilder = New System.Text.StringBuilder(1259)
            oStringBuilder.Append("SELECT * ")
            oStringBuilder.Append("FROM canales_permitidos  ")
            oStringBuilder.Append("WHERE ")
            oStringBuilder.Append("  ")
            ' Adds one OR term per series id. The list must hold at least one id: an empty list
            ' leaves 'WHERE ( )', which SQL Server rejects. Each item is turned into text by
            ' string concatenation.
            oStringBuilder.Append("  (")
            'Recorremos el array de tipos de series
            For iBucle = 0 To oArrayTiposSeriesAviso.Count - 1
                ' The first term gets no OR before it.
                If iBucle <> 0 Then
                    oStringBuilder.Append(" OR ")
                End If
                oStringBuilder.Append(" id_tipo_serie = " & oArrayTiposSeriesAviso.Item(iBucle) & "  ")
            Next
            oStringBuilder.Append(" )")
            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Crea el comando que obtiene la ruta de la plantilla
    ''' </summary>
    ''' <param name="iIdEntidad">Identificador de la entidad</param>
    ''' <param name="iIdTipoSerie">Identificador del tipo de serie</param>
    ''' <param name="iIdTipoCanal">Identificador del tipo de canal</param>
    ''' <param name="iIdTipoPlantilla">Identificador del tipo de pantilla que se quiere obtner</param>
    ''' <returns>Objeto comando</returns>
    Public Function dbCmdSelectPlantillaColegiado(ByVal iIdIdioma As Integer, ByVal iIdEntidad As Integer, _
            ByVal iIdTipoSerie As Integer, ByVal iIdTipoCanal As Integer, _
            ByVal iIdTipoPlantilla As Integer) As System.Data.IDbCommand

        Dim oStringBuilder As System.Text.StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing

        Try
            oStringBuilder = New System.Text.StringBuilder(1259)
            ' Returns the path of one given template for the entity's selected channel in a
            ' series. The selection's language and iIdIdioma are both compared with
            ' rutas.id_idioma, so they must be equal or no row comes back.
            oStringBuilder.Append("SELECT  ")
            oStringBuilder.Append(" rutas.Ruta AS ruta ")
            oStringBuilder.Append(" FROM canales_seleccionados AS cseleccionados , canales_permitidos AS  CPERMITIDOS ,")
            oStringBuilder.Append(" tipos_plantillas_xsl_idiomas AS rutas , tipos_plantillas_xsl AS plantillas ,")
            oStringBuilder.Append(" tipos_plantillas_xsl_grupos AS grupos ")
            oStringBuilder.Append(" WHERE cpermitidos.id_tipo_serie = cseleccionados.id_tipo_serie ")
            oStringBuilder.Append(" AND cpermitidos.id_tipo_canal= cseleccionados.id_tipo_canal ")
            oStringBuilder.Append(" AND cpermitidos.id_tipo_formato_aviso = CSELECCIONADOS.ID_TIPO_FORMATO_AVISO ")
            oStringBuilder.Append(" AND cseleccionados.id_idioma = rutas.id_idioma ")
            oStringBuilder.Append(" AND cpermitidos.id_tipo_grupo_plantilla_xsl = grupos.id_tipo_grupo_plantilla_xsl ")
            oStringBuilder.Append(" AND grupos.id_tipo_grupo_plantilla_xsl = plantillas.id_tipo_grupo_plantilla_xsl ")
            oStringBuilder.Append(" AND plantillas.id_tipo_grupo_plantilla_xsl = cpermitidos.id_tipo_grupo_plantilla_xsl ")
            oStringBuilder.Append(" AND CSELECCIONADOS.ID_ENTIDAD = ")
            oStringBuilder.Append(iIdEntidad)
            oStringBuilder.Append(" AND cseleccionados.id_tipo_serie ")
            oStringBuilder.Append("= ")
            oStringBuilder.Append(iIdTipoSerie)
            oStringBuilder.Append(" AND cseleccionados.id_tipo_canal")
            oStringBuilder.Append("= ")
            oStringBuilder.Append(iIdTipoCanal)
            oStringBuilder.Append(" AND rutas.Id_Tipo_Plantilla_XSL")
            oStringBuilder.Append("= ")
            oStringBuilder.Append(iIdTipoPlantilla)
            oStringBuilder.Append(" AND rutas.Id_Idioma")
            oStringBuilder.Append("= ")
            oStringBuilder.Append(iIdIdioma)
            oStringBuilder.Append(" ")

            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd


    End Function

    ''' <summary>
    ''' Crean el comando que inserta el destino del aviso pendiente para el canal mail
    ''' </summary>
    ''' <param name="iIdAviso">Identificador del aviso</param>
    ''' <param name="sAdjuntos">Lista de ficheros que van adjuntos al mail</param>
    ''' <param name="iTipoMailAviso">Tipo de mail a insertar</param>
    ''' <returns>Objeto comando creado</returns>
    Public Function dbCmdInsertAvisosDestinatariosPendientesMail(ByVal iIdAviso As Integer, _
         ByVal sAdjuntos As String, _
            ByVal iTipoMailAviso As Constantes.TiposMail) As System.Data.IDbCommand

        Dim oStringBuilder As System.Text.StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing

        Try
            oStringBuilder = New System.Text.StringBuilder(561)
            ' This is an INSERT ... SELECT that reads the recipient from cola_avisos_pendientes,
            ' so the notice row must be inserted first. DISTINCT gives one destination per address
            ' even when several links point to it. An entity with no matching address inserts
            ' nothing, and that is not an error.
            oStringBuilder.Append("INSERT INTO cola_avisos_destinos_pendientes ( id_aviso ")
            oStringBuilder.Append(", destino, adjuntos ) ")
            ' The same sAdjuntos text is written on every destination row of the notice.
            oStringBuilder.Append("SELECT distinct cola_avisos_pendientes.id_aviso , datos_entidades_mail.mail, " & Database.Item("DBCentral").QueryLiteral.FromString(sAdjuntos) & " ")
            oStringBuilder.Append("FROM datos_entidades_mail ")
            oStringBuilder.Append("INNER JOIN datos_entidades_entidades_mail ON datos_entidades_mail.id_mail ")
            oStringBuilder.Append("= datos_entidades_entidades_mail.id_mail ")
            oStringBuilder.Append("INNER JOIN cola_avisos_pendientes ON datos_entidades_entidades_mail.id_entidad ")
            oStringBuilder.Append("= cola_avisos_pendientes.id_entidad ")
            ' Only links flagged mandar_aviso = 1 become destinations.
            oStringBuilder.Append("WHERE ( datos_entidades_entidades_mail.mandar_aviso = 1 ) AND ")
            oStringBuilder.Append("( cola_avisos_pendientes.id_aviso = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdAviso))
            oStringBuilder.Append(" ) ")
            'Ampliación para que solo tengan en cuenta las personas/entidades actuales
            oStringBuilder.Append("AND (DATOS_ENTIDADES_Entidades_Mail.Fecha_Inicial <= GETDATE()) ")
            ' A NULL Fecha_Final means the link has no end. GETDATE uses the database server's
            ' clock.
            oStringBuilder.Append("AND (DATOS_ENTIDADES_Entidades_Mail.Fecha_Final IS NULL OR DATOS_ENTIDADES_Entidades_Mail.Fecha_Final >= GETDATE())")


            'Obtenemos aquellas personas/entidades que tengan el e-mail especificado de tipo mail de aviso
            oStringBuilder.Append("AND datos_entidades_entidades_mail.id_tipo_mail  = " & Database.Item("DBCentral").QueryLiteral.FromNumber(CInt(iTipoMailAviso)))

            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' Crea el comando que inserta el destino del aviso pendiente para el canal mail
    ''' </summary>
    ''' <param name="iIdAviso">Identificador del aviso</param>
    ''' <param name="sAdjuntos">Adjuntos que tiene el aviso </param>
    ''' <returns>Objeto comando creado</returns>
    Public Function dbCmdInsertAvisosDestinatariosPendientesMail(ByVal iIdAviso As Integer, ByVal sAdjuntos As String) As System.Data.IDbCommand

        Try

            ' Defaults to the TiposMail.Aviso address type.
            Return dbCmdInsertAvisosDestinatariosPendientesMail(iIdAviso, sAdjuntos, Constantes.TiposMail.Aviso)
        Catch ex As Exception

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Crea el comando que inserta el destino del aviso pendiente para el canal SMS
    ''' </summary>
    ''' <param name="iIdAviso">Identificador del aviso</param>
    ''' <returns>Objeto comando creado</returns>
    Public Function dbCmdInsertAvisosDestinatariosPendientesSMS(ByVal iIdAviso As Integer) As System.Data.IDbCommand
        Dim oStringBuilder As System.Text.StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing

        Try
            oStringBuilder = New System.Text.StringBuilder(632)
            ' Follows the same rules as the mail insert, but on telephone links, with no address
            ' type and no attachments. Every number linked with mandar_aviso = 1 through a current
            ' link becomes one destination, and duplicates collapse through DISTINCT.
            oStringBuilder.Append("INSERT INTO cola_avisos_destinos_pendientes ( id_aviso ")
            oStringBuilder.Append(", destino ) ")
            oStringBuilder.Append("SELECT distinct cola_avisos_pendientes.id_aviso , datos_entidades_telefonos.telefono ")
            oStringBuilder.Append("FROM datos_entidades_telefonos ")
            oStringBuilder.Append("INNER JOIN datos_entidades_entidades_telefonos ON ")
            oStringBuilder.Append("datos_entidades_telefonos.id_telefono = datos_entidades_entidades_telefonos.id_telefono ")
            oStringBuilder.Append("INNER JOIN cola_avisos_pendientes ON datos_entidades_entidades_telefonos.id_entidad ")
            oStringBuilder.Append("= cola_avisos_pendientes.id_entidad ")
            oStringBuilder.Append("WHERE ( cola_avisos_pendientes.id_aviso = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdAviso))
            oStringBuilder.Append(" ) AND ( datos_entidades_entidades_telefonos.mandar_aviso ")
            oStringBuilder.Append("= 1 ) ")
            'Ampliación para que solo tengan en cuenta las personas actuales
            oStringBuilder.Append("AND (DATOS_ENTIDADES_Entidades_Telefonos.Fecha_Inicial <= GETDATE()) ")
            oStringBuilder.Append("AND (DATOS_ENTIDADES_Entidades_Telefonos.Fecha_Final IS NULL OR DATOS_ENTIDADES_Entidades_Telefonos.Fecha_Final >= GETDATE())")

            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Crea el comando que obtiene los datos de impresión para un aviso
    ''' </summary>
    ''' <param name="iIdAviso">Identificador del aviso</param>
    ''' <returns>Objeto comando</returns>
    Public Function dbCmdSelectDatosDeInforme(ByVal iIdAviso As Integer) As System.Data.IDbCommand
        Dim oStringBuilder As System.Text.StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing

        Try
            oStringBuilder = New System.Text.StringBuilder(1066)
            ' Finds the language and report for a queued notice through the recipient's channel
            ' selection. All four keys must match, so a notice whose series, channel and format
            ' the recipient has not selected returns no row.
            oStringBuilder.Append("SELECT canales_seleccionados.id_idioma , canales_permitidos.id_informe ")
            oStringBuilder.Append(", cola_avisos_pendientes.id_entidad ")
            oStringBuilder.Append("FROM canales_seleccionados ")
            oStringBuilder.Append("INNER JOIN cola_avisos_pendientes ON canales_seleccionados.id_tipo_serie ")
            oStringBuilder.Append("= cola_avisos_pendientes.id_tipo_serie AND canales_seleccionados.id_tipo_canal ")
            oStringBuilder.Append("= cola_avisos_pendientes.id_tipo_canal AND canales_seleccionados.id_tipo_formato_aviso ")
            oStringBuilder.Append("= cola_avisos_pendientes.id_tipo_formato_aviso AND ")
            oStringBuilder.Append("canales_seleccionados.id_entidad = cola_avisos_pendientes.id_entidad ")
            oStringBuilder.Append("INNER JOIN canales_permitidos ON canales_seleccionados.id_tipo_serie ")
            oStringBuilder.Append("= canales_permitidos.id_tipo_serie AND canales_seleccionados.id_tipo_canal ")
            oStringBuilder.Append("= canales_permitidos.id_tipo_canal AND canales_seleccionados.id_tipo_formato_aviso ")
            oStringBuilder.Append("= canales_permitidos.id_tipo_formato_aviso ")
            oStringBuilder.Append("WHERE ( cola_avisos_pendientes.id_aviso = ")
            oStringBuilder.Append(iIdAviso)
            oStringBuilder.Append(" ) ")

            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Crea el Comando que actualizar el mensaje de un aviso puesto en espera
    ''' </summary>
    ''' <param name="iIdAviso">Identificador del aviso</param>
    ''' <param name="oAuditValues">Vector que contiene los valores de auditoría</param>
    ''' <returns>Objeto comando</returns>
    Public Function dbCmdUpdateAvisoEnEspera(ByVal iIdAviso As Integer, ByVal sMensaje As String, ByVal oAuditValues() As Object) As System.Data.IDbCommand
        Dim oStringBuilder As System.Text.StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing

        Try
            Dim sValoresAuditoria As String = ""

            'Obtenemos la cadena de parámetros de auditoría (usuario y fecha)
            'si existe tal información de auditoría.
            If Audit.IsAuditColumnsPresent Then
                sValoresAuditoria = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If

            oStringBuilder = New System.Text.StringBuilder(251)
            ' Replaces the whole message text of a queued notice. No other column changes apart
            ' from the audit ones, and only when the audit columns are present.
            oStringBuilder.Append("UPDATE cola_avisos_pendientes SET mensaje = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromString(sMensaje))
            oStringBuilder.Append(" " & sValoresAuditoria)
            oStringBuilder.Append(" ")
            oStringBuilder.Append("WHERE id_aviso = ")
            oStringBuilder.Append(iIdAviso)
            oStringBuilder.Append(" ")

            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd


    End Function

    ''' <summary>
    ''' Crea el Comando que actualizar el estado del aviso
    ''' </summary>
    ''' <param name="iIdAviso">Identificador del aviso</param>
    ''' <param name="bEnEspera">Estado de En Espera del aviso</param>
    ''' <param name="oAuditValues">Vector que contiene los valores de auditoría</param>
    ''' <returns>Objeto comando</returns>
    Public Function dbCmdUpdateEstadoAviso(ByVal iIdAviso As Integer, ByVal bEnEspera As Boolean, ByVal oAuditValues() As Object) As System.Data.IDbCommand
        Dim oStringBuilder As System.Text.StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing

        Try
            Dim sValoresAuditoria As String = ""

            'Obtenemos la cadena de parámetros de auditoría (usuario y fecha)
            'si existe tal información de auditoría.
            If Audit.IsAuditColumnsPresent Then
                sValoresAuditoria = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If

            oStringBuilder = New System.Text.StringBuilder(251)
            ' Changes only the waiting flag; the notice stays in the queue.
            oStringBuilder.Append("UPDATE cola_avisos_pendientes SET En_Espera = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromBoolean(bEnEspera))
            oStringBuilder.Append(" " & sValoresAuditoria)
            oStringBuilder.Append(" ")
            oStringBuilder.Append("WHERE id_aviso = ")
            oStringBuilder.Append(iIdAviso)
            oStringBuilder.Append(" ")

            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd


    End Function

    ''' <summary>
    ''' Crea el Comando que actualizar el estado de acuse de recibo para el aviso pendiente
    ''' </summary>
    ''' <param name="iIdAviso">Identificador del aviso</param>
    ''' <param name="iIdEstadoAcuseRecibo">Estado del acuse de recibo del aviso</param>
    ''' <param name="oAuditValues">Vector que contiene los valores de auditoría</param>
    ''' <returns>Objeto comando</returns>
    Public Function dbCmdUpdateEstadoAcuseReciboAvisoPendiente(ByVal iIdAviso As Integer, ByVal iIdEstadoAcuseRecibo As Constantes.TiposEstadoAvisosConAcusesRecibo, ByVal oAuditValues() As Object) As System.Data.IDbCommand
        Dim oStringBuilder As System.Text.StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing

        Try
            Dim sValoresAuditoria As String = ""

            'Obtenemos la cadena de parámetros de auditoría (usuario y fecha)
            'si existe tal información de auditoría.
            If Audit.IsAuditColumnsPresent Then
                sValoresAuditoria = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If

            oStringBuilder = New System.Text.StringBuilder(251)
            ' Acknowledgement states for pending and sent notices live in different tables. This
            ' builder updates the queue, and the next one updates histo_avisos.
            oStringBuilder.Append("UPDATE cola_avisos_pendientes SET acuse_recibo = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstadoAcuseRecibo))
            oStringBuilder.Append(" " & sValoresAuditoria)
            oStringBuilder.Append(" ")
            oStringBuilder.Append("WHERE id_aviso = ")
            oStringBuilder.Append(iIdAviso)
            oStringBuilder.Append(" ")

            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd


    End Function


    ''' <summary>
    ''' Crea el Comando que actualizar el estado de acuse de recibo para el aviso enviado
    ''' </summary>
    ''' <param name="iIdAviso">Identificador del aviso</param>
    ''' <param name="iIdEstadoAcuseRecibo">Estado del acuse de recibo del aviso</param>
    ''' <param name="oAuditValues">Vector que contiene los valores de auditoría</param>
    ''' <returns>Objeto comando</returns>
    Public Function dbCmdUpdateEstadoAcuseReciboAvisoEnviado(ByVal iIdAviso As Integer, ByVal iIdEstadoAcuseRecibo As Constantes.TiposEstadoAvisosConAcusesRecibo, ByVal oAuditValues() As Object) As System.Data.IDbCommand
        Dim oStringBuilder As System.Text.StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing

        Try
            Dim sValoresAuditoria As String = ""

            'Obtenemos la cadena de parámetros de auditoría (usuario y fecha)
            'si existe tal información de auditoría.
            If Audit.IsAuditColumnsPresent Then
                sValoresAuditoria = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If

            oStringBuilder = New System.Text.StringBuilder(251)
            ' Same update as the previous builder, but on the history row of a notice already
            ' sent.
            oStringBuilder.Append("UPDATE histo_avisos SET acuse_recibo = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstadoAcuseRecibo))
            oStringBuilder.Append(" " & sValoresAuditoria)
            oStringBuilder.Append(" ")
            oStringBuilder.Append("WHERE id_aviso = ")
            oStringBuilder.Append(iIdAviso)
            oStringBuilder.Append(" ")

            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd


    End Function

    ''' <summary>
    ''' Crea el Comando que na elimina un aviso de la tabla cola_avisos_pendientes
    ''' que estaba puesto en espera. 
    ''' Eliminamos este objeto de la cola para que el usuario no pueda seleccionarlo para enviar.
    ''' </summary>
    ''' <param name="iIdAviso">Identificador del aviso</param>
    ''' <returns>Objeto comando</returns>
    Public Function dbCmdDeleteAvisoEnEspera(ByVal iIdAviso As Integer) As System.Data.IDbCommand

        Dim oStringBuilder As System.Text.StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing

        Try
            oStringBuilder = New System.Text.StringBuilder(251)
            ' Removes the whole queue row, not just its waiting flag.
            oStringBuilder.Append("Delete from cola_avisos_pendientes ")
            oStringBuilder.Append("WHERE id_aviso = ")
            oStringBuilder.Append(iIdAviso)
            oStringBuilder.Append(" ")

            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd


    End Function

    ''' <summary>
    ''' Crea el Comando que obtiene la ruta del XSL que se corresponda con 
    ''' los parámetros que se le han pasado
    ''' </summary>
    ''' <param name="iIdEntidad"></param>
    ''' <param name="iIdTipoSerie"></param>
    ''' <param name="iIdTipoCanal"></param>
    ''' <returns>Objeto comando</returns>
    Public Function dbCmdSelectRutaCAnalSerieEntidad(ByVal iIdEntidad As Integer, ByVal iIdTipoSerie As Integer, ByVal iIdTipoCanal As Integer) As System.Data.IDbCommand
        Dim oStringBuilder As System.Text.StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing

        Try
            oStringBuilder = New System.Text.StringBuilder(1102)
            ' LEFT OUTER JOIN: a selected channel with no template in the selection's language
            ' still returns a row, with a NULL Ruta_XSL, so callers must allow a NULL path. The
            ' template comes straight from canales_permitidos.id_tipo_plantilla_xsl, not through
            ' the template groups.
            oStringBuilder.Append("SELECT  ")
            oStringBuilder.Append(" tipos_plantillas_xsl_idiomas.ruta as Ruta_XSL ")
            oStringBuilder.Append("FROM canales_seleccionados ")
            oStringBuilder.Append("INNER JOIN canales_permitidos ON canales_seleccionados.id_tipo_serie ")
            oStringBuilder.Append("= canales_permitidos.id_tipo_serie AND canales_seleccionados.id_tipo_canal ")
            oStringBuilder.Append("= canales_permitidos.id_tipo_canal AND canales_seleccionados.id_tipo_formato_aviso ")
            oStringBuilder.Append("= canales_permitidos.id_tipo_formato_aviso ")
            oStringBuilder.Append("LEFT OUTER JOIN tipos_plantillas_xsl_idiomas ON ")
            oStringBuilder.Append("CANALES_SELECCIONADOS.ID_IDIOMA = tipos_plantillas_xsl_idiomas.id_idioma ")
            oStringBuilder.Append("AND canales_permitidos.id_tipo_plantilla_xsl = ")
            oStringBuilder.Append("tipos_plantillas_xsl_idiomas.id_tipo_plantilla_xsl ")
            oStringBuilder.Append("WHERE ( canales_seleccionados.id_tipo_serie = ")
            ' Series, entity and channel are appended as plain integers. The format is not
            ' filtered, so several selected formats give several rows.
            oStringBuilder.Append(iIdTipoSerie)
            oStringBuilder.Append(" ) ")
            oStringBuilder.Append("AND ( canales_seleccionados.id_entidad = ")
            oStringBuilder.Append(iIdEntidad)
            oStringBuilder.Append(" ) ")
            oStringBuilder.Append("AND ( canales_seleccionados.id_tipo_canal = ")
            oStringBuilder.Append(iIdTipoCanal)
            oStringBuilder.Append(" ) ")

            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Crea el comando para obtener la siguiente ruta de la plantilla a utilizar
    ''' teniendo en cuenta el canal, la serie y el formato del aviso.
    ''' </summary>
    ''' <param name="iIdIdioma"></param>
    ''' <param name="iId_Canal"></param>
    ''' <param name="iId_Serie"></param>
    ''' <param name="iId_Formato"></param>
    ''' <param name="iId_Plantilla"></param>
    ''' <returns></returns>
    Public Function dbCmdSelectRutaCanalSerieFormatoPlantilla(ByVal iIdIdioma As Integer, _
            ByVal iId_Canal As Integer, ByVal iId_Serie As Integer, ByVal iId_Formato As Integer, _
            ByVal iId_Plantilla As Integer) As System.Data.IDbCommand
        Dim oStringBuilder As System.Text.StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing

        Try
            oStringBuilder = New System.Text.StringBuilder(817)
            ' Not tied to any entity. Any permitted combination of format, channel and series
            ' whose group contains the requested template in the requested language returns that
            ' template's path.
            oStringBuilder.Append("SELECT ruta ")
            oStringBuilder.Append(" FROM canales_permitidos AS canales , tipos_plantillas_xsl_idiomas AS ")
            oStringBuilder.Append(" RUTAS , tipos_plantillas_xsl AS plantillas , tipos_plantillas_xsl_grupos ")
            oStringBuilder.Append(" AS grupos ")
            oStringBuilder.Append("WHERE canales.id_tipo_grupo_plantilla_xsl = grupos.id_tipo_grupo_plantilla_xsl ")
            oStringBuilder.Append("AND plantillas.id_tipo_grupo_plantilla_xsl = canales.id_tipo_grupo_plantilla_xsl ")
            oStringBuilder.Append("AND plantillas.id_tipo_grupo_plantilla_xsl = grupos.id_tipo_grupo_plantilla_xsl ")
            oStringBuilder.Append("AND plantillas.id_tipo_plantilla_xsl = rutas.id_tipo_plantilla_xsl AND ")
            oStringBuilder.Append("CANALES.ID_TIPO_FORMATO_AVISO = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iId_Formato))
            oStringBuilder.Append(" AND canales.id_tipo_canal ")
            oStringBuilder.Append("= ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iId_Canal))
            oStringBuilder.Append(" AND canales.id_tipo_serie = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iId_Serie))
            oStringBuilder.Append(" AND rutas.id_tipo_plantilla_xsl = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iId_Plantilla))
            oStringBuilder.Append(" AND rutas.id_idioma = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma))

            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' Crea el comando que me devuelve los datos 
    ''' de los avisos manuales que estan pendientes y en espera
    ''' </summary>
    ''' <param name="iIdioma">Identificador del idioma</param>
    ''' <param name="iIdExpediente">Identificador del expediente</param>
    ''' <param name="iIdDocumento">Identificador del documento</param>
    ''' <param name="iEntidad">Identificador de la entidad. Si es -1 no se usa este filtro</param>
    ''' <param name="aSeries">Vector con las series</param>
    ''' <returns>Objeto comando creado</returns>
    ''' <remarks>Se recuperan también los que se crearon automáticamente como los de Colegiación</remarks>
    Public Function dbCmdSelectAvisosManualesObjetoDocumentoParaCola(ByVal iIdioma As Integer, _
          ByVal iIdExpediente As Integer, _
          ByVal iIdDocumento As Integer, _
          ByVal iEntidad As Integer, _
          ByVal aSeries() As Constantes.ETipoSerie) As System.Data.IDbCommand

        Dim dbCmd As System.Data.IDbCommand = Nothing
        Dim oStringBuilder As System.Text.StringBuilder

        Try
            oStringBuilder = New System.Text.StringBuilder(1744)

            ' Queued notices, waiting or not, on the documents of one file, for the listed series.
            ' Adjuntos comes back as '' instead of NULL.
            oStringBuilder.Append("SELECT cola_avisos_pendientes.id_aviso ,id_Expediente,id_Documento, cola_avisos_pendientes.fecha_generacion as fecha_aviso")
            oStringBuilder.Append(", cola_avisos_pendientes.mensaje , tci.nombre AS tipo_canal , ")
            oStringBuilder.Append("isnull ( organismos.nombre , personas.nombre + ' ' ")
            oStringBuilder.Append("+ personas.apellido1 + ' ' + personas.apellido2 ) AS nombre_entidad , ")
            oStringBuilder.Append("tsi.nombre AS tipo_serie, cola_avisos_pendientes.id_entidad as entidad, ")
            oStringBuilder.Append(" cola_avisos_pendientes.En_Espera,tci.id_tipo_canal, Isnull(adjuntos,'') as Adjuntos   ")
            ' Nested join. Everything from Documentos down to the organisations is built first.
            ' The final ON joins that block as the preserved side of the RIGHT OUTER JOIN with
            ' personas. Notices whose recipient is an organisation therefore stay, with NULL
            ' person columns.
            oStringBuilder.Append("FROM datos_entidades_personas personas right OUTER JOIN ")
            oStringBuilder.Append("documentos doc ")
            oStringBuilder.Append("INNER JOIN tipos_series_idiomas tsi ")
            oStringBuilder.Append("INNER JOIN cola_avisos_pendientes cola_avisos_pendientes ")
            oStringBuilder.Append("INNER JOIN tipos_canales_idiomas tci ON cola_avisos_pendientes.id_tipo_canal ")
            oStringBuilder.Append("= tci.id_tipo_canal ")
            oStringBuilder.Append("INNER JOIN tipos_formatos_avisos tfa ON cola_avisos_pendientes.id_tipo_formato_aviso ")
            oStringBuilder.Append("= tfa.id_tipo_formato_aviso ON tsi.id_tipo_serie ")
            oStringBuilder.Append("= cola_avisos_pendientes.id_tipo_serie ON doc.id_objeto_unico_avisable ")
            oStringBuilder.Append("= cola_avisos_pendientes.id_objeto_unico_avisable ")
            oStringBuilder.Append("LEFT OUTER JOIN datos_entidades_organismos organismos ")
            oStringBuilder.Append("ON cola_avisos_pendientes.id_entidad = organismos.id_entidad ON ")
            oStringBuilder.Append("cola_avisos_pendientes.id_entidad = personas.id_entidad ")
            oStringBuilder.Append("WHERE ( doc.id_expediente = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oStringBuilder.Append(" ) ")
            ' A document id of zero or less lists the notices on every document of the file.
            If iIdDocumento > 0 Then
                oStringBuilder.Append("  AND ( doc.id_documento ")
                oStringBuilder.Append("= ")
                oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
                oStringBuilder.Append(" ) ")
            End If
            oStringBuilder.Append("  AND ( tci.id_idioma = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdioma))
            oStringBuilder.Append(" ) ")
            ' -1 lists every recipient.
            If iEntidad <> -1 Then
                oStringBuilder.Append("  AND (  cola_avisos_pendientes.id_Entidad = ")
                oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iEntidad))
                oStringBuilder.Append(" ) ")
            End If
            ' Channels 1, 2, 3 and 4 are included; channel 5, which the WebCe query shows as
            ' 'Web', is left out.
            oStringBuilder.Append("  AND ( cola_avisos_pendientes.id_tipo_canal ")
            oStringBuilder.Append("IN ( 1 , 2 , 4 , 3 ) ) AND ( tsi.id_idioma = ")
            oStringBuilder.Append("")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdioma))
            ' The series OR terms sit in their own parentheses inside the language condition, so
            ' they cannot bypass the other AND conditions. aSeries must hold at least one value:
            ' an empty array leaves '( )', which SQL Server rejects.
            oStringBuilder.Append(" AND (")
            For iCont As Integer = 0 To aSeries.Length - 1
                If iCont > 0 Then
                    oStringBuilder.Append(" OR ")
                End If
                ' Each series is written as its integer value.
                oStringBuilder.Append("( cola_avisos_pendientes.id_tipo_serie = " & CInt(aSeries(iCont)).ToString & " ) ")
            Next
            oStringBuilder.Append(" ) ")
            oStringBuilder.Append(" ) ")
            ' Grouped by file and document, with the oldest notice first within each.
            oStringBuilder.Append(" order by doc.id_expediente, doc.id_documento, cola_avisos_pendientes.fecha_generacion")

            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Crea el comando que me devuelve los datos 
    ''' de los avisos manuales que estan pendientes y en espera
    ''' </summary>
    ''' <param name="iIdioma">Identificador del idioma</param>
    ''' <param name="iIdExpediente">Identificador del expediente</param>
    ''' <param name="iEntidad">Identificador de la entidad. Si es -1 no se aplica filtro</param>
    ''' <param name="aSeries">Vector de series permitidas</param>
    ''' <returns> </returns>
    ''' <remarks>Se recuperan todos los que se crearon automaticamente como los de colegiación</remarks>
    Public Function dbCmdSelectAvisosManualesObjetoExpedienteParaCola(ByVal iIdioma As Integer, _
          ByVal iIdExpediente As Integer, _
          ByVal iEntidad As Integer, _
          ByVal aSeries() As Constantes.ETipoSerie) As System.Data.IDbCommand

        Dim dbCmd As System.Data.IDbCommand = Nothing
        Dim oStringBuilder As System.Text.StringBuilder

        Try
            oStringBuilder = New System.Text.StringBuilder(1744)

            ' Same as the document variant, for notices attached to the file itself. id_Documento
            ' is the constant 0 so that both results share the same columns.
            oStringBuilder.Append("SELECT cola_avisos_pendientes.id_aviso ,id_expediente,0 as id_Documento, cola_avisos_pendientes.fecha_generacion as fecha_aviso")
            oStringBuilder.Append(", cola_avisos_pendientes.mensaje , tci.nombre AS tipo_canal , ")
            oStringBuilder.Append("isnull ( organismos.nombre , personas.nombre + ' ' ")
            oStringBuilder.Append("+ personas.apellido1 + ' ' + personas.apellido2 ) AS nombre_entidad , ")
            oStringBuilder.Append("tsi.nombre AS tipo_serie, cola_avisos_pendientes.id_entidad as entidad, ")
            oStringBuilder.Append(" cola_avisos_pendientes.En_Espera,tci.id_tipo_canal, Isnull(adjuntos,'') as Adjuntos ")
            ' Same nested RIGHT OUTER JOIN with personas as the document variant, so organisation
            ' recipients are kept.
            oStringBuilder.Append("FROM datos_entidades_personas personas right OUTER JOIN ")
            oStringBuilder.Append("expedientes exp ")
            oStringBuilder.Append("INNER JOIN tipos_series_idiomas tsi ")
            oStringBuilder.Append("INNER JOIN cola_avisos_pendientes cola_avisos_pendientes ")
            oStringBuilder.Append("INNER JOIN tipos_canales_idiomas tci ON cola_avisos_pendientes.id_tipo_canal ")
            oStringBuilder.Append("= tci.id_tipo_canal ")
            oStringBuilder.Append("INNER JOIN tipos_formatos_avisos tfa ON cola_avisos_pendientes.id_tipo_formato_aviso ")
            oStringBuilder.Append("= tfa.id_tipo_formato_aviso ON tsi.id_tipo_serie ")
            oStringBuilder.Append("= cola_avisos_pendientes.id_tipo_serie ON exp.id_objeto_unico_avisable ")
            oStringBuilder.Append("= cola_avisos_pendientes.id_objeto_unico_avisable ")
            oStringBuilder.Append("LEFT OUTER JOIN datos_entidades_organismos organismos ")
            oStringBuilder.Append("ON cola_avisos_pendientes.id_entidad = organismos.id_entidad ON ")
            oStringBuilder.Append("cola_avisos_pendientes.id_entidad = personas.id_entidad ")
            oStringBuilder.Append("WHERE ( exp.id_expediente = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oStringBuilder.Append(" ) ")

            oStringBuilder.Append("  AND ( tci.id_idioma = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdioma))
            oStringBuilder.Append(" ) ")
            If iEntidad <> -1 Then
                oStringBuilder.Append("  AND (  cola_avisos_pendientes.id_Entidad = ")
                oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iEntidad))
                oStringBuilder.Append(" ) ")
            End If
            oStringBuilder.Append("  AND ( cola_avisos_pendientes.id_tipo_canal ")
            oStringBuilder.Append("IN ( 1 , 2 , 4 , 3 ) ) AND ( tsi.id_idioma = ")
            oStringBuilder.Append("")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdioma))
            oStringBuilder.Append(" AND (")
            For iCont As Integer = 0 To aSeries.Length - 1
                If iCont > 0 Then
                    oStringBuilder.Append(" OR ")
                End If
                oStringBuilder.Append("( cola_avisos_pendientes.id_tipo_serie = " & CInt(aSeries(iCont)).ToString & " ) ")
            Next
            oStringBuilder.Append(" ) ")
            oStringBuilder.Append(" ) ")
            oStringBuilder.Append(" order by exp.id_expediente, cola_avisos_pendientes.fecha_generacion")

            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd
    End Function



    ''' <summary>
    ''' Crea el comando que me devuelve los datos 
    ''' de los avisos manuales que se han enviado dado un expediente
    ''' </summary>
    ''' <param name="iIdioma">Identificador del idioma</param>
    ''' <param name="iIdExpediente">Identificador de expediente</param>
    ''' <param name="iIdDocumento">Identificador del documento. Si no se informa se supone todos los avisos del expediente</param>
    ''' <param name="aSeries">Vector que contiene las las series permitidas</param>
    ''' <param name="iEntidad">Identificador de la entidad destino del aviso</param>
    ''' <returns>Objeto comando creado</returns>
    ''' <remarks></remarks>
    Public Function dbCmdSelectAvisosManualesObjetoDocumentoParaHistorico(ByVal iIdioma As Integer, _
          ByVal iIdExpediente As Integer, _
          ByVal iIdDocumento As Integer, _
          ByVal iEntidad As Integer, _
          ByVal aSeries() As Constantes.ETipoSerie) As System.Data.IDbCommand

        Dim dbCmd As System.Data.IDbCommand = Nothing
        Dim oStringBuilder As System.Text.StringBuilder

        Try
            oStringBuilder = New System.Text.StringBuilder(1459)
            ' Dates come back as text. Style 103 gives dd/mm/yyyy and style 8 gives hh:mi:ss, so
            ' each value reads as day/month/year followed by the time.
            oStringBuilder.Append("SELECT ha.id_aviso , id_expediente,id_Documento,   convert(varchar,fecha_aviso,103)+' '+convert(varchar,fecha_aviso,8)  as Fecha_aviso , ha.mensaje, tci.nombre ")
            oStringBuilder.Append("AS tipo_canal , isnull ( organismos.nombre , ")
            ' Person names read 'surname1 surname2, name'. Under the default SQL Server setting, a
            ' NULL in any part makes the whole name NULL.
            oStringBuilder.Append("personas.apellido1 + ' ' + personas.apellido2 + ', '+PERSONAS.NOMBRE   ")
            oStringBuilder.Append(") AS nombre_entidad , tsi.nombre AS tipo_serie , tci.id_tipo_canal , ")
            oStringBuilder.Append("ha.usuario_registra, ha.id_entidad as entidad, convert(varchar,fecha_generacion,103)+' '+convert(varchar,fecha_generacion,8)  as Fecha_generacion, Isnull(adjuntos,'') as Adjuntos, Acuse_Recibo ")
            oStringBuilder.Append("  FROM DATOS_ENTIDADES_Personas personas RIGHT OUTER JOIN ")
            oStringBuilder.Append("Documentos doc INNER JOIN ")
            oStringBuilder.Append("TIPOS_Series_Idiomas tsi INNER JOIN ")
            oStringBuilder.Append("Histo_Avisos ha INNER JOIN ")
            oStringBuilder.Append("Tipos_Canales_Idiomas tci ON ha.Id_Tipo_Canal = tci.Id_Tipo_Canal INNER JOIN ")
            oStringBuilder.Append("TIPOS_Formatos_Avisos tfa ON ha.Id_Tipo_Formato_Aviso = tfa.Id_Tipo_Formato_Aviso ON tsi.Id_Tipo_Serie = ha.Id_Tipo_Serie ON ")
            oStringBuilder.Append("doc.Id_Objeto_Unico_Avisable = ha.Id_Objeto_Unico_Avisable LEFT OUTER JOIN ")
            oStringBuilder.Append("DATOS_ENTIDADES_Organismos organismos ON ha.Id_Entidad = organismos.Id_Entidad ON ha.Id_Entidad = personas.Id_Entidad ")
            oStringBuilder.Append("WHERE ( doc.id_expediente = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oStringBuilder.Append(" ) ")
            ' A document id of zero or less lists the sent notices of every document of the file.
            If iIdDocumento > 0 Then
                oStringBuilder.Append("  AND ( doc.id_documento ")
                oStringBuilder.Append("= ")
                oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
                oStringBuilder.Append(" ) ")
            End If

            oStringBuilder.Append(" AND  (tci.id_idioma = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdioma) & ")")

            ' -1 lists every recipient.
            If iEntidad <> -1 Then
                oStringBuilder.Append(" AND  ha.id_Entidad = ")
                oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iEntidad))
            End If


            oStringBuilder.Append(" AND ( tsi.id_idioma ")
            oStringBuilder.Append("= ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdioma))
            ' Channels 1 to 4 only. The parenthesis opened here stays open around the series list
            ' and is closed two appends later.
            oStringBuilder.Append(" ) AND ( ha.id_tipo_canal IN ( 1 , 2 , 4 , 3 )  ")

            oStringBuilder.Append(" AND (")
            For iCont As Integer = 0 To aSeries.Length - 1
                If iCont > 0 Then
                    oStringBuilder.Append(" OR ")
                End If
                oStringBuilder.Append("( ha.id_tipo_serie = " & CInt(aSeries(iCont)).ToString & "  ")
                oStringBuilder.Append("OR ha.id_tipo_serie = " & CInt(aSeries(iCont)).ToString & " ) ")
            Next
            oStringBuilder.Append(" ) ")
            oStringBuilder.Append(" ) ")
            ' The sort uses the table column ha.fecha_aviso, not the text alias of the same name,
            ' so the order is chronological. Sorting the dd/mm/yyyy text would compare the day
            ' first, then the month, then the year.
            oStringBuilder.Append(" order by doc.id_expediente, doc.id_documento, convert(datetime,ha.fecha_aviso) ")

            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Crea el comando que me devuelve los datos 
    ''' de los avisos manuales que se han enviado dado un expediente
    ''' </summary>
    ''' <param name="iIdioma">Identificador del idioma</param>
    ''' <param name="iIdExpediente">Identificador de expediente</param>
    ''' <param name="aSeries">Vector que contiene las las series permitidas</param>
    ''' <param name="iEntidad">Identificador de la entidad destino del aviso</param>
    ''' <returns>Objeto comando creado</returns>
    ''' <remarks></remarks>
    Public Function dbCmdSelectAvisosManualesObjetoExpedienteParaHistorico(ByVal iIdioma As Integer, _
          ByVal iIdExpediente As Integer, _
          ByVal iEntidad As Integer, _
          ByVal aSeries() As Constantes.ETipoSerie) As System.Data.IDbCommand

        Dim dbCmd As System.Data.IDbCommand = Nothing
        Dim oStringBuilder As System.Text.StringBuilder

        Try
            oStringBuilder = New System.Text.StringBuilder(1459)
            ' File-level counterpart of the previous builder: the same columns and date formats,
            ' with id_Documento fixed at 0.
            oStringBuilder.Append("SELECT ha.id_aviso , id_Expediente,0 as id_Documento,convert(varchar,fecha_aviso,103)+' '+convert(varchar,fecha_aviso,8)  as Fecha_aviso , ha.mensaje, tci.nombre ")
            oStringBuilder.Append("AS tipo_canal , isnull ( organismos.nombre , ")
            oStringBuilder.Append("personas.apellido1 + ' ' + personas.apellido2 + ', '+PERSONAS.NOMBRE   ")
            oStringBuilder.Append(") AS nombre_entidad , tsi.nombre AS tipo_serie , tci.id_tipo_canal , ")
            oStringBuilder.Append("ha.usuario_registra, ha.id_entidad as entidad , convert(varchar,fecha_generacion,103)+' '+convert(varchar,fecha_generacion,8)  as Fecha_generacion, Isnull(adjuntos,'') as Adjuntos, Acuse_Recibo ")

            oStringBuilder.Append("  FROM DATOS_ENTIDADES_Personas personas RIGHT OUTER JOIN ")
            oStringBuilder.Append("Expedientes exp INNER JOIN ")
            oStringBuilder.Append("TIPOS_Series_Idiomas tsi INNER JOIN ")
            oStringBuilder.Append("Histo_Avisos ha INNER JOIN ")
            oStringBuilder.Append("Tipos_Canales_Idiomas tci ON ha.Id_Tipo_Canal = tci.Id_Tipo_Canal INNER JOIN ")
            oStringBuilder.Append("TIPOS_Formatos_Avisos tfa ON ha.Id_Tipo_Formato_Aviso = tfa.Id_Tipo_Formato_Aviso ON tsi.Id_Tipo_Serie = ha.Id_Tipo_Serie ON ")
            oStringBuilder.Append("exp.Id_Objeto_Unico_Avisable = ha.Id_Objeto_Unico_Avisable LEFT OUTER JOIN ")
            oStringBuilder.Append("DATOS_ENTIDADES_Organismos organismos ON ha.Id_Entidad = organismos.Id_Entidad ON ha.Id_Entidad = personas.Id_Entidad ")
            oStringBuilder.Append("WHERE ( exp.id_expediente = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oStringBuilder.Append(" ) ")


            oStringBuilder.Append(" AND  (tci.id_idioma = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdioma) & ")")
            If iEntidad <> -1 Then
                oStringBuilder.Append(" AND  ha.id_Entidad = ")
                oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iEntidad))
            End If

            oStringBuilder.Append(" AND ( tsi.id_idioma ")
            oStringBuilder.Append("= ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdioma))
            oStringBuilder.Append(" ) AND ( ha.id_tipo_canal IN ( 1 , 2 , 4 , 3 )  ")
            oStringBuilder.Append(" AND (")
            For iCont As Integer = 0 To aSeries.Length - 1
                If iCont > 0 Then
                    oStringBuilder.Append(" OR ")
                End If
                oStringBuilder.Append("( ha.id_tipo_serie = " & CInt(aSeries(iCont)).ToString & ")  ")
            Next
            oStringBuilder.Append(" ) ")
            oStringBuilder.Append(" ) ")
            ' As in the document variant, the sort uses the column, not the dd/mm/yyyy text, so
            ' the order is chronological.
            oStringBuilder.Append(" order by exp.id_expediente,  convert(datetime,ha.fecha_aviso) ")

            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Crea el comando que devuelve el identificador del objeto avisable dado el
    ''' identificador de expediente y de documento
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del expediente</param>
    ''' <returns>Objeto comando</returns>
    Public Function dbCmdSelectIdObjetoAvisable(ByVal iIdExpediente As Integer, _
            ByVal iIdDocumento As Integer) As System.Data.IDbCommand

        Dim oStringBuilder As System.Text.StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing

        Try
            oStringBuilder = New System.Text.StringBuilder(163)
            ' Returns the avisable id of one document. A missing document gives no row.
            oStringBuilder.Append("SELECT Id_Objeto_Unico_Avisable ")
            oStringBuilder.Append("FROM documentos ")
            oStringBuilder.Append("WHERE id_expediente = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oStringBuilder.Append(" ")
            oStringBuilder.Append(" AND id_documento = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            oStringBuilder.Append(" ")

            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd
    End Function
    ''' <summary>
    ''' Crea el comando que devuelve el identificador del objeto avisable dado el
    ''' identificador de expediente
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del expediente</param>
    ''' <returns>Objeto comando</returns>
    Public Function dbCmdSelectIdObjetoAvisable(ByVal iIdExpediente As Integer) As System.Data.IDbCommand

        Dim oStringBuilder As System.Text.StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing

        Try
            oStringBuilder = New System.Text.StringBuilder(163)
            ' Returns the avisable id of the file itself, read from expedientes rather than
            ' documentos.
            oStringBuilder.Append("SELECT Id_Objeto_Unico_Avisable ")
            oStringBuilder.Append("FROM expedientes ")
            oStringBuilder.Append("WHERE id_expediente = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oStringBuilder.Append(" ")


            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd
    End Function
    ''' <summary>
    ''' Crea el comando que devuelve la delegacion de tramite dado el
    ''' identificador de aviso
    ''' </summary>
    ''' <param name="iIdAviso">Identificador del aviso</param>
    ''' <returns>Objeto comando</returns>
    ''' <remarks></remarks>
    Public Function dbCmdSelectDelegacionTramiteIdObjetoAvisable(ByVal iIdAviso As Integer) As System.Data.IDbCommand

        Dim oStringBuilder As System.Text.StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing

        Try
            oStringBuilder = New System.Text.StringBuilder(163)
            ' Only notices attached to a document resolve to a delegation. A notice on a file
            ' itself gives no row.
            oStringBuilder.Append("SELECT Id_delegacion_tramite ")
            oStringBuilder.Append("FROM documentos, cola_Avisos_pendientes ")
            oStringBuilder.Append("WHERE id_aviso= ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdAviso))
            oStringBuilder.Append(" AND documentos.id_objeto_unico_avisable=cola_avisos_pendientes.id_objeto_unico_avisable ")
            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Crea el comando que obtiene los avisos susceptibles de generarse de forma automática
    ''' para el rol ARQUITECTOS
    ''' </summary>
    ''' <param name="iGestionCobro">
    ''' Constante que define la gestión de cobro, bien sea Colegiado o 
    ''' un Tipo de Concepto Económico
    ''' </param>
    ''' <param name="sEstatusConcepto">Cadena que representa el estatus del Concepto Económico</param>
    ''' <param name="iSerie">Cadena que representa la serie seleccionada</param>
    ''' <param name="iIdConceptoMaximo">Identificador máximo del Concepto Económico</param>
    ''' <param name="dtFechaDesde">Fecha aviso desde opcional</param>
    ''' <param name="dtFechaDiferencia">Fecha aviso hasta</param>
    ''' <param name="iNumeroDias">Número de días</param>
    ''' <returns>Objeto comando</returns>
    ''' <remarks></remarks>
    Public Function dbCmdSelectGeneracionAutomaticaAvisosArquitectos(ByVal iGestionCobro As Integer, _
          ByVal sEstatusConcepto As String, _
          ByVal iSerie As Integer, _
          ByVal iIdConceptoMaximo As Integer, _
          ByVal dtFechaDesde As DateTime, _
          ByVal dtFechaDiferencia As DateTime, _
          ByVal iNumeroDias As Integer, _
          ByVal iIdDelegaciontramite As Integer) As System.Data.IDbCommand

        Dim dbCmd As System.Data.IDbCommand = Nothing
        Dim oStringBuilder As System.Text.StringBuilder

        Try
            oStringBuilder = New System.Text.StringBuilder(2869)

            ' Candidates for an automatic reminder: visado documents of colegiados that have a
            ' billing concept in the given status. Their earlier notice of series iSerie must have
            ' been sent on or after dtFechaDesde and at least iNumeroDias days before
            ' dtFechaDiferencia. DISTINCT removes the repeats caused by several matching history
            ' rows.
            oStringBuilder.Append("SELECT DISTINCT documentos.id_objeto_unico_avisable ")
            oStringBuilder.Append(", conceptos_economicos.id_entidad_destino , expedientes.expediente_codigo ")
            oStringBuilder.Append(", documentos.id_documento, arq_colegiados.id_entidad ")
            ' Nested join. The concept, its visado link, the document and the colegiado are joined
            ' first. The ON after arq_colegiados then ties documentos_colegiados to that same
            ' document and to the colegiado who is the concept's destination entity.
            oStringBuilder.Append("FROM documentos_colegiados ")
            oStringBuilder.Append("INNER JOIN conceptos_economicos ")
            oStringBuilder.Append("INNER JOIN conceptos_economicos_visado ON conceptos_economicos.id_concepto ")
            oStringBuilder.Append("= conceptos_economicos_visado.id_concepto ")
            oStringBuilder.Append("INNER JOIN documentos ON conceptos_economicos_visado.id_expediente ")
            oStringBuilder.Append("= documentos.id_expediente AND conceptos_economicos_visado.id_documento ")
            oStringBuilder.Append("= documentos.id_documento ")
            oStringBuilder.Append("INNER JOIN arq_colegiados ON conceptos_economicos.id_entidad_destino ")
            oStringBuilder.Append("= arq_colegiados.id_entidad ON documentos_colegiados.id_expediente ")
            oStringBuilder.Append("= documentos.id_expediente AND documentos_colegiados.id_documento = ")
            oStringBuilder.Append("documentos.id_documento AND documentos_colegiados.id_colegiado ")
            oStringBuilder.Append("= arq_colegiados.id_colegiado ")
            oStringBuilder.Append("INNER JOIN expedientes ON documentos.id_expediente ")
            oStringBuilder.Append("= expedientes.id_expediente ")
            oStringBuilder.Append("INNER JOIN tipos_conceptos_economicos ON conceptos_economicos.id_tipo_concepto ")
            oStringBuilder.Append("= tipos_conceptos_economicos.id_tipo_concepto ")
            oStringBuilder.Append("INNER JOIN tipos_conceptos_economicos_identificadores ")
            oStringBuilder.Append("ON tipos_conceptos_economicos.identificador = ")
            oStringBuilder.Append("tipos_conceptos_economicos_identificadores.identificador ")
            ' This is a LEFT OUTER JOIN, but the WHERE conditions on histo_avisos throw away rows
            ' with no history match. So a document with no earlier notice of series iSerie sent on
            ' or after dtFechaDesde never appears. The builder selects reminders to send after an
            ' earlier notice, not first notices.
            oStringBuilder.Append("LEFT OUTER JOIN histo_avisos ON documentos.id_objeto_unico_avisable ")
            oStringBuilder.Append("= histo_avisos.id_objeto_unico_avisable ")
            oStringBuilder.Append("WHERE ( documentos_colegiados.id_gestion_cobro = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iGestionCobro))
            oStringBuilder.Append(" ")
            oStringBuilder.Append(") AND ( conceptos_economicos.estatus_concepto = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromString(sEstatusConcepto))
            oStringBuilder.Append(" ")
            oStringBuilder.Append(") AND ( histo_avisos.id_tipo_serie ")
            oStringBuilder.Append(" = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iSerie))
            oStringBuilder.Append(" ) AND ( documentos.fecha_visado ")
            oStringBuilder.Append("IS NOT NULL ) AND ( tipos_conceptos_economicos_identificadores.identificador ")
            oStringBuilder.Append("< = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdConceptoMaximo))
            oStringBuilder.Append(" ) AND ( histo_avisos.fecha_aviso ")
            oStringBuilder.Append(" >")
            oStringBuilder.Append("= ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromDate(dtFechaDesde))
            ' datediff in days counts midnight boundaries from fecha_aviso to dtFechaDiferencia. A
            ' notice on day D and a dtFechaDiferencia on day D+30 give 30, which passes with
            ' iNumeroDias 30 whatever the hours.
            oStringBuilder.Append(" ) AND ( datediff ( dd , histo_avisos.fecha_aviso ")
            oStringBuilder.Append(" , ")
            oStringBuilder.Append("")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromDate(dtFechaDiferencia))
            oStringBuilder.Append(" ) > = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iNumeroDias))
            ' -1 means every delegation. The delegation condition goes inside the last parenthesis
            ' and is still joined by AND.
            If iIdDelegaciontramite <> -1 Then
                oStringBuilder.Append(" AND documentos.id_delegacion_tramite= ")
                oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDelegaciontramite))
            End If
            oStringBuilder.Append(" ) ")

            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Crea el comando que obtiene los avisos susceptibles de generarse de forma automática
    ''' para el rol ARQUITECTOS (consulta a Dynamics NAV)
    ''' </summary>
    ''' <param name="iGestionCobro">
    ''' Constante que define la gestión de cobro, bien sea Colegiado o 
    ''' un Tipo de Concepto Económico
    ''' </param>
    ''' <param name="sEstatusConcepto">Cadena que representa el estatus del Concepto Económico</param>
    ''' <param name="iSerie">Cadena que representa la serie seleccionada</param>
    ''' <param name="iIdConceptoMaximo">Identificador máximo del Concepto Económico</param>
    ''' <param name="dtFechaDesde">Fecha aviso desde opcional</param>
    ''' <param name="dtFechaDiferencia">Fecha aviso hasta</param>
    ''' <param name="iNumeroDias">Número de días</param>
    ''' <param name="iIdDelegaciontramite">Identificador de delegación de trámite</param>
    ''' <returns>Objeto comando</returns>
    ''' <remarks></remarks>
    Public Function dbCmdSelectGeneracionAutomaticaAvisosArquitectosNav(ByVal iGestionCobro As Integer, _
          ByVal sEstatusConcepto As String, _
          ByVal iSerie As Integer, _
          ByVal iIdConceptoMaximo As Integer, _
          ByVal dtFechaDesde As DateTime, _
          ByVal dtFechaDiferencia As DateTime, _
          ByVal iNumeroDias As Integer, _
          ByVal iIdDelegaciontramite As Integer) As System.Data.IDbCommand

        Dim dbCmd As System.Data.IDbCommand = Nothing
        Dim oStringBuilder As System.Text.StringBuilder

        Try
            oStringBuilder = New System.Text.StringBuilder(2869)

            ' Same selection as the previous builder, but the concept data is read from the linked
            ' dynamicsnav concept table instead of conceptos_economicos. The bracketed table and
            ' column names must match that table exactly.
            oStringBuilder.Append("SELECT DISTINCT documentos.id_objeto_unico_avisable ")
            oStringBuilder.Append(", dynamicsnav..[TORTAFEN$TORTAFEN File Concept].[Id Entidad Destino] , expedientes.expediente_codigo ")
            oStringBuilder.Append(", documentos.id_documento, arq_colegiados.id_entidad ")
            oStringBuilder.Append("FROM documentos_colegiados ")
            oStringBuilder.Append("INNER JOIN dynamicsnav..[TORTAFEN$TORTAFEN File Concept] ")
            oStringBuilder.Append("INNER JOIN conceptos_economicos_visado ON dynamicsnav..[TORTAFEN$TORTAFEN File Concept].[Id Concepto Económico] ")
            oStringBuilder.Append("= conceptos_economicos_visado.id_concepto ")
            oStringBuilder.Append("INNER JOIN documentos ON conceptos_economicos_visado.id_expediente ")
            oStringBuilder.Append("= documentos.id_expediente AND conceptos_economicos_visado.id_documento ")
            oStringBuilder.Append("= documentos.id_documento ")
            oStringBuilder.Append("INNER JOIN arq_colegiados ON dynamicsnav..[TORTAFEN$TORTAFEN File Concept].[Id Entidad Destino] ")
            oStringBuilder.Append("= arq_colegiados.id_entidad ON documentos_colegiados.id_expediente ")
            oStringBuilder.Append("= documentos.id_expediente AND documentos_colegiados.id_documento = ")
            oStringBuilder.Append("documentos.id_documento AND documentos_colegiados.id_colegiado ")
            oStringBuilder.Append("= arq_colegiados.id_colegiado ")
            oStringBuilder.Append("INNER JOIN expedientes ON documentos.id_expediente ")
            oStringBuilder.Append("= expedientes.id_expediente ")
            oStringBuilder.Append("INNER JOIN tipos_conceptos_economicos ON dynamicsnav..[TORTAFEN$TORTAFEN File Concept].[Id Tipo Concepto] ")
            oStringBuilder.Append("= tipos_conceptos_economicos.id_tipo_concepto ")
            oStringBuilder.Append("INNER JOIN tipos_conceptos_economicos_identificadores ")
            oStringBuilder.Append("ON tipos_conceptos_economicos.identificador = ")
            oStringBuilder.Append("tipos_conceptos_economicos_identificadores.identificador ")
            oStringBuilder.Append("LEFT OUTER JOIN histo_avisos ON documentos.id_objeto_unico_avisable ")
            oStringBuilder.Append("= histo_avisos.id_objeto_unico_avisable ")
            oStringBuilder.Append("WHERE ( documentos_colegiados.id_gestion_cobro = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iGestionCobro))
            oStringBuilder.Append(" ")
            oStringBuilder.Append(") AND ( dynamicsnav..[TORTAFEN$TORTAFEN File Concept].[Estatus Concepto] = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromString(sEstatusConcepto))
            oStringBuilder.Append(" ")
            oStringBuilder.Append(") AND ( histo_avisos.id_tipo_serie ")
            oStringBuilder.Append(" = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iSerie))
            oStringBuilder.Append(" ) AND ( documentos.fecha_visado ")
            oStringBuilder.Append("IS NOT NULL ) AND ( tipos_conceptos_economicos_identificadores.identificador ")
            oStringBuilder.Append("< = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdConceptoMaximo))
            oStringBuilder.Append(" ) AND ( histo_avisos.fecha_aviso ")
            oStringBuilder.Append(" >")
            oStringBuilder.Append("= ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromDate(dtFechaDesde))
            oStringBuilder.Append(" ) AND ( datediff ( dd , histo_avisos.fecha_aviso ")
            oStringBuilder.Append(" , ")
            oStringBuilder.Append("")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromDate(dtFechaDiferencia))
            oStringBuilder.Append(" ) > = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iNumeroDias))
            If iIdDelegaciontramite <> -1 Then
                oStringBuilder.Append(" AND documentos.id_delegacion_tramite= ")
                oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDelegaciontramite))
            End If
            oStringBuilder.Append(" ) ")

            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd
    End Function
    ''' <summary>
    ''' Crea el comando que obtiene los datos del colegiado, el expediente y el objeto unico avisable de conceptos para arquitectos
    ''' </summary>
    ''' <param name="iGestionCobro">Gestión de cobro</param>
    ''' <param name="iSerie">Identificador de la serie</param>
    ''' <param name="dtFechaDesde">Fecha desde</param>
    ''' <param name="dtFechaDiferencia">Fecha de diferencia</param>
    ''' <param name="iNumeroDias">Número de días</param>
    ''' <param name="iIdDelegaciontramite">Identificador de delegación de trámite</param>
    ''' <returns>Objeto comando</returns>
    Public Function dbCmdSelectDocumentosGeneracionAutomaticaAvisosArquitectos(ByVal iGestionCobro As Integer, ByVal iSerie As Integer, ByVal dtFechaDesde As DateTime, ByVal dtFechaDiferencia As DateTime, _
                  ByVal iNumeroDias As Integer, ByVal iIdDelegaciontramite As Integer) As System.Data.IDbCommand

        Dim dbCmd As System.Data.IDbCommand = Nothing
        Dim oStringBuilder As System.Text.StringBuilder

        Try
            oStringBuilder = New System.Text.StringBuilder(2869)

            ' Like the colegiado builder but without any concept data: any visado document in this
            ' billing mode that has a qualifying earlier notice of iSerie.
            oStringBuilder.Append(" SELECT DISTINCT Documentos.Id_Objeto_Unico_Avisable, Expedientes.Expediente_Codigo, Documentos.Id_Documento , Id_Entidad")
            ' The RIGHT OUTER JOIN keeps documents as the base, but the histo_avisos conditions in
            ' WHERE remove documents with no such history.
            oStringBuilder.Append(" FROM  Histo_Avisos RIGHT OUTER JOIN ")
            oStringBuilder.Append("   Documentos_Colegiados INNER JOIN ")
            oStringBuilder.Append(" Documentos ON Documentos_Colegiados.Id_Expediente = Documentos.Id_Expediente AND ")
            oStringBuilder.Append(" Documentos_Colegiados.Id_Documento = Documentos.Id_Documento INNER JOIN ")
            oStringBuilder.Append(" Expedientes ON Documentos.Id_Expediente = Expedientes.Id_Expediente ON  ")
            oStringBuilder.Append(" Histo_Avisos.Id_Objeto_Unico_Avisable = Documentos.Id_Objeto_Unico_Avisable ")
            oStringBuilder.Append("WHERE  documentos_colegiados.id_gestion_cobro = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iGestionCobro))
            oStringBuilder.Append(" AND  histo_avisos.id_tipo_serie ")
            oStringBuilder.Append(" = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iSerie))
            oStringBuilder.Append(" AND  documentos.fecha_visado IS NOT NULL ")
            oStringBuilder.Append("  AND histo_avisos.fecha_aviso >=" & Database.Item("DBCentral").QueryLiteral.FromDate(dtFechaDesde))
            oStringBuilder.Append(" AND  datediff ( dd , histo_avisos.fecha_aviso, " & Database.Item("DBCentral").QueryLiteral.FromDate(dtFechaDiferencia) & ") > = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iNumeroDias) & "")
            If iIdDelegaciontramite <> -1 Then
                oStringBuilder.Append(" AND documentos.id_delegacion_tramite= ")
                oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDelegaciontramite))
            End If

            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Crea el comando que obtiene los datos de los encargantes y encargos para la generacion automatica
    ''' de avisos
    ''' </summary>
    ''' <param name="iSerie">Identificador de la serie</param>
    ''' <param name="dtFechaDesde">Fecha desde</param>
    ''' <param name="dtFechaDiferencia">Fecha de diferencia</param>
    ''' <param name="iNumeroDias">Número de días</param>
    ''' <param name="iIdDelegaciontramite">Identificador de delegación de trámite</param>
    ''' <returns>Objeto comando</returns>
    Public Function dbCmdSelectDocumentosGeneracionAutomaticaAvisosEncargantes( _
                  ByVal iSerie As Integer, ByVal dtFechaDesde As DateTime, ByVal dtFechaDiferencia As DateTime, _
                  ByVal iNumeroDias As Integer, ByVal iIdDelegaciontramite As Integer) As System.Data.IDbCommand

        Dim dbCmd As System.Data.IDbCommand = Nothing
        Dim oStringBuilder As System.Text.StringBuilder

        Try
            oStringBuilder = New System.Text.StringBuilder(2869)

            ' id_aviso is part of the DISTINCT, so a document appears once per qualifying earlier
            ' notice, not once in total.
            oStringBuilder.Append(" SELECT DISTINCT id_aviso, Documentos.Id_Objeto_Unico_Avisable, Expedientes.Expediente_Codigo, Documentos.Id_Documento , Id_encargante")
            oStringBuilder.Append(" FROM  Histo_Avisos RIGHT OUTER JOIN ")
            oStringBuilder.Append("   Documentos_Encargantes INNER JOIN ")
            oStringBuilder.Append(" Documentos ON Documentos_Encargantes.Id_Expediente = Documentos.Id_Expediente AND ")
            oStringBuilder.Append(" Documentos_Encargantes.Id_Documento = Documentos.Id_Documento INNER JOIN ")
            oStringBuilder.Append(" Expedientes ON Documentos.Id_Expediente = Expedientes.Id_Expediente ON  ")
            oStringBuilder.Append(" Histo_Avisos.Id_Objeto_Unico_Avisable = Documentos.Id_Objeto_Unico_Avisable ")
            oStringBuilder.Append("WHERE  ")
            oStringBuilder.Append("   histo_avisos.id_tipo_serie ")
            oStringBuilder.Append(" = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iSerie))
            oStringBuilder.Append(" AND  documentos.fecha_visado IS NOT NULL ")
            oStringBuilder.Append("  AND histo_avisos.fecha_aviso >=" & Database.Item("DBCentral").QueryLiteral.FromDate(dtFechaDesde))
            oStringBuilder.Append(" AND  datediff ( dd , histo_avisos.fecha_aviso, " & Database.Item("DBCentral").QueryLiteral.FromDate(dtFechaDiferencia) & ") > = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iNumeroDias) & "")
            If iIdDelegaciontramite <> -1 Then
                oStringBuilder.Append(" AND documentos.id_delegacion_tramite= ")
                oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDelegaciontramite))
            End If

            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd
    End Function


    ''' <summary>
    ''' Crea el comando que obtiene los datos de los encargantes y encargos para la generacion automatica
    ''' de avisos
    ''' </summary>
    ''' <param name="sEstatusConcepto">Estado del concepto</param>
    ''' <param name="iSerie">Identificador de la serie</param>
    ''' <param name="dtFechaDesde">Fecha desde del aviso</param>
    ''' <param name="dtFechaDiferencia">Fecha de diferencia del aviso</param>
    ''' <param name="iNumeroDias">Número de días</param>
    ''' <param name="iIdDelegacionTramite">Identificador de la delegación de trámite</param>
    ''' <returns>Objeto comando creado</returns>
    Public Function dbCmdSelectGeneracionAutomaticaAvisosEncargantes(ByVal sEstatusConcepto As String, _
          ByVal iSerie As Integer, _
          ByVal dtFechaDesde As DateTime, _
          ByVal dtFechaDiferencia As DateTime, _
          ByVal iNumeroDias As Integer, _
          ByVal iIdDelegacionTramite As Integer) As System.Data.IDbCommand

        Dim dbCmd As System.Data.IDbCommand = Nothing
        Dim oStringBuilder As System.Text.StringBuilder

        Try
            oStringBuilder = New System.Text.StringBuilder(849)

            ' One row per document, concept destination entity and encargante. The encargante is
            ' the recipient for these reminders.
            oStringBuilder.Append("SELECT DISTINCT Documentos.Id_Objeto_Unico_Avisable, Conceptos_Economicos.Id_Entidad_Destino as Id_Entidad, Documentos_Encargantes.id_Encargante ")

            oStringBuilder.Append(" From Conceptos_Economicos INNER JOIN ")
            oStringBuilder.Append(" Conceptos_Economicos_Visado ON Conceptos_Economicos.id_Concepto = Conceptos_Economicos_Visado.Id_Concepto INNER JOIN ")
            oStringBuilder.Append(" Documentos ON Conceptos_Economicos_Visado.Id_Expediente = Documentos.Id_Expediente AND  ")
            oStringBuilder.Append(" Conceptos_Economicos_Visado.Id_Documento = Documentos.Id_Documento INNER JOIN ")
            oStringBuilder.Append(" Documentos_Encargantes ON Documentos.Id_Expediente = Documentos_Encargantes.Id_Expediente AND  ")
            oStringBuilder.Append(" Documentos.Id_Documento = Documentos_Encargantes.Id_Documento INNER JOIN ")
            oStringBuilder.Append(" Tipos_Conceptos_Economicos ON Conceptos_Economicos.Id_Tipo_Concepto = Tipos_Conceptos_Economicos.id_Tipo_Concepto LEFT OUTER JOIN ")
            oStringBuilder.Append(" Histo_Avisos ON Documentos.Id_Objeto_Unico_Avisable = Histo_Avisos.Id_Objeto_Unico_Avisable LEFT OUTER JOIN ")
            oStringBuilder.Append(" Cola_Avisos_Pendientes ON Documentos.Id_Objeto_Unico_Avisable = Cola_Avisos_Pendientes.Id_Objeto_Unico_Avisable ")

            'Añadido para que no mande más que una vez el E-mail al Encargante y ahora revisamos el Historico Avisos 
            'en vez de la Cola_Avisos_Pendientes
            oStringBuilder.Append(" WHERE     Histo_Avisos.Fecha_aviso >= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaDesde))


            ' The lower bound above keeps dtFechaDesde's time, because it goes through
            ' FromDateTime. The colegiado builders pass the same kind of bound through FromDate
            ' instead.
            oStringBuilder.Append(" AND Histo_Avisos.Id_Tipo_Serie = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iSerie))
            oStringBuilder.Append(" AND Conceptos_Economicos.Estatus_Concepto = " & Database.Item("DBCentral").QueryLiteral.FromString(sEstatusConcepto))
            'Solo se tienen que coger los conceptos del principal
            oStringBuilder.Append(" AND tipos_Conceptos_Economicos.identificador = " & Database.Item("DBCentral").QueryLiteral.FromNumber(5))
            ' Same day count as the colegiado builders: a notice on day D and a dtFechaDiferencia
            ' on day D+30 give 30.
            oStringBuilder.Append(" AND DATEDIFF(dd, Histo_Avisos.Fecha_aviso, " & Database.Item("DBCentral").QueryLiteral.FromDate(dtFechaDiferencia) & ") >= " & " " & Database.Item("DBCentral").QueryLiteral.FromNumber(iNumeroDias))
            If iIdDelegacionTramite <> -1 Then
                oStringBuilder.Append(" AND documentos.id_delegacion_tramite= ")
                oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDelegacionTramite))
            End If

            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Crea el comando que obtiene los datos de los encargantes y encargos para la generacion automatica
    ''' de avisos (consulta a Dynamics NAV)
    ''' </summary>
    ''' <param name="sEstatusConcepto">Estado del concepto</param>
    ''' <param name="iSerie">Identificador de la serie</param>
    ''' <param name="dtFechaDesde">Fecha desde del aviso</param>
    ''' <param name="dtFechaDiferencia">Fecha de diferencia del aviso</param>
    ''' <param name="iNumeroDias">Número de días</param>
    ''' <param name="iIdDelegacionTramite">Identificador de la delegación de trámite</param>
    ''' <returns>Objeto comando creado</returns>
    Public Function dbCmdSelectGeneracionAutomaticaAvisosEncargantesNav(ByVal sEstatusConcepto As String, _
          ByVal iSerie As Integer, _
          ByVal dtFechaDesde As DateTime, _
          ByVal dtFechaDiferencia As DateTime, _
          ByVal iNumeroDias As Integer, _
          ByVal iIdDelegacionTramite As Integer) As System.Data.IDbCommand

        Dim dbCmd As System.Data.IDbCommand = Nothing
        Dim oStringBuilder As System.Text.StringBuilder

        Try
            oStringBuilder = New System.Text.StringBuilder(849)

            ' Same selection as the previous builder, but the concept data is read from the linked
            ' dynamicsnav concept table.
            oStringBuilder.Append("SELECT DISTINCT Documentos.Id_Objeto_Unico_Avisable, dynamicsnav..[TORTAFEN$TORTAFEN File Concept].[Id Entidad Destino] as Id_Entidad, Documentos_Encargantes.id_Encargante ")

            oStringBuilder.Append(" From dynamicsnav..[TORTAFEN$TORTAFEN File Concept] INNER JOIN ")
            oStringBuilder.Append(" Conceptos_Economicos_Visado ON dynamicsnav..[TORTAFEN$TORTAFEN File Concept].[Id Concepto Economico] = Conceptos_Economicos_Visado.Id_Concepto INNER JOIN ")
            oStringBuilder.Append(" Documentos ON Conceptos_Economicos_Visado.Id_Expediente = Documentos.Id_Expediente AND  ")
            oStringBuilder.Append(" Conceptos_Economicos_Visado.Id_Documento = Documentos.Id_Documento INNER JOIN ")
            oStringBuilder.Append(" Documentos_Encargantes ON Documentos.Id_Expediente = Documentos_Encargantes.Id_Expediente AND  ")
            oStringBuilder.Append(" Documentos.Id_Documento = Documentos_Encargantes.Id_Documento INNER JOIN ")
            oStringBuilder.Append(" Tipos_Conceptos_Economicos ON dynamicsnav..[TORTAFEN$TORTAFEN File Concept].[Id Tipo Concepto] = Tipos_Conceptos_Economicos.id_Tipo_Concepto LEFT OUTER JOIN ")
            oStringBuilder.Append(" Histo_Avisos ON Documentos.Id_Objeto_Unico_Avisable = Histo_Avisos.Id_Objeto_Unico_Avisable LEFT OUTER JOIN ")
            oStringBuilder.Append(" Cola_Avisos_Pendientes ON Documentos.Id_Objeto_Unico_Avisable = Cola_Avisos_Pendientes.Id_Objeto_Unico_Avisable ")

            'Añadido para que no mande más que una vez el E-mail al Encargante y ahora revisamos el Historico Avisos 
            'en vez de la Cola_Avisos_Pendientes
            oStringBuilder.Append(" WHERE     Histo_Avisos.Fecha_aviso >= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaDesde))


            oStringBuilder.Append(" AND Histo_Avisos.Id_Tipo_Serie = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iSerie))
            oStringBuilder.Append(" AND dynamicsnav..[TORTAFEN$TORTAFEN File Concept].[Estatus Concepto] = " & Database.Item("DBCentral").QueryLiteral.FromString(sEstatusConcepto))
            'Solo se tienen que coger los conceptos del principal
            oStringBuilder.Append(" AND tipos_Conceptos_Economicos.identificador = " & Database.Item("DBCentral").QueryLiteral.FromNumber(5))

            oStringBuilder.Append(" AND DATEDIFF(dd, Histo_Avisos.Fecha_aviso, " & Database.Item("DBCentral").QueryLiteral.FromDate(dtFechaDiferencia) & ") >= " & " " & Database.Item("DBCentral").QueryLiteral.FromNumber(iNumeroDias))

            If iIdDelegacionTramite <> -1 Then
                oStringBuilder.Append(" AND documentos.id_delegacion_tramite= ")
                oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDelegacionTramite))
            End If

            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Crea el comando que obtiene los datos de los encargantes y encargos para la generacion automatica
    ''' de avisos
    ''' </summary>
    ''' <param name="sEstatusConcepto">Estado del concepto</param>
    ''' <param name="iSerie">Identificador de la serie</param>
    ''' <param name="dtFechaDesde">Fecha desde del aviso</param>
    ''' <param name="dtFechaDiferencia">Fecha de diferencia del aviso</param>
    ''' <param name="iNumeroDias">Número de días</param>
    ''' <returns>Objeto comando creado</returns>
    Public Function dbCmdSelectGeneracionAutomaticaAvisosEncargantes(ByVal sEstatusConcepto As String, _
          ByVal iSerie As Integer, _
          ByVal dtFechaDesde As DateTime, _
          ByVal dtFechaDiferencia As DateTime, _
          ByVal iNumeroDias As Integer) As System.Data.IDbCommand

        Try
            ' This overload has no delegation. It calls the Nav builder with -1, so it reads the
            ' linked concept table.
            Return dbCmdSelectGeneracionAutomaticaAvisosEncargantesNav(sEstatusConcepto, iSerie, dtFechaDesde, dtFechaDiferencia, iNumeroDias, -1)

        Catch ex As Exception

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally

        End Try

    End Function


    ''' <summary>
    ''' Crea el comando que obtiene los avisos susceptibles de generarse de forma automática
    ''' para el rol ARQUITECTOS
    ''' </summary>
    ''' <param name="iGestionCobro">
    ''' Constante que define la gestión de cobro, bien sea Colegiado o 
    ''' un Tipo de Concepto Económico
    ''' </param>
    ''' <param name="sEstatusConcepto">Cadena que representa el estatus del Concepto Económico</param>
    ''' <param name="iSerie">Cadena que representa la serie seleccionada</param>
    ''' <param name="iIdConceptoMaximo">Identificador máximo del Concepto Económico</param>
    ''' <param name="dtFechaDesde">Fecha aviso desde opcional</param>
    ''' <param name="dtFechaDiferencia">Fecha aviso hasta</param>
    ''' <param name="iNumeroDias">Número de días</param>
    ''' <returns>Objeto comando</returns>
    ''' <remarks></remarks>
    Public Function dbCmdSelectGeneracionAutomaticaAvisosArquitectos(ByVal iGestionCobro As Integer, _
          ByVal sEstatusConcepto As String, _
          ByVal iSerie As Integer, _
          ByVal iIdConceptoMaximo As Integer, _
          ByVal dtFechaDesde As DateTime, _
          ByVal dtFechaDiferencia As DateTime, _
          ByVal iNumeroDias As Integer) As System.Data.IDbCommand

        Try
            ' This overload has no delegation. It calls the Nav builder with -1, so it reads the
            ' linked concept table, not conceptos_economicos.
            Return dbCmdSelectGeneracionAutomaticaAvisosArquitectosNav(iGestionCobro, sEstatusConcepto, iSerie, iIdConceptoMaximo, dtFechaDesde, dtFechaDiferencia, iNumeroDias, -1)

        Catch ex As Exception

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Crea el comando que obtiene los avisos enviados para una entidad y un objeto avisable
    ''' </summary>
    ''' <param name="iIdObjetoUnicoAvisable">Identificador del objeto avisable</param>
    ''' <param name="iIdEntidad">Identificador de la entidad destino del aviso</param>
    ''' <param name="iIdTipoSerie">Identificador de la serie del aviso</param>
    ''' <param name="iIdTipoCanal">Identificador del tipo de canal a consultar</param>
    ''' <returns>Objeto comando creado</returns>
    Public Function dbCmdSelectAvisosEnviadosEntidadObjetoAvisable(ByVal iIdObjetoUnicoAvisable As Integer, _
            ByVal iIdEntidad As Integer, _
            ByVal iIdTipoSerie As Integer, _
            ByVal iIdTipoCanal As Integer) As System.Data.IDbCommand

        Dim oStringBuilder As System.Text.StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing

        Try
            oStringBuilder = New System.Text.StringBuilder(449)
            ' Sent notices of one entity on one avisable object. -1 skips the channel or series
            ' filter. The join with documentos means only document-level objects are found.
            oStringBuilder.Append("SELECT id_aviso , id_tipo_serie , id_tipo_canal , id_tipo_formato_aviso ")
            oStringBuilder.Append(", id_entidad , fecha_generacion , mensaje , fecha_aviso , usuario_registra ")
            oStringBuilder.Append("FROM histo_avisos, documentos  ")
            oStringBuilder.Append("WHERE ")
            oStringBuilder.Append(" histo_avisos.Id_objeto_unico_avisable=documentos.Id_objeto_unico_avisable ")
            oStringBuilder.Append(" AND ( id_entidad = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))
            oStringBuilder.Append(" ) ")
            If iIdTipoCanal <> -1 Then
                oStringBuilder.Append(" AND ( id_tipo_canal = ")
                oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoCanal))
                oStringBuilder.Append(") ")
            End If
            If iIdTipoSerie <> -1 Then
                oStringBuilder.Append(" AND ( id_tipo_serie = ")
                oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoSerie))
                oStringBuilder.Append(" ) ")
            End If

            oStringBuilder.Append(" AND ( histo_avisos.Id_objeto_unico_avisable= ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdObjetoUnicoAvisable))
            oStringBuilder.Append(" ) Order by Fecha_Generacion ")
            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd
    End Function
    ''' <summary>
    ''' Crea el comando que obtiene los avisos pendientes para una entidad y un objeto avisable
    ''' </summary>
    ''' <param name="iIdObjetoUnicoAvisable">Identificador del objeto avisable</param>
    ''' <param name="iIdEntidad">Identificador de la entidad destino del aviso</param>
    ''' <param name="iIdTipoSerie">Identificador de la serie del aviso</param>
    ''' <param name="iIdTipoCanal">Identificador del tipo de canal a consultar</param>
    ''' <returns>Objeto comando creado</returns>
    Public Function dbCmdSelectAvisosPendientesEntidadObjetoAvisable(ByVal iIdObjetoUnicoAvisable As Integer, _
            ByVal iIdEntidad As Integer, _
            ByVal iIdTipoSerie As Integer, _
            ByVal iIdTipoCanal As Integer) As System.Data.IDbCommand

        Dim oStringBuilder As System.Text.StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing

        Try
            oStringBuilder = New System.Text.StringBuilder(449)
            ' Pending counterpart of the previous builder: queued notices of one entity on one
            ' document-level avisable object, oldest generation first.
            oStringBuilder.Append("SELECT id_aviso , id_tipo_serie , id_tipo_canal , id_tipo_formato_aviso ")
            oStringBuilder.Append(", id_entidad , fecha_generacion , mensaje   ")
            oStringBuilder.Append("FROM cola_avisos_pendientes, documentos ")
            oStringBuilder.Append("WHERE ")
            oStringBuilder.Append(" cola_avisos_pendientes.Id_objeto_unico_avisable=documentos.Id_objeto_unico_avisable ")
            oStringBuilder.Append(" AND ( id_entidad = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))
            oStringBuilder.Append(" ) ")
            If iIdTipoCanal <> -1 Then
                oStringBuilder.Append(" AND ( id_tipo_canal = ")
                oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoCanal))
                oStringBuilder.Append(") ")
            End If
            If iIdTipoSerie <> -1 Then
                oStringBuilder.Append(" AND ( id_tipo_serie = ")
                oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoSerie))
                oStringBuilder.Append(" ) ")
            End If

            oStringBuilder.Append(" AND ( cola_avisos_pendientes.Id_objeto_unico_avisable= ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdObjetoUnicoAvisable))
            oStringBuilder.Append(" ) Order by Fecha_Generacion ")
            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Crea el comando para obtener los datos de configuración para el canal
    ''' Web
    ''' </summary>
    ''' <param name="iIdEntidadDelegacion">Identificador de la entidad del delegado</param>
    ''' <param name="sClave">Clave que se quiere consultar</param>
    ''' <param name="iIdIdioma">Identificador del idioma</param>
    ''' <returns>Objeto comando</returns>
    Public Function dbCmdSelectConfiguracionDelegacionClave(ByVal iIdEntidadDelegacion As Integer, _
                    ByVal sClave As String, _
                        ByVal iIdIdioma As Integer) As System.Data.IDbCommand

        Dim oStringBuilder As System.Text.StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing

        Try
            oStringBuilder = New System.Text.StringBuilder(322)
            ' Configuration row of one delegation for one key and language. The key must match
            ' exactly.
            oStringBuilder.Append("SELECT * ")
            oStringBuilder.Append("FROM Configuracion_Delegacion ")
            oStringBuilder.Append("WHERE id_entidad_delegacion = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidadDelegacion))
            oStringBuilder.Append(" AND id_idioma = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma))
            oStringBuilder.Append(" AND clave = " & Database.Item("DBCentral").QueryLiteral.FromString(sClave))

            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Crea el comando para obtener los dstintos tipo de plantillas xsl permitidas
    ''' para el que envía el aviso
    ''' </summary>
    ''' <param name="iIdIdioma">Identificador del idioma de la aplicación</param>
    ''' <param name="iIdTipoSerieAviso">Identificador del tipo de serie de la aplicación</param>
    ''' <param name="iIdTipoCanal">Identificador del canal de la aplicación</param>
    ''' <param name="iIdTipoFormato">Identificador del formato de la aplicación</param>
    ''' <returns>Objeto comando con la consulta creada</returns>
    Public Function dbCmdSelectTiposPlantillas(ByVal iIdIdioma As Integer, _
            ByVal iIdTipoSerieAviso As Integer, _
            ByVal iIdTipoCanal As Integer, _
              ByVal iIdTipoFormato As Integer) As System.Data.IDbCommand
        Dim oStringBuilder As System.Text.StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing

        Try
            oStringBuilder = New System.Text.StringBuilder(845)
            ' Every template in the permitted group for a series, channel and format, with its
            ' name in the given language.
            oStringBuilder.Append("SELECT rutas.id_tipo_plantilla_xsl , rutas.nombre ")
            oStringBuilder.Append("FROM tipos_plantillas_xsl_idiomas rutas , tipos_plantillas_xsl ")
            oStringBuilder.Append(" plantillas , canales_permitidos  canales , tipos_plantillas_xsl_grupos ")
            oStringBuilder.Append(" grupos ")
            oStringBuilder.Append("WHERE canales.id_tipo_grupo_plantilla_xsl = grupos.id_tipo_grupo_plantilla_xsl ")
            oStringBuilder.Append("AND canales.id_tipo_grupo_plantilla_xsl = plantillas.id_tipo_grupo_plantilla_xsl ")
            oStringBuilder.Append("AND grupos.id_tipo_grupo_plantilla_xsl = plantillas.id_tipo_grupo_plantilla_xsl ")
            oStringBuilder.Append("AND plantillas.id_tipo_plantilla_xsl = rutas.id_tipo_plantilla_xsl ")
            oStringBuilder.Append("AND canales.id_tipo_serie = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoSerieAviso))
            oStringBuilder.Append(" AND canales.id_tipo_canal ")
            oStringBuilder.Append("= ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoCanal))
            oStringBuilder.Append(" AND canales.id_tipo_formato_aviso = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoFormato))
            oStringBuilder.Append(" AND rutas.id_idioma = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma))
            oStringBuilder.Append(" ")


            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Crea el comando para obtener los avisos enviados dado un intervalo de fechas, una serie y unas entidades destino
    ''' </summary>
    ''' <param name="dtFechaInicial">Fecha de inicio de búsqueda de los avisos</param>
    ''' <param name="dtFechaFinal">Fecha final de búsqueda de los avisos</param>
    ''' <param name="iEntidades">Entidades destino del aviso</param>
    ''' <param name="aSeries">vector con los tipos de serie posibles</param>
    ''' <returns>objeto comando con la consulta a realizar</returns>
    Public Function dbCmdSelectAvisosEnviadosDeEntidadesYSeries(ByVal dtFechaInicial As DateTime, _
                   ByVal dtFechaFinal As DateTime, _
                   ByVal iEntidades() As Integer, _
                   ByVal aSeries() As Constantes.ETipoSerie) As System.Data.IDbCommand

        Dim oStringBuilder As System.Text.StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing

        Try

            oStringBuilder = New System.Text.StringBuilder(1573)
            ' Sent notices to organisations only. DATOS_ENTIDADES_Organismos is an INNER JOIN, so
            ' person recipients never appear. The file must have a current address (Fecha_final
            ' NULL). A file with no such address drops out, and one with two current addresses
            ' yields two rows per notice.
            oStringBuilder.Append("  SELECT      Histo_Avisos.Id_Aviso as Id_Aviso,Histo_Avisos.Id_Entidad, DATOS_ENTIDADES_Organismos.Nombre, Expedientes.Expediente_Codigo, Expedientes.Titulo,  ")
            oStringBuilder.Append(" Documentos.Id_Documento, Documentos.Titulo, convert(varchar,Documentos.Fecha_Entrada,103) as Fecha_Entrada, convert(varchar,Fecha_Visado,103) as Fecha_Visado, convert(varchar,Fecha_Aviso,103)+' '+convert(varchar,Fecha_Aviso,8) as  Fecha_Envio,  ")
            oStringBuilder.Append(" TIPOS_Series.Descripcion AS Serie, DATOS_ENTIDADES_Organismos.Nombre AS Expr1, DATOS_Objetos_Domicilios.Id_Domicilio,  ")
            oStringBuilder.Append(" DATOS_Domicilios.Calle, ISNULL(DATOS_Domicilios.Numero, '') AS Numero, ISNULL(DATOS_Domicilios.Piso, '') AS Piso,  ")
            oStringBuilder.Append(" ISNULL(DATOS_Domicilios.Codigo_Postal, '') AS Codigo_Postal, TIPOS_Areas_Geograficas_Idiomas.Nombre AS Municipio, ")
            oStringBuilder.Append(" TIPOS_Canales.Id_Tipo_Canal,TIPOS_Canales.Descripcion ")
            oStringBuilder.Append("FROM         TIPOS_Series INNER JOIN ")
            oStringBuilder.Append("  Histo_Avisos ON TIPOS_Series.Id_Tipo_Serie = Histo_Avisos.Id_Tipo_Serie INNER JOIN ")
            oStringBuilder.Append("Documentos INNER JOIN ")
            oStringBuilder.Append("Expedientes ON Documentos.Id_Expediente = Expedientes.Id_Expediente ON  ")
            oStringBuilder.Append("Histo_Avisos.Id_Objeto_Unico_Avisable = Documentos.Id_Objeto_Unico_Avisable INNER JOIN ")
            oStringBuilder.Append("DATOS_ENTIDADES_Organismos ON Histo_Avisos.Id_Entidad = DATOS_ENTIDADES_Organismos.Id_Entidad INNER JOIN ")
            oStringBuilder.Append("DATOS_Objetos_Domicilios ON Expedientes.Id_Expediente = DATOS_Objetos_Domicilios.id_Objeto_Con_Domicilio INNER JOIN ")
            oStringBuilder.Append("DATOS_Domicilios ON DATOS_Objetos_Domicilios.Id_Domicilio = DATOS_Domicilios.Id_Domicilio INNER JOIN ")
            oStringBuilder.Append("TIPOS_Areas_Geograficas_Idiomas ON DATOS_Domicilios.Id_Municipio = TIPOS_Areas_Geograficas_Idiomas.Id_Area INNER JOIN ")
            oStringBuilder.Append("TIPOS_Canales ON Histo_Avisos.Id_Tipo_Canal = TIPOS_Canales.Id_Tipo_Canal ")

            ' Both ends of the range are inclusive on fecha_aviso.
            oStringBuilder.Append("  WHERE histo_avisos.fecha_aviso >=" & Database.Item("DBCentral").QueryLiteral.FromDate(dtFechaInicial))
            oStringBuilder.Append("  AND histo_avisos.fecha_aviso <=" & Database.Item("DBCentral").QueryLiteral.FromDate(dtFechaFinal))
            ' The municipality name is always read in the default language, whatever the caller's
            ' language.
            oStringBuilder.Append("  AND TIPOS_Areas_Geograficas_Idiomas.Id_idioma =" & CType(Constantes.TiposIdioma.Predeterminado, String) & "")
            oStringBuilder.Append(" AND DATOS_Objetos_Domicilios.Fecha_final is null ")

            oStringBuilder.Append("  AND ( ")
            ' iEntidades and aSeries each need at least one value. An empty array leaves '( )',
            ' which SQL Server rejects.
            For iCont As Integer = 0 To iEntidades.Length - 1
                If iCont > 0 Then
                    oStringBuilder.Append(" OR ")
                End If
                oStringBuilder.Append("( Histo_Avisos.id_entidad = " & CType(iEntidades(iCont), String) & ")  ")
            Next

            oStringBuilder.Append(" ) AND (")
            ' Series are written as their integer values, one OR term each.
            For iCont As Integer = 0 To aSeries.Length - 1
                If iCont > 0 Then
                    oStringBuilder.Append(" OR ")
                End If
                oStringBuilder.Append("( Histo_Avisos.id_tipo_serie = " & CType(CInt(aSeries(iCont)), String) & ")  ")
            Next
            oStringBuilder.Append(" ) ORDER BY  Histo_Avisos.Fecha_Aviso DESC")

            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Crea el comando para obtener el campo MensajeHTML de un aviso
    ''' </summary>
    ''' <param name="iIdaviso">Identificador del aviso</param>
    ''' <returns>objeto comando con la consulta a realizar</returns>
    Public Function dbCmdSelectTextoAvisoEnviado(ByVal iIdaviso As Integer) As System.Data.IDbCommand

        Dim oStringBuilder As System.Text.StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing

        Try
            oStringBuilder = New System.Text.StringBuilder(322)
            ' charindex gives the position where the first '</html>' starts, and adding 6 reaches
            ' its last character. For example, a tag starting at position 100 gives a length of
            ' 106, ending on '>'. Only the first 8000 characters are searched. When the tag is
            ' absent, charindex is 0 and only the first 6 characters come back.
            oStringBuilder.Append("SELECT substring(mensaje,1,charindex('</html>',convert(varchar(8000),mensaje))+6) as Mensaje ")
            oStringBuilder.Append(" FROM histo_avisos ")
            oStringBuilder.Append("WHERE id_aviso = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdaviso))

            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd
    End Function


    ''' <summary>
    ''' Crea el comando que obtiene los datos que se mostrarán en el WebCe
    ''' Avisos de una Entidad
    ''' </summary>
    ''' <param name="iIdAviso"></param>
    ''' <param name="iIdEntidadDestino"></param>
    ''' <param name="iIdObjetoUnicoAvisable"></param>
    ''' <param name="bTodos"></param>
    ''' <param name="iIdioma"></param>
    ''' <returns>Objeto comando creado</returns>
    Public Function dbCmdSelectWebCeAvisosEnviadosEntidadDestino(ByVal iIdAviso As Integer, ByVal iIdEntidadDEstino As Integer, _
            ByVal iIdObjetoUnicoAvisable As Integer, ByVal bTodos As Boolean, ByVal iIdioma As Byte, ByVal bMostrarContenido As Boolean) As System.Data.IDbCommand

        Dim oStringBuilder As System.Text.StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing

        Try
            oStringBuilder = New System.Text.StringBuilder(449)
            ' Modo_Aviso maps channel 3 to 'Mail', 5 to 'Web', and anything else to ''. Referencia
            ' takes the notice's own file code or, failing that, the document's file code. It adds
            ' ',docId' only when a document exists, because ',' + NULL is NULL and isnull turns
            ' that into ''. For example, document 7 of file 'AB12' gives 'AB12,7', and a notice on
            ' the file itself gives 'AB12'.
            oStringBuilder.Append("SELECT Id_Aviso , Id_Entidad , coalesce(documentos.id_objeto_unico_avisable,expedientes_aviso.id_objeto_unico_avisable) as Id_Objeto_Avisable, Fecha_Generacion , " & _
                " Case Id_Tipo_Canal When 3 then 'Mail' when 5 then 'Web' else '' end as Modo_Aviso, TIPOS_Series_Idiomas.Nombre as Tipo_Aviso, " & _
                " Fecha_Aviso , Abierto, Fecha_Apertura, coalesce(expedientes_aviso.Expediente_Codigo,expedientes_documentos.Expediente_Codigo) " & _
                " + isnull(','+convert(varchar,documentos.id_documento),'') as Referencia, Usuario_Apertura")

            ' The message content is added only on request, cut to its first 8000 characters.
            If bMostrarContenido Then
                oStringBuilder.Append(" ,Convert(varchar(8000), MENSAJE) As Contenido ")
            End If
            ' The RIGHT OUTER JOINs keep every history row joined to its series, whether or not
            ' its avisable object is a document. The file is then reached either directly or
            ' through the document.
            oStringBuilder.Append(" From Documentos RIGHT OUTER Join ")
            oStringBuilder.Append(" Expedientes As Expedientes_Documentos On Documentos.Id_Expediente = Expedientes_Documentos.Id_Expediente RIGHT OUTER Join ")
            oStringBuilder.Append("  Histo_Avisos INNER Join ")
            oStringBuilder.Append(" TIPOS_Series_Idiomas On Histo_Avisos.Id_Tipo_Serie = TIPOS_Series_Idiomas.Id_Tipo_Serie On Documentos.Id_Objeto_Unico_Avisable = Histo_Avisos.Id_Objeto_Unico_Avisable LEFT OUTER Join ")
            oStringBuilder.Append(" Expedientes As Expedientes_Aviso On Histo_Avisos.Id_Objeto_Unico_Avisable = Expedientes_Aviso.Id_Objeto_Unico_Avisable ")

            oStringBuilder.Append(" where Id_entidad = ")
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidadDEstino))

            ' An id of zero or less lists every notice of the entity. The same holds for the
            ' avisable object below.
            If iIdAviso > 0 Then
                oStringBuilder.Append(" And  histo_avisos.id_aviso = " & iIdAviso.ToString & "")
            End If
            If iIdObjetoUnicoAvisable > 0 Then
                oStringBuilder.Append(" And  histo_avisos.Id_objeto_unico_avisable= ")
                oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdObjetoUnicoAvisable))
            End If
            ' With bTodos false, only unopened notices are listed, and a NULL abierto counts as
            ' unopened.
            If bTodos Then
            Else
                oStringBuilder.Append(" And (histo_avisos.abierto = 0 Or histo_avisos.abierto Is null)")
            End If
            ' Series names are shown in the given language. A series with no row in that language
            ' hides its notices.
            oStringBuilder.Append(" And TIPOS_Series_Idiomas.id_idioma = " & iIdioma.ToString)
            oStringBuilder.Append(" Order by Fecha_Generacion ")
            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' Crea el comando que actualiza el estado del aviso a abierto
    ''' </summary>
    ''' <param name="iIdAviso"></param>
    ''' <param name="iIdEntidad"></param>
    ''' <param name="iAbierto"></param>
    ''' <param name="sUsuario"></param>
    ''' <returns>Objeto comando</returns>
    Public Function dbCmdUpdateWebCeAvisoAbierto(ByVal iIdAviso As Integer, ByVal iIdEntidad As Integer, ByVal iAbierto As Byte, ByVal sUsuario As String) As System.Data.IDbCommand
        Dim oStringBuilder As System.Text.StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing

        Try
            oStringBuilder = New System.Text.StringBuilder(251)
            oStringBuilder.Append("UPDATE histo_avisos Set abierto = ")
            ' abierto is written as a quoted text literal of the byte value.
            oStringBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromString(CStr(iAbierto)))
            ' The opening time comes from the application server's local clock (Now), not from the
            ' database server.
            oStringBuilder.Append(", fecha_apertura= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            oStringBuilder.Append(", usuario_apertura= " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            oStringBuilder.Append(" ")
            oStringBuilder.Append("WHERE id_aviso = ")
            oStringBuilder.Append(iIdAviso)
            ' Because of the entity condition, the update changes nothing when the notice belongs
            ' to another entity.
            oStringBuilder.Append(" And id_entidad=" & iIdEntidad.ToString)

            dbCmd = Database.Item("DBCentral").NewCommand(oStringBuilder.ToString)
        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Grabar en el LOG de errores
            LogServer.SaveErrorInLogFile(ex, New String() {})
            'Lanzar la excepción de log
            Throw New Generic.Log.LogSavedException
        Finally
            oStringBuilder = Nothing
        End Try

        Return dbCmd


    End Function

End Module
