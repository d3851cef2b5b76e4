' Stand-in for AutoCAD: Autodesk.AutoCAD.Geometry, real vector and matrix math.
Imports System.Collections.ObjectModel

Namespace Global.Autodesk.AutoCAD.Geometry

    Public Structure Point2d
        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double

        Public Sub New(x As Double, y As Double)
            Me.X = x
            Me.Y = y
        End Sub

        Public Function GetVectorTo(pt As Point2d) As Vector2d
            Return New Vector2d(pt.X - X, pt.Y - Y)
        End Function

        Public Overrides Function ToString() As String
            Return String.Format(Globalization.CultureInfo.InvariantCulture, "({0},{1})", X, Y)
        End Function
    End Structure

    Public Structure Vector2d
        ''' <summary>
        ''' Friend here, so add-in code cannot read a Vector2d's X and Y, while AutoCAD's Vector2d
        ''' exposes them publicly.
        ''' </summary>
        Friend ReadOnly Property X As Double
        Friend ReadOnly Property Y As Double

        Public Sub New(x As Double, y As Double)
            Me.X = x
            Me.Y = y
        End Sub

        ''' <summary>Angle from the X axis, in [0, 2π).</summary>
        Public ReadOnly Property Angle As Double
            Get
                Dim a As Double = Math.Atan2(Y, X)
                Return If(a < 0, a + 2 * Math.PI, a)
            End Get
        End Property
    End Structure

    Public Structure Vector3d
        ''' <summary>
        ''' Friend here, unlike AutoCAD, whose Vector3d exposes X, Y, Z and Length publicly to
        ''' add-in code.
        ''' </summary>
        Friend ReadOnly Property X As Double
        Friend ReadOnly Property Y As Double
        Friend ReadOnly Property Z As Double

        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub

        Friend ReadOnly Property Length As Double
            Get
                Return Math.Sqrt(X * X + Y * Y + Z * Z)
            End Get
        End Property

        Friend Function Unit() As Vector3d
            Return New Vector3d(X / Length, Y / Length, Z / Length)
        End Function

        Friend Function Cross(v As Vector3d) As Vector3d
            Return New Vector3d(Y * v.Z - Z * v.Y, Z * v.X - X * v.Z, X * v.Y - Y * v.X)
        End Function
    End Structure

    Public Structure Point3d
        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double
        Public ReadOnly Property Z As Double

        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub

        Public Sub New(xyz As Double())
            Me.New(xyz(0), xyz(1), xyz(2))
        End Sub

        Public Shared ReadOnly Property Origin As Point3d
            Get
                Return New Point3d(0, 0, 0)
            End Get
        End Property

        Public Function Coordinate(index As Integer) As Double
            Return {X, Y, Z}(index)
        End Function

        Public Function TransformBy(m As Matrix3d) As Point3d
            Return m.Apply(X, Y, Z, 1)
        End Function

        Public Shared Operator -(a As Point3d, b As Point3d) As Vector3d
            Return New Vector3d(a.X - b.X, a.Y - b.Y, a.Z - b.Z)
        End Operator

        Public Overrides Function ToString() As String
            Return String.Format(Globalization.CultureInfo.InvariantCulture, "({0},{1},{2})", X, Y, Z)
        End Function
    End Structure

    Public Structure Extents3d
        Public ReadOnly Property MinPoint As Point3d
        Public ReadOnly Property MaxPoint As Point3d

        Friend Sub New(minPoint As Point3d, maxPoint As Point3d)
            Me.MinPoint = minPoint
            Me.MaxPoint = maxPoint
        End Sub
    End Structure

    Public Class Point2dCollection
        Inherits Collection(Of Point2d)
    End Class

    Public Class Point3dCollection
        Inherits Collection(Of Point3d)
    End Class

    ''' <summary>A 4×4 matrix acting on column vectors.</summary>
    Public Structure Matrix3d
        Private ReadOnly _m As Double(,)

        Private Sub New(m As Double(,))
            _m = m
        End Sub

        Private Shared Function Identity() As Double(,)
            Return New Double(,) {{1, 0, 0, 0}, {0, 1, 0, 0}, {0, 0, 1, 0}, {0, 0, 0, 1}}
        End Function

        Private ReadOnly Property M As Double(,)
            Get
                Return If(_m, Identity())
            End Get
        End Property

        Friend Function Apply(x As Double, y As Double, z As Double, w As Double) As Point3d
            Dim a = M
            Dim r(2) As Double
            For i = 0 To 2
                r(i) = a(i, 0) * x + a(i, 1) * y + a(i, 2) * z + a(i, 3) * w
            Next
            Return New Point3d(r)
        End Function

        ''' <summary>The plane's axes by the arbitrary axis rule, as the columns of the rotation.</summary>
        Public Shared Function PlaneToWorld(normal As Vector3d) As Matrix3d
            Dim n = normal.Unit()
            Dim ax As Vector3d
            If Math.Abs(n.X) < 1 / 64.0 AndAlso Math.Abs(n.Y) < 1 / 64.0 Then
                ax = New Vector3d(0, 1, 0).Cross(n).Unit()
            Else
                ax = New Vector3d(0, 0, 1).Cross(n).Unit()
            End If
            Dim ay = n.Cross(ax).Unit()
            Dim a = Identity()
            Dim cols = {ax, ay, n}
            For j = 0 To 2
                a(0, j) = cols(j).X : a(1, j) = cols(j).Y : a(2, j) = cols(j).Z
            Next
            Return New Matrix3d(a)
        End Function

        Public Shared Function Displacement(v As Vector3d) As Matrix3d
            Dim a = Identity()
            a(0, 3) = v.X : a(1, 3) = v.Y : a(2, 3) = v.Z
            Return New Matrix3d(a)
        End Function

        Public Shared Function Scaling(factor As Double, center As Point3d) As Matrix3d
            Dim a = Identity()
            Dim c = {center.X, center.Y, center.Z}
            For i = 0 To 2
                a(i, i) = factor
                a(i, 3) = c(i) * (1 - factor)
            Next
            Return New Matrix3d(a)
        End Function

        ''' <summary>Rotation by angle about axis through center (right-hand rule).</summary>
        Public Shared Function Rotation(angle As Double, axis As Vector3d, center As Point3d) As Matrix3d
            Dim u = axis.Unit()
            Dim c = Math.Cos(angle), s = Math.Sin(angle), t = 1 - c
            Dim r = Identity()
            r(0, 0) = t * u.X * u.X + c : r(0, 1) = t * u.X * u.Y - s * u.Z : r(0, 2) = t * u.X * u.Z + s * u.Y
            r(1, 0) = t * u.X * u.Y + s * u.Z : r(1, 1) = t * u.Y * u.Y + c : r(1, 2) = t * u.Y * u.Z - s * u.X
            r(2, 0) = t * u.X * u.Z - s * u.Y : r(2, 1) = t * u.Y * u.Z + s * u.X : r(2, 2) = t * u.Z * u.Z + c
            Dim rotated = New Matrix3d(r).Apply(center.X, center.Y, center.Z, 1)
            r(0, 3) = center.X - rotated.X : r(1, 3) = center.Y - rotated.Y : r(2, 3) = center.Z - rotated.Z
            Return New Matrix3d(r)
        End Function

        ''' <summary>Returns leftSide × this: this is applied first, then leftSide.</summary>
        Public Function PreMultiplyBy(leftSide As Matrix3d) As Matrix3d
            Dim a = leftSide.M, b = M
            Dim r(3, 3) As Double
            For i = 0 To 3
                For j = 0 To 3
                    For k = 0 To 3
                        r(i, j) += a(i, k) * b(k, j)
                    Next
                Next
            Next
            Return New Matrix3d(r)
        End Function

        ''' <summary>Gauss-Jordan inverse; a singular matrix throws.</summary>
        Public ReadOnly Property Inverse As Matrix3d
            Get
                ' Inverse is a read-only property in this stub, while AutoCAD's Matrix3d offers it
                ' as the method Inverse().
                Dim a = CType(M.Clone(), Double(,))
                Dim r = Identity()
                For col = 0 To 3
                    Dim pivot = col
                    For row = col + 1 To 3
                        If Math.Abs(a(row, col)) > Math.Abs(a(pivot, col)) Then pivot = row
                    Next
                    If Math.Abs(a(pivot, col)) < 0.000000000001 Then Throw New Runtime.Exception(Runtime.ErrorStatus.InvalidInput)
                    For k = 0 To 3
                        Dim tmp = a(col, k) : a(col, k) = a(pivot, k) : a(pivot, k) = tmp
                        tmp = r(col, k) : r(col, k) = r(pivot, k) : r(pivot, k) = tmp
                    Next
                    Dim p = a(col, col)
                    For k = 0 To 3
                        a(col, k) /= p : r(col, k) /= p
                    Next
                    For row = 0 To 3
                        If row <> col Then
                            Dim f = a(row, col)
                            For k = 0 To 3
                                a(row, k) -= f * a(col, k) : r(row, k) -= f * r(col, k)
                            Next
                        End If
                    Next
                Next
                Return New Matrix3d(r)
            End Get
        End Property
    End Structure

End Namespace
