Imports System.IO
Imports Microsoft.Win32

''' <summary>
''' The launcher (003_DorriBex) and the ACT! plug-in (005_QuaveVik) load the dashboard from the
''' folder that HKLM\SOFTWARE\ACT\INSTALL value TLDInstall names: here the test's own folder, which
''' holds the WelvoViaDash.dll stand-in. The dashboard's windows stay open: closing the standalone
''' one would end the process.
''' </summary>
Public Class DashboardLoadTests
    Implements IDisposable

    Private Const InstallKey As String = "SOFTWARE\ACT\INSTALL"
    Private ReadOnly _key As RegistryKey = Registry.LocalMachine.CreateSubKey(InstallKey)
    Private ReadOnly _before As Object = _key.GetValue("TLDInstall")
    Private ReadOnly _dashboard As String = GetType(WelvoViaDash.Driver).Assembly.Location
    Private ReadOnly _workingDirectory As String = Directory.GetCurrentDirectory()
    Private ReadOnly _folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(_folder)
        SetInstallFolder(Path.GetDirectoryName(_dashboard))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.SetCurrentDirectory(_workingDirectory)
        Directory.Delete(_folder, True)
        ' A test may have deleted the key, so it is opened afresh.
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey(InstallKey)
            If _before Is Nothing Then key.DeleteValue("TLDInstall", False) Else key.SetValue("TLDInstall", _before)
        End Using
        _key.Dispose()
    End Sub

    Private Sub SetInstallFolder(ByVal folder As String)
        _key.SetValue("TLDInstall", folder)
        ' Mono writes the value out on Flush; the code under test opens the key afresh.
        _key.Flush()
    End Sub

    Private Shared Function DashboardWindowsShowing(ByVal given As String) As Integer
        Return Application.OpenForms.Cast(Of Form)().Count(Function(f) f.Text = "WelvoVia Dash" AndAlso f.Visible AndAlso f.Controls("lblGiven").Text.Contains(given))
    End Function

    <Fact>
    Public Sub LauncherLoadsTheDashboardStandaloneWithTheArguments()
        Dim launcher As New DorriBex.QuaveVik()

        Dim dash As Object = launcher.Load({"-report", "sales"})

        Assert.IsType(Of WelvoViaDash.Driver)(dash)
        Assert.Equal(1, DashboardWindowsShowing("-report sales"))
    End Sub

    <Fact>
    Public Sub PluginCreatedAsActDoesOpensTheDashboardInsideAct()
        Dim pluginType As Type = GetType(QuaveVik.QuaveVik).Assembly.GetTypes().Single(Function(t) GetType(Act.UI.IPlugin).IsAssignableFrom(t))
        Dim plugin As Act.UI.IPlugin = CType(Activator.CreateInstance(pluginType), Act.UI.IPlugin)
        Dim insideAct As Integer = DashboardWindowsShowing("inside ACT!")

        plugin.OnLoad(New Act.UI.ActApplication())
        plugin.OnUnLoad()

        Assert.Equal(insideAct + 1, DashboardWindowsShowing("inside ACT!"))
    End Sub

    ''' <summary>
    ''' Without the install key both take the default path, on Linux a file of that literal name in
    ''' the working directory. MONO_IOMAP finds that name but writes its "\" as folders, so cp writes it.
    ''' </summary>
    <Fact>
    Public Sub WithoutTheInstallKeyLauncherAndPluginLoadTheDashboardFromTheDefaultPath()
        Process.Start(New ProcessStartInfo("cp", """" & _dashboard & """ ""C:\Program Files\WelvoVia Results\WelvoVia Dash\WelvoViaDash.dll""") With {.UseShellExecute = False, .WorkingDirectory = _folder}).WaitForExit()
        Directory.SetCurrentDirectory(_folder)
        Registry.LocalMachine.DeleteSubKeyTree(InstallKey)
        Dim insideAct As Integer = DashboardWindowsShowing("inside ACT!")

        Dim dash As Object = New DorriBex.QuaveVik().Load({"-from", "default"})
        Dim plugin As New QuaveVik.QuaveVik()
        plugin.OnLoad(New Act.UI.ActApplication())

        Assert.NotNull(dash)
        Assert.Equal(1, DashboardWindowsShowing("-from default"))
        Assert.Equal(insideAct + 1, DashboardWindowsShowing("inside ACT!"))
    End Sub

    <Fact>
    Public Sub LauncherEndsWhenNoDashboardIsFound()
        SetInstallFolder(_folder)

        Using launcher As Process = Process.Start(New ProcessStartInfo("mono", """" & GetType(DorriBex.Driver).Assembly.Location & """") With {.UseShellExecute = False, .WorkingDirectory = _folder})
            Dim ended As Boolean = launcher.WaitForExit(20000)
            If Not ended Then launcher.Kill()

            Assert.True(ended)
        End Using
    End Sub

End Class
