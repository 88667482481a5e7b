Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Databases

''' <summary>
''' The entities' digital certificates as the server keeps them in the certificados table
''' (serial number, authority and validity). Written from the calls the server components make.
''' </summary>
Public Class FirmaDigital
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

End Class
