' Stand-in for the CAD host's Bricscad API (ApplicationServices, EditorInput, Windows), which can't be had here.
' It holds only the members that LayerTools, its example and its tests call: drawings kept in memory, the
' command line on standard output, and the palette as a plain tool window.
Imports System.Reflection
Imports Teigha.DatabaseServices

Namespace Bricscad.ApplicationServices

    Public NotInheritable Class Application

        Private Shared ReadOnly Variables As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Public Shared ReadOnly Property DocumentManager As New DocumentCollection
        Public Shared ReadOnly Property AcadApplication As Object = New Object
        Public Shared ReadOnly Property MainWindow As New Window

        Public Shared Event BeginQuit As EventHandler
        Public Shared Event SystemVariableChanged(sender As Object, e As SystemVariableChangedEventArgs)

        ''' <summary>
        ''' The value stored under name, or Nothing when none is.
        ''' </summary>
        Public Shared Function GetSystemVariable(name As String) As Object
            Dim value As Object = Nothing
            Variables.TryGetValue(name, value)
            Return value
        End Function

        Public Shared Sub SetSystemVariable(name As String, value As Object)
            Variables(name) = value
            RaiseEvent SystemVariableChanged(Nothing, New SystemVariableChangedEventArgs(name))
        End Sub

        Public Shared Function ShowModalDialog(form As Form) As DialogResult
            Return form.ShowDialog()
        End Function

        ''' <summary>
        ''' The host's part: ends the session.
        ''' </summary>
        Public Shared Sub Quit()
            RaiseEvent BeginQuit(Nothing, EventArgs.Empty)
        End Sub

    End Class

    ''' <summary>
    ''' The host's main window; there is none to focus here.
    ''' </summary>
    Public Class Window
        Public Sub Focus()
        End Sub
    End Class

    Public Class SystemVariableChangedEventArgs
        Inherits EventArgs

        Public ReadOnly Property Name As String

        Public Sub New(name As String)
            Me.Name = name
        End Sub

    End Class

    Public Class DocumentCollectionEventArgs
        Inherits EventArgs

        Public ReadOnly Property Document As Document

        Public Sub New(document As Document)
            Me.Document = document
        End Sub

    End Class

    Public Class DocumentCollection

        Private ReadOnly Documents As New List(Of Document)
        Private active As Document

        Public Event DocumentActivated(sender As Object, e As DocumentCollectionEventArgs)
        Public Event DocumentToBeDestroyed(sender As Object, e As DocumentCollectionEventArgs)

        Public ReadOnly Property Count As Integer
            Get
                Return Documents.Count
            End Get
        End Property

        Public Property MdiActiveDocument As Document
            Get
                Return active
            End Get
            Set(value As Document)
                active = value
                If value IsNot Nothing Then RaiseEvent DocumentActivated(Me, New DocumentCollectionEventArgs(value))
            End Set
        End Property

        ''' <summary>
        ''' The host's part: opens a new drawing and makes it the active one.
        ''' </summary>
        Public Function Add() As Document
            Dim doc As New Document
            Documents.Add(doc)
            MdiActiveDocument = doc
            Return doc
        End Function

        Friend Sub Close(doc As Document)
            RaiseEvent DocumentToBeDestroyed(Me, New DocumentCollectionEventArgs(doc))
            Documents.Remove(doc)
            doc.IsDisposed = True
            If active Is doc Then MdiActiveDocument = Documents.LastOrDefault()
        End Sub

    End Class

    Public Class Document

        Public ReadOnly Property Database As New Database
        Public ReadOnly Property Editor As New EditorInput.Editor
        Public Property IsDisposed As Boolean

        ''' <summary>
        ''' The host's part: closes the drawing without saving.
        ''' </summary>
        Public Sub CloseAndDiscard()
            Application.DocumentManager.Close(Me)
        End Sub

        ''' <summary>
        ''' Runs at once the command named by the text, declared with CommandMethod on a Shared method of a
        ''' loaded assembly; an unknown name is reported on the command line.
        ''' </summary>
        Public Sub SendStringToExecute(command As String, activate As Boolean, wrapUpInactiveDoc As Boolean, echoCommand As Boolean)
            Dim name = command.Trim()
            If echoCommand Then Editor.WriteMessage(name & vbLf)
            Dim host = GetType(Document).Assembly.GetName().Name
            Dim found = AppDomain.CurrentDomain.GetAssemblies().
                Where(Function(a) a.GetReferencedAssemblies().Any(Function(r) r.Name = host)).
                SelectMany(Function(a) a.GetTypes()).
                SelectMany(Function(t) t.GetMethods(BindingFlags.Public Or BindingFlags.Static)).
                FirstOrDefault(Function(m) m.GetCustomAttributes(GetType(Teigha.Runtime.CommandMethodAttribute), False).
                    Cast(Of Teigha.Runtime.CommandMethodAttribute)().Any(Function(c) String.Equals(c.GlobalName, name, StringComparison.OrdinalIgnoreCase)))
            If found Is Nothing Then
                Editor.WriteMessage("Unknown command """ & name & """." & vbLf)
            Else
                found.Invoke(Nothing, Nothing)
            End If
        End Sub

    End Class

End Namespace

Namespace Bricscad.EditorInput

    ''' <summary>
    ''' The command line: messages go to standard output.
    ''' </summary>
    Public Class Editor
        Public Sub WriteMessage(message As String)
            Console.Write(message)
        End Sub
    End Class

End Namespace

Namespace Bricscad.Windows

    ''' <summary>
    ''' A tool window of that name that shows the added controls while Visible.
    ''' </summary>
    Public Class PaletteSet

        Private ReadOnly ToolWindow As New Form With {.FormBorderStyle = FormBorderStyle.SizableToolWindow, .ShowInTaskbar = False}

        Public Property KeepFocus As Boolean

        Public Sub New(name As String, id As Guid)
            ToolWindow.Text = name
        End Sub

        Public Sub Add(name As String, control As Control)
            control.Dock = DockStyle.Fill
            ToolWindow.Controls.Add(control)
        End Sub

        Public Property Size As Size
            Get
                Return ToolWindow.Size
            End Get
            Set(value As Size)
                ToolWindow.Size = value
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return ToolWindow.Visible
            End Get
            Set(value As Boolean)
                ToolWindow.Visible = value
            End Set
        End Property

    End Class

End Namespace
