' Drives the form that lists, adds and removes relations between one expediente and other
' expedientes, keeping the form's controls in step with a DataSet loaded from the server-side
' Expediente component. Load fills the relation-type combo first, then fetches the relations and
' binds them to the list view. Selection in the list drives the detail fields, the context-menu
' items and m_iIdExpediente, which IraFicha uses to open the related record. Add and delete call
' the server component and then reload or trim the DataSet so list positions stay aligned with
' table rows. A read-only delegation flag set at load is re-applied after each selection change.
Imports Generic
Imports Generic.Resources
Imports Generic.Resources.ResourcesPool
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex

Public Class FormExpedientesRelacionadosCode

    ''' <summary>
    ''' Form being driven; every handler reads and writes its controls through this reference.
    ''' </summary>
    Private m_frmMeFormExpedientesRelacionados As FormExpedientesRelacionados
    ''' <summary>
    ''' Localized relation types bound to the combo; rebuilt on each CargarCombo call.
    ''' </summary>
    Private m_dSetTipos As DataSet
    ''' <summary>
    ''' Relations of the current expediente as returned by the server; list view item positions are
    ''' used directly as row indexes into it, so it must only change together with a rebind of the
    ''' list.
    ''' </summary>
    Private m_dSetExpedientes As DataSet
    Private m_sCodigoDelegacionExp
    ''' <summary>
    ''' Set at load when the user lacks edit rights for the delegation; the selection handler uses
    ''' it to re-disable add and delete, which selection would otherwise re-enable.
    ''' </summary>
    Private m_bDelegacionConsulta As Boolean
    ''' <summary>
    ''' Id of the related expediente in the selected row, or 0 when nothing is selected; IraFicha
    ''' only acts when it is non-zero.
    ''' </summary>
    Private m_iIdExpediente As Integer

    ''' <summary>
    ''' Raised by IraFicha so the hosting code can display the new form; the flag is always passed
    ''' as True here.
    ''' </summary>
    Public Event FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean)

    Private Enum ColumnasListview
        Expediente_Codigo = 0
    End Enum

#Region "constantes"

    Const EXPEDIENTES_RELACIONADOS As String = "ExpedientesRelacionados"
    Const EXPEDIENTE_CODIGO As String = "Expediente_Codigo"
    Const RELACION As String = "Relacion"
    Const TIPOS_EXPEDIENTES_RELACION = "Tipos_Expedientes_Relacion"
    ''' <summary>
    ''' Assigned to the local index after a deletion.
    ''' </summary>
    Const ID_EXPEDIENTE_NUEVO As Integer = -1

    ''' <summary>
    ''' Positions of the add, delete and go-to-record items inside the first group of the context
    ''' menu.
    ''' </summary>
    Const MENU_ANADIR_INDEX As Integer = 0
    Const MENU_ELIMINAR_INDEX As Integer = 1
    Const MENU_IR_FICHA As Integer = 2

#End Region


#Region "variables privadas"

    ''' <summary>
    ''' Language the controls were last filled for; ChangeLanguage compares it with ActualLanguage
    ''' to decide whether to reload.
    ''' </summary>
    Private m_iCurrentLanguage As Integer
    ''' <summary>
    ''' False until ChangeLanguage has filled the controls once, which forces the first call to load
    ''' even if the language has not changed.
    ''' </summary>
    Private m_bLenguajeCargado As Boolean

#End Region

