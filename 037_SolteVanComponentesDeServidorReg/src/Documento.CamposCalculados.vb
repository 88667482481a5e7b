Imports Generic.ServiceComponents
Imports Generic.Databases
Imports Generic.Log
Imports Generic.WorkFlow
Imports System.Web
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports System.Drawing.Imaging
Imports itextsharp.text
Imports itextsharp.text.pdf
Imports System.Drawing
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Comparecientes
Imports SolteVan.ComponentesDeServidor.Expedientes
Imports SolteVan.ComponentesDeServidor.Expedientes.Actuaciones
Imports System.Linq
Imports System.Transactions
Imports Generic.Log.Server
Imports SolteVan.ComponentesDeServidor.GestionEconomica.LiquidacionDerechos
Imports SolteVan.ComponentesDeServidor.GestionEconomica.Tasas
Imports SolteVan.ComponentesDeServidor.Liquidacion.Contables
Imports System.Runtime.InteropServices
Imports SolteVan.ComponentesDeServidor.Estructuras
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.Doculex
Imports SolteVan.ComponentesDeServidor.Paquetes
Imports SolteVan.ComponentesDeServidor.Contables

Imports System.Data.Common
Imports System.Data.SqlClient
Imports SolteVan.ComponentesDeServidor.Redacciones
Imports SolteVan.ComponentesDeServidor.Editores
Imports SolteVan.ComponentesDeServidor.Arquitectos.Lanzaderas
Imports SolteVan.ComponentesDeServidor.DiligenciasWF

Imports SolteVan.ComponentesDeServidor.Visadores
Imports SolteVan.ComponentesDeServidor.CodigoSeguroVerificacion
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Informes
Imports SolteVan.ComponentesDeServidor.ValoresPredefinidos


