''' <summary>
''' Module members are single shared copies for the whole add-in and are visible across the
''' namespace without qualification. Any form or command that changes them affects every other
''' caller.
''' </summary>
Module ZALVITRO_Globals
#Region "Declaration"
''' <summary>
''' The value matches the BSEGRID segment of AutoLoadRegKey.
''' </summary>
Public Const ApplicationName As String = "BSEGRID"
Public Const appname As String = "ZALVITRO_APP010124"
Public ThisDrawing As Autodesk.AutoCAD.Interop.AcadDocument

''' <summary>
''' This path has no hive, so it must be opened under a root key. AutoLoadRegKey below carries
''' HKEY_CURRENT_USER and a trailing backslash, so it suits calls that take a full key path with a
''' value name appended.
''' </summary>
Public Const FormRegKey As String = "Software\VB and VBA Program Settings\AlignmentDB\FormSettings"
Public Const AutoLoadRegKey As String = "HKEY_CURRENT_USER\Software\VB and VBA Program Settings\BSEGRID\Autoload\"

''' <summary>
''' No initializer, so this starts as Nothing, while SeedConnectionString starts as "". Checks must
''' handle both.
''' </summary>
Public Property ProjectConnectionString As String
Public Property SeedConnectionString As String = ""
Public Property sProjectFolder As String = ""
Public _isLicensed As Boolean = False 'belongs to licensing identifying if user is licensed
Public Enterprise As Boolean = False
Public licenseType As Short = 0 '0-time, 1-perm

Public AlignDBSkin As String = "Seven Classic"
Public AutoCadExtensions As Boolean = False
#End Region

#Region "Directories"
'******************************************
'***************Directories****************
'******************************************
Public Name As String = ""
Public Path As String = ""

Public bCreateLayer As Boolean = False
Public bHasProject As Boolean = False
Public bNewAlignment As Boolean

Public glbExit As Integer = 0

''' <summary>
''' In VB.NET "As Long" applies to every name in the list, so iNos and glstaprec are both Long.
''' </summary>
Public iNos, glstaprec As Long
Public bViewportScale As Boolean
Public staprec As Long
#End Region

#Region "Project Data"
Public ProjectName As String = ""
Public ProjectID As Long = -1
Public ProjPath As String = ""
''' <summary>
''' 0 is English_Imperial in ProjectUnitType.
''' </summary>
Public ProjUnits As Integer = 0 'standard feet
''' <summary>
''' The values match Torravio_ProjectType.
''' </summary>
Public ProjType As Integer = 1 'pipeline 1, fiber 0
Public ProjDesc As String = ""
Public ProjectionNo As Integer = 0
Public ProjectionDesc As String = ""
Public ProjectionParam As String = ""
Public ProjectionDatum As String = ""
Public ProjectionFileName As String = ""
#End Region

#Region "Alignment Data"
Public Project As String = ""
Public bOpenProj As Boolean = False
Public align As String = ""
Public alignID As Long
Public AlignBegSta As Double
Public AlignBegSlopeSta As Double
Public AlignBegMP As Double
Public AlignMatKey As Integer = 13
Public AlignEType As String
Public AlignDB As String
Public AlignDesc As String
Public AlignHandle As String
''' <summary>
''' Both names are Double.
''' </summary>
Public AlignHlength, AlignSlength As Double
Public useSlope As Boolean
Public ParcelSF As Double


'******************************************
'****General Arrays for Alignment Info*****
'******************************************
Public linePtsList As New List(Of Array) 'polyline points array
Public UnitSF As Double = 1
''' <summary>
''' Bounds (0, 1) give one row of two Integers.
''' </summary>
Public tablocation(0, 1) As Integer
Public tabjump As Boolean = False
Public plinepts() As Double 'the entire polyline defining the alignment

Public alignPIDs() As Long 'All alignment PIDs
Public alignSTAs() As Double 'All alignment Stations
Public alignSSTAs() As Double
Public alignBulg() As Double 'All alignment Bulges

