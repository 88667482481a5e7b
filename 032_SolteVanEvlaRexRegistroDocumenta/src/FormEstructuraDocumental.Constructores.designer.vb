Partial Public Class FormEstructuraDocumental
    Inherits Gui.Forms.WinForm
    Implements Gui.Forms.IContextMenuProvider, Generic.Resources.IResourceKeys, ISolapa


    Public Property BeforeCloseActionDelegate() As FormEstructuraDocumental.BeforeCloseAction
        Get
            Return m_dlgBeforeCloseAction
        End Get
        Set(ByVal value As FormEstructuraDocumental.BeforeCloseAction)
            m_dlgBeforeCloseAction = value
        End Set
    End Property

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal iIdExpediente As Integer)
        Dim cronometro As New Generic.ServiceComponents.Stopwatch()
        cronometro.Start()
        InitializeComponent()
        m_iIdExpediente = iIdExpediente
        textBoxExpediente.ChangeDisplayMode(Gui.DisplayModes.View)
        TextBoxTitulo.ChangeDisplayMode(Gui.DisplayModes.View)
        CommonInit()
        cronometro.Stop("FormEstructuraDocumental.Carga de la pantalla")
    End Sub

    Public Sub New(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)
        Dim cronometro As New Generic.ServiceComponents.Stopwatch()
        cronometro.Start()
        InitializeComponent()
        m_iIdExpediente = iIdExpediente
        m_iIdDocumento = iIdDocumento
        textBoxExpediente.ChangeDisplayMode(Gui.DisplayModes.View)
        TextBoxTitulo.ChangeDisplayMode(Gui.DisplayModes.View)
        CommonInit()
        cronometro.Stop("FormEstructuraDocumental.Carga de la pantalla")
    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents labelExpediente As Gui.Forms.WinLabel
    Friend WithEvents panelExplorador As Gui.Forms.WinPanel
    Friend WithEvents panelTree As Gui.Forms.WinPanel
    Friend WithEvents splitterPaneles As Windows.Forms.Splitter
    Friend WithEvents panelDetalles As Gui.Forms.WinPanel
    Friend WithEvents panelBotones As PanelRedondo
    Friend WithEvents ImageListIconos As Windows.Forms.ImageList
    Public WithEvents chkExpandir As Gui.Forms.WinCheckBox
    Friend WithEvents labelFechaVisado As Gui.Forms.WinLabel
    Friend WithEvents labelFechaEntrada As Gui.Forms.WinLabel
    Friend WithEvents WinLinkLabelTipoEncomenda As Gui.Forms.WinLinkLabel

    Public WithEvents buttonInfoDocAutoRetencion As Gui.Forms.WinButton


    '''/////////////// Control de estado

    Friend WithEvents WinLinkLabelEstado As Gui.Forms.WinLinkLabel


    ''''''''' CONTROL CATASTRO
    Friend WithEvents WinPictureBoxCatastro As Gui.Forms.WinPictureBox
    Public WithEvents buttonInfoDocVisadoUrgente As Gui.Forms.WinButton
    Public WithEvents buttonInfoAnadirArchivosTraballo As Gui.Forms.WinButton
    Public WithEvents WinRadioButton1 As Gui.Forms.WinRadioButton
    Friend WithEvents WinRadioButton2 As Gui.Forms.WinRadioButton
    Public WithEvents WinTextBox1 As Gui.Forms.WinTextBox
    Friend WithEvents WinLabel1 As Gui.Forms.WinLabel
    Public WithEvents WinTextBox2 As Gui.Forms.WinTextBox
    Public WithEvents WinTextBox3 As Gui.Forms.WinTextBox
    Public WithEvents WinCheckBox2 As Gui.Forms.WinCheckBox
    Public WithEvents WinCheckBox3 As Gui.Forms.WinCheckBox
    Friend WithEvents WinLabel2 As Gui.Forms.WinLabel
    Friend WithEvents PanelGestorArchivos As Gui.Forms.WinPanel
    Friend WithEvents labelInfoModoArchivosAsimilacionCarpetas As Gui.Forms.WinLabel
    Friend WithEvents labelInfoModoArchivosSeleccionarCarpetas As Gui.Forms.WinLabel
    Friend WithEvents labelModoInsercionArchivos As Gui.Forms.WinLabel
    Public WithEvents chkLanzarAsimiliacionCarpetas As Gui.Forms.WinCheckBox
    Friend WithEvents labelInfoModoArchivosArrastrarFicheros As Gui.Forms.WinLabel
    Friend WithEvents WinLinkLabelInfo1ModoAñadirArchivos As Gui.Forms.WinLinkLabel
    Public WithEvents buttonDescartar As Gui.Forms.WinButton
    Public WithEvents buttonFinalizar As Gui.Forms.WinButton
    Public WithEvents buttonLimpiar As Gui.Forms.WinButton

    Friend WithEvents ListViewModoArchivos As Gui.Forms.WinListView
    Friend WithEvents picHelp As Gui.Forms.WinPictureBox
    Public WithEvents buttonIniciarArchivosPorLotes As Gui.Forms.WinButton
    Public WithEvents buttonAsimilar As Gui.Forms.WinButton

    Friend WithEvents picHelpVideo As Gui.Forms.WinPictureBox
    Friend WithEvents ToolTipEstr As System.Windows.Forms.ToolTip
End Class
