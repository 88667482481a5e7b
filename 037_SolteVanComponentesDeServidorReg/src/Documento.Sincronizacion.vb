Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Databases

''' <summary>
''' What TorneRa asks the college's server about its documents through the web service (Ejecutar of Documento): the
''' number of a new document of a case file the college holds, and its return when the document is deleted before it
''' is sent; whether a version of a professional work may be synchronised; the documents to be opened again.
''' Written from those calls and what TorneRa does with their answers.
''' </summary>
Partial Public Class Documento

    ''' <summary>
    ''' The number of a new document of the case file sIdExpediente that TorneRa numbered sIdDocumento: the higher of it
    ''' and the one after the last the college holds or gave for the case file, kept as the last given ("0" when the
    ''' college does not hold the case file).
    ''' </summary>
    Public Function GetNextSecuenciaDocumentoEnExpediente(ByVal sIdExpediente As String, ByVal sIdDocumento As String) As String
        Dim dSet As New DataSet
        Try
            Dim iIdExpediente As Integer = CInt(sIdExpediente)
            Database.Item("DBCentral").GetDataSetFromQuery(ComandoSincronizacion("SELECT COUNT(*) FROM Expedientes WHERE Id_Expediente = {0}", iIdExpediente), dSet, "Expediente")
            If CInt(dSet.Tables("Expediente").Rows(0)(0)) = 0 Then Return "0"
            Dim iSiguiente As Integer = Math.Max(CInt(sIdDocumento), UltimoDocumentoDado(iIdExpediente) + 1)
            GuardarUltimoDocumentoDado(iIdExpediente, iSiguiente)
            Return CStr(iSiguiente)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' TorneRa deleted the new document iIdDocumento of the case file before sending it: when it was the last number
    ''' given, the number is given back. The last number given after it.
    ''' </summary>
    Public Function GetPreviousSecuenciaDocumentoEnExpediente(ByVal sIdExpediente As String, ByVal iIdDocumento As Integer) As String
        Try
            Dim iIdExpediente As Integer = CInt(sIdExpediente)
            Dim iUltimo As Integer = UltimoDocumentoDado(iIdExpediente)
            If iUltimo = iIdDocumento Then
                iUltimo -= 1
                GuardarUltimoDocumentoDado(iIdExpediente, iUltimo)
            End If
            Return CStr(iUltimo)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Whether the client's version iIdVersion of the professional work may be synchronised: "&lt;OK/&gt;" when the
    ''' college holds no later version of it (Tp_Versiones), "&lt;FALSE/&gt;" when it does.
    ''' </summary>
    Public Function TrazabilidadComprobarProcedeSincronizacion(ByVal iIdEntidad As Integer, ByVal sUsuario As String, ByVal iIdTrabajoProfesional As Integer, _
                                                               ByVal iIdVersion As Integer, ByVal iIdExpediente As Integer, ByVal iIdUltimoDocumento As Integer, _
                                                               ByVal iNumEstructurasEnVersion As Integer) As String
        Dim dSet As New DataSet
        Try
            Database.Item("DBCentral").GetDataSetFromQuery(ComandoSincronizacion("SELECT MAX(Id_Version) FROM Tp_Versiones WHERE Id_Trabajo_Profesional = {0}", iIdTrabajoProfesional), dSet, "Version")
            Dim oVersion As Object = dSet.Tables("Version").Rows(0)(0)
            If Not IsDBNull(oVersion) AndAlso CInt(oVersion) > iIdVersion Then Return "<FALSE/>"
            Return "<OK/>"
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, iIdEntidad, sUsuario)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' The documents that TorneRa's user chose to open again (sXmlDocumentos: Id_Expediente, Id_Documento) are left
    ''' pending a technical modification, in one transaction.
    ''' </summary>
    Public Function MarcadoAutomaticoDeDocumentosComoPendienteModificacionTecnica(ByVal iIdEntidad As Integer, ByVal sXmlDocumentos As String) As String
        Dim dbTrans As IDbTransaction = Nothing
        Dim dbCon As IDbConnection = Nothing
        Try
            Dim dSet As DataSet = Generic.ServiceComponents.XmlUtils.GetDataSetFromXmlString(sXmlDocumentos)
            dbTrans = Database.Item("DBCentral").OpenTransaction()
            dbCon = dbTrans.Connection
            If dSet.Tables.Count > 0 Then
                For Each dRow As DataRow In dSet.Tables(0).Rows
                    InsertarEstadoDocumento(dbTrans, CInt(dRow("Id_Documento")), CInt(dRow("Id_Expediente")), Constantes.EstadosDocumento.PendienteModificacionTecnica, New Object() {"Entidad " & iIdEntidad, Now})
                Next
            End If
            dbTrans.Commit()
            Return "<OK/>"
        Catch ex As LogSavedException
            If dbTrans IsNot Nothing Then dbTrans.Rollback()
            Throw ex
        Catch ex As Exception
            If dbTrans IsNot Nothing Then dbTrans.Rollback()
            LogServer.SaveErrorInLogFile(ex, iIdEntidad)
            Throw New LogSavedException
        Finally
            If dbTrans IsNot Nothing Then
                Database.Item("DBCentral").CloseTransaction(dbTrans)
                Database.Item("DBCentral").CloseConnection(dbCon)
            End If
        End Try
    End Function

    ''' <summary>The last document number given for the case file (Expedientes_Documentos_Dados), else its highest document's.</summary>
    Private Function UltimoDocumentoDado(ByVal iIdExpediente As Integer) As Integer
        Dim dSet As New DataSet
        Database.Item("DBCentral").GetDataSetFromQuery(ComandoSincronizacion("SELECT MAX(Id_Documento) FROM (SELECT Id_Documento FROM Documentos WHERE Id_Expediente = {0} " & _
            "UNION ALL SELECT Ultimo_Documento FROM Expedientes_Documentos_Dados WHERE Id_Expediente = {0}) d", iIdExpediente), dSet, "Ultimo")
        Dim oUltimo As Object = dSet.Tables("Ultimo").Rows(0)(0)
        Return If(IsDBNull(oUltimo), 0, CInt(oUltimo))
    End Function

    Private Sub GuardarUltimoDocumentoDado(ByVal iIdExpediente As Integer, ByVal iUltimo As Integer)
        Database.Item("DBCentral").ExecuteTransaction(New IDbCommand() { _
            ComandoSincronizacion("DELETE FROM Expedientes_Documentos_Dados WHERE Id_Expediente = {0}", iIdExpediente), _
            ComandoSincronizacion("INSERT INTO Expedientes_Documentos_Dados (Id_Expediente, Ultimo_Documento) VALUES ({0}, {1})", iIdExpediente, iUltimo)})
    End Sub

    ''' <summary>A command whose values ({0}, {1}...) go as parameters.</summary>
    Private Shared Function ComandoSincronizacion(ByVal sQuery As String, ByVal ParamArray aoValores() As Object) As IDbCommand
        Dim oDatabase As DBProvider = Database.Item("DBCentral")
        Dim dbCmd As IDbCommand = oDatabase.NewCommand()
        Dim asMarcas(aoValores.Length - 1) As Object
        For i As Integer = 0 To aoValores.Length - 1
            Dim dbParam As IDbDataParameter = dbCmd.CreateParameter()
            dbParam.ParameterName = "@s" & i
            dbParam.Value = aoValores(i)
            dbCmd.Parameters.Add(dbParam)
            asMarcas(i) = "@s" & i
        Next
        dbCmd.CommandText = String.Format(sQuery, asMarcas)
        Return dbCmd
    End Function

End Class
