' Validates the collaborators a web request wants to attach to a job (trabajo) of a file
' (expediente): registered members (colegiados), promoters and other professionals, for both
' insertion and update. Each check appends an Incidencia row to the caller's message table through
' Utilidades.WebCeMensajesProcesadoNuevoRegistro and sets the ByRef flag
' bHayIncidenciasQueImpidenOperacion. No check resets that flag or removes messages, so a caller
' can run several checks one after another and read the combined outcome at the end. When
' iIdTrabajo is positive the job already exists, and incoming rows are compared with the rows
' stored for it; otherwise only the incoming rows are checked. Unexpected exceptions are logged
' and rethrown as LogSavedException, and one that is already a LogSavedException passes through
' unchanged.
Imports Generic
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Resources.ResourcesPool
Imports Generic.Databases.Database
Imports SolteVan.ComponentesDeServidor.BaseDeDatos
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.Expedientes
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Arquitectos.Constantes
Imports SolteVan.ComponentesDeServidor.Empresas
Imports SolteVan.ComponentesDeServidor.Colegiados
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Seguridad.Constantes
Imports SolteVan.ComponentesDeServidor.Facturacion
Imports SolteVan.ComponentesDeServidor.WSEspecificos
Imports SolteVan.ComponentesDeServidor.DocumentosSGT
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Constantes.Constantes_GestionEconomica
Imports Generic.DateFormatter

Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable

