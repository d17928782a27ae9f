' Stand-in for AutoCAD: geometry types (AcGe) - the bounded 3D line segment.
Namespace Autodesk.AutoCAD.Geometry

    ''' <summary>
    ''' A line segment from StartPoint to EndPoint. Its parameter runs from 0 at the start to 1
    ''' at the end. RotateBy changes the segment itself.
    ''' </summary>
    Public Class LineSegment3d
        Inherits Curve3d

        Private mStartPoint As Point3d
        Private mEndPoint As Point3d

        ''' <summary>From point to point + vector.</summary>
        Public Sub New(point As Point3d, vector As Vector3d)
            mStartPoint = point
            mEndPoint = point + vector
        End Sub

        Public Sub New(point1 As Point3d, point2 As Point3d)
            mStartPoint = point1
            mEndPoint = point2
        End Sub

        Public ReadOnly Property StartPoint As Point3d
            Get
                Return mStartPoint
            End Get
        End Property

        Public ReadOnly Property EndPoint As Point3d
            Get
                Return mEndPoint
            End Get
        End Property

        Public ReadOnly Property MidPoint As Point3d
            Get
                Return mStartPoint + 0.5 * mStartPoint.GetVectorTo(mEndPoint)
            End Get
        End Property

        Public ReadOnly Property Length As Double
            Get
                Return mStartPoint.DistanceTo(mEndPoint)
            End Get
        End Property

        ''' <summary>Turns this segment by angle about the axis through wrtPoint, and returns it.</summary>
        Public Function RotateBy(angle As Double, vector As Vector3d, wrtPoint As Point3d) As Entity3d
            Dim rotation As Matrix3d = Matrix3d.Rotation(angle, vector, wrtPoint)
            mStartPoint = mStartPoint.TransformBy(rotation)
            mEndPoint = mEndPoint.TransformBy(rotation)
            Return Me
        End Function

        Public Overrides Function EvaluatePoint(parameter As Double) As Point3d
            Return mStartPoint + parameter * mStartPoint.GetVectorTo(mEndPoint)
        End Function

        Public Overrides Function GetClosestPointTo(point As Point3d) As PointOnCurve3d
            Return New PointOnCurve3d(EvaluatePoint(ClampedParameter(point)))
        End Function

        ''' <summary>True when the point is within the default tolerance of the segment.</summary>
        Public Overrides Function IsOn(point As Point3d) As Boolean
            Return EvaluatePoint(ClampedParameter(point)).IsEqualTo(point)
        End Function

        Friend Overrides Function IsWithinBounds(point As Point3d) As Boolean
            Dim v As Vector3d = mStartPoint.GetVectorTo(mEndPoint)
            Dim len As Double = v.Length
            If len = 0.0 Then Return point.IsEqualTo(mStartPoint)
            Dim along As Double = mStartPoint.GetVectorTo(point).DotProduct(v) / len
            Return along >= -GeometryTolerance.EqualPoint AndAlso along <= len + GeometryTolerance.EqualPoint
        End Function

        ' The parameter of the nearest point, kept within [0, 1].
        Private Function ClampedParameter(point As Point3d) As Double
            Dim v As Vector3d = mStartPoint.GetVectorTo(mEndPoint)
            Dim len2 As Double = v.DotProduct(v)
            If len2 = 0.0 Then Return 0.0
            Dim t As Double = mStartPoint.GetVectorTo(point).DotProduct(v) / len2
            Return Math.Max(0.0, Math.Min(1.0, t))
        End Function

    End Class

End Namespace
