Option Explicit On 

Imports Generic.Resources
Imports Generic.Log.Client

Public Class FormFichaOrganismo
    Inherits Gui.Forms.WinForm
    Implements Gui.Forms.IContextMenuProvider, IResourceKeys, IBuscador

    ''' <summary>
    ''' The grouped context menu is exposed through WinContextMenu.
    ''' </summary>
    Protected Friend m_WXPcontextMenu As Gui.Forms.WinXPContextMenuGroup
    ''' <summary>
    ''' All data and menu logic lives in this object. The form keeps the controls, wraps every call
    ''' in error handling, and relays its FormShow event.
    ''' </summary>
    Private WithEvents m_oMeFormFichaOrganismoCode As FormFichaOrganismoCode

    Private m_iIdEntidad As Integer

    Private m_bYaFormLoad As Boolean

    Private m_sTitulo As String
    Private m_sDocumentoCodigo As String

    ''' <summary>
    ''' IdEntidad holds -1 when the parameterless constructor is used, and FormId then becomes
    ''' "Organismo-1".
    ''' </summary>
    Friend Const ID_ENTIDAD_FICTICIA As Integer = -1

    Public Event ElementosSelecionados(ByVal iEntidadBuscada As SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesBuscables, _
                                      ByVal DataRowsCollection As ArrayList) Implements IBuscador.ElementosSelecionados


    Public Sub New()
        MyBase.New()

        ' The code object is created before InitializeComponent runs, so it must not touch
        ' controls in its constructor.
        m_oMeFormFichaOrganismoCode = New FormFichaOrganismoCode(Me)
        'Entidad ficticia es -1
        Me.IdEntidad = ID_ENTIDAD_FICTICIA
        'para poder escucharnos a nosotros mismos
        'la FormId es nombre más identificador de juridica
        Me.FormId = "Organismo" & Me.IdEntidad
        DoInit()
    End Sub

    Public Sub New(ByVal iId_Entidad As Integer)
        MyBase.New()

        m_oMeFormFichaOrganismoCode = New FormFichaOrganismoCode(Me)
        Me.IdEntidad = iId_Entidad
        ' FormId is built from IdEntidad, so the id has to be assigned first. For example, id 42
        ' gives "Organismo42", and the parameterless constructor gives "Organismo-1".
        Me.FormId = "Organismo" & Me.IdEntidad
        DoInit()
    End Sub

    ''' <summary>
    ''' Here m_sDocumentoCodigo is set before DoInit. Setting it afterwards would leave the edit
    ''' items enabled in TORNERA mode, because the menu is built only once, inside DoInit.
    ''' </summary>
    Public Sub New(ByVal iId_Entidad As Integer, ByVal sDocumentoCodigo As String)
        MyBase.New()

        m_oMeFormFichaOrganismoCode = New FormFichaOrganismoCode(Me)
        Me.IdEntidad = iId_Entidad
        Me.FormId = "Organismo" & Me.IdEntidad
        m_sDocumentoCodigo = sDocumentoCodigo
        DoInit()
    End Sub

    ''' <summary>
    ''' InitializeComponent has to run first, because SetResourceKeys and InitWXPContextMenu both
    ''' use controls it creates. InitWXPContextMenu also reads m_sDocumentoCodigo, so every
    ''' constructor sets that field before calling here.
    ''' </summary>
    Private Sub DoInit()
        Me.InitializeComponent()
        Me.SetResourceKeys()
        Me.InitWXPContextMenu()
    End Sub

    Public Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys
        ' The resource keys must be set after InitializeComponent, because the controls do not
        ' exist before then.
        Me.ResourceKeyForText = "TextOrganismo"

        Me.WinGroupBoxDirTelMails.ResourceKeyForText = "TextDirTelMail"
        Me.WinLabelDirecciones.ResourceKeyForText = "TextDirecciones"
        Me.WinLabelTelefonos.ResourceKeyForText = "TextTelefonos"
        Me.WinLabelMails.ResourceKeyForText = "TextMails"

        'NOTA: Los botones de los menus sensibles al contexto no son resource 
        'aware, porque son recreados cada vez que se abre un popup, es decir,
        'se hace un databind

        Me.WinButtonAceptar.ResourceKeyForText = "TextAceptar"
        Me.WinButtonCancelar.ResourceKeyForText = "TextCancel"

    End Sub

