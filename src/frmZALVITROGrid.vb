' Loads saved grid settings into the dialog, saves them back when drawing starts, and then draws a
' coordinate grid in the active AutoCAD drawing. The user picks two corners. Horizontal lines and
' then vertical lines are drawn at multiples of the spacings, with optional northing and easting
' labels at the chosen edges. Every line and label gets the same xdata buffer, so a later run with
' the replace option can erase the old grid by app name. Escape is polled between lines, and on
' cancel every tracked object id is erased in one transaction. The form is closed once the drawing
' step ends.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Colors
Imports System.Runtime.InteropServices

''' <summary>
''' Collects the grid settings, saves them, then draws lines and labels. Each entity carries xdata
''' under the ZALVITRO_APP010124GRID app name so a later run can find and erase it.
''' </summary>
Public Class frmZALVITROGrid
    ''' <summary>
    ''' Copies each saved setting into its control; numeric settings are shown through ToString, and
    ''' the decimal places control takes its value directly.
    ''' </summary>
    Private Sub frmZALVITROGrid_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Load form from my.settings
        Try
            ' Grid Settings
            tbXSpacing.Text = My.Settings.XSpacing.ToString
            tbYSpacing.Text = My.Settings.YSpacing.ToString
            tbGridLayer.Text = My.Settings.GridLayer
            tbFont.Text = My.Settings.TextFont
            tbHeight.Text = My.Settings.TextHt.ToString
            tbTextLayer.Text = My.Settings.TextLayer
            ' Setting Checked raises cbDrawTics_CheckedChanged whenever the value actually
            ' changes, so the tic length field's visibility follows the saved setting on load.
            cbDrawTics.Checked = My.Settings.DrawTics
            tbLen.Text = My.Settings.TicLength.ToString
            cbMask.Checked = My.Settings.MaskText
            tbDecPl.Value = My.Settings.DecPlaces

            ' Placement Settings
            cbTop.Checked = My.Settings.TextTop
            cbBottom.Checked = My.Settings.TextBottom
            cbLeft.Checked = My.Settings.TextLeft
            cbRight.Checked = My.Settings.TextRight

            ' Options
            cbReplaceGrid.Checked = My.Settings.ReplaceGrid

            ' Prefix
            tbNorth.Text = My.Settings.UsePrefixNorth
            tbEast.Text = My.Settings.UsePrefixEast

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Only the visibility of the tic length label and box depends on this box; the length is still
    ''' saved whichever way it is set.
    ''' </summary>
    Private Sub cbDrawTics_CheckedChanged(sender As Object, e As EventArgs) Handles cbDrawTics.CheckedChanged
        If cbDrawTics.Checked = True Then
            lblTicLen.Visible = True
            tbLen.Visible = True
        Else
            lblTicLen.Visible = False
            tbLen.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Saves the settings, hides the dialog, optionally erases the previous grid, asks for two
    ''' corners, then draws lines and labels. Each new object id is tracked so that an Escape press
    ''' can roll everything back.
    ''' </summary>
    Private Sub btnSelectWindow_Click(sender As Object, e As EventArgs) Handles btnSelectWindow.Click
        ' Declare Variables
        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim acBSLine As DBObject = Nothing
        Dim acBSText As DBObject = Nothing
        Dim strText As String
        Dim strTextLayer As String
        Dim strLayer As String

        ' Save to My.Settings...this writes to an xml file
        Try
            ' Numeric settings are converted from text as they are assigned, so the first bad
            ' field throws before Save runs and the settings file is not written.
            My.Settings.XSpacing = tbXSpacing.Text
            My.Settings.YSpacing = tbYSpacing.Text
            My.Settings.GridLayer = tbGridLayer.Text
            My.Settings.TextFont = tbFont.Text
            My.Settings.TextHt = tbHeight.Text
            My.Settings.TextLayer = tbTextLayer.Text
            My.Settings.DrawTics = cbDrawTics.Checked
            My.Settings.TicLength = tbLen.Text
            My.Settings.MaskText = cbMask.Checked
            My.Settings.DecPlaces = tbDecPl.Value
            My.Settings.TextTop = cbTop.Checked
            My.Settings.TextLeft = cbLeft.Checked
            My.Settings.TextBottom = cbBottom.Checked
            My.Settings.TextRight = cbRight.Checked
            My.Settings.ReplaceGrid = cbReplaceGrid.Checked
            My.Settings.UsePrefixEast = tbEast.Text
            My.Settings.UsePrefixNorth = tbNorth.Text
            My.Settings.Save()
        Catch ex As System.Exception
            ' A field that is no number is reported, and the dialog stays open to put it right.
            MsgBox(ex.Message)
            Exit Sub
        End Try

        ' The form is hidden before the point prompts; the Finally block further down closes it on
        ' every path out of the drawing.
        Hide()
        If cbReplaceGrid.Checked = True Then
            Try
                ' The old grid is erased before any new entity exists, so only entities from
                ' earlier runs carrying this app name are removed; a failure here is shown and
                ' drawing still goes on.
                ZALVITRO_Acad_Utilities.EraseAllbyAppname("ZALVITRO_APP010124GRID")
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                MsgBox(ex.Message)
            End Try
        End If

        Dim acPntVar As ZALVITRO_Point = Nothing
        Dim acPntVar2 As ZALVITRO_Point = Nothing
        Try
            acPntVar = ZALVITRO_Acad_Utilities.GetPointFromUser("Select Lower Left of Grid")
            ' Exit sub if no point was picked
            If acPntVar Is Nothing Then Exit Sub
            ' The corner prompt uses the first point as its base; a Nothing result is checked only
            ' later, after the xdata buffer is built.
            acPntVar2 = ZALVITRO_Acad_Utilities.GetCornerFromUser("Select Upper Right of Grid", acPntVar)
            Dim acHori1 As Point3d = Nothing
            Dim acHori2 As Point3d = Nothing
            Dim acVert1 As Point3d = Nothing
            Dim acVert2 As Point3d = Nothing
            Dim yOffset As Double
            Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            ' This one buffer is passed to every DrawLine and text call below, so every grid
            ' entity carries identical xdata under the app name.
            Dim acRBGrid As New ResultBuffer
            Using acDoc.LockDocument
                acRBGrid.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, "ZALVITRO_APP010124GRID"))
                acRBGrid.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, "GRID"))
                acRBGrid.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, "GRID"))
                ' 1 = Grid              2 = Paving      
                acRBGrid.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, "1"))
                ' The app name is registered in the drawing inside the document lock, before any
                ' entity is given xdata that refers to it.
                ZALVITRO_Acad_Utilities.AddRegAppTableRec("ZALVITRO_APP010124GRID")
            End Using
            If acPntVar2 Is Nothing Then Exit Sub
            ' These conversions reuse text that already passed the numeric conversion in the save
            ' step above.
            Dim xSP As Double = CDbl(tbXSpacing.Text)
            Dim ySP As Double = CDbl(tbYSpacing.Text)
            Dim textHeight As Double = CDbl(tbHeight.Text)
            strTextLayer = tbTextLayer.Text
            strLayer = tbGridLayer.Text
            ' Missing layers are created before drawing starts, so every line and label can be
            ' placed on its named layer.
            If ZALVITRO_Acad_Utilities.DoesLayerExist(strTextLayer) = False Then
                ZALVITRO_Acad_Utilities.CreateLayer(strTextLayer, 0, "Continuous")
            End If
            If ZALVITRO_Acad_Utilities.DoesLayerExist(strLayer) = False Then
                ZALVITRO_Acad_Utilities.CreateLayer(strLayer, 0, "Continuous")
            End If

            ' Zero or negative spacing would never shrink the remaining span, so the drawing loops
            ' below would not end.
            If xSP <= 0.0 Or ySP <= 0.0 Then
                MsgBox("Error: Spacing cannot be zero!", MsgBoxStyle.Critical)
                Exit Sub
            End If

            Dim lowerLeftx As Double = acPntVar.x
            Dim lowerLefty As Double = acPntVar.y
            Dim upperRightx As Double = acPntVar2.x
            Dim upperRighty As Double = acPntVar2.y
            Dim lowerRightx As Double = acPntVar2.x
            Dim lowerRighty As Double = acPntVar.y
            Dim upperLeftx As Double = acPntVar.x
            Dim upperLefty As Double = acPntVar2.y

            ' Width and height are taken as absolute values, but the lines are laid out from the
            ' first picked point in the +x and +y directions.
            Dim xPos As Double = Math.Abs(acPntVar2.x - acPntVar.x)
            Dim yPos As Double = Math.Abs(acPntVar2.y - acPntVar.y)

            ' A zero distance returns the base point itself. The horizontal base runs from the
            ' first point to the right by the width, and the vertical base runs up from it by the
            ' height.
            Dim acHoriBase1 As Point3d = ZALVITRO_Acad_Utilities.PolarPoint(New Point3d(lowerLeftx, lowerLefty, 0.0), 0.0, 0.0)
            Dim acHoriBase2 As Point3d = ZALVITRO_Acad_Utilities.PolarPoint(New Point3d(lowerLeftx, lowerLefty, 0.0), 0.0, xPos)

            Dim acVertBase1 As Point3d = ZALVITRO_Acad_Utilities.PolarPoint(New Point3d(lowerLeftx, lowerLefty, 0.0), 0.0, 0.0)
            Dim acVertBase2 As Point3d = ZALVITRO_Acad_Utilities.PolarPoint(New Point3d(lowerLeftx, lowerLefty, 0.0), Math.PI / 2, yPos)

            ' Find first horizontal offset
            ' The first line snaps up to a multiple of the spacing. For example, start y 1234.5
            ' with spacing 250 gives Ceiling(4.938) = 5, so the offset is 1250 - 1234.5 = 15.5 and
            ' lines fall at 1250, 1500 and so on. A start already on a multiple gives offset 0, and
            ' the first line lies on the edge.
            yOffset = Math.Ceiling(lowerLefty / ySP) * ySP - lowerLefty

            ' Track created entities for rollback
            Dim createdEntityIds As New List(Of ObjectId)

            ' Cancellation flag
            Dim cancelledByUser As Boolean = False

            ' Clear any pending escape key press
            GetAsyncKeyState(VK_ESCAPE)

            ' Draw first Horizontal line
            acHori1 = ZALVITRO_Acad_Utilities.PolarPoint(acHoriBase1, Math.PI / 2, yOffset)
            acHori2 = ZALVITRO_Acad_Utilities.PolarPoint(acHoriBase2, Math.PI / 2, yOffset)
            ' The first line is drawn even when the snap offset is larger than the picked height.
            acBSLine = ZALVITRO_Acad_Utilities.DrawLine(acHori1, acHori2, strLayer, acRBGrid, True)
            ' Track for rollback
            If acBSLine IsNot Nothing Then createdEntityIds.Add(acBSLine.ObjectId)
            acBSLine = Nothing

            Dim strFont As String = tbFont.Text
            Dim strTextStyle = "GRIDTEXT"
            ' Add Decimal Place Formatting
            Dim strFormat As String
            ' Values 1 to 4 choose that many decimals, and any other value gives whole numbers;
            ' for example, 2 formats 1250 as "1250.00".
            If tbDecPl.Value = 1 Then
                strFormat = "#0.0"
            ElseIf tbDecPl.Value = 2 Then
                strFormat = "#0.00"
            ElseIf tbDecPl.Value = 3 Then
                strFormat = "#0.000"
            ElseIf tbDecPl.Value = 4 Then
                strFormat = "#0.0000"
            Else
                strFormat = "#0"
            End If
            ' The GRIDTEXT style is created from the font box before any label uses it.
            ZALVITRO_Acad_Utilities.CreateTextStyle2(strTextStyle, strFont)
            ' Draw first northing text
            If cbLeft.Checked = True Then
                ' The left label sits a quarter of the text height away at 45 degrees, up and to
                ' the right of the line's left end; with text height 2.5 that is 0.625 units.
                Dim TextPosition As Point3d = ZALVITRO_Acad_Utilities.PolarPoint(acHori1, Math.PI / 4, textHeight * 0.25)
                strText = tbNorth.Text & Format(acHori1.Y, strFormat)
                acBSText = ZALVITRO_Acad_Utilities.DrawText2(TextPosition, strText, True, textHeight, strTextLayer, strTextStyle, strFont, acRBGrid, 0.0, Nothing)
                ' Track for rollback
                If acBSText IsNot Nothing Then createdEntityIds.Add(acBSText.ObjectId)
            End If
            If cbRight.Checked = True Then
                ' The right label is placed at 135 degrees from the right end, up and to the left,
                ' so it stays inside the grid. It reads acHori1.Y, which equals the right end's Y
                ' because the line is horizontal.
                Dim TextPosition As Point3d = ZALVITRO_Acad_Utilities.PolarPoint(acHori2, (3 * Math.PI) / 4, textHeight * 0.25)
                strText = tbNorth.Text & Format(acHori1.Y, strFormat)
                acBSText = ZALVITRO_Acad_Utilities.DrawTextRT(TextPosition, strText, True, textHeight, strTextLayer, strTextStyle, strFont, acRBGrid, 0.0, Nothing)
                ' Track for rollback
                If acBSText IsNot Nothing Then createdEntityIds.Add(acBSText.ObjectId)
            End If

            ' What remains of the height after the first line. For example, height 1000 with
            ' offset 15.5 leaves 984.5.
            yPos = yPos - yOffset

            ' Draw rest of horizontal lines
            Do While yPos > ySP
                ' Check for Escape key press
                If IsEscapePressed() Then
                    cancelledByUser = True
                    Exit Do
                End If

                acHori1 = ZALVITRO_Acad_Utilities.PolarPoint(acHori1, Math.PI / 2, ySP)
                acHori2 = ZALVITRO_Acad_Utilities.PolarPoint(acHori2, Math.PI / 2, ySP)
                acBSLine = ZALVITRO_Acad_Utilities.DrawLine(acHori1, acHori2, strLayer, acRBGrid, True)
                ' Track for rollback
                If acBSLine IsNot Nothing Then createdEntityIds.Add(acBSLine.ObjectId)
                acBSLine = Nothing

                If cbLeft.Checked = True Then
                    Dim TextPosition As Point3d = ZALVITRO_Acad_Utilities.PolarPoint(acHori1, Math.PI / 4, textHeight * 0.25)
                    strText = tbNorth.Text & Format(acHori1.Y, strFormat)
                    acBSText = ZALVITRO_Acad_Utilities.DrawText2(TextPosition, strText, True, textHeight, strTextLayer, strTextStyle, strFont, acRBGrid, 0.0, Nothing)
                    ' Track for rollback
                    If acBSText IsNot Nothing Then createdEntityIds.Add(acBSText.ObjectId)
                End If
                If cbRight.Checked = True Then
                    Dim TextPosition As Point3d = ZALVITRO_Acad_Utilities.PolarPoint(acHori2, (3 * Math.PI) / 4, textHeight * 0.25)
                    strText = tbNorth.Text & Format(acHori1.Y, strFormat)
                    acBSText = ZALVITRO_Acad_Utilities.DrawTextRT(TextPosition, strText, True, textHeight, strTextLayer, strTextStyle, strFont, acRBGrid, 0.0, Nothing)
                    ' Track for rollback
                    If acBSText IsNot Nothing Then createdEntityIds.Add(acBSText.ObjectId)
                End If
                ' Lines continue only while more than one spacing remains. For example, 984.5 with
                ' spacing 250 draws at 1500, 1750 and 2000 and then stops at 234.5. A remainder
                ' exactly equal to the spacing draws no line on the top edge.
                yPos = yPos - ySP
            Loop

            ' VERTICAL LINES SECTION
            If Not cancelledByUser Then
                ' Find first vertical offset
                ' yOffset is reused here for the x direction, snapping up to a multiple of the x
                ' spacing as the northings do.
                yOffset = Math.Ceiling(lowerLeftx / xSP) * xSP - lowerLeftx

                ' Draw first vertical line
                acVert1 = ZALVITRO_Acad_Utilities.PolarPoint(acVertBase1, 0, yOffset)
                ' The vertical offset works like the horizontal one. For example, start x 503.2
                ' with spacing 100 gives Ceiling(5.032) = 6, so the offset is 96.8 and the first
                ' line falls at 600.
                acVert2 = ZALVITRO_Acad_Utilities.PolarPoint(acVertBase2, 0, yOffset)
                acBSLine = ZALVITRO_Acad_Utilities.DrawLine(acVert1, acVert2, strLayer, acRBGrid, True)
                ' Track for rollback
                If acBSLine IsNot Nothing Then createdEntityIds.Add(acBSLine.ObjectId)
                acBSLine = Nothing

                If cbTop.Checked = True Then
                    ' The top label is offset at minus 45 degrees from the top end, down and to
                    ' the right. It is rotated minus 90 degrees so it runs down along the line.
                    Dim TextPosition As Point3d = ZALVITRO_Acad_Utilities.PolarPoint(acVert2, -Math.PI / 4, textHeight * 0.25)
                    strText = tbEast.Text & Format(acVert2.X, strFormat)
                    acBSText = ZALVITRO_Acad_Utilities.DrawText2(TextPosition, strText, True, textHeight, strTextLayer, strTextStyle, strFont, acRBGrid, -Math.PI / 2, Nothing)
                    ' Track for rollback
                    If acBSText IsNot Nothing Then createdEntityIds.Add(acBSText.ObjectId)
                End If

                If cbBottom.Checked = True Then
                    ' The bottom label is offset at 45 degrees from the bottom end, up and to the
                    ' right, with the same rotation, and is drawn through DrawTextRT.
                    Dim TextPosition As Point3d = ZALVITRO_Acad_Utilities.PolarPoint(acVert1, Math.PI / 4, textHeight * 0.25)
                    strText = tbEast.Text & Format(acVert1.X, strFormat)
                    acBSText = ZALVITRO_Acad_Utilities.DrawTextRT(TextPosition, strText, True, textHeight, strTextLayer, strTextStyle, strFont, acRBGrid, -Math.PI / 2, Nothing)
                    ' Track for rollback
                    If acBSText IsNot Nothing Then createdEntityIds.Add(acBSText.ObjectId)
                End If

                ' Draw rest of vertical lines
                xPos = xPos - yOffset
                ' This uses the same rule as the horizontal loop, with the width left after the
                ' first vertical line and a strict comparison against the x spacing.
                Do While xPos > xSP
                    ' Check for Escape key press
                    If IsEscapePressed() Then
                        cancelledByUser = True
                        Exit Do
                    End If

                    ' Draw Vertical lines
                    acVert1 = ZALVITRO_Acad_Utilities.PolarPoint(acVert1, 0, xSP)
                    acVert2 = ZALVITRO_Acad_Utilities.PolarPoint(acVert2, 0, xSP)
                    acBSLine = ZALVITRO_Acad_Utilities.DrawLine(acVert1, acVert2, strLayer, acRBGrid, True)
                    ' Track for rollback
                    If acBSLine IsNot Nothing Then createdEntityIds.Add(acBSLine.ObjectId)
                    acBSLine = Nothing

                    ' Draw text
                    If cbTop.Checked = True Then
                        Dim TextPosition As Point3d = ZALVITRO_Acad_Utilities.PolarPoint(acVert2, -Math.PI / 4, textHeight * 0.25)
                        strText = tbEast.Text & Format(acVert2.X, strFormat)
                        acBSText = ZALVITRO_Acad_Utilities.DrawText2(TextPosition, strText, True, textHeight, strTextLayer, strTextStyle, strFont, acRBGrid, -Math.PI / 2, Nothing)
                        ' Track for rollback
                        If acBSText IsNot Nothing Then createdEntityIds.Add(acBSText.ObjectId)
                    End If
                    If cbBottom.Checked = True Then
                        Dim TextPosition As Point3d = ZALVITRO_Acad_Utilities.PolarPoint(acVert1, Math.PI / 4, textHeight * 0.25)
                        strText = tbEast.Text & Format(acVert1.X, strFormat)
                        acBSText = ZALVITRO_Acad_Utilities.DrawTextRT(TextPosition, strText, True, textHeight, strTextLayer, strTextStyle, strFont, acRBGrid, -Math.PI / 2, Nothing)
                        ' Track for rollback
                        If acBSText IsNot Nothing Then createdEntityIds.Add(acBSText.ObjectId)
                    End If

                    xPos = xPos - xSP
                Loop
            End If

            ' If cancelled by user, erase created entities
            If cancelledByUser Then
                ' Everything tracked so far is erased, including lines and labels from the
                ' horizontal pass when Escape was pressed during the vertical pass.
                EraseCreatedEntities(createdEntityIds)
                Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(vbLf & "Grid drawing cancelled by user." & vbLf)
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        Finally
            ' Every way out of the drawing, an early Exit Sub included, closes the hidden form.
            Close()
        End Try
    End Sub

    ''' <summary>
    ''' Empty handler; closing the form does nothing beyond the default behavior.
    ''' </summary>
    Private Sub frmZALVITROGrid_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing

    End Sub

    ' Win32 API for detecting key press
    <DllImport("user32.dll", EntryPoint:="GetAsyncKeyState")>
    Private Shared Function GetAsyncKeyState(ByVal vKey As Integer) As Short
    End Function

    ''' <summary>
    ''' Win32 virtual-key code for the Escape key.
    ''' </summary>
    Private Const VK_ESCAPE As Integer = &H1B

    ''' <summary>
    ''' Only the high bit (&amp;H8000) of GetAsyncKeyState is tested, and it means the key is down
    ''' at the moment of the call. So Escape counts only while it is held as the next line is about
    ''' to be drawn.
    ''' </summary>
    Private Function IsEscapePressed() As Boolean
        Return (GetAsyncKeyState(VK_ESCAPE) And &H8000) <> 0
    End Function

    ''' <summary>
    ''' Erases the given entities in one document lock and one transaction, with a single commit. An
    ''' empty list returns before locking anything.
    ''' </summary>
    Private Sub EraseCreatedEntities(entityIds As List(Of ObjectId))
        If entityIds.Count = 0 Then Exit Sub

        Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument

        Using acDoc.LockDocument()
            Using acTransView As Transaction = acDoc.TransactionManager.StartTransaction()
                For Each entId In entityIds
                    ' Check if ObjectId is valid and not null
                    If Not entId.IsNull AndAlso entId.IsValid Then
                        ' The last argument, False, asks GetObject not to open objects that are
                        ' already erased.
                        Dim entity As DBObject = acTransView.GetObject(entId, OpenMode.ForWrite, False)
                        If entity IsNot Nothing Then
                            entity.Erase()
                        End If
                    End If
                Next
                ' Commit changes to the database
                acTransView.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Empty click handler for a label; it has no effect.
    ''' </summary>
    Private Sub Label13_Click(sender As Object, e As EventArgs) Handles Label13.Click

    End Sub
End Class
