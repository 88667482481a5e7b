' Thin window that forwards its load, grid cell change, text box key and language events, plus its
' context menu, to a FormFusionEntidadesCode object built in the constructor, which can raise
' FormShow back. Each event handler here catches LogSavedException, which marks an error already
' logged, and only shows its message. Any other exception is logged remotely first and then
' reported with the default error text.
Imports Gui
Imports Gui.Forms
Imports Generic.Log
Imports Generic.Resources

Public Class FormFusionEntidades
    Inherits Gui.Forms.WinForm
    Implements IResourceKeys
    Implements IContextMenuProvider


    Private m_WinXPcontextMenu As WinXPContextMenuGroup
    ''' <summary>
    ''' Declared WithEvents so the FormShow event raised by the code object reaches the handler
    ''' further down.
    ''' </summary>
    Friend WithEvents m_oFormCode As FormFusionEntidadesCode
#Region "Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Runs after InitializeComponent because it sets keys on labels that must already exist.
        SetResourceKeys()

        ' Created last, once controls and resource keys are set, and given this form. Every
        ' forwarding member below depends on this field being assigned.
        m_oFormCode = New FormFusionEntidadesCode(Me)
    End Sub

#End Region


#Region " Methods "

    Public Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys
        ResourceKeyForText = "TextFusionEntidades"
        labelEntidad.ResourceKeyForText = "TextColumnnif"
        labelNombre.ResourceKeyForText = "TextVacio"
    End Sub

    'Metodo que gestiona los cambios de idioma
    '------------------------------------------------------------------------------------------------
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        ' The base class changes its own texts first, then the code object updates the rest.
        Try

            'Delegamos el proceso de cambio de idioma al WinForm que contiene la capa de interfaz
            'a la clase WinForm
            MyBase.ChangeLanguage(oMultiLanguage)

            'Cambiamos el idioma del contenedor
            m_oFormCode.ChangeLanguage(oMultiLanguage)
        Catch oEx1 As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx1.Message)
        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

#Region "IContextMenuProvider implementation"

    ''' <summary>
    ''' The menu comes from the code object, so it is available only after construction.
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
        Get
            Return m_oFormCode.WinContextMenu
        End Get
    End Property

#End Region

#Region " Metodos/Funciones (Privados/Internos) "

    'Modos de presentación
    Public Overrides Sub ChangeDisplayMode(ByVal iMode As DisplayModes)
        ' Unlike the event handlers, this shows no message and leaves reporting to the caller.
        Try

            'Por un lado seleccionamos el modo y extendemos la funcionalidad
            MyBase.ChangeDisplayMode(iMode)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' The mode is logged as text next to the error. A new LogSavedException is then thrown
            ' so callers treat the error as already logged.
            Client.LogClient.SaveErrorInRemoteLogFile(ex, CStr(iMode))
            Throw New LogSavedException
        End Try
    End Sub
    Private Sub m_frmFormCode_FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean) Handles m_oFormCode.FormShow
        Try

            ' Hands the form and the flag from the code object to the inherited OnFormShow.
            OnFormShow(frm, bTieneHijos)
        Catch oEx1 As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx1.Message)
        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


#End Region

    Private Sub FormConceptosResumenes_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            m_oFormCode.Form_Load()
        Catch oEx1 As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx1.Message)
        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Despite its name, this is wired to GridEntidades.
    ''' </summary>
    Friend Sub GridConceptos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridEntidades.CurrentCellChanged
        Try

            m_oFormCode.GridEntidades_CurrentCellChanged()
        Catch oEx1 As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx1.Message)
        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#Region " textboxEntidad "

    Private Sub textboxEntidad_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles textboxEntidad.KeyDown
        Try

            ' Sender and key arguments are passed through unchanged to the code object.
            m_oFormCode.textboxEntidad_KeyDown(sender, e)
        Catch oEx1 As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx1.Message)
        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

End Class
