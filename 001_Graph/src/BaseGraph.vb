' Base control for graphs that holds the shared GraphData, the grouping and the money flag.
' Subclasses call its protected methods to raise click and mouse events with a ClickEventArg.
' GraphControl pushes Data, Grouping and DataIsMoney into it, listens to these events and calls
' Print.
Partial Public Class BaseGraph
    Inherits System.Windows.Forms.UserControl

    Public Enum GroupBy
        Rows
        Columns
    End Enum

    Private _Data As GraphData
    ''' <summary>
    ''' Starts as Rows; GraphControl's constructor switches the graph it creates to Columns.
    ''' </summary>
    Private _Grouping As GroupBy = BaseGraph.GroupBy.Rows
    Private _DataIsMoney As Boolean

    Public Event MouseLeave(ByVal sender As Object, ByVal e As ClickEventArg)
    Public Event Click(ByVal sender As Object, ByVal e As ClickEventArg)
    Public Event MouseMove(ByVal sender As Object, ByVal e As ClickEventArg)

    Public Overridable Property Grouping() As GroupBy
        Get
            Return _Grouping
        End Get
        Set(ByVal value As GroupBy)
            _Grouping = value
        End Set
    End Property

    Public Property DataIsMoney() As Boolean
        Get
            Return _DataIsMoney
        End Get
        Set(ByVal value As Boolean)
            _DataIsMoney = value
        End Set
    End Property

    Public Overridable Property Data() As GraphData
        Get
            Return _Data
        End Get
        Set(ByVal value As GraphData)
            _Data = value
        End Set
    End Property

    ''' <summary>
    ''' A value cell as a number. A cell of text counts as 0, as the bar graph's scale skips it.
    ''' </summary>
    Protected Function CellValue(ByVal RowIndex As Long, ByVal ColIndex As Long) As Double
        ' Value throws for label cells, so both indexes must be at least 1. An empty cell reads as
        ' "0" and gives 0; "12.5" gives 12.5.
        If IsNumeric(Data.Value(RowIndex, ColIndex)) Then Return CDbl(Data.Value(RowIndex, ColIndex))
        Return 0
    End Function

    Protected Sub onClickGraph(ByVal sender As Object, ByVal e As ClickEventArg)
        RaiseEvent Click(sender, e)
    End Sub

    Protected Sub onMouseMoveBar(ByVal sender As Object, ByVal e As ClickEventArg)
        RaiseEvent MouseMove(sender, e)
    End Sub

    Protected Sub onMouseLeaveBar(ByVal sender As Object, ByVal e As ClickEventArg)
        RaiseEvent MouseLeave(sender, e)
    End Sub

#Region "Printing"

    ''' <summary>
    ''' GraphControl.GetPrintArgs keeps the returned value as its next Y print position; this base
    ''' version prints nothing and returns 0.
    ''' </summary>
    Public Overridable Function Print(ByRef e As System.Drawing.Printing.PrintPageEventArgs, ByRef g As System.Drawing.Graphics, ByRef XPrintPosition As Integer, ByRef YPrintPosition As Integer, ByVal MaxWidth As Integer) As Integer
        Return 0
    End Function

#End Region

End Class
