' Stand-in for AutoCAD: geometry types (AcGe) - the 3D point.
Namespace Autodesk.AutoCAD.Geometry

    ''' <summary>A 3D point. Nothing (a default structure) is the origin.</summary>
    Public Structure Point3d

        Private ReadOnly mX As Double
        Private ReadOnly mY As Double
        Private ReadOnly mZ As Double

        Public Sub New(x As Double, y As Double, z As Double)
            mX = x
            mY = y
            mZ = z
        End Sub

        ''' <summary>From an array of three values x, y, z.</summary>
        Public Sub New(xyz As Double())
            If xyz Is Nothing OrElse xyz.Length <> 3 Then Throw New ArgumentException("Point3d needs an array of 3 values.", NameOf(xyz))
            mX = xyz(0)
            mY = xyz(1)
            mZ = xyz(2)
        End Sub

        Public ReadOnly Property X As Double
            Get
                Return mX
            End Get
        End Property

        Public ReadOnly Property Y As Double
            Get
                Return mY
            End Get
        End Property

        Public ReadOnly Property Z As Double
            Get
                Return mZ
            End Get
        End Property

        Public Shared ReadOnly Property Origin As Point3d
            Get
                Return New Point3d(0, 0, 0)
            End Get
        End Property

        Public Function Add(value As Vector3d) As Point3d
            Return New Point3d(mX + value.X, mY + value.Y, mZ + value.Z)
        End Function

        Public Function GetVectorTo(point As Point3d) As Vector3d
            Return New Vector3d(point.X - mX, point.Y - mY, point.Z - mZ)
        End Function

        Public Function DistanceTo(point As Point3d) As Double
            Return GetVectorTo(point).Length
        End Function

        ''' <summary>True when the points are no more than the default tolerance (1e-10) apart.</summary>
        Public Function IsEqualTo(a As Point3d) As Boolean
            Return DistanceTo(a) <= GeometryTolerance.EqualPoint
        End Function

        ''' <summary>{x, y, z}.</summary>
        Public Function ToArray() As Double()
            Return New Double() {mX, mY, mZ}
        End Function

        ''' <summary>The point transformed by the matrix (translation included).</summary>
        Public Function TransformBy(leftSide As Matrix3d) As Point3d
            Dim px As Double = leftSide(0, 0) * mX + leftSide(0, 1) * mY + leftSide(0, 2) * mZ + leftSide(0, 3)
            Dim py As Double = leftSide(1, 0) * mX + leftSide(1, 1) * mY + leftSide(1, 2) * mZ + leftSide(1, 3)
            Dim pz As Double = leftSide(2, 0) * mX + leftSide(2, 1) * mY + leftSide(2, 2) * mZ + leftSide(2, 3)
            Dim w As Double = leftSide(3, 0) * mX + leftSide(3, 1) * mY + leftSide(3, 2) * mZ + leftSide(3, 3)
            If w <> 0.0 AndAlso w <> 1.0 Then Return New Point3d(px / w, py / w, pz / w)
            Return New Point3d(px, py, pz)
        End Function

        Public Shared Operator +(p As Point3d, v As Vector3d) As Point3d
            Return p.Add(v)
        End Operator

        Public Shared Operator -(p As Point3d, v As Vector3d) As Point3d
            Return New Point3d(p.X - v.X, p.Y - v.Y, p.Z - v.Z)
        End Operator

        ''' <summary>The vector from p2 to p1.</summary>
        Public Shared Operator -(p1 As Point3d, p2 As Point3d) As Vector3d
            Return p2.GetVectorTo(p1)
        End Operator

        ''' <summary>
        ''' Equal within the default tolerance (IsEqualTo), so `p = Nothing` is True at the origin.
        ''' Equals, by contrast, compares the coordinates exactly (it agrees with GetHashCode).
        ''' </summary>
        Public Shared Operator =(a As Point3d, b As Point3d) As Boolean
            Return a.IsEqualTo(b)
        End Operator

        Public Shared Operator <>(a As Point3d, b As Point3d) As Boolean
            Return Not a.IsEqualTo(b)
        End Operator

        Public Overrides Function Equals(obj As Object) As Boolean
            If Not TypeOf obj Is Point3d Then Return False
            Dim other As Point3d = DirectCast(obj, Point3d)
            Return mX = other.X AndAlso mY = other.Y AndAlso mZ = other.Z
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' Adding 0.0 turns -0.0 into 0.0, which Equals treats as the same value.
            Return Tuple.Create(mX + 0.0, mY + 0.0, mZ + 0.0).GetHashCode()
        End Function

    End Structure

End Namespace
