' Describes a drawing layer by name, description and color, and wraps layer-table work on an
' AutoCAD database. LayerCreate opens its own transaction, calls LayerExists inside it and adds a
' record only when no live layer of that name is found. LayerExists and GetCurrentLayerName use a
' transaction that the caller supplies. Errors in these three are shown in a message box and
' become a False or Nothing result rather than being thrown.
Imports Autodesk.AutoCAD.DatabaseServices

Public Class ZALVITRO_Layers
    Implements IComparable(Of ZALVITRO_Layers)
    Private _Name As String = ""
    Private _Description As String = ""
    Private _Color As Autodesk.AutoCAD.Colors.Color

    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal Value As String)
            _Description = Value
        End Set
    End Property

    Public Property Color() As Autodesk.AutoCAD.Colors.Color
        Get
            Return _Color
        End Get
        Set(ByVal Value As Autodesk.AutoCAD.Colors.Color)
            _Color = Value
        End Set
    End Property

    ''' <summary>
    ''' Orders layers by name, so a list of them can be sorted.
    ''' </summary>
    Public Function CompareTo(other As ZALVITRO_Layers) As Integer Implements IComparable(Of ZALVITRO_Layers).CompareTo
        ' The comparison is culture-sensitive and case-sensitive, unlike the case-insensitive
        ' match in LayerExists; a Nothing argument throws.
        Return String.Compare(_Name, other.Name)
    End Function

    Public Function LayerCreate(ByRef oDb As Database, ByRef oTransMan As Autodesk.AutoCAD.DatabaseServices.TransactionManager, ByVal strName As String) As Boolean
        Dim oTrans As Transaction = oTransMan.StartTransaction()
        Dim bCreated As Boolean = False
        Try
            If Not LayerExists(oDb, oTrans, strName) Then
                Dim oLayerRec As New LayerTableRecord
                oLayerRec.Name = strName
                CType(oTransMan.GetObject(oDb.LayerTableId, OpenMode.ForWrite, False), LayerTable).Add(oLayerRec)
                oTrans.AddNewlyCreatedDBObject(oLayerRec, True)
                ' Commit happens only on the add path; when the layer already exists, the
                ' transaction is disposed uncommitted, which aborts it with nothing changed.
                oTrans.Commit()
            End If
            ' This is set whenever no exception occurs, so True means the layer is present
            ' afterwards, whether it was added now or was already there.
            bCreated = True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, "Error in LayerCreate")
        Finally
            oTrans.Dispose()
        End Try
        Return bCreated
    End Function

    Public Function LayerExists(ByRef oDb As Database, ByRef oTrans As Transaction, ByVal strName As String) As Boolean
        Dim oLayerRec As LayerTableRecord
        Dim bExists As Boolean = False
        Dim oLayerTable As LayerTable
        Try
            oLayerTable = CType(oTrans.GetObject(oDb.LayerTableId, OpenMode.ForRead, False), LayerTable)
            For Each oLayerId As ObjectId In oLayerTable
                ' Erased records are opened too and then excluded by the IsErased test, so a
                ' deleted layer with the same name counts as absent.
                oLayerRec = CType(oTrans.GetObject(oLayerId, OpenMode.ForWrite, True), LayerTableRecord)
                If oLayerRec.Name.ToUpper().Equals(strName.ToUpper()) And Not oLayerRec.IsErased Then
                    bExists = True
                    Exit For
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Error in LayerExists")
        End Try
        Return bExists
    End Function

    Public Function GetCurrentLayerName(ByRef oDb As Database, ByRef oTrans As Transaction) As String
        Dim sLayerName As String = Nothing
        Try
            sLayerName = CType(oTrans.GetObject(oDb.Clayer, OpenMode.ForRead), LayerTableRecord).Name
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, "Error in GetCurrentLayerName")
        End Try
        Return sLayerName
    End Function
End Class
