Option Strict Off
Option Explicit On

Imports Generic
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Databases
Imports System.Data
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports System.Text

''' <summary>
''' All builders target the "DBCentral" connection and build SQL text with values embedded as
''' literals, one command per call. None of them executes anything.
''' </summary>
Public Module Consultas
    ''' <summary>
    ''' Obtiene un objeto IDbCommand de Certificados existente
    ''' </summary>
    ''' <param name="iIdEntidad">Identificador unico de la entidad</param>
    ''' <param name="sNombreContenedor">Identificador del contenedor del certificado</param> 
    ''' <param name="sNumeroSerie">Numero Unico del certificao </param>
    ''' <param name="iIdAutoridadCertificacion">Identificador de la autoridad certificacion</param>
    ''' <param name="dtFechaInicioValidez">Fecha Inicio Validez</param>
    ''' <param name="dtFechaFinValidez">Fecha Fin Validez</param> 
    ''' <param name="iIdTipoUsoCertificado">Identificador del tipo de uso del certificado</param>
    ''' <param name="sRutaCertificado">Ruta de ubicacion del certificado dentro del servidor</param> 
    ''' <returns>Objeto command que contiene el comando Sql a ejecutar</returns>
    ''' <remarks>Generar el comando Sql para obtener un elemento de seguridad de tipo Certificado en la base de datos central</remarks>
    Public Function dbCmdSelectCertificadoExistente(ByVal iIdEntidad As Integer, _
                                                    ByVal sNombreContenedor As String, _
                                                    ByVal sNumeroSerie As String, _
                                                    ByVal iIdAutoridadCertificacion As Integer, _
                                                    ByVal dtFechaInicioValidez As Date, _
                                                    ByVal dtFechaFinValidez As Date, _
                                                    ByVal iIdTipoUsoCertificado As Integer, _
                                                    ByVal sRutaCertificado As String) As IDbCommand
        ' dbRetorno stays Nothing until NewCommand succeeds, which is why the Catch checks it
        ' before Dispose. A failure while building the text leaves nothing to dispose.
        Dim dbRetorno As IDbCommand
        ' The capacity is only a starting size. StringBuilder grows as text is appended, so
        ' the query is not limited to 1284 characters.
        Dim sbSqlSelect As New StringBuilder(1284)

        Try

            ' An existing certificate is found only when all eight columns match at once, so
            ' one differing value gives an empty result rather than a near match. Both
            ' validity dates are compared with "=", so they must equal the stored values at
            ' the precision FromDateTime renders them.
            sbSqlSelect.Append("Select * FROM certificados  ")
            ' Every fragment begins or ends with a space so that keywords and literals never
            ' run together. Removing one of those spaces joins two tokens and breaks the
            ' statement.
            sbSqlSelect.Append(" WHERE ")
            sbSqlSelect.Append(" Id_Entidad=")
            ' Each value is turned into a literal by the DBCentral connection's QueryLiteral,
            ' so quoting and date format follow that connection, not this code.
            sbSqlSelect.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))

            sbSqlSelect.Append(" And NombreContenedor= ")
            sbSqlSelect.Append(Database.Item("DBCentral").QueryLiteral.FromString(sNombreContenedor))

            sbSqlSelect.Append(" And Numero_Serie= ")
            sbSqlSelect.Append(Database.Item("DBCentral").QueryLiteral.FromString(sNumeroSerie))

            sbSqlSelect.Append(" And id_autoridad_certificacion= ")
            sbSqlSelect.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdAutoridadCertificacion))

            sbSqlSelect.Append(" And Fecha_Inicio_Validez= ")
            sbSqlSelect.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicioValidez))

            sbSqlSelect.Append(" And Fecha_Fin_Validez= ")
            sbSqlSelect.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFinValidez))

            sbSqlSelect.Append(" And id_tipo_uso_certificado= ")
            sbSqlSelect.Append(Database.Item("DBCentral").QueryLiteral.FromString(iIdTipoUsoCertificado))


            sbSqlSelect.Append(" And ruta_Certificado=   ")
            sbSqlSelect.Append(Database.Item("DBCentral").QueryLiteral.FromString(sRutaCertificado))


            ' The command is only built, not executed, and not tied to any transaction here.
            ' The caller owns the returned command and is responsible for running and
            ' disposing it.
            dbRetorno = Database.Item("DBCentral").NewCommand(sbSqlSelect.ToString)

        Catch exc As Exception
            If Not dbRetorno Is Nothing Then
                dbRetorno.Dispose()
                dbRetorno = Nothing
            End If
            'Grabar la pila
            LogServer.SaveErrorInLogFile(exc)
            'Informar.
            Throw New LogSavedException
        Finally
            ' Setting the builder to Nothing only drops the reference. The finished text
            ' already lives in the command.
            sbSqlSelect = Nothing
        End Try

        Return dbRetorno

    End Function
    ''' <summary>
    ''' Retorna un objeto IDbCommand para borrar un elemento firmado deseado
    ''' </summary>
    ''' <param name="iIdElementoFirmado">Parametro Identificador unico del elemento firmado</param>
    ''' <returns>Objeto IDbCommand con la sentencia SQL de eliminar</returns>
    Public Function dbCmdDeleteElementosFirmados(ByVal iIdElementoFirmado As Integer)
        Dim dbRetorno As IDbCommand
        ' A capacity of 4 is just the initial buffer and grows as the statement is appended.
        Dim sbSqlDelete As New System.Text.StringBuilder(4)

        Try
            'Sentencia SQL
            sbSqlDelete.Append("DELETE ")
            sbSqlDelete.Append("FROM elementos_firmados ")
            ' Only the elementos_firmados row is removed here. Rows in instancias_firmas,
            ' instancias_nuevas_firmas and Archivos that carry the same id are cleared by
            ' their own builders, and this module does not fix the order they run in.
            sbSqlDelete.Append("WHERE Id_elemento_firmado= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdElementoFirmado) & " ")

            dbRetorno = Database.Item("DBCentral").NewCommand(sbSqlDelete.ToString)

        Catch exc As Exception
            If Not dbRetorno Is Nothing Then
                dbRetorno.Dispose()
                dbRetorno = Nothing
            End If
            'Grabar la pila
            LogServer.SaveErrorInLogFile(exc)
        Finally
            sbSqlDelete = Nothing
        End Try

        Return dbRetorno

    End Function
    ''' <summary>
    ''' Retorna un objeto IDbCommand para borrar una instancia de un elemento firmado deseado
    ''' </summary>
    ''' <param name="iIdElementoFirmado">Parametro Identificador unico de la instancia del elemento firmado</param>
    ''' <returns>Objeto IDbCommand con la sentencia SQL de eliminar</returns>
    Public Function dbCmdDeleteInstanciasFirmas(ByVal iIdElementoFirmado As Integer)
        Dim dbRetorno As IDbCommand
        Dim sbSqlDelete As New System.Text.StringBuilder(4)

        Try
            'Sentencia SQL
            sbSqlDelete.Append("DELETE ")
            sbSqlDelete.Append("FROM instancias_firmas ")
            ' Every row of instancias_firmas for the element is removed, because the filter is
            ' on the element id, not on an instance id.
            sbSqlDelete.Append("WHERE Id_elemento_firmado= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdElementoFirmado) & " ")

            dbRetorno = Database.Item("DBCentral").NewCommand(sbSqlDelete.ToString)

        Catch exc As Exception
            If Not dbRetorno Is Nothing Then
                dbRetorno.Dispose()
                dbRetorno = Nothing
            End If
            'Grabar la pila
            LogServer.SaveErrorInLogFile(exc)
        Finally
            sbSqlDelete = Nothing
        End Try

        Return dbRetorno

    End Function
    ''' <summary>
    ''' Retorna un objeto IDbCommand para borrar una instancia de un elemento firmado deseado
    ''' </summary>
    ''' <param name="iIdElementoFirmado">Parametro Identificador unico de la instancia del elemento firmado</param>
    ''' <returns>Objeto IDbCommand con la sentencia SQL de eliminar</returns>
    Public Function dbCmdDeleteInstanciasNuevasFirmas(ByVal iIdElementoFirmado As Integer) As IDbCommand
        Dim dbRetorno As IDbCommand
        Dim sbSqlDelete As New System.Text.StringBuilder(4)

        Try
            'Sentencia SQL
            sbSqlDelete.Append("DELETE ")
            sbSqlDelete.Append("FROM instancias_nuevas_firmas ")
            ' Rows for the element are removed for every entity.
            ' dbCmdDeleteInstanciaNuevasFirmas narrows the same delete to one entity.
            sbSqlDelete.Append("WHERE Id_elemento_firmado= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdElementoFirmado) & " ")

            dbRetorno = Database.Item("DBCentral").NewCommand(sbSqlDelete.ToString)

        Catch exc As Exception
            If Not dbRetorno Is Nothing Then
                dbRetorno.Dispose()
                dbRetorno = Nothing
            End If
            'Grabar la pila
            LogServer.SaveErrorInLogFile(exc)
        Finally
            sbSqlDelete = Nothing
        End Try

        Return dbRetorno

    End Function

    ''' <summary>
    ''' Retorna un objeto IDbCommand para borrar la instancia de una nueva firma
    ''' </summary>
    ''' <param name="iIdElementoFirmado">Parametro Identificador unico del elemento firmado a borrar</param>
    ''' <param name="iIdEntidad">Parametro Identificador de la entidad a borrar</param>
    ''' <returns>Objeto IDbCommand con la sentencia SQL de eliminar</returns>
    Public Function dbCmdDeleteInstanciaNuevasFirmas(ByVal iIdElementoFirmado As Integer, ByVal iIdEntidad As Integer) As IDbCommand
        Dim dbRetorno As IDbCommand
        Dim sbSqlDelete As New System.Text.StringBuilder(4)

        Try
            'Sentencia SQL
            sbSqlDelete.Append("DELETE ")
            sbSqlDelete.Append("FROM instancias_nuevas_firmas ")
            sbSqlDelete.Append("WHERE Id_elemento_firmado= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdElementoFirmado) & " ")
            ' This fragment starts with "And" and relies on the trailing space of the previous
            ' fragment. The filter removes only that entity's rows for the element.
            sbSqlDelete.Append("And Id_Entidad= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))

            dbRetorno = Database.Item("DBCentral").NewCommand(sbSqlDelete.ToString)

        Catch exc As Exception
            If Not dbRetorno Is Nothing Then
                dbRetorno.Dispose()
                dbRetorno = Nothing
            End If
            'Grabar la pila
            LogServer.SaveErrorInLogFile(exc)
        Finally
            sbSqlDelete = Nothing
        End Try

        Return dbRetorno

    End Function

    ''' <summary>
    ''' Retorna un objeto IDbCommand para borrar el Id_elemento_firmado de las tablas Archivos
    ''' </summary>
    ''' <param name="iIdElementoFirmado">Parametro Identificador unico del elemento firmado</param>
    ''' <returns>Objeto IDbCommand con la sentencia SQL de eliminar</returns>
    Public Function dbCmdDeleteElementoFirmadoArchivo(ByVal iIdElementoFirmado As Integer) As IDbCommand
        Dim dbRetorno As IDbCommand
        Dim sbSqlDelete As New System.Text.StringBuilder(4)

        Try
            'Sentencia SQL
            sbSqlDelete.Append("UPDATE Archivos ")
            ' The files in Archivos are kept and only their link to the signed element is
            ' cleared. Rows whose Id_Elemento_Firmado is already NULL never match "=", so
            ' running the command twice changes nothing the second time.
            sbSqlDelete.Append("Set Id_Elemento_Firmado = NULL ")
            ' Example: for element 57 the text becomes "UPDATE Archivos Set
            ' Id_Elemento_Firmado = NULL WHERE Id_elemento_firmado= " followed by the literal
            ' 57, plus a space.
            sbSqlDelete.Append("WHERE Id_elemento_firmado= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdElementoFirmado) & " ")

            dbRetorno = Database.Item("DBCentral").NewCommand(sbSqlDelete.ToString)
        Catch exc As Exception
            If Not dbRetorno Is Nothing Then
                dbRetorno.Dispose()
                dbRetorno = Nothing
            End If
            'Grabar la pila
            LogServer.SaveErrorInLogFile(exc)
        Finally
            sbSqlDelete = Nothing
        End Try

        Return dbRetorno

    End Function
    ''' <summary>
    ''' Only the end of validity and the two audit columns change, and the audit date comes from
    ''' the caller rather than from Now. The id is rendered with FromString because it arrives
    ''' as a String.
    ''' </summary>
    Public Function dbCmdUpdateCertificadosFechaFinValidez(ByVal iIdCertificado As String, _
                                                           ByVal dtFechaFin As DateTime, _
                                                           ByVal sUsuarioModificacion As String, _
                                                           ByVal dtFechaUltimaModificacion As DateTime) As IDbCommand
        Dim dbRetorno As IDbCommand
        Dim sbSqlUpdate As New StringBuilder(5)

        Try
            '-- Crear el comando apropiado   
            sbSqlUpdate.Append("UPDATE certificados Set fecha_fin_validez = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFin) & " ")
            sbSqlUpdate.Append(", ultima_modificacion_fecha = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaUltimaModificacion) & " ")
            sbSqlUpdate.Append(", ultima_modificacion_usuario = " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuarioModificacion) & " ")
            ' Only one certificate row is meant to match here, since Id_certificado is the
            ' filter.
            sbSqlUpdate.Append("WHERE Id_certificado = " & Database.Item("DBCentral").QueryLiteral.FromString(iIdCertificado) & "")

            dbRetorno = Database.Item("DBCentral").NewCommand(sbSqlUpdate.ToString)

        Catch exc As Exception
            If Not dbRetorno Is Nothing Then
                dbRetorno.Dispose()
                dbRetorno = Nothing
            End If
            'Grabar la pila
            LogServer.SaveErrorInLogFile(exc)
            'Informar.
            Throw New LogSavedException
        Finally
            sbSqlUpdate = Nothing
        End Try

        Return dbRetorno
    End Function
    ''' <summary>
    ''' Only the renewal start date and the audit columns change. The filter is on Id_entidad,
    ''' so every renewal row of that entity gets the same start date.
    ''' </summary>
    Public Function dbCmdUpdateCertificadosRenovacionFechaInicioValidez(ByVal iIdEntidad As String, _
                                                           ByVal dtFechaInicio As DateTime, _
                                                           ByVal sUsuarioModificacion As String) As IDbCommand
        Dim dbRetorno As IDbCommand
        Dim sbSqlUpdate As New StringBuilder(5)

        Try
            '-- Crear el comando apropiado   
            sbSqlUpdate.Append("UPDATE certificados_renovacion Set fecha_inicio_validez = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicio) & " ")
            ' Now is read when the command is built, not when it runs. A command built at
            ' 10:00 and executed at 10:05 stores 10:00.
            sbSqlUpdate.Append(", ultima_modificacion_fecha = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
            sbSqlUpdate.Append(", ultima_modificacion_usuario = " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuarioModificacion) & " ")
            sbSqlUpdate.Append("WHERE Id_entidad = " & Database.Item("DBCentral").QueryLiteral.FromString(iIdEntidad) & "")

            dbRetorno = Database.Item("DBCentral").NewCommand(sbSqlUpdate.ToString)

        Catch exc As Exception
            If Not dbRetorno Is Nothing Then
                dbRetorno.Dispose()
                dbRetorno = Nothing
            End If
            'Grabar la pila
            LogServer.SaveErrorInLogFile(exc)
            'Informar.
            Throw New LogSavedException
        Finally
            sbSqlUpdate = Nothing
        End Try

        Return dbRetorno
    End Function
    ''' <summary>
    ''' Obtiene un objeto IDbCommand que representan la consulta de 
    ''' Certificados existentes
    ''' </summary> 
    ''' <returns>Objeto command que contiene el comando Sql a ejecutar</returns>
    Public Function dbCmdSelectCertificados() As IDbCommand
        ' All columns of all certificates are returned, with no filter, so the result grows
        ' with the table.
        Dim dbRetorno As IDbCommand
        Dim sbSqlSelect As New StringBuilder(154)

        Try
            sbSqlSelect.Append("Select * ")
            sbSqlSelect.Append("FROM certificados ")
            ' Rows come grouped by entity, but their order within one entity is not fixed by
            ' this query.
            sbSqlSelect.Append(" order by id_entidad ")
            dbRetorno = Database.Item("DBCentral").NewCommand(sbSqlSelect.ToString)

        Catch exc As Exception
            If Not dbRetorno Is Nothing Then
                dbRetorno.Dispose()
                dbRetorno = Nothing
            End If
            'Grabar la pila
            LogServer.SaveErrorInLogFile(exc)
            'Informar.
            Throw New LogSavedException
        Finally
            sbSqlSelect = Nothing
        End Try

        Return dbRetorno
    End Function
    ''' <summary>
    ''' Obtiene un objeto IDbCommand que representan la consulta de 
    ''' Certificados existentes de renovacion
    ''' </summary> 
    ''' <returns>Objeto command que contiene el comando Sql a ejecutar</returns>
    Public Function dbCmdSelectCertificadosRenovacion() As IDbCommand
        ' All pending renewals are returned, with no filter on entity.
        Dim dbRetorno As IDbCommand
        Dim sbSqlSelect As New StringBuilder(154)

        Try
            sbSqlSelect.Append("Select * ")
            sbSqlSelect.Append("FROM certificados_renovacion ")
            ' Same grouping as the certificados list. The order of several renewal rows of one
            ' entity is not defined.
            sbSqlSelect.Append(" order by id_entidad ")
            dbRetorno = Database.Item("DBCentral").NewCommand(sbSqlSelect.ToString)

        Catch exc As Exception
            If Not dbRetorno Is Nothing Then
                dbRetorno.Dispose()
                dbRetorno = Nothing
            End If
            'Grabar la pila
            LogServer.SaveErrorInLogFile(exc)
            'Informar.
            Throw New LogSavedException
        Finally
            sbSqlSelect = Nothing
        End Try

        Return dbRetorno
    End Function
    ''' <summary>
    ''' Obtiene un objeto IDbCommand para modificar un registro existente
    ''' de Certificados
    ''' </summary>
    ''' <param name="iIdCertificado">Identificador unico del certificado</param>
    ''' <param name="iIdentidad">Identificador unico de la entidad</param>
    ''' <param name="sNombreContenedor">Identificador del contenedor del certificado</param> 
    ''' <param name="sNumeroSerie">Numero Unico del certificao </param>
    ''' <param name="iIdAutoridadCertificacion">Identificador de la autoridad certificacion</param>
    ''' <param name="dtFechaInicioValidez">Fecha Inicio Validez</param>
    ''' <param name="dtFechaFinValidez">Fecha Fin Validez</param> 
    ''' <param name="iIdTipoUsoCertificado">Identificador del tipo de uso del certificado</param>
    ''' <param name="sRutaCertificado">Ruta de ubicacion del certificado dentro del servidor</param>
    ''' <param name="sUsuarioModificacion">Usuario modificacion</param>
    ''' <param name="dtFechaUltimaModificacion">Fecha Ultima Modificacion</param> 
    ''' <returns>Objeto command que contiene el comando Sql a ejecutar</returns>
    ''' <remarks>Generar el comando SQL para actulizar un  elemento de seguridad de tipo Certificado  </remarks>
    Public Function dbCmdUpdateCertificados(ByVal iIdCertificado As String, _
                                          ByVal iIdentidad As Integer, _
                                          ByVal sNombreContenedor As String, _
                                          ByVal sNumeroSerie As String, _
                                          ByVal iIdAutoridadCertificacion As Integer, _
                                          ByVal dtFechaInicioValidez As Date, _
                                          ByVal dtFechaFinValidez As Date, _
                                          ByVal iIdTipoUsoCertificado As Integer, _
                                          ByVal sRutaCertificado As String, _
                                          ByVal sUsuarioModificacion As String, _
                                          ByVal dtFechaUltimaModificacion As DateTime _
                                          ) As IDbCommand
        ' Every column except Id_certificado is overwritten, including id_entidad. A caller
        ' changing one field must still pass the current values of all the others, or those
        ' columns take whatever it passes.
        Dim dbRetorno As IDbCommand
        Dim sbSqlUpdate As New StringBuilder(5)

        Try
            '-- Crear el comando apropiado   
            sbSqlUpdate.Append("UPDATE certificados Set  ")
            sbSqlUpdate.Append(" id_entidad  = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdentidad) & " ")
            sbSqlUpdate.Append(", NombreContenedor = " & Database.Item("DBCentral").QueryLiteral.FromString(sNombreContenedor) & " ")
            sbSqlUpdate.Append(", Numero_Serie  = " & Database.Item("DBCentral").QueryLiteral.FromString(sNumeroSerie) & " ")
            sbSqlUpdate.Append(", id_autoridad_certificacion = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdAutoridadCertificacion) & " ")
            sbSqlUpdate.Append(", Fecha_Inicio_Validez  = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicioValidez) & " ")
            sbSqlUpdate.Append(", Fecha_Fin_Validez  = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFinValidez) & " ")
            sbSqlUpdate.Append(", id_tipo_uso_certificado  = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoUsoCertificado) & " ")
            sbSqlUpdate.Append(", ruta_Certificado = " & Database.Item("DBCentral").QueryLiteral.FromString(sRutaCertificado) & " ")
            sbSqlUpdate.Append(", ultima_modificacion_fecha = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaUltimaModificacion) & " ")
            sbSqlUpdate.Append(", ultima_modificacion_usuario = " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuarioModificacion) & " ")
            ' This WHERE clause is the only place Id_certificado appears in the update, so
            ' that column is never changed by it.
            sbSqlUpdate.Append("WHERE Id_certificado = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdCertificado) & "")

            dbRetorno = Database.Item("DBCentral").NewCommand(sbSqlUpdate.ToString)

        Catch exc As Exception
            If Not dbRetorno Is Nothing Then
                dbRetorno.Dispose()
                dbRetorno = Nothing
            End If
            'Grabar la pila
            LogServer.SaveErrorInLogFile(exc)
            'Informar.
            Throw New LogSavedException
        Finally
            sbSqlUpdate = Nothing
        End Try

        Return dbRetorno

    End Function

    Public Function dbCmdUpdateCertificadoFechaAuditoria(ByVal iIdCertificado As String) As IDbCommand
        Dim dbRetorno As IDbCommand
        Dim sbSqlUpdate As New StringBuilder(5)

        Try
            '-- Crear el comando apropiado   
            sbSqlUpdate.Append("UPDATE certificados Set  ")
            ' Only the modification date is touched. ultima_modificacion_usuario keeps its
            ' previous value, so the stored user may not be the one who caused this timestamp.
            sbSqlUpdate.Append(" ultima_modificacion_fecha = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
            sbSqlUpdate.Append("WHERE Id_certificado = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdCertificado) & "")

            dbRetorno = Database.Item("DBCentral").NewCommand(sbSqlUpdate.ToString)

        Catch exc As Exception
            If Not dbRetorno Is Nothing Then
                dbRetorno.Dispose()
                dbRetorno = Nothing
            End If
            'Grabar la pila
            LogServer.SaveErrorInLogFile(exc)
            'Informar.
            Throw New LogSavedException
        Finally
            sbSqlUpdate = Nothing
        End Try

        Return dbRetorno

    End Function
    ''' <summary>
    ''' Obtiene un objeto IDbCommand para insertar un registro existente
    ''' de Certificados 
    ''' </summary>
    ''' <param name="iIdCertificado">Identificador unico del certificado</param>
    ''' <param name="iIdEntidad">Identificador unico de la entidad</param>
    ''' <param name="sNombreContenedor">Identificador del contenedor del certificado</param> 
    ''' <param name="sNumeroSerie">Numero Unico del certificado </param>
    ''' <param name="iIdAutoridadCertificacion">Identificador de la autoridad certificacion</param>
    ''' <param name="dtFechaInicioValidez">Fecha Inicio Validez</param>
    ''' <param name="dtFechaFinValidez">Fecha Fin Validez</param> 
    ''' <param name="iIdTipoUsoCertificado">Identificador del tipo de uso del certificado</param>
    ''' <param name="sRutaCertificado">Ruta de ubicacion del certificado dentro del servidor</param>
    ''' <param name="sUsuario">Usuario que solicita el proceso</param>
    ''' <param name="dtFechaUltimaModificacion">Fecha Modificacion</param> 
    ''' <returns>Objeto command que contiene el comando Sql a ejecutar</returns>
    ''' <remarks>Generar el comando Sql para insertar el certificado</remarks>
    Public Function dbCmdInsertCertificados(ByVal iIdCertificado As Integer, _
                                            ByVal iIdEntidad As Integer, _
                                            ByVal sNombreContenedor As String, _
                                            ByVal sNumeroSerie As String, _
                                            ByVal iIdAutoridadCertificacion As Integer, _
                                            ByVal dtFechaInicioValidez As Date, _
                                            ByVal dtFechaFinValidez As Date, _
                                            ByVal iIdTipoUsoCertificado As Integer, _
                                            ByVal sRutaCertificado As String, _
                                            ByVal sUsuario As String, _
                                            ByVal dtFechaUltimaModificacion As DateTime) As IDbCommand
        Dim dbRetorno As IDbCommand
        Dim sbSqlInsert As New StringBuilder(1284)

        Try
            '-- Crear el comando apropiado 
            sbSqlInsert.Append("INSERT INTO certificados ( id_Certificado , id_entidad ")
            sbSqlInsert.Append(", NombreContenedor , Numero_Serie , id_autoridad_certificacion ")
            sbSqlInsert.Append(", Fecha_Inicio_Validez,Fecha_Fin_Validez ")
            sbSqlInsert.Append(", id_tipo_uso_certificado, ruta_Certificado , ultima_modificacion_usuario, ultima_modificacion_fecha ")
            sbSqlInsert.Append(" ) VALUES ( ")
            ' The certificate id comes from the caller rather than being generated in this
            ' statement. dbCmdSelectExisteCertificado gives a count that can be checked before
            ' inserting.
            sbSqlInsert.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdCertificado))
            sbSqlInsert.Append(" , ")
            sbSqlInsert.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))
            sbSqlInsert.Append(", ")
            sbSqlInsert.Append(Database.Item("DBCentral").QueryLiteral.FromString(sNombreContenedor))
            sbSqlInsert.Append(" , ")
            sbSqlInsert.Append(Database.Item("DBCentral").QueryLiteral.FromString(sNumeroSerie))
            sbSqlInsert.Append(" , ")
            sbSqlInsert.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdAutoridadCertificacion))
            sbSqlInsert.Append(" , ")
            sbSqlInsert.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicioValidez))
            sbSqlInsert.Append(", ")
            sbSqlInsert.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFinValidez))
            sbSqlInsert.Append(" , ")
            sbSqlInsert.Append(Database.Item("DBCentral").QueryLiteral.FromString(iIdTipoUsoCertificado))
            sbSqlInsert.Append(" , ")
            sbSqlInsert.Append(Database.Item("DBCentral").QueryLiteral.FromString(sRutaCertificado))
            sbSqlInsert.Append(" , ")
            ' The user comes before the date here because the column list names
            ' ultima_modificacion_usuario before ultima_modificacion_fecha.
            sbSqlInsert.Append(Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            sbSqlInsert.Append(" , ")
            sbSqlInsert.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaUltimaModificacion))
            sbSqlInsert.Append(" ) ")

            dbRetorno = Database.Item("DBCentral").NewCommand(sbSqlInsert.ToString)

        Catch exc As Exception
            If Not dbRetorno Is Nothing Then
                dbRetorno.Dispose()
                dbRetorno = Nothing
            End If
            'Grabar la pila
            LogServer.SaveErrorInLogFile(exc)
            'Informar.
            Throw New LogSavedException
        Finally
            sbSqlInsert = Nothing
        End Try

        Return dbRetorno

    End Function

    ''' <summary>
    ''' Obtiene un objeto IDbCommand que permite borrar un registro existente
    ''' de Certificados 
    ''' </summary>
    ''' <param name="iIdCertificado">Identificador Unico del Certificado</param>
    ''' <returns>Objeto command que contiene el comando Sql a ejecutar</returns>
    Public Function dbCmdDeleteCertificados(ByVal iIdCertificado As Integer) As IDbCommand

        Dim dbRetorno As IDbCommand
        Dim sbSqlDelete As New StringBuilder(5)

        Try
            ' Exactly the row with this Id_Certificado is targeted. A nonexistent id deletes
            ' nothing and raises no error at build time.
            sbSqlDelete.Append("DELETE FROM CERTIFICADOS ")
            sbSqlDelete.Append("WHERE Id_Certificado = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdCertificado) & "")

            dbRetorno = Database.Item("DBCentral").NewCommand(sbSqlDelete.ToString)
        Catch exc As Exception
            If Not dbRetorno Is Nothing Then
                dbRetorno.Dispose()
                dbRetorno = Nothing
            End If

            'Grabar la pila
            LogServer.SaveErrorInLogFile(exc)

            'Informar.
            Throw New LogSavedException
        Finally
            sbSqlDelete = Nothing
        End Try

        Return dbRetorno
    End Function
#Region "Renovacion"
    ''' <summary>
    ''' Obtiene un objeto IDbCommand para modificar un registro existente
    ''' de Certificados
    ''' </summary>
    ''' <param name="iIdentidad">Identificador unico de la entidad</param>
    ''' <param name="sNombreContenedor">Identificador del contenedor del certificado</param> 
    ''' <param name="sNumeroSerie">Numero Unico del certificao </param>
    ''' <param name="iIdAutoridadCertificacion">Identificador de la autoridad certificacion</param>
    ''' <param name="dtFechaInicioValidez">Fecha Inicio Validez</param>
    ''' <param name="dtFechaFinValidez">Fecha Fin Validez</param> 
    ''' <param name="iIdTipoUsoCertificado">Identificador del tipo de uso del certificado</param>
    ''' <param name="sRutaCertificado">Ruta de ubicacion del certificado dentro del servidor</param>
    ''' <param name="sPassWord">Password del Certificado</param>
    ''' <param name="sUsuarioModificacion">Usuario modificacion</param>
    ''' <param name="dtFechaUltimaModificacion">Fecha Ultima Modificacion</param> 
    ''' <returns>Objeto command que contiene el comando Sql a ejecutar</returns>
    ''' <remarks>Generar el comando SQL para actulizar un  elemento de seguridad de tipo Certificado  </remarks>
    Public Function dbCmdUpdateCertificadosRenovacion(ByVal iIdentidad As Integer, _
                                          ByVal sNombreContenedor As String, _
                                          ByVal sNumeroSerie As String, _
                                          ByVal iIdAutoridadCertificacion As Integer, _
                                          ByVal dtFechaInicioValidez As Date, _
                                          ByVal dtFechaFinValidez As Date, _
                                          ByVal iIdTipoUsoCertificado As Integer, _
                                          ByVal sRutaCertificado As String, _
                                          ByVal sPassWord As String, _
                                          ByVal sUsuarioModificacion As String, _
                                          ByVal dtFechaUltimaModificacion As DateTime _
                                          ) As IDbCommand
        ' The row is chosen by Id_entidad alone, so every certificados_renovacion row of that
        ' entity receives the same values. Unlike the certificados update, id_entidad itself
        ' is never changed here because it is the key.
        Dim dbRetorno As IDbCommand
        Dim sbSqlUpdate As New StringBuilder(124)

        Try
            '-- Crear el comando apropiado   
            sbSqlUpdate.Append("UPDATE certificados_renovacion Set  ")
            sbSqlUpdate.Append(" NombreContenedor = " & Database.Item("DBCentral").QueryLiteral.FromString(sNombreContenedor) & " ")
            sbSqlUpdate.Append(", Numero_Serie  = " & Database.Item("DBCentral").QueryLiteral.FromString(sNumeroSerie) & " ")
            sbSqlUpdate.Append(", id_autoridad_certificacion = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdAutoridadCertificacion) & " ")
            sbSqlUpdate.Append(", Fecha_Inicio_Validez  = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicioValidez) & " ")
            sbSqlUpdate.Append(", Fecha_Fin_Validez  = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFinValidez) & " ")
            sbSqlUpdate.Append(", id_tipo_uso_certificado  = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoUsoCertificado) & " ")
            sbSqlUpdate.Append(", ruta_Certificado = " & Database.Item("DBCentral").QueryLiteral.FromString(sRutaCertificado) & " ")
            ' The password is written as a string literal like every other value in this
            ' statement.
            sbSqlUpdate.Append(", Password = " & Database.Item("DBCentral").QueryLiteral.FromString(sPassWord) & " ")
            sbSqlUpdate.Append(", ultima_modificacion_fecha = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaUltimaModificacion) & " ")
            sbSqlUpdate.Append(", ultima_modificacion_usuario = " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuarioModificacion) & " ")
            ' Id_entidad is the only key of certificados_renovacion used by this module.
            sbSqlUpdate.Append("WHERE Id_entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdentidad) & "")

            dbRetorno = Database.Item("DBCentral").NewCommand(sbSqlUpdate.ToString)

        Catch exc As Exception
            If Not dbRetorno Is Nothing Then
                dbRetorno.Dispose()
                dbRetorno = Nothing
            End If
            'Grabar la pila
            LogServer.SaveErrorInLogFile(exc)
            'Informar.
            Throw New LogSavedException
        Finally
            sbSqlUpdate = Nothing
        End Try

        Return dbRetorno

    End Function
    ''' <summary>
    ''' Obtiene un objeto IDbCommand para insertar un registro existente
    ''' de Certificados 
    ''' </summary>
    ''' <param name="iIdEntidad">Identificador unico de la entidad</param>
    ''' <param name="sNombreContenedor">Identificador del contenedor del certificado</param> 
    ''' <param name="sNumeroSerie">Numero Unico del certificado </param>
    ''' <param name="iIdAutoridadCertificacion">Identificador de la autoridad certificacion</param>
    ''' <param name="dtFechaInicioValidez">Fecha Inicio Validez</param>
    ''' <param name="dtFechaFinValidez">Fecha Fin Validez</param> 
    ''' <param name="iIdTipoUsoCertificado">Identificador del tipo de uso del certificado</param>
    ''' <param name="sRutaCertificado">Ruta de ubicacion del certificado dentro del servidor</param>
    ''' <param name="sPassword">Password</param>
    ''' <param name="sUsuario">Usuario que solicita el proceso</param>
    ''' <param name="dtFechaUltimaModificacion">Fecha Modificacion</param> 
    ''' <returns>Objeto command que contiene el comando Sql a ejecutar</returns>
    ''' <remarks>Generar el comando Sql para insertar el certificado</remarks>
    Public Function dbCmdInsertCertificadosRenovacion(ByVal iIdEntidad As Integer, _
                                            ByVal sNombreContenedor As String, _
                                            ByVal sNumeroSerie As String, _
                                            ByVal iIdAutoridadCertificacion As Integer, _
                                            ByVal dtFechaInicioValidez As Date, _
                                            ByVal dtFechaFinValidez As Date, _
                                            ByVal iIdTipoUsoCertificado As Integer, _
                                            ByVal sRutaCertificado As String, _
                                            ByVal sPassword As String, _
                                            ByVal sUsuario As String, _
                                            ByVal dtFechaUltimaModificacion As DateTime) As IDbCommand
        Dim dbRetorno As IDbCommand
        Dim sbSqlInsert As New StringBuilder(1284)

        Try
            '-- Crear el comando apropiado 
            sbSqlInsert.Append("INSERT INTO certificados_renovacion (  id_entidad ")
            sbSqlInsert.Append(", NombreContenedor , Numero_Serie , id_autoridad_certificacion ")
            sbSqlInsert.Append(", Fecha_Inicio_Validez,Fecha_Fin_Validez ")
            sbSqlInsert.Append(", id_tipo_uso_certificado, ruta_Certificado ,PassWord, ultima_modificacion_usuario, ultima_modificacion_fecha ")
            sbSqlInsert.Append(" ) VALUES ( ")
            sbSqlInsert.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))
            sbSqlInsert.Append(", ")
            sbSqlInsert.Append(Database.Item("DBCentral").QueryLiteral.FromString(sNombreContenedor))
            sbSqlInsert.Append(" , ")
            sbSqlInsert.Append(Database.Item("DBCentral").QueryLiteral.FromString(sNumeroSerie))
            sbSqlInsert.Append(" , ")
            sbSqlInsert.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdAutoridadCertificacion))
            sbSqlInsert.Append(" , ")
            sbSqlInsert.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicioValidez))
            sbSqlInsert.Append(", ")
            sbSqlInsert.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFinValidez))
            sbSqlInsert.Append(" , ")
            sbSqlInsert.Append(Database.Item("DBCentral").QueryLiteral.FromString(iIdTipoUsoCertificado))
            sbSqlInsert.Append(" , ")
            sbSqlInsert.Append(Database.Item("DBCentral").QueryLiteral.FromString(sRutaCertificado))
            sbSqlInsert.Append(" , ")
            ' The password goes in its own position between ruta_Certificado and
            ' ultima_modificacion_usuario, matching the column list.
            sbSqlInsert.Append(Database.Item("DBCentral").QueryLiteral.FromString(sPassword))
            sbSqlInsert.Append(" , ")
            sbSqlInsert.Append(Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            sbSqlInsert.Append(" , ")
            sbSqlInsert.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaUltimaModificacion))
            sbSqlInsert.Append(" ) ")

            dbRetorno = Database.Item("DBCentral").NewCommand(sbSqlInsert.ToString)

        Catch exc As Exception
            If Not dbRetorno Is Nothing Then
                dbRetorno.Dispose()
                dbRetorno = Nothing
            End If
            'Grabar la pila
            LogServer.SaveErrorInLogFile(exc)
            'Informar.
            Throw New LogSavedException
        Finally
            sbSqlInsert = Nothing
        End Try

        Return dbRetorno

    End Function
    ''' <summary>
    ''' Obtiene un objeto IDbCommand que permite borrar un registro existente
    ''' de Certificados 
    ''' </summary>
    ''' <param name="iIdEntidad">Identificador Unico de la entidad</param>
    ''' <returns>Objeto command que contiene el comando Sql a ejecutar</returns>
    Public Function dbCmdDeleteCertificadosRenovacion(ByVal iIdEntidad As Integer) As IDbCommand

        Dim dbRetorno As IDbCommand
        Dim sbSqlDelete As New StringBuilder(5)

        Try
            ' Every renewal row of the entity is removed, because Id_entidad is the only
            ' filter.
            sbSqlDelete.Append("DELETE FROM CERTIFICADOS_renovacion ")
            sbSqlDelete.Append("WHERE Id_entidad = " & Database.Item("DBCentral").QueryLiteral.FromString(iIdEntidad) & "")

            dbRetorno = Database.Item("DBCentral").NewCommand(sbSqlDelete.ToString)
        Catch exc As Exception
            If Not dbRetorno Is Nothing Then
                dbRetorno.Dispose()
                dbRetorno = Nothing
            End If

            'Grabar la pila
            LogServer.SaveErrorInLogFile(exc)

            'Informar.
            Throw New LogSavedException
        Finally
            sbSqlDelete = Nothing
        End Try

        Return dbRetorno
    End Function
