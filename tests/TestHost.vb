Imports Bricscad.ApplicationServices
Imports Teigha.Colors
Imports Teigha.DatabaseServices
Imports Xunit

' The host and the plug-in are shared by all tests, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Does the host's part for the tests: drawings, layers, and the message pump that Windows Forms timers need.
''' </summary>
Module TestHost

    ''' <summary>
    ''' Closes every drawing and opens a new one, with the plug-in loaded as the host loads it.
    ''' </summary>
    Function OpenDrawing() As Document
        While Application.DocumentManager.Count > 0
            CloseDrawing()
        End While
        If Commands.JTBW_License Is Nothing Then PluginStartup.ActivateLicense()
        Return Application.DocumentManager.Add()
    End Function

    ''' <summary>
    ''' Closes the active drawing once the notifiers' batches on it have ended, as they end while a user works.
    ''' </summary>
    Sub CloseDrawing()
        Pump(600)
        Application.DocumentManager.MdiActiveDocument.CloseAndDiscard()
    End Sub

    Function AddLayer(name As String, colorIndex As Short, weight As LineWeight) As LayerTableRecord
        Dim db = Application.DocumentManager.MdiActiveDocument.Database
        Dim layer As New LayerTableRecord With {.Name = name, .Color = Color.FromColorIndex(ColorMethod.ByAci, colorIndex), .LineWeight = weight}
        Using tr = db.TransactionManager.StartTransaction()
            CType(tr.GetObject(db.LayerTableId, OpenMode.ForWrite), LayerTable).Add(layer)
            tr.AddNewlyCreatedDBObject(layer, True)
            tr.Commit()
        End Using
        Return layer
    End Function

    ''' <summary>
    ''' Pumps messages until the condition holds or the time is up.
    ''' </summary>
    Function Pump(milliseconds As Integer, Optional done As Func(Of Boolean) = Nothing) As Boolean
        Dim deadline = DateTime.Now.AddMilliseconds(milliseconds)
        While DateTime.Now < deadline
            If done IsNot Nothing AndAlso done() Then Return True
            Windows.Forms.Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        Return done IsNot Nothing AndAlso done()
    End Function

    ''' <summary>
    ''' What the action writes on the command line.
    ''' </summary>
    Function CommandLine(action As Action) As String
        Dim out = Console.Out, text As New IO.StringWriter
        Console.SetOut(text)
        Try
            action()
        Finally
            Console.SetOut(out)
        End Try
        Return text.ToString()
    End Function

End Module
