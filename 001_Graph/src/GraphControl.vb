''' <summary>
''' Hosts one graph in a filling panel and, when ShowLegend is on, a legend in a 125-pixel left
''' panel with a splitter beside it. Data, Grouping, DataIsMoney and BackColor set here pass on to
''' the graph and the legend, and the graph's click and mouse events are raised again from this
''' control. The constructor creates the panels before assigning Graph and Legend, whose setters add
''' themselves to those panels, and sets Grouping last because its setter reads both.
''' </summary>
Public Class GraphControl
    Inherits System.Windows.Forms.UserControl

    Public Event MouseLeave(ByVal sender As Object, ByVal e As ClickEventArg)
    Public Event MouseMove(ByVal sender As Object, ByVal e As ClickEventArg)
    Public Event Click(ByVal sender As Object, ByVal e As ClickEventArg)

    Private WithEvents GraphZone As Panel
    Private WithEvents LegendZone As Panel
    ''' <summary>
    ''' WithEvents lets the Handles clauses below follow whichever graph the Graph setter stores.
    ''' </summary>
    Private WithEvents _Graph As BaseGraph
    Private _Data As GraphData
    Private Splitter As Splitter
    ''' <summary>
    ''' A separate enum from BaseGraph.GroupBy and Legend.GroupBy; the Grouping setter passes values
    ''' across them, which relies on matching member order.
    ''' </summary>
    Public Enum GroupBy
        Rows
        Columns
    End Enum
    Private _Grouping As GroupBy
    Private _DataIsMoney As Boolean
    Private _ShowLegend As Boolean
    Private _Legend As Legend

    Public Sub New()
        MyBase.New()
        PrintDoc = New System.Drawing.Printing.PrintDocument()

        LegendZone = New Panel()
        LegendZone.Dock = DockStyle.Left
        LegendZone.Width = 125
        GraphZone = New Panel()
        GraphZone.Dock = DockStyle.Fill
        Splitter = New Splitter()
        Splitter.Dock = DockStyle.Left
        ' Data is still Nothing here, so graph and legend start empty until Data is set.
        Graph = New BarGraphControl()
        Legend = New Legend
        Grouping = GroupBy.Columns
    End Sub

    Public Overrides Property BackColor() As System.Drawing.Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            MyBase.BackColor = value
            Me.Graph.BackColor = value
            Me.Legend.BackColor = value
        End Set
    End Property

    Public Property Grouping() As GroupBy
        Get
            Return _Grouping
        End Get
        Set(ByVal value As GroupBy)
            _Grouping = value
            ' The type test is exact, so a class derived from PieGraphControl takes the Else
            ' branch. A pie graph's legend lists the other dimension: Columns grouping gives a
            ' Rows legend.
            If Me.Graph.GetType Is GetType(PieGraphControl) Then
                Me.Graph.Grouping = _Grouping
                If _Grouping = GroupBy.Columns Then
                    Me.Legend.Grouping = Legend.GroupBy.Rows
                Else
                    Me.Legend.Grouping = Legend.GroupBy.Columns
                End If

            Else
                ' Grouping is passed on only here, so a graph assigned later keeps its own
                ' Grouping until this property is set again.
                Me.Graph.Grouping = _Grouping
                Me.Legend.Grouping = _Grouping
            End If
        End Set
    End Property

    Public Property DataIsMoney() As Boolean
        Get
            Return _DataIsMoney
        End Get
        Set(ByVal value As Boolean)
            _DataIsMoney = value
            Me.Graph.DataIsMoney = value
        End Set
    End Property

    Public Property ShowLegend() As Boolean
        Get
            Return _ShowLegend
        End Get
        Set(ByVal value As Boolean)
            _ShowLegend = value
            ' Rebuilds the child controls so the legend and splitter appear or vanish at once.
            AddControls()
        End Set
    End Property

    Public Property Data() As GraphData
        Get
            Return _Data
        End Get
        Set(ByVal value As GraphData)
            _Data = value
            ' Graph and legend get the same GraphData object, so later cell edits show in both.
            Me.Graph.Data = Data
            Me.Legend.Data = Data
        End Set
    End Property

    Public Property Legend() As Legend
        Get
            Return _Legend
        End Get
        Set(ByVal value As Legend)
            _Legend = value
            Me.Legend.Data = Data
            Me.Legend.Dock = DockStyle.Fill
            LegendZone.Controls.Clear()
            LegendZone.Controls.Add(Me.Legend)
        End Set
    End Property

    Public Property Graph() As BaseGraph
        Get
            Return _Graph
        End Get
        Set(ByVal value As BaseGraph)
            _Graph = value
            Me.Graph.Data = Data
            Me.Graph.Dock = DockStyle.Fill
            GraphZone.Controls.Clear()
            GraphZone.Controls.Add(Me.Graph)
        End Set
    End Property

    Public Sub LoadDefaultData()
        Randomize()
        ' The constructor already added header row 0, so these calls make data rows 1 to 4, each
        ' with a label cell and value cells 1 and 2.
        Dim tempdata = New GraphData(3)
        tempdata.AddRow()
        tempdata.AddRow()
        tempdata.AddRow()
        tempdata.AddRow()
        tempdata(1)(1) = Rnd() * 50
        tempdata(1)(2) = Rnd() * 50
        tempdata(2)(1) = Rnd() * 50
        tempdata(2)(2) = Rnd() * 50
        tempdata(3)(1) = Rnd() * 50
        tempdata(3)(2) = Rnd() * 50
        tempdata(4)(1) = Rnd() * 50
        tempdata(4)(2) = Rnd() * 50
        ' ColHeader(i) writes the label cell of row i, and GetColumnTotals(i) adds that row's two
        ' values, so values 10 and 20 give "Q1 30".
        tempdata.ColHeader(1) = "Q1 " & CStr(tempdata.GetColumnTotals(1))
        tempdata.ColHeader(2) = "Q2 " & CStr(tempdata.GetColumnTotals(2))
        tempdata.ColHeader(3) = "Q3 " & CStr(tempdata.GetColumnTotals(3))
        tempdata.ColHeader(4) = "Q4 " & CStr(tempdata.GetColumnTotals(4))
        ' RowHeader(c) writes cell c of row 0, and GetRowTotals(c) adds column c over rows 1 to 4.
        tempdata.RowHeader(1) = "Alex " & CStr(tempdata.GetRowTotals(1))
        tempdata.RowHeader(2) = "Sam " & CStr(tempdata.GetRowTotals(2))
        Data = tempdata
    End Sub

    Private Sub GraphControl_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AddControls()
    End Sub

    Private Sub AddControls()
        ' WinForms docks the last-added control first, so LegendZone takes the left edge, the
        ' splitter sits beside it, and GraphZone fills what remains.
        Me.Controls.Clear()
        Me.Controls.Add(GraphZone)
        If ShowLegend = True Then
            Me.Controls.Add(Splitter)
            Me.Controls.Add(LegendZone)
        End If
    End Sub

    Private Sub _Graph_Click(ByVal sender As Object, ByVal e As ClickEventArg) Handles _Graph.Click
        RaiseEvent Click(sender, e)
    End Sub

    Private Sub _Graph_MouseMove(ByVal sender As Object, ByVal e As ClickEventArg) Handles _Graph.MouseMove
        RaiseEvent MouseMove(sender, e)
    End Sub

    Private Sub _Graph_MouseLeave(ByVal sender As Object, ByVal e As ClickEventArg) Handles _Graph.MouseLeave
        RaiseEvent MouseLeave(sender, e)
    End Sub

