Imports System.Text
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server

''' <summary>
''' The queries on Navision's tables (DBCentralNavision) that Navision calls and no file of Consultas
''' held. The values go as parameters.
''' </summary>
Partial Public Module Consultas

    ''' <summary>The customer with the NIF when it has deferred collection ([Cobro Aplazado]).</summary>
    Public Function dbCmdSelectClienteCobroAplazadoTesoreria(ByVal sNif As String) As IDbCommand
        Try
            Dim alValores As New ArrayList
            Return ComandoConParametros("DBCentralNavision", " SELECT [VAT Registration No_] FROM " & NAVISION_TABLA_CLIENTES &
                                        " WHERE [Cobro Aplazado] = 1 AND [VAT Registration No_] = " & Marca(alValores, sNif), alValores)
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>Navision's payment methods (Code, Description): all with "" or "00", else the one of the code.</summary>
    Public Function dbCmdSelectMetodosPagoNavision(ByVal sCodigo As String) As IDbCommand
        Try
            Dim alValores As New ArrayList
            Dim sbQuery As New StringBuilder(" SELECT Code, Description FROM " & NAVISION_TABLA_METODOS_PAGO)
            If sCodigo <> "" AndAlso sCodigo <> "00" Then sbQuery.Append(" WHERE Code = " & Marca(alValores, sCodigo))
            sbQuery.Append(" ORDER BY Code")
            Return ComandoConParametros("DBCentralNavision", sbQuery.ToString(), alValores)
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>Registration date (Fecha) and customer (Cliente) of a document (invoice) number of Navision's economic concepts.</summary>
    Public Function dbCmdSelectDocumentoNavision(ByVal sNumDocumento As String) As IDbCommand
        Try
            Dim alValores As New ArrayList
            Return ComandoConParametros("DBCentralNavision", " SELECT DISTINCT [Fecha registro] AS Fecha, [Nº Cliente] AS Cliente" &
                                        " FROM " & NAVISION_TABLA_ECONOMIC_CONCEPTOS &
                                        " WHERE [Nº Documento Navision] = " & Marca(alValores, sNumDocumento), alValores)
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

End Module
