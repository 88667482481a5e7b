' Declares the state of a WinForm that implements IResourceKeys and IContextMenuProvider. This
' state includes a WithEvents companion object of type FormDatosTecnicosNuevoCalculo2016Code, an
' expediente code, a document-type id, context menu items, option and combo controls, and two
' callback delegates. Each delegate lives in a Friend field and is exposed through a public
' read/write property, so the property and the field always share one value.
Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports Generic.Resources
Imports Gui
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor

Partial Public Class FormDatosTecnicosNuevoCalculo2016
    Inherits Gui.Forms.WinForm

    Implements IResourceKeys, Gui.Forms.IContextMenuProvider

#Region "Atributos"
    ''' <summary>
    ''' Because this field is WithEvents, Handles clauses subscribe to whichever object is assigned,
    ''' and assigning a new object moves those subscriptions to it.
    ''' </summary>
    Private WithEvents m_oFrmCode As FormDatosTecnicosNuevoCalculo2016Code
    Private m_sExpedienteCodigo As String
    Private m_iIdTipoDocumentoTitulo As Integer


    ''' <summary>
    ''' RaiseEvent on this event does nothing when no handler is attached.
    ''' </summary>
    Public Event FormFocoDatosTecnicosAExplorador As FormFocoDatosTecnicosAExploradorEventHandler

    ''' <summary>
    ''' Friend access lets same-assembly code read or replace the callback without going through
    ''' FinalizingDelegate.
    ''' </summary>
    Friend m_dlgFinalizingAction As FinalizingAction
    Friend m_dlgBeforeCloseAction As BeforeCloseAction

    ''' <summary>
    ''' The items below are Protected Friend, so derived forms and same-assembly code can reach
    ''' them.
    ''' </summary>
    Protected m_WinXPcontextMenu As WinXPContextMenuGroup
    Protected Friend m_oWCMExpediente As WinXPContextMenuItem
    Protected Friend m_oWCMDocumento As WinXPContextMenuItem
    Protected Friend m_oWCMAnadirUsos As WinXPContextMenuItem
    Protected Friend m_oWCMrefrescar As WinXPContextMenuItem
    Protected Friend m_oWCMAprobadoAdmITES As WinXPContextMenuItem
    Protected Friend m_oWCMEditarSuperficies As WinXPContextMenuItem
    Protected Friend m_oWCMEliminarBaremacion As WinXPContextMenuItem
    Protected Friend m_oWCMConfirmarBaremacion As WinXPContextMenuItem
    Protected Friend m_oWCMDatosEconomicos As WinXPContextMenuItem
    Protected Friend m_oWCMVisar As WinXPContextMenuItem
    Protected Friend m_oWCMSiguiente As WinXPContextMenuItem
    Protected Friend m_oWCMAnterior As WinXPContextMenuItem
    Protected Friend m_oWCMImportar As WinXPContextMenuItem
    Protected Friend m_oWCMEditarCalculo As WinXPContextMenuItem

#End Region

    Friend WithEvents rbtModificacionesSustanciales As Gui.Forms.WinRadioButton
    Friend WithEvents rbtModificacionesBasicas As Gui.Forms.WinRadioButton
    Friend WithEvents GroupBoxSustanciales As Gui.Forms.WinGroupBox
    Friend WithEvents comboTipoTramite As Gui.Forms.WinComboBox
    Friend WithEvents labelTipoTramite As Gui.Forms.WinLabel
    Friend WithEvents groupBoxCaracteristicas As Gui.Forms.WinGroupBox
    Public WithEvents comboboxTipoGrupoObra As Gui.Forms.WinComboBox
    Public WithEvents comboTipoTramiteMunicipal As Gui.Forms.WinComboBox
    Protected Friend m_oWCMEliminarSuperficies As Gui.Forms.WinXPContextMenuItem
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' The getter returns Nothing until a value is set, and the setter accepts Nothing without
    ''' checking.
    ''' </summary>
    Public Property FinalizingDelegate() As FinalizingAction
        Get
            Return m_dlgFinalizingAction
        End Get
        Set(ByVal value As FinalizingAction)
            m_dlgFinalizingAction = value
        End Set
    End Property

    ''' <summary>
    ''' This property works like FinalizingDelegate: Nothing is stored as given, and the value is
    ''' shared with m_dlgBeforeCloseAction.
    ''' </summary>
    Public Property BeforeCloseActionDelegate() As BeforeCloseAction
        Get
            Return m_dlgBeforeCloseAction
        End Get
        Set(ByVal value As BeforeCloseAction)
            m_dlgBeforeCloseAction = value
        End Set
    End Property

End Class
