' Stand-in for AutoCAD: geometry types (AcGe) - the bases of the 3D curves and their intersections.
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.Geometry

    ''' <summary>The base of the 3D geometric entities.</summary>
    Public MustInherit Class Entity3d
        Inherits DisposableWrapper

        ''' <summary>True when the point lies on the entity within the default tolerance.</summary>
        Public MustOverride Function IsOn(point As Point3d) As Boolean

    End Class

    ''' <summary>
    ''' The base of the 3D curves (Line3d, LineSegment3d, CircularArc3d). IntersectWith handles
    ''' a line with a line or with an arc, the pairs the plug-in intersects.
    ''' </summary>
    Public MustInherit Class Curve3d
        Inherits Entity3d

        ''' <summary>The point at the curve's parameter (see each curve for its parameter).</summary>
        Public MustOverride Function EvaluatePoint(parameter As Double) As Point3d

        ''' <summary>The point of the curve nearest to the given point.</summary>
        Public MustOverride Function GetClosestPointTo(point As Point3d) As PointOnCurve3d

        ''' <summary>
        ''' For a point known to lie on the curve's underlying line or circle: True when it is
        ''' also within the curve's bounds (within the default tolerance).
        ''' </summary>
        Friend MustOverride Function IsWithinBounds(point As Point3d) As Boolean

        ''' <summary>
        ''' The points where the two curves meet, or Nothing when they do not meet. Parallel
        ''' lines (also coincident ones) give Nothing. Line/circle points come in the order of the
        ''' line's direction.
        ''' </summary>
        Public Function IntersectWith(entity As Curve3d) As Point3d()
            If entity Is Nothing Then Throw New ArgumentNullException(NameOf(entity))
            Dim candidates As List(Of Point3d)
            Dim o1, o2 As Point3d
            Dim d1, d2 As Vector3d
            Dim isLine1 As Boolean = GetLine(Me, o1, d1)
            Dim isLine2 As Boolean = GetLine(entity, o2, d2)
            If isLine1 AndAlso isLine2 Then
                candidates = LineLine(o1, d1, o2, d2)
            ElseIf isLine1 AndAlso TypeOf entity Is CircularArc3d Then
                candidates = LineCircle(o1, d1, DirectCast(entity, CircularArc3d))
            ElseIf TypeOf Me Is CircularArc3d AndAlso isLine2 Then
                candidates = LineCircle(o2, d2, DirectCast(Me, CircularArc3d))
            Else
                Throw New NotSupportedException("Curve3d.IntersectWith: " & Me.GetType().Name & " with " & entity.GetType().Name)
            End If
            Dim result As New List(Of Point3d)
            For Each p As Point3d In candidates
                If Me.IsWithinBounds(p) AndAlso entity.IsWithinBounds(p) Then result.Add(p)
            Next
            If result.Count = 0 Then Return Nothing
            Return result.ToArray()
        End Function

        ' A line or a line segment as a point and a vector.
        Private Shared Function GetLine(curve As Curve3d, ByRef origin As Point3d, ByRef vector As Vector3d) As Boolean
            If TypeOf curve Is Line3d Then
                Dim line As Line3d = DirectCast(curve, Line3d)
                origin = line.BasePoint
                vector = line.Vector
                Return True
            ElseIf TypeOf curve Is LineSegment3d Then
                Dim segment As LineSegment3d = DirectCast(curve, LineSegment3d)
                origin = segment.StartPoint
                vector = segment.StartPoint.GetVectorTo(segment.EndPoint)
                Return True
            End If
            Return False
        End Function

        ' The point where two infinite lines meet: none when they are parallel or skew.
        Private Shared Function LineLine(o1 As Point3d, d1 As Vector3d, o2 As Point3d, d2 As Vector3d) As List(Of Point3d)
            Dim result As New List(Of Point3d)
            Dim n As Vector3d = d1.CrossProduct(d2)
            Dim nLength As Double = n.Length
            If nLength = 0.0 OrElse nLength <= GeometryTolerance.EqualVector * d1.Length * d2.Length Then Return result
            Dim w As Vector3d = o1.GetVectorTo(o2)
            ' Skew lines: the distance between them is |w·n| / |n|.
            If Math.Abs(w.DotProduct(n)) / nLength > GeometryTolerance.EqualPoint Then Return result
            Dim t As Double = w.CrossProduct(d2).DotProduct(n) / (nLength * nLength)
            result.Add(o1 + t * d1)
            Return result
        End Function

        ' The points where an infinite line meets the full circle of the arc.
        Private Shared Function LineCircle(origin As Point3d, vector As Vector3d, arc As CircularArc3d) As List(Of Point3d)
            Dim result As New List(Of Point3d)
            If vector.Length = 0.0 Then Return result
            Dim u As Vector3d = vector.GetNormal()
            Dim n As Vector3d = arc.Normal
            Dim c As Point3d = arc.Center
            Dim r As Double = arc.Radius
            Dim un As Double = u.DotProduct(n)
            If Math.Abs(un) <= GeometryTolerance.EqualVector Then
                ' The line is parallel to the circle's plane: it must lie in it.
                If Math.Abs(c.GetVectorTo(origin).DotProduct(n)) > GeometryTolerance.EqualPoint Then Return result
                Dim foot As Point3d = origin + origin.GetVectorTo(c).DotProduct(u) * u
                Dim h As Double = foot.DistanceTo(c)
                If h > r + GeometryTolerance.EqualPoint Then Return result
                If Math.Abs(h - r) <= GeometryTolerance.EqualPoint Then
                    result.Add(foot)
                Else
                    Dim k As Double = Math.Sqrt(r * r - h * h)
                    result.Add(foot - k * u)
                    result.Add(foot + k * u)
                End If
            Else
                ' The line crosses the plane at one point, which may be on the circle.
                Dim p As Point3d = origin + (origin.GetVectorTo(c).DotProduct(n) / un) * u
                If Math.Abs(p.DistanceTo(c) - r) <= GeometryTolerance.EqualPoint Then result.Add(p)
            End If
            Return result
        End Function

    End Class

    ''' <summary>A point on a 3D curve, as GetClosestPointTo returns it.</summary>
    Public Class PointOnCurve3d
        Inherits DisposableWrapper

        Private ReadOnly mPoint As Point3d

        Friend Sub New(point As Point3d)
            mPoint = point
        End Sub

        Public Function GetPoint() As Point3d
            Return mPoint
        End Function

    End Class

End Namespace
