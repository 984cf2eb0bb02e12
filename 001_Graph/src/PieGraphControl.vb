' Draws a pie chart of a GraphData, one slice per row or per column depending on Grouping, each
' slice sized by the total of its cells against the grand total. UpdateSizes turns the data into
' Piece records of sum and fraction, and CreateGraph walks them to draw slices and percentage
' labels on screen or onto a print Graphics. The panels are created in Load, and UpdateSizes and
' screen drawing do nothing before then, so Data set earlier is totalled by Load itself. Setting
' Data or Grouping, resizing and painting all redraw.
Option Strict On

Imports System.Drawing.Printing

Public Class PieGraphControl
    Inherits BaseGraph

    Private WithEvents Workspace As Panel
    Private WithEvents GraphZone As Panel

    Private NumPieces, NumItems As Integer
    ''' <summary>
    ''' Indexed from 1 to NumPieces; slot 0 is left unused to match the data's header offset.
    ''' </summary>
    Private Values() As Piece
    Private DrawScale As Single
    Private Colors() As Color

    ''' <summary>
    ''' Value is the slice's summed cells and Percent its fraction of the grand total, from 0 to 1.
    ''' </summary>
    Private Class Piece
        Public Value As Single
        Public Percent As Single
        Public Sub New(ByVal Value As Single, ByVal Percent As Single)
            Me.Value = Value
            Me.Percent = Percent
        End Sub
    End Class

    Private Sub PieGraphControl_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Workspace = New Panel()
        GraphZone = New Panel()

        Workspace.Dock = DockStyle.Fill
        Workspace.BackColor = Me.BackColor
        GraphZone.Dock = DockStyle.Fill
        Me.Controls.Add(Workspace)
        Workspace.Controls.Add(GraphZone)

        ReDim Colors(16)
        Colors(0) = Color.Red
        Colors(1) = Color.Orange
        Colors(2) = Color.Green
        Colors(3) = Color.FromArgb(0, 0, 200)
        Colors(4) = Color.Gray
        Colors(5) = Color.Indigo
        Colors(6) = Color.Violet
        Colors(7) = Color.LightGreen
        Colors(8) = Color.Goldenrod
        Colors(9) = Color.LightBlue
        Colors(10) = Color.Olive
        Colors(11) = Color.Gold
        Colors(12) = Color.Teal
        Colors(13) = Color.HotPink
        Colors(14) = Color.LawnGreen
        Colors(15) = Color.DimGray
        Colors(16) = Color.Black
        ' Double buffering with user painting cuts flicker, since every paint redraws the whole
        ' pie.
        Me.SetStyle(ControlStyles.DoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint, True)
        ' Data set before Load is totalled now that GraphZone exists.
        UpdateSizes()
    End Sub

    Public Overrides Property Data() As GraphData
        Get
            Return MyBase.Data
        End Get
        Set(ByVal Value As GraphData)
            MyBase.Data = Value
            UpdateSizes()
            CreateGraphOnScreen()
        End Set
    End Property

    Public Overrides Property Grouping() As BaseGraph.GroupBy
        Get
            Return MyBase.Grouping
        End Get
        Set(ByVal Value As BaseGraph.GroupBy)
            MyBase.Grouping = Value
            UpdateSizes()
            CreateGraphOnScreen()
        End Set
    End Property

    Public Overrides Property BackColor() As Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal Value As Color)
            MyBase.BackColor = Value
            ' Before Load the panels do not exist, so only the base colour is stored.
            If Not (Workspace Is Nothing) Then
                Workspace.BackColor = Value
                GraphZone.Invalidate()
            End If
        End Set
    End Property

    Private Sub UpdateSizes()
        If Not Data Is Nothing Then
            If Not (GraphZone Is Nothing) Then
                If Grouping = BaseGraph.GroupBy.Rows Then
                    NumPieces = CInt(Data.NumRows - 1)
                    NumItems = CInt(Data.NumColumns - 1)
                Else
                    NumPieces = CInt(Data.NumColumns - 1)
                    NumItems = CInt(Data.NumRows - 1)
                End If
                ' The first pass gets the grand total and the second the per-slice totals; slice
                ' totals of 30 and 10 give a Sum of 40 and Percents of 0.75 and 0.25.
                ReDim Values(NumPieces)
                Dim Sum As Double = 0
                Dim SubSum As Double = 0
                For P As Integer = 1 To NumPieces
                    For i As Integer = 1 To NumItems
                        If Grouping = BaseGraph.GroupBy.Rows Then
                            ' The slice index goes first for Rows and second for Columns, so each
                            ' piece sums one row or one column.
                            Sum += CellValue(P, i)
                        Else
                            Sum += CellValue(i, P)
                        End If
                    Next i
                Next P
                For P As Integer = 1 To NumPieces
                    For i As Integer = 1 To NumItems
                        If Grouping = BaseGraph.GroupBy.Rows Then
                            SubSum += CellValue(P, i)
                        Else
                            SubSum += CellValue(i, P)
                        End If
                    Next i
                    ' If every cell is zero, 0/0 gives NaN, which fails both Percent tests below,
                    ' so no slice or label is drawn.
                    Values(P) = New Piece(CSng(SubSum), CSng(SubSum / Sum))
                    SubSum = 0
                Next P
            End If
        End If
    End Sub

    Private Sub CreateGraphOnScreen()
        If GraphZone Is Nothing Then Exit Sub
        Dim e As Graphics = GraphZone.CreateGraphics
        e.Clear(Color.White)
        ' The pie is a square inset 10 units from the top left, its side the smaller panel
        ' dimension less 20.
        CreateGraph(e, New Point(10, 10), Math.Min(GraphZone.Width, GraphZone.Height) - 20)
        e.Dispose()
    End Sub

    Private Sub CreateGraph(ByVal e As Graphics, ByVal Location As Point, ByVal Size As Integer)
        'Start Piece Drawing Code
        If GraphZone Is Nothing Then Exit Sub
        If Data Is Nothing Then Exit Sub
        If Me.IsDisposed Then Exit Sub
        GraphZone.Controls.Clear()
        Dim ArcStart As Single = 0.0F
        ' Slices are all drawn before any label, so a later slice cannot paint over an earlier
        ' slice's percentage.
        For P As Integer = 1 To NumPieces
            DrawPiece(e, Location, Size, Values(P), ArcStart, Colors((P - 1) Mod (Colors.Length - 1)))
            ' Angles are in degrees from the positive x axis, going clockwise; 0.75 and 0.25 give
            ' arcs of 0 to 270 and 270 to 360.
            ArcStart += Values(P).Percent * 360
        Next P
        ArcStart = 0.0F
        For P As Integer = 1 To NumPieces
            DrawText(e, Location, Size, Values(P), ArcStart, Colors((P - 1) Mod (Colors.Length - 1)))
            ArcStart += Values(P).Percent * 360
        Next P
    End Sub

    Private Sub DrawPiece(ByVal e As Graphics, ByVal Location As Point, ByVal Size As Integer, ByVal Piece As Piece, ByVal ArcStart As Single, ByVal Color As Color)
        e.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        ' Empty slices and a non-positive size are skipped, as a zero sweep or zero rectangle has
        ' nothing to fill.
        If Piece.Percent > 0 AndAlso Size > 0 Then
            Using SliceBrush As New SolidBrush(Color)
                e.FillPie(SliceBrush, New Rectangle(Location.X, Location.Y, Size, Size), ArcStart, Piece.Percent * 360)
            End Using
            e.DrawPie(Pens.Black, New Rectangle(Location.X, Location.Y, Size, Size), ArcStart, Piece.Percent * 360)
        End If
    End Sub

    Private Sub DrawText(ByVal e As Graphics, ByVal Location As Point, ByVal Size As Integer, ByVal Piece As Piece, ByVal ArcStart As Single, ByVal Color As Color)
        e.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        ' Slices under 3% get no label, as the text would not fit.
        If Piece.Percent >= 0.03 AndAlso Size > 0 Then
            Dim MidAngle As Single = CSng((ArcStart + Piece.Percent * 360 / 2) * (Math.PI / 180))
            Dim DrawSize As SizeF = e.MeasureString(Format(Piece.Percent, "##%"), Me.Font)
            ' The label centres at three quarters of the radius along the slice's mid angle; with
            ' size 200 at (10,10) the centre is (110,110), the radius 100, and a mid angle of 135
            ' degrees puts the label about 53 units left and 53 down from the centre.
            Dim X As Single = CSng(Location.X + Math.Cos(MidAngle) * (Size / 2 * 0.75) + Size / 2 - DrawSize.Width / 2)
            Dim Y As Single = CSng(Location.Y + Math.Sin(MidAngle) * (Size / 2 * 0.75) + Size / 2 - DrawSize.Height / 2)
            ' The "##%" format shows 0.75 as 75%.
            e.DrawString(Format(Piece.Percent, "##%"), Me.Font, Brushes.White, X, Y)
        End If
    End Sub

    Private Sub PieGraphControl_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        CreateGraphOnScreen()
    End Sub

    Private Sub GraphZone_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles GraphZone.Paint
        CreateGraphOnScreen()
    End Sub

    Public Overrides Function Print(ByRef e As System.Drawing.Printing.PrintPageEventArgs, ByRef g As System.Drawing.Graphics, ByRef XPrintPosition As Integer, ByRef YPrintPosition As Integer, ByVal MaxWidth As Integer) As Integer
        ' The chart needs 200 units of height; if the page cannot hold it, another page is
        ' requested and nothing is drawn, with YPrintPosition left unchanged.
        If YPrintPosition + 200 > e.MarginBounds.Bottom Then
            e.HasMorePages = True
            Return YPrintPosition + 200
        Else
            ' On paper the pie is 200 square, placed 220 units left of MaxWidth at the current
            ' print height.
            CreateGraph(g, New Point(MaxWidth - 220, YPrintPosition), 200)
            YPrintPosition = YPrintPosition + 200
            Return YPrintPosition
        End If
    End Function

End Class
