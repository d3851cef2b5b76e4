' Helper routines that act on the active AutoCAD document: they create or query layers, text
' styles and registered applications, draw lines, polylines, text and viewports in model or paper
' space, read and write XData, prompt the user for points and entities, and do small point and
' angle arithmetic. The drawing methods each look up MdiActiveDocument when called and open their
' own transaction, committing it after their changes. Several of them call DoesLayerExist and then
' CreateLayer before assigning a layer, so the layer is created in a nested transaction before the
' entity uses it. DrawText relies on CreateTextStyle having run first, because CreateTextStyle
' writes the AcadTextStyleID that DrawText reads. XData written by SetxData or SetXdata_NET puts
' the application name first and a value third, the layout GetXdata_NET_Str reads back.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.BoundaryRepresentation
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Windows
Imports System.Collections.ObjectModel
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application


Public Module ZALVITRO_Acad_Utilities

    ''' <summary>
    ''' Makes sure appName is a registered application in the active database, which AutoCAD
    ''' requires before XData under that name can be attached to an object. When the name is already
    ''' present the table is only read and nothing is written.
    ''' </summary>
    Public Sub AddRegAppTableRec(ByVal appName As String)
        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim regTbl As RegAppTable = TryCast(tr.GetObject(db.RegAppTableId, OpenMode.ForRead), RegAppTable)
            If Not regTbl.Has(appName) Then
                ' The table was opened for read; it has to be upgraded to write before Add, or Add
                ' throws.
                regTbl.UpgradeOpen()
                Dim regAppRec As New RegAppTableRecord()
                regAppRec.Name = appName
                regTbl.Add(regAppRec)
                ' Registers the new record with the transaction so the commit keeps it and the
                ' record is closed together with the transaction.
                tr.AddNewlyCreatedDBObject(regAppRec, True)
                ' The commit sits inside the If: when the name already exists the transaction is
                ' disposed without commit, which loses nothing because nothing was changed.
                tr.Commit()
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Angle, in radians, of the direction from pt1 to pt2 measured counterclockwise from the
    ''' positive X axis, taken from Vector2d.Angle, which gives a value from 0 up to 2π. Only the
    ''' first two elements of each array are read. Example: (0,0) to (0,1) gives π/2, and (0,0) to
    ''' (0,-1) gives 3π/2 rather than -π/2.
    ''' </summary>
    Public Function AngleFromXAxis(ByVal pt1 As Double(), ByVal pt2 As Double()) As Double
        Return New Point2d(pt1(0), pt1(1)).GetVectorTo(New Point2d(pt2(0), pt2(1))).Angle
    End Function
    ''' <summary>
    ''' Same plan angle as the array overload; Z is dropped, so two points at different elevations
    ''' give the angle of their projection onto the XY plane. With returnAsDegress the radian value
    ''' is passed through R2D before it is returned.
    ''' </summary>
    Public Function AngleFromXAxis(pt1 As Point3d, pt2 As Point3d, Optional returnAsDegress As Boolean = False) As Double
        Dim angf As Double
        angf = New Point2d(pt1.X, pt1.Y).GetVectorTo(New Point2d(pt2.X, pt2.Y)).Angle
        If returnAsDegress Then
            angf = R2D(angf)
        End If
        Return angf
    End Function

    ''' <summary>
    ''' Formats an angle through Converter.AngleToString with the given unit format and number of
    ''' decimal places. The function has no As clause, so callers receive the string typed as
    ''' Object.
    ''' </summary>
    Public Function AngleToString(angle As Double, acAngleFormat As AngularUnitFormat, prec As Integer)
        Return Converter.AngleToString(angle, acAngleFormat, prec)
    End Function
    ''' <summary>
    ''' Creates the named layer, or updates an existing one, setting its ACI color and linetype, and
    ''' returns the record; it returns Nothing when AutoCAD raises an error. The returned record
    ''' belongs to a transaction that has already ended. Draw2DPolyline, DrawLine, DrawText and
    ''' others call it while their own transaction is open, so it runs as a nested transaction whose
    ''' commit makes the layer usable before they assign it.
    ''' </summary>
    Public Function CreateLayer(layerName As String,
    Optional layerColor As Int32 = 0,
    Optional lineType As String = "Continuous") As LayerTableRecord
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ltr As LayerTableRecord = Nothing
        Try
            Using trx As Transaction = doc.TransactionManager.StartTransaction()
                ' Throws for a name AutoCAD does not accept as a symbol name, which lands in the
                ' Catch before any table is opened, so an invalid name returns Nothing and changes
                ' nothing. The False argument rejects names containing a vertical bar.
                SymbolUtilityServices.ValidateSymbolName(layerName, False)
                Dim lt As LayerTable = TryCast(trx.GetObject(db.LayerTableId, OpenMode.ForRead), LayerTable)
                Dim acLT As LinetypeTable = trx.GetObject(db.LinetypeTableId, OpenMode.ForRead)
                ' An existing layer is overwritten, not left alone: calling with only a name
                ' resets its color to index 0 and its linetype to Continuous.
                If lt.Has(layerName) Then
                    ltr = CType(trx.GetObject(lt.Item(layerName), OpenMode.ForWrite), LayerTableRecord)
                    ltr.Color = Color.FromColorIndex(ColorMethod.ByAci, layerColor)
                    ' Item throws when the linetype is not loaded in the drawing; the Catch then
                    ' returns Nothing and the uncommitted transaction discards the color change
                    ' made on the previous line.
                    ltr.LinetypeObjectId = acLT.Item(lineType)
                Else
                    ltr = New LayerTableRecord()
                    ltr.Name = layerName
                    ltr.Color = Color.FromColorIndex(ColorMethod.ByAci, layerColor)
                    ' Only the creating branch needs the table open for write, so the table is
                    ' upgraded here rather than opened for write up front.
                    lt.UpgradeOpen()
                    lt.Add(ltr)
                    trx.AddNewlyCreatedDBObject(ltr, True)
                    ltr.UpgradeOpen()
                    ltr.LinetypeObjectId = acLT.Item(lineType)
                End If
                trx.Commit()
            End Using

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ' Errors stop in the debugger when one is attached; otherwise the user only sees the
            ' layer name in a message box.
            If System.Diagnostics.Debugger.IsAttached = True Then
                System.Diagnostics.Debugger.Break()
            Else
                MessageBox.Show("Error creating layer, " & layerName)
            End If
            ' Clears any record obtained before the failure, so a caller can test for Nothing to
            ' detect the error.
            ltr = Nothing
        End Try

        Return ltr

    End Function

    ''' <summary>
    ''' Case-insensitive scan of every layer record that returns True on the first match. AutoCAD
    ''' errors are swallowed and leave the result False, so a failure reads the same as a missing
    ''' layer. LayerExists answers the same question through LayerTable.Has instead of a scan.
    ''' </summary>
    Public Function DoesLayerExist(ByVal layername As String) As Boolean
        Dim bYetExists As Boolean = False
        Dim curDoc As Document
        curDoc = Application.DocumentManager.MdiActiveDocument

        ' The records in the loop are opened for write, and write access needs a document lock
        ' when the call comes from outside a command.
        Using curDoc.LockDocument()

            Try
                Dim db As Database
                Dim ltRec As LayerTableRecord
                db = curDoc.Database
                Using trx As Transaction = db.TransactionManager.StartTransaction()
                    Dim lt As LayerTable = DirectCast(trx.GetObject(db.LayerTableId, OpenMode.ForRead), LayerTable)
                    For Each layObjId As ObjectId In lt
                        ' The table also yields erased records; they are opened and skipped.
                        ltRec = DirectCast(trx.GetObject(layObjId, OpenMode.ForWrite, True), LayerTableRecord)
                        ' Both names are upper-cased before comparing, so a request for "walls"
                        ' finds the layer "WALLS".
                        If layername.ToUpper = ltRec.Name.ToUpper And Not ltRec.IsErased Then
                            bYetExists = True
                            Exit For
                        End If
                    Next
                    ' Nothing was modified, so the transaction is aborted rather than committed;
                    ' the records opened for write are closed unchanged.
                    trx.Abort()

                End Using

            Catch ex As Autodesk.AutoCAD.Runtime.Exception


            End Try
        End Using
        DoesLayerExist = bYetExists
    End Function

    ''' <summary>
    ''' Creates or updates the text style named in TORRAVIOTextStyle and returns its id. On failure
    ''' it returns ObjectId.Null, and that Null id is also written back into AcadTextStyleID.
    ''' </summary>
    Public Function CreateTextStyle(ByRef TORRAVIOTextStyle As ZALVITRO_TextStyle, SF As Double, Optional setActive As Boolean = True) As ObjectId
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        ' Starts as the null id and is replaced only after a style record is found or added.
        Dim TextStyleObjId = New ObjectId
        Dim docLock As DocumentLock = Nothing
        Try
            Dim fontName As String
            fontName = TORRAVIOTextStyle.Font
            ' fontName becomes the typeface name given to FontDescriptor, while the untrimmed Font
            ' string still goes into FileName. For an SHX font the extension is cut, so "abc.shx"
            ' becomes "abc". The length is read from the original Font, which equals fontName's
            ' length at this point.
            If fontName.ToLower.EndsWith(".shx") = True Then
                fontName = fontName.Substring(0, TORRAVIOTextStyle.Font.Length - 4)
            End If
            ' For a TrueType file the folder part is removed first and then the extension:
            ' "fonts\abc.ttf" becomes "abc.ttf" and then "abc". The two checks run one after the
            ' other, so a name such as "abc.ttf.shx" is trimmed by both.
            If fontName.ToLower.EndsWith(".ttf") = True Then
                ' take the file name after the last backslash, whatever its length
                If fontName.IndexOf("\") <> -1 Then
                    fontName = fontName.Substring(fontName.LastIndexOf("\") + 1)
                End If
                fontName = fontName.Substring(0, fontName.Length - 4)
            End If

            ' The lock is taken before the transaction and released in Finally, so it also covers
            ' making the style current after the commit.
            docLock = acDoc.LockDocument()
            Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
                Dim acTextStyleTbl As TextStyleTable
                ' Opened for write directly, because the new-style branch adds to the table.
                acTextStyleTbl = acTrans.GetObject(acDoc.Database.TextStyleTableId, OpenMode.ForWrite)
                Dim acTextStyleTblRec As TextStyleTableRecord = Nothing
                If acTextStyleTbl.Has(TORRAVIOTextStyle.Name) Then
                    acTextStyleTblRec = acTrans.GetObject(acTextStyleTbl.Item(TORRAVIOTextStyle.Name), OpenMode.ForWrite)
                    acTextStyleTblRec.Name = TORRAVIOTextStyle.Name
                    ' The font descriptor is rebuilt only when the stored file name differs from
                    ' the requested Font text, so re-running with the same font keeps the existing
                    ' descriptor. The comparison uses the full Font string, not the trimmed
                    ' fontName.
                    If acTextStyleTblRec.FileName <> TORRAVIOTextStyle.Font Then
                        acTextStyleTblRec.Font = New Autodesk.AutoCAD.GraphicsInterface.FontDescriptor(fontName, False, False, 0, 0)
                        acTextStyleTblRec.FileName = TORRAVIOTextStyle.Font
                    End If
                    ' Oblique angle, height and width are rewritten on each call in this branch,
                    ' as in the creating branch, so the style follows the latest
                    ' ZALVITRO_TextStyle values. TextSize is Height times SF: Height 0.125 with SF
                    ' 48 gives 6.
                    acTextStyleTblRec.ObliquingAngle = D2R(TORRAVIOTextStyle.Oblique)
                    acTextStyleTblRec.TextSize = TORRAVIOTextStyle.Height * SF
                    acTextStyleTblRec.XScale = TORRAVIOTextStyle.Width
                    TextStyleObjId = acTextStyleTblRec.ObjectId

                Else
                    acTextStyleTblRec = New TextStyleTableRecord
                    acTextStyleTblRec.Name = TORRAVIOTextStyle.Name
                    acTextStyleTblRec.Font =
                            New Autodesk.AutoCAD.GraphicsInterface.FontDescriptor(fontName, False, False, 0, 0)
                    acTextStyleTblRec.FileName = TORRAVIOTextStyle.Font
                    acTextStyleTblRec.ObliquingAngle = D2R(TORRAVIOTextStyle.Oblique)
                    acTextStyleTblRec.TextSize = TORRAVIOTextStyle.Height * SF
                    acTextStyleTblRec.XScale = TORRAVIOTextStyle.Width
                    ' Add returns the new record's id, which is what is returned, written back and
                    ' made current.
                    TextStyleObjId = acTextStyleTbl.Add(acTextStyleTblRec)

                    acTrans.AddNewlyCreatedDBObject(acTextStyleTblRec, True)

                End If
                acTrans.Commit()
                ' The current style is changed after the commit while the lock is still held; with
                ' setActive False the database's current style is left as it was.
                If setActive = True Then
                    acDoc.Database.Textstyle = TextStyleObjId
                End If

            End Using
        Catch ex As System.Exception
            ' Any exception is caught here; the detailed message is shown only when a debugger is
            ' attached.
            If System.Diagnostics.Debugger.IsAttached = True Then
                MessageBox.Show("Error creating text style: " & vbCrLf & ex.Message)
            Else
                MessageBox.Show("Error creating text style.")
            End If
        Finally
            If docLock IsNot Nothing Then docLock.Dispose()
        End Try

        ' Written back through the ByRef parameter, so the caller's ZALVITRO_TextStyle carries the
        ' id that DrawText and GetActualTextWidth assign as TextStyleId.
        TORRAVIOTextStyle.AcadTextStyleID = TextStyleObjId

        Return TextStyleObjId

    End Function

    Public Function CreateViewport(ctr As Point3d,
        width As Double,
        height As Double,
        twistangle As Double,
        Optional DrawLayer As String = "",
        Optional Scale As Double = 0.0,
        Optional target As Point3d = Nothing,
        Optional shtScale As Double = 1.0) As Viewport
        ' Builds a paper-space viewport centred at ctr with the given paper width, height and
        ' twist, puts it on DrawLayer, turns it on and locks it. When Scale is positive the view
        ' is also scaled and centred on target. The viewport is returned, or Nothing when AutoCAD
        ' raises an error before the viewport has been added.
        Dim VP As Viewport = Nothing
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor
        Try
            Using tm As Transaction = db.TransactionManager.StartTransaction()
                Dim bt As BlockTable =
                DirectCast(tm.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)
                Dim btr As BlockTableRecord =
                    DirectCast(tm.GetObject(bt(BlockTableRecord.PaperSpace),
                        OpenMode.ForWrite), BlockTableRecord)
                ed.SwitchToPaperSpace()
                Dim thisVP As New Viewport()
                Using thisVP
                    thisVP.CenterPoint = ctr
                    thisVP.Width = width
                    thisVP.Height = height
                    thisVP.ViewDirection =
                            New Vector3d(0, 0, 1)
                    ' The layer is made first, in CreateLayer's nested transaction, because
                    ' assigning a Layer name that does not exist throws.
                    If Not DoesLayerExist(DrawLayer) Then
                        CreateLayer(DrawLayer)
                    End If
                    thisVP.Layer = DrawLayer
                    btr.AppendEntity(thisVP)
                    tm.AddNewlyCreatedDBObject(thisVP, True)
                    ' On is set only after the viewport has been appended and registered, since a
                    ' viewport has to be in the database before it can be switched on.
                    thisVP.On = True
                    VP = thisVP
                    thisVP.TwistAngle = twistangle
                    ' CustomScale is 1/Scale times shtScale: Scale 48 with shtScale 1 gives about
                    ' 0.0208, and with shtScale 2 about 0.0417. The default Scale 0 skips both
                    ' scaling and centring and leaves the viewport's default view.
                    If Scale > 0.0 Then
                        thisVP.CustomScale = 1 / Scale * shtScale
                        ' ViewCenter takes only target's X and Y. When target is left out it is
                        ' the default Point3d, so the view centres on (0,0).
                        thisVP.ViewCenter = New Point2d(target.X, target.Y)
                    End If
                    ' Locking comes last, after scale and centre have been set.
                    thisVP.Locked = True

                    ed.SwitchToPaperSpace()
                End Using
                tm.Commit()
            End Using
        Catch ex As Autodesk.AutoCAD.Runtime.Exception

        End Try
        Return VP

    End Function

    ''' <summary>
    ''' Closes the first open document whose name contains dwgname, ignoring case. With saveit it
    ''' saves to the document's own name; otherwise it discards a read-only, never-saved or
    ''' unmodified drawing and saves a named drawing that has changes.
    ''' </summary>
    Public Sub closeDWG(ByVal dwgname As String, Optional ByVal saveit As Boolean = False)
        'ver improved 11/24/2015
        ' if header variable NOMUTT is set to 1 and it is failed to save - the AutoCAD will reamin invisible - delete this variable from registry

        Dim docM As DocumentCollection = Application.DocumentManager

        ' Both system variables are read for each open document before the name test, including
        ' documents that are not closed.
        For Each actDoc As Document In docM

            ' Read through actDoc's own COM document, so the two values describe actDoc even when
            ' another document is active.
            Dim DwgTitled As Object = actDoc.GetAcadDocument.GetVariable("DWGTITLED")
            Dim DWGModified As Integer = Convert.ToInt32(actDoc.GetAcadDocument.GetVariable("DBMOD"))
            ' !!!! DBMOD changes after every Command   

            If actDoc.Name.ToUpper.Contains(dwgname.ToUpper) Then
                ' saveit overrides every other check, including the read-only flag.
                If saveit = True Then
                    actDoc.CloseAndSave(actDoc.Name)
                Else

                    If actDoc.IsReadOnly = True Then
                        actDoc.CloseAndDiscard()
                    Else
                        ' DWGTITLED 0 means the drawing has never been given a name, so there is
                        ' no file to save to and it is discarded.
                        If Convert.ToInt16(DwgTitled) = 0 Then
                            actDoc.CloseAndDiscard()
                        Else
                            ' DBMOD 0 means no changes since the last save, so closing without
                            ' saving loses nothing.
                            If DWGModified = 0 Then
                                actDoc.CloseAndDiscard()
                            Else
                                'if  DWGModified = 1
                                If DWGModified = 0 Then
                                    Exit For
                                Else
                                    ' A named, writable drawing with changes is saved even though
                                    ' saveit is False.
                                    actDoc.CloseAndSave(actDoc.Name)
                                End If
                            End If
                        End If
                    End If
                End If
                ' One document at most is closed per call; the loop ends after the first match.
                Exit For
            End If

        Next

    End Sub

    ''' <summary>
    ''' Reads the insertion base point of the drawing at ZALVITRO_Globals.MastDWG without opening it
    ''' in the editor. On failure the message is shown and the origin is returned, which looks the
    ''' same as a drawing whose base point is at the origin.
    ''' </summary>
    Public Function GetBasePtFromDWG() As Point3d
        Dim ptnBase As Point3d
        ' A side database: False skips building a default drawing because ReadDwgFile fills it,
        ' and True marks it as having no document.
        Dim pBaseDB As New Database(False, True)
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim acDB As Database = acDoc.Database

        Try

            ' Opened for read with full sharing, so the file can be read while it is open
            ' elsewhere. True allows code-page conversion and the password is empty.
            pBaseDB.ReadDwgFile(ZALVITRO_Globals.MastDWG,
                      FileOpenMode.OpenForReadAndAllShare, True, "")
            ' close the drawing file
            pBaseDB.CloseInput(True)
            Using trans = pBaseDB.TransactionManager.StartTransaction()
                ' Insbase is a header value of the side database, read inside a transaction that
                ' ends without commit.
                ptnBase = pBaseDB.Insbase
            End Using
            Return ptnBase
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        Catch ex As System.Exception
            MsgBox(ex.Message)
        Finally
            ' Finally runs after the Return above as well as on the error paths, so the side
            ' database is disposed either way.
            pBaseDB.Dispose()
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Copies the vertices of a lightweight polyline as 2D points in vertex order; bulges and
    ''' widths are not copied, and a closed polyline does not repeat its first point. On any
    ''' exception the function value is never assigned, so it returns Nothing.
    ''' </summary>
    Public Function getAllVertices(ent As Polyline) As Point2dCollection

        Try
            Dim Points As New Point2dCollection
            Dim pt As Point2d
            For i As Integer = 0 To ent.NumberOfVertices - 1
                pt = ent.GetPoint2dAt(i)
                Points.Add(pt)
            Next
            getAllVertices = Points
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        Catch ex As System.Exception
        End Try
    End Function

    Public Function Draw2DPolyline(pnts As Point3dCollection,
                   layername As String,
                   Optional width As Double = 0,
                   Optional isClosed As Boolean = False,
                   Optional Mspace As Boolean = False,
                   Optional spline As Boolean = False) As DBObject
        ' Draws a lightweight polyline through pnts in paper space, or in model space when Mspace
        ' is True, with straight segments of constant width. Each point's Z is dropped. It returns
        ' the new polyline, or Nothing after showing the message of an AutoCAD error.
        Dim drawnObject As DBObject = Nothing
        Dim curDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim curDB As Database = curDoc.Database

        ' The lock covers the whole drawing operation, including the nested CreateLayer
        ' transaction.
        Using doclock As DocumentLock = curDoc.LockDocument
            Using trx As Transaction = curDoc.TransactionManager.StartTransaction()
                Dim blkTbl As BlockTable

                Dim newPolyline As Polyline
                newPolyline = Nothing
                Try
                    blkTbl = trx.GetObject(curDB.BlockTableId, OpenMode.ForRead)
                    Dim blkTblRec As BlockTableRecord
                    If Not Mspace Then
                        blkTblRec = TryCast(trx.GetObject(blkTbl(BlockTableRecord.PaperSpace),
                            OpenMode.ForWrite), BlockTableRecord)
                    Else
                        blkTblRec = TryCast(trx.GetObject(blkTbl(BlockTableRecord.ModelSpace),
                                                          OpenMode.ForWrite), BlockTableRecord)
                    End If

                    newPolyline = New Polyline
                    ' Takes layer, color, linetype and similar properties from the database's
                    ' current settings before the layer is overridden below.
                    newPolyline.SetDatabaseDefaults()
                    ' Closed joins the last vertex back to the first, so pnts need not repeat the
                    ' first point.
                    If isClosed = True Then newPolyline.Closed = True
                    If Not DoesLayerExist(layername) Then CreateLayer(layername)
                    newPolyline.Layer = layername
                    ' The polyline is appended before its vertices are added, and the vertices are
                    ' then written into the entity that is already in the block.
                    blkTblRec.AppendEntity(newPolyline)
                    Dim index As Int32 = 0
                    For Each p As Point3d In pnts
                        ' Bulge 0 makes straight segments, and start and end width are both width,
                        ' so width 0.5 gives a uniform band 0.5 wide. The index grows 0, 1, 2 … so
                        ' vertices keep the order of pnts.
                        newPolyline.AddVertexAt(index, New Point2d(p.X, p.Y), 0, width, width)
                        index += 1
                    Next

                    trx.AddNewlyCreatedDBObject(newPolyline, True)
                    trx.Commit()

                    drawnObject = newPolyline
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    MsgBox(ex.Message)
                    Return Nothing
                End Try


            End Using
            Return drawnObject
        End Using
    End Function

    Public Function Draw3DPolyline(pnts As Point3dCollection,
               layername As String,
                   Optional isClosed As Boolean = False,
                   Optional Mspace As Boolean = False,
                   Optional spline As Boolean = False) As DBObject
        ' Draws a 3D polyline through pnts keeping each point's Z, in paper space unless Mspace is
        ' True. Only the spline False path draws anything; with spline True nothing is appended,
        ' the transaction ends without commit and Nothing is returned.
        Dim drawnObject As DBObject = Nothing
        Dim curDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim curDB As Database = curDoc.Database
        Dim blkTblRec As BlockTableRecord

        Using trx As Transaction = curDoc.TransactionManager.StartTransaction()
            Dim blkTbl As BlockTable

            blkTbl = trx.GetObject(curDB.BlockTableId, OpenMode.ForRead)
            If Not Mspace Then
                blkTblRec = TryCast(trx.GetObject(blkTbl(BlockTableRecord.PaperSpace),
                            OpenMode.ForWrite), BlockTableRecord)
            Else
                blkTblRec = TryCast(trx.GetObject(blkTbl(BlockTableRecord.ModelSpace),
                                                      OpenMode.ForWrite), BlockTableRecord)
            End If
            Dim newPolyline As Polyline3d = Nothing
            Try
                newPolyline = New Polyline3d
                If isClosed = True Then newPolyline.Closed = True
                If Not DoesLayerExist(layername) Then CreateLayer(layername)
                newPolyline.Layer = layername
                If spline = False Then
                    ' A Polyline3d has to be in the database before AppendVertex, because its
                    ' vertices are separate database objects it owns.
                    blkTblRec.AppendEntity(newPolyline)
                    trx.AddNewlyCreatedDBObject(newPolyline, True)
                    For Each p As Point3d In pnts
                        Dim newvertex3D As New PolylineVertex3d(p)
                        newPolyline.AppendVertex(newvertex3D)
                        ' Each vertex is registered with the transaction like any other new
                        ' object.
                        trx.AddNewlyCreatedDBObject(newvertex3D, True)
                    Next
                    trx.Commit()

                    drawnObject = newPolyline
                End If
            Catch ex As System.Exception
                ' Any exception is reported in a dialog, and Nothing is returned because
                ' drawnObject is set only after the commit.
                MsgBox(ex.Message, vbInformation + vbApplicationModal, "Error in AddLine")
            End Try
            Return drawnObject
        End Using
    End Function


    'Draw a line
    Public Function DrawLine(pnt1 As Point3d,
                             pnt2 As Point3d,
                             lyr As String,
                             Optional xdata As ResultBuffer = Nothing,
                             Optional Mspace As Boolean = False) As DBObject

        ' Draws a line between pnt1 and pnt2, keeping both Z values, on layer lyr, which is
        ' created first if missing; paper space is used unless Mspace is True. Optional XData is
        ' attached before the line is added. It returns the line, or Nothing after showing the
        ' exception message.
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database
        Dim acLine As Line = Nothing
        Dim drawnObject As DBObject = Nothing
        '  using document lock is important here.
        'if making a MDI app, then be aware that curDoc may not be the top published document. (e.g. selected explicitly via DocumentCollection.MdiActiveDocument.)
        '  in our case, our "application" is a doc-level IExtensionApplicaiton
        '  therefore we're guaranteed that curDoc is Top!
        Using acDocLock As DocumentLock = acDoc.LockDocument
            ' since now we have a document -level lock, it's safe

            Using trx As Transaction = acDoc.TransactionManager.StartTransaction()
                Dim blkTbl As BlockTable

                'gets the block table from the drawing
                blkTbl = trx.GetObject(acCurDb.BlockTableId, OpenMode.ForRead)

                Dim blkTblRec As BlockTableRecord
                If Not Mspace Then
                    blkTblRec = TryCast(trx.GetObject(blkTbl(BlockTableRecord.PaperSpace),
                                                      OpenMode.ForWrite), BlockTableRecord)
                Else
                    blkTblRec = TryCast(trx.GetObject(blkTbl(BlockTableRecord.ModelSpace),
                                                      OpenMode.ForWrite), BlockTableRecord)
                End If

                Try

                    acLine = New Line(pnt1, pnt2)

                    'sets the layer of the entity
                    If Not DoesLayerExist(lyr) Then CreateLayer(lyr)
                    acLine.Layer = lyr

                    ' The application name that starts xdata has to be registered already, for
                    ' example through AddRegAppTableRec or SetxData; otherwise assigning XData
                    ' throws and the line is not drawn.
                    If Not IsNothing(xdata) Then
                        acLine.XData = xdata
                    End If
                    ' add the line to the drawing
                    blkTblRec.AppendEntity(acLine)
                    trx.AddNewlyCreatedDBObject(acLine, True)
                    trx.Commit()

                    drawnObject = acLine
                Catch ex As System.Exception
                    MsgBox(ex.Message, vbInformation + vbApplicationModal, "Error in AddLine")
                Finally
                    trx.Dispose()
                End Try
            End Using

            Return drawnObject
        End Using
    End Function

    Public Function DrawPlineCircle(ByRef minExt As Point3d,
                ByRef maxExt As Point3d,
                ByRef lyr As String,
                xdata As ResultBuffer,
                Optional modelSpace As Boolean = False,
                Optional cntTextLines As Integer = 1) As String
        ' Draws a closed polyline shaped like a slot around the rectangle from minExt to maxExt,
        ' after growing the rectangle by a margin: straight bottom and top sides joined by
        ' half-circle ends. The grown corners are written back through the ByRef parameters. lyr
        ' is not created here, so it must already exist. The Boolean success goes out through the
        ' String return type, so callers get "True" or "False".
        Dim acDB As Database = Application.DocumentManager.MdiActiveDocument.Database
        Dim success = True
        Try
            Using acTrans As Transaction = acDB.TransactionManager.StartTransaction
                Dim dist = Math.Abs(maxExt.Coordinate(1) - minExt.Coordinate(1)) * 0.5 / cntTextLines

                ' Each corner moves diagonally outward, minExt towards 225° and maxExt towards
                ' 45°, so X and Y each change by dist × cos 45°, about 0.707 × dist. With dist 1,
                ' (0,0) becomes about (-0.707,-0.707).
                minExt = PolarPoint(minExt, D2R(225), dist)
                maxExt = PolarPoint(maxExt, D2R(45), dist)
                Dim acBlkTbl As BlockTable
                acBlkTbl = acTrans.GetObject(acDB.BlockTableId,
                                                OpenMode.ForRead)
                Dim acBlkTblRec As BlockTableRecord = Nothing

                ' Open the block table record for write

                If modelSpace = True Then
                    acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace),
                                                          OpenMode.ForWrite)
                Else

                    acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.PaperSpace),
                                                          OpenMode.ForWrite)
                End If
                ' Create a closed pline with two arc segments
                Dim acPoly As New Polyline()
                ' Vertex order is bottom-left, bottom-right, top-right, top-left. Bulge 1 on the
                ' bottom-right and top-left vertices turns the segments that follow them into half
                ' circles; a positive bulge turns counterclockwise, so the right side curves
                ' outward to the right and the closing left side curves outward to the left. Each
                ' half circle's diameter is the grown height.
                acPoly.AddVertexAt(0,
                                         New Point2d(minExt.X, minExt.Y),
                                         0, 0, 0)
                acPoly.AddVertexAt(1,
                                         New Point2d(maxExt.X, minExt.Y),
                                         1, 0, 0)
                acPoly.AddVertexAt(2,
                                         New Point2d(maxExt.X, maxExt.Y),
                                         0, 0, 0)
                acPoly.AddVertexAt(3,
                                         New Point2d(minExt.X, maxExt.Y),
                                         1, 0, 0)
                acPoly.Closed = True

                acPoly.Layer = lyr
                ' The XData application name has to be registered beforehand, as for DrawLine; an
                ' error here goes to the Catch and success becomes False.
                acPoly.XData = xdata

                ' Add the new object to the block table
                ' record and the transaction
                acBlkTblRec.AppendEntity(acPoly)
                acTrans.AddNewlyCreatedDBObject(acPoly,
                                                          True)

                ' Save the new object to the database
                acTrans.Commit()

            End Using

        Catch ex As System.Exception
            If System.Diagnostics.Debugger.IsAttached = True Then
                System.Diagnostics.Debugger.Break()
            End If
            success = False
        End Try
        Return success
    End Function

    Public Function CreateTextStyle2(TStyle As String, StyFont As String)

        ' Adds a text style with the given name and font file and makes it the current style. It
        ' returns True, or False when AutoCAD refuses the record, for example because the name
        ' already exists, and then nothing is committed. The return type is undeclared, so the
        ' Boolean comes back as Object.
        Dim curDoc As Document = Application.DocumentManager.MdiActiveDocument
        'setup current database
        Dim db As Database = curDoc.Database
        Using trx As Transaction = curDoc.TransactionManager.StartTransaction()
            Dim TextStyleTbl As TextStyleTable = trx.GetObject(db.TextStyleTableId, OpenMode.ForWrite, False)
            Dim CurTextStyle As TextStyleTableRecord = trx.GetObject(db.Textstyle, OpenMode.ForWrite)
            Dim TextStyleTblRec As New TextStyleTableRecord
            TextStyleTblRec.Name = TStyle
            TextStyleTblRec.FileName = StyFont
            Try
                TextStyleTbl.Add(TextStyleTblRec)
                trx.AddNewlyCreatedDBObject(TextStyleTblRec, True)
                db.Textstyle = TextStyleTblRec.ObjectId
                trx.Commit()
                Return True
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Return False
            End Try

        End Using
    End Function

    Public Function DrawText2(pPoint As Point3d,
            strText As String, drawInMSpace As Boolean,
            dblTextHt As Double, strTextLayer As String,
            StyName As String, StyFont As String,
            Optional xdata As ResultBuffer = Nothing, Optional overrideTextAngle As Double = 0,
            Optional forceAcadAttachementType As AttachmentPoint = Nothing) As DBObject

        ' Draws single-line text at pPoint on strTextLayer with height dblTextHt, in model or
        ' paper space. No text style is assigned to the text here, and strTextLayer must already
        ' exist, since no layer is created. It returns the text opened for read in the
        ' transaction, which has ended by the time the caller receives it.
        Dim textObject As DBObject
        Dim curDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = curDoc.Database

        Using trx As Transaction = curDoc.TransactionManager.StartTransaction()


            Dim blkTbl As BlockTable = trx.GetObject(db.BlockTableId, OpenMode.ForRead)
            Dim blkTblRec As BlockTableRecord = Nothing
            If drawInMSpace Then
                blkTblRec = trx.GetObject(blkTbl(BlockTableRecord.ModelSpace),
                                          OpenMode.ForWrite)
            Else
                blkTblRec = trx.GetObject(blkTbl(BlockTableRecord.PaperSpace),
                                          OpenMode.ForWrite)
            End If
            Using acText As New DBText()
                Dim TextStyleTbl As TextStyleTable = trx.GetObject(db.TextStyleTableId, OpenMode.ForWrite, False)
                Dim CurTextStyle As TextStyleTableRecord = trx.GetObject(db.Textstyle, OpenMode.ForWrite)
                Dim CurFont As Autodesk.AutoCAD.GraphicsInterface.FontDescriptor = CurTextStyle.Font
                Dim NewDB_Font As Autodesk.AutoCAD.GraphicsInterface.FontDescriptor
                NewDB_Font = New Autodesk.AutoCAD.GraphicsInterface.FontDescriptor(StyFont, CurFont.Bold, CurFont.Italic, CurFont.CharacterSet, CurFont.PitchAndFamily)
                acText.Layer = strTextLayer
                acText.Position = pPoint
                ' Rotation is taken as given, in radians, and only when non-zero; 0 keeps the
                ' default rotation.
                If overrideTextAngle <> 0 Then
                    acText.Rotation = overrideTextAngle
                End If
                acText.Height = dblTextHt
                acText.TextString = strText

                acText.XData = xdata

                ' AppendEntity returns the new id, and GetObject on that id opens the entity again
                ' through the top transaction, read-only.
                textObject = blkTblRec.AppendEntity(acText).GetObject(OpenMode.ForRead)
                trx.AddNewlyCreatedDBObject(acText, True)
                curDoc.Editor.Regen()
                trx.Commit()

                Return textObject

            End Using
        End Using
    End Function

    Public Function DrawTextRT(pPoint As Point3d,
        strText As String, drawInMSpace As Boolean,
        dblTextHt As Double, strTextLayer As String,
        StyName As String, StyFont As String,
        Optional xdata As ResultBuffer = Nothing, Optional overrideTextAngle As Double = 0,
        Optional forceAcadAttachementType As AttachmentPoint = Nothing) As DBObject
        ' Same steps as DrawText2 except that the text is right-justified, so its right end, not
        ' its start, sits at pPoint.
        Dim textObject As DBObject
        Dim curDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = curDoc.Database
        Dim bp As Point3d = pPoint
        Using acTrans As Transaction = curDoc.TransactionManager.StartTransaction()


            Dim blkTbl As BlockTable = acTrans.GetObject(db.BlockTableId, OpenMode.ForRead)
            Dim blkTblRec As BlockTableRecord = Nothing
            If drawInMSpace Then
                blkTblRec = acTrans.GetObject(blkTbl(BlockTableRecord.ModelSpace),
                                          OpenMode.ForWrite)
            Else
                blkTblRec = acTrans.GetObject(blkTbl(BlockTableRecord.PaperSpace),
                                          OpenMode.ForWrite)
            End If
            Using acText As New DBText()
                Dim TextStyleTbl As TextStyleTable = acTrans.GetObject(db.TextStyleTableId, OpenMode.ForWrite, False)
                Dim CurTextStyle As TextStyleTableRecord = acTrans.GetObject(db.Textstyle, OpenMode.ForWrite)
                Dim CurFont As Autodesk.AutoCAD.GraphicsInterface.FontDescriptor = CurTextStyle.Font
                Dim NewDB_Font As Autodesk.AutoCAD.GraphicsInterface.FontDescriptor
                NewDB_Font = New Autodesk.AutoCAD.GraphicsInterface.FontDescriptor(StyFont, CurFont.Bold, CurFont.Italic, CurFont.CharacterSet, CurFont.PitchAndFamily)
                acText.Layer = strTextLayer
                acText.Position = pPoint
                ' For a horizontal mode other than left, AutoCAD places the text by AlignmentPoint
                ' and derives Position from it, which is why AlignmentPoint is set to the same
                ' point.
                acText.HorizontalMode = TextHorizontalMode.TextRight
                acText.AlignmentPoint = bp
                If overrideTextAngle <> 0 Then
                    acText.Rotation = overrideTextAngle
                End If
                acText.Height = dblTextHt
                acText.TextString = strText

                acText.XData = xdata
                textObject = blkTblRec.AppendEntity(acText).GetObject(OpenMode.ForRead)
                acTrans.AddNewlyCreatedDBObject(acText, True)

                curDoc.Editor.Regen()
                acTrans.Commit()

                Return textObject

            End Using
        End Using
    End Function

    Public Function DrawText(pPoint As Point3d, strText As String, drawInMSpace As Boolean, textStyle As ZALVITRO_TextStyle, SF As Double, Optional xdata As ResultBuffer = Nothing, Optional overrideTextAngle As Double = 0, Optional forceAcadAttachementType As AttachmentPoint = Nothing) As DBObject
        ' Draws single-line text whose style, justification, layer, rotation, width, height and
        ' color come from a ZALVITRO_TextStyle. textStyle.AcadTextStyleID must already be set,
        ' which CreateTextStyle does; the layer is created if missing. SF scales the height the
        ' same way CreateTextStyle scales the style's TextSize.
        Dim curDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = curDoc.Database

        Using trx As Transaction = curDoc.TransactionManager.StartTransaction()
            Dim blkTbl As BlockTable = trx.GetObject(db.BlockTableId, OpenMode.ForRead)
            Dim blkTblRec As BlockTableRecord = Nothing
            If drawInMSpace Then
                blkTblRec = trx.GetObject(blkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            Else
                blkTblRec = trx.GetObject(blkTbl(BlockTableRecord.PaperSpace), OpenMode.ForWrite)
            End If
            Using acText As New DBText()
                acText.TextStyleId = textStyle.AcadTextStyleID
                ' Copies the style record's settings onto the text first; the assignments below
                ' then override what the style supplied for justification, rotation, width and
                ' height.
                acText.SetFromStyle()
                acText.Justify = GetAcadTextAlignment(textStyle.Just, AttachmentPoint.BottomLeft)
                ' An enum left at Nothing is 0, so any non-zero AttachmentPoint replaces the
                ' style's justification; a member whose value is 0 cannot be forced this way.
                If forceAcadAttachementType <> Nothing Then
                    acText.Justify = forceAcadAttachementType
                End If
                ' Both AlignmentPoint and Position get pPoint: left-justified text is placed by
                ' Position and any other justification by AlignmentPoint, so the text lands at
                ' pPoint either way.
                acText.AlignmentPoint = pPoint
                If Not DoesLayerExist(textStyle.Layer) Then
                    CreateLayer(textStyle.Layer)
                End If
                acText.Layer = textStyle.Layer
                acText.Position = pPoint
                ' The style's Angle goes through D2R; a non-zero overrideTextAngle then replaces
                ' it and is used as it is, without conversion.
                acText.Rotation = D2R(textStyle.Angle)
                If overrideTextAngle <> 0 Then
                    acText.Rotation = overrideTextAngle
                End If
                acText.WidthFactor = textStyle.Width

                ' Height 0.125 with SF 48 gives 6, the same value CreateTextStyle stores as
                ' TextSize for those inputs.
                acText.Height = textStyle.Height * SF

                acText.ColorIndex = textStyle.Color

                acText.TextString = strText
                acText.XData = xdata
                Dim textObject = blkTblRec.AppendEntity(acText).GetObject(OpenMode.ForRead)
                trx.AddNewlyCreatedDBObject(acText, True)
                trx.Commit()

                Return textObject
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Sets the true color of a COM layer from an ACI number held in a string, such as "3". Only
    ''' COM errors from the ColorIndex assignment are caught, and they fall back to white. Finally
    ''' assigns NewColor in every case, and still does so before a conversion error from CInt
    ''' propagates.
    ''' </summary>
    Public Sub SetTextStyleColor(ByRef lyr As AcadLayer, stycolor As String)
        Dim NewColor As AcadAcCmColor = New AcadAcCmColorClass()
        Try
            NewColor.ColorIndex = CInt(stycolor)
        Catch ex As System.Runtime.InteropServices.COMException
            NewColor.ColorIndex = AcColor.acWhite
        Finally
            lyr.TrueColor = NewColor
        End Try

    End Sub

    ''' <summary>
    ''' Erases each entity that carries XData registered under XdataAppName and returns True, also
    ''' when none is found; it returns False on an AutoCAD error, and then nothing is erased because
    ''' the transaction is not committed. The return type is undeclared, so the Boolean comes back
    ''' as Object.
    ''' </summary>
    Public Function EraseAllbyAppname(XdataAppName As String)
        Try

            Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor

            ' A one-item filter on DXF group 1001, the XData application name, so only entities
            ' with data for that application are selected.
            Dim filList(0) As TypedValue
            filList.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, XdataAppName), 0)

            Dim filter As New SelectionFilter(filList)
            Dim res As PromptSelectionResult = ed.SelectAll(filter)

            ' With no match SelectAll reports a status other than OK and the erase step is
            ' skipped.
            If res.Status = PromptStatus.OK Then
                Dim curDoc As Document = Application.DocumentManager.MdiActiveDocument
                Using acLckDoc As DocumentLock = curDoc.LockDocument
                    Using acTrans As Transaction = curDoc.Database.TransactionManager.StartTransaction
                        For Each id As ObjectId In res.Value.GetObjectIds()
                            ' Opening for write throws for an entity on a locked layer, which
                            ' abandons the whole erase.
                            Dim ent As Entity = DirectCast(acTrans.GetObject(id, OpenMode.ForWrite), Entity)
                            ent.Erase()
                        Next
                        acTrans.Commit()
                    End Using
                End Using
            End If
            Return True
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Maps a justification name to an AttachmentPoint. The short names Left, Right and Center mean
    ''' the bottom row, the same as BottomLeft, BottomRight and BottomCenter. Any name not listed,
    ''' including an empty string, returns defaultAlignment.
    ''' </summary>
    Public Function GetAcadTextAlignment(ByVal alignment As String, Optional defaultAlignment As AttachmentPoint = AttachmentPoint.BottomLeft) As AttachmentPoint

        Select Case alignment
            Case "Left"
                Return AttachmentPoint.BottomLeft
            Case "Right"
                Return AttachmentPoint.BottomRight
            Case "Center"
                Return AttachmentPoint.BottomCenter

            Case "TopLeft"
                Return AttachmentPoint.TopLeft
            Case "TopRight"
                Return AttachmentPoint.TopRight
            Case "TopCenter"
                Return AttachmentPoint.TopCenter

            Case "MiddleLeft"
                Return AttachmentPoint.MiddleLeft
            Case "MiddleRight"
                Return AttachmentPoint.MiddleRight
            Case "MiddleCenter"
                Return AttachmentPoint.MiddleCenter

            Case "BottomLeft"
                Return AttachmentPoint.BottomLeft
            Case "BottomRight"
                Return AttachmentPoint.BottomRight
            Case "BottomCenter"
                Return AttachmentPoint.BottomCenter

            Case Else
                Return defaultAlignment
        End Select
    End Function

    ''' <summary>
    ''' Adds a text object for strText at the origin of paper space, styled from textStyle with its
    ''' layer created if missing, and commits it, so the text stays in the drawing. Its horizontal
    ''' extent is measured from its bounding box, and the text object, not a number, is returned.
    ''' </summary>
    Public Function GetActualTextWidth(strText As String, textStyle As ZALVITRO_TextStyle, SF As Double) As DBObject
        Dim curDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = curDoc.Database
        Dim textObject As DBObject

        Using trx As Transaction = curDoc.TransactionManager.StartTransaction()
            Dim blkTbl As BlockTable = trx.GetObject(db.BlockTableId, OpenMode.ForRead)
            Dim blkTblRec As BlockTableRecord
            blkTblRec = DirectCast(trx.GetObject(blkTbl(BlockTableRecord.PaperSpace),
                                                 OpenMode.ForWrite), BlockTableRecord)
            Using acText As New DBText()
                acText.TextStyleId = textStyle.AcadTextStyleID
                acText.SetFromStyle()
                acText.Justify = GetAcadTextAlignment(textStyle.Just)
                If Not DoesLayerExist(textStyle.Layer) Then
                    CreateLayer(textStyle.Layer)
                End If
                acText.WidthFactor = textStyle.Width
                acText.Layer = textStyle.Layer
                acText.Position = New Point3d(0, 0, 0)
                acText.TextString = strText
                textObject = blkTblRec.AppendEntity(acText).GetObject(OpenMode.ForRead)
                trx.AddNewlyCreatedDBObject(acText, True)
                Dim textWidth As Double = 0.0
                ' Width is the X span of the bounding box: MinPoint.X 0 and MaxPoint.X 2.5 give
                ' 2.5. Bounds is nullable, and reading Value throws when the text has no extents.
                textWidth = Math.Abs(acText.Bounds.Value.MaxPoint.X - acText.Bounds.Value.MinPoint.X)
            End Using
            trx.Commit()
        End Using
        Return textObject
    End Function

    ''' <summary>
    ''' Asks for the opposite corner of a rectangle anchored at basepoint and returns it as a
    ''' ZALVITRO_Point. Cancel and any other status but OK return Nothing. The coordinates are
    ''' copied as the editor returns them, in the current UCS, and basepoint is read in that same
    ''' system.
    ''' </summary>
    Public Function GetCornerFromUser(Prompt As String, basepoint As ZALVITRO_Point) As ZALVITRO_Point
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim snglPt As New ZALVITRO_Point
        Dim basept3d = New Point3d(basepoint.x, basepoint.y, basepoint.z)
        Dim PtRes As PromptPointResult
        ' The leading line feed puts the prompt on a fresh command-line line.
        Dim pPtOpts As PromptCornerOptions = New PromptCornerOptions("" & vbLf & Prompt, basept3d)
        ' Pressing Enter without giving a point is not accepted as an answer.
        pPtOpts.AllowNone = False
        ' The rubber-band rectangle is drawn with a dashed line.
        pPtOpts.UseDashedLine = True

        ' Get the point
        PtRes = acDoc.Editor.GetCorner(pPtOpts)


        If PtRes.Status = PromptStatus.Cancel Then
            Return Nothing
        ElseIf PtRes.Status = PromptStatus.OK Then
            Dim newpt As Point3d = PtRes.Value
            snglPt.x = newpt.X
            snglPt.y = newpt.Y
            snglPt.z = newpt.Z
            Return snglPt
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Collects the layers marked as used, sorted, into layerlist and builds one ViewportLayer and
    ''' one AMViewportLayer per layer name in name order. All three collections are replaced with
    ''' new instances on every call, so anything still holding the previous instances does not see
    ''' the new contents. The returned list is the same object as layerlist.
    ''' </summary>
    Public Function getDWGlayerlist() As List(Of ZALVITRO_Layers)
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        ' The lock is taken before Try and released in the Finally, whose own errors are
        ' swallowed.
        Dim docLock As DocumentLock = doc.LockDocument()

        Try
            Dim db As Database = doc.Database

            layerlist = New List(Of ZALVITRO_Layers)
            ' create new collection for viewpot layers in map group tab 2
            ViewportLayers = New ObservableCollection(Of ViewportLayer)
            AreaMapViewportLayers = New ObservableCollection(Of AMViewportLayer)


            Dim tempList As New SortedList(Of String, ObjectId)

            Dim layID As ObjectId
            Dim ltRec As LayerTableRecord
            Using trx As Transaction = db.TransactionManager.StartTransaction()
                Dim lt As LayerTable =
                            DirectCast(trx.GetObject(db.LayerTableId, OpenMode.ForRead), LayerTable)

                ' DoEvents lets the user interface process messages during a long scan; the lock
                ' and the open transaction stay held meanwhile.
                For Each layID In lt

                    Windows.Forms.Application.DoEvents()
                    ' The table also yields erased records; they are opened and skipped.
                    ltRec = DirectCast(trx.GetObject(layID, OpenMode.ForWrite, True), LayerTableRecord)
                    ' Layers with IsUsed False are left out of all three collections.
                    If ltRec.IsUsed = True And Not ltRec.IsErased Then
                        Dim templayer As New ZALVITRO_Layers
                        templayer.Name = ltRec.Name
                        templayer.Description = ltRec.Description
                        templayer.Color = ltRec.Color
                        layerlist.Add(templayer)
                    End If
                Next
                ' Sorts with the default comparison of ZALVITRO_Layers; List.Sort throws if that
                ' type provides none.
                layerlist.Sort()
                tempList.Clear()
                For Each l As ZALVITRO_Layers In layerlist
                    ' Each name is looked up again through GetLayerByName, which takes its own
                    ' lock and nested transaction, to get the record's ObjectId.
                    ltRec = GetLayerByName(l.Name)
                    ' SortedList orders its keys with the default string comparer, so the viewport
                    ' collections follow name order whatever order layerlist.Sort produced. A
                    ' repeated key would throw, but layer names within one table are unique.
                    tempList.Add(ltRec.Name, ltRec.ObjectId)
                Next


            End Using
            ' Runs after the transaction has ended but while the document lock is still held.
            For Each item In tempList
                Dim tempViewportLayer As New ViewportLayer
                Dim tempAreaMapViewportLayer As New AMViewportLayer
                tempViewportLayer.LayerName = item.Key
                tempAreaMapViewportLayer.LayersName = item.Key

                ViewportLayers.Add(tempViewportLayer)
                AreaMapViewportLayers.Add(tempAreaMapViewportLayer)
                Windows.Forms.Application.DoEvents()
            Next


        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        Finally
            Try
                docLock.Dispose()

            Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Catch ex2 As System.Exception
            End Try
        End Try
        Return layerlist

    End Function

    ''' <summary>
    ''' Asks the user to pick one entity, optionally restricted to lines or polylines, and returns
    ''' it; a cancelled or otherwise failed pick returns Nothing. The entity is opened for read in a
    ''' transaction that ends right away without commit, so the caller gets an object whose
    ''' transaction has closed.
    ''' </summary>
    Public Function GetEntity(promptMessage As String, Optional typeRestriction As EntityTypeRestriction = EntityTypeRestriction.None) As Entity
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim ent As Entity = Nothing
        Dim res As PromptEntityResult
        Dim selOpt As New PromptEntityOptions(promptMessage)

        'determine if we need to add any types to the option
        If typeRestriction <> EntityTypeRestriction.None Then
            Select Case typeRestriction
                Case EntityTypeRestriction.Line
                    ' SetRejectMessage has to be called before AddAllowedClass, which throws
                    ' otherwise; the message is shown when a pick of another type is rejected.
                    selOpt.SetRejectMessage(vbLf + "Please select a Line object.")
                    ' True demands an exact class match, so subclasses are not accepted; that is
                    ' why the polyline case lists the lightweight, 2D and 3D polyline classes one
                    ' by one.
                    selOpt.AddAllowedClass(GetType(Line), True)
                Case EntityTypeRestriction.Polyline
                    selOpt.SetRejectMessage(vbLf + "Please select a Polyline object.")
                    selOpt.AddAllowedClass(GetType(Polyline), True)
                    selOpt.AddAllowedClass(GetType(Polyline2d), True)
                    selOpt.AddAllowedClass(GetType(Polyline3d), True)
            End Select
        End If

        'get the entity from the user
        res = doc.Editor.GetEntity(selOpt)

        'if we could not get the entity return a null
        If Not res.Status = PromptStatus.OK Then Return Nothing

        'open the Entity and return it
        ent = Nothing
        Using trx As Transaction = doc.Database.TransactionManager.StartTransaction()
            ent = DirectCast(trx.GetObject(res.ObjectId, OpenMode.ForRead), Entity)
        End Using
        Return ent
    End Function
    ''' <summary>
    ''' Case-insensitive lookup of a layer record by name, like DoesLayerExist but returning the
    ''' record. It returns Nothing when no layer matches or an AutoCAD error occurs. Records are
    ''' opened for write, so a document lock is held around the scan, and the transaction then ends
    ''' without commit.
    ''' </summary>
    Public Function GetLayerByName(name As String) As LayerTableRecord
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim docLock As DocumentLock = doc.LockDocument()
        Dim ltRec1 As LayerTableRecord = Nothing
        Try

            Dim db As Database = doc.Database
            Dim ltRec As LayerTableRecord
            Using trx As Transaction = db.TransactionManager.StartTransaction()
                Dim lt As LayerTable =
                            DirectCast(trx.GetObject(db.LayerTableId, OpenMode.ForRead), LayerTable)


                For Each layID As ObjectId In lt

                    ' The table also yields erased records; they are opened and skipped.
                    ltRec = DirectCast(trx.GetObject(layID, OpenMode.ForWrite, True), LayerTableRecord)

                    If ltRec.Name.ToUpper = name.ToUpper And Not ltRec.IsErased Then
                        ltRec1 = ltRec
                        Exit For
                    End If


                Next


            End Using

        Catch ex As Autodesk.AutoCAD.Runtime.Exception

        Finally
            docLock.Dispose()

        End Try
        Return ltRec1

    End Function
    'input: objectid of the entity, 
    'returns: layer that that the object is on
    Public Function GetLayerFromObjectID(id As ObjectId) As String
        ' The entity is only read and the transaction ends without commit. An id that does not
        ' refer to an entity makes DirectCast throw, and that exception is not caught here.
        Dim layer As String = ""
        Dim curDoc As Document = Application.DocumentManager.MdiActiveDocument
        Using DocLock As DocumentLock = curDoc.LockDocument
            Using trx As Transaction = curDoc.Database.TransactionManager.StartTransaction
                Dim ent As Entity = DirectCast(trx.GetObject(id, OpenMode.ForRead), Entity)
                layer = ent.Layer
            End Using
        End Using
        Return layer
    End Function

    ''' <summary>
    ''' Returns the XData stored on ent for one fixed application name as an array whose first item
    ''' is the application name itself; it returns Nothing when the entity has no data for that
    ''' name.
    ''' </summary>
    Public Function GetLDXData(ent As Entity) As TypedValue()

        Dim acRb As ResultBuffer
        acRb = ent.GetXDataForApplication("BSDI_LD_052412")

        If acRb IsNot Nothing Then
            ' Show the XData of the selected object
            Dim acTyVals() As TypedValue
            acTyVals = acRb.AsArray

            Return acTyVals
        End If

        Return Nothing
    End Function


    ''' <summary>
    ''' Opens the object for read and returns it; an AutoCAD error, such as an erased or null id,
    ''' returns Nothing. The transaction is disposed at the end of the Using block without commit,
    ''' so the returned object belongs to an ended transaction.
    ''' </summary>
    Public Function GetObjectbyID(id As ObjectId) As DBObject
        Using trx As Transaction = Application.DocumentManager.MdiActiveDocument.TransactionManager.StartTransaction
            Try
                If Not IsNothing(id) Then
                    Return trx.GetObject(id, OpenMode.ForRead)
                End If
                Return Nothing

            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Return Nothing
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Prompts for one point and returns it as a ZALVITRO_Point in the coordinates the editor
    ''' returns, the current UCS. Enter alone is accepted and returns Nothing, the same as cancel,
    ''' so callers cannot tell the two apart.
    ''' </summary>
    Public Function GetPointFromUser(Prompt As String) As ZALVITRO_Point

        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim snglPt As ZALVITRO_Point
        Dim PtRes As PromptPointResult
        Dim pPtOpts As PromptPointOptions = New PromptPointOptions("" & vbLf & Prompt)
        pPtOpts.AllowNone = True

        ' Get the point
        PtRes = acDoc.Editor.GetPoint(pPtOpts)


        Select Case PtRes.Status
            Case PromptStatus.Cancel
                Return Nothing
            Case PromptStatus.None
                Return Nothing
            Case PromptStatus.OK
                Dim pt3d As Point3d = PtRes.Value
                snglPt = New ZALVITRO_Point With {
                    .x = pt3d.X,
                    .y = pt3d.Y,
                    .z = pt3d.Z
                }

                Return snglPt
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Direction of a path at ptCenter, found as the bisector of the incoming segment ptPrev to
    ''' ptCenter and the outgoing segment ptCenter to ptNext. The return type is undeclared, so the
    ''' Double comes back as Object.
    ''' </summary>
    Public Function GetTangentAngleAtPoint(ptPrev As Point3d, ptCenter As Point3d, ptNext As Point3d, Optional forceRightSideUp As Boolean = False, Optional returnAsRadians As Boolean = False)
        Dim ang1, ang2, ang3 As Double
        ang1 = AngleFromXAxis(ptPrev, ptCenter)
        ang2 = AngleFromXAxis(ptCenter, ptNext)

        ' Half the turn from the first direction to the second, taken the short way round. 0° and
        ' 90° give 45°. Directions on both sides of 0° bisect through 0°: 350° and 10° give 360°.
        ang3 = R2D(ang1 + 0.5 * Math.IEEERemainder(ang2 - ang1, 2 * Math.PI))
        ' An angle strictly between 90 and 270 is turned by 180, so 150 becomes 330 while 90 and
        ' 270 stay. The result can lie outside 0 to 360: 10° and 330° give -10, which is not
        ' turned.
        If forceRightSideUp = True Then
            If ang3 > 90 And ang3 < 270 Then ang3 += 180
        End If
        ' With returnAsRadians the final degree value, after any turn, goes through D2R; otherwise
        ' it is returned in degrees.
        If returnAsRadians = True Then Return D2R(ang3)
        Return ang3
    End Function

    ''' <summary>
    ''' Shows each XData item of each entity in all_oids in its own message box, with type code and
    ''' value. The XData property returns the data of all applications, not one. The function
    ''' returns Nothing, which a caller reading it as Boolean sees as False.
    ''' </summary>
    Public Function GetXdata_NET(ByVal xdataType As Int16(),
                                 ByVal xdata As Object(),
                                 ByVal all_oids As ObjectIdCollection) As Boolean

        Dim curDoc As Document = Application.DocumentManager.MdiActiveDocument

        Dim acTyVals() As TypedValue

        Using DocLock As DocumentLock = curDoc.LockDocument
            Using trx As Transaction = curDoc.Database.TransactionManager.StartTransaction
                For Each oid As ObjectId In all_oids
                    Dim ent As Entity = DirectCast(trx.GetObject(oid, OpenMode.ForRead), Entity)

                    acTyVals = If(ent.XData Is Nothing, Nothing, ent.XData.AsArray)

                    If acTyVals IsNot Nothing Then
                        For I = 0 To acTyVals.Length - 1
                            MsgBox(String.Format(vbLf & "TypeCode {0}, Value {1}", acTyVals(I).TypeCode, acTyVals(I).Value))
                        Next
                    End If
                Next
                ' Commits although only reads were made.
                trx.Commit()
            End Using
        End Using

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns one string per object, in the order of all_oids. It is "" when the object has no
    ''' XData for appnamestr or no third XData item, and otherwise the value of the third item.
    ''' Nothing is changed, and the transaction ends without commit.
    ''' </summary>
    Public Function GetXdata_NET_Str(appnamestr As String, all_oids As ObjectIdCollection) As List(Of String)

        Dim curDoc As Document = Application.DocumentManager.MdiActiveDocument

        Dim acRb As ResultBuffer
        Dim xdatastr As New List(Of String)

        Using DocLock As DocumentLock = curDoc.LockDocument
            Using trx As Transaction = curDoc.Database.TransactionManager.StartTransaction
                For Each oid As ObjectId In all_oids
                    ' Each id must refer to an entity, or DirectCast throws and no list is
                    ' returned.
                    Dim ent As Entity = DirectCast(trx.GetObject(oid, OpenMode.ForRead), Entity)
                    acRb = ent.GetXDataForApplication(appnamestr)
                    If acRb IsNot Nothing Then
                        Dim acTyVals() As TypedValue = acRb.AsArray
                        If acTyVals IsNot Nothing Then
                            Try
                                ' Index 2 follows the layout SetXdata_NET writes: application
                                ' name, then the layer or other second value, then this value.
                                xdatastr.Add(acTyVals(2).Value.ToString)
                            Catch ex As System.Exception
                                ' Only the application name was written, for an empty value.
                                xdatastr.Add("")
                            End Try

                        End If
                    Else
                        xdatastr.Add("")
                    End If

                Next
                trx.Dispose()
            End Using
        End Using
        Return xdatastr

    End Function

    ''' <summary>
    ''' Checks for the layer with LayerTable.Has instead of scanning records as DoesLayerExist does.
    ''' Any exception returns False after breaking into an attached debugger.
    ''' </summary>
    Public Function LayerExists(layerName As String) As Boolean
        Dim blnExists = False
        Dim acDoc As Document =
                Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database

        Try
            Using trx As Transaction = acDoc.TransactionManager.StartTransaction()
                'gets the layer table
                Dim LayerTbl As LayerTable
                LayerTbl =
                    TryCast(trx.GetObject(acCurDb.LayerTableId, OpenMode.ForRead), LayerTable)

                ' Check to see if the layer already exists

                If LayerTbl.Has(layerName) = True Then
                    blnExists = True
                End If

                trx.Commit()
            End Using

        Catch ex As System.Exception
            If System.Diagnostics.Debugger.IsAttached = True Then
                System.Diagnostics.Debugger.Break()
            End If
            blnExists = False
        End Try

        Return blnExists

    End Function

    ''' <summary>
    ''' Loads every linetype definition from a linetype file into the active drawing and returns
    ''' True; errors are written to the command line and return False.
    ''' </summary>
    Public Function LoadLinetypes(Filename As String) As Boolean
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        Try
            ' FindFile resolves Filename against AutoCAD's search paths and throws a FilerError
            ' when the file is not found, which the Catch reports as a missing file.
            Dim fileFound As String =
            Autodesk.AutoCAD.DatabaseServices.HostApplicationServices.Current.FindFile(Filename,
                                                                                       db,
                                                                                       FindFileHint.Default)
            ' Only the load itself is locked. The "*" pattern asks for every linetype in the file,
            ' and one that is already defined in the drawing raises DuplicateRecordName.
            Using doc.LockDocument()
                ' Load all linetypes from the file that was found
                db.LoadLineTypeFile("*", fileFound)
            End Using
            Return True
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ' Check if the file could not be found

            If ex.ErrorStatus = ErrorStatus.FilerError Then
                ed.WriteMessage(vbLf & "Could not find file ""{0}"".",
                                Filename)
            ElseIf ex.ErrorStatus = ErrorStatus.DuplicateRecordName Then
                ' Check if the linetypes were already defined
                ed.WriteMessage(vbLf & "Cannot load already defined linetypes.")
            Else
                ' Otherwise, report the exact exception
                ed.WriteMessage(vbLf & "Exception: {0}", ex.Message)
            End If
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Plain holder for an ACI color number, its display name and its red, green and blue
    ''' components.
    ''' </summary>
    Public Class LayerColor
        Public Property ColorNumber As Integer
        Public Property Name As String
        Public Property Red As Short
        Public Property Blue As Short
        Public Property Green As Short
    End Class

    ''' <summary>
    ''' Returns 256 entries, so the list index always equals ColorNumber. Entry 0 is labelled
    ''' "ByBlock", 1 to 7 carry names, and 8 to 255 are named by their number. The RGB fields are
    ''' left at zero.
    ''' </summary>
    Public Function LoadAcadColors() As List(Of LayerColor)
        Dim colors As New List(Of LayerColor)
        Dim newcolor As New LayerColor
        newcolor.ColorNumber = 0
        newcolor.Name = "ByBlock"
        colors.Add(newcolor)
        newcolor = New LayerColor
        newcolor.ColorNumber = 1
        newcolor.Name = "Red"
        colors.Add(newcolor)
        newcolor = New LayerColor
        newcolor.ColorNumber = 2
        newcolor.Name = "Yellow"
        colors.Add(newcolor)
        newcolor = New LayerColor
        newcolor.ColorNumber = 3
        newcolor.Name = "Green"
        colors.Add(newcolor)
        newcolor = New LayerColor
        newcolor.ColorNumber = 4
        newcolor.Name = "Cyan"
        colors.Add(newcolor)
        newcolor = New LayerColor
        newcolor.ColorNumber = 5
        newcolor.Name = "Blue"
        colors.Add(newcolor)
        newcolor = New LayerColor
        newcolor.ColorNumber = 6
        newcolor.Name = "Magenta"
        colors.Add(newcolor)
        newcolor = New LayerColor
        newcolor.ColorNumber = 7
        newcolor.Name = "White"
        colors.Add(newcolor)
        For x As Int16 = 8 To 255
            newcolor = New LayerColor
            newcolor.ColorNumber = x
            newcolor.Name = CStr(x)
            colors.Add(newcolor)
        Next
        Return colors
    End Function

    ''' <summary>
    ''' Point at distance along angle, in radians, from ptBase, with Z copied unchanged; the array
    ''' needs at least three elements. Example: base (1,2,3), angle π/2, distance 5 gives (1,7,3) up
    ''' to rounding, since Cos(π/2) is a tiny non-zero number.
    ''' </summary>
    Public Function PolarPoint(ptBase As Double(), angle As Double, distance As Double) As Double()
        Return {ptBase(0) + (distance * Math.Cos(angle)),
        ptBase(1) + (distance * Math.Sin(angle)),
        ptBase(2)}
    End Function
    ''' <summary>
    ''' Point3d form of the same calculation; DrawPlineCircle uses it to push the rectangle's
    ''' corners outward.
    ''' </summary>
    Public Function PolarPoint(ptBase As Point3d, angle As Double, distance As Double) As Point3d
        Return New Point3d(ptBase.X + (distance * Math.Cos(angle)),
                ptBase.Y + (distance * Math.Sin(angle)),
                ptBase.Z)
    End Function

    ''' <summary>
    ''' Lists the name and description of each linetype loaded in the active drawing, read through
    ''' the COM document. Any exception returns Nothing rather than a partial list, so callers have
    ''' to check for Nothing.
    ''' </summary>
    Public Function ReadLinetypes() As List(Of AcadLineType)
        Try
            Dim acadLinetypes As New List(Of AcadLineType)
            Dim acadDoc As AcadDocument = Application.DocumentManager.MdiActiveDocument.GetAcadDocument
            For i As Long = 0 To acadDoc.Linetypes.Count - 1
                Dim tempLT As New AcadLineType
                tempLT.Name = acadDoc.Linetypes.Item(i).Name
                tempLT.Description = acadDoc.Linetypes.Item(i).Description
                acadLinetypes.Add(tempLT)
            Next

            Return acadLinetypes
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        Catch ex As System.Exception
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Name and description of one linetype, as filled by ReadLinetypes.
    ''' </summary>
    Public Class AcadLineType
        Public Property Name As String
        Public Property Description As String
    End Class

    ''' <summary>
    ''' Holder for one layer row of display data: identifiers, color number, linetype name and WPF
    ''' images for the symbol, color, frozen state and layer state.
    ''' </summary>
    Public Class DrawingLayerSymbols
        Public Property SymID As String
        Public Property sName As String
        Public Property LayerColor As Integer
        Public Property Image As Windows.Media.ImageSource
        Public Property LayerColorImage As Windows.Media.ImageSource
        Public Property FrozenState As Windows.Media.ImageSource
        Public Property LayerState As Windows.Media.ImageSource
        Public Property LTName As String
    End Class

    ''' <summary>
    ''' Attaches exactly four XData items built from the parallel arrays xdataType and xdata to Ent,
    ''' registering the application name first when it is missing. xdata(0) must be that application
    ''' name, and both arrays need at least four elements; further elements are ignored. Ent has to
    ''' be open for write already, because it is changed here but not opened.
    ''' </summary>
    Public Sub SetxData(ByVal xdataType As Int16(),
                        ByVal xdata As Object(),
                        ByVal Ent As DBObject)
        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database

        Dim resBuf As ResultBuffer =
                    New ResultBuffer(New TypedValue(xdataType(0), xdata(0)),
                                     New TypedValue(xdataType(1), xdata(1)),
                                     New TypedValue(xdataType(2), xdata(2)),
                                     New TypedValue(xdataType(3), xdata(3)))

        Using acTrans As Transaction = db.TransactionManager.StartTransaction

            ' Add an (empty) RegAppTableRecord
            ' to the registered application table
            Dim acRegAppTbl As RegAppTable
            acRegAppTbl = acTrans.GetObject(db.RegAppTableId,
                                                 OpenMode.ForRead)
            ' Registration happens in the same transaction as the XData assignment, so both are
            ' committed together.
            If acRegAppTbl.Has(xdata(0)) = True Then
                Dim acRegAppTblRec As RegAppTableRecord
                acRegAppTblRec = acTrans.GetObject(acRegAppTbl.Item(CStr(xdata(0))), OpenMode.ForWrite)
            Else
                acRegAppTbl.UpgradeOpen()

                Dim acRegAppTblRec As New RegAppTableRecord
                acRegAppTblRec.Name = xdata(0)
                acRegAppTbl.Add(acRegAppTblRec)

                acTrans.AddNewlyCreatedDBObject(acRegAppTblRec,
                                                          True)

            End If

            Ent.XData = resBuf

            acTrans.Commit()

        End Using


    End Sub

    ''' <summary>
    ''' Writes the same XData, built from the parallel arrays, to each entity in all_oids,
    ''' registering the application name when needed. It returns True after the commit, or False on
    ''' an AutoCAD error, for example an entity on a locked layer, and then nothing is written.
    ''' </summary>
    Public Function SetXdata_NET(ByVal xdataType As Int16(),
                                 ByVal xdata As Object(),
                                 ByVal all_oids As ObjectIdCollection) As Boolean
        Dim curDoc As Document = Application.DocumentManager.MdiActiveDocument
        ' Evaluated once, before the loop, because xdata(1) is overwritten with an entity's layer
        ' below; testing xdata(1) inside the loop would give every later entity the first entity's
        ' layer. The array is the caller's, so after the call xdata(1) holds the last entity's
        ' layer name.
        Dim bByLayer As Boolean = xdata(1) = "<By Layer>"

        Try
            Dim db As Database

            Using DocLock As DocumentLock = curDoc.LockDocument
                db = curDoc.Database

                Using trx As Transaction = db.TransactionManager.StartTransaction
                    Dim acRegAppTbl As RegAppTable = trx.GetObject(db.RegAppTableId,
                                                   OpenMode.ForRead)

                    If acRegAppTbl.Has(xdata(0)) = True Then
                        Dim acRegAppTblRec As RegAppTableRecord
                        acRegAppTblRec = trx.GetObject(acRegAppTbl.Item(CStr(xdata(0))), OpenMode.ForWrite)
                    Else
                        acRegAppTbl.UpgradeOpen()

                        Dim acRegAppTblRec As New RegAppTableRecord
                        acRegAppTblRec.Name = xdata(0)
                        acRegAppTbl.Add(acRegAppTblRec)

                        trx.AddNewlyCreatedDBObject(acRegAppTblRec,
                                                          True)

                    End If
                    For Each oid As ObjectId In all_oids
                        Dim Ent As Entity = DirectCast(trx.GetObject(oid, OpenMode.ForWrite), Entity)

                        If bByLayer = True Then
                            xdata(1) = Ent.Layer
                        End If
                        ' An empty third value writes only the application name, which
                        ' GetXdata_NET_Str reads back as an empty string. Under VB's string
                        ' comparison a Nothing value also counts as empty here.
                        If xdata(2) = "" Then
                            Dim resBuf1 =
                                New ResultBuffer(New TypedValue(DxfCode.ExtendedDataRegAppName, xdata(0)))

                            Ent.XData = resBuf1
                        Else
                            Dim resBuf As ResultBuffer
                            resBuf =
                                New ResultBuffer(New TypedValue(xdataType(0), xdata(0)),
                                                 New TypedValue(xdataType(1), xdata(1)),
                                                 New TypedValue(xdataType(2), xdata(2)),
                                                 New TypedValue(xdataType(3), xdata(3)))
                            Ent.XData = resBuf
                        End If
                        ' Clears any selection highlight left on the entity.
                        Ent.Unhighlight()
                    Next
                    trx.Commit()

                End Using
                Return True
            End Using
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' These four helpers return a copy of ptOld with one coordinate replaced or shifted; ptOld is
    ''' passed ByRef but not changed. Example: ShiftYAtPoint((1,2,3), -0.5) gives (1,1.5,3), and
    ''' SetXAtPoint((1,2,3), 9) gives (9,2,3).
    ''' </summary>
    Public Function SetXAtPoint(ByRef ptOld As Point3d, newXValue As Double) As Point3d
        Return New Point3d({newXValue, ptOld.Y, ptOld.Z})
    End Function
    Public Function SetYAtPoint(ByRef ptOld As Point3d, newYValue As Double) As Point3d
        Return New Point3d({ptOld.X, newYValue, ptOld.Z})
    End Function
    Public Function ShiftXAtPoint(ByRef ptOld As Point3d, xdist As Double) As Point3d
        Return New Point3d({ptOld.X + xdist, ptOld.Y, ptOld.Z})
    End Function
    Public Function ShiftYAtPoint(ByRef ptOld As Point3d, ydist As Double) As Point3d
        Return New Point3d({ptOld.X, ptOld.Y + ydist, ptOld.Z})
    End Function
    ''' <summary>
    ''' Choices for GetEntity: None allows any entity, Line only lines, and Polyline the
    ''' lightweight, 2D and 3D polyline classes.
    ''' </summary>
    Public Enum EntityTypeRestriction As Integer
        None = 0
        Line = 1
        Polyline = 2
    End Enum


    ''' <summary>
    ''' Maps a model-space point, given as an x, y, z array, to the paper-space position where it
    ''' appears inside a viewport. When vp is omitted the editor's current viewport is used, which
    ''' then has to be a paper-space Viewport entity. On an AutoCAD error the function falls through
    ''' without a Return and gives the default Point3d, the origin.
    ''' </summary>
    Public Function TranslatePointToPaperSpace(ptToTranslate As Double(),
                                               Optional vp As Viewport = Nothing) As Point3d

        Dim ptResult = New Point3d(ptToTranslate)
        Dim curDoc As Document = Application.DocumentManager.MdiActiveDocument

        Using acTrans As Transaction = curDoc.Database.TransactionManager.StartTransaction
            Try

                If vp Is Nothing Then
                    vp = acTrans.GetObject(curDoc.Editor.CurrentViewportObjectId, OpenMode.ForRead)
                End If

                Dim ptCenter As Point3d = vp.CenterPoint ' The Center property is the location of the Viewport
                Dim norm As Vector3d = vp.ViewDirection  ' The Normal of the ViewPort
                Dim ptCenter2 As Point2d = vp.ViewCenter
                ' The ViewCenter property defines the location in the Viewport that is displayed at the Viewport center
                Dim Target As Point3d = vp.ViewTarget  ' The ViewTarget property defines the point that was selected 
                ' on the model in the current space under PlanView 
                ' Condition at that time the Viewport was created 
                Dim Twist As Double = vp.TwistAngle    ' The ViewTwistAngle is the twist of the Coordinate System
                ' relative to the Viewport
                Dim curHeight As Double = vp.ViewHeight
                Dim curWidth As Double = (curHeight * vp.Width) / vp.Height

                ' The first matrix maps the viewport's display coordinates to world: PlaneToWorld
                ' sets up the plane normal to the view direction, and the displacement then moves
                ' it to the view target.
                Dim mTWISTPLN As Matrix3d = Matrix3d.PlaneToWorld(norm)

                mTWISTPLN = mTWISTPLN.PreMultiplyBy(Matrix3d.Displacement(Target -
                            Point3d.Origin))

                ' Rotating by minus the twist about the view direction through the target
                ' completes the display-to-world matrix.
                Dim mTPTU1 As Matrix3d = mTWISTPLN.PreMultiplyBy(
                             Matrix3d.Rotation(-Twist, norm, Target))

                ' The second matrix goes from display coordinates to paper, starting with a
                ' displacement that carries ViewCenter onto the viewport's CenterPoint.
                mTWISTPLN = Matrix3d.Displacement(
                                               ptCenter - New Point3d(ptCenter2.X, ptCenter2.Y, 0.0))

                ' Scaling about CenterPoint by paper height over model view height: a viewport 5
                ' units tall showing a view 240 units high scales by 5/240, about 0.0208.
                Dim mTPTU2 As Matrix3d = mTWISTPLN.PreMultiplyBy(Matrix3d.Scaling(vp.Height / vp.ViewHeight, ptCenter))

                mTWISTPLN = mTPTU1.Inverse
                ' Inverting the first matrix gives world to display, and premultiplying by the
                ' second gives world to paper in one transform, so a point at the view centre
                ' lands on the viewport's CenterPoint.
                Dim mTDPTU As Matrix3d = mTWISTPLN.PreMultiplyBy(mTPTU2)
                ptResult = ptResult.TransformBy(mTDPTU)

                Return ptResult

            Catch ex As Autodesk.AutoCAD.Runtime.Exception

                'handles err

            End Try
        End Using

    End Function

    ''' <summary>
    ''' Changes the freeze, lock or on/off state of the layer record objIDLayer. The default None
    ''' makes the layer fully usable, thawed, unlocked and on, while each other choice changes a
    ''' single flag. AutoCAD errors return False with nothing committed.
    ''' </summary>
    Public Function EditLayerState(objIDLayer As ObjectId, Optional unlockType As LayerLockType = LayerLockType.None) As Boolean
        Dim success As Boolean = True
        Try

            Using trx As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction
                Dim layerRec As LayerTableRecord = trx.GetObject(objIDLayer, OpenMode.ForWrite)

                Select Case unlockType
                    Case LayerLockType.None
                        layerRec.IsFrozen = False
                        layerRec.IsLocked = False
                        layerRec.IsOff = False
                    Case LayerLockType.Freeze
                        layerRec.IsFrozen = True
                    Case LayerLockType.Thaw
                        layerRec.IsFrozen = False
                    Case LayerLockType.Lock
                        layerRec.IsLocked = True
                    Case LayerLockType.Unlock
                        layerRec.IsLocked = False
                    Case LayerLockType.TurnOn
                        layerRec.IsOff = False
                    Case LayerLockType.TurnOff
                        layerRec.IsOff = True
                End Select
                trx.Commit()
            End Using
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            If System.Diagnostics.Debugger.IsAttached = True Then
                System.Diagnostics.Debugger.Break()
            End If
            success = False
        End Try
        Return success
    End Function

    ''' <summary>
    ''' Sets the current view to the rectangle from minPoint to maxPoint: width and height are the
    ''' differences and the centre is the midpoint, so (0,0) to (100,50) gives width 100, height 50
    ''' and centre (50,25). The values go into the view record as they are, so minPoint has to be
    ''' the lower-left corner.
    ''' </summary>
    Public Sub ZoomToWindow(ByVal minPoint As Point2d,
                 ByVal maxPoint As Point2d)
        Dim ed As Editor = Application.
        DocumentManager.MdiActiveDocument.Editor
        Dim db As Database = Application.
        DocumentManager.MdiActiveDocument.Database
        Dim view As ViewTableRecord =
            ed.GetCurrentView()
        Using tr As Transaction =
                  db.TransactionManager.StartTransaction
            view.Width = maxPoint.X - minPoint.X
            view.Height = maxPoint.Y - minPoint.Y
            view.CenterPoint = New Point2d(
                minPoint.X +
                (view.Width / 2.0),
                minPoint.Y +
                (view.Height / 2.0))
            ed.SetCurrentView(view)
            tr.Commit()
        End Using
    End Sub

End Module
