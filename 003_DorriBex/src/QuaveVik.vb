' Finds and starts the dashboard assembly by reflection. It reads an install folder from the local
' machine registry and falls back to a fixed Program Files path when no file exists at the built
' path. It then loads the assembly, creates its driver type, wires that type's Quit event to this
' class's Quit, and calls LoadStandalone with the command-line arguments. It returns the created
' instance, or Nothing when neither path holds the file.
Imports Microsoft.Win32
Imports System.IO
Imports System.Reflection
Public Class QuaveVik
	Dim _applicationName As String = "WelvoVia Dash"
	Dim _applicationCompany As String = "WelvoVia Results"
	Dim _mainAssemblyFileRoot As String = "WelvoVia Dash"
	Dim _mainAssemblyFileExtension As String = "dll"
	Dim _mainAssemblyFileName As String = "WelvoViaDash.dll"
	Dim _mainAssemblyDefaultPathFileName As String = _
		"C:\Program Files\" & _applicationCompany & "\" & _applicationName & "\" & _mainAssemblyFileName
	Dim _mainAssemblyPathFileName As String = ""
	Dim _mainAssembly As Assembly
	Dim instance As Object

	Public Function Load(ByVal args() As String) As Object
		Try
			Dim reg As RegistryKey

			Dim targetDir As String = ""

			reg = Registry.LocalMachine.OpenSubKey("SOFTWARE\\ACT\\INSTALL", False)
			If Not reg Is Nothing Then
				targetDir = CType(reg.GetValue("TLDInstall"), String)
				reg.Close()
			End If
			' A missing key, or a blank or missing value, leaves the path empty; File.Exists
			' rejects it, so the default applies.
			If Trim(targetDir) <> "" Then
				' For example, D:\Apps becomes D:\Apps\WelvoViaDash.dll.
				_mainAssemblyPathFileName = targetDir & "\" & _mainAssemblyFileName
			End If

			If Not File.Exists(_mainAssemblyPathFileName) Then
				_mainAssemblyPathFileName = _mainAssemblyDefaultPathFileName
			End If
		Catch ex As Exception
			' A registry failure is only reported, and the path chosen so far still goes through
			' the file check below.
			MsgBox("An error occured while loading the dashboard.  " & _
				"The error is: " & ex.ToString)
		End Try

		If File.Exists(_mainAssemblyPathFileName) Then
			Dim mainType As System.Type

			Dim mainTypeName As String
			Dim mainMethod As System.Reflection.MethodInfo

			Try
				_mainAssembly = Assembly.LoadFrom(_mainAssemblyPathFileName)

				mainTypeName = "WelvoViaDash.Driver"

				mainType = _mainAssembly.GetType(mainTypeName, True)
				instance = Activator.CreateInstance(mainType)

				' CreateDelegate binds to the private Quit below by name, so its parameterless
				' signature must match the event's handler type, or binding throws into the Catch.
				mainType.GetEvent("Quit").AddEventHandler(instance, _
					System.Delegate.CreateDelegate(mainType.GetEvent("Quit").EventHandlerType, Me, "Quit"))

				mainMethod = mainType.GetMethod("LoadStandalone")
				mainMethod.Invoke(instance, New Object() {args})
				Return instance
			Catch ex As Exception
				MsgBox("An error occured while loading the dashboard.  " & _
					"The error is: " & ex.ToString)
				End
				Exit Function
			End Try
		End If
	End Function
	''' <summary>
	''' Application.Exit ends the message loop started in Driver.main, then End terminates the
	''' process.
	''' </summary>
	Private Sub Quit()
		Windows.Forms.Application.Exit()
		End
	End Sub

	Private Delegate Sub dQuit()
End Class