#Region "Comprobaciones peticiones Web"

    ''' <summary>
    ''' Checks the member rows in dTableColegiados. Rows with id_sociedad = 0 are treated as
    ''' individual members, and only they get the duplicate, signature, function and status checks.
    ''' Every row feeds the percentage total and the search for the owner entity.
    ''' </summary>
    Private Sub WebCeComprobacionesInsertaTrabajoColegiados(ByRef dTableMensajesProcesado As DataTable, ByRef bHayIncidenciasQueImpidenOperacion As Boolean, bHayObservacionesQueImpidenOperacion As Boolean, bIgnorarObservaciones As Boolean, iIdioma As Byte, iIdEntidadPropietario As Integer, iIdExpediente As Integer, iIdTrabajo As Integer, dtFechaEntrada As DateTime, dTableColegiados As DataTable)
        Dim dTableColegiadosActuales As DataTable
        Dim dRowColegiado As DataRow
        Dim bExisteColegiadoPropietario As Boolean
        Dim OArquitecto As New Arquitectos.Arquitecto
        Dim OEntidad As New Entidad
        Dim dPorcentajeColegiadosTotal As Double
        Dim bSumatorioNoComprobable As Boolean

        Try
            If iIdTrabajo > 0 Then
                ' Converts the owner entity into its current member id and looks for it among the
                ' incoming rows. The per-row test further down sets the same flag by entity id, so
                ' the owner counts as present if either test matches.
                If dTableColegiados.Select("id_colegiado=" & OArquitecto.GetIdColegiadoActualFromIdEntidad(iIdEntidadPropietario)).Length > 0 Then bExisteColegiadoPropietario = True
                ' Stored members are matched on id_colegiado_actual against the incoming
                ' id_colegiado, so a member already on the job is reported once for each incoming
                ' row that repeats it.
                dTableColegiadosActuales = DameColegiadosDeDocumento(iIdExpediente, iIdTrabajo).Tables("Colegiados")
                For Each dRowColegiado In dTableColegiados.Rows
                    If dRowColegiado("id_sociedad") = 0 Then
                        If dTableColegiadosActuales.Select("id_colegiado_actual=" & dRowColegiado("id_colegiado")).Length > 0 Then
                            Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Incidencia, "Col. " & dRowColegiado("id_colegiado").ToString & " " & OEntidad.GetEntidadNombre(OArquitecto.GetIdEntidadFromIdColegiado(dRowColegiado("id_colegiado"))) & GetStringServidor("TextYaExisteEn", iIdioma) & GetStringServidor("TextTrabajo", iIdioma))
                            bHayIncidenciasQueImpidenOperacion = True
                        End If
                    End If
                Next
            End If
            ' This loop runs whether or not the job exists, so new and existing jobs get the same
            ' field checks.
            For Each dRowColegiado In dTableColegiados.Rows
                If Not dRowColegiado("firma") Is DBNull.Value Then
                    ' Writes back into the caller's DataTable: an individual member of type
                    ' Colegiado that arrives with firma "0" leaves this check with firma "1". A
                    ' null firma is left as it is.
                    If dRowColegiado("firma").ToString = "0" And dRowColegiado("id_sociedad") = 0 And dRowColegiado("id_tipo_colegiado") = TiposColegiados.Colegiado Then
                        dRowColegiado("firma") = "1"
                    End If
                End If
                If Not dRowColegiado("ids_funciones") Is DBNull.Value Then
                    ' An empty ids_funciones string raises a single generic message. Exit For then
                    ' ends the whole loop, so later rows are not checked, their percentages are
                    ' not added, and the owner may be reported as missing if their row had not
                    ' been reached yet.
                    If dRowColegiado("ids_funciones").ToString = "" And dRowColegiado("id_tipo_colegiado") = TiposColegiados.Colegiado And dRowColegiado("id_sociedad") = 0 Then
                        Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Incidencia, GetStringServidor("TextDebeindicarfuncionesPersoasColegiadas", iIdioma))
                        bHayIncidenciasQueImpidenOperacion = True
                        Exit For
                    End If
                End If
                ' Rows of type 1 without a company get the member wording for an out-of-range
                ' percentage. Rows of a higher type use the company wording below. Both accept 0
                ' to 100 inclusive.
                If dRowColegiado("id_tipo_colegiado") = 1 And dRowColegiado("id_sociedad") = 0 Then
                    If dRowColegiado("porcentaje") < 0 Or dRowColegiado("porcentaje") > 100 Then
                        Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Incidencia, "Col. " & dRowColegiado("id_colegiado").ToString & " " & OEntidad.GetEntidadNombre(OArquitecto.GetIdEntidadFromIdColegiado(dRowColegiado("id_colegiado"))) & " " & GetStringServidor("TextPorcentajeParticipacionColegiadoComprendidoEntre", iIdioma))
                        bHayIncidenciasQueImpidenOperacion = True
                    End If
                End If

                If dRowColegiado("id_tipo_colegiado") > 1 Then
                    If dRowColegiado("porcentaje") < 0 Or dRowColegiado("porcentaje") > 100 Then
                        Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Incidencia, "Col. " & dRowColegiado("id_colegiado").ToString & " " & OEntidad.GetEntidadNombre(OArquitecto.GetIdEntidadFromIdColegiado(dRowColegiado("id_colegiado"))) & " " & GetStringServidor("TextPorcentajeParticipacionSociedadComprendidoEntre", iIdioma))
                        bHayIncidenciasQueImpidenOperacion = True
                    End If
                End If

                ' Reads only the first row of Estatus_Colegial, so it expects the status query to
                ' return at least one row for every incoming member. Only individual members in
                ' the No_colegiado status are rejected.
                If OArquitecto.DameEstatusColegial(dRowColegiado("id_colegiado")).Tables("Estatus_Colegial").Rows(0)("id_estatus_colegial") = TiposEstatusColegial.No_colegiado And dRowColegiado("id_sociedad") = 0 Then
                    Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Incidencia, "Col. " & dRowColegiado("id_colegiado").ToString & " " & OEntidad.GetEntidadNombre(OArquitecto.GetIdEntidadFromIdColegiado(dRowColegiado("id_colegiado"))) & " figura en estado inadecuado para alta ")
                    bHayIncidenciasQueImpidenOperacion = True
                End If

                ' Compares by entity id rather than member id, which catches the owner even when
                ' the lookup on the earlier line found no current member id.
                If OArquitecto.GetIdEntidadFromIdColegiado(dRowColegiado("id_colegiado")) = iIdEntidadPropietario Then bExisteColegiadoPropietario = True
                ' Any row marked porcentaje_equitativo = 1 makes the total uncheckable for the
                ' whole table. All other rows add their percentage.
                If dRowColegiado("porcentaje_equitativo") Is DBNull.Value OrElse Not dRowColegiado("porcentaje_equitativo") = 1 Then
                    dPorcentajeColegiadosTotal += dRowColegiado("porcentaje")
                Else
                    bSumatorioNoComprobable = True
                End If
            Next

            ' The owner must appear among the members whether the job is new or already exists.
            If Not bExisteColegiadoPropietario Then
                Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Incidencia, "Col. " & OArquitecto.GetIdColegiadoActualFromIdEntidad(iIdEntidadPropietario).ToString & " " & OEntidad.GetEntidadNombre(iIdEntidadPropietario) & " debe figurar en " & GetStringServidor("TextTrabajo", iIdioma))
                bHayIncidenciasQueImpidenOperacion = True
            End If

            ' Only the upper bound is enforced, and 0.01 of slack absorbs rounding. For example,
            ' 33.33 + 33.33 + 33.34 = 100.00 and 50 + 50.005 = 100.005 both pass, 40 + 35 + 30 =
            ' 105 fails, and a total of 60 is accepted.
            If Not bSumatorioNoComprobable Then
                If dPorcentajeColegiadosTotal > 100.01 Then
                    Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Incidencia, GetStringServidor("TextSumaPorcentajeParticipacionColegiadosIncorrecta", iIdioma))
                    bHayIncidenciasQueImpidenOperacion = True
                End If
            End If

        Catch ex As LogSavedException
            ' A LogSavedException means the error was already written to the log, so it is passed
            ' on without a second log entry.
            Throw ex
        Catch ex As Exception
            ' Any other error is logged once here and replaced by LogSavedException, which callers
            ' recognise as already logged.
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Releases the helper objects whether the checks finished or threw.
            OArquitecto = Nothing
            OEntidad = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Checks promoter rows for a new job. A promoter counts as a duplicate of a stored encargante
    ''' if either its id_entidad matches id_encargante or its nif matches.
    ''' </summary>
    Private Sub WebCeComprobacionesInsertaTrabajoPromotores(ByRef dTableMensajesProcesado As DataTable, ByRef bHayIncidenciasQueImpidenOperacion As Boolean, ByRef bHayObservacionesQueImpidenOperacion As Boolean, bIgnorarObservaciones As Boolean, iIdioma As Byte, iIdEntidadPropietario As Integer, iIdExpediente As Integer, iIdTrabajo As Integer, dTablePromotores As DataTable)
        Dim dTablePromotoresActuales As DataTable
        Dim dRowPromotor As DataRow
        Dim OEntidad As New Entidad
        Dim bSumatorioNoComprobable As Boolean
        Dim dPorcentajePromotoresTotal As Double

        Try
            If iIdTrabajo > 0 Then ' es existente
                dTablePromotoresActuales = DameEncargantesDeDocumento(iIdExpediente, iIdTrabajo).Tables("encargantes")
                For Each dRowPromotor In dTablePromotores.Rows
                    ' The nif is inserted between single quotes inside the Select filter text, so
                    ' the filter only works for values that fit a quoted DataTable filter literal.
                    If dTablePromotoresActuales.Select("id_encargante=" & dRowPromotor("id_entidad")).Length > 0 OrElse _
                        dTablePromotoresActuales.Select("nif='" & dRowPromotor("nif") & "'").Length > 0 Then
                        Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Incidencia, GetStringServidor("TextYaExisteen", iIdioma) & GetStringServidor("TextTrabajo", iIdioma) & " un promotor con nif " & dRowPromotor("nif"))
                        bHayIncidenciasQueImpidenOperacion = True
                    End If
                Next
            Else

            End If

            ' Both filters together reject any single row outside 0 to 100 with one message for
            ' the whole table. A null porcentaje matches neither filter and passes.
            If dTablePromotores.Select("porcentaje>100").Length > 0 Or dTablePromotores.Select("porcentaje<0").Length > 0 Then
                Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Incidencia, GetStringServidor("TextPorcentajeParticipacionPromotorComprendidoEntre", iIdioma))
                bHayIncidenciasQueImpidenOperacion = True
            End If

            ' As for the colegiados above, a row with porcentaje_equitativo = 1 turns off the total check.
            For Each dRowPromotor In dTablePromotores.Rows
                If dRowPromotor("porcentaje_equitativo") Is DBNull.Value OrElse Not dRowPromotor("porcentaje_equitativo") = 1 Then
                    ' A null percentage adds nothing to the total, unlike the member check, which
                    ' adds every row's percentage directly.
                    If Not dRowPromotor("porcentaje") Is DBNull.Value Then dPorcentajePromotoresTotal += dRowPromotor("porcentaje")
                Else
                    bSumatorioNoComprobable = True
                End If
            Next

            ' Same rule as for members: the total may be at most 100.01. For example, 60 + 40.5 =
            ' 100.5 raises the sum message, and 60 + 30 = 90 passes.
            If Not bSumatorioNoComprobable Then
                If dPorcentajePromotoresTotal > 100.01 Then
                    Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Incidencia, GetStringServidor("TextSumaPorcentajeParticipacionPromotoresIncorrecta", iIdioma))
                    bHayIncidenciasQueImpidenOperacion = True
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Checks professional rows against the job's stored professionals, matching on id_profesional
    ''' or nif, and then applies the 0 to 100 range check. The sum of percentages is not checked
    ''' here.
    ''' </summary>
    Private Sub WebCeComprobacionesInsertaTrabajoProfesionales(ByRef dTableMensajesProcesado As DataTable, ByRef bHayIncidenciasQueImpidenOperacion As Boolean, ByVal bHayIgnorarObservaciones As Boolean, iIdioma As Byte, iIdEntidadPropietario As Integer, iIdExpediente As Integer, iIdTrabajo As Integer, dTableProfesionales As DataTable)
        Dim dTableProfesionalesActuales As DataTable
        Dim dRowProfesional As DataRow

        Try
            If iIdTrabajo > 0 Then ' es existente
                dTableProfesionalesActuales = DameProfesionalesDeDocumento(iIdExpediente, iIdTrabajo).Tables("profesionales")
                For Each dRowProfesional In dTableProfesionales.Rows
                    ' Either match raises the incidence. A row whose id is new but whose nif is
                    ' already stored is still reported as existing.
                    If dTableProfesionalesActuales.Select("id_profesional=" & dRowProfesional("id_profesional")).Length > 0 OrElse _
                        dTableProfesionalesActuales.Select("nif='" & dRowProfesional("nif") & "'").Length > 0 Then
                        Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Incidencia, GetStringServidor("TextYaExisteen", iIdioma) & GetStringServidor("TextTrabajo", iIdioma) & " un profesional con nif " & dRowProfesional("nif"))
                        bHayIncidenciasQueImpidenOperacion = True
                    End If
                Next
            End If

            ' Uses the same range rule as for promoters. Rows with a null porcentaje are not
            ' caught.
            If dTableProfesionales.Select("porcentaje>100").Length > 0 Or dTableProfesionales.Select("porcentaje<0").Length > 0 Then
                Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Incidencia, GetStringServidor("TextPorcentajeParticipacionProfesionalComprendidoEntre", iIdioma))
                bHayIncidenciasQueImpidenOperacion = True
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Update variant for promoters: every incoming promoter must already be linked to the existing
    ''' job. Matching is by id_entidad only, with no nif fallback, and the percentage total is not
    ''' checked.
    ''' </summary>
    Private Sub WebCeComprobacionesActualizaTrabajoPromotores(ByRef dTableMensajesProcesado As DataTable, ByRef bHayIncidenciasQueImpidenOperacion As Boolean, bHayIgnorarObservaciones As Boolean, iIdioma As Byte, iIdEntidadPropietario As Integer, iIdExpediente As Integer, iIdTrabajo As Integer, dtFechaEntrada As DateTime, dTablePromotores As DataTable)
        Dim dTablePromotoresActuales As DataTable
        Dim dRowPromotor As DataRow

        Try
            If iIdTrabajo > 0 Then ' es existente
                dTablePromotoresActuales = DameEncargantesDeDocumento(iIdExpediente, iIdTrabajo).Tables("encargantes")
                For Each dRowPromotor In dTablePromotores.Rows
                    ' A missing stored row, rather than an existing one, is the error here, which
                    ' is the reverse of the insert check.
                    If dTablePromotoresActuales.Select("id_encargante=" & dRowPromotor("id_entidad")).Length = 0 Then
                        Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Incidencia, "Promotor con id_entidad " & dRowPromotor("id_entidad") & " inexistente en " & GetStringServidor("TextTrabajo", iIdioma))
                        bHayIncidenciasQueImpidenOperacion = True
                    End If
                Next
            End If

            ' Each promoter still needs a percentage from 0 to 100 even when it is being updated.
            If dTablePromotores.Select("porcentaje>100").Length > 0 Or dTablePromotores.Select("porcentaje<0").Length > 0 Then
                Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Incidencia, GetStringServidor("TextPorcentajeParticipacionPromotorComprendidoEntre", iIdioma))
                bHayIncidenciasQueImpidenOperacion = True
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Insert check for professionals that uses the overload of DameProfesionalesDeDocumento taking
    ''' Nothing as its first argument. Duplicates are detected by nif alone.
    ''' </summary>
    Private Sub WebCeComprobacionesInsertarTrabajoProfesionales(ByRef dTableMensajesProcesado As DataTable, ByRef bHayIncidenciasQueImpidenOperacion As Boolean, ByVal bHayIgnorarObservaciones As Boolean, iIdioma As Byte, iIdEntidadPropietario As Integer, iIdExpediente As Integer, iIdTrabajo As Integer, dtFechaEntrada As DateTime, dTableProfesionales As DataTable)
        Dim dTableProfesionalesActuales As DataTable
        Dim dRowProfesional As DataRow

        Try
            If iIdTrabajo > 0 Then ' es existente
                dTableProfesionalesActuales = DameProfesionalesDeDocumento(Nothing, iIdExpediente, iIdTrabajo).Tables("profesionales")
                For Each dRowProfesional In dTableProfesionales.Rows
                    ' Reports every incoming professional whose nif is already stored on the job.
                    ' Two incoming rows with the same nif are not compared with each other.
                    If dTableProfesionalesActuales.Select("nif='" & dRowProfesional("nif") & "'").Length > 0 Then
                        Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Incidencia, "Profesional con nif " & dRowProfesional("nif") & " existente en " & GetStringServidor("TextTrabajo", iIdioma))
                        bHayIncidenciasQueImpidenOperacion = True
                    End If
                Next
            End If

            ' Rejects any incoming percentage outside 0 to 100 with one message for the whole
            ' table.
            If dTableProfesionales.Select("porcentaje>100").Length > 0 Or dTableProfesionales.Select("porcentaje<0").Length > 0 Then
                Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Incidencia, GetStringServidor("TextPorcentajeParticipacionProfesionalComprendidoEntre", iIdioma))
                bHayIncidenciasQueImpidenOperacion = True
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Update check for professionals: each incoming row with a positive id_profesional must
    ''' already belong to the job. Rows with id 0 or less are not looked up and only go through the
    ''' range check.
    ''' </summary>
    Private Sub WebCeComprobacionesActualizarTrabajoProfesionales(ByRef dTableMensajesProcesado As DataTable, ByRef bHayIncidenciasQueImpidenOperacion As Boolean, ByVal bHayIgnorarObservaciones As Boolean, iIdioma As Byte, iIdEntidadPropietario As Integer, iIdExpediente As Integer, iIdTrabajo As Integer, dtFechaEntrada As DateTime, dTableProfesionales As DataTable)
        Dim dTableProfesionalesActuales As DataTable
        Dim dRowProfesional As DataRow

        Try
            If iIdTrabajo > 0 Then ' es existente
                dTableProfesionalesActuales = DameProfesionalesDeDocumento(Nothing, iIdExpediente, iIdTrabajo).Tables("profesionales")
                For Each dRowProfesional In dTableProfesionales.Rows
                    ' AndAlso skips the Select for rows that are not positive, so no filter is
                    ' built for them.
                    If dRowProfesional("id_profesional") > 0 AndAlso dTableProfesionalesActuales.Select("id_profesional=" & dRowProfesional("id_profesional")).Length = 0 Then
                        Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Incidencia, "Profesional con nif " & dRowProfesional("nif") & " inexistente en " & GetStringServidor("TextTrabajo", iIdioma))
                        bHayIncidenciasQueImpidenOperacion = True
                    End If
                Next
            End If

            ' The range check covers every incoming row, whether or not it was looked up above.
            If dTableProfesionales.Select("porcentaje>100").Length > 0 Or dTableProfesionales.Select("porcentaje<0").Length > 0 Then
                Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Incidencia, GetStringServidor("TextPorcentajeParticipacionProfesionalComprendidoEntre", iIdioma))
                bHayIncidenciasQueImpidenOperacion = True
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Returns the id of a job in the file that the entity owns, either directly or through a
    ''' company, or 0 when neither query finds one.
    ''' </summary>
    Friend Function WebCeComprobacionesPermisosEsTrabajoDeIdEntidad(iIdExpediente As Integer, iIdTrabajo As Integer, iIdEntidadPropietario As Integer) As Integer
        Dim Ocmd As IDbCommand
        Dim dsDatos As New DataSet
        Dim dRowDatos As DataRow
        Dim iIdTrabajoDevolucion As Integer

        Try
            ' Both commands fill the same "Trabajos" table in dsDatos, so rows for direct
            ' ownership and rows for ownership through a company add up in one table.
            Ocmd = Consultas.dbCmdSelectTrabajoDePropietario(iIdExpediente, iIdTrabajo, iIdEntidadPropietario)
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(Ocmd, dsDatos, "Trabajos")
            Ocmd = Consultas.dbCmdSelectTrabajoDePropietarioEnSociedad(iIdExpediente, iIdTrabajo, iIdEntidadPropietario)
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(Ocmd, dsDatos, "Trabajos")
            ' Keeps the id_trabajo of the last row read, rows from the company query coming after
            ' the direct ones. With no rows the variable keeps its default of 0, which is what the
            ' caller receives.
            For Each dRowDatos In dsDatos.Tables("Trabajos").Rows
                iIdTrabajoDevolucion = dRowDatos("id_trabajo")
            Next

            Return iIdTrabajoDevolucion

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' Errors from either query are logged here and surface as LogSavedException, not as a
            ' 0 result.
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function


#End Region

End Class
