' Stand-in for the FlexCell grid control: a table of cell texts that paints itself, with only the
' members that AUTSPackage calls.

Public Enum CellTypeEnum
    TextLabel
End Enum

Public Enum AlignmentEnum
    Center_Middle
End Enum

Public Class Column
    Public Property CellType As CellTypeEnum
    Public Property Width As Integer = 80
    Public Property Alignment As AlignmentEnum
End Class

Public Class Cell
    Private ReadOnly _grid As Grid
    Private ReadOnly _row As Integer
    Private ReadOnly _col As Integer

    Friend Sub New(grid As Grid, row As Integer, col As Integer)
        _grid = grid
        _row = row
        _col = col
    End Sub

    Public Property Text As String
        Get
            Return _grid.Texts(_row)(_col)
        End Get
        Set(value As String)
            _grid.Texts(_row)(_col) = value
            If _grid.AutoRedraw Then _grid.Invalidate()
        End Set
    End Property
End Class

Public Class Grid
    Inherits ScrollableControl

    Private Const RowHeight As Integer = 20
    Friend ReadOnly Texts As New List(Of String())
    Private ReadOnly _columns As New List(Of Column)

    Public Property AutoRedraw As Boolean = True
    Public Property ExtendLastCol As Boolean
    Public Property DisplayRowNumber As Boolean
    Public Property ForeColorComment As Color
    Public Property BackColorBkg As Color = SystemColors.AppWorkspace
    Public Property Locked As Boolean

    Public Sub New()
        DoubleBuffered = True
        AutoScroll = True
    End Sub

    Public Property Cols As Integer
        Get
            Return _columns.Count
        End Get
        Set(value As Integer)
            Do While _columns.Count < value
                _columns.Add(New Column)
            Loop
            _columns.RemoveRange(value, _columns.Count - value)
            For i = 0 To Texts.Count - 1
                Dim row = Texts(i)
                ReDim Preserve row(value - 1)
                Texts(i) = row
            Next
        End Set
    End Property

    ''' <summary>Rows counts the header row; setting 1 keeps only the header.</summary>
    Public Property Rows As Integer
        Get
            Return Texts.Count
        End Get
        Set(value As Integer)
            Do While Texts.Count < value
                Texts.Add(New String(Cols - 1) {})
            Loop
            Texts.RemoveRange(value, Texts.Count - value)
            If AutoRedraw Then Invalidate()
        End Set
    End Property

    Public Function Cell(row As Integer, col As Integer) As Cell
        Return New Cell(Me, row, col)
    End Function

    Public Function Column(index As Integer) As Column
        Return _columns(index)
    End Function

    ''' <summary>Appends a row whose cells from column 1 on take the tab-separated texts.</summary>
    Public Sub AddItem(text As String, redraw As Boolean)
        Rows += 1
        Dim values = text.Split(ControlChars.Tab)
        For i = 0 To Math.Min(values.Length, Cols - 1) - 1
            Texts(Rows - 1)(i + 1) = values(i)
        Next
        If redraw Then Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        e.Graphics.Clear(BackColorBkg)
        AutoScrollMinSize = New Size(_columns.Sum(Function(c) c.Width), Rows * RowHeight)
        e.Graphics.TranslateTransform(AutoScrollPosition.X, AutoScrollPosition.Y)
        Dim x = 0
        For c = 0 To Cols - 1
            Dim w = If(ExtendLastCol AndAlso c = Cols - 1, Math.Max(_columns(c).Width, Width - x), _columns(c).Width)
            For r = 0 To Rows - 1
                Dim box As New Rectangle(x, r * RowHeight, w, RowHeight)
                e.Graphics.FillRectangle(If(r = 0 OrElse c = 0, SystemBrushes.Control, Brushes.White), box)
                e.Graphics.DrawRectangle(Pens.Gray, box)
                Dim txt = If(c = 0 AndAlso r > 0 AndAlso DisplayRowNumber, r.ToString, Texts(r)(c))
                TextRenderer.DrawText(e.Graphics, txt, Font, box, ForeColor,
                                      TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine)
            Next
            x += w
        Next
    End Sub
End Class
