' Event data naming a grid cell by row and column together with its grid control. The row and
' column are fixed when the object is built, while the grid can be replaced later through the Grid
' property.
Imports Syncfusion.Windows.Forms.Grid

Public Class WinGridQueryFormatGridEventArgs
    Inherits System.EventArgs

    Private _row As Integer
    Private _col As Integer
    Private WithEvents _grid As GridControlBase

    Public Sub New(ByVal row As Integer, ByVal col As Integer, ByVal grid As GridControlBase)
        MyBase.New()
        _row = row
        _col = col
        _grid = grid
    End Sub 'New

    Public ReadOnly Property Row() As Integer
        Get
            Return _row
        End Get
    End Property

    Public ReadOnly Property Column() As Integer
        Get
            Return _col
        End Get
    End Property

    Public Property Grid() As GridControlBase
        Get
            Return _grid
        End Get
        Set(ByVal Value As GridControlBase)
            _grid = Value
        End Set
    End Property

End Class
