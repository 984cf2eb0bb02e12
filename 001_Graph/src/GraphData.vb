' Stores a table as a list of ArrayList rows: row 0 holds the column labels, cell 0 of each row
' holds its row label, and values sit from row 1 and column 1 up. Value reads only value cells,
' the header properties read and write the label cells, and the totals sum through Value. Option
' Strict Off lets Object cells and the literal 0 convert to String on return.
Option Explicit On
Option Strict Off
Public Class GraphData
    Private _Rows As New ArrayList()
    ''' <summary>
    ''' Counts the label cell too: GraphData(3) gives two value columns.
    ''' </summary>
    Private _NumColumns As Long

    Public Sub New(ByVal NumColumns As Long)
        _NumColumns = NumColumns
        ' Creates header row 0, so NumRows is at least 1 and data rows start at 1.
        AddRow()
    End Sub

    Public ReadOnly Property NumColumns() As Long
        Get
            Return _NumColumns
        End Get
    End Property
    Public ReadOnly Property NumRows() As Long
        Get
            Return _Rows.Count
        End Get
    End Property

    ''' <summary>
    ''' Adds cells 1 to NumColumns-1 of row Index, each cut to Single precision; Index 0 throws, and
    ''' non-numeric text fails the CSng conversion.
    ''' </summary>
    Public Function GetColumnTotals(ByVal Index As Integer) As Double
        Dim tempTotal As Double = 0
        Dim i As Integer

        For i = 1 To NumColumns - 1
            tempTotal = tempTotal + CSng(Value(Index, i))
        Next i
        Return tempTotal
    End Function

    ''' <summary>
    ''' Adds column Index over rows 1 to NumRows-1; Index 0 throws because Value refuses the label
    ''' column.
    ''' </summary>
    Public Function GetRowTotals(ByVal Index As Integer) As Double
        Dim tempTotal As Double = 0
        Dim i As Integer

        For i = 1 To NumRows - 1
            tempTotal = tempTotal + CSng(Value(i, Index))
        Next i
        Return tempTotal
    End Function

    Default Public ReadOnly Property Row(ByVal Index As Long) As ArrayList
        Get
            ' Only the upper bound is tested; a negative Index reaches ArrayList.Item, which
            ' throws its own exception. The returned list is the stored row itself.
            If Index < _Rows.Count Then
                Return _Rows.Item(CInt(Index))
            Else
                Throw New ArgumentException("Index Outside of bounds of array", "Index = " & CStr(Index))
            End If
        End Get
    End Property

    Public Function AddRow() As ArrayList
        Dim RowIndex As Long
        ' ArrayList.Add returns the new row's index, held in RowIndex. Cell 0 starts as an empty
        ' label and the value cells start as Integer 0.
        RowIndex = _Rows.Add(New ArrayList(CInt(NumColumns)))
        Row(RowIndex).Add("")

        ' Fills the row to NumColumns cells: with 3 columns the row is "", 0, 0.
        For y As Long = 1 To NumColumns - 1
            Row(RowIndex).Add(0)
        Next

        Return Row(RowIndex)
    End Function

    Public Property RowHeader(ByVal ColIndex As Long) As String
        Get
            ' ColIndex 0 reaches the corner cell, the same one ColHeader(0) uses.
            If ColIndex < NumColumns Then
                Return Row(0)(CInt(ColIndex))
            Else
                Throw New ArgumentException("Index Outside of bounds of array", "ColIndex = " & CStr(ColIndex))
            End If
        End Get
        Set(ByVal value As String)
            If ColIndex < NumColumns Then
                Row(0).Item(CInt(ColIndex)) = value
            Else
                Throw New ArgumentException("Index Outside of bounds of array", "ColIndex = " & CStr(ColIndex))
            End If
        End Set
    End Property

    Public Property ColHeader(ByVal RowIndex As Long) As String
        Get
            If RowIndex < NumRows Then
                Return Row(RowIndex).Item(0)
            Else
                Throw New ArgumentException("Index Outside of bounds of array", "RowIndex = " & CStr(RowIndex))
            End If
        End Get
        Set(ByVal value As String)
            If RowIndex < NumRows Then
                Row(RowIndex).Item(0) = value
            Else
                Throw New ArgumentException("Index Outside of bounds of array", "RowIndex = " & CStr(RowIndex))
            End If
        End Set
    End Property

    Public Property Value(ByVal RowIndex As Long, ByVal ColIndex As Long) As String
        Get
            If RowIndex < _Rows.Count Then
                If ColIndex < Row(RowIndex).Count Then
                    If RowIndex > 0 Then
                        If ColIndex > 0 Then
                            ' An Integer 0 from AddRow reads as "0", as does an empty string;
                            ' other values come back in their String form.
                            If CStr(Row(RowIndex).Item(CInt(ColIndex))) <> "" Then
                                Return Row(RowIndex).Item(CInt(ColIndex))
                            Else
                                Return 0
                            End If
                        Else
                            Throw New ArgumentException("Cannot get value of row header using this method")
                        End If
                    Else
                        If ColIndex > 0 Then
                            Throw New ArgumentException("Cannot get value of col header using this method")
                        Else
                            ' Cell (0,0) is neither header nor value, so it reads as 0.
                            Return 0
                        End If
                    End If
                Else
                    Throw New ArgumentException("Index Outside of bounds of array", "ColIndex = " & CStr(ColIndex))
                End If
            Else
                Throw New ArgumentException("Index Outside of bounds of array", "RowIndex = " & CStr(RowIndex))
            End If
        End Get
        Set(ByVal Data As String)
            ' The setter skips the header checks, so it can overwrite label cells too, and it
            ' stores each value as String.
            If RowIndex < _Rows.Count Then
                If ColIndex < Row(RowIndex).Count Then
                    Row(RowIndex).Item(CInt(ColIndex)) = Data
                Else
                    Throw New ArgumentException("Index Outside of bounds of array", "ColIndex = " & CStr(ColIndex))
                End If
            Else
                Throw New ArgumentException("Index Outside of bounds of array", "RowIndex = " & CStr(RowIndex))
            End If
        End Set

    End Property
End Class
