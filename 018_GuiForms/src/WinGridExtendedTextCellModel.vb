' Defines a grid text-box cell type that reserves an 18 by 16 pixel button bar and hands drawing
' and editing to a WinGridExtendedTextCellRenderer, created for each grid control through
' CreateRenderer.
Imports Syncfusion.Windows.Forms.Grid
Imports System.Drawing

Public Class WinGridExtendedTextCellModel
    Inherits GridTextBoxCellModel

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub 'New

    Public Sub New(ByVal grid As GridModel)
        MyBase.New(grid)
        ButtonBarSize = New Size(18, 16)
    End Sub 'New


    Public Overrides Function CreateRenderer(ByVal control As Syncfusion.Windows.Forms.Grid.GridControlBase) As Syncfusion.Windows.Forms.Grid.GridCellRendererBase
        Return New WinGridExtendedTextCellRenderer(control, Me)
    End Function

End Class
