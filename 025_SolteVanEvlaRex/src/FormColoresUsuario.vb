Partial Public Class FormColoresUsuario
    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys

    '''<summary>
    ''' Evento de aceptación de cambios
    '''</summary>
    Public Event Aceptar As AceptarEventHandler

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' These fields are Nothing until InitializeComponent assigns them in the constructor.
    ''' WithEvents lets handlers attach to them with Handles clauses.
    ''' </summary>
    Friend WithEvents panelBotones As SolteVan.EvlaRex.PanelRedondo
    Friend WithEvents buttonCancelar As Gui.Forms.WinButton
    Friend WithEvents labelLabel As Gui.Forms.WinLabel
    Friend WithEvents labeltextboxMandatory As Gui.Forms.WinLabel
    Friend WithEvents labeltextboxNotMandatory As Gui.Forms.WinLabel
    Friend WithEvents labelForm As Gui.Forms.WinLabel
    Friend WithEvents labelPanelIzquierda As Gui.Forms.WinLabel
    Friend WithEvents labelMenuFondo As Gui.Forms.WinLabel
    Friend WithEvents labelMenuContextual As Gui.Forms.WinLabel
    Friend WithEvents labelMenuContextualBordes As Gui.Forms.WinLabel
    Friend WithEvents labelTextboxView As Gui.Forms.WinLabel
    ''' <summary>
    ''' ColorDialog is declared with WithEvents like the other controls, so it is also Nothing until
    ''' InitializeComponent runs.
    ''' </summary>
    Friend WithEvents ColorDialog As System.Windows.Forms.ColorDialog
    Friend WithEvents labelColorlabel As Gui.Forms.WinLabel
    Friend WithEvents ButtonColorlabel As Gui.Forms.WinButton
    Friend WithEvents buttonColorTextboxView As Gui.Forms.WinButton
    Friend WithEvents labelColorTextboxView As Gui.Forms.WinLabel

#Region " Constructor"
    '''<summary>
    ''' Inicializacion del formulario de colores de usuario
    '''</summary>
    Public Sub New()
        ' The base WinForm is built first, so InitializeComponent can set properties it inherits.
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        ' This runs after InitializeComponent, so every control declared above already exists when
        ' the resource keys are applied. Moving it earlier would leave those fields Nothing at
        ' that point.
        SetResourceKeys()
    End Sub
#End Region

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Owned components are released only when disposing is True. On the finalizer path
        ' (False), other managed objects may already be finalized and must not be touched.
        If disposing Then
            ' components stays Nothing if InitializeComponent never assigned it, so it is checked
            ' before being disposed.
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' The base Dispose is always called, whatever the value of disposing, so the base form can
        ' release its own resources on both paths.
        MyBase.Dispose(disposing)
    End Sub
End Class