#Region " IContextMenú provider implementation "

    ''' <summary>
    ''' This returns the group built in InitWXPContextMenu. Every constructor runs DoInit, so it is
    ''' set once construction ends.
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
        Get
            Return Me.m_WXPcontextMenu
        End Get
    End Property

    Protected Friend WithEvents WinMenuEditarDatos As Gui.Forms.WinXPContextMenuItem

    Protected Friend WithEvents WinMenuEditarDirecciones As Gui.Forms.WinXPContextMenuItem
    Protected Friend WithEvents WinMenuEditarTelefonos As Gui.Forms.WinXPContextMenuItem
    Protected Friend WithEvents WinMenuEditarMails As Gui.Forms.WinXPContextMenuItem

    Protected Friend WithEvents WinMenuCambioNif As Gui.Forms.WinXPContextMenuItem

    Protected Friend WithEvents WinMenuVerExpedientes As Gui.Forms.WinXPContextMenuItem
    Protected Friend WithEvents WinMenuVerDocumentos As Gui.Forms.WinXPContextMenuItem

    Protected Friend WithEvents WinMenuImprimirSobres As Gui.Forms.WinXPContextMenuItem
    Protected Friend WithEvents WinMenuVerExpedientesDelegacion As Gui.Forms.WinXPContextMenuItem
    Protected Friend WithEvents WinMenuVerDocumentosDelegacion As Gui.Forms.WinXPContextMenuItem

    Protected Friend WithEvents WinMenuRefrescar As Gui.Forms.WinXPContextMenuItem

    Protected Friend WithEvents m_oWinMenuBorrar As Gui.Forms.WinXPContextMenuItem

    ''' <summary>
    ''' This is Overridable, and a subclass may replace the menu. It runs from the constructor, so
    ''' an override runs before the subclass's own constructor body.
    ''' </summary>
    Protected Overridable Sub InitWXPContextMenu()
        m_WXPcontextMenu = New Gui.Forms.WinXPContextMenuGroup

        Dim oMenu1 As New Gui.Forms.WinXPContextMenu
        oMenu1.ResourceKeyForText = "TextOrganismo"

        ' Each item's click goes to a private handler here, and that handler forwards to
        ' FormFichaOrganismoCode.
        WinMenuEditarDatos = oMenu1.AddMenuItem("TextEditarDatos", AddressOf Me.MenuEditarDatosPersonales)
        WinMenuEditarDirecciones = oMenu1.AddMenuItem("TextEditarDir", AddressOf Me.MenuEditarDirecciones)
        WinMenuEditarTelefonos = oMenu1.AddMenuItem("TextEditarTel", AddressOf Me.MenuEditarTelefonos)
        WinMenuEditarMails = oMenu1.AddMenuItem("TextEditarMail", AddressOf Me.MenuEditarMails)
        WinMenuCambioNif = oMenu1.AddMenuItem("TextCambioNif", AddressOf Me.MenuCambioNif)

        m_WXPcontextMenu.AddContextMenu(oMenu1)

        Dim oMenuDocu As New Gui.Forms.WinXPContextMenu
        oMenuDocu.ResourceKeyForText = "TextVacio"
        WinMenuVerExpedientes = oMenuDocu.AddMenuItem("TextVerExpedientes", AddressOf Me.MenuVerExpedientes)
        WinMenuVerDocumentos = oMenuDocu.AddMenuItem("TextVerDocumentos", AddressOf Me.MenuVerDocumentos)

        WinMenuVerExpedientes.ResourceKeyForPicture = "imgPequeExpediente"
        WinMenuVerExpedientes.PictureVisible = True
        WinMenuVerDocumentos.ResourceKeyForPicture = "imgPequeDocumento"
        WinMenuVerDocumentos.PictureVisible = True
        WinMenuRefrescar = oMenuDocu.AddMenuItem("TextRefrescar", AddressOf Me.MenuRefrescar)
        WinMenuRefrescar.ResourceKeyForPicture = "imgRefrescar"
        WinMenuRefrescar.PictureVisible = True
        m_WXPcontextMenu.AddContextMenu(oMenuDocu)

        ' And does not short-circuit, so both sides are always evaluated. The five edit items are
        ' disabled only when TORNERA is on and a document code was passed to the
        ' constructor.
        If SolteVan.ComponentesDeServidor.Constantes.TORNERA And m_sDocumentoCodigo <> "" Then

            WinMenuEditarDatos.Enabled = False
            WinMenuEditarDirecciones.Enabled = False
            WinMenuEditarTelefonos.Enabled = False
            WinMenuEditarMails.Enabled = False
            WinMenuCambioNif.Enabled = False

        End If

        ' When TORNERA is on, this group is not built and WinMenuVerExpedientesDelegacion
        ' and WinMenuVerDocumentosDelegacion stay Nothing. Any code that touches them must allow
        ' for that.
        If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then

            Dim oMenuExpeDeleg As New Gui.Forms.WinXPContextMenu
            oMenuExpeDeleg.ResourceKeyForText = "TextVacio"
            WinMenuVerExpedientesDelegacion = oMenuExpeDeleg.AddMenuItem("TextVerExpedientesDelegacion", AddressOf Me.MenuVerExpedientesDelegacion)
            WinMenuVerDocumentosDelegacion = oMenuExpeDeleg.AddMenuItem("TextVerDocumentosDelegacion", AddressOf Me.MenuVerDocumentosDelegacion)

            m_WXPcontextMenu.AddContextMenu(oMenuExpeDeleg)


        End If

        ' In TORNERA mode there is no envelope printing and no delete item, and
        ' WinMenuImprimirSobres stays Nothing.
        If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then

            Dim oMenuOtros As New Gui.Forms.WinXPContextMenu
            oMenuOtros.ResourceKeyForText = "TextOtros"
            WinMenuImprimirSobres = oMenuOtros.AddMenuItem("TextImprimirSobres", AddressOf Me.MenuImprimirSobres)

            m_WXPcontextMenu.AddContextMenu(oMenuOtros)

            Dim oMenu2 As New Gui.Forms.WinXPContextMenu
            oMenu2.ResourceKeyForText = "TextVacio"
            'aquí cuelga Eliminar 
            oMenu2.AddMenuItem("TextEliminar", AddressOf Me.MenuEliminar)

            m_WXPcontextMenu.AddContextMenu(oMenu2)

        End If

    End Sub

#End Region

#Region "Menu edita datos de la entidad "

    Public Property IdEntidad() As Integer
        Get
            Return m_iIdEntidad
        End Get
        Set(ByVal Value As Integer)
            m_iIdEntidad = Value
        End Set
    End Property
#End Region

#Region " Métodos Implementación "

    ''' <summary>
    ''' m_bYaFormLoad is set only after the load code returns without an exception. A failed load
    ''' therefore keeps ChangeLanguage from calling into the code object.
    ''' </summary>
    Private Sub FormFichaOrganismo_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            m_oMeFormFichaOrganismoCode.FormFichaOrganismo_Load()

            m_bYaFormLoad = True

        Catch oEx1 As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx1.Message)
        Catch oEx2 As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx2)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuEditarDatosPersonales(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormFichaOrganismoCode.MenuEditarDatosPersonales()
        Catch oEx1 As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx1.Message)
        Catch oEx2 As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx2)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuEditarDirecciones(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormFichaOrganismoCode.MenuEditarDirecciones()
        Catch oEx1 As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx1.Message)
        Catch oEx2 As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx2)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuEliminar(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormFichaOrganismoCode.Eliminar()
        Catch oEx1 As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx1.Message)
        Catch oEx2 As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx2)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuEditarTelefonos(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormFichaOrganismoCode.MenuEditarTelefonos()
        Catch oEx1 As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx1.Message)
        Catch oEx2 As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx2)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuCambioNif(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormFichaOrganismoCode.MenuCambioNif()
        Catch oEx1 As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx1.Message)
        Catch oEx2 As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx2)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuEditarMails(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormFichaOrganismoCode.MenuEditarMails()
        Catch oEx1 As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx1.Message)
        Catch oEx2 As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx2)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub


    Private Sub MenuRefrescar(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormFichaOrganismoCode.Refrescar()
        Catch oEx1 As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx1.Message)
        Catch oEx2 As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx2)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub


    Private Sub WinButtonAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinButtonAceptar.Click
        Try
            m_oMeFormFichaOrganismoCode.WinButtonAceptar_Click()
        Catch oEx1 As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx1.Message)
        Catch oEx2 As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx2)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WinButtonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinButtonCancelar.Click
        Try
            m_oMeFormFichaOrganismoCode.WinButtonCancelar_Click()
        Catch oEx1 As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx1.Message)
        Catch oEx2 As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx2)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub FormFicha_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        Try

            'work around las ficha donde los menús sensibles al contexto tiene asignado el objeto global Objetctos.SiResource
            'y resolverán la clave en ese idioma antes de que el objeto Tag se asigne (porque Dispose no ha terminado 
            ' de ejecutarse). Nos aseguramos entonces que lo llamemos desde dentro del FormClosed


            ' Solo podemos hacer esto cuando el form se esta apoyando en otros dos, en el marco Multimenus (noMultiForm)
            '28/7/2010 hay que hacerlo también para el modo multiForm ya que puede ser lanzado desde PopupMenu 
            'contextuales y no Menus. y en éste caso al hacer un dispose GDI-Exception.
            'Cuando esta funcionando con GESCO3W hemos de comprobar que,la destrucción del formulario,la realiza el
            'MDIchild debido a sentencias sin control de excepcion en CSelectorForm.vb/CFicheroForm.vb/CFichaForm.vb, en sus
            'respectivas rutinas de actualizar pantalla

            If Me.Tag = "" Then


                ' The controls inside UcDatosOrganismo are disposed before the form's own
                ' controls, and UcDatosOrganismo itself is one of those form controls.
                For Each oControl As System.Windows.Forms.Control In New System.Collections.ArrayList(Me.UcDatosOrganismo.Controls)
                    If Not oControl Is Nothing Then

                        oControl.Dispose()

                        oControl = Nothing
                    End If
                Next



                For Each oControl As System.Windows.Forms.Control In New System.Collections.ArrayList(Me.Controls)
                    If Not oControl Is Nothing Then

                        oControl.Dispose()

                        oControl = Nothing
                    End If
                Next



                ' A collection is forced once the form's controls have been disposed.
                GC.Collect()

            End If

            'hay que hacerlo sin estas llaves porque estas dos cosas que pasan no tienen nada que ver una con otra
            'y son independientes
            Me.Tag = "Closed"

            'hay que hacerlo para todos los forma ya que puede ser lanzado desde PopupMenu 
            'contextuales y no Menus. y en éste caso al hacer un dispose GDI-Exception.

        Catch oEx1 As Generic.Log.LogSavedException
        Catch oEx2 As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx2)
        End Try
    End Sub

    Private Sub MenuImprimirSobres(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormFichaOrganismoCode.MenuImprimirSobres()
        Catch oEx1 As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx1.Message)
        Catch oEx2 As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx2)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Language changes that arrive before Load finishes only reach the base class.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            'En un form padre:
            '   - Haremos el cambio del Item principal de segundo nivel (.prototipo)
            '   - Tipicamente supraescribiendo esta funcion
            '   - Sin olvidar llamar a la clase base 

            '   - Si no se sobrescribiese aun se cambiaria el primer nivel 
            'porque el cambio de lenguaje no se hace instantaneamente sino en la rutina programada
            'y entretanto o el otro programador se olvido de cambiar o confio en que se 
            'hara la llamda dentro del ChangeLanguage de la clase base, pues DispayerForms siempre redefine
            'FormTitle
            MyBase.ChangeLanguage(oMultiLanguage)

            If m_bYaFormLoad Then
                m_oMeFormFichaOrganismoCode.ChangeLanguage()
            End If


            'la carga del titulo y los totales se hace en la funcion load
            'Solo se recargan los totales
        Catch oEx1 As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx1.Message)
        Catch oEx2 As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx2)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuVerDocumentos(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            ' 0 is passed here, while the Delegacion variants pass the current user's delegation
            ' code to the same method.
            Me.m_oMeFormFichaOrganismoCode.MenuVerDocumentos(0)
        Catch oEx1 As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx1.Message)
        Catch oEx2 As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx2)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

    Private Sub MenuVerExpedientes(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            Me.m_oMeFormFichaOrganismoCode.MenuVerExpedientes(0)
        Catch oEx1 As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx1.Message)
        Catch oEx2 As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx2)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

    Private Sub MenuVerDocumentosDelegacion(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            ' This uses the same call as MenuVerDocumentos, but with the delegation code of the
            ' logged-in user.
            Me.m_oMeFormFichaOrganismoCode.MenuVerDocumentos(SolteVan.EvlaRex.EstadoDeUsuario.CodigoDelegacion)
        Catch oEx1 As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx1.Message)
        Catch oEx2 As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx2)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

    Private Sub MenuVerExpedientesDelegacion(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            ' This uses the same call as MenuVerExpedientes, but with the delegation code of the
            ' logged-in user.
            Me.m_oMeFormFichaOrganismoCode.MenuVerExpedientes(SolteVan.EvlaRex.EstadoDeUsuario.CodigoDelegacion)
        Catch oEx1 As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx1.Message)
        Catch oEx2 As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx2)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

#End Region

#Region " Métodos Buscador "

    ''' <summary>
    ''' Shadows hides a base member of the same name. Exceptions thrown by subscribers of
    ''' ElementosSelecionados are caught and reported here rather than reaching the caller.
    ''' </summary>
    Friend Shadows Sub LevantarElementosSeleccionados(ByVal iEntidadBuscada As SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesBuscables, _
                                      ByVal DataRowsCollection As ArrayList)
        Try
            RaiseEvent ElementosSelecionados(iEntidadBuscada, DataRowsCollection)
        Catch oEx1 As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx1.Message)
        Catch oEx2 As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx2)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The IBuscador entry point forwards here, so callers through the interface get the same error
    ''' handling.
    ''' </summary>
    Private Sub IBuscador_LevantarElementosSeleccionados(ByVal iEntidadBuscada As SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesBuscables, _
                                      ByVal DataRowsCollection As System.Collections.ArrayList) Implements IBuscador.LevantarElementosSeleccionados

        Me.LevantarElementosSeleccionados(iEntidadBuscada, DataRowsCollection)

    End Sub

#End Region

    'Hay que definirle la propiedad FormTitle como base y caso de utilizar objetos GestorDocumental
    Friend Sub EstablecerTitulo(ByVal sTitulo As String)
        Try
            m_sTitulo = sTitulo
        Catch oEx1 As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx1.Message)
        Catch oEx2 As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx2)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The title comes only from EstablecerTitulo, not from the base form.
    ''' </summary>
    Public Overrides ReadOnly Property FormTitle() As String
        Get
            Return m_sTitulo
        End Get
    End Property

    Public Overrides Sub RefrescarPantalla(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            ' Refresh runs only in Normal display mode. The Finally block restores the default
            ' cursor even when nothing was refreshed or the refresh failed.
            If Me.DisplayMode = Gui.DisplayModes.View Then
                Me.Cursor = Cursors.WaitCursor
                ' This shares MenuRefrescar's own error handling. Any failure inside it is
                ' reported there, so the Catch blocks here rarely run.
                Me.MenuRefrescar(sender, e)
            End If
        Catch oEx1 As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx1.Message)
        Catch oEx2 As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx2)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' This relays the FormShow event of the code object to the base form, with the same arguments.
    ''' </summary>
    Private Sub m_oMeFormFichaOrganismoCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_oMeFormFichaOrganismoCode.FormShow
        Try
            Me.OnFormShow(frm, bTieneHijos)
        Catch oEx1 As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx1.Message)
        Catch oEx2 As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx2)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub
End Class
