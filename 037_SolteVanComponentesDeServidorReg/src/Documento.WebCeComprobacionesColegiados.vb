' Validates batched web-service requests on trabajos within expedientes. Each check records
' problems as rows in a shared message DataTable and raises a shared blocking flag instead of
' returning a result. Every check takes the table and bHayIncidenciasQueImpidenOperacion ByRef,
' adds rows through WebCeMensajesProcesadoNuevoRegistro and only ever sets the flag to True, so a
' caller can run several checks and test the flag once. The colegiados on a document come from
' DameColegiadosDeDocumento's "Colegiados" table, filtered with DataTable.Select expressions.
' Every method records an unexpected exception as an error row, logs it and replaces it with
' Log.LogSavedException. Option Strict Off lets Object-typed DataRow values be compared to numbers
' and strings through late binding.
Option Strict Off
Option Explicit On

Imports System.Web
Imports System.Security.Cryptography
Imports Generic
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor.Constantes
Imports System.Linq
Imports SolteVan.ComponentesDeServidor.Arquitectos

Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable


#Region "Comprobaciones Webseides"

    '''<revision>
    '''    <fecha>20071225</fecha>
    '''    <cambio>Validaciones para el procesado por lotes de los mensajes de los servicios Web</cambio>
    ''' </revision>
    Friend Sub WebCeComprobacionesSelectTrabajo(ByRef dTableMensajesProcesado As DataTable,
                                                ByRef bHayIncidenciasQueImpidenOperacion As Boolean, ByVal bIgnorarObservaciones As Boolean,
                                                ByVal iIdioma As Byte,
                                                ByVal iIdEntidadPropietario As Integer, ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer)
        ' Checks that the expediente exists and, when iIdTrabajo is positive, that the trabajo
        ' exists in it. Except for expediente 8, it also checks that the trabajo belongs to
        ' iIdEntidadPropietario. Each failure adds one message and raises the blocking flag.
        Dim oExpediente As New Expediente

        Try

            ' IIf returns Object, and Option Strict Off converts it back to Boolean here; the
            ' value is simply whether the expediente exists.
            Dim bExisteIdExpediente As Boolean = IIf(oExpediente.ExisteIdExpediente(iIdExpediente) = False, False, True)
            ' When the expediente is missing, the trabajo and ownership checks below are skipped,
            ' because they require bExisteIdExpediente to be True.
            If bExisteIdExpediente = False Then
                WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Observacion, ResourcesPool.GetStringServidor("TextExpedientesNoExisteIdExpediente", iIdioma) & " " & iIdExpediente.ToString())
                bHayIncidenciasQueImpidenOperacion = True
            End If

            'Trabajo
            If bExisteIdExpediente = True And iIdTrabajo > 0 Then
                ' Only reached when the expediente exists and iIdTrabajo is greater than zero; an
                ' iIdTrabajo of 0 or less skips every trabajo check.
                Dim bTrabajoExiste As Boolean = IIf(ExisteTrabajo(iIdExpediente, iIdTrabajo) = False, False, True)
                If bTrabajoExiste = False Then
                    ' The message names both ids separated by a comma, for example expediente 12
                    ' and trabajo 3 give "12,3 inexistente" after the localized label.
                    WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Observacion, ResourcesPool.GetStringServidor("TextTrabajo", iIdioma) & " " & iIdExpediente.ToString() & "," & iIdTrabajo.ToString() & " inexistente")
                    bHayIncidenciasQueImpidenOperacion = True
                End If

                'Si id_expediente <> 8
                If iIdExpediente <> 8 Then
                    ' Ownership is checked only for an existing trabajo, so a missing trabajo
                    ' yields the single not-found message rather than also a permission denial.
                    If bTrabajoExiste = True Then
                        If WebCeComprobacionesPermisosEsTrabajoDeIdEntidad(iIdExpediente, iIdTrabajo, iIdEntidadPropietario) = False Then
                            ' Permission failures use PermisoDenegado rather than Observacion, so
                            ' the message table distinguishes them from ordinary observations.
                            WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.PermisoDenegado, ResourcesPool.GetStringServidor("TextTrabajo", iIdioma) & " " & iIdExpediente.ToString() & "," & iIdTrabajo.ToString() & " " & ResourcesPool.GetStringServidor("TextNoperteneceasuario", iIdioma))
                            bHayIncidenciasQueImpidenOperacion = True
                            ' Leaving here still runs the Finally block, which releases
                            ' oExpediente.
                            Exit Sub
                        End If
                    End If
                End If
            End If
        Catch ex As Log.LogSavedException
            ' A LogSavedException marks an error that has already been logged, so it is rethrown
            ' without adding another error row or log entry.
            Throw ex
        Catch ex As Exception
            ' Any other exception is written to the message table as an error and to the server
            ' log file. It is then replaced by a LogSavedException so that callers further up
            ' rethrow it instead of logging it again.
            WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            oExpediente = Nothing
        End Try
    End Sub

    '''<revision>
    '''    <fecha>20071225</fecha>
    '''    <cambio>Validaciones para el procesado por lotes de los mensajes de los servicios Web</cambio>
    ''' </revision>
    Friend Sub WebCeComprobacionesSelectEntidad(ByRef dTableMensajesProcesado As DataTable,
                                              ByRef bHayIncidenciasQueImpidenOperacion As Boolean, ByVal bIgnorarObservaciones As Boolean,
                                              ByVal iIdioma As Byte,
                                              ByVal iIdEntidadPropietario As Integer, ByVal dTableEntidades As DataTable)
        ' Checks that every entity in dTableEntidades belongs to iIdEntidadPropietario. Each
        ' failing row adds its own PermisoDenegado message and the loop keeps going, so one call
        ' can report several entities.
        Dim oEntidad As New Entidad

        Try
            Dim drEntidad As DataRow
            Dim iIdEntidad As Integer
            For Each drEntidad In dTableEntidades.Rows
                ' The column is chosen from the table schema, so all rows of one table are read
                ' from the same column: id_profesional when present, otherwise id_entidad.
                If dTableEntidades.Columns.Contains("id_profesional") Then
                    iIdEntidad = drEntidad("id_profesional")
                Else
                    iIdEntidad = drEntidad("id_entidad")
                End If
                ' An id of -1 is skipped without any ownership query. For example, rows 5, -1 and
                ' 7 with only 5 owned produce a single message, for entity 7.
                If iIdEntidad <> -1 AndAlso oEntidad.ExisteEntidadPropietario(Nothing, iIdEntidad, iIdEntidadPropietario) = False Then
                    WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.PermisoDenegado, "Id_Entidad " & iIdEntidad.ToString() & " " & ResourcesPool.GetStringServidor("TextNoperteneceasuario", iIdioma))
                    bHayIncidenciasQueImpidenOperacion = True
                End If
            Next

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            oEntidad = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Adds an Observacion and raises the flag whenever the document's id_tipo_documento_titulo is
    ''' anything other than 219, using the message key about promotores.
    ''' </summary>
    Friend Sub WebCeComprobacionesInsertDeleteTrabajoColegiadosPromotoresSoloEncomenda(ByRef dTableMensajesProcesado As DataTable,
                                                                                       ByRef bHayIncidenciasQueImpidenOperacion As Boolean, ByVal bIgnorarObservaciones As Boolean,
                                                                                       ByVal iIdioma As Byte,
                                                                                       ByVal iIdEntidadPropietario As Integer, ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer)

        Try

            'Solo encomenda
            If Not (DameValorCampoEnDocumento(iIdExpediente, iIdTrabajo, "id_tipo_documento_titulo") = 219) Then
                WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Observacion, ResourcesPool.GetStringServidor("TextSoloposibleindicarcolegiadospromotoresEnEncomenda", iIdioma))
                bHayIncidenciasQueImpidenOperacion = True
            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally

        End Try
    End Sub

    ''' <revision>
    ''' 	<fecha>04/02/2010</fecha>
    ''' 	<cambio>
    ''' 		Borrado firmador en encomenda
    '''     </cambio>
    ''' </revision>
    Friend Sub WebCeComprobacionesDeleteTrabajoColegiadosEnEncomenda(ByRef dTableMensajesProcesado As DataTable,
                                                                     ByRef bHayIncidenciasQueImpidenOperacion As Boolean, ByVal bIgnorarObservaciones As Boolean,
                                                                     ByVal iIdioma As Byte,
                                                                     ByVal iIdEntidadPropietario As Integer, ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal iIdColegiado As Integer)

        ' Validates removing iIdColegiado from a trabajo, with rules chosen by colegiado type. An
        ' individual must be on the document and, if it is the caller's representative, must still
        ' appear after removal. A sociedad must be on the document, and when the representative is
        ' a member, the representative must still appear elsewhere.
        Dim oArquitecto As New Arquitecto

        Try

            Dim iColegiadoRepresentante As Integer = 0
            Dim bSalir As Boolean = False

            ' The representative is the colegiado linked to the calling entity. It is compared
            ' with iIdColegiado below to decide whether the removal would drop the caller from the
            ' trabajo.
            iColegiadoRepresentante = oArquitecto.GetIdColegiadoFromIdEntidad(iIdEntidadPropietario)
            'Tipo Colegiado
            Dim iTipoColegiado As TiposColegiados = CType(oArquitecto.DameTipoColegiado(iIdColegiado), TiposColegiados)

            ' An unknown type adds a message and raises the flag, but the method does not return
            ' here.
            If iTipoColegiado = TiposColegiados.TipoDesconocido Then
                WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Observacion, "Num. Col. inválido")
                bHayIncidenciasQueImpidenOperacion = True
            End If

            If iTipoColegiado = TiposColegiados.Colegiado Then
                'Existe colegiado en documento
                Dim dtColegiados As DataTable = DameColegiadosDeDocumento(Nothing, iIdExpediente, iIdTrabajo, True).Tables("Colegiados")
                ' The filter id_sociedad=0 matches only rows where the colegiado appears
                ' individually, not rows where it is listed under a sociedad.
                If dtColegiados.Select("id_sociedad=0 And id_colegiado_actual=" & iIdColegiado.ToString).Length = 0 Then
                    WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Observacion, "Col. " & iIdColegiado.ToString & " inexistente en " & ResourcesPool.GetStringServidor("TextTrabajo", iIdioma))
                    ' bSalir skips the representative check below once the colegiado is known to
                    ' be absent.
                    bSalir = True
                    bHayIncidenciasQueImpidenOperacion = True
                End If

                'tiene que estar como autor
                If bSalir = False Then
                    ' Only the caller's own representative is protected; removing any other
                    ' individual colegiado that is on the document passes this check.
                    If (iIdColegiado = iColegiadoRepresentante) Then
                        'Seguir siendo representante Entidad
                        If dtColegiados.Select("id_colegiado_actual=" & iColegiadoRepresentante.ToString).Length <= 1 Then
                            ' The Select count includes rows under sociedades. If the
                            ' representative appears individually and under a sociedad, the count
                            ' is 2 and removal passes. If only the individual row exists, the
                            ' count is 1 and the removal is refused.
                            WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Observacion, "Col. " & iIdColegiado.ToString & " debe figurar en " & ResourcesPool.GetStringServidor("TextTrabajo", iIdioma))
                            bHayIncidenciasQueImpidenOperacion = True
                        End If
                    End If
                End If
            End If

            ' Types from SociedadST through SociedadCT are treated as sociedades; iIdColegiado
            ' then holds the sociedad's id, which is matched against id_sociedad.
            If iTipoColegiado >= TiposColegiados.SociedadST = True And iTipoColegiado <= TiposColegiados.SociedadCT Then

                'Empresa Agrupada. Pertine comprobar:
                Dim bSociedadMiembro As Boolean = False

                'Existe sociedad en documento
                Dim dtColegiados As DataTable = DameColegiadosDeDocumento(Nothing, iIdExpediente, iIdTrabajo, True).Tables("Colegiados")
                ' Zero rows with this id_sociedad means the sociedad is not on the trabajo; bSalir
                ' then skips the membership checks.
                If dtColegiados.Select("id_sociedad=" & iIdColegiado.ToString).Length = 0 Then
                    WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Observacion, "Soc. " & iIdColegiado.ToString & " inexistente en " & ResourcesPool.GetStringServidor("TextTrabajo", iIdioma))
                    bHayIncidenciasQueImpidenOperacion = True
                    bSalir = True
                End If

                If bSalir = False Then
                    'Pertenece a la sociedad
                    Dim drSociedades As DataRow
                    ' Scans every sociedad the representative belongs to without stopping early;
                    ' the flag ends True if any row's id_colegiado equals the sociedad being
                    ' removed.
                    For Each drSociedades In oArquitecto.GetSociedadesDeColegiado(iColegiadoRepresentante).Rows
                        If (drSociedades("id_colegiado") = iIdColegiado) Then
                            bSociedadMiembro = True
                        End If
                    Next

                    ' When the representative is not a member, no further condition applies and
                    ' the removal passes these checks.
                    If bSociedadMiembro = True Then
                        'Las promotoras siguen figurando como autoras
                        Dim dtColegiados2 As DataTable = DameColegiadosDeDocumento(Nothing, iIdExpediente, iIdTrabajo, True).Tables("Colegiados")
                        For Each drFila As DataRow In dtColegiados2.Rows
                            ' Only rows where the representative is listed under a sociedad are
                            ' considered; an id_sociedad greater than 0 marks those rows.
                            If (drFila("id_sociedad") > 0 AndAlso drFila("id_colegiado_actual") = iColegiadoRepresentante) Then
                                'Tiene que seguir figurando como Autor
                                If dtColegiados2.Select("id_colegiado_actual=" & iColegiadoRepresentante.ToString).Length <= 1 Then
                                    ' The test repeats for each such row. A representative listed
                                    ' under two sociedades and nowhere else gives a count of 2 and
                                    ' passes. One listed under a single sociedad only gives a
                                    ' count of 1 and adds one message.
                                    WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Observacion, "Col. " & iColegiadoRepresentante.ToString & " en Soc. " & iIdColegiado.ToString & " debe figurar en " & ResourcesPool.GetStringServidor("TextTrabajo", iIdioma))
                                    bHayIncidenciasQueImpidenOperacion = True
                                End If
                            End If
                        Next
                    End If
                End If
            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Compares each incoming colegiado row with the stored row that has the same
    ''' id_colegiado_actual, using different rules depending on whether the document type is 219.
    ''' Failures on functions or signing stop the loop at the first problem, while percentage and
    ''' not-found failures are reported for every row.
    ''' </summary>
    Friend Sub WebCeComprobacionesActualizarTrabajoColegiados(ByRef dTableMensajesProcesado As DataTable,
                                                             ByRef bHayIncidenciasQueImpidenOperacion As Boolean, ByVal bIgnorarObservaciones As Boolean,
                                                             ByVal iIdioma As Byte,
                                                             ByVal iIdEntidadPropietario As Integer, ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer,
                                                             ByVal dTableColegiados As DataTable)

        Try

            'Existe colegiado en documento
            Dim dtColegiados As DataTable = DameColegiadosDeDocumento(Nothing, iIdExpediente, iIdTrabajo, True).Tables("Colegiados")

            'Solo encomenda
            Dim bSoloEncomenda As Boolean = False
            ' DameValorCampoEnDocumento returns an Object, so the comparison with 219 relies on
            ' late binding.
            If DameValorCampoEnDocumento(iIdExpediente, iIdTrabajo, "id_tipo_documento_titulo") = 219 Then bSoloEncomenda = True

            Dim drFila As DataRow
            For Each drFila In dTableColegiados.Rows
                ' Only colegiados already on the document are checked; any others fall to the Else
                ' branch with a not-found message. The stored row is looked up again with the same
                ' filter for each comparison below.
                If dtColegiados.Select("id_colegiado_actual=" & drFila("id_colegiado")).Length <> 0 Then
                    'Solo promotores
                    If bSoloEncomenda = False Then
                        ' Outside type 219, a non-null, non-empty ids_funciones must equal the
                        ' stored value as text. Resending the current value or an empty string
                        ' passes, so with "2" stored, "2" passes and "5" is refused.
                        If drFila("ids_funciones") IsNot DBNull.Value AndAlso drFila("ids_funciones") <> "" AndAlso drFila("ids_funciones") <> dtColegiados.Select("id_colegiado_actual=" & drFila("id_colegiado"))(0)("ids_funciones").ToString Then
                            WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Observacion, ResourcesPool.GetStringServidor("TextSoloposibleindicarcolegiadospromotoresEnEncomenda", iIdioma))
                            bHayIncidenciasQueImpidenOperacion = True
                            Exit For
                        End If
                        'firma solo encomendas 
                        If drFila("firma") IsNot DBNull.Value AndAlso drFila("id_tipo_colegiado") = 1 AndAlso drFila("firma").ToString <> dtColegiados.Select("id_colegiado_actual=" & drFila("id_colegiado"))(0)("firma").ToString Then
                            ' For individual colegiados (id_tipo_colegiado 1) outside type 219, a
                            ' firma that differs from the stored one as text is refused; firma is
                            ' not compared for other types.
                            WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Observacion, ResourcesPool.GetStringServidor("TextSoloposibleindicarcolegiadosfirmanEnEncomenda", iIdioma))
                            bHayIncidenciasQueImpidenOperacion = True
                            Exit For
                        End If
                    Else
                        ' Under type 219, a sociedad (type above 1) may not be sent with firma
                        ' "1".
                        If (drFila("firma") IsNot DBNull.Value AndAlso drFila("firma").ToString = "1" And drFila("id_tipo_colegiado") > 1) Then
                            WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Observacion, ResourcesPool.GetStringServidor("TextSociedadesNoFirman", iIdioma))
                            bHayIncidenciasQueImpidenOperacion = True
                            Exit For
                        End If
                        ' An individual colegiado who is not under a sociedad may not be sent with
                        ' firma "0"; firma values other than "0" and "1" match neither rule.
                        If (drFila("firma") IsNot DBNull.Value AndAlso drFila("firma").ToString = "0" And drFila("id_tipo_colegiado") = 1 And drFila("id_sociedad") = 0) Then
                            WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Observacion, ResourcesPool.GetStringServidor("TextPersoasColegiadasNoMiembrosSociedadFirmanSiempre", iIdioma))
                            bHayIncidenciasQueImpidenOperacion = True
                            Exit For
                        End If
                        ' Such an individual must carry functions: an empty ids_funciones is
                        ' refused, while a DBNull value is let through by the first condition.
                        If (drFila("ids_funciones") IsNot DBNull.Value AndAlso (drFila("ids_funciones").ToString = "" And drFila("id_tipo_colegiado") = TiposColegiados.Colegiado And drFila("id_sociedad") = 0)) Then
                            WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Observacion, ResourcesPool.GetStringServidor("TextDebeindicarfuncionesPersoasColegiadas", iIdioma))
                            bHayIncidenciasQueImpidenOperacion = True
                            Exit For
                        End If
                        ' A sociedad's ids_funciones must be blank after trimming, so a
                        ' whitespace-only value passes and any content is refused.
                        If (drFila("ids_funciones") IsNot DBNull.Value AndAlso (drFila("ids_funciones").ToString.Trim <> "" And drFila("id_tipo_colegiado") > TiposColegiados.Colegiado)) Then
                            WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Observacion, ResourcesPool.GetStringServidor("TextSociedadesNoTienenFunciones", iIdioma))
                            bHayIncidenciasQueImpidenOperacion = True
                            Exit For
                        End If
                    End If

                    'porcentaje
                    If ((drFila("id_tipo_colegiado") = 1 And drFila("id_sociedad") = 0) AndAlso (drFila("porcentaje") < 0 Or drFila("porcentaje") > 100)) Then
                        ' Percentages for individuals outside sociedades must lie between 0 and
                        ' 100 inclusive. For example, 100 passes, while 100.5 or -1 is reported
                        ' with the colegiado's id. An individual with a nonzero id_sociedad gets
                        ' no percentage check.
                        WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Observacion, drFila("id_colegiado").ToString & " " & ResourcesPool.GetStringServidor("TextPorcentajeParticipacionColegiadoComprendidoEntre", iIdioma))
                        bHayIncidenciasQueImpidenOperacion = True
                    End If

                    ' Sociedades get the same 0 to 100 range with a sociedad-specific message.
                    ' Both percentage checks run under either document type and do not exit the
                    ' loop.
                    If (drFila("id_tipo_colegiado") > 1 AndAlso (drFila("porcentaje") < 0 Or drFila("porcentaje") > 100)) Then
                        WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Observacion, drFila("id_colegiado").ToString & " " & ResourcesPool.GetStringServidor("TextPorcentajeParticipacionSociedadComprendidoEntre", iIdioma))
                        bHayIncidenciasQueImpidenOperacion = True
                    End If
                Else
                    ' A row not on the document is reported and the loop continues with the next
                    ' row.
                    WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Observacion, "Col. " & drFila("id_colegiado") & " inexistente en " & ResourcesPool.GetStringServidor("TextTrabajo", iIdioma))
                    bHayIncidenciasQueImpidenOperacion = True
                End If
            Next

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally

        End Try


    End Sub

    '''<revision>
    '''    <fecha>20071225</fecha>
    '''    <cambio>Validaciones para el procesado por lotes de los mensajes de los servicios Web</cambio>
    ''' </revision>
    Friend Sub WebCeComprobacionesActualizarTrabajo(ByRef dTableMensajesProcesado As DataTable,
                                                    ByRef bHayIncidenciasQueImpidenOperacion As Boolean, ByVal bIgnorarObservaciones As Boolean,
                                                    ByVal iIdioma As Byte,
                                                    ByVal iIdEntidadPropietario As Integer, ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer)
        ' Runs the already-tramitado check and then the in-tramitación check, each only while the
        ' blocking flag is still False; a True flag on entry skips both.
        Try

            If bHayIncidenciasQueImpidenOperacion = False Then WebCeComprobacionesTrabajoTramitado(dTableMensajesProcesado, bHayIncidenciasQueImpidenOperacion, bIgnorarObservaciones, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            ' The flag is passed ByRef, so a blocking result from the first check suppresses this
            ' one, and only the first failing check reports.
            If bHayIncidenciasQueImpidenOperacion = False Then WebCeComprobacionesTrabajoEnTramitacion(dTableMensajesProcesado, bHayIncidenciasQueImpidenOperacion, bIgnorarObservaciones, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally

        End Try
    End Sub

    '''<revision>
    '''    <fecha>20071211</fecha>
    '''    <cambio>Petición de urgencia</cambio>
    ''' </revision>
    '''<revision>
    '''    <fecha>20071225</fecha>
    '''    <cambio>Validaciones para el procesado por lotes de los mensajes de los servicios Web</cambio>
    ''' </revision>
    '''<revision>
    '''    <fecha>20091001</fecha>
    '''    <cambio>Estructura Entrega_I</cambio>
    ''' </revision>
    Friend Sub WebCeComprobacionesSolicitarUrgencia(ByRef dTableMensajesProcesado As DataTable,
                                                    ByRef bHayIncidenciasQueImpidenOperacion As Boolean, ByVal bIgnorarObservaciones As Boolean,
                                                    ByVal iIdioma As Byte,
                                                    ByVal iIdEntidadPropietario As Integer, ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal iIdEstructuraEntrega As Integer)

        ' Checks an urgency request: the trabajo must first pass the tramitado check. The request
        ' is then refused if GetDocumentoObservaciones already returns at least one row for this
        ' trabajo and iIdEstructuraEntrega.
        Dim dsDocumentoObservaciones As DataSet

        Try

            If bHayIncidenciasQueImpidenOperacion = False Then WebCeComprobacionesTrabajoTramitado(dTableMensajesProcesado, bHayIncidenciasQueImpidenOperacion, bIgnorarObservaciones, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)

            If bHayIncidenciasQueImpidenOperacion = False Then
                'Existen Observaciones pendientes
                dsDocumentoObservaciones = GetDocumentoObservaciones(iIdExpediente, iIdTrabajo, iIdEstructuraEntrega, True)
                ' Nothing, a DataSet with no tables, or an empty first table all count as no
                ' pending request, and the urgency request passes.
                If (Not dsDocumentoObservaciones Is Nothing AndAlso dsDocumentoObservaciones.Tables.Count > 0 AndAlso dsDocumentoObservaciones.Tables(0).Rows.Count > 0) Then
                    ' The text is chosen directly by iIdioma rather than through ResourcesPool:
                    ' one wording for 1, another for every other value.
                    If iIdioma = 1 Then
                        WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Observacion, "Urgencia ya solicitada para a revisión de este trabajo")
                    Else
                        WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Observacion, "Urxencia xa solicitada para a revisión deste traballo")
                    End If
                    bHayIncidenciasQueImpidenOperacion = True
                End If
            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally

        End Try
    End Sub

#End Region

End Class
