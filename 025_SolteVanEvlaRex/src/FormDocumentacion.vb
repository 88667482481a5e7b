' A Windows form that lists the documentation files of one element, whose folder is found under a
' server base path and a client base path. The form holds the paths, permission flag and stamp
' settings, and hands the list work to a FormDocumentacionCode helper. Both constructors go
' through Init, which fills the fields, builds the controls, creates the helper and then builds
' the context menu. Menu items, double-click and the Delete key all call the helper inside the
' same error pattern: a LogSavedException shows its message, and any other exception is logged
' remotely and shows a generic error. On activation the form may raise
' FormFocoDocumentacionAExplorador with a code and document id parsed from the element name.
Imports Generic.Log, Generic.Log.Client, Generic.Security.Client, System.Collections.Specialized, Generic.Resources, System.Configuration, Generic.UtilityForms, Gui.Forms, System.IO, Gui.Input, SolteVan.Arquitectos.Client, System.Text, System.Text.RegularExpressions, SolteVan.ComponentesDeServidor, SolteVan.ServiciosWS.Documentos, SolteVan.ComponentesDeServidor.Entidades, SolteVan.ComponentesDeServidor.Clases, SolteVan.ComponentesDeServidor.Servicios, SolteVan.ComponentesDeServidor.Avisos


