' Drives a user management form: it reads whether the logged-in user has global-administrator
' rights, loads the users DataSet from the Usuarios server component, binds it to the form's list
' view and turns the raw active flag into localized text and an icon. Click and selection handlers
' then enable or disable the activate, deactivate and new-password menu entries from that
' permission flag, the TORNERA constant and whether the selected row is the connected user. The
' toggle, password and go-to-person actions read the selected list item, call Usuarios, and the
' toggle reloads the DataSet and the list on success. Load must run CargarPermisos first, because
' the other handlers read the flag it sets, and the DataSet must be loaded before it is bound.
' Each method except CargarPermisos logs unexpected exceptions remotely and throws a new
' LogSavedException, passing an already-logged LogSavedException through.
Option Explicit On 
Option Strict On

Imports System
Imports System.Data
Imports System.Collections
Imports System.Windows.Forms

Imports Gui.Forms

Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.ServiceComponents
Imports Generic.Security
Imports Generic.Resources

Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Arquitectos

Public Class FormGestionUsuariosCode

    ''' <summary>
    ''' Form whose controls this class drives; it is set once by the constructor's cast.
    ''' </summary>
    Private m_frmMeFormGestionUsuarios As FormGestionUsuarios
    ''' <summary>
    ''' Users DataSet, replaced on each reload; its first table is also reached as "SEG_Usuarios"
    ''' and is the source for both the list and the active-user count.
    ''' </summary>
    Private m_dSetUsuarios As DataSet
    ''' <summary>
    ''' Set during Load by CargarPermisos; it stays False when there is no permissions object or the
    ''' check fails.
    ''' </summary>
    Private m_bPermisoGestionAdministradorGlobal As Boolean

    Private Const CERO As String = "0"
    ''' <summary>
    ''' Value of the active column, as text, that marks an active user in a freshly bound list row.
    ''' </summary>
    Private Const UNO As String = "1"

