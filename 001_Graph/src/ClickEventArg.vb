''' <summary>
''' Event data for a graph cell: its name, value, row, column and group.
''' </summary>
Public Class ClickEventArg
    Inherits System.EventArgs

    Public Name As String
    Public Value As Object
    Public Row As Integer
    Public Col As Integer
    Public GroupName As String

End Class
