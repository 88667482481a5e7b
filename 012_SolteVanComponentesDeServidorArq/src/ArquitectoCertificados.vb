Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Databases

''' <summary>
''' The calls of the certificates' renewal screen (SolteVan.EvlaRex.Arquitectos.FormGestionCertificadosRenovacion)
''' and of the client's test screen on the consolidated registry (Form1). No file holds them, so they are
''' written from those callers over the Certificados and Certificados_Renovacion tables and the registry's
''' web service (IXMEVIO.WScscae).
''' </summary>
Partial Public Class Arquitecto

    ''' <summary>
    ''' The certificates to renew: those of the entity (every entity's with -1) whose validity ends within
    ''' iDias days of dtFecha, with the member's number, name and mail (a current one) and the days left, in the table Certificados
    ''' (the new serial number, end date and file are left for the screen to fill); bSoloVisados keeps only
    ''' members' certificates (those who visar). The waiting renewal certificates go in CertificadosRenovacion.
    ''' </summary>
    Public Function GetCertificadosRenovar(ByVal iIdEntidad As Integer, ByVal iDias As Integer, ByVal bSoloVisados As Boolean, ByVal dtFecha As Date) As DataSet
        Dim dSet As New DataSet
        Dim dbCmd As IDbCommand
        Dim dRow As DataRow
        Try
            dbCmd = ComandoCertificados("SELECT c.Id_Colegiado AS id_colegiado, p.Nombre AS Nombre, (SELECT MIN(m.Mail) FROM datos_entidades_entidades_mail em INNER JOIN datos_entidades_mail m ON m.Id_Mail = em.Id_Mail " & _
                "WHERE em.Id_Entidad = ce.Id_Entidad AND em.Fecha_Final IS NULL) AS Mail, e.NIF AS Iden, 0 AS DiasParaCaducidad, " & _
                "ce.Id_Certificado, ce.Id_Entidad, ce.NombreContenedor, ce.Numero_Serie, ce.Id_Autoridad_Certificacion, ce.Fecha_Inicio_Validez, ce.Fecha_Fin_Validez, " & _
                "ce.Id_Tipo_Uso_Certificado, ce.Ruta_Certificado, ce.Ultima_Modificacion_Fecha, ce.Ultima_Modificacion_Usuario, " & _
                "'' AS numeroserienuevo, ce.Fecha_Fin_Validez AS fechafinnueva, '' AS ruta_certificado_nuevo, ce.Ruta_Certificado AS Cer, '' AS Pfx " & _
                "FROM Certificados ce INNER JOIN DATOS_ENTIDADES_Entidades e ON e.Id_Entidad = ce.Id_Entidad " & _
                "LEFT JOIN DATOS_ENTIDADES_Personas p ON p.Id_Entidad = ce.Id_Entidad " & _
                If(bSoloVisados, "INNER", "LEFT") & " JOIN ARQ_Colegiados c ON c.Id_Entidad = ce.Id_Entidad " & _
                "WHERE (@IdEntidad = -1 OR ce.Id_Entidad = @IdEntidad) AND ce.Fecha_Fin_Validez <= @Limite ORDER BY ce.Fecha_Fin_Validez", _
                "@IdEntidad", iIdEntidad, "@Limite", dtFecha.AddDays(iDias))
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, "Certificados")
            dSet.Tables("Certificados").Columns("DiasParaCaducidad").ReadOnly = False
            For Each dRow In dSet.Tables("Certificados").Rows
                dRow("DiasParaCaducidad") = CInt(Math.Floor((CDate(dRow("Fecha_Fin_Validez")) - dtFecha).TotalDays))
            Next
            dSet.Tables("Certificados").AcceptChanges()

            dbCmd = ComandoCertificados("SELECT p.Nombre AS Nombre, r.Id_Entidad, r.NombreContenedor, r.Numero_Serie, r.Id_Autoridad_Certificacion, r.Fecha_Inicio_Validez, " & _
                "r.Fecha_Fin_Validez, r.Id_Tipo_Uso_Certificado, r.Ruta_Certificado, r.Password, r.Ultima_Modificacion_Fecha, r.Ultima_Modificacion_Usuario " & _
                "FROM Certificados_Renovacion r LEFT JOIN DATOS_ENTIDADES_Personas p ON p.Id_Entidad = r.Id_Entidad " & _
                "WHERE (@IdEntidad = -1 OR r.Id_Entidad = @IdEntidad)", "@IdEntidad", iIdEntidad)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, "CertificadosRenovacion")
            Return dSet
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, iIdEntidad, iDias)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Records a renewal: the certificate iIdCertificado (serial sNumeroSerie) ends at dtFechaRenovacion and a
    ''' new one, numbered after the highest, takes the new serial number from dtFechaAlta for two years, with
    ''' its container and .cer file. Returns 1, or -1 when the old certificate is not found or the new serial
    ''' number is already held.
    ''' </summary>
    Public Function ActualizarCertificadosRenovar(ByVal iIdCertificado As Integer, ByVal sNumeroSerie As String, ByVal sNumeroSerieNuevo As String, _
            ByVal iIdColegiado As Integer, ByVal dtFechaRenovacion As Date, ByVal dtFechaAlta As Date, ByVal iIdEntidad As Integer, _
            ByVal sArchivoCer As String, ByVal sContenedor As String, ByVal sUsuario As String, ByVal dtFechaModificacion As Date) As Integer
        Dim dbTrans As IDbTransaction = Nothing
        Dim dbCon As IDbConnection = Nothing
        Dim dSet As New DataSet
        Dim dbCmd As IDbCommand
        Dim rAnterior As DataRow
        Try
            Database.Item("DBCentral").GetDataSetFromQuery(ComandoCertificados("SELECT Id_Autoridad_Certificacion, Id_Tipo_Uso_Certificado FROM Certificados " & _
                "WHERE Id_Certificado = @Id AND Numero_Serie = @Serie", "@Id", iIdCertificado, "@Serie", sNumeroSerie), dSet, "Anterior")
            If dSet.Tables("Anterior").Rows.Count = 0 OrElse _
               CInt(Database.Item("DBCentral").GetScalarFromQuery(ComandoCertificados("SELECT COUNT(*) FROM Certificados WHERE Numero_Serie = @Serie", "@Serie", sNumeroSerieNuevo))) > 0 Then
                Return -1
            End If
            rAnterior = dSet.Tables("Anterior").Rows(0)

            dbTrans = Database.Item("DBCentral").OpenTransaction()
            dbCon = dbTrans.Connection
            dbCmd = ComandoCertificados("UPDATE Certificados SET Fecha_Fin_Validez = @Fin, Ultima_Modificacion_Fecha = @Fecha, Ultima_Modificacion_Usuario = @Usuario " & _
                "WHERE Id_Certificado = @Id", "@Fin", dtFechaRenovacion, "@Fecha", dtFechaModificacion, "@Usuario", sUsuario, "@Id", iIdCertificado)
            dbCmd.Connection = dbCon
            dbCmd.Transaction = dbTrans
            dbCmd.ExecuteNonQuery()
            dbCmd = ComandoCertificados("INSERT INTO Certificados (Id_Certificado, Id_Entidad, NombreContenedor, Numero_Serie, Id_Autoridad_Certificacion, Fecha_Inicio_Validez, " & _
                "Fecha_Fin_Validez, Id_Tipo_Uso_Certificado, Ruta_Certificado, Ultima_Modificacion_Fecha, Ultima_Modificacion_Usuario) " & _
                "SELECT COALESCE(MAX(Id_Certificado), 0) + 1, @Entidad, @Contenedor, @Serie, @Autoridad, @Inicio, @Fin, @Uso, @Ruta, @Fecha, @Usuario FROM Certificados", _
                "@Entidad", iIdEntidad, "@Contenedor", sContenedor, "@Serie", sNumeroSerieNuevo, "@Autoridad", rAnterior("Id_Autoridad_Certificacion"), _
                "@Inicio", dtFechaAlta, "@Fin", dtFechaAlta.AddYears(2), "@Uso", rAnterior("Id_Tipo_Uso_Certificado"), "@Ruta", sArchivoCer, _
                "@Fecha", dtFechaModificacion, "@Usuario", sUsuario)
            dbCmd.Connection = dbCon
            dbCmd.Transaction = dbTrans
            dbCmd.ExecuteNonQuery()
            dbTrans.Commit()
            Return 1
        Catch ex As LogSavedException
            If dbTrans IsNot Nothing Then dbTrans.Rollback()
            Throw ex
        Catch ex As Exception
            If dbTrans IsNot Nothing Then dbTrans.Rollback()
            LogServer.SaveErrorInLogFile(ex, iIdCertificado, iIdColegiado)
            Throw New LogSavedException()
        Finally
            Database.Item("DBCentral").CloseTransaction(dbTrans)
            Database.Item("DBCentral").CloseConnection(dbCon)
        End Try
    End Function

    ''' <summary>True when the consolidated registry of habilitated architects holds this NIF.</summary>
    Public Function bEsColegiadoCSAE(ByVal sNif As String) As Boolean
        Try
            Return New IXMEVIO.WScscae().EsArquitectoHabilitado(sNif)
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, sNif)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Registers as a new member (a person, habilitated) the architect the consolidated registry holds with
    ''' this NIF, with the name the registry gives (its Nombre, Apellido1 and Apellido2 columns). False when
    ''' the registry does not hold it.
    ''' </summary>
    Public Function InsertaColegiadoPersonaDeRegistroDeArquitectoHabilitado(ByVal sNif As String, ByVal sUsuario As String) As Boolean
        Dim dSet As DataSet
        Dim rDatos As DataRow
        Try
            If Not bEsColegiadoCSAE(sNif) Then Return False
            dSet = New IXMEVIO.WScscae().DameDatosDeRegistroDeArquitectoHabilitado(sNif)
            If dSet Is Nothing OrElse dSet.Tables.Count = 0 OrElse dSet.Tables(0).Rows.Count = 0 Then Return False
            rDatos = dSet.Tables(0).Rows(0)
            InsertColegiado(GetNextNumeroColegiado(), CInt(Constantes.TiposEntidades.Personas), sNif, "", CInt(Constantes.TiposColegiados.Arquitectos), _
                -1, Now, "", Nothing, "", -1, False, True, DatoDeRegistro(rDatos, "Nombre"), DatoDeRegistro(rDatos, "Apellido1"), DatoDeRegistro(rDatos, "Apellido2"), _
                Nothing, "", False, True, False, -1, sUsuario)
            Return True
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, sNif)
            Throw New LogSavedException()
        End Try
    End Function

    Private Shared Function DatoDeRegistro(ByVal rDatos As DataRow, ByVal sColumna As String) As String
        If Not rDatos.Table.Columns.Contains(sColumna) OrElse IsDBNull(rDatos(sColumna)) Then Return ""
        Return CStr(rDatos(sColumna))
    End Function

    ''' <summary>A DBCentral command with its parameters given as name, value pairs.</summary>
    Private Shared Function ComandoCertificados(ByVal sSql As String, ByVal ParamArray aoNombresYValores() As Object) As IDbCommand
        Dim dbCmd As IDbCommand = Database.Item("DBCentral").NewCommand(sSql)
        Dim dbParam As IDbDataParameter
        Dim i As Integer
        For i = 0 To aoNombresYValores.Length - 2 Step 2
            dbParam = dbCmd.CreateParameter()
            dbParam.ParameterName = CStr(aoNombresYValores(i))
            dbParam.Value = If(aoNombresYValores(i + 1) Is Nothing, DBNull.Value, aoNombresYValores(i + 1))
            dbCmd.Parameters.Add(dbParam)
        Next
        Return dbCmd
    End Function

End Class
