' Drives a user registration dialog: the load handler fills the delegation combo from a cached
' query and hides it when TORNERA is set, and the accept handler validates the input before
' creating the user. The accept path runs the mandatory-field check, a name clash check, password
' confirmation, lookup of the entity id by NIF and a check that the entity has no user yet, then
' hashes the password and stores the new user. Results reach the caller through the form's
' DialogResult. Each method logs unexpected exceptions remotely and rethrows them as
' LogSavedException, while a LogSavedException that is already logged passes through unchanged.
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Databases
Imports Generic.ServiceComponents
Imports Gui.Forms
Imports Generic.Security

Public Class FormAltaUsuarioCode

    ''' <summary>
    ''' Set once in the constructor; every handler reads and writes controls through this reference,
    ''' so it must be set before Load or the accept handler runs.
    ''' </summary>
    Private m_frmMeFormAltaUsuario As FormAltaUsuario

    ''' <summary>
    '''    Declaración de variables
    ''' </summary>
    Private m_dSetTipos As DataSet
    ''' <summary>
    ''' Name under which the cache stores the query rows inside m_dSetTipos; the same name is used
    ''' to read the table back for binding, so both uses must stay in step.
    ''' </summary>
    Private Const DATOS_ENTIDADES_COLEGIOS_DELEGACIONES As String = "Datos_Entidades_Colegios_Delegaciones"

    ''' <summary>
    ''' Contructor de la clase
    ''' </summary>
    ''' <param name="frmFormAltaUsuario">Formulario que se va a inicializar</param>
    Public Sub New(ByRef frmFormAltaUsuario As Gui.Forms.WinForm)

        Try

            ' The WinForm parameter is converted to FormAltaUsuario here; passing another form
            ' type fails the conversion, which the general handler below logs and rethrows as
            ' LogSavedException.
            m_frmMeFormAltaUsuario = frmFormAltaUsuario

        Catch exLog As LogSavedException

            ' Rethrown as is because it is already recorded; without this catch the general
            ' handler below would log it again and wrap it.
            Throw exLog

        Catch ex As Exception

            ' Any other error is logged remotely and replaced by a LogSavedException, so callers
            ' up the stack know it has been recorded.
            LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New LogSavedException()

        End Try

    End Sub

    Public Sub FormAltaUsuario_Load()

        Dim Cache As CacheBDCliente

        Try

            Cache = New CacheBDCliente()

            ' The null check makes the query and binding run at most once per instance, so a
            ' second call to Load keeps the list already bound.
            If m_dSetTipos Is Nothing Then

                m_dSetTipos = New DataSet

                ' Runs the ordered delegations query through the client cache and loads its rows
                ' into m_dSetTipos under the table name above.
                Cache.DameTablaSelect(m_dSetTipos, DATOS_ENTIDADES_COLEGIOS_DELEGACIONES,
                                         Consultas.dbCmdSelectDelegacionesOrdenadas().CommandText)

                Me.m_frmMeFormAltaUsuario.WinComboBoxDelegacion.DataSource = m_dSetTipos.Tables(DATOS_ENTIDADES_COLEGIOS_DELEGACIONES)

                ' Each row shows its Nombre column, while SelectedValue returns its
                ' Id_Entidad_Delegacion, which the accept handler converts to Integer for the new
                ' user.
                Me.m_frmMeFormAltaUsuario.WinComboBoxDelegacion.DisplayMember =
                                     "Nombre"

                Me.m_frmMeFormAltaUsuario.WinComboBoxDelegacion.ValueMember =
                                     "Id_Entidad_Delegacion"

            End If


            ' Runs on every load, outside the null check, so the combo and its label stay hidden
            ' whenever TORNERA is set, even though the list is still bound.
            If SolteVan.ComponentesDeServidor.Constantes.TORNERA Then

                Me.m_frmMeFormAltaUsuario.WinComboBoxDelegacion.Visible = False
                Me.m_frmMeFormAltaUsuario.WinLabelDelegacion.Visible = False

            End If

        Catch exLog As LogSavedException

            Throw exLog

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New LogSavedException()

        End Try

    End Sub

    Public Sub WinButtonAceptar_Click()

        Dim nId_Entidad_Usuario As Integer
        Dim bCamposObligatorios As Boolean
        Dim authUsuario As Autenticacion
        Dim csUsuario As Usuarios
        Dim sHashContrasena As String

        Try

            'Comprobar que los campos obligatorios esten rellenos
            bCamposObligatorios = ComprobarCamposObligatorios()

            If bCamposObligatorios Then

                ' The name is refused if it already exists or if, once trimmed and lowercased, it
                ' is "usercoag". The existence check gets the trimmed text.
                csUsuario = New Usuarios()

                'Comprobar que no exista el usuario
                If (Not csUsuario.ExisteUsuarioByNombreUsuario(Me.m_frmMeFormAltaUsuario.WinTextBoxUsuario.Text.Trim()) _
                    And Not Me.m_frmMeFormAltaUsuario.WinTextBoxUsuario.Text.Trim().ToLower() = "usercoag") Then

                    'Comprobar que coinciden las contreseñas
                    If Me.m_frmMeFormAltaUsuario.WinTextBoxContrasena.Text = Me.m_frmMeFormAltaUsuario.WinTextBoxConfirmar.Text Then

                        ' Obtiene el Id_Entidad_Colegio_Delegacion a partir del DNI del colegiado.
                        csUsuario = New Usuarios()
                        ' A result of -1 means no entity matches the trimmed NIF; any other value
                        ' is the entity id attached to the new user.
                        nId_Entidad_Usuario = csUsuario.IdEntidadFromNIF(Me.m_frmMeFormAltaUsuario.WinTextBoxNIF.Text.Trim())

                        ' Si el ID no existe salimos
                        If nId_Entidad_Usuario <> -1 Then

                            'Comprobar que en la tabla Tbl_Sec_Usuarios no existe ningún usuario con ese N_Doc_Ident
                            If Not csUsuario.ExisteUsuarioByIdEntidad(nId_Entidad_Usuario) Then

                                'calcula el código hash de la contraseña
                                authUsuario = New Autenticacion()
                                ' Only this hash, taken from the trimmed password, is passed to
                                ' NuevoUsuario; the match against the confirmation above compared
                                ' the untrimmed texts.
                                sHashContrasena = Utilities.GeneraHash(Me.m_frmMeFormAltaUsuario.WinTextBoxContrasena.Text.Trim())

                                'Alta de usuario
                                If csUsuario.NuevoUsuario(Me.m_frmMeFormAltaUsuario.WinTextBoxUsuario.Text.Trim(),
                                                      sHashContrasena, nId_Entidad_Usuario, True,
                                                      CInt(Me.m_frmMeFormAltaUsuario.WinComboBoxDelegacion.SelectedValue), EstadoDeUsuario.UsuarioConectado) Then

                                    Me.m_frmMeFormAltaUsuario.Refresh()

                                    ' Reached only when NuevoUsuario returns True; OK tells the
                                    ' caller the user was stored, and the refresh calls repaint
                                    ' the form around that change.
                                    Me.m_frmMeFormAltaUsuario.DialogResult = DialogResult.OK

                                    Me.m_frmMeFormAltaUsuario.Refresh()

                                Else

                                    'Muestra mensaje de error
                                    WinMsgForm.ShowError(ResourcesPool.DefaultError,
                                                              ResourcesPool.GetString("TextGestionUsuarioUsuarioNoGrabado"))

                                End If
                            Else

                                'Muestra mensaje de error
                                WinMsgForm.ShowError(ResourcesPool.DefaultError,
                                                              ResourcesPool.GetString("TextGestionUsuarioNIFConUsuario"))

                                ' The NIF already has a user: the NIF and both passwords are
                                ' cleared and focus returns to the NIF, while the user name is
                                ' kept for another try.
                                Me.m_frmMeFormAltaUsuario.WinTextBoxContrasena.Text = ""
                                Me.m_frmMeFormAltaUsuario.WinTextBoxConfirmar.Text = ""
                                Me.m_frmMeFormAltaUsuario.WinTextBoxNIF.Text = ""
                                Me.m_frmMeFormAltaUsuario.WinTextBoxNIF.Focus()
                                Me.m_frmMeFormAltaUsuario.DialogResult = DialogResult.Retry

                            End If

                        Else

                            'Muestro mensaje de aviso.
                            WinMsgForm.ShowError(ResourcesPool.DefaultError,
                                                              ResourcesPool.GetString("TextGestionUsuarioNIFNoValido"))

                            ' No entity matches this NIF: the NIF and both passwords are cleared
                            ' and focus returns to the NIF box; the user name is kept.
                            Me.m_frmMeFormAltaUsuario.WinTextBoxNIF.Text = ""
                            Me.m_frmMeFormAltaUsuario.WinTextBoxContrasena.Text = ""
                            Me.m_frmMeFormAltaUsuario.WinTextBoxConfirmar.Text = ""
                            Me.m_frmMeFormAltaUsuario.WinTextBoxNIF.Focus()

                        End If

                    Else

                        'Muestra mensaje de error
                        WinMsgForm.ShowError(ResourcesPool.DefaultError,
                                                              ResourcesPool.GetString("TextUsuarioConstraseñaNoCoincide"))

                        ' Passwords differ: only the two password boxes are cleared, so the user
                        ' name and NIF stay filled.
                        Me.m_frmMeFormAltaUsuario.WinTextBoxContrasena.Text = ""
                        Me.m_frmMeFormAltaUsuario.WinTextBoxConfirmar.Text = ""
                        Me.m_frmMeFormAltaUsuario.WinTextBoxContrasena.Focus()
                        Me.m_frmMeFormAltaUsuario.DialogResult = DialogResult.Retry

                    End If

                Else

                    'Muestra mensaje de error
                    WinMsgForm.ShowError(ResourcesPool.DefaultError,
                                                              ResourcesPool.GetString("TextGestionUsuarioUsuarioYaExiste"))

                    ' Name rejected: the user name and both passwords are cleared, the NIF is
                    ' kept, and focus returns to the name box.
                    Me.m_frmMeFormAltaUsuario.WinTextBoxUsuario.Text = ""
                    Me.m_frmMeFormAltaUsuario.WinTextBoxContrasena.Text = ""
                    Me.m_frmMeFormAltaUsuario.WinTextBoxConfirmar.Text = ""
                    Me.m_frmMeFormAltaUsuario.WinTextBoxUsuario.Focus()
                    Me.m_frmMeFormAltaUsuario.DialogResult = DialogResult.Retry

                End If

            Else

                ' ComprobarCamposObligatorios has already shown the message, cleared the boxes and
                ' set focus, so only Retry is set here.
                Me.m_frmMeFormAltaUsuario.DialogResult = DialogResult.Retry

            End If

        Catch exLog As LogSavedException

            Throw exLog

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New LogSavedException()

        Finally

            ' Runs on every exit, whether the path stored the user, failed a check or threw.
            csUsuario = Nothing
            authUsuario = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' Comprueba si todos los elementos obligatorios estan rellenos.
    ''' </summary>
    Private Function ComprobarCamposObligatorios() As Boolean

        ' Starts as True, and only a branch below that finds a gap sets it False, so input with
        ' every field present returns True.
        ComprobarCamposObligatorios = True

        Try

            ' Fields are checked in form order and only the first empty one is handled; Trim makes
            ' a whitespace-only entry count as empty, so a name of three spaces fails here, clears
            ' both passwords and focuses the name box.
            If Me.m_frmMeFormAltaUsuario.WinTextBoxUsuario.Text.Trim = "" Then

                ComprobarCamposObligatorios = False
                Me.m_frmMeFormAltaUsuario.WinTextBoxConfirmar.Text = ""
                Me.m_frmMeFormAltaUsuario.WinTextBoxContrasena.Text = ""
                Me.m_frmMeFormAltaUsuario.WinTextBoxUsuario.Focus()

            ElseIf Me.m_frmMeFormAltaUsuario.WinTextBoxNIF.Text.Trim = "" Then

                Me.m_frmMeFormAltaUsuario.WinTextBoxConfirmar.Text = ""
                Me.m_frmMeFormAltaUsuario.WinTextBoxContrasena.Text = ""
                Me.m_frmMeFormAltaUsuario.WinTextBoxNIF.Focus()
                ComprobarCamposObligatorios = False

            ElseIf Me.m_frmMeFormAltaUsuario.WinTextBoxContrasena.Text.Trim = "" Then

                Me.m_frmMeFormAltaUsuario.WinTextBoxConfirmar.Text = ""
                Me.m_frmMeFormAltaUsuario.WinTextBoxContrasena.Text = ""
                Me.m_frmMeFormAltaUsuario.WinTextBoxContrasena.Focus()
                ComprobarCamposObligatorios = False

            ElseIf Me.m_frmMeFormAltaUsuario.WinTextBoxConfirmar.Text.Trim = "" Then

                ' An empty confirmation clears both password boxes and sends focus to the first
                ' one, so both must be typed again.
                Me.m_frmMeFormAltaUsuario.WinTextBoxConfirmar.Text = ""
                Me.m_frmMeFormAltaUsuario.WinTextBoxContrasena.Text = ""
                Me.m_frmMeFormAltaUsuario.WinTextBoxContrasena.Focus()
                ComprobarCamposObligatorios = False

            ElseIf Not SolteVan.ComponentesDeServidor.Constantes.TORNERA AndAlso Me.m_frmMeFormAltaUsuario.WinComboBoxDelegacion.SelectedValue Is Nothing Then

                ' The branch is required only when the combo is visible, that is, when
                ' TORNERA is off.
                ComprobarCamposObligatorios = False
                ' Unlike the text checks, this case leaves the password boxes filled.
                Me.m_frmMeFormAltaUsuario.WinComboBoxDelegacion.Focus()

            End If

            ' A single message covers whichever field failed, shown once after the chain.
            If Not ComprobarCamposObligatorios Then

                'Mostrar error de campos obligatorios.
                WinMsgForm.ShowError(ResourcesPool.GetString("TextFaltanDatos"))

            End If

        Catch exLog As LogSavedException

            Throw exLog

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New LogSavedException()

        End Try

    End Function

End Class
