' Handles the pending-notices queue grid of the manual notices form and its envelope printing menu
' action. The class shares state with its other parts: the pending-notices dataset, the entity ids
' iEntidad and iEntidadSeleccionada, and the reference to the owning form. Double-clicking a queue
' row reads that row's fields from both the dataset and the grid's bound table, then hands a
' confirmation form to the FormShow event unless the notice is spoken-contact and not waiting.
' Changing the check column stores the notice's waiting state through GestorAvisos and, in one
' narrow case, offers to generate letter notices for the other entities in comboEntidad. Envelope
' printing chooses the entity by renunciation mode, picks a professional or social address and
' opens the print configuration form.
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports Syncfusion.Windows.Forms.Grid
Imports Syncfusion.Drawing
Imports Generic.Log.Client
Imports Generic.Log
Imports Generic.UtilityForms
Imports Gui.Forms
Imports SolteVan.EvlaRex
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Constantes

Partial Public Class FormAvisosManualesCode

#Region "Form Events"


#End Region


#Region "Cola Avisos"

    ''' <summary>
    ''' Opens the confirmation form for the queue row under the current cell, and does nothing when
    ''' the queue is empty. Grid rows are 1-based with row 0 as the header, so grid row N maps to
    ''' dataset row N - 1. Some fields are read by position from m_dSetAvisosPendientes and others
    ''' by column from the grid's DataSource, so both must hold the rows in the same order.
    ''' </summary>
    Friend Sub GridColaAvisos_CurrentCellControlDoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            ' Becomes True only for the spoken-contact channel and decides below whether the
            ' confirmation form opens.
            Dim IsAvisoAutomatico As Boolean
            Dim iIdExpediente As String
            Dim iIdAviso As Integer
            Dim iTipoCanal As Integer
            Dim bEsperaSeleccion As Boolean
            Dim sNombreAviso, sNumeroExpediente, sSituacionActualExpediente, sAdjuntos As String
            Dim bNotificarColegiado As Boolean


            If Me.m_frmMeFormAvisosManuales.GridColaAvisos.Binder.RecordCount > 0 Then
                Dim gestorAvisos As New GestorAvisos
                ' When no row is current (index -1) or the header row is current (index 0), the
                ' cell moves to row 1, column 0 without activation. The RowIndex - 1 lookups below
                ' then read the first notice instead of indexing -2 or -1.
                If Me.m_frmMeFormAvisosManuales.GridColaAvisos.CurrentCell.RowIndex = -1 Or Me.m_frmMeFormAvisosManuales.GridColaAvisos.CurrentCell.RowIndex = 0 Then
                    Me.m_frmMeFormAvisosManuales.GridColaAvisos.CurrentCell.SetCurrentCellNoActivate(1, 0)
                End If
                ' The dataset's columns 0, 6, 7 and 5 feed iIdAviso, sNombreAviso,
                ' sNumeroExpediente and sSituacionActualExpediente by position. Reordering the
                ' dataset's columns silently changes what the confirmation form receives.
                iIdAviso = m_dSetAvisosPendientes.Tables(0).Rows(Me.m_frmMeFormAvisosManuales.GridColaAvisos.CurrentCell.RowIndex - 1).Item(0)
                sNombreAviso = m_dSetAvisosPendientes.Tables(0).Rows(Me.m_frmMeFormAvisosManuales.GridColaAvisos.CurrentCell.RowIndex - 1).Item(6)
                sNumeroExpediente = m_dSetAvisosPendientes.Tables(0).Rows(Me.m_frmMeFormAvisosManuales.GridColaAvisos.CurrentCell.RowIndex - 1).Item(7)
                sSituacionActualExpediente = m_dSetAvisosPendientes.Tables(0).Rows(Me.m_frmMeFormAvisosManuales.GridColaAvisos.CurrentCell.RowIndex - 1).Item(5)
                ' Channel, waiting flag and attachments come from the grid's bound table through
                ' the Columnas indexes rather than from the dataset.
                iTipoCanal = CInt(Me.m_frmMeFormAvisosManuales.GridColaAvisos.DataSource.Rows(Me.m_frmMeFormAvisosManuales.GridColaAvisos.CurrentCell.RowIndex - 1)(Columnas.id_tipo_canal))
                bEsperaSeleccion = Me.m_frmMeFormAvisosManuales.GridColaAvisos.DataSource.Rows(Me.m_frmMeFormAvisosManuales.GridColaAvisos.CurrentCell.RowIndex - 1)(Columnas.Espera)
                sAdjuntos = Me.m_frmMeFormAvisosManuales.GridColaAvisos.DataSource.Rows(Me.m_frmMeFormAvisosManuales.GridColaAvisos.CurrentCell.RowIndex - 1)(Columnas.adjuntos)
                Dim tipossujetosNotificados() As ETipoSerie

                If Me.m_frmMeFormAvisosManuales.EnumSerieAviso = ETipoSerie.Documento_Bajas_Suspension_Propuesto Then
                    tipossujetosNotificados = New ETipoSerie() {ETipoSerie.Documento_Aviso_Calificacion_Favorable, ETipoSerie.PROTOCOLO_DE_SINDICATUROS, ETipoSerie.Documento_Resolucion_Comision_Deontologica_PROTOCOLO_SINDICATUROS_CALIFIFICACION,
                                                            ETipoSerie.Documento_Bajas_Suspension_Propuesto, ETipoSerie.Documento_Aviso_Renuncia_al_colegiado, ETipoSerie.Documento_Aviso_Comision_contencionsobre_Baja_voluntaria,
                                                            ETipoSerie.Documento_Ratificacion_de_bajas_por_la_Junta_de_Gobierno, ETipoSerie.Documento_Resolucion_Citacion_Comision_Deontologia, ETipoSerie.Documento_Aviso_Resolucion_Comision_Deontologica_Protocolo_Sindicaturos_Ratificacion,
                                                            ETipoSerie.Documento_Resolucion_Junta_de_Gobierno_Baja_Realizada_Protocolo_Sindicaturos, ETipoSerie.Documento_Resolucion_Desfavorable_Comision_Deontologica_Protocolo_Sindicaturos_Ratificacion, ETipoSerie.Documento_Valoracion_Solicitud_de_Reingreso,
                                                            ETipoSerie.Documento_Resolucion_Junta_Directiva_de_Reingreso, ETipoSerie.Documento_Bajas_Alegaciones_a_la_deontologica}

                ElseIf Me.m_frmMeFormAvisosManuales.EnumSerieAviso = ETipoSerie.Aviso_de_Baja_No_Presentacion_pago_MUSAAT Then
                    tipossujetosNotificados = New ETipoSerie() {ETipoSerie.Aviso_de_Baja_No_Presentacion_pago_MUSAAT, ETipoSerie.Documento_Aviso_Comision_contencionsobre_Baja_No_Presentacion_pago_MUSAAT, ETipoSerie.Documento_Resolucion_baja_no_presentacion_MUSAAT,
                                                                ETipoSerie.Documento_Aviso_Renuncia_al_colegiado, ETipoSerie.Documento_Aviso_Comision_contencionsobre_Baja_voluntaria, ETipoSerie.Documento_Ratificacion_de_bajas_por_la_Junta_de_Gobierno,
                                                                ETipoSerie.Documento_Resolucion_Citacion_Comision_Deontologia, ETipoSerie.Documento_Aviso_Resolucion_Comision_Deontologica_Protocolo_Sindicaturos_Ratificacion,
                                                                ETipoSerie.Documento_Resolucion_Junta_de_Gobierno_Baja_Realizada_Protocolo_Sindicaturos}

                ElseIf Me.m_frmMeFormAvisosManuales.EnumSerieAviso = ETipoSerie.Aviso_de_Baja_Voluntaria_por_la_Junta_de_Gobierno_Propuesta Then
                    tipossujetosNotificados = New ETipoSerie() {ETipoSerie.Aviso_de_Baja_Voluntaria_por_la_Junta_de_Gobierno_Propuesta,
                                                                ETipoSerie.Documento_Aviso_Renuncia_al_colegiado, ETipoSerie.Documento_Aviso_Comision_contencionsobre_Baja_voluntaria, ETipoSerie.Documento_Ratificacion_de_bajas_por_la_Junta_de_Gobierno,
                                                                ETipoSerie.Documento_Resolucion_Citacion_Comision_Deontologia, ETipoSerie.Documento_Aviso_Resolucion_Comision_Deontologica_Protocolo_Sindicaturos_Ratificacion,
                                                                ETipoSerie.Documento_Resolucion_Junta_de_Gobierno_Baja_Realizada_Protocolo_Sindicaturos}

                ElseIf Me.m_frmMeFormAvisosManuales.WinComboBoxTiposSeriesCol.SelectedValue = ETipoSerie.Documento_Propuesta_de_Reserva Then
                    tipossujetosNotificados = New ETipoSerie() {ETipoSerie.Documento_Propuesta_de_Reserva}
                ElseIf Me.m_frmMeFormAvisosManuales.m_bDocumentodeRenuncia Then
                    tipossujetosNotificados = New ETipoSerie() {ETipoSerie.Documento_Aviso_Renuncia_al_colegiado, ETipoSerie.Documento_Aviso_Comision_contencionsobre_Baja_voluntaria, ETipoSerie.Documento_Ratificacion_de_bajas_por_la_Junta_de_Gobierno,
                                                                ETipoSerie.Documento_Resolucion_Citacion_Comision_Deontologia, ETipoSerie.Documento_Aviso_Resolucion_Comision_Deontologica_Protocolo_Sindicaturos_Ratificacion,
                                                                ETipoSerie.Documento_Resolucion_Junta_de_Gobierno_Baja_Realizada_Protocolo_Sindicaturos}

                ElseIf Me.m_frmMeFormAvisosManuales.Id_Documento > 0 Then
                    tipossujetosNotificados = New ETipoSerie() {ETipoSerie.Documento_Aviso_Calificacion_Favorable, ETipoSerie.PROTOCOLO_DE_SINDICATUROS, ETipoSerie.Documento_Resolucion_Comision_Deontologica_PROTOCOLO_SINDICATUROS_CALIFIFICACION,
                                                                ETipoSerie.Documento_Bajas_Suspension_Propuesto, ETipoSerie.Documento_Aviso_Renuncia_al_colegiado, ETipoSerie.Documento_Aviso_Comision_contencionsobre_Baja_voluntaria,
                                                                ETipoSerie.Documento_Ratificacion_de_bajas_por_la_Junta_de_Gobierno, ETipoSerie.Documento_Resolucion_Citacion_Comision_Deontologia, ETipoSerie.Documento_Aviso_Resolucion_Comision_Deontologica_Protocolo_Sindicaturos_Ratificacion,
                                                                ETipoSerie.Documento_Resolucion_Junta_de_Gobierno_Baja_Realizada_Protocolo_Sindicaturos, ETipoSerie.Documento_Resolucion_Desfavorable_Comision_Deontologica_Protocolo_Sindicaturos_Ratificacion, ETipoSerie.Documento_Valoracion_Solicitud_de_Reingreso,
                                                                ETipoSerie.Documento_Resolucion_Junta_Directiva_de_Reingreso, ETipoSerie.Documento_Propuesta_de_Reserva, ETipoSerie.Documento_Bajas_Alegaciones_a_la_deontologica,
                                                                ETipoSerie.Documento_Bajas_Alegaciones_a_la_Deontologica_Resolucion_Baja_Alegaciones_a_la_deontologica, ETipoSerie.Documento_Aviso_baja_por_renuncia_sanidaturos, ETipoSerie.Documento_Aviso_Comision_contencion,
                                                                ETipoSerie.Documento_Resolucion_Reingreso_Rehabilitacion, ETipoSerie.Documento_Alegaciones_de_clientes_y_compañias_de_seguros_reingreso_rehabilitacion, ETipoSerie.Documento_Exposicion_de_personas_con_interes_legitimo_reingreso_rehabilitacion,
                                                                ETipoSerie.Documento_Alegaciones, ETipoSerie.Documento_Valoracion_y_propuesta_de_resolucion_proceso_de_reingreso}
                Else
                    tipossujetosNotificados = New ETipoSerie() {ETipoSerie.Documento_Aviso_Calificacion_Favorable, ETipoSerie.PROTOCOLO_DE_SINDICATUROS, ETipoSerie.Documento_Resolucion_Comision_Deontologica_PROTOCOLO_SINDICATUROS_CALIFIFICACION,
                                                                ETipoSerie.Documento_Bajas_Suspension_Propuesto, ETipoSerie.Documento_Aviso_Renuncia_al_colegiado, ETipoSerie.Documento_Aviso_Comision_contencionsobre_Baja_voluntaria,
                                                                ETipoSerie.Documento_Ratificacion_de_bajas_por_la_Junta_de_Gobierno, ETipoSerie.Documento_Resolucion_Citacion_Comision_Deontologia, ETipoSerie.Documento_Aviso_Resolucion_Comision_Deontologica_Protocolo_Sindicaturos_Ratificacion,
                                                                ETipoSerie.Documento_Resolucion_Junta_de_Gobierno_Baja_Realizada_Protocolo_Sindicaturos, ETipoSerie.Documento_Resolucion_Desfavorable_Comision_Deontologica_Protocolo_Sindicaturos_Ratificacion, ETipoSerie.Documento_Valoracion_Solicitud_de_Reingreso,
                                                                ETipoSerie.Documento_Resolucion_Junta_Directiva_de_Reingreso, ETipoSerie.Documento_Propuesta_de_Reserva, ETipoSerie.Documento_Designacion_Comision_Contencion_MUSSAT, ETipoSerie.Documento_Bajas_Alegaciones_a_la_deontologica,
                                                                ETipoSerie.Documento_Bajas_Alegaciones_a_la_Deontologica_Resolucion_Baja_Alegaciones_a_la_deontologica, ETipoSerie.Documento_Aviso_baja_por_renuncia_sanidaturos, ETipoSerie.Documento_Aviso_Comision_contencion,
                                                                ETipoSerie.Documento_Resolucion_Reingreso_Rehabilitacion, ETipoSerie.Documento_Alegaciones_de_clientes_y_compañias_de_seguros_reingreso_rehabilitacion, ETipoSerie.Documento_Exposicion_de_personas_con_interes_legitimo_reingreso_rehabilitacion,
                                                                ETipoSerie.Documento_Alegaciones, ETipoSerie.Documento_Valoracion_y_propuesta_de_resolucion_proceso_de_reingreso}
                End If


                ' Any channel other than spoken contact leaves IsAvisoAutomatico False.
                If iTipoCanal = CInt(ComponentesDeServidor.Constantes.ETipoCanal.ContactoHablado) Then
                    IsAvisoAutomatico = True
                End If


                ' The form is skipped only for an automatic notice that is not waiting for
                ' selection. Example: spoken contact with Espera False shows nothing. Spoken
                ' contact with Espera True, or any other channel with either Espera value,
                ' continues to the form.
                If Not (IsAvisoAutomatico And bEsperaSeleccion = False) Then

                    ' Item(4) of the same dataset row supplies the file id, and it is read only
                    ' when the form will open.
                    iIdExpediente = m_dSetAvisosPendientes.Tables(0).Rows(Me.m_frmMeFormAvisosManuales.GridColaAvisos.CurrentCell.RowIndex - 1).Item(4)
                    Dim bConsultaDelegacion As Boolean
                    ' The two flags start out mutually exclusive: a waiting notice asks to notify
                    ' the member, and a non-waiting one asks for the delegation query.
                    If bEsperaSeleccion = True Then
                        bNotificarColegiado = True
                        bConsultaDelegacion = False
                    Else
                        bConsultaDelegacion = True
                        bNotificarColegiado = False
                    End If
                    ' Delegation-query mode overrides both flags, so the form receives False for
                    ' each whatever the Espera value.
                    If m_bModoConsultaDelegacion = True Then
                        bConsultaDelegacion = False
                        bNotificarColegiado = False
                    End If

                    ' The form is not shown here. It is raised through FormShow for whoever
                    ' handles that event.
                    Dim frmConfAvisado As New FormConfirmacionAvisado(iIdAviso, sNombreAviso, sNumeroExpediente, sSituacionActualExpediente, iTipoCanal, iIdExpediente, bNotificarColegiado, bConsultaDelegacion, sAdjuntos)
                    RaiseEvent FormShow(frmConfAvisado, False)
                End If

            End If

        Catch exLogged As LogSavedException
            ' Already-logged exceptions pass through unchanged, so they are not written to the
            ' remote log twice.
            Throw exLogged
        Catch ex As Exception
            ' Any other failure, including conversion errors from the row reads above, is logged
            ' remotely and replaced by LogSavedException, so callers lose the original exception
            ' type.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Reacts only to column 10. It stores the notice's new waiting state and, for an unchecked
    ''' notice of the Aviso_de_Baja_Voluntaria_por_la_Junta_de_Gobierno_Propuesta series, may
    ''' generate letter notices for the other entities listed in comboEntidad.
    ''' </summary>
    Friend Sub GridColaAvisos_CurrentCellChanged()
        Dim gestorAvisos As GestorAvisos
        Try
            'BUG 10035
            If Me.m_frmMeFormAvisosManuales.GridColaAvisos.CurrentCell.ColIndex = 10 Then 'es el check sobre el aviso
                ' ConfirmChanges commits the pending check edit to the bound row first. Without
                ' it, the Espera value read below would still be the value from before the click.
                Me.m_frmMeFormAvisosManuales.GridColaAvisos.CurrentCell.ConfirmChanges()
                ' Requires the dataset to exist and hold rows. The current row is mapped to the
                ' dataset row as RowIndex - 1, as in the double-click handler.
                If Not m_dSetAvisosPendientes Is Nothing Then
                    If m_dSetAvisosPendientes.Tables(0).Rows.Count > 0 Then
                        Dim iIdAviso As Integer = m_dSetAvisosPendientes.Tables(0).Rows(Me.m_frmMeFormAvisosManuales.GridColaAvisos.CurrentCell.RowIndex - 1).Item(0)
                        Dim bEsperaSeleccion As Boolean = Me.m_frmMeFormAvisosManuales.GridColaAvisos.DataSource.Rows(Me.m_frmMeFormAvisosManuales.GridColaAvisos.CurrentCell.RowIndex - 1)(Columnas.Espera)
                        Dim iTipoCanal As Integer = CInt(Me.m_frmMeFormAvisosManuales.GridColaAvisos.DataSource.Rows(Me.m_frmMeFormAvisosManuales.GridColaAvisos.CurrentCell.RowIndex - 1)(Columnas.id_tipo_canal))
                        gestorAvisos = New GestorAvisos
                        ' Runs on every change in the column, checked or unchecked, storing the
                        ' Espera value with the connected user as the extra argument.
                        gestorAvisos.CambiarEstadoAviso(iIdAviso, bEsperaSeleccion, New Object() {EstadoDeUsuario.UsuarioConectado})

                        'BUG 9537
                        If Not bEsperaSeleccion AndAlso Me.m_frmMeFormAvisosManuales.EnumSerieAviso = ETipoSerie.Aviso_de_Baja_Voluntaria_por_la_Junta_de_Gobierno_Propuesta _
                           AndAlso iTipoCanal = ComponentesDeServidor.Constantes.ETipoCanal.ContactoHablado _
                           AndAlso (Me.m_frmMeFormAvisosManuales.comboEntidad.DataSource.rows.count > 1) _
                           AndAlso (Not Me.m_frmMeFormAvisosManuales.m_iIdTipoDocumentoTitulo = 95) Then

                            ' Reached only when the box was cleared, the form's series matches,
                            ' the channel is spoken contact, comboEntidad lists more than one row
                            ' and m_iIdTipoDocumentoTitulo is not 95. Nothing is generated unless
                            ' the user answers Yes.
                            If WinMsgForm.ShowQuestion(Generic.Resources.ResourcesPool.GetString("TextMessageGenerarAvisosDemasColegiados"), MessageBoxButtons.YesNo) = DialogResult.Yes Then
                                Dim idTipoPlantillaXsl As Integer
                                ' The template id is the id_tipo_plantilla_xsl of the first row
                                ' returned for this series with letter channel and HTML format.
                                ' When no row comes back it stays 0 and is passed on as 0.
                                Dim dsTipoPlantillaXsl As DataSet = CargarTablaDeTipos(2, Me.m_frmMeFormAvisosManuales.EnumSerieAviso, ETipoCanal.Carta, ETipoFormatoAviso.Html)
                                If dsTipoPlantillaXsl.Tables(0).Rows.Count > 0 Then
                                    idTipoPlantillaXsl = dsTipoPlantillaXsl.Tables(0).Rows(0).Item("id_tipo_plantilla_xsl")
                                End If
                                ' One letter notice is generated per combo entity other than
                                ' iEntidad. Example: with entities 10, 11 and 12 and iEntidad =
                                ' 11, notices are generated for 10 and 12, each for the form's
                                ' file, document and series.
                                For Each row As DataRow In Me.m_frmMeFormAvisosManuales.comboEntidad.DataSource.rows
                                    If row("id_entidad") <> iEntidad Then
                                        gestorAvisos.GeneraAvisoCanal(row("id_entidad"), Me.m_frmMeFormAvisosManuales.Id_Expediente, Me.m_frmMeFormAvisosManuales.Id_Documento, ETipoCanal.Carta, ETipoFormatoAviso.Html, Me.m_frmMeFormAvisosManuales.EnumSerieAviso, idTipoPlantillaXsl, False, EstadoDeUsuario.UsuarioConectado)
                                    End If

                                Next
                            End If


                        End If

                    End If
                End If
            End If
        Catch exBus As Generic.ServiceComponents.BusinessException
            ' Business exceptions are rethrown unchanged and are not written to the remote log,
            ' unlike the unexpected errors handled below.
            Throw exBus
        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Runs on every exit path and only drops the reference. GestorAvisos is not disposed
            ' here.
            gestorAvisos = Nothing
        End Try
    End Sub

#End Region


#Region "Impresión de sobres"


    ''' <summary>
    ''' Opens the envelope print configuration for a single entity. In normal mode the entity is
    ''' iEntidad, and nothing happens unless it is positive. In renunciation mode
    ''' (m_bDocumentodeRenuncia) it is iEntidadSeleccionada, and an unset value shows the
    ''' TextMessageSeleccionarAviso message instead.
    ''' </summary>
    Friend Sub MenuImprimirSobres()
        Try
            ' Starts empty and is replaced by whatever LeerContenidoImprimibleSobre returns for
            ' the chosen entity and address type.
            Dim cIContenidoImprimible As New InformesEImpresion.ContenidoImprimible
            Dim uiImpresion As New InformesEImpresion.UtilidadesImpresion
            If Not m_frmMeFormAvisosManuales.m_bDocumentodeRenuncia Then
                If iEntidad > 0 Then
                    Dim arqui As New Arquitecto
                    Dim tipoDom As ComponentesDeServidor.Constantes.TiposDomicilios
                    ' An entity that maps to a non-zero colegiado id gets its professional address
                    ' on the envelope. An entity that maps to 0 falls back to the social address.
                    If Not arqui.GetIdColegiadoFromIdEntidad(iEntidad) = 0 Then
                        tipoDom = TiposDomicilios.Profesional
                    Else
                        tipoDom = TiposDomicilios.Social
                    End If
                    cIContenidoImprimible = uiImpresion.LeerContenidoImprimibleSobre(Nothing, cIContenidoImprimible, iEntidad, tipoDom)
                    ' The configuration form prints into the preview dialog's document and
                    ' receives the user's entity id and delegation code from EstadoDeUsuario. It
                    ' is shown through the owning form's OnFormShow.
                    Dim formConfigurarImpresion As New InformesEImpresion.FormConfiguracionImpresion(ComponentesDeServidor.Constantes.TiposImprimibles.Sobres, _
                                      Me.m_frmMeFormAvisosManuales.PrintPreviewDialogAviso.Document, cIContenidoImprimible, EstadoDeUsuario.IdEntidadUsuario, EstadoDeUsuario.CodigoDelegacion)
                    Me.m_frmMeFormAvisosManuales.OnFormShow(formConfigurarImpresion, True)
                End If
            Else
                ' Follows the same steps as the normal branch, but keyed on iEntidadSeleccionada
                ' instead of iEntidad. Comparing with Nothing tests against the type's default
                ' value.
                If iEntidadSeleccionada <> Nothing Then
                    Dim arqui As New Arquitecto
                    Dim tipoDom As ComponentesDeServidor.Constantes.TiposDomicilios
                    If Not arqui.GetIdColegiadoFromIdEntidad(iEntidadSeleccionada) = 0 Then
                        tipoDom = TiposDomicilios.Profesional
                    Else
                        tipoDom = TiposDomicilios.Social
                    End If
                    cIContenidoImprimible = uiImpresion.LeerContenidoImprimibleSobre(Nothing, cIContenidoImprimible, iEntidadSeleccionada, tipoDom)
                    Dim formConfigurarImpresion As New InformesEImpresion.FormConfiguracionImpresion(ComponentesDeServidor.Constantes.TiposImprimibles.Sobres, _
                                      Me.m_frmMeFormAvisosManuales.PrintPreviewDialogAviso.Document, cIContenidoImprimible, EstadoDeUsuario.IdEntidadUsuario, EstadoDeUsuario.CodigoDelegacion)
                    Me.m_frmMeFormAvisosManuales.OnFormShow(formConfigurarImpresion, True)
                Else
                    WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextMessageSeleccionarAviso"))
                End If
            End If

        Catch exLogged As Generic.Log.LogSavedException
            ' As in the grid handlers, already-logged exceptions pass through untouched.
            Throw exLogged
        Catch ex As System.Exception
            ' Other errors are logged remotely and surface to the caller only as a new
            ' LogSavedException.
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub


#End Region

End Class
