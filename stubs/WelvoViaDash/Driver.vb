' Stand-in for the WelvoVia Dash assembly (WelvoViaDash.dll), which is not in this repository: only
' what the launcher (003_DorriBex) and the ACT! plug-in (005_QuaveVik) call, found by reflection.
' Each entry opens one plain window that shows what it was given.

''' <summary>
''' The dashboard's entry class.
''' </summary>
Public Class Driver

    ''' <summary>
    ''' Raised when the standalone window closes; the launcher ends the program on it.
    ''' </summary>
    Public Event Quit()

    Public Sub LoadStandalone(ByVal args() As String)
        Dim window As Form = OpenWindow("Standalone, arguments: " & String.Join(" ", args))
        AddHandler window.FormClosed, Sub() RaiseEvent Quit()
    End Sub

    Public Sub OnLoad(ByVal actApp As Act.UI.ActApplication)
        OpenWindow("Running inside ACT! (" & actApp.GetType().FullName & ")")
    End Sub

    Private Function OpenWindow(ByVal given As String) As Form
        Dim window As New Form With {.Text = "WelvoVia Dash", .Width = 480, .Height = 160}
        window.Controls.Add(New Label With {.Name = "lblGiven", .Text = given, .Dock = DockStyle.Fill})
        window.Show()
        Return window
    End Function

End Class
