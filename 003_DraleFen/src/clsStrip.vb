' Holds an ordered list of 3D points and tests or trims it against a straight line or a circular
' arc. The line checks compare the unit direction from point 0 to each later point with the unit
' direction from point 0 to point 1, using the cross product length against myTol. The arc check
' fits an arc through point 0, a middle point and a growing end point, then requires every point
' in between to lie at that radius. Both truncations drop every point from the first failing one
' to the end.
Option Strict On

Public Class clsStrip
    'Array of 3d points

    Private myPts As New List(Of clsPoint3d)

    ''' <summary>
    ''' Copies only the first n points. An n of zero or less adds nothing, and an n above
    ''' inPts.Count throws.
    ''' </summary>
    Public Sub New(ByVal inPts As List(Of clsPoint3d), ByVal n As Integer)
        Dim i As Integer
        For i = 0 To n - 1
            myPts.Add(inPts(i))
        Next
    End Sub

    Public Sub New(ByVal inPts As List(Of clsPoint3d))
        ' The strip gets its own list, so later adds or removes on inPts do not change it.
        myPts.AddRange(inPts.ToArray)
    End Sub

    Public Function IsLine() As Boolean
        If myPts.Count < 2 Then
            Return False
        ElseIf myPts.Count = 2 Then
            Return True
        Else
            Dim a As clsPoint3d = myPts(1) - myPts(0)
            a.Normalise()
            Dim i As Integer
            Dim b As clsPoint3d
            For i = 2 To myPts.Count - 1
                b = myPts(i) - myPts(0)
                b.Normalise()
                ' For unit vectors the cross length is the sine of the angle between them. A point
                ' behind point 0 on the same line gives zero and still counts as on the line.
                If b.Cross(a).Length > myTol Then Return False
            Next
            Return True
        End If
    End Function

    Public Sub Clear()
        myPts.Clear()
    End Sub

    ''' <summary>
    ''' Needs at least two points. For example, with five points where point 3 leaves the line,
    ''' Count becomes 3.
    ''' </summary>
    Sub TruncateToLine()
        Dim a As clsPoint3d = myPts(1) - myPts(0)
        a.Normalise()
        Dim b As clsPoint3d
        Dim i As Integer = 2
        While i <= myPts.Count - 1
            b = myPts(i) - myPts(0)
            b.Normalise()
            If a.Cross(b).Length > myTol Then
                While myPts.Count > i
                    myPts.RemoveAt(myPts.Count - 1)
                End While
                Exit Sub
            End If
            i += 1
        End While
    End Sub

    Sub TruncateToArc()
        Dim a As clsPoint3d
        Dim b As clsPoint3d
        ' With fewer than four points the loop never runs and nothing is removed.
        Dim i As Integer = 3
        Dim j As Integer
        Dim r As Double
        While i <= myPts.Count - 1
            ' CInt rounds halves to even, so the middle index is 2 for i = 3 and i = 5, and 4 for
            ' i = 7. a is used as the centre and r as the radius below.
            a = ArcThrough3Points(myPts(0), myPts(CInt(i / 2)), myPts(i), r)
            For j = 1 To i - 1
                b = myPts(j) - a
                If Not IsSameDbl(b.Length, r, 0) Then
                    ' Keeps points 0 to i-1, which all fitted the arc tested at the previous i.
                    While myPts.Count > i
                        myPts.RemoveAt(myPts.Count - 1)
                    End While
                    Exit Sub
                End If
            Next
            i += 1
        End While
    End Sub

    ''' <summary>
    ''' Needs at least three points and uses only the first three.
    ''' </summary>
    Public Function ArcCentre() As clsPoint3d
        Dim a As clsPoint3d = myPts(0)
        Dim b As clsPoint3d = myPts(1)
        Dim c As clsPoint3d = myPts(2)
        Dim r As Double = 0
        Return ArcThrough3Points(a, b, c, r)
    End Function

    Default Public Property Point(ByVal i As Integer) As clsPoint3d
        Get
            Return myPts(i)
        End Get
        Set(ByVal value As clsPoint3d)
            myPts(i) = value
        End Set
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return myPts.Count
        End Get
    End Property

    ''' <summary>
    ''' The last valid index, which is -1 for an empty strip.
    ''' </summary>
    Public ReadOnly Property Total As Integer
        Get
            Return myPts.Count - 1
        End Get
    End Property
End Class
