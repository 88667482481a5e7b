' Reads and saves encargantes and professionals, which may be either persons or organisms. It
' merges duplicate entities into one and counts an encargante's other works in the same
' municipality. GetEncargante fills several named tables, and InsertEncargante writes back what
' the form returns in them. GuardarEntidad does the writing: it saves the entity through Persona
' or Organismo, then its addresses, phones and mails through Entidad. InsertEncargante then adds
' the Encargantes and Documentos_Encargantes rows and can split the share evenly. Public methods
' log unexpected errors and rethrow them as LogSavedException.
Imports Generic.Log
Imports Generic.Databases
Imports Generic.Databases.Transactions
Imports Generic
Imports Generic.ServiceComponents

Public Class Encargante : Inherits MarshalByRefObject

#Region "Constantes"

    ''' <summary>
    ''' Names of the DataTables inside the ficha datasets, public so that callers can look up the
    ''' same tables.
    ''' </summary>
    Public Const TABLA_DATOS_BASICOS As String = "DatosBasicos"
    Public Const TABLA_DATOS_PORCENTAJE As String = "DatosPorcentaje"
    Public Const TABLA_DATOS_DIRECCION As String = "DatosDireccion"
    Public Const TABLA_DATOS_TELEFONO As String = "DatosTelefono"
    Public Const TABLA_DATOS_EMAIL As String = "DatosEmail"
    Public Const TABLA_EXPEDIENTES_EN_CONCELLO As String = "Expedientes_En_Concello"
    Public Const TABLA_REPRESENTANTE As String = "Representante"
    Public Const TABLA_DIRECCIONES_EXPEDIENTE As String = "Direcciones"
    Public Const TABLA_DATOS_ENTIDADES_DELEGADAS As String = "EntidadesDelegadas"
    Public Const TABLA_DATOS_ENTIDAD_PADRE As String = "EntidadPadre"
    Public Const TABLA_PROFESIONALES As String = "DatosProfesionales"
    Public Const TABLA_ENCARGANTES_EXPEDIENTE As String = "Encargantes"


    ''' <summary>
    ''' Column names for the ficha rows. DataRow lookups by name ignore case here, so "nif" also
    ''' finds the Nif column that the queries return.
    ''' </summary>
    Public Const ID_ENTIDAD As String = "Id_entidad"
    Public Const ID_TIPO_PROFESIONAL As String = "Id_Tipo_Profesional"
    Public Const NUM_COLEGIADO As String = "Id_Colegiado"
    Public Const ID_TIPO_ENTIDAD As String = "Id_tipo_entidad"
    Public Const ID_TIPO_ORGANISMO As String = "Id_tipo_organismo"
    Public Const NIF As String = "nif"
    Public Const NOMBRE As String = "nombre"
    Public Const APELLIDO1 As String = "apellido1"
    Public Const APELLIDO2 As String = "apellido2"
    Public Const FECHA_NACIMIENTO As String = "fecha_nacimiento"
    Public Const OBSERVACIONES As String = "observaciones"
    Public Const SEXO As String = "sexo"
    Public Const ES_ARQUITECTO As String = "esArquitecto"
    Public Const ES_EMPLEADO As String = "esEmpleado"
    Public Const ES_ENCARGANTE As String = "esEncargante"
    Public Const ID_ENTIDAD_PADRE As String = "Id_entidad_Padre"
    Public Const PORCENTAJE As String = "porcentaje"
    Public Const PORCENTAJE_EQUITATIVO As String = "porcentajeEquitativo"

    Public Const ID_DOMICILIO As String = "id_domicilio"
    Public Const ID_TIPO_DOMICILIO As String = "id_tipo_domicilio"
    Public Const CALLE As String = "calle"
    Public Const NUMERO As String = "numero"
    Public Const PISO As String = "piso"
    Public Const CODIGO_POSTAL As String = "codigopostal"
    Public Const MUNICIPIO As String = "municipio"

    Public Const ID_TELEFONO As String = "id_telefono"
    Public Const ID_TIPO_TELEFONO As String = "id_tipo_telefono"
    Public Const TELEFONO As String = "telefono"

    Public Const ID_MAIL As String = "id_mail"
    Public Const ID_TIPO_MAIL As String = "id_tipo_mail"
    Public Const MAIL As String = "mail"

    Public Const FIRMA As String = "Firma"

    Public Const ES_REPRESENTANTE As String = "EsRepresentante"
    Public Const ID_ENCARGANTE_EXISTENTE_EN_DOCUMENTO_A_REPRESENTAR As String = "id_Encargante_Existente_En_Documento"

    Public Const ID_LOCALIDAD_PREDEFINIDA As Integer = 50000
