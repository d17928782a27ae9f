' Stand-in for AutoCAD: geometry types (AcGe) - the infinite 2D line.
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.Geometry

    ''' <summary>An infinite 2D line through a point along a vector.</summary>
    Public Class Line2d
        Inherits DisposableWrapper

        Private ReadOnly mPoint As Point2d
        Private ReadOnly mVector As Vector2d

        Public Sub New(point As Point2d, vector As Vector2d)
            mPoint = point
            mVector = vector
        End Sub

        Public Sub New(point1 As Point2d, point2 As Point2d)
            mPoint = point1
            mVector = point1.GetVectorTo(point2)
        End Sub

        ''' <summary>True when the point is within the default tolerance of the line.</summary>
        Public Function IsOn(point As Point2d) As Boolean
            Return GetClosestPointTo(point).Point.GetDistanceTo(point) <= GeometryTolerance.EqualPoint
        End Function

        ''' <summary>The point where the lines meet, or Nothing when they are parallel (or coincident).</summary>
        Public Function IntersectWith(entity As Line2d) As Point2d()
            If entity Is Nothing Then Throw New ArgumentNullException(NameOf(entity))
            Dim d1 As Vector2d = mVector
            Dim d2 As Vector2d = entity.mVector
            Dim cross As Double = d1.X * d2.Y - d1.Y * d2.X
            Dim lengths As Double = Math.Sqrt(d1.DotProduct(d1) * d2.DotProduct(d2))
            If cross = 0.0 OrElse Math.Abs(cross) <= GeometryTolerance.EqualVector * lengths Then Return Nothing
            Dim w As Vector2d = mPoint.GetVectorTo(entity.mPoint)
            Dim t As Double = (w.X * d2.Y - w.Y * d2.X) / cross
            Return New Point2d() {mPoint + t * d1}
        End Function

        ''' <summary>The foot of the perpendicular from the point (the base point for a zero vector).</summary>
        Public Function GetClosestPointTo(point As Point2d) As PointOnCurve2d
            Dim len2 As Double = mVector.DotProduct(mVector)
            If len2 = 0.0 Then Return New PointOnCurve2d(mPoint)
            Dim t As Double = mPoint.GetVectorTo(point).DotProduct(mVector) / len2
            Return New PointOnCurve2d(mPoint + t * mVector)
        End Function

    End Class

    ''' <summary>A point on a 2D curve, as GetClosestPointTo returns it.</summary>
    Public Class PointOnCurve2d
        Inherits DisposableWrapper

        Private ReadOnly mPoint As Point2d

        Friend Sub New(point As Point2d)
            mPoint = point
        End Sub

        Public ReadOnly Property Point As Point2d
            Get
                Return mPoint
            End Get
        End Property

    End Class

End Namespace
