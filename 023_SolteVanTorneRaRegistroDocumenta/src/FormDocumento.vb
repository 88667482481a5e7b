' Document form that builds its own context menus, turns editing entries off when the document
' belongs to a complete submission or its expediente is waiting for import, and hands most menu
' and grid actions to a FormDocumentoCode helper. The constructors that take an expediente run the
' import check and create that helper. OnLoad then calls DoInit, which runs HabilitaMenu over the
' items that InitContextMenu stored in fields, so those items must exist by then. Next, previous
' and refresh rerun HabilitaMenu after the base action. Each handler shows a LogSavedException's
' message as it is, and logs any other exception remotely before showing the default error.
Imports Gui
Imports Gui.FormsC
Imports Gui.Forms
Imports SolteVan.TorneRa
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex
Imports SolteVan.TorneRa.Entidades
Imports SolteVan.TorneRa.Arquitectos
Imports SolteVan.EvlaRex.RegistroDocumental
Imports SolteVan.ComponentesDeServidor
Imports Generic.Log
Imports Generic.Log.Client

Namespace SolteVan.TorneRa.RegistroDocumental

''' <summary>
''' Se desarrolla esta clase victima de la implementacion de la clase referencia.
''' </summary>
Public Class FormDocumento
    Inherits EvlaRex.RegistroDocumental.FormDocumentos

#Region "Miembros"

    ''' <summary>
    ''' Helper that carries out most menu and grid actions for this form. Only the two constructors
    ''' that take an expediente create it, and every delegating handler below reads it.
    ''' </summary>
    Private m_frmMeCode As FormDocumentoCode
    ''' <summary>
    ''' Becomes True at the end of DoInit, once the first menu enabling pass has run.
    ''' </summary>
    Private m_bLoaded As Boolean
    Private m_oWinMenuBorrar As WinXPContextMenuItem
    Private m_oWinMenuInformes As WinXPContextMenuItem
    ''' <summary>
    ''' True when the form was built for an expediente id below zero. The default constructor leaves
    ''' it False.
    ''' </summary>
    Dim m_bIdExpedienteNegativo As Boolean

    ''''Miembro para tarea: Compilación total de labores asociada a documento principal.
    Friend m_iEnvioCompleto As Integer
    ''' <summary>
    ''' Result of the server check for an expediente waiting for import. HabilitaMenu reads it to
    ''' switch off almost every document action. If the check throws, the value stays False.
    ''' </summary>
    Friend m_bEsperandoImportacion As Boolean = False

#End Region

#Region "Contantes punteros a recursos"
    ''' <summary>
    ''' Resource key for the notice shown when the expediente is waiting for import.
    ''' </summary>
    Private Const KEY_TEXT_EXPEDIENTE_ESPERANDO_IMPORTACION As String = "TextExpedienteEsperandoImportacion"
#End Region

