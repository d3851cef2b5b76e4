' Stand-in for AutoCAD: Autodesk.AutoCAD.DatabaseServices, the in-memory drawing, its tables and transactions.
Imports System.Collections
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Reflection
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports AcException = Autodesk.AutoCAD.Runtime.Exception

Namespace Global.Autodesk.AutoCAD.DatabaseServices

    Public Enum OpenMode
        ForRead = 0
        ForWrite = 1
    End Enum

    Public Enum FileOpenMode
        OpenForReadAndAllShare = 3
    End Enum

    Public Enum FindFileHint
        [Default] = 0
    End Enum

    Public Enum DxfCode
        ExtendedDataAsciiString = 1000
        ExtendedDataRegAppName = 1001
    End Enum

    Public Structure ObjectId
        Friend ReadOnly Target As DBObject

        Friend Sub New(target As DBObject)
            Me.Target = target
        End Sub

        Public ReadOnly Property IsNull As Boolean
            Get
                Return Target Is Nothing
            End Get
        End Property

        Public ReadOnly Property IsValid As Boolean
            Get
                Return Target IsNot Nothing
            End Get
        End Property

        ''' <summary>Opens the object in the top transaction of its drawing.</summary>
        Public Function GetObject(mode As OpenMode) As DBObject
            If IsNull Then Throw New AcException(ErrorStatus.NullObjectId)
            Return Target.Db.TransactionManager.GetObject(Me, mode, False)
        End Function
    End Structure

    Public Class ObjectIdCollection
        Inherits Collection(Of ObjectId)
    End Class

    Public Structure TypedValue
        Public ReadOnly Property TypeCode As Short
        Public ReadOnly Property Value As Object

        Public Sub New(typeCode As Integer, value As Object)
            Me.TypeCode = CShort(typeCode)
            Me.Value = value
        End Sub
    End Structure

    ''' <summary>
    ''' Unlike AutoCAD's ResultBuffer, this one is not IDisposable, so it cannot be the subject of a
    ''' Using block.
    ''' </summary>
    Public Class ResultBuffer
        Private ReadOnly _values As New List(Of TypedValue)

        Public Sub New(ParamArray values As TypedValue())
            _values.AddRange(values)
        End Sub

        Public Sub Add(value As TypedValue)
            _values.Add(value)
        End Sub

        Public Function AsArray() As TypedValue()
            Return _values.ToArray()
        End Function
    End Class

    Public MustInherit Class DBObject
        Implements IDisposable
        Friend Db As Database
        Friend Handle As Long
        Private _erased As Boolean
        ''' <summary>The xdata as groups, each led by its 1001 application name.</summary>
        Private _xdata As New List(Of TypedValue())

        Public ReadOnly Property ObjectId As ObjectId
            Get
                Return If(Db Is Nothing, New ObjectId(), New ObjectId(Me))
            End Get
        End Property

        Public ReadOnly Property IsErased As Boolean
            Get
                Return _erased
            End Get
        End Property

        Public Sub [Erase]()
            ' No open mode is checked, whereas AutoCAD's Erase throws when the object is not open
            ' for write.
            _erased = True
            UpgradeOpen()
        End Sub

        ''' <summary>The object is already tracked by the transaction that opened it; this marks the drawing as changed.</summary>
        Public Sub UpgradeOpen()
            ' AutoCAD's UpgradeOpen also switches a read-opened object to write and throws if it
            ' is already open for write; this stub does neither.
            If Db IsNot Nothing Then Db.TransactionManager.MarkWritten()
        End Sub

        ''' <summary>Setting replaces the data of each application in the buffer and keeps the others.</summary>
        Public Property XData As ResultBuffer
            Get
                If _xdata.Count = 0 Then Return Nothing
                Return New ResultBuffer(_xdata.SelectMany(Function(g) g).ToArray())
            End Get
            Set(value As ResultBuffer)
                If value Is Nothing Then Return
                Dim groups As New List(Of List(Of TypedValue))
                For Each tv In value.AsArray()
                    If tv.TypeCode = DxfCode.ExtendedDataRegAppName Then
                        groups.Add(New List(Of TypedValue))
                    ElseIf groups.Count = 0 Then
                        Throw New AcException(ErrorStatus.InvalidInput)
                    End If
                    groups(groups.Count - 1).Add(tv)
                Next
                Dim regApps = DirectCast(If(Db, Database.Working).RegAppTableId.Target, RegAppTable)
                Dim merged As New List(Of TypedValue())(_xdata)
                For Each g In groups
                    Dim app As String = CStr(g(0).Value)
                    If Not regApps.Has(app) Then Throw New AcException(ErrorStatus.RegappIdNotFound)
                    Dim at As Integer = merged.FindIndex(Function(old) String.Equals(CStr(old(0).Value), app, StringComparison.OrdinalIgnoreCase))
                    If at < 0 Then merged.Add(g.ToArray()) Else merged(at) = g.ToArray()
                Next
                _xdata = merged
            End Set
        End Property

        Public Function GetXDataForApplication(applicationName As String) As ResultBuffer
            For Each g In _xdata
                If String.Equals(CStr(g(0).Value), applicationName, StringComparison.OrdinalIgnoreCase) Then Return New ResultBuffer(g)
            Next
            Return Nothing
        End Function

        Friend Function XDataApps() As IEnumerable(Of String)
            Return _xdata.Select(Function(g) CStr(g(0).Value))
        End Function

        ''' <summary>A database-resident object stays in its drawing; only the wrapper would be released.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        Private Shared Function Fields(t As Type) As IEnumerable(Of FieldInfo)
            Dim list As New List(Of FieldInfo)
            While t IsNot Nothing
                list.AddRange(t.GetFields(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly))
                t = t.BaseType
            End While
            Return list
        End Function

        ''' <summary>Gives each collection field a copy of its own, so a snapshot does not share lists with the live object.</summary>
        Private Sub CopyCollections()
            For Each f In Fields(Me.GetType())
                Dim v = f.GetValue(Me)
                If TypeOf v Is Array Then
                    f.SetValue(Me, DirectCast(v, Array).Clone())
                ElseIf TypeOf v Is IList Then
                    f.SetValue(Me, Activator.CreateInstance(v.GetType(), v))
                End If
            Next
        End Sub

        Friend Function Snapshot() As DBObject
            Dim copy = DirectCast(MemberwiseClone(), DBObject)
            copy.CopyCollections()
            Return copy
        End Function

        Friend Sub Restore(saved As DBObject)
            For Each f In Fields(Me.GetType())
                f.SetValue(Me, f.GetValue(saved))
            Next
            CopyCollections()
        End Sub

        ''' <summary>Throws where AutoCAD refuses to open the object for write.</summary>
        Friend Overridable Sub CheckWrite()
        End Sub
    End Class

    Public Class TransactionManager
        Private ReadOnly _db As Database
        Friend ReadOnly Stack As New List(Of Transaction)

        Friend Sub New(db As Database)
            _db = db
        End Sub

        Public Function StartTransaction() As Transaction
            Dim t As New Transaction(Me, _db)
            Stack.Add(t)
            Return t
        End Function

        Friend ReadOnly Property Top As Transaction
            Get
                If Stack.Count = 0 Then Throw New AcException(ErrorStatus.InvalidInput)
                Return Stack(Stack.Count - 1)
            End Get
        End Property

        Public Function GetObject(id As ObjectId, mode As OpenMode, Optional openErased As Boolean = False) As DBObject
            Return Top.GetObject(id, mode, openErased)
        End Function

        Friend Sub MarkWritten()
            If Stack.Count > 0 Then Top.Wrote = True Else _db.Modified = True
        End Sub
    End Class

    ''' <summary>Each object opened or added is saved as it was; Abort, or Dispose without Commit, puts every one back.</summary>
    Public Class Transaction
        Implements IDisposable
        Private ReadOnly _manager As TransactionManager
        Private ReadOnly _db As Database
        Private ReadOnly _saved As New Dictionary(Of DBObject, DBObject)
        Friend Wrote As Boolean
        Private _ended As Boolean

        Friend Sub New(manager As TransactionManager, db As Database)
            _manager = manager
            _db = db
        End Sub

        Public Function GetObject(id As ObjectId, mode As OpenMode, Optional openErased As Boolean = False) As DBObject
            Dim o = id.Target
            If o Is Nothing Then Throw New AcException(ErrorStatus.NullObjectId)
            If o.IsErased AndAlso Not openErased Then Throw New AcException(ErrorStatus.WasErased)
            If mode = OpenMode.ForWrite Then
                o.CheckWrite()
                Wrote = True
            End If
            If Not _saved.ContainsKey(o) Then _saved(o) = o.Snapshot()
            Return o
        End Function

        Public Sub AddNewlyCreatedDBObject(obj As DBObject, add As Boolean)
            ' The add flag is ignored; in AutoCAD, passing False takes the object back out of the
            ' transaction.
            If Not _saved.ContainsKey(obj) Then _saved(obj) = Nothing
            Wrote = True
        End Sub

        Public Sub Commit()
            Finish(True)
        End Sub

        Public Sub Abort()
            Finish(False)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Finish(False)
        End Sub

        Private Sub Finish(commit As Boolean)
            If _ended Then Return
            _ended = True
            _manager.Stack.Remove(Me)
            If Not commit Then
                For Each kv In _saved
                    If kv.Value IsNot Nothing Then kv.Key.Restore(kv.Value)
                Next
            ElseIf _manager.Stack.Count > 0 Then
                ' A nested transaction hands what it saved to the one around it.
                Dim outer = _manager.Top
                For Each kv In _saved
                    If Not outer._saved.ContainsKey(kv.Key) Then outer._saved(kv.Key) = kv.Value
                Next
                outer.Wrote = outer.Wrote Or Wrote
            ElseIf Wrote Then
                _db.Modified = True
            End If
        End Sub
    End Class

    Public MustInherit Class SymbolTableRecord
        Inherits DBObject
        Public Property Name As String = ""
    End Class

    Public Class LayerTableRecord
        Inherits SymbolTableRecord
        Private _frozen As Boolean
        Public Property Color As Colors.Color = Colors.Color.FromColorIndex(Colors.ColorMethod.ByAci, 7)
        Public Property LinetypeObjectId As ObjectId
        Public Property Description As String = ""
        Public Property IsLocked As Boolean
        Public Property IsOff As Boolean

        Public Property IsFrozen As Boolean
            Get
                Return _frozen
            End Get
            Set(value As Boolean)
                If value AndAlso Db IsNot Nothing AndAlso Db.Clayer.Target Is Me Then Throw New AcException(ErrorStatus.CannotFreezeCurrentLayer)
                _frozen = value
            End Set
        End Property

        ''' <summary>Layer "0", the current layer and a layer holding a live entity are in use.</summary>
        Public ReadOnly Property IsUsed As Boolean
            Get
                ' This is computed on each read, while AutoCAD's IsUsed is only meaningful after
                ' LayerTable.GenerateUsageData has been called.
                If Name = "0" OrElse (Db IsNot Nothing AndAlso Db.Clayer.Target Is Me) Then Return True
                Return Db IsNot Nothing AndAlso Db.LiveEntities().Any(Function(e) String.Equals(e.Layer, Name, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property
    End Class

    Public Class LinetypeTableRecord
        Inherits SymbolTableRecord
        Friend Comments As String = ""
    End Class

    Public Class TextStyleTableRecord
        Inherits SymbolTableRecord
        Public Property FileName As String = ""
        Public Property Font As GraphicsInterface.FontDescriptor
        Public Property ObliquingAngle As Double
        Public Property TextSize As Double
        Public Property XScale As Double = 1.0
    End Class

    Public Class RegAppTableRecord
        Inherits SymbolTableRecord
    End Class

    Public Class BlockTableRecord
        Inherits SymbolTableRecord
        Public Const ModelSpace As String = "*Model_Space"
        Public Const PaperSpace As String = "*Paper_Space"
        Friend Entities As New List(Of Entity)

        ''' <summary>The entity joins this drawing, on the current layer and text style unless it has its own.</summary>
        Public Function AppendEntity(entity As Entity) As ObjectId
            ' Nothing checks that the block record is open for write, which AutoCAD requires
            ' before AppendEntity.
            entity.Db = Db
            entity.Handle = Db.NextHandle()
            entity.OnAppend(Db)
            Entities.Add(entity)
            Return entity.ObjectId
        End Function
    End Class

    Public Class ViewTableRecord
        Inherits SymbolTableRecord
        Public Property Width As Double
        Public Property Height As Double
        Public Property CenterPoint As Point2d
    End Class

    Public MustInherit Class SymbolTable
        Inherits DBObject
        Implements IEnumerable
        Friend Records As New List(Of SymbolTableRecord)

        Friend Function Find(name As String) As SymbolTableRecord
            Return Records.FirstOrDefault(Function(r) Not r.IsErased AndAlso String.Equals(r.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Function Has(name As String) As Boolean
            Return Find(name) IsNot Nothing
        End Function

        Default Public ReadOnly Property Item(name As String) As ObjectId
            Get
                Dim r = Find(name)
                If r Is Nothing Then Throw New AcException(ErrorStatus.KeyNotFound)
                Return r.ObjectId
            End Get
        End Property

        Public Function Add(record As SymbolTableRecord) As ObjectId
            ' As with AppendEntity, the table need not be open for write here, unlike in AutoCAD.
            If Has(record.Name) Then Throw New AcException(ErrorStatus.DuplicateRecordName)
            record.Db = Db
            record.Handle = Db.NextHandle()
            Records.Add(record)
            Return record.ObjectId
        End Function

        ''' <summary>Yields every record's id, erased records too.</summary>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Records.Select(Function(r) r.ObjectId).ToList().GetEnumerator()
        End Function
    End Class

    Public Class LayerTable
        Inherits SymbolTable
    End Class

    Public Class LinetypeTable
        Inherits SymbolTable
    End Class

    Public Class TextStyleTable
        Inherits SymbolTable
    End Class

    Public Class BlockTable
        Inherits SymbolTable
    End Class

    Public Class RegAppTable
        Inherits SymbolTable
    End Class

    Public Class Database
        Implements IDisposable
        Private _nextHandle As Long = &H10
        Public ReadOnly Property TransactionManager As TransactionManager
        Public ReadOnly Property LayerTableId As ObjectId
        Public ReadOnly Property LinetypeTableId As ObjectId
        Public ReadOnly Property TextStyleTableId As ObjectId
        Public ReadOnly Property BlockTableId As ObjectId
        Public ReadOnly Property RegAppTableId As ObjectId
        Private _clayer As ObjectId
        Private _insbase As Point3d
        Public Property Textstyle As ObjectId
        ''' <summary>The file the drawing was read from or saved to; Nothing while untitled.</summary>
        Friend FileName As String
        Friend Modified As Boolean

        ''' <summary>
        ''' The noDocument flag is ignored, so the drawing is never tied to a document the way
        ''' AutoCAD ties it when the flag is False.
        ''' </summary>
        Public Sub New(buildDefaultDrawing As Boolean, noDocument As Boolean)
            TransactionManager = New TransactionManager(Me)
            LayerTableId = AddTable(New LayerTable())
            LinetypeTableId = AddTable(New LinetypeTable())
            TextStyleTableId = AddTable(New TextStyleTable())
            BlockTableId = AddTable(New BlockTable())
            RegAppTableId = AddTable(New RegAppTable())
            If buildDefaultDrawing Then BuildDefaults()
        End Sub

        ''' <summary>
        ''' Clayer is read-only here, and so is Insbase; in AutoCAD both can also be set.
        ''' </summary>
        Public ReadOnly Property Clayer As ObjectId
            Get
                Return _clayer
            End Get
        End Property

        Public ReadOnly Property Insbase As Point3d
            Get
                Return _insbase
            End Get
        End Property

        Private Function AddTable(table As SymbolTable) As ObjectId
            table.Db = Me
            table.Handle = NextHandle()
            Return table.ObjectId
        End Function

        Private Sub BuildDefaults()
            Dim lt = Table(LinetypeTableId)
            For Each name In {"ByBlock", "ByLayer", "Continuous"}
                lt.Add(New LinetypeTableRecord With {.Name = name, .Comments = If(name = "Continuous", "Solid line", "")})
            Next
            _clayer = Table(LayerTableId).Add(New LayerTableRecord With {.Name = "0", .LinetypeObjectId = lt("Continuous")})
            Textstyle = Table(TextStyleTableId).Add(New TextStyleTableRecord With {.Name = "Standard", .FileName = "txt"})
            Table(BlockTableId).Add(New BlockTableRecord With {.Name = BlockTableRecord.ModelSpace})
            Table(BlockTableId).Add(New BlockTableRecord With {.Name = BlockTableRecord.PaperSpace})
            Table(RegAppTableId).Add(New RegAppTableRecord With {.Name = "ACAD"})
        End Sub

        Friend Shared ReadOnly Property Working As Database
            Get
                Return ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database
            End Get
        End Property

        Friend Function Table(id As ObjectId) As SymbolTable
            Return DirectCast(id.Target, SymbolTable)
        End Function

        Friend Function NextHandle() As Long
            _nextHandle += 1
            Return _nextHandle
        End Function

        Friend Function Space(name As String) As BlockTableRecord
            Return DirectCast(Table(BlockTableId).Find(name), BlockTableRecord)
        End Function

        ''' <summary>Live entities of model space, then paper space.</summary>
        Friend Function LiveEntities() As IEnumerable(Of Entity)
            Return Space(BlockTableRecord.ModelSpace).Entities.Concat(Space(BlockTableRecord.PaperSpace).Entities).Where(Function(e) Not e.IsErased)
        End Function

        ''' <summary>Loads the linetypes named (or "*" for all) from a .lin file; none is loaded when one is already defined.</summary>
        Public Sub LoadLineTypeFile(ltypeName As String, filename As String)
            If Not File.Exists(filename) Then Throw New AcException(ErrorStatus.FilerError)
            Dim found As New List(Of LinetypeTableRecord)
            For Each line In File.ReadAllLines(filename)
                If line.StartsWith("*") Then
                    Dim parts = line.Substring(1).Split({","c}, 2)
                    If ltypeName = "*" OrElse String.Equals(parts(0).Trim(), ltypeName, StringComparison.OrdinalIgnoreCase) Then
                        ' Only the header line of each linetype is read, so these records carry a
                        ' name and description but none of the dash pattern that AutoCAD loads.
                        found.Add(New LinetypeTableRecord With {.Name = parts(0).Trim(), .Comments = If(parts.Length > 1, parts(1).Trim(), "")})
                    End If
                End If
            Next
            Dim lt = Table(LinetypeTableId)
            If found.Any(Function(r) lt.Has(r.Name)) Then Throw New AcException(ErrorStatus.DuplicateRecordName)
            For Each r In found
                lt.Add(r)
            Next
            Modified = True
        End Sub

        ''' <summary>Reads a drawing in the stand-in's own text format: one "Key value" line per setting.</summary>
        Public Sub ReadDwgFile(fileName As String, mode As FileOpenMode, allowCPConversion As Boolean, password As String)
            ' The mode, conversion flag and password are ignored, and Insbase is the only setting
            ' taken from the file.
            If Not File.Exists(fileName) Then Throw New AcException(ErrorStatus.FilerError)
            If Table(LayerTableId).Records.Count = 0 Then BuildDefaults()
            For Each line In File.ReadAllLines(fileName)
                If line.StartsWith("Insbase ") Then
                    _insbase = New Point3d(line.Substring(8).Split(","c).Select(Function(s) Double.Parse(s, Globalization.CultureInfo.InvariantCulture)).ToArray())
                End If
            Next
            Me.FileName = Path.GetFullPath(fileName)
        End Sub

        ''' <summary>The whole file was read by ReadDwgFile, so nothing stays open.</summary>
        Public Sub CloseInput(closeFile As Boolean)
        End Sub

        ''' <summary>The drawing is held in memory only, so there is nothing else to release.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        Friend Sub SaveAs(fileName As String)
            ' Only the insertion base is written, so layers, linetypes, styles and entities added
            ' to the drawing are not kept in the file, unlike with AutoCAD's SaveAs.
            File.WriteAllText(fileName, String.Format(Globalization.CultureInfo.InvariantCulture, "Insbase {0},{1},{2}{3}", Insbase.X, Insbase.Y, Insbase.Z, Environment.NewLine))
            Me.FileName = Path.GetFullPath(fileName)
            Modified = False
        End Sub
    End Class

    Public NotInheritable Class SymbolUtilityServices
        ''' <summary>Throws for an empty name or one with a character AutoCAD forbids in symbol names.</summary>
        Public Shared Sub ValidateSymbolName(name As String, allowVerticalBar As Boolean)
            Dim forbidden = "<>/\"":;?*,=`" & If(allowVerticalBar, "", "|")
            If String.IsNullOrEmpty(name) OrElse name.IndexOfAny(forbidden.ToCharArray()) >= 0 Then Throw New AcException(ErrorStatus.InvalidInput)
        End Sub
    End Class

    Public Class HostApplicationServices
        Public Shared ReadOnly Property Current As New HostApplicationServices()

        ''' <summary>Finds a file as given, or beside the drawing.</summary>
        Public Function FindFile(fileName As String, database As Database, hint As FindFileHint) As String
            ' The hint is ignored and only these two places are tried, while AutoCAD's FindFile
            ' also searches its support paths.
            If File.Exists(fileName) Then Return Path.GetFullPath(fileName)
            If database?.FileName IsNot Nothing Then
                Dim beside = Path.Combine(Path.GetDirectoryName(database.FileName), fileName)
                If File.Exists(beside) Then Return beside
            End If
            Throw New AcException(ErrorStatus.FilerError)
        End Function
    End Class

End Namespace
