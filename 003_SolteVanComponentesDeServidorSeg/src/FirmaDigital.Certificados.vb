Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Databases

''' <summary>
''' The members' certificates as the certificates screen (SolteVan.EvlaRex.Arquitectos.FormGestionCertificados)
''' keeps them: those issued (Certificados) and the one waiting to replace them (Certificados_Renovacion),
''' read, saved from the screen's tables and turned into an issued certificate on renewal.
''' Written from that screen's calls and columns.
''' </summary>
Partial Public Class FirmaDigital

    Private Const TABLA_CERTIFICADOS_RENOVACION As String = "Certificados_Renovacion"
    Private Shared ReadOnly COLUMNAS_CERTIFICADOS() As String = {"Id_Certificado", "Id_Entidad", "NombreContenedor", "Numero_Serie", "Id_Autoridad_Certificacion", _
        "Fecha_Inicio_Validez", "Fecha_Fin_Validez", "Id_Tipo_Uso_Certificado", "Ruta_Certificado", "Ultima_Modificacion_Fecha", "Ultima_Modificacion_Usuario"}
    Private Shared ReadOnly COLUMNAS_RENOVACION() As String = {"Id_Entidad", "NombreContenedor", "Numero_Serie", "Id_Autoridad_Certificacion", _
        "Fecha_Inicio_Validez", "Fecha_Fin_Validez", "Id_Tipo_Uso_Certificado", "Ruta_Certificado", "Password", "Ultima_Modificacion_Fecha", "Ultima_Modificacion_Usuario"}

    ''' <summary>
    ''' The entity's certificates (every entity's with -1), only those still valid when bVigentes, in the
    ''' table Certificados; its renewal certificate in CertificadosRenovacion; and the highest certificate
    ''' id in Id_Certificado (0 with none), from which the screen numbers a new one.
    ''' </summary>
    Public Function DameCertificados(ByVal iIdEntidad As Integer, ByVal bVigentes As Boolean) As DataSet
        Dim dSet As New DataSet
        Dim sFiltro As String = " WHERE (@IdEntidad = -1 OR Id_Entidad = @IdEntidadFiltro)"
        Try
            Database.Item("DBCentral").GetDataSetFromQuery(ComandoCertificados("SELECT " & String.Join(", ", COLUMNAS_CERTIFICADOS) & _
                ", 0 AS ExisteCer, Ruta_Certificado AS Cer FROM " & TABLA_CERTIFICADOS & sFiltro & _
                If(bVigentes, " AND Fecha_Fin_Validez >= @Ahora", "") & " ORDER BY Id_Certificado", "@IdEntidad", iIdEntidad, "@IdEntidadFiltro", iIdEntidad, "@Ahora", Now), dSet, "Certificados")
            Database.Item("DBCentral").GetDataSetFromQuery(ComandoCertificados("SELECT " & String.Join(", ", COLUMNAS_RENOVACION) & _
                ", 0 AS Existepfx, Ruta_Certificado AS pfx FROM " & TABLA_CERTIFICADOS_RENOVACION & sFiltro, "@IdEntidad", iIdEntidad, "@IdEntidadFiltro", iIdEntidad), dSet, "CertificadosRenovacion")
            Database.Item("DBCentral").GetDataSetFromQuery(ComandoCertificados("SELECT COALESCE(MAX(Id_Certificado), 0) AS Id_Certificado FROM " & TABLA_CERTIFICADOS), dSet, "Id_Certificado")
            Return dSet
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, iIdEntidad)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>Saves the screen's certificates: new rows are inserted, changed ones updated and removed ones deleted, by Id_Certificado.</summary>
    Public Sub ActualizaCertificados(ByVal dTable As DataTable, ByVal sUsuario As String)
        GuardarFilas(dTable, TABLA_CERTIFICADOS, COLUMNAS_CERTIFICADOS, "Id_Certificado", sUsuario)
    End Sub

    ''' <summary>Saves the screen's renewal certificates, by entity, as ActualizaCertificados does.</summary>
    Public Sub ActualizaCertificadosRenovacion(ByVal dTable As DataTable, ByVal sUsuario As String)
        GuardarFilas(dTable, TABLA_CERTIFICADOS_RENOVACION, COLUMNAS_RENOVACION, "Id_Entidad", sUsuario)
    End Sub

    ''' <summary>
    ''' Issues the entity's renewal certificate: it becomes a new certificate (numbered after the highest)
    ''' and leaves the renewal table, in one transaction. Returns 1, or -1 when the entity has no renewal
    ''' certificate to issue.
    ''' </summary>
    Public Function Renovar(ByVal iIdEntidad As Integer, ByVal sUsuario As String) As Integer
        Dim dSet As DataSet
        Dim dbTrans As IDbTransaction = Nothing
        Dim dbCon As IDbConnection = Nothing
        Dim dbCmd As IDbCommand
        Dim rRenovacion As DataRow
        Dim i As Integer
        Try
            dSet = DameCertificados(iIdEntidad, False)
            If iIdEntidad = -1 OrElse dSet.Tables("CertificadosRenovacion").Rows.Count = 0 Then Return -1
            rRenovacion = dSet.Tables("CertificadosRenovacion").Rows(0)

            dbTrans = Database.Item("DBCentral").OpenTransaction()
            dbCon = dbTrans.Connection
            dbCmd = ComandoCertificados("INSERT INTO " & TABLA_CERTIFICADOS & " (" & String.Join(", ", COLUMNAS_CERTIFICADOS) & ") VALUES (" & ListaParametros(COLUMNAS_CERTIFICADOS.Length) & ")")
            For i = 0 To COLUMNAS_CERTIFICADOS.Length - 1
                Select Case COLUMNAS_CERTIFICADOS(i)
                    Case "Id_Certificado" : AñadirParametro(dbCmd, "@p" & i, CInt(dSet.Tables("Id_Certificado").Rows(0)(0)) + 1)
                    Case "Ultima_Modificacion_Fecha" : AñadirParametro(dbCmd, "@p" & i, Now)
                    Case "Ultima_Modificacion_Usuario" : AñadirParametro(dbCmd, "@p" & i, sUsuario)
                    Case Else : AñadirParametro(dbCmd, "@p" & i, rRenovacion(COLUMNAS_CERTIFICADOS(i)))
                End Select
            Next
            dbCmd.Connection = dbCon
            dbCmd.Transaction = dbTrans
            dbCmd.ExecuteNonQuery()
            dbCmd = ComandoCertificados("DELETE FROM " & TABLA_CERTIFICADOS_RENOVACION & " WHERE Id_Entidad = @IdEntidad", "@IdEntidad", iIdEntidad)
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
            LogServer.SaveErrorInLogFile(ex, iIdEntidad)
            Throw New LogSavedException()
        Finally
            Database.Item("DBCentral").CloseTransaction(dbTrans)
            Database.Item("DBCentral").CloseConnection(dbCon)
        End Try
    End Function

    ''' <summary>
    ''' Writes each added, changed or deleted row of dTable to sTabla (the columns named, keyed by sClave's
    ''' original value), stamping the user and the time, in one transaction.
    ''' </summary>
    Private Sub GuardarFilas(ByVal dTable As DataTable, ByVal sTabla As String, ByVal asColumnas() As String, ByVal sClave As String, ByVal sUsuario As String)
        Dim dbTrans As IDbTransaction = Nothing
        Dim dbCon As IDbConnection = Nothing
        Dim dbCmd As IDbCommand
        Dim dRow As DataRow
        Dim asAsignaciones As New List(Of String)
        Dim i As Integer
        Try
            For i = 0 To asColumnas.Length - 1
                asAsignaciones.Add(asColumnas(i) & " = @p" & i)
            Next
            dbTrans = Database.Item("DBCentral").OpenTransaction()
            dbCon = dbTrans.Connection
            For Each dRow In dTable.Rows
                Select Case dRow.RowState
                    Case DataRowState.Added
                        dbCmd = ComandoCertificados("INSERT INTO " & sTabla & " (" & String.Join(", ", asColumnas) & ") VALUES (" & ListaParametros(asColumnas.Length) & ")")
                    Case DataRowState.Modified
                        dbCmd = ComandoCertificados("UPDATE " & sTabla & " SET " & String.Join(", ", asAsignaciones.ToArray()) & " WHERE " & sClave & " = @Clave", _
                            "@Clave", dRow(sClave, DataRowVersion.Original))
                    Case DataRowState.Deleted
                        dbCmd = ComandoCertificados("DELETE FROM " & sTabla & " WHERE " & sClave & " = @Clave", "@Clave", dRow(sClave, DataRowVersion.Original))
                    Case Else
                        Continue For
                End Select
                If dRow.RowState <> DataRowState.Deleted Then
                    For i = 0 To asColumnas.Length - 1
                        Select Case asColumnas(i)
                            Case "Ultima_Modificacion_Fecha" : AñadirParametro(dbCmd, "@p" & i, Now)
                            Case "Ultima_Modificacion_Usuario" : AñadirParametro(dbCmd, "@p" & i, sUsuario)
                            Case Else : AñadirParametro(dbCmd, "@p" & i, dRow(asColumnas(i)))
                        End Select
                    Next
                End If
                dbCmd.Connection = dbCon
                dbCmd.Transaction = dbTrans
                dbCmd.ExecuteNonQuery()
            Next
            dbTrans.Commit()
        Catch ex As LogSavedException
            If dbTrans IsNot Nothing Then dbTrans.Rollback()
            Throw ex
        Catch ex As Exception
            If dbTrans IsNot Nothing Then dbTrans.Rollback()
            LogServer.SaveErrorInLogFile(ex, sTabla)
            Throw New LogSavedException()
        Finally
            Database.Item("DBCentral").CloseTransaction(dbTrans)
            Database.Item("DBCentral").CloseConnection(dbCon)
        End Try
    End Sub

    ''' <summary>"@p0, @p1, ..." for iCuantos values.</summary>
    Private Shared Function ListaParametros(ByVal iCuantos As Integer) As String
        Dim asNombres(iCuantos - 1) As String
        Dim i As Integer
        For i = 0 To iCuantos - 1
            asNombres(i) = "@p" & i
        Next
        Return String.Join(", ", asNombres)
    End Function

    ''' <summary>A DBCentral command with its parameters given as name, value pairs.</summary>
    Private Shared Function ComandoCertificados(ByVal sSql As String, ByVal ParamArray aoNombresYValores() As Object) As IDbCommand
        Dim dbCmd As IDbCommand = Database.Item("DBCentral").NewCommand(sSql)
        Dim i As Integer
        For i = 0 To aoNombresYValores.Length - 2 Step 2
            AñadirParametro(dbCmd, CStr(aoNombresYValores(i)), aoNombresYValores(i + 1))
        Next
        Return dbCmd
    End Function

    Private Shared Sub AñadirParametro(ByVal dbCmd As IDbCommand, ByVal sNombre As String, ByVal oValor As Object)
        Dim dbParam As IDbDataParameter = dbCmd.CreateParameter()
        dbParam.ParameterName = sNombre
        dbParam.Value = If(oValor Is Nothing, DBNull.Value, oValor)
        dbCmd.Parameters.Add(dbParam)
    End Sub

End Class
