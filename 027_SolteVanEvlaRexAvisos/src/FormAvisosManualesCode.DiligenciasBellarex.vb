' Event handlers for the manual notices form. One handler empties the pending-queue grid and the
' history list. A family of generators each create one notice series on the electronic-office
' channel. Every generator does nothing while the entity combo text is blank. Otherwise it loads
' the series' templates with CargarTablaDeTipos and resolves a template id: positive when one is
' chosen, -1 when none exist, -2 when the user cancels. Some generators also ask for a receiving
' body. Before calling GestorAvisos.GeneraAvisoCanal and then Refrescar, the generator replaces
' the shared m_dSetAvisosPendientes and m_dSetAvisosHistorico with empty DataSets. Failures not
' already logged are sent to the remote log and rethrown as LogSavedException.
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.ServiceComponents
Imports Generic.UtilityForms
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.InformesEImpresion
Imports Gui.Forms

'************************************************************************
' Class:  FormAvisosManualesCode
' Before:    ---
' After:    ---
' Invariant:    Clase que gestiona los eventos de la forma FormAvisosManuales
'************************************************************************
Partial Public Class FormAvisosManualesCode

#Region " Atributos Privados "

#End Region

#Region " Metodos Privados "
    '************************************************************************
    ' Method:   LimpiarDataSets()
    ' Before:   ---
    ' After:    ---
    ' Invariant:    Método que limpia los dataset de avisos
    '************************************************************************
    Friend Sub LimpiarDataSets()
        ' A table is cleared only when its dataset exists, has at least one table and that table
        ' has rows. The guard keeps Tables(0) from being read on a null or table-less dataset.
        Try
            'Limpiar tabla virtual de cola
            If Not m_dSetAvisosPendientes Is Nothing AndAlso m_dSetAvisosPendientes.Tables.Count > 0 AndAlso _
                m_dSetAvisosPendientes.Tables(0).Rows.Count > 0 Then

                ' Rows are cleared in place on the shared dataset. The grid is rebound to a Copy
                ' of the now-empty table, so the grid holds its own table and needs this rebind to
                ' show the empty state.
                m_dSetAvisosPendientes.Tables(0).Rows.Clear()
                m_frmMeFormAvisosManuales.GridColaAvisos.Bind(m_dSetAvisosPendientes.Tables(0).Copy)
                ' The grid configuration runs after Bind, so it applies to the table just bound.
                ' When the guard skips the clear, it is not reapplied.
                ConfiguracionGridCola()
            End If
            ' Refresh sits outside the guard, so the grid repaints even when nothing was cleared.
            m_frmMeFormAvisosManuales.GridColaAvisos.Refresh()


            'Limpiar tabla de historico
            If Not m_dSetAvisosHistorico Is Nothing AndAlso m_dSetAvisosHistorico.Tables.Count > 0 AndAlso _
                m_dSetAvisosHistorico.Tables(0).Rows.Count > 0 Then

                ' Same pattern as the queue: clear the shared history table, then rebind the list
                ' to an empty copy.
                m_dSetAvisosHistorico.Tables(0).Rows.Clear()
                m_frmMeFormAvisosManuales.ListViewHistorico.Bind(m_dSetAvisosHistorico.Tables(0).Copy)
                ' The list configuration is reapplied after rebinding, mirroring
                ' ConfiguracionGridCola for the grid.
                ConfiguracionListViewHistorico()

            End If
            ' After this repaint, iEntidadSeleccionada is set to 0, so a key belonging to a
            ' cleared row is not carried forward.
            m_frmMeFormAvisosManuales.ListViewHistorico.Refresh()

            'Actualizamos la clave primaria de la fila seleccionado
            iEntidadSeleccionada = 0

        Catch oLogSavedEx As LogSavedException
            ' An exception that is already logged is rethrown unchanged, so it is not written to
            ' the log a second time.
            Throw oLogSavedEx
        Catch oEx As Exception
            ' Any other exception is sent to the remote log first. The caller then receives a
            ' fresh LogSavedException, and the original detail exists only in the log.
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException
        End Try


    End Sub

#End Region

