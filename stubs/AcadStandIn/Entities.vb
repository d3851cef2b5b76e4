' Stand-in for AutoCAD: the entities of Autodesk.AutoCAD.DatabaseServices that src draws.
Imports System.Globalization
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports AcException = Autodesk.AutoCAD.Runtime.Exception

Namespace Global.Autodesk.AutoCAD.DatabaseServices

    Public Enum TextHorizontalMode
        TextLeft = 0
        TextCenter = 1
        TextRight = 2
    End Enum

    ''' <summary>Rows top, middle, bottom; columns left, center, right. No point is 0.</summary>
    Public Enum AttachmentPoint
        TopLeft = 1
        TopCenter = 2
        TopRight = 3
        MiddleLeft = 4
        MiddleCenter = 5
        MiddleRight = 6
        BottomLeft = 7
        BottomCenter = 8
        BottomRight = 9
    End Enum

    Public MustInherit Class Entity
        Inherits DBObject
        Private _layer As String = ""
        Private _colorIndex As Integer = 256

        ''' <summary>The layer must be in the entity's drawing, or the active one before it is added.</summary>
        Public Property Layer As String
            Get
                Return _layer
            End Get
            Set(value As String)
                Dim owner = If(Db, Database.Working)
                Dim rec = owner.Table(owner.LayerTableId).Find(value)
                If rec Is Nothing Then Throw New AcException(ErrorStatus.BadLayerName)
                _layer = rec.Name
            End Set
        End Property

        Public Property ColorIndex As Integer
            Get
                Return _colorIndex
            End Get
            Set(value As Integer)
                If value < 0 OrElse value > 256 Then Throw New AcException(ErrorStatus.InvalidInput)
                _colorIndex = value
            End Set
        End Property

        ''' <summary>Nothing is drawn on a screen, so there is no highlight to take off.</summary>
        Public Sub Unhighlight()
        End Sub

        Public Sub SetDatabaseDefaults()
            ' Only the layer is set here, and only while the entity has none. AutoCAD's
            ' SetDatabaseDefaults also applies the drawing's current color, linetype, linetype
            ' scale and lineweight.
            OnAppend(Database.Working)
        End Sub

        Friend Overridable Sub OnAppend(db As Database)
            If _layer = "" Then _layer = DirectCast(db.Clayer.Target, SymbolTableRecord).Name
        End Sub

        Friend Overrides Sub CheckWrite()
            Dim rec = TryCast(Db?.Table(Db.LayerTableId).Find(_layer), LayerTableRecord)
            If rec IsNot Nothing AndAlso rec.IsLocked Then Throw New AcException(ErrorStatus.OnLockedLayer)
        End Sub

        ''' <summary>The geometry and text, as the command line lists them.</summary>
        Friend MustOverride Function Describe() As String

        Protected Shared Function Num(value As Double) As String
            Return Math.Round(value, 6).ToString(CultureInfo.InvariantCulture)
        End Function

        Protected Shared Function Pt(p As Point3d) As String
            Return "(" & Num(p.X) & "," & Num(p.Y) & "," & Num(p.Z) & ")"
        End Function
    End Class

    Public Class Line
        Inherits Entity
        Friend ReadOnly StartPoint As Point3d
        Friend ReadOnly EndPoint As Point3d

        Public Sub New(pointer1 As Point3d, pointer2 As Point3d)
            StartPoint = pointer1
            EndPoint = pointer2
        End Sub

        Friend Overrides Function Describe() As String
            Return Pt(StartPoint) & "-" & Pt(EndPoint)
        End Function
    End Class

    Public Class Polyline
        Inherits Entity
        ''' <summary>Each vertex as {x, y, bulge, start width, end width}.</summary>
        Friend Vertices As New List(Of Double())
        Public Property Closed As Boolean

        Public Sub AddVertexAt(index As Integer, pt As Point2d, bulge As Double, startWidth As Double, endWidth As Double)
            Vertices.Insert(index, {pt.X, pt.Y, bulge, startWidth, endWidth})
        End Sub

        Public ReadOnly Property NumberOfVertices As Integer
            Get
                Return Vertices.Count
            End Get
        End Property

        Public Function GetPoint2dAt(index As Integer) As Point2d
            Return New Point2d(Vertices(index)(0), Vertices(index)(1))
        End Function

        Friend Overrides Function Describe() As String
            Return String.Join(" ", Vertices.Select(Function(v) "(" & String.Join(",", v.Select(AddressOf Num)) & ")")) & If(Closed, " closed", "")
        End Function
    End Class

    Public Class Polyline2d
        Inherits Entity

        Friend Overrides Function Describe() As String
            Return ""
        End Function
    End Class

    Public Class PolylineVertex3d
        Inherits Entity
        Friend ReadOnly Position As Point3d

        Public Sub New(point As Point3d)
            Position = point
        End Sub

        Friend Overrides Function Describe() As String
            Return Pt(Position)
        End Function
    End Class

    Public Class Polyline3d
        Inherits Entity
        Friend Vertices As New List(Of PolylineVertex3d)
        Public Property Closed As Boolean

        ''' <summary>Only a polyline already in a drawing takes vertices.</summary>
        Public Function AppendVertex(vertex As PolylineVertex3d) As ObjectId
            If Db Is Nothing Then Throw New AcException(ErrorStatus.NotInDatabase)
            vertex.Db = Db
            vertex.Handle = Db.NextHandle()
            vertex.OnAppend(Db)
            Vertices.Add(vertex)
            Return vertex.ObjectId
        End Function

        Friend Overrides Function Describe() As String
            Return String.Join(" ", Vertices.Select(Function(v) v.Describe())) & If(Closed, " closed", "")
        End Function
    End Class

    Public Class DBText
        Inherits Entity
        Private _position As Point3d
        Private _justify As AttachmentPoint = AttachmentPoint.BottomLeft
        Public Property AlignmentPoint As Point3d
        Public Property Rotation As Double
        Public Property Height As Double = 0.2
        Public Property WidthFactor As Double = 1.0
        Public Property TextString As String = ""
        Public Property TextStyleId As ObjectId
        Public Property HorizontalMode As TextHorizontalMode

        Public Property Justify As AttachmentPoint
            Get
                Return _justify
            End Get
            Set(value As AttachmentPoint)
                _justify = value
                HorizontalMode = CType((value - 1) Mod 3, TextHorizontalMode)
            End Set
        End Property

        ''' <summary>A left-justified text sits at Position; any other is placed by AlignmentPoint, Position following it.</summary>
        Public Property Position As Point3d
            Get
                If HorizontalMode = TextHorizontalMode.TextLeft AndAlso _justify = AttachmentPoint.BottomLeft Then Return _position
                ' Here Position is recomputed on every read from the estimated width. In AutoCAD,
                ' Position follows AlignmentPoint only after AdjustAlignment, and it uses the real
                ' glyph extents.
                Dim along As Double = -Width() * CInt(HorizontalMode) / 2.0
                Dim up As Double = If(_justify <= AttachmentPoint.TopRight, -Height, If(_justify <= AttachmentPoint.MiddleRight, -Height / 2.0, 0.0))
                Return Offset(AlignmentPoint, along, up)
            End Get
            Set(value As Point3d)
                _position = value
            End Set
        End Property

        ''' <summary>Each character is taken as wide as the text is high, times the width factor.</summary>
        Private Function Width() As Double
            Return TextString.Length * Height * WidthFactor
        End Function

        Private Function Offset(p As Point3d, along As Double, up As Double) As Point3d
            Dim c = Math.Cos(Rotation), s = Math.Sin(Rotation)
            Return New Point3d(p.X + along * c - up * s, p.Y + along * s + up * c, p.Z)
        End Function

        Public Sub SetFromStyle()
            Dim style = TryCast(If(TextStyleId.Target, If(Db, Database.Working).Textstyle.Target), TextStyleTableRecord)
            If style Is Nothing Then Return
            If style.TextSize > 0 Then Height = style.TextSize
            WidthFactor = style.XScale
        End Sub

        Public ReadOnly Property Bounds As Extents3d?
            Get
                ' Here the box comes from the estimated character width, and it always has a
                ' value. AutoCAD's Bounds comes from the actual text geometry.
                Dim corners = {Position, Offset(Position, Width(), 0), Offset(Position, Width(), Height), Offset(Position, 0, Height)}
                Return New Extents3d(New Point3d(corners.Min(Function(p) p.X), corners.Min(Function(p) p.Y), Position.Z),
                                     New Point3d(corners.Max(Function(p) p.X), corners.Max(Function(p) p.Y), Position.Z))
            End Get
        End Property

        Friend Overrides Sub OnAppend(db As Database)
            MyBase.OnAppend(db)
            If TextStyleId.IsNull Then TextStyleId = db.Textstyle
        End Sub

        Friend Overrides Function Describe() As String
            Return Pt(Position) & " h=" & Num(Height) & " rot=" & Num(Rotation) & " style=" & DirectCast(TextStyleId.Target, SymbolTableRecord).Name & " """ & TextString & """"
        End Function
    End Class

    Public Class Viewport
        Inherits Entity
        Private _on As Boolean
        Public Property CenterPoint As Point3d
        Public Property Width As Double
        Public Property Height As Double
        Public Property ViewDirection As Vector3d = New Vector3d(0, 0, 1)
        Public Property TwistAngle As Double
        Public Property CustomScale As Double = 1.0
        Public Property ViewCenter As Point2d
        Public Property ViewTarget As Point3d
        Public Property Locked As Boolean

        ''' <summary>Only a viewport in a drawing can be switched on.</summary>
        Public Property [On] As Boolean
            Get
                Return _on
            End Get
            Set(value As Boolean)
                If Db Is Nothing Then Throw New AcException(ErrorStatus.NotInDatabase)
                _on = value
            End Set
        End Property

        ''' <summary>The model height shown: the paper height over the scale.</summary>
        Public ReadOnly Property ViewHeight As Double
            Get
                ' Here ViewHeight is read-only and is always derived from the paper height and the
                ' scale. In AutoCAD, ViewHeight can be set, and setting it changes the scale.
                Return Height / CustomScale
            End Get
        End Property

        Friend Overrides Function Describe() As String
            Return Pt(CenterPoint) & " " & Num(Width) & "x" & Num(Height) & " scale=" & Num(CustomScale) & " view=(" & Num(ViewCenter.X) & "," & Num(ViewCenter.Y) & ")"
        End Function
    End Class

End Namespace
