' Reads, creates, updates, deletes and converts person records, where a person is an entity row in
' DATOS_ENTIDADES_Entidades plus a row with the same Id_Entidad in DATOS_ENTIDADES_Personas. The
' class inherits MarshalByRefObject, so remote callers work on one server-side instance. Address,
' phone, mail, id and delete work goes to the Entidad class, and the SQL here goes through the
' imported Leer, Ejecutar and Comando helpers. Most methods log an unexpected exception with its
' key values and throw LogSavedException instead, while one already of that type is rethrown
' without being logged again.
Imports Generic.Log
Imports Generic
Imports Generic.ServiceComponents
Imports Generic.Databases

''' <summary>
''' Remoted by reference. These column names must match the database.
''' </summary>
Public Class Persona : Inherits MarshalByRefObject

#Region "Campos"
    ''' <summary>
    ''' Column names of the row GetPersona returns; the query aliases e.NIF AS Nif so that the
    ''' column matches CAMPO_NIF.
    ''' </summary>
    Private Const CAMPO_ID_ENTIDAD As String = "Id_Entidad"
    Private Const CAMPO_NIF As String = "Nif"
    Private Const CAMPO_OBSERVACIONES As String = "Observaciones"
    Private Const CAMPO_NOMBRE As String = "Nombre"

    Private Const CAMPO_APELLIDO1 As String = "Apellido1"
    Private Const CAMPO_APELLIDO2 As String = "Apellido2"
    Private Const CAMPO_NACIMIENTO As String = "Fecha_Nacimiento"
    Private Const CAMPO_SEXO As String = "Sexo"
    Private Const CAMPO_EMPLEADO As String = "EsEmpleado"
    Private Const CAMPO_ARQUITECTO As String = "EsArquitecto"
    Private Const CAMPO_ENCARGANTE As String = "EsEncargante"

    ''' <summary>
    ''' Must stay equal to Organismo's TIPO_ENTIDAD_PERSONA.
    ''' </summary>
    Private Const TIPO_ENTIDAD_PERSONA As Integer = 1
    Private Const ID_ESTADO_INCIDENCIA_CERRADA As Integer = 3

#End Region

#Region "Enumeraciones"
    ''' <summary>
    ''' Stored as a Byte. Members take values 0 to 3 in declaration order, so inserting or
    ''' reordering members changes the number each state maps to.
    ''' </summary>
    Public Enum TiposEstadosTareas As Byte
        NoComenzada
        Encurso
        Acabada
        Aplazada
    End Enum
