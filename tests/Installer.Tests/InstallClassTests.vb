Imports System.IO

Public Class InstallClassTests
    Implements IDisposable

    ''' <summary>
    ''' On a non-Windows host this path has no root, so file calls resolve it under the current
    ''' directory that New sets.
    ''' </summary>
    Private Const SavesPath As String = "C:\Program Files\WelvoVia Results\WelvoVia Dash\DashSaves"
    ''' <summary>
    ''' Field initializers run before the constructor body, so this holds the directory from before
    ''' the switch, and Dispose can restore it.
    ''' </summary>
    Private ReadOnly _workingDirectory As String = Directory.GetCurrentDirectory()
    Private ReadOnly _folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(_folder)
        ' Makes relative paths, such as the saves folder and the copied Installer.dll, land inside
        ' the temporary folder.
        Directory.SetCurrentDirectory(_folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Restores the directory first, so later code does not run inside a deleted folder.
        Directory.SetCurrentDirectory(_workingDirectory)
        Directory.Delete(_folder, True)
    End Sub

    ''' <summary>
    ''' Sets both creation and write times to the given date, so the installer sees that date
    ''' whichever stamp it reads.
    ''' </summary>
    Private Shared Sub Save(ByVal name As String, ByVal created As Date)
        File.WriteAllText(Path.Combine(SavesPath, name), name)
        File.SetCreationTime(Path.Combine(SavesPath, name), created)
        File.SetLastWriteTime(Path.Combine(SavesPath, name), created)
    End Sub

    Private Shared Sub RunInstall()
        Dim installer As New Installer.InstallClass()
        installer.Install(New Hashtable())
    End Sub

    <Fact>
    Public Sub InstallUtilMovesOnlySavesCreatedBeforeTheCutoffIntoOld()
        Directory.CreateDirectory(SavesPath)
        Save("old.sav", New Date(2005, 1, 1))
        ' Created exactly on 2006-04-20, this file must stay, so the cutoff comparison is strict.
        Save("cutoff.sav", New Date(2006, 4, 20))
        ' Copied beside the working directory so the relative path given to installutil resolves.
        File.Copy(GetType(Installer.InstallClass).Assembly.Location, "Installer.dll")

        ' As the README runs it: Mono's installutil, given a relative path.
        Dim host As Process = Process.Start(New ProcessStartInfo("mono", "/usr/lib/mono/4.5/installutil.exe Installer.dll") With {.UseShellExecute = False, .WorkingDirectory = _folder})
        host.WaitForExit()
        Assert.Equal(0, host.ExitCode)

        Assert.True(File.Exists(SavesPath & "\Old\old.sav"))
        Assert.False(File.Exists(Path.Combine(SavesPath, "old.sav")))
        Assert.True(File.Exists(Path.Combine(SavesPath, "cutoff.sav")))
        Assert.False(File.Exists(SavesPath & "\Old\cutoff.sav"))
    End Sub

    <Fact>
    Public Sub InstallWithoutSavesFolderMovesNothing()
        RunInstall()

        ' Nothing may be created, not even an Old folder.
        Assert.Empty(Directory.GetFileSystemEntries(_folder))
    End Sub

    <Fact>
    Public Sub InstallGoesOnPastAFileThatCannotMove()
        Directory.CreateDirectory(SavesPath)
        Save("a.sav", New Date(2005, 1, 1))
        Save("b.sav", New Date(2005, 1, 1))
        ' Old already holds an a.sav, so moving that one fails.
        Directory.CreateDirectory(SavesPath & "\Old")
        File.WriteAllText(SavesPath & "\Old\a.sav", "earlier")

        RunInstall()

        Assert.True(File.Exists(Path.Combine(SavesPath, "a.sav")))
        Assert.Equal("earlier", File.ReadAllText(SavesPath & "\Old\a.sav"))
        ' b.sav still moves after a.sav fails, so the loop goes on past errors.
        Assert.True(File.Exists(SavesPath & "\Old\b.sav"))
    End Sub

End Class
