' Drives the economic-data form by reading the file and document ids from it, loading and showing
' the economic information, and moving it between read-only and edit modes. Load sets up the
' controls according to the TORNERA value, the user's edit permission on the delegation and
' whether a before-close delegate was supplied. Cancelling rolls back pending edits. Accepting
' saves only when every error flag is clear and otherwise shows one message per flag that is set.
' Finishing runs the form's before-close delegate, closes the form, runs its finalizing delegate
' and disposes it, while the withdrawal routines record the withdrawn state only when
' ComprobarEsPosibleRetirada returns a non-zero code.
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.Constantes.TiposFormatos
Imports SolteVan.ComponentesDeServidor.Empresas
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor.FicherosDigitalesVisadosYRegistrados
Imports SolteVan.ComponentesDeServidor.Avisos

Imports Gui.FormsC
Imports Gui.Forms
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Security
Imports Generic.Databases
Imports Generic.UtilityForms
Imports Generic.ServiceComponents
Imports Generic.DataManager
Imports Generic.DataManager.DatabaseCommands

Imports Syncfusion.Grid
Imports Syncfusion.Shared
Imports Syncfusion.Windows.Forms.Grid
Imports Syncfusion.Windows.Forms.Grid.Grouping

Imports System.Windows.Forms

Imports VIBlend.Utilities
Imports VIBlend.WinForms.Controls


Partial Public Class FormDatosEconomicosCode

