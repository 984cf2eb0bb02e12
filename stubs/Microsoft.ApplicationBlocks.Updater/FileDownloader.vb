' Part of the stand-in for the Updater Application Block: fetches a manifest's files from file: or
' http: URLs, counting the bytes as they come.
Imports System.IO
Imports System.Net

Namespace Downloaders

    Public Class FileDownloader
        Private ReadOnly _files As IList(Of FileManifest)
        Private ReadOnly _deadline As DateTime

        ''' <summary>
        ''' Bytes transferred so far and the total of all the files.
        ''' </summary>
        Public Event Progress(ByVal transferred As Long, ByVal total As Long)

        Public Sub New(ByVal files As IList(Of FileManifest), ByVal deadline As DateTime)
            _files = files
            _deadline = deadline
        End Sub

        Public Sub DownloadTo(ByVal folder As String)
            Dim total As Long = _files.Sum(Function(f) Length(f.Location))
            Dim transferred As Long = 0
            Dim buffer(8191) As Byte
            For Each file As FileManifest In _files
                Using response As WebResponse = WebRequest.Create(file.Location).GetResponse(),
                      source As Stream = response.GetResponseStream(),
                      target As Stream = System.IO.File.Create(Path.Combine(folder, file.Source))
                    Dim count As Integer = source.Read(buffer, 0, buffer.Length)
                    Do While count > 0
                        If DateTime.Now > _deadline Then Throw New TimeoutException("The download took longer than allowed.")
                        target.Write(buffer, 0, count)
                        transferred += count
                        RaiseEvent Progress(transferred, Math.Max(total, transferred))
                        count = source.Read(buffer, 0, buffer.Length)
                    Loop
                End Using
            Next
        End Sub

        Private Shared Function Length(ByVal location As Uri) As Long
            Dim request As WebRequest = WebRequest.Create(location)
            If Not location.IsFile Then request.Method = "HEAD"
            Using response As WebResponse = request.GetResponse()
                Return response.ContentLength
            End Using
        End Function
    End Class

End Namespace
