Partial Class FormPrintPreviewEvlaRex
    Inherits Generic.UtilityForms.FormPrintPreview

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)

    End Sub
    Private components As System.ComponentModel.IContainer

#Region " Windows Form Designer generated code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

        '
        'FormPrintPreviewEvlaRex
        '
        Me.components = New System.ComponentModel.Container()

    End Sub
#End Region

End Class
