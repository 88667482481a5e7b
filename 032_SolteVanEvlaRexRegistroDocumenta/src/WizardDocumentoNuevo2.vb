' Declares the wizard events, child controls, layout constants and selection state of a partial
' user control that takes part in a wizard through the IWizardable interface. Raising these events
' asks the host to enable or disable the Next, Previous and Finish buttons, jump to another panel,
' cancel the wizard, or launch an MDI action. The standard and enlarged height pairs, together
' with the saved Point fields, record sizes and positions for the check lists and their groups.
' The remaining fields hold loaded DataSets, the selected ids and flags that the class's other
' members share.
Imports Generic.UtilityForms
Imports Generic.DataManager
Imports Generic.Log
Imports Generic.Resources
Imports Generic.ServiceComponents
Imports Generic.Security
Imports SolteVan.EvlaRex.InformesEImpresion
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.GestionEconomica
Imports Generic.Databases
Imports System.Windows.Forms

Partial Public Class WizardDocumentoNuevo2
        Inherits Gui.Forms.WinUserControl
        Implements IWizardable, IResourceKeys

#Region "Private Constant"

        ''' <summary>
        ''' Each standard/enlarged pair grows by 36: the check list goes from 94 to 130 and its
        ''' group from 132 to 168. The group therefore stays 38 taller than the list in both sizes.
        ''' </summary>
        Private Const ALTURA_ESTANDAR_CHKLIST As Integer = 94
        Private Const ALTURA_ESTANDAR_GRP As Integer = 132
        Private Const ALTURA_AMPLIADA_CHKLIST As Integer = 130
        Private Const ALTURA_AMPLIADA_GRP As Integer = 168

        Private Const FASE_BASICO As Integer = 1
        Private Const FASE_EJECUCION As Integer = 2

#End Region

#Region "Eventos publicos de la interface IWizardable"

        ''' <summary>
        ''' Each event is bound to its IWizardable member through Implements, so a host that
        ''' subscribes through the interface receives it when this control raises it.
        ''' </summary>
        Public Event DisableNext As IWizardable.DisableNextEventHandler Implements IWizardable.DisableNext
        Public Event DisablePrevious As IWizardable.DisablePreviousEventHandler Implements IWizardable.DisablePrevious
        Public Event EnableNext As IWizardable.EnableNextEventHandler Implements IWizardable.EnableNext
        Public Event EnablePrevious As IWizardable.EnablePreviousEventHandler Implements IWizardable.EnablePrevious
        Public Event DisableFinish As IWizardable.DisableFinishEventHandler Implements IWizardable.DisableFinish
        Public Event EnableFinish As IWizardable.EnableFinishEventHandler Implements IWizardable.EnableFinish
        Public Event GoToPanel As IWizardable.GoToPanelEventHandler Implements IWizardable.GoToPanel
        Public Event CancelWizard As IWizardable.CancelWizardEventHandler Implements IWizardable.CancelWizard
        Public Event LaunchMDIAccion As IWizardable.LaunchMDIAccionEventHandler Implements IWizardable.LaunchMDIAccion

#End Region

#Region "Controles"

        Private components As System.ComponentModel.IContainer

        ''' <summary>
        ''' Declaring these WithEvents lets Handles clauses in this class bind to their events, and
        ''' Friend makes them reachable from anywhere in the same assembly.
        ''' </summary>
        Friend WithEvents grpDocumentacion As Gui.Forms.WinCheckGroup
        Friend WithEvents rbtCordinacionSS As Gui.Forms.WinRadioButton
        Friend WithEvents rbtDireccionObra As Gui.Forms.WinRadioButton
        Friend WithEvents rbtProyecto As Gui.Forms.WinRadioButton
        Friend WithEvents chkListDocumentoNuevo As System.Windows.Forms.CheckedListBox
        Friend WithEvents chkListDocumentosTecnicos As System.Windows.Forms.CheckedListBox
        Friend WithEvents labelTitulo As Gui.Forms.WinLabel
        Friend WithEvents rbtDireccionEjecucion As Gui.Forms.WinRadioButton
        Friend WithEvents ToolTipPaso2 As System.Windows.Forms.ToolTip
        Friend WithEvents picCoordSS As Gui.Forms.WinPictureBox
        Friend WithEvents picDirEjecucion As Gui.Forms.WinPictureBox
        Friend WithEvents picDirObra As Gui.Forms.WinPictureBox
        Friend WithEvents picProyecto As Gui.Forms.WinPictureBox
        Friend WithEvents grpModificaciones As Gui.Forms.WinCheckGroup
        Friend WithEvents chkAdicional As Gui.Forms.WinCheckBox
        Friend WithEvents chkCambiosNonEdif As Gui.Forms.WinCheckBox
        Friend WithEvents labelModDocVisada As Gui.Forms.WinLabel
        Friend WithEvents cmbDocumentos As Gui.Forms.WinComboBox
        Friend WithEvents LabelSelDocumentacion As Gui.Forms.WinLabel
        Friend WithEvents grpNuevaDocumentacion As Gui.Forms.WinCheckGroup
        Friend WithEvents grpDocumentosTecnicos As Gui.Forms.WinCheckGroup
        Friend WithEvents labelAviso As Gui.Forms.WinLabel
        Friend WithEvents chkCambiosEdif As Gui.Forms.WinCheckGroup
        Friend WithEvents rbtModificacionesNoSustanciales As Gui.Forms.WinRadioButton
        Friend WithEvents rbtModificacionesSustanciales As Gui.Forms.WinRadioButton
        Friend WithEvents labelDocAModificar As Gui.Forms.WinLabel

