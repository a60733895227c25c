' Gathers helpers built on the BricsCAD .NET API: resolving the color an entity is drawn with,
' drawing small color swatches, testing and splitting layer names, finding unreferenced layers and
' objects with Database.Purge, listing xref blocks, counting layers, locating the current layout
' and converting line weights between enum values and display text. The line-weight helpers work
' as one unit: GetLineWeightLabels fills the dialog, FormatLineWeight picks the preselected label
' and ParseLineWeight turns the chosen label back into a value. All three branch on the same
' system variable, so their texts must stay in step. CommandResources lazily builds a
' ResourceManager and reads four strings through the culture it holds.
Imports CadApp = Bricscad.ApplicationServices.Application
Imports OpenMode = Teigha.DatabaseServices.OpenMode

Module CadUtilities

    ''' <summary>
    ''' Invokes a method on the host's COM application object by name at run time. Each Point3d is
    ''' passed as its three-element coordinate array. The method name and the argument count are
    ''' checked only when the call runs.
    ''' </summary>
    Sub RunCommandWithTwoPoints(firstPoint As Teigha.Geometry.Point3d, secondPoint As Teigha.Geometry.Point3d)

        CallByName(CadApp.AcadApplication, StringDecoding.StringDecoder.GetString43(), CallType.Method, firstPoint.ToArray, secondPoint.ToArray)

    End Sub

    ''' <summary>
    ''' Resolves the color an entity is actually drawn with. ACI 256 (ByLayer) is replaced by the
    ''' color of the entity's layer record, ACI 0 (ByBlock) by ACI 7, and any other color is
    ''' returned unchanged. Both lookups open objects through ObjectId.GetObject, so a transaction
    ''' must already be active around the call.
    ''' </summary>
    Function GetEffectiveColor(entity As Teigha.DatabaseServices.Entity) As Teigha.Colors.Color

        Dim entityColor = entity.Color

        If entityColor.ColorIndex = 256 Then

            Dim layerId = entity.Database.LayerTableId

            ' layerId is reused: it starts as the layer table's id and becomes the id of the
            ' record named by entity.Layer.
            layerId = CType(layerId.GetObject(OpenMode.ForRead), Teigha.DatabaseServices.LayerTable).Item(entity.Layer)

            entityColor = CType(layerId.GetObject(OpenMode.ForRead), Teigha.DatabaseServices.LayerTableRecord).Color

        ElseIf entityColor.ColorIndex = 0 Then

            ' ByBlock is not traced to any block reference; it always falls back to ACI 7.
            entityColor = Teigha.Colors.Color.FromColorIndex(Teigha.Colors.ColorMethod.ByAci, 7)

        End If

        Return entityColor

    End Function

    ''' <summary>
    ''' RGB packs the channels as red + green*256 + blue*65536, so pure red (255,0,0) gives 255 and
    ''' pure blue gives 16711680. This is the VB color order, not the ARGB order of
    ''' Drawing.Color.ToArgb.
    ''' </summary>
    Public Function GetEffectiveRgb(entity As Teigha.DatabaseServices.Entity) As Integer

        Dim entityColor As Teigha.Colors.Color = GetEffectiveColor(entity)
        Return RGB(entityColor.Red, entityColor.Green, entityColor.Blue)

    End Function

    ''' <summary>
    ''' Builds a 12 by 12 bitmap with a one-pixel black border and the given color inside, so 10 by
    ''' 10 pixels carry the color.
    ''' </summary>
    Function CreateSwatchImage(swatchColor As Drawing.Color) As Drawing.Image

        Dim swatch As New Drawing.Bitmap(12, 12)

        For x = 0 To swatch.Width - 1

            For y = 0 To swatch.Height - 1

                ' A pixel belongs to the border when it sits in the first or last column or row,
                ' that is when x or y is 0 or 11.
                If x = 0 Or y = 0 Or x = swatch.Width - 1 Or y = swatch.Height - 1 Then

                    swatch.SetPixel(x, y, Color.Black)

                Else

                    swatch.SetPixel(x, y, swatchColor)

                End If

            Next

        Next

        Return swatch

    End Function

    ''' <summary>
    ''' Paints every non-transparent pixel of overlay onto baseImage and returns it. result is the
    ''' same object as baseImage, so the caller's base image is changed in place. Any pixel with
    ''' alpha above 0 replaces the base pixel outright, with no blending, and both arguments must be
    ''' Bitmaps for the conversions to succeed.
    ''' </summary>
    Function OverlayImage(baseImage As Drawing.Image, overlay As Drawing.Image) As Drawing.Image

        Dim result As Bitmap = baseImage
        Dim overlayBitmap As Bitmap = overlay

        ' The loops run over the base image's size. Where overlay is smaller, GetPixel throws for
        ' the outside pixels and the empty Catch leaves those base pixels untouched.
        For x = 0 To baseImage.Width - 1

            For y = 0 To baseImage.Height - 1

                Try

                    Dim pixel = overlayBitmap.GetPixel(x, y)

                    If pixel.A <> 0 Then

                        result.SetPixel(x, y, pixel)

                    End If


                Catch ex As Exception


                End Try

            Next

        Next

        Return result

    End Function

    ''' <summary>
    ''' Tests the name against a VB Like pattern held in the string table; ExtractLayerName uses the
    ''' same pattern.
    ''' </summary>
    Public Function MatchesLayerPattern(layerName As String) As Boolean

        Return (layerName Like StringDecoding.StringDecoder.GetString44())

    End Function

    Public Function ExtractLayerName(layerName As String) As String

        If layerName Like StringDecoding.StringDecoder.GetString44() Then

            ' Keeps the text before the first vertical bar, so "Site|Walls" gives "Site"; a name
            ' without a bar comes back whole.
            Return layerName.Split("|"c)(0)

        Else

            ' Every name that fails the pattern maps to one fixed string from the string table.
            Return StringDecoding.StringDecoder.GetString45()

        End If

    End Function

    ''' <summary>
    ''' Reads an ObjectId from the item's property named in the string table; the call is late
    ''' bound, so the item may be of any type that has that property. Database.Purge then filters a
    ''' one-element collection. Purge removes ids that are still referenced and erases nothing, so a
    ''' count of 1 afterwards means the object is unreferenced.
    ''' </summary>
    Function IsOrphanedObject(item As Object) As Boolean

        Dim ids As New Teigha.DatabaseServices.ObjectIdCollection
        ids.Add(CType(CallByName(item, StringDecoding.StringDecoder.GetString46(), CallType.Get), Teigha.DatabaseServices.ObjectId))
        JTBW_AutoCAD.Commons1.ThisDatabase.Purge(ids)
        Return ids.Count = 1

    End Function

    ''' <summary>
    ''' Collects every layer id and lets Purge strip those still in use, so the returned collection
    ''' holds only layers that could be purged; nothing is erased. The transaction only scopes the
    ''' reads.
    ''' </summary>
    Function GetUnusedLayerIds() As Teigha.DatabaseServices.ObjectIdCollection

        Dim layerIds As New Teigha.DatabaseServices.ObjectIdCollection

        Using trans As Teigha.DatabaseServices.Transaction = JTBW_AutoCAD.Commons1.NewTrans(Nothing)

            Dim layerTableId = JTBW_AutoCAD.Commons1.ThisDatabase.LayerTableId

            Dim layerTable = CType(layerTableId.GetObject(OpenMode.ForRead), Teigha.DatabaseServices.LayerTable)

            For Each layerId As Teigha.DatabaseServices.ObjectId In layerTable

                layerIds.Add(layerId)

            Next

            JTBW_AutoCAD.Commons1.ThisDatabase.Purge(layerIds)

        End Using

        Return layerIds

    End Function

    ''' <summary>
    ''' Walks the block table and keeps each record whose XrefStatus is anything but NotAnXref. It
    ''' stores either the name or the BlockTableRecord itself, and in both cases keys the entry by
    ''' the handle's string, so callers can look entries up by handle.
    ''' </summary>
    Public Function GetXrefBlocks(Optional namesOnly As Boolean = False) As Collection

        Dim xrefs As New Collection

        Using trans As Teigha.DatabaseServices.Transaction = JTBW_AutoCAD.Commons1.NewTrans(Nothing)

            Dim blockTable = CType(trans.GetObject(JTBW_AutoCAD.Commons1.ThisDatabase.BlockTableId, OpenMode.ForRead), Teigha.DatabaseServices.BlockTable)

            ' Any exception, such as a record that cannot be opened, ends the walk, and the
            ' collection is returned with the entries found up to that point.
            Try

                For Each blockId As Teigha.DatabaseServices.ObjectId In blockTable

                    Dim block = CType(trans.GetObject(blockId, OpenMode.ForRead), Teigha.DatabaseServices.BlockTableRecord)

                    If block.XrefStatus <> Teigha.DatabaseServices.XrefStatus.NotAnXref Then

                        If namesOnly Then

                            xrefs.Add(block.Name, block.Handle.ToString)

                        Else

                            xrefs.Add(block, block.Handle.ToString)

                        End If

                    End If

                Next

            Catch ex As Exception


            End Try

        End Using

        Return xrefs

    End Function

    ''' <summary>
    ''' Falls back to the active document. With no document it returns 0.
    ''' </summary>
    Function CountLayers(Optional document As Bricscad.ApplicationServices.Document = Nothing) As Integer

        If document Is Nothing Then document = JTBW_AutoCAD.Commons1.ThisDocument

        If document Is Nothing Then Return 0

        Dim layerCount As Integer

        Using trans As Teigha.DatabaseServices.Transaction = JTBW_AutoCAD.Commons1.NewTrans(Nothing)

            ' Each record is opened before it is counted. If an exception stops the loop, the
            ' message goes to the command line and the count so far is returned, for example 7
            ' when the eighth record fails.
            Try

                Dim layerTable = CType(trans.GetObject(document.Database.LayerTableId, OpenMode.ForWrite), Teigha.DatabaseServices.LayerTable)

                For Each layerId As Teigha.DatabaseServices.ObjectId In layerTable

                    layerId.GetObject(OpenMode.ForRead)

                    layerCount += 1

                Next

            Catch ex As Exception

                JTBW_AutoCAD.Commons1.ThisEditor.WriteMessage(StringDecoding.StringDecoder.GetString47() & ex.Message & StringDecoding.StringDecoder.GetString48())

            End Try

            ' Return inside Using still disposes the transaction.
            Return layerCount

        End Using

    End Function

    ''' <summary>
    ''' The unit system variable selects metric (1) or the other unit set here. These labels must
    ''' match FormatLineWeight's output exactly, because the dialog preselects by that text and
    ''' ParseLineWeight maps the chosen text back.
    ''' </summary>
    Public Function GetLineWeightLabels(Optional forLayer As Boolean = True) As String()

        ' Both branches give 25 labels for layers. For other objects, the labels FormatLineWeight
        ' returns for ByBlock and ByLineWeightDefault are put in front of the same list, making
        ' 27.
        If CadApp.GetSystemVariable(StringDecoding.StringDecoder.GetString49()) = 1 Then

            If forLayer = True Then

                ' The first entry is the label FormatLineWeight gives ByLayer, followed by 24
                ' labels, one for each numeric weight.
                Return {StringDecoding.StringDecoder.GetString50(), StringDecoding.StringDecoder.GetString51(), StringDecoding.StringDecoder.GetString52(), StringDecoding.StringDecoder.GetString53(), StringDecoding.StringDecoder.GetString54(), StringDecoding.StringDecoder.GetString55(), StringDecoding.StringDecoder.GetString56(), StringDecoding.StringDecoder.GetString57(), StringDecoding.StringDecoder.GetString58(), StringDecoding.StringDecoder.GetString59(), StringDecoding.StringDecoder.GetString60(), StringDecoding.StringDecoder.GetString61(), StringDecoding.StringDecoder.GetString62(), StringDecoding.StringDecoder.GetString63(), StringDecoding.StringDecoder.GetString64(), StringDecoding.StringDecoder.GetString65(), StringDecoding.StringDecoder.GetString66(), StringDecoding.StringDecoder.GetString67(), StringDecoding.StringDecoder.GetString68(), StringDecoding.StringDecoder.GetString69(), StringDecoding.StringDecoder.GetString70(), StringDecoding.StringDecoder.GetString71(), StringDecoding.StringDecoder.GetString72(), StringDecoding.StringDecoder.GetString73(), StringDecoding.StringDecoder.GetString74()}

            Else

                Return {StringDecoding.StringDecoder.GetString75(), StringDecoding.StringDecoder.GetString76(), StringDecoding.StringDecoder.GetString50(), StringDecoding.StringDecoder.GetString51(), StringDecoding.StringDecoder.GetString52(), StringDecoding.StringDecoder.GetString53(), StringDecoding.StringDecoder.GetString54(), StringDecoding.StringDecoder.GetString55(), StringDecoding.StringDecoder.GetString56(), StringDecoding.StringDecoder.GetString57(), StringDecoding.StringDecoder.GetString58(), StringDecoding.StringDecoder.GetString59(), StringDecoding.StringDecoder.GetString60(), StringDecoding.StringDecoder.GetString61(), StringDecoding.StringDecoder.GetString62(), StringDecoding.StringDecoder.GetString63(), StringDecoding.StringDecoder.GetString64(), StringDecoding.StringDecoder.GetString65(), StringDecoding.StringDecoder.GetString66(), StringDecoding.StringDecoder.GetString67(), StringDecoding.StringDecoder.GetString68(), StringDecoding.StringDecoder.GetString69(), StringDecoding.StringDecoder.GetString70(), StringDecoding.StringDecoder.GetString71(), StringDecoding.StringDecoder.GetString72(), StringDecoding.StringDecoder.GetString73(), StringDecoding.StringDecoder.GetString74()}

            End If

        Else

            If forLayer = True Then

                ' Same layout as the metric list: the ByLayer label is shared and the 24 numeric
                ' labels are in the other unit.
                Return {StringDecoding.StringDecoder.GetString50(), StringDecoding.StringDecoder.GetString77(), StringDecoding.StringDecoder.GetString78(), StringDecoding.StringDecoder.GetString79(), StringDecoding.StringDecoder.GetString80(), StringDecoding.StringDecoder.GetString81(), StringDecoding.StringDecoder.GetString82(), StringDecoding.StringDecoder.GetString83(), StringDecoding.StringDecoder.GetString84(), StringDecoding.StringDecoder.GetString85(), StringDecoding.StringDecoder.GetString86(), StringDecoding.StringDecoder.GetString87(), StringDecoding.StringDecoder.GetString88(), StringDecoding.StringDecoder.GetString89(), StringDecoding.StringDecoder.GetString90(), StringDecoding.StringDecoder.GetString91(), StringDecoding.StringDecoder.GetString92(), StringDecoding.StringDecoder.GetString93(), StringDecoding.StringDecoder.GetString94(), StringDecoding.StringDecoder.GetString95(), StringDecoding.StringDecoder.GetString96(), StringDecoding.StringDecoder.GetString97(), StringDecoding.StringDecoder.GetString98(), StringDecoding.StringDecoder.GetString99(), StringDecoding.StringDecoder.GetString100()}

            Else

                Return {StringDecoding.StringDecoder.GetString75(), StringDecoding.StringDecoder.GetString76(), StringDecoding.StringDecoder.GetString50(), StringDecoding.StringDecoder.GetString77(), StringDecoding.StringDecoder.GetString78(), StringDecoding.StringDecoder.GetString79(), StringDecoding.StringDecoder.GetString80(), StringDecoding.StringDecoder.GetString81(), StringDecoding.StringDecoder.GetString82(), StringDecoding.StringDecoder.GetString83(), StringDecoding.StringDecoder.GetString84(), StringDecoding.StringDecoder.GetString85(), StringDecoding.StringDecoder.GetString86(), StringDecoding.StringDecoder.GetString87(), StringDecoding.StringDecoder.GetString88(), StringDecoding.StringDecoder.GetString89(), StringDecoding.StringDecoder.GetString90(), StringDecoding.StringDecoder.GetString91(), StringDecoding.StringDecoder.GetString92(), StringDecoding.StringDecoder.GetString93(), StringDecoding.StringDecoder.GetString94(), StringDecoding.StringDecoder.GetString95(), StringDecoding.StringDecoder.GetString96(), StringDecoding.StringDecoder.GetString97(), StringDecoding.StringDecoder.GetString98(), StringDecoding.StringDecoder.GetString99(), StringDecoding.StringDecoder.GetString100()}

            End If

        End If

    End Function

    ''' <summary>
    ''' Finds the layout dictionary entry whose Layout.LayoutName equals the current layout's name.
    ''' If no entry matches, the Nothing assigned below is returned, which for an ObjectId is the
    ''' null id.
    ''' </summary>
    Function GetCurrentLayoutId() As Teigha.DatabaseServices.ObjectId

        Dim layoutId As Teigha.DatabaseServices.ObjectId = Nothing
        Dim layoutName As String = Teigha.DatabaseServices.LayoutManager.Current.CurrentLayout

        Using trans As Teigha.DatabaseServices.Transaction = JTBW_AutoCAD.Commons1.NewTrans(Nothing)

            Dim layouts = CType(trans.GetObject(JTBW_AutoCAD.Commons1.ThisDatabase.LayoutDictionaryId, OpenMode.ForRead), Teigha.DatabaseServices.DBDictionary)

            For Each entry As Teigha.DatabaseServices.DBDictionaryEntry In layouts

                If CType(trans.GetObject(entry.Value, OpenMode.ForRead), Teigha.DatabaseServices.Layout).LayoutName = layoutName Then

                    layoutId = entry.Value : Exit For

                End If

            Next

        End Using

        Return layoutId

    End Function

    ''' <summary>
    ''' Drops the first count characters, so ("ABCDE", 2) gives "CDE". String.Remove throws
    ''' ArgumentOutOfRangeException when count is negative or exceeds the length.
    ''' </summary>
    Public Function RemoveLeadingChars(text As String, count As Integer) As String

        Return text.Remove(0, count)

    End Function

    ''' <summary>
    ''' Drops the last count characters: ("ABCDE", 2) calls Remove(3, 2) and returns "ABC". A count
    ''' above the length makes the start index negative, and Remove throws.
    ''' </summary>
    Public Function RemoveTrailingChars(text As String, count As Integer) As String

        Return text.Remove(text.Length - count, count)

    End Function

    ''' <summary>
    ''' Appends to a fixed file in the user's temp folder and creates it on first use. WriteAllText
    ''' adds no line break, so entries are separated only by what the prefix string and the message
    ''' contain.
    ''' </summary>
    Sub WriteToTempLog(message As String)
        My.Computer.FileSystem.WriteAllText(My.Computer.FileSystem.SpecialDirectories.Temp & StringDecoding.StringDecoder.GetString101(), StringDecoding.StringDecoder.GetString102() & message, True)
    End Sub

    ''' <summary>
    ''' Turns a LineWeight into its display label. The three special values each have a fixed label.
    ''' Numeric values are in hundredths of a millimetre and are formatted in the unit chosen by the
    ''' system variable that GetLineWeightLabels reads.
    ''' </summary>
    Public Function FormatLineWeight(weight As Teigha.DatabaseServices.LineWeight) As String

        Select Case weight

            Case Teigha.DatabaseServices.LineWeight.ByLayer

                Return StringDecoding.StringDecoder.GetString50()

            Case Teigha.DatabaseServices.LineWeight.ByLineWeightDefault

                Return StringDecoding.StringDecoder.GetString76()

            Case Teigha.DatabaseServices.LineWeight.ByBlock

                Return StringDecoding.StringDecoder.GetString75()

            Case Else

                If CadApp.GetSystemVariable(StringDecoding.StringDecoder.GetString49()) = 1 Then

                    ' Metric: the enum value is divided by 100, so LineWeight025 (25) becomes 0.25
                    ' before formatting and the string replacement.
                    Return (weight / 100).ToString(StringDecoding.StringDecoder.GetString103()).Replace(StringDecoding.StringDecoder.GetString21(), StringDecoding.StringDecoder.GetString104())

                Else

                    ' Other unit: the table below maps each weight to a whole number of
                    ' thousandths, so LineWeight025 gives 10 and then 0.010 before formatting. A
                    ' value not listed, such as LineWeight000, leaves thousandths at 0.
                    ' ParseLineWeight holds the reverse table, so the two must change together.
                    Dim thousandths As Double

                    Select Case weight

                        Case Teigha.DatabaseServices.LineWeight.LineWeight005

                            thousandths = 2

                        Case Teigha.DatabaseServices.LineWeight.LineWeight009

                            thousandths = 4

                        Case Teigha.DatabaseServices.LineWeight.LineWeight013

                            thousandths = 5

                        Case Teigha.DatabaseServices.LineWeight.LineWeight015

                            thousandths = 6

                        Case Teigha.DatabaseServices.LineWeight.LineWeight018

                            thousandths = 7

                        Case Teigha.DatabaseServices.LineWeight.LineWeight020

                            thousandths = 8

                        Case Teigha.DatabaseServices.LineWeight.LineWeight025

                            thousandths = 10

                        Case Teigha.DatabaseServices.LineWeight.LineWeight030

                            thousandths = 12

                        Case Teigha.DatabaseServices.LineWeight.LineWeight035

                            thousandths = 14

                        Case Teigha.DatabaseServices.LineWeight.LineWeight040

                            thousandths = 16

                        Case Teigha.DatabaseServices.LineWeight.LineWeight050

                            thousandths = 20

                        Case Teigha.DatabaseServices.LineWeight.LineWeight053

                            thousandths = 21

                        Case Teigha.DatabaseServices.LineWeight.LineWeight060

                            thousandths = 24

                        Case Teigha.DatabaseServices.LineWeight.LineWeight070

                            thousandths = 28

                        Case Teigha.DatabaseServices.LineWeight.LineWeight080

                            thousandths = 31

                        Case Teigha.DatabaseServices.LineWeight.LineWeight090

                            thousandths = 35

                        Case Teigha.DatabaseServices.LineWeight.LineWeight100

                            thousandths = 39

                        Case Teigha.DatabaseServices.LineWeight.LineWeight106

                            thousandths = 42

                        Case Teigha.DatabaseServices.LineWeight.LineWeight120

                            thousandths = 47

                        Case Teigha.DatabaseServices.LineWeight.LineWeight140

                            thousandths = 55

                        Case Teigha.DatabaseServices.LineWeight.LineWeight158

                            thousandths = 62

                        Case Teigha.DatabaseServices.LineWeight.LineWeight200

                            thousandths = 79

                        Case Teigha.DatabaseServices.LineWeight.LineWeight211

                            thousandths = 83

                    End Select

                    ' The suffix string is appended after the number is formatted and its
                    ' replacement applied.
                    Return String.Concat((thousandths / 1000).ToString(StringDecoding.StringDecoder.GetString105()).Replace(StringDecoding.StringDecoder.GetString21(), StringDecoding.StringDecoder.GetString104()), StringDecoding.StringDecoder.GetString106())

                End If

        End Select

    End Function

    ''' <summary>
    ''' Reverses FormatLineWeight. The three special labels are matched by exact text. Every other
    ''' label is read with Val, which takes the leading number, stops at the first character it
    ''' cannot parse and always uses a period as the decimal point.
    ''' </summary>
    Public Function ParseLineWeight(label As String) As Teigha.DatabaseServices.LineWeight

        Select Case label

            Case StringDecoding.StringDecoder.GetString50()

                Return Teigha.DatabaseServices.LineWeight.ByLayer

            Case StringDecoding.StringDecoder.GetString75()

                Return Teigha.DatabaseServices.LineWeight.ByBlock

            Case StringDecoding.StringDecoder.GetString76()

                Return Teigha.DatabaseServices.LineWeight.ByLineWeightDefault

            Case Else

                If CadApp.GetSystemVariable(StringDecoding.StringDecoder.GetString49()) = 1 Then

                    ' Metric: "0.25" gives 0.25 * 100 = 25, and the implicit conversion to
                    ' LineWeight rounds that to LineWeight025. The rounding also absorbs tiny
                    ' floating-point errors in the product.
                    Return Val(label) * 100

                Else

                    ' Other unit: the product is compared exactly with the table's whole numbers,
                    ' so 0.010 gives 10 and then LineWeight025. A value that matches no case
                    ' reaches End Function and returns the enum's default, 0.
                    Select Case (Val(label) * 1000)

                        Case 2

                            Return Teigha.DatabaseServices.LineWeight.LineWeight005

                        Case 4

                            Return Teigha.DatabaseServices.LineWeight.LineWeight009

                        Case 5

                            Return Teigha.DatabaseServices.LineWeight.LineWeight013

                        Case 6

                            Return Teigha.DatabaseServices.LineWeight.LineWeight015

                        Case 7

                            Return Teigha.DatabaseServices.LineWeight.LineWeight018

                        Case 8

                            Return Teigha.DatabaseServices.LineWeight.LineWeight020

                        Case 10

                            Return Teigha.DatabaseServices.LineWeight.LineWeight025

                        Case 12

                            Return Teigha.DatabaseServices.LineWeight.LineWeight030

                        Case 14

                            Return Teigha.DatabaseServices.LineWeight.LineWeight035

                        Case 16

                            Return Teigha.DatabaseServices.LineWeight.LineWeight040

                        Case 20

                            Return Teigha.DatabaseServices.LineWeight.LineWeight050

                        Case 21

                            Return Teigha.DatabaseServices.LineWeight.LineWeight053

                        Case 24

                            Return Teigha.DatabaseServices.LineWeight.LineWeight060

                        Case 28

                            Return Teigha.DatabaseServices.LineWeight.LineWeight070

                        Case 31

                            Return Teigha.DatabaseServices.LineWeight.LineWeight080

                        Case 35

                            Return Teigha.DatabaseServices.LineWeight.LineWeight090

                        Case 39

                            Return Teigha.DatabaseServices.LineWeight.LineWeight100

                        Case 42

                            Return Teigha.DatabaseServices.LineWeight.LineWeight106

                        Case 47

                            Return Teigha.DatabaseServices.LineWeight.LineWeight120

                        Case 55

                            Return Teigha.DatabaseServices.LineWeight.LineWeight140

                        Case 62

                            Return Teigha.DatabaseServices.LineWeight.LineWeight158

                        Case 79

                            Return Teigha.DatabaseServices.LineWeight.LineWeight200

                        Case 83

                            Return Teigha.DatabaseServices.LineWeight.LineWeight211

                    End Select

                End If

        End Select

    End Function

    ''' <summary>
    ''' Shows a single-select list of the labels from GetLineWeightLabels, with the current weight
    ''' preselected and the dialog modal to the host window. On OK the chosen label is parsed into
    ''' newWeight. On Cancel newWeight is left as the caller passed it, so callers should read it
    ''' only after OK.
    ''' </summary>
    Public Function ShowLineWeightDialog(currentWeight As Teigha.DatabaseServices.LineWeight, ByRef newWeight As Teigha.DatabaseServices.LineWeight, Optional forLayer As Boolean = True) As DialogResult

        Dim labels() As String

        Dim dialog As New Toolbox.SelectObjectsDialog

        dialog.MultiSelect = False

        labels = GetLineWeightLabels(forLayer)

        dialog.PopulateItems(labels, StringDecoding.StringDecoder.GetString45(), StringDecoding.StringDecoder.GetString45(), 0.9)

        dialog.MyListView.HeaderStyle = ColumnHeaderStyle.None

        dialog.Title = StringDecoding.StringDecoder.GetString107()

        ' Preselection works by text, so it finds an entry only when FormatLineWeight's label
        ' appears in the list; ByBlock, for example, has no entry in the layer list.
        dialog.SelectItem = FormatLineWeight(currentWeight)

        dialog.MyListView.HideSelection = False

        CadApp.ShowModalDialog(dialog.MyForm)

        ' The dialog object keeps its result after the modal call returns, and that result decides
        ' OK or Cancel here.
        If dialog.DialogResult = Windows.Forms.DialogResult.OK Then

            newWeight = ParseLineWeight(CStr(dialog.SelectItem))

            Return DialogResult.OK

        Else

            Return DialogResult.Cancel

        End If

    End Function