#Region "Printing"
    Public WithEvents PrintDoc As System.Drawing.Printing.PrintDocument
    Public Function GetPrintArgs(ByVal e As System.Drawing.Printing.PrintPageEventArgs, ByRef g As System.Drawing.Graphics, ByRef YPrintPosition As Integer) As System.Drawing.Printing.PrintPageEventArgs
        ' Kept so the legend prints beside the graph's top rather than where the graph ended.
        Dim YPrintStart As Integer = YPrintPosition
        g.ResetTransform()
        ' With the legend shown, a 600-wide margin gives the graph 450, and the legend starts at
        ' Left + 470 with width 150.
        YPrintPosition = Graph.Print(e, g, e.MarginBounds.Left, YPrintPosition, IIf(ShowLegend = True, e.MarginBounds.Width / 4 * 3, e.MarginBounds.Width))
        ' The legend prints only once the graph reports no more pages.
        If ShowLegend = True And Not e.HasMorePages Then
            Legend.Print(e, g, e.MarginBounds.Left + e.MarginBounds.Width / 4 * 3 + 20, YPrintStart, e.MarginBounds.Width / 4)
        End If
        g.ResetTransform()
        Return e

    End Function
    ''' <summary>
    ''' The graph starts at the top margin, and the legend fills the last quarter from the
    ''' three-quarter mark on the same top line.
    ''' </summary>
    Private Sub PrintDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDoc.PrintPage
        Graph.Print(e, e.Graphics, e.MarginBounds.Left, e.MarginBounds.Top, IIf(ShowLegend = True, e.MarginBounds.Width / 4 * 3, e.MarginBounds.Width))
        ' Unlike GetPrintArgs, the legend starts exactly at the three-quarter mark with no 20-unit
        ' gap and ignores HasMorePages.
        If ShowLegend = True Then Legend.Print(e, e.Graphics, e.MarginBounds.Left + e.MarginBounds.Width / 4 * 3, e.MarginBounds.Top, e.MarginBounds.Width / 4)
    End Sub

#End Region


End Class
