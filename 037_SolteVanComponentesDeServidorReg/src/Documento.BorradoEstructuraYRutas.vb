Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Databases
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Generic.WorkFlow
Imports System.Configuration
Imports Generic

Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable

#Region "Propiedades Privadas"

#Region "Declaraciones Privadas"

#End Region

#End Region


#Region "Metodos privados"

    ''' <summary>
    ''' BorrarEstructuraDocumentalParaInsertar
    ''' </summary>
    ''' <param name="iIdExpediente"></param>
    ''' <param name="iIdDocumento"></param>
    ''' <param name="dbTrans"></param>
    ''' <remarks></remarks>
    Private Sub BorrarEstructuraDocumentalParaInsertar(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByRef dbTrans As IDbTransaction)

        ' Removes only the structure rows of a document, leaving its files, signatures and
        ' histories in place. Every command joins the caller's transaction; nothing is committed
        ' or rolled back here.
        Dim dbCmd As IDbCommand = Nothing
        Dim dbCommandDeleteSuperficiesEstructuras As IDbCommand = Nothing

        Try

            'Primero borramos en tablas de estructuras, después en Archivos.

            'Se borran las superficies estructuradas de esa estructura
            dbCommandDeleteSuperficiesEstructuras = Consultas.dbCmdDeleteSuperficiesEstructuras(iIdExpediente, iIdDocumento)
            ' This runs before the structure deletes. Keep the order: the next two statements
            ' remove the structures these surfaces belong to.
            dbCommandDeleteSuperficiesEstructuras.Transaction = dbTrans
            Database("DBCentral").ExecuteQuery(dbCommandDeleteSuperficiesEstructuras)

            'Se borra primero la estructura de desfirmado (Firmantes)
            dbCmd = Consultas.dbCmdDeleteEstructuraDocumental(iIdExpediente, iIdDocumento, -1) 'TiposEstructuras.Desfirmado
            dbCmd.Transaction = dbTrans
            Database("DBCentral").ExecuteQuery(dbCmd)

            'Se borra después el resto de estructuras
            dbCmd = Consultas.dbCmdDeleteEstructuraDocumental(iIdExpediente, iIdDocumento, 1)
            dbCmd.Transaction = dbTrans
            Database("DBCentral").ExecuteQuery(dbCmd)


        Catch exLog As LogSavedException
            ' A LogSavedException has already been logged further down, so it passes through
            ' untouched. Any other exception is logged once here with both ids and replaced by
            ' LogSavedException. Rollback is left to whoever owns dbTrans.
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, CType(iIdExpediente, String), CType(iIdDocumento, String))
            Throw New LogSavedException
        Finally
            If Not dbCommandDeleteSuperficiesEstructuras Is Nothing Then dbCommandDeleteSuperficiesEstructuras.Dispose()
            dbCommandDeleteSuperficiesEstructuras = Nothing

            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' BorrarEstructuraDocumental
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub BorrarEstructuraDocumental(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByRef dbTrans As IDbTransaction)

        ' Deletes all stored data of a document inside dbTrans: protection rows, signature
        ' instances, send and open history, surfaces, structure links, trace and version data,
        ' structures, files and signed elements. No commit or rollback happens here.
        Dim dbCommand As IDbCommand = Nothing
        Dim dbCmd As IDbCommand = Nothing
        Dim dbCommandDeleteSuperficiesEstructuras As IDbCommand = Nothing

        Dim dbCmdDeleteInstanciasFirmas As IDbCommand = Nothing
        Dim dbCmdDeleteArchivos As IDbCommand = Nothing
        Dim dbCmdDeleteElementosFirmados As IDbCommand = Nothing
        Dim dbCmdDeleteArchivosHistEnvios As IDbCommand = Nothing
        Dim dbCmdDeleteArchivosHistAperturas As IDbCommand = Nothing

        Try

            'Primero borramos en tablas de estructuras, después en Archivos.

            '20120112:BORRADO FÍSICO DE LOS FICHEROS EN LA CARPETA TEMPORAL DE PROTECCIÓN
            Dim dSetIdsArchivos As DataTable = ObtenerIdsArchivos(iIdExpediente, iIdDocumento)

            ' With no files, every delete keyed on the file list is skipped, both here and at the
            ' end.
            If dSetIdsArchivos.Rows.Count > 0 Then
                ' Protection rows are cleared only outside TORNERA.
                If Not TORNERA Then
                    Dim dbCmdProteccion As IDbCommand = ConsultasEstructuras.dbCmdDeleteArchivosProteccion(dSetIdsArchivos)
                    dbCmdProteccion.Transaction = dbTrans
                    Database("DBCentral").ExecuteQuery(dbCmdProteccion)
                End If

                '27/09/2017 Hay que borrar las instancias de firma para que borre bien
                dbCmdDeleteInstanciasFirmas = Consultas.dbCmdDeleteInstanciasFirmas(dSetIdsArchivos)
                dbCmdDeleteInstanciasFirmas.Transaction = dbTrans
                Database("DBCentral").ExecuteQuery(dbCmdDeleteInstanciasFirmas)

                dbCmdDeleteInstanciasFirmas = Consultas.dbCmdDeleteInstanciasFirmasNuevas(dSetIdsArchivos)
                dbCmdDeleteInstanciasFirmas.Transaction = dbTrans
                Database("DBCentral").ExecuteQuery(dbCmdDeleteInstanciasFirmas)
                dbCmdDeleteArchivosHistEnvios = Consultas.dbCmdDeleteArchivosHistEnvios(dSetIdsArchivos)
                dbCmdDeleteArchivosHistEnvios.Transaction = dbTrans
                Database("DBCentral").ExecuteQuery(dbCmdDeleteArchivosHistEnvios)
                dbCmdDeleteArchivosHistAperturas = Consultas.dbCmdDeleteArchivosHistAperturas(dSetIdsArchivos)
                dbCmdDeleteArchivosHistAperturas.Transaction = dbTrans
                Database("DBCentral").ExecuteQuery(dbCmdDeleteArchivosHistAperturas)

            End If

            'Se borran las superficies estructuradas de esa estructura
            dbCommandDeleteSuperficiesEstructuras = Consultas.dbCmdDeleteSuperficiesEstructuras(iIdExpediente, iIdDocumento)
            dbCommandDeleteSuperficiesEstructuras.Transaction = dbTrans
            Database("DBCentral").ExecuteQuery(dbCommandDeleteSuperficiesEstructuras)


            'Se borran primero los archivos de estructuras y las acciones de esas estructuras ... si se quisiera guardar el tracking
            'ya que luego extraemos los IDEstructura de los registros que queremos borrar
            dbCommand = Consultas.dbCmdDeleteEstructuraDocumentalArchivos(iIdExpediente, iIdDocumento)
            dbCommand.Transaction = dbTrans
            Dim iCont As Integer = Database("DBCentral").ExecuteQuery(dbCommand)

            ' Study mode always deletes the trace data; otherwise it is deleted only when
            ' ActivarTraza equals 1. A missing key converts to 0 and skips the branch. Non-numeric
            ' text makes CDbl throw, which aborts the whole delete.
            If TORNERA OrElse CDbl(ConfigurationSettings.AppSettings.Get("ActivarTraza")) = 1 Then
                dbCmd = Consultas.dbCmdDeleteAccionesEstructuraDocumentalDeDocumento(iIdExpediente, iIdDocumento)
                dbCmd.Transaction = dbTrans
                Database("DBCentral").ExecuteQuery(dbCmd)

                dbCmd = Consultas.dbCmdDeleteFasesTemporalesEstructuraDocumentalDeDocumento(iIdExpediente, iIdDocumento)
                dbCmd.Transaction = dbTrans
                Database("DBCentral").ExecuteQuery(dbCmd)

                ' The version id has to be read before the delete at 157 removes the version row
                ' it comes from. That version's structures are deleted first, using this id.
                Dim ID_Version As Integer
                dbCmd = Database("DBCentral").NewCommand(" Select Id_Version from tp_versiones where id_expediente_genera_version= " & iIdExpediente.ToString & " And id_documento_genera_version =" & iIdDocumento.ToString)
                dbCmd.Transaction = dbTrans
                ID_Version = CInt(Database("DBCentral").GetScalarFromQuery(dbCmd))

                dbCmd = ConsultasEstructuras.dbCmdDeleteTpVersionEstructuras(ID_Version)
                dbCmd.Transaction = dbTrans
                Database("DBCentral").ExecuteQuery(dbCmd)

                dbCmd = ConsultasEstructuras.dbCmdDeleteTpVersionesDeDocumento(iIdExpediente, iIdDocumento)
                dbCmd.Transaction = dbTrans
                Database("DBCentral").ExecuteQuery(dbCmd)
            End If

            'Se borra primero el Fichero y el Fichero_Basico. Si se borra antes la estructura de archivos, donde va IDEstructura, no obtenemos
            'los IDEstructura del Fichero y del FicheroBasico y no lo borramos. (Borramos el fichero a mano porque se 
            'relaciona con ella misma por el IDEstructuraPadre)

            If TORNERA Then
                Dim dSetTmp As New DataSet
                'Primero borramos estructura Fichero
                dbCmd = Consultas.dbCmdDeleteEstructuraDocumental(iIdExpediente, iIdDocumento, TiposEstructuras.Fichero)
                dbCmd.Transaction = dbTrans
                Database("DBCentral").ExecuteQuery(dbCmd)
                dbCmd = Consultas.dbCmdDeleteEstructuraDocumental(iIdExpediente, iIdDocumento, TiposEstructuras.FicheroBasico)
                dbCmd.Transaction = dbTrans
                Database("DBCentral").ExecuteQuery(dbCmd)
                '20141113 - seguramente aquí no tenga que pasar nada, pero lo metemos para que no se queden registros huerfanos.

                'Ahora borro las estructuras negativas (Firmantes) antes de borrar las positivas.
                dbCmd = Consultas.dbCmdSelectEstructuraDocumental(iIdExpediente, iIdDocumento, -1) 'TiposEstructuras.Desfirmado
                dbCmd.Transaction = dbTrans
                ' Each select fills its own named table in dSetTmp, so the positive select does
                ' not overwrite the negative one.
                Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetTmp, "EstructurasNegativas")

                ' iCont is reused as the loop counter. An empty table runs no iterations.
                For iCont = 0 To dSetTmp.Tables("EstructurasNegativas").Rows.Count - 1
                    dbCmd = Consultas.dbCmdDeleteEstructuraDocumental(CInt(dSetTmp.Tables("EstructurasNegativas").Rows(iCont)("id_estructura")))
                    dbCmd.Transaction = dbTrans
                    Database("DBCentral").ExecuteQuery(dbCmd)
                Next

                'Borramos las estructures positivas (Tipo Trámite)
                dbCmd = Consultas.dbCmdSelectEstructuraDocumental(iIdExpediente, iIdDocumento, 1)
                dbCmd.Transaction = dbTrans
                Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetTmp, "EstructurasPositivas")

                For iCont = 0 To dSetTmp.Tables("EstructurasPositivas").Rows.Count - 1
                    dbCmd = Consultas.dbCmdDeleteEstructuraDocumental(CInt(dSetTmp.Tables("EstructurasPositivas").Rows(iCont)("id_estructura")))
                    dbCmd.Transaction = dbTrans
                    Database("DBCentral").ExecuteQuery(dbCmd)
                Next

                ' In both branches, Entrega structures go after the signer and procedure
                ' structures.
                dbCmd = Consultas.dbCmdDeleteEstructuraDocumental(iIdExpediente, iIdDocumento, TiposEstructuras.Entrega)
                dbCmd.Transaction = dbTrans
                Database("DBCentral").ExecuteQuery(dbCmd)

                'Las fases temporales de las estructuras.
                dbCmd = Consultas.dbCmdDeleteFasesTemporalesDeDocumento(iIdExpediente, iIdDocumento)
                dbCmd.Transaction = dbTrans
                Database("DBCentral").ExecuteQuery(dbCmd)
            Else

                dbCmd = Consultas.dbCmdDeleteEstructuraDocumental(iIdExpediente, iIdDocumento, TiposEstructuras.Fichero)
                dbCmd.Transaction = dbTrans
                Database("DBCentral").ExecuteQuery(dbCmd)

                dbCmd = Consultas.dbCmdDeleteEstructuraDocumental(iIdExpediente, iIdDocumento, TiposEstructuras.FicheroBasico)
                dbCmd.Transaction = dbTrans
                Database("DBCentral").ExecuteQuery(dbCmd)

                'Ahora borro las estructuras positivas y negativas de la tabla de estructuras, en vez de hacerlo una a una

                dbCmd = Consultas.dbCmdDeleteEstructuraDocumental(iIdExpediente, iIdDocumento)
                dbCmd.Transaction = dbTrans
                Database("DBCentral").ExecuteQuery(dbCmd)

                dbCmd = Consultas.dbCmdDeleteEstructuraDocumental(iIdExpediente, iIdDocumento, TiposEstructuras.Entrega)
                dbCmd.Transaction = dbTrans
                Database("DBCentral").ExecuteQuery(dbCmd)

                ' Outside study mode, the temporal phases are deleted only when ActivarTraza
                ' equals 1, whereas study mode always deletes them.
                If CDbl(ConfigurationSettings.AppSettings.Get("ActivarTraza")) = 1 Then
                    'Las fases temporales de las estructuras.
                    dbCmd = Consultas.dbCmdDeleteFasesTemporalesDeDocumento(iIdExpediente, iIdDocumento)
                    dbCmd.Transaction = dbTrans
                    Database("DBCentral").ExecuteQuery(dbCmd)
                End If
            End If

            If dSetIdsArchivos.Rows.Count > 0 Then
                'Finalmente se borran los archivos
                dbCmdDeleteArchivos = Consultas.dbCmdDeleteArchivos(dSetIdsArchivos)
                dbCmdDeleteArchivos.Transaction = dbTrans
                Database("DBCentral").ExecuteQuery(dbCmdDeleteArchivos)

                'Finalmente se borran los elementos (Ica) firmados
                dbCmdDeleteElementosFirmados = Consultas.dbCmdDeleteElementosFirmados(dSetIdsArchivos)
                dbCmdDeleteElementosFirmados.Transaction = dbTrans
                Database("DBCentral").ExecuteQuery(dbCmdDeleteElementosFirmados)

            End If

            '20121130 Esto ya se ha hecho en en método ReemplazarParaSiguienteFase ... y puede provocar el borrado de archivos
            'que corresponden al siguiente estado
            'Lo volvemos a meter para borrar las Polizas cuando se hacen reparaciones ya que los archivos que se borran corresponden
            'al mismo estado
            '20180628 - COAGUAR-264. Cuado son documentos de másters, no tiene efectos.
            ' Esta comprobación se debería realizar también para el proyecto municipal
            If Not TORNERA Then
                Dim iIdTituloDocumento As Integer = iDameIdTituloDocumento(iIdExpediente, iIdDocumento)
                ' Only these two title ids trigger removal of protection rows for main-document
                ' files. Any other title id leaves them in place.
                If iIdTituloDocumento = 124 Or iIdTituloDocumento = 225 Then
                    ' Cuando es póliza de seguro o documento jurídico, es necesario eliminar el archivo de protección
                    Dim dbCmdArchivosCategorias As IDbCommand = Consultas.dbCmdSelectArchivosCategorias(iIdExpediente, iIdDocumento, TiposCategoriasArchivos.DocumentosPrincipales)
                    dbCmdArchivosCategorias.Transaction = dbTrans
                    Dim dSetOrig As New DataSet
                    Database("DBCentral").GetDataSetFromQuery(dbCmdArchivosCategorias, dSetOrig, "IdsArchivos")
                    ' Tables(0) is the "IdsArchivos" table filled above. An empty result skips the
                    ' delete.
                    If dSetOrig.Tables(0).Rows.Count > 0 Then
                        dbCmdArchivosCategorias = ConsultasEstructuras.dbCmdDeleteArchivosProteccion(dSetOrig.Tables(0))
                        dbCmdArchivosCategorias.Transaction = dbTrans
                        Database("DBCentral").ExecuteQuery(dbCmdArchivosCategorias)
                    End If
                End If
            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, CType(iIdExpediente, String), CType(iIdDocumento, String))
            Throw New LogSavedException
        Finally
            If Not dbCmdDeleteInstanciasFirmas Is Nothing Then dbCmdDeleteInstanciasFirmas.Dispose()
            dbCmdDeleteInstanciasFirmas = Nothing

            If Not dbCmdDeleteArchivosHistEnvios Is Nothing Then dbCmdDeleteArchivosHistEnvios.Dispose()
            dbCmdDeleteArchivosHistEnvios = Nothing

            If Not dbCmdDeleteArchivosHistAperturas Is Nothing Then dbCmdDeleteArchivosHistAperturas.Dispose()
            dbCmdDeleteArchivosHistAperturas = Nothing

            If Not dbCommandDeleteSuperficiesEstructuras Is Nothing Then dbCommandDeleteSuperficiesEstructuras.Dispose()
            dbCommandDeleteSuperficiesEstructuras = Nothing

            If Not dbCommand Is Nothing Then dbCommand.Dispose()
            dbCommand = Nothing

            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing

            If Not dbCmdDeleteArchivos Is Nothing Then dbCmdDeleteArchivos.Dispose()
            dbCmdDeleteArchivos = Nothing

            If Not dbCmdDeleteElementosFirmados Is Nothing Then dbCmdDeleteElementosFirmados.Dispose()
            dbCmdDeleteElementosFirmados = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Función privada que devuelve los IDEncargantes que tiene clasificado el expediente que se va a borrar.
    ''' </summary>
    ''' <param name="iIdExpediente"></param>
    ''' <param name="iIdDocumento"></param>
    ''' <returns>DataSet</returns>
    ''' <remarks>
    ''' Fecha: 25/01/2007
    ''' </remarks>
    Private Function DameIdsEncargantesABorrar(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet

        ' Picks the encargantes that are candidates for deletion: either those of this document,
        ' or those returned when -1 is passed in place of the document id.
        Dim dbCmd As IDbCommand = Nothing

        Try
            Dim dsDocTmp As New DataSet
            ' This read and the encargante reads below run without a transaction attached.
            dbCmd = Consultas.dbCmdSelectDocumentos(iIdExpediente, CType(iIdDocumento, String))
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsDocTmp, "Documentos")

            '20180619 - COAGUAR-235
            ' En documento de instrucciones, tabla registro_entrada
            If TORNERA OrElse (dsDocTmp.Tables("Documentos").Rows.Count > 0 AndAlso
            (Not dsDocTmp.Tables("Documentos").Rows(0)("id_tratamiento_formato") = TiposFormatos.Numérico _
            Or dsDocTmp.Tables("Documentos").Rows(0)("id_aplicacion_origen") = TiposAplicacionesOrigen.EREG)) Then
                dbCmd = Consultas.dbCmdSelectIdsEncargantes(iIdExpediente, iIdDocumento)
                Dim dsIdsEncargantes As New DataSet
                Database("DBCentral").GetDataSetFromQuery(dbCmd, dsIdsEncargantes, "Encargantes")

                Return dsIdsEncargantes
            Else
                dbCmd = Consultas.dbCmdSelectIdsEncargantes(iIdExpediente, -1)
                Dim dsIdsEncargantes As New DataSet
                Database("DBCentral").GetDataSetFromQuery(dbCmd, dsIdsEncargantes, "Encargantes")

                Return dsIdsEncargantes
            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, CType(iIdExpediente, String), CType(iIdDocumento, String))
            Throw New LogSavedException

        Finally
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
        End Try

    End Function

