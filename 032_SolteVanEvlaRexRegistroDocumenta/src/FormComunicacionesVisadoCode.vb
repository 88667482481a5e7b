' Code-behind for a form that edits the note attached to a document of a file, in either an
' archive-communication mode or an urgent-visa mode chosen by the form's m_bModoVisadoUrgente
' flag. On load it fills one shared DataSet from the server and uses it to build the
' open-incidence view, the checked list of reasons, both HTML editors and the mode-specific
' controls. On Aceptar it validates the texts and builds a table of every reason with its checked
' state. Outside TORNERA that call only marks the existing note reviewed. In TORNERA it updates,
' deletes or inserts the note, then closes the form with a DialogResult. Most methods log
' unexpected exceptions remotely and rethrow them as LogSavedException.
Imports Gui.Forms
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor.Entidades
Imports Generic.UtilityForms
Imports SolteVan.EvlaRex.Seguridad
Imports Gui.FormsC
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.EvlaRex.InformesEImpresion
Imports SolteVan.EvlaRex.RegistroDocumental.FormComunicaciones
Imports SolteVan.EvlaRex.GestionEconomica.TiposEstablecidosEnCodigos
Imports SolteVan.ComponentesDeServidor.Constantes


Public Class FormComunicacionesVisadoCode

#Region " Variables "

    ''' <summary>
    ''' Form whose fields (expediente, documento and estructura ids, mode and condition flags) drive
    ''' every query and save, and whose controls every method updates.
    ''' </summary>
    Private m_frm As FormComunicacionesVisado
    ''' <summary>
    ''' Id of the note row, 0 when there is none. It is read from the loaded row, replaced after an
    ''' insert or update, and reset to 0 after a delete. In urgent mode a non-zero value lets the
    ''' urgent text be left blank.
    ''' </summary>
    Friend m_iIdObservacion As Integer
    ''' <summary>
    ''' Filled by CargarDatos and read by the later load steps and by Aceptar. CargarTiposMotivos
    ''' also adds the reasons table to it.
    ''' </summary>
    Private m_dSet As DataSet

#End Region

#Region " Constructor "

    ''' <summary>
    ''' Only stores the form; all data loading waits for FormComunicacionesVisadoCode_Load.
    ''' </summary>
    Public Sub New(ByVal frm As FormComunicacionesVisado)
        Try
            m_frm = frm

        Catch exAgr As LogSavedException
            ' An exception that was already logged is rethrown unchanged so it is not logged
            ' twice; any other exception is logged remotely and replaced by a LogSavedException.
            ' The same pattern repeats in the methods below.
            Throw exAgr
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try

        Catch exAgr As LogSavedException
            Throw exAgr
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region " Eventos "

    ''' <summary>
    ''' Order matters here: CargarDatos must run first because every later step reads m_dSet.
    ''' CargarTiposMotivos must bind the reason list before ControlesSegunModo checks its first
    ''' item.
    ''' </summary>
    Friend Sub FormComunicacionesVisadoCode_Load()

        Try
            Dim oED As New SolteVan.ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
            ' An estructura id of 0 means none was supplied, so the latest delivery for the
            ' expediente and documento is looked up and stored on the form. Later queries and
            ' saves then use that id.
            If m_frm.m_iIdEstructura = 0 Then m_frm.m_iIdEstructura = CInt(oED.BuscarUltimaEntrega(Nothing, m_frm.m_iIdExpediente, m_frm.m_iIdDocumento).Value)

            ' The incidence editor only displays a read-only summary, so only the two editable
            ' editors get a toolbar.
            m_frm.UCHtmlEditTextoIncidencia.ShowToolbar = False
            m_frm.UCHtmlEditTextoComunicacionArchivo.ShowToolbar = True
            m_frm.UCHtmlEditTextoComunicacionVisadoUrgente.ShowToolbar = True

            CargarDatos()
            VerIncidenciasAbiertasDocumento()
            CargarTiposMotivos()
            CargarControlesConDatos()
            ControlesSegunModo()

        Catch exAgr As LogSavedException
            Throw exAgr
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Each call replaces m_dSet. Urgent mode passes an extra True to the same server method, so
    ''' the returned note and reason rows can differ between modes.
    ''' </summary>
    Private Sub CargarDatos()

        Try
            Dim oDocumento As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento()
            m_dSet = New DataSet
            'Carga de datos
            If Not m_frm.m_bModoVisadoUrgente Then
                m_dSet = oDocumento.GetDocumentoObservaciones(m_frm.m_iIdExpediente, m_frm.m_iIdDocumento, m_frm.m_iIdEstructura)
            Else
                m_dSet = oDocumento.GetDocumentoObservaciones(m_frm.m_iIdExpediente, m_frm.m_iIdDocumento, m_frm.m_iIdEstructura, True)
            End If

        Catch exAgr As LogSavedException
            Throw exAgr
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Shows exactly one of the two communication editors, chosen by the mode. In urgent mode it
    ''' also retitles the form and its labels.
    ''' </summary>
    Private Sub ControlesSegunModo()

        Try
            'Si es el form de commentario de archivo..
            If Not m_frm.m_bModoVisadoUrgente Then
                m_frm.UCHtmlEditTextoComunicacionArchivo.Visible = True
                m_frm.UCHtmlEditTextoComunicacionVisadoUrgente.Visible = False

                'Si es el form de comentarios de visado urgente..
            Else
                'Hay que marcar el motivo "Visado Urgente" y deshabilitar los demás
                m_frm.checkedListMotivos.SetItemChecked(0, True)
                ' In urgent mode the list is locked, so the checked first item and any reasons
                ' restored from saved data cannot be changed by the user.
                m_frm.checkedListMotivos.Enabled = False
                m_frm.Text = ResourcesPool.GetString("TextVisadoUrgente")
                ' The caption changes only if it contains that exact text; otherwise the label is
                ' left as it was.
                m_frm.labelMotivos.Text = m_frm.labelMotivos.Text.Replace("de Visado", "")
                m_frm.labelAclaracion.Text = ResourcesPool.GetString("TextMessageInfoModeracionVisadoUrgente")
                m_frm.labelDocumentosModificados.Text = ResourcesPool.GetString("TextMessageInfoMotivosVisadoUrgente")
                m_frm.UCHtmlEditTextoComunicacionArchivo.Visible = False
                m_frm.UCHtmlEditTextoComunicacionVisadoUrgente.Visible = True
                m_frm.labelEnSuCaso.Visible = False
                m_frm.Labelquseacompanan.Visible = False

            End If

            If TORNERA Then
                m_frm.chkRevisada.Visible = False
            Else
                m_frm.chkRevisada.Visible = False
                ' Both branches hide chkRevisada. labelAclaracion is hidden only outside
                ' TORNERA.
                m_frm.labelAclaracion.Visible = False
            End If
        Catch exAgr As LogSavedException
            Throw exAgr
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
    ''' <summary>
    ''' Uses only the first row of ObservacionesDocumento to set the review checkbox, both editors,
    ''' the note id and whether Aceptar is enabled.
    ''' </summary>
    Private Sub CargarControlesConDatos()

        Try
            If m_dSet.Tables("ObservacionesDocumento").Rows.Count > 0 Then
                If Not TORNERA Then
                    ' Outside TORNERA, a review date means the note was already reviewed,
                    ' so Aceptar is locked.
                    If m_dSet.Tables("ObservacionesDocumento").Rows(0)("Fecha_Revision") Is DBNull.Value Then
                        m_frm.chkRevisada.Checked = False
                        m_frm.btnAceptar.Enabled = True
                    Else
                        m_frm.chkRevisada.Checked = True
                        m_frm.btnAceptar.Enabled = False
                    End If
                Else

                    ' In TORNERA, outside urgent mode, an existing note (id > 0) or the form's
                    ' condition flag disables Aceptar. For example, id 12 in archive mode gives a
                    ' disabled button. Urgent mode is handled after the id is read below.
                    If (m_dSet.Tables("ObservacionesDocumento").Rows(0)("id_Observacion") > 0 Or m_frm.m_bCondicionParaAceptarDisabled) And Not m_frm.m_bModoVisadoUrgente Then
                        m_frm.btnAceptar.Enabled = False
                    End If

                    If m_dSet.Tables("ObservacionesDocumento").Rows(0)("Fecha_Revision") Is DBNull.Value Then
                        m_frm.chkRevisada.Checked = False
                    Else
                        m_frm.chkRevisada.Checked = True
                    End If
                End If

                ' Observacion1 feeds the archive editor and Observacion2 the urgent editor. Both
                ' are loaded whatever the mode, so a save sends both texts back.
                m_frm.UCHtmlEditTextoComunicacionArchivo.DocumentHTML = CStr(m_dSet.Tables("ObservacionesDocumento").Rows(0)("Observacion1"))
                If Not m_frm.m_bModoVisadoUrgente Then
                    m_frm.UCHtmlEditTextoComunicacionArchivo.Focus()
                Else
                    m_frm.UCHtmlEditTextoComunicacionVisadoUrgente.Focus()
                    ' A tab index of 0 puts the urgent editor first in the tab order when it is
                    ' the visible one.
                    m_frm.UCHtmlEditTextoComunicacionVisadoUrgente.TabIndex = 0
                End If
                m_frm.UCHtmlEditTextoComunicacionArchivo.Enabled = True

                m_frm.UCHtmlEditTextoComunicacionVisadoUrgente.DocumentHTML = CStr(m_dSet.Tables("ObservacionesDocumento").Rows(0)("Observacion2"))
                m_frm.UCHtmlEditTextoComunicacionVisadoUrgente.Enabled = True
                m_iIdObservacion = CInt(m_dSet.Tables("ObservacionesDocumento").Rows(0)("id_observacion"))
                ' Urgent mode with an existing note disables Aceptar here. Urgent mode with id 0
                ' keeps the button enabled even when the condition flag is set.
                If m_frm.m_bModoVisadoUrgente And m_iIdObservacion > 0 Then m_frm.btnAceptar.Enabled = False

            Else
                ' With no note row, outside TORNERA there is nothing to mark as reviewed, so
                ' Aceptar stays disabled. In TORNERA both editors start empty and the button
                ' follows the condition flag.
                If Not TORNERA Then
                    m_frm.btnAceptar.Enabled = False
                Else
                    m_frm.btnAceptar.Enabled = Not m_frm.m_bCondicionParaAceptarDisabled
                    m_frm.UCHtmlEditTextoComunicacionArchivo.Focus()
                    m_frm.UCHtmlEditTextoComunicacionArchivo.Enabled = True
                    m_frm.UCHtmlEditTextoComunicacionVisadoUrgente.DocumentHTML = ""
                    m_frm.UCHtmlEditTextoComunicacionArchivo.DocumentHTML = ""
                    m_frm.UCHtmlEditTextoComunicacionVisadoUrgente.Enabled = True
                End If

            End If

        Catch exAgr As LogSavedException
            Throw exAgr
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Runs only after ComprobarIntroduccionDatos passes. It then picks one of four server calls:
    ''' mark reviewed, update, delete or insert.
    ''' </summary>
    Friend Sub btnAceptar_Click()

        Dim dTabla As New DataTable
        Dim oDOc As SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
        Dim bCorrecto As Boolean = True

        Try

            bCorrecto = ComprobarIntroduccionDatos()
            If bCorrecto Then

                ' One row is added per list item, checked or not, so the server receives the full
                ' set of reasons with flags. For example, three reasons with only the second
                ' checked give (id1,False), (id2,True), (id3,False).
                dTabla.Columns.Add("Id_Motivo", Type.GetType("System.Byte"))
                dTabla.Columns.Add("Valor", Type.GetType("System.Boolean"))


                Dim iCont As Byte
                ' This guard is needed because with zero items Count - 1 is -1, and CByte would
                ' raise before the loop starts. Items(iCont)(0) reads the first column of the
                ' bound row, which CargarTiposMotivos renamed to Id_Motivo.
                If m_frm.checkedListMotivos.Items.Count > 0 Then
                    For iCont = 0 To CByte(m_frm.checkedListMotivos.Items.Count - 1)
                        If m_frm.checkedListMotivos.GetItemChecked(iCont) Then
                            dTabla.Rows.Add(m_frm.checkedListMotivos.Items(iCont)(0), True)
                        Else
                            dTabla.Rows.Add(m_frm.checkedListMotivos.Items(iCont)(0), False)
                        End If
                    Next
                End If

                oDOc = New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
                'Actualizamos el Documento con las observaciones

                If Not TORNERA Then
                    ' Outside TORNERA, Aceptar is only enabled when a note row exists, so
                    ' Rows(0) is present. This call only marks the note reviewed, with empty texts
                    ' and estructura 0.
                    oDOc.ActualizarDocumentoObservacion(CInt(m_dSet.Tables(0).Rows(0)("Id_Observacion")), m_frm.m_iIdExpediente, m_frm.m_iIdDocumento, 0, "", "", dTabla, True, New Object() {EstadoDeUsuario.UsuarioConectado})
                    ' The form stays open and now shows the reviewed state. Disabling Aceptar
                    ' prevents marking the note a second time.
                    m_frm.chkRevisada.Checked = True
                    m_frm.btnAceptar.Enabled = False
                Else
                    ' TORNERA path: if a note row exists it is updated or deleted; otherwise a new
                    ' note is inserted. The form closes in all three cases, with OK for a save and
                    ' No for a delete.
                    If m_dSet IsNot Nothing AndAlso m_dSet.Tables.Count > 0 AndAlso m_dSet.Tables(0).Rows.Count > 0 Then
                        ' Only the editor of the current mode decides between update and delete.
                        ' For example, in urgent mode a blank urgent text deletes the note even if
                        ' the archive editor still holds text.
                        If (m_frm.m_bModoVisadoUrgente AndAlso m_frm.UCHtmlEditTextoComunicacionVisadoUrgente.BodyText IsNot Nothing AndAlso m_frm.UCHtmlEditTextoComunicacionVisadoUrgente.BodyText.Trim <> "") OrElse (Not m_frm.m_bModoVisadoUrgente AndAlso m_frm.UCHtmlEditTextoComunicacionArchivo.BodyText IsNot Nothing AndAlso m_frm.UCHtmlEditTextoComunicacionArchivo.BodyText.Trim <> "") Then
                            oDOc.ActualizarDocumentoObservacion(CInt(m_dSet.Tables(0).Rows(0)("Id_Observacion")), m_frm.m_iIdExpediente, m_frm.m_iIdDocumento, m_frm.m_iIdEstructura, m_frm.UCHtmlEditTextoComunicacionArchivo.DocumentHTML, m_frm.UCHtmlEditTextoComunicacionVisadoUrgente.DocumentHTML, dTabla, False, New Object() {EstadoDeUsuario.UsuarioConectado})
                            m_iIdObservacion = CInt(m_dSet.Tables(0).Rows(0)("Id_Observacion"))
                            m_frm.DialogResult = Windows.Forms.DialogResult.OK
                        Else
                            oDOc.EliminarDocumentoObservacion(CInt(m_dSet.Tables(0).Rows(0)("Id_Observacion")), New Object() {EstadoDeUsuario.UsuarioConectado})
                            m_iIdObservacion = 0
                            m_frm.DialogResult = Windows.Forms.DialogResult.No
                        End If
                    Else
                        ' The insert call returns the new note id, which is stored so the form's
                        ' caller can read it after the close.
                        m_iIdObservacion = oDOc.InsertarDocumentoObservacion(m_frm.m_iIdExpediente, m_frm.m_iIdDocumento, m_frm.m_iIdEstructura, m_frm.UCHtmlEditTextoComunicacionArchivo.DocumentHTML, m_frm.UCHtmlEditTextoComunicacionVisadoUrgente.DocumentHTML, dTabla, New Object() {EstadoDeUsuario.UsuarioConectado})
                        m_frm.DialogResult = Windows.Forms.DialogResult.OK
                    End If
                    m_frm.Close()
                End If


            End If


        Catch exAgr As LogSavedException
            Throw exAgr
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' References are dropped whether the save succeeded or raised.
            dTabla = Nothing
            oDOc = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Returns False when any check fails; every failing check shows its own message and moves
    ''' focus to the offending editor. Any unexpected exception is logged and the check then reports
    ''' success.
    ''' </summary>
    Private Function ComprobarIntroduccionDatos() As Boolean

        Dim bCorrecto As Boolean = True

        Try
            'Comprobaciones iniciales
            'Longitud máxima de 7900 por si se quiere modificar la tabla DocumentosObservaciones
            'y utilizar Observacion y Observacion_VU de 7904 (7900 mas las etiquetas de HTML)
            If m_frm.UCHtmlEditTextoComunicacionArchivo.DocumentHTML.Length >= 7900 Then
                bCorrecto = False
                WinMsgForm.ShowError(ResourcesPool.GetString("TextTextoComunicacionVisadoDemasiadoLargo"))
                m_frm.Refresh()
                m_frm.UCHtmlEditTextoComunicacionArchivo.Focus()
            End If
            If m_frm.UCHtmlEditTextoComunicacionVisadoUrgente.DocumentHTML.Length >= 7900 Then
                bCorrecto = False
                WinMsgForm.ShowError(ResourcesPool.GetString("TextTextoComunicacionVisadoDemasiadoLargo"))
                m_frm.Refresh()
                m_frm.UCHtmlEditTextoComunicacionVisadoUrgente.Focus()
            End If


            If Not m_frm.m_bModoVisadoUrgente Then
                If m_frm.UCHtmlEditTextoComunicacionArchivo.BodyText Is Nothing OrElse m_frm.UCHtmlEditTextoComunicacionArchivo.BodyText.Trim = "" Then
                    Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextTextoObligatorio"))
                    m_frm.Refresh()
                    m_frm.UCHtmlEditTextoComunicacionArchivo.Focus()
                    bCorrecto = False
                End If
            Else
                If m_frm.UCHtmlEditTextoComunicacionVisadoUrgente.BodyText Is Nothing OrElse m_frm.UCHtmlEditTextoComunicacionVisadoUrgente.BodyText.Trim = "" Then
                    ' A blank urgent text is accepted when a note already exists. In the TORNERA
                    ' path of Aceptar, that blank text then leads to the note being deleted.
                    If m_iIdObservacion = 0 Then
                        Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextTextoObligatorio"))
                        m_frm.Refresh()
                        m_frm.UCHtmlEditTextoComunicacionVisadoUrgente.Focus()
                        bCorrecto = False
                    End If
                End If
            End If

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            bCorrecto = True
        End Try

        Return bCorrecto

    End Function

    ''' <summary>
    ''' Archive mode only: builds HTML from the incidences whose fecha_baja is null and shows it in
    ''' the read-only incidence editor.
    ''' </summary>
    Private Function VerIncidenciasAbiertasDocumento()
        Dim sTexto As String = ""

        Try

            ' VALIDACIONES
            'Ver las incidencias abiertas del documento y mostrarlo en el control html editor
            If Not m_frm.m_bModoVisadoUrgente Then
                Dim dr As DataRow
                Dim iContadorIncidenciasAbiertas As Integer
                For Each dr In m_dSet.Tables("Incidencias").Rows
                    If (dr("fecha_baja") Is DBNull.Value) Then
                        ' Each open incidence adds a bold type paragraph followed by a text
                        ' paragraph. The values are concatenated into the HTML as they are.
                        sTexto = sTexto & "<P><STRONG>" & dr("Tipo_Incidencia") & "</P></STRONG><P>" & dr("texto") & "</P>"
                        iContadorIncidenciasAbiertas += 1
                    End If
                Next
                m_frm.UCHtmlEditTextoIncidencia.DocumentHTML = sTexto

                ' The form is resized only when at least one open incidence was listed, so files
                ' with no open incidences keep the designer height.
                If m_dSet.Tables("Incidencias").Rows.Count > 0 And iContadorIncidenciasAbiertas > 0 Then
                    m_frm.Height = 684
                End If
            End If

        Catch exAgr As LogSavedException
            Throw exAgr
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Loads the reason names in the current language into m_dSet through the client cache: tipo=1
    ''' for archive mode, tipo=2 for urgent mode, ordered by Id_Motivo. It then binds them to the
    ''' checked list and restores the saved selection.
    ''' </summary>
    Private Function CargarTiposMotivos()

        'Motivo "Visado Urgente"
        'Carga dinámica de motivos, datasource - Una columna  NOMBRE
        Dim oCache As CacheBDCliente
        Dim dtMotivos As DataTable
        Try
            oCache = New CacheBDCliente
            If Not m_frm.m_bModoVisadoUrgente Then
                oCache.DameTablaEnIdioma(m_dSet, "Tipos_Estructura_Documental_observaciones_motivos", "Id_Motivo", Generic.Resources.ResourcesPool.ActualLanguage, " Tipos_Estructura_Documental_observaciones_motivos.Id_Motivo>0 and tipo=1", "Tipos_Estructura_Documental_observaciones_motivos.Id_Motivo")
            Else
                oCache.DameTablaEnIdioma(m_dSet, "Tipos_Estructura_Documental_observaciones_motivos", "Id_Motivo", Generic.Resources.ResourcesPool.ActualLanguage, " Tipos_Estructura_Documental_observaciones_motivos.Id_Motivo>0 and tipo=2", "Tipos_Estructura_Documental_observaciones_motivos.Id_Motivo")
            End If

            Dim cont As Byte, iIdMotivo As Integer, Selected() As DataRow

            ' A copy is bound so that renaming its first column does not alter m_dSet's table. The
            ' rename makes ValueMember and Aceptar's Items(i)(0) both read Id_Motivo.
            dtMotivos = m_dSet.Tables("Tipos_Estructura_Documental_observaciones_motivos").Copy
            dtMotivos.Columns(0).ColumnName = "Id_Motivo"
            m_frm.checkedListMotivos.DataSource = dtMotivos
            m_frm.checkedListMotivos.DisplayMember = "Nombre"
            m_frm.checkedListMotivos.ValueMember = "Id_Motivo"

            ' An item is checked exactly when its id appears in ObservacionesDocumentoMotivos. For
            ' example, saved reasons 2 and 5 check those two items and clear all the others.
            For cont = 0 To CByte(m_frm.checkedListMotivos.Items.Count - 1)
                iIdMotivo = CInt(m_frm.checkedListMotivos.Items(cont)("Id_Motivo"))
                Selected = m_dSet.Tables("ObservacionesDocumentoMotivos").Select("Id_motivo = " & iIdMotivo)
                If Selected.Length > 0 Then
                    m_frm.checkedListMotivos.SetItemChecked(cont, True)
                Else
                    m_frm.checkedListMotivos.SetItemChecked(cont, False)
                End If
            Next
        Catch exAgr As LogSavedException
            Throw exAgr
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oCache = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Only warns that editing is closed when Aceptar is disabled; the key itself is not blocked.
    ''' Errors here are shown to the user instead of being rethrown.
    ''' </summary>
    Friend Sub UCHtmlEditTextoComunicacionArchivo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Try
            If Not m_frm.btnAceptar.Enabled Then
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageEditarEnvioCerrado"))
            End If

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Métodos Publicos"

    Public Event FormShow As FormShowEventHandler
    Public Delegate Sub FormShowEventHandler(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)


#End Region


End Class
