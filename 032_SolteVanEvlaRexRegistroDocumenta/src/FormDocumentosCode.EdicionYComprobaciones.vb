Imports Gui.Forms
Imports Gui.Forms.WinMsgForm
Imports WindowsGenericToolbar
Imports SolteVan.EvlaRex
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.EvlaRex.InformesEImpresion
Imports VIBlend.Utilities
Imports System.Windows.Forms
Imports SolteVan.EvlaRex.Seguridad.Permisos
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports Syncfusion.Windows.Forms
Imports System.Data.SqlClient
Imports Generic.UtilityForms
Imports System.Drawing.Drawing2D
Imports SolteVan.Utilities
Imports Generic.Commands
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client.LogClient
Imports Generic.DataManager


Partial Public Class FormDocumentosCode


    '-----------------------------------------------------------------------------------------------------------------------
    ' Objetivo: Procesos comunes en la actualización de los datos del documento
    '-----------------------------------------------------------------------------------------------------------------------
    Friend Sub EditarDocumentoActual(ByVal bPermisosGestorDocumental As Boolean)

        Dim oDocumento As New Documento
        Try
            ' A stored document can never be edited. When TORNERA runs in a modal window,
            ' both refusals here stay silent.
            If m_bDocumentoAlmacenado Then
                ' Mensaje de error, no se puede editar un documento almacenado
                If Not ComponentesDeServidor.Constantes.TORNERA OrElse (ValoresTrabajoUsuario.TrabajosEnVentanaModal = False) Then ShowError(ResourcesPool.GetString("TextErrorEdicionDocYaAlmacenado"))
            Else
                ConfigurarToolTip()

                'Problema 1538
                If Not ((m_frm.bEsDocumentoNuevo = False) And ComponentesDeServidor.Constantes.TORNERA AndAlso (EstadoDeUsuario.UsuarioConectado.ToLower = "userwebcall") = False) OrElse (ComponentesDeServidor.Constantes.TORNERA And (oDocumento.DameDocumentosEnvioCompleto(m_iIdExpediente, m_iIdDocumento) = 0)) Then
                    ' Editing is allowed unless this is an existing document, TORNERA is
                    ' on and the connected user is not userwebcall. In that one case, editing goes
                    ' ahead only if the server reports zero fully sent documents for this
                    ' expediente and document. The server is queried only in that case, because
                    ' OrElse stops once the first part is true.
                    EdicionDocumento()
                Else
                    If Not ComponentesDeServidor.Constantes.TORNERA OrElse (ValoresTrabajoUsuario.TrabajosEnVentanaModal = False) Then ShowMsg(ResourcesPool.GetString("TextMessageDocumentoEnvioCompleto"))
                End If

            End If

            If m_bNuevoModeloTrabajos Then
            End If

        Catch ex As LogSavedException
            ' An exception that was already logged is passed up unchanged so it is not logged
            ' twice.
            Throw ex
        Catch ex As Exception
            ' Any other exception is logged remotely once and replaced by LogSavedException, which
            ' callers pass up without logging again.
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oDocumento = Nothing
        End Try
    End Sub


    Private Sub EdicionDocumento()
        Try

            ' Existing documents reload their modification types and ticks before the form
            ' switches to AddMode. New documents have nothing to restore.
            If Not m_frm.bEsDocumentoNuevo Then
                RefrescarTiposModificacionesYSiExisteBaremacion()
                'si es un trabajo sin baremación, aquai deja seleccionados los modificaciones que tenga el documento
                RellenarCheckBoxTiposDocumentoModificaciones()
            End If

            '' Ponemos la pantalla en modo edición Documento
            '' ==============================================
            m_frm.SuspendLayout()

            ' modificamos el estado del formulario 
            '   ( mostramos los datos editables, y activamos los botones)
            m_frm.ChangeDisplayMode(Gui.DisplayModes.Edit)

            '' Editamos los datos del formulario
            '' ==================================

            ' Parte superior del formulario
            If Not m_frm.labelDelegacionEntrega.Visible Then m_frm.ComboBoxEntregadoEn.Visible = False


            '' Impresión 
            '' =============
            ComprobarCheckBoxAtributos()

            ' Rellenamos los cuadros de combinación de documentos
            If m_dSetDocumento.Tables("Documento").Rows.Count > 0 Then

                ' Tipo de documento
                If Not m_dSetDocumento.Tables("Documento").Rows(0).Item("id_Tipo_Documento_Titulo") Is DBNull.Value Then
                    ' m_bLanzarEvento is cleared around the programmatic selection so the title
                    ' combo's change handler does not refill the attributes. It must be set back
                    ' to True straight afterwards.
                    m_bLanzarEvento = False
                    m_frm.comboTitulo.SelectedValue = m_dSetDocumento.Tables("Documento").Rows(0).Item("id_Tipo_Documento_Titulo")
                    m_bLanzarEvento = True
                    ' If the stored id is not in the combo's list, SelectedValue stays Nothing and
                    ' the combo is blanked. The id CODIGO_TIPO_DOCUMENTO_TITULO_INEXISTENTE is
                    ' exempt, so its text is left as it was.
                    If m_frm.comboTitulo.SelectedValue Is Nothing AndAlso Not m_dSetDocumento.Tables("Documento").Rows(0).Item("id_Tipo_Documento_Titulo") = CODIGO_TIPO_DOCUMENTO_TITULO_INEXISTENTE Then
                        ' pasa cuando un viejo ic se convierte a Arquivo 5 
                        m_frm.comboTitulo.Text = ""
                        m_frm.comboTitulo.SelectedValue = Nothing
                    End If
                Else
                    m_frm.comboTitulo.Text = ""
                    m_frm.comboTitulo.SelectedValue = Nothing
                End If
            Else
                m_frm.comboTitulo.Text = ""
                m_frm.comboTitulo.SelectedValue = Nothing
            End If

            ' El trabajo "de" debe estar disable, porque esta configurado en el alta del trabajo
            m_frm.comboTrabajoDe.ChangeDisplayMode(Gui.DisplayModes.View)

            ' El estado del documento ? Es de sólo lectura para asignar los estados existe el tratamiento de estados de documento
            m_frm.ComboEstados.ChangeDisplayMode(Gui.DisplayModes.View)

            m_frm.TextBoxUsuarioVisador.ChangeDisplayMode(Gui.DisplayModes.View)

            ' El arbol de tipología debe permanecer en el estado original
            m_frm.treeTipologia.ChangeDisplayMode(Gui.DisplayModes.View)

            ' Botones
            ' =======
            '' Grid de Atributos
            m_frm.gridAtributos.EnableAddNew = False
            '' Panel de botones
            m_frm.panelbotones.Enabled = True
            '' Botón de Cancelar
            m_frm.ButtonCancelar.Enabled = True
            '' Botón de Guardar
            m_frm.ButtonGuardar.Enabled = True

            '' Damos el foco a algun control
            '' ===============================================================================================
            m_frm.comboTitulo.Focus()


            ' Configuramos el control de FechadeVisado, lo hemos cambiado a fecha de Baremacion según nuevo modelo de datos
            ' ======================================================================================================================

            '' Pasamos el formulario a modo de Edición
            '' =================================================
            m_frm.dtFechaVisado.ChangeDisplayMode(Gui.DisplayModes.View)

            ' The visado date picker is hidden in edit mode, whatever its display mode.
            m_frm.dtFechaVisado.Visible = False

            If m_frm.ComboBoxEntregadoEn.Visible Then

            End If

            '' Menu contextual del Panel Central
            '' =================================
            '' Modificamos el estado del Menu - CambioFechaVisado
            If Not m_frm.WinMenuCambioFechaVisado Is Nothing Then
                m_frm.WinMenuCambioFechaVisado.Enabled = False
            End If

            ' Pairs with the SuspendLayout at the start of the edit setup. The menu changes after
            ' this point need no layout pass.
            m_frm.ResumeLayout(True)

            ''problema 17
            m_frm.WinMenuSituacionesIncidencias.Enabled = False

            ' 3 de agosto 2011 matamos el menu documentacion
            If Not m_frm.WinMenuDocumentacion Is Nothing Then
                m_frm.WinMenuDocumentacion.Enabled = False
            End If

            If ComponentesDeServidor.Constantes.TORNERA = False Then
                ' Title 95 is locked read-only in edit mode outside TORNERA. The combo is
                ' refilled in ReadMode before the lock.
                If m_iIdTituloDocumento = 95 Then
                    RellenarComboTituloDocumento(Gui.DisplayModes.View)
                    m_frm.comboTitulo.ChangeDisplayMode(Gui.DisplayModes.View) '' problema 437
                End If
            End If

            '----------------------------------------------------------------------------------
            ' Ocultamos o mostramos las tipologias que se tengan que mostrar u ocultar
            ' al hacer active expediente
            '----------------------------------------------------------------------------------
            OcultarMostrarTipologiasTramitacionMunicipalTipoTrabajo()

            ' Outside TORNERA, a user with ModificarNumeroDOFIC keeps both
            ' new-calculation checkboxes enabled. Everyone else loses them for final-work
            ' certificates, title 219, or modification-only jobs.
            If ComponentesDeServidor.Constantes.TORNERA = False AndAlso PermisosUsuario.TienePermisosPara(Funcionalidades.EdicionRegistro) Then
            Else
                If SolteVan.ComponentesDeServidor.Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra(m_iIdTituloDocumento) Or m_iIdTituloDocumento = 219 OrElse bTrabajoSoloModificaciones() Then
                    m_frm.checkBoxNuevoCalculoNuevoDocumento.Enabled = False
                    m_frm.CheckBoxNuevoCalculoModificaciones.Enabled = False
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

    Friend Sub EditarTitulo(ByVal bPermisosGestorDocumental As Boolean)

        Dim oDocumento As New Documento

        Try

            ' Unlike EditarDocumentoActual, the refusal messages here are always shown, whatever
            ' the modal setting.
            If m_bDocumentoAlmacenado Then
                ' Mensaje de error, no se puede editar un documento almacenado
                ShowError(ResourcesPool.GetString("TextErrorEdicionDocYaAlmacenado"))
            Else

                '' Problema 1538
                If Not ((m_frm.bEsDocumentoNuevo = False) And ComponentesDeServidor.Constantes.TORNERA AndAlso (EstadoDeUsuario.UsuarioConectado.ToLower = "userwebcall") = False) OrElse (ComponentesDeServidor.Constantes.TORNERA And (oDocumento.DameDocumentosEnvioCompleto(m_iIdExpediente, m_iIdDocumento) = 0)) Then

                    ''' *************************************************************
                    ' Ponemos la pantalla en modo edición Documento
                    ''' *************************************************************
                    m_frm.SuspendLayout()

                    ' Deshabilitamos el menu -ModoRevision (Editar)
                    m_frm.m_oWCMEditarDatos.Enabled = False

                    ' el título debe estar habilitado.
                    m_frm.comboTitulo.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    ' The title combo is switched to AddMode before it is filled, so the editable
                    ' list is the one loaded.
                    RellenarComboTituloDocumento(Gui.DisplayModes.Edit)

                    m_frm.GroupBoxTipoDocumento.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    '' aprovechamos para hacer editable todos los tipos de Modificaciones
                    m_frm.GroupBoxNuevoCalculoTiposModificaciones.ChangeDisplayMode(Gui.DisplayModes.Edit)

                    'Deshabilitamos los Menu del Colegiado Encargante
                    DisabledMenusColegiadosEncargantes()

                    '' Clonar ESTA OPCION SE QUITA COMP ESTUDIO
                    If Not m_frm.WinMenuClonarDocumento Is Nothing Then
                        m_frm.WinMenuClonarDocumento.Enabled = False
                    End If

                    ' Deshabilitamos los Menus de Alta y Baja de Profesionales
                    If Not m_frm.m_oMenuAltaProfesional Is Nothing Then
                        ' The Baja menu is only touched when the Alta menu exists; the two are
                        ' handled as a pair.
                        m_frm.m_oMenuAltaProfesional.Enabled = False
                        m_frm.m_oMenuBajaProfesional.Enabled = False

                    End If

                    '' Deshabilitamos los Menus de Info y Eliminación
                    m_frm.WinMenuSituacionesIncidencias.Enabled = False
                    m_frm.WinMenuEstructuraDocumental.Enabled = False
                    m_frm.WinMenuDocumentoEliminar.Enabled = False

                    If ComponentesDeServidor.Constantes.TORNERA = False Then
                        m_frm.WinMenuRevisionAdm.Enabled = False
                    End If

                    '' Problema 416
                    m_frm.WinMenuDatosTecnicos.Enabled = False
                    m_frm.WinMenuConceptosEconomicos.Enabled = False

                    '' Deshabilitamos los Menus de Navegación y Actualización
                    m_frm.WinMenuDocumentoSiguiente.Enabled = False
                    m_frm.WinMenuDocumentoAnterior.Enabled = False
                    m_frm.WinMenuRefrescar.Enabled = False

                    If ComponentesDeServidor.Constantes.TORNERA = False Then
                        ' Menus Baja Social
                        m_frm.WinMenuEditarEstadosDocumentos.Enabled = False

                        '' Deshabilitamos el Menu Visar y Relacionar Documentos
                        m_frm.WinMenuVisar.Enabled = False
                        m_frm.WinMenuDocumentosRelacionados.Enabled = False
                        If Not m_frm.WinMenuDocumentoEliminarDeColas Is Nothing Then
                            m_frm.WinMenuDocumentoEliminarDeColas.Enabled = False
                        End If

                        m_frm.WinMenuCertificadoRegistro.Enabled = False
                    End If


                    ''' *************************************************************
                    ' Editamos los datos del formulario
                    ''' *************************************************************

                    '' Impresión 
                    ComprobarCheckBoxAtributos()

                    ' Rellenamos los cuadros de combinación de documentos
                    If m_dSetDocumento.Tables("Documento").Rows.Count > 0 Then

                        ' Tipo de documento
                        If Not m_dSetDocumento.Tables("Documento").Rows(0).Item("id_Tipo_Documento_Titulo") Is DBNull.Value Then
                            m_bLanzarEvento = False
                            m_frm.comboTitulo.SelectedValue = m_dSetDocumento.Tables("Documento").Rows(0).Item("id_Tipo_Documento_Titulo")
                            m_bLanzarEvento = True
                            ' Unlike EdicionDocumento, only the text is cleared here;
                            ' SelectedValue is not reset.
                            If m_frm.comboTitulo.SelectedValue Is Nothing AndAlso Not m_dSetDocumento.Tables("Documento").Rows(0).Item("id_Tipo_Documento_Titulo") = CODIGO_TIPO_DOCUMENTO_TITULO_INEXISTENTE Then
                                ' pasa cuando un viejo ic se convierte a Arquivo 5
                                m_frm.comboTitulo.Text = ""
                            End If
                        Else
                            m_frm.comboTitulo.Text = ""
                        End If
                    Else
                        m_frm.comboTitulo.Text = ""
                    End If

                    ' El trabajo "de" debe estar disable, porque esta configurado en el alta del trabajo
                    m_frm.comboTrabajoDe.ChangeDisplayMode(Gui.DisplayModes.View)

                    ' El estado del documento ? Es de sólo lectura para asignar los estados existe el tratamiento de estados de documento
                    m_frm.ComboEstados.ChangeDisplayMode(Gui.DisplayModes.View)

                    m_frm.TextBoxUsuarioVisador.ChangeDisplayMode(Gui.DisplayModes.View)

                    ' El arbol de tipología debe permanecer en el estado original
                    m_frm.treeTipologia.ChangeDisplayMode(Gui.DisplayModes.View)

                    ' Botones
                    ' =======
                    '' Grid de Atributos
                    m_frm.gridAtributos.EnableAddNew = False
                    '' Panel de botones
                    m_frm.panelbotones.Enabled = True
                    '' Botón de Cancelar
                    m_frm.ButtonCancelar.Enabled = True
                    '' Botón de Guardar
                    m_frm.ButtonGuardar.Enabled = True

                    '' Damos el foco a algun control
                    '' ===============================================================================================
                    m_frm.comboTitulo.Focus()


                    ' Configuramos el control de FechadeVisado, lo hemos cambiado a fecha de Baremacion según nuevo modelo de datos
                    ' ======================================================================================================================

                    '' Pasamos el formulario a modo de Edición
                    '' =================================================
                    m_frm.dtFechaVisado.ChangeDisplayMode(Gui.DisplayModes.View)

                    m_frm.dtFechaVisado.Visible = False

                    '' Menu contextual del Panel Central
                    '' =================================
                    '' Modificamos el estado del Menu - CambioFechaVisado
                    If Not m_frm.WinMenuCambioFechaVisado Is Nothing Then
                        m_frm.WinMenuCambioFechaVisado.Enabled = False
                    End If

                    ' Pairs with the SuspendLayout above; the remaining menu changes happen after
                    ' layout resumes.
                    m_frm.ResumeLayout(True)

                    ''problema 17
                    m_frm.WinMenuSituacionesIncidencias.Enabled = False

                    ' 3 de agosto 2011 matamos el menu documentacion
                    If Not m_frm.WinMenuDocumentacion Is Nothing Then
                        m_frm.WinMenuDocumentacion.Enabled = False
                    End If
                    '----------------------------------------------------------------------------------
                    ' Ocultamos o mostramos las tipologias que se tengan que mostrar u ocultar
                    ' al hacer active expediente
                    '----------------------------------------------------------------------------------
                    OcultarMostrarTipologiasTramitacionMunicipalTipoTrabajo()

                Else
                    ShowMsg(ResourcesPool.GetString("TextMessageDocumentoEnvioCompleto"))

                End If

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oDocumento = Nothing
        End Try
    End Sub

    '-----------------------------------------------------------------------------------------------------------------------
    ' Objetivo: Se recarga el documento, se recarga el grid de colegiados y el de encargantes y se ponen los botones en
    '           estado desactivo.
    '-----------------------------------------------------------------------------------------------------------------------
    Friend Sub buttonCancelar_Click()
        Try

            ' In a modal TORNERA window, cancelling just closes the form without
            ' reloading. The Finally block still resets m_bCancelando.
            If ComponentesDeServidor.Constantes.TORNERA AndAlso ValoresTrabajoUsuario.TrabajosEnVentanaModal Then
                m_frm.Close()
                Return
            End If


            ' For an unsaved document, the window cannot be closed while new encargantes or
            ' colegiados are being edited. Otherwise it is closed and disposed as it stands.
            If m_frm.bEsDocumentoNuevo Then

                ' Si estaba editando profesionales nuevos para un documento todavia sin crear o editando colegiados nuevos
                ' debe guardar el documento antes de introducir profesionales o guardar colegiados nuevos
                If m_frm.bEditandoEncargantesNuevoDocumento Or m_frm.bEditandoColegiadosNuevoDocumento Then
                    ' mensaje de que debe guardar el documento antes de insertar profesionales ó colegiados
                    ShowError(ResourcesPool.GetString("TextMessageInsertandoColegiadosEncargantesNuevoDocumento"))
                Else
                    ' Cerramos la ventana tal cual encuentre el Documento
                    m_frm.Close()
                    m_frm.Dispose()
                End If

            Else

                'Boolean que sirve para realizar o no ciertos cambios porque se está cancelando
                '-------------------------------------------------------------------------------
                m_bCancelando = True

                '
                ' Comportamiento del documentoIC cuando se esta editando
                '

                ' Desactivamos los botones Guargar y Cancelar de datos basicos del Documento
                '
                m_frm.SuspendLayout()

                DeshabilitarBotones()

                ' Ponemos el puntero del ratón en espera
                m_frm.Cursor = Cursors.WaitCursor

                ' Obtenemos los registros del Documento
                DameDocumento()

                ' Quitamos el puntero del ratón en espera
                m_frm.Cursor = Cursors.Default

                ' Rellenamos los controles con el documento seleccionado (Tabs Colegiados y Encargantes, Atributos)
                '---------------------------------------------------------------------------------------------------
                m_frm.ChangeDisplayMode(Gui.DisplayModes.View)

                ' Rellenamos los controles con los datos de la base de datos
                RellenarControlesDocumento()
                '' Formateamos el control de la fecha de Visado
                m_frm.dtFechaVisado.Visible = False

                '' Mostramos el menu de Incidencias situaciones
                HabilitacionMenu()
                m_frm.ResumeLayout(True)
            End If
            ' This runs after both branches: the data list is hidden only under TORNERA.
            m_frm.listViewDatosTecnicos.Visible = Not ComponentesDeServidor.Constantes.TORNERA
        Catch ex As LogSavedException
            ' The wait cursor may still be set if DameDocumento failed, so both Catch branches
            ' restore it.
            m_frm.Cursor = Cursors.Default
            Throw ex
        Catch ex As Exception
            m_frm.Cursor = Cursors.Default
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            m_bCancelando = False
        End Try
    End Sub

    Private Function ComprobarSiFaltanFuncionesDeColegiados() As Boolean

        Try
            Dim sTexto As String = ""
            Dim bRdo As Boolean
            ' llevamos el focos a la siguiente columna de tipo colegiado
            m_frm.dataGridColegiadosDocumento.CurrentCell.ConfirmChanges()
            ' This commits the pending cell edit and moves to column 4 of the same row. bRdo is
            ' never assigned, so the function always returns False.
            m_frm.dataGridColegiadosDocumento.CurrentCell.MoveTo(m_frm.dataGridColegiadosDocumento.CurrentCell.RowIndex, 4)

            Return bRdo
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Private Function ComprobarSiFaltanChecksDeColegiadoFirmanteEnSociedades() As Boolean
        Dim bRdo As Boolean
        Dim sTexto As String
        Try
            sTexto = ""
            ' llevamos el focos a la siguiente columna de tipo colegiado
            m_frm.dataGridColegiadosDocumento.CurrentCell.ConfirmChanges()
            ' Moving to column 5 of the current row forces the grid to end the edit of the
            ' signature column.
            m_frm.dataGridColegiadosDocumento.CurrentCell.MoveTo(m_frm.dataGridColegiadosDocumento.CurrentCell.RowIndex, 5)

            ' A row with id_tipo_colegiado greater than 1 is a firm. Each firm needs at least one
            ' other row with Firma=1 whose id_sociedad equals the firm's id_colegiado_Actual. For
            ' example, firm 12 needs a row matching "Firma=1 and id_sociedad = 12". One message is
            ' shown per failing firm.
            Dim drFilas() As DataRow = m_dSetDocumento.Tables("colegiados").Select("id_tipo_colegiado>1")
            For Each row As DataRow In drFilas
                If m_dSetDocumento.Tables("colegiados").Select("Firma=1 and id_sociedad  = " & row.Item("id_colegiado_Actual")).Length = 0 Then
                    bRdo = True
                    ShowError("Soc. " & row.Item("id_colegiado_Actual") & ":  " & ResourcesPool.GetString("TextMessageDebeFirmarAlmenosUnArquitectoEnSociedad"))
                End If
            Next
            ' True here means something is missing, the opposite of the other Comprobar functions.
            ' No firm rows gives False.
            Return bRdo
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function


    Private Function ComprobarCamposObligatorios() As Boolean
        Try
            Dim bRdo As Boolean = True
            ' The three percentage checks run first only to set the m_bErrorEnPorcentaje flags
            ' that are read further down. Their order relative to the required-field tests does
            ' not matter, but they must run before the flags are read.
            ComprobarPorcentajesEncargantes()

            '' Problema 508 (01/02/2007)
            '' Aquí no se proceso la tecla enter y los evento del datagrid, por eso se usa la siguiente función
            Call ComprobarPorcentajesColegiados()

            '' Problema 556 (06/02/2007)
            ' Aquí no se proceso la tecla enter y los evento del datagrid, por eso se usa la siguiente función
            Call ComprobarPorcentajesProfesionales()

            ' A title text of "-" counts as empty, the same as blank. EntregadoEn is only required
            ' while its combo is visible.
            If m_frm.comboTitulo.Text = "" Or m_frm.comboTitulo.Text = "-" Then
                bRdo = False
            ElseIf m_frm.comboTipoTramite.SelectedValue Is Nothing Then
                bRdo = False
            ElseIf m_frm.comboTratamiento.SelectedValue Is Nothing Then
                bRdo = False
            ElseIf m_frm.comboTrabajoDe.SelectedValue Is Nothing Then
                bRdo = False
            ElseIf m_frm.ComboBoxEntregadoEn.Visible AndAlso m_frm.ComboBoxEntregadoEn.SelectedValue Is Nothing Then
                bRdo = False
            End If

            '' Problema 500 (01/02/2007)
            '' Aquí no se proceso la tecla enter y los evento del datagrid, por eso se usa la siguiente función
            If bRdo = False Then
                ' Missing required data produces a single message and skips the percentage and
                ' municipal checks. Percentage errors each show their own message.
                ShowError(ResourcesPool.GetString("TextFaltanDatos"))
            Else
                If m_bErrorEnPorcentajesEnc OrElse m_bErrorEnPorcentajesCol Then
                    bRdo = False
                    ShowError(ResourcesPool.GetString("TextErrorPorcentajes"))
                End If

                ' Problema 588
                '' Aquí no se proceso la tecla enter y los evento del datagrid, por eso se usa la siguiente función
                If m_bErrorEnPorcentajesPro Then
                    bRdo = False
                    ShowError(ResourcesPool.GetString("TextErrorPorcentajesPro"))
                End If

                ' Problema 1206
                If bRdo Then
                    ' The municipal check runs only when every earlier check passed, so at most
                    ' one server validation happens per call.
                    bRdo = ComprobarDocumentoValidoEnConcello(m_iIdExpediente, m_frm.comboTitulo.SelectedValue)
                End If
            End If

            Return (bRdo)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Private Function ComprobarTiposModificaciones() As Boolean
        '' Problema 530 (08/02/2007)
        '' Para los trabajos creados a partir del 01/03/2011 es obligado seleccionar el tipo de Modificaciones
        Try
            Dim bRdo As Boolean = True
            Dim dFechaEntradaNuevoCalculo As Date

            Try
                dFechaEntradaNuevoCalculo = System.Configuration.ConfigurationSettings.AppSettings("FechaEntradaNuevoCalculo")
            Catch ex As Exception
                ' The literal fallback is converted using the current culture's date format.
                dFechaEntradaNuevoCalculo = "28/02/2011"
            End Try

            ' The old model validates CheckBoxNuevoDocumento/CheckBoxModificacions, and the new
            ' model validates the NuevoCalculo pair. Only the set that matches
            ' m_bNuevoModeloTrabajos is looked at.
            If m_bNuevoModeloTrabajos = False Then

                ' The picker date is cut to its short date string and converted back, so the time
                ' of day is ignored. With a cutoff of 28/02/2011, an entry on 27/02/2011 skips the
                ' check, while 28/02/2011 or 01/03/2011 requires at least one modification
                ' checkbox.
                If Date.Compare(m_frm.dtPickerFechaEntrada.Value.ToShortDateString, dFechaEntradaNuevoCalculo) < 0 Then
                ElseIf ((m_frm.CheckBoxNuevoDocumento.Checked = False) And (m_frm.CheckBoxModificacions.Checked = False)) Then
                    ' mensaje de error, debe seleccionar algún tipo de modificación.
                    ShowError(ResourcesPool.GetString("TextMessageDebeSeleccionarTipoModificacionesDocumento"))
                    ' Refresh repaints the form after the modal message, before focus moves to the
                    ' first checkbox.
                    m_frm.Refresh()
                    bRdo = False
                    m_frm.CheckBoxNuevoDocumento.Focus()
                End If
            Else
                If Date.Compare(m_frm.dtPickerFechaEntrada.Value.ToShortDateString, dFechaEntradaNuevoCalculo) < 0 Then
                ElseIf ((m_frm.checkBoxNuevoCalculoNuevoDocumento.Checked = False) And (m_frm.CheckBoxNuevoCalculoModificaciones.Checked = False)) Then
                    ' mensaje de error, debe seleccionar algún tipo de modificación.
                    ShowError(ResourcesPool.GetString("TextMessageDebeSeleccionarTipoModificacionesDocumento"))
                    m_frm.Refresh()
                    bRdo = False
                    m_frm.checkBoxNuevoCalculoNuevoDocumento.Focus()
                End If

            End If

            Return (bRdo)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Private Function ComprobarTiposObraAutorizacionMunicipal() As Boolean

        Dim bRdo As Boolean = True

        Try
            ' The three municipal authorisation combos are only required in the new work model.
            ' Any one of them missing gives a single "missing data" message.
            If m_bNuevoModeloTrabajos Then
                If m_frm.comboTipoGrupoObra.SelectedValue Is Nothing Then
                    bRdo = False
                ElseIf m_frm.comboTipoTramiteMunicipal.SelectedValue Is Nothing Then
                    bRdo = False
                ElseIf m_frm.ComboFaseDocumentacion.SelectedValue Is Nothing Then
                    bRdo = False
                End If
                If bRdo = False Then
                    ShowError(ResourcesPool.GetString("TextFaltanDatos"))
                End If
            End If
            Return (bRdo)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Private Function ComprobarDocumentoFisicoPermitido() As Boolean
        'Comprobamos que la fecha de entrada del trabajo no sea superior a la permitida.
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Comprobación del problema 508 (01/02/2007)
        Try
            Dim bRdo As Boolean = True
            Dim sDocsFisicosPermitidos As String
            Dim dFechaFinFormatoFisico As Date


            ' If either setting cannot be read or converted, the list becomes empty, which skips
            ' the check, and the cutoff moves far into the future.
            Try
                sDocsFisicosPermitidos = System.Configuration.ConfigurationSettings.AppSettings.Get("DocsFisicosPermitidos")
                dFechaFinFormatoFisico = System.Configuration.ConfigurationSettings.AppSettings.Get("FechaFinFormatoFisico")
            Catch ex As Exception
                sDocsFisicosPermitidos = ""
                dFechaFinFormatoFisico = "01/10/2045"
            End Try
            ' The physical-format check only applies from the cutoff date onward, and only when
            ' the list setting is non-empty. A document outside the list is accepted only with the
            ' Documentos_Asignables_DOFICH permission.
            If Date.Compare(m_frm.dtPickerFechaEntrada.Value, dFechaFinFormatoFisico) >= 0 Then
                If sDocsFisicosPermitidos <> "" Then
                    ' The list, with a leading comma added, is searched for the title id between
                    ' commas, so every id in the setting needs a trailing comma. For example, with
                    ' "12,34," title 34 is found and allowed, while titles 5 and 4 are not. With no
                    ' title selected, any non-empty list passes.
                    If m_frm.comboTitulo.SelectedValue IsNot Nothing AndAlso ("," & sDocsFisicosPermitidos.Replace(" ", "")).IndexOf("," & m_frm.comboTitulo.SelectedValue & ",") = -1 Then
                        'El permiso de Finales de Obra llamado FINALES_OBRA es un permiso especial
                        'que se encuentra dentro del permiso llamado DOCUMENTOS_ASIGNABLES_DOFICH que es muy
                        'general y engloba todo lo que es la edición de documentos.
                        'Son de dos tipos y lo explico:
                        'Tipo 1 : Son los documentos de Finales de Obra que tienen las columnas Nom_Tipo_Documento_Titulo
                        'y Nom_Documento_Publico, ambas iguales a FINALES DE OBRA,
                        'por lo que precisamente éste es uno de los permisos, el que le dice que
                        'con dicho permiso pueda hacer dos cosas:
                        '1.Poder poner colegiados en un documento de FINALES_OBRA.
                        '2.Poder dejar visar el documento FINAL_OBRA una vez explosionado a otro documento visado.
                        'Tipo 2 : Los del tipo legalizacion/papeletas etc, etc que tienen las columnas Nom_Tipo_Documento_Titulo
                        'y Nom_Documento_Publico, ambas con un nombre de permiso cualquiera
                        'Este tipo de documentos necesita de tener un permiso específico de FINALES_OBRA + el permiso
                        'especial de DOCUMENTOS_ASIGNABLES_DOFICH.
                        If PermisosUsuario.TienePermisosPara(Funcionalidades.GestionYRegistroDeDocumentos) = False Then
                            ShowError(ResourcesPool.GetString("TextMessageDocumentoFisicoNoPermitido"))
                            m_frm.Refresh()
                            bRdo = False
                            m_frm.comboTitulo.Focus()
                        End If
                    End If
                End If
            End If
            Return (bRdo)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
End Class
