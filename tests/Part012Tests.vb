Imports Generic.Databases
Imports Generic.Log
Imports SolteVan.ComponentesDeServidor.Arquitectos

''' <summary>
''' 012 SolteVan.ComponentesDeServidor.Arquitectos on the database stand-in: Arquitecto registers a
''' member (entity, member row, statuses, default attributes) in one transaction and reads it back.
''' </summary>
Public Class Part012Tests

    ''' <summary>
    ''' There are two default attributes, in scopes 1 and 2, and a new member should get one row per
    ''' attribute.
    ''' </summary>
    Private Shared Function NuevaBase() As DBProvider
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        StandInDatabase.Run(oDatabase,
            "INSERT INTO TIPOS_ARQ_Atributos (Id_Ambito, Id_Atributo, Valor_Defecto) VALUES (1, 1, 'S');" & vbLf &
            "INSERT INTO TIPOS_ARQ_Atributos (Id_Ambito, Id_Atributo, Valor_Defecto) VALUES (2, 3, 'N');" & vbLf)
        Return oDatabase
    End Function

    ''' <summary>
    ''' Only the member number and the NIF vary. The return value is the new entity id, which the
    ''' tests compare against the lookup by member number.
    ''' </summary>
    Private Shared Function Alta(ByVal oArquitecto As Arquitecto, ByVal iIdColegiado As Integer, ByVal sNif As String) As Integer
        Return oArquitecto.InsertColegiado(iIdColegiado, 1, sNif, "", 1, 5, New Date(2001, 3, 1), "", Nothing, "", 1, False, True,
                                           "Ana", "Pereira", "Souto", New Date(1970, 5, 1), "M", False, True, False, 0, "prueba")
    End Function

    ''' <summary>
    ''' Converts the scalar with CInt, so it suits counts and single integer values alike.
    ''' </summary>
    Private Shared Function Contar(ByVal oDatabase As DBProvider, ByVal sQuery As String) As Integer
        Using dbCmd As IDbCommand = oDatabase.NewCommand(sQuery)
            Return CInt(oDatabase.GetScalarFromQuery(dbCmd))
        End Using
    End Function

    ''' <summary>
    ''' Registers member 1234, then checks the lookups, the status, the default attributes and the
    ''' NIF history.
    ''' </summary>
    <Test>
    Public Sub ColegiadoDadoDeAltaSeLee()
        Dim oDatabase As DBProvider = NuevaBase()
        Dim oArquitecto As New Arquitecto()

        Dim iIdEntidad As Integer = Alta(oArquitecto, 1234, "32000111K")

        Check.IsTrue(oArquitecto.ExisteColegiado(1234), "member exists")
        Check.AreEqual(iIdEntidad, oArquitecto.GetIdEntidadFromIdColegiado(1234), "entity of the member")
        Check.AreEqual(1, oArquitecto.DameTipoColegiado(1234), "type: architect")
        ' This reads a status id, not a count: the new member's Id_Estatus_Habilitado must be 2.
        Check.AreEqual(2, Contar(oDatabase, "SELECT Id_Estatus_Habilitado FROM ARQ_Estatus_Habilitado WHERE Id_Colegiado = 1234"), "habilitado")
        ' Two rows are expected, one for each default attribute seeded by NuevaBase.
        Check.AreEqual(2, Contar(oDatabase, "SELECT COUNT(*) FROM ARQ_Atributos WHERE Id_Colegiado = 1234"), "default attributes")
        Check.AreEqual(1, Contar(oDatabase, "SELECT COUNT(*) FROM HISTO_NIF WHERE Id_Entidad = " & iIdEntidad), "NIF history outside the studio")
        Check.IsTrue(Not oArquitecto.ExisteColegiado(1235), "unknown member")
    End Sub

    ''' <summary>A member number already taken: the whole registration is undone, entity included.</summary>
    <Test>
    Public Sub ColegiadoRepetidoNoDejaNada()
        Dim oDatabase As DBProvider = NuevaBase()
        Dim oArquitecto As New Arquitecto()
        Alta(oArquitecto, 1234, "32000111K")

        ' The second registration reuses number 1234 with a new NIF, and the failure surfaces as a
        ' LogSavedException.
        Check.Throws(Of LogSavedException)(Sub() Alta(oArquitecto, 1234, "32000222L"))

        ' Only the first member's entity is left, and the second NIF appears nowhere, so the
        ' entity insert was undone too.
        Check.AreEqual(1, Contar(oDatabase, "SELECT COUNT(*) FROM DATOS_ENTIDADES_Entidades"), "entities")
        Check.AreEqual(0, Contar(oDatabase, "SELECT COUNT(*) FROM DATOS_ENTIDADES_Entidades WHERE NIF = '32000222L'"), "second entity")
    End Sub

    ''' <summary>The Navision synchronisation of a member changed in the period whose number is above 32767 runs to its end.</summary>
    <Test>
    Public Sub SincroNavisionColegiadoNumeroAlto()
        Dim oDatabase As DBProvider = NuevaBase()
        Dim oArquitecto As New Arquitecto()
        ' 40000 is above 32767, the largest value a 16-bit signed integer can hold.
        Alta(oArquitecto, 40000, "32000111K")
        ' The columns of the members' data that the export reads and the schema leaves out.
        StandInDatabase.Run(oDatabase,
            "ALTER TABLE DATOS_Domicilios ADD Ultima_Modificacion_Fecha datetime NULL;" & vbLf &
            "ALTER TABLE DATOS_Objetos_Domicilios ADD Ultima_Modificacion_Fecha datetime NULL;" & vbLf &
            "ALTER TABLE ARQ_Especialista ADD Ultima_Modificacion_Fecha datetime NULL;" & vbLf &
            "ALTER TABLE DATOS_ENTIDADES_Mail ADD Ultima_Modificacion_Fecha datetime NULL;" & vbLf &
            "ALTER TABLE DATOS_ENTIDADES_Entidades_Mail ADD Ultima_Modificacion_Fecha datetime NULL;" & vbLf &
            "ALTER TABLE DATOS_ENTIDADES_Telefonos ADD Ultima_Modificacion_Fecha datetime NULL;" & vbLf &
            "ALTER TABLE DATOS_ENTIDADES_Entidades_Telefonos ADD Ultima_Modificacion_Fecha datetime NULL;" & vbLf &
            "INSERT INTO ARQ_Colegiados_Ultima_Modificacion (Id_Colegiado, Ultima_Modificacion_Fecha) VALUES (40000, '2014-03-05');" & vbLf)

        ' The modification dated 5 March falls inside the 1 to 10 March window. The test passes as
        ' long as the export ends without an exception.
        oArquitecto.GeneraXmlSincrolCols(New Date(2014, 3, 1), New Date(2014, 3, 10))
    End Sub

End Class
