Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Xunit

''' <summary>The geometry helpers and the data helpers, from the examples in their comments.</summary>
Public Class MathTests

    ' Geometry
    <Fact>
    Public Sub CmathDistancesAnglesAndDeltas()
        Assert.Equal(5.0, ZALVITRO_Cmath.Dis2D(0, 0, 3, 4))
        Assert.Equal(3.0, ZALVITRO_Cmath.Dis3D(0, 0, 0, 1, 2, 2))
        ' 450° is reduced by a full turn to 90° before converting. The sign is kept, so −450°
        ' gives −π/2.
        Assert.Equal(Math.PI / 2, ZALVITRO_Cmath.D2R(450), 12)
        Assert.Equal(-Math.PI / 2, ZALVITRO_Cmath.D2R(-450), 12)
        Assert.Equal(180.0, ZALVITRO_Cmath.R2D(Math.PI), 9)
        ' The delta is first minus second. With the flag set, a degree difference wraps across 0°:
        ' 350 − 10 = 340 becomes −20.
        Assert.Equal(-20.0, ZALVITRO_Cmath.CalcDelta(350, 10, True), 9)
        Assert.Equal(0.5, ZALVITRO_Cmath.CalcDelta(1.5, 1), 12)
        ' These expected angles differ from a plain atan2: (1, −1) gives π/4 and (0, 1) gives π.
        ' Any change to the formula shows up here.
        Assert.Equal(Math.PI / 4, ZALVITRO_Cmath.FindAngle(0, 0, 1, -1), 12)
        Assert.Equal(Math.PI, ZALVITRO_Cmath.FindAngle(0, 0, 0, 1), 12)
        Assert.Equal(0.0, ZALVITRO_Cmath.FindAngle(0, 0, 5, 0))
    End Sub

    <Fact>
    Public Sub AnglesAndPointsOnAutocadTypes()
        Assert.Equal(Math.PI / 2, AngleFromXAxis({0.0, 0}, {0.0, 1}), 12)
        ' Z is ignored: the direction to (−1, 0, 5) is along −X, which is 180 when degrees are
        ' asked for.
        Assert.Equal(180.0, AngleFromXAxis(New Point3d(0, 0, 0), New Point3d(-1, 0, 5), True), 9)
        Assert.Equal(New Point3d(1, 3, 5).ToString(), PolarPoint(New Point3d(1, 1, 5), Math.PI / 2, 2).ToString())
        ' The array form must agree with the Point3d form. Rounding removes the small remainder
        ' left by cos(π/2).
        Assert.Equal({1.0, 3, 5}, PolarPoint({1.0, 1, 5}, Math.PI / 2, 2).Select(Function(v) Math.Round(v, 12)))
        ' At the middle point the path turns from 0° to 90°, and 45 is their bisector. The fifth
        ' argument set True on the next lines gives the same answer in radians.
        Assert.Equal(45.0, CDbl(GetTangentAngleAtPoint(New Point3d(0, 0, 0), New Point3d(1, 0, 0), New Point3d(1, 1, 0))), 9)
        Dim up As New Point3d(0, 1, 0)
        ' A turn from 90° to 180° would bisect at 135; with the fourth argument set, the expected
        ' value is its opposite, 315.
        Assert.Equal(315.0, CDbl(GetTangentAngleAtPoint(New Point3d(0, 0, 0), up, New Point3d(-1, 1, 0), True)), 9)
        Assert.Equal(Math.PI / 4, CDbl(GetTangentAngleAtPoint(New Point3d(0, 0, 0), New Point3d(1, 0, 0), New Point3d(1, 1, 0), False, True)), 9)
        ' Directions either side of 0 degrees (315 and 45) bisect along +X.
        Assert.Equal(1.0, Math.Cos(CDbl(GetTangentAngleAtPoint(New Point3d(0, 1, 0), New Point3d(1, 0, 0), New Point3d(2, 1, 0), False, True))), 9)
        Assert.Equal("45.00", AngleToString(Math.PI / 4, AngularUnitFormat.Degrees, 2))
        Dim p As New Point3d(1, 2, 3)
        ' Point3d is a structure, so p itself stays (1, 2, 3) for the next line.
        Assert.Equal(New Point3d(9, 2, 3), SetXAtPoint(p, 9))
        Assert.Equal(New Point3d(1, 4, 3), ShiftYAtPoint(p, 2))
    End Sub

    ' Data helpers
    <Fact>
    Public Sub ConnectionStringNamesAreUpperCased()
        ' Keys match in any case and any order, and the value comes back upper-cased. A missing
        ' key gives an empty string.
        Assert.Equal("ABC", ZALVITRO_Utilities.GetServerName("Server=abc;Database=Main"))
        Assert.Equal("ABC", ZALVITRO_Utilities.GetServerName("database=x;server=abc"))
        Assert.Equal("", ZALVITRO_Utilities.GetServerName("Database=Main"))
        Assert.Equal("MAIN", ZALVITRO_Utilities.GetDataBaseName("Server=abc;Database=Main"))
        Assert.Equal("", ZALVITRO_Utilities.GetDataBaseName("Server=abc"))
    End Sub

    <Fact>
    Public Sub PointArraysAreFlattened()
        Dim util As New ZALVITRO_Utilities()
        Dim pts(,) As Double = {{0, 10, 20}, {1, 11, 21}, {2, 12, 22}}
        ' Each column is one point, with rows holding x, y and z. The flattening walks the points
        ' in order: x0, y0, x1, y1 and so on.
        Assert.Equal({0.0, 1, 10, 11, 20, 21}, util.ConvertAll(pts))
        Assert.Equal({0.0, 1, 2, 10, 11, 12, 20, 21, 22}, util.ConvertAll3D(pts))
        Assert.Equal({0.0, 1, 10, 11, 20, 21}, util.ConvertAll3DTo2D(pts))
        ' One point: the loop is skipped and the last result comes back as it stands.
        Assert.Equal({0.0, 1, 10, 11, 20, 21}, util.ConvertAll(New Double(,) {{5}, {6}}))
    End Sub

    <Fact>
    Public Sub SymbolIdsMustBeSetBeforeReading()
        Dim code As New ZALVITRO_Codes()
        ' Reading either id before it is assigned must throw InvalidCastException. Once assigned,
        ' 42 reads back as a Long.
        Assert.Throws(Of InvalidCastException)(Function() code.SymID)
        Assert.Throws(Of InvalidCastException)(Function() code.TSymID)
        code.SymID = 42
        Assert.Equal(42L, code.SymID)
    End Sub
End Class
