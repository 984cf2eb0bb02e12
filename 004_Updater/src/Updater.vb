Imports Microsoft.ApplicationBlocks.Updater
Imports Microsoft.ApplicationBlocks.Updater.Downloaders
Imports System.Threading
Imports System.IO
Imports System.Diagnostics

Public Class Updater

    Friend WithEvents updaterManager As ApplicationUpdaterManager
    Public manifests() As Manifest

    ''' <summary>
    ''' Checks the manifest source and removes from each manifest the files already current
    ''' locally, leaving in `manifests` only what PerformUpdate should fetch. On any exception
    ''' it shows the message and returns False.
    ''' </summary>
    Function IsUpdateAvailable() As Boolean
        Try

            updaterManager = ApplicationUpdaterManager.GetUpdater("{215E1AD7-9ABA-432f-A952-24BABA556850}")

            ' A missing UpdateURL setting makes New Uri throw, which ends in the catch below.
            Dim manifestSource As String = System.Configuration.ConfigurationSettings.AppSettings("UpdateURL")
            manifests = updaterManager.CheckForUpdates(New Uri(manifestSource))
            Dim appManifest As Manifest
            Dim fileEntry As FileManifest
            Dim n As Integer = 0
            Dim updateCount As Integer = 0
            If manifests.Length > 0 Then

                For Each appManifest In manifests
                    If (appManifest.Files.Count > 0) Then
                        n = 0
                        Dim i As Integer = 0
                        For i = 0 To appManifest.Files.Count - 1
                            Dim localFile As String
                            ' n, not i, indexes the list: after a Remove the next entry shifts
                            ' into the same slot, so n is decremented to read it next, while i
                            ' still runs the original count.
                            fileEntry = appManifest.Files(n)
                            Dim location As String = appManifest.Application.Location
                            ' A relative manifest location, such as ".", is taken from the
                            ' executable's folder.
                            location = Path.Combine(Path.GetDirectoryName(System.Windows.Forms.Application.ExecutablePath), location)
                            localFile = location + "\" + fileEntry.Source
                            If (File.Exists(localFile)) Then
                                Dim productVersion As String = Diagnostics.FileVersionInfo.GetVersionInfo(localFile).ProductVersion
                                If productVersion <> "" Then
                                    ' The first attribute is compared with the local product
                                    ' version, as version numbers where both are, else as text;
                                    ' a local file at or above it is dropped from the download.
                                    Dim localVersion As Version = Nothing, listedVersion As Version = Nothing
                                    Dim isCurrent As Boolean = productVersion >= fileEntry.Attributes(0).Value
                                    If Version.TryParse(productVersion, localVersion) AndAlso Version.TryParse(fileEntry.Attributes(0).Value, listedVersion) Then isCurrent = localVersion >= listedVersion
                                    If isCurrent Then
                                        appManifest.Files.Remove(fileEntry)
                                        n -= 1
                                    Else
                                        updateCount = updateCount + 1
                                    End If
                                Else
                                    ' Without a product version, the write time is compared
                                    ' with the first attribute read as a date. A file with an
                                    ' equal or older time stays in the manifest and is counted.
                                    Dim writetime As Date = File.GetLastWriteTime(localFile)
                                    If writetime > CDate(fileEntry.Attributes(0).Value) Then
                                        appManifest.Files.Remove(fileEntry)
                                        n -= 1
                                    Else
                                        updateCount = updateCount + 1
                                    End If
                                End If


                            Else
                                updateCount = updateCount + 1
                            End If
                            n += 1
                        Next

                    End If
                Next
            Else
                Return False
            End If

            ' Release notes are not counted as an update, so notes alone give False, but they
            ' stay in the manifest and still download.
            For Each appManifest In manifests

                For Each fileEntry In appManifest.Files
                    If fileEntry.Source = "ReleaseNotes.txt" Then
                        updateCount = updateCount - 1
                    End If
                Next
            Next
            If updateCount > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Needs IsUpdateAvailable first; with `manifests` Nothing it returns False. Downloads with
    ''' no time limit, then activates.
    ''' </summary>
    Function PerformUpdate() As Boolean
        Try
            If Not manifests Is Nothing Then

                Dim appManifest As Manifest
                For Each appManifest In manifests
                    appManifest.Apply = True
                Next
                updaterManager.Download(manifests, TimeSpan.MaxValue)
                updaterManager.Activate(manifests)
                Thread.Sleep(1000)

                ' The notes are looked for in the first task's download folder.
                If File.Exists(ApplicationUpdaterManager.GetTasks()(0).DownloadFilesBase + "\ReleaseNotes.txt") Then
                    System.Diagnostics.Process.Start(ApplicationUpdaterManager.GetTasks()(0).DownloadFilesBase + "\ReleaseNotes.txt")
                End If

                Return True
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Function

#Region " DownloadStarted Event Code "

    ' The using client will declare a WithEvents variable of type Updater.
    ' Declare the event so that a client may See when it occurs
    Public Event DownloadStarted(ByVal sender As Object, ByVal e As Microsoft.ApplicationBlocks.Updater.DownloadStartedEventArgs)

    ' Wire up the updater manager and forward the event automatically
    Private Sub updaterManager_DownloadStarted(ByVal sender As Object, ByVal e As Microsoft.ApplicationBlocks.Updater.DownloadStartedEventArgs) Handles updaterManager.DownloadStarted
        RaiseEvent DownloadStarted(sender, e)
    End Sub

#End Region

#Region " DownloadProgress Event Code "

    ' The using client will declare a WithEvents variable of type Updater.
    ' Declare the event so that a client may See when it occurs
    Public Event DownloadProgress(ByVal sender As Object, ByVal e As Microsoft.ApplicationBlocks.Updater.DownloadProgressEventArgs)

    ' Wire up the updater manager and forward the event automatically
    Private Sub updaterManager_DownloadProgress(ByVal sender As Object, ByVal e As Microsoft.ApplicationBlocks.Updater.DownloadProgressEventArgs) Handles updaterManager.DownloadProgress
        RaiseEvent DownloadProgress(sender, e)
    End Sub

#End Region

#Region " DownloadCompleted Event Code "

    ' The using client will declare a WithEvents variable of type Updater.
    ' Declare the event so that a client may See when it occurs
    Public Event DownloadCompleted(ByVal sender As Object, ByVal e As Microsoft.ApplicationBlocks.Updater.ManifestEventArgs)

    ' Wire up the updater manager and forward the event automatically
    Private Sub updaterManager_DownloadCompleted(ByVal sender As Object, ByVal e As Microsoft.ApplicationBlocks.Updater.ManifestEventArgs) Handles updaterManager.DownloadCompleted
        RaiseEvent DownloadCompleted(sender, e)
    End Sub

#End Region

#Region " ActivationCompleted Event Code "

    ' The using client will declare a WithEvents variable of type Updater.
    ' Declare the event so that a client may See when it occurs
    Public Event ActivationCompleted(ByVal sender As Object, ByVal e As Microsoft.ApplicationBlocks.Updater.ActivationCompleteEventArgs)

    ' Wire up the updater manager and forward the event automatically
    Private Sub updaterManager_ActivationCompleted(ByVal sender As Object, ByVal e As Microsoft.ApplicationBlocks.Updater.ActivationCompleteEventArgs) Handles updaterManager.ActivationCompleted
        RaiseEvent ActivationCompleted(sender, e)
    End Sub

#End Region


End Class
