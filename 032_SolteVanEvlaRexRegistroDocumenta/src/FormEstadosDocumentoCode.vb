' Drives the document-states dialog: it lists the states already assigned to the form's document
' and offers the remaining state types for adding. It calls the server-side Documento component
' with m_iIdDocumento and m_iIdExpediente to insert or delete a state. Construction runs
' CommonInit, which sets resource keys, loads both combos and shows the delete button according to
' the EdicionRegistro permission. CommonInit also disables the add and delete buttons when the
' document's states are not all active in the workflow. CargarCombos must load the document's
' states before the available types, because the type list is filtered against m_dTableEstados.
' Every add or delete reloads both combos so the two lists stay complementary.
Option Strict Off
Option Explicit On

Public Class FormEstadosDocumentoCode
    Private m_frm As FormEstadosDocumento
    ''' <summary>
    ''' Created in CommonInit and handed out through the WinContextMenu property.
    ''' </summary>
    Private m_WXPContextMenuGroup As Gui.Forms.WinXPContextMenuGroup
    Private Const KEY_INSERTADO_OK As String = "TextInsertadoOK"
    Private Const KEY_BORRADO_OK As String = "TextBorradoOK"
    Private Const KEY_DOC_NO_ACTIVO_EN_WF As String = "TextDocNoActivoEnWF"
    ''' <summary>
    ''' Recreated by every CargarCombos call, then filled with the TIPOS_ESTADOS_DOCUMENTO table in
    ''' the current language, from which the document's existing states are removed.
    ''' </summary>
    Private m_dSetTipos As DataSet
    ''' <summary>
    ''' States already assigned to the document; CargarComboEstadosDocumento fills it and
    ''' CargarComboTiposEstadosDocumento reads it to filter the available types, so it must be
    ''' loaded first.
    ''' </summary>
    Private m_dTableEstados As DataTable

    Friend Sub New(ByVal form As FormEstadosDocumento)
        MyBase.New()

        ' A LogSavedException has already been logged and is passed on unchanged; any other
        ' exception is written once to the remote log and replaced by a LogSavedException. Every
        ' method in this class uses the same pattern.
        Try

            m_frm = form
            CommonInit()

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try

    End Sub


    Private Sub CommonInit()

        Try

            SetResourceKeys()

            m_WXPContextMenuGroup = New Gui.Forms.WinXPContextMenuGroup()
            InitContextMenu()

            CargarCombos()

            ' Both flags come from the same EdicionRegistro check, so the delete button is visible
            ' exactly when the user has that permission.
            Dim bTieneSoloPermisosDeConsulta As Boolean = Seguridad.Permisos.PermisosUsuario.TienePermisosPara(Seguridad.Permisos.Funcionalidades.EdicionRegistro)
            Dim bEsComponenteDeEstadosRegistral As Boolean = _
                Seguridad.Permisos.PermisosUsuario.TienePermisosPara(Seguridad.Permisos.Funcionalidades.EdicionRegistro)
            If (bTieneSoloPermisosDeConsulta Or bEsComponenteDeEstadosRegistral) Then
                m_frm.WinButtonBorrar.Visible = True
            Else
                m_frm.WinButtonBorrar.Visible = False
            End If

            Dim oDocs As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
            Dim bResult As Boolean
            ' If the server reports that not all of the document's states are active in the
            ' workflow, the user is told and the add and delete buttons are disabled.
            bResult = oDocs.TieneTodosLosEstadosActivosEnWorkflow(m_frm.m_iIdExpediente, m_frm.m_iIdDocumento)
            If (bResult = False) Then

                Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString(KEY_DOC_NO_ACTIVO_EN_WF))
                m_frm.Refresh()
                DeshabilitarControlesDelForm()

            End If
            oDocs = Nothing

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try

    End Sub

    Friend Sub SetResourceKeys()

        Try

            m_frm.ResourceKeyForText = "TextEstadosDocumento"

            m_frm.WinLabelEstadosDocumento.ResourceKeyForText = "TextEstadosDocumento"
            m_frm.WinLabelTodosEstados.ResourceKeyForText = "TextEstadosDisponibles"
            m_frm.btCancel.ResourceKeyForText = "TextCancel"
            m_frm.WinButtonBorrar.ResourceKeyForText = "TextOperador<"
            m_frm.WinButtonAdd.ResourceKeyForText = "TextOperador>"

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub


    Private Sub InitContextMenu()
        Dim oContextMenu As Gui.Forms.WinXPContextMenu
        Dim oItemMn As Gui.Forms.WinXPContextMenuItem
        Try
            oContextMenu = New Gui.Forms.WinXPContextMenu()
            oContextMenu.Name = "Documentos"
            oContextMenu.ResourceKeyForText = "TextDocumentos"

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the group created in CommonInit, typed as a WinPanel for the caller.
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel
        Get
            Return m_WXPContextMenuGroup
        End Get
    End Property

    '    En este método cargaremos el combo de tipos de estados
    Private Sub CargarComboTiposEstadosDocumento()

        Dim cacheBD As CacheBDCliente
        Dim dtblEstados, dtblFound As DataTable
        Dim drResultRow As DataRow
        Dim lcvResult As Gui.Forms.WinComboBoxItem
        Dim i As Integer
        Dim bTieneSoloPermisosDeConsulta As Boolean
        Dim bEsComponenteDeEstadosRegistral As Boolean
        Dim drowEstado As DataRow

        Try

            bTieneSoloPermisosDeConsulta = Seguridad.Permisos.PermisosUsuario.TienePermisosPara(Seguridad.Permisos.Funcionalidades.EdicionRegistro)
            bEsComponenteDeEstadosRegistral = _
                Seguridad.Permisos.PermisosUsuario.TienePermisosPara(Seguridad.Permisos.Funcionalidades.EdicionRegistro)

            cacheBD = New CacheBDCliente()
            ' The columns arrive with table-qualified names such as
            ' TIPOS_ESTADOS_DOCUMENTO.Id_Estado_Documento. That column is made the primary key
            ' because Rows.Find below needs one and would throw without it.
            cacheBD.DameTablaEnIdioma(m_dSetTipos, "TIPOS_ESTADOS_DOCUMENTO", "Id_Estado_Documento", Generic.Resources.ResourcesPool.ActualLanguage)
            dtblEstados = m_dSetTipos.Tables("TIPOS_ESTADOS_DOCUMENTO")
            dtblEstados.PrimaryKey = New DataColumn() {dtblEstados.Columns("TIPOS_ESTADOS_DOCUMENTO.Id_Estado_Documento")}

            ' quitamos los estados que ya tiene el documento de la lista de estados disponibles
            For Each drowEstado In m_dTableEstados.Rows
                ' For example, if the document already has states 3 and 7, both rows are found and
                ' removed, so neither type is offered again; an ID missing from the type table is
                ' ignored.
                drResultRow = dtblEstados.Rows.Find(drowEstado.Item("ID_Estado_Documento"))
                If (drResultRow IsNot Nothing) Then
                    dtblEstados.Rows.Remove(drResultRow)
                End If
            Next

            m_frm.Tipos_Estados_Documento.Items.Clear()

            ' rellenamos el combo
            For i = 0 To dtblEstados.Rows.Count - 1
                drResultRow = dtblEstados.Rows(i)
                ' Rows.Remove takes rows out of the collection, so this only skips rows that are
                ' still present but marked deleted.
                If (drResultRow.RowState = DataRowState.Deleted) Then
                    Continue For
                End If

                lcvResult = New Gui.Forms.WinComboBoxItem()
                lcvResult.DisplayText = CStr(drResultRow.Item("Nombre"))
                lcvResult.Value = drResultRow.Item("Tipos_Estados_Documento.Id_Estado_Documento")

                ' Both flags hold the same EdicionRegistro result. When the user has that
                ' permission, every remaining type is added and the ID 20 test only picks the
                ' branch. Without it, the combo stays empty.
                If (bTieneSoloPermisosDeConsulta) AndAlso (CInt(lcvResult.Value) = 20) Then
                    m_frm.Tipos_Estados_Documento.Items.Add(lcvResult)
                ElseIf bEsComponenteDeEstadosRegistral Then
                    m_frm.Tipos_Estados_Documento.Items.Add(lcvResult)
                End If

            Next i
            ' The combo shows DisplayText; AñadirEstado reads Value, the state type ID, from the
            ' selected item.
            m_frm.Tipos_Estados_Documento.DisplayMember = "DisplayText"
            m_frm.Tipos_Estados_Documento.ValueMember = "Value"

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    'En este método cargaremos el combo de estados del documento
    Private Sub CargarComboEstadosDocumento()

        Dim oDoc As SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
        Dim i As Integer
        Dim dRow As DataRow
        Dim oItem As Gui.Forms.WinComboBoxItem
        Dim bTieneSoloPermisosDeConsulta As Boolean
        Try

            oDoc = New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
            ' Fetches the document's states in the current language and keeps them for the type
            ' filter that runs next.
            m_dTableEstados = oDoc.DameEstadosDocumento(m_frm.m_iIdDocumento, _
                                                    m_frm.m_iIdExpediente, _
                                                    Generic.Resources.ResourcesPool.ActualLanguage)
            m_frm.Estados_Documento.Items.Clear()

            bTieneSoloPermisosDeConsulta = Seguridad.Permisos.PermisosUsuario.TienePermisosPara(Seguridad.Permisos.Funcionalidades.EdicionRegistro)
            For i = 0 To m_dTableEstados.Rows.Count - 1
                dRow = m_dTableEstados.Rows(i)
                oItem = New Gui.Forms.WinComboBoxItem()
                If (Not bTieneSoloPermisosDeConsulta) Then
                    ' Each entry shows the start date (formatted by the current culture), the name
                    ' and the last modifying user, separated by three spaces. Both branches build
                    ' the same text.
                    oItem.DisplayText = CStr(CDate(dRow.Item("Fecha_Inicial")).ToString() & "   " & dRow.Item("Nombre") & "   " & dRow.Item("Ultima_Modificacion_Usuario"))
                Else
                    oItem.DisplayText = CStr(CDate(dRow.Item("Fecha_Inicial")).ToString() & "   " & dRow.Item("Nombre") & "   " & dRow.Item("Ultima_Modificacion_Usuario"))
                End If
                ' Holds the state's Id_Estado_Documento, which BorrarEstado passes to the server.
                oItem.Value = dRow.Item("Id_Estado_Documento")
                m_frm.Estados_Documento.Items.Add(oItem)
            Next i


            m_frm.Estados_Documento.DisplayMember = "DisplayText"
            m_frm.Estados_Documento.ValueMember = "Value"


        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    Friend Sub CargarCombos()

        Try

            ' A new DataSet per load means the type table filtered by the previous load is not
            ' reused.
            m_dSetTipos = New DataSet()
            ' The order matters because the type list is filtered against the m_dTableEstados
            ' loaded here.
            CargarComboEstadosDocumento()
            CargarComboTiposEstadosDocumento()

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try

    End Sub

    Friend Sub ChangeMultiLanguage(ByVal oMultilanguage As Generic.Resources.ResourcesPool)

        Try

            ' Both loaders pass ResourcesPool.ActualLanguage, so reloading fetches state names in
            ' the newly active language.
            CargarCombos()

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>Deshabilita los controles de interacción del Form</summary>
    Friend Sub DeshabilitarControlesDelForm()
        Try

            ' Only these two buttons are disabled; the combos and the cancel button stay usable.
            m_frm.WinButtonAdd.Enabled = False
            m_frm.WinButtonBorrar.Enabled = False

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    Friend Sub AñadirEstado()

        Dim oDoc As SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
        Dim dRow As Gui.Forms.WinComboBoxItem
        Try

            ' With no type selected there is nothing to insert, so the method returns without
            ' doing anything.
            If (m_frm.Tipos_Estados_Documento.SelectedItem Is Nothing) Then
            Else
                oDoc = New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento()
                dRow = CType(m_frm.Tipos_Estados_Documento.SelectedItem, Gui.Forms.WinComboBoxItem)
                m_frm.Cursor = Cursors.WaitCursor
                ' Records the selected type as a new state of the document for the connected user.
                ' The reload afterwards moves that type from the available list into the
                ' document's list.
                oDoc.InsertarEstadoDocumento(m_frm.m_iIdDocumento, _
                                             m_frm.m_iIdExpediente, _
                                             CInt(dRow.Value), _
                                             CType(EstadoDeUsuario.UsuarioConectado, Object))
                CargarCombos()
                m_frm.Cursor = Cursors.Default
            End If

        Catch ex As Generic.Log.LogSavedException
            ' The cursor is also reset in each catch, so a failed server call does not leave the
            ' wait cursor showing.
            m_frm.Cursor = Cursors.Default
            Throw ex
        Catch ex As Exception
            m_frm.Cursor = Cursors.Default
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try

    End Sub

    Friend Sub BorrarEstado()

        Dim oDoc As SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
        Dim dRow As Gui.Forms.WinComboBoxItem

        Try

            ' With no state selected there is nothing to delete, so the method returns without
            ' doing anything.
            If (m_frm.Estados_Documento.SelectedItem Is Nothing) Then
            Else

                oDoc = New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento()
                dRow = CType(m_frm.Estados_Documento.SelectedItem, Gui.Forms.WinComboBoxItem)
                m_frm.Cursor = Cursors.WaitCursor


                ' Deletes the state whose ID the selected item holds. Once it is gone from
                ' m_dTableEstados, the reload no longer filters out its type, so the type is
                ' offered again.
                oDoc.BorraEstadoDocumento(m_frm.m_iIdDocumento, _
                                          m_frm.m_iIdExpediente, _
                                          CInt(dRow.Value), _
                                          CType(EstadoDeUsuario.UsuarioConectado, Object))

                CargarCombos()
                m_frm.Cursor = Cursors.Default
            End If

        Catch ex As Generic.Log.LogSavedException
            m_frm.Cursor = Cursors.Default
            Throw ex
        Catch ex As Exception
            m_frm.Cursor = Cursors.Default
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try

    End Sub

    Friend Sub btCancel_Click()
        Try

            ' Close ends the dialog and Dispose releases its controls; m_frm still points at the
            ' disposed form afterwards.
            m_frm.Close()
            m_frm.Dispose()

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try


    End Sub

End Class
