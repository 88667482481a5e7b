Imports Generic
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports Gui.Forms
Partial Public Class FormSolicitarInformes
    Inherits WinForm
    Implements IResourceKeys
    Implements Gui.Forms.IContextMenuProvider

#Region " Variables "


    Private WithEvents m_oMeFormSolicitarInformes As FormSolicitarInformesCode
    Private m_bYaFormLoad As Boolean

    'Nombre y referencia del Contextmenu
    Private m_WXPcontextMenu As WinXPContextMenuGroup


#End Region

#Region " Constructor "

    Public Sub New()
        ' The code object gets the form before InitializeComponent has created any controls.
        ' Because the field is WithEvents, assigning it here also attaches the FormShow handler.
        m_oMeFormSolicitarInformes = New FormSolicitarInformesCode(Me)

        'Llamada necesaria para el Diseñador de Windows Forms
        InitializeComponent()

        ' This must run after InitializeComponent, since it sets properties on controls that only
        ' exist once that call has created them.
        SetResourceKeys()
        InitWXPContextMenu()
    End Sub

#End Region

#Region " Propiedades "

    Public ReadOnly Property WinContextMenu() As WinPanel Implements IContextMenuProvider.WinContextMenu
        Get
            ' The menu is built in the constructor, so this is not Nothing once the form has been
            ' constructed.
            Return Me.m_WXPcontextMenu
        End Get
    End Property


#End Region


