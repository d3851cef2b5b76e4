Imports System.Diagnostics
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Xunit

''' <summary>The grid command as a user runs it: the dialog's fields, Select Window, two typed corners.</summary>
Public Class GridTests
    ''' <summary>
    ''' The two typed corners of the window, each ended by a line feed so Host.Run's reader yields
    ''' one line per corner: lower-left (1234.5, 2000) and upper-right (1300, 2050). With spacing 10
    ''' the tests below expect horizontal lines at 2000 to 2040 and vertical lines at 1240 to 1290.
    ''' </summary>
    Private Const Window As String = "1234.5,2000" & vbLf & "1300,2050" & vbLf

    ''' <summary>Fills the dialog: spacings, the label sides (letters L, R, T, B), decimals, Replace Existing Grid.</summary>
    Private Shared Function Fill(spacing As String, Optional sides As String = "L", Optional replace As Boolean = True) As Action(Of Form)
        ' Every field the tests read is set on each run, because the dialog brings back the last
        ' run's values. The sides letters are tested with Contains, so "TB" checks top and bottom
        ' and clears left and right, while the default "L" labels only the left side.
        Return Sub(f)
                   Ctl(Of TextBox)(f, "tbXSpacing").Text = spacing
                   Ctl(Of TextBox)(f, "tbYSpacing").Text = spacing
                   Ctl(Of TextBox)(f, "tbGridLayer").Text = "GRIDX"
                   Ctl(Of TextBox)(f, "tbTextLayer").Text = "GRIDTXT"
                   Ctl(Of TextBox)(f, "tbNorth").Text = "N "
                   Ctl(Of TextBox)(f, "tbEast").Text = "E "
                   ' Two decimals give labels such as "N 2000.00".
                   Ctl(Of NumericUpDown)(f, "tbDecPl").Value = 2
                   Ctl(Of CheckBox)(f, "cbLeft").Checked = sides.Contains("L")
                   Ctl(Of CheckBox)(f, "cbRight").Checked = sides.Contains("R")
                   Ctl(Of CheckBox)(f, "cbTop").Checked = sides.Contains("T")
                   Ctl(Of CheckBox)(f, "cbBottom").Checked = sides.Contains("B")
                   Ctl(Of CheckBox)(f, "cbReplaceGrid").Checked = replace
               End Sub
    End Function

    ''' <summary>Runs ZALVITROGRID; fill sets the dialog's fields, then Select Window is clicked.</summary>
    Private Shared Function Grid(fill As Action(Of Form), input As String, Optional messages As List(Of String) = Nothing) As String
        ' Host.Run hands each visible form to the handler once. Only the grid dialog is filled and
        ' then Select Window is clicked, so the corners in input are read after that click. The
        ' command-line output is returned.
        Return Host.Run(input, Sub() Call New ZALVITROGridCommand().ZALVITROGrid(), messages,
                        Sub(f)
                            If TypeOf f Is frmZALVITROGrid Then
                                fill(f)
                                Ctl(Of Button)(f, "btnSelectWindow").PerformClick()
                            End If
                        End Sub)
    End Function

    ''' <summary>
    ''' The result keeps the order of Entities(), so the sequence comparisons below depend on that
    ''' order.
    ''' </summary>
    Private Shared Function Texts() As List(Of String)
        Return Entities().OfType(Of DBText)().Select(Function(t) t.TextString).ToList()
    End Function

    <Fact>
    Public Sub DrawsTheGridWithLabelsAndXdata()
        NewDrawing()
        Grid(Fill("10"), Window)
        Dim lines = Entities().OfType(Of Line)().ToList()
        Dim horizontal = lines.Where(Function(l) l.StartPoint.Y = l.EndPoint.Y).ToList()
        ' Horizontal lines fall on multiples of 10 from 2000 up to but not including the top at
        ' 2050, which makes five lines. Each spans the full window width.
        Assert.Equal({2000.0, 2010, 2020, 2030, 2040}, horizontal.Select(Function(l) l.StartPoint.Y))
        Assert.All(horizontal, Sub(l)
                                   Assert.Equal(1234.5, l.StartPoint.X)
                                   Assert.Equal(1300.0, l.EndPoint.X)
                               End Sub)
        Dim vertical = lines.Except(horizontal).ToList()
        ' 1234.5 is not a multiple of 10, so the first vertical line is at 1240, and the right
        ' edge at 1300 gets no line, which makes six. Rounding lets tiny floating-point
        ' differences compare equal.
        Assert.Equal({1240.0, 1250, 1260, 1270, 1280, 1290}, vertical.Select(Function(l) Math.Round(l.StartPoint.X, 9)))
        ' Every vertical line runs the window's full height, 2000 to 2050.
        Assert.All(vertical, Sub(l) Assert.Equal({2000.0, 2050.0}, {l.StartPoint.Y, Math.Round(l.EndPoint.Y, 9)}))
        Assert.All(lines, Sub(l) Assert.Equal("GRIDX", l.Layer))
        ' With only the left side chosen, there is one "N " label per horizontal line and no east
        ' labels.
        Assert.Equal({"N 2000.00", "N 2010.00", "N 2020.00", "N 2030.00", "N 2040.00"}, Texts())
        Assert.All(Entities().OfType(Of DBText)(), Sub(t) Assert.Equal("GRIDTXT", t.Layer))
        ' All entities, the lines and the texts alike, must carry xdata under the grid application
        ' name.
        Assert.All(Entities(), Sub(e) Assert.NotNull(e.GetXDataForApplication("ZALVITRO_APP010124GRID")))
        Assert.True(ActiveDb().Table(ActiveDb().TextStyleTableId).Has("GRIDTEXT"))

        ' Replace Existing Grid is on by default, so the first grid goes. Top and bottom labels on
        ' the six vertical lines give 6 × 2 = 12 texts, with each east label appearing twice.
        Grid(Fill("10", "TB"), Window)
        Assert.Equal(12, Texts().Count)
        Assert.Equal(2, Texts().Where(Function(t) t = "E 1240.00").Count())
        Assert.Contains("E 1290.00", Texts())
    End Sub

    <Fact>
    Public Sub ReplaceExistingGridErasesOnlyWhenChecked()
        NewDrawing()
        Grid(Fill("10"), Window)
        ' The new window (5,5)–(25,25) has grid lines only at 10 and 20. The old grid's lines at Y
        ' ≥ 2000 must be gone, leaving exactly two north labels.
        Grid(Fill("10", replace:=True), "5,5" & vbLf & "25,25" & vbLf)
        Assert.DoesNotContain(Entities().OfType(Of Line)(), Function(l) l.StartPoint.Y >= 2000)
        Assert.Equal({"N 10.00", "N 20.00"}, Texts())

        Grid(Fill("10", replace:=False), Window)
        ' With replacement off, the first window's five labels are added to the two already there:
        ' 2 + 5 = 7.
        Assert.Equal(7, Texts().Count)
    End Sub

    <Fact>
    Public Sub ZeroSpacingIsRefused()
        NewDrawing()
        Dim messages As New List(Of String)
        Grid(Fill("0"), Window, messages)
        Assert.Contains(messages, Function(m) m.Contains("Error: Spacing cannot be zero!"))
        ' The refused spacing must leave the drawing empty.
        Assert.Empty(Entities())
    End Sub

    <Fact>
    Public Sub UnreadableSpacingOrCancelledCornerDrawsNothing()
        NewDrawing()
        Dim messages As New List(Of String)
        ' The message comes first; the dialog stays open, so the spacing can be put right.
        Grid(Sub(f)
                 ' Fill leaves everything valid, then only the Y spacing is made unreadable before
                 ' this first click.
                 Fill("10")(f)
                 Ctl(Of TextBox)(f, "tbYSpacing").Text = "ten"
                 Ctl(Of Button)(f, "btnSelectWindow").PerformClick()
                 ' After the message box is closed, the spacing is corrected. Grid's own click
                 ' after this handler then draws with spacing 10, giving the five labels checked
                 ' below.
                 Ctl(Of TextBox)(f, "tbYSpacing").Text = "10"
             End Sub, Window, messages)
        ' The recorded message must quote the rejected text.
        Assert.Contains(messages, Function(m) m.Contains("ten"))
        Assert.Equal(5, Texts().Count)
        ' A cancel at the first corner, and then at the second corner after a valid first one,
        ' must add nothing. Replacement is off, so the unchanged count of 5 shows neither run
        ' touched the drawing.
        Grid(Fill("10", replace:=False), "*Cancel*" & vbLf)
        Grid(Fill("10", replace:=False), "5,5" & vbLf & "*Cancel*" & vbLf)
        Assert.Equal(5, Texts().Count)
    End Sub

    <Fact>
    Public Sub EscapeCancelsTheGridBeingDrawn()
        NewDrawing()
        Dim written As String
        Try
            ' Pressed while the dialog shows, so that the X server has a client and keeps the key down.
            written = Grid(Sub(f)
                               Fill("10")(f)
                               ' WaitForExit makes sure the key is down before the handler returns
                               ' and Select Window is clicked.
                               Process.Start("xdotool", "keydown Escape").WaitForExit()
                           End Sub, Window)
        Finally
            ' The key is released even if Grid throws, so a held Escape cannot leak into later
            ' tests.
            Process.Start("xdotool", "keyup Escape").WaitForExit()
        End Try
        Assert.Contains("Grid drawing cancelled by user.", written)
        ' Nothing partly drawn is kept after the cancel.
        Assert.Empty(Entities())
    End Sub

    <Fact>
    Public Sub SettingsComeBackAndDrawTicsShowsTheTicLength()
        NewDrawing()
        Grid(Sub(f)
                 Fill("25")(f)
                 ' These values differ from the defaults so that their return is visible in the
                 ' second run.
                 Ctl(Of TextBox)(f, "tbGridLayer").Text = "MYGRID"
                 Ctl(Of CheckBox)(f, "cbDrawTics").Checked = True
                 Ctl(Of CheckBox)(f, "cbRight").Checked = True
             End Sub, Window)
        Dim shown As New Dictionary(Of String, Object)
        ' Empty input is never read, because this handler closes the dialog without clicking
        ' Select Window.
        Host.Run("", Sub() Call New ZALVITROGridCommand().ZALVITROGrid(), Nothing,
                 Sub(f)
                     shown("x") = Ctl(Of TextBox)(f, "tbXSpacing").Text
                     shown("layer") = Ctl(Of TextBox)(f, "tbGridLayer").Text
                     shown("right") = Ctl(Of CheckBox)(f, "cbRight").Checked
                     shown("decimals") = Ctl(Of NumericUpDown)(f, "tbDecPl").Value
                     shown("ticsOn") = Ctl(Of TextBox)(f, "tbLen").Visible AndAlso Ctl(Of Label)(f, "lblTicLen").Visible
                     Ctl(Of CheckBox)(f, "cbDrawTics").Checked = False
                     shown("ticsOff") = Ctl(Of TextBox)(f, "tbLen").Visible OrElse Ctl(Of Label)(f, "lblTicLen").Visible
                     f.Close()
                 End Sub)
        Assert.Equal("25", shown("x"))
        Assert.Equal("MYGRID", shown("layer"))
        Assert.Equal(True, shown("right"))
        ' NumericUpDown.Value is a Decimal, hence 2D.
        Assert.Equal(2D, shown("decimals"))
        Assert.Equal(True, shown("ticsOn"))
        Assert.Equal(False, shown("ticsOff"))
    End Sub
End Class