#Region "Constructores"

    ''' <summary>
    ''' Runs only the base construction: no helper, no import check and no permission flags are set
    ''' here.
    ''' </summary>
    Public Sub New()

        MyBase.New()

    End Sub

    ''' <summary>
    ''' Constructor de la clase
    ''' </summary>
    Public Sub New(ByVal iExpediente As Integer)

        MyBase.New(iExpediente)
        ' The import check runs, and may show its notice, before the helper exists, and the three
        ' permission flags are set last. MyBase.New sits outside this Try, so its exceptions are
        ' not caught here. A failure inside the Try skips every later step, which can leave
        ' m_frmMeCode as Nothing.
        Try

            ''''Tarea Render Acceso 
            ComprobarEsperandoImportacion(iExpediente)


            '****************
            m_frmMeCode = New FormDocumentoCode(Me)
            ' For example, iExpediente = -3 sets the flag and iExpediente = 0 does not.
            If iExpediente < 0 Then
                m_bIdExpedienteNegativo = True
            End If

            '****************
            Me.bPermisoGestionYRegistroDeDocumentos = True
            Me.bPermisosGestorDocumental = True
            ' These flags are always set to True here, so the professional add and remove items
            ' depend only on whether the document is new (see InitContextMenu).
            Me.bPermisosAdministrador = True

        Catch ex As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' The import check of both constructors. An error in it is shown and the form is built on.
    ''' </summary>
    Private Sub ComprobarEsperandoImportacion(ByVal iExpediente As Integer)
        Try
            Dim objExpediente = New ComponentesDeServidor.RegistroDocumental.Expediente
            ' The flag is saved before the notice is shown, so HabilitaMenu sees True even if
            ' showing the notice fails.
            m_bEsperandoImportacion = objExpediente.ExpedienteEsperandoImportacion(iExpediente)
            If m_bEsperandoImportacion = True Then
                Call WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString(KEY_TEXT_EXPEDIENTE_ESPERANDO_IMPORTACION))
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Does the same work as the one-argument constructor but sets the permission flags before the
    ''' import check. A failure in the check is handled inside ComprobarEsperandoImportacion, so the
    ''' flags are already True either way.
    ''' </summary>
    Public Sub New(ByVal iExpediente As Integer, ByVal iDocumento As Integer)

        MyBase.New(iExpediente, iDocumento)

        Try

            '****************
            Me.bPermisoGestionYRegistroDeDocumentos = True
            Me.bPermisosGestorDocumental = True
            Me.bPermisosAdministrador = True

            ''''Tarea Render Acceso 
            ComprobarEsperandoImportacion(iExpediente)

            '****************
            m_frmMeCode = New FormDocumentoCode(Me)
            If iExpediente < 0 Then
                m_bIdExpedienteNegativo = True
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

#End Region
#Region "Inicializar menu contextual..."

    ''' <summary>
    ''' Builds four menus in a fresh group: an unnamed-text menu with "go to expediente" and
    ''' "document structure", the Documentos menu, the Tramitacion menu with technical data and
    ''' economic concepts, and a second unnamed-text menu with next, previous and refresh. Each item
    ''' is stored in a field so that HabilitaMenu can disable it later.
    ''' </summary>
    Protected Overrides Sub InitContextMenu(ByVal bModoEncomenda As Boolean)

        Try


            ' Inicialización del menú contextual del agente o encargo en función del estado del documento.
            Dim bTrazaActiva As Boolean = CType(Configuration.ConfigurationSettings.AppSettings.Get("ActivarTraza"), Boolean)
            Dim bProfesionalesActivo As Boolean

            ' A failed conversion of ActivarProfesionales only falls back to False. A failure
            ' while converting ActivarTraza on the line above reaches the outer Catch instead, and
            ' the whole menu build stops.
            Try
                bProfesionalesActivo = CType(Configuration.ConfigurationSettings.AppSettings.Get("ActivarProfesionales"), Boolean)
            Catch ex As Exception
                bProfesionalesActivo = False
            End Try

            ' A new group replaces any earlier one, so calling this again drops the previous menus
            ' and their handlers from the group.
            m_WXPContextMenuGroup = New WinXPContextMenuGroup
            Dim oContextMenu As WinXPContextMenu

            oContextMenu = New WinXPContextMenu

            oContextMenu.Name = "WXPCtxtMenuOtros"
            oContextMenu.ResourceKeyForText = "TextVacio"

            'Opción de mostrar el expediente relacionado
            Me.WinMenuMostrarExpediente = oContextMenu.AddMenuItem( _
             "TextIrAExpediente", _
             New System.EventHandler(AddressOf Me.MenuMostrarExpediente))
            Me.WinMenuMostrarExpediente.ResourceKeyForPicture = "imgPequeExpediente"
            Me.WinMenuMostrarExpediente.PictureVisible = True

            'Opción de mostrar estructura documental
            Me.WinMenuEstructuraDocumental = oContextMenu.AddMenuItem( _
             "TextIraEstructuraDocumental", _
             New System.EventHandler(AddressOf Me.MenuMostrarEstructuraDocumental))
            Me.WinMenuEstructuraDocumental.ResourceKeyForPicture = "imgPequeEstructuraParaMenu"
            Me.WinMenuEstructuraDocumental.PictureVisible = True

            m_WXPContextMenuGroup.AddContextMenu(oContextMenu)

            '--------------------------------------
            ' Contextual de documentos

            oContextMenu = New WinXPContextMenu
            oContextMenu.Name = "Documentos"

            ' The mode changes only the resource keys for the menu text and the edit item. Both
            ' modes use MenuEditarDocumentoActual as the handler.
            If bModoEncomenda = True Then
                oContextMenu.ResourceKeyForText = "TextEncargo"
                m_oWCMEditarDatos = oContextMenu.AddMenuItem("TextEditarEncargo", New EventHandler(AddressOf Me.MenuEditarDocumentoActual))
            Else
                oContextMenu.ResourceKeyForText = "TextDocumento"
                m_oWCMEditarDatos = oContextMenu.AddMenuItem("TextEditarDocumento", New EventHandler(AddressOf Me.MenuEditarDocumentoActual))

            End If

            ' The title editing item exists only when the ActivarTraza setting is True. Otherwise
            ' m_oWCMEditarTitulo is not assigned here.
            If bTrazaActiva = True Then
                m_oWCMEditarTitulo = oContextMenu.AddMenuItem("TextEditarTitulo", New EventHandler(AddressOf Me.MenuEditarTitulo))
            End If

            'A traves del controlador se puede hacer los cambios pertinentes
            If bModoEncomenda = True Then
                ' These five items are created only in encomenda mode. In document mode their
                ' fields stay Nothing, which is why HabilitaMenu tests each one before disabling
                ' it.
                m_oMenuEditartipologiaEncargo = oContextMenu.AddMenuItem("TextModificarTipologiaEncargo", New EventHandler(AddressOf Me.MenuModificarTipologiaEncargo))

                m_oMenuAltaColegiado = oContextMenu.AddMenuItem("TextAltaColegiado", _
                       New EventHandler(AddressOf Me.MenuMostrarAltaColegiado))
                m_oMenuBajaColegiado = oContextMenu.AddMenuItem("TextBajaColegiado", _
                   New EventHandler(AddressOf Me.MenuMostrarBajaColegiado))
                m_oMenuAltaEncargante = oContextMenu.AddMenuItem("TextAltaEncargante", _
                    New EventHandler(AddressOf Me.MenuMostrarAltaEncargante))
                m_oMenuBajaEncargante = oContextMenu.AddMenuItem("TextBajaEncargante", _
                    New EventHandler(AddressOf Me.MenuMostrarBajaEncargante))

            End If

            ' The professional items appear when either setting is True. For example, ActivarTraza
            ' False with ActivarProfesionales True still adds them.
            If bTrazaActiva = True Or bProfesionalesActivo = True Then

                m_oMenuAltaProfesional = oContextMenu.AddMenuItem("TextAltaProfesional", _
                    New EventHandler(AddressOf Me.MenuMostrarAltaProfesional))
                ' A new document always gets the item disabled. An existing one follows
                ' bPermisoGestionYRegistroDeDocumentos, which both parameterized constructors set
                ' to True.
                If bEsDocumentoNuevo = True Then
                    m_oMenuAltaProfesional.Enabled = False
                Else
                    m_oMenuAltaProfesional.Enabled = Me.bPermisoGestionYRegistroDeDocumentos
                End If
                m_oMenuBajaProfesional = oContextMenu.AddMenuItem("TextBajaProfesionales", _
                    New EventHandler(AddressOf Me.MenuMostrarBajaProfesional))
                If bEsDocumentoNuevo = True Then
                    m_oMenuBajaProfesional.Enabled = False
                Else
                    m_oMenuBajaProfesional.Enabled = Me.bPermisoGestionYRegistroDeDocumentos

                End If
            End If

            Me.WinMenuSituacionesIncidencias = oContextMenu.AddMenuItem( _
            "TextSituacionesIncidencias", _
            New System.EventHandler(AddressOf Me.MenuMuestraIncidencias))
            ' Unlike its neighbours, this item gets a picture key but PictureVisible is not set
            ' here.
            Me.WinMenuSituacionesIncidencias.ResourceKeyForPicture = "imgIconoDocumentoRetenido"

            ' Both branches bind the same delete handler; only the text key differs between
            ' encargo and document.
            If bModoEncomenda = True Then
                Me.WinMenuDocumentoEliminar = oContextMenu.AddMenuItem("TextEliminarEncargo", _
                               New EventHandler(AddressOf Me.MenuDocumentoEliminar))
            Else
                Me.WinMenuDocumentoEliminar = oContextMenu.AddMenuItem("TextDocumentoEliminar", _
                                New EventHandler(AddressOf Me.MenuDocumentoEliminar))

            End If

            m_WXPContextMenuGroup.AddContextMenu(oContextMenu)

            '--------------------------------------
            'Nuevo menú de documentos 
            'con las opciones de los datos técnicos
            'y el conceptos económicos

            oContextMenu = New WinXPContextMenu
            ' The fields filled in this menu are the ones HabilitaMenu disables while the
            ' expediente is waiting for import.
            oContextMenu.Name = "WXPCtxtMenuTramitacion"
            oContextMenu.ResourceKeyForText = "TextMenuTramitacion"

            'DATOS TÉCNICOS DE EXPTE
            Me.WinMenuDatosTecnicos = oContextMenu.AddMenuItem( _
             "TextDatosTecnicos", _
             New System.EventHandler(AddressOf Me.MenuMuestraDatosTecnicos))

            'MENU CONCEPTOS ECONÓMICOS DEL EXPTE. DE EDIFICACION
            Me.WinMenuConceptosEconomicos = oContextMenu.AddMenuItem( _
             "TextConceptosEconomicos", _
             New System.EventHandler(AddressOf Me.MenuMuestraConceptosEconomicos))

            m_WXPContextMenuGroup.AddContextMenu(oContextMenu)

            '-----------------------------------------------

            '-----------------------------------------------
            oContextMenu = New WinXPContextMenu
            ' Navigation and refresh. Their handlers rerun HabilitaMenu after the base action.
            oContextMenu.Name = "WXPCtxtMenuOtros"
            oContextMenu.ResourceKeyForText = "TextVacio"

            Me.WinMenuDocumentoSiguiente = oContextMenu.AddMenuItem( _
             "TextDocumentoSiguiente", _
             New System.EventHandler(AddressOf Me.MenuNextDocumento))
            Me.WinMenuDocumentoSiguiente.ResourceKeyForPicture = "imgFlechaIzquierdaPeque"
            Me.WinMenuDocumentoSiguiente.PictureVisible = True

            Me.WinMenuDocumentoAnterior = oContextMenu.AddMenuItem( _
             "TextDocumentoAnterior", _
             New System.EventHandler(AddressOf Me.MenuPreviousDocumento))
            Me.WinMenuDocumentoAnterior.ResourceKeyForPicture = "imgFlechaDerechaPeque"
            Me.WinMenuDocumentoAnterior.PictureVisible = True

            Me.WinMenuRefrescar = oContextMenu.AddMenuItem( _
             "TextRefrescar", _
             New System.EventHandler(AddressOf Me.MenuRefrescar))
            Me.WinMenuRefrescar.ResourceKeyForPicture = "imgRefrescar"
            Me.WinMenuRefrescar.PictureVisible = True

            m_WXPContextMenuGroup.AddContextMenu(oContextMenu)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

#End Region
#Region "Inicialización de la clase..."

    ''' <summary>
    ''' First enabling pass, called from OnLoad.
    ''' </summary>
    Private Sub DoInit()

        Try
            Me.HabilitaMenu()
            ' HabilitaMenu catches its own exceptions, so this line runs even when enabling
            ' failed.
            m_bLoaded = True

        Catch ex As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Recomputes m_iEnvioCompleto and then disables entries in two independent passes. Each pass
    ''' only sets Enabled to False and never turns an item back on, so a disabled item stays
    ''' disabled until something else changes it.
    ''' </summary>
    Private Sub HabilitaMenu()


        Try

            ''''Inhabilitar menú si compilación total.
            If Me.EnvioCompleto = EvlaRex.EnvioCompleto.SinEnvio Then
                ' Collapses EnvioCompleto into two values: SinEnvio is kept, and any other value
                ' becomes CompletoConEnvio.
                m_iEnvioCompleto = EvlaRex.EnvioCompleto.SinEnvio
            Else
                m_iEnvioCompleto = EvlaRex.EnvioCompleto.CompletoConEnvio
            End If

            ' The user name is compared in lower case, so "UserWebCall" is also exempt. For
            ' example, CompletoConEnvio with user "ana" disables the items, while CompletoConEnvio
            ' with "USERWEBCALL" leaves them alone.
            If  _
              (m_iEnvioCompleto = EvlaRex.EnvioCompleto.CompletoConEnvio) And (Not EstadoDeUsuario.UsuarioConectado.ToLower = "userwebcall") Then

                ''''Inhabilitadas.
                Me.m_oWCMEditarDatos.Enabled = False

                If Not m_oMenuAltaColegiado Is Nothing Then
                    Me.m_oMenuAltaColegiado.Enabled = False
                End If

                If Not m_oMenuEditartipologiaEncargo Is Nothing Then
                    Me.m_oMenuEditartipologiaEncargo.Enabled = False
                End If

                If Not m_oMenuBajaColegiado Is Nothing Then
                    Me.m_oMenuBajaColegiado.Enabled = False
                End If

                If Not m_oMenuAltaEncargante Is Nothing Then
                    Me.m_oMenuAltaEncargante.Enabled = False
                End If

                If Not m_oMenuBajaEncargante Is Nothing Then
                    Me.m_oMenuBajaEncargante.Enabled = False
                End If
            End If

            ''''Tarea Render Acceso 
            If m_bEsperandoImportacion = True Then
                ' Waiting for import covers every item the first pass disables, and also
                ' incidents, delete, technical data and economic concepts. Navigation, refresh and
                ' the professional items stay as they are.
                Me.m_oWCMEditarDatos.Enabled = False

                If Not m_oMenuAltaColegiado Is Nothing Then
                    Me.m_oMenuAltaColegiado.Enabled = False
                End If

                If Not m_oMenuEditartipologiaEncargo Is Nothing Then
                    Me.m_oMenuEditartipologiaEncargo.Enabled = False
                End If

                If Not m_oMenuBajaColegiado Is Nothing Then
                    Me.m_oMenuBajaColegiado.Enabled = False
                End If

                If Not m_oMenuAltaEncargante Is Nothing Then
                    Me.m_oMenuAltaEncargante.Enabled = False
                End If

                If Not m_oMenuBajaEncargante Is Nothing Then
                    Me.m_oMenuBajaEncargante.Enabled = False
                End If

                Me.WinMenuSituacionesIncidencias.Enabled = False
                Me.WinMenuDocumentoEliminar.Enabled = False


                Me.WinMenuDatosTecnicos.Enabled = False
                Me.WinMenuConceptosEconomicos.Enabled = False

            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub


