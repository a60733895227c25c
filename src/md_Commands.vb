' Wires the plug-in into the host. When the host loads the assembly, PluginStartup activates
' Commons1 and builds the license object stored in Commands.JTBW_License, and the LAYERPALETTE
' command relies on that object being set. The command checks the host version and the license,
' and creates the palette with its ucLayersProps control on first use. It then toggles the
' palette, starting PlotModeMonitor each time the palette is about to be shown.
Imports CadApp = Bricscad.ApplicationServices.Application

Class PluginStartup
    Implements Teigha.Runtime.IExtensionApplication

    ''' <summary>
    ''' The host calls this when it loads the plug-in.
    ''' </summary>
    Sub Initialize() Implements Teigha.Runtime.IExtensionApplication.Initialize
        ActivateLicense()
    End Sub

    Sub Terminate() Implements Teigha.Runtime.IExtensionApplication.Terminate
    End Sub

    ''' <summary>
    ''' Activates Commons1 with a string from the string table, then creates the license from this
    ''' assembly's product name and version, the MyCode setting and a time-limited trial with a
    ''' limit of 30. The banner is written only when a document is open, because it goes to that
    ''' document's editor.
    ''' </summary>
    Public Shared Sub ActivateLicense()

        JTBW_AutoCAD.Commons1.Activate(StringDecoding.StringDecoder.GetString112())

        Commands.JTBW_License = FENROTOR_World.License.NewLicense(New FENROTOR_World.LicenseOptions With {
                                        .AppPath = My.Application.Info.DirectoryPath,
                                        .iCode = My.Settings.MyCode,
                                        .ProductName = GetAssemblyInfo().ProductName,
                                        .ProductVersion = GetAssemblyInfo().Version,
                                        .AcadAppCOM = CadApp.AcadApplication,
                                        .SpecialKey = StringDecoding.StringDecoder.GetString113(), .TrialMode = FENROTOR_World.License.TrialMode.TimeLimit,
                                        .TrialLimit = 30}, StringDecoding.StringDecoder.GetString112())

        If JTBW_AutoCAD.Commons1.ThisDocument IsNot Nothing Then ShowProductInfo()

    End Sub

    Friend Shared Sub ShowProductInfo()

        JTBW_AutoCAD.Commons1.ThisEditor.WriteMessage(StringDecoding.StringDecoder.GetString114() & GetAssemblyInfo().ProductName & StringDecoding.StringDecoder.GetString115() & GetAssemblyInfo().Version.ToString & StringDecoding.StringDecoder.GetString116() & _
                GetAssemblyInfo().CompanyName & StringDecoding.StringDecoder.GetString117())

    End Sub

    Friend Shared Function GetAssemblyInfo() As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(Reflection.Assembly.GetExecutingAssembly)
    End Function

End Class

Public Class Commands

    Public Shared Palette As Bricscad.Windows.PaletteSet, ucLayers As ucLayersProps
    Public Shared JTBW_License As FENROTOR_World.License
    ''' <summary>
    ''' The text that CheckLicenseOrTrial and Licensed must return for the product to count as
    ''' licensed.
    ''' </summary>
    Friend Shared LicensedResult As String = StringDecoding.StringDecoder.GetString118()
    Public Const AppDialogTitle As String = "Layers Properties"

    ''' <summary>
    ''' Parses the first four characters of a system variable with the invariant culture and
    ''' compares them with maxversion; a value starting "23.1" gives 23.1, which is valid for 25. A
    ''' null value or an unparsable prefix returns False, and a value shorter than four characters
    ''' makes Substring throw.
    ''' </summary>
    Public Shared Function ValidCadVersion(maxversion As Double) As Boolean

        Dim valid As Boolean = False
        Dim str As Object = CadApp.GetSystemVariable(StringDecoding.StringDecoder.GetString119())
        Dim ver As Double

        If str IsNot Nothing Then

            If Double.TryParse(str.ToString.Substring(0, 4), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, ver) Then

                If ver <= maxversion Then valid = True

            End If

        End If

        Return valid

    End Function

    ''' <summary>
    ''' The Session flag runs the command in application context. It does anything only when
    ''' CheckLicenseOrTrial returns LicensedResult; any other result leaves the palette unchanged.
    ''' </summary>
    <Teigha.Runtime.CommandMethod("JTBWPLUGINS", "LAYERPALETTE", Teigha.Runtime.CommandFlags.Session)> _
    Public Shared Sub LayersManager()
        If Not ValidCadVersion(25) Then
            MessageBox.Show(StringDecoding.StringDecoder.GetString120(), StringDecoding.StringDecoder.GetString121(), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        With JTBW_License

            Select Case .CheckLicenseOrTrial(False, 0, False) = LicensedResult

                Case True

                    ' The palette and its control are built once and reused, and the fixed Guid
                    ' gives the palette the same identity each time.
                    If Palette Is Nothing Then

                        Palette = New Bricscad.Windows.PaletteSet(StringDecoding.StringDecoder.GetString121(), New System.Guid(StringDecoding.StringDecoder.GetString122()))

                        Palette.KeepFocus = False

                        ucLayers = New ucLayersProps : Palette.Add(StringDecoding.StringDecoder.GetString123(), ucLayers)

                    End If

                    ' Panel1 is shown whenever the Licensed check returns anything other than
                    ' LicensedResult.
                    ucLayers.Panel1.Visible = JTBW_License.Licensed(False, False, True) <> LicensedResult

                    ucLayers.Enabled = True

                    ' The width comes from settings but is never less than 400; the height is
                    ' fixed at 800.
                    Palette.Size = New Size(Math.Max(400, My.Settings.FormWidth), 800)

                    ' PlotModeMonitor starts only when the palette is about to become visible.
                    If Palette.Visible = False Then PlotModeMonitor.Start()

                    Palette.Visible = Not Palette.Visible

                    CadApp.MainWindow.Focus()

            End Select

        End With

    End Sub

End Class
