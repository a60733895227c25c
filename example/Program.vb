' Example host: does the CAD host's part on the stand-in in stubs/. It opens a drawing, loads the plug-in
' through its IExtensionApplication in LayerTools.dll, and hands each command typed at the prompt to the
' active drawing; at the end of input it quits.
Imports System.Reflection
Imports Bricscad.ApplicationServices
Imports Teigha.Runtime

Module Program

    Sub Main()
        Application.DocumentManager.Add()
        ' The host's version, stored under the plug-in's own key for it.
        Application.SetSystemVariable(StringDecoding.StringDecoder.GetString119(), "24.1")

        Dim plugin = Assembly.LoadFrom(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LayerTools.dll"))
        For Each type In plugin.GetTypes().Where(Function(t) GetType(IExtensionApplication).IsAssignableFrom(t))
            CType(Activator.CreateInstance(type), IExtensionApplication).Initialize()
        Next

        Do
            Console.Write(vbLf & "Command: ")
            Dim line = Console.ReadLine()
            If line Is Nothing Then Exit Do
            If line.Trim() <> "" Then Application.DocumentManager.MdiActiveDocument.SendStringToExecute(line, True, False, True)
            Windows.Forms.Application.DoEvents()
        Loop

        Application.Quit()
    End Sub

End Module
