Option Explicit On
Option Strict On
Option Infer Off

Imports StringDecoding.StringDecoder
Imports JTBW_AutoCAD.Commons1
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices

Module PlotModeMonitor

    Private tickTimer As Windows.Forms.Timer
    Public ResultLines As String()
    Private savedVariableValue As Integer

    Public Sub Start()
        ' A drawing that already uses named plot styles is left untouched, and ResultLines keeps
        ' its previous value.
        If ThisDatabase.PlotStyleMode Then Exit Sub
        Dim t As Transaction = NewTrans(Nothing)

        Using t
            savedVariableValue = CInt(Application.GetSystemVariable(GetString124()))
            Application.SetSystemVariable(GetString124(), 1)
            t.Commit()
        End Using

        tickTimer = New Windows.Forms.Timer
        tickTimer.Interval = 500
        tickTimer.Enabled = True
        AddHandler tickTimer.Tick, AddressOf RunCommand
    End Sub

    Private Sub RunCommand(sender As Object, e As EventArgs)
        ' Disposing the timer on its first tick makes each handler run only once.
        tickTimer.Dispose()

        Dim t As Transaction = NewTrans(Nothing)

        Using t
            ThisDocument.SendStringToExecute(GetString125(), False, False, False)
            t.Commit()
        End Using

        tickTimer = New Windows.Forms.Timer
        tickTimer.Interval = 500
        tickTimer.Enabled = True
        AddHandler tickTimer.Tick, AddressOf ReadResults
    End Sub

    Private Sub ReadResults(sender As Object, e As EventArgs)
        Dim k As New List(Of String)
        Dim l As String
        Dim m As String
        Dim n As String

        tickTimer.Dispose()
        l = IO.Path.GetTempFileName()
        m = CStr(Application.GetSystemVariable(GetString126()))
        My.Computer.FileSystem.CopyFile(m, l, True)
        n = FileIO.FileSystem.ReadAllText(l)
        FileIO.FileSystem.DeleteFile(l)

        If n Like GetString127() Then
            ' Keeps only the text after the last marker, so older runs in the log are ignored.
            n = n.Split(New String() {GetString128()}, StringSplitOptions.None)(n.Split(New String() {GetString128()}, StringSplitOptions.None).Length - 1)

            ' Splits on CR alone; the LF left at each line start is removed by Trim.
            For Each x As String In n.Split(CChar(vbCr))

                If x Like GetString129() Then Continue For
                If x Like GetString130() Then Exit For

                k.Add(x.Trim())
            Next
        End If

        Application.SetSystemVariable(GetString124(), savedVariableValue)
        ' Empty when the log does not match the pattern.
        ResultLines = k.ToArray
    End Sub

End Module
