Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports JTBW_AutoCAD

''' <summary>
''' The palette's content: the active drawing's layers with colour and lineweight, kept current by a
''' LayersChangeNotifier. Rows are keyed by the layer's ObjectId text, as the notifier keys its records.
''' </summary>
Public Class ucLayersProps

    Private WithEvents Notifier As New LayersChangeNotifier

    Public Sub New()
        InitializeComponent()
        Notifier.Start()
        LoadLayers(ThisDocument())
    End Sub

    ''' <summary>
    ''' Fills the list from the drawing's layer table; with no drawing the list stays empty.
    ''' </summary>
    Private Sub LoadLayers(NewDoc As Document) Handles Notifier.DocActivate
        lvLayers.Items.Clear()
        If NewDoc Is Nothing Then Return

        Using tr = NewTrans(NewDoc.Database)
            For Each layerId As ObjectId In CType(tr.GetObject(NewDoc.Database.LayerTableId, OpenMode.ForRead), LayerTable)
                ShowLayer(tr.GetObject(layerId, OpenMode.ForRead))
            Next
            tr.Commit()
        End Using

        MarkCurrentLayer()
    End Sub

    ''' <summary>
    ''' Adds the layer's row, or refreshes it when the layer is listed already.
    ''' </summary>
    Private Sub ShowLayer(Layer As LayerTableRecord) Handles Notifier.LayerAdded, Notifier.LayerModified
        Dim key = Layer.ObjectId.ToString
        Dim item = lvLayers.Items(key)

        If item Is Nothing Then
            item = lvLayers.Items.Add(key, "", "")
            item.SubItems.AddRange({"", ""})
            item.Tag = Layer.ObjectId
        End If

        Dim swatchKey = Layer.Color.ColorIndex.ToString
        If Not ilSwatches.Images.ContainsKey(swatchKey) Then ilSwatches.Images.Add(swatchKey, CreateSwatchImage(Color.FromArgb(Layer.Color.Red, Layer.Color.Green, Layer.Color.Blue)))

        item.Text = Layer.Name
        item.ImageKey = swatchKey
        item.SubItems(1).Text = swatchKey
        item.SubItems(2).Text = FormatLineWeight(Layer.LineWeight)
    End Sub

    Private Sub RemoveLayer(LayerID As ObjectId) Handles Notifier.LayerErased
        lvLayers.Items.RemoveByKey(LayerID.ToString)
    End Sub

    ''' <summary>
    ''' The current layer's row is shown in bold.
    ''' </summary>
    Private Sub MarkCurrentLayer() Handles Notifier.CurrentLayerChanged
        If ThisDatabase() Is Nothing Then Return
        Dim current = ThisDatabase().Clayer.ToString

        For Each item As ListViewItem In lvLayers.Items
            item.Font = New Font(lvLayers.Font, If(item.Name = current, FontStyle.Bold, FontStyle.Regular))
        Next
    End Sub

    Private Sub Notifier_AreChanging() Handles Notifier.AreChanging
        lvLayers.BeginUpdate()
    End Sub

    Private Sub Notifier_ChangesDone() Handles Notifier.ChangesDone
        lvLayers.EndUpdate()
    End Sub

    ''' <summary>
    ''' Edits the layer's lineweight; the notifier then refreshes the row.
    ''' </summary>
    Private Sub lvLayers_DoubleClick(sender As Object, e As EventArgs) Handles lvLayers.DoubleClick
        If lvLayers.SelectedItems.Count = 0 Then Return
        Dim newWeight As LineWeight

        Using tr = NewTrans()
            Dim layer As LayerTableRecord = tr.GetObject(lvLayers.SelectedItems(0).Tag, OpenMode.ForWrite)
            If ShowLineWeightDialog(layer.LineWeight, newWeight) = DialogResult.OK Then layer.LineWeight = newWeight
            tr.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Keeps the palette's width for the next LAYERPALETTE.
    ''' </summary>
    Friend Sub SaveSettings()
        My.Settings.FormWidth = Width
    End Sub

End Class
