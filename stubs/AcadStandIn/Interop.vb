' Stand-in for AutoCAD: the COM objects of Autodesk.AutoCAD.Interop that src uses, over the same in-memory drawing.
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Interop.Common

Namespace Global.Autodesk.AutoCAD.Interop

    Public Class AcadDocument
        Private ReadOnly _db As Database
        Public ReadOnly Property Linetypes As AcadLineTypes

        Friend Sub New(db As Database)
            _db = db
            Linetypes = New AcadLineTypes(db)
        End Sub

        ''' <summary>Answers for this document: DWGTITLED is 1 once it has a file, DBMOD non-zero after a committed change.</summary>
        Public Function GetVariable(name As String) As Object
            ' Only these two variable names are answered here, and any other name throws. AutoCAD
            ' answers every system variable.
            Select Case name.ToUpperInvariant()
                Case "DWGTITLED"
                    Return CShort(If(_db.FileName Is Nothing, 0, 1))
                Case "DBMOD"
                    Return CShort(If(_db.Modified, 1, 0))
            End Select
            Throw New COMException("Invalid argument", &H80070057)
        End Function
    End Class

End Namespace

Namespace Global.Autodesk.AutoCAD.Interop.Common

    ''' <summary>The linetype table's live records, in table order.</summary>
    Public Class AcadLineTypes
        Private ReadOnly _db As Database

        Friend Sub New(db As Database)
            _db = db
        End Sub

        Private ReadOnly Property Records As List(Of LinetypeTableRecord)
            Get
                Return _db.Table(_db.LinetypeTableId).Records.OfType(Of LinetypeTableRecord)().Where(Function(r) Not r.IsErased).ToList()
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return Records.Count
            End Get
        End Property

        Public Function Item(index As Integer) As AcadLineType
            ' Only a numeric index is taken here. AutoCAD's COM Item also accepts a linetype name.
            Return New AcadLineType(Records(index))
        End Function
    End Class

    Public Class AcadLineType
        Public ReadOnly Property Name As String
        Public ReadOnly Property Description As String

        Friend Sub New(record As LinetypeTableRecord)
            Name = record.Name
            Description = record.Comments
        End Sub
    End Class

    Public Enum AcColor
        acWhite = 7
    End Enum

    Public Interface AcadAcCmColor
        Property ColorIndex As AcColor
    End Interface

    Public Class AcadAcCmColorClass
        Implements AcadAcCmColor
        Private _index As AcColor

        ''' <summary>An index outside 0 to 256 is refused as COM refuses it.</summary>
        Public Property ColorIndex As AcColor Implements AcadAcCmColor.ColorIndex
            Get
                Return _index
            End Get
            Set(value As AcColor)
                If value < 0 OrElse value > 256 Then Throw New COMException("Invalid color index", &H80070057)
                _index = value
            End Set
        End Property
    End Class

    Public Class AcadLayer
        Public Property TrueColor As AcadAcCmColor
    End Class

End Namespace
