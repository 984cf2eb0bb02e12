' Shows the chart controls: a GraphControl with its legend and sample figures, drawn as bars, or
' as a pie when started with the word "pie".
Module Example

    <STAThread()> Sub Main(ByVal args() As String)
        Dim chart As New Graph.GraphControl With {.Dock = DockStyle.Fill, .ShowLegend = True}
        If args.Contains("pie") Then
            chart.Graph = New Graph.PieGraphControl
            ' A replacement graph takes its grouping from a new assignment.
            chart.Grouping = Graph.GraphControl.GroupBy.Columns
        End If
        Dim window As New Form With {.Text = "WelvoVia Dash charts", .Width = 640, .Height = 400}
        window.Controls.Add(chart)
        AddHandler window.Load, Sub() chart.LoadDefaultData()
        Application.Run(window)
    End Sub

End Module
