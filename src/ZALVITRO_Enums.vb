' Nests two enumerations: layer operations from None to TurnOff, numbered 0 to 6, and bearing and
' distance annotation formats, numbered 1 to 6.
Option Strict On
Option Explicit On


Public Class ZALVITRO_Enums

#Region "Enums"
    Public Enum LayerLockType
        None = 0
        Freeze = 1
        Thaw = 2
        Lock = 3
        Unlock = 4
        TurnOn = 5
        TurnOff = 6
    End Enum
    Public Enum AnnotationType As Integer
        BearingOverDistance = 1
        DistanceOverBearing = 2
        BearingThenDistance = 3
        DistanceThenBearing = 4
        BearingOnly = 5
        Number = 6
    End Enum
#End Region

End Class
