' Sets up the case-file form. The parameterless constructor puts -1 in m_iIdExpediente, while the
' other stores the given id through IdExpediente and builds the FormId text. Both then run the
' designer setup followed by CommonInit. CommonInit creates a FormExpedienteCode bound to this
' form, loads permissions, prepares the context menu and caches a Utilidades check in
' m_bNuevoModeloTrabajos.
Imports Gui.Forms
Imports Gui
Imports Generic.Resources
Imports Generic.UtilityForms
Imports Syncfusion.Windows.Forms.Grid
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Entidades
Imports Gui.FormsC
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.GestionEconomica


Partial Public Class FormExpediente
  Inherits WinForm
  Implements IResourceKeys, IContextMenuProvider, ISolapa

#Region " COMPONENT DECLARATIONS "

#End Region

#Region " CONSTRUCTOR "

  Public Sub New()
    ' The field gets -1 directly here, whereas the id constructor assigns through the IdExpediente
    ' property.
    m_iIdExpediente = -1

    'This call is required by the Windows Form Designer.
    InitializeComponent()
    CommonInit()

    'Add any initialization after the InitializeComponent() call

  End Sub

  Public Sub New(ByVal iIdExpediente As Integer)
    IdExpediente = iIdExpediente
    ' For example, an id of 42 gives the FormId "Expediente: 42".
    FormId = "Expediente: " & iIdExpediente
    'This call is required by the Windows Form Designer.
    InitializeComponent()
    CommonInit()

    'Add any initialization after the InitializeComponent() call

  End Sub

  Private Sub CommonInit()
    SetResourceKeys()

    ' CommonInit runs after InitializeComponent in both constructors, so the designer controls
    ' already exist when this form is handed to FormExpedienteCode.
    m_oMeFormExpedienteCode = New FormExpedienteCode(Me)

    CargarPermisos()

    InitWXPContextMenu()

    m_bNuevoModeloTrabajos = Utilidades.bEntradaEnVigorNuevoCalculoComplejidad()

  End Sub

  'Form overrides dispose to clean up the component list.
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    ' Managed components are released only on an explicit Dispose call, not during finalization.
    If disposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
      End If
    End If
    MyBase.Dispose(disposing)
  End Sub

#End Region

#Region " WINDOWS FORM DESIGNER "
  Public WithEvents WinTextBoxTitulo As Gui.Forms.WinTextBox
  Public WithEvents WinGroupBoxEstadoFechas As Gui.Forms.WinGroupBox

  Protected Friend WithEvents WinLabelDomicilios As Gui.Forms.WinLabel

  Public WithEvents WinListViewDocumentos As WinListView

  Public WithEvents gridAtributos As WinDataGrid
  Protected Friend WithEvents TablesManager1 As Generic.DataManager.Client.TablesManager
  Public WithEvents WinListViewDirecciones As WinListView
  Protected Friend WithEvents WinTextBoxCodigoEstudio As WinTextBox
  Public WithEvents dataGridColegiados As WinDataGrid
  Protected Friend WithEvents WinTextBoxAntecedente As WinTextBox
  Public WithEvents WinRoundPanel1 As PanelRedondo
  Protected Friend WithEvents WinTextBoxCodigo As WinTextBox
  Protected Friend WithEvents WinTextBoxCodigoArchivo As WinTextBox
#End Region

End Class
