Imports System.Drawing
Imports System.Resources
Imports System.ComponentModel
Imports System.Windows.Forms

Imports Generic
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports Gui
Imports Gui.Forms

Imports Syncfusion.Windows.Forms.Grid
Imports Syncfusion.Windows.Forms

''' <summary>
''' Payment screen for pending settlement summaries. The logic lives in FormPagoCode; this class
''' wires events to it and shows errors.
''' </summary>
Public Class FormPago
    Inherits WinForm
    Implements IResourceKeys
    Implements IContextMenuProvider


    ''' <summary>
    ''' This instance is built before InitializeComponent runs and is replaced in Init once the
    ''' controls exist.
    ''' </summary>
    Friend WithEvents m_oFormCode As FormPagoCode = New FormPagoCode(Me)
    'Atributos que almacenarán los resúmenes para los que se quieran pagar los talones
    Friend Property dTableResumenes() As DataTable
        Get
            Return m_dTableResumenes
        End Get
        Set(ByVal value As DataTable)
            m_dTableResumenes = value
        End Set
    End Property
#Region " Microsoft Windows Forms Designer Variables "

    ''' <summary>
    ''' Stays Nothing when the form is opened through the parameterless constructor.
    ''' </summary>
    Private m_dTableResumenes As DataTable


#End Region

    Private m_WinXPcontextMenu As WinXPContextMenuGroup

#Region "Inicialización del formulario"

    ''' <summary>
    ''' Inicialización de las variables privadas del formulario
    ''' </summary>
    ''' <remarks>Será privado y se usará para inicializar atributos del formulario.
    ''' Lo usarán los constructores, realizará los inicializadores comunes a todos ellos</remarks>
    ''' <history>
    ''' [juio-2008]    Creado
    ''' </history>
    Private Sub Init(ByVal dTableResumenes As DataTable)
        ' Order matters: the controls must exist before the code object is created and before
        ' resource keys are set on them.
        Try
            'Inicializo el componente
            Me.InitializeComponent()
            'Almaceno los resúmenes
            m_dTableResumenes = dTableResumenes
            'Inicializo el objeto m_oFormCode con el formulario actual
            Me.m_oFormCode = New FormPagoCode(Me)
            'Pongo los ResourceKeys de los elementos del formulario.
            SetResourceKeys()
        Catch ex As LogSavedException
            ' A LogSavedException has already been logged, so only its message is shown. Any other
            ' exception is logged remotely first and then reported with the default error text.
            ' Every handler in this class follows the same rule.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Constructor al que se le llamará cuando se quiera pagar resúmenes ya seleccionados
    ''' </summary>
    ''' <remarks></remarks>
    ''' <history>
    ''' [julio-2008] Creado
    ''' </history>
    Public Sub New(ByVal dTableResumenes As DataTable)
        MyBase.New()
        ' Init handles its own errors, so this catch only covers failures outside its try block.
        Try
            'Pongo inicializadores comunes a todos los constructores.
            Me.Init(dTableResumenes)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Constructor al que se le llamará cuando no se hayan seleccionado resúmenes
    ''' </summary>
    ''' <remarks></remarks>
    ''' <history>[julio-2008] Creado
    ''' </history>
    Public Sub New()
        MyBase.New()
        Try
            ' No summaries are preselected, so dTableResumenes is Nothing on this path.
            Me.Init(Nothing)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


#End Region

    Private Sub FormPago_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Try
            ' Loading the summaries, accounts and payments is delegated to the form code.
            Me.m_oFormCode.FormPago_Load()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#Region "Código para capturar excepciones del formulario hijo"
    ''' <summary>
    ''' Manejador que controlará las excepciones lanzadas desde el formulario hijo.
    ''' </summary>
    ''' <param name="sMessage"></param>
    ''' <remarks></remarks>
    ''' <history>
    ''' [julio-2008] Creado 
    ''' </history>
    Private Sub textboxNumtalon_TextIsNotNumberException(ByVal sMessage As String) Handles textboxNumTalon.TextIsNotNumberException
        Try
            ' The field is passed along so the form code can act on the control that rejected the
            ' input.
            Me.m_oFormCode.TextIsNotNumberException(Me.textboxNumTalon, sMessage)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region


