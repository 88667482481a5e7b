' Results form built on FormResultados. Its constructor runs the designer setup, and it overrides
' the context-menu setup to build two menu groups. The first group switches between showing all
' columns and showing only the basic ones; the second offers print preview and printing to the
' clipboard.
#Region " Imports "

Imports System.Drawing

Imports Gui.Forms
Imports Generic.UtilityForms

Imports SolteVan.EvlaRex
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor.Arquitectos.Vo
Imports Generic.Resources.ResourcesPool
Imports SolteVan.ComponentesDeServidor.TiposComunes
Imports SolteVan.ComponentesDeServidor.Entidades.Vos

#End Region

Partial Public Class FormResultado
  Inherits FormResultados

  Public Sub New()
    MyBase.New()

    'El Diseñador de Windows Forms requiere esta llamada.
    InitializeComponent()

    'Agregue cualquier inicialización después de la llamada a InitializeComponent()

  End Sub

  Protected Overrides Sub InitWXPContextMenu()
    ' Each call builds a new group, so menus added by an earlier call are dropped.
    m_WXPcontextMenu = New WinXPContextMenuGroup
    Dim WXPMenuItem As WinXPContextMenuItem
    Dim WXPcontextMenu As WinXPContextMenu


    WXPcontextMenu = New WinXPContextMenu
    WXPcontextMenu.ResourceKeyForText = "TextVistas"
    ' The two view items are kept in fields so their check marks can be changed later. They start
    ' with only the basic-columns item checked.
    m_WXPMenuItemVerTodasColumnas = WXPcontextMenu.AddMenuItem(GetString("TextVerTodasLasColumnas"), AddressOf VerTodasLasColumnas)
    m_WXPMenuItemVerTodasColumnas.Checkable = True
    m_WXPMenuItemVerTodasColumnas.Checked = False
    m_WXPMenuItemVerColumnasBasicas = WXPcontextMenu.AddMenuItem(GetString("TextVerColumnasBasicas"), AddressOf VerColumnasBasicas)
    m_WXPMenuItemVerColumnasBasicas.Checkable = True
    m_WXPMenuItemVerColumnasBasicas.Checked = True
    m_WXPcontextMenu.AddContextMenu(WXPcontextMenu)


    WXPcontextMenu = New WinXPContextMenu
    WXPcontextMenu.ResourceKeyForText = "TextOpciones"
    WXPMenuItem = WXPcontextMenu.AddMenuItem(GetString("TextPrintPreview"), AddressOf MenuPrintPreview)
    ' Print preview is enabled only when a printer is available, but the clipboard item is added
    ' without that check.
    WXPMenuItem.Enabled = Utilities.PrintersAvailable()
    WXPcontextMenu.AddMenuItem(GetString("TextPrintClipboard"), AddressOf MenuPrintClipboard)
    m_WXPcontextMenu.AddContextMenu(WXPcontextMenu)
  End Sub
End Class
