' Closes a work item of an expedient after a chain of validations. WebCeCerrarTrabajo creates one
' messages table and one ByRef flag, and passes both to each check helper. Each helper adds
' localized rows to the table and sets the flag when something must stop the close. Later checks
' wrapped in "If Not flag" are then skipped, while ungated checks still add their messages. If
' nothing blocks, it first closes an earlier unfinished encargo, then closes the current work and
' loads its data. Helpers log unexpected errors and rethrow them as LogSavedException. The public
' method turns these into error rows and returns a dataset holding a copy of the messages table.
Imports Generic
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server
Imports System.Data
Imports System.Data.SqlClient
Imports Generic.Resources
Imports System.Math
Imports System.Web
Imports Generic.Reports

Partial Public Class Documento
    Inherits System.MarshalByRefObject
    Implements IAvisable

#Region "Publics"

#Region "Web_ComprobacionesVarias"

    
    ''' <summary>
    ''' Validates the participation percentages in dTableColegiados in two stages. First any row
    ''' outside 0..100 is flagged, for example a row with 120 or -5. Only if nothing is flagged yet
    ''' does it ask ComprobarPorcentajesAgentes whether the total is acceptable. Because the flag is
    ''' ByRef, a True coming in from the caller also skips the second stage.
    ''' </summary>
    Private Sub WebCeComprobacionesTrabajoEditarDatosEconomicos(ByRef dTableMensajesProcesado As DataTable, ByRef bHayIncidenciasQueImpidenOperacion As Boolean, ByVal bHayIgnorarObservaciones As Boolean, ByVal iIdioma As Byte, ByVal iIdEntidadPropietario As Integer, ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal dTableColegiados As DataTable)
        Try
            'comprobacion 1: porcentajes de participaicon mal (>100,<0)
            If dTableColegiados.Select("porcentaje>100").Length > 0 Or dTableColegiados.Select("porcentaje<0").Length > 0 Then
                ' Both Select calls need a "porcentaje" column in the table. Because Or does not
                ' short-circuit, both filters always run. Any failure here ends in the generic
                ' catch below.
                Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.Aviso, ResourcesPool.GetStringServidor("TextPorcentajeParticipacionColegiadoComprendidoEntre", iIdioma))
                bHayIncidenciasQueImpidenOperacion = True
            End If

            'comprobacion 2: suma de los porcentajes de participaicon debe ser 100
            If Not bHayIncidenciasQueImpidenOperacion Then
                ' Runs only when the range check above passed, so one bad row produces a single
                ' message rather than two.
                If Not ComprobarPorcentajesAgentes(dTableColegiados) Then
                    Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.Aviso, ResourcesPool.GetStringServidor("TextSumaPorcentajeParticipacionIncorrecta", iIdioma))
                    bHayIncidenciasQueImpidenOperacion = True
                End If
            End If


        Catch ex As Generic.Log.LogSavedException
            ' An exception already logged further down is passed on unchanged so it is not written
            ' twice. Any other exception is logged once here and replaced by LogSavedException,
            ' the pattern every helper below repeats.
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

    
    ''' <summary>
    ''' Returns the scalar from the DBCentral query built by dbCmdSelectHayDocumento for this
    ''' expedient and work, converted to Integer on return.
    ''' </summary>
    Friend Function ExisteTrabajo(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer) As Integer
        Try
            Dim dbCmd As IDbCommand
            dbCmd = Consultas.dbCmdSelectHayDocumento(iIdExpediente, iIdTrabajo, "")
            Return Database.Item("DBCentral").GetScalarFromQuery(dbCmd)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' A visado communication is required only when the document counts as modified or is in state
    ''' PendienteModificacionTecnica. In that case an empty ObservacionesDocumento table blocks the
    ''' close.
    ''' </summary>
    Private Sub WebCeComprobacionesCerrarTrabajoHayObservaciones(ByRef dTableMensajesProcesado As DataTable, ByRef bHayIncidenciasQueImpidenOperacion As Boolean, ByVal bHayIgnorarObservaciones As Boolean, ByVal iIdioma As Byte, ByVal iIdEntidadPropietario As Integer, ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer)
        Dim ed As New EstructuraDocumental
        Dim doc As New Documento
        Try
            'txt: ?Debes introducir al menos una comunicación de visado!
            If bEsDocumentoModificado(Nothing, iIdExpediente, iIdTrabajo) OrElse _
                doc.ComprobarEstados(iIdExpediente, iIdTrabajo, Constantes.EstadosDocumento.PendienteModificacionTecnica) Then
                'Verificar que tiene como mínimo una comunicación de visado
                If ed.DameComunicacionesVisado(Nothing, iIdExpediente, iIdTrabajo).Tables("ObservacionesDocumento").Rows.Count = 0 Then
                    ' OrElse above means the state query only runs when bEsDocumentoModificado
                    ' returned False.
                    Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.Aviso, ResourcesPool.GetStringServidor("TextIntroducirComunicacionVisado", iIdioma))
                    bHayIncidenciasQueImpidenOperacion = True
                End If
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Both helper instances are released whether the check passed, failed or threw.
            doc = Nothing
            ed = Nothing
        End Try
    End Sub

    
    ''' <summary>
    ''' Requires at least one colegiado on the work, and requires the requesting web user to be a
    ''' non-delegate who is one of those colegiados. Each failure adds its own message and sets the
    ''' flag.
    ''' </summary>
    Private Sub WebCeComprobacionesCerrarTrabajoHayColegiados(ByRef dTableMensajesProcesado As DataTable, ByRef bHayIncidenciasQueImpidenOperacion As Boolean, ByVal bHayIgnorarObservaciones As Boolean, ByVal iIdioma As Byte, ByVal sUserId As String, ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer)
        Dim dTableColegiados As DataTable
        Dim dTableDatos As DataTable
        Dim loDataRow As DataRow
        Dim bResultadoComprobacion As Boolean = False
        Dim daCtrl As SolteVan.ComponentesDeServidor.Seguridad.AdminSeguridad
        Dim idEntidadUsuarioLoggeado As Integer

        Try
            'comprobaciones
            '- Debe tener como mínimo un técnico redactor.
            dTableColegiados = DameColegiadosDeDocumento((Nothing), iIdExpediente, iIdTrabajo, True).Tables("Colegiados")
            ' With no colegiados the user checks are skipped entirely.
            If dTableColegiados.Rows.Count = 0 Then
                'txt: ?El trabajo debe tener al menos un técnico redactor.!
                Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.Aviso, ResourcesPool.GetStringServidor("TextDebeTenerColegiados", iIdioma))
                bHayIncidenciasQueImpidenOperacion = True
            Else
                'El solicitante del cierre debe ser uno de los colegiados del trabajo
                daCtrl = New SolteVan.ComponentesDeServidor.Seguridad.AdminSeguridad
                ' Only the first row of the user data is read. If sUserId returns no rows, Rows(0)
                ' throws and the error is logged and rethrown.
                dTableDatos = daCtrl.ObtenerDatosDeIdUsuarioWeb(sUserId).Tables(0)
                ' A delegate user is refused even if their entity is among the colegiados.
                If dTableDatos.Rows(0)("Es_Usuario_Delegado") = 1 Then
                    'El usuario no puede ser un delegado
                    Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.Aviso, ResourcesPool.GetStringServidor("TextDebeSerUsuarioColegiadoNoDelegado", iIdioma))
                    bHayIncidenciasQueImpidenOperacion = True
                Else
                    ' The logged-in user's entity id is mapped to a current colegiado id, which is
                    ' then compared with each row's id_colegiado_actual.
                    idEntidadUsuarioLoggeado = CInt(dTableDatos.Rows(0)("id_entidad"))
                    Dim daColegiado As New SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto
                    For Each loDataRow In dTableColegiados.Rows
                        ' The mapping call is repeated for every row with the same argument. The
                        ' flag is only ever set to True and the loop never exits early. Example:
                        ' rows with colegiados 10 and 12 and a user mapped to 12 give True on the
                        ' second row.
                        If loDataRow("id_colegiado_actual") = daColegiado.GetIdColegiadoActualFromIdEntidad(idEntidadUsuarioLoggeado) Then bResultadoComprobacion = True
                    Next
                    If Not bResultadoComprobacion Then
                        ' Passes the numeric type 403 where the other branches pass
                        ' TiposProcesadoMensajes.Aviso.
                        Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, 403, ResourcesPool.GetStringServidor("TextDebeSerUsuarioColegiado", iIdioma))
                        bHayIncidenciasQueImpidenOperacion = True
                    End If
                End If

            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

    
    ''' <summary>
    ''' Blocks the close when the Encargantes table returned for the work has no rows, meaning no
    ''' promoter is recorded.
    ''' </summary>
    Private Sub WebCeComprobacionesCerrarTrabajoHayPromotores(ByRef dTableMensajesProcesado As DataTable, ByRef bHayIncidenciasQueImpidenOperacion As Boolean, ByVal bHayIgnorarObservaciones As Boolean, ByVal iIdioma As Byte, ByVal iIdEntidadPropietario As Integer, ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer)
        Dim dTableEncargantes As DataTable
        Try
            '- Debe tener como mínimo un encargante
            dTableEncargantes = DameEncargantesDeDocumento(iIdExpediente, iIdTrabajo).Tables("Encargantes")
            If dTableEncargantes.Rows.Count = 0 Then
                'txt: ?El trabajo debe tener al menos un encargante!
                Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.Aviso, ResourcesPool.GetStringServidor("TextDebeTenerEncargantes", iIdioma))
                bHayIncidenciasQueImpidenOperacion = True
            End If


        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

    
    ''' <summary>
    ''' Fills ds with the work's technical data and reads the first row of its "caracteristicas"
    ''' table. An empty table makes Rows(0) throw, which goes through the generic catch.
    ''' </summary>
    Private Sub WebCeComprobacionesCerrarTrabajoHayDatosTecnicos(ByRef dTableMensajesProcesado As DataTable, ByRef bHayIncidenciasQueImpidenOperacion As Boolean, ByVal bHayIgnorarObservaciones As Boolean, ByVal iIdioma As Byte, ByVal iIdEntidadPropietario As Integer, ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer)
        'instancio la capa de datos de datos tecnicos
        Dim daTec As New DatosTecnicos
        Dim ds As New DataSet

        Try
            '- Verificar la cuantificacion económica y los datos de superficie
            daTec.WebCeDameDatosTecnicos(iIdExpediente, iIdTrabajo, iIdioma, iIdEntidadPropietario, ds)
            ' A value of 1 in Datos_Tecnicos_Precio_Pendientes means the economic or surface data
            ' is incomplete, and that blocks the close.
            If ds.Tables("caracteristicas").Rows(0)("Datos_Tecnicos_Precio_Pendientes") = 1 Then
                'txt:?Documento con escrituras/datos tecnicos incompletos. Para el cierre estos datos son obligatorios!
                Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.Aviso, ResourcesPool.GetStringServidor("TextDocumentoRequiereSuperficies", iIdioma))
                bHayIncidenciasQueImpidenOperacion = True
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

    
    ''' <summary>
    ''' Returns the id of the expedient's encargo when it is older than this work and not yet sent
    ''' complete. It returns 0 when there is none and -1 when no row exists. Example: a row with
    ''' id_documento 3 and enviocompleto 0, for work 5, returns 3. The same row for work 3 returns
    ''' 0.
    ''' </summary>
    Private Function WebCeComprobacionesrCerrarTrabajoHayEncomendaAnteriorSinCerrar(ByRef dTableMensajesProcesado As DataTable, ByRef bHayIncidenciasQueImpidenOperacion As Boolean, ByVal bHayIgnorarObservaciones As Boolean, ByVal iIdioma As Byte, ByVal iIdEntidadPropietario As Integer, ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer) As Short
        Dim dSet As DataSet
        Dim idEncomenda As Short
        Try
            ''CODIGO ERROR: -1-> NO EXISTE ENCOMENDA
            dSet = DameDocumentoEncomendaDeDocumento(Nothing, iIdExpediente, iIdTrabajo)
            If dSet.Tables(0).Rows.Count > 0 Then
                ' Only the first returned row is examined. Both conditions must hold before
                ' idEncomenda is set.
                If (dSet.Tables(0).Rows(0)("id_documento") < iIdTrabajo _
                        AndAlso dSet.Tables(0).Rows(0)("enviocompleto") = 0) Then
                    'txt: Hay encargo anterior por cerrar
                    idEncomenda = dSet.Tables(0).Rows(0)("id_documento")
                End If
            Else
                'txt: TRABAJO  inexistente
                Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.Aviso, ResourcesPool.GetStringServidor("TextEncargo", iIdioma) & " inexistente.")
                ' Missing encargo data is treated as a blocking incidence. The message appends a
                ' fixed " inexistente." to the localized word.
                bHayIncidenciasQueImpidenOperacion = True
                ' The caller acts only on ids above 0, so both this -1 and the default 0 skip
                ' closing a previous encargo.
                idEncomenda = -1
            End If
            Return idEncomenda
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function

    
    ''' <summary>
    ''' Blocks the close when the expedient already has a later, non-annulled document whose title
    ''' type is Encargo. Example: closing work 5 while document 7 is an active encargo adds the
    ''' "posterior" message.
    ''' </summary>
    Private Sub WebCeComprobacionesrCerrarTrabajoHayEncomendaPosterior(ByRef dTableMensajesProcesado As DataTable, ByRef bHayIncidenciasQueImpidenOperacion As Boolean, ByVal bHayIgnorarObservaciones As Boolean, ByVal iIdioma As Byte, ByVal iIdEntidadPropietario As Integer, ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer)
        Dim dSet As New DataSet

        Try

            'comprobacion 2: No hay ningún encargo posterior
            Dim dbCmd As IDbCommand = Consultas.dbCmdSelectDocumentos(iIdExpediente)
            ' dSet is new, so the "Documentos" table filled here is the Tables(0) filtered below.
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, "Documentos")

            ' The filter is built by joining the work id and the Encargo constant into the text.
            ' It keeps rows with a higher id_documento, a null anulado and a matching
            ' id_tipo_documento_titulo.
            If dSet.Tables(0).Select("id_documento>" & iIdTrabajo.ToString() & " and anulado is null and id_tipo_documento_titulo=" & SolteVan.ComponentesDeServidor.Constantes.TiposDeDocumento.Encargo).Length > 0 Then
                Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.Aviso, "Existe " & ResourcesPool.GetStringServidor("TextEncargo", iIdioma) & " posterior.")
                bHayIncidenciasQueImpidenOperacion = True
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

    
    ''' <summary>
    ''' Applies only to works whose title type is CFP. It finds the CSS authorization structure
    ''' under the given delivery structure, and if that structure has entries it adds a question
    ''' message asking the user whether to continue.
    ''' </summary>
    Private Function WEbCeComprobacionesCerrarTrabajoAvisoEscritoCSSParaCfoParciales(ByRef dTableMensajesProcesado As DataTable, ByRef bHayIncidenciasQueImpidenOperacion As Boolean, ByVal bHayIgnorarObservaciones As Boolean, ByVal iIdioma As Byte, ByVal iIdEntidadPropietario As Integer, ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal iIdEstructuraEntrega As Integer) As Boolean
        Dim esDoc As New EstructuraDocumental
        Dim idAutorizacionCSS As Integer


        Try

            If iDameIdTituloDocumento(iIdExpediente, iIdTrabajo) = SolteVan.ComponentesDeServidor.Constantes.TiposDeDocumento.CFP Then

                'buscamos la estructura de autorizacion CSS
                idAutorizacionCSS = esDoc.BuscarIdDeTipoDocumentacionEnEstructuraPadre(Nothing, iIdEstructuraEntrega, SolteVan.ComponentesDeServidor.Constantes.TiposDeDocumentos.AutorizacionCertificadoFinalObra)

                If esDoc.WebCeDameEstructuras(iIdExpediente, iIdTrabajo, idAutorizacionCSS, iIdEntidadPropietario, iIdioma).Tables("EstructuraDocumental").Rows.Count <> 0 Then

                    ' Although the message type is Pregunta, the flag is set too, so a caller
                    ' checking the flag would stop.
                    Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.Pregunta, "Autorizacion CSS " & vbNewLine & " " & ResourcesPool.GetStringServidor("TextMensajeCfoParcialultimo", iIdioma) & vbNewLine & " ¿Continuar? ")
                    bHayIncidenciasQueImpidenOperacion = True

                End If

            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' The EstructuraDocumental instance is released whatever path the check took.
            esDoc = Nothing
        End Try
    End Function

