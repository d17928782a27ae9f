' Stand-in for AutoCAD: geometry types (AcGe) - the 3D vector.
Namespace Autodesk.AutoCAD.Geometry

    ''' <summary>A 3D vector. Nothing (a default structure) is the zero vector.</summary>
    Public Structure Vector3d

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
            If xyz Is Nothing OrElse xyz.Length <> 3 Then Throw New ArgumentException("Vector3d needs an array of 3 values.", NameOf(xyz))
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

        Public Shared ReadOnly Property XAxis As Vector3d
            Get
                Return New Vector3d(1, 0, 0)
            End Get
        End Property

        Public Shared ReadOnly Property YAxis As Vector3d
            Get
                Return New Vector3d(0, 1, 0)
            End Get
        End Property

        Public Shared ReadOnly Property ZAxis As Vector3d
            Get
                Return New Vector3d(0, 0, 1)
            End Get
        End Property

        Public ReadOnly Property Length As Double
            Get
                Return Math.Sqrt(mX * mX + mY * mY + mZ * mZ)
            End Get
        End Property

        ''' <summary>True when the length is within the default tolerance of zero.</summary>
        Public Function IsZeroLength() As Boolean
            Return Length <= GeometryTolerance.EqualVector
        End Function

        Public Function DotProduct(vector As Vector3d) As Double
            Return mX * vector.X + mY * vector.Y + mZ * vector.Z
        End Function

        Public Function CrossProduct(vector As Vector3d) As Vector3d
            Return New Vector3d(mY * vector.Z - mZ * vector.Y,
                                mZ * vector.X - mX * vector.Z,
                                mX * vector.Y - mY * vector.X)
        End Function

        Public Function MultiplyBy(value As Double) As Vector3d
            Return New Vector3d(mX * value, mY * value, mZ * value)
        End Function

        Public Function DivideBy(value As Double) As Vector3d
            Return New Vector3d(mX / value, mY / value, mZ / value)
        End Function

        ''' <summary>The unit vector of the same direction; the zero vector stays zero.</summary>
        Public Function GetNormal() As Vector3d
            Dim len As Double = Length
            If len = 0.0 Then Return Me
            Return DivideBy(len)
        End Function

        ''' <summary>
        ''' A unit vector perpendicular to this one: Z × this, normalised. For a vector in the XY
        ''' plane that is the vector turned +90° (counter-clockwise) about Z. A vector along Z
        ''' gets the X axis; the zero vector gets the zero vector.
        ''' </summary>
        Public Function GetPerpendicularVector() As Vector3d
            Dim len As Double = Length
            If len = 0.0 Then Return New Vector3d()
            Dim turned As New Vector3d(-mY, mX, 0)
            If turned.Length <= GeometryTolerance.EqualVector * len Then Return XAxis
            Return turned.GetNormal()
        End Function

        ''' <summary>The angle between the two vectors, in [0, π].</summary>
        Public Function GetAngleTo(vector As Vector3d) As Double
            Return Math.Atan2(CrossProduct(vector).Length, DotProduct(vector))
        End Function

        ''' <summary>
        ''' The angle from this vector to the given one, in [0, 2π), counter-clockwise about
        ''' referenceVector (right-hand rule): the angle in [0, π], replaced by 2π minus it when
        ''' this × vector points against referenceVector.
        ''' </summary>
        Public Function GetAngleTo(vector As Vector3d, referenceVector As Vector3d) As Double
            Dim angle As Double = GetAngleTo(vector)
            If CrossProduct(vector).DotProduct(referenceVector) < 0.0 Then angle = 2 * Math.PI - angle
            If angle >= 2 * Math.PI Then angle = 0.0
            Return angle
        End Function

        ''' <summary>A copy turned by angle about axis (right-hand rule). This vector is unchanged.</summary>
        Public Function RotateBy(angle As Double, axis As Vector3d) As Vector3d
            Dim k As Vector3d = axis.GetNormal()
            If k.Length = 0.0 Then Return Me
            Dim c As Double = Math.Cos(angle)
            Dim s As Double = Math.Sin(angle)
            Return MultiplyBy(c) + k.CrossProduct(Me).MultiplyBy(s) + k.MultiplyBy(k.DotProduct(Me) * (1 - c))
        End Function

        ''' <summary>The vector transformed by the matrix; the translation part does not apply.</summary>
        Public Function TransformBy(leftSide As Matrix3d) As Vector3d
            Return New Vector3d(leftSide(0, 0) * mX + leftSide(0, 1) * mY + leftSide(0, 2) * mZ,
                                leftSide(1, 0) * mX + leftSide(1, 1) * mY + leftSide(1, 2) * mZ,
                                leftSide(2, 0) * mX + leftSide(2, 1) * mY + leftSide(2, 2) * mZ)
        End Function

        Public Shared Operator +(a As Vector3d, b As Vector3d) As Vector3d
            Return New Vector3d(a.X + b.X, a.Y + b.Y, a.Z + b.Z)
        End Operator

        Public Shared Operator -(a As Vector3d, b As Vector3d) As Vector3d
            Return New Vector3d(a.X - b.X, a.Y - b.Y, a.Z - b.Z)
        End Operator

        Public Shared Operator -(vector As Vector3d) As Vector3d
            Return New Vector3d(-vector.X, -vector.Y, -vector.Z)
        End Operator

        Public Shared Operator *(factor As Double, vector As Vector3d) As Vector3d
            Return vector.MultiplyBy(factor)
        End Operator

        Public Shared Operator *(vector As Vector3d, factor As Double) As Vector3d
            Return vector.MultiplyBy(factor)
        End Operator

        Public Shared Operator /(vector As Vector3d, value As Double) As Vector3d
            Return vector.DivideBy(value)
        End Operator

        ''' <summary>
        ''' Equal within the default tolerance, so `v = Nothing` is True for the zero vector.
        ''' Equals, by contrast, compares the components exactly (it agrees with GetHashCode).
        ''' </summary>
        Public Shared Operator =(a As Vector3d, b As Vector3d) As Boolean
            Return (a - b).Length <= GeometryTolerance.EqualVector
        End Operator

        Public Shared Operator <>(a As Vector3d, b As Vector3d) As Boolean
            Return Not a = b
        End Operator

        Public Overrides Function Equals(obj As Object) As Boolean
            If Not TypeOf obj Is Vector3d Then Return False
            Dim other As Vector3d = DirectCast(obj, Vector3d)
            Return mX = other.X AndAlso mY = other.Y AndAlso mZ = other.Z
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' Adding 0.0 turns -0.0 into 0.0, which Equals treats as the same value.
            Return Tuple.Create(mX + 0.0, mY + 0.0, mZ + 0.0).GetHashCode()
        End Function

    End Structure

End Namespace
