Imports System.IO
Imports System.Reflection
Imports System.Threading

''' <summary>
''' Serves a manifest and its files from the folder that App.config's UpdateURL names; the
''' application's location is another folder beside it. The form's work ends on worker threads:
''' Mono refuses a control touched from one only while CheckForIllegalCrossThreadCalls is set.
''' </summary>
Public Class UpdaterTests
    Implements IDisposable

    ''' <summary>
    ''' A fixed folder, the one the class summary says App.config's UpdateURL names; Dispose deletes
    ''' it with everything in it.
    ''' </summary>
    Private ReadOnly _folder As String = "/tmp/welvovia-updater-tests"
    Private ReadOnly _app As String = Path.Combine(_folder, "app")
    Private ReadOnly _served As String = Path.Combine(_folder, "served")
    Private ReadOnly _entries As New List(Of String)
    ''' <summary>
    ''' Field initializers run before the constructor body sets the flag, so this keeps the value
    ''' Dispose puts back.
    ''' </summary>
    Private ReadOnly _checkedBefore As Boolean = Control.CheckForIllegalCrossThreadCalls

    Public Sub New()
        Directory.CreateDirectory(_app)
        Directory.CreateDirectory(_served)
        ' With the flag set, a control touched from a worker thread throws on Mono, so such a call
        ' fails the test.
        Control.CheckForIllegalCrossThreadCalls = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Control.CheckForIllegalCrossThreadCalls = _checkedBefore
        Directory.Delete(_folder, True)
    End Sub

    ''' <summary>
    ''' Serves a file with the given bytes and its manifest attribute, such as version="2.0".
    ''' </summary>
    Private Sub Serve(ByVal name As String, ByVal content As Byte(), ByVal attribute As String)
        ' The files base "served/" resolves against manifest.xml in _folder, so served files go in
        ' the served folder.
        File.WriteAllBytes(Path.Combine(_served, name), content)
        _entries.Add(String.Format("<file source=""{0}"" {1} />", name, attribute))
        ' The manifest is rewritten in full from _entries on each call. It lists every file served
        ' so far, repeats included, with the absolute _app folder as the application location.
        File.WriteAllText(Path.Combine(_folder, "manifest.xml"), String.Format(
            "<manifests><manifest><application location=""{0}"" /><files base=""served/"">{1}</files></manifest></manifests>",
            _app, String.Concat(_entries)))
    End Sub

    Private Sub PlaceLocally(ByVal name As String, ByVal written As Date)
        File.WriteAllText(Path.Combine(_app, name), "local")
        ' A served date is compared against this write time.
        File.SetLastWriteTime(Path.Combine(_app, name), written)
    End Sub

    Private Shared Function Sources(ByVal updater As Updater.Updater) As String()
        Return updater.manifests.SelectMany(Function(m) m.Files).Select(Function(f) f.Source).ToArray()
    End Function

    Private Shared Sub WaitFor(ByVal condition As Func(Of Boolean))
        Dim deadline As Date = Date.Now.AddSeconds(20)
        ' Pumps messages so the form's handlers can run on this thread. After 20 seconds it stops
        ' quietly and leaves the asserts to fail.
        Do Until condition() OrElse Date.Now > deadline
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
    End Sub

    <Fact>
    Public Sub UpdateFormOpensWithItsTextsAndIcon()
        Using form As New Updater.UpdateForm()
            form.Show()

            Assert.StartsWith("Welcome to the WelvoVia Dash Update utility.", form.Controls("lblWelcome").Text)
            Assert.StartsWith("Warning:  ACT! MUST be closed", form.Controls("lblWarning").Text)
            Assert.NotNull(form.Icon)
            Assert.False(form.Controls("btnUpdate").Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub DownloadingWindowOpens()
        Using window As New Updater.Form1()
            window.Show()

            Assert.Equal("Downloading", window.Text)
            Assert.Equal("0%", window.Controls("lblProgress").Text)
        End Using
    End Sub

    <Fact>
    Public Sub CheckForUpdatesFindsANewFileAndEnablesUpdate()
        Serve("WelvoViaDash.dll", {1, 2, 3}, "version=""2.0.0.0""")
        Using form As New Updater.UpdateForm()
            form.Show()

            CType(form.Controls("btnCheckForUpdates"), Button).PerformClick()
            ' The check button being enabled again marks the end of the check.
            WaitFor(Function() form.Controls("btnCheckForUpdates").Enabled)

            Assert.True(form.Controls("btnUpdate").Enabled)
            Assert.StartsWith("Updates are available.", form.Controls("lblStatus").Text)
        End Using
    End Sub

    <Fact>
    Public Sub IsUpdateAvailableDropsWhatIsCurrentAndKeepsWhatIsOlder()
        Dim library As String = GetType(Graph.GraphData).Assembly.Location
        Dim localVersion As String = FileVersionInfo.GetVersionInfo(library).ProductVersion
        File.Copy(library, Path.Combine(_app, "Current.dll"))
        ' Mono's mscorlib is 4.6.57.0: behind 10.0.0.0, though "4" sorts after "1" as text.
        File.Copy(GetType(Object).Assembly.Location, Path.Combine(_app, "Behind.dll"))
        PlaceLocally("newer.txt", New Date(2005, 1, 1))
        PlaceLocally("older.txt", New Date(2001, 1, 1))
        Serve("Current.dll", {1}, "version=""" & localVersion & """")
        Serve("Behind.dll", {1}, "version=""10.0.0.0""")
        Serve("newer.txt", {1}, "date=""2002-01-01""")
        Serve("older.txt", {1}, "date=""2002-01-01""")
        Dim updater As New Updater.Updater()

        Assert.True(updater.IsUpdateAvailable())
        Assert.Equal({"Behind.dll", "older.txt"}, Sources(updater))

        ' An older unversioned file alone is an update as well.
        File.Copy(library, Path.Combine(_app, "Behind.dll"), True)
        ' _entries held Current, Behind, newer and older. After RemoveAt(1) and a second Serve of
        ' Current.dll, the manifest lists Current.dll twice plus newer.txt and older.txt, so only
        ' older.txt remains an update.
        _entries.RemoveAt(1)
        Serve("Current.dll", {1}, "version=""" & localVersion & """")
        Assert.True(updater.IsUpdateAvailable())
        Assert.Equal({"older.txt"}, Sources(updater))
    End Sub

    <Fact>
    Public Sub ReleaseNotesAloneAreNoUpdateAndHideNone()
        ' ReleaseNotes.txt is older locally than served, yet alone it counts as no update. It
        ' still stays in the manifests, and a versioned WelvoViaDash.dll served beside it does
        ' make an update.
        PlaceLocally("ReleaseNotes.txt", New Date(2001, 1, 1))
        Serve("ReleaseNotes.txt", {1}, "date=""2002-01-01""")
        Dim updater As New Updater.Updater()

        Assert.False(updater.IsUpdateAvailable())
        Assert.Equal({"ReleaseNotes.txt"}, Sources(updater))

        Serve("WelvoViaDash.dll", {1}, "version=""2.0.0.0""")
        Assert.True(updater.IsUpdateAvailable())
    End Sub

    <Fact>
    Public Sub PerformUpdateDownloadsWithProgressAndPlacesTheFiles()
        Dim content(99999) As Byte
        Call New Random(7).NextBytes(content)
        Serve("WelvoViaDash.dll", content, "version=""2.0.0.0""")
        Serve("Reports.dat", {4, 5, 6}, "date=""2002-01-01""")
        Using form As New Updater.UpdateForm()
            form.Show()
            ' The form's own Updater, run off the UI thread as Update runs it, less the closing box.
            Dim updater As Updater.Updater = CType(GetType(Updater.UpdateForm).GetProperty("Updater", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), Updater.Updater)
            Dim progress As New List(Of Long)
            ' Integer percent of the two files' 100003 bytes. A first read of at most 8192 bytes
            ' gives at most 8; the last read gives 100.
            AddHandler updater.DownloadProgress, Sub(sender, e) progress.Add(CType(e, Microsoft.ApplicationBlocks.Updater.BaseDownloadProgressEventArgs).BytesTransferred * 100 \ CType(e, Microsoft.ApplicationBlocks.Updater.BaseDownloadProgressEventArgs).BytesTotal)
            Assert.True(updater.IsUpdateAvailable())

            ' Runs on a worker thread while WaitFor keeps the UI thread pumping.
            Dim update As Task(Of Boolean) = Task.Run(Function() updater.PerformUpdate())
            WaitFor(Function() update.IsCompleted)

            Assert.True(update.Result)
            Assert.Equal(content, File.ReadAllBytes(Path.Combine(_app, "WelvoViaDash.dll")))
            Assert.Equal(New Byte() {4, 5, 6}, File.ReadAllBytes(Path.Combine(_app, "Reports.dat")))
            Assert.True(progress.Count > 2)
            Assert.Equal(100, progress.Last())
            Assert.True(progress.First() < 100)
            ' The form's own bar and label are fed by the same downloads and must also reach 100.
            Assert.Equal(100, CType(form.Controls("pbUpdate"), ProgressBar).Value)
            Assert.Equal("100%", form.Controls("lblProgress").Text)
        End Using
    End Sub

End Class
