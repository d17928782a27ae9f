' Stand-in for AutoCAD: geometry types (AcGe) - the 4x4 transformation matrix.
Namespace Autodesk.AutoCAD.Geometry

    ''' <summary>
    ''' A 4x4 matrix acting on column vectors: a point p becomes M·(x, y, z, 1), so A * B applies
    ''' B first. Nothing (a default structure) is the zero matrix.
    ''' </summary>
    Public Structure Matrix3d

        ' Row-major: the entry (row, column) is mData(4 * row + column). Nothing stands for zeros.
        Private ReadOnly mData As Double()

        ''' <summary>From 16 values, row by row.</summary>
        Friend Sub New(data As Double())
            If data Is Nothing OrElse data.Length <> 16 Then Throw New ArgumentException("Matrix3d needs an array of 16 values.", NameOf(data))
            mData = CType(data.Clone(), Double())
        End Sub

        Default Public ReadOnly Property Item(row As Integer, column As Integer) As Double
            Get
                If row < 0 OrElse row > 3 Then Throw New ArgumentOutOfRangeException(NameOf(row))
                If column < 0 OrElse column > 3 Then Throw New ArgumentOutOfRangeException(NameOf(column))
                If mData Is Nothing Then Return 0.0
                Return mData(4 * row + column)
            End Get
        End Property

        Public Shared ReadOnly Property Identity As Matrix3d
            Get
                Return New Matrix3d(New Double() {1, 0, 0, 0,
                                                  0, 1, 0, 0,
                                                  0, 0, 1, 0,
                                                  0, 0, 0, 1})
            End Get
        End Property

        ''' <summary>Moves every point by vector.</summary>
        Public Shared Function Displacement(vector As Vector3d) As Matrix3d
            Return New Matrix3d(New Double() {1, 0, 0, vector.X,
                                              0, 1, 0, vector.Y,
                                              0, 0, 1, vector.Z,
                                              0, 0, 0, 1})
        End Function

        ''' <summary>Turns by angle about the axis through center (right-hand rule).</summary>
        Public Shared Function Rotation(angle As Double, axis As Vector3d, center As Point3d) As Matrix3d
            Dim k As Vector3d = axis.GetNormal()
            If k.Length = 0.0 Then Throw New ArgumentException("The rotation axis is the zero vector.", NameOf(axis))
            Dim c As Double = Math.Cos(angle)
            Dim s As Double = Math.Sin(angle)
            Dim t As Double = 1 - c
            Dim r00 As Double = c + k.X * k.X * t
            Dim r01 As Double = k.X * k.Y * t - k.Z * s
            Dim r02 As Double = k.X * k.Z * t + k.Y * s
            Dim r10 As Double = k.Y * k.X * t + k.Z * s
            Dim r11 As Double = c + k.Y * k.Y * t
            Dim r12 As Double = k.Y * k.Z * t - k.X * s
            Dim r20 As Double = k.Z * k.X * t - k.Y * s
            Dim r21 As Double = k.Z * k.Y * t + k.X * s
            Dim r22 As Double = c + k.Z * k.Z * t
            ' The centre stays where it is: translation = center - R·center.
            Dim tx As Double = center.X - (r00 * center.X + r01 * center.Y + r02 * center.Z)
            Dim ty As Double = center.Y - (r10 * center.X + r11 * center.Y + r12 * center.Z)
            Dim tz As Double = center.Z - (r20 * center.X + r21 * center.Y + r22 * center.Z)
            Return New Matrix3d(New Double() {r00, r01, r02, tx,
                                              r10, r11, r12, ty,
                                              r20, r21, r22, tz,
                                              0, 0, 0, 1})
        End Function

        ''' <summary>Scales by scaleAll about center, which stays where it is.</summary>
        Public Shared Function Scaling(scaleAll As Double, center As Point3d) As Matrix3d
            Dim k As Double = 1 - scaleAll
            Return New Matrix3d(New Double() {scaleAll, 0, 0, center.X * k,
                                              0, scaleAll, 0, center.Y * k,
                                              0, 0, scaleAll, center.Z * k,
                                              0, 0, 0, 1})
        End Function

        ''' <summary>
        ''' Maps the "from" coordinate system onto the "to" one: the point with coordinates
        ''' (a, b, c) in the from system (fromOrigin + a·fromXAxis + b·fromYAxis + c·fromZAxis)
        ''' goes to toOrigin + a·toXAxis + b·toYAxis + c·toZAxis.
        ''' </summary>
        Public Shared Function AlignCoordinateSystem(fromOrigin As Point3d, fromXAxis As Vector3d, fromYAxis As Vector3d, fromZAxis As Vector3d,
                                                     toOrigin As Point3d, toXAxis As Vector3d, toYAxis As Vector3d, toZAxis As Vector3d) As Matrix3d
            Return FromAxes(toOrigin, toXAxis, toYAxis, toZAxis) * FromAxes(fromOrigin, fromXAxis, fromYAxis, fromZAxis).Inverse()
        End Function

        ' The matrix whose columns are the three axes and the origin.
        Private Shared Function FromAxes(origin As Point3d, xAxis As Vector3d, yAxis As Vector3d, zAxis As Vector3d) As Matrix3d
            Return New Matrix3d(New Double() {xAxis.X, yAxis.X, zAxis.X, origin.X,
                                              xAxis.Y, yAxis.Y, zAxis.Y, origin.Y,
                                              xAxis.Z, yAxis.Z, zAxis.Z, origin.Z,
                                              0, 0, 0, 1})
        End Function

        ''' <summary>The inverse matrix; a singular matrix throws InvalidOperationException.</summary>
        Public Function Inverse() As Matrix3d
            ' Gauss-Jordan elimination with partial pivoting on [M | I].
            Dim a(3, 7) As Double
            For r As Integer = 0 To 3
                For c As Integer = 0 To 3
                    a(r, c) = Me(r, c)
                Next
                a(r, 4 + r) = 1.0
            Next
            For col As Integer = 0 To 3
                Dim pivot As Integer = col
                For r As Integer = col + 1 To 3
                    If Math.Abs(a(r, col)) > Math.Abs(a(pivot, col)) Then pivot = r
                Next
                If Math.Abs(a(pivot, col)) < 1.0E-300 Then Throw New InvalidOperationException("Matrix3d.Inverse: the matrix is singular.")
                If pivot <> col Then
                    For c As Integer = 0 To 7
                        Dim swap As Double = a(col, c)
                        a(col, c) = a(pivot, c)
                        a(pivot, c) = swap
                    Next
                End If
                Dim p As Double = a(col, col)
                For c As Integer = 0 To 7
                    a(col, c) /= p
                Next
                For r As Integer = 0 To 3
                    If r <> col AndAlso a(r, col) <> 0.0 Then
                        Dim f As Double = a(r, col)
                        For c As Integer = 0 To 7
                            a(r, c) -= f * a(col, c)
                        Next
                    End If
                Next
            Next
            Dim result(15) As Double
            For r As Integer = 0 To 3
                For c As Integer = 0 To 3
                    result(4 * r + c) = a(r, 4 + c)
                Next
            Next
            Return New Matrix3d(result)
        End Function

        ''' <summary>The product: (a * b) applied to a point applies b first, then a.</summary>
        Public Shared Operator *(a As Matrix3d, b As Matrix3d) As Matrix3d
            Dim result(15) As Double
            For r As Integer = 0 To 3
                For c As Integer = 0 To 3
                    Dim sum As Double = 0.0
                    For k As Integer = 0 To 3
                        sum += a(r, k) * b(k, c)
                    Next
                    result(4 * r + c) = sum
                Next
            Next
            Return New Matrix3d(result)
        End Operator

    End Structure

End Namespace
