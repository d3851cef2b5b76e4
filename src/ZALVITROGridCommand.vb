''' <summary>
''' The grid command: AutoCAD runs it when ZALVITROGRID is typed and shows the dialog modally.
''' </summary>
Public Class ZALVITROGridCommand
    <Autodesk.AutoCAD.Runtime.CommandMethod("ZALVITROGRID")>
    Public Sub ZALVITROGrid()
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(New frmZALVITROGrid())
    End Sub
End Class