#Region "Partial Class Documento"
''' <summary>
''' Componente de Documento
''' </summary>
Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable

#Region "Partial public methods"

#Region "Campos calculados por BBDD"

    Public Function DameValorCampoEnDocumento(ByVal dbtrans As IDbTransaction, ByVal iIdObjetoUnicoWorkflow As Integer, ByVal sCampo As String) As Object
        Dim ds As New DataSet
        Dim iIdExpediente As Int32
        Dim iIdDocumento As Int32
        Dim dbcmdObjetoWF As IDbCommand
        Dim dbcmdExpedientes As IDbCommand


        Try
            ' The workflow object id is first turned into its expediente and document ids,
            ' reading only the first row. If there is no row, Rows(0) throws, and that is
            ' logged and rethrown as LogSavedException.
            dbcmdObjetoWF = Consultas.dbCmdSelectDocumentoDeIdWorkflow(iIdObjetoUnicoWorkflow)
            ' The transaction is assigned even when it is Nothing. Both the lookup and the
            ' field read then run on the caller's transaction, or on none.
            dbcmdObjetoWF.Transaction = dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdObjetoWF, ds, "InfoFromWorkflow")

            ' Obtengo el id del expediente y el del documento a partir del id_objeto_unico
            iIdExpediente = CType(ds.Tables("InfoFromWorkflow").Rows(0)("id_expediente"), Integer)
            iIdDocumento = CType(ds.Tables("InfoFromWorkflow").Rows(0)("id_documento"), Integer)

            dbcmdExpedientes = Consultas.dbCmdSelectCampoTablaDocumento(iIdExpediente, iIdDocumento, sCampo)
            dbcmdExpedientes.Transaction = dbtrans
            Return Database.Item("DBCentral").GetScalarFromQuery(dbcmdExpedientes)

        Catch exLog As LogSavedException
            ' A LogSavedException has already been logged, so it is passed on unchanged. Any
            ' other exception is logged once and replaced by LogSavedException, so callers
            ' only ever receive that type.
            Throw exLog
        Catch exc As Exception
            Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException

        End Try
    End Function

    ''' <summary>
    ''' Función que devuelve el valor de un campo para una transacción de un documento
    ''' </summary>
    ''' <param name="iIdObjetoUnicoWorkflow">Identificador de la tarea</param>
    ''' <param name="sCampo">Nombre del campo cuyo valor queremos obtener</param>
    Public Function DameValorCampoEnDocumento(ByVal iIdObjetoUnicoWorkflow As Integer, ByVal sCampo As String) As String
        Dim ds As New DataSet
        Dim iIdExpediente As Int32
        Dim iIdDocumento As Int32
        Dim dbcmdObjetoWF As IDbCommand
        Dim dbcmdExpedientes As IDbCommand

        Try

            ' This overload sets no transaction on either command, so it cannot take part in a
            ' caller's transaction.
            dbcmdObjetoWF = Consultas.dbCmdSelectDocumentoDeIdWorkflow(iIdObjetoUnicoWorkflow)
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdObjetoWF, ds, "InfoFromWorkflow")

            ' Obtengo el id del expediente y el del documento a partir del id_objeto_unico
            iIdExpediente = CType(ds.Tables("InfoFromWorkflow").Rows(0)("id_expediente"), Integer)
            iIdDocumento = CType(ds.Tables("InfoFromWorkflow").Rows(0)("id_documento"), Integer)

            dbcmdExpedientes = Consultas.dbCmdSelectCampoTablaDocumento(iIdExpediente, iIdDocumento, sCampo)
            ' CType to String keeps Nothing as Nothing but cannot convert a DBNull value. That
            ' case ends as a logged LogSavedException.
            Return CType(Database.Item("DBCentral").GetScalarFromQuery(dbcmdExpedientes), String)

        Catch exLog As LogSavedException
            Throw exLog
        Catch exc As Exception
            Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException

        End Try
    End Function

    Public Function UpdateValorCampoEnDocumento(ByVal dbtrans As IDbTransaction, ByVal iidExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sCampo As String, ByVal sValor As String, ByVal sUsuario As String) As Object
        Dim ds As New DataSet
        Dim dbcmdExpedientes As IDbCommand


        Try

            ' The caller gives the expediente and document ids directly, so no workflow lookup
            ' is done. sUsuario is passed to the update command together with the value.
            dbcmdExpedientes = Consultas.dbCmdUpdateCampoTablaDocumento(iidExpediente, iIdDocumento, sCampo, sValor, sUsuario)
            dbcmdExpedientes.Transaction = dbtrans
            Return Database.Item("DBCentral").ExecuteQuery(dbcmdExpedientes)

        Catch exLog As LogSavedException
            Throw exLog
        Catch exc As Exception
            Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException

        End Try

    End Function

    Public Function UpdateValorCampoEnDocumento(ByVal iidExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sCampo As String, ByVal sValor As String, ByVal sUsuario As String) As Object

        Try
            ' Passing Nothing as the transaction makes the update run outside any transaction.
            Return UpdateValorCampoEnDocumento(Nothing, iidExpediente, iIdDocumento, sCampo, sValor, sUsuario)
        Catch exLog As LogSavedException
            Throw exLog
        Catch exc As Exception
            Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Función que actualiza el valor de un campo para una transacción de un documento
    ''' </summary>
    ''' <param name="dbtrans">Transacción que utilizamos para leer los datos (NOTA: Si en un acto delegamos
    ''' en expedientes utilizando las transaccionalidad del workflow no debemos utilizar esta función pues
    ''' bloquea los registros al estar utilizando una transacción distinta a la actual)</param>
    ''' <param name="iIdObjetoUnicoWorkflow">Identificador de la tarea</param>
    ''' <param name="sCampo">Nombre de la campo cuyo valor queremos actualizar</param>
    ''' <param name="sValor">valor a actualizar</param>
    Public Function UpdateValorCampoEnDocumento(ByVal dbtrans As IDbTransaction, ByVal iIdObjetoUnicoWorkflow As Integer, ByVal sCampo As String, ByVal sValor As String, ByVal sUsuario As String) As Object
        Dim ds As New DataSet
        Dim iIdExpediente As Int32
        Dim iIdDocumento As Int32
        Dim dbcmdObjetoWF As IDbCommand
        Dim dbcmdExpedientes As IDbCommand


        Try

            ' The id lookup and the update share dbtrans, so the lookup sees rows already
            ' written in that transaction.
            dbcmdObjetoWF = Consultas.dbCmdSelectDocumentoDeIdWorkflow(iIdObjetoUnicoWorkflow)
            dbcmdObjetoWF.Transaction = dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdObjetoWF, ds, "InfoFromWorkflow")

            ' Obtengo el id del expediente y el del documento a partir del id_objeto_unico
            iIdExpediente = CType(ds.Tables("InfoFromWorkflow").Rows(0)("id_expediente"), Integer)
            iIdDocumento = CType(ds.Tables("InfoFromWorkflow").Rows(0)("id_documento"), Integer)

            dbcmdExpedientes = Consultas.dbCmdUpdateCampoTablaDocumento(iIdExpediente, iIdDocumento, sCampo, sValor, sUsuario)
            dbcmdExpedientes.Transaction = dbtrans
            Return Database.Item("DBCentral").ExecuteQuery(dbcmdExpedientes)

        Catch exLog As LogSavedException
            Throw exLog
        Catch exc As Exception
            Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Función que devuelve el valor de un campo para una transacción de un documento
    ''' </summary>
    ''' <param name="dbtrans">Transacción que utilizamos para leer los datos (NOTA: Si en un acto delegamos
    ''' en expedientes utilizando las transaccionalidad del workflow no debemos utilizar esta función pues
    ''' bloquea los registros al estar utilizando una transacción distinta a la actual)</param>
    ''' <param name="iIdObjetoUnicoWorkflow">Identificador de la tarea</param>
    ''' <param name="sCampo">Nombre del campo cuyo valor queremos obtener</param>
    Public Function DameValorCampoEnLO(ByVal dbtrans As IDbTransaction, ByVal iIdObjetoUnicoWorkflow As Integer, ByVal sCampo As String) As Object
        Dim ds As New DataSet
        Dim iIdExpediente As Int32
        Dim iIdDocumento As Int32
        Dim dbcmdObjetoWF As IDbCommand
        Dim dbcmdExpedientes As IDbCommand


        Try
            dbcmdObjetoWF = Consultas.dbCmdSelectDocumentoDeIdWorkflow(iIdObjetoUnicoWorkflow)
            dbcmdObjetoWF.Transaction = dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdObjetoWF, ds, "InfoFromWorkflow")

            ' Obtengo el id del expediente y el del documento a partir del id_objeto_unico
            iIdExpediente = CType(ds.Tables("InfoFromWorkflow").Rows(0)("id_expediente"), Integer)
            iIdDocumento = CType(ds.Tables("InfoFromWorkflow").Rows(0)("id_documento"), Integer)

            ' Same workflow lookup as DameValorCampoEnDocumento, but the field is read through
            ' the LO table query instead of the document table.
            dbcmdExpedientes = Consultas.dbCmdSelectCampoTablaLO(iIdExpediente, iIdDocumento, sCampo)
            dbcmdExpedientes.Transaction = dbtrans
            Return Database.Item("DBCentral").GetScalarFromQuery(dbcmdExpedientes)

        Catch exLog As LogSavedException
            Throw exLog
        Catch exc As Exception
            Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException

        End Try
    End Function

    ''' <summary>
    ''' Función que actualiza el valor de un campo para una transacción de un documento
    ''' </summary>
    ''' <param name="dbtrans">Transacción que utilizamos para leer los datos (NOTA: Si en un acto delegamos
    ''' en expedientes utilizando las transaccionalidad del workflow no debemos utilizar esta función pues
    ''' bloquea los registros al estar utilizando una transacción distinta a la actual)</param>
    ''' <param name="iIdObjetoUnicoWorkflow">Identificador de la tarea</param>
    ''' <param name="sCampo">Nombre de la campo cuyo valor queremos actualizar</param>
    ''' <param name="sValor">valor a actualizar</param>
    Public Function UpdateValorCampoEnLO(ByVal dbtrans As IDbTransaction, ByVal iIdObjetoUnicoWorkflow As Integer, ByVal sCampo As String, ByVal sValor As String, ByVal sUsuario As String) As Object
        Dim ds As New DataSet
        Dim iIdExpediente As Int32
        Dim iIdDocumento As Int32
        Dim dbcmdObjetoWF As IDbCommand
        Dim dbcmdExpedientes As IDbCommand


        Try

            dbcmdObjetoWF = Consultas.dbCmdSelectDocumentoDeIdWorkflow(iIdObjetoUnicoWorkflow)
            dbcmdObjetoWF.Transaction = dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdObjetoWF, ds, "InfoFromWorkflow")

            ' Obtengo el id del expediente y el del documento a partir del id_objeto_unico
            iIdExpediente = CType(ds.Tables("InfoFromWorkflow").Rows(0)("id_expediente"), Integer)
            iIdDocumento = CType(ds.Tables("InfoFromWorkflow").Rows(0)("id_documento"), Integer)

            ' Same lookup as the read, but the value and user are written through the LO table
            ' update.
            dbcmdExpedientes = Consultas.dbCmdUpdateCampoTablaLO(iIdExpediente, iIdDocumento, sCampo, sValor, sUsuario)
            dbcmdExpedientes.Transaction = dbtrans
            Return Database.Item("DBCentral").ExecuteQuery(dbcmdExpedientes)

        Catch exLog As LogSavedException
            Throw exLog
        Catch exc As Exception
            Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException

        End Try
    End Function

