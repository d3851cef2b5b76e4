' Carries the settings of one text style, such as name, layer, color, size, font, justification,
' wrap and obliquing, along with the id of an AutoCAD text style. Each property reads or writes
' only its own field, with no validation or conversion, so callers decide how the text values are
' parsed and applied.
Option Strict On
Option Explicit On
Option Infer Off

Public Class ZALVITRO_TextStyle
    Private _Name As String = ""
    Private _Layer As String = ""
    ''' <summary>
    ''' Color, Width, Angle, Height and Offset are held as text and are empty by default, so a
    ''' caller must parse them and handle the empty case before using them as numbers.
    ''' </summary>
    Private _Color As String = ""
    Private _Width As String = ""
    Private _Angle As String = ""
    Private _Height As String = ""
    Private _Font As String = ""
    Private _Just As String = ""
    Private _Offset As String = ""
    Private _Chars As String = ""
    Private _Style As String = ""
    Private _Wrap As Boolean = False
    ''' <summary>
    ''' Oblique is the only setting typed as a number, and it starts at 0.
    ''' </summary>
    Private _oblique As Double = 0
    ''' <summary>
    ''' Assigning Nothing to this structure yields the default ObjectId, which reports IsNull until
    ''' a real style id is assigned.
    ''' </summary>
    Private _acadTextStyleID As Autodesk.AutoCAD.DatabaseServices.ObjectId = Nothing

    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property

    Public Property Layer() As String
        Get
            Return _Layer
        End Get
        Set(ByVal Value As String)
            _Layer = Value
        End Set
    End Property

    Public Property Color() As String
        Get
            Return _Color
        End Get
        Set(ByVal Value As String)
            _Color = Value
        End Set
    End Property

    Public Property Width() As String
        Get
            Return _Width
        End Get
        Set(ByVal Value As String)
            _Width = Value
        End Set
    End Property

    Public Property Angle() As String
        Get
            Return _Angle
        End Get
        Set(ByVal Value As String)
            _Angle = Value
        End Set
    End Property

    Public Property Height() As String
        Get
            Return _Height
        End Get
        Set(ByVal Value As String)
            _Height = Value
        End Set
    End Property

    Public Property Font() As String
        Get
            Return _Font
        End Get
        Set(ByVal Value As String)
            _Font = Value
        End Set
    End Property
    Public Property Just() As String
        Get
            Return _Just
        End Get
        Set(ByVal Value As String)
            _Just = Value
        End Set
    End Property

    Public Property Offset() As String
        Get
            Return _Offset
        End Get
        Set(ByVal Value As String)
            _Offset = Value
        End Set
    End Property

    Public Property Chars() As String
        Get
            Return _Chars
        End Get
        Set(ByVal Value As String)
            _Chars = Value
        End Set
    End Property

    Public Property Style() As String
        Get
            Return _Style
        End Get
        Set(ByVal Value As String)
            _Style = Value
        End Set
    End Property

    Public Property Wrap() As Boolean
        Get
            Return _Wrap
        End Get
        Set(ByVal Value As Boolean)
            _Wrap = Value
        End Set
    End Property

    Public Property Oblique() As Double
        Get
            Return _oblique
        End Get
        Set(ByVal Value As Double)
            _oblique = Value
        End Set
    End Property

    ''' <summary>
    ''' The id is only stored here; nothing in this class looks it up or checks that it still refers
    ''' to a live style.
    ''' </summary>
    Public Property AcadTextStyleID() As Autodesk.AutoCAD.DatabaseServices.ObjectId
        Get
            Return _acadTextStyleID
        End Get
        Set(ByVal Value As Autodesk.AutoCAD.DatabaseServices.ObjectId)
            _acadTextStyleID = Value
        End Set
    End Property
End Class