#Region "métodos públicos"
    ''' <summary>
    ''' Captures the current language and tags the form with an id built from the expediente code.
    ''' Like every method here, a LogSavedException is rethrown unchanged, while any other exception
    ''' is logged remotely and replaced by a new LogSavedException, so callers know it has already
    ''' been logged.
    ''' </summary>
    Public Sub New(ByRef frmFormExpedientesRelacionados As FormExpedientesRelacionados)
        Try
            m_iCurrentLanguage = ActualLanguage
            m_frmMeFormExpedientesRelacionados = frmFormExpedientesRelacionados
            ' For example, code "A-12" gives the form id "ExpRel A-12".
            m_frmMeFormExpedientesRelacionados.FormId = "ExpRel " + m_frmMeFormExpedientesRelacionados.CodigoExpediente

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub


    ''' <summary>
    ''' Fills the combo before anything sets its SelectedValue, then loads relations only when an
    ''' expediente code exists; with no code the list stays empty. Delete and go-to-record start
    ''' disabled because nothing is selected yet.
    ''' </summary>
    Friend Sub FormExpedientesRelacionados_Load()
        Try
            CargarCombo()
            If m_frmMeFormExpedientesRelacionados.CodigoExpediente <> "" Then
                'Rellenamos los controles
                m_frmMeFormExpedientesRelacionados.WinTextBoxExpediente.Text = m_frmMeFormExpedientesRelacionados.CodigoExpediente
                ' The owning expediente is fixed for this form, so its code is shown read-only.
                m_frmMeFormExpedientesRelacionados.WinTextBoxExpediente.Enabled = False

                CargarDataSetExpedientes()
                CargarDataSetExpedientesEnControl()
            End If

            'rellemos los títulos dl control
            CType(m_frmMeFormExpedientesRelacionados.WinListViewExpedientes, System.Windows.Forms.ListView).Columns(ColumnasListview.Expediente_Codigo).Text = ResourcesPool.GetString("textExpediente")
            CType(m_frmMeFormExpedientesRelacionados.WinListViewExpedientes, System.Windows.Forms.ListView).Columns(1).Text = ResourcesPool.GetString("TextRelacion")
            CType(m_frmMeFormExpedientesRelacionados.WinListViewExpedientes, System.Windows.Forms.ListView).Columns(2).Text = ResourcesPool.GetString("TextObservaciones")

            CType(m_frmMeFormExpedientesRelacionados.WinContextMenu, Gui.Forms.WinXPContextMenuGroup).Item(0)(MENU_ELIMINAR_INDEX).Enabled = False  'inhibimos eliminar
            CType(m_frmMeFormExpedientesRelacionados.WinContextMenu, Gui.Forms.WinXPContextMenuGroup).Item(0)(MENU_IR_FICHA).Enabled = False  'inhibimos ir a ficha

            ' When TORNERA is True, the branch-office rights check is skipped and
            ' everything stays editable.
            If ComponentesDeServidor.Constantes.TORNERA = False Then
                ' The delegation code is taken from the first two characters of the archive code,
                ' so that code must have at least two characters or Substring throws.
                If Permisos.PermisosUsuario.TienePermisosEdicionDelegacion(m_frmMeFormExpedientesRelacionados.CodigoExpedienteArchivo.Substring(0, 2)) = False Then
                    'El usuario no tiene permisos de edición para esta delegación.
                    'Inhibimos los controles
                    ControlesModoConsultaDelegacion()

                    ' Remembered so that WinListViewExpedientes_SelectedIndexChanged can re-apply
                    ' the restriction after it enables menu items.
                    m_bDelegacionConsulta = True

                End If
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub


    ''' <summary>
    ''' Reloads the combo, the relations and the column titles when the language changed or on the
    ''' first call; the relations are fetched with ActualLanguage, so reloading them refreshes any
    ''' localized text in the rows. The window title is reset on every call.
    ''' </summary>
    Friend Sub ChangeLanguage()
        Try
            'Si cambia el idioma, rellenamos el combo
            If Me.m_iCurrentLanguage <> ActualLanguage OrElse Not m_bLenguajeCargado Then
                m_iCurrentLanguage = ActualLanguage

                CargarCombo()
                CargarDataSetExpedientes()
                CargarDataSetExpedientesEnControl()

                ' Set only after the reload succeeds, so an exception leaves the flag false and
                ' the next call retries.
                m_bLenguajeCargado = True

                'rellemos los títulos dl control
                CType(m_frmMeFormExpedientesRelacionados.WinListViewExpedientes, System.Windows.Forms.ListView).Columns(ColumnasListview.Expediente_Codigo).Text = ResourcesPool.GetString("textCodigo")
                CType(m_frmMeFormExpedientesRelacionados.WinListViewExpedientes, System.Windows.Forms.ListView).Columns(1).Text = ResourcesPool.GetString("TextRelacion")
                CType(m_frmMeFormExpedientesRelacionados.WinListViewExpedientes, System.Windows.Forms.ListView).Columns(2).Text = ResourcesPool.GetString("TextObservaciones")
            End If

            ' Title is the localized caption, a space and the expediente code.
            m_frmMeFormExpedientesRelacionados.Text = Generic.Resources.ResourcesPool.GetString("TextExpedientesRelacionados") + " " + m_frmMeFormExpedientesRelacionados.CodigoExpediente

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub


    ''' <summary>
    ''' Copies the selected row into the detail controls and enables delete and go-to-record, or
    ''' clears them when nothing is selected. The list item index is used as the row index of the
    ''' ExpedientesRelacionados table, which holds only while the list was bound from that table in
    ''' the same order.
    ''' </summary>
    Friend Sub WinListViewExpedientes_SelectedIndexChanged()
        Try
            If CType(m_frmMeFormExpedientesRelacionados.WinListViewExpedientes, System.Windows.Forms.ListView).SelectedItems.Count > 0 Then
                Dim iIndex As Integer = CType(m_frmMeFormExpedientesRelacionados.WinListViewExpedientes, System.Windows.Forms.ListView).SelectedItems.Item(0).Index

                ' A null observation leaves the text box with its previous content rather than
                ' clearing it.
                If Not IsDBNull(m_dSetExpedientes.Tables(EXPEDIENTES_RELACIONADOS).Rows(iIndex)("observaciones")) Then
                    m_frmMeFormExpedientesRelacionados.WinTextBoxObservaciones.Text = m_dSetExpedientes.Tables(EXPEDIENTES_RELACIONADOS).Rows(iIndex)("observaciones")
                End If

                If Not IsDBNull(m_dSetExpedientes.Tables(EXPEDIENTES_RELACIONADOS).Rows(iIndex)("id_tipo_relacion")) Then
                    m_frmMeFormExpedientesRelacionados.WinComboBoxTiposRelacion.SelectedValue = m_dSetExpedientes.Tables(EXPEDIENTES_RELACIONADOS).Rows(iIndex)("id_tipo_relacion")
                Else
                    ' A null relation type sets the combo to 0, while an empty selection below
                    ' sets it to 1.
                    m_frmMeFormExpedientesRelacionados.WinComboBoxTiposRelacion.SelectedValue = 0
                End If

                m_frmMeFormExpedientesRelacionados.WinTextBoxExpRelacionado.Text = m_dSetExpedientes.Tables(EXPEDIENTES_RELACIONADOS).Rows(iIndex)("expediente_codigo")

                CType(m_frmMeFormExpedientesRelacionados.WinContextMenu, Gui.Forms.WinXPContextMenuGroup).Item(0)(MENU_ELIMINAR_INDEX).Enabled = True 'activamos eliminar
                CType(m_frmMeFormExpedientesRelacionados.WinContextMenu, Gui.Forms.WinXPContextMenuGroup).Item(0)(MENU_IR_FICHA).Enabled = True 'activamos ir a ficha

                ' Stored for IraFicha; this column is one of those removed from the list copy, so
                ' it is read from the DataSet rather than the list.
                m_iIdExpediente = m_dSetExpedientes.Tables(EXPEDIENTES_RELACIONADOS).Rows(iIndex)("id_Expediente")
            Else

                m_frmMeFormExpedientesRelacionados.WinComboBoxTiposRelacion.SelectedValue = 1
                m_frmMeFormExpedientesRelacionados.WinTextBoxExpRelacionado.Text = ""
                m_frmMeFormExpedientesRelacionados.WinTextBoxObservaciones.Text = ""

                CType(m_frmMeFormExpedientesRelacionados.WinContextMenu, Gui.Forms.WinXPContextMenuGroup).Item(0)(MENU_ELIMINAR_INDEX).Enabled = False 'inhibimos eliminar
                CType(m_frmMeFormExpedientesRelacionados.WinContextMenu, Gui.Forms.WinXPContextMenuGroup).Item(0)(MENU_IR_FICHA).Enabled = False  'inhibimos ir a ficha

                m_iIdExpediente = 0
            End If

            ' Runs after the menu items were enabled above, so a read-only delegation always ends
            ' with add and delete disabled.
            If m_bDelegacionConsulta = True Then
                'El usuario no tiene permisos de edición para esta delegación.
                'Inhibimos los controles
                ControlesModoConsultaDelegacion()

            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Asks for confirmation, then deletes the selected relation through the server when the first
    ''' two columns of its row hold the same id. On success the row is deleted and accepted so the
    ''' DataSet no longer contains it, and the list is rebound so positions match the table again;
    ''' on failure an error is shown and the DataSet is untouched. Delete and go-to-record are
    ''' disabled in both cases because the selection is no longer valid.
    ''' </summary>
    Friend Sub Eliminar()

        Dim iIdExpRelador, iIdExpRelacionado As Integer
        Dim bResult As Boolean

        Try
            If m_frmMeFormExpedientesRelacionados.CodigoExpediente <> "" Then
                If Gui.Forms.WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextEliminarExpedienteRelacionado"), MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then

                    ' Assumes an item is selected; SelectedItems(0) throws on an empty selection,
                    ' which the catch turns into a LogSavedException.
                    Dim iIndex As Integer = CType(m_frmMeFormExpedientesRelacionados.WinListViewExpedientes, System.Windows.Forms.ListView).SelectedItems(0).Index

                    iIdExpRelador = CType(m_dSetExpedientes.Tables(EXPEDIENTES_RELACIONADOS).Rows(iIndex)(0), Integer) 'el relator esta en la primera columna
                    iIdExpRelacionado = CType(m_dSetExpedientes.Tables(EXPEDIENTES_RELACIONADOS).Rows(iIndex)(1), Integer)

                    If iIdExpRelador = iIdExpRelacionado Then
                        bResult = EliminarExpedienteRelacionado(m_frmMeFormExpedientesRelacionados.IdExpediente, iIdExpRelador)

                        If bResult = True Then
                            'Borramos la fila del dataset
                            m_dSetExpedientes.Tables(EXPEDIENTES_RELACIONADOS).Rows(iIndex).Delete()
                            ' AcceptChanges removes the deleted row physically, so later row
                            ' indexes line up with the rebound list.
                            m_dSetExpedientes.AcceptChanges()

                            'repintamos el control
                            CargarDataSetExpedientesEnControl()


                            m_frmMeFormExpedientesRelacionados.WinTextBoxExpRelacionado.Text = ""
                            m_frmMeFormExpedientesRelacionados.WinComboBoxTiposRelacion.SelectedValue = Nothing

                            m_iIdExpediente = 0
                            iIndex = ID_EXPEDIENTE_NUEVO

                        Else
                            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.GetString("TextExpedienteRelacionadoNoBorrado"))
                        End If

                        CType(m_frmMeFormExpedientesRelacionados.WinContextMenu, Gui.Forms.WinXPContextMenuGroup).Item(0)(MENU_ELIMINAR_INDEX).Enabled = False  'inhibimos eliminar
                        CType(m_frmMeFormExpedientesRelacionados.WinContextMenu, Gui.Forms.WinXPContextMenuGroup).Item(0)(MENU_IR_FICHA).Enabled = False  'inhibimos ir a ficha

                    Else
                        'Relación de otro expediente. No se puede borrar desde aquí.
                        Gui.Forms.WinMsgForm.ShowMsg(ResourcesPool.GetString("TextExpedienteRelacionadoNoBorradoEnOtroExpediente"))

                    End If
                End If
            Else
                'means no expediente selected, it cant occurs
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Creates a relation from the detail fields; on success clears them and reloads from the
    ''' server so the new row appears with its ids. On failure the entered values stay in place so
    ''' the user can correct them.
    ''' </summary>
    Friend Sub Anadir()
        Try
            Dim bResult As Boolean

            bResult = CrearExpedienteRelacionado()

            If bResult = True Then
                m_frmMeFormExpedientesRelacionados.WinTextBoxExpRelacionado.Text = ""
                m_frmMeFormExpedientesRelacionados.WinTextBoxObservaciones.Text = ""
                m_frmMeFormExpedientesRelacionados.WinComboBoxTiposRelacion.SelectedValue = Nothing

                CargarDataSetExpedientes()
                CargarDataSetExpedientesEnControl()

            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Opens the record of the related expediente chosen in the list by raising FormShow with a new
    ''' FormExpediente; does nothing when no row is selected.
    ''' </summary>
    Friend Sub IraFicha()
        Try
            'Debemos de abrir un nuevo FormExpediente con el idExpediente relacionado.
            If m_iIdExpediente <> 0 Then
                Dim FormExpe As New FormExpediente(m_iIdExpediente)
                RaiseEvent FormShow(FormExpe, True)
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

