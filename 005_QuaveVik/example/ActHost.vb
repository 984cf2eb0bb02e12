' Does ACT!'s part for the plug-in, and no more; ACT! itself can't be had here. It loads the
' plug-in assembly named on the command line, creates the class in it that implements IPlugin,
' calls OnLoad, keeps running while a window is open, then calls OnUnLoad.
Module ActHost

    <STAThread()> Sub Main(ByVal args() As String)
        Dim pluginAssembly As Reflection.Assembly = Reflection.Assembly.LoadFrom(args(0))
        Dim pluginType As Type = pluginAssembly.GetTypes().First(Function(t) GetType(Act.UI.IPlugin).IsAssignableFrom(t))
        Dim plugin As Act.UI.IPlugin = CType(Activator.CreateInstance(pluginType), Act.UI.IPlugin)
        plugin.OnLoad(New Act.UI.ActApplication())
        Do While Application.OpenForms.Count > 0
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        plugin.OnUnLoad()
    End Sub

End Module
