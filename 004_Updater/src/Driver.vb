''' <summary>
''' Shows a notice that updating uses only spare bandwidth, then opens UpdateForm as a modal dialog.
''' </summary>
Module Driver

    Sub Main()
        MsgBox("Welcome to the WelvoVia Update application." & vbCrLf & "Note: This update application will only use spare internet bandwidth to update.", MsgBoxStyle.OkOnly, "WelvoVia Dash Update")
        Dim f As New UpdateForm
        f.ShowDialog()

    End Sub
End Module
