' Holds the public state and control declarations for a WinForms form inherited from
' Gui.Forms.WinForm. Most public properties are thin pass-throughs that read and write fields on a
' FormDatosTecnicosNuevoCalculoCode instance held in m_oFrmCode, so the form and that object share
' one copy of each identifier. Only the dossier code string is stored on the form itself. The form
' also keeps two callback delegates, context-menu items and WinForms controls, and disposes its
' designer container when closed.
Imports Gui.Forms
Imports Generic.Resources
Imports System.Drawing.Imaging
Imports System.Resources
Imports System.ComponentModel
Imports Syncfusion.Grid
Imports Syncfusion.Grid.Grouping
Imports Syncfusion.Windows.Forms
Imports Generic.DataManager
Imports Generic.UtilityForms.MessageBox
Imports Generic.Security
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Constantes
Imports Generic.Log
Imports SolteVan.ComponentesDeServidor.Propiedades
Imports VIBlend.WinForms.Controls
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports Generic.Databases
Imports System.Data.Common
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports Generic.ServiceComponents
Imports System.Data.SqlClient
Imports SolteVan.EvlaRex.InformesEImpresion
Imports SolteVan.ComponentesDeServidor.RegistroDocumental

Partial Public Class FormDatosTecnicosNuevoCalculo
	Inherits Gui.Forms.WinForm
	Implements IResourceKeys, Gui.Forms.IContextMenuProvider

#Region " VARIABLES "
	''' <summary>
	''' Backing store for nearly every property below. Each property dereferences it without a
	''' check, so it must be assigned before any of them is read or written. WithEvents lets this
	''' class handle its events with Handles clauses.
	''' </summary>
	Private WithEvents m_oFrmCode As FormDatosTecnicosNuevoCalculoCode
	Public Event FormFocoDatosTecnicosAExplorador As FormFocoDatosTecnicosAExploradorEventHandler

	''' <summary>
	''' ExpedienteCodigo keeps its value here on the form, unlike the identifier properties, which
	''' live on m_oFrmCode.
	''' </summary>
	Private m_sExpedienteCodigo As String

	Private m_iIdTipoDocumentoTitulo As Integer

       ''' <summary>
       ''' Friend, so other classes in the same assembly can set or invoke these directly as well as
       ''' through FinalizingDelegate and BeforeCloseActionDelegate.
       ''' </summary>
       Friend m_dlgFinalizingAction As FinalizingAction
       Friend m_dlgBeforeCloseAction As BeforeCloseAction

#End Region

#Region " CONTEXTMENU "

       ''' <summary>
       ''' Protected Friend lets derived forms and other code in the assembly reach the group and
       ''' its items.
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
       Protected Friend m_oWCMEliminarSuperficies As WinXPContextMenuItem

