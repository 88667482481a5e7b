' Shows and edits the documents related to one document of a case file. CargarFormulario loads
' three data sets: relation types, the file's documents and the existing relations. It then fills
' the relation combo, the document combo and the list view in that order, because the list view
' step removes already related titles from the document combo. Adding and deleting write through
' Documento first and then move the entry between the combo and the list view, so the two stay
' disjoint without a reload. m_bDelegacionConsulta is set during loading when the delegation check
' fails and keeps the delete button disabled afterwards.
Imports Generic.Resources
Imports Generic.Log.Client
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Constantes

Imports System.Data.DataTableExtensions

Public Class FormDocumentosRelacionadosCode

    ''' <summary>
    ''' Form whose controls every method reads and writes; it is set only in the constructor.
    ''' </summary>
    Private m_frm As FormDocumentosRelacionados
    ''' <summary>
    ''' Case file and current document ids; they key every server call, and the current document id
    ''' is filtered out of the document combo.
    ''' </summary>
    Private m_iIdExpediente, m_iIdDocumento As Integer
    ''' <summary>
    ''' Holds the DocumentosRelacionados rows for the current document and the DelegacionTramite
    ''' table used for the permission check; it is replaced on each RellenarDataSets call.
    ''' </summary>
    Private m_dSetDocumentosRelacionados As DataSet
    ''' <summary>
    ''' Expediente and Documentos tables; Documentos supplies titles and folder ids, which are
    ''' looked up by id_documento.
    ''' </summary>
    Private m_dSetDocumentosExpediente As DataSet
    ''' <summary>
    ''' Relation type catalogue in the current language, bound to comboRelaciones.
    ''' </summary>
    Private m_dSetRelaciones As DataSet
    ''' <summary>
    ''' Set to True when the delegation check fails and never reset, so SeleccionItemEnListView
    ''' cannot re-enable deleting.
    ''' </summary>
    Private m_bDelegacionConsulta As Boolean

    ''' <summary>
    ''' Only stores its arguments; no data is loaded until CargarFormulario runs.
    ''' </summary>
    Public Sub New(ByVal form As FormDocumentosRelacionados, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)
        Try
            m_frm = form
            m_iIdExpediente = iIdExpediente
            m_iIdDocumento = iIdDocumento
        Catch ex As Generic.Log.LogSavedException
            ' An already logged LogSavedException is passed on unchanged, while any other
            ' exception is logged remotely and replaced by LogSavedException; every method here
            ' follows this pattern, so callers see a single exception type.
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub
    Public Sub CargarFormulario()
        Try
            RellenarDataSets()

            RellenarComboRelaciones()

            RellenaComboDocumentos()

            ' Must run after RellenaComboDocumentos because it removes the already related titles
            ' from that combo.
            RellenarListViewDocRelacionados()

            ' The text is set between view and edit mode. It is built from the first Expediente
            ' row's expediente_codigo, a comma and the document id, so code E-12 with document 7
            ' shows "E-12,7". This needs at least one Expediente row.
            m_frm.textDocumento.ChangeDisplayMode(Gui.DisplayModes.View)
            m_frm.textDocumento.Text = m_dSetDocumentosExpediente.Tables("Expediente").Rows(0).Item("expediente_codigo") & "," & m_iIdDocumento
            m_frm.textDocumento.ChangeDisplayMode(Gui.DisplayModes.Edit)

            ' Delete stays disabled until SeleccionItemEnListView sees a selected list item.
            m_frm.buttonEliminar.Enabled = False

            If (TORNERA = False) Then
                ' Uses the first DelegacionTramite row, so the data set must hold at least one.
                ' The check is skipped entirely when TORNERA is True.
                If (Not Seguridad.Permisos.PermisosUsuario.TienePermisosEdicionDelegacion(m_dSetDocumentosRelacionados.Tables("DelegacionTramite").Rows(0).Item("id_delegacion_tramite"))) Then
                    ' Both buttons are disabled and the flag is kept so later selection events
                    ' leave delete disabled.
                    ControlesModoConsultaDelegacion()
                    m_bDelegacionConsulta = True
                End If
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try

    End Sub

    Private Sub RellenarDataSets()
        Try
            Dim cache As New CacheBDCliente
            Dim expediente As New Expediente

            ' Disposes the previous relation and related-document sets before replacing them.
            If (Not m_dSetRelaciones Is Nothing) Then m_dSetRelaciones.Dispose()
            If (Not m_dSetDocumentosRelacionados Is Nothing) Then m_dSetDocumentosRelacionados.Dispose()

            m_dSetRelaciones = New DataSet()
            ' Fills m_dSetRelaciones with relation types in ResourcesPool.ActualLanguage, keyed by
            ' id_tipo_relacion.
            cache.DameTablaEnIdioma(m_dSetRelaciones, "TIPOS_DOCUMENTOS_Relaciones", "id_tipo_relacion", ResourcesPool.ActualLanguage, "")

            m_dSetDocumentosExpediente = expediente.GetExpediente(m_iIdExpediente, ResourcesPool.ActualLanguage, EstadoDeUsuario.UsuarioConectado)

            Dim documento As New Documento
            m_dSetDocumentosRelacionados = documento.DameDocumentosRelacionados(m_iIdExpediente, m_iIdDocumento, ResourcesPool.ActualLanguage)

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    Private Sub RellenarComboRelaciones()
        Try
            ' Binds the first table of the relation set: it shows nombre, and SelectedValue
            ' returns id_tipo_relacion.
            m_frm.comboRelaciones.DataSource = m_dSetRelaciones.Tables(0)
            m_frm.comboRelaciones.DisplayMember = "nombre"
            m_frm.comboRelaciones.ValueMember = "id_tipo_relacion"

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    Private Sub RellenaComboDocumentos()
        Try
            Dim wfi As Gui.Forms.WinComboBoxItem
            Dim i As Integer

            ' The blank item at index 0 with a Nothing value stands for "no document chosen";
            ' AniadirDocumentoRelacionado relies on this by requiring SelectedIndex > 0.
            m_frm.comboDocumentos.Items.Clear()

            wfi = New Gui.Forms.WinComboBoxItem()
            wfi.DisplayText = ""
            wfi.Value = Nothing
            m_frm.comboDocumentos.Items.Add(wfi)

            For i = 0 To m_dSetDocumentosExpediente.Tables("Documentos").Rows.Count - 1
                ' Skips the current document so it cannot relate to itself; with documents 3, 7
                ' and 9 and current document 7, the combo holds the blank item, 3 and 9.
                If (m_dSetDocumentosExpediente.Tables("Documentos").Rows(i).Item("id_documento") <> m_iIdDocumento) Then
                    wfi = New Gui.Forms.WinComboBoxItem()
                    wfi.DisplayText = m_dSetDocumentosExpediente.Tables("Documentos").Rows(i).Item("titulo")
                    wfi.Value = m_dSetDocumentosExpediente.Tables("Documentos").Rows(i).Item("id_documento")
                    m_frm.comboDocumentos.Items.Add(wfi)
                End If
            Next

            ' Points at the WinComboBoxItem properties, so SelectedValue yields the document id.
            m_frm.comboDocumentos.DisplayMember = "DisplayText"
            m_frm.comboDocumentos.ValueMember = "Value"

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    Private Sub RellenarListViewDocRelacionados()
        Try
            Dim i As Integer
            Dim lvItem As ListViewItem
            Dim nPosicion As Integer
            Dim rowCache As DataRow

            ' Columns are rebuilt on each call.
            m_frm.lvwDocumentosRelacionados.Columns.Clear()
            m_frm.lvwDocumentosRelacionados.Columns.Add("Documento", 200, HorizontalAlignment.Left)
            m_frm.lvwDocumentosRelacionados.Columns.Add("Relación", 200, HorizontalAlignment.Left)

            For i = 0 To m_dSetDocumentosRelacionados.Tables("DocumentosRelacionados").Rows.Count - 1
                ' Finds the Documentos row for the related id; indexing (0) requires that row to
                ' exist, and an empty result throws and is logged.
                rowCache = m_dSetDocumentosExpediente.Tables("Documentos").Select("id_documento=" & m_dSetDocumentosRelacionados.Tables("DocumentosRelacionados").Rows(i).Item("id_documento_rel"))(0)

                'se borra del combo de documentos
                nPosicion = Me.m_frm.comboDocumentos.FindStringExact(rowCache.Item("titulo"))
                ' The match is by exact title, not by id, so the first combo item with that title
                ' is removed.
                If nPosicion <> -1 Then
                    Me.m_frm.comboDocumentos.Items.RemoveAt(nPosicion)
                End If

                'añadimos a la lista de doc. relacionados
                lvItem = Me.m_frm.lvwDocumentosRelacionados.Items.Add(rowCache.Item("titulo"))
                lvItem.SubItems.Add(m_dSetDocumentosRelacionados.Tables("DocumentosRelacionados").Rows(i).Item("nombre"))

                ' Tag keeps the related document id that EliminarDocumentoRelacionado reads back.
                lvItem.Tag = m_dSetDocumentosRelacionados.Tables("DocumentosRelacionados").Rows(i).Item("id_documento_rel")
            Next

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Assigns resource keys to the three labels, the form caption and both buttons.
    ''' </summary>
    Friend Sub SetResourceKeys()
        Try
            Me.m_frm.labelDocumento.ResourceKeyForText = "TextDocumento"

            Me.m_frm.labelDocumentoRelacionado.ResourceKeyForText = "TextDocumentoRelacionado"

            Me.m_frm.labelTipoRelacion.ResourceKeyForText = "TextTipoRelacion"

            Me.m_frm.ResourceKeyForText = "TextDocumentosRelacionados"

            Me.m_frm.buttonAniadir.ResourceKeyForText = "TextAnadir"

            Me.m_frm.buttonEliminar.ResourceKeyForText = "TextEliminar"

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Delete is enabled only with a selection and outside consultation mode; losing the selection
    ''' always disables it.
    ''' </summary>
    Friend Sub SeleccionItemEnListView()
        Try
            If (Me.m_frm.lvwDocumentosRelacionados.SelectedItems.Count > 0) Then
                If (m_bDelegacionConsulta = False) Then
                    Me.m_frm.buttonEliminar.Enabled = True
                End If
            Else
                Me.m_frm.buttonEliminar.Enabled = False
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    Friend Sub AniadirDocumentoRelacionado()
        Try
            Dim iIdDocLocal As Integer
            Dim nIndex As Integer
            Dim iIdRelacion As Integer
            Dim lvItem As ListViewItem
            Dim iIdCarpetaDocActual As Integer
            Dim iIdCarpetaDocRel As Integer

            ' Index 0 is the blank entry and -1 means no relation chosen; each case shows its own
            ' error message.
            If (m_frm.comboDocumentos.SelectedIndex > 0) Then
                If (m_frm.comboRelaciones.SelectedIndex > -1) Then

                    'Comprobar si las carpetas de los documentos actual y relacionado coinciden.
                    'Si no coinciden, no se van a asociar, ya se preguntó antes de mostrar el formulario.
                    'Pero si se ve hay que comprobarlo
                    iIdDocLocal = m_frm.comboDocumentos.SelectedValue
                    ' The index is captured now because SelectedIndex is reset to 0 before the
                    ' item is removed.
                    nIndex = m_frm.comboDocumentos.SelectedIndex
                    iIdRelacion = m_frm.comboRelaciones.SelectedValue

                    Dim documento As New Documento

                    ' Both folder ids come from Documentos, so the current document and the chosen
                    ' one must both be present there.
                    iIdCarpetaDocActual = m_dSetDocumentosExpediente.Tables("Documentos").Select("id_documento = " & m_iIdDocumento)(0).Item("id_carpeta")
                    iIdCarpetaDocRel = m_dSetDocumentosExpediente.Tables("Documentos").Select("id_documento = " & iIdDocLocal)(0).Item("id_carpeta")

                    If (iIdCarpetaDocActual <> iIdCarpetaDocRel) Then
                        ' Any answer other than Yes exits before anything is written to the
                        ' server.
                        If (Gui.Forms.WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextCarpetasNoCoinciden"), MessageBoxButtons.YesNo) <> Windows.Forms.DialogResult.Yes) Then
                            Exit Sub
                        End If
                    End If

                    'Si existen, se cambia el documento relacionado de carpeta
                    If (iIdCarpetaDocActual <> iIdCarpetaDocRel) Then
                        ' Moves the chosen document into the current document's folder before the
                        ' relation is inserted; with the current document in folder 4 and the
                        ' chosen one in folder 6, the chosen one ends up in 4.
                        documento.ActualizarCarpetaDeDocumento(m_iIdExpediente, iIdDocLocal, iIdCarpetaDocActual, EstadoDeUsuario.UsuarioConectado)
                    End If

                    documento.InsertarDocumentoRelacionado(m_iIdExpediente, m_iIdDocumento, iIdDocLocal, iIdRelacion, EstadoDeUsuario.UsuarioConectado)

                    ' The list item takes the combo texts and value before the combos are reset,
                    ' since resetting changes Text and SelectedValue.
                    lvItem = m_frm.lvwDocumentosRelacionados.Items.Add(m_frm.comboDocumentos.Text)
                    lvItem.SubItems.Add(m_frm.comboRelaciones.Text)
                    lvItem.Tag = m_frm.comboDocumentos.SelectedValue

                    'Se selecciona la primera opción en blanco de modo que el usuario le toque de nuevo 
                    'para seleccionar otro documento
                    m_frm.comboDocumentos.SelectedIndex = 0

                    'Borramos el combo de documentos
                    m_frm.comboDocumentos.Items.RemoveAt(nIndex)

                    'Cortamos el proceso deseleccionando la relación
                    m_frm.comboRelaciones.SelectedIndex = -1

                    ' Only the blank entry is left, so adding is disabled;
                    ' EliminarDocumentoRelacionado enables it again.
                    If (m_frm.comboDocumentos.Items.Count <= 1) Then
                        m_frm.buttonAniadir.Enabled = False
                    End If
                Else
                    Gui.Forms.WinMsgForm.ShowError(ResourcesPool.GetString("TextDebeSeleccionarRelacion"))
                End If
            Else
                Gui.Forms.WinMsgForm.ShowError(ResourcesPool.GetString("TextDebeSeleccionarDocumento"))
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    Friend Sub EliminarDocumentoRelacionado()
        Try
            Dim iIdDocRel As Integer
            Dim wfi As Gui.Forms.WinComboBoxItem

            If (Me.m_frm.lvwDocumentosRelacionados.SelectedItems.Count > 0) Then
                ' Tag was set either by RellenarListViewDocRelacionados or by
                ' AniadirDocumentoRelacionado.
                iIdDocRel = Me.m_frm.lvwDocumentosRelacionados.SelectedItems(0).Tag
                Dim documento As New Documento
                ' The server delete runs before the UI changes, so a failure leaves the list and
                ' the combo untouched.
                documento.BorrarDocumentoRelacionado(m_iIdExpediente, m_iIdDocumento, iIdDocRel)

                wfi = New Gui.Forms.WinComboBoxItem
                wfi.DisplayText = Me.m_frm.lvwDocumentosRelacionados.SelectedItems(0).Text
                wfi.Value = iIdDocRel
                ' The document goes back to the end of the combo rather than to its former
                ' position.
                Me.m_frm.comboDocumentos.Items.Add(wfi)

                Me.m_frm.buttonAniadir.Enabled = True

                ' Removing the selected item leaves nothing selected, so the check below disables
                ' delete.
                Me.m_frm.lvwDocumentosRelacionados.Items.Remove(m_frm.lvwDocumentosRelacionados.SelectedItems(0))

            Else
                Gui.Forms.WinMsgForm.ShowError(ResourcesPool.GetString("TextDebeSeleccionarDocumentoBorrar"))
            End If

            If (Me.m_frm.lvwDocumentosRelacionados.SelectedItems.Count <= 0) Then
                Me.m_frm.buttonEliminar.Enabled = False
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Disables both buttons; the caller sets m_bDelegacionConsulta so they stay disabled.
    ''' </summary>
    Private Sub ControlesModoConsultaDelegacion()
        Try
            m_frm.buttonAniadir.Enabled = False
            m_frm.buttonEliminar.Enabled = False

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

End Class
