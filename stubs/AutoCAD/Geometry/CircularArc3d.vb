' Stand-in for AutoCAD: geometry types (AcGe) - the 3D circular arc.
Namespace Autodesk.AutoCAD.Geometry

    ''' <summary>
    ''' A circular arc: the points Center + Radius·(cos θ·ref + sin θ·(Normal × ref)) for θ from
    ''' StartAngle to EndAngle, so the angles run counter-clockwise about Normal from the reference
    ''' vector. The parameter of the arc is that angle.
    ''' </summary>
    Public Class CircularArc3d
        Inherits Curve3d

        Private ReadOnly mCenter As Point3d
        Private ReadOnly mNormal As Vector3d
        ' Unit, in the arc's plane.
        Private ReadOnly mReferenceVector As Vector3d
        Private ReadOnly mRadius As Double
        Private ReadOnly mStartAngle As Double
        Private ReadOnly mEndAngle As Double

        ''' <summary>
        ''' The arc about center in the plane normal to normal; referenceVector (projected on
        ''' that plane) is the direction of angle 0.
        ''' </summary>
        Public Sub New(center As Point3d, normal As Vector3d, referenceVector As Vector3d, radius As Double, startAngle As Double, endAngle As Double)
            If normal.IsZeroLength() Then Throw New ArgumentException("The normal is the zero vector.", NameOf(normal))
            mCenter = center
            mNormal = normal.GetNormal()
            Dim inPlane As Vector3d = referenceVector - referenceVector.DotProduct(mNormal) * mNormal
            If inPlane.IsZeroLength() Then Throw New ArgumentException("The reference vector is zero or parallel to the normal.", NameOf(referenceVector))
            mReferenceVector = inPlane.GetNormal()
            mRadius = radius
            mStartAngle = startAngle
            mEndAngle = endAngle
        End Sub

        ''' <summary>
        ''' The arc that starts at point1, passes through point2 and ends at point3. The normal is
        ''' chosen so that this run is counter-clockwise about it (+Z for a counter-clockwise arc
        ''' in the XY plane, -Z for a clockwise one); the reference vector is Center→point1, so
        ''' StartAngle is 0 and EndAngle is the sweep. Collinear points throw ArgumentException.
        ''' </summary>
        Public Sub New(point1 As Point3d, point2 As Point3d, point3 As Point3d)
            Dim a As Vector3d = point3.GetVectorTo(point1)
            Dim b As Vector3d = point3.GetVectorTo(point2)
            Dim axb As Vector3d = a.CrossProduct(b)
            If axb.Length <= GeometryTolerance.EqualVector * a.Length * b.Length OrElse axb.Length = 0.0 Then
                Throw New ArgumentException("CircularArc3d: the three points are collinear or coincident.")
            End If
            ' The circumcentre of the triangle.
            Dim toCenter As Vector3d = (a.DotProduct(a) * b - b.DotProduct(b) * a).CrossProduct(axb) / (2 * axb.DotProduct(axb))
            mCenter = point3 + toCenter
            ' (point2 - point1) × (point3 - point1) points along the normal about which
            ' point1, point2, point3 follow each other counter-clockwise; it equals a × b.
            mNormal = axb.GetNormal()
            Dim startVector As Vector3d = mCenter.GetVectorTo(point1)
            mRadius = startVector.Length
            mReferenceVector = startVector.GetNormal()
            mStartAngle = 0.0
            mEndAngle = startVector.GetAngleTo(mCenter.GetVectorTo(point3), mNormal)
        End Sub

        Public ReadOnly Property Center As Point3d
            Get
                Return mCenter
            End Get
        End Property

        ''' <summary>The unit normal.</summary>
        Public ReadOnly Property Normal As Vector3d
            Get
                Return mNormal
            End Get
        End Property

        Public ReadOnly Property Radius As Double
            Get
                Return mRadius
            End Get
        End Property

        Public ReadOnly Property StartAngle As Double
            Get
                Return mStartAngle
            End Get
        End Property

        Public ReadOnly Property EndAngle As Double
            Get
                Return mEndAngle
            End Get
        End Property

        Public ReadOnly Property StartPoint As Point3d
            Get
                Return EvaluatePoint(mStartAngle)
            End Get
        End Property

        Public ReadOnly Property EndPoint As Point3d
            Get
                Return EvaluatePoint(mEndAngle)
            End Get
        End Property

        ''' <summary>The length between two parameters (angles): Radius · |to - from|.</summary>
        Public Function GetLength(fromParameter As Double, toParameter As Double, tolerance As Double) As Double
            Return mRadius * Math.Abs(toParameter - fromParameter)
        End Function

        ''' <summary>
        ''' The tangent line at the point of the circle nearest to the given point. Its Direction
        ''' (unit) points AGAINST the arc's parameter direction, i.e. radial × Normal: Section.vb
        ''' (TangenteInitial/TangenteFinal) negates it to get the running direction of a bar, and
        ''' Rebar.BuildMe (NodeInput) only accepts a node after an arc when it lies ahead along
        ''' that running direction. See DESIGN.md, "Geometry".
        ''' </summary>
        Public Function GetTangent(point As Point3d) As Line3d
            Dim radial As Vector3d = RadialDirection(point)
            Return New Line3d(mCenter + mRadius * radial, radial.CrossProduct(mNormal))
        End Function

        ''' <summary>The point at the angle parameter.</summary>
        Public Overrides Function EvaluatePoint(parameter As Double) As Point3d
            Dim side As Vector3d = mNormal.CrossProduct(mReferenceVector)
            Return mCenter + (mRadius * Math.Cos(parameter)) * mReferenceVector + (mRadius * Math.Sin(parameter)) * side
        End Function

        Public Overrides Function GetClosestPointTo(point As Point3d) As PointOnCurve3d
            Dim onCircle As Point3d = mCenter + mRadius * RadialDirection(point)
            If IsWithinBounds(onCircle) Then Return New PointOnCurve3d(onCircle)
            Dim s As Point3d = StartPoint
            Dim e As Point3d = EndPoint
            If point.DistanceTo(s) <= point.DistanceTo(e) Then Return New PointOnCurve3d(s)
            Return New PointOnCurve3d(e)
        End Function

        ''' <summary>True when the point is on the arc (plane, radius and angle range) within the default tolerance.</summary>
        Public Overrides Function IsOn(point As Point3d) As Boolean
            Dim v As Vector3d = mCenter.GetVectorTo(point)
            If Math.Abs(v.DotProduct(mNormal)) > GeometryTolerance.EqualPoint Then Return False
            Dim inPlane As Vector3d = v - v.DotProduct(mNormal) * mNormal
            If Math.Abs(inPlane.Length - mRadius) > GeometryTolerance.EqualPoint Then Return False
            Return IsWithinBounds(point)
        End Function

        Friend Overrides Function IsWithinBounds(point As Point3d) As Boolean
            Dim sweep As Double = mEndAngle - mStartAngle
            If sweep >= 2 * Math.PI Then Return True
            Dim angleTolerance As Double = 0.0
            If mRadius > 0.0 Then angleTolerance = GeometryTolerance.EqualPoint / mRadius
            ' The angle of the point counted from the start, in [0, 2π).
            Dim fromStart As Double = AngleOf(point) - mStartAngle
            fromStart -= 2 * Math.PI * Math.Floor(fromStart / (2 * Math.PI))
            Return fromStart <= sweep + angleTolerance OrElse fromStart >= 2 * Math.PI - angleTolerance
        End Function

        ' The angle of the point about Normal from the reference vector, in [0, 2π).
        Private Function AngleOf(point As Point3d) As Double
            Return mReferenceVector.GetAngleTo(RadialDirection(point), mNormal)
        End Function

        ' The unit vector from the centre towards the point, in the arc's plane (the start
        ' direction for the centre itself).
        Private Function RadialDirection(point As Point3d) As Vector3d
            Dim v As Vector3d = mCenter.GetVectorTo(point)
            Dim inPlane As Vector3d = v - v.DotProduct(mNormal) * mNormal
            If inPlane.IsZeroLength() Then Return mReferenceVector.RotateBy(mStartAngle, mNormal)
            Return inPlane.GetNormal()
        End Function

    End Class

End Namespace
