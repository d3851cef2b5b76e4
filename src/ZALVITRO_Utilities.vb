''' <summary>
''' Reads server and database names out of connection strings, and flattens coordinate arrays. The
''' shared functions scan the semicolon-separated parts for a key. The others treat rows of a 2-D
''' array as coordinates and columns as points, then write the values in order into plinepts and
''' return it.
''' </summary>
Public Class ZALVITRO_Utilities
    Public Shared Function GetServerName(ByVal constr As String) As String
        For Each item As String In constr.Split(";")
            ' Because the part is upper-cased before the key is stripped,
            ' "Server=db1;Database=Sales" gives "DB1". A string with no such part gives "".
            If item.ToUpper.Contains("SERVER=") Then Return item.ToUpper.Replace("SERVER=", "")
        Next
        Return ""
    End Function
    Public Shared Function GetDataBaseName(ByVal constr As String) As String
        For Each item As String In constr.Split(";")
            ' This uses the same scan as GetServerName, so the database name also comes back
            ' upper-cased.
            If item.ToUpper.Contains("DATABASE=") Then Return item.ToUpper.Replace("DATABASE=", "")
        Next
        Return ""
    End Function
    Public Function ConvertAll(ByVal alignPTs(,) As Double)
        Dim bound As Long = 0
        Dim i As Long = 0
        Dim k As Long = 0
        ' Dimension 2 counts points. A single point has bound 0, so it is skipped below and
        ' plinepts is returned as it was.
        bound = UBound(alignPTs, 2)
        i = 0
        If bound > 0 Then
            For k = 0 To bound
                ' The array grows one slot per coordinate, so two points end as x0,y0,x1,y1.
                ReDim Preserve plinepts(i)
                plinepts(i) = alignPTs(0, k)
                i = i + 1
                ReDim Preserve plinepts(i)
                plinepts(i) = alignPTs(1, k)
                i = i + 1
            Next
        End If
        Return plinepts
    End Function
    Public Function ConvertAll3D(ByVal alignPTs(,) As Double)
        Dim bound As Long = 0
        Dim i As Long = 0
        Dim k As Long = 0
        bound = UBound(alignPTs, 2)
        i = 0
        If bound > 0 Then
            For k = 0 To bound
                ' Each point adds three values, so 2 points give 6.
                ReDim Preserve plinepts(i)
                plinepts(i) = alignPTs(0, k)
                i = i + 1
                ReDim Preserve plinepts(i)
                plinepts(i) = alignPTs(1, k)
                i = i + 1
                ReDim Preserve plinepts(i)
                plinepts(i) = alignPTs(2, k)
                i = i + 1
            Next
        End If
        Return plinepts
    End Function
    Public Function ConvertAll3DTo2D(ByVal alignPTs(,) As Double)
        Dim bound As Long = 0
        Dim i As Long = 0
        Dim j As Long = 0
        Dim k As Long = 0
        bound = UBound(alignPTs, 2)
        Dim alignDepth() As Double
        i = 0
        If bound > 0 Then
            For k = 0 To bound
                ' Only rows 0 and 1 reach plinepts, so 3-D input gives the same layout as
                ' ConvertAll.
                ReDim Preserve plinepts(i)
                plinepts(i) = alignPTs(0, k)
                i = i + 1
                ReDim Preserve plinepts(i)
                plinepts(i) = alignPTs(1, k)
                i = i + 1
                ReDim Preserve alignDepth(j)
                alignDepth(j) = alignPTs(2, k)
                j = j + 1
            Next
        End If
        Return plinepts
    End Function

End Class
