Imports System.Reflection
Imports Bricscad.ApplicationServices
Imports Bricscad.Windows
Imports StringDecoding
Imports Teigha.Colors
Imports Teigha.DatabaseServices
Imports Xunit

Public Class PaletteTests

    ''' <summary>
    ''' Builds the palette as LAYERPALETTE does behind its licence gate.
    ''' </summary>
    Private Shared Function CreatePalette() As ucLayersProps
        Commands.ucLayers = New ucLayersProps
        Dim palette As New PaletteSet("Layers", Guid.NewGuid())
        palette.Add("Layers", Commands.ucLayers)
        ' Panel1 is shown when the licence check does not return Commands.LicensedResult; the
        ' first palette test expects it visible.
        Commands.ucLayers.Panel1.Visible = Commands.JTBW_License.Licensed(False, False, True) <> Commands.LicensedResult
        Commands.ucLayers.Enabled = True
        palette.Size = New Size(450, 800)
        palette.Visible = True
        Return Commands.ucLayers
    End Function

    ''' <summary>
    ''' Items are keyed by the layer's ObjectId string; the subitem texts are joined with a bar,
    ''' giving for example Walls|1| plus the lineweight label, and Nothing once the item is gone.
    ''' </summary>
    Private Shared Function Row(palette As ucLayersProps, layer As LayerTableRecord) As String
        Dim item = palette.lvLayers.Items(layer.ObjectId.ToString)
        Return If(item Is Nothing, Nothing, String.Join("|", item.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text)))
    End Function

    <Fact>
    Public Sub Palette_ListsTheLayersAndFollowsTheirChanges()
        OpenDrawing()
        Dim walls = AddLayer("Walls", 1, LineWeight.LineWeight025)
        Dim doors = AddLayer("Doors", 5, LineWeight.ByLineWeightDefault)
        Dim palette = CreatePalette()
        Assert.True(palette.Panel1.Visible)
        ' Three rows: layer 0 and the two added layers.
        Assert.Equal(3, palette.lvLayers.Items.Count)
        Assert.Equal("Walls|1|" & FormatLineWeight(LineWeight.LineWeight025), Row(palette, walls))
        Assert.Equal("Doors|5|" & FormatLineWeight(LineWeight.ByLineWeightDefault), Row(palette, doors))

        ' Adding, recolouring and erasing reach the palette through the change notifier's batch,
        ' so the test pumps messages until the erased row is gone before checking the rest.
        Dim windows = AddLayer("Windows", 3, LineWeight.ByLayer)
        walls.Color = Color.FromColorIndex(ColorMethod.ByAci, 2)
        doors.Erase()
        Assert.True(Pump(3000, Function() Row(palette, doors) Is Nothing))
        Assert.Equal("Windows|3|" & FormatLineWeight(LineWeight.ByLayer), Row(palette, windows))
        Assert.Equal("Walls|2|" & FormatLineWeight(LineWeight.LineWeight025), Row(palette, walls))

        ' A new drawing becomes active and the list is rebuilt from its layers, leaving only 0.
        Application.DocumentManager.Add()
        Assert.Equal({"0"}, palette.lvLayers.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))

        ' FormWidth is zeroed first so the equality after Quit proves the palette width was
        ' written on shutdown.
        Global.LayerTools.My.MySettings.Default.FormWidth = 0
        Application.Quit()
        Assert.Equal(palette.Width, Global.LayerTools.My.MySettings.Default.FormWidth)
    End Sub

    <Fact>
    Public Sub Palette_MarksTheCurrentLayerAndEditsALineweightOnDoubleClick()
        Dim db = OpenDrawing().Database
        Dim walls = AddLayer("Walls", 1, LineWeight.LineWeight025)
        Dim palette = CreatePalette()
        Dim item = palette.lvLayers.Items(walls.ObjectId.ToString)

        ' Setting the current layer and the system variable makes the palette bold the Walls row
        ' once pumped messages arrive; the first row, layer 0, stays regular.
        db.Clayer = walls.ObjectId
        Application.SetSystemVariable(StringDecoder.GetString31(), "Walls")
        Assert.True(Pump(3000, Function() item.Font.Bold))
        Assert.False(palette.lvLayers.Items(0).Font.Bold)

        ' Picks the first label, ByLayer, in the lineweight dialog once it is open, and confirms it.
        Dim picker As New Timer With {.Interval = 200, .Enabled = True}
        AddHandler picker.Tick, Sub()
                                    ' The timer fires while the modal dialog's own message loop
                                    ' runs, which is how the handler reaches the dialog the double
                                    ' click opens.
                                    Dim dialog = Windows.Forms.Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Modal)
                                    If dialog Is Nothing Then Return
                                    picker.Stop()
                                    ' The dialog must hold exactly one ListView, listing the same
                                    ' labels as GetLineWeightLabels.
                                    Dim list = dialog.Controls.OfType(Of ListView).Single()
                                    Assert.Equal(GetLineWeightLabels(), list.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
                                    list.Items(0).Selected = True
                                    CType(dialog.AcceptButton, Button).PerformClick()
                                End Sub
        item.Selected = True
        ' OnDoubleClick is protected, so reflection raises the event on the list while the Walls
        ' item is selected.
        GetType(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(palette.lvLayers, {EventArgs.Empty})
        ' The dialog is modal, so when Invoke returns it has closed and the layer already has
        ' ByLayer; the row text follows later, hence the pump.
        Assert.Equal(LineWeight.ByLayer, walls.LineWeight)
        Assert.True(Pump(3000, Function() item.SubItems(2).Text = FormatLineWeight(LineWeight.ByLayer)))
    End Sub

End Class

''' <summary>
''' xUnit builds a new instance for each test, so each test gets a fresh drawing, a started notifier
''' and its own log.
''' </summary>
Public Class NotifierTests

    Private ReadOnly Notifier As New LayersChangeNotifier
    Private ReadOnly Log As New List(Of String)

    Public Sub New()
        OpenDrawing()
        Notifier.Start()
        AddHandler Notifier.AreChanging, Sub() Log.Add("changing")
        AddHandler Notifier.ChangesDone, Sub() Log.Add("done")
        AddHandler Notifier.LayerAdded, Sub(l) Log.Add("added " & l.Name)
        AddHandler Notifier.LayerModified, Sub(l) Log.Add("modified " & l.Name)
        ' Logs only whether the activated document is Nothing.
        AddHandler Notifier.DocActivate, Sub(d) Log.Add("activate " & (d Is Nothing))
    End Sub

    <Fact>
    Public Sub ABatch_ReportsALayerAddedAndChangedAsAddedOnly()
        Dim walls = AddLayer("Walls", 1, LineWeight.ByLayer)
        walls.Color = Color.FromColorIndex(ColorMethod.ByAci, 2)
        AddLayer("Doors", 5, LineWeight.ByLayer).LineWeight = LineWeight.LineWeight050
        Assert.True(Pump(3000, Function() Log.Contains("done")))
        Assert.Equal({"changing", "added Walls", "added Doors", "done"}, Log)
    End Sub

    <Fact>
    Public Sub ABatch_WaitsWhileACommandIsActive()
        ' While this variable is 1 the batch is held and no done appears within 1200 ms; the
        ' Finally clears it so the held batch can end and later tests are not blocked.
        Application.SetSystemVariable(StringDecoder.GetString40(), 1)
        Try
            AddLayer("Walls", 1, LineWeight.ByLayer)
            Assert.False(Pump(1200, Function() Log.Contains("done")))
        Finally
            Application.SetSystemVariable(StringDecoder.GetString40(), 0)
        End Try
        Assert.True(Pump(3000, Function() Log.Contains("done")))
        Assert.Equal({"changing", "added Walls", "done"}, Log)
    End Sub

    <Fact>
    Public Sub ClosingTheLastDrawing_ActivatesNoDocument()
        ' Closing the only drawing raises DocActivate with Nothing and no batch events.
        CloseDrawing()
        Assert.Equal({"activate True"}, Log)
    End Sub

End Class