#End Region
#Region "Menus"


    ''' <summary>
    ''' Passes deletion to the helper.
    ''' </summary>
    Private Sub MenuBorrar(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            m_frmMeCode.MenuBorrar()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Opens the related expediente through the helper.
    ''' </summary>
    Protected Overrides Sub MenuMostrarExpediente(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            m_frmMeCode.MostrarExpediente()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Shows the document's incidents through the helper.
    ''' </summary>
    Protected Overrides Sub MenuMuestraIncidencias(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            m_frmMeCode.MostrarIncidencias()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Shows the document structure through the helper.
    ''' </summary>
    Public Overrides Sub MenuMostrarEstructuraDocumental(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            m_frmMeCode.MostrarEstructuraDocumental()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Shows the expediente's technical data through the helper.
    ''' </summary>
    Protected Overrides Sub MenuMuestraDatosTecnicos(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try

            m_frmMeCode.MostrarDatosTecnicos()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Shows the economic concepts through the helper.
    ''' </summary>
    Protected Overrides Sub MenuMuestraConceptosEconomicos(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try


            m_frmMeCode.MuestraConceptosEconomicos()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' The base load runs first, then the submission value is computed here and recomputed by
    ''' HabilitaMenu inside DoInit. An exception from the base load skips DoInit, so m_bLoaded stays
    ''' False.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)

        Try
            MyBase.OnLoad(e)

            ''''Inhabilitar menú
            If Me.EnvioCompleto = EvlaRex.EnvioCompleto.SinEnvio Then
                m_iEnvioCompleto = EvlaRex.EnvioCompleto.SinEnvio
            Else
                m_iEnvioCompleto = EvlaRex.EnvioCompleto.CompletoConEnvio
            End If

            DoInit()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region
#Region "Menu documento"

    ''' <summary>
    ''' Clones the current document through the helper.
    ''' </summary>
    Protected Overrides Sub MenuClonarDocumento(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            m_frmMeCode.ClonarDocumento()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try


    End Sub

    ''' <summary>
    ''' The group is refreshed after the base edit so that item state changed by the base call shows
    ''' in the menus.
    ''' </summary>
    Protected Overrides Sub MenuEditarDocumentoActual(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            MyBase.MenuEditarDocumentoActual(sender, e)  'Deshabilita los elementos

            m_WXPContextMenuGroup.Refresh()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try


    End Sub

    ''' <summary>
    ''' Title editing goes through the helper, and the group is refreshed afterwards for the same
    ''' reason as in MenuEditarDocumentoActual.
    ''' </summary>
    Protected Overrides Sub MenuEditarTitulo(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            m_frmMeCode.MenuEditarTituloDocumento()
            m_WXPContextMenuGroup.Refresh()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try


    End Sub

    ''' <summary>
    ''' The base navigation sits outside the Try, so its exceptions are not handled here and
    ''' HabilitaMenu is skipped. On success the disabling rules are applied again for the newly
    ''' shown document.
    ''' </summary>
    Protected Overrides Sub MenuNextDocumento(ByVal sender As System.Object, ByVal e As System.EventArgs)

        MyBase.MenuNextDocumento(sender, e)
        Try

            Me.HabilitaMenu()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Same flow as MenuNextDocumento, in the opposite direction.
    ''' </summary>
    Protected Overrides Sub MenuPreviousDocumento(ByVal sender As System.Object, ByVal e As System.EventArgs)

        MyBase.MenuPreviousDocumento(sender, e)
        Try

            Me.HabilitaMenu()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try


    End Sub

    ''' <summary>
    ''' Also called from buttonGuardar_Click right after a new document is saved.
    ''' </summary>
    Public Overrides Sub MenuMostrarAltaColegiado(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            m_frmMeCode.MostrarAltaColegiado(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' Friend rather than an override. It is bound to the encomenda context menu item, and the
    ''' type-change link label calls the same helper method.
    ''' </summary>
    Friend Sub MenuModificarTipologiaEncargo(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_frmMeCode.ModificarTipologiaEncargo()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Overrides Sub MenuMostrarAltaEncargante(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            m_frmMeCode.MostrarAltaEncargante(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' AltaAgente is raised only after the helper returns normally. If the helper throws, listeners
    ''' are not notified.
    ''' </summary>
    Protected Overrides Sub MenuMostrarAltaProfesional(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            m_frmMeCode.MostrarAltaProfesional()

            ''''Disparo evento en caso de que un formulario padre esté a la escucha.
            RaiseEvent AltaAgente()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Same flow as the navigation handlers: base refresh outside the Try, then the disabling rules
    ''' again.
    ''' </summary>
    Protected Overrides Sub MenuRefrescar(ByVal sender As System.Object, ByVal e As System.EventArgs)

        MyBase.MenuRefrescar(sender, e)
        Try

            Me.HabilitaMenu()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Funcionalidad ficha de documento"

    ''' <summary>
    ''' In View mode the base class handles the click. In any other display mode the helper handles
    ''' it, receiving only the event arguments.
    ''' </summary>
    Protected Overrides Sub WinDataGridEncargantesDocumento_CellClick(ByVal Sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs)

        Try

            If Me.DisplayMode = DisplayModes.View Then
                MyBase.WinDataGridEncargantesDocumento_CellClick(Sender, e)
            Else
                m_frmMeCode.WinDataGridEncargantesDocumento_CellClick(e)
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try


    End Sub

    ''' <summary>
    ''' Same split as the encargantes grid: the base class in View mode, the helper otherwise.
    ''' </summary>
    Protected Overrides Sub WinDataGridColegiadosDocumento_CellClick(ByVal Sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs)

        Try
            If Me.DisplayMode = DisplayModes.View Then
                MyBase.WinDataGridColegiadosDocumento_CellClick(Sender, e)
            Else
                m_frmMeCode.WinDataGridColegiadosDocumento_CellClick(e)
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' After the base save, a document that was new and saved successfully goes straight to adding
    ''' a colegiado. A failed save or an existing document skips this.
    ''' </summary>
    Protected Overrides Sub buttonGuardar_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            MyBase.buttonGuardar_Click(sender, e)

            If (Me.bEsDocumentoNuevo = True) And (Me.bResultadoGuardar = True) Then
                Me.MenuMostrarAltaColegiado(sender, e)
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try



    End Sub

    ''' <summary>
    ''' Same action as the Friend menu handler MenuModificarTipologiaEncargo.
    ''' </summary>
    Protected Overrides Sub WinLinkLabelCambiartipoEncargo_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)

        Try
            m_frmMeCode.ModificarTipologiaEncargo()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

#End Region


#Region "Eventos"

    ''' <summary>
    ''' Raised only from MenuMostrarAltaProfesional, so a parent form can react when a professional
    ''' has been added.
    ''' </summary>
    Public Event AltaAgente()

#End Region

End Class

End Namespace
