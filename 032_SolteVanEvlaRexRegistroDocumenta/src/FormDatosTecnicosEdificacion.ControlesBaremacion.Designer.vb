Partial Class FormDatosTecnicosEdificacion
    Inherits Gui.Forms.WinForm

    Friend WithEvents PanelFinalizar As PanelRedondo
    Friend WithEvents WinDataGrid1 As Gui.Forms.WinDataGrid
    Friend WithEvents WinGroupBox2 As Gui.Forms.WinGroupBox
    Friend WithEvents groupboxBaremacion As Gui.Forms.WinGroupBox
    Friend WithEvents GroupMcModulo As Gui.Forms.WinGroupBox
    Friend WithEvents WinLabelDetalle As Gui.Forms.WinLabel
    Friend WithEvents CheckBoxBasico As Gui.Forms.WinCheckBox
End Class
