' Stand-in for AutoCAD: geometry types (AcGe) - the infinite 3D line.
Namespace Autodesk.AutoCAD.Geometry

    ''' <summary>
    ''' An infinite line through a point along a vector. Its parameter t gives point + t·vector,
    ''' so the line through p1 and p2 has p1 at 0 and p2 at 1.
    ''' </summary>
    Public Class Line3d
        Inherits Curve3d

        Private ReadOnly mPoint As Point3d
        Private ReadOnly mVector As Vector3d

        Public Sub New(point As Point3d, vector As Vector3d)
            mPoint = point
            mVector = vector
        End Sub

        Public Sub New(point1 As Point3d, point2 As Point3d)
            mPoint = point1
            mVector = point1.GetVectorTo(point2)
        End Sub

        ''' <summary>The unit vector along the line.</summary>
        Public ReadOnly Property Direction As Vector3d
            Get
                Return mVector.GetNormal()
            End Get
        End Property

        ' The point and the vector given at construction.
        Friend ReadOnly Property BasePoint As Point3d
            Get
                Return mPoint
            End Get
        End Property

        Friend ReadOnly Property Vector As Vector3d
            Get
                Return mVector
            End Get
        End Property

        Public Overrides Function EvaluatePoint(parameter As Double) As Point3d
            Return mPoint + parameter * mVector
        End Function

        Public Overrides Function GetClosestPointTo(point As Point3d) As PointOnCurve3d
            Return New PointOnCurve3d(Project(point))
        End Function

        ''' <summary>True when the point is within the default tolerance of the line.</summary>
        Public Overrides Function IsOn(point As Point3d) As Boolean
            Return Project(point).IsEqualTo(point)
        End Function

        Friend Overrides Function IsWithinBounds(point As Point3d) As Boolean
            Return True
        End Function

        ' The foot of the perpendicular from the point (the base point for a zero vector).
        Private Function Project(point As Point3d) As Point3d
            Dim u As Vector3d = mVector.GetNormal()
            Return mPoint + mPoint.GetVectorTo(point).DotProduct(u) * u
        End Function

    End Class

End Namespace
