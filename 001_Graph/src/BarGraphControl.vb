Imports System
Imports System.Math
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D

Public Class BarGraphControl
	Inherits BaseGraph											' Inherits from BaseGraph

	Private WithEvents Workspace As Panel ' Workspace is the container for the graph, lefthandside zone, and the bottom zone
	Private WithEvents GraphZone As Panel	' GraphZone is where everything gets drawn
	Private WithEvents LeftZone As Panel	' LeftZone is where the number lines get drawn (Y axis)
	Private WithEvents BottomZone As Panel	' BottomZone is where the group names get printed (X axis)

	''' <summary>
	''' Keeps the cell's value, position and headers so event handlers can report them without
	''' reading Data again.
	''' </summary>
	Private Class Bar							' Class Bar is a panel object that store extra information for each bar (Value, Row, Col)
		Inherits Panel
		Public Value As Double
		Public Row As Integer
		Public Col As Integer
		Public Title As String
		Public GroupName As String
	End Class

	Private Class BarCollection			' Class BarCollection contains a collection of Bars
		Inherits ArrayList
		Default Public Overloads ReadOnly Property Bar(ByVal Index As Integer) As Panel
			Get
				Return Me.Item(Index)
			End Get
		End Property
	End Class

	Private Bars As BarCollection		' Bars contains all the Bars that are being displayed
	Private NumGroups As Integer		' NumGroups assists in sizing details. Reflects the number of groups to be graphed
	Private NumBarsInGroup As Integer	' NumBarsInGroup assists in sizing details. Reflects the number of bars in each group
	Private GroupSize As Single		' GroupSize assists in sizing details. Reflects the width of each group
	Private BarSize As Single		' BarSize assists in sizing details. Reflects the width of each bar
	Private MaxBarValue As Single		' MaxBarValue stores the highest value on the graph
	Private MaxRound As Long		' MaxRound is used as an upper limit for the height. Reflects the roundened version of the highest value
	Private DrawScale As Single		' DrawScale reflect the ratio of the number of Value to draw for every pixel

	Private _Target As Long		' The target amount (See Description tag for more information)
	Private Colors() As Color	' Used to store the colors for the groups

	Public Sub New()
		MyBase.new()
	End Sub

	Private Sub BarGraphControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Workspace = New Panel			' Vessel for all the zones
		GraphZone = New Panel ' Creates and displays the GraphZone panel (where the bars gets placed)
		LeftZone = New Panel	' Creates and displays the LeftZone panel (where the numbers get placed)
		BottomZone = New Panel ' Creates and displays the BottomZone panel (where the group description gets placed)

		Workspace.Dock = DockStyle.Fill
		Workspace.BackColor = Me.BackColor

		LeftZone.Dock = DockStyle.Left
		LeftZone.Width = 20
		LeftZone.BackColor = Me.BackColor

		BottomZone.Dock = DockStyle.Bottom
		' Leaves room for group labels wrapped to three lines, plus the 2 px offset they are
		' drawn at.
		BottomZone.Height = CInt(Me.Font.GetHeight * 3 + 4)
		BottomZone.BackColor = Me.BackColor

		GraphZone.Dock = DockStyle.Fill

		' Docked controls added later are laid out first. LeftZone takes the full left edge,
		' BottomZone then spans only the width under GraphZone, and GraphZone fills the rest,
		' so group labels line up with the bars from x = 0.
		Me.Controls.Add(Workspace)
		Workspace.Controls.Add(GraphZone)
		Workspace.Controls.Add(BottomZone)
		Workspace.Controls.Add(LeftZone)

		' Obtain the collection of colors for each group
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

		' prepare the double buffering
		Me.SetStyle(ControlStyles.DoubleBuffer Or ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint, True)

		' Data set before Load is drawn now that the zones exist.
		UpdateSizes()
		CreateGraph()
	End Sub

	Public Overrides Property Data() As GraphData
		Get
			Return MyBase.Data
		End Get
		Set(ByVal Value As GraphData)
			' Inputs the data in class GraphData
			' GraphData contains a 2 dimensional array of information
			' You will need to set the dimensions of the array before populating it
			' Syntax GraphData = Me.Data
			' 		 Graphdata.NumRows = 10
			'		 Graphdata.NumCols = 10
			' Please see the Data Class for additional information

			' To enhance the capabilities of the control, you may create different
			' DataSource descend classes.  You would then overload the Data property so
			' the user can input information into the control to be passed onto DataSource classes

			MyBase.Data = Value
			' Sizes are computed first so CreateGraph measures the axis width from the new
			' MaxRound.
			UpdateSizes()
			CreateGraph()
		End Set
	End Property

	Public Overrides Property Grouping() As BaseGraph.GroupBy
		' Controls how the control will present the data.  There are two ways of looking at
		' information: look at the information by row or look at the information by column.
		' In Grouping.Columns, you are looking at a specific row at a time. Each column will
		'					   be presented as a bar.
		' In Grouping.Rows, you are looking at a specific column at a time. Each row will
		'					be presented as a bar.
		' MyBase.Grouping is declared as Enum GroupBy in the BaseGraph Class
		Get
			Return MyBase.Grouping
		End Get
		Set(ByVal Value As BaseGraph.GroupBy)
			' Switches the grouping property to different values.
			' Any display values requiring changing in adjusted here
			' The control will also be redisplayed
			' Syntax Control.Grouping = GROUP.ROWS or
			'		 Control.Grouping = GROUP.COLUMNS

			MyBase.Grouping = Value
			UpdateSizes()
			CreateGraph()
		End Set
	End Property

	Public Overrides Property BackColor() As Color
		Get
			Return MyBase.BackColor
		End Get
		Set(ByVal Value As Color)
			MyBase.BackColor = Value

			' Reset all the background colors
			If Not LeftZone Is Nothing Then LeftZone.BackColor = Value
			If Not BottomZone Is Nothing Then BottomZone.BackColor = Value

			' All panels are created together in Load, so once Workspace exists the others do.
			' This setter can run before Load, when they are all Nothing. GraphZone gets no
			' color of its own and shows Workspace's.
			If Not Workspace Is Nothing Then
				Workspace.BackColor = Value
				GraphZone.Invalidate()
				LeftZone.Invalidate()
				BottomZone.Invalidate()
			End If
		End Set
	End Property

	Property Target() As Long
		Get
			Return _Target
		End Get
		Set(ByVal Value As Long)
			_Target = Value
			' The target counts in the scale, so the graph is drawn again.
			UpdateSizes()
			CreateGraph()
		End Set
	End Property		 ' This amount will be highlited by a red line

	Private Function GetBar(ByVal Group As Integer, ByVal Bar As Integer) As Bar
		Dim b As Bar
		For Each b In GraphZone.Controls
			If b.Name = CStr(Group) & "a" & CStr(Bar) Then Return b
		Next
		Return Nothing
	End Function

	Private Sub UpdateSizes()
		If Not Data Is Nothing Then
			If Not GraphZone Is Nothing Then				 ' Prevents the calculations from happening if GraphZone is not initialized
				If Grouping = GroupBy.Columns Then ' Calculate the groups according to column values
					NumGroups = CInt(Data.NumColumns - 1)
					NumBarsInGroup = CInt(Data.NumRows - 1)
				Else ' Calculate the groups according to row values
					NumGroups = CInt(Data.NumRows - 1)
					NumBarsInGroup = CInt(Data.NumColumns - 1)
				End If

				' Each group holds NumBarsInGroup bars plus a one-bar gap. A width of 400 with
				' 4 groups gives GroupSize 100, and 3 bars give BarSize 25.
				GroupSize = GraphZone.Width / NumGroups						' Calculate the width of each group
				BarSize = GroupSize / (NumBarsInGroup + 1)				' Calculate the width of each bar (leaving some room between them)
				MaxBarValue = GetMaxBarValue()								' Obtain the highest bar value
				' Target is counted in MaxBarValue, so the target line stays below the top
				' edge of the plot.
				MaxRound = Max(10, GetRoundNumber(CLng(MaxBarValue)))			' Round out the MaxBarValue to a pleasent display value
				' DrawScale is pixels per unit of value. A height of 300 with MaxRound 1500
				' gives 0.2, so a value of 1000 is drawn 200 px tall with Top at 100.
				DrawScale = GraphZone.Height / MaxRound								' Calculate the display ratio
			End If
		End If
	End Sub

	Private Sub CreateGraph()
		If GraphZone Is Nothing Then Exit Sub
		If Data Is Nothing Then Exit Sub
		If Me.IsDisposed Then Exit Sub
		Dim b As Bar, Value As Double, GroupNum As Integer, BarNum As Integer


		' Tweaking the Left Zone width according to the maxbarvalue
		Using g As Graphics = Me.CreateGraphics
			LeftZone.Width = CInt(g.MeasureString(IIf(DataIsMoney, "$", "") & Format(MaxRound, "#,###"), Font).Width + 5)
		End Using

		' GraphZone fills whatever LeftZone leaves, so sizes are recomputed after LeftZone's
		' width changes.
		UpdateSizes()
		' Disposing a bar also takes it out of GraphZone.
		If Not Bars Is Nothing Then
			For Each b In Bars
				b.Dispose()
			Next
		End If
		GraphZone.Controls.Clear()				 ' Clear out the population of all bars before displaying the new bars
		Bars = New BarCollection

		' Starting half a bar in centres each group's bars. With BarSize 25 a group covers
		' 12.5 to 87.5 of its 100, leaving half a gap on each side.
		Value = BarSize / 2.0 ' Initializes the value to start painting (otherwise, head will be chopped off)

		For GroupNum = 1 To NumGroups
			For BarNum = 1 To NumBarsInGroup
				b = New Bar
				' GetBar finds bars by this name. The "a" keeps group 1 bar 12 distinct from
				' group 11 bar 2.
				b.Name = CStr(GroupNum) & "a" & CStr(BarNum)
				b.Left = CInt(Value)
				b.Width = CInt(BarSize)
				If Grouping = GroupBy.Columns Then
					b.Top = CInt(GraphZone.Height - CellValue(BarNum, GroupNum) * DrawScale)
					b.Height = CInt(CellValue(BarNum, GroupNum) * DrawScale)
					b.Value = CellValue(BarNum, GroupNum)
					b.Row = BarNum
					b.Col = GroupNum
					b.Title = Data.ColHeader(BarNum)
					b.GroupName = Data.RowHeader(GroupNum)
				Else
					b.Top = CInt(GraphZone.Height - CellValue(GroupNum, BarNum) * DrawScale)
					b.Height = CInt(CellValue(GroupNum, BarNum) * DrawScale)
					b.Value = CellValue(GroupNum, BarNum)
					b.Row = GroupNum
					b.Col = BarNum
					b.Title = Data.RowHeader(BarNum)
					b.GroupName = Data.ColHeader(GroupNum)
				End If
				b.BorderStyle = BorderStyle.FixedSingle
				' Bars at the same position share a color across groups. The index wraps every
				' 16 bars, so bar 17 is red again.
				b.BackColor = Colors((BarNum - 1) Mod (Colors.Length - 1))

				RemoveHandler b.Click, AddressOf Bar_Click
				RemoveHandler b.Paint, AddressOf Bar_Paint
				RemoveHandler b.Resize, AddressOf Bar_Resize

				AddHandler b.Click, AddressOf Bar_Click
				AddHandler b.Paint, AddressOf Bar_Paint
				AddHandler b.Resize, AddressOf Bar_Resize
				AddHandler b.MouseMove, AddressOf Bar_MouseMove
				AddHandler b.MouseLeave, AddressOf Bar_MouseLeave

				' Saving the object for future manipulations
				Bars.Add(b)

				' Display the panel with the respective information
				GraphZone.Controls.Add(b)

				' Advance the X display by the size of one bar for easy display
				Value += BarSize
			Next
			' At the end of each group, advance by one more bar to make it look separate
			Value += BarSize
		Next

		GraphZone.Invalidate()
		LeftZone.Invalidate()
		BottomZone.Invalidate()

	End Sub

	''' <summary>
	''' Repositions existing bars after a resize without recreating them. Value, Title and
	''' GroupName keep what CreateGraph set.
	''' </summary>
	Private Sub UpdateGraph()
		If GraphZone Is Nothing Then Exit Sub
		If Data Is Nothing Then Exit Sub

		Dim b As Bar, Value As Double, GroupNum As Integer, BarNum As Integer

		UpdateSizes()

		Value = BarSize / 2 ' Initializes the value to start painting (otherwise, head will be chopped off)

		For GroupNum = 1 To NumGroups
			For BarNum = 1 To NumBarsInGroup
				b = GetBar(GroupNum, BarNum)
				If Not b Is Nothing Then
					b.Left = CInt(Value)
					b.Width = CInt(BarSize)
					If Grouping = GroupBy.Columns Then
						b.Top = CInt(GraphZone.Height - CellValue(BarNum, GroupNum) * DrawScale)
						b.Height = CInt(CellValue(BarNum, GroupNum) * DrawScale)
					Else
						b.Top = CInt(GraphZone.Height - CellValue(GroupNum, BarNum) * DrawScale)
						b.Height = CInt(CellValue(GroupNum, BarNum) * DrawScale)
					End If

					' Advance the X display by the size of one bar for easy display
					Value += BarSize
				End If
			Next
			' At the end of each group, advance by one more bar to make it look separate
			Value += BarSize
		Next
	End Sub

	''' <summary>
	''' Rounds up to a number whose second digit is 5 or 0 and which is always above Num; the
	''' axis division code relies on that shape. Examples: 1234 -&gt; 1500, 4600 -&gt; 5000,
	''' 7800 -&gt; 8000, 45 -&gt; 50, anything below 10 -&gt; 10.
	''' </summary>
	Private Function GetRoundNumber(ByVal Num As Long) As Long
		Dim NumStr As String, NumChar As Integer, Count As Integer, NumStr2 As Integer, Number As Long
		If Num < 10 Then Return 10
		NumStr = CStr(Num) : Count = NumStr.Length
		NumChar = CInt(NumStr.Substring(0, 1))							 ' Takes the first number
		NumStr2 = CInt(NumStr.Substring(1, 1))							 ' Takes the next (takes provision for the next number)
		If NumChar < 5 And NumStr2 < 5 Then
			Number = CLng(NumChar * 10 ^ (Count - 1))	 ' Set to towards lower half
			NumStr = CStr(Number) : NumStr = NumStr.Remove(1, 1) : NumStr = NumStr.Insert(1, "5")	' Set to five
			Number = CLng(NumStr)
		Else
			Number = CLng((NumChar + 1) * 10 ^ (Count - 1)) ' Set to upper half
		End If
		Return Number
	End Function

	Private Function GetMaxBarValue() As Single
		' -99999 marks that nothing has been seen and becomes 0 at the end. Non-numeric cells
		' are skipped, and Target counts as one more value.
		Dim temp As Single = -99999, i As Integer, j As Integer
		' Index 0 of both dimensions is never read as a value; values run from 1 to Num - 1,
		' matching NumGroups and NumBarsInGroup.
		For i = 1 To Data.NumRows - 1
			For j = 1 To Data.NumColumns - 1
				If IsNumeric(Data.Value(i, j)) Then
					If CDbl(Data.Value(i, j)) > temp Then temp = CSng(Data.Value(i, j))
				End If
			Next
		Next
		If Target > temp Then temp = Target
		If temp = -99999 Then temp = 0
		Return temp
	End Function

#Region "Events"

	Private Sub Bar_Click(ByVal sender As Object, ByVal e As EventArgs)
		Dim b As Bar, Args As New ClickEventArg
		b = CType(sender, Bar)
		Args.Value = b.Value
		Args.Row = b.Row
		Args.Col = b.Col
		Args.Name = b.Title
		Args.GroupName = b.GroupName
		onClickGraph(sender, Args)
	End Sub

	Private Sub Bar_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
		Dim b As Bar, Args As New ClickEventArg
		b = CType(sender, Bar)
		Args.Value = b.Value
		Args.Row = b.Row
		Args.Col = b.Col
		Args.Name = b.Title
		Args.GroupName = b.GroupName
		onMouseMoveBar(sender, Args)
	End Sub

	Private Sub Bar_MouseLeave(ByVal sender As Object, ByVal e As EventArgs)
		Dim b As Bar, Args As New ClickEventArg
		b = CType(sender, Bar)
		Args.Value = b.Value
		Args.Row = b.Row
		Args.Col = b.Col
		Args.Name = b.Title
		Args.GroupName = b.GroupName
		onMouseLeaveBar(sender, Args)
	End Sub

#End Region

#Region "Paint Routines"
	'___________________________________________________________________________________________________________
	'Number Line Painting Code
	'Number Lines can be divided up into 10s, 5s, or 1s (easily)
	Private Function GetNumLines() As Single
		Return Nothing
	End Function


	Private Sub GraphZone_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles GraphZone.Paint
		PaintGraphZone(e.Graphics, False)
	End Sub

	Private Sub PaintGraphZone(ByRef e As Graphics, ByVal IsPrint As Boolean)
		PaintGraphZone(e, 1, DrawScale, IsPrint)
		PaintBorder(e, 1, DrawScale, IsPrint)
	End Sub

	Private Sub PaintGraphZone(ByRef e As Graphics, ByVal XDrawScale As Single, ByVal DrawScale As Single, ByVal IsPrint As Boolean)
		Dim NumDivisions As Integer
		' The digit checks below read the second character of MaxRound, so it needs at least
		' two digits.
		If MaxRound <= 10 Then MaxRound = 10
		' The axis is split by MaxRound's second digit. 1500 gives 1500/5 = 300, first digit
		' 3, raised to 5 divisions of 300. 4500 gives 9 divisions of 500, 8000 gives 8
		' divisions of 1000, and 10 or 100 give first digit 1, so 10 divisions.
		If CStr(MaxRound).Substring(1, 1) <> "0" Then
			NumDivisions = CInt(CStr(MaxRound / 5).Substring(0, 1))
		Else
			NumDivisions = CInt(CStr(MaxRound / 10).Substring(0, 1))
		End If
		If NumDivisions = 1 Then NumDivisions = 10
		If NumDivisions < 5 Then NumDivisions = 5

		For i As Integer = 1 To NumDivisions
			If Not IsPrint Then
				' Screen painting uses the field Me.DrawScale; only printing uses the
				' DrawScale argument.
				e.DrawLine(Pens.Black, 0, CSng(MaxRound / NumDivisions * i) * Me.DrawScale, GraphZone.Width * XDrawScale, CSng(MaxRound / NumDivisions * i) * Me.DrawScale)
			Else
				' When printing, the origin is already shifted by LeftZone.Width and
				' GraphZone.Width * XDrawScale equals MaxWidth, so subtracting LeftZone.Width
				' keeps the lines within MaxWidth.
				e.DrawLine(Pens.Black, 0, CSng(MaxRound / NumDivisions * i) * DrawScale, GraphZone.Width * XDrawScale - LeftZone.Width, CSng(MaxRound / NumDivisions * i) * DrawScale)
			End If
		Next
		' We want to draw something else if the target is set
		If Me.Target <> 0 Then
			If Not IsPrint Then
				' Draw a target line (red) and a greater line (color mix of red and white) for a 3D feel
				Try
					' MaxRound * DrawScale is the plot height, so this is the target's
					' distance from the top in pixels. Any failure while drawing the line is
					' swallowed so the rest of the paint proceeds.
					Dim Dimension As Integer = CInt(MaxRound * Me.DrawScale - Me.Target * Me.DrawScale)
					Using RedPen As New Pen(Color.Red, 1.5), LightPen As New Pen(Color.FromArgb(255, 255, 150, 100), 1.5)
						e.DrawLine(RedPen, 0, Dimension, GraphZone.Width * XDrawScale, Dimension)
						e.DrawLine(LightPen, 0, Dimension + 1, GraphZone.Width * XDrawScale, Dimension + 1)
					End Using
				Catch
				End Try
			Else
				Try
					Dim Dimension As Integer = CInt(MaxRound * DrawScale - Me.Target * DrawScale)
					Using RedPen As New Pen(Color.Red, 1.5)
						e.DrawLine(RedPen, 0, Dimension, GraphZone.Width * XDrawScale - LeftZone.Width, Dimension)
					End Using
				Catch
				End Try
			End If
		End If

	End Sub

	Private Sub PaintBorder(ByRef e As Graphics, ByVal XDrawScale As Single, ByVal DrawScale As Single, ByVal IsPrint As Boolean)
		If Not IsPrint Then
			e.DrawRectangle(Pens.Black, New Rectangle(0, 0, CInt(e.VisibleClipBounds.Width - 1), CInt(e.VisibleClipBounds.Height - 1)))
		Else
			e.DrawRectangle(Pens.Black, New Rectangle(0, 0, CInt(GraphZone.Width * XDrawScale - LeftZone.Width), CInt(MaxRound * DrawScale)))
		End If
	End Sub

	Private Sub LeftZone_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles LeftZone.Paint
		PaintLeftZone(e.Graphics)
	End Sub

	Private Sub PaintLeftZone(ByRef e As Graphics) ' Draws the numberline for the left panel
		PaintLeftZone(e, DrawScale)
	End Sub

	Private Sub PaintLeftZone(ByRef e As Graphics, ByVal DrawScale As Single) ' Draws the numberline for the left panel
		Dim NumDivisions As Integer
		If Data Is Nothing Then Exit Sub
		' This must stay the same rule as in PaintGraphZone, or the labels drift away from the
		' grid lines.
		If CStr(MaxRound).Substring(1, 1) <> "0" Then
			NumDivisions = CInt(CStr(MaxRound / 5).Substring(0, 1))
		Else
			NumDivisions = CInt(CStr(MaxRound / 10).Substring(0, 1))
		End If
		If NumDivisions = 1 Then NumDivisions = 10
		If NumDivisions < 5 Then NumDivisions = 5
		Dim RoundDivision As Single, ChSize As SizeF
		RoundDivision = CSng(MaxRound / NumDivisions)
		For i As Integer = 1 To NumDivisions - 1
			ChSize = e.MeasureString(CStr(CInt(RoundDivision * i)), Font)
			' y grows downward, so the label at the i-th line from the top shows MaxRound
			' minus i divisions. With 1500 and 5 divisions the first line reads 1,200. The top
			' value and zero get no label.
			e.DrawString(IIf(DataIsMoney, "$", "") & Format(CInt(RoundDivision * (NumDivisions - i)), "#,###"), Font, Brushes.Black, 0, CInt(RoundDivision * i) * DrawScale - ChSize.Height / 2)
		Next
	End Sub

	Private Sub BottomZone_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles BottomZone.Paint
		PaintBottomZone(e.Graphics)
	End Sub

	Private Sub PaintBottomZone(ByVal e As Graphics)
		PaintBottomZone(e, 1, False)
	End Sub

	Private Sub PaintBottomZone(ByVal e As Graphics, ByVal DrawScale As Single, ByVal IsPrint As Boolean)
		If Data Is Nothing Then Exit Sub

		' Groups narrower than 5 px get no labels.
		If GroupSize < 5 Then Exit Sub

		If IsPrint Then
			' GroupSize is a field, and this value stays until UpdateSizes runs again. When
			' printing, the band is MaxWidth minus the axis width.
			GroupSize = (GraphZone.Width * DrawScale - LeftZone.Width) / NumGroups
		Else
			GroupSize = CSng(GraphZone.Width / NumGroups)
		End If

		Dim start As Single, sf As New StringFormat
		Dim str As String
		sf.Alignment = StringAlignment.Center
		For i As Integer = 1 To NumGroups
			If Grouping = GroupBy.Rows Then
				str = Data.ColHeader(i)
			Else
				str = Data.RowHeader(i)
			End If
			start = (i - 1) * GroupSize
			e.DrawString(str, Font, Brushes.Black, New RectangleF(start, 2, GroupSize, CSng(Me.Height)), sf)
		Next
	End Sub

	Private Sub Bar_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
		PaintBar(CType(sender, Bar), e.Graphics)
	End Sub

	Private Sub PaintBar(ByVal sender As Bar, ByVal e As Graphics)
		PaintBar(sender, e, 1, DrawScale)
	End Sub

	Private Sub PaintBar(ByVal sender As Bar, ByVal e As Graphics, ByVal XScale As Single, ByVal DrawScale As Single)
		If Data Is Nothing Then Exit Sub
		With sender
			If .Width <= 1 Then Exit Sub
			If .Height <= 1 Then Exit Sub
			Dim BrushesLeft, BrushesRight As LinearGradientBrush
			' Converts the on-screen height back to a value and then to the requested scale.
			' At 0.2 on screen a 200 px bar is 1000, which prints at 140/1500 as about 93 px.
			' The extra 0.5 px on the left half covers the seam between the halves.
			Dim LeftRec As New RectangleF(0, 0, CSng((.Width * XScale / 2) + 0.5), .Height / Me.DrawScale * DrawScale)
			Dim RightRec As New RectangleF(CSng(.Width * XScale / 2), 0, CSng(.Width * XScale / 2), .Height / Me.DrawScale * DrawScale)
			' Mirrored diagonal gradients, light to dark, give the bar its shaded look.
			BrushesLeft = New LinearGradientBrush(LeftRec, GetLightColor(.BackColor, 80), GetDarkColor(.BackColor, 60), LinearGradientMode.BackwardDiagonal)
			BrushesRight = New LinearGradientBrush(RightRec, GetLightColor(.BackColor, 80), GetDarkColor(.BackColor, 60), LinearGradientMode.ForwardDiagonal)
			e.FillRectangle(BrushesLeft, LeftRec)
			e.FillRectangle(BrushesRight, RightRec)
			BrushesLeft.Dispose()
			BrushesRight.Dispose()
		End With
	End Sub

	''' <summary>
	''' Subtracts d from each channel, clamped at 0; orange (255,165,0) with d = 60 becomes
	''' (195,105,0). The result is always opaque.
	''' </summary>
	Private Function GetDarkColor(ByVal c As Color, ByVal d As Byte) As Color
		Dim r, g, b As Byte
		If c.R > d Then r = CByte(c.R - d) Else r = 0
		If c.G > d Then g = CByte(c.G - d) Else g = 0
		If c.B > d Then b = CByte(c.B - d) Else b = 0
		Return Color.FromArgb(r, g, b)
	End Function

	''' <summary>
	''' Adds d to each channel, clamped at 255; orange with d = 80 becomes (255,245,80).
	''' </summary>
	Private Function GetLightColor(ByVal c As Color, ByVal d As Byte) As Color
		Dim r As Byte = 255, g As Byte = 255, b As Byte = 255
		If CInt(c.R) + d <= 255 Then r = CByte(CInt(c.R) + d) Else r = 255
		If CInt(c.G) + d <= 255 Then g = CByte(CInt(c.G) + d) Else g = 255
		If CInt(c.B) + d <= 255 Then b = CByte(CInt(c.B) + d) Else b = 255
		Return Color.FromArgb(r, g, b)
	End Function

