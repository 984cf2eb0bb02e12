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

    Private ReadOnly _key As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\ACT\INSTALL")
    Private ReadOnly _before As Object = _key.GetValue("TLDInstall")

    Public Sub New()
        _key.SetValue("TLDInstall", Path.GetDirectoryName(GetType(WelvoViaDash.Driver).Assembly.Location))
        ' Mono writes the value out on Flush; the code under test opens the key afresh.
        _key.Flush()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If _before Is Nothing Then _key.DeleteValue("TLDInstall") Else _key.SetValue("TLDInstall", _before)
        _key.Dispose()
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

        plugin.OnLoad(New Act.UI.ActApplication())
        plugin.OnUnLoad()

        Assert.Equal(1, DashboardWindowsShowing("inside ACT!"))
    End Sub

End Class
