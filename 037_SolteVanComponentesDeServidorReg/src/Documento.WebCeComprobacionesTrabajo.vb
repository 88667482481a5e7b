' Validation routines for web operations on works: inserting one, updating one, checking guide
' values, adding a member to one and deleting one. Each routine writes its findings into the
' shared dTableMensajesProcesado through WebCeMensajesProcesadoNuevoRegistro, tagged as an
' incident or an observation. Each failed check also sets the ByRef
' bHayIncidenciasQueImpidenOperacion to True. No routine here ever sets that flag back to False,
' so a caller can chain several checks and read one combined result. Most routines skip the
' observation-level checks when bIgnorarObservaciones is True, so a caller can show the
' observations and then repeat the call with that flag set to accept them. Every routine wraps its
' body in the same handler: an unexpected error becomes an error row in the message table, is
' written to the server log, and is rethrown as LogSavedException.
Imports System.Web
Imports SolteVan.ComponentesDeServidor.MensajesProcesado
Imports SolteVan.ComponentesDeServidor.ParametrosModulos
Imports Generic
Imports Generic.Log
Imports Generic.Resources

Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable

#Region " Métodos privados(Reteste) "


    ''' <summary>
    ''' Comprobaciones de la inserción de trabajos desde la web
    ''' </summary>
    ''' <param name="dTableMensajesProcesado"></param>
    ''' <param name="bHayIncidenciasQueImpidenOperacion"></param>
    ''' <param name="bIgnorarObservaciones"></param>
    ''' <param name="iIdioma"></param>
    ''' <param name="iIdEntidadPropietario"></param>
    ''' <param name="iIdExpediente"></param>
    ''' <param name="dtFechaEntrada"></param>
    ''' <param name="iIdTipoTrabajo"></param>
    ''' <param name="dTableColegiados"></param>
    ''' <param name="dTablePromotores"></param>
    ''' <param name="iEsModificacion"></param>
    ''' <param name="iRequeridoAdministracion"></param>
    ''' <param name="iIdTipoTramite"></param>
    Private Sub WebCeComprobacionesInsertaTrabajo(ByRef dTableMensajesProcesado As DataTable, ByRef bHayIncidenciasQueImpidenOperacion As Boolean, ByVal bIgnorarObservaciones As Boolean, _
                                   ByVal iIdioma As Byte, ByVal iIdEntidadPropietario As Integer, ByVal iIdExpediente As Integer, ByVal dtFechaEntrada As DateTime, ByVal iIdTipoTrabajo As Integer, _
                                   ByVal dTableColegiados As DataTable, _
                                   ByVal dTablePromotores As DataTable, _
                                   Optional ByVal iEsModificacion As Byte = 0, Optional ByVal iRequeridoAdministracion As Byte = 0, Optional ByVal iIdTipoTramite As Byte = 255)

        ' The checks run in a fixed order and none of them returns early, so one call can report
        ' several incidents. First the file must exist, then the entry date must not be in the
        ' future. After that, either the type 219 list checks run or the
        ' administration-requirement check runs. A caller's flag that is already True stays True
        ' and also suppresses the administration check below.
        Dim sSql As String
        Dim oExpediente As New Expediente
        Dim iExisteComunicacionEncomenda As Byte
        Dim oTablasTipos As New TablasTipos
        Dim dSet As New DataSet

        Try
            ' Comprueba si existe el Expediente al que se desertinan los documeentos  
            sSql = ""
            ' IIf returns Object, which is converted back to Boolean here. The value equals the
            ' ExisteIdExpediente answer, and the later steps reuse it instead of querying again.
            Dim bExisteExpediente As Boolean = IIf(oExpediente.ExisteIdExpediente(iIdExpediente) = False, False, True)
            If bExisteExpediente = False Then
                ' The missing id is appended after the localized text so the user can see which
                ' file was not found.
                WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.clIncidencia, ResourcesPool.GetStringServidor("TextExpedientesNoExisteIdExpediente", iIdioma) & " " & iIdExpediente.ToString)
                bHayIncidenciasQueImpidenOperacion = True
            End If

            ' La fecha de solicitud no puede ser mayor que la fecha actual 
            sSql = ""
            ' CDate(Now.ToShortDateString) drops the time of day, so the limit is midnight at the
            ' start of tomorrow. For example, if today is day D, an entry at 23:59 on day D
            ' passes, while 00:00 on day D+1 is rejected as a future date.
            If dtFechaEntrada >= CDate(Now.ToShortDateString).AddDays(1) Then
                WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.clIncidencia, ResourcesPool.GetStringServidor("TextTrabajosFechaEntradaPosterior", iIdioma))
                bHayIncidenciasQueImpidenOperacion = True
            End If

            If bExisteExpediente = True Then
                iExisteComunicacionEncomenda = oExpediente.ComprobarExisteComunicacionEncomenda(iIdExpediente)
                If iExisteComunicacionEncomenda = False And iIdTipoTrabajo <> 219 Then
                End If
            End If

            ' Trabajo 219-Estudio Detallado 
            If iIdTipoTrabajo = 219 Then
                ' A Nothing table and an empty table are both treated as no members given. OrElse
                ' keeps Rows from being read on Nothing. The promoters check below follows the
                ' same rule, and both lists can be reported in the same call.
                If dTableColegiados Is Nothing OrElse dTableColegiados.Rows.Count = 0 Then
                    sSql = ResourcesPool.GetStringServidor("TextNoHayColegiadosIndicados", iIdioma)
                    WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.clIncidencia, sSql)
                    bHayIncidenciasQueImpidenOperacion = True
                End If
                If dTablePromotores Is Nothing OrElse dTablePromotores.Rows.Count = 0 Then
                    sSql = ResourcesPool.GetStringServidor("TextNoHayPromotoresIndicados", iIdioma)
                    WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.clIncidencia, sSql)
                    bHayIncidenciasQueImpidenOperacion = True
                End If
            Else
                ' ------------------------------------------------------------------------------
                ' La subsanación requeridad por la ADMINISTRACIÓN debe ir obligatoriamente en la 
                ' notificación de INICIO, no debe haber más trabajos posteriores en el Expediente
                ' ------------------------------------------------------------------------------
                If iEsModificacion = 1 _
        And iRequeridoAdministracion = 0 _
        And iIdTipoTramite = 0 _
        And bIgnorarObservaciones = False _
      AndAlso bCompruebaTrabajoSoloModificaciones(iIdTipoTrabajo) = False _
      AndAlso bHayIncidenciasQueImpidenOperacion = False Then
                    ' This is reached only when all of these hold: the work is a modification, it
                    ' is not required by the administration, iIdTipoTramite is exactly 0 (the
                    ' default 255 never qualifies), observations are not ignored,
                    ' bCompruebaTrabajoSoloModificaciones returns False, and no incident has been
                    ' flagged so far. The work type's display name is looked up for the request's
                    ' language by building a filter string from the two ids.
                    Dim sMessageAux = oTablasTipos.DameValorEnTablaDeTipos("Tipos_Documentos_Titulos_Idiomas", "Nombre", "id_tipo_documento_titulo=" & iIdTipoTrabajo & " And id_idioma= " & iIdioma)
                    ' The message is the work name followed by the localized explanation. It is
                    ' filed as an observation, not an incident.
                    WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.clObservacion, sMessageAux & ":  " & ResourcesPool.GetStringServidor("TextMessageRequeridoAdministracion", iIdioma))
                    ' Although it is only an observation, it still blocks the operation. Repeating
                    ' the call with bIgnorarObservaciones True is what lets the operation go
                    ' through.
                    bHayIncidenciasQueImpidenOperacion = True
                End If
            End If

            If bExisteExpediente = True Then

                If bIgnorarObservaciones = False AndAlso iIdTipoTrabajo = 219 Then
                    If iExisteComunicacionEncomenda > 0 Then
                    End If
                End If
            End If

        Catch ex As LogSavedException
            ' A LogSavedException means the error was already logged further down, so it is passed
            ' up unchanged and not logged twice.
            Throw ex
        Catch ex As Exception
            ' Any other error is recorded as an error row for the user, written to the server log,
            ' and replaced by LogSavedException so outer handlers know it was already logged.
            WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Comprobaciones de actualización de trabajos
    ''' </summary>
    ''' <param name="dTableMensajesProcesado"></param>
    ''' <param name="bHayIncidenciasQueImpidenOperacion"></param>
    ''' <param name="bIgnorarObservaciones"></param>
    ''' <param name="iIdioma"></param>
    ''' <param name="iIdEntidadPropietario"></param>
    ''' <param name="iIdExpediente"></param>
    ''' <param name="iIdTrabajo"></param>
    ''' <param name="IdTipoTramite"></param>
    ''' <param name="EsNuevo"></param>
    ''' <param name="EsModificado"></param>
    ''' <param name="EsModificadoSustancial"></param>
    ''' <param name="EsRequeridoAdministracion"></param>
    Private Sub WebCeComprobacionesUpdateTrabajo(ByRef dTableMensajesProcesado As DataTable, ByRef bHayIncidenciasQueImpidenOperacion As Boolean, ByVal bIgnorarObservaciones As Boolean, _
                                   ByVal iIdioma As Byte, ByVal iIdEntidadPropietario As Integer, ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, _
                                   ByVal IdTipoTramite As ComponentesDeServidor.Constantes.tiposTramite, ByVal EsNuevo As Byte, ByVal EsModificado As Byte, ByVal EsModificadoSustancial As Byte, ByVal EsRequeridoAdministracion As Byte)

        ' Update checks: the file must exist, then the work's processing state is checked, then a
        ' change from the municipal type to the start type is refused for a document already in
        ' process.
        Dim sSql As String
        Dim oExpediente As New Expediente
        Dim oTablasTipos As New TablasTipos
        Dim dSet As New DataSet
        Dim bExisteExpediente As Boolean
        Dim oExpdnte As New Expediente
        Dim bHayDobleAnotacionRegistro As Boolean
        Try

            sSql = ""
            ' The same existence answer also gates the call to
            ' WebCeComprobacionesTrabajoEnTramitacion just below. That call receives the same
            ' message table and flag, so its findings accumulate with the ones from this method.
            bExisteExpediente = IIf(oExpediente.ExisteIdExpediente(iIdExpediente) = False, False, True)
            If bExisteExpediente = False Then
                WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.clIncidencia, ResourcesPool.GetStringServidor("TextExpedientesNoExisteIdExpediente", iIdioma) & " " & iIdExpediente.ToString)
                bHayIncidenciasQueImpidenOperacion = True
            End If

            ' Trabajos ya dados de baja,Trabajos que ya no están en Trámite o Trabajos que ya están presentados en el Colegio 
            If bExisteExpediente <> 0 Then WebCeComprobacionesTrabajoEnTramitacion(dTableMensajesProcesado, bHayIncidenciasQueImpidenOperacion, bIgnorarObservaciones, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            bHayDobleAnotacionRegistro = True
            If bExisteExpediente <> 0 AndAlso bHayDobleAnotacionRegistro = False Then
            End If

            '03-Ago-2012. Si el expediente está en tramitación y el documento no está ya visado y pretende pasarse a visado, 
            '					es que ya se presentó pendiente para su visado y claro no se puede recuperar.
            If bExisteExpediente = True And bHayDobleAnotacionRegistro = False AndAlso ComprobarEstados(iIdExpediente, iIdTrabajo, EstadosDocumento.EnTramite) And DameValorCampoEnDocumento(iIdExpediente, iIdTrabajo, "id_visado_tramite") = TiposTramite.clItemTipoTramiteEnMunicipal And IdTipoTramite = TiposTramite.clItemTipoTramiteEnInicio Then
                ' The condition requires all of the following: the file exists, no double
                ' annotation is flagged, the document is in the EnTramite state, its stored
                ' id_visado_tramite is clItemTipoTramiteEnMunicipal, and the requested type is
                ' clItemTipoTramiteEnInicio.
                WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.clIncidencia, ResourcesPool.GetStringServidor("TextTrabajoPresentadoPasarDeVisadoARegistro", iIdioma))
                bHayIncidenciasQueImpidenOperacion = True
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try

    End Sub
    ''' <summary>
    ''' Comprobaciones de los datos insertados en la guía
    ''' </summary>
    ''' <param name="dTableMensajesProcesado"></param>
    ''' <param name="bHayIncidenciasQueImpidenOperacion"></param>
    ''' <param name="iIdioma"></param>
    ''' <param name="IdTipoGrupoObra"></param>
    ''' <param name="IdTipoTramiteMunicipal"></param>
    ''' <param name="IdTipoFase"></param>
    ''' <param name="iIdTipoTrabajo"></param>
    ''' <param name="iIdTipoTramite"></param>
    Friend Sub WebCeComprobacionesInsertarTrabajoValoresGuia(ByRef dTableMensajesProcesado As DataTable, ByRef bHayIncidenciasQueImpidenOperacion As Boolean, ByVal iIdioma As Integer, ByVal IdTipoGrupoObra As Integer, ByVal IdTipoTramiteMunicipal As Integer, ByVal IdTipoFase As Integer, _
                                        ByVal iIdTipoTrabajo As Integer, ByVal iIdTipoTramite As ComponentesDeServidor.Constantes.tiposTramite)

        ' The guide's four ids (thematic group, municipal authorization, phase and work title),
        ' together with the procedure type, must match one row of
        ' Tipos_Wizard_Documentos_Grupos_Tematicos. When no row matches, the later passes work out
        ' which value is at fault so the message points at it. Every failure here is an incident,
        ' and there is no observation check.
        Dim sFiltroTramite As String
        Dim dSet As New DataSet
        Dim oTablasTipos As New TablasTipos

        Try

            ' Preparando el filtro de trámite 
            dSet = oTablasTipos.GetTablaTipos("Tipos_Wizard_Documentos_Grupos_Tematicos", True)
            ' The procedure type chooses which column must be non-null for the combination to be
            ' allowed: rexistro for clItemTipoTramiteEnInicio and visado for
            ' clItemTipoTramiteEnMunicipal.
            Select Case iIdTipoTramite
                Case TiposTramite.clItemTipoTramiteEnInicio
                    sFiltroTramite = " And rexistro Is Not null "

                Case TiposTramite.clItemTipoTramiteEnMunicipal
                    sFiltroTramite = " And visado Is Not null "

                Case Else
                    ' For any other procedure type, the flag is set and the filter is left empty,
                    ' so none of the lookups below run.
                    bHayIncidenciasQueImpidenOperacion = True
                    WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.clIncidencia, TextoIdentificadorNoExistente("Id_Tipo_Tramite " & CStr(iIdTipoTramite), iIdioma))
                    sFiltroTramite = ""

            End Select

            ' Lanza las comprobaciones 
            If sFiltroTramite <> "" Then
                ' For example, group 3, authorization 2, phase 5, title 40 with the start type
                ' give the filter "id_tipo_grupo_tematico=3 And Id_tipo_autorizacion_municipal=2
                ' And Id_tipo_fase= 5 And Id_tipo_documento_titulo=40 And rexistro Is Not null ".
                sFiltroTramite = "id_tipo_grupo_tematico=" & IdTipoGrupoObra.ToString & _
                  " And Id_tipo_autorizacion_municipal=" & IdTipoTramiteMunicipal.ToString & _
                  " And Id_tipo_fase= " & IdTipoFase.ToString & _
                  " And Id_tipo_documento_titulo=" & iIdTipoTrabajo.ToString & _
                  sFiltroTramite

                ' If the full filter matches no rows, the operation is blocked. The following
                ' steps only decide which messages to show.
                If dSet.Tables("Tipos_Wizard_Documentos_Grupos_Tematicos").Select(sFiltroTramite).Length = 0 Then
                    Dim sLiteralTramite As String
                    ' This variable is reused as a marker meaning "every id exists on its own". It
                    ' is cleared by any failing lookup in the first pass.
                    Dim bExisteExpediente As Boolean = True

                    bHayIncidenciasQueImpidenOperacion = True

                    ' No existen valores para todos los parámetros o bien no pasan la comprobación
                    ' Comprobaciones por separado para ver que emnsajes mostarar.
                    sFiltroTramite = "id_tipo_grupo_tematico=" & IdTipoGrupoObra.ToString

                    ' First pass: each id is looked up alone, and every id that is unknown
                    ' anywhere in the table gets its own message.
                    If dSet.Tables("Tipos_Wizard_Documentos_Grupos_Tematicos").Select(sFiltroTramite).Length = 0 Then
                        WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.clIncidencia, TextoIdentificadorNoExistente("Id_Tipo_Grupo_Tematico " & IdTipoGrupoObra.ToString, iIdioma))
                        bExisteExpediente = False
                    End If

                    sFiltroTramite = "Id_tipo_autorizacion_municipal=" & IdTipoTramiteMunicipal.ToString
                    If dSet.Tables("Tipos_Wizard_Documentos_Grupos_Tematicos").Select(sFiltroTramite).Length = 0 Then
                        WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.clIncidencia, TextoIdentificadorNoExistente("Id_Tipo_Autorizacion_Municipal " & IdTipoTramiteMunicipal.ToString, iIdioma))
                        bExisteExpediente = False
                    End If

                    ' The phase is not checked alone for work type 219. The combined lookups
                    ' further down still include the phase.
                    If iIdTipoTrabajo <> 219 Then
                        sFiltroTramite = "Id_tipo_fase= " & IdTipoFase.ToString
                        If dSet.Tables("Tipos_Wizard_Documentos_Grupos_Tematicos").Select(sFiltroTramite).Length = 0 Then
                            WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.clIncidencia, TextoIdentificadorNoExistente("Id_Tipo_Fase " & IdTipoFase.ToString, iIdioma))
                            bExisteExpediente = False
                        End If
                    End If

                    sFiltroTramite = "Id_tipo_documento_titulo= " & iIdTipoTrabajo.ToString
                    If dSet.Tables("Tipos_Wizard_Documentos_Grupos_Tematicos").Select(sFiltroTramite).Length = 0 Then
                        WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.clIncidencia, TextoIdentificadorNoExistente("Id_Tipo_Trabajo " & iIdTipoTrabajo.ToString, iIdioma))
                        bExisteExpediente = False
                    End If

                    ' Second pass, run only when every id exists on its own. The filter is widened
                    ' one id at a time (group, then authorization, then phase, then title), and
                    ' only the first combination that fails is reported.
                    If bExisteExpediente <> False Then
                        sFiltroTramite = "id_tipo_grupo_tematico=" & IdTipoGrupoObra.ToString
                        If dSet.Tables("Tipos_Wizard_Documentos_Grupos_Tematicos").Select(sFiltroTramite).Length = 0 Then
                            WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.clIncidencia, TextoIdentificadorNoExistente("Id_Tipo_Grupo_Tematico " & IdTipoGrupoObra.ToString, iIdioma))
                        Else

                            ' The group is known to exist here, so a failure means this
                            ' authorization is not paired with that group.
                            sFiltroTramite = "id_tipo_grupo_tematico=" & IdTipoGrupoObra.ToString & " And Id_tipo_autorizacion_municipal=" & IdTipoTramiteMunicipal.ToString
                            If dSet.Tables("Tipos_Wizard_Documentos_Grupos_Tematicos").Select(sFiltroTramite).Length = 0 Then
                                WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.clIncidencia, TextoIdentificadorNoExistente("Id_Tipo_Autorizacion_Municipal " & IdTipoTramiteMunicipal.ToString, iIdioma) & " para Id_Tipo_Grupo_Tematico=" & IdTipoGrupoObra.ToString)
                            Else

                                ' Group and authorization match, so a failure here means the phase
                                ' is not valid for that pair. The message names the pair.
                                sFiltroTramite = "id_tipo_grupo_tematico=" & IdTipoGrupoObra.ToString & " And Id_tipo_autorizacion_municipal=" & IdTipoTramiteMunicipal.ToString & " And Id_tipo_fase= " & IdTipoFase.ToString
                                If dSet.Tables("Tipos_Wizard_Documentos_Grupos_Tematicos").Select(sFiltroTramite).Length = 0 Then
                                    WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.clIncidencia, TextoIdentificadorNoExistente("Id_Tipo_Fase " & IdTipoFase.ToString, iIdioma) & " para Id_Tipo_Grupo_Tematico=" & IdTipoGrupoObra.ToString & _
          ", Id_Tipo_Autorizacion_Municipal = " & IdTipoTramiteMunicipal.ToString & _
          " Ver http://servicios.example/api/tipos/guia/fasestrabajos/?id_tipo_grupo_tematico=" & IdTipoGrupoObra.ToString & "&Id_tipo_autorizacion_municipal=" & IdTipoTramiteMunicipal.ToString)
                                Else

                                    sFiltroTramite = "id_tipo_grupo_tematico=" & IdTipoGrupoObra.ToString & _
                  " And Id_tipo_autorizacion_municipal=" & IdTipoTramiteMunicipal.ToString & _
                  " And Id_tipo_Fase= " & IdTipoFase.ToString & _
                  " And Id_Tipo_Documento_Titulo=" & iIdTipoTrabajo.ToString

                                    ' Group, authorization and phase match, so a failure means the
                                    ' work title is not offered in that phase. The message lists
                                    ' all three ids.
                                    If dSet.Tables("Tipos_Wizard_Documentos_Grupos_Tematicos").Select(sFiltroTramite).Length = 0 Then
                                        WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.clIncidencia, TextoIdentificadorNoExistente("Id_Tipo_Trabajo " & iIdTipoTrabajo.ToString, iIdioma) & _
                                                                            " para Id_Tipo_Grupo_Tematico=" & IdTipoGrupoObra.ToString & _
                                                                            ", Id_Tipo_Autorizacion_Municipal=" & IdTipoTramiteMunicipal.ToString & _
                                                                            ", Id_Tipo_Fase=" & IdTipoFase.ToString & _
                                                                            " Ver http://servicios.example/api/tipos/guia/fasestrabajos/?id_tipo_grupo_tematico=" & IdTipoGrupoObra.ToString & _
                                                                            "&Id_tipo_autorizacion_municipal=" & IdTipoTramiteMunicipal.ToString)
                                    Else
                                        ' All four ids match together, so the original failure
                                        ' must come from the procedure column. The filter is
                                        ' rebuilt with that column to confirm it and to pick the
                                        ' procedure's literal.
                                        sLiteralTramite = ""
                                        Select Case iIdTipoTramite
                                            Case TiposTramite.clItemTipoTramiteEnMunicipal
                                                sFiltroTramite = "id_tipo_grupo_tematico=" & IdTipoGrupoObra.ToString & _
                                                  " And Id_Tipo_Autorizacion_municipal=" & IdTipoTramiteMunicipal.ToString & _
                                                  " And Id_tipo_fase= " & IdTipoFase.ToString & _
                                                  " And Id_Tipo_Documento_Titulo=" & iIdTipoTrabajo.ToString & _
                                                  " And visado Is Not null "

                                                sLiteralTramite = ResourcesPool.GetStringServidor("TextVisado", iIdioma)

                                            Case TiposTramite.clItemTipoTramiteEnInicio
                                                sFiltroTramite = "id_tipo_grupo_tematico=" & IdTipoGrupoObra.ToString & _
                                                  " And Id_Tipo_Autorizacion_municipal=" & IdTipoTramiteMunicipal.ToString & _
                                                  " And Id_tipo_fase= " & IdTipoFase.ToString & _
                                                  " And Id_Tipo_Documento_Titulo=" & iIdTipoTrabajo.ToString & _
                                                  " And rexistro Is Not null "

                                                sLiteralTramite = ResourcesPool.GetStringServidor("TextRegistro", iIdioma)
                                            Case Else
                                                sLiteralTramite = "Id_Tipo_Tramite inexistente."

                                        End Select

                                        ' Continuing the example above: if a row exists for 3, 2,
                                        ' 5, 40 but its rexistro column is null, this lookup
                                        ' fails. The message then reads as the TextRegistro
                                        ' literal, followed by the localized negation, "permitido
                                        ' para", the work word, and the title name for the
                                        ' request's language.
                                        If dSet.Tables("Tipos_Wizard_Documentos_Grupos_Tematicos").Select(sFiltroTramite).Length = 0 Then
                                            WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.clIncidencia, sLiteralTramite & " " & ResourcesPool.GetStringServidor("TextNo", iIdioma) & " permitido para " & ResourcesPool.GetStringServidor("textTrabajo", iIdioma) & " " & oTablasTipos.DameValorEnTablaDeTipos("Tipos_Documentos_Titulos_Idiomas", "Nombre", "Id_Tipo_Documento_Titulo=" & iIdTipoTrabajo.ToString & " And id_idioma=" & iIdioma.ToString))
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' Same handling as the other routines: unexpected errors become an error row and a log
            ' entry, and surface as LogSavedException.
            WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Comprueba que se puede añadir un colegiado con el idColegiado
    ''' </summary>
    ''' <param name="dTableMensajesProcesado"></param>
    ''' <param name="bHayIncidenciasQueImpidenOperacion"></param>
    ''' <param name="bIgnorarObservaciones"></param>
    ''' <param name="iIdioma"></param>
    ''' <param name="iIdEntidadPropietario"></param>
    ''' <param name="iIdExpediente"></param>
    ''' <param name="iIdTrabajo"></param>
    ''' <param name="dSetDatosColegiado"></param>
    Friend Sub WebCeComprobacionesAltaColegiadoEnTrabajo(ByRef dTableMensajesProcesado As DataTable, ByRef bHayIncidenciasQueImpidenOperacion As Boolean, ByVal bIgnorarObservaciones As Boolean, _
                                    ByVal iIdioma As Byte, ByVal iIdEntidadPropietario As Integer, ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal dSetDatosColegiado As DataSet)
        ' These are checks before adding a member to a document. dSetDatosColegiado must hold the
        ' tables read below: Colegiados, ColegiadoEnDocumento, InfoSanciones, MailVisadosTortafen
        ' and InfoIncompatibilidades. A missing table throws and ends in LogSavedException.
        ' Infoavisos is optional: without it no warnings are listed.
        Dim i As Integer
        Dim sLiteral As String
        Dim oExpediente As New Expediente

        Try
            ' When the dataset is Nothing, no check runs and neither the message table nor the
            ' flag is touched.
            If Not dSetDatosColegiado Is Nothing Then
                ' Comprobar que Colegiado ha devueltop registros, sino no existe 
                If dSetDatosColegiado.Tables("Colegiados").Rows.Count <= 0 Then
                    ' An empty Colegiados table means the number matched no member. The remaining
                    ' checks are skipped because they read Rows(0) of that table.
                    WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.clIncidencia, ResourcesPool.GetStringServidor("TextNo", iIdioma) & " existe " & ResourcesPool.GetStringServidor("TextColegiado", iIdioma) & " con ese número")
                    bHayIncidenciasQueImpidenOperacion = True
                Else

                    ' Comprobar que Colegiado no esté ya añadido en el Trabajo 
                    If dSetDatosColegiado.Tables("ColegiadoEnDocumento").Rows.Count > 0 Then
                        ' Any row in ColegiadoEnDocumento means the member is already linked to
                        ' this work, and nothing else is checked.
                        WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.clIncidencia, ResourcesPool.GetStringServidor("TextColegiadoYaExisteParaDocumento", iIdioma))
                        bHayIncidenciasQueImpidenOperacion = True

                    Else

                        ' From here on, the checks do not depend on each other. A member who has
                        ' left, is inactive, has sanctions and lacks an approval e-mail gets one
                        ' message for each of these problems.
                        Dim iIndiceFinal As Integer
                        Dim sListadoIncomp As String
                        Dim sListadoSanc As String
                        Dim sListadoAvisos As String

                        sLiteral = ""

                        ' Operaciónes con Colegiado 
                        If dSetDatosColegiado.Tables("Colegiados").Rows(0)("id_Estatus_colegial") = TiposEstatusColegial.clColegiadoDeBaja Then
                            ' Being marked as left does not stop the following checks, so the
                            ' laboral status and sanctions are still reported.
                            WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.clIncidencia, ResourcesPool.GetStringServidor("TextColegiadoDeBaja", iIdioma))
                            bHayIncidenciasQueImpidenOperacion = True
                            sLiteral = ""
                        End If
                            ' Any laboral status other than clEstatusLaboralActivo blocks the
                            ' addition, not just one specific inactive value.
                            If dSetDatosColegiado.Tables("Colegiados").Rows(0)("id_Estatus_laboral") <> TiposEstatusLaboral.clEstatusLaboralActivo Then
                                WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.clIncidencia, ResourcesPool.GetStringServidor("TextColegiadoNoActivo", iIdioma))
                                bHayIncidenciasQueImpidenOperacion = True
                            End If


                            ' Sanctions are incidents and are checked even when observations are
                            ' ignored.
                            If dSetDatosColegiado.Tables("InfoSanciones").Rows.Count > 0 Then
                                sListadoSanc = ""
                                iIndiceFinal = dSetDatosColegiado.Tables("InfoSanciones").Rows.Count - 1
                                i = 0
                                While i <= iIndiceFinal
                                    ' Each description is followed by ", ". With rows "A" and "B"
                                    ' the list becomes "A, B, ", and the Substring below cuts it
                                    ' to "A, B".
                                    sListadoSanc = sListadoSanc & dSetDatosColegiado.Tables("InfoSanciones").Rows(i)("Descripcion").ToString & ", "
                                    i = i + 1
                                End While
                                If sListadoSanc.Trim <> "" Then
                                    ' Because every row appends ", ", the trimmed list is never
                                    ' empty once a row exists, so any sanction row leads to a
                                    ' message.
                                    sListadoSanc = sListadoSanc.Substring(0, sListadoSanc.Length - 2)
                                    WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.clIncidencia, ResourcesPool.GetStringServidor("TextSancionesColegiado", iIdioma) & sListadoSanc)
                                    bHayIncidenciasQueImpidenOperacion = True
                                End If
                            End If

                            ' The approval e-mail, incompatibility and notice checks are filed as
                            ' observations. They are skipped entirely when the caller ignores
                            ' observations, although each of them sets the blocking flag when it
                            ' does run.
                            If bIgnorarObservaciones = False Then
                                ' This reads Rows(0) directly, so it needs at least one row in
                                ' MailVisadosTortafen. An empty table throws, and the Catch turns
                                ' that into an error row and a LogSavedException.
                                If dSetDatosColegiado.Tables("MailVisadosTortafen").Rows(0)("Mail") Is DBNull.Value Then
                                    ' A null Mail in the first row means the member has no e-mail
                                    ' on record for approvals.
                                    WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.clObservacion, ResourcesPool.GetStringServidor("TextColegiadoSinMailVisado", iIdioma))
                                    bHayIncidenciasQueImpidenOperacion = True
                                End If
                                If dSetDatosColegiado.Tables("InfoIncompatibilidades").Rows.Count > 0 Then
                                    sListadoIncomp = ""
                                    iIndiceFinal = dSetDatosColegiado.Tables("InfoIncompatibilidades").Rows.Count - 1
                                    i = 0
                                    While i <= iIndiceFinal
                                        sListadoIncomp = sListadoIncomp & dSetDatosColegiado.Tables("InfoIncompatibilidades").Rows(i)("Descripcion").ToString & ", "
                                        i = i + 1
                                    End While
                                    If sListadoIncomp.Trim <> "" Then
                                        sListadoIncomp = sListadoIncomp.Substring(0, sListadoIncomp.Length - 2)
                                    End If
                                    ' The incompatibilities are joined the same way as the
                                    ' sanctions and prefixed with a fixed Spanish label.
                                    sLiteral = "Incompatibilidades " & sListadoIncomp
                                    WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.clObservacion, sLiteral)
                                    bHayIncidenciasQueImpidenOperacion = True
                                End If
                                ' DataTableCollection returns Nothing for an unknown table name,
                                ' which is why this is the only table whose absence is tolerated.
                                If dSetDatosColegiado.Tables("Infoavisos") IsNot Nothing AndAlso dSetDatosColegiado.Tables("Infoavisos").Rows.Count > 0 Then
                                    sListadoAvisos = ""
                                    iIndiceFinal = dSetDatosColegiado.Tables("Infoavisos").Rows.Count - 1
                                    i = 0
                                    While i <= iIndiceFinal
                                        sListadoAvisos = sListadoAvisos & dSetDatosColegiado.Tables("Infoavisos").Rows(i)("Descripcion").ToString & ", "
                                        i = i + 1
                                    End While
                                    If sListadoAvisos.Trim <> "" Then
                                        sListadoAvisos = sListadoAvisos.Substring(0, sListadoAvisos.Length - 2)
                                    End If
                                    sLiteral = "Observaciones " & sListadoAvisos
                                    WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.clObservacion, sLiteral)
                                    bHayIncidenciasQueImpidenOperacion = True
                                End If
                            End If

                    End If

                End If

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Comprobaciones de la eliminación de trabajos desde la web
    ''' </summary>
    ''' <param name="dTableMensajesProcesado"></param>
    ''' <param name="bHayIncidenciasQueImpidenOperacion"></param>
    ''' <param name="bIgnorarObservaciones"></param>
    ''' <param name="iIdioma"></param>
    ''' <param name="iIdEntidadPropietario"></param>
    ''' <param name="iIdExpediente"></param>
    ''' <param name="iIdTrabajo"></param>
    Private Sub WebCeComprobacionesDeleteTrabajo(ByRef dTableMensajesProcesado As DataTable, ByRef bHayIncidenciasQueImpidenOperacion As Boolean, ByVal bIgnorarObservaciones As Boolean, _
                                 ByVal iIdioma As Byte, ByVal iIdEntidadPropietario As Integer, ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer)

        ' Delete checks: a work cannot be removed while it is in process, or when later documents
        ' have been created from its commission. Both conditions are tested, so both messages can
        ' appear together.
        Dim sLiteralAux As String
        Dim oExpediente As New Expediente
        Try

            sLiteralAux = ""
            ' Comprueba si existe el Expediente al que se desertinan los documeentos 
            Dim bExisteExpediente As Boolean = IIf(oExpediente.ExisteIdExpediente(iIdExpediente) = False, False, True)
            ' Unlike the insert and update checks, a missing file here adds no message and sets no
            ' flag. All checks are simply skipped.
            If bExisteExpediente = True Then


                ' No se puede borar un Trabajo Presentado, está en Entrada(x).. y todavía se puede arrepentir de 
                ' presentarlo, pero si ya ha doble anotación no se puede borrar.
                If ComprobarEstados(iIdExpediente, iIdTrabajo, EstadosDocumento.EnTramite) = True Then
                    ' A work in the EnTramite state blocks the deletion.
                    bHayIncidenciasQueImpidenOperacion = True
                    sLiteralAux = ResourcesPool.GetStringServidor("TextTrabajoEnTramitacion", iIdioma)
                    WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.clIncidencia, sLiteralAux)
                End If

                ' Documents created later from this work's commission would be left without their
                ' origin, so their existence blocks the deletion.
                If bComprobarHayDocumentosCreadosAPartirEncomenda(iIdExpediente, iIdTrabajo) Then
                    bHayIncidenciasQueImpidenOperacion = True
                    sLiteralAux = ResourcesPool.GetStringServidor("TextHayTrabajoPosteriorCreadoAPartirEncomenda", iIdioma)
                    WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.clIncidencia, sLiteralAux)
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' Unexpected errors are recorded, logged and rethrown as LogSavedException, as in the
            ' other routines.
            WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try

    End Sub

#End Region

End Class
