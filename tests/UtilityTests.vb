Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Interop.Common
Imports Xunit

''' <summary>The drawing utilities' public calls, each on a new active drawing of the stand-in.</summary>
Public Class UtilityTests

    Private Shared Function Pt(x As Double, y As Double, Optional z As Double = 0) As Point3d
        Return New Point3d(x, y, z)
    End Function

    Private Shared Function Points(ParamArray pts As Point3d()) As Point3dCollection
        Dim c As New Point3dCollection()
        For Each p In pts
            c.Add(p)
        Next
        Return c
    End Function

    Private Shared Function Layer(name As String) As LayerTableRecord
        Return DirectCast(ActiveDb().Table(ActiveDb().LayerTableId).Find(name), LayerTableRecord)
    End Function

    Private Shared Function Style(name As String, font As String) As ZALVITRO_TextStyle
        ' Height "0.1" times the scale 48 is the 4.8 the text tests expect. Layer "TXT" and color
        ' "7" are the values the drawn text takes.
        Return New ZALVITRO_TextStyle With {.Name = name, .Font = font, .Height = "0.1", .Width = "1", .Angle = "0", .Color = "7", .Layer = "TXT"}
    End Function

    ' Layers
    <Fact>
    Public Sub LayersAreCreatedFoundAndListed()
        NewDrawing()
        Dim rec = CreateLayer("PIPE", 3, "Continuous")
        Assert.Equal(3, rec.Color.ColorIndex)
        Assert.Equal("Continuous", DirectCast(rec.LinetypeObjectId.Target, SymbolTableRecord).Name)
        ' A second create on an existing name must update the color rather than fail.
        CreateLayer("PIPE", 5)
        Assert.Equal(5, Layer("PIPE").Color.ColorIndex)
        ' Layer lookups ignore case: "pipe" and "Pipe" both find PIPE.
        Assert.True(DoesLayerExist("pipe"))
        Assert.Equal("PIPE", GetLayerByName("Pipe").Name)
        Assert.True(LayerExists("PIPE"))
        Assert.False(LayerExists("NOPE"))
        Assert.False(DoesLayerExist("NOPE"))
        Assert.Null(GetLayerByName("NOPE"))
        Dim line = DrawLine(Pt(0, 0), Pt(1, 1), "PIPE", Nothing, True)
        Assert.Equal("PIPE", GetLayerFromObjectID(line.ObjectId))
        ' Locking the layer must not stop reads of its objects.
        EditLayerState(Layer("PIPE").ObjectId, ZALVITRO_Enums.LayerLockType.Lock)
        Assert.Equal("PIPE", GetLayerFromObjectID(line.ObjectId))
        ' Zero shows every document lock taken by these calls was released.
        Assert.Equal(0, Locks())
    End Sub

    <Fact>
    Public Sub ErasedLayerRecordsAreSkipped()
        NewDrawing()
        Dim gone = CreateLayer("GONE", 1)
        Using tr = ActiveDb().TransactionManager.StartTransaction()
            ' The record is left erased in the layer table, so lookups must skip it rather than
            ' treat the name as taken.
            tr.GetObject(gone.ObjectId, OpenMode.ForWrite).Erase()
            tr.Commit()
        End Using
        Dim messages As New List(Of String)
        ' Run inside Host.Run so any message box is closed and recorded; the empty list at the end
        ' shows none appeared.
        Host.Run("", Sub()
                         Assert.False(DoesLayerExist("GONE"))
                         ' The name is free again: a new record comes after the erased one.
                         DrawLine(Pt(0, 0), Pt(1, 0), "GONE", Nothing, True)
                         Assert.True(DoesLayerExist("GONE"))
                         Assert.False(GetLayerByName("gone").IsErased)
                         ' The erased record must not appear in the list, only "0" and the new
                         ' GONE.
                         Assert.Equal({"0", "GONE"}, getDWGlayerlist().Select(Function(l) l.Name))
                         Using tr = ActiveDb().TransactionManager.StartTransaction()
                             Assert.True(New ZALVITRO_Layers().LayerExists(ActiveDb(), tr, "GONE"))
                         End Using
                     End Sub, messages)
        Assert.Empty(messages)
    End Sub

    <Fact>
    Public Sub CreateLayerRefusesAnInvalidName()
        NewDrawing()
        Dim messages As New List(Of String)
        Dim rec As LayerTableRecord = Nothing
        ' "<" is not allowed in a layer name. The call must return Nothing and show a message
        ' naming the layer.
        Host.Run("", Sub() rec = CreateLayer("A<B", 1), messages)
        Assert.Null(rec)
        Assert.Contains(messages, Function(m) m.Contains("Error creating layer, A<B"))
    End Sub

    <Fact>
    Public Sub EditLayerStateSetsAndClearsFlags()
        NewDrawing()
        Dim rec = CreateLayer("EDIT", 1)
        ' Each state adds its flag, so all three accumulate on the same record.
        Assert.True(EditLayerState(rec.ObjectId, ZALVITRO_Enums.LayerLockType.Freeze))
        Assert.True(EditLayerState(rec.ObjectId, ZALVITRO_Enums.LayerLockType.Lock))
        Assert.True(EditLayerState(rec.ObjectId, ZALVITRO_Enums.LayerLockType.TurnOff))
        Assert.True(rec.IsFrozen AndAlso rec.IsLocked AndAlso rec.IsOff)
        ' Unlock clears only the lock; the layer stays frozen.
        Assert.True(EditLayerState(rec.ObjectId, ZALVITRO_Enums.LayerLockType.Unlock))
        Assert.True(rec.IsFrozen AndAlso Not rec.IsLocked)
        ' With no state given, all three flags are cleared.
        Assert.True(EditLayerState(rec.ObjectId))
        Assert.False(rec.IsFrozen OrElse rec.IsLocked OrElse rec.IsOff)
        ' The current layer cannot be frozen.
        Assert.False(EditLayerState(ActiveDb().Clayer, ZALVITRO_Enums.LayerLockType.Freeze))
        Assert.False(Layer("0").IsFrozen)
    End Sub

    <Fact>
    Public Sub DwgLayerListHoldsTheUsedLayersSorted()
        NewDrawing()
        DrawLine(Pt(0, 0), Pt(1, 0), "ZED", Nothing, True)
        DrawLine(Pt(0, 0), Pt(1, 0), "ALPHA", Nothing, True)
        CreateLayer("UNUSED", 2)
        Dim list = getDWGlayerlist()
        ' Only layers carrying entities are listed, plus "0", sorted by name, so UNUSED is left
        ' out. The two viewport lists must agree with it.
        Assert.Equal({"0", "ALPHA", "ZED"}, list.Select(Function(l) l.Name))
        Assert.Equal({"0", "ALPHA", "ZED"}, ViewportLayers.Select(Function(l) l.LayerName))
        Assert.Equal({"0", "ALPHA", "ZED"}, AreaMapViewportLayers.Select(Function(l) l.LayersName))
        Assert.Equal(0, Locks())
    End Sub

    <Fact>
    Public Sub AcadColorsHave256Entries()
        Dim colors = LoadAcadColors()
        ' The list is indexed by color number 0 to 255. Colors without a name, such as 8, use
        ' their number as the name.
        Assert.Equal(256, colors.Count)
        Assert.Equal("ByBlock", colors(0).Name)
        Assert.Equal("White", colors(7).Name)
        Assert.Equal("8", colors(8).Name)
        Assert.Equal(255, colors(255).ColorNumber)
    End Sub

    <Fact>
    Public Sub ZalvitroLayersCreateAndFindInTheirTransaction()
        NewDrawing()
        Dim db = ActiveDb()
        Dim tm = db.TransactionManager
        Dim helper As New ZALVITRO_Layers()
        Assert.True(helper.LayerCreate(db, tm, "NEWL"))
        ' Creating a name that already exists in another case still returns True.
        Assert.True(helper.LayerCreate(db, tm, "newl"))
        Using tr = tm.StartTransaction()
            Assert.True(helper.LayerExists(db, tr, "NewL"))
            Assert.False(helper.LayerExists(db, tr, "OTHER"))
            Assert.Equal("0", helper.GetCurrentLayerName(db, tr))
        End Using
    End Sub

    ' Text styles
    <Fact>
    Public Sub TextStylesAreCreatedFromZalvitroStyles()
        NewDrawing()
        Dim romans = Style("T1", "romans.shx")
        ' The scale 48 turns the style's height 0.1 into a text size of 4.8. The new id is written
        ' back to the style and, by default, made the current text style.
        Dim id = CreateTextStyle(romans, 48)
        Dim rec = DirectCast(id.Target, TextStyleTableRecord)
        Assert.Equal("romans", rec.Font.TypeFace)
        Assert.Equal(4.8, rec.TextSize, 9)
        Assert.Equal(id, romans.AcadTextStyleID)
        Assert.Equal(id, ActiveDb().Textstyle)
        Dim arial = Style("T2", "C:\Windows\Fonts\arial.ttf")
        ' The typeface is taken from the file name without path or extension. False leaves the
        ' current style unchanged.
        Dim id2 = CreateTextStyle(arial, 1, False)
        Assert.Equal("arial", DirectCast(id2.Target, TextStyleTableRecord).Font.TypeFace)
        Assert.Equal(id, ActiveDb().Textstyle)

        Assert.True(CreateTextStyle2("GRIDTEXT", "ROMANS"))
        ' A name already present, matched without regard to case, makes CreateTextStyle2 return
        ' False.
        Assert.False(CreateTextStyle2("gridtext", "ROMANS"))
        Assert.Equal(0, Locks())
    End Sub

    <Fact>
    Public Sub TextAlignmentAndStyleColor()
        Assert.Equal(AttachmentPoint.TopRight, GetAcadTextAlignment("TopRight"))
        ' "Right" alone maps to BottomRight. A name that is not matched, such as lowercase "left",
        ' gives the supplied default.
        Assert.Equal(AttachmentPoint.BottomRight, GetAcadTextAlignment("Right"))
        Assert.Equal(AttachmentPoint.MiddleCenter, GetAcadTextAlignment("left", AttachmentPoint.MiddleCenter))
        Dim lyr As New AcadLayer()
        SetTextStyleColor(lyr, "3")
        Assert.Equal(3, CInt(lyr.TrueColor.ColorIndex))
        ' An index past 255 falls back to white.
        SetTextStyleColor(lyr, "300")
        Assert.Equal(AcColor.acWhite, lyr.TrueColor.ColorIndex)
    End Sub

    ' Drawing
    <Fact>
    Public Sub LinesAndPolylinesAreDrawn()
        NewDrawing()
        Dim line = DirectCast(DrawLine(Pt(1, 2), Pt(3, 4), "L1"), Line)
        Assert.Equal({Pt(1, 2), Pt(3, 4)}, {line.StartPoint, line.EndPoint})
        ' Without the trailing flag, DrawLine puts the line in paper space.
        Assert.Contains(line, ActiveDb().Space(BlockTableRecord.PaperSpace).Entities)
        Dim pl = DirectCast(Draw2DPolyline(Points(Pt(0, 0, 9), Pt(5, 0, 9), Pt(5, 5, 9)), "PL", 0.5, True, True), Polyline)
        ' Each vertex reads x, y, bulge and two widths. The points' Z of 9 is dropped, and the
        ' width 0.5 applies at both ends.
        Assert.Equal(New Double()() {New Double() {0, 0, 0, 0.5, 0.5}, New Double() {5, 0, 0, 0.5, 0.5}, New Double() {5, 5, 0, 0.5, 0.5}}, pl.Vertices)
        Assert.True(pl.Closed)
        Assert.Equal("PL", pl.Layer)
        Assert.Contains(pl, ActiveDb().Space(BlockTableRecord.ModelSpace).Entities)
        Assert.Equal({New Point2d(0, 0), New Point2d(5, 0), New Point2d(5, 5)}, getAllVertices(pl))
        Dim p3 = DirectCast(Draw3DPolyline(Points(Pt(0, 0, 1), Pt(1, 1, 2)), "P3", False, True), Polyline3d)
        Assert.Equal({Pt(0, 0, 1), Pt(1, 1, 2)}, p3.Vertices.Select(Function(v) v.Position))
    End Sub

    <Fact>
    Public Sub PlineCircleSurroundsTheBox()
        NewDrawing()
        Dim minExt = Pt(0, 0), maxExt = Pt(10, 2)
        ' The result is the string "True". The extents passed in are widened by 0.7071 on every
        ' side to fit the drawn outline.
        Assert.Equal("True", DrawPlineCircle(minExt, maxExt, "0", Nothing))
        Assert.Equal(-0.7071, minExt.X, 4)
        Assert.Equal(-0.7071, minExt.Y, 4)
        Assert.Equal(10.7071, maxExt.X, 4)
        Assert.Equal(2.7071, maxExt.Y, 4)
        Dim pl = Entities().OfType(Of Polyline)().Single()
        ' Bulges 0, 1, 0, 1 give two straight sides and two half-circle ends.
        Assert.Equal({0.0, 1, 0, 1}, pl.Vertices.Select(Function(v) v(2)))
        Assert.True(pl.Closed)
        ' The layer is not created here.
        Assert.Equal("False", DrawPlineCircle(Pt(0, 0), Pt(1, 1), "MISSING", Nothing))
        Assert.Single(Entities())
    End Sub

    <Fact>
    Public Sub TextsAreDrawnAndMeasured()
        NewDrawing()
        Dim ts = Style("T1", "romans.shx")
        CreateTextStyle(ts, 48)
        Dim t = DirectCast(DrawText(Pt(1, 1), "ABC", True, ts, 48), DBText)
        ' Height 0.1 × 48 = 4.8; layer TXT and color 7 come from the style.
        Assert.Equal(4.8, t.Height, 9)
        Assert.Equal("TXT", t.Layer)
        Assert.Equal(7, t.ColorIndex)
        Assert.Equal(Pt(1, 1), t.Position)

        Dim t2 = DirectCast(DrawText2(Pt(2, 3), "N 10", True, 0.5, "0", "Standard", "txt", Nothing, -Math.PI / 2), DBText)
        ' Compared as strings so the rotation −π/2 and the height match exactly as printed.
        Assert.Equal({Pt(2, 3).ToString(), "0.5", (-Math.PI / 2).ToString()}, {t2.Position.ToString(), t2.Height.ToString(), t2.Rotation.ToString()})

        ' Right-justified: the text ends at the point.
        Dim rt = DirectCast(DrawTextRT(Pt(10, 0), "ABCD", True, 1, "0", "Standard", "txt"), DBText)
        Assert.Equal(10.0, rt.Bounds.Value.MaxPoint.X, 9)
        Assert.True(rt.Bounds.Value.MinPoint.X < 10)

        ' The measuring text is drawn at the origin in paper space and returned. Four characters
        ' at height 4.8 are expected to span 19.2.
        Dim measured = DirectCast(GetActualTextWidth("ABCD", ts, 48), DBText)
        Assert.Equal(Pt(0, 0), measured.Position)
        Assert.Contains(measured, ActiveDb().Space(BlockTableRecord.PaperSpace).Entities)
        Assert.Equal(4 * 4.8, measured.Bounds.Value.MaxPoint.X - measured.Bounds.Value.MinPoint.X, 6)
    End Sub

    ' XData
    <Fact>
    Public Sub XdataIsWrittenReadAndErasedByApplication()
        NewDrawing()
        AddRegAppTableRec("APP1")
        ' Adding a registered application that already exists must not fail.
        AddRegAppTableRec("APP1")
        Assert.True(ActiveDb().Table(ActiveDb().RegAppTableId).Has("APP1"))
        Dim a = DrawLine(Pt(0, 0), Pt(1, 0), "LA", Nothing, True)
        Dim b = DrawLine(Pt(0, 1), Pt(1, 1), "LB", Nothing, True)
        Dim plain = DrawLine(Pt(0, 2), Pt(1, 2), "LB", Nothing, True)
        Dim ids As New ObjectIdCollection From {a.ObjectId, b.ObjectId}
        Dim types As Short() = {1001, 1000, 1000, 1000}
        ' Code 1001 is the application name and 1000 a string. "<By Layer>" is written as each
        ' entity's own layer, LA for a and LB for b.
        Assert.True(SetXdata_NET(types, {"APPX", "<By Layer>", "V2", "V3"}, ids))
        Assert.Equal({"LA", "LB"}, {a, b}.Select(Function(o) o.GetXDataForApplication("APPX").AsArray()(1).Value))
        ' The third value is read for each id in order; an entity without that application gives
        ' an empty string.
        Assert.Equal({"V2", "V2", ""}, GetXdata_NET_Str("APPX", New ObjectIdCollection From {a.ObjectId, b.ObjectId, plain.ObjectId}))

        ' An empty third value writes only the application name.
        Assert.True(SetXdata_NET(types, {"APPY", "x", "", "z"}, New ObjectIdCollection From {plain.ObjectId}))
        Assert.Single(plain.GetXDataForApplication("APPY").AsArray())
        Assert.Equal({""}, GetXdata_NET_Str("APPY", New ObjectIdCollection From {plain.ObjectId}))

        ' SetxData writes straight to the given entity; GetLDXData reads only this application's
        ' values and returns Nothing where they are absent.
        SetxData(types, {"BSDI_LD_052412", "p", "q", "r"}, plain)
        Assert.Equal({"1001 BSDI_LD_052412", "1000 p", "1000 q", "1000 r"}, GetLDXData(DirectCast(plain, Entity)).Select(Function(v) v.TypeCode & " " & CStr(v.Value)))
        Assert.Null(GetLDXData(DirectCast(a, Entity)))

        Dim messages As New List(Of String)
        Dim result As Boolean = True
        Host.Run("", Sub() result = GetXdata_NET(types, Nothing, New ObjectIdCollection From {a.ObjectId}), messages)
        Assert.False(result)
        ' Missing values make the read return False after four message boxes, one per entry of
        ' this four-entry type list.
        Assert.Equal(4, messages.Count)

        ' Every entity carrying APPX is erased, leaving only plain. An unknown application erases
        ' nothing and still returns True.
        Assert.True(EraseAllbyAppname("APPX"))
        Assert.Equal({plain}, Entities())
        Assert.True(EraseAllbyAppname("NOSUCHAPP"))
    End Sub

    <Fact>
    Public Sub XdataChangesAreAllOrNothingOnALockedLayer()
        NewDrawing()
        Dim a = DrawLine(Pt(0, 0), Pt(1, 0), "OPEN", Nothing, True)
        Dim b = DrawLine(Pt(0, 1), Pt(1, 1), "SHUT", Nothing, True)
        Dim types As Short() = {1001, 1000, 1000, 1000}
        Assert.True(SetXdata_NET(types, {"APPX", "a", "b", "c"}, New ObjectIdCollection From {a.ObjectId, b.ObjectId}))
        EditLayerState(Layer("SHUT").ObjectId, ZALVITRO_Enums.LayerLockType.Lock)
        ' b's layer is locked, so the change fails for both ids, and a keeps "b" as well, as the
        ' next read shows.
        Assert.False(SetXdata_NET(types, {"APPX", "a", "changed", "c"}, New ObjectIdCollection From {a.ObjectId, b.ObjectId}))
        ' Read-only lookups still read the locked layer's object.
        Assert.Equal({"b", "b"}, GetXdata_NET_Str("APPX", New ObjectIdCollection From {a.ObjectId, b.ObjectId}))
        Dim messages As New List(Of String)
        Host.Run("", Sub() GetXdata_NET(types, Nothing, New ObjectIdCollection From {b.ObjectId}), messages)
        Assert.Equal(4, messages.Count)
        ' Erasing fails for the same reason, and both lines remain.
        Assert.False(EraseAllbyAppname("APPX"))
        Assert.Equal(2, Entities().Count)
    End Sub

    ' Picks
    <Fact>
    Public Sub PicksReadTheTypedInput()
        NewDrawing()
        Dim p As ZALVITRO_Point = Nothing
        ' A typed "x,y" gives Z 0. A bare Enter on the next call returns Nothing.
        Host.Run("3,4" & vbLf, Sub() p = GetPointFromUser("Pick"))
        Assert.Equal({3.0, 4, 0}, {p.x, p.y, p.z})
        Host.Run(vbLf, Sub() p = GetPointFromUser("Pick"))
        Assert.Null(p)
        ' Enter is not taken for a corner: it is asked again.
        Host.Run(vbLf & "5,6,7" & vbLf, Sub() p = GetCornerFromUser("Corner", New ZALVITRO_Point()))
        ' The corner prompt ignored the first empty line and took the point typed next.
        Assert.Equal({5.0, 6, 7}, {p.x, p.y, p.z})
        Host.Run("*Cancel*" & vbLf, Sub() p = GetCornerFromUser("Corner", New ZALVITRO_Point()))
        ' A cancel at the corner prompt returns Nothing.
        Assert.Null(p)

        Dim line = DrawLine(Pt(0, 0), Pt(1, 0), "0", Nothing, True)
        Dim pl = Draw2DPolyline(Points(Pt(0, 0), Pt(1, 1)), "0", 0, False, True)
        Dim picked As Entity = Nothing
        ' Entities are picked by typing their handle in hex. The polyline is refused with a
        ' message and the prompt repeats until the line is typed.
        Dim written = Host.Run(Hex(pl.Handle) & vbLf & Hex(line.Handle) & vbLf, Sub() picked = GetEntity("Pick a line", EntityTypeRestriction.Line))
        Assert.Same(line, picked)
        Assert.Contains("Please select a Line object.", written)
        Host.Run(Hex(pl.Handle) & vbLf, Sub() picked = GetEntity("Pick a polyline", EntityTypeRestriction.Polyline))
        Assert.Same(pl, picked)

        Assert.Same(line, GetObjectbyID(line.ObjectId))
        Using tr = ActiveDb().TransactionManager.StartTransaction()
            tr.GetObject(line.ObjectId, OpenMode.ForWrite).Erase()
            tr.Commit()
        End Using
        ' After the erase, the lookup must return Nothing.
        Assert.Null(GetObjectbyID(line.ObjectId))
    End Sub

    ' Paper space and view
    <Fact>
    Public Sub ViewportMapsModelPointsToPaperAndZoomSetsTheView()
        NewDrawing()
        Dim vp = CreateViewport(Pt(5, 5), 10, 8, 0, "VPORTS", 50, Pt(1000, 1000))
        ' Scale 50 gives a custom scale of 1/50 = 0.02. The viewport comes back on and locked.
        Assert.Equal(0.02, vp.CustomScale, 12)
        Assert.True(vp.On AndAlso vp.Locked)
        Dim onPaper = TranslatePointToPaperSpace({1100.0, 1000, 0}, vp)
        ' The model point lies 100 right of the view center (1000, 1000); 100 / 50 = 2 on paper,
        ' so it maps to (5 + 2, 5).
        Assert.Equal({7.0, 5, 0}, {Math.Round(onPaper.X, 9), Math.Round(onPaper.Y, 9), Math.Round(onPaper.Z, 9)})

        ZoomToWindow(New Point2d(0, 0), New Point2d(100, 50))
        Dim view = Core.Application.DocumentManager.MdiActiveDocument.Editor.GetCurrentView()
        ' The window 0,0–100,50 gives a view 100 by 50 centred on (50, 25).
        Assert.Equal({100.0, 50, 50, 25}, {view.Width, view.Height, view.CenterPoint.X, view.CenterPoint.Y})
    End Sub

    ' Linetypes
    <Fact>
    Public Sub LinetypesLoadOnceFromALinFile()
        NewDrawing()
        Dim lin = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".lin")
        ' A uniquely named file holding two definitions, each a "*name,description" line followed
        ' by its pattern.
        File.WriteAllText(lin, ";; test linetypes" & vbLf & "*DASHED2,Dashed __ __ __" & vbLf & "A,.25,-.125" & vbLf & "*CENTERX,Center ____ _ ____" & vbLf & "A,1.25,-.25,.25,-.25" & vbLf)
        Dim loaded As Boolean
        Host.Run("", Sub() loaded = LoadLinetypes(lin))
        Assert.True(loaded)
        ' Loading must release every document lock it takes.
        Assert.Equal(0, Locks())
        Dim listed = ReadLinetypes().Select(Function(l) l.Name & "=" & l.Description).ToList()
        Assert.Contains("DASHED2=Dashed __ __ __", listed)
        Assert.Contains("CENTERX=Center ____ _ ____", listed)
        ' Continuous is listed along with the loaded linetypes.
        Assert.Contains("Continuous=Solid line", listed)

        ' A second load of the same names is refused, returns False and writes this message.
        Assert.Contains("Cannot load already defined linetypes.", Host.Run("", Sub() loaded = LoadLinetypes(lin)))
        Assert.False(loaded)
        Assert.Contains("Could not find file ""missing.lin"".", Host.Run("", Sub() loaded = LoadLinetypes("missing.lin")))
        Assert.False(loaded)
        File.Delete(lin)
    End Sub

    ' Drawing files
    Private Shared Function OpenDrawing(name As String, Optional readOnlyFile As Boolean = False) As Document
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), name & Guid.NewGuid().ToString("N") & ".dwg")
        ' The file holds only a base point line giving 1,2,3. It is deleted right after opening,
        ' so any file found later was written by closeDWG saving.
        IO.File.WriteAllText(file, "Insbase 1,2,3" & vbLf)
        If readOnlyFile Then IO.File.SetAttributes(file, FileAttributes.ReadOnly)
        Dim doc = Core.Application.DocumentManager.Add(file)
        IO.File.Delete(file)
        Return doc
    End Function

    Private Shared Function IsOpen(doc As Document) As Boolean
        Return Core.Application.DocumentManager.Cast(Of Document)().Contains(doc)
    End Function

    <Fact>
    Public Sub CloseDwgSavesOrDiscardsByItsRules()
        Dim saved = OpenDrawing("SavedPlan")
        ' The name is matched without regard to case, and True saves even though nothing changed.
        closeDWG("savedplan", True)
        Assert.False(IsOpen(saved))
        Assert.True(File.Exists(saved.Name))

        Dim unmodified = OpenDrawing("KeptPlan")
        closeDWG("KEPTPLAN")
        Assert.False(IsOpen(unmodified))
        ' An unchanged drawing is closed without saving.
        Assert.False(File.Exists(unmodified.Name))

        Dim modified = OpenDrawing("ChangedPlan")
        DrawLine(Pt(0, 0), Pt(1, 1), "0")
        closeDWG("ChangedPlan")
        Assert.False(IsOpen(modified))
        ' A changed drawing is saved on close.
        Assert.True(File.Exists(modified.Name))

        Dim readOnlyDoc = OpenDrawing("LockedPlan", True)
        Assert.True(readOnlyDoc.IsReadOnly)
        DrawLine(Pt(0, 0), Pt(1, 1), "0")
        closeDWG("LockedPlan")
        Assert.False(IsOpen(readOnlyDoc))
        ' A read-only drawing is not saved even though it was changed.
        Assert.False(File.Exists(readOnlyDoc.Name))

        ' A drawing in the background is judged by its own state, not the active drawing's.
        Dim background = OpenDrawing("BackPlan")
        DrawLine(Pt(0, 0), Pt(1, 1), "0")
        NewDrawing()
        closeDWG("BackPlan")
        Assert.False(IsOpen(background))
        Assert.True(File.Exists(background.Name))

        Dim untitled = NewDrawing()
        DrawLine(Pt(0, 0), Pt(1, 1), "0")
        closeDWG(untitled.Name)
        Assert.False(IsOpen(untitled))
        ' An untitled drawing is closed without writing a file.
        Assert.False(File.Exists(untitled.Name))
        For Each d In {saved, modified, background}
            File.Delete(d.Name)
        Next
    End Sub

    <Fact>
    Public Sub BasePointComesFromTheMasterDrawing()
        NewDrawing()
        ' GetBasePtFromDWG reads the base point from the file at MastDWG.
        MastDWG = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".dwg")
        File.WriteAllText(MastDWG, "Insbase 1,2,3" & vbLf)
        Assert.Equal(Pt(1, 2, 3), GetBasePtFromDWG())
        File.Delete(MastDWG)
        Dim messages As New List(Of String)
        Dim basePt As Point3d = Pt(9, 9)
        Host.Run("", Sub() basePt = GetBasePtFromDWG(), messages)
        ' With the file gone, the origin comes back and one message box is shown.
        Assert.Equal(Point3d.Origin, basePt)
        Assert.Single(messages)
    End Sub
End Class
