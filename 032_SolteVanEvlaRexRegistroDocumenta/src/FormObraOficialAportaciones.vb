' Builds a form whose identifying values (expediente, documento, titulo, tipo de trabajo, formato,
' envio completo and delegacion) are held by a companion FormObraOficialAportacionesCode object
' rather than by the form itself. The constructor creates that companion with a reference to the
' form and copies the values into it. Only then does it run designer setup, resource keys and
' context menu setup. Most public properties read and write straight through to the companion's
' fields, so they always reflect the state the companion holds. Errors during construction are
' shown to the user instead of being thrown to the caller.
Imports Generic.Resources
Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.EvlaRex.Entidades
Imports Generic.DataManager

Partial Public Class FormObraOficialAportaciones
    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys, Gui.Forms.IContextMenuProvider

    Public Event FormFocoDatosTecnicosAExplorador As FormFocoDatosTecnicosAExploradorEventHandler

    Friend m_WXPcontextMenu As WinXPContextMenuGroup

    Friend m_bFormLoad As Boolean

    Private m_sExpedienteCodigo As String

    Protected m_WinXPcontextMenu As WinXPContextMenuGroup

    ''' <summary>
    ''' Twelve context menu entries, declared Protected Friend so the rest of the partial class,
    ''' derived forms and the assembly can reach them.
    ''' </summary>
    Protected Friend m_oWCMModificarBaremacion As WinXPContextMenuItem
    Protected Friend m_oWCMHonorariosManuales As WinXPContextMenuItem
    Protected Friend m_oWCMEliminarBaremacion As WinXPContextMenuItem
    Protected Friend m_oWCMConfirmarBaremacion As WinXPContextMenuItem
    Protected Friend m_oWCMDatosEconomicos As WinXPContextMenuItem
    Protected Friend m_oWCMFases As WinXPContextMenuItem
    Protected Friend m_oWCMVisar As WinXPContextMenuItem
    Protected Friend m_oWCMDatosTecnicos As WinXPContextMenuItem
    Protected Friend m_oWCMEliminarSuperficies As WinXPContextMenuItem
    Protected Friend m_oWCMRefrescar As WinXPContextMenuItem
    Protected Friend m_oWCMExpediente As WinXPContextMenuItem
    Protected Friend m_oWCMDocumento As WinXPContextMenuItem

    ''' <summary>
    ''' Both delegates are supplied by callers through FinalizingDelegate and
    ''' BeforeCloseActionDelegate and are stored on the form, not on the companion object.
    ''' </summary>
    Friend m_dlgFinalizingAction As FinalizingAction
    Friend m_dlgBeforeCloseAction As BeforeCloseAction

    ''' <summary>
    ''' WithEvents lets this form handle events raised by the companion through Handles clauses.
    ''' </summary>
    Friend WithEvents m_oFormCode As FormObraOficialAportacionesCode

    Private components As System.ComponentModel.IContainer ' Requerido por el Diseñador de Windows Forms
    Friend WithEvents buttonFinalizar As Gui.Forms.WinButton
    Friend WithEvents CheckBoxCobrado As Gui.Forms.WinCheckBox
    Friend WithEvents checkboxAnulado As Gui.Forms.WinCheckBox
    Friend WithEvents checkBoxConfirmar As Gui.Forms.WinCheckBox
    Friend WithEvents checkBoxError As Gui.Forms.WinCheckBox
    Friend WithEvents checkboxRecalculo As Gui.Forms.WinCheckBox
    Friend WithEvents textboxRazones As Gui.Forms.WinTextBox
    Friend WithEvents groupBoxEstado As Gui.Forms.WinGroupBox
    Friend WithEvents LabelRazon As Gui.Forms.WinLabel
    Friend WithEvents WinToolTipDocumento As Gui.Forms.WinToolTip

#Region "Propiedades"

    ''' <summary>
    ''' Pass-through property: both getter and setter dereference m_oFormCode, so they only work
    ''' once the constructor has created it.
    ''' </summary>
    Public Property IdExpediente() As Integer
        Get
            Return m_oFormCode.m_iIdExpediente
        End Get
        Set(ByVal value As Integer)
            m_oFormCode.m_iIdExpediente = value
        End Set
    End Property

    Public Property IdDocumento() As Integer
        Get
            Return m_oFormCode.m_iIdDocumento
        End Get
        Set(ByVal value As Integer)
            m_oFormCode.m_iIdDocumento = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the ID properties, the expediente code is kept in a field of the form itself and is
    ''' never copied to the companion.
    ''' </summary>
    Public Property ExpedienteCodigo() As String
        Get
            Return m_sExpedienteCodigo
        End Get
        Set(ByVal value As String)
            m_sExpedienteCodigo = value
        End Set
    End Property

    Public Property IdTituloDocumento() As Integer
        Get
            Return m_oFormCode.m_iIdTituloDocumento
        End Get
        Set(ByVal value As Integer)
            m_oFormCode.m_iIdTituloDocumento = value
        End Set
    End Property

    Public Property IdTipoTrabajo() As Integer
        Get
            Return m_oFormCode.m_iIdTipoTrabajoDocumento
        End Get
        Set(ByVal value As Integer)
            m_oFormCode.m_iIdTipoTrabajoDocumento = value
        End Set
    End Property

    Public Property EnvioCompleto() As Integer
        Get
            Return m_oFormCode.m_iIdEnvioCompleto
        End Get
        Set(ByVal value As Integer)
            m_oFormCode.m_iIdEnvioCompleto = value
        End Set
    End Property

    Public Property TipoFormato() As ComponentesDeServidor.Constantes.TiposFormatos
        Get
            Return m_oFormCode.m_iIdTipoFormato
        End Get
        Set(ByVal value As ComponentesDeServidor.Constantes.TiposFormatos)
            m_oFormCode.m_iIdTipoFormato = value
        End Set
    End Property

    Public Property DelegacionTramite() As Integer
        Get
            Return m_oFormCode.m_iIdDelegacionTramite
        End Get
        Set(ByVal value As Integer)
            m_oFormCode.m_iIdDelegacionTramite = value
        End Set
    End Property

    Public Property FinalizingDelegate() As FinalizingAction
        Get
            Return m_dlgFinalizingAction
        End Get
        Set(ByVal value As FinalizingAction)
            m_dlgFinalizingAction = value
        End Set
    End Property

    Public Property BeforeCloseActionDelegate() As BeforeCloseAction
        Get
            Return m_dlgBeforeCloseAction
        End Get
        Set(ByVal value As BeforeCloseAction)
            m_dlgBeforeCloseAction = value
        End Set
    End Property

#End Region

#Region "Constructor"

    Public Sub New(ByVal IdExpediente As Integer, ByVal IdDocumento As Integer, ByVal sExpedienteCodigo As String, ByVal iIdTipoTrabajoDocumento As Integer, ByVal iFormatoDocumento As ComponentesDeServidor.Constantes.TiposFormatos, ByVal iEnvioCompleto As Integer, ByVal iIdTituloDocumento As Integer, ByVal iIdDelegacionTramite As Integer)

        MyBase.New()

        Try

            m_sExpedienteCodigo = sExpedienteCodigo
            ' The form identifier is built from the two IDs, so IdExpediente 15 and IdDocumento 3
            ' give "ObraOficialAportaciones 15,3".
            FormId = "ObraOficialAportaciones " + IdExpediente.ToString + "," + IdDocumento.ToString

            ' The companion receives this form instance and must exist before any property or ID
            ' assignment below.
            m_oFormCode = New FormObraOficialAportacionesCode(Me)

            ' The IDs are copied before InitializeComponent, SetResourceKeys and
            ' InitWinXPContextMenu run, so any of those that read them see the values passed in.
            m_oFormCode.m_iIdExpediente = IdExpediente
            m_oFormCode.m_iIdDocumento = IdDocumento
            m_oFormCode.m_iIdTituloDocumento = iIdTituloDocumento
            m_oFormCode.m_iIdTipoTrabajoDocumento = iIdTipoTrabajoDocumento
            m_oFormCode.m_iIdTipoFormato = iFormatoDocumento
            m_oFormCode.m_iIdEnvioCompleto = iEnvioCompleto
            m_oFormCode.m_iIdDelegacionTramite = iIdDelegacionTramite

            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            ' Resource keys are set only after InitializeComponent has created the controls.
            SetResourceKeys()
            InitWinXPContextMenu()

        Catch ex As Generic.Log.LogSavedException
            ' A LogSavedException has already been logged, so only its message is shown. The
            ' constructor still returns normally.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            ' Any other exception is first saved to the remote log, then the user sees only the
            ' default error text, not the exception message.
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

#End Region


End Class
