Imports System.IO
Imports Generic
Imports Generic.Workflow.Server.Facade
Imports System.Web
Imports System.Web.HttpContext
Imports Generic.Resources.Server
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Generic.Log.Server
Imports SolteVan.ComponentesDeServidor.Administracion

Partial Public Class Documento
    Inherits MarshalByRefObject

#Region "Métodos privados"

    Private Function GetNombreTipoArchivoCFO(ByVal iIdTipoArchivoCFO As Integer, ByVal iIdioma As Integer) As String

        Try

            Dim CommandSelect As IDbCommand = Consultas.dbCmdSelectNombreArchivoCFO(iIdTipoArchivoCFO, iIdioma)
            Return Generic.Databases.Database.Item("DBCentral").GetScalarFromQuery(CommandSelect)

        Catch ex As LogSavedException

            ' A LogSavedException has already been logged further down, so it is rethrown
            ' without logging it again. Any other exception is logged once here and replaced
            ' by a LogSavedException. Callers of this class therefore only ever see
            ' LogSavedException, never the original exception type. The same pattern is used
            ' in every method below.
            Throw ex

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally

        End Try

    End Function

#End Region

#Region "Ficheros"

#Region "Historiales"

    ''' <summary>
    ''' Genera el Pdf de diligencia en función de la última versión del mismo con más fecha de creación en la tabla documentos_archivos
    ''' </summary>
    ''' <param name="sCodigoExpediente">Código del expediente</param>
    ''' <param name="iIdDocumento">Identificador del documento</param>
    ''' <param name="iIdioma">Identificador del idioma</param>
    Public Function GenerarPdfCFODiligencia(ByVal sCodigoExpediente As String, ByVal iIdDocumento As Integer, ByVal iIdioma As Integer) As Byte()

        Try

            Dim baDoc As Byte()
            Dim pdf As PdfManager
            Dim expediente As Expediente = New Expediente()
            ' The PDF generator takes the numeric expediente id, so the code is resolved to an
            ' id first.
            Dim iIdExpediente As Integer = expediente.GetIdExpedienteCodigo(sCodigoExpediente)

            pdf = New PdfManager()
            baDoc = pdf.GenerarDiligenciaCFO(iIdExpediente, iIdDocumento)

            Return baDoc

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally

        End Try

    End Function

#End Region

#End Region

#Region "Tipos de ficheros"

#Region "Consulta"

    ''' <summary>
    ''' Obtiene el dataset de tipos de archivos del CFO.
    ''' </summary>
    ''' <param name="iIdioma">Identificador del idioma.</param>
    ''' <returns>Tipos_Archivos</returns>
    ''' <remarks>Tablas:  Documentos  DataType: Int</remarks>
    Public Function GetTiposCFOArchivos(ByVal iIdioma As Int32) As DataSet

        Try

            Dim CommandSelect As IDbCommand = Consultas.dbCmdSelectTiposArchivosCFO(iIdioma)
            Dim dataSet As New DataSet
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(CommandSelect, dataSet, "Tipos_CFO_Archivos")

            Return dataSet

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally

        End Try

    End Function

#End Region

#End Region

