' Runs a document command while a system variable is temporarily set to 1, then collects lines
' from a file whose path comes from another system variable. Start returns at once when
' PlotStyleMode is true; otherwise it saves the variable, sets it and arms a half-second timer.
' RunCommand queues the command and arms a second timer, whose handler ReadResults parses the
' file, restores the variable and fills ResultLines.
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
    ''' <summary>
    ''' Set by Start and written back by ReadResults.
    ''' </summary>
    Private savedVariableValue As Integer

    Public Sub Start()
        If ThisDatabase.PlotStyleMode Then Exit Sub
        Using t As Transaction = NewTrans(Nothing)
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
        ' Disposing on the first tick stops further ticks, so the command is queued only once.
        tickTimer.Dispose()

        Using t As Transaction = NewTrans(Nothing)
            ThisDocument.SendStringToExecute(GetString125(), False, False, False)
            t.Commit()
        End Using

        tickTimer = New Windows.Forms.Timer
        tickTimer.Interval = 500
        tickTimer.Enabled = True
        AddHandler tickTimer.Tick, AddressOf ReadResults
    End Sub

    Private Sub ReadResults(sender As Object, e As EventArgs)
        Dim lines As New List(Of String)

        tickTimer.Dispose()
        Dim tempFile As String = IO.Path.GetTempFileName()
        Dim logFile As String = CStr(Application.GetSystemVariable(GetString126()))
        My.Computer.FileSystem.CopyFile(logFile, tempFile, True)
        Dim logText As String = FileIO.FileSystem.ReadAllText(tempFile)
        FileIO.FileSystem.DeleteFile(tempFile)

        If logText Like GetString127() Then
            ' Keeps only the text after the last separator; for separator S, "aSbSc" yields "c".
            logText = logText.Split(New String() {GetString128()}, StringSplitOptions.None)(logText.Split(New String() {GetString128()}, StringSplitOptions.None).Length - 1)

            For Each line As String In logText.Split(CChar(vbCr))

                If line Like GetString129() Then Continue For
                ' Collection stops at the first line matching this pattern.
                If line Like GetString130() Then Exit For

                lines.Add(line.Trim())
            Next
        End If

        ' Runs even when the pattern does not match, and ResultLines is then empty.
        Application.SetSystemVariable(GetString124(), savedVariableValue)
        ResultLines = lines.ToArray
    End Sub

End Module
