' Serves report metadata from the DBCentral database: which reports a delegation can use, and for
' one report its parameters, methods, application, CVE series, template, archiving flag and
' proposed name, plus the server folder for generated reports. Each query method gets its command
' from a dbCmdSelect builder and runs it against DBCentral, either as a DataSet fill or as a
' scalar read. It then disposes the command in Finally, whatever the outcome. Deriving from
' MarshalByRefObject lets a remote client hold a proxy whose calls run in the server's application
' domain. Every failure reaches the caller as a LogSavedException once it is in the server log.
#Region "Imports"

Imports System.Data.SqlClient

Imports Generic.DatosParaSQL
Imports Generic.Databases
Imports Generic.ResourcesProviders
Imports Generic.Log.Server
Imports Generic.Log
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes

#End Region

Public Class Informes
    Inherits System.MarshalByRefObject

    ''' <summary>
    ''' AppSettings key read by DameRutaDeInformesEnServidor; renaming it needs the same change in
    ''' the configuration file.
    ''' </summary>
    Const KEY_DIRECTORIO_DESTINO As String = "DirectorioDestinoDeInformes"

    Public Function GetInformesDisponibles(ByVal iId_Delegacion As Integer) As DataSet
        Dim dbCmd As IDbCommand = Nothing

        Try
            dbCmd = dbCmdSelectInformesDisponibles(iId_Delegacion)

            ' The DataSet is created before the fill, which adds one table named Informes that
            ' clients must look up by that name.
            GetInformesDisponibles = New DataSet
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, GetInformesDisponibles, "Informes")
        Catch ex As LogSavedException
            ' A LogSavedException means the error is already logged, so it passes through
            ' untouched. Any other exception is logged once and replaced, so callers only ever see
            ' LogSavedException and the original detail lives only in the log.
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' dbCmd is still Nothing if the builder threw, hence the check before disposing.
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try
    End Function

    Public Function GetParametrosDeInforme(ByVal iId_Informe As Integer, ByVal iId_Idioma As Integer) As DataSet
        Dim dbCmd As IDbCommand = Nothing
        Try

            ' Both ids go to the builder, so the rows of table Parametros depend on the report and
            ' the language together.
            GetParametrosDeInforme = New DataSet
            dbCmd = dbCmdSelectParametros(iId_Informe, iId_Idioma)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, GetParametrosDeInforme, "Parametros")

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
        End Try
    End Function

    Public Function GetMetodosDeInforme(ByVal iId_Informe As Integer) As DataSet
        Dim dbCmd As IDbCommand = Nothing

        Try
            dbCmd = dbCmdSelectMetodosDeInforme(iId_Informe)
            GetMetodosDeInforme = New DataSet
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, GetMetodosDeInforme, "Metodos")
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
        End Try
    End Function

    Public Function GetAplicacionDeInforme(ByVal iId_Informe As Integer) As Integer
        Dim dbCmd As IDbCommand = Nothing

        Try
            dbCmd = dbCmdSelectAplicacionDeInforme(iId_Informe)

            ' The scalar is converted to Integer on assignment; a value that cannot convert, such
            ' as DBNull, throws, and that exception is logged and rethrown as LogSavedException.
            GetAplicacionDeInforme = Database.Item("DBCentral").GetScalarFromQuery(dbCmd)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
        End Try
    End Function

    Public Function GetIdSerieCVEDeInforme(ByVal iId_Informe As Integer) As TiposCVESeries
        Dim dbCmd As IDbCommand = Nothing

        Try
            dbCmd = dbCmdSelectIdSerieCVEDeInforme(iId_Informe)

            ' The scalar is converted to the TiposCVESeries enum through its underlying integer,
            ' so a number with no named member still comes back as that number.
            GetIdSerieCVEDeInforme = Database.Item("DBCentral").GetScalarFromQuery(dbCmd)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
        End Try
    End Function


    Public Function GetPlantillaDeInforme(ByVal iId_Informe As Integer, ByVal iId_Idioma As Integer) As String
        Dim dbCmd As IDbCommand = Nothing

        Try
            dbCmd = dbCmdSelectPlantillaDeInforme(iId_Informe, iId_Idioma)
            GetPlantillaDeInforme = Database.Item("DBCentral").GetScalarFromQuery(dbCmd)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
        End Try
    End Function

    Public Function GetArchivarInforme(ByVal iIdInforme As Integer) As Boolean
        Dim dbCmd As IDbCommand = Nothing
        Dim sRes As Integer

        Try
            dbCmd = dbCmdSelectArchivarInforme(iIdInforme)
            sRes = Database.Item("DBCentral").GetScalarFromQuery(dbCmd)
            ' sRes is an Integer, so IIf maps 0 to False and any other value, for example 1 or -1,
            ' to True.
            Return IIf(sRes = 0, False, True)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
        End Try
    End Function

    Public Function GetNombrePropuestoDeInforme(ByVal iId_Informe As Integer, ByVal iId_Idioma As Integer) As String
        Dim dbCmd As IDbCommand = Nothing

        Try
            ' The builder receives the language first and then the report, the reverse of this
            ' method's own parameter order.
            dbCmd = dbCmdSelectNombrePropuestoDePlantilla(iId_Idioma, iId_Informe)
            GetNombrePropuestoDeInforme = Database.Item("DBCentral").GetScalarFromQuery(dbCmd)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Devuelve el directorio donde se guardaran provisionalmente los informes generados en el servidor. 
    ''' </summary>
    ''' <returns>String</returns>
    ''' <remarks>El directorio sale de un fichero de configuracion</remarks>
    ''' <history>
    ''' 08-03-2007  Creada
    ''' </history>
    Public Function DameRutaDeInformesEnServidor() As String
        Try
            ' AppSettings.Get returns Nothing when the key is absent, so a missing setting yields
            ' Nothing rather than an exception.
            Return System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_DIRECTORIO_DESTINO)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

End Class
