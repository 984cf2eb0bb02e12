Public Class Driver
	<STAThread()> _
	Public Shared Sub main(ByVal args() As String)
		Dim TLDBoot As New QuaveVik
		Dim dash As Object = TLDBoot.Load(args)
		' With no dashboard found there is no window and no Quit to end the loop, so the launcher
		' ends here.
		If dash Is Nothing Then Exit Sub
		' Runs with no form; the loop lasts until Quit calls Application.Exit.
		System.Windows.Forms.Application.Run()
	End Sub

	Private Shared Sub Dashboard_Quit()
		System.Windows.Forms.Application.Exit()
		End
	End Sub
End Class