#Region "ATRIBUTOS"

    ''' <summary>
    ''' Form whose controls this code reads and changes; set once in the constructor.
    ''' </summary>
    Private m_oForm As FormDatosEconomicos
    ''' <summary>
    ''' Copied from the form at the start of Load and passed, with the document id, to the
    ''' withdrawal checks and the complete-submission count.
    ''' </summary>
    Friend m_iIdExpediente As Integer
    Friend m_iIdDocumento As Integer
    Friend m_iIdTituloDocumento As String
    Friend m_iIdTipoFormato As TiposFormatos
    Friend m_iIdEnvioCompleto As Integer
    Friend m_iIdTipoTrabajoDocumento As Integer
    ''' <summary>
    ''' Load checks the user's edit permission against this delegation id when TORNERA is not set.
    ''' </summary>
    Friend m_iIdDelegacionTramite As Integer

    Public Event FormShow As FormShowEventHandler

    Friend m_dSetConceptosInfo As DataSet
    Private m_dSetConceptosCalculados As DataSet
    Private m_dSetTipos As DataSet
    Private m_dTableConceptos As DataTable
    Private m_dTableMinutas As DataTable
    Private m_dTableMinutasInfo As DataTable

    Private m_bInfoConfirmada As Boolean
    Private m_bAprobadoTecnico As Boolean
    Private m_bBaremado As Boolean
    Private m_bSellado As Boolean
    Private m_bTramitado As Boolean
    Private m_bHayEstado As Boolean
    Private m_bRetiradaAceptada As Boolean

    ''' <summary>
    ''' When True, entering edit mode first unticks the recalculation check box and refreshes the
    ''' data.
    ''' </summary>
    Private m_bConceptosEconomicosGenerados As Boolean
    Private m_bConceptosEconomicosInfoColegiadosConfirmados As Boolean

    ''' <summary>
    ''' Read together in buttonAceptar_Click, where any flag that is set blocks saving and shows its
    ''' own message. Cancelling resets the first three of these flags but leaves the two IRPF flags
    ''' as they are.
    ''' </summary>
    Private m_bErrorEnPorcentajesColegiados As Boolean
    Private m_bErrorEnPorcentajesEncargantes As Boolean
    Private m_bErrorEnImporteMinutas As Boolean
    Private m_bErrorEnMinutasColegiadoIrpf As Boolean
    Private m_bErrorEnMinutasEncarganteIrpf As Boolean

    Private m_bAsemasModificados As Boolean
    Private m_bColegiadosModificados As Boolean
    Private m_bEncargantesModificados As Boolean
    Private m_bMinutasModificadas As Boolean
    Private m_bHonorariosModificados As Boolean

    Private m_bModoPreciosNoBases As Boolean = True

    Private m_ArrayColegiadosEfectosCobrados As ArrayList

    Private m_iCurrentLanguage As Integer
    Private m_bLenguajeCargado As Boolean

    ''' <summary>
    ''' Set to True only as the last step of a Load that completes, so it stays False while Load is
    ''' still filling the controls.
    ''' </summary>
    Private m_bLanzarEvento As Boolean
    Private m_oCache As CacheBDCliente
    Private m_bTrabajosEnModal As Boolean


    Private KEY_TIPOS_DOCUMENTOS_OBRAOFICIAL As String = "TiposDocumentosObraOficial"

#End Region

#Region "ENUMERACIONES"
    Private Const TIPOS_GESTION_COBRO As String = "Tipos_Gestion_cobro"
    Private Const NOMBRE As String = "Nombre"
    Private Const ID_GESTION_COBRO As String = "Id_Gestion_Cobro"

    Private Const TIPOS_CONCEPTOS_ECONOMICOS As String = "Tipos_Conceptos_Economicos"
    Private Const ID_TIPO_CONCEPTO As String = "Id_Tipo_Concepto"

    Private Const TIPOS_CANAL As String = "Tipos_Canales_Operaciones"
    Private Const ID_CANAL As String = "Id_Canal"

    Private Const TIPOS_IRPF As String = "Tipos_Conceptos_Economicos_IRPF"
    Private Const ID_IRPF As String = "Id_Irpf"

    Private Const IRPF As String = "Porcentaje"

    Private Const VALOR_PORCENTAJE_MINIMO As Integer = 0
    Private Const VALOR_PORCENTAJE_MAXIMO As Integer = 100

    ''' <summary>
    ''' The display format adds the euro sign and the edit format leaves it out, so in a culture
    ''' with comma grouping and point decimals the value 1234.5 shows as 1,234.50 € and is edited as
    ''' 1,234.50.
    ''' </summary>
    Private Const FORMATO_GRID_CELDA_MONETARIA As String = "#,##0.00 €"
    Private Const FORMATO_GRID_CELDA_MONETARIA_EDICION As String = "#,##0.00"
    ''' <summary>
    ''' Shows day, month and a two-digit year.
    ''' </summary>
    Private Const FORMATO_GRID_CELDA_DATE As String = "dd-MM-yy"

#End Region

#Region "MESSAGES"

    ''' <summary>
    ''' These are resource keys rather than message texts; ResourcesPool.GetString turns them into
    ''' the text for the current language.
    ''' </summary>
    Const m_MESSAGE_ASEMAS_COLEGIADO_INCLUIDO_LIQUIDACION As String = "TextMessageColegiadoAsemasEnLiquidacion"
    Const m_MESSAGE_CONCEPTOS_COLEGIADO_INCLUIDOS_LIQUIDACION As String = "TextMessageColegiadoConceptosEnLiquidacion"
    Const m_MESSAGE_MINUTAS_COLEGIADO_COBRADAS As String = "TextMessageColegiadoMinutasCobradas"
    Const m_MESSAGE_MINUTAS_DOCUMENTO_DEFINITIVAS As String = "TextMessageDocumentoMinutasDefinitivas"
    Const m_MESSAGE_MINUTAS_ENCARGANTE_DEFINITIVAS As String = "TextMessageEncarganteMinutasDefinitivas"

    Const m_MESSAGE_SUMA_PORCENTAJES_COLEGIADOS As String = "TextMessageSumaPorcentajesColegiadosIncorrecta"
    Const m_MESSAGE_SUMA_PORCENTAJES_ENCARGANTES As String = "TextMessageSumaPorcentajesEncargantesIncorrecta"
    Const m_MESSAGE_HAY_MINUTAS_NULAS As String = "TextMessageHayMinutasNulas"

    Const m_MESSAGE_HAY_MINUTAS_COLEGIADO_IRPF_DISTINTOS As String = "TextMessageHayMinutasColegiadoIrpfDistintos"
    Const m_MESSAGE_HAY_MINUTAS_ENCARGANTE_IRPF_MAYOR_IGUAL_CERO As String = "TextMessageHayMinutasEncarganteIrpfMayorIgualCero"

    Const m_MESSAGE_MODIFICACION_INFO_CONCEPTOS_GENERADOS As String = "TextMessageModificacionInfoConceptosGenerados"
    Const m_MESSAGE_PORCENTAJES_IRPF_INCORRECTOS As String = "TextMessagePorcentajesIrpfIncorrectos"
    Const m_MESSAGE_MODIFICACION_INFO_CONCEPTOS_GENERADOS_ASEMAS As String = "TextMessageModificacionInfoConceptosGeneradosAsemas"

#End Region

#Region "EVENTOS"

    ''' <summary>
    ''' Stores the form and labels it through FormId, so document code ABC gives "DocEco. ABC". It
    ''' also records the language that is active at construction time.
    ''' </summary>
    Public Sub New(ByRef m_ofrm As FormDatosEconomicos)

        Try
            m_oForm = m_ofrm
            m_oForm.FormId = "DocEco. " + m_oForm.DocumentoCodigo

            m_iCurrentLanguage = ResourcesPool.ActualLanguage

        Catch exLogSaved As LogSavedException
            ' Exceptions that were already logged are rethrown unchanged so they are not logged
            ' twice; any other exception is logged remotely once and replaced by a
            ' LogSavedException.
            Throw exLogSaved

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub


    Friend Sub FormConceptosEconomicos_Load()

        Try
            ' The ids are copied from the form before the loading calls below run.
            Me.m_iIdExpediente = m_oForm.IdExpediente
            Me.m_iIdDocumento = m_oForm.IdDocumento

            'Carga la informacon de los combos.

            DameInformacionEconomica()
            ' The form is presented and then set to read-only mode, and the branches further down
            ' may switch it into edit mode.
            PresentarInformacion()
            ModoConsulta()

            If TORNERA = True Then
                m_oForm.GridConceptosEditables.Visible = False
                m_oForm.labelAsemas.Visible = False
                m_oForm.checkBoxRecalculo.Visible = False
            Else
                m_oForm.checkBoxRecalculo.Visible = True
            End If

            ' The permission check runs only when TORNERA is not set. Without edit permission on
            ' the delegation, the delegation read-only setup is applied on top of ModoConsulta.
            If TORNERA = False Then
                If Permisos.PermisosUsuario.TienePermisosEdicionDelegacion(m_iIdDelegacionTramite) = False Then
                    ControlesModoConsultaDelegacion()
                End If
            End If

            ' When a before-close delegate exists, Finalizar takes Cancel's position, the form
            ' opens straight in edit mode and the concepts group is hidden.
            If m_oForm.m_dlgBeforeCloseAction IsNot Nothing Then
                m_oForm.buttonCancelar.Visible = False
                m_oForm.buttonFinalizar.Top = m_oForm.buttonCancelar.Top
                m_oForm.buttonFinalizar.Left = m_oForm.buttonCancelar.Left
                m_oForm.buttonFinalizar.Visible = True
                ModoEdicion()
                m_oForm.groupConceptosEconomicos.Visible = False
            Else
                m_oForm.buttonFinalizar.Visible = False
                m_oForm.buttonCancelar.Visible = True
            End If

            ' With TORNERA set and work windows shown as modal, a document not flagged as a
            ' complete submission opens in edit mode. The delete-line link is shown only when the
            ' minutes grid already holds records.
            If TORNERA = True AndAlso ValoresTrabajoUsuario.TrabajosEnVentanaModal = True Then
                If m_oForm.EnvioCompleto <> ComponentesDeServidor.Constantes.Constantes_Booleanos.BooleanByte.[True] Then
                    EditarConceptosEconomicosInfoColegiados(Nothing, Nothing)
                Else

                End If
                m_oForm.buttonCancelar.Enabled = True

                'Añadir una minuta vacía en blanco, desaparecia en la version nueva al haber añadido el tortafen
                If m_oForm.gridMinutasInfo.Binder.RecordCount > 0 Then
                    m_oForm.WinLinkLabelEliminarLinea.Visible = True
                End If

                m_oForm.groupConceptosEconomicos.Visible = False
            Else
                m_oForm.Height = 661
            End If

            HabilitacionMenu()

            ConfigurarToolTip()

            m_bLanzarEvento = True

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub


    Friend Sub FormDatosEconomicosBaremacion_Finalizar()

        Try
            m_oForm.Cursor = Cursors.WaitCursor

            ' The order matters here. The before-close delegate runs while the form is still open,
            ' then the form closes, then the finalizing delegate runs. Each delegate is set to
            ' Nothing after its call so it cannot run a second time.
            If m_oForm.m_dlgBeforeCloseAction IsNot Nothing Then
                'Guardamos la información en los objetos remotos antes del cierre.
                'En caso de cierre por poliza se esta invocando la acción pero siempre a Nothing   
                m_oForm.m_dlgBeforeCloseAction.Invoke()
                m_oForm.m_dlgBeforeCloseAction = Nothing
            End If

            m_oForm.Refresh()
            m_oForm.Close()

            If m_oForm.m_dlgFinalizingAction IsNot Nothing Then
                'Guardamos la información en los objetos remotos antes del cierre.
                'En caso de cierre por poliza se esta invocando la acción pero siempre a Nothing   
                m_oForm.m_dlgFinalizingAction.Invoke()
                m_oForm.m_dlgFinalizingAction = Nothing
            End If

            m_oForm.Cursor = Cursors.Default

            m_oForm.Refresh()
            ' The form is disposed here, so callers must not touch it after Finalizar returns.
            m_oForm.Dispose()

        Catch exLogSaved As LogSavedException
            Throw exLogSaved

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Se realiza la acción de retirar y aceptar. Se realizan los mismos cambios que para retirar
    ''' pero además se indica que ha sido aceptado por parte de la administración y se actualiza la fecha de aceptación.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub AceptarRetirar()
        Try
            ' Works like Retirar, but first inserts an acceptance record with argument 1. A zero
            ' code from ComprobarEsPosibleRetirada skips both steps.
            Dim iCod As Integer = ComprobarEsPosibleRetirada(Me.m_iIdExpediente, Me.m_iIdDocumento, Me.m_oForm.DocumentoCodigo)
            If iCod <> 0 Then
                InsertarAceptadoNavision(1)
                ' InsertarEstadoRetirado runs the possibility check again, so the withdrawn state
                ' is written only if the check still returns non-zero after the acceptance insert.
                InsertarEstadoRetirado()
            End If
        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Friend Sub Retirar()
        Try
            ' A zero code means withdrawal is not possible, and then nothing is written.
            Dim iCod As Integer = ComprobarEsPosibleRetirada(Me.m_iIdExpediente, Me.m_iIdDocumento, Me.m_oForm.DocumentoCodigo)
            If iCod <> 0 Then
                InsertarEstadoRetirado()
            End If
        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Friend Sub InsertarEstadoRetirado()
        Dim oDoc As Documento


        Try
            Dim iCod As Integer = ComprobarEsPosibleRetirada(Me.m_iIdExpediente, Me.m_iIdDocumento, Me.m_oForm.DocumentoCodigo)
            If iCod <> 0 Then

                oDoc = New Documento()
                ' Records the Retirado state for the form's document and file, passing the
                ' connected user name as the only extra argument.
                oDoc.InsertarEstadoDocumento(m_oForm.IdDocumento, m_oForm.IdExpediente, SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.Retirado, New Object() {EstadoDeUsuario.UsuarioConectado})

            End If
        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            oDoc = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Has an event-handler signature so it can be attached to a control event; Load also calls it
    ''' with Nothing arguments. Unlike the other routines, it shows errors to the user instead of
    ''' rethrowing them.
    ''' </summary>
    Friend Sub EditarConceptosEconomicosInfoColegiados(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            ' When concepts have already been generated, the recalculation box is unticked and the
            ' data is refreshed before edit mode begins.
            If m_bConceptosEconomicosGenerados = True Then
                m_oForm.checkBoxRecalculo.Checked = False
                Refrescar()
            End If

            ModoEdicion()

        Catch exLogSaved As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLogSaved.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub


    ''' <summary>
    ''' With TORNERA set and modal work windows, Cancel only closes the form and does not roll back
    ''' the data.
    ''' </summary>
    Friend Sub buttonCancelar_Click()

        Dim bEjecutarAccionesCancelar As Boolean = True

        Try
            If TORNERA = True Then
                If ValoresTrabajoUsuario.TrabajosEnVentanaModal = True Then
                    m_oForm.Close()
                    bEjecutarAccionesCancelar = False
                End If
            End If

            If bEjecutarAccionesCancelar = True Then
                ' RejectChanges returns every row to its state at the last AcceptChanges, which
                ' drops added rows and restores edited and deleted ones.
                m_dSetConceptosInfo.RejectChanges()
                m_dSetConceptosInfo.RejectChanges()
                m_dTableMinutasInfo.RejectChanges()

                ' Only these three flags are reset here; the two IRPF flags keep their current
                ' values.
                m_bErrorEnImporteMinutas = False
                m_bErrorEnPorcentajesColegiados = False
                m_bErrorEnPorcentajesEncargantes = False

                ModoConsulta()
            End If

        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub


    Friend Sub MenuEliminarMinuta()
        Try
            ' EnableRemove is turned on only around DeleteSelectedRows and turned off again right
            ' after. Nothing happens when the minutes grid has no records.
            If m_oForm.gridMinutasInfo.Binder.RecordCount > 0 Then
                m_oForm.GridMinutasInfo.EnableRemove = True
                m_oForm.GridMinutasInfo.DeleteSelectedRows()
                m_oForm.GridMinutasInfo.Refresh()
                m_oForm.GridMinutasInfo.EnableRemove = False
            End If

        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Friend Sub MenuEditarResena()

        Dim i_IdExpediente As Integer = m_oForm.IdExpediente
        Dim i_IdDocumento As Integer = m_oForm.IdDocumento
        Dim oFormResenas As FormResenas


        Try
            ' The dialog receives the Conceptos_Economicos_Info_Colegiados table from the shared
            ' data set. After the modal dialog closes, the colegiados grid and the form are
            ' repainted so any changes show up.
            oFormResenas = New FormResenas(i_IdExpediente, i_IdDocumento, m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Colegiados"))
            oFormResenas.ChangeLanguage(ResourcesPool.Manager)
            oFormResenas.ShowDialog()
            oFormResenas.Dispose()

            m_oForm.GridColegiadosInfo.Refresh()
            m_oForm.Refresh()

        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub


    Friend Sub buttonAceptar_Click()

        Dim oDoc As New Documento()

        Try

            ' Saving goes ahead when TORNERA is not set, or when the connected user is
            ' "userwebcall" (compared in lower case). For any other user with TORNERA set, saving
            ' goes ahead only when DameDocumentosEnvioCompleto returns 0; otherwise the
            ' complete-submission message is shown.
            If Not (TORNERA = True AndAlso EstadoDeUsuario.UsuarioConectado.ToLower() <> "userwebcall") OrElse (TORNERA = True And oDoc.DameDocumentosEnvioCompleto(m_iIdExpediente, m_iIdDocumento) = 0) Then
                'Comprobación de irpf distinto en minutas

                CompruebaModificacionesIrpfMinutas()

                ' All five error flags must be clear. CompruebaModificacionesIrpfMinutas runs just
                ' before this test, and the other three flags keep whatever values were last set.
                If Not m_bErrorEnPorcentajesColegiados And Not m_bErrorEnPorcentajesEncargantes And Not m_bErrorEnImporteMinutas And Not m_bErrorEnMinutasColegiadoIrpf And Not m_bErrorEnMinutasEncarganteIrpf Then

                    'Aquí tenemos que comprobar además si el estado del documento no se ha modificado y no se ha tramitado.
                    'Se tiene que hacer en método aparte porque si el documento se ha tramitado, los porcentajes ya no se podrán editar
                    'por lo tanto no se deberán recorrer los grids para coger sus modificaciones.

                    m_oForm.Cursor = Cursors.WaitCursor
                    ' Saves the data and returns to read-only mode. With TORNERA set and modal
                    ' work windows, the form is then closed with DialogResult OK.
                    GuardarInfo()
                    ModoConsulta()
                    '18-Noviembre-2013
                    'En la llamada que se hace desde la definición de documentos se abre sobre FormBase y almacena el botón Cerrar del mismo.
                    'En lugar de ese hay que cerrar el formulario que se ha abierto
                    If TORNERA = True Then
                        If ValoresTrabajoUsuario.TrabajosEnVentanaModal = True Then
                            m_oForm.Close()
                            m_oForm.DialogResult = Windows.Forms.DialogResult.OK
                        End If
                    End If

                Else
                    If m_bErrorEnPorcentajesColegiados Then
                        WinMsgForm.ShowMsg(ResourcesPool.GetString(m_MESSAGE_SUMA_PORCENTAJES_COLEGIADOS))
                        ' Moves to column 7 of the current colegiados row and focuses that grid,
                        ' while the encargantes case below uses column 6. When several flags are
                        ' set, their messages appear one after another.
                        m_oForm.GridColegiadosInfo.CurrentCell.MoveTo(m_oForm.GridColegiadosInfo.CurrentCell.RowIndex, 7)
                        m_oForm.GridColegiadosInfo.Focus()
                    End If

                    If m_bErrorEnPorcentajesEncargantes Then
                        WinMsgForm.ShowMsg(ResourcesPool.GetString(m_MESSAGE_SUMA_PORCENTAJES_ENCARGANTES))
                        m_oForm.GridEncargantesInfo.CurrentCell.MoveTo(m_oForm.GridEncargantesInfo.CurrentCell.RowIndex, 6)
                        m_oForm.GridEncargantesInfo.Focus()
                    End If

                    If m_bErrorEnImporteMinutas Then
                        WinMsgForm.ShowMsg(ResourcesPool.GetString(m_MESSAGE_HAY_MINUTAS_NULAS))
                    End If

                    If m_bErrorEnMinutasColegiadoIrpf Then
                        WinMsgForm.ShowMsg(ResourcesPool.GetString(m_MESSAGE_HAY_MINUTAS_COLEGIADO_IRPF_DISTINTOS))
                    End If

                    If m_bErrorEnMinutasEncarganteIrpf Then
                        WinMsgForm.ShowMsg(ResourcesPool.GetString(m_MESSAGE_HAY_MINUTAS_ENCARGANTE_IRPF_MAYOR_IGUAL_CERO))
                    End If

                End If
            Else
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDocumentoEnvioCompleto"))
            End If


        Catch esError As BusinessException
            ' Business exceptions pass through without being logged.
            Throw esError
        Catch eslogs As LogSavedException
            Throw eslogs
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            ' The Finally block resets the cursor, so the wait cursor set before saving goes away
            ' even when saving fails.
            oDoc = Nothing
            m_oForm.Cursor = Cursors.Default
        End Try

    End Sub


#End Region

End Class
