' Exposes the technical-data form's document context (expedient, document, title type, work type,
' format, delegation and complete-send flag) as properties that read and write fields of the
' FormDatosTecnicosCode instance held in m_oFrmCode, so the form and that object share one copy of
' the state. Of these document properties, only the expedient code is stored on the form itself.
' The entry date is read from the first row of the dataset kept in that object. The form also
' carries finalizing and before-close delegates, context menu items and the designer component
' container released in Dispose.
Imports SolteVan.EvlaRex
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.EvlaRex.Seguridad
Imports Gui.Forms
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Avisos

Partial Public Class FormDatosTecnicos
    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys, IContextMenuProvider

#Region "Propiedades"
#Region "Propiedades Publicas"
    Public Event FormFocoDatosTecnicosAExplorador As FormFocoDatosTecnicosAExploradorEventHandler

    ''' IdExpediente de la pantalla tortafenId_Proyecto
    Public Property IdExpediente() As Integer
        Get
            ' Every property backed by m_oFrmCode dereferences it without a check, so that
            ' instance must be assigned before any of these properties is read or set.
            Return m_oFrmCode.m_iIdExpediente
        End Get
        Set(ByVal value As Integer)
            m_oFrmCode.m_iIdExpediente = value
        End Set
    End Property

    ''' IdDocumento de la pantalla datos_tecnicos
    Public Property IdDocumento() As Integer
        Get
            Return m_oFrmCode.m_iIdDocumento
        End Get
        Set(ByVal value As Integer)
            m_oFrmCode.m_iIdDocumento = value
        End Set
    End Property

    ''' ExpedienteCodigo de la pantalla
    Public Property ExpedienteCodigo() As String
        Get
            ' Kept in a form field rather than in m_oFrmCode, so the code object does not receive
            ' this value through this property.
            Return m_sExpedienteCodigo
        End Get
        Set(ByVal value As String)
            m_sExpedienteCodigo = value
        End Set
    End Property

    Public Property IdTituloDocumento() As Integer
        Get
            Return m_oFrmCode.m_iIdTipoDocumentoTitulo
        End Get
        Set(ByVal value As Integer)
            m_oFrmCode.m_iIdTipoDocumentoTitulo = value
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
            Return m_oFrmCode.m_iEnvioCompleto
        End Get
        Set(ByVal value As Integer)
            m_oFrmCode.m_iEnvioCompleto = value
        End Set
    End Property

    ''' <summary>
    ''' The format is passed through as ComponentesDeServidor.Constantes.TiposFormatos, so callers work with the
    ''' enumeration rather than a raw number.
    ''' </summary>
    Public Property TipoFormato() As ComponentesDeServidor.Constantes.TiposFormatos
        Get
            Return m_oFrmCode.m_iFormatoDocumento
        End Get
        Set(ByVal value As ComponentesDeServidor.Constantes.TiposFormatos)
            m_oFrmCode.m_iFormatoDocumento = value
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
    Public ReadOnly Property FechaEntradaDocumento() As Date
        Get
            ' The guards are evaluated in order with AndAlso, so a missing dataset, a missing
            ' Documento table or an empty table all fall through to the default date instead of
            ' throwing.
            If m_oFrmCode.m_dSetDatosTecnicos IsNot Nothing AndAlso m_oFrmCode.m_dSetDatosTecnicos.Tables("Documento") IsNot Nothing AndAlso _
                m_oFrmCode.m_dSetDatosTecnicos.Tables("Documento").Rows.Count > 0 Then
                ' Only the first row is read. A DBNull in fecha_entrada has no guard here, and
                ' CDate raises an InvalidCastException for it.
                Return CDate(m_oFrmCode.m_dSetDatosTecnicos.Tables("Documento").Rows(0).Item("fecha_entrada"))
            Else
                ' The literal is parsed with the current culture, but a day-first or a month-first
                ' reading both give 1 January 1900, so the fallback date is the same under either
                ' convention.
                Return CDate("01/01/1900")
            End If
        End Get
    End Property

#End Region
#End Region
    ''' <summary>   Gets/sets the delegate that implements the action to be 
    '''             taken when finalizing the form. </summary>
    Public Property FinalizingDelegate As FinalizingAction
        Get
            Return Me.m_dlgFinalizingAction
        End Get
        Set(ByVal value As FinalizingAction)
            Me.m_dlgFinalizingAction = value
        End Set
    End Property
    ''' <summary>   Gets/sets the delegate that implements the action to be 
    '''             taken before closing the form. </summary>
    Public Property BeforeCloseActionDelegate As BeforeCloseAction
        Get
            Return Me.m_dlgBeforeCloseAction
        End Get
        Set(ByVal value As BeforeCloseAction)
            Me.m_dlgBeforeCloseAction = value
        End Set
    End Property
    ''' <summary>
    ''' Declared Friend as well as wrapped by the properties above, so code in the same assembly can
    ''' set the delegates directly; both routes share this one field.
    ''' </summary>
    Friend m_dlgFinalizingAction As FinalizingAction
    Friend m_dlgBeforeCloseAction As BeforeCloseAction
#Region "Campos Privados"
    Private m_sExpedienteCodigo As String
    Private m_iIdTipoDocumentoTitulo As Integer

#End Region


    ''' <summary>
    ''' WithEvents lets methods in the partial class handle events raised by the code object through
    ''' Handles clauses.
    ''' </summary>
    Private WithEvents m_oFrmCode As FormDatosTecnicosCode

    ''' <summary>
    ''' Context menu entries are Protected Friend so that other parts of the partial class and the
    ''' assembly can reach them.
    ''' </summary>
    Protected Friend m_oWCMExpediente As Gui.Forms.WinXPContextMenuItem
    Protected Friend m_oWCMDocumento As Gui.Forms.WinXPContextMenuItem

    Protected Friend m_oWCMAnadirUsos As Gui.Forms.WinXPContextMenuItem

    Protected Friend m_oWCMrefrescar As Gui.Forms.WinXPContextMenuItem

    Protected Friend m_oWCMAprobadoAdmITES As Gui.Forms.WinXPContextMenuItem

    Protected Friend m_oWCMEditarSuperficies As Gui.Forms.WinXPContextMenuItem

    Protected Friend m_oWCMEliminarBaremacion As Gui.Forms.WinXPContextMenuItem

    Protected Friend m_oWCMConfirmarBaremacion As Gui.Forms.WinXPContextMenuItem
    Protected Friend m_oWCMDesconfirmarBaremacion As Gui.Forms.WinXPContextMenuItem

    Protected Friend m_oWCMDatosEconomicos As Gui.Forms.WinXPContextMenuItem

    Protected Friend m_oWCMVisar As Gui.Forms.WinXPContextMenuItem

    Protected Friend m_oWCMSiguiente As Gui.Forms.WinXPContextMenuItem
    Protected Friend m_oWCMAnterior As Gui.Forms.WinXPContextMenuItem
    Protected Friend m_oWCMImportar As Gui.Forms.WinXPContextMenuItem

    Protected Friend m_oWCMEditarCalculo As Gui.Forms.WinXPContextMenuItem
    Protected Friend m_oWCMEliminarSuperficies As Gui.Forms.WinXPContextMenuItem

    Private components As System.ComponentModel.IContainer

#Region "Constructor Y Dispose de la Clase"
    Public Sub New()
        InitializeComponent()

    End Sub
    ''' <summary>
    ''' The designer container is released only on an explicit dispose, where disposing is True. On
    ''' finalization the managed components are left alone and only the base class cleanup runs.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If (Not (components) Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

End Class