Public alignPTs(,) As Double 'Horiziontal Coordinates of the alignment as an X(0 to 1), Y (1 to 2) array
Public alignSSID() As Long
Public alignLine_No() As Long
Public alignEvent_ID() As Long
Public alignLat() As Long
Public alignLon() As Long

''' <summary>
''' One shared instance is created when the module is first used.
''' </summary>
Public torravio_util As New ZALVITRO_Utilities

'*****************************************
'*******Sheets Data to Build*************
'*****************************************
Public MastDWG As String  'source for intermediate files in build
Public nSheet As Integer
''' <summary>
''' Arrays declared without bounds in this section are Nothing until ReDim'd, and UBound on them
''' throws before then.
''' </summary>
Public shtStas(,) As Double 'start and end station for each sheet
Public shtStasEQ(,) As Double
Public shtDwgs() As String  'name of intermediate drawing for each sheet
Public shtDwgNo() As String  'name of intermediate drawing for each sheet
Public shtVOffsets() As Double  'the vertical offset that is used to transform the sheet coordinates to world in each sheet

Public shtModified() As Long
Public shtModPts(,) As Double


Public shtSheetNo() As Long
Public shtSheetIndx() As Long

Public shtBuilt() As Long
Public shtBuiltFile() As String

Public ptStation As Double
Public ptOffset As Double

Public shtAlignPts(,) As Double
Public shtAlignBulge() As Double


Public AllStas() As Double 'All line stations in a global dataset
Public AllXStas() As Double 'All line Xstations in a global dataset
Public AllXEvents() As Long 'All crossing Events
Public AllXPIDs() As Long 'All crossing PIDs (used to be called PIDs but now means Event_IDs,
Public AllEQStas() As Double 'All line equality stations in a global dataset
Public AllOffs() As Double 'Crds or offsets in a global dataset
Public AllDesc() As String 'Description (array) in a global dataset [for Line and Point events]
Public AllPids() As String 'Point ID Numbers (array)
Public AllPnts() As String 'Station Offset and PID (always long text strings)
Public AllXs() As String 'Easting Coordinate (as text array)
Public AllYs() As String 'Northing (y) Coordinate (as text array)
Public AllZs() As String 'Elevation (as text array)
Public AllCDs() As String 'All Crossing Descriptiohs
Public AllTypes() As Long
Public AllIGLay(,) As String 'All Point Information Layers
Public AllUserPts(,) As String 'All user point Feature Code Data
Public AllSymbols(,) As String 'All Symbol Boxes Data

Public AllUserBands(,) As String
Public AllUserBandsLoc(,) As String


Public ptSlopeSta As Double
''' <summary>
''' All three names are Double.
''' </summary>
Public ptCalcX, ptCalcY, ptCalcZ As Double
Public ptCalcAng As Double
Public dislst() As Double
Public which As Long
Public padBeg As Double '****Station Padding Beginning
Public padEnd As Double '****Station Padding End
Public PropStasLst(,) As Double
Public PropEqStasLst(,) As Double
Public PropSlopeStasLst(,) As Double
Public PropDescLst(,) As String

Public EnvStasLst(,) As Double
Public EnvDescLst(,) As String
Public EnvStartSta As Double
Public EnvEndSta As Double


Public MatStasLst(,) As Double
Public MatEqStasLst(,) As Double
Public MatSlopeStasLst(,) As Double
Public MatDescLst(,) As String
Public MatSymID() As Long
Public MatMID() As Long
Public MatQty() As Double

