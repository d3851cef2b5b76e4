' Stand-in for AutoCAD: Autodesk.AutoCAD.EditorInput, prompts answered from lines typed on Console.In.
Imports System.Globalization
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Namespace Global.Autodesk.AutoCAD.EditorInput

    Public Enum PromptStatus
        [Error] = -5001
        Cancel = -5002
        None = 5000
        OK = 5100
    End Enum

    Public Class PromptPointOptions
        Friend ReadOnly Message As String
        Public Property AllowNone As Boolean

        Public Sub New(message As String)
            Me.Message = message
        End Sub
    End Class

    Public Class PromptCornerOptions
        Inherits PromptPointOptions
        Public Property UseDashedLine As Boolean

        ''' <summary>Nothing is drawn, so the rubber band from basePoint is not kept.</summary>
        Public Sub New(message As String, basePoint As Point3d)
            MyBase.New(message)
        End Sub
    End Class

    Public Class PromptEntityOptions
        Friend ReadOnly Message As String
        Friend RejectMessage As String
        Friend ReadOnly Allowed As New List(Of KeyValuePair(Of Type, Boolean))

        Public Sub New(message As String)
            Me.Message = message
        End Sub

        Public Sub SetRejectMessage(message As String)
            RejectMessage = message
        End Sub

        ''' <summary>Refused until a reject message is set.</summary>
        Public Sub AddAllowedClass(type As Type, exactMatch As Boolean)
            If RejectMessage Is Nothing Then Throw New Runtime.Exception(Runtime.ErrorStatus.InvalidInput)
            Allowed.Add(New KeyValuePair(Of Type, Boolean)(type, exactMatch))
        End Sub
    End Class

    Public Class PromptPointResult
        Public ReadOnly Property Status As PromptStatus
        Public ReadOnly Property Value As Point3d

        Friend Sub New(status As PromptStatus, value As Point3d)
            Me.Status = status
            Me.Value = value
        End Sub
    End Class

    Public Class PromptEntityResult
        Public ReadOnly Property Status As PromptStatus
        Public ReadOnly Property ObjectId As ObjectId

        Friend Sub New(status As PromptStatus, id As ObjectId)
            Me.Status = status
            ObjectId = id
        End Sub
    End Class

    Public Class SelectionSet
        Private ReadOnly _ids As ObjectId()

        Friend Sub New(ids As ObjectId())
            _ids = ids
        End Sub

        Public Function GetObjectIds() As ObjectId()
            Return _ids
        End Function
    End Class

    Public Class PromptSelectionResult
        Public ReadOnly Property Status As PromptStatus
        Public ReadOnly Property Value As SelectionSet

        Friend Sub New(status As PromptStatus, value As SelectionSet)
            Me.Status = status
            Me.Value = value
        End Sub
    End Class

    Public Class SelectionFilter
        Friend ReadOnly Values As TypedValue()

        Public Sub New(value As TypedValue())
            Values = value
        End Sub
    End Class

    Public Class Editor
        Private ReadOnly _db As Database
        Private _paperSpace As Boolean
        Private _view As New ViewTableRecord With {.Width = 12, .Height = 9, .CenterPoint = New Point2d(6, 4.5)}

        Friend Sub New(db As Database)
            _db = db
        End Sub

        Public Sub WriteMessage(message As String, ParamArray parameter As Object())
            Console.Write(String.Format(message, parameter))
        End Sub

        ''' <summary>Writes the prompt and reads a line: end of input or *Cancel* cancels, an empty line is None where allowed.</summary>
        Private Function Ask(message As String, allowNone As Boolean, ByRef text As String) As PromptStatus
            Do
                Console.Write(message & ": ")
                Dim line = Console.In.ReadLine()
                If line Is Nothing OrElse line.Trim() = "*Cancel*" Then Return PromptStatus.Cancel
                text = line.Trim()
                If text <> "" Then Return PromptStatus.OK
                If allowNone Then Return PromptStatus.None
            Loop
        End Function

        Private Function AskPoint(options As PromptPointOptions) As PromptPointResult
            Do
                Dim text As String = Nothing
                Dim status = Ask(options.Message, options.AllowNone, text)
                If status <> PromptStatus.OK Then Return New PromptPointResult(status, Nothing)
                ' Only plain x,y or x,y,z numbers are read here, and a pair leaves Z at 0. AutoCAD
                ' also takes relative input with @, polar input and option keywords, all of which
                ' are refused here.
                Dim parts = text.Split(","c)
                Dim xyz(2) As Double
                Dim ok = parts.Length = 2 OrElse parts.Length = 3
                For i = 0 To parts.Length - 1
                    ok = ok AndAlso Double.TryParse(parts(i), NumberStyles.Float, CultureInfo.InvariantCulture, xyz(Math.Min(i, 2)))
                Next
                If ok Then Return New PromptPointResult(PromptStatus.OK, New Point3d(xyz))
                WriteMessage(vbLf & "Point or option keyword required.")
            Loop
        End Function

        Public Function GetPoint(options As PromptPointOptions) As PromptPointResult
            Return AskPoint(options)
        End Function

        Public Function GetCorner(options As PromptCornerOptions) As PromptPointResult
            Return AskPoint(options)
        End Function

        ''' <summary>Takes an entity's handle as the command line lists it.</summary>
        Public Function GetEntity(options As PromptEntityOptions) As PromptEntityResult
            Do
                Dim text As String = Nothing
                Dim status = Ask(options.Message, False, text)
                If status <> PromptStatus.OK Then Return New PromptEntityResult(status, Nothing)
                Dim handle As Long
                Dim ent As Entity = Nothing
                If Long.TryParse(text, NumberStyles.HexNumber, CultureInfo.InvariantCulture, handle) Then
                    ent = _db.LiveEntities().FirstOrDefault(Function(e) e.Handle = handle)
                End If
                If ent Is Nothing Then
                    WriteMessage(vbLf & "Nothing selected.")
                ElseIf options.Allowed.Count > 0 AndAlso Not options.Allowed.Any(Function(a) If(a.Value, a.Key Is ent.GetType(), a.Key.IsInstanceOfType(ent))) Then
                    WriteMessage(options.RejectMessage)
                Else
                    Return New PromptEntityResult(PromptStatus.OK, ent.ObjectId)
                End If
            Loop
        End Function

        ''' <summary>Finds the entities whose xdata carries an application named in the filter.</summary>
        Public Function SelectAll(filter As SelectionFilter) As PromptSelectionResult
            ' Only xdata application names from the filter are used here; every other filter value
            ' is ignored. AutoCAD also matches on the entity type, the layer and the other DXF
            ' codes in the filter.
            Dim apps = filter.Values.Where(Function(v) v.TypeCode = DxfCode.ExtendedDataRegAppName).Select(Function(v) CStr(v.Value)).ToList()
            Dim ids = _db.LiveEntities().Where(Function(e) e.XDataApps().Any(Function(a) apps.Contains(a, StringComparer.OrdinalIgnoreCase))).Select(Function(e) e.ObjectId).ToArray()
            If ids.Length = 0 Then Return New PromptSelectionResult(PromptStatus.Error, Nothing)
            Return New PromptSelectionResult(PromptStatus.OK, New SelectionSet(ids))
        End Function

        ''' <summary>Nothing is drawn on a screen, so there is nothing to regenerate.</summary>
        Public Sub Regen()
        End Sub

        Public Sub SwitchToPaperSpace()
            _paperSpace = True
        End Sub

        ''' <summary>In paper space, the last viewport added there; else none.</summary>
        Public ReadOnly Property CurrentViewportObjectId As ObjectId
            Get
                If Not _paperSpace Then Return Nothing
                Dim vp = _db.Space(BlockTableRecord.PaperSpace).Entities.OfType(Of Viewport)().LastOrDefault(Function(v) Not v.IsErased)
                Return If(vp Is Nothing, Nothing, vp.ObjectId)
            End Get
        End Property

        Public Function GetCurrentView() As ViewTableRecord
            Return New ViewTableRecord With {.Width = _view.Width, .Height = _view.Height, .CenterPoint = _view.CenterPoint}
        End Function

        Public Sub SetCurrentView(value As ViewTableRecord)
            ' Only the width, height and center are kept here. The view direction, target and
            ' twist that AutoCAD also applies from the record are dropped.
            _view = New ViewTableRecord With {.Width = value.Width, .Height = value.Height, .CenterPoint = value.CenterPoint}
        End Sub
    End Class

End Namespace
