Partial Class FormEstructuraDocumental
    Inherits Gui.Forms.WinForm
    Implements Gui.Forms.IContextMenuProvider, Generic.Resources.IResourceKeys, ISolapa

    Public WithEvents treeEstructura As MultiSelectTreeview
    Public WithEvents listViewDetalles As Gui.Forms.WinListView
    Public WithEvents buttonGuardar As Gui.Forms.WinButton
    Public WithEvents buttonCancelar As Gui.Forms.WinButton
    Public WithEvents chkHistorico As Gui.Forms.WinCheckBox
    Public WithEvents textBoxExpediente As Gui.Forms.WinTextBox
    Public WithEvents WinPanelWorking As Gui.Forms.WinPanel
    Public WithEvents ProgressBarWorking As Gui.Forms.WinProgressBar
    Public WithEvents WinLabelProgressBar As Gui.Forms.WinLabel
    Public WithEvents UcCatalogoIncidencias As UCCatalogoIncidencias
    Public WithEvents TextBoxTitulo As Gui.Forms.WinTextBox
    Friend WithEvents Labeltitulo As Gui.Forms.WinLabel
    Public WithEvents textBoxExpedienteArchivo As Gui.Forms.WinTextBox
End Class
