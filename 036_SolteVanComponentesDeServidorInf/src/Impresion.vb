' Exposes print-related data on the "DBCentral" database: reading, inserting, updating and
' deleting print configurations; fetching addresses of entities, notices, and architects or
' Encargantes; and the visa sticker data held by Documento. Most methods build their command
' through Consultas and run it via Database.Item("DBCentral"), so the methods share no instance
' state and can be called in any order. Every method handles errors the same way: a
' LogSavedException passes up as it is, and anything else is written with SaveErrorInLogFile and
' replaced by a new LogSavedException. The class derives from MarshalByRefObject, so remote
' callers work on the server instance by reference.
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Databases
Imports Generic.Exceptions
Imports Generic.ServiceComponents
Imports Generic.Reports
Imports System.Text
Imports System.Type
Imports SolteVan.ComponentesDeServidor.InformesEImpresion.Constantes
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.RegistroDocumental

Public Class Impresion
    Inherits MarshalByRefObject


#Region "Recuperar configuraciones impresión"

    ''' <summary>
    ''' Fills a DataSet with the configurations of one configuration type under the table name
    ''' Configuraciones_Impresion. It returns a copy of that table so the caller's table stays
    ''' usable after the Finally block disposes the owning DataSet.
    ''' </summary>
    Public Function GetConfiguracionesImpresion(ByVal iIdTipoConfiguracion As Integer) As DataTable

        Dim dsRetorno As DataSet
        Try
            dsRetorno = New DataSet

            Database.Item("DBCentral").GetDataSetFromQuery(Consultas.dbCmdSelectConfiguraciones_Impresion(iIdTipoConfiguracion), dsRetorno, "Configuraciones_Impresion")
            Return dsRetorno.Tables(0).Copy
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If Not dsRetorno Is Nothing Then
                dsRetorno.Dispose()
                dsRetorno = Nothing
            End If
        End Try

    End Function
#End Region

#Region "Recuperar Direccion de la entidad suministrada"

    ''' <summary>
    ''' Returns the addresses of the entities listed in sEntidades, filtered by address type, in a
    ''' table named Direcciones. The string goes straight into the Consultas command builder, so its
    ''' format is whatever that builder expects.
    ''' </summary>
    Public Function DameDireccionesDeEntidades(ByVal sEntidades As String, ByVal ETiposDomicilios As Constantes.TiposDomicilios) As DataSet

        Dim dsRetorno As DataSet
        Try
            dsRetorno = New DataSet
            Database.Item("DBCentral").GetDataSetFromQuery(Consultas.dbCmdSelectDireccionesDeEntidades(sEntidades, ETiposDomicilios), dsRetorno, "Direcciones")
            Return dsRetorno
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If Not dsRetorno Is Nothing Then
                dsRetorno.Dispose()
                dsRetorno = Nothing
            End If
        End Try

    End Function
    ''' <summary>
    ''' Has the same shape as DameDireccionesDeEntidades but uses the notice-address query. Callers
    ''' can read both results through the same Direcciones table name.
    ''' </summary>
    Public Function DameDireccionesDeAvisos(ByVal sEntidades As String, ByVal ETiposDomicilios As Constantes.TiposDomicilios) As DataSet

        Dim dsRetorno As DataSet
        Try
            dsRetorno = New DataSet
            Database.Item("DBCentral").GetDataSetFromQuery(Consultas.dbCmdSelectDireccionesDeAvisos(sEntidades, ETiposDomicilios), dsRetorno, "Direcciones")
            Return dsRetorno
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If Not dsRetorno Is Nothing Then
                dsRetorno.Dispose()
                dsRetorno = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Delegates to Documento.dSetGetDatosPegatinaVisado for iIdExpediente and iidDocumento. The
    ''' DataSet created first is replaced by the one Documento returns.
    ''' </summary>
    Public Function DameDatosPegatinaVisado(ByVal iIdExpediente As Integer, ByVal iidDocumento As Integer) As DataSet

        Dim dsRetorno As DataSet
        Dim lDocumento As Documento
        Try
            dsRetorno = New DataSet
            lDocumento = New Documento
            dsRetorno = lDocumento.dSetGetDatosPegatinaVisado(iIdExpediente, iidDocumento)
            Return dsRetorno
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            lDocumento = Nothing
        End Try

    End Function
#End Region

