' Declares, as one part of the partial form class, the controls it holds: four context menu items,
' plus check boxes, a radio button, list views, text boxes and buttons. Every field is Public and
' WithEvents, so other code can reach each control, and methods with Handles clauses can receive
' its events.
Imports Gui
Imports Gui.Forms
Imports Generic.Log
Imports Generic.Resources


Partial Public Class FormEstructuraDocumental
    Inherits WinForm
    Implements IResourceKeys
    Implements IContextMenuProvider
    Implements ISolapa



#Region " Windows Forms Designer generated code "
    ''' <summary>
    ''' Assigning a new item or Nothing to one of these WithEvents fields detaches the Handles
    ''' methods from the old item and attaches them to the new one.
    ''' </summary>
    Public WithEvents m_MenuSelladorManual As Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenuFirmasDocumento As Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenuCompararVersiones As Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenuFiltroVersiones As Gui.Forms.WinXPContextMenuItem

#End Region


    Public WithEvents WinCheckBoxVistaDocumentos As Gui.Forms.WinCheckBox
    Public WithEvents rbtVistaTematica As Gui.Forms.WinRadioButton
    Public WithEvents WinListViewAcciones As Gui.Forms.WinListView
    Public WithEvents chkVerEntregas As Gui.Forms.WinCheckBox
    Public WithEvents WinListViewFirmasArchivo As Gui.Forms.WinListView
    Public WithEvents TextBoxInfoEstado As Gui.Forms.WinTextBox
    Public WithEvents buttonInfoFicheroExcluir As Gui.Forms.WinButton
    Public WithEvents buttonInfoFicheroFirmar As Gui.Forms.WinButton
    Public WithEvents buttonInfoFicheroSustituir As Gui.Forms.WinButton
    Public WithEvents buttonInfoDirectorioAnadirfichero As Gui.Forms.WinButton
    Public WithEvents buttonInfoDirectorioBorrarArchivos As Gui.Forms.WinButton
    Public WithEvents buttonInfoDirectoriofirmar As Gui.Forms.WinButton
    Public WithEvents buttonInfoDocFirmar As Gui.Forms.WinButton
    Public WithEvents buttonInfoDocComunicacionesVisado As Gui.Forms.WinButton
    Public WithEvents buttonInfoDocPrepararParaEnviar As Gui.Forms.WinButton
    ''' <summary>
    ''' Both date fields are declared as text boxes, so any date they show is held as text.
    ''' </summary>
    Public WithEvents textboxFechaVisado As Gui.Forms.WinTextBox
    Public WithEvents TextBoxFechaEntrada As Gui.Forms.WinTextBox
End Class
