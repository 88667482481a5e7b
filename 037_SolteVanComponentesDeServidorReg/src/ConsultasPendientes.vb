' Queries that the files call and no file writes, and the shorter form of one the files do write.
Imports System.Text

Partial Public Module Consultas

    ''' <summary>
    ''' The insert of a structure without a documentary group or an original structure: both are
    ''' written as NULL.
    ''' </summary>
    Public Function dbCmdInsertEstructuraDocumental(ByVal iIdEstructura As Integer, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
                                                    ByVal sIdPadre As String, ByVal sIdDocumentacion As String, ByVal iIdTipoEstructura As Integer, _
                                                    ByVal sTitulo As String, ByVal iEnvioCompleto As Integer, ByVal sAuditInsertInto As String, ByVal sAuditInsertValues As String) As System.Data.IDbCommand
        Return dbCmdInsertEstructuraDocumental(iIdEstructura, iIdExpediente, iIdDocumento, sIdPadre, sIdDocumentacion, Nothing, iIdTipoEstructura, _
                                               sTitulo, iEnvioCompleto, Nothing, sAuditInsertInto, sAuditInsertValues)
    End Function

    ''' <summary>
    ''' The code of the expediente whose code in the other college's system (BELLAREX) is this one.
    ''' </summary>
    Public Function dbCmdSelectExpedienteCOAGdeCodigoBRAVOLIA(ByVal sCodigoBellarex As String) As IDbCommand
        Dim dbCmd As IDbCommand = Nothing
        Try
            dbCmd = Database.Item("DBCentral").NewCommand("SELECT Codigo FROM Expedientes WHERE Codigo_BELLAREX = @Codigo_BELLAREX")
            Dim oParam As IDbDataParameter = dbCmd.CreateParameter()
            oParam.ParameterName = "@Codigo_BELLAREX"
            oParam.Value = sCodigoBellarex
            dbCmd.Parameters.Add(oParam)
            Return dbCmd
        Catch ex As Exception
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

End Module

Partial Friend Module ConsultasEstructuras

    ''' <summary>The row of one documentary structure.</summary>
    Friend Function dbCmdSelectInfoEstructura(ByVal iIdEstructura As Integer) As IDbCommand
        Dim dbCmd As IDbCommand = Nothing
        Try
            dbCmd = Database.Item("DBCentral").NewCommand("SELECT * FROM estructura_documental WHERE id_estructura = @id_estructura")
            Dim oParam As IDbDataParameter = dbCmd.CreateParameter()
            oParam.ParameterName = "@id_estructura"
            oParam.Value = iIdEstructura
            dbCmd.Parameters.Add(oParam)
            Return dbCmd
        Catch ex As Exception
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

End Module