#Region "Constructor"

    ''' <summary>
    ''' A form that is not a FormGestionUsuarios makes the cast throw; that error is logged and
    ''' replaced with a LogSavedException.
    ''' </summary>
    Public Sub New(ByRef frmFormGestionUsuarios As Form)

        Try
            m_frmMeFormGestionUsuarios = CType(frmFormGestionUsuarios, FormGestionUsuarios)

        Catch exLogSaved As LogSavedException
            ' Rethrown as is so an error already logged further down is not logged a second time.
            Throw exLogSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#End Region



    ''' <summary>
    ''' Order matters: the permission flag and the DataSet must exist before the list is filled and
    ''' the menu entries are set.
    ''' </summary>
    Public Sub FormGestionUsuarios_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try

            'Cargo mis permisos
            CargarPermisos()

            'Cargo los datos en los controles
            CargarDataSetUsuarios()

            'Cargo los Usuarios en el ListView
            CargarDataSetUsuariosEnControles()

            'Permiso para alta, con el administrador global puede dar altas, asi como el usuario tortafen del estudio
            If (m_bPermisoGestionAdministradorGlobal = True Or _
               (ComponentesDeServidor.Constantes.TORNERA AndAlso EstadoDeUsuario.UsuarioConectadoEsPropietario = True)) Then

                ' Creating users is allowed for a global administrator, or, when TORNERA is set,
                ' for the owner; with the flag False, TORNERA True and the owner connected, the
                ' entry is enabled.
                m_frmMeFormGestionUsuarios.m_WinxpMenuAltaUsuario.Enabled = True

                ' The authorised-user entry is only touched when TORNERA is set.
                If ComponentesDeServidor.Constantes.TORNERA Then
                    m_frmMeFormGestionUsuarios.m_WinxpMenuAltaAutorizado.Enabled = True
                End If
            Else
                'No puede crear usuarios
                m_frmMeFormGestionUsuarios.m_WinxpMenuAltaUsuario.Enabled = False
                If ComponentesDeServidor.Constantes.TORNERA Then
                    m_frmMeFormGestionUsuarios.m_WinxpMenuAltaAutorizado.Enabled = False
                End If

            End If

            'Deshabilito estas opciones hasta que seleccioneun usuario
            m_frmMeFormGestionUsuarios.m_WinxpMenuActivar.Enabled = False
            m_frmMeFormGestionUsuarios.m_WinxpMenuDesactivar.Enabled = False
            m_frmMeFormGestionUsuarios.m_WinxpMenuNuevaClave.Enabled = False

        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub


    ''' <summary>
    ''' Reads SelectedItems(0) without checking the count, so a click with nothing selected throws;
    ''' that error goes through the usual log-and-rethrow path.
    ''' </summary>
    Public Sub WinListViewUsuarios_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim bActivo As Boolean

        Try

            ' The state comes from the localized text that CargarDataSetUsuariosEnControles wrote
            ' over the raw flag, so it relies on that method having run in the current language.
            If m_frmMeFormGestionUsuarios.WinListViewUsuarios.SelectedItems(0).SubItems(1).Text = ResourcesPool.GetString("TextGestionUsuariosActivo") Then
                bActivo = True
            End If

            'Tiene permisos de alta usuarios todos los usuarios de TORNERA con perfil globales
            'y el usuario con perfil Propietario (capitanía)
            If (m_bPermisoGestionAdministradorGlobal = True Or _
                (ComponentesDeServidor.Constantes.TORNERA AndAlso EstadoDeUsuario.UsuarioConectado.ToLower = "userwebcall") Or _
                (ComponentesDeServidor.Constantes.TORNERA AndAlso EstadoDeUsuario.UsuarioConectadoEsPropietario = True)) Then

                ' Si el usuario que esta activo
                If bActivo = True Then
                    ' Privileged branch: a global administrator, or, under TORNERA, the
                    ' "userwebcall" account or the owner. For an active user, deactivation is
                    ' offered only when the row is not the connected user, compared trimmed and
                    ' case-insensitively, so nobody can deactivate themselves.
                    m_frmMeFormGestionUsuarios.m_WinxpMenuActivar.Enabled = False
                    'Si no estoy seleccionando el mismo, puedo desactivarlo
                    If Not (m_frmMeFormGestionUsuarios.WinListViewUsuarios.SelectedItems(0).SubItems(0).Text.Trim.ToLower() = EstadoDeUsuario.UsuarioConectado.ToLower()) Then
                        m_frmMeFormGestionUsuarios.m_WinxpMenuDesactivar.Enabled = True
                    Else
                        m_frmMeFormGestionUsuarios.m_WinxpMenuDesactivar.Enabled = False
                    End If
                    m_frmMeFormGestionUsuarios.m_WinxpMenuNuevaClave.Enabled = True
                Else 'Si no esta activado ni desactivado, puedo activarlo
                    ' Activation is offered only for another user; this If has no Else, so when
                    ' the connected user's own row is selected, the activate entry keeps whatever
                    ' state it had.
                    If Not (m_frmMeFormGestionUsuarios.WinListViewUsuarios.SelectedItems(0).SubItems(0).Text.Trim.ToLower() = EstadoDeUsuario.UsuarioConectado.ToLower()) Then
                        m_frmMeFormGestionUsuarios.m_WinxpMenuActivar.Enabled = True
                    End If
                    m_frmMeFormGestionUsuarios.m_WinxpMenuDesactivar.Enabled = False
                    m_frmMeFormGestionUsuarios.m_WinxpMenuNuevaClave.Enabled = False
                End If

            Else ' Usuarios estándar
                ' Standard users get all three entries off, except a new password for their own
                ' row.
                m_frmMeFormGestionUsuarios.m_WinxpMenuActivar.Enabled = False
                m_frmMeFormGestionUsuarios.m_WinxpMenuDesactivar.Enabled = False
                m_frmMeFormGestionUsuarios.m_WinxpMenuNuevaClave.Enabled = False
                If m_frmMeFormGestionUsuarios.WinListViewUsuarios.SelectedItems(0).SubItems(0).Text.Trim.ToLower = EstadoDeUsuario.UsuarioConectado.ToLower Then
                    m_frmMeFormGestionUsuarios.m_WinxpMenuNuevaClave.Enabled = True
                End If

            End If

        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Unlike the click handler, this checks only the global-administrator flag and does not
    ''' compare the row with the connected user before it offers deactivation.
    ''' </summary>
    Friend Sub WinListViewUsuarios_SelectedIndexChanged()

        Dim bActivo As Boolean

        Try

            ' With no selection, all three selection-dependent entries end up disabled.
            If m_frmMeFormGestionUsuarios.WinListViewUsuarios.SelectedItems.Count > 0 Then

                If m_frmMeFormGestionUsuarios.WinListViewUsuarios.SelectedItems(0).SubItems(1).Text = ResourcesPool.GetString("TextGestionUsuariosActivo") Then
                    bActivo = True
                End If


                If m_bPermisoGestionAdministradorGlobal = True Then
                    If bActivo = True Then

                        m_frmMeFormGestionUsuarios.m_WinxpMenuActivar.Enabled = False
                        m_frmMeFormGestionUsuarios.m_WinxpMenuDesactivar.Enabled = True
                        m_frmMeFormGestionUsuarios.m_WinxpMenuNuevaClave.Enabled = True

                    Else
                        m_frmMeFormGestionUsuarios.m_WinxpMenuActivar.Enabled = True
                        m_frmMeFormGestionUsuarios.m_WinxpMenuDesactivar.Enabled = False
                        m_frmMeFormGestionUsuarios.m_WinxpMenuNuevaClave.Enabled = False
                    End If
                Else
                    m_frmMeFormGestionUsuarios.m_WinxpMenuActivar.Enabled = False
                    m_frmMeFormGestionUsuarios.m_WinxpMenuDesactivar.Enabled = False
                    m_frmMeFormGestionUsuarios.m_WinxpMenuNuevaClave.Enabled = False
                    ' A non-administrator can change only their own password, matched trimmed and
                    ' case-insensitively against the connected user.
                    If m_frmMeFormGestionUsuarios.WinListViewUsuarios.SelectedItems(0).SubItems(0).Text.Trim.ToLower = EstadoDeUsuario.UsuarioConectado.ToLower Then
                        m_frmMeFormGestionUsuarios.m_WinxpMenuNuevaClave.Enabled = True
                    End If
                End If

            Else
                ' No hay un usuario seleccionado
                m_frmMeFormGestionUsuarios.m_WinxpMenuActivar.Enabled = False
                m_frmMeFormGestionUsuarios.m_WinxpMenuDesactivar.Enabled = False
                m_frmMeFormGestionUsuarios.m_WinxpMenuNuevaClave.Enabled = False
            End If


        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Switches the selected user between active and inactive on the server, then updates the row
    ''' and reloads the data.
    ''' </summary>
    Public Sub WinButtonAltaBaja_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim sNombreUsuario As String
        Dim bActivo, bContinuar As Boolean

        Dim bAlta As Boolean
        Dim iTotalUsuariosActivos As Integer
        Dim iImagen As Integer
        Dim mUsuarios As Usuarios
        Dim dvVista As DataView
        Dim sActivo As String

        Try
            bContinuar = True

            ' Counts active users in the last loaded DataSet, not in the list: the filter keeps
            ' current rows whose activo column equals 1.
            dvVista = New DataView(m_dSetUsuarios.Tables(0), "activo=1", "Id_Nombre_Usuario", DataViewRowState.CurrentRows)

            iTotalUsuariosActivos = dvVista.Count


            If m_frmMeFormGestionUsuarios.WinListViewUsuarios.SelectedItems.Count > 0 Then

                ' The item's Text is its first column, the user name, the same value the other
                ' handlers read as SubItems(0).
                sNombreUsuario = m_frmMeFormGestionUsuarios.WinListViewUsuarios.SelectedItems(0).Text

                If m_frmMeFormGestionUsuarios.WinListViewUsuarios.SelectedItems(0).SubItems(1).Text = ResourcesPool.GetString("TextGestionUsuariosActivo") Then
                    bActivo = True
                End If

                If bActivo = True Then
                    ' Refuses to deactivate the last active user: with one active user selected,
                    ' the count is 1, a message is shown and the server is not called.
                    If iTotalUsuariosActivos < 2 Then
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextSoloQuedaUnUsuario"))
                        bContinuar = False
                    Else
                        ' bAlta False means deactivate; image 1 and the "not active" text are what
                        ' the list uses for inactive rows.
                        bAlta = False
                        sActivo = ResourcesPool.GetString("TextGestionUsuariosNoActivo")
                        iImagen = 1
                    End If
                Else
                    ' Reactivating needs no count check; image 0 and the "active" text match an
                    ' active row.
                    bAlta = True
                    sActivo = ResourcesPool.GetString("TextGestionUsuariosActivo")
                    iImagen = 0
                End If

                If bContinuar = True Then
                    mUsuarios = New Usuarios()

                    ' Sends the trimmed name, the new state and the connected user; on True the
                    ' row is updated at once, and the DataSet is then reloaded so the next active
                    ' count reflects the change.
                    If mUsuarios.ActualizaEstadoUsuario(sNombreUsuario.Trim(), bAlta, EstadoDeUsuario.UsuarioConectado) = True Then

                        m_frmMeFormGestionUsuarios.WinListViewUsuarios.SelectedItems(0).ImageIndex = iImagen
                        m_frmMeFormGestionUsuarios.WinListViewUsuarios.SelectedItems(0).SubItems(1).Text = sActivo

                        If bAlta = True Then
                            m_frmMeFormGestionUsuarios.m_WinxpMenuActivar.Enabled = False
                            m_frmMeFormGestionUsuarios.m_WinxpMenuDesactivar.Enabled = True
                            m_frmMeFormGestionUsuarios.m_WinxpMenuNuevaClave.Enabled = True
                        Else
                            m_frmMeFormGestionUsuarios.m_WinxpMenuActivar.Enabled = True
                            m_frmMeFormGestionUsuarios.m_WinxpMenuDesactivar.Enabled = False
                            m_frmMeFormGestionUsuarios.m_WinxpMenuNuevaClave.Enabled = False
                        End If

                        CargarDataSetUsuarios()
                        CargarDataSetUsuariosEnControles()
                    Else
                        ' On a False result the list and the DataSet are left unchanged.
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextEstadoNoActualizado"))
                    End If

                End If

            Else
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextSeleccioneUsuario"))
            End If


        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Releases the reference whether the update succeeded or threw.
            mUsuarios = Nothing
        End Try


    End Sub

    ''' <summary>
    ''' Asks for a new password in a dialog and sends its hash for the selected user.
    ''' </summary>
    Public Sub WinButtonContrasena_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim bContinua As Boolean
        Dim oFormUsuario As FormUsuario
        Dim sPassword As String
        Dim bPasswordCambiado As Boolean
        Dim oAutenticacion As Autenticacion
        Dim mUsuarios As Usuarios
        Dim sNombreUsuario As String

        Try

            If m_frmMeFormGestionUsuarios.WinListViewUsuarios.SelectedItems.Count > 0 Then

                sNombreUsuario = m_frmMeFormGestionUsuarios.WinListViewUsuarios.SelectedItems(0).SubItems(0).Text

                oFormUsuario = New FormUsuario(sNombreUsuario.Trim())
                oFormUsuario.ApplyStyle(SolteVan.EvlaRex.Constantes.oEstilo)
                oFormUsuario.ChangeLanguage(ResourcesPool.Manager)
                bContinua = True

                'Compruebo si el usuario existe
                While (bContinua)
                    ' The dialog is shown again while it returns Retry; any other result ends the
                    ' loop, and only OK records a password, so Cancel changes nothing.
                    If (oFormUsuario.ShowDialog() <> DialogResult.Retry) Then
                        bContinua = False
                        If oFormUsuario.DialogResult = DialogResult.OK Then
                            bPasswordCambiado = True
                            sPassword = oFormUsuario.Password
                        End If
                    End If
                End While


                If bPasswordCambiado = True Then

                    oAutenticacion = New Autenticacion()
                    ' The trimmed password is replaced by its hash before the call, so the server
                    ' receives the hash.
                    sPassword = Generic.ServiceComponents.Utilities.GeneraHash(sPassword.Trim())

                    'Esta instanciando aqui para no sobresaturar el servidor de enterprise.
                    mUsuarios = New Usuarios()

                    If mUsuarios.ActualizaPasswordUsuario(sNombreUsuario.Trim(), sPassword, EstadoDeUsuario.UsuarioConectado) = True Then
                        'No se muestra el mensaje, por propia comodidad de cambio de password vamos a hacer log-in con la nueva
                    Else
                        WinMsgForm.ShowError(ResourcesPool.DefaultError, ResourcesPool.GetString("TextGestionUsuariosPassCambiadoError"))
                    End If

                End If
            Else
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextSeleccioneUsuario"))
            End If

        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' The dialog is disposed here so it is released even when the update throws.
            If Not oFormUsuario Is Nothing Then
                oFormUsuario.Dispose()
                oFormUsuario = Nothing
            End If
            oAutenticacion = Nothing
            mUsuarios = Nothing
        End Try

    End Sub


    ''' <summary>
    ''' Opens the person linked to the selected user through the form's usual handling of selected
    ''' search results.
    ''' </summary>
    Friend Sub MenuIrAPersona()
        Dim iEntidadID As Integer
        Dim oDataTable As DataTable
        Dim aItems As ArrayList
        Dim pacAuxiliar(0) As Object
        Dim mUsuarios As Usuarios
        Dim sNombreUsuario As String

        Try

            If m_frmMeFormGestionUsuarios.WinListViewUsuarios.SelectedItems.Count > 0 Then

                sNombreUsuario = m_frmMeFormGestionUsuarios.WinListViewUsuarios.SelectedItems(0).SubItems(0).Text

                mUsuarios = New Usuarios()
                ' The name is passed as shown in the list, without the Trim the other handlers
                ' apply.
                iEntidadID = mUsuarios.IdEntidadFromNombreUsuario(sNombreUsuario)

                pacAuxiliar(0) = iEntidadID
                oDataTable = New DataTable()
                oDataTable.Columns.Add("Id_Entidad")
                ' Builds a one-row table with a single Id_Entidad column so the entity id is
                ' passed as a DataRow, the shape LevantarElementosSeleccionados receives here for
                ' a Personas item.
                oDataTable.Rows.Add(pacAuxiliar)

                'Abrimos la ventana de gestión de acceso
                aItems = New ArrayList(1)
                aItems.Add(oDataTable.Rows(0))
                m_frmMeFormGestionUsuarios.LevantarElementosSeleccionados(ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Personas, aItems)
            Else
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextSeleccioneUsuario"))
            End If

        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub


    ''' <summary>
    ''' Only the first column sorts; the ListView orders items by their text, which is the user
    ''' name.
    ''' </summary>
    Friend Sub WinListViewUsuarios_ColumnClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs)
        Try
            If e.Column = 0 Then
                ' None or Descending switches to Ascending, and Ascending switches to Descending,
                ' so repeated clicks alternate.
                If m_frmMeFormGestionUsuarios.WinListViewUsuarios.Sorting = Windows.Forms.SortOrder.None Or m_frmMeFormGestionUsuarios.WinListViewUsuarios.Sorting = Windows.Forms.SortOrder.Descending Then
                    m_frmMeFormGestionUsuarios.WinListViewUsuarios.Sorting = Windows.Forms.SortOrder.Ascending
                Else
                    m_frmMeFormGestionUsuarios.WinListViewUsuarios.Sorting = Windows.Forms.SortOrder.Descending
                End If
                m_frmMeFormGestionUsuarios.WinListViewUsuarios.Sort()
                m_frmMeFormGestionUsuarios.WinListViewUsuarios.Refresh()
            End If

        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the list from the DataSet already held, without a server call, so the active text
    ''' is written again in the new language; this relies on the DataSet still holding the raw flag
    ''' values.
    ''' </summary>
    Friend Sub ChangeLanguage()
        Try
            CargarDataSetUsuariosEnControles()

        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Only replaces the DataSet; callers follow it with CargarDataSetUsuariosEnControles so the
    ''' list matches.
    ''' </summary>
    Friend Sub CargarDataSetUsuarios()

        Dim mUsuarios As Usuarios

        Try

            mUsuarios = New Usuarios()
            m_dSetUsuarios = mUsuarios.GetUsuarios()

        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            mUsuarios = Nothing
        End Try

    End Sub


    ''' <summary>
    ''' Full reload: fetches from the server, then rebinds the list.
    ''' </summary>
    Friend Sub Refrescar()

        Try

            CargarDataSetUsuarios()
            CargarDataSetUsuariosEnControles()

        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Clears and rebinds the list, sets two column widths, and then replaces each row's raw active
    ''' value with text and an icon.
    ''' </summary>
    Friend Sub CargarDataSetUsuariosEnControles()

        Dim iImagen As Integer
        Dim iFi As Integer
        Dim sActivo As String

        Try


            If m_frmMeFormGestionUsuarios.WinListViewUsuarios.Items Is Nothing = False Then
                m_frmMeFormGestionUsuarios.WinListViewUsuarios.Items.Clear()
            End If

            'Enlazamos los datos con el ListView
            m_frmMeFormGestionUsuarios.WinListViewUsuarios.Bind(m_dSetUsuarios.Tables("SEG_Usuarios"))
            ' The table's column position is used as the list column position, so this relies on
            ' Bind creating the columns in table order.
            m_frmMeFormGestionUsuarios.WinListViewUsuarios.Columns(m_dSetUsuarios.Tables("SEG_Usuarios").Columns.IndexOf("id_nombre_usuario")).Width = 200
            m_frmMeFormGestionUsuarios.WinListViewUsuarios.Columns(m_dSetUsuarios.Tables("SEG_Usuarios").Columns.IndexOf("activo")).Width = 70

            'Ahora rellanamos el mapa de bits
            For iFi = 0 To m_frmMeFormGestionUsuarios.WinListViewUsuarios.Items.Count - 1
                ' Subitem 1 holds the bound activo value: "1" gives the active text and image 0;
                ' any other value, "0" included, gives the inactive text and image 1.
                If m_frmMeFormGestionUsuarios.WinListViewUsuarios.Items(iFi).SubItems(1).Text = UNO Then
                    sActivo = ResourcesPool.GetString("TextGestionUsuariosActivo")
                    iImagen = 0
                Else
                    sActivo = ResourcesPool.GetString("TextGestionUsuariosNoActivo")
                    iImagen = 1
                End If

                m_frmMeFormGestionUsuarios.WinListViewUsuarios.Items(iFi).ImageIndex = iImagen
                m_frmMeFormGestionUsuarios.WinListViewUsuarios.Items(iFi).SubItems(1).Text = sActivo
            Next

        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Unlike the other methods, this one shows an error box instead of rethrowing, so Load goes on
    ''' and the flag keeps its previous value, False on first load.
    ''' </summary>
    Private Sub CargarPermisos()
        Try
            ' With no permissions object, global administration is treated as not granted.
            If Not Permisos.PermisosUsuario Is Nothing Then
                m_bPermisoGestionAdministradorGlobal = Permisos.PermisosUsuario.TienePermisosPara(Permisos.Funcionalidades.AdministradorGlobal)
            Else
                m_bPermisoGestionAdministradorGlobal = False
            End If
        Catch exLogSaved As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLogSaved.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

End Class
