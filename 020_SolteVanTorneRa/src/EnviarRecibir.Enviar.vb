' Sends locally created records and documents to the server during synchronisation and replaces
' local temporary identifiers with the ones the server returns. PrepararEnvio gathers the new rows
' into one DataSet. Enviar sends ids, receives the server's codes, copies each expediente's
' document folder under its new code, rewrites local ids, then uploads management data and files.
' ConsolidarDatos uses the folder lists that Enviar records in oArrayDirectoriosAntiguos and
' oArrayDirectoriosNuevos to delete either the old or the new folders, depending on the server's
' reply. Unexpected exceptions are logged once and rethrown as LogSavedException, while
' LogSavedException itself passes through unchanged.
Imports System.Web.Services.Protocols
Imports SolteVan.TorneRa.AccesoWebService
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.ServiceComponents
Imports System.IO
Imports System.Web
Imports System.Web.Services
Imports Generic.Databases
Imports SolteVan.EvlaRex.BaseItems
Imports Generic.Security
Imports Generic.AppUpdater
Imports Gui.Forms
Imports Generic.Resources
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Seguridad


Partial Class EnviarRecibir
    Implements IDisposable


    ''' <summary>
    ''' Builds the outgoing DataSet by passing the same dSet to each Obtener* call, followed by the
    ''' ids of workflow, notices, signed elements and signature instances.
    ''' </summary>
    Private Function PrepararEnvio() As DataSet
        Try
            Dim dSet As New DataSet

            ObtenerExpedientesNuevosEnviar(dSet)
            ObtenerSuperficiesExpedientesNuevosAEnviar(dSet)
            ObtenerConceptosEconomicosAsemasAEnviar(dSet)
            ObtenerMinutasNuevasEnviar(dSet)
            ObtenerEncargantesNuevosEnviar(dSet)
            ObtenerDomiciliosNuevosEnviar(dSet)
            ObtenerTelefonosNuevosEnviar(dSet)
            ObtenerMailsNuevosEnviar(dSet)
            ObtenerDocumentosNuevosEnviar(dSet)
            ObtenerSuperficiesBaremarNuevosAEnviar(dSet)
            ObtenerEstructurasDocumentalesNuevas(dSet)

            ' Errors while reading document-structure observations are caught and ignored, so the
            ' remaining steps still run.
            Try
                ObtenerEstructurasDocumentalesObservacionesNuevas(dSet)
            Catch ex As Exception

            End Try

            ' Same for technical-supervision surfaces: an exception here does not stop the rest of
            ' the preparation.
            Try
                ObtenerSuperficiesSupervisionTecnicaNuevosAEnviar(dSet)
            Catch ex As Exception

            End Try


            ObtenerIdsDeWorkflow(dSet)
            ObtenerIdsDeAvisos(dSet)
            ObtenerIdsDeElementosFirmados(dSet)
            ObtenerInstanciasFirmas(dSet)
            Return dSet

        Catch ex As LogSavedException
            ' Already logged further down, so it is rethrown as is to avoid logging it twice.
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Sends the resynchronisation data, as XML that includes the schema, to
    ''' EnviarRecibirServidor.ConsolidarDatos, authenticated with the token serial number and its
    ''' signature.
    ''' </summary>
    Private Sub ConsolidarDatos(ByVal sNumeroSerie As String, ByVal sFirmaNumeroSerie As String, ByVal dSetResincronizacion As DataSet)
        Dim sXmlOk As String
        Try
            Dim sXmlSincro As String = XmlUtils.GetXmlDataAndSchemaFromDataset(dSetResincronizacion)
            sXmlOk = EjecutarConAutentificacion(sNumeroSerie, sFirmaNumeroSerie, GetType(SolteVan.ComponentesDeServidor.Sincronizacion.EnviarRecibirServidor).Name, "ConsolidarDatos", _
                                                            EstadoDeUsuario.IdEntidadUsuario, sXmlSincro)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Folder cleanup runs even when the call throws. Paths are sRutaBase, a backslash and
            ' the expediente code: base Base and code X give Base\X.
            Dim oEst As New SolteVan.ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
            Dim sRutaBase As String = oEst.DameRutaBaseEstructuraDocumental

            ' On a reply equal to XML_OK, the folders under the old codes are deleted recursively.
            ' Any other reply deletes the new-code copies instead and keeps the originals.
            If sXmlOk = XML_OK Then
                ' The lists stay Nothing until Enviar creates them, and then nothing is deleted.
                If Not oArrayDirectoriosAntiguos Is Nothing Then
                    For i As Integer = 0 To oArrayDirectoriosAntiguos.Count - 1
                        Directory.Delete(sRutaBase & "\" & oArrayDirectoriosAntiguos(i), True)
                    Next
                End If
            Else
                If Not oArrayDirectoriosNuevos Is Nothing Then
                    For i As Integer = 0 To oArrayDirectoriosNuevos.Count - 1
                        Directory.Delete(sRutaBase & "\" & oArrayDirectoriosNuevos(i), True)
                    Next
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Sends the ids of new local records to the server and applies the server's replies locally. A
    ''' token is required, because its serial number and signature authenticate each server call.
    ''' Returns the Documentos table of the management data, or Nothing when no token is available.
    ''' </summary>
    Private Function Enviar(ByVal dSetIds As DataSet, ByVal oArrayDocumentos As ArrayList) As DataTable
        Dim bErrores As Boolean
        Dim bOk As Boolean
        Dim dbTrans As IDbTransaction = Nothing
        Dim oDtFicherosEnviar As DataTable = Nothing
        Dim sXmlGuardado As String
        Dim sRutaBase As String

        Dim bIntroducido As Boolean
        Try
            bOk = False
            Dim sXmlSincro As String = XmlUtils.GetXmlDataAndSchemaFromDataset(dSetIds)

            ' When no token is marked as entered, the user is prompted. Cancel stops the send, and
            ' any other answer continues to the check below.
            If Not EstadoDeUsuario.TokenIntroducido Then
                Dim iRes As System.Windows.Forms.DialogResult = WinMsgForm.ShowTokenWindow(ResourcesPool.GetString("TextInsertarToken"))
                If iRes = Windows.Forms.DialogResult.Cancel Then
                    bIntroducido = False
                Else
                    bIntroducido = True
                End If
            Else
                bIntroducido = True
            End If

            ' If the prompt was not cancelled but EstadoDeUsuario.TokenIntroducido is still false,
            ' the error branch runs.
            If bIntroducido = True AndAlso EstadoDeUsuario.TokenIntroducido = True Then
                Dim oAutentificacion As New Autenticacion
                Dim sNumeroSerieSmartCard As String
                Dim sFirmaNumeroSerieSmartCard As String
                ' The serial and signature read here authenticate both server calls below.
                oAutentificacion.ObtenerNumSerieTokenYFirmaDelMismo(sNumeroSerieSmartCard, sFirmaNumeroSerieSmartCard)

                ' The XML reply is parsed into dSetCodigos, whose tables (CodsExpedientes,
                ' Expedientes, IdsAvisos and others) drive every following step. sXmlGuardado is
                ' kept so the generic catch can log it alongside the error.
                sXmlGuardado = EjecutarConAutentificacion(sNumeroSerieSmartCard, sFirmaNumeroSerieSmartCard, GetType(SolteVan.ComponentesDeServidor.Sincronizacion.EnviarRecibirServidor).Name, "CrearExpedientesYEntidadesNuevosSincro", _
                                                               sXmlSincro, EstadoDeUsuario.IdEntidadUsuario)
                Dim dSetCodigos As DataSet = XmlUtils.GetDataSetFromXmlString(sXmlGuardado)

                ' Folders are duplicated only when the server returned expediente code pairs. The
                ' lists are recreated here, replacing any left from an earlier send.
                If dSetCodigos.Tables("CodsExpedientes").Rows.Count > 0 Then
                    Dim oEst As New SolteVan.ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
                    oArrayDirectoriosAntiguos = New ArrayList
                    oArrayDirectoriosNuevos = New ArrayList

                    Dim oIO As New IOUtils
                    sRutaBase = oEst.DameRutaBaseEstructuraDocumental

                    ' For each pair, the old code is looked up from Id_Antiguo and the new code is
                    ' read from Id_Nuevo. File paths are then rewritten, both codes are recorded
                    ' for ConsolidarDatos, and the old folder is copied whole into the new one.
                    ' Example: Id_Antiguo 5 maps to code A and Id_Nuevo is B, so Base\B is created
                    ' and Base\A is copied into it. Base\A stays until ConsolidarDatos.
                    For i As Integer = 0 To dSetCodigos.Tables("CodsExpedientes").Rows.Count - 1
                        Dim sCodExpedienteAntiguo As String = sCodigoExpedienteFromIdExpediente(CInt(dSetCodigos.Tables("CodsExpedientes").Rows(i).Item("Id_Antiguo")))
                        Dim sCodExpedienteNuevo As String = dSetCodigos.Tables("CodsExpedientes").Rows(i).Item("Id_Nuevo")

                        ActualizaRutaDeArchivo(sCodExpedienteAntiguo, sCodExpedienteNuevo)
                        oArrayDirectoriosAntiguos.Add(sCodExpedienteAntiguo)
                        oArrayDirectoriosNuevos.Add(sCodExpedienteNuevo)
                        Directory.CreateDirectory(sRutaBase & "\" & sCodExpedienteNuevo)

                        IOUtils.CopyDirectories(sRutaBase & "\" & sCodExpedienteAntiguo, sRutaBase & "\" & sCodExpedienteNuevo)
                        ' Lets the UI process messages between possibly long folder copies.
                        System.Windows.Forms.Application.DoEvents()
                    Next
                End If


                ' Expedientes ids are adjusted from CodsExpedientes before the general insert,
                ' update and delete passes, which also use dSetCodigos.
                PrepararIds(Nothing, dSetCodigos)

                ' dbTrans stays Nothing, so InsertarIds, ActualizarIds and BorrarIds get no
                ' transaction and the rollback branches in the catch blocks are skipped.
                dbTrans = Nothing

                ' bOk marks the span in which the catch blocks would roll back a transaction. It
                ' is cleared again once the files are sent.
                bOk = True
                InsertarIds(dbTrans, dSetCodigos)
                ActualizarIds(dbTrans, dSetCodigos)
                BorrarIds(dbTrans, dSetCodigos)

                'Salvo por el error de concurrencia
                Dim dSetExpedientesAutorizar_ActualizadoExpediente As DataSet = ObtenerDataSetAutorizadosYActualizacionesExpediente()
                Dim dSetDatos As New DataSet
                ' ComprobarArqAutorizados fills dSetDatos from the authorised and updated
                ' expedientes. CogerDatosEncargantesNuevos then adds the new encargantes using the
                ' server codes, and the combined set goes to ActualizarDatosGestion.
                Dim dtvFechaBaseConcurrencia As DateTime = ComprobarArqAutorizados(dSetExpedientesAutorizar_ActualizadoExpediente, dSetDatos)

                CogerDatosEncargantesNuevos(dSetDatos, dSetCodigos)

                Dim sXmlAEnviar As String = XmlUtils.GetXmlDataAndSchemaFromDataset(dSetDatos)
                EjecutarConAutentificacion(sNumeroSerieSmartCard, sFirmaNumeroSerieSmartCard, GetType(SolteVan.ComponentesDeServidor.Sincronizacion.EnviarRecibirServidor).Name, "ActualizarDatosGestion", _
                                                          sXmlAEnviar, EstadoDeUsuario.IdEntidadUsuario)

                ' The incoming document list still carries local ids, so it is remapped through
                ' the server's Expedientes table before the files are uploaded.
                Dim oArrayDocumentosAEnviar As ArrayList = ActualizaIdsEnArray(oArrayDocumentos, dSetCodigos.Tables("Expedientes"))

                EnviarFicheros(dbTrans, oArrayDocumentosAEnviar)

                ' The DataTableCollection indexer yields Nothing if dSetDatos has no Documentos
                ' table, and that is what is returned.
                oDtFicherosEnviar = dSetDatos.Tables("Documentos")

                bOk = False

            Else
                ' Without a token nothing is sent, and the function returns Nothing.
                WinMsgForm.ShowError(ResourcesPool.GetString("TextErrorTokenNecesario"))
            End If

            Return oDtFicherosEnviar
        Catch ex As BusinessException
            ' Business errors pass through without setting bErrores, so the copied folders are
            ' kept.
            Throw ex
        Catch ex As LogSavedException
            If Not dbTrans Is Nothing AndAlso bOk Then
                dbTrans.Rollback()
            End If
            bErrores = True
            Throw ex
        Catch ex As Exception
            If Not dbTrans Is Nothing AndAlso bOk Then
                dbTrans.Rollback()
            End If
            bErrores = True
            ' The server reply, if any, is logged with the error for context.
            LogServer.SaveErrorInLogFile(ex, sXmlGuardado)
            Throw New LogSavedException
        Finally
            If Not dbTrans Is Nothing Then
                dbTrans.Dispose()
            End If
            ' On a logged failure, the new-code folder copies are removed so that only the
            ' originals remain.
            If bErrores Then
                If Not oArrayDirectoriosNuevos Is Nothing Then
                    For i As Integer = 0 To oArrayDirectoriosNuevos.Count - 1
                        Directory.Delete(sRutaBase & "\" & oArrayDirectoriosNuevos(i), True)
                    Next
                End If
            End If
        End Try
    End Function

    ''' <summary>
    ''' Loads the authorised expedientes and the expediente updates from the DBCentral database into
    ''' one DataSet, as tables Autorizados and Actualizaciones_Expedientes. Id_Expediente becomes
    ''' the primary key of the updates table so rows can be looked up with Rows.Find. Duplicate or
    ''' null Id_Expediente values make that assignment throw, which ends up as LogSavedException.
    ''' </summary>
    Private Function ObtenerDataSetAutorizadosYActualizacionesExpediente() As DataSet
        Try

            Dim dSetExpedientesAutorizar_ActualizadoExpediente As New DataSet

            Dim dbCmd As IDbCommand = Consultas.dbCmdSelectArqAutorizados()
            Database.GetDatabase("DBCentral").GetDataSetFromQuery(dbCmd, dSetExpedientesAutorizar_ActualizadoExpediente, "Autorizados")

            dbCmd = Consultas.dbCmdSelectActualizacionesExpedientes()
            Database.GetDatabase("DBCentral").GetDataSetFromQuery(dbCmd, dSetExpedientesAutorizar_ActualizadoExpediente, "Actualizaciones_Expedientes")
            dSetExpedientesAutorizar_ActualizadoExpediente.Tables.Item("Actualizaciones_Expedientes").PrimaryKey = New DataColumn() {dSetExpedientesAutorizar_ActualizadoExpediente.Tables.Item("Actualizaciones_Expedientes").Columns.Item("Id_Expediente")}
            Return dSetExpedientesAutorizar_ActualizadoExpediente
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Rewrites Expedientes ids through ActualizarIdsEnTabla. It passes the table name, its
    ''' Id_Expediente and Expediente_Codigo columns, and the CodsExpedientes pairs returned by the
    ''' server.
    ''' </summary>
    Private Sub PrepararIds(ByVal dbTrans As IDbTransaction, ByVal dSetActualizado As DataSet)
        Try
            ActualizarIdsEnTabla(dbTrans,
                                 "Expedientes", _
                                 "Id_Expediente", _
                                 "Expediente_Codigo", _
                                 dSetActualizado.Tables("CodsExpedientes"))


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Replaces temporary ids with the server's ids across the local tables, one InsertarNuevosIds
    ''' call per table, in a fixed order that starts with Expedientes. Each call names the local
    ''' table, the id column to replace and the server table holding the id pairs. Several tables
    ''' reuse the same pairs: Carpetas, Documentos, Honorarios and the Baremacion tables all key on
    ''' Id_Expediente with the Expedientes pairs.
    ''' </summary>
    Private Sub InsertarIds(ByVal dbTrans As IDbTransaction, ByVal dSetActualizado As DataSet)
        Try

            'INSERTAMOS LOS IDS CON AVISABLES RELACIONADOS
            Dim oArrayDestinoCampos As New ArrayList
            ' The two lists are parallel: the field name at index i in oArrayDestinoCampos is
            ' filled from the table at index i in oArrayAJustarCampos. Here
            ' Id_Objeto_Unico_Avisable comes from IdsAvisos.
            Dim oArrayAJustarCampos As New ArrayList

            oArrayDestinoCampos.Add("Id_Objeto_Unico_Avisable")
            oArrayAJustarCampos.Add(dSetActualizado.Tables("IdsAvisos"))

            InsertarNuevosIds(dbTrans, _
                              "Expedientes", _
                              "Id_Expediente", _
                              dSetActualizado.Tables("Expedientes"), _
                              oArrayDestinoCampos, oArrayAJustarCampos)


            'INSERTAMOS LOS IDS QUE NO NECESITAN RELLENAR LOS IDS DE AVISABLES
            InsertarNuevosIds(dbTrans, _
                              "Expedientes_Superficies", _
                              "Id_Superficie", _
                              dSetActualizado.Tables("Expedientes_Superficies"))

            InsertarNuevosIds(dbTrans, _
                              "Documentos_Superficies_Baremar", _
                              "Id_Superficie", _
                              dSetActualizado.Tables("Documentos_Superficies_Baremar"))

            InsertarNuevosIds(dbTrans, _
                              "DATOS_ENTIDADES_Entidades", _
                              "Id_Entidad", _
                              dSetActualizado.Tables("DATOS_ENTIDADES_Entidades"))

            InsertarNuevosIds(dbTrans, _
                              "DATOS_Domicilios", _
                              "Id_Domicilio", _
                              dSetActualizado.Tables("DATOS_Domicilios"))

            InsertarNuevosIds(dbTrans, _
                              "DATOS_ENTIDADES_Telefonos", _
                              "Id_Telefono", _
                              dSetActualizado.Tables("DATOS_ENTIDADES_Telefonos"))

            InsertarNuevosIds(dbTrans, _
                              "DATOS_ENTIDADES_Mail", _
                              "Id_Mail", _
                              dSetActualizado.Tables("DATOS_ENTIDADES_Mail"))

            InsertarNuevosIds(dbTrans, _
                              "Estructura_Documental", _
                              "Id_Estructura", _
                              dSetActualizado.Tables("IdsEstructuraDocumental"))

            InsertarNuevosIds(dbTrans, _
                              "Elementos_Firmados", _
                              "Id_Elemento_Firmado", _
                              dSetActualizado.Tables("IdsElementosFirmados"))


            ' Encargantes and Profesionales reuse the entity id pairs. The name
            ' Datos_Entidades_Entidades matches DATOS_ENTIDADES_Entidades because DataSet table
            ' lookup ignores case when only one such table exists.
            InsertarNuevosIds(dbTrans, _
                              "Encargantes", _
                              "id_Encargante", _
                              dSetActualizado.Tables("Datos_Entidades_Entidades"))


            InsertarNuevosIds(dbTrans, _
                               "Carpetas", _
                               "Id_Expediente", _
                               dSetActualizado.Tables("Expedientes"))


            InsertarNuevosIds(dbTrans, _
                               "Profesionales", _
                               "id_profesional", _
                               dSetActualizado.Tables("Datos_Entidades_Entidades"))

            ' Errors from the observations table are caught and ignored, as in PrepararEnvio, so
            ' the remaining tables are still processed.
            Try


                InsertarNuevosIds(dbTrans, _
                                  "Estructura_Documental_Observaciones", _
                                  "Id_Observacion", _
                                  dSetActualizado.Tables("IdsEstructuraDocumentalObservaciones"))


            Catch ex As Exception

            End Try

            InsertarNuevosIds(dbTrans, _
                              "Conceptos_Economicos", _
                              "Id_Concepto", _
                              dSetActualizado.Tables("Conceptos_Economicos"))

            InsertarNuevosIds(dbTrans, _
                              "Minutas", _
                              "Id_Minuta", _
                              dSetActualizado.Tables("Minutas"))

            'INSERTAMOS LOS IDS CON AVISABLES RELACIONADOS
            oArrayDestinoCampos = New ArrayList
            ' The lists are rebuilt for Documentos, which needs two related ids:
            ' Id_Objeto_Unico_Avisable from IdsAvisos and Id_Objeto_Unico_Workflow from
            ' IdsWorkflow.
            oArrayAJustarCampos = New ArrayList

            oArrayDestinoCampos.Add("Id_Objeto_Unico_Avisable")
            oArrayAJustarCampos.Add(dSetActualizado.Tables("IdsAvisos"))

            oArrayDestinoCampos.Add("Id_Objeto_Unico_Workflow")
            oArrayAJustarCampos.Add(dSetActualizado.Tables("IdsWorkflow"))

            InsertarNuevosIds(dbTrans, _
                              "Documentos", _
                              "Id_Expediente", _
                              dSetActualizado.Tables("Expedientes"), _
                              oArrayDestinoCampos, oArrayAJustarCampos)



            InsertarNuevosIds(dbTrans, _
                              "Documentos_Colegiados", _
                              "Id_Expediente", _
                              dSetActualizado.Tables("Expedientes"))

            InsertarNuevosIds(dbTrans, _
                              "Documentos_Fases_Edificacion", _
                              "Id_Expediente", _
                              dSetActualizado.Tables("Expedientes"))

            InsertarNuevosIds(dbTrans, _
                              "Honorarios", _
                              "Id_Expediente", _
                              dSetActualizado.Tables("Expedientes"))

            InsertarNuevosIds(dbTrans, _
                              "Baremacion", _
                              "Id_Expediente", _
                              dSetActualizado.Tables("Expedientes"))

            InsertarNuevosIds(dbTrans, _
                              "Baremacion_OtrosTrabajos", _
                              "Id_Expediente", _
                              dSetActualizado.Tables("Expedientes"))

            InsertarNuevosIds(dbTrans, _
                              "Baremacion_Parametros", _
                              "Id_Expediente", _
                              dSetActualizado.Tables("Expedientes"))

            ' Lets the UI process pending messages before the last table is handled.
            System.Windows.Forms.Application.DoEvents()

            'INSERTAMOS LOS IDS NUEVOS QUE NECESITAN RELLENAR IDS RELACIONADOS
            InsertarNuevosIds(dbTrans, _
                              "Documentos_Superficies_Supervision_Tecnica", _
                              "Id_Superficie", _
                              dSetActualizado.Tables("Documentos_Superficies_Supervision_Tecnica"))


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

End Class