#Region " Metodos Privados, para Crear Avisos "
    '************************************************************************
    ' Method:   GenerarPreparado
    ' Before:   ---
    ' After:    ---
    ' Invariant:    Método que crear el Generador de Avisos de tipo Preparado
    '************************************************************************
    Friend Sub GenerarPreparado()
        ' Declared outside the Try so the Finally block can reach it. It stays Nothing unless a
        ' positive template id is reached.
        Dim oGestor As SolteVan.ComponentesDeServidor.Avisos.GestorAvisos

        Try
            Dim oDatSetPlantillas As New System.Data.DataSet
            Dim nIdPlantilla As Integer
            Dim sEntidad As String

            ' With blank or whitespace-only entity text, the method returns without loading
            ' templates or showing any message.
            If Not (m_frmMeFormAvisosManuales.comboEntidad.Text.Trim = "") Then

                ' Templates for the PREPARADO series are loaded. The other arguments are the same
                ' in every generator in this file. Only the series value differs.
                oDatSetPlantillas = CargarTablaDeTipos(2, SolteVan.ComponentesDeServidor.Constantes.ETipoSerie.PREPARADO, 3, 2)

                ' The template dialog is built before the row count is known. It is used only when
                ' there are two or more templates, but it is disposed in every path.
                Dim frmDlgTiposAviso As New FormTipoPlantilla(oDatSetPlantillas)

                frmDlgTiposAviso.StartPosition = FormStartPosition.CenterParent
                frmDlgTiposAviso.ApplyStyle(SolteVan.EvlaRex.Constantes.oEstilo)
                frmDlgTiposAviso.ChangeLanguage(ResourcesPool.Manager)

                ' Template resolution works like this. Two or more rows show the dialog: OK
                ' returns its iPlantilla, and cancel gives -2. Exactly one row uses that row's
                ' first column. Zero rows give -1. Example: three templates and the user cancels
                ' gives -2, so no notice is created and no message is shown.
                If oDatSetPlantillas.Tables(0).Rows.Count > 1 Then
                    If frmDlgTiposAviso.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        nIdPlantilla = frmDlgTiposAviso.iPlantilla
                    Else
                        nIdPlantilla = -2
                    End If
                ElseIf oDatSetPlantillas.Tables(0).Rows.Count = 1 Then
                    ' The single template's id is taken from column 0. If that value cannot be
                    ' converted, the resulting exception goes to the general catch and comes back
                    ' as LogSavedException.
                    nIdPlantilla = CInt(oDatSetPlantillas.Tables(0).Rows(0)(0))
                ElseIf (oDatSetPlantillas.Tables(0).Rows.Count = 0) Then
                    nIdPlantilla = -1
                End If
                frmDlgTiposAviso.Dispose()


                ' Only a positive id creates a notice. Both -1 and -2 fall to the Else branch.
                If nIdPlantilla > 0 Then

                    ' Both shared datasets are replaced by new empty DataSets before
                    ' GeneraAvisoCanal runs. The old contents are therefore dropped even if the
                    ' generation call throws.
                    oGestor = New SolteVan.ComponentesDeServidor.Avisos.GestorAvisos
                    m_dSetAvisosPendientes = New DataSet
                    m_dSetAvisosHistorico = New DataSet

                    sEntidad = m_frmMeFormAvisosManuales.comboEntidad.Text.Trim
                    ' The recipient is the class field iEntidad, not the combo text. This call
                    ' passes no boolean argument, unlike the diligence generators below.
                    oGestor.GeneraAvisoCanal(iEntidad, _
                                             m_frmMeFormAvisosManuales.Id_Expediente, _
                                             m_frmMeFormAvisosManuales.Id_Documento, _
                                             SolteVan.ComponentesDeServidor.Constantes.ETipoCanal.SEDE_ELECTRONICA, _
                                             SolteVan.ComponentesDeServidor.Constantes.ETipoFormatoAviso.PLANTILLA_PREDEFINIDA, _
                                             SolteVan.ComponentesDeServidor.Constantes.ETipoSerie.PREPARADO, _
                                             nIdPlantilla, _
                                            EstadoDeUsuario.UsuarioConectado)

                    ' Refrescar is called only after GeneraAvisoCanal returns without throwing.
                    Refrescar()

                Else
                    ' Only -1 (no template exists) produces the localized message. A cancelled
                    ' choice (-2) ends silently.
                    If nIdPlantilla = -1 Then 'Ninguna Plantilla --> Error
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNoEstaDisponibleEsteTipoDeAviso"))
                    End If
                End If

            End If

        Catch oEx As BusinessException
            ' A BusinessException passes through untouched and unlogged, so the caller can handle
            ' the business message itself.
            Throw oEx
        Catch oLogSavedEx As LogSavedException
            Throw oLogSavedEx
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException
        Finally
            ' Only the reference is cleared here. GestorAvisos is not disposed.
            If Not oGestor Is Nothing Then
                oGestor = Nothing
            End If
        End Try

    End Sub

    '************************************************************************
    ' Method:   GenerarAvisoDiligenciaBELLAREX
    ' Before:   ---
    ' After:    ---
    ' Invariant:    Método que crear el Generador de Avisos de tipo Diligencia Informativa de aceptación de notificación
    ' del Bellarex
    '************************************************************************
    Friend Sub GenerarAvisoDiligenciaBELLAREX()
        ' Same lifetime rule as in GenerarPreparado: the variable is assigned only when a positive
        ' template id survives both dialogs.
        Dim oGestor As SolteVan.ComponentesDeServidor.Avisos.GestorAvisos

        Try
            Dim oDatSetPlantillas As New System.Data.DataSet
            Dim nIdPlantilla As Integer
            Dim sEntidad As String
            Dim nOrganismoSeleccionado As Integer

            If Not (m_frmMeFormAvisosManuales.comboEntidad.Text.Trim = "") Then

                ' Templates are loaded for the DILIGENCIA series.
                oDatSetPlantillas = CargarTablaDeTipos(2, SolteVan.ComponentesDeServidor.Constantes.ETipoSerie.DILIGENCIA, 3, 2)

                Dim frmDlgTiposAviso As New FormTipoPlantilla(oDatSetPlantillas)

                frmDlgTiposAviso.StartPosition = FormStartPosition.CenterParent
                frmDlgTiposAviso.ApplyStyle(SolteVan.EvlaRex.Constantes.oEstilo)
                frmDlgTiposAviso.ChangeLanguage(ResourcesPool.Manager)

                ' Template resolution is identical to GenerarPreparado: a dialog for two or more
                ' rows, the single row's id for one row, -1 for none, and -2 on cancel.
                If oDatSetPlantillas.Tables(0).Rows.Count > 1 Then
                    If frmDlgTiposAviso.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        nIdPlantilla = frmDlgTiposAviso.iPlantilla
                    Else
                        nIdPlantilla = -2
                    End If
                ElseIf oDatSetPlantillas.Tables(0).Rows.Count = 1 Then
                    nIdPlantilla = CInt(oDatSetPlantillas.Tables(0).Rows(0)(0))
                ElseIf (oDatSetPlantillas.Tables(0).Rows.Count = 0) Then
                    nIdPlantilla = -1
                End If

                ' The bodies offered are the organismos of type ICP, shown under the BELLAREX
                ' captions. This dialog opens whatever the template outcome above, including
                ' when the user cancelled the template choice or no template exists.
                Dim oEntidades As New SolteVan.ComponentesDeServidor.Entidad
                ' The body list is the dataset returned by Entidad.dSetGetOrganismosSegunTipo for
                ' TiposOrganismos.ICP. The selection dialog is built directly from it.
                Dim frmDlgComboSeleccion As New FormComboSeleccion(oEntidades.dSetGetOrganismosSegunTipo(SolteVan.ComponentesDeServidor.Constantes.TiposOrganismos.ICP))
                ' The captions are literal strings, not ResourcesPool lookups. This dialog also
                ' gets no ApplyStyle or ChangeLanguage call, unlike the template dialog.
                frmDlgComboSeleccion.TituloForm = "Selección BELLAREX"
                frmDlgComboSeleccion.TituloLabel = "BELLAREX"
                ' The body choice can veto generation. Cancelling turns a valid template id into
                ' -2, but leaves -1 alone so the missing-template message still appears. Example:
                ' the only template has id 7 and the user cancels the body dialog, so the id
                ' becomes -2 and nothing happens.
                If frmDlgComboSeleccion.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    nOrganismoSeleccionado = frmDlgComboSeleccion.iValorSeleccionado
                    ' The owning form is repainted after the selection dialog closes, before any
                    ' generation happens.
                    m_frmMeFormAvisosManuales.Refresh()
                ElseIf nIdPlantilla > 0 Then
                    nIdPlantilla = -2
                End If
                ' The selection dialog is closed and disposed. The template dialog is disposed
                ' next, after the body dialog rather than right after template resolution.
                frmDlgComboSeleccion.Close()
                frmDlgComboSeleccion.Dispose()
                frmDlgTiposAviso.Dispose()

                ' Reaching this point with a positive id implies the body dialog returned OK, so
                ' nOrganismoSeleccionado holds the chosen value.
                If nIdPlantilla > 0 Then

                    oGestor = New SolteVan.ComponentesDeServidor.Avisos.GestorAvisos
                    ' As in the other generators, the shared datasets are emptied before the call,
                    ' whatever its outcome.
                    m_dSetAvisosPendientes = New DataSet
                    m_dSetAvisosHistorico = New DataSet

                    sEntidad = m_frmMeFormAvisosManuales.comboEntidad.Text.Trim
                    ' The recipient is the body chosen in the dialog, not iEntidad. A True flag is
                    ' passed before the user-state argument.
                    oGestor.GeneraAvisoCanal(nOrganismoSeleccionado, _
                                     m_frmMeFormAvisosManuales.Id_Expediente, _
                                     m_frmMeFormAvisosManuales.Id_Documento, _
                                     SolteVan.ComponentesDeServidor.Constantes.ETipoCanal.SEDE_ELECTRONICA, _
                                     SolteVan.ComponentesDeServidor.Constantes.ETipoFormatoAviso.PLANTILLA_PREDEFINIDA, _
                                     SolteVan.ComponentesDeServidor.Constantes.ETipoSerie.DILIGENCIA, _
                                     nIdPlantilla, _
                                     True, _
                                    EstadoDeUsuario.UsuarioConectado)

                    ' The views are refreshed after a successful generation.
                    Refrescar()

                Else
                    ' The message appears only when the series has no templates. Cancelling either
                    ' dialog ends silently.
                    If nIdPlantilla = -1 Then 'Ninguna Plantilla --> Error
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNoEstaDisponibleEsteTipoDeAviso"))
                    End If
                End If

            End If

        Catch oEx As BusinessException
            ' A business error is rethrown as is and left unlogged.
            Throw oEx
        Catch oLogSavedEx As LogSavedException
            Throw oLogSavedEx
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            ' Unexpected errors are logged remotely, and the caller receives only a
            ' LogSavedException.
            Throw New LogSavedException
        Finally
            If Not oGestor Is Nothing Then
                ' The manager reference is released, with no dispose call.
                oGestor = Nothing
            End If
        End Try

    End Sub

    '************************************************************************
    ' Method:   GenerarAvisoDiligenciaConformeBELLAREX
    ' Before:   ---
    ' After:    ---
    ' Invariant:    Método que crear el Generador de Avisos de tipo Notificación conforme del BELLAREX
    '************************************************************************
    Friend Sub GenerarAvisoDiligenciaConformeBELLAREX()
        ' Same flow as GenerarAvisoDiligenciaBELLAREX, including the body dialog, for the
        ' DILIGENCIA_DOC_CONFORME series.
        Dim oGestor As SolteVan.ComponentesDeServidor.Avisos.GestorAvisos

        ' The Try covers both dialogs and the generation call. An error while loading the ICP body
        ' list therefore also goes through the logging catch.
        Try
            Dim oDatSetPlantillas As New System.Data.DataSet
            Dim nIdPlantilla As Integer
            Dim sEntidad As String
            Dim nOrganismoSeleccionado As Integer

            If Not (m_frmMeFormAvisosManuales.comboEntidad.Text.Trim = "") Then

                ' Templates are loaded for the DILIGENCIA_DOC_CONFORME series.
                oDatSetPlantillas = CargarTablaDeTipos(2, SolteVan.ComponentesDeServidor.Constantes.ETipoSerie.DILIGENCIA_DOC_CONFORME, 3, 2)

                Dim frmDlgTiposAviso As New FormTipoPlantilla(oDatSetPlantillas)

                frmDlgTiposAviso.StartPosition = FormStartPosition.CenterParent
                frmDlgTiposAviso.ApplyStyle(SolteVan.EvlaRex.Constantes.oEstilo)
                frmDlgTiposAviso.ChangeLanguage(ResourcesPool.Manager)

                ' Template resolution is the same three-way count check as in the other
                ' generators.
                If oDatSetPlantillas.Tables(0).Rows.Count > 1 Then
                    If frmDlgTiposAviso.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        nIdPlantilla = frmDlgTiposAviso.iPlantilla
                    Else
                        nIdPlantilla = -2
                    End If
                ElseIf oDatSetPlantillas.Tables(0).Rows.Count = 1 Then
                    nIdPlantilla = CInt(oDatSetPlantillas.Tables(0).Rows(0)(0))
                ElseIf (oDatSetPlantillas.Tables(0).Rows.Count = 0) Then
                    nIdPlantilla = -1
                End If

                ' The body list again comes from the ICP organismo type, with the same fixed
                ' captions.
                Dim oEntidades As New SolteVan.ComponentesDeServidor.Entidad
                Dim frmDlgComboSeleccion As New FormComboSeleccion(oEntidades.dSetGetOrganismosSegunTipo(SolteVan.ComponentesDeServidor.Constantes.TiposOrganismos.ICP))
                frmDlgComboSeleccion.TituloForm = "Selección BELLAREX"
                frmDlgComboSeleccion.TituloLabel = "BELLAREX"
                ' Cancelling the body choice downgrades a positive template id to -2 and leaves -1
                ' unchanged.
                If frmDlgComboSeleccion.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    nOrganismoSeleccionado = frmDlgComboSeleccion.iValorSeleccionado
                    m_frmMeFormAvisosManuales.Refresh()
                ElseIf nIdPlantilla > 0 Then
                    nIdPlantilla = -2
                End If
                frmDlgComboSeleccion.Close()
                frmDlgComboSeleccion.Dispose()
                ' The template dialog is disposed only after the body dialog has been closed and
                ' disposed.
                frmDlgTiposAviso.Dispose()

                ' Generation needs both a positive template id and a confirmed body.
                If nIdPlantilla > 0 Then

                    oGestor = New SolteVan.ComponentesDeServidor.Avisos.GestorAvisos
                    ' The shared pending and history datasets are replaced before the server call.
                    m_dSetAvisosPendientes = New DataSet
                    m_dSetAvisosHistorico = New DataSet

                    sEntidad = m_frmMeFormAvisosManuales.comboEntidad.Text.Trim
                    ' The chosen body is the recipient, the series is DILIGENCIA_DOC_CONFORME, and
                    ' the extra flag is True.
                    oGestor.GeneraAvisoCanal(nOrganismoSeleccionado, _
                                     m_frmMeFormAvisosManuales.Id_Expediente, _
                                     m_frmMeFormAvisosManuales.Id_Documento, _
                                     SolteVan.ComponentesDeServidor.Constantes.ETipoCanal.SEDE_ELECTRONICA, _
                                     SolteVan.ComponentesDeServidor.Constantes.ETipoFormatoAviso.PLANTILLA_PREDEFINIDA, _
                                     SolteVan.ComponentesDeServidor.Constantes.ETipoSerie.DILIGENCIA_DOC_CONFORME, _
                                     nIdPlantilla, _
                                     True, _
                                     EstadoDeUsuario.UsuarioConectado)

                    ' The form is refreshed only after the notice is created.
                    Refrescar()

                Else
                    If nIdPlantilla = -1 Then 'Ninguna Plantilla --> Error
                        ' A missing template is the only case that shows a message.
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNoEstaDisponibleEsteTipoDeAviso"))
                    End If
                End If

            End If

        Catch oEx As BusinessException
            ' Business exceptions pass through unlogged.
            Throw oEx
        Catch oLogSavedEx As LogSavedException
            Throw oLogSavedEx
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            ' Other failures are logged once and surfaced as LogSavedException.
            Throw New LogSavedException
        Finally
            If Not oGestor Is Nothing Then
                oGestor = Nothing
            End If
        End Try

    End Sub

    '************************************************************************
    ' Method:   GenerarAvisoDiligenciaNoConformeBELLAREX
    ' Before:   ---
    ' After:    ---
    ' Invariant:    Método que crear el Generador de Avisos de tipo Notificación No conforme
    '************************************************************************
    Friend Sub GenerarAvisoDiligenciaNoConformeBELLAREX()
        ' Same flow as GenerarAvisoDiligenciaBELLAREX, including the body dialog, for the
        ' DILIGENCIA_DOC_NO_CONFORME series.
        Dim oGestor As SolteVan.ComponentesDeServidor.Avisos.GestorAvisos
        ' Declared before the Try here rather than inside it. It is still only assigned and read
        ' inside the Try.
        Dim nOrganismoSeleccionado As Integer
        Try
            Dim oDatSetPlantillas As New System.Data.DataSet
            Dim nIdPlantilla As Integer
            Dim sEntidad As String

            If Not (m_frmMeFormAvisosManuales.comboEntidad.Text.Trim = "") Then

                ' Templates are loaded for the DILIGENCIA_DOC_NO_CONFORME series.
                oDatSetPlantillas = CargarTablaDeTipos(2, SolteVan.ComponentesDeServidor.Constantes.ETipoSerie.DILIGENCIA_DOC_NO_CONFORME, 3, 2)

                Dim frmDlgTiposAviso As New FormTipoPlantilla(oDatSetPlantillas)

                frmDlgTiposAviso.StartPosition = FormStartPosition.CenterParent
                frmDlgTiposAviso.ApplyStyle(SolteVan.EvlaRex.Constantes.oEstilo)
                frmDlgTiposAviso.ChangeLanguage(ResourcesPool.Manager)

                ' The usual resolution applies: the dialog only for two or more templates, -2 on
                ' cancel, -1 when none exist.
                If oDatSetPlantillas.Tables(0).Rows.Count > 1 Then
                    If frmDlgTiposAviso.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        nIdPlantilla = frmDlgTiposAviso.iPlantilla
                    Else
                        nIdPlantilla = -2
                    End If
                ElseIf oDatSetPlantillas.Tables(0).Rows.Count = 1 Then
                    nIdPlantilla = CInt(oDatSetPlantillas.Tables(0).Rows(0)(0))
                ElseIf (oDatSetPlantillas.Tables(0).Rows.Count = 0) Then
                    nIdPlantilla = -1
                End If

                Dim oEntidades As New SolteVan.ComponentesDeServidor.Entidad
                ' Bodies are offered from the ICP organismo list.
                Dim frmDlgComboSeleccion As New FormComboSeleccion(oEntidades.dSetGetOrganismosSegunTipo(SolteVan.ComponentesDeServidor.Constantes.TiposOrganismos.ICP))
                frmDlgComboSeleccion.TituloForm = "Selección BELLAREX"
                frmDlgComboSeleccion.TituloLabel = "BELLAREX"
                ' OK stores the chosen body. Cancel turns a positive template id into -2, so no
                ' notice is made.
                If frmDlgComboSeleccion.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    nOrganismoSeleccionado = frmDlgComboSeleccion.iValorSeleccionado
                    m_frmMeFormAvisosManuales.Refresh()
                ElseIf nIdPlantilla > 0 Then
                    nIdPlantilla = -2
                End If
                frmDlgComboSeleccion.Close()
                frmDlgComboSeleccion.Dispose()
                ' The template dialog is disposed last, after the body dialog.
                frmDlgTiposAviso.Dispose()


                ' A positive id here means both a template and a body were confirmed.
                If nIdPlantilla > 0 Then

                    oGestor = New SolteVan.ComponentesDeServidor.Avisos.GestorAvisos
                    m_dSetAvisosPendientes = New DataSet
                    m_dSetAvisosHistorico = New DataSet

                    sEntidad = m_frmMeFormAvisosManuales.comboEntidad.Text.Trim
                    ' The chosen body is the recipient, with the True flag and the
                    ' DILIGENCIA_DOC_NO_CONFORME series.
                    oGestor.GeneraAvisoCanal(nOrganismoSeleccionado, _
                                     m_frmMeFormAvisosManuales.Id_Expediente, _
                                     m_frmMeFormAvisosManuales.Id_Documento, _
                                     SolteVan.ComponentesDeServidor.Constantes.ETipoCanal.SEDE_ELECTRONICA, _
                                     SolteVan.ComponentesDeServidor.Constantes.ETipoFormatoAviso.PLANTILLA_PREDEFINIDA, _
                                     SolteVan.ComponentesDeServidor.Constantes.ETipoSerie.DILIGENCIA_DOC_NO_CONFORME, _
                                     nIdPlantilla, _
                                     True, _
                                     EstadoDeUsuario.UsuarioConectado)

                    ' Refrescar runs only after a successful call.
                    Refrescar()

                Else
                    If nIdPlantilla = -1 Then 'Ninguna Plantilla --> Error
                        ' A localized message appears when no template exists for this series.
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNoEstaDisponibleEsteTipoDeAviso"))
                    End If
                End If

            End If

        Catch oEx As BusinessException
            ' Business exceptions are rethrown without logging.
            Throw oEx
        Catch oLogSavedEx As LogSavedException
            Throw oLogSavedEx
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            ' Other exceptions are logged remotely and replaced by LogSavedException.
            Throw New LogSavedException
        Finally
            If Not oGestor Is Nothing Then
                oGestor = Nothing
            End If
        End Try

    End Sub

    '************************************************************************
    ' Method:   GenerarCfoVisado
    ' Before:   ---
    ' After:    ---
    ' Invariant:    Método que crear el Generador de Avisos de tipo Visado del Cfo
    '************************************************************************
    Friend Sub GenerarCfoVisado()
        ' Same flow as GenerarAvisoDiligenciaBELLAREX, for the INTERCAMBIO_DE_DOCUMENATACION
        ' series. The body comes from the same ICP list and uses the same BELLAREX captions.
        Dim oGestor As SolteVan.ComponentesDeServidor.Avisos.GestorAvisos
        ' The selected body is declared before the Try, as in
        ' GenerarAvisoDiligenciaNoConformeBELLAREX.
        Dim nOrganismoSeleccionado As Integer
        Try
            Dim oDatSetPlantillas As New System.Data.DataSet
            Dim nIdPlantilla As Integer
            Dim sEntidad As String

            If Not (m_frmMeFormAvisosManuales.comboEntidad.Text.Trim = "") Then

                ' Templates are loaded for the INTERCAMBIO_DE_DOCUMENATACION series, using the
                ' enum member name as it stands.
                oDatSetPlantillas = CargarTablaDeTipos(2, SolteVan.ComponentesDeServidor.Constantes.ETipoSerie.INTERCAMBIO_DE_DOCUMENATACION, 3, 2)

                Dim frmDlgTiposAviso As New FormTipoPlantilla(oDatSetPlantillas)

                frmDlgTiposAviso.StartPosition = FormStartPosition.CenterParent
                frmDlgTiposAviso.ApplyStyle(SolteVan.EvlaRex.Constantes.oEstilo)
                frmDlgTiposAviso.ChangeLanguage(ResourcesPool.Manager)

                ' Template resolution follows the same count rules as the other generators.
                If oDatSetPlantillas.Tables(0).Rows.Count > 1 Then
                    If frmDlgTiposAviso.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        nIdPlantilla = frmDlgTiposAviso.iPlantilla
                    Else
                        nIdPlantilla = -2
                    End If
                ElseIf oDatSetPlantillas.Tables(0).Rows.Count = 1 Then
                    nIdPlantilla = CInt(oDatSetPlantillas.Tables(0).Rows(0)(0))
                ElseIf (oDatSetPlantillas.Tables(0).Rows.Count = 0) Then
                    nIdPlantilla = -1
                End If

                Dim oEntidades As New SolteVan.ComponentesDeServidor.Entidad
                Dim frmDlgComboSeleccion As New FormComboSeleccion(oEntidades.dSetGetOrganismosSegunTipo(SolteVan.ComponentesDeServidor.Constantes.TiposOrganismos.ICP))
                frmDlgComboSeleccion.TituloForm = "Selección BELLAREX"
                frmDlgComboSeleccion.TituloLabel = "BELLAREX"
                ' Cancelling the body dialog blocks generation whenever a template had been
                ' resolved.
                If frmDlgComboSeleccion.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    nOrganismoSeleccionado = frmDlgComboSeleccion.iValorSeleccionado
                    m_frmMeFormAvisosManuales.Refresh()
                ElseIf nIdPlantilla > 0 Then
                    nIdPlantilla = -2
                End If
                frmDlgComboSeleccion.Close()
                frmDlgComboSeleccion.Dispose()
                ' Both dialogs are released before the generation step.
                frmDlgTiposAviso.Dispose()


                ' The notice is generated only with a positive template id and, by implication, a
                ' confirmed body.
                If nIdPlantilla > 0 Then

                    oGestor = New SolteVan.ComponentesDeServidor.Avisos.GestorAvisos
                    m_dSetAvisosPendientes = New DataSet
                    m_dSetAvisosHistorico = New DataSet

                    sEntidad = m_frmMeFormAvisosManuales.comboEntidad.Text.Trim
                    ' The recipient is the chosen body, with the True flag and the
                    ' INTERCAMBIO_DE_DOCUMENATACION series.
                    oGestor.GeneraAvisoCanal(nOrganismoSeleccionado, _
                                     m_frmMeFormAvisosManuales.Id_Expediente, _
                                     m_frmMeFormAvisosManuales.Id_Documento, _
                                     SolteVan.ComponentesDeServidor.Constantes.ETipoCanal.SEDE_ELECTRONICA, _
                                     SolteVan.ComponentesDeServidor.Constantes.ETipoFormatoAviso.PLANTILLA_PREDEFINIDA, _
                                     SolteVan.ComponentesDeServidor.Constantes.ETipoSerie.INTERCAMBIO_DE_DOCUMENATACION, _
                                     nIdPlantilla, _
                                     True, _
                                     EstadoDeUsuario.UsuarioConectado)

                    ' The views are refreshed after successful generation.
                    Refrescar()

                Else
                    If nIdPlantilla = -1 Then 'Ninguna Plantilla --> Error
                        ' A message is shown only when the series has no template.
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNoEstaDisponibleEsteTipoDeAviso"))
                    End If
                End If

            End If

        Catch oEx As BusinessException
            ' Business exceptions reach the caller as they are.
            Throw oEx
        Catch oLogSavedEx As LogSavedException
            Throw oLogSavedEx
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            ' Unexpected errors are logged and rethrown as LogSavedException.
            Throw New LogSavedException
        Finally
            If Not oGestor Is Nothing Then
                oGestor = Nothing
            End If
        End Try

    End Sub

    '************************************************************************
    ' Method:   GenerarDocumentoDescargadoAdministracion
    ' Before:   ---
    ' After:    ---
    ' Invariant:    Método que crear el Generador de Avisos de tipo Diligencia Informativa manual al administrado 
    ' para indicar que desde la Administración se ha descargado el documento
    '************************************************************************
    Friend Sub GenerarDocumentoDescargadoAdministracion()
        ' The same single-dialog flow as GenerarPreparado is used: no body selection happens here.
        Dim oGestor As SolteVan.ComponentesDeServidor.Avisos.GestorAvisos

        Try
            Dim oDatSetPlantillas As New System.Data.DataSet
            Dim nIdPlantilla As Integer
            Dim sEntidad As String

            If Not (m_frmMeFormAvisosManuales.comboEntidad.Text.Trim = "") Then

                ' Templates are loaded for the DOCUMENTOS_DESCARGADOS series.
                oDatSetPlantillas = CargarTablaDeTipos(2, SolteVan.ComponentesDeServidor.Constantes.ETipoSerie.DOCUMENTOS_DESCARGADOS, 3, 2)

                Dim frmDlgTiposAviso As New FormTipoPlantilla(oDatSetPlantillas)

                frmDlgTiposAviso.StartPosition = FormStartPosition.CenterParent
                frmDlgTiposAviso.ApplyStyle(SolteVan.EvlaRex.Constantes.oEstilo)
                frmDlgTiposAviso.ChangeLanguage(ResourcesPool.Manager)

                ' Template resolution uses the same rules: a dialog only for two or more rows, -2
                ' on cancel, -1 when empty.
                If oDatSetPlantillas.Tables(0).Rows.Count > 1 Then
                    If frmDlgTiposAviso.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        nIdPlantilla = frmDlgTiposAviso.iPlantilla
                    Else
                        nIdPlantilla = -2
                    End If
                ElseIf oDatSetPlantillas.Tables(0).Rows.Count = 1 Then
                    nIdPlantilla = CInt(oDatSetPlantillas.Tables(0).Rows(0)(0))
                ElseIf (oDatSetPlantillas.Tables(0).Rows.Count = 0) Then
                    nIdPlantilla = -1
                End If
                ' The template dialog is disposed right after resolution, because no second dialog
                ' follows.
                frmDlgTiposAviso.Dispose()

                ' Only a positive template id leads to generation.
                If nIdPlantilla > 0 Then

                    oGestor = New SolteVan.ComponentesDeServidor.Avisos.GestorAvisos
                    m_dSetAvisosPendientes = New DataSet
                    m_dSetAvisosHistorico = New DataSet

                    sEntidad = m_frmMeFormAvisosManuales.comboEntidad.Text.Trim
                    ' The recipient is the field iEntidad. Besides the True flag, an Object array
                    ' passes two extra values: a fixed name string and the current time as text.
                    ' That text is formatted by Now.ToString with the current culture.
                    oGestor.GeneraAvisoCanal(iEntidad, _
                                     m_frmMeFormAvisosManuales.Id_Expediente, _
                                     m_frmMeFormAvisosManuales.Id_Documento, _
                                     SolteVan.ComponentesDeServidor.Constantes.ETipoCanal.SEDE_ELECTRONICA, _
                                     SolteVan.ComponentesDeServidor.Constantes.ETipoFormatoAviso.PLANTILLA_PREDEFINIDA, _
                                     SolteVan.ComponentesDeServidor.Constantes.ETipoSerie.DOCUMENTOS_DESCARGADOS, _
                                     nIdPlantilla, _
                                     True, _
                                     EstadoDeUsuario.UsuarioConectado, _
                                     New Object() {"Ayuntamiento Ejemplo", Now.ToString})

                    ' The views are refreshed after the notice is created.
                    Refrescar()

                Else
                    If nIdPlantilla = -1 Then 'Ninguna Plantilla --> Error
                        ' A localized message appears when no template exists for this series.
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNoEstaDisponibleEsteTipoDeAviso"))
                    End If
                End If

            End If

        Catch oEx As BusinessException
            ' Business exceptions are rethrown unlogged.
            Throw oEx
        Catch oLogSavedEx As LogSavedException
            Throw oLogSavedEx
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            ' Other exceptions are logged remotely and surfaced as LogSavedException.
            Throw New LogSavedException
        Finally
            If Not oGestor Is Nothing Then
                oGestor = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Builds, without running, a query for the TIPOS_documentos_titulos rows whose id is both in
    ''' the comma-separated list sIdTipos and equal to the given id. Example: list "3,5" with id "5"
    ''' yields IN (3,5) AND id = 5, which matches that row if it exists. Id "4" matches nothing.
    ''' Both values are pasted into the text as given, so callers must pass numeric text.
    ''' </summary>
    Private Function sQueryEstaIdTipoDocumentoTituloEnIdTipos(ByVal iIdTipoDocumentoTitulo As String, _
                                          ByVal sIdTipos As String) As String
        Try

            ' 168 is only the starting capacity. The StringBuilder grows if the list of ids is
            ' longer.
            Dim sSql As New System.Text.StringBuilder(168)
            sSql.Append("SELECT *  ")
            sSql.Append(" FROM  TIPOS_documentos_titulos ")
            sSql.Append(" WHERE ")
            ' Only sIdTipos is trimmed. A Nothing list makes Trim throw, and that exception is
            ' logged and rethrown as LogSavedException.
            sSql.Append(" TIPOS_Documentos_Titulos.id_tipo_documento_titulo  in (" + sIdTipos.Trim + ")")
            ' The id parameter is already a String, so ToString returns its text unchanged.
            sSql.Append(" AND TIPOS_Documentos_Titulos.id_tipo_documento_titulo= " + iIdTipoDocumentoTitulo.ToString)

            Return sSql.ToString

        Catch oLogSavedEx As LogSavedException
            ' An already-logged exception is rethrown unchanged, so it is not logged again.
            Throw oLogSavedEx
        Catch oEx As Exception
            ' Any other error is logged before the caller receives a new LogSavedException.
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException
        End Try
    End Function

#End Region

End Class