#End Region

#Region "Variables"

        Private m_dSetTipos As DataSet
        Private m_dSetDatos As DataSet

        'PARA DTTO. NUEVO: Último expediente del Grupo Temático Id de Documentación.
        'PARA MODIFICACION: Id del Expediente seleccionado.
        Private m_iIdExpediente As Integer
        Private m_iIdGrupoTematico As Integer
        Private m_iIdFase As Integer

        Private m_bDesplazados As Boolean

        ''' <summary>
        ''' Boolean fields start as False, so each of these flags reads False until some code
        ''' assigns it.
        ''' </summary>
        Private m_bEsPosibleModificacion As Boolean
        Private m_bEsPrimerDocumento As Boolean
        Private m_bTieneTrazabilidad As Boolean
        Private m_bPrimeraEntrada As Boolean


        'Id del tipo de documento TITULO o TECNICO que se seleccionó (para crearlo o modificarlo)
        'cuando se selecciona un tipo
        Private m_iIdTipoDocumentoTituloSeleccionado As Integer
        ''' <summary>
        ''' Unlike the single integer kept for the title type, this ArrayList can hold several
        ''' technical type ids at once. It is untyped, so every element must be cast back to Integer
        ''' when it is read.
        ''' </summary>
        Private m_iIdTipoDocumentoTecnicoSeleccionado As ArrayList  'Como hay varios, me crea la colección con los ids de los que se seleccionan

        Private m_iIdExpedienteSeleccionado As Integer
        Private m_iIdDocumentoSeleccionado As Integer
        Private m_iIdDocumentoSeleccionadoModificar As Integer
        ''' <summary>
        ''' These DataRow arrays are Nothing until assigned, so any code that reads Length or loops
        ''' over them must check for Nothing first.
        ''' </summary>
        Private m_dRowDocumentosVisados() As DataRow
        Private m_dRowDocumentosVisadosColegiado() As DataRow
        Private m_iIndexTooltip As Integer

        'Se utiliza al crear un hijo como variable de control para que cargue en el tree
        'de manera que se pueda consultar el documento de procedencia 
        Private m_iIdVersionProcedencia As Integer
        ''' <summary>
        ''' The New initializer runs as part of construction, and WithEvents wires any Handles
        ''' clauses for this object straight away.
        ''' </summary>
        Private WithEvents m_iTipoReset As New iTipoReset

        ''' <summary>
        ''' A Hashtable returns Nothing for a missing key instead of throwing, so callers must tell
        ''' a missing phase apart from a stored value.
        ''' </summary>
        Private m_oIdsTiposDocumentosCreablesPorFase As Hashtable


        ''''Guardo la posición inicial del grupo de documentación
        Private m_PosOriginalGrpDocumentacion As Point
        Private m_PosOriginalChkModificaciones As Point
        Private m_PosOriginalGrpModificaciones As Point
        Private m_PosOriginalChkNuevaDocumentacion As Point
        Private m_PosOriginalChkListDocumentoNuevo As Point
        Private m_PosOriginalChkDocumentosTecnicos As Point
        Private m_PosOriginalChkListDocumentosTecnicos As Point

        'Propiedad para controlar si se lanza la ventada de modificar o se inizia el 
        'proceso de modificación
        Private m_iIdTituloCambiar As Integer

        ''' <summary>
        ''' Until assigned, this field holds the zero value of the TiposRamas enumeration.
        ''' </summary>
        Private m_iIdTipoRamaDocumento As ComponentesDeServidor.Constantes.TiposRamas

#End Region

        Private m_bCambioDeTituloDocumentoADistintaRama As Boolean
#Region "Constantes"

        ''' <summary>
        ''' Being a Const, this prefix is fixed at compile time, and every use shares the same exact
        ''' text.
        ''' </summary>
        Private Const PREFIJO_CONTROLES_TRAMITE_WEB As String = "TramiteWeb"

#End Region

    End Class
