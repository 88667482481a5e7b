#Region "Imports"

Imports System.Security.Cryptography
Imports Microsoft.VisualBasic
Imports Generic
Imports Generic.BasesDeDatos
Imports Generic.ServiceComponents
Imports Generic.WorkFlow
Imports Generic.Plantillas
Imports Generic.Resources

Imports SolteVan.ComponentesDeServidor

Imports SolteVan.ComponentesDeServidor.Utilidades
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes

Imports Generic.Reports
Imports Generic.Plantillas.PdfTemplate
Imports System.Web
Imports itextsharp.text
Imports itextsharp.text.pdf

#End Region

''' <summary>
''' Clase que gestiona el documento de la aplicación que se almacena en la tabla de DOCUMENTACIóN GÉNERICA en función del tipo de documento:
''' Informes periciales,cartas, memorias, fichas, certificados,etc. En esta clase no se gestiona la plantilla de generación (se hace en la clase Plantilla.vb)
'''  sino la generación final de los documentos a usuarios o a sistemas de grabación externos
''' </summary>
''' <remarks></remarks>
Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable

#Region "Declaraciones webMethod"

    ''' <summary>
    ''' Brings the architects and clients stored for the commission in line with the submitted
    ''' tables. Current rows missing from the new tables are removed, new rows are added and
    ''' matching rows are updated. A LogSavedException is passed up; any other exception is
    ''' written to the log and a LogSavedException is thrown in its place.
    ''' </summary>
    Private Function WebCeActualizarAgentesEncomenda( _
                            ByVal dbtrans As System.Data.IDbTransaction, _
                            ByVal iIdExpediente As Integer, _
                            ByVal iIdTrabajoEncomenda As Integer, _
                            ByVal dTableColegiadosActuales As DataTable, _
                            ByVal dTablePromotoresActuales As DataTable, _
                            ByVal dTableColegiados As DataTable, _
                            ByVal dTablePromotores As DataTable, _
                            ByVal iIdEntidadPropietario As Integer, _
                            ByVal sUsuario As String, _
                            Optional ByVal bSoloActualizarDatosPromotor As Boolean = False) As Integer

        Dim iResultado As Integer

        Dim oEntidades As New Entidad

        Dim oArquitectos As New SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto

        Dim oExpediente As New Expediente

        Dim bHayCambiosColegiadosDocumento As Boolean
        Dim bHayAltasColegiadosDocumento As Boolean
        Dim bHayAltasPromotoresDocumento As Boolean
        Dim bHayCambiosPromotoresDocumento As Boolean

        Try

            ' Se preparan  los datos de la encomenda para crear el nuevo documento
            Dim sExpedienteCodigoTrabajoEncomenda As String = oExpediente.DameExpedienteCodigo(iIdExpediente) & "," & iIdTrabajoEncomenda.ToString
            ' Audit texts below start with this prefix; for example, owner colegiado 1234
            ' gives "Col.1234". The commission reference built above is the expediente code, a
            ' comma and the trabajo id.
            Dim sPrefix As String = "Col." & CStr(oArquitectos.GetIdColegiadoFromIdEntidad(iIdEntidadPropietario))

            ' When True, only clients already on the commission have their data refreshed. New
            ' clients in dTablePromotores are ignored, and no architect or client is added or
            ' removed.
            If Not bSoloActualizarDatosPromotor Then

                ' Built before any removal or addition. Only rows of this table in Added state
                ' are passed on later, filtered by id_sociedad equal to the company's
                ' id_colegiado, as the members of that company.
                Dim dTableColegiadosSociedades As DataTable = WebCePreparadtColegiadosParaAltaMiembrosDeSociedadesEnDocumento(dbtrans, iIdExpediente, iIdTrabajoEncomenda, dTableColegiados, iIdEntidadPropietario, New Object() {sUsuario})

                ' >>> Colegiados
                ' 1. Se comprueba si es necesario darlos de baja
                For Each dRowAgenteActual As DataRow In dTableColegiadosActuales.Rows
                    ' Company members (id_sociedad set and non-zero) are left out of the
                    ' match. An architect now present only as a company member therefore
                    ' counts as removed.
                    If dTableColegiados.Select("id_colegiado=" & dRowAgenteActual("id_colegiado").ToString & " and (id_sociedad is null or id_sociedad=0 )").Length = 0 Then

                        ' Se da de baja el colegiado 
                        DarDeBajaColegiadoDeDocumento(dbtrans, iIdExpediente, iIdTrabajoEncomenda, CInt(dRowAgenteActual("id_colegiado")), False, -1, _
                                                      New Object() {sUsuario}, False)

                        ' Se comprueba si el colegiado es el única agente en la encomenda 
                        Dim iIdEntidadColegiadoBaja As Integer = oArquitectos.GetIdEntidadFromIdColegiado(CInt(dRowAgenteActual("id_colegiado")))

                        ' Clients are cleared only for a departing architect who is not the
                        ' owner and whose type is Arquitecto.
                        If iIdEntidadColegiadoBaja <> iIdEntidadPropietario And dRowAgenteActual("id_tipo_colegiado") = TiposColegiados.Arquitecto Then

                            ' Every current client of the commission is handled, not only
                            ' those linked to the departing architect. The client's record
                            ' under that architect is removed logically first. The architect's
                            ' current record for the same nif is then removed only when no
                            ' trabajo reachable by that architect still uses the nif.
                            For Each dRowPromotorActual As DataRow In dTablePromotoresActuales.Rows
                                ' Se eliminan de manera LÓGICA los clientes del arquitecto que se da de baja, siempre que estén sin trabajos
                                oEntidades.WebCeEliminarEntidadesPropietario(dbtrans, CInt(dRowPromotorActual("id_entidad")), iIdEntidadColegiadoBaja, sUsuario, sExpedienteCodigoTrabajoEncomenda, _
                                                                  sPrefix & " elimina logicamente promotor " & dRowPromotorActual("id_entidad").ToString & " con nif " & _
                                                                  dRowPromotorActual("nif") & " por baja Col." & dRowAgenteActual("id_colegiado").ToString & _
                                                                  " con id_entidad " & iIdEntidadColegiadoBaja & ".")
                                ' Se comprueba si el promotor está siendo usado en alguna otra encomenda que puede ser accesible por el arquitecto
                                If Not WebceComprobarNifTieneTrabajos(dbtrans, dRowPromotorActual("nif"), iIdEntidadColegiadoBaja) Then
                                    ' Se elimina físicamente el promotor
                                    Dim iIdEntidaActualPromotor As Integer = oEntidades.WebCeGetIdEntidadActualDeEntidad(dbtrans, -1, iIdEntidadColegiadoBaja, dRowPromotorActual("nif"))

                                    ' Se elimina de manera LÓGICA el promotor que el arquitecto tiene como encargante
                                    oEntidades.WebCeEliminarEntidadesPropietario(dbtrans, iIdEntidaActualPromotor, iIdEntidadColegiadoBaja, sUsuario, sExpedienteCodigoTrabajoEncomenda, _
                                                                      sPrefix & " elimina logicamente id_entidad actual " & iIdEntidaActualPromotor.ToString & _
                                                                      " de promotor " & dRowPromotorActual("id_entidad").ToString & " con nif " & _
                                                                      dRowPromotorActual("nif") & " por baja Col." & dRowAgenteActual("id_colegiado").ToString & _
                                                                      " con id_entidad " & iIdEntidadColegiadoBaja & ".")

                                    ' This path calls BorrarEntidadEncargante, while the
                                    ' client-removal path below calls
                                    ' BorrarEntidadEncarganteProfesional.
                                    oEntidades.BorrarEntidadEncargante(iIdEntidaActualPromotor, dbtrans)

                                End If
                            Next

                        End If

                        bHayCambiosColegiadosDocumento = True

                    End If

                Next

                ' 2. Se comprueba si hay nuevos colegiados o son modificados
                For Each dRowAgenteNuevo As DataRow In dTableColegiados.Rows
                    ' Company member rows are not processed on their own; they go with their
                    ' company's row through dTableColegiadosSociedades.
                    If dRowAgenteNuevo("id_sociedad") Is DBNull.Value OrElse dRowAgenteNuevo("id_sociedad") = 0 Then
                        ' Matching uses the same rule as the removals above, id_colegiado
                        ' among current rows without a company, so each submitted architect is
                        ' either added or updated.
                        If dTableColegiadosActuales.Select("id_colegiado=" & dRowAgenteNuevo("id_colegiado").ToString & " and (id_sociedad is null or id_sociedad=0 )").Length = 0 Then
                            ' Se da de alta el nuevo colegiado
                            DardeAltaColegiadoDeDocumento(dbtrans, iIdExpediente, iIdTrabajoEncomenda, dRowAgenteNuevo("id_colegiado"), dRowAgenteNuevo("ids_funciones"), _
                                                            dRowAgenteNuevo("porcentaje"), 1, New DataView(dTableColegiadosSociedades, "id_sociedad=" & dRowAgenteNuevo("id_colegiado"), "", DataViewRowState.Added).ToTable, 9, _
                                                            dRowAgenteNuevo("porcentaje_equitativo"), New Object() {sUsuario})

                            bHayAltasColegiadosDocumento = True
                        Else
                            ' Se actualiza el colegiado para cambios de porcentaje
                            WebCeActualizarColegiadoDeDocumento(dbtrans, iIdExpediente, iIdTrabajoEncomenda, dRowAgenteNuevo("id_colegiado"), dRowAgenteNuevo("id_tipo_colegiado"), dRowAgenteNuevo("Ids_Funciones"), dRowAgenteNuevo("porcentaje"), 1, dRowAgenteNuevo("porcentaje_equitativo"), New DataView(dTableColegiadosSociedades, "id_sociedad=" & dRowAgenteNuevo("id_colegiado"), "", DataViewRowState.Added).ToTable, sUsuario)
                        End If
                    End If
                Next

                ' Runs after removals and additions, so it checks the final set. When the
                ' shares fall outside 99.99 to 101.01, the equitable-share recalculation is
                ' run for the commission.
                If Not ComprobarPorcentajesAgentes(dTableColegiados) Then
                    WebCeActualizarColegiadosDeDocumentoPorcentajesEquitativos(dbtrans, iIdExpediente, iIdTrabajoEncomenda, New Object() {sUsuario})
                End If

                ' >>> Promotores
                ' 1. Se comprueba si es necesario darlos de baja
                For Each dRowPromotorActual As DataRow In dTablePromotoresActuales.Rows
                    ' Both sides are compared on the trimmed nif, so trailing blanks in the
                    ' stored value do not turn into a removal plus an addition.
                    If dTablePromotores.Select("nif='" & dRowPromotorActual("nif").Trim & "'").Length = 0 Then
                        ' Se da de baja el promotor
                        DarDeBajaEncarganteDeDocumento(dbtrans, iIdExpediente, iIdTrabajoEncomenda, CInt(dRowPromotorActual("id_entidad")), False, New Object() {sUsuario})

                        ' Loops over all current architects, including the owner, those
                        ' removed above and non-Arquitecto types. For each one whose reachable
                        ' trabajos no longer use the nif, that architect's current record for
                        ' the client is removed.
                        For Each dRowColegiadoActual As DataRow In dTableColegiadosActuales.Rows
                            Dim iIdEntidadColegiadoBaja As Integer = oArquitectos.GetIdEntidadFromIdColegiado(CInt(dRowColegiadoActual("id_colegiado")))

                            ' Se comprueba si el promotor está siendo usado en alguna otra encomenda que puede ser accesible por el arquitecto
                            If Not WebceComprobarNifTieneTrabajos(dbtrans, dRowPromotorActual("nif"), iIdEntidadColegiadoBaja) Then

                                ' Se elimina físicamente el promotor
                                Dim iIdEntidaActualPromotor As Integer = oEntidades.WebCeGetIdEntidadActualDeEntidad(dbtrans, -1, iIdEntidadColegiadoBaja, dRowPromotorActual("nif"))

                                ' Se elimina de manera LÓGICA el promotor que el arquitecto tiene como encargante
                                oEntidades.WebCeEliminarEntidadesPropietario(dbtrans, iIdEntidaActualPromotor, iIdEntidadColegiadoBaja, sUsuario, sExpedienteCodigoTrabajoEncomenda, _
                                                                  sPrefix & " elimina logicamente id_entidad actual " & iIdEntidaActualPromotor.ToString & _
                                                                  " de promotor " & dRowPromotorActual("id_entidad").ToString & " con nif " & _
                                                                  dRowPromotorActual("nif") & " por baja Col." & dRowColegiadoActual("id_colegiado").ToString & _
                                                                  " con id_entidad " & iIdEntidadColegiadoBaja & ".")

                                oEntidades.BorrarEntidadEncarganteProfesional(iIdEntidaActualPromotor, dbtrans)
                            End If
                        Next

                        bHayCambiosPromotoresDocumento = True
                    End If
                Next

                ' 2. Se comprueba si hay nuevos promotores o son modificados
                For Each dRowPromotorNuevo As DataRow In dTablePromotores.Rows
                    ' If several current rows share the nif, only the first one is updated.
                    Dim dRowPromotorActual() As DataRow = dTablePromotoresActuales.Select("nif='" & dRowPromotorNuevo("nif").Trim & "'")
                    If dRowPromotorActual.Length = 0 Then
                        ' Se da de alta el nuevo promotor
                        WebCeDarDeAltaPromotorEnDocumento(dbtrans, iIdExpediente, iIdTrabajoEncomenda, dRowPromotorNuevo, dTableColegiados, iIdEntidadPropietario, New Object() {sUsuario})
                        bHayAltasPromotoresDocumento = True
                    Else
                        ' Se actualiza el promotor (Datos personales y Aporta documentación)
                        Dim iIdEntidadActual As Integer = dRowPromotorActual(0)("id_entidad")
                        WebCeActualizarPromotorEnDocumento(dbtrans, iIdExpediente, iIdTrabajoEncomenda, iIdEntidadActual, dRowPromotorNuevo, dTableColegiados, iIdEntidadPropietario, New Object() {sUsuario})

                    End If
                Next

                ' If the client table has no id_sociedad column, every row's share counts
                ' toward the total.
                If Not ComprobarPorcentajesAgentes(dTablePromotores) Then
                    WebCeActualizarPromotorDeDocumentoPorcentajesEquitativos(dbtrans, iIdExpediente, iIdTrabajoEncomenda, New Object() {sUsuario})
                End If

            Else

                ' Solo se actualizan los datos de los promotores existentes
                For Each dRowPromotorNuevo As DataRow In dTablePromotores.Rows
                    Dim dRowPromotorActual() As DataRow = dTablePromotoresActuales.Select("nif='" & dRowPromotorNuevo("nif").Trim & "'")
                    ' In this mode, clients not already on the commission are skipped.
                    If dRowPromotorActual.Length <> 0 Then
                        ' Se actualiza el promotor (Datos personales y Aporta documentación)
                        Dim iIdEntidadActual As Integer = dRowPromotorActual(0)("id_entidad")
                        WebCeActualizarPromotorEnDocumento(dbtrans, iIdExpediente, iIdTrabajoEncomenda, iIdEntidadActual, dRowPromotorNuevo, dTableColegiados, iIdEntidadPropietario, New Object() {sUsuario})
                    End If
                Next

                ' The share check and recalculation run in this mode too.
                If Not ComprobarPorcentajesAgentes(dTablePromotores) Then
                    WebCeActualizarPromotorDeDocumentoPorcentajesEquitativos(dbtrans, iIdExpediente, iIdTrabajoEncomenda, New Object() {sUsuario})
                End If

            End If

        Catch e As Log.LogSavedException

            Throw e


        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            oEntidades = Nothing
            oArquitectos = Nothing
            oExpediente = Nothing
        End Try

        Return iResultado

    End Function

    ''' <summary>
    ''' Devuelve True si el Nif introducido tiene trabajos en la gestora de trabajos asociados
    ''' </summary>
    ''' <param name="dbtrans"></param>
    ''' <param name="sNif"></param>
    ''' <param name="iIdEntidadColegiado"></param>
    ''' <returns></returns>
    ''' <remarks>En principio esto es un WebCe, ya que podria incluso ser llamada desde Cliente. Aunque bueno alli
    ''' la capa C# deberia devolver además de esto los expedientes en los que estaba implicado, y alli mismo soltar
    ''' un mensaje masivo de todos los expedientes a actualizar. (esto afecta a cambios propios y no propios)</remarks>
    Private Function WebceComprobarNifTieneTrabajos(ByVal dbtrans As System.Data.IDbTransaction, ByVal sNif As String, ByVal iIdEntidadColegiado As Integer) As Boolean
        ' Starts False and becomes True only when the first table of the search for this nif
        ' and architect entity has rows. If the search throws anything other than a
        ' LogSavedException, the error is logged and a LogSavedException is thrown in its
        ' place.
        Dim bresult As Boolean

        Dim oExpediente As New Expediente
        Try

            If oExpediente.WebCeGetUniversoDeTrabajosBusquedaSoloNifAgente(dbtrans, iIdEntidadColegiado, sNif).Tables(0).Rows.Count > 0 Then
                bresult = True
            End If

            Return bresult

        Catch ex As Log.LogSavedException
            Throw ex
        Catch e As Exception
            Log.Server.LogServer.SaveErrorInLogFile(e)
            Throw New Log.LogSavedException
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Tabla de agentes
    ''' </summary>
    Friend Function ComprobarPorcentajesAgentes(ByVal dTableAgentes As DataTable) As Boolean
        ' Returns True when the summed porcentaje lies between 99.99 and 101.01 inclusive. For
        ' example, 60 + 41 = 101 passes and 50 + 48.5 = 98.5 fails. An empty table sums to 0
        ' and returns False. If a row fails to convert, the error is logged and True is
        ' returned, because the range check is never reached.
        Dim dSumatorio As Double
        Dim bResultado As Boolean = True

        Try

            dSumatorio = 0

            Dim dRow As DataRow
            Dim hayColumnSociedadColegiados As Boolean
            ' Sumamos porcentajes
            For Each dRow In dTableAgentes.Rows
                ' The column test gives the same answer for every row. When the column is
                ' present, company members are excluded from the sum; when it is absent, every
                ' row counts.
                If dTableAgentes.Columns.Contains("id_sociedad") Then
                    hayColumnSociedadColegiados = True
                End If
                If hayColumnSociedadColegiados Then
                    ' No tenemos en cuenta los porcentajes de los miembros del colegio
                    If dRow("id_sociedad") Is DBNull.Value OrElse dRow("id_sociedad") = 0 Then
                        dSumatorio += dRow("porcentaje")
                    End If
                Else
                    dSumatorio += dRow("porcentaje")
                End If
            Next

            ' The window is not symmetric: it allows 0.01 below 100 and 1.01 above.
            If dSumatorio < 99.99 Or dSumatorio > 101.01 Then bResultado = False

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
        Finally

        End Try

        Return bResultado

    End Function

    Private Sub WebCeBorrarTrabajoPromotores(ByVal dbtrans As System.Data.IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer)

        Try

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Comprueba si alguno de los cambios realizados desde el asistente de cambios del encargo ha provocado alguna incidencia u observación bloqueante
    ''' en un asistente y en que casos no es necesaria generación de documento y deben actualizarse los datos en las tablas directamente 
    ''' sin pasar por los asistentes
    ''' </summary>
    ''' <param name="dTableMensajesProcesado"></param>
    ''' <param name="bHayIncidenciasObservacionesQueImpidenOperacion"></param>
    ''' <param name="bIgnorarObservaciones"></param>
    ''' <param name="iIdExpediente"></param>
    ''' <param name="dSetEncomendaActual"></param>
    ''' <param name="iIdTipoGrupoObraNueva"></param>
    ''' <param name="iIdTipoAutorizacionMunicipalNueva"></param>
    ''' <param name="dTableColegiados"></param>
    ''' <param name="dTablePromotores"></param>
    ''' <param name="dTableTrabajos"></param>
    ''' <param name="iIdioma"></param>
    ''' <param name="iIdEntidadPropietario"></param>
    ''' <returns>Cadena que identifica los cambios que ha habido en el asistente</returns>
    Private Function WebCeComprobacionesModificacionEncomenda(ByRef dTableMensajesProcesado As DataTable, _
                                                              ByRef bHayIncidenciasObservacionesQueImpidenOperacion As Boolean, _
                                                              ByVal bIgnorarObservaciones As Boolean, _
                                                              ByVal iIdExpediente As Integer, _
                                                              ByVal dSetEncomendaActual As System.Data.DataSet, _
                                                              ByVal iIdTipoGrupoObraNueva As Byte, _
                                                              ByVal iIdTipoAutorizacionMunicipalNueva As Byte, _
                                                              ByVal dTableColegiados As DataTable, _
                                                              ByVal dTablePromotores As DataTable, _
                                                              ByVal dTableTrabajos As DataTable, _
                                                              ByVal iIdioma As Byte, _
                                                              ByVal iIdEntidadPropietario As Integer) As String

        Dim dSetIncidencias As New DataSet
        Dim sTextoTipoEstados As String
        Dim sTextoAgentes As String
        Dim sTextoPromotores As String

        Dim bHayCambiosAgentesColegiados As Boolean = False
        Dim bHayCambiosTipoAgrupacion As Boolean = False
        Dim bCasoNuevoTrabajoValido As Boolean = False
        Dim bHayIncidenciasBloqueantes As Boolean = False
        Dim sResultadoProcesado As String = ""
        Dim sMensajeIncidenciasNoConfirmacion As String = ""
        Dim sMensajeConfirmacionAsistente As String = ""

        Dim iIdEstado As Byte
        Dim iIdTrabajoEncomenda As Byte

        Try
            If dSetEncomendaActual.Tables("EncomendaActual").Rows.Count > 0 Then
                ' id_trabajo must fit in a Byte (0 to 255) or the conversion throws. With no
                ' EncomendaActual row, the id stays 0.
                iIdTrabajoEncomenda = dSetEncomendaActual.Tables("EncomendaActual").Rows(0)("id_trabajo")
            End If

            ' Only the first row is read. The table must have at least one row, and id_caso
            ' must fit in a Byte.
            iIdEstado = dSetEncomendaActual.Tables("CasosAsistenteModificacionEncomenda").Rows(0)("id_caso")

            ' Returned codes: "1" single expediente, "2" several expedientes, "4" recover
            ' observations. BorrarTrabajos gives 30 to 33 and BorrarTrabajosAbiertos gives 50
            ' to 53, where the last digit means 0 no change, 1 only agents, 2 only type, 3
            ' both. Any other case returns an empty string.
            Select Case iIdEstado

                Case EstadosAsistenteNuevoTrabajo.ModificacionUnicoExpediente   ' Primera encomenda

                    bHayCambiosTipoAgrupacion = True
                    bHayCambiosAgentesColegiados = True

                    sResultadoProcesado = "1"

                Case EstadosAsistenteNuevoTrabajo.ModificacionMultiplesExpedientes  ' Que hay varias encomiendas

                    bHayCambiosTipoAgrupacion = True
                    bHayCambiosAgentesColegiados = True

                    sResultadoProcesado = "2"

                Case EstadosAsistenteNuevoTrabajo.BorrarTrabajos

                    sMensajeIncidenciasNoConfirmacion = " "

                    ' Si hay incidencias bloqueantes ponemos los datos propios de la capa servidor
                    sTextoTipoEstados = WebCeEncomendaComprobarCambiosTipoEncargo(dSetEncomendaActual.Tables("EncomendaActual"), iIdTipoGrupoObraNueva, iIdTipoAutorizacionMunicipalNueva, iIdioma)
                    sTextoAgentes = WebCeEncomendaComprobarCambiosAgentesColegiados(dSetEncomendaActual.Tables("Colegiados"), dTableColegiados, iIdioma)
                    sTextoPromotores = WebCeEncomendaComprobarCambiosAgentesPromotores(dSetEncomendaActual.Tables("Promotores"), dTablePromotores, iIdioma)

                    If sTextoTipoEstados <> "" Then bHayCambiosTipoAgrupacion = True
                    ' Client changes count as agent changes.
                    If sTextoAgentes <> "" Or sTextoPromotores <> "" Then bHayCambiosAgentesColegiados = True

                    ' With bIgnorarObservaciones, the code is still set, but no message is
                    ' queued and nothing blocks.
                    If bHayCambiosAgentesColegiados And Not bHayCambiosTipoAgrupacion Then

                        sResultadoProcesado = "31"

                        If Not bIgnorarObservaciones Then
                            sMensajeIncidenciasNoConfirmacion = ResourcesPool.GetStringServidor("TextMensajeAsistenteModificarEncargoConTrabajosAbiertosYCambioSoloAgentes", iIdioma)
                            bHayIncidenciasBloqueantes = True
                        End If

                    ElseIf bHayCambiosTipoAgrupacion And Not bHayCambiosAgentesColegiados Then

                        sResultadoProcesado = "32"

                        If Not bIgnorarObservaciones Then
                            sMensajeIncidenciasNoConfirmacion = ResourcesPool.GetStringServidor("TextMensajeAsistenteModificarEncargoConTrabajosAbiertosYCambioSoloTipo", iIdioma)
                            bHayIncidenciasBloqueantes = True
                        End If

                    ElseIf bHayCambiosTipoAgrupacion And bHayCambiosAgentesColegiados Then

                        sResultadoProcesado = "33"

                        If Not bIgnorarObservaciones Then
                            sMensajeIncidenciasNoConfirmacion = ResourcesPool.GetStringServidor("TextMensajeAsistenteModificarEncargoConTrabajosAbiertosYCambioAgentesYTipo", iIdioma)
                            bHayIncidenciasBloqueantes = True
                        End If

                    Else

                        ' With no changes, the messages table is emptied. Since neither flag
                        ' is set, the message built here is not written to it, and the caller
                        ' sees only code 30.
                        sResultadoProcesado = "30"

                        sMensajeIncidenciasNoConfirmacion = ResourcesPool.GetStringServidor("TextMensajeAsistenteEncargoExistenteEnExpedienteYNoHaberHechoCambios", iIdioma)
                        bCasoNuevoTrabajoValido = False
                        ' Limpiamos la tabla de Mensajes Procesados para que no salga ningun tipo de mensaje, ni ninguna incidencia porque
                        ' se ha detectado que no hay ningún cambio y se está intentando crear un nuevo trabajo con los datos de una encomienda existente 
                        ' que no ha evolucionado
                        dTableMensajesProcesado.Rows.Clear()
                        dTableMensajesProcesado.AcceptChanges()

                    End If

                ' Marked as a valid case, so its message is written as aceptacion and the
                ' operation is still flagged as stopped. The later-trabajos and new-trabajos
                ' texts below are skipped for it.
                Case EstadosAsistenteNuevoTrabajo.RecuperarObservacionesIncidencias

                    sMensajeIncidenciasNoConfirmacion = ResourcesPool.GetStringServidor("TextMensajeAsistenteModificarEncargoConTrabajosAbiertosEnTortafen", iIdioma)
                    bCasoNuevoTrabajoValido = True

                    sResultadoProcesado = "4"

                Case EstadosAsistenteNuevoTrabajo.BorrarTrabajosAbiertos

                    ' Si hay incidencias bloqueantes ponemos los datos propios de la capa servidor
                    sTextoTipoEstados = WebCeEncomendaComprobarCambiosTipoEncargo(dSetEncomendaActual.Tables("EncomendaActual"), iIdTipoGrupoObraNueva, iIdTipoAutorizacionMunicipalNueva, iIdioma)
                    sTextoAgentes = WebCeEncomendaComprobarCambiosAgentesColegiados(dSetEncomendaActual.Tables("Colegiados"), dTableColegiados, iIdioma)
                    sTextoPromotores = WebCeEncomendaComprobarCambiosAgentesPromotores(dSetEncomendaActual.Tables("Promotores"), dTablePromotores, iIdioma)

                    If sTextoTipoEstados <> "" Then bHayCambiosTipoAgrupacion = True
                    If sTextoAgentes <> "" Or sTextoPromotores <> "" Then bHayCambiosAgentesColegiados = True

                    ' The four conditions below are mutually exclusive, so exactly one code
                    ' from 50 to 53 is set.
                    If Not bHayCambiosAgentesColegiados And Not bHayCambiosTipoAgrupacion Then

                        ' Handled the same way as code 30: the table is emptied and this
                        ' message is never written to it.
                        sResultadoProcesado = "50"
                        sMensajeIncidenciasNoConfirmacion = ResourcesPool.GetStringServidor("TextMensajeAsistenteEncargoExistenteEnExpedienteYNoHaberHechoCambios", iIdioma)
                        dTableMensajesProcesado.Rows.Clear()
                        dTableMensajesProcesado.AcceptChanges()
                    End If

                    If bHayCambiosAgentesColegiados And Not bHayCambiosTipoAgrupacion Then

                        sResultadoProcesado = "51"
                        If Not bIgnorarObservaciones Then
                            sMensajeIncidenciasNoConfirmacion = ResourcesPool.GetStringServidor("TextMensajeAsistenteModificarEncargoConTrabajosAbiertosYCambioSoloAgentes", iIdioma)
                            bHayIncidenciasBloqueantes = True
                        End If

                    End If

                    If Not bHayCambiosAgentesColegiados And bHayCambiosTipoAgrupacion Then
                        sResultadoProcesado = "52"
                        If Not bIgnorarObservaciones Then
                            sMensajeIncidenciasNoConfirmacion = ResourcesPool.GetStringServidor("TextMensajeAsistenteModificarEncargoConTrabajosAbiertosYCambioSoloTipo", iIdioma)
                            bHayIncidenciasBloqueantes = True
                        End If
                    End If

                    If bHayCambiosAgentesColegiados And bHayCambiosTipoAgrupacion Then

                        sResultadoProcesado = "53"
                        If Not bIgnorarObservaciones Then
                            sMensajeIncidenciasNoConfirmacion = ResourcesPool.GetStringServidor("TextMensajeAsistenteModificarEncargoConTrabajosAbiertosYCambioAgentesYTipo", iIdioma)
                            bHayIncidenciasBloqueantes = True
                        End If

                    End If

            End Select

            ' Si hay trabajos posteriores a crear se informa del número de trabajos posteriores 
            If (iIdEstado = EstadosAsistenteNuevoTrabajo.BorrarTrabajos Or iIdEstado = EstadosAsistenteNuevoTrabajo.BorrarTrabajosAbiertos) And _
                Not bCasoNuevoTrabajoValido And bHayCambiosTipoAgrupacion And Not bIgnorarObservaciones Then
                ' Lists later trabajos that can be deleted, only when the type changed. This
                ' filter compares two columns of each row, while the loop below compares
                ' against iIdTrabajoEncomenda taken from EncomendaActual.
                If dSetEncomendaActual.Tables("TrabajosEnEncomendaActual").Select("id_trabajo>id_trabajo_encomenda and sepuede_eliminar=1").GetLength(0) > 0 Then
                    sMensajeIncidenciasNoConfirmacion += ResourcesPool.GetStringServidor("TextMensajeAsistenteModificarEncargoConTrabajosAbiertosYCambioTipoEliminacionTrabajosPosteriores", iIdioma)

                    sMensajeIncidenciasNoConfirmacion += "<ul>"
                    ' Buscamos los trabajos posteriores a encomienda
                    For Each dRowTrabajoAbierto As DataRow In dSetEncomendaActual.Tables("TrabajosEnEncomendaActual").Rows
                        If dRowTrabajoAbierto("id_trabajo") > iIdTrabajoEncomenda And dRowTrabajoAbierto("sepuede_eliminar") = 1 Then
                            sMensajeIncidenciasNoConfirmacion &= " <li>" & dRowTrabajoAbierto("id_Trabajo") & " - " & HttpUtility.HtmlEncode(dRowTrabajoAbierto("Titulo").ToString) & "</li>"
                        End If
                    Next

                    sMensajeIncidenciasNoConfirmacion &= "</ul>"
                    sMensajeIncidenciasNoConfirmacion &= "</div>"
                End If
            End If

            ' Solo se informa de los nuevos trabajos que se van a crear si no hay bHayIncidenciasBloqueantes sino hay que informar primero de ellas
            If Not bCasoNuevoTrabajoValido AndAlso Not bIgnorarObservaciones AndAlso dTableTrabajos.Rows.Count > 0 Then

                ' Incidencia 115450 escondemos el tipo de subencargo para no mostrar campos que no han cambiado y confundir al usuario 
                ' En el asistente se ha intentado solo modificar los datos de uno o varios agentes anteriores (colegiados o promotores)
                ' y no se ha cambiado el tipo de encargo, si se mantiene el mismo tipo no tiene sentido informar de él 
                ' en el mensaje de confirmación del trabajo a crear
                If Not bHayCambiosTipoAgrupacion Then
                    ' iIdTipoGrupoObraNueva is ByVal, so zeroing it only affects the
                    ' confirmation text built next.
                    iIdTipoGrupoObraNueva = 0
                End If

                ' Reads the first EncomendaActual row without the guard used when reading
                ' id_trabajo, so that table must not be empty here.
                sMensajeIncidenciasNoConfirmacion += WebCeMensajeConfirmacionAsistenteNuevosTrabajos(iIdTipoGrupoObraNueva, _
                                                                                                     iIdTipoAutorizacionMunicipalNueva, dSetEncomendaActual.Tables( _
                                                                                                         "EncomendaActual").Rows(0)("Descripcion_encomenda"), dTableTrabajos, _
                                                                                                     iIdioma)
            End If

            ' A message is queued only for a valid case (as aceptacion) or a blocking one (as
            ' observaciones). Any other text built above is dropped.
            If sMensajeIncidenciasNoConfirmacion <> "" Then
                If bCasoNuevoTrabajoValido Then
                    WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.aceptacion, sMensajeIncidenciasNoConfirmacion)
                ElseIf bHayIncidenciasBloqueantes Then
                    WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.observaciones, sMensajeIncidenciasNoConfirmacion)
                End If
            End If
            ' The ByRef flag is only ever set to True here and never cleared, so the caller's
            ' initial value survives when nothing blocks.
            If bHayIncidenciasBloqueantes Or bCasoNuevoTrabajoValido Then
                bHayIncidenciasObservacionesQueImpidenOperacion = True
            End If

        Catch ex As Log.LogSavedException
            ' The error text is added to the messages table before rethrowing, so the caller
            ' has it even on failure.
            WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            Throw ex
        Catch ex As Exception
            WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            ' Other exceptions are logged and replaced by a new LogSavedException, so callers
            ' only see that type. The original message remains in the messages table and the
            ' log.
            Throw New Log.LogSavedException
        Finally
            dSetIncidencias.Tables.Add(dTableMensajesProcesado.Copy)
        End Try

        Return sResultadoProcesado

    End Function

#End Region


End Class