#End Region
#Region "Funciones que devuelven el identificador del librotitulo"

    Public Function iDameIdTituloDocumento(ByVal iidExpediente As Integer, ByVal iIdDocumento As Integer) As Integer
        Try
            ' With three arguments this resolves to the (transaction, expediente, documento)
            ' overload. The two-argument overloads differ only in the type of their first
            ' argument.
            Return iDameIdTituloDocumento(Nothing, iidExpediente, iIdDocumento)
        Catch exLog As LogSavedException
            Throw exLog
        Catch exc As Exception
            Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Función que devuelve el identificador de titulo del documento de una tarea
    ''' </summary>
    Public Function iDameIdTituloDocumento(ByVal dbtrans As IDbTransaction, ByVal iidObjetoWorkflow As Integer) As Integer
        Dim ds As New DataSet
        Dim iIdExpediente As Int32
        Dim iIdDocumento As Int32

        Dim dbcmdObjetoWF As IDbCommand

        Try
            dbcmdObjetoWF = Consultas.dbCmdSelectDocumentoDeIdWorkflow(iidObjetoWorkflow)
            dbcmdObjetoWF.Transaction = dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdObjetoWF, ds, "InfoFromWorkflow")

            ' Obtengo el id del expediente y el del documento a partir del id_objeto_unico
            iIdExpediente = CType(ds.Tables("InfoFromWorkflow").Rows(0)("id_expediente"), Integer)
            iIdDocumento = CType(ds.Tables("InfoFromWorkflow").Rows(0)("id_documento"), Integer)

            Return iDameIdTituloDocumento(dbtrans, iIdExpediente, iIdDocumento)

        Catch exLog As LogSavedException
            Throw exLog
        Catch exc As Exception
            Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException

        End Try
    End Function

    ''' <summary>
    ''' Funcion que devuelve el identificador de titulo de un documento
    ''' </summary>
    Public Function iDameIdTituloDocumento(ByVal dbtrans As IDbTransaction, ByVal iidExpediente As Integer, ByVal iIdDocumento As Integer) As Integer

        Dim dbcmdSelect As IDbCommand
        Dim iRetorno As Integer

        Try
            'Obtenemos los datos del documento
            dbcmdSelect = Consultas.dbCmdSelectIdTituloDocumento(iIdDocumento, iidExpediente)

            ' Here the transaction is set only when one is given. The field methods assign it
            ' unconditionally.
            If Not dbtrans Is Nothing Then
                dbcmdSelect.Transaction = dbtrans
            End If
            ' If the query yields Nothing, CInt gives 0. A DBNull value cannot be converted
            ' and ends as LogSavedException.
            iRetorno = CInt(Database.Item("DBCentral").GetScalarFromQuery(dbcmdSelect))
        Catch exc As LogSavedException
            Throw exc
        Catch exc As Exception
            Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        End Try

        Return iRetorno

    End Function

