' Watches the active drawing's layer table and reports changes to subscribers in batches.
' StartUnderlayingDoc hooks application, document, database and per-layer events, and
' FreezeUnderlayingDoc removes them again; LayerTableIDs being Nothing marks the detached state.
' Each event handler funnels into NotifyLayerChange, which records layer ids in keyed collections
' and starts a 500 ms timer. The timer tick detaches, turns the added, removed and modified sets
' into LayerAdded, LayerErased and LayerModified events between AreChanging and ChangesDone, then
' reattaches to whatever document is current at that point.
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Runtime
Imports JTBW_AutoCAD
Imports StringDecoding


''' <summary>
''' Start must be called before any change is reported, and Freeze detaches every handler so the
''' instance stops reporting.
''' </summary>
Public Class LayersChangeNotifier

    ''' <summary>
    ''' The Tick handler is attached when a batch starts and detached when the batch is processed,
    ''' so it runs only while changes are pending.
    ''' </summary>
    Dim tiChangeNotifier As New System.Windows.Forms.Timer()
    ''' <summary>
    ''' Set when the watched system variable changes, then cleared and turned into a single
    ''' CurrentLayerChanged event by the next processed tick.
    ''' </summary>
    Dim bChangesForCLC As Boolean
    ''' <summary>
    ''' The three pending sets are keyed by the ObjectId string, so a layer appears at most once in
    ''' each however many events it raises within one batch; they are replaced with new collections
    ''' after each batch.
    ''' </summary>
    Dim LayersIDModified As New Collection()
    Dim LayersIDAdded As New Collection()
    Dim LayersIDRemoved As New Collection()
    Dim dcmDocuments As DocumentCollection
    Dim docMyDoc As Document
    Dim dbMyDoc As Database

    Public Event DocActivate(NewDoc As Document)
    Public Event CurrentLayerChanged()
    Public Event AreChanging()
    Public Event ChangesDone()
    Public Event LayerModified(Layer As LayerTableRecord)
    Public Event LayerErased(LayerID As ObjectId)
    Public Event LayerAdded(Layer As LayerTableRecord)

    ''' <summary>
    ''' Ids of layer records whose events are hooked, keyed by ObjectId string; Nothing means
    ''' detached, while an empty collection means attached with no document.
    ''' </summary>
    Dim LayerTableIDs As Collection

    Sub New()
        dcmDocuments = Application.DocumentManager
        docMyDoc = ThisDocument()
    End Sub


    ''' <summary>
    ''' Does nothing when already detached, so repeated calls are harmless.
    ''' </summary>
    Sub Freeze()
        If LayerTableIDs Is Nothing Then Return
        FreezeUnderlayingDoc()
    End Sub

    Private Sub FreezeUnderlayingDoc()
        If docMyDoc IsNot Nothing AndAlso Not docMyDoc.IsDisposed Then

            If LayerTableIDs IsNot Nothing Then
                ' Records are opened only to reach their event sources for unhooking, and a
                ' failure on one record is swallowed so the rest are still unhooked.
                Using tr = NewTrans()
                    If tr Is Nothing Then Return
                    Dim myLayerTableRecord As LayerTableRecord

                    For Each myLTRID As ObjectId In LayerTableIDs
                        Try
                            myLayerTableRecord = tr.GetObject(myLTRID, OpenMode.ForRead)
                            RemoveLayerTableRecord(myLayerTableRecord)
                        Catch ex As System.Exception
                        End Try
                    Next

                    tr.Commit()
                End Using
            End If
            ' Exceptions here are ignored so that detaching still reaches the application-level
            ' handlers below.
            Try
                RemoveHandler dbMyDoc.ObjectAppended, AddressOf dbMyDoc_ObjectAppended
                RemoveHandler dbMyDoc.ObjectUnappended, AddressOf dbMyDoc_ObjectUnappended
                RemoveHandler dbMyDoc.ObjectErased, AddressOf dbMyDoc_ObjectErased
            Catch ex As System.Exception

            End Try
        End If

        Try
            RemoveHandler Application.BeginQuit, AddressOf LayersChangeNotifier_BeginQuit
            RemoveHandler Application.SystemVariableChanged, AddressOf Application_SystemVariableChanged
            RemoveHandler Application.DocumentManager.DocumentActivated, AddressOf Application_DocumentActivated
            RemoveHandler Application.DocumentManager.DocumentToBeDestroyed, AddressOf Application_DocumentToBeDestroyed
        Catch ex As System.Exception

        End Try
        ' Resetting to Nothing is what lets the next StartUnderlayingDoc attach again.
        LayerTableIDs = Nothing
    End Sub

    Sub Start()
        StartUnderlayingDoc()
    End Sub

    ''' <summary>
    ''' Saves the Commands.ucLayers settings and My.Settings when the application begins to quit.
    ''' </summary>
    Private Sub LayersChangeNotifier_BeginQuit(sender As Object, e As System.EventArgs)
        If Commands.ucLayers IsNot Nothing Then Commands.ucLayers.SaveSettings()
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' The Nothing guard means a call while already attached adds no duplicate handlers. With NoDoc
    ''' True only the application-level handlers are attached, and the empty collection still marks
    ''' the attached state.
    ''' </summary>
    Private Sub StartUnderlayingDoc(Optional NoDoc As Boolean = False)
        If LayerTableIDs Is Nothing Then

            AddHandler Application.BeginQuit, AddressOf LayersChangeNotifier_BeginQuit
            AddHandler Application.DocumentManager.DocumentActivated, AddressOf Application_DocumentActivated
            AddHandler Application.DocumentManager.DocumentToBeDestroyed, AddressOf Application_DocumentToBeDestroyed

            If NoDoc Then
                docMyDoc = Nothing
                dbMyDoc = Nothing
            Else
                docMyDoc = ThisDocument()
                dbMyDoc = ThisDatabase()
            End If

            LayerTableIDs = New Collection

            ' Database and system-variable handlers are attached only when there is a document to
            ' watch.
            If docMyDoc IsNot Nothing Then
                AddHandler Application.SystemVariableChanged, AddressOf Application_SystemVariableChanged
                AddHandler dbMyDoc.ObjectAppended, AddressOf dbMyDoc_ObjectAppended
                AddHandler dbMyDoc.ObjectUnappended, AddressOf dbMyDoc_ObjectUnappended
                AddHandler dbMyDoc.ObjectErased, AddressOf dbMyDoc_ObjectErased
                Using tr = NewTrans()
                    Dim myLayerTable As LayerTable = tr.GetObject(ThisDatabase().LayerTableId, OpenMode.ForRead)

                    Dim myLayerTableRecord As LayerTableRecord

                    ' Each existing layer record gets its handlers here, and layers created later
                    ' get them through dbMyDoc_ObjectAppended.
                    For Each LayerTableRecordId As ObjectId In myLayerTable
                        myLayerTableRecord = tr.GetObject(LayerTableRecordId, OpenMode.ForRead)
                        AddLayerTableRecord(myLayerTableRecord)
                    Next

                    tr.Commit()
                End Using
            End If
        End If
    End Sub

    Private Sub AddLayerTableRecord(Layer As LayerTableRecord)
        Try
            ' The Contains check keeps a record from being hooked twice when it is appended after
            ' the initial scan.
            If LayerTableIDs.Contains(Layer.ObjectId.ToString) = False Then
                LayerTableIDs.Add(Layer.ObjectId, Layer.ObjectId.ToString)
                AddHandler Layer.Modified, AddressOf myLayerTableRecord_Modified
                ' Undoing a modification is reported the same way as a modification.
                AddHandler Layer.ModifyUndone, AddressOf myLayerTableRecord_Modified
                AddHandler Layer.Reappended, AddressOf myLayerTableRecord_Reappended
            End If
        Catch ex As System.Exception

        End Try
    End Sub

    Private Sub RemoveLayerTableRecord(Layer As LayerTableRecord)
        Try
            LayerTableIDs.Remove(Layer.ObjectId.ToString)
            RemoveHandler Layer.Modified, AddressOf myLayerTableRecord_Modified
            RemoveHandler Layer.ModifyUndone, AddressOf myLayerTableRecord_Modified
            RemoveHandler Layer.Reappended, AddressOf myLayerTableRecord_Reappended
        Catch ex As System.Exception

        End Try
    End Sub

    ''' <summary>
    ''' A change to the variable named by the decoder only flags a current-layer change, which the
    ''' next batch reports.
    ''' </summary>
    Private Sub Application_SystemVariableChanged(sender As Object, e As Bricscad.ApplicationServices.SystemVariableChangedEventArgs)
        If e.Name = StringDecoder.GetString31() Then
            LogDebug(StringDecoder.GetString32())
            NotifyLayerChange(Nothing, Nothing, Nothing, True)
        End If
    End Sub

    Private Sub Application_DocumentActivated(sender As Object, e As Bricscad.ApplicationServices.DocumentCollectionEventArgs)
        ' Rehooks only when activation moves to a document other than the watched one, then passes
        ' the new document to subscribers.
        If docMyDoc IsNot ThisDocument() Then
            Try
                FreezeUnderlayingDoc()
                StartUnderlayingDoc()
                RaiseEvent DocActivate(docMyDoc)

                Commands.JTBW_License.CheckLicenseOrTrial(False, 0, False)
            Catch ex As System.Exception
                MsgBox(StringDecoder.GetString33())
            End Try
        End If
    End Sub

    Private Sub Application_DocumentToBeDestroyed(sender As Object, e As Bricscad.ApplicationServices.DocumentCollectionEventArgs)
        Try
            'Hook only on the last databse open in the last window opened
            If dcmDocuments.Count = 1 Then
                Try
                    FreezeUnderlayingDoc()
                    StartUnderlayingDoc(True)
                    RaiseEvent DocActivate(Nothing)
                Catch ex As System.Exception
                End Try
            End If
        Catch ex As System.Exception
            MsgBox(StringDecoder.GetString34())
        End Try
    End Sub

    Private Sub dbMyDoc_ObjectErased(sender As Object, e As ObjectErasedEventArgs)
        Try
            ' Assigning to a LayerTableRecord throws for any other object type, and the empty
            ' Catch turns that into a filter, so only layer records are reported.
            Dim myLayer As LayerTableRecord = e.DBObject
            LogDebug(StringDecoder.GetString35())
            ' An erase counts as a removal and an unerase as an addition.
            If e.Erased Then
                NotifyLayerChange(Nothing, myLayer)
            Else
                NotifyLayerChange(myLayer)
            End If
        Catch ex As System.Exception
        End Try
    End Sub

    Private Sub dbMyDoc_ObjectAppended(sender As Object, e As ObjectEventArgs)
        Try
            Dim myLayer As LayerTableRecord = e.DBObject
            LogDebug(StringDecoder.GetString36())
            ' Hooks the new layer's own events before recording it as added.
            AddLayerTableRecord(myLayer)
            NotifyLayerChange(myLayer)
        Catch ex As System.Exception
        End Try
    End Sub

    Private Sub dbMyDoc_ObjectUnappended(sender As Object, e As ObjectEventArgs)
        Try
            Dim myLayer As LayerTableRecord = e.DBObject
            LogDebug(StringDecoder.GetString37())
            NotifyLayerChange(Nothing, myLayer)
        Catch ex As System.Exception
        End Try
    End Sub

    Private Sub myLayerTableRecord_Modified(sender As Object, e As System.EventArgs)
        'Doesn't matter if we get multiple events from the same layer table record. We get them into a collection
        LogDebug(StringDecoder.GetString38())
        NotifyLayerChange(,, sender)
    End Sub

    ''' <summary>
    ''' A reappended record is reported as added.
    ''' </summary>
    Private Sub myLayerTableRecord_Reappended(sender As Object, e As System.EventArgs)
        LogDebug(StringDecoder.GetString39())
        NotifyLayerChange(sender)
    End Sub

    Sub LogDebug(EventName As String)
    End Sub

    ''' <summary>
    ''' Only the first call in a batch raises AreChanging and starts the timer, and later calls just
    ''' add ids. Adding a key already in a collection throws, which On Error Resume Next swallows,
    ''' so duplicates collapse: three Modified events for one layer within 500 ms leave one entry
    ''' and produce one LayerModified.
    ''' </summary>
    Private Sub NotifyLayerChange(Optional AddedLayer As LayerTableRecord = Nothing,
                           Optional RemovedLayer As LayerTableRecord = Nothing,
                           Optional ModifiedLayer As LayerTableRecord = Nothing,
                           Optional ClayerChanged As Boolean = False)
        'Starts the timer to about 500 milliseconds
        'All calls to this function within this time slice will be deferred
        If tiChangeNotifier.Enabled = False Then
            RaiseEvent AreChanging()
            tiChangeNotifier.Enabled = True
            tiChangeNotifier.Interval = 500
            AddHandler tiChangeNotifier.Tick, AddressOf tiChangeNotifier_Tick
        End If
        On Error Resume Next
        If AddedLayer IsNot Nothing Then LayersIDAdded.Add(AddedLayer.ObjectId, AddedLayer.ObjectId.ToString)
        If RemovedLayer IsNot Nothing Then LayersIDRemoved.Add(RemovedLayer.ObjectId, RemovedLayer.ObjectId.ToString)
        If ModifiedLayer IsNot Nothing Then LayersIDModified.Add(ModifiedLayer.ObjectId, ModifiedLayer.ObjectId.ToString)
        If ClayerChanged Then bChangesForCLC = True
        On Error GoTo 0
    End Sub

    Private Sub tiChangeNotifier_Tick(sender As System.Object, e As System.EventArgs)
        Dim myLayer As LayerTableRecord
        Dim IDLayer As ObjectId
        ' While the variable named by the decoder is nonzero, the tick returns with the handler
        ' and timer still active, so processing retries every 500 ms until it reads zero.
        If Application.GetSystemVariable(StringDecoder.GetString40()) <> 0 Then Exit Sub

        RemoveHandler tiChangeNotifier.Tick, AddressOf tiChangeNotifier_Tick
        ' Detaching first keeps events that subscribers cause while handling this batch from
        ' starting a new one.
        FreezeUnderlayingDoc()
        Try
            Using tr As Transaction = NewTrans()
                'Verify LayersIDAdded and LayersIDRemoved, ensuring they didn't go back to their original state
                For Each IDLayer In LayersIDRemoved
                    If IDLayer.IsErased Then
                        'Square up LayersIDAdded and LayersIDRemoved
                        RaiseEvent LayerErased(IDLayer)
                        If LayersIDModified.Contains(IDLayer.ToString) Then LayersIDModified.Remove(IDLayer.ToString)
                        If LayersIDAdded.Contains(IDLayer.ToString) Then LayersIDAdded.Remove(IDLayer.ToString)
                    End If
                Next

                ' An added layer that is also in the modified set is reported only as added, since
                ' the record is opened in its current state.
                For Each IDLayer In LayersIDAdded
                    If IDLayer.IsErased Then
                        RaiseEvent LayerErased(IDLayer)
                    Else
                        myLayer = tr.GetObject(IDLayer, OpenMode.ForRead)
                        RaiseEvent LayerAdded(myLayer)
                        If LayersIDModified.Contains(IDLayer.ToString) Then LayersIDModified.Remove(IDLayer.ToString)
                    End If
                Next

                ' Layers erased since their change are reported as erased rather than opened.
                For Each IDLayer In LayersIDModified
                    If IDLayer.IsErased Then
                        RaiseEvent LayerErased(IDLayer)
                    Else
                        myLayer = tr.GetObject(IDLayer, OpenMode.ForRead)
                        RaiseEvent LayerModified(myLayer)
                    End If
                Next

                tr.Commit()
            End Using

            If bChangesForCLC = True Then 'We dont't really need a transaction for CLAYER
                bChangesForCLC = False
                RaiseEvent CurrentLayerChanged()
            End If
        Catch ex As System.Exception
            MsgBox(StringDecoder.GetString41())
        End Try

        ' The sets are cleared even when processing failed, so a failing batch is dropped rather
        ' than retried.
        LayersIDModified = New Collection
        LayersIDAdded = New Collection
        LayersIDRemoved = New Collection
        RaiseEvent ChangesDone()
        ' Reattaching rebuilds the hooked layer list from the current document before the timer is
        ' disabled, so the next change starts a fresh batch.
        StartUnderlayingDoc()
        tiChangeNotifier.Enabled = False
        LogDebug(StringDecoder.GetString42())
    End Sub
End Class