#Region " Métodos "

    Private Sub InitWXPContextMenu()
        Dim WinXPMenuGroup As WinXPContextMenu

        'Creamos el WinMenuXP que colgará del boton secundario del raton
        m_WXPcontextMenu = New WinXPContextMenuGroup
        ' Both menu items and the group title use resource keys, so their texts follow the active
        ' language.
        WinXPMenuGroup = New WinXPContextMenu()

        WinXPMenuGroup.ResourceKeyForText = "TextSolicitudInforme"

        'Creamos las diferentes odpciones del menú
        WinXPMenuGroup.AddMenuItem("TextSolicitarInforme", AddressOf SolicitarInforme)
        WinXPMenuGroup.AddMenuItem("TextMenuInformesMisInformes", AddressOf MenuInformesMisInformes_Click)

        m_WXPcontextMenu.AddContextMenu(WinXPMenuGroup)

    End Sub

    ''' <summary>
    ''' Implementación de la interficie IResourceKeys.
    ''' Es el método que entrega la colección de claves de recurso al formulario.
    ''' El formulario se encargará de cambiar el literal en el idioma activo para el usuario.
    ''' </summary>
    Public Overloads Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys
        ResourceKeyForText = "TextInformes"
        WinLabelInformesDisponibles.ResourceKeyForText = "TextInformesDisponibles"
        WinRadioButtonDescargar.ResourceKeyForText = "TextDescargarYNotificar"
        WinRadioButtonCorreo.ResourceKeyForText = "TextCorreo"
        WinLabelDireccion.ResourceKeyForText = "TextCorreoElectronico"
        WinLabelNobreFichero.ResourceKeyForText = "TextNombreFichero"
        WinLabelGrupoInformes.ResourceKeyForText = "TextGrupoInformes"
        WinLabelStandarNombreFichero.ResourceKeyForText = "TextStandarNombreFichero"
        WinLabelParametros.ResourceKeyForText = "TextParametros"
    End Sub

#End Region

#Region " Eventos "

    ''' <summary>
    ''' Lanza el método de inicialización del formulario implemetado en la clase code
    ''' </summary>
    Private Sub FormSolicitarInformes_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The flag stays False while the code class loads the form, and becomes True only if
            ' loading finishes without an exception. Until then, group changes and language
            ' changes are not passed to the code class.
            m_bYaFormLoad = False
            m_oMeFormSolicitarInformes.FormSolicitarInformes_Load()
            m_bYaFormLoad = True

        Catch exLog As LogSavedException
            ' A LogSavedException has already been logged, so only its message is shown. Any other
            ' exception is logged remotely first, then a generic message is shown.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            ' Mostrar un mensaje de error
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Evento que lanzar el método que cambia el texto de los botones y y los enabled de los wincontrols
    ''' </summary>
    Private Sub WinRadioButtonDescargar_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinRadioButtonDescargar.CheckedChanged
        Try
            ' Both radio buttons sit directly on the form, so switching the option raises
            ' CheckedChanged on both of them. The code class therefore receives two calls for a
            ' single user change.
            m_oMeFormSolicitarInformes.WinRadioButtonDescargar_CheckedChanged()

        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            ' Mostrar un mensaje de error
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Evento que lanzar el método que cambia el texto de los botones y y los enabled de los wincontrols
    ''' </summary>
    Private Sub WinRadioButtonCorreo_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinRadioButtonCorreo.CheckedChanged
        Try
            m_oMeFormSolicitarInformes.WinRadioButtonCorreo_CheckedChanged()

        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            ' Mostrar un mensaje de error
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Evento que llamar al método que definirá el proceso a seguir segun las opciones selcionadas en el formulario
    ''' </summary>
    Private Sub SolicitarInforme(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormSolicitarInformes.SolicitarInforme()

            'Recoge cualquier excepción controlada en la clase CODE
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            ' Mostrar un mensaje de error
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Manejador del evento FormShow de la clase code, que lanza el FormShow de la clase WinForm
    ''' </summary>
    Protected Overridable Sub m_oFormDocumentosCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_oMeFormSolicitarInformes.FormShow
        ' This forwards the code class's FormShow event to the base WinForm, so the base class
        ' reacts to the form the code class wants shown.
        Try
            'Lanza el evento ONFORMSHOW de la clase WinForm
            Me.OnFormShow(frm, bTieneHijos)

            'Recoge cualquier excepción controlada en la clase CODE
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            ' Mostrar un mensaje de error
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Evento que llamar al método que definirá lo que se cargará en el formulario puesto en primer plano
    ''' Y que a su vez lo habrá lanzado el menú Mis informes que tiene el formulario Informes al hacer click en él.
    ''' </summary>
    Friend Sub MenuInformesMisInformes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormSolicitarInformes.MenuInformesMisInformes_Click()

            'Recoge cualquier excepción controlada
        Catch exLog As LogSavedException
            ' Unlike the other handlers, errors here are not shown to the user. A
            ' LogSavedException propagates as is, so the caller has to catch it.
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            ' Any other exception is logged remotely first and then replaced by a new
            ' LogSavedException, so its original type and message do not reach the caller.
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Evento que al salir de una celda valida el contenido segun el tipo asignado a la celda
    ''' </summary>
    Private Sub WinDataGridParametros_CurrentCellControlLostFocus(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles WinDataGridParametros.CurrentCellControlLostFocus
        Try
            ' The grid sender and event arguments are passed through unchanged, so the code class
            ' validates the cell that has just lost focus.
            m_oMeFormSolicitarInformes.WinDataGridParametros_CurrentCellControlLostFocus(sender, e)

        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            ' Mostrar un mensaje de error
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Evento que sólo se lanza si se ha cargado ya el formulato y que lanzar el método que rellena el WinDataGrid de informe
    ''' </summary> 
    Private Sub WinComboBoxGrupos_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinComboBoxGrupos.SelectedValueChanged
        Try
            ' Changes raised before loading has finished are ignored, so the report grid is only
            ' refilled from a user's group selection after load.
            If m_bYaFormLoad Then
                m_oMeFormSolicitarInformes.WinComboBoxGrupos_SelectedValueChanged()
            End If

        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            ' Mostrar un mensaje de error
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' Cambia los datos estáticos del formulario
    ''' </summary>
    ''' <param name="oMultiLanguage">Objeto ResourcesPool que contiene el lenguaje</param>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try
            MyBase.ChangeLanguage(oMultiLanguage)
            ' The base class always translates the static texts. The code class's own texts are
            ' translated only once loading has finished.
            If m_bYaFormLoad Then
                m_oMeFormSolicitarInformes.ChangeLanguage(oMultiLanguage)
            End If

        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            ' Mostrar un mensaje de error
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Evento que se lanza al hacer clic en una fila del WinDataGridInformes
    ''' </summary>
    ''' <param name="dRow">fila del WinDataGridInformes (que contiene los datos del informe)</param>
    Private Sub WinDataGridInformes_RowClick(ByVal sender As System.Object, ByVal dRow As System.Data.DataRow) Handles WinDataGridInformes.RowClick
        Try
            ' The clicked DataRow carries the report's data, and the code class uses it to decide
            ' what to show next.
            m_oMeFormSolicitarInformes.WinDataGridInformes_RowClick(dRow)

        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)

            ' Mostrar un mensaje de error
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

End Class
