Partial Class FormPrintPreview
        Inherits Gui.Forms.WinForm

#Region "dispose"

        ''' <summary>
        ''' Dispose the objects.
        ''' </summary>
        ''' <remarks>
        ''' It is invoked from the base form.
        ''' </remarks>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

#End Region


#Region " Windows Form Designer generated code "

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        Friend WithEvents oPrintPreview As System.Windows.Forms.PrintPreviewControl
        Friend WithEvents buttonPrint As Gui.Forms.WinButton
        Friend WithEvents numericUpDownPage As Gui.Forms.WinNumericUpDown
        Friend WithEvents labelPage As Gui.Forms.WinLabel
        Friend WithEvents panelButtons As Gui.Forms.WinRoundPanel

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.oPrintPreview = New System.Windows.Forms.PrintPreviewControl()
            Me.panelButtons = New Gui.Forms.WinRoundPanel()
            Me.buttonPrint = New Gui.Forms.WinButton()
            Me.numericUpDownPage = New Gui.Forms.WinNumericUpDown()
            Me.labelPage = New Gui.Forms.WinLabel()
            Me.panelButtons.SuspendLayout()
            CType(Me.numericUpDownPage, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'oPrintPreview
            '
            Me.oPrintPreview.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.oPrintPreview.AutoZoom = False
            Me.oPrintPreview.Location = New System.Drawing.Point(8, 40)
            Me.oPrintPreview.Name = "oPrintPreview"
            Me.oPrintPreview.Size = New System.Drawing.Size(648, 268)
            Me.oPrintPreview.TabIndex = 1
            Me.oPrintPreview.Zoom = 1.0R
            '
            'panelButtons
            '
            Me.panelButtons.AllowChangeColor = False
            Me.panelButtons.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.panelButtons.BackColor = System.Drawing.Color.Transparent
            Me.panelButtons.Controls.Add(Me.buttonPrint)
            Me.panelButtons.Font = New System.Drawing.Font("Tahoma", 10.0!)
            Me.panelButtons.Location = New System.Drawing.Point(599, 314)
            Me.panelButtons.Name = "panelButtons"
            Me.panelButtons.Size = New System.Drawing.Size(92, 38)
            Me.panelButtons.TabIndex = 2
            '
            'buttonPrint
            '
            Me.buttonPrint.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.buttonPrint.Font = New System.Drawing.Font("Tahoma", 8.0!)
            Me.buttonPrint.Location = New System.Drawing.Point(8, 8)
            Me.buttonPrint.Name = "buttonPrint"
            Me.buttonPrint.ResourceKeyForBgImage = Nothing
            Me.buttonPrint.ResourceKeyForTooltip = Nothing
            Me.buttonPrint.Size = New System.Drawing.Size(75, 22)
            Me.buttonPrint.TabIndex = 0
            Me.buttonPrint.Text = "Print"
            '
            'numericUpDownPage
            '
            Me.numericUpDownPage.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.numericUpDownPage.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(180, Byte), Integer))
            Me.numericUpDownPage.CurrentEditionMode = Gui.EditionModes.NotMandatory
            Me.numericUpDownPage.Font = New System.Drawing.Font("Tahoma", 10.0!)
            Me.numericUpDownPage.Location = New System.Drawing.Point(592, 8)
            Me.numericUpDownPage.Name = "numericUpDownPage"
            Me.numericUpDownPage.ResourceKeyForTooltip = Nothing
            Me.numericUpDownPage.Size = New System.Drawing.Size(64, 24)
            Me.numericUpDownPage.TabIndex = 3
            Me.numericUpDownPage.Value = New Decimal(New Integer() {1, 0, 0, 0})
            '
            'labelPage
            '
            Me.labelPage.AllowChangeColor = False
            Me.labelPage.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.labelPage.BackColor = System.Drawing.SystemColors.Window
            Me.labelPage.BorderStyle = System.Windows.Forms.BorderStyle.None
            Me.labelPage.Font = New System.Drawing.Font("Tahoma", 10.0!)
            Me.labelPage.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.labelPage.Location = New System.Drawing.Point(480, 10)
            Me.labelPage.Multiline = True
            Me.labelPage.Name = "labelPage"
            Me.labelPage.ReadOnly = True
            Me.labelPage.ResourceKeyForTooltip = Nothing
            Me.labelPage.Size = New System.Drawing.Size(100, 20)
            Me.labelPage.TabIndex = 4
            Me.labelPage.TabStop = False
            Me.labelPage.Text = "Page"
            '
            'FormPrintPreview
            '
            Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
            Me.ClientSize = New System.Drawing.Size(696, 389)
            Me.Controls.Add(Me.labelPage)
            Me.Controls.Add(Me.numericUpDownPage)
            Me.Controls.Add(Me.oPrintPreview)
            Me.Controls.Add(Me.panelButtons)
            Me.Name = "FormPrintPreview"
            Me.Text = "FormPrintPreview"
            Me.Controls.SetChildIndex(Me.panelButtons, 0)
            Me.Controls.SetChildIndex(Me.oPrintPreview, 0)
            Me.Controls.SetChildIndex(Me.numericUpDownPage, 0)
            Me.Controls.SetChildIndex(Me.labelPage, 0)
            Me.panelButtons.ResumeLayout(False)
            CType(Me.numericUpDownPage, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub

#End Region

End Class
