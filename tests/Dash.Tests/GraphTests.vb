Imports System.Drawing.Printing
Imports System.Reflection
Imports Graph

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class GraphTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a fresh instance for each test, so every test gets its own window and chart. The
    ''' assembly attribute above runs the tests one at a time, so no two windows or registry changes
    ''' overlap.
    ''' </summary>
    Private ReadOnly _window As New Form With {.Width = 640, .Height = 400}
    Private ReadOnly _chart As New GraphControl With {.Dock = DockStyle.Fill, .ShowLegend = True}

    ''' <summary>
    ''' Each test shows the window itself, after what it sets up before the controls load.
    ''' </summary>
    Public Sub New()
        _window.Controls.Add(_chart)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Disposing the form also disposes the chart and the bars and legend inside it.
        _window.Dispose()
    End Sub

    ''' <summary>
    ''' Two columns, Alex and Sam, and three rows, Q1 to Q3.
    ''' </summary>
    Private Shared Function Table() As GraphData
        ' GraphData(3) starts with three columns (header column 0, then Alex and Sam) and one
        ' header row. Each AddRow appends a row, so NumRows ends at 4. RowHeader takes a column
        ' index and ColHeader a row index, as the bounds test shows.
        Dim data As New GraphData(3)
        data.RowHeader(1) = "Alex"
        data.RowHeader(2) = "Sam"
        ' Row r takes figures(r - 1): Alex 10, 20, 30 and Sam 5, 5, 10.
        Dim figures = {({10, 5}), ({20, 5}), ({30, 10})}
        For row As Integer = 1 To 3
            data.AddRow()
            data.ColHeader(row) = "Q" & row
            data.Value(row, 1) = CStr(figures(row - 1)(0))
            data.Value(row, 2) = CStr(figures(row - 1)(1))
        Next
        Return data
    End Function

    Private Function Bar(ByVal name As String) As Control
        ' Bars are named group, then "a", then bar. By columns, "2a3" is Sam's bar in Q3; by rows,
        ' "3a2" is Q3's bar for Sam. SingleOrDefault gives Nothing when no control has the name,
        ' which the Null asserts rely on.
        Return _chart.Controls.Find(name, True).SingleOrDefault()
    End Function

    Private Function LegendTexts() As String()
        ' The panel on top is the one the user sees.
        Return _chart.Legend.Controls(0).Controls.OfType(Of Label)().Select(Function(l) l.Text).ToArray()
    End Function

    Private Shared Sub Raise(ByVal target As Object, ByVal handler As String, ByVal e As EventArgs)
        ' Calls the control's protected On handler by reflection, so its events fire as for real
        ' input. Only non-public instance methods are searched.
        target.GetType().GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, {e})
    End Sub

    Private Shared Function IsColor(ByVal pixel As Color, ByVal expected As Color) As Boolean
        ' Each channel may be off by up to 59, so a smoothed edge or a near shade still matches.
        Return Math.Abs(CInt(pixel.R) - expected.R) < 60 AndAlso Math.Abs(CInt(pixel.G) - expected.G) < 60 AndAlso Math.Abs(CInt(pixel.B) - expected.B) < 60
    End Function

    <Fact>
    Public Sub GraphDataHoldsHeadersValuesAndTotals()
        Dim data As GraphData = Table()

        Assert.Equal(4, data.NumRows)
        Assert.Equal("Sam", data.RowHeader(2))
        Assert.Equal("Q2", data.ColHeader(2))
        Assert.Equal("20", data.Value(2, 1))
        ' GetColumnTotals(1) sums row 1 across the columns, 10 + 5 = 15. GetRowTotals(2) sums
        ' column 2 down the rows, 5 + 5 + 10 = 20.
        Assert.Equal(15.0, data.GetColumnTotals(1))
        Assert.Equal(20.0, data.GetRowTotals(2))
        ' The corner and empty cells read as 0.
        data.Value(1, 1) = ""
        Assert.Equal("0", data.Value(1, 1))
        Assert.Equal("0", data.Value(0, 0))
    End Sub

    <Fact>
    Public Sub GraphDataRefusesHeaderCellsAndIndexesOutOfBounds()
        Dim data As GraphData = Table()

        ' Row 0 and column 0 are header cells and are refused. So are row 4 and column 3, which
        ' lie past NumRows 4 and the three columns.
        Assert.Throws(Of ArgumentException)(Function() data.Value(0, 1))
        Assert.Throws(Of ArgumentException)(Function() data.Value(1, 0))
        Assert.Throws(Of ArgumentException)(Function() data.Value(4, 1))
        Assert.Throws(Of ArgumentException)(Function() data.Value(1, 3))
        Assert.Throws(Of ArgumentException)(Sub() data.Value(1, 3) = "1")
        Assert.Throws(Of ArgumentException)(Sub() data.Value(4, 1) = "1")
        Assert.Throws(Of ArgumentException)(Function() data.RowHeader(3))
        Assert.Throws(Of ArgumentException)(Sub() data.RowHeader(3) = "x")
        Assert.Throws(Of ArgumentException)(Function() data.ColHeader(4))
        Assert.Throws(Of ArgumentException)(Sub() data.ColHeader(4) = "x")
        Assert.Throws(Of ArgumentException)(Function() data(4))
        Assert.Throws(Of ArgumentException)(Function() data.GetColumnTotals(0))
    End Sub

    <Fact>
    Public Sub BarGraphDrawsABarACellAndRegroups()
        ' Data set before the window shows is drawn once the graph loads; a cell of text is no bar.
        Dim data As GraphData = Table()
        data.Value(1, 2) = "n/a"
        _chart.Data = data
        _window.Show()

        ' By columns: a group a column, a bar a row, and the legend lists the rows.
        Assert.NotNull(Bar("2a3"))
        Assert.Null(Bar("3a1"))
        ' For Alex, Q3 over Q1 is 30 / 10 = 3; the range allows for heights in whole pixels.
        Assert.InRange(Bar("1a3").Height / Bar("1a1").Height, 2.8, 3.2)
        ' Sam's Q1 holds "n/a", so its bar exists but has no height.
        Assert.Equal(0, Bar("2a1").Height)
        Assert.Equal({"Q1", "Q2", "Q3"}, LegendTexts())
        Dim before As Control = Bar("1a1")

        ' Regrouping disposes the old bars and builds new ones whose names put the row first.
        _chart.Grouping = GraphControl.GroupBy.Rows

        Assert.True(before.IsDisposed)
        Assert.NotNull(Bar("3a2"))
        Assert.Null(Bar("1a3"))
        ' By rows, Q3 has Alex 30 over Sam 10, again 3.
        Assert.InRange(Bar("3a1").Height / Bar("3a2").Height, 2.8, 3.2)
        Assert.Equal({"Alex", "Sam"}, LegendTexts())

        _chart.BackColor = Color.Azure
        Assert.Equal(Color.Azure, _chart.Graph.BackColor)
        Assert.Equal(Color.Azure, _chart.Legend.BackColor)
    End Sub

    <Fact>
    Public Sub PieGraphDrawsASliceAColumnWithTheLegendListingThem()
        ' All set before the window shows, as a form would set it up; a cell of text counts as 0.
        Dim data As GraphData = Table()
        data.Value(1, 2) = "n/a"
        ' The graph is replaced first and the grouping set after it; the pie's legend then groups
        ' the other way, by rows.
        _chart.Graph = New PieGraphControl
        _chart.Grouping = GraphControl.GroupBy.Columns
        _chart.Data = data
        _window.Show()

        Assert.Equal(Legend.GroupBy.Rows, _chart.Legend.Grouping)
        ' "n/a" counts 0, so Sam has 0 + 5 + 10 = 15 and Alex has 10 + 20 + 30 = 60, giving Alex
        ' 288 of 360 degrees.
        Assert.Equal({"Alex", "Sam"}, LegendTexts())
        ' Alex has 60 of 75, four fifths clockwise from east; Sam the rest, in the upper right.
        Using page As New Bitmap(400, 200), g As Graphics = Graphics.FromImage(page)
            g.Clear(Color.White)
            Dim e As New PrintPageEventArgs(g, New Rectangle(0, 0, 400, 200), New Rectangle(0, 0, 400, 200), Nothing)
            ' Draws the pie onto the bitmap at 0, 0 in a width of 400, so pixels can be checked
            ' without a printer.
            _chart.Graph.Print(e, g, 0, 0, 400)
            Assert.True(IsColor(page.GetPixel(280, 160), Color.Red))
            Assert.True(IsColor(page.GetPixel(300, 80), Color.Orange))
        End Using
    End Sub

    <Fact>
    Public Sub ClickMoveAndLeaveOnABarRaiseGraphControlEventsWithItsCell()
        _window.Show()
        _chart.Data = Table()
        Dim seen As New List(Of String)
        Dim clicked As ClickEventArg = Nothing
        AddHandler _chart.Click, Sub(sender As Object, e As ClickEventArg)
                                     clicked = e
                                     seen.Add("Click")
                                 End Sub
        AddHandler _chart.MouseMove, Sub(sender As Object, e As ClickEventArg) seen.Add("MouseMove " & e.Name)
        AddHandler _chart.MouseLeave, Sub(sender As Object, e As ClickEventArg) seen.Add("MouseLeave " & e.GroupName)

        ' Bar "2a3" is row 3 (Q3), column 2 (Sam), value 10. Each raised handler must come back
        ' through the chart's own event, in order, carrying that cell.
        Raise(Bar("2a3"), "OnClick", EventArgs.Empty)
        Raise(Bar("2a3"), "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, 1, 1, 0))
        Raise(Bar("2a3"), "OnMouseLeave", EventArgs.Empty)

        Assert.Equal("Q3", clicked.Name)
        Assert.Equal("Sam", clicked.GroupName)
        Assert.Equal(10.0, clicked.Value)
        Assert.Equal(3, clicked.Row)
        Assert.Equal(2, clicked.Col)
        Assert.Equal({"Click", "MouseMove Q3", "MouseLeave Sam"}, seen)
    End Sub

    <Fact>
    Public Sub PrintingDrawsGraphTargetAndLegendOrAsksForAnotherPage()
        _window.Show()
        Dim data As GraphData = Table()
        data.ColHeader(1) = "First quarter of the year, before the spring sales"
        _chart.Data = data
        ' Target 23 on an axis topping out at 35 lies (35 - 23) / 35 x 140 = 48 below the top. The
        ' graph starts at y 50, so the line falls near row 98, which the check covers as rows 96
        ' to 100.
        CType(_chart.Graph, BarGraphControl).Target = 23
        Using page As New Bitmap(850, 1100), g As Graphics = Graphics.FromImage(page)
            g.Clear(Color.White)
            Dim e As New PrintPageEventArgs(g, New Rectangle(50, 50, 800, 1000), New Rectangle(0, 0, 850, 1100), Nothing)
            Dim y As Integer = 50

            _chart.GetPrintArgs(e, g, y)

            ' y moves past what was drawn: 50 + 140 = 190.
            Assert.Equal(190, y)
            ' Three quarters of the 800-wide margin is 600. Adding the margin's left at 50 and
            ' then 20 puts the first legend box at 670, so x 673 lies inside Q1's red box.
            Assert.False(e.HasMorePages)
            ' The axis tops out at 35, 4 units of 140 each: the target line lies 48 below the top.
            Assert.True(Enumerable.Range(96, 5).Any(Function(row) IsColor(page.GetPixel(640, row), Color.Red)))
            ' The legend's first box starts at three quarters of the width, plus 20.
            Assert.True(IsColor(page.GetPixel(673, 63), Color.Red))

            g.Clear(Color.White)
            ' From y 950, a graph 140 high would pass the margin's bottom at 1050. So nothing is
            ' drawn, y stays put and another page is asked for.
            y = 950
            _chart.GetPrintArgs(e, g, y)

            Assert.Equal(950, y)
            Assert.True(e.HasMorePages)
            Assert.Equal(Color.White.ToArgb(), page.GetPixel(673, 963).ToArgb())

            ' The document's own page: the legend's long label wraps within the right margin.
            Using wide As New Bitmap(1100, 1100), pageGraphics As Graphics = Graphics.FromImage(wide)
                pageGraphics.Clear(Color.White)
                ' This raises the print document's page handler with the same margins on a page
                ' 1100 wide. The all-white check covers x 860 to 1099, right of the margin's edge
                ' at 850.
                Raise(_chart.PrintDoc, "OnPrintPage", New PrintPageEventArgs(pageGraphics, e.MarginBounds, New Rectangle(0, 0, 1100, 1100), Nothing))

                Assert.True(IsColor(wide.GetPixel(653, 63), Color.Red))
                Assert.True(Enumerable.Range(860, 240).All(Function(x) Enumerable.Range(50, 150).All(Function(row) wide.GetPixel(x, row).ToArgb() = Color.White.ToArgb())))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub PrintingACollapsedGraphPrintsANotice()
        _window.Show()
        _chart.Data = Table()
        _chart.Dock = DockStyle.None
        ' Undocked and sized to nothing, the chart leaves no graph to print; the notice printed
        ' instead moves y only 10, from 50 to 60.
        _chart.Size = Size.Empty
        Using page As New Bitmap(850, 1100), g As Graphics = Graphics.FromImage(page)
            Dim e As New PrintPageEventArgs(g, New Rectangle(50, 50, 800, 1000), New Rectangle(0, 0, 850, 1100), Nothing)
            Dim y As Integer = 50

            _chart.GetPrintArgs(e, g, y)

            Assert.Equal(60, y)
            Assert.False(e.HasMorePages)
        End Using
    End Sub

    <Fact>
    Public Sub LoadDefaultDataFillsQuartersForAlexAndSamWithTheirTotals()
        _window.Show()
        _chart.LoadDefaultData()
        Dim data As GraphData = _chart.Data

        Assert.Equal(5, data.NumRows)
        Assert.Equal(3, data.NumColumns)
        For row As Integer = 1 To 4
            ' Each quarter's header ends with its own total, and so do the people's headers below.
            ' The figures are only checked to lie between 0 and 50.
            Assert.Equal("Q" & row & " " & CStr(data.GetColumnTotals(row)), data.ColHeader(row))
            Assert.InRange(CDbl(data.Value(row, 1)), 0, 50)
            Assert.InRange(CDbl(data.Value(row, 2)), 0, 50)
        Next
        Assert.Equal("Alex " & CStr(data.GetRowTotals(1)), data.RowHeader(1))
        Assert.Equal("Sam " & CStr(data.GetRowTotals(2)), data.RowHeader(2))
        ' Bar "2a4", Sam's bar in Q4, shows the default data drawn grouped by columns.
        Assert.NotNull(Bar("2a4"))
    End Sub

End Class
