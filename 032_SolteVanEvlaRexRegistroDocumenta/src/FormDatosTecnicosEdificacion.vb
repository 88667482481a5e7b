' Exposes the identifiers of a record (expediente, documento, título, tipo de trabajo, envío,
' formato, delegación) as form properties. Most of them read and write fields on a companion
' FormDatosTecnicosEdificacionCode object, so the form and that object share one state. The form
' also holds caller-supplied delegates for finalizing and before-close actions, declares a focus
' event, and keeps the context menu items and designer controls. The companion object has to exist
' before any of the Id properties is touched.
Imports Gui.Forms
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports Generic.Resources
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Constantes
Imports Generic.Security
Imports System.Windows.Forms
Imports Generic.Security.Permissions
Imports Generic

Partial Public Class FormDatosTecnicosEdificacion
    Inherits Gui.Forms.WinForm
    Implements IResourceKeys, IContextMenuProvider


#Region " Eventos "
    Public Event FormFocoDatosTecnicosAExplorador As FormFocoDatosTecnicosAExploradorEventHandler
#End Region

#Region "Miembros de IContextMenuProvider"

    Private m_sExpedienteCodigo As String

    ''' <summary>
    ''' WithEvents lets Handles clauses in this class react to the companion object's events. Every
    ''' Id property below dereferences this field, so reading or writing any of them while it is
    ''' Nothing throws a NullReferenceException.
    ''' </summary>
    Private WithEvents m_oFrmCode As FormDatosTecnicosEdificacionCode

    ''' <summary>
    ''' These fields are Friend, so other code in the assembly can reach them directly as well as
    ''' through the properties below. Both routes share the same storage.
    ''' </summary>
    Friend m_dlgFinalizingAction As FinalizingAction
    Friend m_dlgBeforeCloseAction As BeforeCloseAction

    Private m_bFormLoad As Boolean

    ''' <summary>
    ''' This is a plain pass-through with no checks. Assigning Nothing clears the stored delegate,
    ''' so any code that invokes it must check for Nothing first.
    ''' </summary>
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

    ''' <summary>
    ''' The form keeps no copy of this value; it lives in m_oFrmCode.m_iIdExpediente. A value set
    ''' here is therefore seen at once by the companion object's code, and a change made there is
    ''' returned here.
    ''' </summary>
    Public Property IdExpediente() As Integer
        Get
            Return m_oFrmCode.m_iIdExpediente
        End Get
        Set(ByVal value As Integer)
            m_oFrmCode.m_iIdExpediente = value
        End Set
    End Property

    Public Property IdDocumento() As Integer
        Get
            Return m_oFrmCode.m_iIdDocumento
        End Get
        Set(ByVal value As Integer)
            m_oFrmCode.m_iIdDocumento = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike its neighbours, this value is stored on the form itself in m_sExpedienteCodigo. The
    ''' companion object cannot read it through its own fields.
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
            Return m_oFrmCode.m_iIdTituloDocumento
        End Get
        Set(ByVal value As Integer)
            m_oFrmCode.m_iIdTituloDocumento = value
        End Set
    End Property

    Public Property IdTipoTrabajo() As Integer
        Get
            Return m_oFrmCode.m_iIdTipoTrabajoDocumento
        End Get
        Set(ByVal value As Integer)
            m_oFrmCode.m_iIdTipoTrabajoDocumento = value
        End Set
    End Property

    Public Property EnvioCompleto() As Integer
        Get
            Return m_oFrmCode.m_iIdEnvioCompleto
        End Get
        Set(ByVal value As Integer)
            m_oFrmCode.m_iIdEnvioCompleto = value
        End Set
    End Property

    ''' <summary>
    ''' The enum-typed value is stored on and read from the companion object's m_iIdTipoFormato
    ''' field, like the integer properties.
    ''' </summary>
    Public Property TipoFormato() As SolteVan.ComponentesDeServidor.Constantes.TiposFormatos
        Get
            Return m_oFrmCode.m_iIdTipoFormato
        End Get
        Set(ByVal value As SolteVan.ComponentesDeServidor.Constantes.TiposFormatos)
            m_oFrmCode.m_iIdTipoFormato = value
        End Set
    End Property

    Public Property DelegacionTramite() As Integer
        Get
            Return m_oFrmCode.m_iIdDelegacionTramite
        End Get
        Set(ByVal value As Integer)
            m_oFrmCode.m_iIdDelegacionTramite = value
        End Set
    End Property

#End Region

#Region "Constructor"

    Public Sub New()

        ' Llamada necesaria para el Diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    ''' <summary>
    ''' The group and the items below are Protected Friend, so derived forms and code elsewhere in
    ''' the assembly can reach them.
    ''' </summary>
    Protected m_WinXPcontextMenu As WinXPContextMenuGroup

    ' MenuItems
    Protected Friend m_oWCMModificarBaremacion As WinXPContextMenuItem
    Protected Friend m_oWCMHonorariosManuales As WinXPContextMenuItem
    Protected Friend m_oWCMEliminarBaremacion As WinXPContextMenuItem
    Protected Friend m_oWCMConfirmarBaremacion As WinXPContextMenuItem
    Protected Friend m_oWCMDatosEconomicos As WinXPContextMenuItem
    Protected Friend m_oWCMCopiarSuperficiesPortapapeles As WinXPContextMenuItem
    Protected Friend m_oWCMFases As WinXPContextMenuItem
    Protected Friend m_oWCMVisar As Gui.Forms.WinXPContextMenuItem
    Protected Friend m_oWCMDatosTecnicos As Gui.Forms.WinXPContextMenuItem
    Protected Friend m_oWCMEliminarSuperficies As WinXPContextMenuItem
    Protected Friend m_oWCMImportar As Gui.Forms.WinXPContextMenuItem
    Protected Friend m_oWCMDesagregar As Gui.Forms.WinXPContextMenuItem
    Protected Friend m_oWCMCambiarVista As Gui.Forms.WinXPContextMenuItem
    Protected Friend m_oWCMAnadirColumnaCu As Gui.Forms.WinXPContextMenuItem
    Protected Friend m_oWCMExportar As Gui.Forms.WinXPContextMenuItem
    Protected Friend m_oWCMSiguiente As Gui.Forms.WinXPContextMenuItem
    Protected Friend m_oWCMAnterior As Gui.Forms.WinXPContextMenuItem
    Protected Friend m_oWCMRefrescar As Gui.Forms.WinXPContextMenuItem
    Protected Friend m_oWCMExpediente As Gui.Forms.WinXPContextMenuItem
    Protected Friend m_oWCMDocumento As Gui.Forms.WinXPContextMenuItem

#End Region

#Region " Código generado por el Diseñador de Windows Forms "

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms requiere el siguiente 
    'procedimiento. Su modificación se puede hacer con el Diseñador de Windows 
    'Forms. El código no se debe modificar en el editor de código.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Owned components are released only on an explicit Dispose call, where disposing is True.
        ' During finalization they may already have been collected, so only the base cleanup runs.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' The base call runs in both cases, so WinForm always releases its own resources.
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' These designer controls are declared WithEvents, so handlers in the class can attach to
    ''' their events with Handles clauses.
    ''' </summary>
    Friend WithEvents groupfases As Gui.Forms.WinGroupBox
    Friend WithEvents GridFases As Gui.Forms.WinDataGrid
    Friend WithEvents groupPresupuestos As Gui.Forms.WinGroupBox
    Friend WithEvents textboxPmbActual As Gui.Forms.WinTextBox
    Friend WithEvents labelPmbActual As Gui.Forms.WinLabel
#End Region

End Class