#End Region

	''' <summary>
	''' Identificador de expediente
	''' </summary>
	Public Property IdExpediente() As Integer
		Get
			' The getter and setter both go straight to m_oFrmCode, so a value set here is exactly
			' the one the code object sees, with no copy to keep in sync.
			Return m_oFrmCode.m_iIdExpediente
		End Get
		Set(ByVal Value As Integer)
			m_oFrmCode.m_iIdExpediente = Value
		End Set
	End Property

	Public Property IdDocumento() As Integer
		Get
			Return m_oFrmCode.m_iIdDocumento
		End Get
		Set(ByVal Value As Integer)
			m_oFrmCode.m_iIdDocumento = Value
		End Set
	End Property

	Public Property ExpedienteCodigo() As String
		Get
			Return m_sExpedienteCodigo
		End Get
		Set(ByVal Value As String)
			m_sExpedienteCodigo = Value
		End Set
	End Property

	Public Property IdTituloDocumento() As Integer
		Get
			Return m_oFrmCode.m_iIdTipoDocumentoTitulo
		End Get
		Set(ByVal Value As Integer)
			m_oFrmCode.m_iIdTipoDocumentoTitulo = Value
		End Set
	End Property

	Public Property IdTipoTrabajo() As Integer
		Get
               Return m_oFrmCode.m_iIdTipoTrabajoDocumento
		End Get
		Set(ByVal Value As Integer)
			m_oFrmCode.m_iIdTipoTrabajoDocumento = Value
		End Set
	End Property

	Public Property EnvioCompleto() As Integer
		Get
               Return m_oFrmCode.m_iEnvioCompleto
		End Get
		Set(ByVal Value As Integer)
			m_oFrmCode.m_iEnvioCompleto = Value
		End Set
	End Property

	''' <summary>
	''' Formato del proyecto 
	''' </summary>
	Public Property TipoFormato() As ComponentesDeServidor.Constantes.TiposFormatos
		Get
               ' Stores and reads the enum value in the code object's m_iFormatoDocumento field.
               Return m_oFrmCode.m_iFormatoDocumento
		End Get
		Set(ByVal Value As ComponentesDeServidor.Constantes.TiposFormatos)
			m_oFrmCode.m_iFormatoDocumento = Value
		End Set
	End Property

	Public Property DelegacionTramite() As Integer
           Get
               Return m_oFrmCode.m_iIdDelegacionTramite
           End Get
           Set(ByVal Value As Integer)
               m_oFrmCode.m_iIdDelegacionTramite = Value
           End Set
	End Property

	Public ReadOnly Property FechaEntradaDocumento() As Date
		Get
			' Each AndAlso test runs only if the one before it passed. A missing dataset, a
			' missing "Documento" table or an empty table therefore falls through to the default
			' without an exception. When rows exist, only row 0 is read.
			If Not m_oFrmCode.m_dSetDatosTecnicos Is Nothing AndAlso _
			   Not m_oFrmCode.m_dSetDatosTecnicos.Tables("Documento") Is Nothing AndAlso _
			   m_oFrmCode.m_dSetDatosTecnicos.Tables("Documento").Rows.Count > 0 Then
				Return CDate(m_oFrmCode.m_dSetDatosTecnicos.Tables("Documento").Rows(0).Item("fecha_entrada"))
			End If
			' Fallback used when no document row is loaded, so callers can compare against 1
			' January 1900 to detect that case. Day and month are both 01, so the string gives the
			' same date whichever order the culture uses.
			Return CDate("01/01/1900")
		End Get
	End Property

#Region " DELEGATES "

       ''' <summary>
       ''' Getter and setter only store and return the delegate. Nothing in this class invokes it.
       ''' </summary>
       Public Property FinalizingDelegate() As FinalizingAction
           Get
               Return m_dlgFinalizingAction
           End Get
           Set(value As FinalizingAction)
               m_dlgFinalizingAction = value
           End Set
       End Property

       Public Property BeforeCloseActionDelegate() As BeforeCloseAction
           Get
               Return m_dlgBeforeCloseAction
           End Get
           Set(value As BeforeCloseAction)
               m_dlgBeforeCloseAction = value
           End Set
       End Property

#End Region

       Public Sub New()
           Me.InitializeComponent()
       End Sub

       ''' <summary> 
       ''' Clean up any resources being used. 
       ''' </summary> 
       Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
           ' Managed components are released only when disposing is True, meaning Dispose was
           ' called explicitly. The base call runs in both cases.
           If disposing Then
               If Not (Me.components Is Nothing) Then
                   Me.components.Dispose()
               End If
           End If
           MyBase.Dispose(disposing)
       End Sub

       ''' <summary>
       ''' Designer container. It stays Nothing unless InitializeComponent creates it, which is why
       ''' Dispose checks it first.
       ''' </summary>
       Private components As System.ComponentModel.IContainer

       ''' <summary>
       ''' WithEvents lets handlers elsewhere in this partial class attach to these controls through
       ''' Handles clauses.
       ''' </summary>
       Friend WithEvents CheckBoxAdicional As WinCheckBox
       Friend WithEvents CheckBoxCambiosNonEdif As WinCheckBox
       Friend WithEvents CheckBoxCambiosEdif As WinCheckBox
       Friend WithEvents CheckBoxModificacions As WinCheckBox
       Friend WithEvents CheckBoxNuevoDocumento As WinCheckBox
       Friend WithEvents GroupBoxSustanciales As WinGroupBox
       Friend WithEvents ToolTipUsos As ToolTip
       Friend WithEvents chkDireccionVisada As WinCheckBox
       Friend WithEvents CheckedListTiposInstalaciones As CheckedListBox
       Friend WithEvents CheckedListElementosSingulares As CheckedListBox
       Friend WithEvents LabeltipoInstalaciones As WinLabel
       Friend WithEvents TxtElementosSingulares As WinTextBox
       Friend WithEvents txtReformasParciales As WinTextBox
       Friend WithEvents txtTiposInstalaciones As WinTextBox
       Friend WithEvents LabelTipoReformaParcial As WinLabel
       Friend WithEvents ChkSuperficiesNoRequierenRevisionNormativa As WinCheckBox
   End Class
