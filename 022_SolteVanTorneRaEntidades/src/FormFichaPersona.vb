' Person record form that extends the base entity form and replaces its context menu. Its delete
' and create-system-user actions are passed to a FormFichaPersonaCode helper that receives this
' form. Each constructor creates that helper and sets the negative-id flag before calling DoInit,
' which builds the menu. The helper and flag therefore exist before any menu handler can run.
' Every entry point handles errors the same way: a LogSavedException is shown with its message
' because it is already logged. Any other exception is first saved to the remote log and then
' reported with the generic error text.
Option Strict On
Option Explicit On
Option Infer Off

Imports System

Imports Generic.Log.Client
Imports Generic.Log
Imports Generic.Resources
Imports Gui.Forms

Public Class FormFichaPersona

    Inherits SolteVan.EvlaRex.Entidades.FormFichaPersona

    ''' <summary>
    ''' Helper that performs the delete and user-creation work; the menu handlers in this class only
    ''' delegate to it.
    ''' </summary>
    Dim m_frmMeCode As FormFichaPersonaCode
    ''' <summary>
    ''' Set to True by the parameterless and Boolean constructors; the id constructor sets it only
    ''' for an id below zero, so for id 42 it keeps its default False.
    ''' </summary>
    Dim m_bIdEntidadNegativo As Boolean

    Public Sub New()

        MyBase.New()

        Try

            m_frmMeCode = New FormFichaPersonaCode(Me)
            m_bIdEntidadNegativo = True

            DoInit()

        Catch LibEx As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, LibEx.Message)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    ''' <summary>
    ''' Left at 0 by the parameterless constructor; the id constructor stores the given id and the
    ''' Boolean constructor stores ID_ENTIDAD_FICTICIA.
    ''' </summary>
    Dim m_iIdEntidad As Integer

    ''' <summary>
    ''' Id value that FormFichaPersonaCode compares against the form's IdEntidad to skip deleting
    ''' and to refuse creating a user.
    ''' </summary>
    Friend Const ID_ENTIDAD_FICTICIA As Integer = -1
    Public Sub New(ByVal iId_Entidad As Integer)

        MyBase.New(iId_Entidad)

        Try

            ' Only ever sets the flag; a zero or positive id leaves it False, which HabilitaMenu
            ' turns into disabled edit items.
            If iId_Entidad < 0 Then
                m_bIdEntidadNegativo = True
            End If

            m_iIdEntidad = iId_Entidad
            m_frmMeCode = New FormFichaPersonaCode(Me)

            DoInit()

        Catch LibEx As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, LibEx.Message)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    ''' <summary>
    ''' Sets the flag and the fictitious id whatever Boolean value is passed on to the base
    ''' constructor.
    ''' </summary>
    Public Sub New(ByVal bModoAltaUsuario As Boolean)

        MyBase.New(bModoAltaUsuario)

        Try

            m_frmMeCode = New FormFichaPersonaCode(Me)
            m_bIdEntidadNegativo = True
            m_iIdEntidad = ID_ENTIDAD_FICTICIA

            DoInit()

        Catch LibEx As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, LibEx.Message)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    ''' <summary>
    ''' Runs after the helper and flag are set, so menu handlers wired here can rely on both.
    ''' </summary>
    Private Sub DoInit()

        Try

            InitWXPContextMenu()

        Catch LibEx As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, LibEx.Message)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    ''' <summary>
    ''' Builds the menu in up to three groups. The first holds the basic-data actions: the edit
    ''' items, NIF change and delete. The second holds picture items for expedientes, documents and
    ''' refresh. The third is an administration group with the create-user item.
    ''' </summary>
    Protected Overrides Sub InitWXPContextMenu()

        Try

            m_WXPcontextMenu = New WinXPContextMenuGroup
            Dim xcontexMenu As WinXPContextMenu

            xcontexMenu = New WinXPContextMenu
            xcontexMenu.ResourceKeyForText = "TextDatosBasicos"

            WinMenuEditarDatos = xcontexMenu.AddMenuItem("TextEditarDatos", New EventHandler(AddressOf Me.MenuEditarDatosPersonales))
            WinMenuEditarDirecciones = xcontexMenu.AddMenuItem("TextEditarDir", New EventHandler(AddressOf Me.MenuEditarDirecciones))
            WinMenuEditarTelefonos = xcontexMenu.AddMenuItem("TextEditarTel", New EventHandler(AddressOf Me.MenuEditarTelefonos))
            WinMenuEditarMails = xcontexMenu.AddMenuItem("TextEditarMail", New EventHandler(AddressOf Me.MenuEditarMails))
            WinMenuCambioNif = xcontexMenu.AddMenuItem("TextCambioNif", New EventHandler(AddressOf Me.MenuCambioNif))

            ' Kept in its own field so HabilitaMenu can enable it and then override that for a
            ' specific login.
            m_oWinMenuBorrar = xcontexMenu.AddMenuItem("TextEliminar", AddressOf Me.MenuBorrar)

            m_WXPcontextMenu.AddContextMenu(xcontexMenu)

            xcontexMenu = New WinXPContextMenu
            xcontexMenu.ResourceKeyForText = "TextVacio"

            WinMenuVerExpedientes = xcontexMenu.AddMenuItem("TextVerExpedientes", New EventHandler(AddressOf Me.MenuVerExpedientes))
            WinMenuVerDocumentos = xcontexMenu.AddMenuItem("TextVerDocumentos", New EventHandler(AddressOf Me.MenuVerDocumentos))

            WinMenuVerExpedientes.ResourceKeyForPicture = "imgPequeExpediente"
            WinMenuVerExpedientes.PictureVisible = True
            WinMenuVerDocumentos.ResourceKeyForPicture = "imgPequeDocumento"
            WinMenuVerDocumentos.PictureVisible = True

            WinMenuRefrescar = xcontexMenu.AddMenuItem("TextRefrescar", New EventHandler(AddressOf Me.MenuRefrescar))
            WinMenuRefrescar.ResourceKeyForPicture = "imgRefrescar"
            WinMenuRefrescar.PictureVisible = True

            m_WXPcontextMenu.AddContextMenu(xcontexMenu)

            ' When this group is skipped, WinMenuCrearUsuario is not assigned here, which is why
            ' HabilitaMenu checks it for Nothing.
            If EvlaRex.EstadoDeUsuario.UsuarioConectadoEsPropietario Then

                xcontexMenu = New WinXPContextMenu
                xcontexMenu.ResourceKeyForText = "TextMenuAdministracion"

                ' Me.MenuCrearUsuarioDelSistema binds to the Shadows member declared in this
                ' class, so the item reaches the helper rather than the base implementation.
                WinMenuCrearUsuario = xcontexMenu.AddMenuItem("TextCrearUsuario", New EventHandler(AddressOf Me.MenuCrearUsuarioDelSistema))

                m_WXPcontextMenu.AddContextMenu(xcontexMenu)

            End If

        Catch LibEx As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, LibEx.Message)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    ''' <summary>
    ''' Gives TablesManager1 and every edit item the same flag value, so they are all on or all off
    ''' together.
    ''' </summary>
    Private Sub HabilitaMenu()

        Try

            TablesManager1.Enabled = m_bIdEntidadNegativo
            WinMenuEditarDatos.Enabled = m_bIdEntidadNegativo
            WinMenuEditarDirecciones.Enabled = m_bIdEntidadNegativo
            WinMenuEditarMails.Enabled = m_bIdEntidadNegativo
            WinMenuEditarTelefonos.Enabled = m_bIdEntidadNegativo
            WinMenuCambioNif.Enabled = m_bIdEntidadNegativo
            m_oWinMenuBorrar.Enabled = m_bIdEntidadNegativo
            m_oWinMenuBorrar.Enabled = m_bIdEntidadNegativo

            ' Placed after the flag assignments so that for the userwebcall login, compared in
            ' lower case, delete stays enabled even when the flag is False.
            If EvlaRex.EstadoDeUsuario.UsuarioConectado.ToLower = "userwebcall" Then

                m_oWinMenuBorrar.Enabled = True

            End If

            If Not WinMenuCrearUsuario Is Nothing Then
                WinMenuCrearUsuario.Enabled = m_bIdEntidadNegativo
            End If

        Catch LibEx As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, LibEx.Message)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    ''' <summary>
    ''' The helper rethrows its failures as LogSavedException, so they are shown here without being
    ''' logged a second time.
    ''' </summary>
    Private Sub MenuBorrar(ByVal sender As Object, ByVal e As EventArgs)

        Try

            m_frmMeCode.MenuBorrar()

        Catch ex As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    ''' <summary>
    ''' The menu's Crear usuario: the login is made with TorneRa's dialog (FormFichaPersonaCode).
    ''' </summary>
    Protected Shadows Sub MenuCrearUsuarioDelSistema(ByVal sender As Object, ByVal e As EventArgs)

        Try

            m_frmMeCode.MenuCrearUsuarioDelSistema()

        Catch ex As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

End Class