#Region "Código para manejar los eventos del operativa"
    ''' <summary>
    '''   Botón de acción para las tareas asociadas al evento de mostrar/ocultar forms
    ''' </summary>
    ''' <param name="frm"></param>
    ''' <param name="bTieneHijos"></param>
    ''' <remarks></remarks>
    ''' <history>
    '''    [julio-2008]    Creada
    ''' </history>
    Private Sub m_oFormCode_FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean) Handles m_oFormCode.FormShow
        Try
            ' Forwards the form code's request to show or hide a form to the base WinForm
            ' handling.
            OnFormShow(frm, bTieneHijos)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Establecer el contextMenu"
    ''' <summary>
    ''' Devolvemos el panel del contexMenu de WinForm
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
        Get
            ' The context menu panel comes from the form code, so it reflects whatever that object
            ' holds at the time of the call.
            Return Me.m_oFormCode.WinContextMenu
        End Get
    End Property
#End Region


#Region "Tratar los Modos de Edición"
    ''' <summary>
    ''' Cambiar el tipo de edición de todos los objetos editables de la pantalla.
    ''' </summary>
    ''' <param name="iMode">Modo de edición (nuevo / modificación / sólo lectura / no disponible / borrado)</param>
    ''' <remarks></remarks>
    ''' <history>
    '''  [julio-2008]   creado
    ''' </history>
    Public Overrides Sub ChangeDisplayMode(ByVal iMode As Gui.DisplayModes)
        Try
            MyBase.ChangeDisplayMode(iMode)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


#End Region

#Region "Multiidioma"
    ''' <summary>
    ''' Establecer ResourceKeys que identifican al texto del label y su tooltip
    ''' </summary>
    ''' <remarks></remarks>
    ''' <history>
    ''' [julio-2008]   Creado
    ''' </history>
    Friend Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Try
            ' These keys replace the designer texts when the language is applied, so changing a
            ' key changes the label text.
            Me.groupboxPagos.ResourceKeyForText = "TextPagosRealizados"
            Me.groupboxResumenesPendientes.ResourceKeyForText = "TextPagosPendientes"
            Me.labelCuentaTalones.ResourceKeyForText = "TextCuentaTalones"
            Me.labelCuentaTransferencias.ResourceKeyForText = "TextCuentaTransferencias"
            Me.LabelNumTalon.ResourceKeyForText = "TextNumeroUltimoTalon"
            Me.LabelFecha.ResourceKeyForText = "TextFechaAbono"
            Me.LabelFechaPagosRealizadosInicial.ResourceKeyForText = "TextFechaInicial"
            Me.LabelFechaPagosRealizadosFinal.ResourceKeyForText = "TextFechaFinal"
            Me.LabelLiq.ResourceKeyForText = "TextResumenNum"
            Me.labelCanal.ResourceKeyForText = "TextCanal"
            ' Key for the form's own caption.
            Me.ResourceKeyForText = "TextMenuGestionEconomicaPagarResumenes"

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub
    ''' <summary>
    ''' Cambiar el lenguaje del formulario, delegando en el formController para
    ''' traducir los Grids
    ''' </summary>
    ''' <param name="oMultiLanguage">ResourcesPool con los lenguajes</param>
    ''' <remarks></remarks>
    ''' <history>
    ''' [julio-2008]   Creado
    ''' </history>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            ' The base call translates the controls through their resource keys. The grids are
            ' translated separately by the form code afterwards.
            MyBase.ChangeLanguage(oMultiLanguage)
            Me.m_oFormCode.ChangeLanguage(oMultiLanguage)
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

    Private Sub gridPagosRealizados_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs) Handles gridPagosRealizados.PrepareViewStyleInfo
        Try
            ' This event is raised for each cell as the grid paints. Errors are logged but no
            ' message box is shown, so a failing cell cannot open a dialog on every repaint.
            Me.m_oFormCode.gridPagosRealizados_PrepareViewStyleInfo(sender, e)
        Catch ex As LogSavedException

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
        End Try
    End Sub
End Class
