' Holds one point as x, y and z coordinates together with a latitude and longitude, each a Double
' with a plain get and set and no checks. Nothing here converts between the coordinates and the
' geographic pair, so keeping them consistent is left to the caller.
Option Strict On
Option Explicit On
Option Infer Off

Public Class ZALVITRO_Point
    Private _x As Double
    Private _y As Double
    Private _z As Double
    Private _Lat As Double = 0
    Private _Long As Double = 0

    Public Property x() As Double
        Get
            Return _x
        End Get
        Set(ByVal Value As Double)
            _x = Value
        End Set
    End Property

    Public Property y() As Double
        Get
            Return _y
        End Get
        Set(ByVal Value As Double)
            _y = Value
        End Set
    End Property

    Public Property z() As Double
        Get
            Return _z
        End Get
        Set(ByVal Value As Double)
            _z = Value
        End Set
    End Property
    Public Property latitude() As Double
        Get
            Return _Lat
        End Get
        Set(ByVal Value As Double)
            _Lat = Value
        End Set
    End Property
    Public Property Longitude() As Double
        Get
            Return _Long
        End Get
        Set(ByVal Value As Double)
            _Long = Value
        End Set
    End Property

End Class
