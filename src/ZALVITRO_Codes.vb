' Holds one code entry: code text, description, subcode flag, layer name and two symbol ids. The
' symbol ids are kept as strings but read and written as Long, so each access converts under
' Option Strict.
Option Strict On
Option Explicit On
Option Infer Off

Public Class ZALVITRO_Codes

    Private _Code As String = ""
    Private _Description As String = ""
    Private _Subcode As Boolean = False
    Private _Layer As String = ""
    Private _SymID As String = ""
    Private _TSymID As String = ""

    Public Property Code() As String
        Get
            Return _Code
        End Get
        Set(ByVal Value As String)
            _Code = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal Value As String)
            _Description = Value
        End Set
    End Property

    Public Property Subcode() As Boolean
        Get
            Return _Subcode
        End Get
        Set(ByVal Value As Boolean)
            _Subcode = Value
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

    Public Property SymID() As Long
        Get
            ' CLng on the initial empty string throws InvalidCastException, so SymID must be set
            ' before it is read; TSymID behaves the same way.
            Return CLng(_SymID)
        End Get

        Set(ByVal Value As Long)
            _SymID = CStr(Value)
        End Set
    End Property

    Public Property TSymID() As Long
        Get
            Return CLng(_TSymID)
        End Get

        Set(ByVal Value As Long)
            _TSymID = CStr(Value)
        End Set
    End Property

End Class
