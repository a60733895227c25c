Imports Bricscad.ApplicationServices
Imports StringDecoding
Imports Teigha.Runtime
Imports Xunit

Public Class PluginTests

    Private Shared Function LoadPlugin() As IExtensionApplication
        ' Finds the assembly's single IExtensionApplication type and creates it as the host would;
        ' Single throws if there are none or several.
        Dim type = GetType(Commands).Assembly.GetTypes().Single(Function(t) GetType(IExtensionApplication).IsAssignableFrom(t))
        Return CType(Activator.CreateInstance(type), IExtensionApplication)
    End Function

    <Fact>
    Public Sub Initialize_BuildsTheLicenceAndWritesTheProductLineOnlyWithADrawing()
        OpenDrawing()
        ' Clearing the licence first shows that Initialize builds it.
        Commands.JTBW_License = Nothing
        Dim line = CommandLine(Sub() LoadPlugin().Initialize())
        Assert.NotNull(Commands.JTBW_License)
        Assert.Contains("LayerTools", line)
        Assert.Contains(GetType(Commands).Assembly.GetName().Version.ToString(), line)

        CloseDrawing()
        ' With no drawing open, Initialize still runs but writes nothing to the command line.
        Assert.Equal("", CommandLine(Sub() LoadPlugin().Initialize()))
    End Sub

    <Theory>
    <InlineData("24.1s", True)>
    <InlineData("25.1", False)>
    <InlineData(Nothing, False)>
    Public Sub ValidCadVersion_ReadsTheVersionVariable(version As String, valid As Boolean)
        Application.SetSystemVariable(StringDecoder.GetString119(), version)
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        ' A comma decimal separator must not turn "24.1" into 241.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            ' 24.1s passes despite its trailing letter, while 25.1 and Nothing fail against 25.
            Assert.Equal(valid, Commands.ValidCadVersion(25))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub LayerPalette_EndsAtTheLicenceGate()
        Dim doc = OpenDrawing()
        Application.SetSystemVariable(StringDecoder.GetString119(), "24.1s")
        ' The command is known, yet no palette is built: 24.1s passes the version check, and the
        ' licence gate ends the command.
        Dim line = CommandLine(Sub() doc.SendStringToExecute("LAYERPALETTE ", True, False, True))
        Assert.DoesNotContain("Unknown command", line)
        Assert.Null(Commands.Palette)
    End Sub

End Class
