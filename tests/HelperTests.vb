Imports Bricscad.ApplicationServices
Imports StringDecoding
Imports Teigha.Colors
Imports Teigha.DatabaseServices
Imports Xunit

Public Class HelperTests

    ''' <summary>
    ''' Appends a new entity with the given layer and colour to the model space block and returns
    ''' that same entity, so the helpers under test receive the object itself rather than an id.
    ''' </summary>
    Private Shared Function AddEntity(db As Database, layer As String, color As Color) As Entity
        Dim entity As New Entity With {.Layer = layer, .Color = color}
        Using tr = db.TransactionManager.StartTransaction()
            CType(tr.GetObject(CType(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)("*Model_Space"), OpenMode.ForWrite), BlockTableRecord).AppendEntity(entity)
        End Using
        Return entity
    End Function

    <Fact>
    Public Sub EffectiveColor_FollowsTheLayerAndTheBlock()
        Dim db = OpenDrawing().Database
        AddLayer("Red", 1, LineWeight.ByLayer)
        Dim byLayer = AddEntity(db, "Red", Color.FromColorIndex(ColorMethod.ByLayer, 256))
        Dim byBlock = AddEntity(db, "Red", Color.FromColorIndex(ColorMethod.ByBlock, 0))
        Dim blue = AddEntity(db, "Red", Color.FromColorIndex(ColorMethod.ByAci, 5))
        ' Resolving a ByLayer colour reads the layer record, so without an open transaction the
        ' helper throws InvalidOperationException; the two checks after this run inside one.
        Assert.Throws(Of InvalidOperationException)(Function() GetEffectiveColor(byLayer))
        Using db.TransactionManager.StartTransaction()
            Assert.Equal(1, GetEffectiveColor(byLayer).ColorIndex)
            ' ACI 1 yields 255 here and ACI 5 yields &HFF0000 below, so the packed value holds red
            ' in the low byte and blue in the high byte.
            Assert.Equal(255, GetEffectiveRgb(byLayer))
        End Using
        ' A ByBlock colour resolves to index 7 and, unlike ByLayer, needs no transaction.
        Assert.Equal(7, GetEffectiveColor(byBlock).ColorIndex)
        Assert.Equal(&HFF0000, GetEffectiveRgb(blue))
    End Sub

    <Fact>
    Public Sub SwatchAndOverlay_DrawTheirPixels()
        ' The swatch is a 12 by 12 bitmap whose edge pixels are black and whose inside is filled
        ' with the given colour, as the checks at the border and at 5,5 show.
        Dim swatch = CType(CreateSwatchImage(Drawing.Color.Red), Bitmap)
        Assert.Equal(New Size(12, 12), swatch.Size)
        Assert.Equal(Drawing.Color.Black.ToArgb(), swatch.GetPixel(0, 5).ToArgb())
        Assert.Equal(Drawing.Color.Black.ToArgb(), swatch.GetPixel(11, 11).ToArgb())
        Assert.Equal(Drawing.Color.Red.ToArgb(), swatch.GetPixel(5, 5).ToArgb())

        Dim overlay As New Bitmap(4, 4)
        overlay.SetPixel(2, 2, Drawing.Color.Blue)
        ' OverlayImage draws onto the base bitmap and returns that same instance, not a copy.
        Assert.Same(swatch, OverlayImage(swatch, overlay))
        Assert.Equal(Drawing.Color.Blue.ToArgb(), swatch.GetPixel(2, 2).ToArgb())
        ' A new Bitmap starts transparent, so only the blue pixel at 2,2 lands; the red fill at
        ' 3,3 and the black corner keep their colours.
        Assert.Equal(Drawing.Color.Red.ToArgb(), swatch.GetPixel(3, 3).ToArgb())
        Assert.Equal(Drawing.Color.Black.ToArgb(), swatch.GetPixel(0, 0).ToArgb())
    End Sub

    <Fact>
    Public Sub DrawingQueries_FindUnusedLayersXrefsLayoutsAndTheLayerCount()
        Dim db = OpenDrawing().Database
        ' Layer Used holds an entity and Current becomes the current layer, which leaves Unused as
        ' the only id returned; layer 0 is not reported either.
        AddEntity(db, AddLayer("Used", 1, LineWeight.ByLayer).Name, Color.FromColorIndex(ColorMethod.ByLayer, 256))
        db.Clayer = AddLayer("Current", 2, LineWeight.ByLayer).ObjectId
        Dim unused = AddLayer("Unused", 3, LineWeight.ByLayer)
        Assert.Equal({unused.ObjectId}, GetUnusedLayerIds())
        ' Four layers: 0 plus the three added above.
        Assert.Equal(4, CountLayers())

        Dim site As BlockTableRecord
        Using tr = db.TransactionManager.StartTransaction()
            site = tr.GetObject(db.AttachXref("site.dwg", "Site"), OpenMode.ForRead)
        End Using
        ' With True the result maps each xref block's handle string to its name.
        Dim names = GetXrefBlocks(True)
        Assert.Equal(1, names.Count)
        Assert.Equal("Site", names(site.Handle.ToString))
        ' Without the argument the xrefs come back as the block records themselves, the first at
        ' index 1.
        Assert.Same(site, GetXrefBlocks()(1))

        Dim layoutId = GetCurrentLayoutId()
        Using tr = db.TransactionManager.StartTransaction()
            Assert.Equal("Model", CType(tr.GetObject(layoutId, OpenMode.ForRead), Layout).LayoutName)
        End Using
        ' An unknown layout name leaves no layout to find, so GetCurrentLayoutId answers
        ' ObjectId.Null instead of throwing.
        Teigha.DatabaseServices.LayoutManager.Current.CurrentLayout = "None"
        Assert.Equal(ObjectId.Null, GetCurrentLayoutId())

        ' Once the drawing is closed there is no database to read, and CountLayers answers 0.
        CloseDrawing()
        Assert.Equal(0, CountLayers())
    End Sub

    <Fact>
    Public Sub TextTrims_RemoveCharactersOrThrowOutOfRange()
        ' Two characters are cut from the start or the end; asking for more characters than the
        ' text holds throws rather than returning an empty string.
        Assert.Equal("CDE", RemoveLeadingChars("ABCDE", 2))
        Assert.Equal("ABC", RemoveTrailingChars("ABCDE", 2))
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() RemoveLeadingChars("AB", 3))
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() RemoveTrailingChars("AB", 3))
    End Sub

    <Fact>
    Public Sub LineWeights_LabelsFormatAndParse()
        ' The default list has 25 labels; passing False gives 27, two more.
        Assert.Equal(25, GetLineWeightLabels().Length)
        Assert.Equal(27, GetLineWeightLabels(False).Length)
        ' The labels follow the unit that FormatLineWeight writes: metric at 1, the other unit at 0.
        Application.SetSystemVariable(StringDecoder.GetString49(), 1)
        Assert.Equal(StringDecoder.GetString51(), GetLineWeightLabels()(1))
        Application.SetSystemVariable(StringDecoder.GetString49(), 0)
        Assert.Equal(StringDecoder.GetString77(), GetLineWeightLabels()(1))
        ' The three special values survive a round trip through FormatLineWeight and
        ' ParseLineWeight.
        For Each weight In {LineWeight.ByLayer, LineWeight.ByBlock, LineWeight.ByLineWeightDefault}
            Assert.Equal(weight, ParseLineWeight(FormatLineWeight(weight)))
        Next
        ' A label that matches nothing parses to LineWeight 0 rather than throwing.
        Assert.Equal(CType(0, LineWeight), ParseLineWeight("no such label"))
    End Sub

    <Fact>
    Public Sub PlotModeMonitor_SendsItsCommandAndRestoresTheVariable()
        Dim doc = OpenDrawing()
        PlotModeMonitor.ResultLines = {"kept"}
        ' With PlotStyleMode True, Start leaves the tracked variable unset, so no command is sent.
        doc.Database.PlotStyleMode = True
        PlotModeMonitor.Start()
        Assert.Null(Application.GetSystemVariable(StringDecoder.GetString124()))

        doc.Database.PlotStyleMode = False
        ' A temporary log whose text the monitor does not recognise is named in a system variable
        ' before Start runs.
        Dim log = IO.Path.GetTempFileName()
        IO.File.WriteAllText(log, "A log that does not match." & vbCrLf)
        Application.SetSystemVariable(StringDecoder.GetString126(), log)
        Application.SetSystemVariable(StringDecoder.GetString124(), 0)
        ' Start sets the tracked variable to 1 at once, and ResultLines is emptied within three
        ' seconds once pumped messages let the sent command finish.
        Dim line = CommandLine(Sub()
                                   PlotModeMonitor.Start()
                                   Assert.Equal(1, Application.GetSystemVariable(StringDecoder.GetString124()))
                                   Assert.True(Pump(3000, Function() PlotModeMonitor.ResultLines.Length = 0))
                               End Sub)
        ' The command line shows the text the monitor sent, and the tracked variable is back at 0
        ' afterwards.
        Assert.Contains(StringDecoder.GetString125(), line)
        Assert.Equal(0, Application.GetSystemVariable(StringDecoder.GetString124()))
        IO.File.Delete(log)
    End Sub

    <Fact>
    Public Sub CommandResources_AnswerNothingForKeysTheyDoNotHold()
        ' Each lookup answers Nothing when its key is absent, rather than throwing.
        Assert.Null(CommandResources.GetPromptText())
        Assert.Null(CommandResources.GetErrorText())
        Assert.Null(CommandResources.GetHelpText())
        Assert.Null(CommandResources.GetLabelText())
    End Sub

End Class
