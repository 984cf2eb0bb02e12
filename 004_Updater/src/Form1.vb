''' <summary>
''' Small download progress window, centred on screen and kept out of the taskbar.
''' </summary>
Public Class Form1

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

End Class