#Region "Informes de tramitación "
    ''' <summary>
    ''' Obtiene el dataset para el informe de tramitación del CFO de diligencia.
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del expediente.</param>
    ''' <param name="iIdDocumento">Identificador de documento.</param>
    ''' <param name="iIdioma">Identificador del idioma.</param>
    ''' <returns>InfoFichaTrabajo</returns>
    ''' <remarks>   Tablas:  Documentos  DataType: Int
    '''             Tablas:  tipos_archivos_documento  DataType: Int
    ''' </remarks>
    Public Function GetInfoCFODiligencia(ByVal iIdExpediente As Int32, ByVal iIdDocumento As Int32, ByVal bUtilizadas As Boolean, ByVal iIdioma As Int32) As DataSet
        Try

            ' Always passes the CFO category, which makes GetInfoTramitacion apply the CFO
            ' table renames and load the diligence tables.
            Return GetInfoTramitacion(iIdExpediente, iIdDocumento, iIdioma, SolteVan.ComponentesDeServidor.Constantes.TiposCategoriasArchivos.TiposCFOArchivos)

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally

        End Try
    End Function

    ''' <summary>
    ''' Obtiene el datset para el informe de tramitación del CFO de diligencia.
    ''' </summary>
    ''' <param name="iIdObjetoWorkflow">Identificador del workflow.</param>
    ''' <param name="iIdioma">Identificador del idioma.</param>
    Public Function GetInfoCFODiligencia(ByVal iIdObjetoWorkflow As Int32, ByVal bUtilizadas As Boolean, ByVal iIdioma As Int32) As DataSet
        Try

            Dim CommandSelect As IDbCommand
            Dim dataSet As New DataSet

            'primero recupero  el expediente y el documento
            CommandSelect = Consultas.dbCmdSelectDocumentoDeIdWorkflow(iIdObjetoWorkflow)
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(CommandSelect, dataSet, "Documento")

            ' Rows(0) assumes the workflow object maps to a document. If no row comes back,
            ' the method fails with a LogSavedException.
            Dim iIdExpediente As Integer = dataSet.Tables(0).Rows(0)("Id_Expediente"), _
            iIdDocumento As Integer = dataSet.Tables(0).Rows(0)("Id_Documento")

            dataSet = New DataSet
            dataSet = GetInfoCFODiligencia(iIdExpediente, iIdDocumento, bUtilizadas, iIdioma)

            Return dataSet

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally

        End Try
    End Function

    ''' <summary>
    ''' Obtiene el datset para el informe de tramitación del documento
    ''' </summary>
    ''' <param name="iIdExpediente">identificador de expendiente</param>
    ''' <param name="iIdDocumento">Identificador de documento</param>
    ''' <param name="iIdioma">Identificador del idioma</param>
    ''' <param name="iTipoCategoriaArchivo">tipo documentación a listar (CFO,Renuncias funciones/Cargos,..)</param>
    ''' <param name="iIdColegiado">identificador de colegiado</param>
    ''' <returns>dataset informe tramitación</returns>
    Public Function GetInfoTramitacion(ByVal iIdExpediente As Int32, ByVal iIdDocumento As Int32, ByVal iIdioma As Int32, ByVal iTipoCategoriaArchivo As SolteVan.ComponentesDeServidor.Constantes.TiposCategoriasArchivos, Optional ByVal iIdColegiado As Integer = 0) As DataSet
        Try

            Dim CommandSelect As IDbCommand
            Dim dataSet As New DataSet

            CommandSelect = Consultas.dbCmdSelectDocumento(iIdExpediente, iIdDocumento)
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(CommandSelect, dataSet, "Documento")
            ' The report reads the document states as Boolean columns of the single Documento
            ' row. Rows(0) assumes the query returned that row.
            dataSet.Tables("Documento").Columns.Add("Documento_Rev_Adm_confirmada", Type.GetType("System.Boolean"))
            dataSet.Tables("Documento").Rows(0)("Documento_Rev_Adm_confirmada") = ComprobarEstados(iIdExpediente, iIdDocumento, Constantes.EstadosDocumento.AprobadoAdministrativo)

            CommandSelect = Consultas.dbCmdSelectNumIncidenciasAbiertasDocumento(iIdExpediente, iIdDocumento)
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(CommandSelect, dataSet, "NumIncidenciasAbiertasDocumento")
            If Not dataSet.Tables("Documento") Is Nothing Then
                dataSet.Tables("Documento").Columns.Add("Documento_Pendiente_Modificacion", Type.GetType("System.Boolean"))
                dataSet.Tables("Documento").Rows(0)("Documento_Pendiente_Modificacion") = ComprobarEstados(iIdExpediente, iIdDocumento, Constantes.EstadosDocumento.PendienteModificacionTecnica)

                dataSet.Tables("Documento").Columns.Add("Documento_CertificacionesRealizadas", Type.GetType("System.Boolean"))
                dataSet.Tables("Documento").Rows(0)("Documento_CertificacionesRealizadas") = ComprobarEstados(iIdExpediente, iIdDocumento, Constantes.EstadosDocumento.CertificacionesRealizadas)

                'Cuando existe asiento de reconsideracion con resultado ESTIMADO, no mostramos el texto 'pendiente de alta'
                dataSet.Tables("Documento").Columns.Add("Documento_AprobadoTecnico", Type.GetType("System.Boolean"))
                dataSet.Tables("Documento").Rows(0)("Documento_AprobadoTecnico") = ComprobarEstados(iIdExpediente, iIdDocumento, Constantes.EstadosDocumento.AprobadoTecnico)

            End If

            'Obtenemos los tipos de archivos     
            CommandSelect = Consultas.dbCmdSelectTiposArchivosCategorias(iIdioma, iTipoCategoriaArchivo)
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(CommandSelect, dataSet, "Tipos_Archivos")

            'Obtenemos los archivos subidos para el documento concreto
            CommandSelect = Consultas.dbCmdSelectArchivosCategorias(iIdExpediente, iIdDocumento, iTipoCategoriaArchivo)
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(CommandSelect, dataSet, "Archivos_Tramitacion")

            ' For CFO, the tables are renamed to "Tipos_CFO_Archivos" and "CFO_Archivos", the
            ' same names GetTiposCFOArchivos and GetCFOArchivos fill. The other categories
            ' keep "Tipos_Archivos" and "Archivos_Tramitacion".
            If iTipoCategoriaArchivo = SolteVan.ComponentesDeServidor.Constantes.TiposCategoriasArchivos.TiposCFOArchivos Then

                'Ponemos el nombre de las tablas que usamos para los CFO
                dataSet.Tables("Tipos_Archivos").TableName = "Tipos_CFO_Archivos"
                dataSet.Tables("Archivos_Tramitacion").TableName = "CFO_Archivos"
                ' Both tables get the same renamed column, so their type ids stay under one
                ' column name.
                dataSet.Tables("Tipos_CFO_Archivos").Columns("id_tipo_archivo").ColumnName = "id_tipo_archivo_cfo"
                dataSet.Tables("CFO_Archivos").Columns("id_tipo_archivo").ColumnName = "id_tipo_archivo_cfo"

                'Recuperamos los tipos de estatus para la diligencia
                CommandSelect = Consultas.dbCmdSelectTiposEstatusDiligencias(iIdioma)
                Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(CommandSelect, dataSet, "Tipos_Estatus_Diligencia")

                CommandSelect = Consultas.dbCmdSelectCFODiligencia(iIdExpediente, iIdDocumento)
                Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(CommandSelect, dataSet, "CFO_Diligencias")

                CommandSelect = Consultas.dbCmdSelectCFOTramite(iIdExpediente, iIdDocumento)
                Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(CommandSelect, dataSet, "CFO_Tramite")

            ElseIf iTipoCategoriaArchivo = SolteVan.ComponentesDeServidor.Constantes.TiposCategoriasArchivos.RenunciasFunciones Then

                CommandSelect = Consultas.dbCmdSelectTablaTiposIdiomas("Tipos_Renuncias_Funciones", "Id_Tipo_Renuncia_Funcion", 2, True)
                Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(CommandSelect, dataSet, "Tipos_Renuncias_funciones")

                CommandSelect = Consultas.dbCmdSelectRenunciasFuncionesDeColegiado(iIdExpediente, iIdDocumento, iIdColegiado)
                Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(CommandSelect, dataSet, "Documentos_Renuncias_funciones_Colegiados")

                CommandSelect = Consultas.dbCmdSelectColegiadosArchivosCategorias(iIdExpediente, iIdDocumento, iIdColegiado, iTipoCategoriaArchivo)
                Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(CommandSelect, dataSet, "Archivos_Tramitacion_Colegiados")
            End If

            'Añadimos el número de ficheros de la documentación que tiene el documento
            Try
                Dim entidad As New Entidad
                Dim sCodigoExpediente As String
                dataSet.Tables("Documento").Columns.Add("DocumentacionNumero", Type.GetType("System.String"))
                dataSet.Tables("Documento").Rows(0)("DocumentacionNumero") = "0"
                sCodigoExpediente = dataSet.Tables("Documento").Rows(0)("expediente_codigo")


                Dim sRutaDocFisicos As String
                ' The path is the configured root, then the expediente code, then the document
                ' id, joined with backslashes. For example: root\EXP1\12.
                sRutaDocFisicos = entidad.GetPathConfig("DocumentacionDocumentos") & "\" & sCodigoExpediente & "\" & iIdDocumento.ToString

                Dim sRutaDocDigital As String
                sRutaDocDigital = entidad.GetPathConfig("DocumentacionAlmacenDocumentos") & "\" & sCodigoExpediente & "\" & iIdDocumento.ToString

                dataSet.Tables("Documento").Rows(0)("DocumentacionNumero") = entidad.GetDocumentacionNumeroFicheros(sRutaDocFisicos, sRutaDocDigital)


                'DocumentacionFisica
                CommandSelect = Consultas.dbCmdSelectDatosDocumentacionFisica(iIdExpediente, iIdDocumento, 2)
                Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(CommandSelect, dataSet, "DocumentacionFisica")

            Catch ex3 As Exception

                LogServer.SaveErrorInLogFile(ex3)

            End Try

            Return dataSet

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally

        End Try
    End Function