Public DefAngleStasLst() As Double
Public DefAngleEqStasLst() As Double
Public DefAngleData() As Double
Public EntDefPTs(,) As Double
'******************************************
'*******Sheets Data to Build For Profile********
'******************************************
Public ProfStas() As Double
Public ProfElev() As Double
Public ProfDOC() As Double
Public ProfCurrentShtDOC() As Double
Public ProfCurrentShtSta() As Double
Public ProfMnEl As Double
Public ProfMxEl As Double
Public minShtProfElev As Double
Public maxShtProfElev As Double
Public shtProfWidth As Double
''' <summary>
''' Bound 2 gives three elements, indices 0 to 2.
''' </summary>
Public shtProfStPt(2) As Double  '(x(0); y(1); z(2)) 'start point for any hidden line
Public bChainageExist As Boolean
Public bTOPExist As Boolean
Public bNGExist As Boolean
Public bDOCExist As Boolean

Public WeldStasLst() As Double
Public WeldEqStasLst() As Double
Public WeldData() As String
Public WeldHyperlinkData() As String
Public WeldTblData(,) As String
''' <summary>
''' Not created with New, so this stays Nothing until assigned.
''' </summary>
Public Weldfields As List(Of String)

Public shtMinEl As Double
Public shtMaxEl As Double
Public glbShtMinEl As Double
Public glbShtMaxEl As Double
Public shtProfPts(,) As Double
'*******************************************

Public OffPrec, staprecision As Long
Public UpperD As Boolean
Public ExitForms As Boolean

Public AllCodes() As ZALVITRO_Codes

''' <summary>
''' These properties start as Nothing and must be assigned before use.
''' </summary>
Public Property layerlist As List(Of ZALVITRO_Layers)
Public Property ViewportLayers As System.Collections.ObjectModel.ObservableCollection(Of ViewportLayer)
Public Property AreaMapViewportLayers As System.Collections.ObjectModel.ObservableCollection(Of AMViewportLayer)

''' <summary>
''' No explicit values, so members are numbered 0 to 4 in order. Inserting or reordering members
''' changes their numbers.
''' </summary>
Public Enum EntityTypeEnum
    torravioET_LineFeature
    torravioET_Property
    torravioET_Environmental
    torravioET_MaterialFeature
    torravioET_Workspace
End Enum

Public CLIENTAPP_ID As String = "YOUR_CLIENT_APP_ID"
Public strUserId As String
Public strPwd As String
Public licenseId As Long


''' <summary>
''' On/off state of one layer for a viewport layer list. LayerOn starts False.
''' </summary>
Public Class ViewportLayer
    Public Property ObjectID As Autodesk.AutoCAD.DatabaseServices.ObjectId
    Public Property LayerName As String

    Private _LayerOn As Boolean = False
    Public Property LayerOn As Boolean
        Get
            Return _LayerOn
        End Get
        Set(value As Boolean)
            _LayerOn = value
        End Set
    End Property
End Class

''' <summary>
''' Area map counterpart of ViewportLayer. The member names differ (LayersName, LayerIsOn), so code
''' written for one type does not fit the other.
''' </summary>
Public Class AMViewportLayer
    Public Property ObjectID As Autodesk.AutoCAD.DatabaseServices.ObjectId
    Public Property LayersName As String
    Private _LayerIsOn As Boolean = False

    Public Property LayerIsOn As Boolean
        Get
            Return _LayerIsOn
        End Get
        Set(value As Boolean)
            _LayerIsOn = value
        End Set
    End Property
End Class
#End Region


#Region "Appnames"
Public Const appnameMat As String = "AD_MAT073100"
Public Const appnameOD As String = "ADBod_061504"
Public Const appnameLD_AlignDB As String = "BSDI_LD_072804"
Public Const appnameLD As String = "BSDI_LD_052412"

#End Region

#Region "WebServices"
Public companyId As String
Public licType As String
Public appType As String
Public daysLeft As String

Public strOldCompName As String
Public strTempLogin As String
Public dtTempLogin As DataTable
Public dtPermLogin As DataTable
#End Region

''' <summary>
''' Three elements, indices 0 to 2.
''' </summary>
Public lastSFPt(2) As Double

Public ptSlopeOff As Double

End Module