#End Region

#Region "Misc Events"

	Private Sub BarGraphControl_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
		UpdateSizes()
		UpdateGraph()
	End Sub

	Private Sub GraphZone_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles GraphZone.Resize
		GraphZone.Invalidate()
		LeftZone.Invalidate()
		BottomZone.Invalidate()
	End Sub

	Private Sub Bar_Resize(ByVal sender As Object, ByVal e As System.EventArgs)
		CType(sender, Panel).Invalidate()
	End Sub

#Region "Printing Functions"
	''' <summary>
	''' Draws the axis, grid, bars, border and group labels into a 140 px band at the given
	''' position and returns the next Y.
	''' </summary>
	Public Overrides Function Print(ByRef e As System.Drawing.Printing.PrintPageEventArgs, ByRef g As Drawing.Graphics, ByRef XPrintPosition As Integer, ByRef YPrintPosition As Integer, ByVal MaxWidth As Integer) As Integer
		Dim XScale As Single, YScale As Single, DrawScale As Single
		' These widths are used as divisors below; a collapsed graph prints a notice instead.
		If Workspace.Width = 0 Or GraphZone.Width = 0 Or Workspace.Height = 0 Or GraphZone.Height = 0 Then
			g.DrawString("Cannot print a graph that is collapsed.  Make sure that the graph is visible in the dashboard.", Font, Brushes.Black, XPrintPosition, YPrintPosition)
			Return YPrintPosition + 10
		End If

		Dim b As Bar

		' The graph band is a fixed 140 px tall. If it does not fit above the bottom margin,
		' this asks for another page and returns the same Y so the caller prints it there.
		If YPrintPosition + 140 > e.MarginBounds.Bottom Then
			e.HasMorePages = True
			Return YPrintPosition
		End If

		' Maps MaxRound onto the 140 px band; 1500 gives about 0.093 px per unit.
		YScale = CSng(140 / MaxRound)

		g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
		g.TranslateTransform(XPrintPosition, YPrintPosition)

		PaintLeftZone(g, YScale)

		XScale = CSng(MaxWidth / Workspace.Width)
		DrawScale = CSng(MaxWidth / GraphZone.Width)
		g.TranslateTransform(LeftZone.Width, 0)
		PaintGraphZone(g, DrawScale, YScale, True)

		For Each b In GraphZone.Controls
			' Bar positions are in screen pixels. Left is scaled by XScale, and Top is turned
			' back into value units and rescaled like the bar height.
			g.TranslateTransform(b.Left * XScale, b.Top / Me.DrawScale * YScale)
			PaintBar(b, g, XScale, YScale)
			g.TranslateTransform(-b.Left * XScale, -b.Top / Me.DrawScale * YScale)
		Next

		PaintBorder(g, DrawScale, YScale, True)

		g.TranslateTransform(0, MaxRound * YScale + 2)
		PaintBottomZone(g, DrawScale, True)
		g.TranslateTransform(0, -MaxRound * YScale + 2)

		g.TranslateTransform(-GraphZone.Left * DrawScale, 0)

		g.TranslateTransform(-XPrintPosition, -YPrintPosition)

		' Clears any offset the translations above leave, so later printing starts from the
		' page origin.
		g.ResetTransform()

		Return YPrintPosition + 140
	End Function

#End Region

#End Region

End Class