#End Region

#Region "Borrado"
    ''' <summary>
    ''' Elimina un archivo del CFO
    ''' </summary>
    ''' <param name="dbTrans">Transacción en curso</param>
    ''' <param name="iIdArchivo">Identificador del archivo</param>
    ''' <param name="sUsuario">Usuario que realiza la operación</param>
    Public Sub EliminarCFOArchivo(ByVal dbTrans As IDbTransaction, ByVal iIdArchivo As Integer, ByVal sUsuario As String)

        Try


            ' Joins the caller's transaction; nothing is committed here.
            EliminarArchivoCategoria(dbTrans, iIdArchivo, ComponentesDeServidor.Constantes.TiposCategoriasArchivos.TiposCFOArchivos, sUsuario)


        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally

        End Try
    End Sub


    ''' <summary>
    ''' Elimina el archivo perteneciente a un colegiado
    ''' </summary>
    ''' <param name="dbTrans">Transacción en curso</param>
    ''' <param name="iIdExpediente">Identificador de expediente</param>
    ''' <param name="iIdDocumento">Identificador de documento</param>
    ''' <param name="iIdArchivo">Identificador del Archivo</param>
    ''' <param name="iIdTipoTramitacion">Identificador de tipo de tramitación</param>
    ''' <param name="iIdColegiado">Ientificador de colegiado</param>
    ''' <param name="sUsuario">Usuario que realiza la operación</param>
    Public Sub EliminarArchivoDeColegiado(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
                                         ByVal iIdArchivo As Integer, _
                                         ByVal iIdTipoTramitacion As ComponentesDeServidor.Constantes.TiposCategoriasArchivos, ByVal iIdColegiado As Integer, _
                                         ByVal sUsuario As String)
        Dim dbTransLocal As IDbTransaction
        Dim dbConn As IDbConnection

        Try
            ' When no transaction is passed in, this method owns one. It commits it, rolls it
            ' back on failure, and closes it and its connection in Finally. A transaction
            ' passed in by the caller is never committed or closed here; the caller does that.
            If dbTrans Is Nothing Then

                dbTransLocal = Databases.Database.Item("DBCentral").OpenTransaction()
                dbConn = dbTransLocal.Connection
                dbTrans = dbTransLocal
            End If


            ' The colegiado's link to the file is removed before the file itself, inside the
            ' same transaction.
            EliminarColegiadoArchivos(dbTrans, iIdExpediente, iIdDocumento, iIdColegiado, iIdArchivo)


            EliminarArchivoCategoria(dbTrans, iIdArchivo, iIdTipoTramitacion, sUsuario)

            If Not dbTransLocal Is Nothing Then dbTransLocal.Commit()


        Catch ex As LogSavedException

            If Not dbTransLocal Is Nothing Then dbTransLocal.Rollback()
            Throw ex

        Catch ex As Exception

            If Not dbTransLocal Is Nothing Then dbTransLocal.Rollback()
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally

            If Not dbTransLocal Is Nothing Then
                Generic.Databases.Database.Item("DBCentral").CloseTransaction(dbTransLocal)
                Generic.Databases.Database.Item("DBCentral").CloseConnection(dbConn)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Elimina los documentos de los colegiados dentro de una categoría de archivos enlazados a estructura
    ''' </summary>
    ''' <param name="dbTrans">Transacción en curso</param>
    ''' <param name="iIdExpediente">Identificador de expediente</param>
    ''' <param name="iIdDocumento">Identificador de documento</param>
    ''' <param name="sUsuario">Usuario que realiza la operación</param>
    Public Sub EliminarDocumentosColegiadosArchivosDeCategoriaEnlazadosAEstructura(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sUsuario As String)
        Dim dbTransLocal As IDbTransaction
        Dim dbConn As IDbConnection

        Try
            'Si no nos llegan transacción la creamos
            If dbTrans Is Nothing Then

                dbTransLocal = Databases.Database.Item("DBCentral").OpenTransaction()
                dbConn = dbTransLocal.Connection
                dbTrans = dbTransLocal
            End If

            ' Colegiado rows are removed before the category file rows, in the same order as
            ' EliminarArchivoDeColegiado.
            EliminarColegiadoArchivosCategoriasEnDocumentoEnlazadosAEstructura(dbTrans, iIdExpediente, iIdDocumento)

            EliminarArchivosCategoriasEnDocumentoEnlazadosAEstructura(dbTrans, iIdExpediente, iIdDocumento)

            ' Only a transaction opened in this method is committed. A caller's transaction is
            ' left for the caller to commit.
            If Not dbTransLocal Is Nothing Then dbTransLocal.Commit()


        Catch ex As LogSavedException

            If Not dbTransLocal Is Nothing Then dbTransLocal.Rollback()
            Throw ex

        Catch ex As Exception

            If Not dbTransLocal Is Nothing Then dbTransLocal.Rollback()
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally

            If Not dbTransLocal Is Nothing Then
                Generic.Databases.Database.Item("DBCentral").CloseTransaction(dbTransLocal)
                Generic.Databases.Database.Item("DBCentral").CloseConnection(dbConn)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Elimina los documentos de los colegiados dentro de una categoría de archivos enlazados a estructura (en una expuesta)
    ''' </summary>
    ''' <param name="dbTrans">Transacción en curso</param>
    ''' <param name="iIdObjetoWorkflow">OBjeto de workflow</param>
    ''' <param name="sUsuario">Usuario que realiza laoperación</param>
    Public Sub EliminarDocumentosColegiadosArchivosDeCategoriaEnlazadosAEstructura(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer, ByVal sUsuario As String)

        Try

            Dim cmdSelect As IDbCommand
            Dim dsWf As DataSet
            'Primero recupero  el id_expediente y el id_documento mediante el objeto_workflow
            dsWf = New DataSet

            cmdSelect = Consultas.dbCmdSelectDocumentoDeIdWorkflow(iIdObjetoWorkflow)
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(cmdSelect, dsWf, "Documento")
            ' Rows(0) assumes the workflow object maps to a document. If no row comes back,
            ' the exception is logged and a LogSavedException is thrown.
            Dim iIdExpediente As Integer = dsWf.Tables(0).Rows(0)("Id_Expediente")
            Dim iIdDocumento As Integer = dsWf.Tables(0).Rows(0)("Id_Documento")

            EliminarDocumentosColegiadosArchivosDeCategoriaEnlazadosAEstructura(dbTrans, iIdExpediente, iIdDocumento, sUsuario)


        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Elimina los archivos pertenecientes a una categoría exclusiva de un documento
    ''' </summary>
    ''' <param name="dbTrans">Transacción en curso</param>
    ''' <param name="iIdExpediente">Identificador de expediente</param>
    ''' <param name="iIdDocumento">Identificador de documento</param>
    ''' <param name="iIdTipoArchivoCategoria">Identificador de tipo de categoría de archivo</param>
    ''' <param name="sClasificador">Clasificador</param>
    ''' <param name="sUsuario">Usuario que realiza la operación</param>
    Public Sub EliminarArchivosCategoriaEnDocumento(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdTipoArchivoCategoria As ComponentesDeServidor.Constantes.TiposCategoriasArchivos, ByVal sClasificador As String, ByVal sUsuario As String)
        Dim command As IDbCommand
        Dim dsArchivos As New DataSet
        Dim drArchivo As DataRow

        Try

            command = Consultas.dbCmdSelectArchivosCategorias(iIdExpediente, iIdDocumento, iIdTipoArchivoCategoria, sClasificador)
            ' The read runs inside dbTrans, so it sees rows changed earlier in the same
            ' transaction.
            command.Transaction = dbTrans
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(command, dsArchivos, "Archivos")

            ' Each call runs in the same transaction and re-reads the sibling rows, so rows
            ' already deleted earlier in this loop no longer count. For two rows sharing one
            ' Ruta, the first call sees a count of two and copies the file. The second call
            ' sees a count of one and moves it.
            For Each drArchivo In dsArchivos.Tables("Archivos").Rows

                ' sClasificador is passed on so that each deletion searches for siblings with
                ' the same clasificador as this list.
                Me.EliminarArchivoCategoria(dbTrans, drArchivo.Item("id_archivo"), iIdTipoArchivoCategoria, sClasificador, sUsuario)
            Next
        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Elimina el archivo perteneciente a una categoría de archivos 
    ''' </summary>
    ''' <param name="dbTrans">Transacción en curso</param>
    ''' <param name="iIdArchivo">Identificador de archivo</param>
    ''' <param name="iIdTipoArchivoCategoria">Identificador de tipo de archivo</param>
    ''' <param name="sClasificador">Clasificador</param>
    ''' <param name="sUsuario">Usuario que realiza la operación</param>
    Public Sub EliminarArchivoCategoria(ByVal dbTrans As IDbTransaction, ByVal iIdArchivo As Integer, ByVal iIdTipoArchivoCategoria As ComponentesDeServidor.Constantes.TiposCategoriasArchivos, ByVal sClasificador As String, ByVal sUsuario As String)

        Dim dsArchivo As DataSet
        Dim drArchivo As DataRow
        Dim command As IDbCommand

        Dim sRutaAlmacen, sRutaRelativaHistorico, sRutaHistorico, sRutaReal, sRutaRelativa As String
        Dim sRutaRealHistorico, sNuevoNombre, sRutaBBDDHistorico As String
        Try

            'Obtenemos el archivo
            dsArchivo = New DataSet
            command = Consultas.dbCmdSelectArchivoCategorias(iIdArchivo)
            command.Transaction = dbTrans
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(command, dsArchivo, "Archivo")
            ' Rows(0) requires the file row to exist. An unknown iIdArchivo ends as a logged
            ' LogSavedException.
            drArchivo = dsArchivo.Tables(0).Rows(0)

            'Recupero la ruta del archivo
            sRutaAlmacen = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("DocumentacionDocumentos")
            sRutaRelativa = drArchivo("Ruta")
            sRutaReal = Path.Combine(sRutaAlmacen, sRutaRelativa)

            'Si existe el archivo
            If File.Exists(sRutaReal) Then

                Dim sRutaHistoricoCompleta As String

                'Obtenemos la carpeta de histórico
                Dim fichero As FileInfo
                fichero = New FileInfo(sRutaRelativa)
                ' The history folder is a "Historico" folder beside the file, and this path is
                ' relative to the store. For a Ruta of "EXP1\12\plano.pdf" it is
                ' "EXP1\12\Historico". Ruta must contain a backslash; otherwise LastIndexOf
                ' returns -1 and Substring throws.
                sRutaRelativaHistorico = Path.Combine(sRutaRelativa.Substring(0, sRutaRelativa.LastIndexOf("\")), "Historico")
                sRutaHistorico = Path.Combine(sRutaAlmacen, sRutaRelativaHistorico)

                'Si la carpeta de histórico no existe la creamos
                If Not Directory.Exists(sRutaHistorico) Then Directory.CreateDirectory(sRutaHistorico)

                'Hacemos el movimiento
                'OJO! El fichero ya no puede ir a Historico si coincide el nombre del que esta pasando a historico
                sNuevoNombre = IOUtils.GetFileNameFromPath(sRutaReal)
                sNuevoNombre = IOUtils.GetFileNameWithoutExtension(sNuevoNombre)
                ' The history name is the original base name, then "_", then year, month, day,
                ' hour, minute, second and millisecond concatenated with no padding or
                ' separators. The extension is always ".pdf", whatever the original extension
                ' was. File.Move and File.Copy throw if a file with that name already exists
                ' in the history folder.
                sNuevoNombre = sNuevoNombre & "_" & Now.Year & Now.Month & Now.Day & Now.Hour & Now.Minute & Now.Second & Now.Millisecond & ".pdf"
                sRutaRealHistorico = Path.Combine(sRutaHistorico, sNuevoNombre)

                'Movemos el archivo actual a la ruta hisotrica
                sRutaBBDDHistorico = Path.Combine(sRutaRelativaHistorico, sNuevoNombre)

                Dim dsArchivos As DataSet
                Dim dwArchivosMismaRuta As DataView
                Dim iIdDocumentoComprobar As Integer
                ' For Biblioteca files, the sibling search and the history row use -1 as the
                ' document id instead of the row's Id_Documento.
                If iIdTipoArchivoCategoria = ComponentesDeServidor.Constantes.TiposCategoriasArchivos.Biblioteca Then
                    iIdDocumentoComprobar = -1
                Else
                    iIdDocumentoComprobar = drArchivo("Id_Documento")
                End If

                'Comprobamos si existe algún archivo con la ruta a la que apunta nuestro archivo
                command = Consultas.dbCmdSelectArchivosCategorias(drArchivo("Id_Expediente"), iIdDocumentoComprobar, iIdTipoArchivoCategoria, sClasificador)
                ' The sibling search runs inside dbTrans, so rows already deleted in this
                ' transaction are not counted.
                command.Transaction = dbTrans
                dsArchivos = New DataSet
                Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(command, dsArchivos, "Archivos")

                dwArchivosMismaRuta = dsArchivos.Tables(0).DefaultView
                ' Single quotes are doubled so the path stays a single string literal inside
                ' the DataView filter. For example, "d'obra\a.pdf" becomes 'd''obra\a.pdf'.
                dwArchivosMismaRuta.RowFilter = "Ruta = '" & sRutaRelativa.Replace("'", "''") & "'"

                'Si solo hay uno muevo, sino copia
                If dwArchivosMismaRuta.Count = 1 Then
                    File.Move(sRutaReal, sRutaRealHistorico)
                Else
                    File.Copy(sRutaReal, sRutaRealHistorico)
                End If

                'Almacenamos en el histórico
                command = Consultas.dbCmdInsertArchivosCategoriasHistorico(iIdArchivo, drArchivo("Id_Expediente"), _
                                                                          iIdDocumentoComprobar, _
                                                                          drArchivo("Id_Tipo_Archivo_categoria"), _
                                                                          drArchivo("id_tipo_archivo"),
                                                                          sClasificador, sRutaBBDDHistorico, drArchivo("Fecha_Alta"), New Object() {sUsuario})
                command.Transaction = dbTrans
                Generic.Databases.Database.Item("DBCentral").ExecuteQuery(command)

            End If

            'Eliminamos de la Base de Datos
            command = Consultas.dbCmdDeleteArchivoCategorias(iIdArchivo)
            command.Transaction = dbTrans
            ' The row is deleted whether or not the physical file was found.
            Generic.Databases.Database.Item("DBCentral").ExecuteQuery(command)

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally

        End Try
    End Sub


    ''' <summary>
    ''' Elimina el archivo perteneciente a una categoría de archivos 
    ''' </summary>
    ''' <param name="dbTrans">Transacción en curso</param>
    ''' <param name="iIdArchivo">Identificador de archivo</param>
    ''' <param name="iIdTipoArchivoCategoria">Identificador de tipo de archivo</param>
    ''' <param name="sUsuario">Usuario que realiza la operación</param>
    Public Sub EliminarArchivoCategoria(ByVal dbTrans As IDbTransaction, ByVal iIdArchivo As Integer, ByVal iIdTipoArchivoCategoria As ComponentesDeServidor.Constantes.TiposCategoriasArchivos, ByVal sUsuario As String)

        Try

            ' Delegates with an empty clasificador, which reaches the sibling search and the
            ' history row unchanged.
            EliminarArchivoCategoria(dbTrans, iIdArchivo, iIdTipoArchivoCategoria, "", sUsuario)

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally

        End Try

    End Sub


    ''' <summary>
    ''' Elimina los archivos de todas las categorías enlazadas a estructura de un documento
    ''' </summary>
    ''' <param name="dbTrans">Transacción en curso</param>
    ''' <param name="iIdExpediente">Identificador del expediente</param>
    ''' <param name="iIdDocumento">Identificador del documento</param>
    Public Sub EliminarArchivosCategoriasEnDocumentoEnlazadosAEstructura(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)

        Dim command As IDbCommand
        Try
            ' Only database rows are deleted here. Unlike EliminarArchivoCategoria, no file is
            ' moved to the history folder and no history row is written.
            command = Consultas.dbCmdDeleteArchivoCategoriasDeDocumentoEnlazadasAEstructura(iIdExpediente, iIdDocumento)
            command.Transaction = dbTrans
            Generic.Databases.Database.Item("DBCentral").ExecuteQuery(command)

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally

        End Try


    End Sub

    ''' <summary>
    ''' Elimina un archivo del CFO
    ''' </summary>
    ''' <param name="iIdArchivo">Identificador del archivo</param>
    Public Sub EliminarCFOArchivo(ByVal iIdArchivo As Integer, ByVal sUsuario As String)

        Dim dbTrans As IDbTransaction
        Dim dbConn As IDbConnection

        Try

            ' Always opens its own transaction and passes it down, so the whole deletion
            ' commits or rolls back as one unit.
            dbTrans = Databases.Database.Item("DBCentral").OpenTransaction()
            dbConn = dbTrans.Connection

            EliminarCFOArchivo(dbTrans, iIdArchivo, sUsuario)

            ' Commits only after the history write and the delete have both succeeded.
            dbTrans.Commit()

        Catch ex As LogSavedException

            If Not dbTrans Is Nothing Then dbTrans.Rollback()
            Throw ex

        Catch ex As Exception

            If Not dbTrans Is Nothing Then dbTrans.Rollback()
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally

            Databases.Database.Item("DBCentral").CloseTransaction(dbTrans)
            Databases.Database.Item("DBCentral").CloseConnection(dbConn)

        End Try
    End Sub
#End Region

#Region "Archivos Generales"

#Region "Consulta"

    ''' <summary>
    ''' Obtiene el CFO de diligencia
    ''' </summary>
    ''' <param name="iIdExpediente">identificador de expediente</param>
    ''' <param name="iIdDocumento">identificador de documento</param>
    ''' <param name="iIdTipoCFOArchivo">identificador de tipo de archivo del cfo a obtener</param>
    ''' <returns>Información del cfo.Tablas:Documento_CFO_Archivos</returns>
    Private Function GetCFOArchivo(ByVal iIdExpediente As Int32, ByVal iIdDocumento As Int32, ByVal iIdTipoCFOArchivo As Integer) As DataSet

        Try

            Dim CommandSelect As IDbCommand = Consultas.dbCmdSelectArchivoCFO(iIdExpediente, iIdDocumento, iIdTipoCFOArchivo)
            Dim dataSet As New DataSet
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(CommandSelect, dataSet, "CFO_Archivo")
            Return dataSet

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally

        End Try
    End Function

    ''' <summary>
    ''' Obtiene los CFO's de un documento
    ''' </summary>
    ''' <param name="iIdExpediente">identificador de expediente</param>
    ''' <param name="iIdDocumento">identificador de documento</param>
    ''' <returns>Información de los archivos de cfo. Tablas:Documento_Archivos_CFO</returns>
    Private Function GetCFOArchivos(ByVal iIdExpediente As Int32, ByVal iIdDocumento As Int32) As DataSet

        Try

            Dim CommandSelect As IDbCommand = Consultas.dbCmdSelectArchivosCFO(iIdExpediente, iIdDocumento)
            Dim dataSet As New DataSet
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(CommandSelect, dataSet, "CFO_Archivos")
            Return dataSet

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally

        End Try
    End Function

#End Region

#End Region

End Class
