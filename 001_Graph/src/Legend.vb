' Builds a legend of coloured boxes with header labels on a child panel, one entry per item in a
' group of the GraphData, and draws the same entries onto a printed page. Setting Data or Grouping
' recomputes the counts in UpdateSizes and then rebuilds through CreateLegend, which calls Init to
' replace the panel and palette; Load and Resize also rebuild. Print reuses the counts and
' palette, so it draws only after a legend has been built on screen.
Option Strict On
Option Explicit On 

Imports System.Drawing.Printing

Public Class Legend

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private _Workspace As Panel
    Private _Data As GraphData
    Private _Grouping As GroupBy = GroupBy.Rows
    ''' <summary>
    ''' Entry counts with the header row or column left out; only NumBarsInGroup decides how many
    ''' entries are shown and printed.
    ''' </summary>
    Private NumGroups, NumBarsInGroup As Integer
    Private ItemHeight As Single
    ''' <summary>
    ''' Filled by Init; it stays empty until a legend has been built with Data present.
    ''' </summary>
    Private Colors() As Color

    Private Sub Legend_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CreateLegend()
    End Sub

    ''' <summary>
    ''' Creates the drawing panel, in place of the one before, and the palette, then recomputes the
    ''' entry counts.
    ''' </summary>
    Private Sub Init()
        ' Init runs on every rebuild, so the old panel is disposed to keep a single workspace
        ' among the child controls.
        If Not (_Workspace Is Nothing) Then _Workspace.Dispose()
        _Workspace = New Panel()
        _Workspace.Dock = DockStyle.Fill
        Me.Controls.Add(_Workspace)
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
        ' This keeps the counts current even when the panel is rebuilt without Data or Grouping
        ' being set.
        UpdateSizes()
    End Sub


    Public Property Grouping() As GroupBy
        Get
            Return _Grouping
        End Get
        Set(ByVal Value As GroupBy)
            _Grouping = Value
            UpdateSizes()
            CreateLegend()
        End Set
    End Property

    Public Property Data() As GraphData
        Get
            Return _Data
        End Get
        Set(ByVal Value As GraphData)
            _Data = Value
            UpdateSizes()
            CreateLegend()
        End Set
    End Property

    Private Sub UpdateSizes()
        If Not (Data Is Nothing) Then
            If Grouping = GroupBy.Columns Then
                ' Index 0 holds the headers, so counts are one less than the table size; with 4
                ' rows and 3 columns grouped by Columns this gives 2 groups of 3 entries.
                NumGroups = CInt(Data.NumColumns - 1)
                NumBarsInGroup = CInt(Data.NumRows - 1)
            Else
                NumGroups = CInt(Data.NumRows - 1)
                NumBarsInGroup = CInt(Data.NumColumns - 1)
            End If
        End If
    End Sub

    Private Sub CreateLegend()
        ' With no data there is nothing to size against, and the previous panel is left as it is.
        If (Data Is Nothing) Then Exit Sub
        Init()

        _Workspace.Controls.Clear()
        ' Entries split the panel height evenly; for a height of 200 and 4 entries each gets 50,
        ' with tops at 10, 60, 110 and 160.
        ItemHeight = CSng(_Workspace.Height / NumBarsInGroup)
        For i As Integer = 1 To NumBarsInGroup
            Dim cbox As Panel = New Panel
            cbox.Left = 5
            cbox.Top = CInt(ItemHeight * (i - 1) + 10)
            ' The box side is a fifth of the entry height, held between 1 and 15; 50 gives 10, and
            ' 100 is capped at 15.
            cbox.Width = CInt(Math.Max(Math.Min(ItemHeight / 5, 15), 1))
            cbox.Height = CInt(Math.Max(Math.Min(ItemHeight / 5, 15), 1))
            cbox.BorderStyle = BorderStyle.FixedSingle
            ' The index wraps every 16 entries, so entry 17 takes Colors(0) again, matching the
            ' pie slice colours.
            cbox.BackColor = Colors((i - 1) Mod (Colors.Length - 1))
            Dim txt As New Label
            txt.AutoSize = False
            txt.Left = 20
            txt.Top = CInt(ItemHeight * (i - 1) + 10)
            txt.Anchor = AnchorStyles.Right
            txt.Height = CInt(ItemHeight)
            If Grouping = GroupBy.Rows Then
                txt.Text = Data.RowHeader(i)
            Else
                txt.Text = Data.ColHeader(i)
            End If
            _Workspace.Controls.Add(cbox)
            _Workspace.Controls.Add(txt)
        Next
    End Sub

    Private Sub Legend_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        CreateLegend()
    End Sub

    Public Function Print(ByRef e As System.Drawing.Printing.PrintPageEventArgs, ByVal g As System.Drawing.Graphics, ByRef XPrintPosition As Integer, ByRef YPrintPosition As Integer, ByVal MaxWidth As Integer) As Boolean
        Try
            ' Printing uses a fixed height of 120 split among the entries rather than the panel
            ' height; for 4 entries each gets 30, so the box side is 6.
            Dim ItemHeight As Single = CSng(120 / NumBarsInGroup)
            If Not (_Workspace Is Nothing) Then
                Dim boxWidth As Single = Math.Max(Math.Min(ItemHeight / 5, 15), 1)
                Dim scalefactor As Single = CSng(MaxWidth / _Workspace.Width)
                ' The origin moves to the print position, so the coordinates below are relative to
                ' it, and the shift stays on g after the function returns.
                g.TranslateTransform(XPrintPosition, YPrintPosition)
                For i As Integer = 1 To NumBarsInGroup
                    ' The same colour as the entry's box on screen.
                    Using brush As New SolidBrush(Colors((i - 1) Mod (Colors.Length - 1)))
                        g.FillRectangle(brush, New Rectangle(0, CInt(ItemHeight * (i - 1) + 10), CInt(boxWidth), CInt(boxWidth)))
                    End Using
                    Dim strFormat As New StringFormat()
                    ' Small boxes get a 7.25 font and others 8; the box side of 6 from 4 entries
                    ' selects 7.25.
                    Dim font As New Font(Me.Font.FontFamily, CSng(IIf(boxWidth < 7, 7.25, 8)), FontStyle.Regular, Me.Font.Unit)
                    Dim s As String
                    If Grouping = GroupBy.Rows Then
                        s = Data.RowHeader(i)
                    Else
                        s = Data.ColHeader(i)
                    End If
                    ' Labels start 20 units right of the box and wrap inside MaxWidth less 15.
                    g.DrawString(s, font, Brushes.Black, New RectangleF(20, ItemHeight * (i - 1) + 10, MaxWidth - 15, ItemHeight), strFormat)
                    font.Dispose()
                    strFormat.Dispose()
                Next i

            End If
        Catch
        End Try
    End Function

    Public Enum GroupBy As Integer
        Rows = 0
        Columns = 1
    End Enum

End Class