Public Class FormDocumentacion
    Inherits WinForm
    Implements Generic.Resources.IResourceKeys, IContextMenuProvider

    ''' <summary>
    ''' Group holding the two context menus built in InitWXPContextMenu; it is returned through
    ''' WinContextMenu.
    ''' </summary>
    Private m_WXPcontextMenu As WinXPContextMenuGroup
    Protected Friend WinMenuAbrirDocumento As WinXPContextMenuItem
    Protected Friend WinMenuNuevoDocumento As WinXPContextMenuItem
    Protected Friend WinMenuEliminarDocumento As WinXPContextMenuItem
    Protected Friend WinMenuhistorico As WinXPContextMenuItem
    Protected Friend WithEvents WinMenuRefrescar As WinXPContextMenuItem
    Private WithEvents m_oMeFormDocumentacionCode As FormDocumentacionCode

    ''' <summary>
    ''' Carries an expediente id, a document id, an expediente code and the raising form's name;
    ''' FormActivated raises it with -1 as the expediente id.
    ''' </summary>
    Public Event FormFocoDocumentacionAExplorador(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sCodExp As String, ByVal sFormName As String)

    Friend m_sLeyenda As String

    Friend m_sRutaBaseServidor As String
    Friend m_sRutaBaseCliente As String
    Friend m_sElementoDeDocumentacion As String
    Friend m_sRutaDocumentacionServidor As String
    Friend m_sRutaDocumentacionCliente As String

    'Leyenda de los tipos de sello permitidos en el control de sellado office.
    Friend m_iIdTipoSello As SolteVan.ComponentesDeServidor.Constantes.TiposSelloEnEstampador
    'Fecha y Texto de sello de los documentos al ser descargados
    Friend m_dtFechaSello As DateTime
    Friend m_sTextoSello As String

    'Los permisos de modificación de la documentación
    Friend m_bPermisosEdicion As Boolean

    ''' <summary>
    ''' Gives full edit rights, a stamp type of -1 cast to the enum, the default Date value and an
    ''' empty stamp text.
    ''' </summary>
    Public Sub New(ByVal sLeyenda As String, ByVal sRutaBaseServidor As String, ByVal sRutaBaseCliente As String, ByVal sElementoDeDocumentacion As String)
        Init(sLeyenda, sRutaBaseServidor, sRutaBaseCliente, sElementoDeDocumentacion, True, -1, New Date(), "")
    End Sub

    Public Sub New(ByVal sLeyenda As String, ByVal sRutaBaseServidor As String, ByVal sRutaBaseCliente As String, ByVal sElementoDeDocumentacion As String, ByVal bPermisosEdicion As Boolean, ByVal iIdTipoSello As SolteVan.ComponentesDeServidor.Constantes.TiposSelloEnEstampador, ByVal dtFecha As Date, ByVal sTextoSello As String)
        Init(sLeyenda, sRutaBaseServidor, sRutaBaseCliente, sElementoDeDocumentacion, bPermisosEdicion, iIdTipoSello, dtFecha, sTextoSello)
    End Sub

    ''' <summary>
    ''' The order matters: the fields must be set before InitWXPContextMenu reads
    ''' m_bPermisosEdicion, and the helper is created only after InitializeComponent so the controls
    ''' already exist.
    ''' </summary>
    Private Sub Init(ByVal sLeyenda As String, ByVal sRutaBaseServidor As String, ByVal sRutaBaseCliente As String, ByVal sElementoDeDocumentacion As String, ByVal bPermisosEdicion As Boolean, ByVal iIdTipoSello As SolteVan.ComponentesDeServidor.Constantes.TiposSelloEnEstampador, ByVal dtFecha As Date, ByVal sTextoSello As String)
        m_sLeyenda = sLeyenda
        m_sRutaBaseServidor = sRutaBaseServidor
        m_sRutaBaseCliente = sRutaBaseCliente
        m_sElementoDeDocumentacion = sElementoDeDocumentacion
        ' A trailing backslash is appended, so with base "Base" and element "E1" the server path
        ' is "Base\E1\".
        m_sRutaDocumentacionServidor = System.IO.Path.Combine(m_sRutaBaseServidor, m_sElementoDeDocumentacion) & "\"
        m_sRutaDocumentacionCliente = System.IO.Path.Combine(m_sRutaBaseCliente, m_sElementoDeDocumentacion) & "\"
        m_bPermisosEdicion = bPermisosEdicion
        m_iIdTipoSello = iIdTipoSello
        m_dtFechaSello = dtFecha
        m_sTextoSello = sTextoSello

        ' Identifies the form by the translated "TextDocumentacion" text, a colon and the element,
        ' e.g. "<text>: E1".
        FormId = ResourcesPool.GetString("TextDocumentacion") & ": " & sElementoDeDocumentacion

        InitializeComponent()
        SetResourceKeys()
        m_oMeFormDocumentacionCode = New FormDocumentacionCode(Me)
        'Permisos y Menu contextual
        InitWXPContextMenu()
    End Sub


#Region "IContextMenuProvider Members"

    Public ReadOnly Property WinContextMenu() As WinPanel Implements IContextMenuProvider.WinContextMenu
        Get
            Return m_WXPcontextMenu
        End Get
    End Property
    Private Sub InitWXPContextMenu()

        'Creacion del menu contextual: Un grupo que contiene 2 paneles
        Dim oWXPContextMenu As WinXPContextMenu

        'Menu DOCUMENTACION
        m_WXPcontextMenu = New WinXPContextMenuGroup
        oWXPContextMenu = New WinXPContextMenu
        oWXPContextMenu.ResourceKeyForText = "TextFichero"
        WinMenuAbrirDocumento = oWXPContextMenu.AddMenuItem("TextAbrirFichero", AddressOf MenuAbrirDocumento)
        WinMenuNuevoDocumento = oWXPContextMenu.AddMenuItem("TextAñadirFichero", AddressOf MenuNuevoDocumento)
        ' Adding a file is enabled only with edit rights; open, history and refresh stay enabled.
        WinMenuNuevoDocumento.Enabled = m_bPermisosEdicion
        WinMenuEliminarDocumento = oWXPContextMenu.AddMenuItem("TextBorrarFichero", AddressOf MenuEliminarDocumento)
        ' Deleting from the menu follows the same edit-rights flag.
        WinMenuEliminarDocumento.Enabled = m_bPermisosEdicion
        WinMenuhistorico = oWXPContextMenu.AddMenuItem("Texthistorico", AddressOf MenuHistorico)
        ' The picture of this item is also used as the on/off flag for history mode in
        ' MenuHistorico.
        WinMenuhistorico.ResourceKeyForPicture = "imgcorrectomenu"
        m_WXPcontextMenu.AddContextMenu(oWXPContextMenu)

        'Menu por defecto para refrescar
        oWXPContextMenu = New WinXPContextMenu
        ' The second menu holds only the refresh item.
        oWXPContextMenu.ResourceKeyForText = "TextVacio"
        WinMenuRefrescar = oWXPContextMenu.AddMenuItem("TextRefrescar", AddressOf MenuRefrescar)
        WinMenuRefrescar.ResourceKeyForPicture = "imgRefrescar"
        WinMenuRefrescar.PictureVisible = True
        m_WXPcontextMenu.AddContextMenu(oWXPContextMenu)
    End Sub

#End Region

#Region "Multilenguaje"

    'Asignar los ResourcesKeys 
    Private Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        ' Assigns the resource keys of the label and the close button so the base class can
        ' translate them.
        Try
            lblDocumentacion.ResourceKeyForText = "TextDocumentacion"
            WinButtonCancelar.ResourceKeyForText = "TextFinalizar"
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    'Coger los resources y traducir 
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try
            ' The base class translates the controls first; the title is then set by hand because
            ' it includes the element name.
            MyBase.ChangeLanguage(oMultiLanguage)

            'Como la leyenda depende de nuestro elemento de documentacion el titulo se actualiza manualmente.
            Me.Text = ResourcesPool.GetString("TextDocumentacion") & " " & m_sElementoDeDocumentacion

            ' The helper translates whatever it shows itself.
            m_oMeFormDocumentacionCode.ChangeLanguage(oMultiLanguage)


        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Eventos del formulario: Menu Contextual"

    Friend Sub MenuAbrirDocumento(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Opening from the menu uses the same helper method as a double-click on the list, so
            ' both behave the same.
            m_oMeFormDocumentacionCode.WinListViewDocumentos_ItemDblClick()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Friend Sub MenuNuevoDocumento(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' The menu item is disabled without edit rights, so this runs only when it is enabled.
            m_oMeFormDocumentacionCode.MenuNuevoDocumento()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Friend Sub MenuEliminarDocumento(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormDocumentacionCode.MenuEliminarDocumento()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Toggles between the element folder and its Historico subfolder by rewriting the server path
    ''' and reloading the list.
    ''' </summary>
    Friend Sub MenuHistorico(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            ' This value is overwritten in both branches below.
            m_sRutaDocumentacionServidor = System.IO.Path.Combine(m_sRutaBaseServidor, m_sElementoDeDocumentacion) & "\Historico"
            ' A hidden picture means history mode is off, so it is turned on: with base "Base" and
            ' element "E1" the path becomes "Base\E1\Historico".
            If WinMenuhistorico.PictureVisible = False Then
                m_sRutaDocumentacionServidor = System.IO.Path.Combine(m_sRutaBaseServidor, m_sElementoDeDocumentacion) & "\Historico"
                WinMenuhistorico.PictureVisible = True
                ' The reload reads the path just set, so the path has to change before the refresh
                ' call.
                MenuRefrescar(sender, e)
            Else
                ' Back to the element folder, "Base\E1" in the same example, this time with no
                ' trailing backslash, unlike the path built in Init.
                m_sRutaDocumentacionServidor = System.IO.Path.Combine(m_sRutaBaseServidor, m_sElementoDeDocumentacion)
                WinMenuhistorico.PictureVisible = False
                MenuRefrescar(sender, e)
            End If
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub


    Protected Sub MenuRefrescar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' All reloads go through here: the refresh menu item, history toggling and
            ' RefrescarPantalla.
            m_oMeFormDocumentacionCode.Refrescar()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

#Region "Eventos del formulario: Form, Controles"
    Private Sub FormDocumentosColegiado_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The initial load of the list is left to the helper.
            m_oMeFormDocumentacionCode.FormDocumentacion_Load()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub WinListViewDocumentos_ItemDblClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinListViewDocumentos.DoubleClick
        Try
            m_oMeFormDocumentacionCode.WinListViewDocumentos_ItemDblClick()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Dispose is called right after Close.
    ''' </summary>
    Private Sub WinButtonCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinButtonCancelar.Click
        Try
            Me.Close()
            Me.Dispose()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub FormDocumentacion_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Try
            ' Only the Delete key is handled; it runs the same helper delete as the context menu.
            If e.KeyCode = Keys.Delete Then
                'Eliminar fichero documento seleccionado
                m_oMeFormDocumentacionCode.MenuEliminarDocumento()
            End If
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Shows a wait cursor while reloading; the Finally block puts back the default cursor even
    ''' when an error is thrown.
    ''' </summary>
    Public Overrides Sub RefrescarPantalla(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            Me.Cursor = Cursors.WaitCursor
            MenuRefrescar(sender, e)
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Runs each time the form gets focus, so the event below can be raised many times for the same
    ''' form.
    ''' </summary>
    Private Sub FormActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Try


            'Se controla que corresponda a la documentación de expdtes. Sin este control se ejecuta para "DocumentacionDescargada" con la idea de resaltar el documento descargado para su edición.
            If m_sRutaBaseCliente = ConfigurationSettings.AppSettings.Get("DocumentacionDescargadaDocumentos") Then

                'Longitudes máximas de la ruta de la documentación descargada.
                Dim strElementoDeDocumentacion1 As String
                Dim strElementoDeDocumentacion2 As Integer
                Dim byteMaxLongRutaDesc_7 As Byte = 7
                Dim byteMaxLongRutaDesc_9 As Byte = 9

                ' The test is true only when the element name is longer than 7 characters.
                If m_sElementoDeDocumentacion.Length > byteMaxLongRutaDesc_7 Or m_sElementoDeDocumentacion.Length > byteMaxLongRutaDesc_9 Then
                    ' The text before the first backslash is the expediente code. If there is no
                    ' backslash, IndexOf returns -1 and Substring throws; the outer handler then
                    ' logs the error and shows nothing.
                    strElementoDeDocumentacion1 = m_sElementoDeDocumentacion.Substring(0, m_sElementoDeDocumentacion.IndexOf("\"))
                    Try

                        ' The text after the first backslash must convert to an Integer. For
                        ' "EXP01\42" the code is "EXP01" and the id is 42; text that is not a
                        ' number throws, the inner Catch swallows it, and no event is raised.
                        strElementoDeDocumentacion2 = CType(m_sElementoDeDocumentacion.Substring(m_sElementoDeDocumentacion.IndexOf("\") + 1), Integer)

                        ' For the example above this raises (-1, 42, "EXP01", form name).
                        RaiseEvent FormFocoDocumentacionAExplorador(-1, strElementoDeDocumentacion2, strElementoDeDocumentacion1, MyBase.Name)

                    Catch ex As Exception
                        'Nada
                    End Try
                End If
            End If

        Catch ex2 As LogSavedException
            'Error de Logica... no se muestra nada.
        Catch ex As Exception
            ' Errors here are logged but never shown, so refocusing the form does not bring up
            ' message boxes.
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Error de Logica... no se muestra nada.
        End Try
    End Sub
End Class
