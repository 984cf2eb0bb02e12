' Part of the stand-in for the Updater Application Block: what its events carry, as far as
' 004_Updater reads it.

Public Class ManifestEventArgs
    Inherits EventArgs
End Class

Public Class DownloadStartedEventArgs
    Inherits EventArgs
End Class

Public Class ActivationCompleteEventArgs
    Inherits EventArgs
End Class

Public Class BaseDownloadProgressEventArgs
    Inherits EventArgs
    Public ReadOnly BytesTransferred As Long
    Public ReadOnly BytesTotal As Long

    Public Sub New(ByVal bytesTransferred As Long, ByVal bytesTotal As Long)
        Me.BytesTransferred = bytesTransferred
        Me.BytesTotal = bytesTotal
    End Sub
End Class

Public Class DownloadProgressEventArgs
    Inherits BaseDownloadProgressEventArgs

    Public Sub New(ByVal bytesTransferred As Long, ByVal bytesTotal As Long)
        MyBase.New(bytesTransferred, bytesTotal)
    End Sub
End Class
