' Stand-in for AutoCAD: Autodesk.AutoCAD.Runtime (errors, the command attribute, angle formatting).
Imports System.Globalization

Namespace Global.Autodesk.AutoCAD.Runtime

    Public Enum ErrorStatus
        KeyNotFound = 1
        InvalidInput = 2
        WasErased = 3
        OnLockedLayer = 4
        CannotFreezeCurrentLayer = 5
        NotInDatabase = 6
        NullObjectId = 7
        RegappIdNotFound = 8
        BadLayerName = 9
        FilerError = 53
        DuplicateRecordName = 95
    End Enum

    Public Class Exception
        Inherits System.Exception
        Private ReadOnly _status As ErrorStatus

        Public Sub New(status As ErrorStatus)
            MyBase.New("e" & status.ToString())
            _status = status
        End Sub

        Public ReadOnly Property ErrorStatus As ErrorStatus
            Get
                Return _status
            End Get
        End Property
    End Class

    <AttributeUsage(AttributeTargets.Method)>
    Public Class CommandMethodAttribute
        Inherits Attribute
        Public ReadOnly Property GlobalName As String

        Public Sub New(globalName As String)
            ' Only a global name is taken here. AutoCAD's attribute also has overloads that take a
            ' group name, a local name and command flags.
            Me.GlobalName = globalName
        End Sub
    End Class

    Public Enum AngularUnitFormat
        Degrees = 0
        DegreesMinutesSeconds = 1
        Grads = 2
        Radians = 3
        SurveyorUnits = 4
    End Enum

    Public NotInheritable Class Converter
        ''' <summary>Formats an angle in radians, measured counter-clockwise from east.</summary>
        Public Shared Function AngleToString(value As Double, format As AngularUnitFormat, precision As Integer) As String
            Dim rad As Double = value Mod (2 * Math.PI)
            If rad < 0 Then rad += 2 * Math.PI
            Dim deg As Double = rad * 180.0 / Math.PI
            Select Case format
                Case AngularUnitFormat.DegreesMinutesSeconds
                    Return Dms(deg, precision)
                Case AngularUnitFormat.Grads
                    Return Fixed(rad * 200.0 / Math.PI, precision) & "g"
                Case AngularUnitFormat.Radians
                    Return Fixed(rad, precision) & "r"
                Case AngularUnitFormat.SurveyorUnits
                    If Math.Round(deg, 8) Mod 90 = 0 Then Return {"E", "N", "W", "S"}(CInt(Math.Round(deg / 90)) Mod 4)
                    If deg < 90 Then Return "N " & Dms(90 - deg, precision) & " E"
                    If deg < 180 Then Return "N " & Dms(deg - 90, precision) & " W"
                    If deg < 270 Then Return "S " & Dms(270 - deg, precision) & " W"
                    Return "S " & Dms(deg - 270, precision) & " E"
                Case Else
                    Return Fixed(deg, precision)
            End Select
        End Function

        Private Shared Function Fixed(value As Double, precision As Integer) As String
            Return value.ToString("F" & precision, CultureInfo.InvariantCulture)
        End Function

        ''' <summary>Precision 0 gives degrees, 1 and 2 add minutes, 3 and 4 seconds, more gives decimals of seconds.</summary>
        Private Shared Function Dms(deg As Double, precision As Integer) As String
            If precision <= 0 Then Return Fixed(Math.Round(deg), 0) & "d"
            Dim secondsDigits As Integer = Math.Max(0, precision - 4)
            Dim totalSeconds As Double = Math.Round(deg * 3600, secondsDigits)
            If precision <= 2 Then totalSeconds = Math.Round(deg * 60) * 60
            Dim d As Integer = CInt(Math.Floor(totalSeconds / 3600))
            Dim m As Integer = CInt(Math.Floor((totalSeconds - d * 3600) / 60))
            Dim s As Double = totalSeconds - d * 3600 - m * 60
            If precision <= 2 Then Return d & "d" & m & "'"
            Return d & "d" & m & "'" & Fixed(s, secondsDigits) & """"
        End Function
    End Class

End Namespace