#End Region

#Region "métodos privados"

    ''' <summary>
    ''' Disables add and delete in the first context-menu group; go-to-record stays available so the
    ''' user can still open related records.
    ''' </summary>
    Private Sub ControlesModoConsultaDelegacion()
        Try
            m_frmMeFormExpedientesRelacionados.m_WXPcontextMenu.Item(0)(MENU_ANADIR_INDEX).Enabled = False 'inhibimos anadir
            m_frmMeFormExpedientesRelacionados.m_WXPcontextMenu.Item(0)(MENU_ELIMINAR_INDEX).Enabled = False 'inhibimos borrar

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Fetches the relation types in the current language from the client cache into a fresh
    ''' DataSet and binds them as the combo source, showing Nombre and using the type id as value.
    ''' </summary>
    Private Sub CargarCombo()
        Dim oCBD As CacheBDCliente
        Try
            oCBD = New CacheBDCliente
            m_dSetTipos = New DataSet
            oCBD.DameTablaEnIdioma(m_dSetTipos, TIPOS_EXPEDIENTES_RELACION, "Id_Tipo_Relacion", ActualLanguage)
            m_frmMeFormExpedientesRelacionados.WinComboBoxTiposRelacion.DataSource = m_dSetTipos.Tables(TIPOS_EXPEDIENTES_RELACION)
            m_frmMeFormExpedientesRelacionados.WinComboBoxTiposRelacion.DisplayMember = "Nombre"
            m_frmMeFormExpedientesRelacionados.WinComboBoxTiposRelacion.ValueMember = TIPOS_EXPEDIENTES_RELACION + ".Id_Tipo_Relacion"

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Looks up the delegation row for the connected user's delegation id in the client cache and
    ''' returns its codigo_delegacion from the first matching row, or an empty string when none
    ''' matches.
    ''' </summary>
    Private Function DameDelegacionCodigoUsuarioConectado() As String
        Dim oCBD As CacheBDCliente
        Dim dSet As DataSet
        Dim sCodDelegacion As String

        Try
            sCodDelegacion = ""
            dSet = New DataSet
            oCBD = New CacheBDCliente

            oCBD.DameTabla(dSet, "Datos_Entidades_Colegios_Delegaciones", "id_entidad_delegacion=" & EstadoDeUsuario.CodigoDelegacion)

            If dSet.Tables(0).Rows.Count > 0 Then
                sCodDelegacion = dSet.Tables(0).Rows(0)("codigo_delegacion")
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            oCBD = Nothing
            dSet = Nothing
        End Try

        Return sCodDelegacion
    End Function

    ''' <summary>
    ''' Replaces m_dSetExpedientes with the relations of the form's expediente id as returned by the
    ''' server in the current language; callers must rebind the list afterwards to keep indexes
    ''' aligned.
    ''' </summary>
    Private Sub CargarDataSetExpedientes()
        Dim oExpediente As Expediente
        Try
            oExpediente = New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente
            m_dSetExpedientes = oExpediente.DameExpedientesRelacionados(m_frmMeFormExpedientesRelacionados.IdExpediente, ActualLanguage)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            oExpediente = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Binds a copy of the relations table with its three id columns removed, so the list shows
    ''' only the visible columns while the original keeps the ids that selection and deletion read.
    ''' </summary>
    Private Sub CargarDataSetExpedientesEnControl()
        Dim dTempExpedientes As DataTable
        Try
            dTempExpedientes = m_dSetExpedientes.Tables(0).Copy
            dTempExpedientes.Columns.Remove("id_expediente")
            dTempExpedientes.Columns.Remove("id_expediente_rel")
            dTempExpedientes.Columns.Remove("id_tipo_relacion")

            'rellenamos el control con los resultados del dataset
            m_frmMeFormExpedientesRelacionados.WinListViewExpedientes.Bind(dTempExpedientes)

            'Cambiamos el tamaño de las columnas
            CType(m_frmMeFormExpedientesRelacionados.WinListViewExpedientes, System.Windows.Forms.ListView).Columns(0).Width = 80
            ' Fixed widths of 80, 150 and 250 for the code, relation and observations columns.
            CType(m_frmMeFormExpedientesRelacionados.WinListViewExpedientes, System.Windows.Forms.ListView).Columns(1).Width = 150
            CType(m_frmMeFormExpedientesRelacionados.WinListViewExpedientes, System.Windows.Forms.ListView).Columns(2).Width = 250

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            dTempExpedientes = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Thin wrapper returning the server's result for removing the relation between the two ids.
    ''' </summary>
    Private Function EliminarExpedienteRelacionado(ByVal iIdExpediente As Integer, ByVal iIdExpRelacionado As Integer) As Boolean
        Dim oExpediente As Expediente
        Dim bResult As Boolean

        Try
            oExpediente = New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente

            bResult = oExpediente.EliminaExpedienteRelacionado(iIdExpediente, iIdExpRelacionado)

            Return bResult

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            oExpediente = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Validates the typed code, rejects codes already listed, resolves the code to an id on the
    ''' server and creates the relation with the chosen type, observations and connected user.
    ''' Returns True only when the server reports success; every other path shows a message and
    ''' returns False, and an empty form code returns False silently.
    ''' </summary>
    Private Function CrearExpedienteRelacionado() As Boolean
        Dim oExpediente As Expediente
        Dim sCodExpediente As String
        Dim bExisteRelacion As Boolean
        Dim iIdExpedienteRel As Integer
        Dim bResult As Boolean

        Try
            If m_frmMeFormExpedientesRelacionados.CodigoExpediente <> "" Then 'Si no puede crear un nuevo expediente
                ' Trimmed so that spaces around the code do not defeat the duplicate check or the
                ' server lookup.
                sCodExpediente = m_frmMeFormExpedientesRelacionados.WinTextBoxExpRelacionado.Text.Trim

                If sCodExpediente <> "" Then
                    Dim i As Integer

                    oExpediente = New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente

                    'Comprobamos que no exista ya la relacion
                    For i = 0 To CType(m_frmMeFormExpedientesRelacionados.WinListViewExpedientes, System.Windows.Forms.ListView).Items.Count - 1
                        ' Compares against the visible code column as an exact, case-sensitive
                        ' string match.
                        If sCodExpediente = CType(m_frmMeFormExpedientesRelacionados.WinListViewExpedientes, System.Windows.Forms.ListView).Items(i).SubItems(ColumnasListview.Expediente_Codigo).Text Then
                            bExisteRelacion = True
                        End If
                    Next

                    If bExisteRelacion = False Then
                        'El la tabla de expedientes debe existir un registro con codExpediente
                        'Se comprueba desde aquí para avisar al usuario que no hay expediente.
                        iIdExpedienteRel = oExpediente.ExisteExpedienteFromCodigo(sCodExpediente, False)

                        ' ExisteExpedienteFromCodigo is treated as returning -1 when no expediente
                        ' has that code.
                        If iIdExpedienteRel <> -1 Then
                            bResult = oExpediente.CreaExpedienteRelacionado(m_frmMeFormExpedientesRelacionados.IdExpediente, iIdExpedienteRel, New Generic.ServiceComponents.Number(m_frmMeFormExpedientesRelacionados.WinComboBoxTiposRelacion.SelectedValue), m_frmMeFormExpedientesRelacionados.WinTextBoxObservaciones.Text, EstadoDeUsuario.UsuarioConectado)

                            If bResult = False Then
                                Gui.Forms.WinMsgForm.ShowError(ResourcesPool.GetString("TextNoSePudoRelacionar"))
                            End If

                        Else
                            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.GetString("TextExpedienteNoExiste"))
                        End If
                    Else
                        Gui.Forms.WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageExpedienteYaRelacionado"))
                    End If

                Else
                    Gui.Forms.WinMsgForm.ShowError(ResourcesPool.GetString("TextFaltanDatos"))
                    ' Writes back the trimmed text so blank input is cleared before focus returns
                    ' to the field.
                    m_frmMeFormExpedientesRelacionados.WinTextBoxExpRelacionado.Text = m_frmMeFormExpedientesRelacionados.WinTextBoxExpRelacionado.Text.Trim
                    m_frmMeFormExpedientesRelacionados.WinTextBoxExpRelacionado.Focus()
                End If
            Else
                'viene de Nuevo
            End If

            ' bResult is still False here on every path except a successful server call.
            Return bResult
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            oExpediente = Nothing
        End Try
    End Function



#End Region


End Class
