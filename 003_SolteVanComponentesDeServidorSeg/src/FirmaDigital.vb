Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Databases

''' <summary>
''' The entities' digital certificates as the server keeps them in the certificados table
''' (serial number, authority and validity). Written from the calls the server components make.
''' </summary>
Partial Public Class FirmaDigital
    Inherits MarshalByRefObject

    Private Const TABLA_CERTIFICADOS As String = "Certificados"

    ''' <summary>
    ''' Serial number and certification authority of the signing certificate the entity holds today
    ''' (usage types that include signing). Both are left as they are when it has none.
    ''' </summary>
    Public Sub DameCertificadoDeFirma(ByVal iIdEntidad As Integer, ByRef iIdAutoridadCertificadora As Integer, ByRef sNumeroSerieCertificado As String)
        Dim dbCmd As IDbCommand = Nothing
        Dim dSet As New DataSet
        Try
            dbCmd = Consultas.dbCmdSelectCertificadoVigentePorTipoUsoYEntidad(iIdEntidad, _
                CStr(TIPO_USO_CERTIFICADO_FIRMA), CStr(TIPO_USO_CERTIFICADO_FIRMA_ENCRIPTACION), _
                CStr(TIPO_USO_CERTIFICADO_FIRMA_AUTENTICACION), CStr(TIPO_USO_CERTIFICADO_FIRMA_ENCRIPTACION_AUTENTICACION))
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, TABLA_CERTIFICADOS)
            If dSet.Tables(TABLA_CERTIFICADOS).Rows.Count > 0 Then
                sNumeroSerieCertificado = CStr(dSet.Tables(TABLA_CERTIFICADOS).Rows(0)("numero_serie"))
                dbCmd.Dispose()
                dbCmd = Consultas.dbCmdSelectCertificado(CInt(dSet.Tables(TABLA_CERTIFICADOS).Rows(0)("id_certificado")))
                dSet = New DataSet
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, TABLA_CERTIFICADOS)
                iIdAutoridadCertificadora = CInt(dSet.Tables(TABLA_CERTIFICADOS).Rows(0)("id_autoridad_certificacion"))
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, iIdEntidad)
            Throw New LogSavedException()
        Finally
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The entity that owns the certificate with this serial number, or -1 when none does.
    ''' </summary>
    Public Function DameIdEntidadDeNumeroSerie(ByVal sNumSerie As String) As Integer
        Dim dbCmd As IDbCommand = Nothing
        Dim oIdEntidad As Object
        Try
            dbCmd = Consultas.dbCmdSelectIdEntidadDeNumeroSerie(sNumSerie)
            oIdEntidad = Database.Item("DBCentral").GetScalarFromQuery(dbCmd)
            If oIdEntidad Is Nothing OrElse IsDBNull(oIdEntidad) Then
                Return -1
            End If
            Return CInt(oIdEntidad)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, sNumSerie)
            Throw New LogSavedException()
        Finally
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' True when a certificate with this serial number is valid today.
    ''' </summary>
    Public Function ExisteCertificadoConEsteNumSerie(ByVal sNumSerie As String) As Boolean
        Dim dbCmd As IDbCommand = Nothing
        Try
            dbCmd = Consultas.dbCmdSelectCountCertificadosPorNumSerie(sNumSerie)
            Return CInt(Database.Item("DBCentral").GetScalarFromQuery(dbCmd)) > 0
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, sNumSerie)
            Throw New LogSavedException()
        Finally
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' The entity's signing certificate: its id, serial number and the date it is valid from (as text).
    ''' Returns 1 when it is valid today, -1 when the entity's latest one has expired, 0 when it has none.
    ''' </summary>
    Public Function DameInformacionDeFirma(ByVal iIdEntidad As Integer, ByRef iIdCertificado As Integer, ByRef sNumeroSerie As String, ByRef sValidoDesde As String) As Integer
        Dim dSet As New DataSet
        Dim dRow As DataRow
        Try
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdCertificadosEntidad(iIdEntidad), dSet, TABLA_CERTIFICADOS)
            If dSet.Tables(TABLA_CERTIFICADOS).Rows.Count = 0 Then Return 0
            dRow = dSet.Tables(TABLA_CERTIFICADOS).Rows(0)
            iIdCertificado = CInt(dRow("Id_Certificado"))
            sNumeroSerie = CStr(dRow("Numero_Serie"))
            sValidoDesde = CStr(dRow("Fecha_Inicio_Validez"))
            If Now > CDate(dRow("Fecha_Fin_Validez")) Then Return -1
            Return 1
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, iIdEntidad)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' What signing a row of sTabla needs: sDatosDeFirma, the XML of the rows sFiltro picks; the table's
    ''' current transformation (iIdTransformacion, and in sRutaTransformacion its XSLT "esquema", which
    ''' turns that XML into the text to sign); and the entity's signing certificate (iIdCertificado, and in
    ''' sClavePrivada the serial number Generic.Security.Signature signs with). Returns what the
    ''' certificate overload returns: 1 valid, -1 expired, 0 none (then iIdCertificado stays 0).
    ''' </summary>
    Public Function DameInformacionDeFirma(ByVal sTabla As String, ByVal iIdEntidad As Integer, ByRef sDatosDeFirma As String, _
                                           ByRef iIdTransformacion As Integer, ByRef sRutaTransformacion As String, _
                                           ByRef iIdCertificado As Integer, ByRef sClavePrivada As String, ByVal sFiltro As String) As Integer
        Dim dSetDatos As New DataSet(sTabla)
        Dim dSetTransformacion As New DataSet
        Dim sValidoDesde As String = ""
        Try
            Database.Item("DBCentral").GetDataSetFromQuery(Database.Item("DBCentral").NewCommand("SELECT * FROM " & sTabla & " WHERE " & sFiltro), dSetDatos, sTabla)
            sDatosDeFirma = dSetDatos.GetXml()

            Database.Item("DBCentral").GetDataSetFromQuery(Consultas.dbCmdSelectTransformacionDatosFirmados(sTabla), dSetTransformacion, "Transformacion")
            If dSetTransformacion.Tables("Transformacion").Rows.Count > 0 Then
                iIdTransformacion = CInt(dSetTransformacion.Tables("Transformacion").Rows(0)("id_transformacion"))
                sRutaTransformacion = CStr(dSetTransformacion.Tables("Transformacion").Rows(0)("esquema"))
            End If

            Return DameInformacionDeFirma(iIdEntidad, iIdCertificado, sClavePrivada, sValidoDesde)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, sTabla, iIdEntidad, sFiltro)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' The state of the entity's certificates: -2 it has none, -1 none is valid today, 0 one is valid but
    ''' expires within iDiasMargen days, otherwise how many are valid today.
    ''' </summary>
    Public Function ComprobarCaducidadCertificados(ByVal iIdEntidad As Integer, ByVal iDiasMargen As Integer) As Integer
        Dim dSet As New DataSet
        Dim iValidos As Integer
        Dim dFechaFin As DateTime
        Try
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdCertificadosEntidad(iIdEntidad), dSet, TABLA_CERTIFICADOS)
            If dSet.Tables(TABLA_CERTIFICADOS).Rows.Count = 0 Then Return -2
            For Each dRow As DataRow In dSet.Tables(TABLA_CERTIFICADOS).Rows
                If Now >= CDate(dRow("Fecha_Inicio_Validez")) AndAlso Now <= CDate(dRow("Fecha_Fin_Validez")) Then
                    iValidos += 1
                    dFechaFin = CDate(dRow("Fecha_Fin_Validez"))
                End If
            Next
            If iValidos = 0 Then Return -1
            If iValidos = 1 AndAlso Now.AddDays(iDiasMargen) > dFechaFin Then Return 0
            Return iValidos
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, iIdEntidad, iDiasMargen)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Removes the entity's signatures of a file (its Instancias_Firmas rows), once the signature has been
    ''' taken out of the document.
    ''' </summary>
    Public Sub BorrarInstanciaFirma(ByVal iIdArchivo As Integer, ByVal iIdEntidad As Integer)
        Dim dbCmd As IDbCommand = Nothing
        Try
            dbCmd = NuevoComando("DELETE FROM Instancias_Firmas WHERE Id_Elemento_Firmado IN (SELECT Id_Elemento_Firmado FROM Archivos WHERE Id_Archivo = {0}) " & _
                                 "AND Id_Certificado IN (SELECT Id_Certificado FROM Certificados WHERE Id_Entidad = {1})", iIdArchivo, iIdEntidad)
            Database.Item("DBCentral").ExecuteQuery(dbCmd)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, iIdArchivo, iIdEntidad)
            Throw New LogSavedException()
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Gives the new signatures kept under an entity that did not exist yet (iIdEntidadInexistente, with the
    ''' signer's NIF as the file shows it) to the entity just registered with that NIF. aoAuditoria(0) is the
    ''' user; with dbTrans the update joins that transaction.
    ''' </summary>
    Public Sub ReemplazaEnInstanciasNuevaFirmasEntidadInexistente(ByVal iIdEntidadInexistente As Integer, ByVal sNif As String, ByVal iIdEntidad As Integer, ByVal aoAuditoria() As Object, ByVal dbTrans As IDbTransaction)
        Dim dbCmd As IDbCommand = Nothing
        Try
            dbCmd = NuevoComando("UPDATE Instancias_Nuevas_Firmas SET Id_Entidad = {0}, Ultima_Modificacion_Usuario = {1}, Ultima_Modificacion_Fecha = {2} " & _
                                 "WHERE Id_Entidad = {3} AND Nif_En_Archivo = {4}", iIdEntidad, CStr(aoAuditoria(0)), Now, iIdEntidadInexistente, sNif)
            If dbTrans Is Nothing Then
                Database.Item("DBCentral").ExecuteQuery(dbCmd)
            Else
                dbCmd.Connection = dbTrans.Connection
                dbCmd.Transaction = dbTrans
                dbCmd.ExecuteNonQuery()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, iIdEntidadInexistente, sNif, iIdEntidad)
            Throw New LogSavedException()
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
        End Try
    End Sub

    ''' <summary>The entity's signing certificates, the latest to expire first.</summary>
    Private Function dbCmdCertificadosEntidad(ByVal iIdEntidad As Integer) As IDbCommand
        Return NuevoComando("SELECT Id_Certificado, Numero_Serie, Fecha_Inicio_Validez, Fecha_Fin_Validez FROM Certificados " & _
                            "WHERE Id_Entidad = {0} AND Id_Tipo_Uso_Certificado IN ({1}, {2}, {3}, {4}) ORDER BY Fecha_Fin_Validez DESC", iIdEntidad, _
                            TIPO_USO_CERTIFICADO_FIRMA, TIPO_USO_CERTIFICADO_FIRMA_ENCRIPTACION, TIPO_USO_CERTIFICADO_FIRMA_AUTENTICACION, TIPO_USO_CERTIFICADO_FIRMA_ENCRIPTACION_AUTENTICACION)
    End Function

    ''' <summary>A command on DBCentral with its values as parameters ({0}, {1}... in the text).</summary>
    Private Function NuevoComando(ByVal sQuery As String, ByVal ParamArray aoValores() As Object) As IDbCommand
        Dim oDatabase As DBProvider = Database.Item("DBCentral")
        Dim dbCmd As IDbCommand = oDatabase.NewCommand()
        Dim asMarcas(aoValores.Length - 1) As Object
        For i As Integer = 0 To aoValores.Length - 1
            Dim dbParam As IDbDataParameter = dbCmd.CreateParameter()
            dbParam.ParameterName = "@p" & i
            dbParam.Value = aoValores(i)
            dbCmd.Parameters.Add(dbParam)
            asMarcas(i) = If(oDatabase.CurrentDBProvider = Database.SupportedDBProviders.OleDB, "?", "@p" & i)
        Next
        dbCmd.CommandText = String.Format(sQuery, asMarcas)
        Return dbCmd
    End Function

End Class