#End Region
#Region "Ficha de persona"
    ''' <summary>The person (DATOS_ENTIDADES_Entidades and _Personas) as the ficha shows it, in the first table.</summary>
    Public Function GetPersona(ByVal iIdEntidad As Integer) As DataSet
        ' The data goes into one table named "Persona". Because of the inner join, an id with an
        ' entity row but no person row gives an empty table, not an error.
        Dim dSet As New DataSet
        Try
            Leer(dSet, "Persona", "SELECT e.Id_Entidad, e.NIF AS Nif, e.Observaciones, p.Nombre, p.Apellido1, p.Apellido2, p.Fecha_Nacimiento, p.Sexo, " & _
                 "p.EsEmpleado, p.EsArquitecto, p.EsEncargante FROM DATOS_ENTIDADES_Entidades e INNER JOIN DATOS_ENTIDADES_Personas p ON p.Id_Entidad = e.Id_Entidad " & _
                 "WHERE e.Id_Entidad = {0}", iIdEntidad)
            Return dSet
        Catch ex As LogSavedException
            ' The error was logged lower down, so it is passed on as it is to avoid a second log
            ' entry.
            Throw ex
        Catch ex As Exception
            ' The id is logged with the error, and the caller only receives a LogSavedException
            ' marking that the details are in the log.
            Log.Server.LogServer.SaveErrorInLogFile(ex, iIdEntidad)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>The person's addresses, phones and mails (tables Domicilios, Telefonos and Mails).</summary>
    Public Function GetDomTelMails(ByVal iIdEntidad As Integer, ByVal iIdIdioma As Integer) As DataSet
        Dim dSet As New DataSet
        ' All three calls fill the same DataSet, which ends with the tables Domicilios, Telefonos
        ' and Mails. There is no Try here, so a failure in Entidad reaches the caller as Entidad
        ' raised it.
        Dim oEntidad As New SolteVan.ComponentesDeServidor.Entidad
        oEntidad.GetDomicilios(iIdEntidad, dSet, iIdIdioma)
        oEntidad.GetTelefonos(iIdEntidad, dSet, iIdIdioma)
        oEntidad.GetMails(iIdEntidad, dSet, iIdIdioma)
        Return dSet
    End Function

    ''' <summary>Registers a new person (entity, NIF history and person rows); returns its Id_Entidad.</summary>
    Public Function InsertPersona(ByVal sNif As String, ByVal sNombre As String, ByVal sApellido1 As String, ByVal sApellido2 As String, ByVal dtFechaNacimiento As DateTime, _
                                  ByVal sSexo As String, ByVal bEmpleado As Boolean, ByVal bArquitecto As Boolean, ByVal bEncargante As Boolean, _
                                  ByVal sObservaciones As String, ByVal sUsuario As String) As Integer
        Dim oEntidad As New SolteVan.ComponentesDeServidor.Entidad
        Dim iIdEntidad As Integer
        Try
            ' The id is taken first and used for both inserts. The entity row is written before
            ' the person row, so the person row always has an entity row to join to in GetPersona.
            iIdEntidad = oEntidad.GetNextIdEntidad()
            oEntidad.InsertEntidad(iIdEntidad, TIPO_ENTIDAD_PERSONA, sNif, sUsuario, sObservaciones)
            ' The birth date goes through Fecha, while the modification time is the server's Now
            ' at the moment of the call.
            Ejecutar(Comando("INSERT INTO DATOS_ENTIDADES_Personas (Id_Entidad, Nombre, Apellido1, Apellido2, Fecha_Nacimiento, Sexo, EsEmpleado, EsArquitecto, EsEncargante, " & _
                             "Ultima_Modificacion_Usuario, Ultima_Modificacion_Fecha) VALUES ({0}, {1}, {2}, {3}, {4}, {5}, {6}, {7}, {8}, {9}, {10})", _
                             iIdEntidad, sNombre, sApellido1, sApellido2, Fecha(dtFechaNacimiento), sSexo, bEmpleado, bArquitecto, bEncargante, sUsuario, Now))
            Return iIdEntidad
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' A new person has no id yet, so the NIF and name identify the failed insert in the
            ' log.
            Log.Server.LogServer.SaveErrorInLogFile(ex, sNif, sNombre)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>Saves the ficha's data of an existing person.</summary>
    Public Sub UpdatePersona(ByVal iIdEntidad As Integer, ByVal sNif As String, ByVal sNombre As String, ByVal sApellido1 As String, ByVal sApellido2 As String, _
                             ByVal dtFechaNacimiento As DateTime, ByVal sSexo As String, ByVal bEmpleado As Boolean, ByVal bArquitecto As Boolean, _
                             ByVal bEncargante As Boolean, ByVal sObservaciones As String, ByVal sUsuario As String)
        Try
            ' The entity row (NIF, observations) and the person row are changed in one Ejecutar
            ' call. Both are stamped with the same user, and each Comando call reads Now
            ' separately.
            Ejecutar(Comando("UPDATE DATOS_ENTIDADES_Entidades SET NIF = {0}, Observaciones = {1}, Ultima_Modificacion_Usuario = {2}, Ultima_Modificacion_Fecha = {3} " & _
                             "WHERE Id_Entidad = {4}", sNif, sObservaciones, sUsuario, Now, iIdEntidad), _
                     Comando("UPDATE DATOS_ENTIDADES_Personas SET Nombre = {0}, Apellido1 = {1}, Apellido2 = {2}, Fecha_Nacimiento = {3}, Sexo = {4}, EsEmpleado = {5}, " & _
                             "EsArquitecto = {6}, EsEncargante = {7}, Ultima_Modificacion_Usuario = {8}, Ultima_Modificacion_Fecha = {9} WHERE Id_Entidad = {10}", _
                             sNombre, sApellido1, sApellido2, Fecha(dtFechaNacimiento), sSexo, bEmpleado, bArquitecto, bEncargante, sUsuario, Now, iIdEntidad))
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex, iIdEntidad)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>Deletes the person; the code is Entidad.BorrarEntidad's (-2 encargante, -3 representante).</summary>
    Public Function BorrarPersona(ByVal iIdEntidad As Integer) As Integer
        ' The result code comes straight from Entidad.BorrarPersona.
        Return New SolteVan.ComponentesDeServidor.Entidad().BorrarPersona(iIdEntidad)
    End Function

    ''' <summary>The person becomes an organism of the same entity, named after the person.</summary>
    Public Sub ConvertirAOrganismo(ByVal iIdEntidad As Integer, ByVal sUsuario As String)
        Dim dSet As DataSet
        Dim dRow As DataRow
        Try
            ' Reusing GetPersona gives the same columns as the ficha. If no person row exists,
            ' Rows(0) throws, and that error is logged and reported as LogSavedException.
            dSet = GetPersona(iIdEntidad)
            dRow = dSet.Tables(0).Rows(0)
            ' The organism name joins the person's name parts and trims only the ends. For
            ' example, "Ana", "Ruiz", "" gives "Ana Ruiz", but "Ana", "", "Gil" gives "Ana  Gil"
            ' with two inner spaces. The organism row is inserted before the person row is deleted
            ' and the entity's type is changed, and Id_Entidad stays the same.
            Ejecutar(Comando("INSERT INTO DATOS_ENTIDADES_Organismos (Id_Entidad, Nombre, Ultima_Modificacion_Usuario, Ultima_Modificacion_Fecha) VALUES ({0}, {1}, {2}, {3})", _
                             iIdEntidad, (dRow(CAMPO_NOMBRE).ToString() & " " & dRow(CAMPO_APELLIDO1).ToString() & " " & dRow(CAMPO_APELLIDO2).ToString()).Trim(), sUsuario, Now), _
                     Comando("DELETE FROM DATOS_ENTIDADES_Personas WHERE Id_Entidad = {0}", iIdEntidad), _
                     Comando("UPDATE DATOS_ENTIDADES_Entidades SET Id_Tipo_Entidad = {0}, Ultima_Modificacion_Usuario = {1}, Ultima_Modificacion_Fecha = {2} WHERE Id_Entidad = {3}", _
                             CInt(SolteVan.ComponentesDeServidor.Constantes.TiposEntidades.Organismo), sUsuario, Now, iIdEntidad))
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex, iIdEntidad)
            Throw New LogSavedException
        End Try
    End Sub
#End Region
End Class
