''' <summary>
''' Offers shared geometry helpers: planar and spatial distances, degree-radian conversion, signed
''' angle difference and the bearing of one point from another. D2R, R2D and CalcDelta pass angles
''' through FixAngle first, so input beyond one full turn is reduced before it is used.
''' </summary>
Public Class ZALVITRO_Cmath
    Public Const PI As Double = 3.14159265358979
    Public Const Two_PI As Double = 2 * PI
    Public Const Half_PI As Double = PI / 2

    Shared Function Dis2D(ByRef X1 As Double, ByRef Y1 As Double, ByRef X2 As Double, ByRef Y2 As Double) As Double
        Return Math.Sqrt(((X2 - X1) ^ 2) + ((Y2 - Y1) ^ 2))
    End Function
    Shared Function Dis3D(ByRef X1 As Double, ByRef Y1 As Double, ByRef Z1 As Double, ByRef X2 As Double, ByRef Y2 As Double, ByRef Z2 As Double) As Double
        Return Math.Sqrt(((X2 - X1) ^ 2) + ((Y2 - Y1) ^ 2) + ((Z2 - Z1) ^ 2))
    End Function

    Shared Function D2R(ByRef Ang As Double) As Double
        Return FixAngle(Ang, 360) / 180.0 * PI
    End Function

    Shared Function R2D(ByRef Ang As Double) As Double
        Return FixAngle(Ang, Two_PI) * 180.0 / PI
    End Function

    ''' <summary>
    ''' Fix truncates toward zero, so the remainder keeps the sign of Ang and lies strictly between
    ''' -Radix and Radix; for example, -450 with 360 gives -90.
    ''' </summary>
    Private Shared Function FixAngle(ByRef Ang As Double, ByRef Radix As Double) As Double
        Return Ang - Fix(Ang / Radix) * Radix
    End Function

    Shared Function CalcDelta(ByVal Ang1 As Double, ByVal Ang2 As Double, Optional ByVal IsDegree As Boolean = False) As Double
        Dim Delta As Double
        If IsDegree Then
            CalcDelta = CalcDelta(D2R(Ang1), D2R(Ang2), False)
            CalcDelta = R2D(CalcDelta)
        Else
            Delta = FixAngle(Ang1, Two_PI) - FixAngle(Ang2, Two_PI)
            ' Differences beyond half a turn are wrapped by one full turn; in degrees, 350 minus
            ' 10 gives 340, then -20.
            CalcDelta = Delta - IIf(Math.Abs(Delta) > PI, Math.Sign(Delta) * Two_PI, 0.0)
        End If
    End Function


    Shared Function FindAngle(ByVal intX1 As Double, ByVal intY1 As Double, ByVal intX2 As Double, ByVal intY2 As Double) As Double

        Dim run As Double
        Dim rise As Double

        run = intX2 - intX1
        rise = intY1 - intY2

        ' Because rise is Y1 minus Y2, the angle is measured from the downward Y direction toward
        ' +X, so (0,0) to (1,-1) gives PI/4; with equal Y values neither branch runs and 0 is
        ' returned.
        If rise > 0 Then
            FindAngle = Math.Atan(run / rise)
        End If

        If rise < 0 Then
            FindAngle = Math.Atan(run / rise) + PI  'Math.Atan turns angle into -1.57 to 1.57 range, add 180 degrees to get correct angle
        End If

    End Function


End Class