#End Region
    
#Region "Métodos exclusivos para pruebas, no ser usados en Producción"

    'Métodos accesibles que sirven para borrar los objetos cuando no llaman a BorrarExpedientes

#Region "Métodos Públicos"

    ''' <summary>
    ''' Borra la carpeta y los documentos asociados a esa carpeta tal y como lo haría el método DeleteFolder
    ''' </summary>
    ''' <remarks>ATENCIÓN: se usa exclusivamente para pruebas, en producción se borra desde el servidor</remarks>
    Public Sub BorrarCarpeta(ByVal iIdExpediente As Integer, ByVal iIdCarpeta As Integer, ByVal dbTrans As IDbTransaction)

        ' dbTrans may be Nothing. In that case the command runs without being attached to any
        ' transaction.
        Try
            Dim dbCmd As IDbCommand = Consultas.dbCmdDeleteCarpeta(iIdExpediente, iIdCarpeta)
            If dbTrans IsNot Nothing Then dbCmd.Transaction = dbTrans
            Database("DBCentral").ExecuteQuery(dbCmd)
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "Métodos privados Auxiliares"

    ''' <summary>
    ''' Borra los encargantes que estén aislados tal y como lo haría el método BorrarEncargantes
    ''' </summary>
    ''' <param name="dSetIds">DataSet que contiene los encargantes a borrar</param>
    ''' <remarks>
    ''' Fecha: 31/01/2007
    ''' </remarks>
    Private Sub BorrarEncargantes(ByVal dSetIds As DataSet, ByRef dbTrans As IDbTransaction)

        ' Reads ids from column 0 of table "Encargantes". An encargante is deleted only when the
        ' count of its documents is zero. An empty table deletes nothing.
        Dim x As Integer
        Dim dbCmd As IDbCommand
        Dim dbCmd2 As IDbCommand
        Dim objEntidad As New Entidad

        Try
            For x = 0 To dSetIds.Tables("Encargantes").Rows.Count - 1
                'Antes de borrar el encargante se mira si tiene o no documentos algo en alguna carpeta
                dbCmd2 = Consultas.dbCmdCountDocumentosDeEncargante(CType(dSetIds.Tables("Encargantes").Rows(x).Item(0), Integer))

                dbCmd2.Transaction = dbTrans

                'Si el encargante no contiene ningún documento en ninguna carpeta los borramos. Si lo contiene no se borra.
                If Database("DBCentral").GetScalarFromQuery(dbCmd2) = 0 Then
                    ' Each encargante gets its own try. A referential-integrity error skips that
                    ' encargante and the loop moves on to the next one. Any other error leaves the
                    ' loop through the outer catch, which logs it and throws LogSavedException.
                    Try
                        'Borramos de la tabla de encargantes.
                        dbCmd = SolteVan.ComponentesDeServidor.Consultas.dbCmdDeleteGenerico(CType(dSetIds.Tables("Encargantes").Rows(x).Item(0), Integer), "Encargantes", "Id_Encargante")
                        dbCmd.Transaction = dbTrans
                        Database("DBCentral").ExecuteQuery(dbCmd)

                        dbCmd = SolteVan.ComponentesDeServidor.Consultas.dbCmdDeleteGenerico(CType(dSetIds.Tables("Encargantes").Rows(x).Item(0), Integer), "Entidades_Propietarios", "Id_Entidad")
                        dbCmd.Transaction = dbTrans
                        Database("DBCentral").ExecuteQuery(dbCmd)

                        'Borramos de la tabla de entidades.                    
                        objEntidad.BorrarEntidadEncargante(CType(dSetIds.Tables("Encargantes").Rows(x).Item(0), Integer), dbTrans)

                    Catch ex As Exception
                        'Habrá encargantes que estén relacionados con otras tablas y no podremos borrarlos por lo que no pasa nada.
                        'Si salta el error por violacion de la integridad referencial lo cogemos y seguimos con el siguiente encargante.
                        If Not Database("DBCentral").CheckErrorNumber(ex, DBProvider.ErrorTypes.ForeignKeyViolation) Then
                            Throw ex
                        End If
                    End Try
                End If

            Next
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Borra los estados asociados a un id de documento de workflow
    ''' </summary>
    ''' <param name="iIdExpediente"></param>
    ''' <param name="iIdDocumento"></param>
    ''' <param name="dbTrans"></param>
    ''' <remarks>ATENCIÓN, usada exclusivamente en pruebas (no se usa en producción)</remarks>
    Friend Sub BorrarEstadosDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal dbTrans As IDbTransaction)

        Dim dbCmd As IDbCommand

        Try
            ' The workflow object id is looked up first. A Nothing result means no workflow
            ' object, and nothing is deleted.
            Dim oIdObjetoWF
            'Obtenec Id Objeto Workflow del Documento
            dbCmd = Consultas.dbCmdSelectIdWorkFlowDocumento(iIdDocumento, iIdExpediente)
            dbCmd.Transaction = dbTrans

            oIdObjetoWF = Database("DBCentral").GetScalarFromQuery(dbCmd)

            If Not oIdObjetoWF Is Nothing Then
                ' DirectCast only unboxes an Integer. A scalar of another numeric type, or DBNull,
                ' throws InvalidCastException, and the error is logged.
                Dim iIdObjetoWorkflow As Integer = DirectCast(oIdObjetoWF, Integer)
                ' This resolves to the (Integer, IDbTransaction) overload, not to a recursive call
                ' of this method.
                BorrarEstadosDocumento(iIdObjetoWorkflow, dbTrans)
            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Borra los estados asociados a un id de objeto workflow
    ''' </summary>
    ''' <param name="iIdObjetoWorkflow"></param>
    ''' <remarks>ATENCIÓN, usada exclusivamente en pruebas (no se usa en producción)</remarks>
    Friend Sub BorrarEstadosDocumento(ByVal iIdObjetoWorkflow As Integer, ByVal dbTrans As IDbTransaction)

        Dim dbCmd As IDbCommand

        Try
            dbCmd = Consultas.dbcmddeleteEstadosIdObjetoWorkflow(iIdObjetoWorkflow)
            dbCmd.Transaction = dbTrans
            Database("DBCentral").ExecuteQuery(dbCmd)

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Borra los tramites, procesos y estados asociados al Objeto del workflow que se pasa como parámetro
    ''' </summary>
    ''' <param name="iIdExpediente"></param>
    ''' <param name="iIdDocumento"></param>
    ''' <remarks>ATENCIÓN, usada exclusivamente en pruebas (no se usa en producción)</remarks>
    Friend Sub BorrarWorkFlowProcesos(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal dbTrans As IDbTransaction)

        Dim oIdObjetoWF
        Dim dbCmd As IDbCommand
        Dim dSetIdsTWf As New DataSet

        Try
            'Obtenec Id Objeto Workflow del Documento
            dbCmd = Consultas.dbCmdSelectIdWorkFlowDocumento(iIdDocumento, iIdExpediente)
            dbCmd.Transaction = dbTrans

            oIdObjetoWF = Database("DBCentral").GetScalarFromQuery(dbCmd)

            If Not oIdObjetoWF Is Nothing Then
                Dim iIdObjetoWorkflow As Integer = DirectCast(oIdObjetoWF, Integer)
                ' Process objects are deleted before their history entries.
                BorrarWorkFlowProcesosObjetos(iIdObjetoWorkflow, dbTrans)
                BorrarWorkFlowProcesosObjetosHistorico(iIdObjetoWorkflow, dbTrans)
            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dSetIdsTWf = Nothing
            oIdObjetoWF = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Borra los tramites, procesos y estados asociados al Objeto del workflow que se pasa como parámetro
    ''' </summary>
    ''' <param name="iIdObjetoWorkflow">Identificador del objeto workflow</param>
    ''' <remarks>ATENCIÓN, usada exclusivamente en pruebas (no se usa en producción)</remarks>
    Friend Sub BorrarWorkFlowProcesosObjetos(ByVal iIdObjetoWorkflow As Integer, ByVal dbTrans As IDbTransaction)

        Dim dbCmd As IDbCommand

        Try
            dbCmd = Consultas.dbcmddeleteWorkflowProcesosObjetos(iIdObjetoWorkflow)
            dbCmd.Transaction = dbTrans
            Database("DBCentral").ExecuteQuery(dbCmd)

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Borra los tramites, procesos y estados asociados al Objeto del workflow que se pasa como parámetro
    ''' </summary>
    ''' <param name="iIdObjetoWorkflow">Identificador del objeto workflow</param>
    ''' <remarks>ATENCIÓN, usada exclusivamente en pruebas (no se usa en producción)</remarks>
    Friend Sub BorrarWorkFlowProcesosObjetosHistorico(ByVal iIdObjetoWorkflow As Integer, ByVal dbTrans As IDbTransaction)

        Dim dbCmd As IDbCommand

        Try
            dbCmd = Consultas.dbcmddeleteWorkflowProcesosObjetosHistorico(iIdObjetoWorkflow)
            dbCmd.Transaction = dbTrans
            Database("DBCentral").ExecuteQuery(dbCmd)

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub


    ''' <summary>
    ''' Borra los avisos pendientes asociados a un documento destino
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del expediente asociado al documento</param>
    ''' <param name="iIdDocumento">Identificador de documento</param>
    ''' <remarks></remarks>
    Private Sub DeleteDocumentoAvisosPendientes(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal dbTrans As IDbTransaction)

        Dim dbCmd As IDbCommand = Nothing

        Try

            ' First the notices where this document is the destination are deleted, then the
            ' waiting notices of the document itself. Both run in dbTrans.
            dbCmd = Consultas.dbCmdDeleteDocumentoDestinoAvisosEnEsperaSqlServer(iIdExpediente, iIdDocumento)
            dbCmd.Transaction = dbTrans
            Database("DBCentral").ExecuteQuery(dbCmd)

            dbCmd = Consultas.dbCmdDeleteDocumentoAvisosEnEspera(iIdExpediente, iIdDocumento)
            dbCmd.Transaction = dbTrans
            Database("DBCentral").ExecuteQuery(dbCmd)

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dbCmd = Nothing
        End Try

    End Sub

#Region "Métodos privados para Actualizar las rutas de los documentos de un expediente"

    ''' <summary>
    ''' Devuelve los id_archivos asociados al expediente de origen para poder actualizar la ruta
    ''' </summary>
    ''' <param name="sCodExpedienteAntiguo">Identificador del codExpediente Viejo</param>
    ''' <returns>Devuelve los id_archivos asociados al expediente de origen</returns>
    ''' <remarks></remarks>
    Private Function dSetIdArchivos(ByVal sCodExpedienteAntiguo) As DataSet

        ' The parameter has no declared type, so it is Object. The query runs without a
        ' transaction.
        Try
            Dim dbCmd As IDbCommand
            dbCmd = ConsultasEstructuras.dbCmdSelectIdArchivos(sCodExpedienteAntiguo)

            'Sacado de la prop. DishTable del documento
            Dim dSet As New DataSet

            ' The table name "Ids_Archivo" is what ActualizaRutaDeArchivo reads.
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSet, "Ids_Archivo")

            Return dSet
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try


    End Function

    ''' <summary>
    ''' Actualiza la ruta de los archivos con el codExpediente Nuevo
    ''' </summary>
    ''' <param name="sCodExpedienteAntiguo">Identificadro del codExpediente Viejo</param>
    ''' <param name="sCodExpedienteNuevo">Identificador del codExpediente Nuevo</param>
    ''' <remarks></remarks>
    Private Sub ActualizaRutaDeArchivo(ByVal sCodExpedienteAntiguo As String, ByVal sCodExpedienteNuevo As String)

        Try

            Dim iCont As Integer

            ' Each file gets its own read and update. None of them is attached to a transaction.
            Dim dSet As DataSet = dSetIdArchivos(sCodExpedienteAntiguo)

            If dSet.Tables("Ids_Archivo").Rows.Count > 0 Then
                For iCont = 0 To dSet.Tables("Ids_Archivo").Rows.Count - 1
                    ActualizaRuta(CInt(dSet.Tables("Ids_Archivo").Rows(iCont).Item(0)), sCodExpedienteAntiguo, sCodExpedienteNuevo)
                Next iCont
            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Actualiza las rutas de Archivos 
    ''' </summary>
    ''' <param name="iIdArchivo">Identificador del archivo</param>
    ''' <param name="sCodExpedienteAntiguo">Identificador del codExpediente Viejo</param>
    ''' <param name="sCodExpedienteNuevo">Identificador del codExpediente Nuevo</param>
    ''' <remarks></remarks>
    Private Sub ActualizaRuta(ByVal iIdArchivo As Integer, ByVal sCodExpedienteAntiguo As String, ByVal sCodExpedienteNuevo As String)

        Try
            Dim dbCmd As IDbCommand
            dbCmd = ConsultasEstructuras.dbCmdSelectRutaFromIdArchivo(iIdArchivo)
            Dim sRuta As String = CStr(Database("DBCentral").GetScalarFromQuery(dbCmd))
            ' Everything before the first backslash is replaced by the new code. For example, with
            ' sRuta "A-01\planos\p1.pdf" and new code "B-07", the result is "B-07\planos\p1.pdf".
            ' A stored path with no backslash makes IndexOf return -1, so Substring throws; that
            ' is logged and rethrown as LogSavedException.
            Dim sNuevaRuta As String = sCodExpedienteNuevo & sRuta.Substring(sRuta.IndexOf("\"), (sRuta.Length - sRuta.IndexOf("\")))

            dbCmd = ConsultasEstructuras.dbCmdUpdateRutaArchivo(iIdArchivo, sNuevaRuta)
            Database("DBCentral").ExecuteQuery(dbCmd)

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Devuelve el codExpediente a partir del idExpediente
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del expediente </param>
    ''' <returns>Devuelve el codExpediente a partir del idExpediente</returns>
    ''' <remarks></remarks>
    Private Function sCodigoExpedienteFromIdExpediente(ByVal iIdExpediente As Integer)

        Try

            ' Passing Nothing selects the two-parameter overload, so the lookup runs without a
            ' transaction. No return type is declared, so the result is Object.
            Return sCodigoExpedienteFromIdExpediente(Nothing, iIdExpediente)
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Devuelve el codExpediente a partir del idExpediente
    ''' </summary>
    ''' <param name="dbtrans">Nos indica si es una transacción</param>
    ''' <param name="iIdExpediente">Identificador del expediente </param>
    ''' <returns>Devuelve el codExpediente a partir del idExpediente</returns>
    ''' <remarks></remarks>
    Private Function sCodigoExpedienteFromIdExpediente(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer)

        Try
            Dim dbCmd As IDbCommand
            dbCmd = Consultas.dbCmdSelectCodigoExpediente(iIdExpediente)
            ' The transaction is attached only when one is supplied.
            If Not dbtrans Is Nothing Then
                dbCmd.Transaction = dbtrans
            End If
            Dim sCodExpediente As String = CStr(Database("DBCentral").GetScalarFromQuery(dbCmd))

            Return sCodExpediente

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

#End Region

#End Region

#End Region

End Class
