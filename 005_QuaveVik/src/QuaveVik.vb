' Acts as a host plugin that finds a separately installed assembly and hands the host application
' to it. The constructor resolves the assembly path from a registry install directory, falling
' back to a fixed default. OnLoad then reads that path, loads the assembly by reflection, creates
' its driver type and invokes the driver's OnLoad with the host application.
Imports System
Imports System.IO
Imports Microsoft.Win32
Public Class QuaveVik
    Implements Act.UI.IPlugin
    Private _applicationName As String = "WelvoVia Dash"
    Private _applicationCompany As String = "WelvoVia Results"
    Private _mainAssemblyFileRoot As String = "WelvoVia Dash"
    Private _mainAssemblyFileExtension As String = "dll"
    Private _mainAssemblyFileName As String = "WelvoViaDash.dll"

    ''' <summary>
    ''' Field initializers run in declaration order, so the company, application and file name
    ''' fields must stay above this line.
    ''' </summary>
    Private _mainAssemblyDefaultPathFileName As String = "C:\Program Files\" + _applicationCompany + "\" + _applicationName + "\" + _mainAssemblyFileName
    Private _mainAssemblyPathFileName As String = ""

    Private _mainAssembly As System.Reflection.Assembly
    Private instance As Object
    Public Sub New()
        Try
            ' A missing key, or a blank or missing value, leaves the path empty, so the default
            ' path applies.
            Dim actreg As Microsoft.Win32.RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\\ACT\\INSTALL", False)
            Dim targetDir As String = ""
            If Not actreg Is Nothing Then
                targetDir = actreg.GetValue("TLDInstall")
                actreg.Close()
            End If
            ' Trim makes a whitespace-only value count as blank.
            If Trim(targetDir) <> "" Then
                _mainAssemblyPathFileName = targetDir + "\" + _mainAssemblyFileName
            End If
            ' An empty path also fails File.Exists, so the default applies both when there is no
            ' install directory and when no file exists there.
            If Not System.IO.File.Exists(_mainAssemblyPathFileName) Then _mainAssemblyPathFileName = _mainAssemblyDefaultPathFileName
        Catch exc As Exception
            MsgBox("An error occured while loading the dashboard.  The error is: " & exc.ToString())
        End Try
    End Sub
    Private Sub LoadPlugin(ByVal actApp As Act.UI.ActApplication)
        ' When neither path holds the file, loading is silently skipped.
        If System.IO.File.Exists(_mainAssemblyPathFileName) Then
            Try
                _mainAssembly = System.Reflection.Assembly.LoadFrom(_mainAssemblyPathFileName)
                Dim strTypeName As String = "WelvoViaDash.Driver"
                ' The True argument makes a missing type throw, so the catch below reports it.
                Dim typeOfObject As Type = _mainAssembly.GetType(strTypeName, True)
                instance = Activator.CreateInstance(typeOfObject)
                ' If there is no public OnLoad, this returns Nothing, and Invoke then throws into
                ' the same catch.
                Dim onLoadMethod As System.Reflection.MethodInfo = typeOfObject.GetMethod("OnLoad")
                onLoadMethod.Invoke(instance, New Object() {actApp})
            Catch exc As Exception
                MsgBox("An error occured while loading the dashboard.  The error is: " & exc.ToString())
            End Try
        End If
    End Sub
    Public Sub OnLoad(ByVal actApp As Act.UI.ActApplication) Implements Act.UI.IPlugin.OnLoad
        Try
            Call LoadPlugin(actApp)
        Catch exc As Exception
            MsgBox("A major error occured loading the WelvoVia Dash." & vbCrLf & exc.ToString())
        End Try
    End Sub
    ''' <summary>
    ''' The driver created during loading is never told about unloading.
    ''' </summary>
    Public Sub OnUnLoad() Implements Act.UI.IPlugin.OnUnLoad
    End Sub
End Class
