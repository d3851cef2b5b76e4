' Holds a mutable planar point as X and y doubles, both zero until set, and usable only within
' this assembly.
Imports Autodesk.AutoCAD.Geometry

Friend Class TORRAVIO_Point2d
    Private _x As Double
    Private _y As Double

    Public Property X() As Double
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
End Class
