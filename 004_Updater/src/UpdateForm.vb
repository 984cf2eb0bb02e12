' A Windows form that checks for and applies updates through the Updater application block,
' keeping the window responsive by running each long call on a worker thread through delegate
' BeginInvoke. The constructor binds the delegates to the Updater's methods and to this form's
' callbacks. The buttons start the calls, and the callbacks move back to the UI thread with
' Invoke, collect the result with EndInvoke and then set the controls. Download events are
' marshalled the same way and drive the progress bar. The update will not start while an ACT7,
' ACT8 or ACT9 process is running.
Imports Microsoft.ApplicationBlocks.Updater

Public Class UpdateForm

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Updater = New Updater
        ' Each callback must call EndInvoke on the same delegate that began the call, so the
        ' delegate and callback fields are set together here.
        mIsUpdateAvailable = AddressOf Updater.IsUpdateAvailable
        dIsUpdateAvailableCallback = AddressOf IsUpdateAvailableCallback
        mUpdate = AddressOf Updater.PerformUpdate
        dUpdateCallback = AddressOf UpdateCallback
    End Sub

    ''' <summary>
    ''' WithEvents lets the Handles clauses below attach the download event handlers.
    ''' </summary>
    Private WithEvents Updater As Updater
    Private Delegate Function dIsUpdateAvailable() As Boolean
    Private mIsUpdateAvailable As dIsUpdateAvailable
    Private dIsUpdateAvailableCallback As AsyncCallback

    Private Delegate Function dUpdate() As Boolean
    Private mUpdate As dUpdate
    Private dUpdateCallback As AsyncCallback

    ''' <summary>
    ''' Runs the form as a message loop, unlike Driver.Main, which shows it with ShowDialog.
    ''' </summary>
    <STAThread()> Public Shared Sub Main()
        Application.Run(New UpdateForm)
    End Sub

    Private Sub UpdateForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblWelcome.Text = "Welcome to the WelvoVia Dash Update utility.  This application will update your current version of the WelvoVia Dash to the most up to date version."
        lblWarning.Text = "Warning:  ACT! MUST be closed before running this update utility.  If ACT! is not closed, the update will fail and could damage your WelvoVia Dash installation.  Please make sure that ACT! is closed right now."

    End Sub

    Private Sub btnCheckForUpdates_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCheckForUpdates.Click
        btnCheckForUpdates.Enabled = False
        ' BeginInvoke returns at once. IsUpdateAvailableCallback re-enables this button and sets
        ' the status.
        mIsUpdateAvailable.BeginInvoke(dIsUpdateAvailableCallback, Nothing)
        lblStatus.Text = "Checking for available updates..."
    End Sub

    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        Dim MyProcs As Process()
        Dim MyProc As Process
        MyProcs = Process.GetProcesses
        For Each MyProc In MyProcs
            ' UCase makes the process-name match ignore case; the first match exits before any
            ' button is disabled or the update starts.
            If UCase(MyProc.ProcessName) = "ACT7" Or UCase(MyProc.ProcessName) = "ACT8" Or UCase(MyProc.ProcessName) = "ACT9" Then
                MsgBox("ACT! must be closed before the update can be applied.  Please close ACT! and try again")
                Exit Sub
            End If
        Next

        ' Neither button is re-enabled afterwards, because UpdateCallback closes the form instead.
        btnCheckForUpdates.Enabled = False
        btnUpdate.Enabled = False
        mUpdate.BeginInvoke(dUpdateCallback, Nothing)
        lblStatus.Text = "Downloading updates..."

    End Sub

    Private Sub IsUpdateAvailableCallback(ByVal ar As IAsyncResult)
        ' The check ends on a worker thread; the controls are set on the form's own.
        If Me.InvokeRequired Then
            ' This re-enters the same method on the UI thread with the same IAsyncResult, and the
            ' worker thread waits until that call finishes.
            Me.Invoke(dIsUpdateAvailableCallback, ar)
            Return
        End If
        ' EndInvoke returns IsUpdateAvailable's Boolean and rethrows any exception it raised, here
        ' on the UI thread.
        Dim b As Boolean = mIsUpdateAvailable.EndInvoke(ar)
        btnUpdate.Enabled = b
        If b Then
            lblStatus.Text = "Updates are available.  Please click on the 'Update' button to download and apply the updates."
        Else
            lblStatus.Text = "No updates are available at this time.  Please try again later."
        End If
        btnCheckForUpdates.Enabled = True
    End Sub

    Private Sub UpdateCallback(ByVal ar As IAsyncResult)
        ' The update ends on a worker thread; the form is closed on its own.
        If Me.InvokeRequired Then
            Me.Invoke(dUpdateCallback, ar)
            Return
        End If
        ' EndInvoke rethrows any exception from PerformUpdate before the message is shown.
        mUpdate.EndInvoke(ar)
        MsgBox("The update will be complete when the black window closes.  This update application will close automatically when done.")
        Me.Close()
    End Sub

    Private Sub Updater_DownloadStarted(ByVal sender As Object, ByVal e As Microsoft.ApplicationBlocks.Updater.DownloadStartedEventArgs) Handles Updater.DownloadStarted
        ' The download events come on the update's worker thread.
        If Me.InvokeRequired Then
            ' The Action wraps this same handler so it runs again on the UI thread with the
            ' original sender and arguments.
            Me.Invoke(New Action(Of Object, DownloadStartedEventArgs)(AddressOf Updater_DownloadStarted), sender, e)
            Return
        End If
        pbUpdate.Visible = True
        ' A Maximum of 100 matches the percentage computed in Updater_DownloadProgress.
        pbUpdate.Maximum = 100
        pbUpdate.Value = 0
    End Sub

    Private Sub Updater_DownloadProgress(ByVal sender As Object, ByVal e As Microsoft.ApplicationBlocks.Updater.DownloadProgressEventArgs) Handles Updater.DownloadProgress
        If Me.InvokeRequired Then
            Me.Invoke(New Action(Of Object, DownloadProgressEventArgs)(AddressOf Updater_DownloadProgress), sender, e)
            Return
        End If
        ' The / operator divides as floating point, so 512 of 2048 bytes gives 0.25 * 100 = 25,
        ' shown as "25%".
        lblProgress.Text = CStr(CInt((e.BytesTransferred / e.BytesTotal) * 100)) + "%"
        pbUpdate.Value = CInt((e.BytesTransferred / e.BytesTotal) * 100)
        ' DoEvents lets the label and bar repaint before control returns to the worker thread.
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Private Sub Updater_DownloadCompleted(ByVal sender As Object, ByVal e As Microsoft.ApplicationBlocks.Updater.ManifestEventArgs) Handles Updater.DownloadCompleted
    End Sub

    Private Sub Updater_ActivationCompleted(ByVal sender As Object, ByVal e As Microsoft.ApplicationBlocks.Updater.ActivationCompleteEventArgs) Handles Updater.ActivationCompleted
    End Sub

    ''' <summary>
    ''' End stops the whole process at once without raising the form's closing events, which also
    ''' ends any worker-thread call still in progress.
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        End
    End Sub
End Class