#End Region

#Region "Fichas"
    ''' <summary>True when the entity stands as encargante of some document (Documentos_Encargantes).</summary>
    Public Function ExisteEntidadComoEncarganteDeDocsVisados(ByVal iIdEntidad As Integer) As Boolean
        Try
            Return CInt(Escalar("SELECT COUNT(*) FROM Documentos_Encargantes WHERE Id_Encargante = {0}", iIdEntidad)) > 0
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex, iIdEntidad)
            Throw New LogSavedException
        End Try
    End Function
#End Region
#Region "Fichas de encargante y profesional"
    ''' <summary>
    ''' The encargante as its ficha shows it: DatosBasicos, DatosPorcentaje, DatosDireccion, DatosTelefono,
    ''' DatosEmail, EntidadPadre and EntidadesDelegadas (the form reads the current address, phone and mail).
    ''' </summary>
    Public Function GetEncargante(ByVal iIdEntidad As Integer, ByVal iTipoOrganismo As Integer, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet
        Dim dSet As New DataSet
        Try
            ' The LEFT JOINs give one row whether the entity is a person, an organism or neither.
            ' COALESCE takes the person's name and falls back to the organism's.
            ' id_colegiado_actual is always NULL, and id_tipo is NULL when the entity is not an
            ' encargante.
            Leer(dSet, TABLA_DATOS_BASICOS, "SELECT e.Id_Entidad, e.Id_Tipo_Entidad, e.NIF AS Nif, e.Observaciones, COALESCE(p.Nombre, o.Nombre) AS Nombre, p.Apellido1, p.Apellido2, " & _
                 "p.Fecha_Nacimiento, p.Sexo, p.EsEmpleado, p.EsArquitecto, p.EsEncargante, o.Id_Tipo_Organismo, NULL AS id_colegiado_actual, en.id_tipo " & _
                 "FROM DATOS_ENTIDADES_Entidades e LEFT JOIN DATOS_ENTIDADES_Personas p ON p.Id_Entidad = e.Id_Entidad " & _
                 "LEFT JOIN DATOS_ENTIDADES_Organismos o ON o.Id_Entidad = e.Id_Entidad LEFT JOIN Encargantes en ON en.id_encargante = e.Id_Entidad WHERE e.Id_Entidad = {0}", iIdEntidad)
            ' The result is empty when the entity is not yet an encargante of that document.
            Leer(dSet, TABLA_DATOS_PORCENTAJE, "SELECT Porcentaje FROM Documentos_Encargantes WHERE Id_Expediente = {0} AND Id_Documento = {1} AND Id_Encargante = {2}", iIdExpediente, iIdDocumento, iIdEntidad)
            ' Only the current addresses are read (Fecha_Final IS NULL). Region and country come
            ' from climbing the geographic areas: the municipality's parent is the province, the
            ' province's parent is the region, and the region's parent is the country.
            Leer(dSet, TABLA_DATOS_DIRECCION, "SELECT d.id_domicilio AS Id_domicilio, od.Id_Tipo_Domicilio AS TipoDomicilio, d.calle AS Calle, d.numero AS Numero, d.piso AS Piso, " & _
                 "d.codigo_postal AS CP, r.Id_Padre_Area AS Pais, p.Id_Padre_Area AS Region, m.Id_Padre_Area AS Provincia, d.id_municipio AS Municipio FROM (((DATOS_Domicilios d " & _
                 "INNER JOIN DATOS_Objetos_Domicilios od ON od.id_domicilio = d.id_domicilio) LEFT JOIN Tipos_Areas_Geograficas m ON m.Id_Area = d.id_municipio) " & _
                 "LEFT JOIN Tipos_Areas_Geograficas p ON p.Id_Area = m.Id_Padre_Area) LEFT JOIN Tipos_Areas_Geograficas r ON r.Id_Area = p.Id_Padre_Area WHERE od.id_objeto_con_domicilio = {0} AND od.Fecha_Final IS NULL", iIdEntidad)
            ' Only phones whose link is still open are read; mails below follow the same rule.
            Leer(dSet, TABLA_DATOS_TELEFONO, "SELECT t.id_telefono AS Id_telefono, et.id_tipo_telefono AS Id_Tipo_Telefono, t.telefono AS Telefono FROM datos_entidades_telefonos t " & _
                 "INNER JOIN datos_entidades_entidades_telefonos et ON et.ID_TELEFONO = t.id_telefono WHERE et.id_entidad = {0} AND et.fecha_final IS NULL", iIdEntidad)
            Leer(dSet, TABLA_DATOS_EMAIL, "SELECT m.id_mail AS Id_mail, em.id_tipo_mail AS Id_Tipo_Mail, m.mail AS Mail FROM datos_entidades_mail m " & _
                 "INNER JOIN datos_entidades_entidades_mail em ON em.ID_MAIL = m.id_mail WHERE em.id_entidad = {0} AND em.fecha_final IS NULL", iIdEntidad)
            Leer(dSet, TABLA_DATOS_ENTIDAD_PADRE, "SELECT id_entidad_padre AS Id_entidad_Padre FROM datos_entidades_delegadas WHERE id_entidad = {0}", iIdEntidad)
            ' The table is copied because a DataTable can belong to only one DataSet. If the other
            ' dataset has no such table, none is added.
            Dim dSetDelegadas As DataSet = New SolteVan.ComponentesDeServidor.Entidad().GetEntidadesDelegadasSinPadreEntidad(iIdEntidad)
            If dSetDelegadas.Tables.Contains(TABLA_DATOS_ENTIDADES_DELEGADAS) Then dSet.Tables.Add(dSetDelegadas.Tables(TABLA_DATOS_ENTIDADES_DELEGADAS).Copy())
            Return dSet
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex, iIdEntidad, iIdExpediente, iIdDocumento)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>The professional as its ficha shows it; the same tables as an encargante's.</summary>
    Public Function GetProfesional(ByVal iIdEntidad As Integer, ByVal iTipoOrganismo As Integer, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet
        ' iTipoOrganismo, the expediente and the document are passed on unchanged, so a
        ' professional's ficha has exactly the same tables as an encargante's.
        Return GetEncargante(iIdEntidad, iTipoOrganismo, iIdExpediente, iIdDocumento)
    End Function

    ''' <summary>
    ''' Saves the encargante of the ficha (DatosBasicos and its address, phone and mail): a new entity, or
    ''' the one whose Id_entidad the row holds, marks it as encargante and adds it to the document with its share.
    ''' Returns its Id_Entidad.
    ''' </summary>
    Public Function InsertEncargante(ByVal dSet As DataSet, ByVal bEsNuevo As Boolean, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sUsuario As String) As Integer
        Dim iIdEntidad As Integer
        Try
            ' The entity is saved first, because the Encargantes and document rows need its id.
            iIdEntidad = GuardarEntidad(dSet, bEsNuevo, sUsuario)
            ' The Encargantes row is added only once; for an entity that is already an encargante,
            ' its stored id_tipo is left as it is.
            If CInt(Escalar("SELECT COUNT(*) FROM Encargantes WHERE id_encargante = {0}", iIdEntidad)) = 0 Then
                ' DatosBasicos' Id_tipo_entidad holds the encargante's kind (the form's type tree), which Encargantes keeps as id_tipo.
                Ejecutar(Comando("INSERT INTO Encargantes (id_encargante, id_tipo, ultima_modificacion_usuario, ultima_modificacion_fecha) VALUES ({0}, {1}, {2}, {3})", iIdEntidad, dSet.Tables(TABLA_DATOS_BASICOS).Rows(0)(ID_TIPO_ENTIDAD), sUsuario, Now))
            End If
            ' The document link is added only when it is missing, so saving an existing encargante
            ' again does not change its Porcentaje unless the share is equitable.
            If CInt(Escalar("SELECT COUNT(*) FROM Documentos_Encargantes WHERE Id_Expediente = {0} AND Id_Documento = {1} AND Id_Encargante = {2}", iIdExpediente, iIdDocumento, iIdEntidad)) = 0 Then
                Ejecutar(Comando("INSERT INTO Documentos_Encargantes (Id_Expediente, Id_Documento, Id_Encargante, Porcentaje, Ultima_Modificacion_Usuario, Ultima_Modificacion_Fecha) VALUES ({0}, {1}, {2}, {3}, {4}, {5})", _
                                 iIdExpediente, iIdDocumento, iIdEntidad, dSet.Tables(TABLA_DATOS_PORCENTAJE).Rows(0)(PORCENTAJE), sUsuario, Now))
            End If
            ' The count is taken after the possible insert, so it includes this encargante. With 4
            ' encargantes each row gets 100 / 4 = 25; with 3 each gets 100 / 3 ≈ 33.33.
            If CBool(dSet.Tables(TABLA_DATOS_PORCENTAJE).Rows(0)(PORCENTAJE_EQUITATIVO)) Then
                ' An equitable share splits the document's 100 % evenly among its encargantes.
                Ejecutar(Comando("UPDATE Documentos_Encargantes SET Porcentaje = {0} WHERE Id_Expediente = {1} AND Id_Documento = {2}", _
                                 100 / CInt(Escalar("SELECT COUNT(*) FROM Documentos_Encargantes WHERE Id_Expediente = {0} AND Id_Documento = {1}", iIdExpediente, iIdDocumento)), iIdExpediente, iIdDocumento))
            End If
            Return iIdEntidad
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex, iIdExpediente, iIdDocumento)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>Saves the professional of the ficha, as InsertEncargante its data; returns its Id_Entidad.</summary>
    Public Function ActualizarProfesional(ByVal dSet As DataSet, ByVal bEsNuevo As Boolean, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sUsuario As String) As Integer
        Try
            ' Only the entity and its contact data are saved; no Encargantes or document row is
            ' touched. The expediente and document ids appear only in the error log.
            Return GuardarEntidad(dSet, bEsNuevo, sUsuario)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex, iIdExpediente, iIdDocumento)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Merges the entities of dTable (column Id_Entidad) into iIdEntidad: their documents and encargante
    ''' rows pass to it and they are deleted; the college keeps each merge for its clients (Entidades_Fusionadas,
    ''' which Enviar/Recibir's DameDatosPreSincro hands out). Returns "0" once done.
    ''' </summary>
    Public Function FusionarEntidades(ByVal iIdEntidad As Integer, ByVal dTable As DataTable, ByVal sUsuario As String) As String
        ' The public form always records each merge in Entidades_Fusionadas.
        Return FusionarEntidades(iIdEntidad, dTable, sUsuario, True)
    End Function

    Private Function FusionarEntidades(ByVal iIdEntidad As Integer, ByVal dTable As DataTable, ByVal sUsuario As String, ByVal bAnotarFusion As Boolean) As String
        Dim oEntidad As New SolteVan.ComponentesDeServidor.Entidad
        Try
            For Each dRow As DataRow In dTable.Rows
                ' Each row must have an Id_entidad that converts to Integer.
                Dim iIdOtra As Integer = CInt(dRow(ID_ENTIDAD))
                ' The target entity is skipped if it appears in the list, so it is never deleted.
                ' For example, target 10 with rows 10, 12 and 15 merges only 12 and 15 into 10.
                If iIdOtra = iIdEntidad Then Continue For
                ' Document links are moved to the target and the merged entity's Encargantes row
                ' is removed before BorrarEntidad deletes the entity itself.
                Ejecutar(Comando("UPDATE Documentos_Encargantes SET Id_Encargante = {0} WHERE Id_Encargante = {1}", iIdEntidad, iIdOtra), _
                         Comando("DELETE FROM Encargantes WHERE id_encargante = {0}", iIdOtra))
                If bAnotarFusion Then
                    ' The user name is cut to its first 50 characters for this row.
                    Ejecutar(Comando("INSERT INTO Entidades_Fusionadas (Id_Entidad_Origen, Id_Entidad_Destino, Ultima_Modificacion_Usuario, Ultima_Modificacion_Fecha) VALUES ({0}, {1}, {2}, {3})", iIdOtra, iIdEntidad, Left(sUsuario, 50), Now))
                End If
                oEntidad.BorrarEntidad(iIdOtra, Nothing)
            Next
            ' The target's audit fields are stamped once, after every merge in the list.
            oEntidad.ActualizaAuditoriaEntidad(iIdEntidad, sUsuario)
            Return "0"
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex, iIdEntidad)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' TorneRa: merges the entities the college merged, each row's id_entidad_origen into its
    ''' id_entidad_destino, as FusionarEntidades does.
    ''' </summary>
    Public Sub FusionarEntidadesTorneRa(ByVal dTable As DataTable, ByVal sUsuario As String)
        Dim dtOrigen As New DataTable
        ' A one-column table shaped like the one FusionarEntidades reads, reused for every row of
        ' dTable.
        dtOrigen.Columns.Add(ID_ENTIDAD, GetType(Integer))
        For Each dRow As DataRow In dTable.Rows
            ' Clearing the table first means each call merges exactly one origin into its own
            ' destination.
            dtOrigen.Rows.Clear()
            dtOrigen.Rows.Add(CInt(dRow("id_entidad_origen")))
            ' False, so these merges are not written to Entidades_Fusionadas a second time.
            FusionarEntidades(CInt(dRow("id_entidad_destino")), dtOrigen, sUsuario, False)
        Next
    End Sub

    ''' <summary>The entity's row of Encargantes (id_encargante, id_tipo, ultima_modificacion_*), in the first table.</summary>
    Public Function GetEntidadEncargante(ByVal iIdEntidad As Integer) As DataSet
        Dim dSet As New DataSet
        Try
            ' The table is empty when the entity is not an encargante.
            Leer(dSet, TABLA_ENCARGANTES_EXPEDIENTE, "SELECT id_encargante, id_tipo, ultima_modificacion_usuario, ultima_modificacion_fecha FROM Encargantes WHERE id_encargante = {0}", iIdEntidad)
            Return dSet
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex, iIdEntidad)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' For each encargante of the expediente (table "ObrasEncarganteMunicipio": Nif_encargante,
    ''' Num_Obras), how many other expedientes it has in the expediente's municipality (the one of the
    ''' expediente's current address). iIdioma is the screen's language; the rows carry no text in it.
    ''' </summary>
    Public Function GetNumeroExpedientesEncarganteEnMunicipio(ByVal iIdExpediente As Integer, ByVal iIdioma As Integer) As DataSet
        Dim dSet As New DataSet
        Try
            ' The de subquery lists the expediente's distinct encargantes. otros holds their
            ' document rows on other expedientes whose current address is in a municipality of
            ' this expediente's current address. The LEFT JOIN makes an encargante with no such
            ' works count 0. Because rows are grouped by NIF, two entities with the same NIF share
            ' one row. The same id fills all three placeholders because each placeholder takes its
            ' own argument.
            Leer(dSet, "ObrasEncarganteMunicipio", "SELECT e.NIF AS Nif_encargante, COUNT(DISTINCT otros.Id_Expediente) AS Num_Obras " & _
                 "FROM (SELECT DISTINCT id_Encargante FROM Documentos_Encargantes WHERE Id_Expediente = {0}) de " & _
                 "INNER JOIN DATOS_ENTIDADES_Entidades e ON e.Id_Entidad = de.id_Encargante " & _
                 "LEFT JOIN (SELECT de2.id_Encargante, de2.Id_Expediente FROM Documentos_Encargantes de2 " & _
                 "INNER JOIN DATOS_Objetos_Domicilios od ON od.id_objeto_con_domicilio = de2.Id_Expediente AND od.Fecha_Final IS NULL " & _
                 "INNER JOIN DATOS_Domicilios d ON d.id_domicilio = od.id_domicilio " & _
                 "WHERE de2.Id_Expediente <> {1} AND d.id_municipio IN (SELECT d1.id_municipio FROM DATOS_Objetos_Domicilios od1 " & _
                 "INNER JOIN DATOS_Domicilios d1 ON d1.id_domicilio = od1.id_domicilio WHERE od1.id_objeto_con_domicilio = {2} AND od1.Fecha_Final IS NULL)) otros " & _
                 "ON otros.id_Encargante = de.id_Encargante GROUP BY e.NIF", iIdExpediente, iIdExpediente, iIdExpediente)
            Return dSet
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex, iIdExpediente, iIdioma)
            Throw New LogSavedException
        End Try
    End Function


    Public Function ExisteEncargante(ByVal iIdEntidad As Integer) As Boolean
        ' Unlike the other public methods, this one has no try/catch, so errors reach the caller
        ' exactly as raised.
        Return CInt(Escalar("SELECT COUNT(*) FROM Encargantes WHERE id_encargante = {0}", iIdEntidad)) > 0
    End Function

    ''' <summary>Marks an entity as encargante of the given type.</summary>
    Public Sub InsertEncargante(ByVal iIdEntidad As Integer, ByVal oIdTipo As Object, ByVal oUsuario As Object)
        Try
            ' This overload does not check for an existing row; the dataset overload of
            ' InsertEncargante checks the count before inserting.
            Ejecutar(Comando("INSERT INTO Encargantes (id_encargante, id_tipo, ultima_modificacion_usuario, ultima_modificacion_fecha) VALUES ({0}, {1}, {2}, {3})", iIdEntidad, oIdTipo, oUsuario, Now))
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex, iIdEntidad)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>The person or organism of DatosBasicos (new, or updated) with its address, phone and mail.</summary>
    Private Function GuardarEntidad(ByVal dSet As DataSet, ByVal bEsNuevo As Boolean, ByVal sUsuario As String) As Integer
        ' The first row of DatosBasicos says which entity is saved and whether it is a person or
        ' an organism.
        Dim dRow As DataRow = dSet.Tables(TABLA_DATOS_BASICOS).Rows(0)
        Dim oEntidad As New SolteVan.ComponentesDeServidor.Entidad
        Dim iIdEntidad As Integer
        ' Entidad's address, phone and mail methods take the audit data as this one-element array
        ' holding the user.
        Dim oAudit() As Object = {sUsuario}
        ' The forms mark a person with an organism type of -1 (Id_tipo_entidad is the encargante's or professional's kind).
        If CInt(dRow(ID_TIPO_ORGANISMO)) = -1 Then
            Dim oPersona As New Persona
            ' A NULL birth date becomes Nothing, which for a Date is its default value.
            Dim dtNacimiento As DateTime = If(IsDBNull(dRow("fecha_nacimiento")), Nothing, CDate(dRow("fecha_nacimiento")))
            If bEsNuevo Then
                ' nif and nombre go through CStr and so must not be NULL. The surnames and
                ' observaciones use ToString, which gives "" for NULL. The True argument marks the
                ' person as encargante.
                iIdEntidad = oPersona.InsertPersona(CStr(dRow("nif")), CStr(dRow("nombre")), dRow("apellido1").ToString(), dRow("apellido2").ToString(), dtNacimiento, _
                                                    If(IsDBNull(dRow("sexo")), Nothing, CStr(dRow("sexo"))), CBool(dRow("esEmpleado")), CBool(dRow("esArquitecto")), True, dRow("observaciones").ToString(), sUsuario)
            Else
                ' On update, the row must carry the existing Id_entidad.
                iIdEntidad = CInt(dRow("Id_entidad"))
                oPersona.UpdatePersona(iIdEntidad, CStr(dRow("nif")), CStr(dRow("nombre")), dRow("apellido1").ToString(), dRow("apellido2").ToString(), dtNacimiento, _
                                       If(IsDBNull(dRow("sexo")), Nothing, CStr(dRow("sexo"))), CBool(dRow("esEmpleado")), CBool(dRow("esArquitecto")), True, dRow("observaciones").ToString(), sUsuario)
            End If
        Else
            ' A single-row table with the four columns that Organismo.Insertar and
            ' Organismo.Actualizar read is built from the ficha row.
            Dim dtOrganismo As New DataTable
            For Each sColumna As String In New String() {"Nif", "Observaciones", "Nombre", "Id_Tipo_Organismo"}
                dtOrganismo.Columns.Add(sColumna)
            Next
            dtOrganismo.Rows.Add(dRow("nif"), dRow("observaciones"), dRow("nombre"), dRow("Id_tipo_organismo"))
            If bEsNuevo Then
                ' The organism is inserted without any extra commands of its own.
                iIdEntidad = Organismo.Insertar(dtOrganismo.Rows(0), sUsuario)
            Else
                iIdEntidad = CInt(dRow("Id_entidad"))
                Organismo.Actualizar(iIdEntidad, dtOrganismo.Rows(0), sUsuario)
            End If
        End If
        ' Every address gets the predefined town 50000 (FormDireccionesCode.ID_LOCALIDAD_PREDEFINIDA), which the address lists join.
        For Each dDir As DataRow In dSet.Tables(TABLA_DATOS_DIRECCION).Rows
            ' Rows with an empty street are skipped entirely: they are neither saved nor removed.
            If IsDBNull(dDir("calle")) OrElse CStr(dDir("calle")) = "" Then Continue For
            ' A row is inserted when the entity is new or when the row has no id (NULL or 0);
            ' otherwise the existing address with that id is updated.
            If bEsNuevo OrElse IsDBNull(dDir("id_domicilio")) OrElse CInt(dDir("id_domicilio")) = 0 Then
                oEntidad.InsertDomicilio(iIdEntidad, CInt(dDir("id_tipo_domicilio")), False, Now, CStr(dDir("calle")), dDir("numero").ToString(), dDir("piso").ToString(), _
                                         dDir("codigopostal").ToString(), CInt(dDir("municipio")), New Number(50000), oAudit)
            Else
                oEntidad.UpdateDomicilio(CInt(dDir("id_domicilio")), iIdEntidad, CInt(dDir("id_tipo_domicilio")), CStr(dDir("calle")), dDir("numero").ToString(), dDir("piso").ToString(), _
                                         dDir("codigopostal").ToString(), CInt(dDir("municipio")), New Number(50000), False, oAudit, Nothing)
            End If
        Next
        For Each dTel As DataRow In dSet.Tables(TABLA_DATOS_TELEFONO).Rows
            ' Phones follow the same rules as addresses: an empty number is skipped, and a missing
            ' or 0 id means insert.
            If IsDBNull(dTel("telefono")) OrElse CStr(dTel("telefono")) = "" Then Continue For
            If bEsNuevo OrElse IsDBNull(dTel("id_telefono")) OrElse CInt(dTel("id_telefono")) = 0 Then
                oEntidad.InsertTelefono(Nothing, iIdEntidad, CInt(dTel("id_tipo_telefono")), CStr(dTel("telefono")), False, oAudit)
            Else
                oEntidad.UpdateTelefono(Nothing, CInt(dTel("id_telefono")), iIdEntidad, CInt(dTel("id_tipo_telefono")), CStr(dTel("telefono")), False, oAudit)
            End If
        Next
        For Each dMail As DataRow In dSet.Tables(TABLA_DATOS_EMAIL).Rows
            ' Mails follow the same rules: an empty address is skipped, and a missing or 0 id
            ' means insert.
            If IsDBNull(dMail("mail")) OrElse CStr(dMail("mail")) = "" Then Continue For
            If bEsNuevo OrElse IsDBNull(dMail("id_mail")) OrElse CInt(dMail("id_mail")) = 0 Then
                oEntidad.InsertMail(Nothing, iIdEntidad, CInt(dMail("id_tipo_mail")), CStr(dMail("mail")), False, oAudit)
            Else
                oEntidad.UpdateMail(Nothing, CInt(dMail("id_mail")), iIdEntidad, CInt(dMail("id_tipo_mail")), CStr(dMail("mail")), False, oAudit)
            End If
        Next
        Return iIdEntidad
    End Function
#End Region
End Class