#End Region

    Public Function DameDelegacionTramite(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataTable
        Dim dbcmdSelectDocumento As IDbCommand
        Dim dsDocumentos As DataSet

        Try

            dsDocumentos = New DataSet()

            ' -1 means "all trámite documents of the expediente". Any other value selects that
            ' single document.
            If iIdDocumento <> -1 Then
                dbcmdSelectDocumento = Consultas.dbCmdSelectDocumentos(iIdExpediente, CStr(iIdDocumento))
            Else
                dbcmdSelectDocumento = Consultas.dbCmdSelectDocumentosTramiteDeExpediente(iIdExpediente)
            End If

            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelectDocumento, dsDocumentos, "DelegacionTramite")

            ' Copy gives a table detached from the local DataSet. Table 0 is the one filled as
            ' "DelegacionTramite".
            DameDelegacionTramite = dsDocumentos.Tables(0).Copy()

        Catch exLog As LogSavedException
            Throw exLog
        Catch exc As Exception
            Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        Finally
            ' If building the command throws, the variable is still Nothing. This check keeps
            ' Finally from throwing over the original exception.
            If Not dbcmdSelectDocumento Is Nothing Then
                dbcmdSelectDocumento.Dispose()
            End If
        End Try

    End Function

    Public Function DameDocumentoFechaEntrada(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Date
        Dim dbcmdSelectDocumento As IDbCommand
        Dim dsDocumentos As DataSet

        Dim fechaEntrada As Date

        Try

            dsDocumentos = New DataSet()

            dbcmdSelectDocumento = Consultas.dbCmdSelectDocumento(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelectDocumento, dsDocumentos, "Documento")

            ' With no matching row the result is the Date default (Date.MinValue, 1 January of
            ' year 1), not an error. A null fecha_entrada makes CDate throw instead.
            If dsDocumentos.Tables("Documento").Rows.Count > 0 Then
                fechaEntrada = CDate(dsDocumentos.Tables("Documento").Rows(0)("fecha_entrada"))
            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch exc As Exception
            Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        Finally
            If Not dbcmdSelectDocumento Is Nothing Then
                dbcmdSelectDocumento.Dispose()
            End If
        End Try

        Return fechaEntrada

    End Function

    Public Function DameDelegacionTramite(ByVal iIdExpediente As Integer) As DataTable

        Try
            ' -1 selects every trámite document of the expediente in the two-argument
            ' overload.
            Return DameDelegacionTramite(iIdExpediente, -1)
        Catch exLog As LogSavedException
            Throw exLog
        Catch exc As Exception
            Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        End Try

    End Function

    Public Function DameDocumentoVisador(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Integer

        Dim dsDocumentos As DataSet
        Dim dbcmdSelectVisador As IDbCommand
        Dim iIdVisador As Integer

        Try
            dsDocumentos = New DataSet()
            dbcmdSelectVisador = Consultas.dbCmdSelectDocumentos(iIdExpediente, CStr(iIdDocumento))

            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelectVisador, dsDocumentos, "Visador")
            ' -1 is returned both when the document has no row and when id_visador is null.
            If dsDocumentos.Tables(0).Rows.Count > 0 AndAlso Not dsDocumentos.Tables(0).Rows(0)("id_visador") Is DBNull.Value Then
                iIdVisador = CInt(dsDocumentos.Tables(0).Rows(0)("id_visador"))
            Else
                iIdVisador = -1
            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch exc As Exception
            Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        Finally
            If Not dbcmdSelectVisador Is Nothing Then
                dbcmdSelectVisador.Dispose()
            End If

        End Try

        Return iIdVisador

    End Function

    ''' <summary>
    ''' Funcion que comprueba si existe un documento anterior
    ''' En caso de que exista el id_dopcumento, en caso contraio devuelve un -1
    ''' </summary>
    Public Function CompruebaDocumentoAnterior(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Integer
        Try
            Dim dbcmdSelect As IDbCommand
            Dim dsDocumentos As New DataSet

            ' The last argument sets the direction: -1 for the previous document, 1 for the
            ' next. Only the first returned row is used, and -1 is returned when there is
            ' none.
            dbcmdSelect = Consultas.dbCmdSelectNextPreviousDocumentos(iIdExpediente, CStr(iIdDocumento), -1)
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelect, dsDocumentos, "Documentos")
            If dsDocumentos.Tables("Documentos").Rows.Count > 0 Then
                'Asignamos a la tabla los datos
                Return CInt(dsDocumentos.Tables("Documentos").Rows(0)("id_documento"))
            Else
                Return -1
            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch exc As Exception
            Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Funcion que comprueba si existe un documento anterior
    ''' En caso de que exista el id_dopcumento, en caso contraio devuelve un -1
    ''' </summary>
    Public Function CompruebaDocumentoAnteriorDatos(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataTable
        Try
            Dim dbcmdSelect As IDbCommand
            Dim dsDocumentos As New DataSet

            dbcmdSelect = Consultas.dbCmdSelectNextPreviousDocumentos(iIdExpediente, CStr(iIdDocumento), -1)
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelect, dsDocumentos, "Documentos")

            ' The table may be empty when there is no previous document, so callers check
            ' Rows.Count rather than -1.
            Return dsDocumentos.Tables("Documentos")
        Catch exLog As LogSavedException
            Throw exLog
        Catch exc As Exception
            Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Funcion que comprueba si existe un documento siguiente
    ''' En caso de que exista el id_dopcumento, en caso contraio devuelve un -1
    ''' </summary>
    Public Function CompruebaDocumentoSiguiente(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Integer
        Try
            Dim dbcmdSelect As IDbCommand
            Dim dsDocumentos As New DataSet

            dbcmdSelect = Consultas.dbCmdSelectNextPreviousDocumentos(iIdExpediente, CStr(iIdDocumento), 1)
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelect, dsDocumentos, "Documentos")
            If dsDocumentos.Tables("Documentos").Rows.Count > 0 Then
                'Asignamos a la tabla los datos
                Return CInt(dsDocumentos.Tables("Documentos").Rows(0)("id_documento"))
            Else
                Return -1
            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch exc As Exception
            Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Funcion que comprueba si existe un documento siguiente
    ''' En caso de que exista el id_dopcumento, en caso contraio devuelve un -1
    ''' </summary>
    Public Function CompruebaDocumentoSiguienteDatos(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataTable
        Try
            Dim dbcmdSelect As IDbCommand
            Dim dsDocumentos As New DataSet

            dbcmdSelect = Consultas.dbCmdSelectNextPreviousDocumentos(iIdExpediente, CStr(iIdDocumento), 1)
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelect, dsDocumentos, "Documentos")

            ' The table may be empty when there is no next document.
            Return dsDocumentos.Tables("Documentos")
        Catch exLog As LogSavedException
            Throw exLog
        Catch exc As Exception
            Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Función que indica si existen avisos que ya han sido autorizados para alguna serie del documento
    ''' pasado por parámetro.
    ''' Si no pasamos ninguna seria obtendrá los de cualquiera de las variantes del documento
    ''' </summary>
    ''' <param name="aSeries">Array de las series de las cuales queremos obtener los avisos
    ''' Si deseamos obtener los avisos de Cualquiera de las variantes del documento, enviamos lista vacia
    ''' </param>
    Public Function bHayAvisosEnviadosEnDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal aSeries As ComponentesDeServidor.Constantes.ETipoSerie()) As Boolean

        Dim dbcmdSelect As IDbCommand
        Dim dsAvisos As DataSet
        Dim bAvisosEncontrados As Boolean

        Try
            dsAvisos = New DataSet()
            bAvisosEncontrados = False

            ' aSeries may be Nothing, as passed by the overload without series, to cover every
            ' variant of the document. Only whether any row comes back matters.
            dbcmdSelect = Consultas.dbCmdSelectDocumentoAvisosConfirmados(iIdExpediente, iIdDocumento, aSeries)
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelect, dsAvisos, "DocumentoAvisos")

            If dsAvisos.Tables("DocumentoAvisos").Rows.Count > 0 Then
                bAvisosEncontrados = True
            End If

            Return bAvisosEncontrados

        Catch exLog As LogSavedException
            Throw exLog
        Catch exc As Exception
            Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        Finally
            dbcmdSelect = Nothing
            dsAvisos = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Función que indica si existen avisos en el documento pasado como parámetro
    ''' esté o no enviado o resuelto. Si el documento es la solicitud o notificar,
    ''' indicará si se ha generado el aviso corresponndiente a la solicitud o notificar
    ''' </summary>
    Public Function bHayAvisosEnviadosEnDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Boolean
        Try
            ' Nothing as aSeries means no series filter.
            Return bHayAvisosEnviadosEnDocumento(iIdExpediente, iIdDocumento, Nothing)
        Catch exLog As LogSavedException
            Throw exLog
        Catch exc As Exception
            Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    Private Function bDocumentoRequiereSuperficies(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Boolean
        Dim oDatosTecnicos As DatosTecnicos
        Dim dsDatosTecnicos As DataSet
        Dim Id_Tipo_Documento_Titulo As Integer
        Dim row As DataRow
        Dim bRequiereSuperficies As Boolean = False

        Dim bEsEdificacion As Boolean
        Dim bContieneElementoSingular As Boolean
        Dim bEsObraNueva As Boolean
        Dim bEsCambioUso As Boolean
        Dim bEsReformaParcial As Boolean
        Dim bAfectaEdificacion As Boolean
        Dim bEsSustancial As Boolean
        Dim bNuevoDocumento As Boolean
        Dim bModificaciones As Boolean

        Try
            dsDatosTecnicos = New DataSet()
            oDatosTecnicos = New DatosTecnicos()
            Try
                '1.- Obtenemos los datos del documento
                dsDatosTecnicos = oDatosTecnicos.GetDocumentoSuperficies(iIdExpediente, iIdDocumento, RegistroDocumental.ETipoDocumentacion.TITULOS)

                '1 -Almacenamos el Id del Documento
                Id_Tipo_Documento_Titulo = CInt(dsDatosTecnicos.Tables("Documento").Rows(0)("Id_Tipo_Documento_Titulo"))
                ' Everything below runs only when the title type's Proporcion_Pe is above
                ' zero. Otherwise the result stays False. Only the first row returned by
                ' Select is read. If no row matches the type, indexing (0) throws and the
                ' error is logged and raised as LogSavedException.
                If dsDatosTecnicos.Tables("DocumentosTitulos").Select("Id_Tipo_Documento_Titulo = " & Id_Tipo_Documento_Titulo)(0).Item("Proporcion_Pe") > 0 Then

                    '2.- Obtenemos los datos de constructivo si el documento requiere superficies
                    If dsDatosTecnicos.Tables("TiposModificaciones").Rows.Count > 0 Then
                        ' Each flag counts as set only when its column equals 1. A null or any
                        ' other value leaves it False. Only the first row of
                        ' "TiposModificaciones" is read.
                        If Not dsDatosTecnicos.Tables("TiposModificaciones").Rows(0).Item("Nuevo_Documento") Is DBNull.Value Then
                            bNuevoDocumento = (dsDatosTecnicos.Tables("TiposModificaciones").Rows(0)("Nuevo_Documento") = 1)
                        Else
                            bNuevoDocumento = False
                        End If
                        If Not dsDatosTecnicos.Tables("TiposModificaciones").Rows(0).Item("Modificaciones") Is DBNull.Value Then
                            bModificaciones = (dsDatosTecnicos.Tables("TiposModificaciones").Rows(0)("Modificaciones") = 1)
                        Else
                            bModificaciones = False
                        End If
                        If Not dsDatosTecnicos.Tables("TiposModificaciones").Rows(0).Item("Afectan_Edificacion") Is DBNull.Value Then
                            bAfectaEdificacion = (dsDatosTecnicos.Tables("TiposModificaciones").Rows(0)("Afectan_Edificacion") = 1)
                        Else
                            bAfectaEdificacion = False
                        End If
                        If Not dsDatosTecnicos.Tables("TiposModificaciones").Rows(0).Item("Sustancial") Is DBNull.Value Then
                            bEsSustancial = (dsDatosTecnicos.Tables("TiposModificaciones").Rows(0)("Sustancial") = 1)
                        Else
                            bEsSustancial = False
                        End If

                        ' A new document always requires surfaces. Otherwise Modificaciones,
                        ' Afectan_Edificacion and Sustancial must all be 1. Example: 0, 1, 1,
                        ' 0 gives False, and 0, 1, 1, 1 gives True. When "TiposModificaciones"
                        ' has no rows this step is skipped, the result stays False and none of
                        ' the later steps run.
                        If bNuevoDocumento OrElse (Not bNuevoDocumento AndAlso bModificaciones AndAlso bAfectaEdificacion AndAlso bEsSustancial) Then
                            bRequiereSuperficies = True
                        Else
                            bRequiereSuperficies = False
                        End If
                    End If

                    '2.- Obtenemos los datos de porcentajes si el documento requiere superficies
                    If bRequiereSuperficies Then
                        ' The later steps can only clear the requirement, never set it, and
                        ' each one runs only while it is still True. If "TipoObra" has no
                        ' rows, the reform check is skipped and the result stays True.
                        If dsDatosTecnicos.Tables("TipoObra").Rows.Count > 0 Then


                            '2.1 Comprobamos si es obra Nueva, cambio de uso o reforma parcial
                            If Not dsDatosTecnicos.Tables("TipoObra").Rows(0).Item("Obra_Nueva") Is DBNull.Value Then
                                bEsObraNueva = (dsDatosTecnicos.Tables("TipoObra").Rows(0)("Obra_Nueva") = 1)
                            Else
                                bEsObraNueva = False
                            End If
                            If Not dsDatosTecnicos.Tables("TipoObra").Rows(0).Item("Cambio_Uso") Is DBNull.Value Then
                                bEsCambioUso = (dsDatosTecnicos.Tables("TipoObra").Rows(0)("Cambio_Uso") = 1)
                            Else
                                bEsCambioUso = False
                            End If
                            If Not dsDatosTecnicos.Tables("TipoObra").Rows(0).Item("Reforma_Parcial") Is DBNull.Value Then
                                bEsReformaParcial = (dsDatosTecnicos.Tables("TipoObra").Rows(0)("Reforma_Parcial") = 1)
                            Else
                                bEsReformaParcial = False
                            End If
                            ' Only a partial reform that is neither new work nor a change of
                            ' use can drop the requirement. It drops only when
                            ' bReformaParcialSoloDificultadFija accepts the
                            ' "ReformasParciales" rows. Obra_Nueva or Cambio_Uso equal to 1
                            ' keeps the requirement.
                            If Not bEsObraNueva And Not bEsCambioUso Then
                                If bEsReformaParcial AndAlso bReformaParcialSoloDificultadFija(dsDatosTecnicos.Tables("ReformasParciales")) Then
                                    bRequiereSuperficies = False
                                End If
                            End If
                        End If
                    End If


                    '4.- Comprobamos si es edificación con elementos singulares
                    If bRequiereSuperficies Then
                        'Comprobamos si es edificación
                        If dsDatosTecnicos.Tables("TipoObra").Rows.Count > 0 Then
                            If Not dsDatosTecnicos.Tables("TipoObra").Rows(0).Item("edificacion") Is DBNull.Value Then
                                bEsEdificacion = (dsDatosTecnicos.Tables("TipoObra").Rows(0)("edificacion") = 1)
                            Else
                                bEsEdificacion = False
                            End If
                        End If

                        'Compromabos si contiene algun elemento singular
                        For Each row In dsDatosTecnicos.Tables("ElementosSingulares").Rows
                            If row("valor") = 1 Then
                                bContieneElementoSingular = True
                            End If
                        Next

                        ' Works that are not a building and contain a singular element do not
                        ' require surfaces. If "TipoObra" is empty, bEsEdificacion stays
                        ' False, so any singular element clears the requirement. Example:
                        ' edificacion 0 with one valor 1 gives False, while edificacion 1
                        ' keeps True.
                        If Not bEsEdificacion And bContieneElementoSingular Then
                            bRequiereSuperficies = False
                        End If
                    End If
                End If

            Catch ex As Exception
                Throw
            End Try

            Return bRequiereSuperficies
        Catch exLog As LogSavedException
            Throw exLog
        Catch exc As Exception
            Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        End Try
    End Function

#End Region

End Class
#End Region