#End Region

    'Publico---------------------
    
    Public Function WebCeCerrarTrabajo(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal bIgnorarObservaciones As Boolean, ByVal iIdEntidadPropietario As Integer, ByVal iIdioma As Byte, ByVal sUsuario As String) As DataSet
        ' The public entry point collects every message in this table and always returns it.
        ' Callers read the table to see whether the close happened or why it did not.
        Dim dTableMensajesProcesados As New DataTable
        Dim bHayIncidenciasQueImpidenOperacion As Boolean
        Dim dsResultado As New DataSet
        Dim iIdUltimaEntrega As Integer
        Dim daEstructura As New EstructuraDocumental
        Dim dsEstructuras As New DataSet
        Dim dsEstructurasEncomenda As New DataSet
        Dim strCarpetaEntrega As String
        Dim daExp As Expediente

        Try

            ' Resources for the requested language are loaded before any GetStringServidor call
            ' that builds the messages.
            Utilidades.CargarRecursosEnIdioma(iIdioma)

            'Se utiliza para controlar todos los mensajes tipo aviso, error e información que se puede producir en el proceso
            dTableMensajesProcesados = Utilidades.WebCeMensajesProcesadoGenerarTabla()


            '-------------------------Comprobaciones--------------------------
            'Comprobar Existencia del trabajo y su tipo.
            WebCeComprobacionesSelectTrabajo(dTableMensajesProcesados, bHayIncidenciasQueImpidenOperacion, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            'Comprobaciones para actualizar los datos básicos del trabajo.
            If Not bHayIncidenciasQueImpidenOperacion Then
                ' Each top-level check runs only while no earlier check has set the flag. The
                ' first failure therefore decides which of these messages appear.
                WebCeComprobacionesActualizarTrabajo(dTableMensajesProcesados, bHayIncidenciasQueImpidenOperacion, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            End If


            If Not bHayIncidenciasQueImpidenOperacion Then
                ' sUsuario is passed as the web user id that must match one of the work's
                ' colegiados.
                WebCeComprobacionesCerrarTrabajoHayColegiados(dTableMensajesProcesados, bHayIncidenciasQueImpidenOperacion, True, iIdioma, sUsuario, iIdExpediente, iIdTrabajo)
            End If

            '- Comprobar que no tiene un encargo mas reciente:Esta anulado el encargo
            If Not bHayIncidenciasQueImpidenOperacion Then
                WebCeComprobacionesrCerrarTrabajoHayEncomendaPosterior(dTableMensajesProcesados, bHayIncidenciasQueImpidenOperacion, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            End If

            '- Verificar quee tiene como mínimo un promotor (encargante)
            If Not bHayIncidenciasQueImpidenOperacion Then


                ' From here to the end of this block, only the revoked-certificate check is gated
                ' by the flag. Files, signatures, seals, technical data and visado checks all run
                ' and add their messages even after a failure, so the user sees every problem at
                ' once.
                WebCeComprobacionesCerrarTrabajoHayPromotores(dTableMensajesProcesados, bHayIncidenciasQueImpidenOperacion, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)

                '- Verificar que la ultima entrega tiene como mínimo un archivo
                iIdUltimaEntrega = daEstructura.BuscarUltimaEntrega(Nothing, iIdExpediente, iIdTrabajo)
                ' The delivery folder name is used only by the revoked-certificate check.
                strCarpetaEntrega = Constantes.CARPETA_ENTREGA
                ' Structures and files of the latest delivery are loaded once here. The same
                ' tables are reused at the final close, so both must come from this delivery.
                ' Lookups below use "archivos" and "Archivos"; DataSet table lookup ignores case
                ' when only one table matches.
                dsEstructuras = daEstructura.WebCeDameEstructuras(iIdExpediente, iIdTrabajo, iIdUltimaEntrega, iIdEntidadPropietario, iIdioma)
                daEstructura.WebCeComprobacionesCerrarTrabajoHayArchivos(dTableMensajesProcesados, bHayIncidenciasQueImpidenOperacion, True, iIdioma, iIdEntidadPropietario,
                                                                         iIdExpediente, iIdTrabajo, dsEstructuras.Tables("EstructurasDocumentales"), dsEstructuras.Tables("Archivos"))

                '- Verificar que no hay certificados revocados
                If Not bHayIncidenciasQueImpidenOperacion Then
                    ' Skipped when any earlier check in this block has already failed.
                    daEstructura.WebCeComprobacionesCerrarTrabajoCertificadosRevocados(dTableMensajesProcesados, bHayIncidenciasQueImpidenOperacion, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo, strCarpetaEntrega)
                End If

                '- Verificar que hay firmas necesaria completas
                daEstructura.WebCeComprobacionesCerrarTrabajoFirmasRequeridasCompletas(dTableMensajesProcesados, bHayIncidenciasQueImpidenOperacion, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo, dsEstructuras.Tables("archivos"))

                '- Verificar que los ficheros sellables tiene sello
                daEstructura.WebCeComprobacionesCerrarTrabajoSiFicherosSellables(dTableMensajesProcesados, bHayIncidenciasQueImpidenOperacion, True, iIdioma, iIdEntidadPropietario,
                                                                                 iIdExpediente, iIdTrabajo, dsEstructuras.Tables("archivos"))


                '- Verificar la cuantificacion económica y los datos de superficie
                WebCeComprobacionesCerrarTrabajoHayDatosTecnicos(dTableMensajesProcesados, bHayIncidenciasQueImpidenOperacion, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)

                '- Verificar que hay comunicaciones de visado.
                WebCeComprobacionesCerrarTrabajoHayObservaciones(dTableMensajesProcesados, bHayIncidenciasQueImpidenOperacion, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)

                ' And and AndAlso share precedence and evaluate left to right, so the title query
                ' runs only when no incidence exists and observations are not ignored. The
                ' empty-folder check is skipped for works whose title type is Encargo.
                If Not bHayIncidenciasQueImpidenOperacion And Not bIgnorarObservaciones _
                        AndAlso Not DameValorCampoEnDocumento(iIdExpediente, iIdTrabajo, "id_tipo_documento_titulo") = SolteVan.ComponentesDeServidor.Constantes.TiposDeDocumento.Encargo Then
                    ' Unlike the other checks, this one receives the caller's
                    ' bIgnorarObservaciones rather than True.
                    daEstructura.WebCeComprobarCerrarTrabajoMensajeCarpetaSinFicheros(dTableMensajesProcesados, bHayIncidenciasQueImpidenOperacion,
                                                                                                                   bIgnorarObservaciones, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo,
                                                                                                                   dsEstructuras.Tables("EstructurasDocumentales"), dsEstructuras.Tables("archivos"))
                End If

            End If

            ' Before the current work is closed, an older encargo left unfinished is closed with
            ' its own latest delivery.
            If Not bHayIncidenciasQueImpidenOperacion Then
                'obtenemos el ultimo trabajo anterios que no tenga definido enviocompleto
                Dim mdIdEncomenda As Integer
                mdIdEncomenda = WebCeComprobacionesrCerrarTrabajoHayEncomendaAnteriorSinCerrar(dTableMensajesProcesados, bHayIncidenciasQueImpidenOperacion, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
                ' 0 (none found) and -1 (missing data, already flagged) both skip this branch.
                If mdIdEncomenda > 0 Then
                    ' The earlier encargo's structures come from its own latest delivery, not from
                    ' the current work's dsEstructuras.
                    Dim iId As Integer = daEstructura.BuscarUltimaEntrega(Nothing, iIdExpediente, mdIdEncomenda)
                    dsEstructurasEncomenda = daEstructura.WebCeDameEstructuras(iIdExpediente, mdIdEncomenda, iId, iIdEntidadPropietario, iIdioma)
                    ' The result of closing the earlier encargo is not checked. The current work
                    ' is closed next either way.
                    WebCeOperacionesCerrarTrabajo(iIdExpediente, mdIdEncomenda, iId, dsEstructurasEncomenda.Tables("EstructurasDocumentales"),
                                            dsEstructurasEncomenda.Tables("Archivos"), iIdioma, iIdEntidadPropietario, sUsuario)
                End If

            End If

            'Cerrar el trabajo y las incidencias, sixsatrado si el tecnico propietairo esta entre los titulares del trabajo.
            If Not bHayIncidenciasQueImpidenOperacion Then

                ' Closes the current work with the latest-delivery tables loaded during the
                ' checks. Only on success are the work data and the confirmation message added.
                If WebCeOperacionesCerrarTrabajo(iIdExpediente, iIdTrabajo, iIdUltimaEntrega, dsEstructuras.Tables("EstructurasDocumentales"),
                                                 dsEstructuras.Tables("Archivos"), iIdioma, iIdEntidadPropietario, sUsuario) Then
                    ' Fills dsResultado with the work's data. The messages table is added to it
                    ' later in Finally.
                    WebCeDatosTrabajo(iIdExpediente, iIdTrabajo, iIdioma, iIdEntidadPropietario, dsResultado, False, False, False)
                    daExp = New Expediente
                    'instanciamos la regla de negocio para poder utilizar el metodo dameexpedientecodigo
                    Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesados, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.Informacion, ResourcesPool.GetStringServidor("TextMensajePresentadoTrabajo", iIdioma) & " " & daExp.DameExpedienteCodigo(iIdExpediente) & "," & iIdTrabajo.ToString)
                End If
            End If

        Catch ex As Generic.Log.LogSavedException
            ' Already logged by a helper, so it is only reported to the user as an error row.
            Utilidades.WebCeMensajesProcesadoError(dTableMensajesProcesados, ex.Message)
        Catch ex As Exception
            Utilidades.WebCeMensajesProcesadoError(dTableMensajesProcesados, ex.Message)
            ' Errors raised directly in this method are logged here as well as reported.
            LogServer.SaveErrorInLogFile(ex)
        Finally
            daEstructura = Nothing
            ' daExp may still be Nothing if the close did not reach the success branch.
            daExp = Nothing
            ' Runs on every path, so the result always carries the messages, including after an
            ' error. A copy is added because a DataTable cannot belong to two DataSets.
            dsResultado.Tables.Add(dTableMensajesProcesados.Copy)
        End Try

        ' Returned through the function name after the Try, so error paths return dsResultado too.
        WebCeCerrarTrabajo = dsResultado
    End Function

#End Region

End Class
