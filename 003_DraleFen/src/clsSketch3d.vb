''' <summary>
''' Closed outline of 3D points, as read from a DXF polyline or 3DFACE.
''' </summary>
Public Class clsSketch3d
    Private myPoints As New List(Of clsPoint3d)

    Public Sub New()
    End Sub

    Public Sub AddPoint(ByVal p As clsPoint3d)
        myPoints.Add(p)
    End Sub

    ''' <summary>
    ''' Index of the last point, -1 when empty.
    ''' </summary>
    Public ReadOnly Property NumPoints() As Integer
        Get
            Return myPoints.Count - 1
        End Get
    End Property

    Public ReadOnly Property Points(ByVal i As Integer) As clsPoint3d
        Get
            Return myPoints(i)
        End Get
    End Property

    ''' <summary>
    ''' Ear clipping about the outline's normal; each run of three points is one triangle with the
    ''' outline's winding. An outline left with no ear (degenerate or not planar) is fanned.
    ''' </summary>
    Public Function Triangulate() As clsSketch3d
        Dim tri As New clsSketch3d
        Dim idx As New List(Of Integer)
        Dim n As New clsPoint3d
        Dim a As clsPoint3d, b As clsPoint3d, c As clsPoint3d, p As clsPoint3d
        Dim i As Integer, j As Integer, misses As Integer
        Dim isEar As Boolean
        For i = 0 To NumPoints
            idx.Add(i)
            n = n + myPoints(i).Cross(myPoints((i + 1) Mod myPoints.Count))
        Next
        i = 0
        While idx.Count > 3 And misses < idx.Count
            a = myPoints(idx((i + idx.Count - 1) Mod idx.Count))
            b = myPoints(idx(i))
            c = myPoints(idx((i + 1) Mod idx.Count))
            isEar = (b - a).Cross(c - b).Dot(n) > 0
            For j = 0 To idx.Count - 1
                p = myPoints(idx(j))
                If isEar AndAlso Not (p = a Or p = b Or p = c) AndAlso (b - a).Cross(p - a).Dot(n) >= 0 And (c - b).Cross(p - b).Dot(n) >= 0 And (a - c).Cross(p - c).Dot(n) >= 0 Then isEar = False
            Next
            If isEar Then
                tri.AddPoint(a.Copy)
                tri.AddPoint(b.Copy)
                tri.AddPoint(c.Copy)
                idx.RemoveAt(i)
                misses = 0
            Else
                i += 1
                misses += 1
            End If
            If i >= idx.Count Then i = 0
        End While
        For j = 1 To idx.Count - 2
            tri.AddPoint(myPoints(idx(0)).Copy)
            tri.AddPoint(myPoints(idx(j)).Copy)
            tri.AddPoint(myPoints(idx(j + 1)).Copy)
        Next
        Return tri
    End Function

End Class
