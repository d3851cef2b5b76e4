''' <summary>
''' Groups enumerations used across the program: event categories, surfaces, alignment and equation
''' kinds, platforms, yes/no and modified flags, project and unit types, scan and point types,
''' connection kinds and point display. Several enums assign explicit, non-sequential or repeated
''' values, so a stored number maps back to a member only through these assignments.
''' </summary>
Public Class ZALVITRO_DataTypes

    Public Enum TORRAVIO_Event_Category_Type
        Linear = 0
        Point = 1
        FT_Line = 2
        FT_Point = 3
    End Enum

    Public Enum SurfaceType
        Existing_Grade = 0
        Finish_Grade = 1
        Top_of_Pipe = 2
        Center_of_Pipe = 3
        Bottom_of_Pipe = 4
        Bottom_Of_Trench = 5
        USER = 6
    End Enum

    Public Enum Torravio_AlignEType
        SlopeAlignment = 0
        HorizontalAlignment = 1
    End Enum

    Public Enum SheetMod
        Unmodified = 0
        MODIFIED = 1
    End Enum

    Public Enum TORRAVIO_PlatForm
        Autocad = 0
        ESRI = 1
        Microstation = 2
    End Enum

    Public Enum Yes_No
        NO = 0
        YES = 1
    End Enum

    ''' <summary>
    ''' Pipeline is 1 and Fiber is 0, matching the ProjType default and its comment in
    ''' ZALVITRO_Globals.
    ''' </summary>
    Public Enum Torravio_ProjectType
        Pipeline = 1
        Fiber = 0
    End Enum

    Public Enum Torravio_Scan_Type
        UserPoint = 1
        ''' <summary>
        ''' Crossing, CrossingWithZ and CrossingThreeD use 2, 21 and 22, the same numbers as the
        ''' crossing members of PointType.
        ''' </summary>
        Crossing = 2
        CrossingWithZ = 21
        CrossingThreeD = 22
        ''' <summary>
        ''' AEC repeats UserPoint's value 1, so a stored 1 converts back to a single name and the
        ''' two cannot be told apart.
        ''' </summary>
        AEC = 1
        AcadPoint = 3
        SubCode = 4
        NoCode = 41
    End Enum

    Public Enum PointType
        Centerline = 0
        UserPoint = 1
        ''' <summary>
        ''' PointBlock shares 1 with UserPoint in the same way.
        ''' </summary>
        PointBlock = 1
        Crossing = 2
        CrossingWithZ = 21
        Crossing3D = 22
        AEC_Point = 3
        SubCodeTable = 4
        EventFeature = 5
    End Enum

    Public Enum ProjectUnitType
        English_Imperial = 0
        Metric = 1
        Inches = 2
        MS_Feet_PS_Meters = 3
        MS_Meter_Ps_Mil = 4
    End Enum

    Public Enum ConnectionType
        SQLServer = 0
        MSAccess = 1
    End Enum

    Public Enum EquationType
        Horizontal = 0
        Slope = 1
    End Enum

    Public Enum PointDisplay
        DisplayON = 1
        DisplayOFF = 0
    End Enum
End Class
