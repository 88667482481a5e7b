' Search and management window for minutas, filtered by NIF, minuta number, status, colegiado, a
' date range and a pending-settlement flag. The form holds the search values and the designer
' controls, and a FormGestionMinutasCode instance does the actual work. Load, status-combo, key
' and child-form events are forwarded to that code object, and each forward is wrapped in the same
' two-step error handling. The code object's FormShow event is raised again through this form, and
' its summaries DataSet and context menu are exposed through read-only properties.
Imports System.ComponentModel

Imports Gui.Forms
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client

Partial Public Class FormGestionMinutas
    Inherits WinForm
    Implements IResourceKeys
    Implements Gui.Forms.IContextMenuProvider

#Region " Propiedades del Formulario "
    'Variables de Clase
    Private m_sNifEncargante As String
    ''' <summary>
    ''' Holds the constructor values; after Init they are only exposed through the read-only
    ''' properties below.
    ''' </summary>
    Private m_sNumMinuta As String
    Private m_sEstatusMinuta As String
    Private m_iIdColegiado As Integer

    'Código del formulario
    Friend WithEvents m_oFormCode As FormGestionMinutasCode

    ''' <summary>
    ''' Returns the code object's summaries DataSet itself, not a copy, so callers share any rows it
    ''' holds.
    ''' </summary>
    Public ReadOnly Property dSetResumenes() As DataSet
        Get
            Return Me.m_oFormCode.m_dSetResumenes
        End Get
    End Property

    Public ReadOnly Property NumMinuta() As String
        Get
            Return Me.m_sNumMinuta
        End Get
    End Property

    Public ReadOnly Property NifEncargante() As String
        Get
            Return Me.m_sNifEncargante
        End Get
    End Property

    Public ReadOnly Property EstatusMinuta() As String
        Get
            Return Me.m_sEstatusMinuta
        End Get
    End Property

    ''' <summary>
    ''' Every public constructor passes -1 to Init, so this reads -1 unless Init is given another
    ''' value.
    ''' </summary>
    Public ReadOnly Property IdColegiado() As Integer
        Get
            Return Me.m_iIdColegiado
        End Get
    End Property

#End Region

#Region " Constructores del formulario "

    Private m_WinXPcontextMenu As WinXPContextMenuGroup


    ''' <summary>
    ''' Shared by every constructor. The fields are assigned before the code object is built, so its
    ''' reads of the public properties see the caller's values.
    ''' </summary>
    Private Sub Init(ByVal sNifEncargante As String, ByVal iIdColegiado As Integer, ByVal sNumMinuta As String, ByVal sEstatusMinuta As String)

        Try
            'Inicalización de variables de clase
            Me.m_sNifEncargante = sNifEncargante
            Me.m_sNumMinuta = sNumMinuta
            Me.m_sEstatusMinuta = sEstatusMinuta

            Me.m_iIdColegiado = iIdColegiado

            'Creación del formulario
            Me.m_oFormCode = New FormGestionMinutasCode(Me)

            'Agregación del identificador del formulario
            Me.FormId = "Gestion Minutas" & iIdColegiado.ToString & sNifEncargante & sNumMinuta.ToString

            '-------------------------------------------------------------
            'Estas dos líneas de debajo son necesarias para trabajar con 
            '  el designer, y añadir componentes al formulario
            '-------------------------------------------------------------
            'This method is required for Windows Form Designer support.
            'Do not change the method contents inside the Sub InitializeComponent.
            Me.InitializeComponent()

            ' This must follow InitializeComponent, because it sets keys on designer controls that
            ' do not exist before that call.
            Me.SetResourceKeys()

        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    Public Sub New(ByVal sNifencargante As String, ByVal sNumminuta As String, ByVal sEstatusMinuta As String)
        MyBase.New()

        'Ejemplo de creación del formulario
        Me.m_oFormCode = New FormGestionMinutasCode(Me)

        ' Opens the form for a given encargante and minuta, with no colegiado (-1).
        Init(sNifencargante, -1, sNumminuta, sEstatusMinuta)

    End Sub
    Public Sub New(ByVal sNumminuta As String, ByVal sEstatusMinuta As String)
        MyBase.New()

        'Ejemplo de creación del formulario
        Me.m_oFormCode = New FormGestionMinutasCode(Me)

        ' Without a NIF, the empty string becomes part of the FormId.
        Init("", -1, sNumminuta, sEstatusMinuta)

    End Sub
    Public Sub New()
        MyBase.New()

        'Ejemplo de creación del formulario
        Me.m_oFormCode = New FormGestionMinutasCode(Me)

        ' All filters start empty, so the FormId reduces to the fixed text plus "-1".
        Init("", -1, "", "")

    End Sub
    ''' <summary>
    ''' Comes from the code object, which builds and owns the panel.
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel Implements IContextMenuProvider.WinContextMenu
        Get
            Return Me.m_oFormCode.WinContextMenu
        End Get

    End Property


