' Stand-in for AutoCAD: Autodesk.AutoCAD.Colors and the font descriptor of Autodesk.AutoCAD.GraphicsInterface.

Namespace Global.Autodesk.AutoCAD.Colors

    Public Enum ColorMethod
        ByAci = 195
    End Enum

    Public Class Color
        Friend ReadOnly Property ColorIndex As Short

        Private Sub New(index As Short)
            ColorIndex = index
        End Sub

        ''' <summary>An ACI index is 0 (ByBlock) to 256 (ByLayer).</summary>
        Public Shared Function FromColorIndex(method As ColorMethod, index As Short) As Color
            ' The method argument is ignored, whereas AutoCAD keeps it as the color's ColorMethod.
            If index < 0 OrElse index > 256 Then Throw New Runtime.Exception(Runtime.ErrorStatus.InvalidInput)
            Return New Color(index)
        End Function
    End Class

End Namespace

Namespace Global.Autodesk.AutoCAD.GraphicsInterface

    Public Structure FontDescriptor
        Friend ReadOnly Property TypeFace As String
        Public ReadOnly Property Bold As Boolean
        Public ReadOnly Property Italic As Boolean
        Public ReadOnly Property CharacterSet As Integer
        Public ReadOnly Property PitchAndFamily As Integer

        Public Sub New(typeFace As String, bold As Boolean, italic As Boolean, characterSet As Integer, pitchAndFamily As Integer)
            Me.TypeFace = typeFace
            Me.Bold = bold
            Me.Italic = italic
            Me.CharacterSet = characterSet
            Me.PitchAndFamily = pitchAndFamily
        End Sub
    End Structure

End Namespace