#Region "Crear, Modificar, Eliminar Configuraciones de Impresión"

    ''' <summary>
    ''' Reserves the next value of the Configuraciones_Impresion sequence, uses it as the new row's
    ''' id and returns it, so the caller learns the id without a second query. Offsets, dimensions,
    ''' element counts and margins are stored as given, with no range checks here.
    ''' </summary>
    Public Function InsertaConfiguracionImpresion(ByVal iIdTipoConfiguracion As Integer, _
                                                ByVal iIdDelegacion As Integer, ByVal iIdEntidadUsuario As Integer, ByVal Descripcion_Configuracion As String, _
                                                ByVal Desplazamiento_H As Integer, ByVal Desplazamiento_V As Integer, ByVal Dimension_H As Integer, _
                                                ByVal Dimension_V As Integer, ByVal Numero_Elementos_H As Integer, ByVal Numero_Elementos_V As Integer, _
                                                ByVal Localizacion_Primer_Elemento As Integer, ByVal iIdFuente As Integer, ByVal TamañoFuente As Integer, _
                                                ByVal Estilo_Fuente As String, ByVal iIdPapel As Integer, ByVal iIdOrientacion As Integer, ByVal Margen_Superior As Integer, _
                                                ByVal Margen_Izquierdo As Integer, ByVal sUsuario As String) As Integer

        Dim dbCmdAux As IDbCommand
        Dim iIdConfiguracion As Integer
        Try
            ' The id is taken before the insert so the insert command can include it as the row
            ' key.
            iIdConfiguracion = Database.Item("DBCentral").Sequences.GetNextSequence("Configuraciones_Impresion")

            Database.Item("DBCentral").ExecuteQuery(Consultas.dbCmdInsertConfiguraciones_Impresion(iIdConfiguracion, iIdTipoConfiguracion, _
                                                                                iIdDelegacion, iIdEntidadUsuario, Descripcion_Configuracion, _
                                                                                Desplazamiento_H, Desplazamiento_V, Dimension_H, Dimension_V, _
                                                                                Numero_Elementos_H, Numero_Elementos_V, Localizacion_Primer_Elemento, _
                                                                                iIdFuente, TamañoFuente, Estilo_Fuente, iIdPapel, iIdOrientacion, Margen_Superior, _
                                                                                Margen_Izquierdo, sUsuario))
            Return iIdConfiguracion
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Overwrites the configuration identified by iIdConfiguracion with all the passed values. No
    ''' result is returned, so an id that matches no row goes unreported.
    ''' </summary>
    Public Sub ActualizaConfiguracionImpresion(ByVal iIdConfiguracion As Integer, _
                                                ByVal iIdTipoConfiguracion As Integer, _
                                                ByVal iIdDelegacion As Integer, ByVal iIdEntidadUsuario As Integer, ByVal Descripcion_Configuracion As String, _
                                                ByVal Desplazamiento_H As Integer, ByVal Desplazamiento_V As Integer, ByVal Dimension_H As Integer, _
                                                ByVal Dimension_V As Integer, ByVal Numero_Elementos_H As Integer, ByVal Numero_Elementos_V As Integer, _
                                                ByVal Localizacion_Primer_Elemento As Integer, ByVal iIdFuente As Integer, ByVal TamañoFuente As Integer, _
                                                ByVal Estilo_Fuente As String, ByVal iIdPapel As Integer, ByVal iIdOrientacion As Integer, ByVal Margen_Superior As Integer, _
                                                ByVal Margen_Izquierdo As Integer, ByVal sUsuario As String)

        Dim dbCmdAux As IDbCommand
        Try
            Database.Item("DBCentral").ExecuteQuery(Consultas.dbCmdUpdateConfiguraciones_Impresion(iIdConfiguracion, iIdTipoConfiguracion, _
                                                                                iIdDelegacion, iIdEntidadUsuario, Descripcion_Configuracion, _
                                                                                Desplazamiento_H, Desplazamiento_V, Dimension_H, Dimension_V, _
                                                                                Numero_Elementos_H, Numero_Elementos_V, Localizacion_Primer_Elemento, _
                                                                                iIdFuente, TamañoFuente, Estilo_Fuente, iIdPapel, iIdOrientacion, Margen_Superior, _
                                                                                Margen_Izquierdo, sUsuario))
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try

    End Sub
    ''' <summary>
    ''' Returns whatever ExecuteQuery reports for the delete command built for iIdConfiguracion.
    ''' </summary>
    Public Function EliminaConfiguracionImpresion(ByVal iIdConfiguracion As Integer) As Integer

        Dim dbCmdAux As IDbCommand
        Try
            Return Database.Item("DBCentral").ExecuteQuery(Consultas.dbCmdDeleteConfiguraciones_Impresion(iIdConfiguracion))
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try

    End Function
#End Region

#Region "Recuperar Direccion de los arquitectos encargantes"

    ''' <summary>
    ''' bEsArquitecto chooses between the architects filter and the Encargantes filter, and sQuery
    ''' is handed to Consultas as that filter. Both branches fill the same Direcciones table, so
    ''' callers read the result the same way.
    ''' </summary>
    Public Function DameDireccionesArquitectosEncargantes(ByVal sQuery As String, ByVal bEsArquitecto As Boolean, _
                                                          ByVal ETiposDomicilios As Constantes.TiposDomicilios) As DataSet

        Dim dsRetorno As DataSet
        Dim lQuery As StringBuilder
        Try
            dsRetorno = New DataSet

            If bEsArquitecto Then
                Database.Item("DBCentral").GetDataSetFromQuery(Consultas.dbCmdSelectDireccionesFiltroArquitectos(sQuery, ETiposDomicilios), dsRetorno, "Direcciones")
            Else
                Database.Item("DBCentral").GetDataSetFromQuery(Consultas.dbCmdSelectDireccionesFiltroEncargantes(sQuery, ETiposDomicilios), dsRetorno, "Direcciones")
            End If

            Return dsRetorno
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try

    End Function
#End Region

End Class