#End Region

#Region " Modos de visualización "

    ''' <summary>
    ''' Adds nothing beyond the base behaviour except the shared error handling around it.
    ''' </summary>
    Public Overrides Sub ChangeDisplayMode(ByVal iMode As Gui.DisplayModes)

        Try
            MyBase.ChangeDisplayMode(iMode)
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try


    End Sub

#End Region

#Region " IResourceKeys "
    ''' <summary>
    ''' Binds each label and checkbox to its resource key, so ChangeLanguage can later reload their
    ''' texts from a ResourcesPool.
    ''' </summary>
    Friend Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys

        Me.ResourceKeyForText = "TextMenuGestionEconomicaGestionMinutas"
        Me.labelNif.ResourceKeyForText = "TextNif"
        Me.LabelMinutaNum.ResourceKeyForText = "TextMinutaNum"
        Me.labelEstatus.ResourceKeyForText = "TextEstatus"
        Me.checkboxFechas.ResourceKeyForText = "TextIncluirFechasBusqueda"
        Me.labelColegiado.ResourceKeyForText = "TextColegiado"
        Me.labelFechaInicial.ResourceKeyForText = "TextFechaInicial"
        Me.labelFechaFinal.ResourceKeyForText = "TextFechaFinal"
        Me.checkBoxPendientesLiquidar.ResourceKeyForText = "TextMinutasPendientesLiquidar"

    End Sub

#End Region

#Region " Cambio de idioma "

    ''' <summary>
    ''' The base class updates the form's own texts first, and then the code object updates the
    ''' parts it manages.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            MyBase.ChangeLanguage(oMultiLanguage)

            Me.m_oFormCode.ChangeLanguage(oMultiLanguage)

        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region " Apertura de formularios hijos, y calculo de limites del area "

    ''' <summary>
    ''' Re-raises the code object's request to open a form through this form's OnFormShow, so
    ''' whoever listens to this form receives the child form and its has-children flag.
    ''' </summary>
    Private Sub m_oFormCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_oFormCode.FormShow
        Try
            'Lanzamos el evento de apertura del formulario
            Me.OnFormShow(frm, bTieneHijos)
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Form Load"

    ''' <summary>
    ''' Handles this form's Load event, whatever the method name says, and hands all load work to
    ''' the code object.
    ''' </summary>
    Private Sub FormGeneracionAutomaticaResumenes_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.m_oFormCode.Form_Load()
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

#End Region

#Region "Select Index Changed"

    ''' <summary>
    ''' Any change of status selection, by the user or from code, is passed to the code object
    ''' without arguments, so it reads the combo's current value itself.
    ''' </summary>
    Private Sub comboEstatus_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles comboEstatus.SelectedValueChanged
        Try
            Me.m_oFormCode.comboEstatus_SelectedValueChanged()
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


#End Region


#Region "Gestión de eventos de teclado"

    ''' <summary>
    ''' Textbox Nif
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub textboxNif_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles textboxNif.KeyDown
        ' Passes sender and the key arguments unchanged, so the code object can inspect the key
        ' and mark the event handled.
        Try
            Me.m_oFormCode.textboxNif_KeyDown(sender, e)
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Textbox Num Minuta
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub textboxNumMinuta_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles textboxNumMinuta.KeyDown
        ' Same forwarding as the NIF box, for the minuta number field.
        Try
            Me.m_oFormCode.textboxNumMinuta_KeyDown(sender, e)
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Textbox Colegiado
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub textboxColegiado_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles textboxColegiado.KeyDown
        ' Same forwarding, for the colegiado field.
        Try
            Me.m_oFormCode.textboxColegiado_KeyDown(sender, e)
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

End Class
