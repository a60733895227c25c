' Stand-in for the CAD host's Teigha API (Runtime, Colors, Geometry, DatabaseServices), which can't be had here.
' It holds only the members that LayerTools, its example and its tests call, and keeps a drawing in memory:
' no files, no undo, no rendering.

Namespace Teigha.Runtime

    <AttributeUsage(AttributeTargets.Method)>
    Public Class CommandMethodAttribute
        Inherits Attribute

        Public ReadOnly GlobalName As String

        ''' <summary>
        ''' groupName and flags are dropped, so only GlobalName can be read back, whereas the real
        ''' attribute also keeps the group name and the flags.
        ''' </summary>
        Public Sub New(groupName As String, globalName As String, flags As CommandFlags)
            Me.GlobalName = globalName
        End Sub

    End Class

    <Flags>
    Public Enum CommandFlags
        Session = 2
    End Enum

    ''' <summary>
    ''' The host creates the plug-in's implementation when it loads the assembly and calls Initialize.
    ''' </summary>
    Public Interface IExtensionApplication
        Sub Initialize()
        Sub Terminate()
    End Interface

End Namespace

Namespace Teigha.Colors

    Public Enum ColorMethod
        ByLayer = 192
        ByBlock = 193
        ByAci = 195
    End Enum

    ''' <summary>
    ''' A colour by index: 256 is ByLayer, 0 is ByBlock. The basic indices 1 to 9 have their standard RGB;
    ''' the others read as black here.
    ''' </summary>
    Public Class Color

        Private Shared ReadOnly BasicRgb As Integer() = {&HFF0000, &HFFFF00, &HFF00, &HFFFF, &HFF, &HFF00FF, &HFFFFFF, &H808080, &HC0C0C0}

        Public ReadOnly Property ColorIndex As Short

        Private Sub New(index As Short)
            ColorIndex = index
        End Sub

        Public Shared Function FromColorIndex(method As ColorMethod, index As Short) As Color
            Return New Color(If(method = ColorMethod.ByLayer, 256S, If(method = ColorMethod.ByBlock, 0S, index)))
        End Function

        Private ReadOnly Property Rgb As Integer
            Get
                Return If(ColorIndex >= 1 AndAlso ColorIndex <= 9, BasicRgb(ColorIndex - 1), 0)
            End Get
        End Property

        Public ReadOnly Property Red As Byte
            Get
                Return CByte(Rgb >> 16)
            End Get
        End Property

        Public ReadOnly Property Green As Byte
            Get
                Return CByte((Rgb >> 8) And &HFF)
            End Get
        End Property

        Public ReadOnly Property Blue As Byte
            Get
                Return CByte(Rgb And &HFF)
            End Get
        End Property

    End Class

End Namespace

Namespace Teigha.Geometry

    Public Structure Point3d

        Public ReadOnly X As Double, Y As Double, Z As Double

        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub

        Public Function ToArray() As Double()
            Return {X, Y, Z}
        End Function

    End Structure

End Namespace

Namespace Teigha.DatabaseServices

    Public Enum OpenMode
        ForRead
        ForWrite
    End Enum

    Public Enum XrefStatus
        NotAnXref
        Unresolved
    End Enum

    ''' <summary>
    ''' Valued in hundredths of a millimetre.
    ''' </summary>
    Public Enum LineWeight
        ByLineWeightDefault = -3
        ByBlock = -2
        ByLayer = -1
        LineWeight000 = 0
        LineWeight005 = 5
        LineWeight009 = 9
        LineWeight013 = 13
        LineWeight015 = 15
        LineWeight018 = 18
        LineWeight020 = 20
        LineWeight025 = 25
        LineWeight030 = 30
        LineWeight035 = 35
        LineWeight040 = 40
        LineWeight050 = 50
        LineWeight053 = 53
        LineWeight060 = 60
        LineWeight070 = 70
        LineWeight080 = 80
        LineWeight090 = 90
        LineWeight100 = 100
        LineWeight106 = 106
        LineWeight120 = 120
        LineWeight140 = 140
        LineWeight158 = 158
        LineWeight200 = 200
        LineWeight211 = 211
    End Enum

    ''' <summary>
    ''' Refers to one object of a drawing; Null refers to none. Its text is unique to the object.
    ''' </summary>
    Public Structure ObjectId

        Public Shared ReadOnly Null As ObjectId
        Friend ReadOnly Target As DBObject

        Friend Sub New(target As DBObject)
            Me.Target = target
        End Sub

        Public ReadOnly Property IsErased As Boolean
            Get
                Return Target IsNot Nothing AndAlso Target.IsErased
            End Get
        End Property

        ''' <summary>
        ''' Opens the object through the open transaction of its drawing, and throws when none is open.
        ''' </summary>
        Public Function GetObject(mode As OpenMode) As DBObject
            Dim tr = Target.Database.TransactionManager.TopTransaction
            ' This stub throws InvalidOperationException when no transaction is open, where the
            ' real API throws its own runtime exception.
            If tr Is Nothing Then Throw New InvalidOperationException("No transaction is open.")
            Return tr.GetObject(Me, mode)
        End Function

        Public Overrides Function ToString() As String
            ' The text shows the handle, so a Null id reads "(0)" and the first object made in the
            ' process reads "(1)"; the real id's text shows a different number.
            Return "(" & If(Target Is Nothing, 0, Target.Handle) & ")"
        End Function

    End Structure

    Public Class ObjectIdCollection
        Inherits List(Of ObjectId)
    End Class

    Public Class DBObject

        Private Shared lastHandle As Long
        ''' <summary>
        ''' Handles count up from 1 across every drawing in the process, unlike the real API, where
        ''' each drawing numbers its own objects.
        ''' </summary>
        Public ReadOnly Handle As Long = Threading.Interlocked.Increment(lastHandle)
        Public Property Database As Database
        Public Property IsErased As Boolean

        Public Event Modified As EventHandler
        Public Event ModifyUndone As EventHandler
        Public Event Reappended As EventHandler

        Public ReadOnly Property ObjectId As ObjectId
            Get
                Return If(Database Is Nothing, ObjectId.Null, New ObjectId(Me))
            End Get
        End Property

        ''' <summary>
        ''' No setter checks how the object was opened, whereas the real API refuses to change an
        ''' object opened for read.
        ''' </summary>
        Protected Sub Change(Of T)(ByRef field As T, value As T)
            field = value
            RaiseEvent Modified(Me, EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' Erases the object, or unerases it with False, and tells the drawing's listeners.
        ''' </summary>
        Public Sub [Erase](Optional erasing As Boolean = True)
            IsErased = erasing
            Database.OnObjectErased(Me, erasing)
        End Sub

    End Class

    Public Class ObjectEventArgs
        Inherits EventArgs

        Public ReadOnly Property DBObject As DBObject

        Public Sub New(dbObject As DBObject)
            Me.DBObject = dbObject
        End Sub

    End Class

    Public Class ObjectErasedEventArgs
        Inherits ObjectEventArgs

        Public ReadOnly Property Erased As Boolean

        Public Sub New(dbObject As DBObject, erased As Boolean)
            MyBase.New(dbObject)
            Me.Erased = erased
        End Sub

    End Class

    ''' <summary>
    ''' A new drawing: layer "0" as the current layer, model and paper space, and the layouts "Model" and "Layout1".
    ''' </summary>
    Public Class Database

        Private ReadOnly Layers As New LayerTable, Blocks As New BlockTable, Layouts As New DBDictionary
        Friend CurrentLayout As String = "Model"
        Public Property Clayer As ObjectId
        Public Property PlotStyleMode As Boolean
        Public ReadOnly Property TransactionManager As New TransactionManager

        Public Event ObjectAppended(sender As Object, e As ObjectEventArgs)
        Public Event ObjectUnappended(sender As Object, e As ObjectEventArgs)
        Public Event ObjectErased(sender As Object, e As ObjectErasedEventArgs)

        Public Sub New()
            Add(Layers) : Add(Blocks) : Add(Layouts)
            Clayer = Layers.Add(New LayerTableRecord With {.Name = "0"})
            Blocks.Add(New BlockTableRecord With {.Name = "*Model_Space"})
            Blocks.Add(New BlockTableRecord With {.Name = "*Paper_Space"})
            Layouts.SetAt("Model", New Layout With {.LayoutName = "Model"})
            Layouts.SetAt("Layout1", New Layout With {.LayoutName = "Layout1"})
        End Sub

        Public ReadOnly Property LayerTableId As ObjectId
            Get
                Return Layers.ObjectId
            End Get
        End Property

        Public ReadOnly Property BlockTableId As ObjectId
            Get
                Return Blocks.ObjectId
            End Get
        End Property

        Public ReadOnly Property LayoutDictionaryId As ObjectId
            Get
                Return Layouts.ObjectId
            End Get
        End Property

        Friend Function Add(obj As DBObject) As ObjectId
            obj.Database = Me
            RaiseEvent ObjectAppended(Me, New ObjectEventArgs(obj))
            Return obj.ObjectId
        End Function

        Friend Sub OnObjectErased(obj As DBObject, erased As Boolean)
            RaiseEvent ObjectErased(Me, New ObjectErasedEventArgs(obj, erased))
        End Sub

        ''' <summary>
        ''' Removes from ids each layer that is still referenced: layer "0", the current layer, and a layer that
        ''' an entity of any block is on.
        ''' </summary>
        Public Sub Purge(ids As ObjectIdCollection)
            ' An id that is not a layer always stays in ids here, whereas the real Purge checks
            ' the references to every kind of object.
            ids.RemoveAll(Function(id)
                              Dim layer = TryCast(id.Target, LayerTableRecord)
                              Return layer IsNot Nothing AndAlso (layer.Name = "0" OrElse id.Target Is Clayer.Target OrElse
                                  Blocks.Records.Cast(Of BlockTableRecord).Any(Function(b) b.Entities.Any(Function(e) Not e.IsErased AndAlso e.Layer = layer.Name)))
                          End Function)
        End Sub

        ''' <summary>
        ''' Adds a block standing for the drawing at path; nothing is read from the file here.
        ''' </summary>
        Public Function AttachXref(path As String, name As String) As ObjectId
            Return Blocks.Add(New BlockTableRecord With {.Name = name, .XrefStatus = XrefStatus.Unresolved})
        End Function

    End Class

    Public Class TransactionManager

        Friend ReadOnly Open As New List(Of Transaction)

        Public ReadOnly Property TopTransaction As Transaction
            Get
                Return Open.LastOrDefault()
            End Get
        End Property

        Public Function StartTransaction() As Transaction
            Dim tr As New Transaction With {.Manager = Me}
            Open.Add(tr)
            Return tr
        End Function

    End Class

    ''' <summary>
    ''' Nothing is undone here, so Commit and Dispose only close the transaction.
    ''' </summary>
    Public Class Transaction
        Implements IDisposable

        Friend Manager As TransactionManager

        Public Function GetObject(id As ObjectId, mode As OpenMode) As DBObject
            ' mode is ignored and an erased object is returned too, whereas the real GetObject
            ' opens in that mode and refuses an erased object unless asked for erased ones.
            If id.Target Is Nothing Then Throw New ArgumentException("The id is null.")
            Return id.Target
        End Function

        ''' <summary>
        ''' The body is empty because an appended object is already in the drawing, whereas the real
        ''' call hands the new object to the transaction.
        ''' </summary>
        Public Sub AddNewlyCreatedDBObject(obj As DBObject, add As Boolean)
        End Sub

        Public Sub Commit()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Manager.Open.Remove(Me)
        End Sub

    End Class

    ''' <summary>
    ''' For Each gives the ids of the records that are not erased; names are compared without case.
    ''' </summary>
    Public MustInherit Class SymbolTable
        Inherits DBObject
        Implements IEnumerable

        Friend ReadOnly Records As New List(Of SymbolTableRecord)

        Private Function Live() As IEnumerable(Of SymbolTableRecord)
            Return Records.Where(Function(r) Not r.IsErased)
        End Function

        Default Public ReadOnly Property Item(name As String) As ObjectId
            Get
                ' A name that is not found makes First throw InvalidOperationException, where the
                ' real indexer throws its own runtime exception.
                Return Live.First(Function(r) String.Equals(r.Name, name, StringComparison.OrdinalIgnoreCase)).ObjectId
            End Get
        End Property

        ''' <summary>
        ''' A record whose name is already in the table is accepted here, whereas the real table
        ''' rejects it.
        ''' </summary>
        Public Function Add(record As SymbolTableRecord) As ObjectId
            Records.Add(record)
            Return Database.Add(record)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Live.Select(Function(r) r.ObjectId).GetEnumerator()
        End Function

    End Class

    Public MustInherit Class SymbolTableRecord
        Inherits DBObject

        Private _name As String

        Public Property Name As String
            Get
                Return _name
            End Get
            Set(value As String)
                Change(_name, value)
            End Set
        End Property

    End Class

    Public Class LayerTable
        Inherits SymbolTable
    End Class

    Public Class LayerTableRecord
        Inherits SymbolTableRecord

        Private _color As Colors.Color = Colors.Color.FromColorIndex(Colors.ColorMethod.ByAci, 7)
        Private _lineWeight As LineWeight = LineWeight.ByLineWeightDefault

        Public Property Color As Colors.Color
            Get
                Return _color
            End Get
            Set(value As Colors.Color)
                Change(_color, value)
            End Set
        End Property

        Public Property LineWeight As LineWeight
            Get
                Return _lineWeight
            End Get
            Set(value As LineWeight)
                Change(_lineWeight, value)
            End Set
        End Property

    End Class

    Public Class BlockTable
        Inherits SymbolTable
    End Class

    Public Class BlockTableRecord
        Inherits SymbolTableRecord

        Friend ReadOnly Entities As New List(Of Entity)
        Public Property XrefStatus As XrefStatus

        Public Function AppendEntity(entity As Entity) As ObjectId
            Entities.Add(entity)
            Return Database.Add(entity)
        End Function

    End Class

    Public Class Entity
        Inherits DBObject

        Public Property Color As Colors.Color = Colors.Color.FromColorIndex(Colors.ColorMethod.ByLayer, 256)
        Public Property Layer As String = "0"

    End Class

    Public Class DBDictionary
        Inherits DBObject
        Implements IEnumerable

        Private ReadOnly Entries As New List(Of DBDictionaryEntry)

        Friend Sub SetAt(key As String, value As DBObject)
            ' A key that is already present is added again as a second entry, whereas the real
            ' SetAt replaces the entry under that key.
            Entries.Add(New DBDictionaryEntry With {.Key = key, .Value = Database.Add(value)})
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Entries.GetEnumerator()
        End Function

    End Class

    Public Structure DBDictionaryEntry
        Public Property Key As String
        Public Property Value As ObjectId
    End Structure

    Public Class Layout
        Inherits DBObject

        Public Property LayoutName As String

    End Class

    ''' <summary>
    ''' Current stands for the active drawing's layouts; its current layout is "Model" at first.
    ''' </summary>
    Public Class LayoutManager

        Public Shared ReadOnly Property Current As New LayoutManager

        Public Property CurrentLayout As String
            Get
                Return Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database.CurrentLayout
            End Get
            Set(value As String)
                Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database.CurrentLayout = value
            End Set
        End Property

    End Class

End Namespace