#End Region

    ''' <summary>
    ''' Obtiene un objeto IDbCommand que representan la consulta de 
    ''' determinar si existe un certificado
    ''' </summary> 
    ''' <param name="iIdCertificado">Identificador unico del certificado</param>
    ''' <returns>Objeto command que contiene el comando Sql a ejecutar</returns>
    Public Function dbCmdSelectExisteCertificado(ByVal iIdCertificado As Integer) As IDbCommand
        ' The id is a number and is rendered with FromNumber, matching the insert that stores
        ' it.
        Dim dbRetorno As IDbCommand
        Dim sbSqlSelect As New StringBuilder(154)

        Try
            ' A COUNT query always returns exactly one row with one value, so the command
            ' suits ExecuteScalar. 0 means no certificate with that id, and 1 or more means it
            ' exists.
            sbSqlSelect.Append("Select count(id_certificado) ")
            sbSqlSelect.Append("FROM certificados ")
            sbSqlSelect.Append("WHERE id_certificado = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdCertificado) & " ")
            dbRetorno = Database.Item("DBCentral").NewCommand(sbSqlSelect.ToString)

        Catch exc As Exception
            If Not dbRetorno Is Nothing Then
                dbRetorno.Dispose()
                dbRetorno = Nothing
            End If
            'Grabar la pila
            LogServer.SaveErrorInLogFile(exc)
            'Informar.
            Throw New LogSavedException
        Finally
            sbSqlSelect = Nothing
        End Try

        Return dbRetorno
    End Function
End Module
