' Stand-in for ACT!'s SDK (Act.UI), which can't be had here: only what 005_QuaveVik and the
' dashboard stand-in use. ACT! itself is a host program and is not rebuilt.

''' <summary>
''' What ACT! calls on a plug-in: OnLoad when it loads it, OnUnLoad when it lets it go.
''' </summary>
Public Interface IPlugin
    Sub OnLoad(ByVal actApp As ActApplication)
    Sub OnUnLoad()
End Interface

''' <summary>
''' The running ACT! application, handed to each plug-in's OnLoad.
''' </summary>
Public Class ActApplication
End Class
