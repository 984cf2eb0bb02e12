' During install, the base setup runs first, and then files in a fixed save folder that were
' created before a fixed cutoff are moved into an Old subfolder inside it. Uninstall only passes
' through to the base class.
Imports System.IO
Imports System.ComponentModel
Imports System.Configuration.Install

<RunInstaller(True)> Public Class InstallClass
    Inherits System.Configuration.Install.Installer

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides Sub Install(ByVal stateSaver As IDictionary)
        MyBase.Install(stateSaver)
        Dim sPath As String
        sPath = "C:\Program Files\WelvoVia Results\WelvoVia Dash\DashSaves"

        ' When the save folder is missing, nothing is moved and no Old folder is created.
        If System.IO.Directory.Exists(sPath) Then
            Dim sFile As String
            For Each sFile In System.IO.Directory.GetFiles(sPath)
                'Move the DashSave files created before the cutoff date to the old directory
                Try
                    ' An error on one file, such as a name that already exists in Old, is
                    ' swallowed, and the loop goes on to the next file.
                    If System.IO.File.GetCreationTime(sFile) < New Date(2006, 4, 20) Then
                        ' Old is created only when the first file older than the cutoff is found.
                        If Not System.IO.Directory.Exists(sPath + "\Old") Then
                            System.IO.Directory.CreateDirectory(sPath + "\Old")
                        End If
                        System.IO.File.SetAttributes(sFile, IO.FileAttributes.Normal)
                        System.IO.File.Move(sFile, sPath + "\Old\" + System.IO.Path.GetFileName(sFile))
                    End If
                Catch
                End Try
            Next
        End If
    End Sub

    Public Overrides Sub Uninstall(ByVal savedState As IDictionary)
        MyBase.Uninstall(savedState)
    End Sub

End Class