End Module

''' <summary>
''' Gives typed access to the md_Commands resources. ResourceManager is created from this assembly
''' on first access, and each getter looks up one key from the string table using Culture. Culture
''' stays Nothing until it is set, so the current UI culture applies by default, and a key missing
''' from the resources yields Nothing.
''' </summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
Friend Class CommandResources

    Private Shared resourceMan As Global.System.Resources.ResourceManager
    Private Shared resourceCulture As Global.System.Globalization.CultureInfo

    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
    Friend Sub New()
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            ' The manager is created once and cached, and later calls reuse it.
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("md_Commands", GetType(CommandResources).Assembly)
                resourceMan = temp
            End If
            Return resourceMan
        End Get
    End Property

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
        Get
            Return resourceCulture
        End Get
        Set(ByVal value As Global.System.Globalization.CultureInfo)
            resourceCulture = value
        End Set
    End Property

    Friend Shared Function GetPromptText() As String
        Return ResourceManager.GetString(StringDecoding.StringDecoder.GetString108(), resourceCulture)
    End Function

    Friend Shared Function GetErrorText() As String
        Return ResourceManager.GetString(StringDecoding.StringDecoder.GetString109(), resourceCulture)
    End Function

    Friend Shared Function GetHelpText() As String
        Return ResourceManager.GetString(StringDecoding.StringDecoder.GetString110(), resourceCulture)
    End Function

    Friend Shared Function GetLabelText() As String
        Return ResourceManager.GetString(StringDecoding.StringDecoder.GetString111(), resourceCulture)
    End Function

End Class
