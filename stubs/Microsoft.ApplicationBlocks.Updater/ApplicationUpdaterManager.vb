' Stand-in for the Updater Application Block (Microsoft.ApplicationBlocks.Updater), which no
' registry serves: only what 004_Updater calls, doing the real work from its input.
'
' The manifest is a plain XML file of this stand-in's own design, read from a file: or http: URL:
'
'   <manifests>
'     <manifest>
'       <application location="." />
'       <files base="files/">
'         <file source="WelvoViaDash.dll" version="2.1.0.0" />
'         <file source="ReleaseNotes.txt" date="2026-12-01" />
'       </files>
'     </manifest>
'   </manifests>
'
' location is the folder the files are activated into, relative to the application's folder; base
' is where the files are downloaded from, relative to the manifest's URL (the manifest's own folder
' when left out). A file's attributes besides source (a version, a date) are its Attributes.
Imports System.IO
Imports System.Xml
Imports Microsoft.ApplicationBlocks.Updater.Downloaders

Public Class ApplicationUpdaterManager

    Private Shared _tasks As UpdaterTask() = New UpdaterTask() {}
    Private ReadOnly _applicationId As String

    Public Event DownloadStarted(ByVal sender As Object, ByVal e As DownloadStartedEventArgs)
    Public Event DownloadProgress(ByVal sender As Object, ByVal e As DownloadProgressEventArgs)
    Public Event DownloadCompleted(ByVal sender As Object, ByVal e As ManifestEventArgs)
    Public Event ActivationCompleted(ByVal sender As Object, ByVal e As ActivationCompleteEventArgs)

    Private Sub New(ByVal applicationId As String)
        _applicationId = applicationId
    End Sub

    Public Shared Function GetUpdater(ByVal applicationId As String) As ApplicationUpdaterManager
        Return New ApplicationUpdaterManager(applicationId)
    End Function

    ''' <summary>
    ''' The tasks of the last download, one a manifest, in the manifests' order.
    ''' </summary>
    Public Shared Function GetTasks() As UpdaterTask()
        Return _tasks
    End Function

    Public Function CheckForUpdates(ByVal manifestLocation As Uri) As Manifest()
        Dim document As New XmlDocument()
        document.Load(manifestLocation.AbsoluteUri)
        Dim manifests As New List(Of Manifest)
        For Each element As XmlElement In document.SelectNodes("/manifests/manifest")
            manifests.Add(New Manifest(element, manifestLocation))
        Next
        Return manifests.ToArray()
    End Function

    ''' <summary>
    ''' Fetches every file of each manifest marked Apply into its task's DownloadFilesBase.
    ''' TimeSpan.MaxValue sets no limit; past any other, a TimeoutException stops the download.
    ''' </summary>
    Public Sub Download(ByVal manifests As Manifest(), ByVal timeout As TimeSpan)
        Dim deadline As DateTime = If(timeout = TimeSpan.MaxValue, DateTime.MaxValue, DateTime.Now + timeout)
        Dim tasks As New List(Of UpdaterTask)
        For Each manifest As Manifest In manifests
            If Not manifest.Apply Then Continue For
            Dim task As New UpdaterTask(manifest, Path.Combine(Path.GetTempPath(), _applicationId, CStr(tasks.Count)))
            tasks.Add(task)
            If Directory.Exists(task.DownloadFilesBase) Then Directory.Delete(task.DownloadFilesBase, True)
            Directory.CreateDirectory(task.DownloadFilesBase)
            RaiseEvent DownloadStarted(Me, New DownloadStartedEventArgs())
            Dim downloader As New FileDownloader(manifest.Files, deadline)
            AddHandler downloader.Progress, Sub(transferred, total) RaiseEvent DownloadProgress(Me, New DownloadProgressEventArgs(transferred, total))
            downloader.DownloadTo(task.DownloadFilesBase)
            RaiseEvent DownloadCompleted(Me, New ManifestEventArgs())
        Next
        _tasks = tasks.ToArray()
    End Sub

    ''' <summary>
    ''' Copies the downloaded files of each manifest marked Apply into its application's location.
    ''' </summary>
    Public Sub Activate(ByVal manifests As Manifest())
        For Each manifest As Manifest In manifests
            If Not manifest.Apply Then Continue For
            Dim task As UpdaterTask = Array.Find(_tasks, Function(t) t.Manifest Is manifest)
            Dim target As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, manifest.Application.Location))
            Directory.CreateDirectory(target)
            For Each file As FileManifest In manifest.Files
                System.IO.File.Copy(Path.Combine(task.DownloadFilesBase, file.Source), Path.Combine(target, file.Source), True)
            Next
            RaiseEvent ActivationCompleted(Me, New ActivationCompleteEventArgs())
        Next
    End Sub

End Class

''' <summary>
''' One manifest's download: where its files were put.
''' </summary>
Public Class UpdaterTask
    Public ReadOnly DownloadFilesBase As String
    Friend ReadOnly Manifest As Manifest

    Friend Sub New(ByVal manifest As Manifest, ByVal downloadFilesBase As String)
        Me.Manifest = manifest
        Me.DownloadFilesBase = downloadFilesBase
    End Sub
End Class
