' Stand-in for AutoCAD: geometry types (AcGe) - the 2D vector.
Namespace Autodesk.AutoCAD.Geometry

    ''' <summary>A 2D vector. Nothing (a default structure) is the zero vector.</summary>
    Public Structure Vector2d

        Private ReadOnly mX As Double
        Private ReadOnly mY As Double

        Public Sub New(x As Double, y As Double)
            mX = x
            mY = y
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

        Public Shared ReadOnly Property XAxis As Vector2d
            Get
                Return New Vector2d(1, 0)
            End Get
        End Property

        Public Shared ReadOnly Property YAxis As Vector2d
            Get
                Return New Vector2d(0, 1)
            End Get
        End Property

        Public Function DotProduct(vector As Vector2d) As Double
            Return mX * vector.X + mY * vector.Y
        End Function

        ''' <summary>The unit vector of the same direction; the zero vector stays zero.</summary>
        Public Function GetNormal() As Vector2d
            Dim len As Double = Math.Sqrt(mX * mX + mY * mY)
            If len = 0.0 Then Return Me
            Return New Vector2d(mX / len, mY / len)
        End Function

        ''' <summary>The unit vector turned +90° (counter-clockwise); the zero vector stays zero.</summary>
        Public Function GetPerpendicularVector() As Vector2d
            Return New Vector2d(-mY, mX).GetNormal()
        End Function

        Public Shared Operator *(factor As Double, vector As Vector2d) As Vector2d
            Return New Vector2d(factor * vector.X, factor * vector.Y)
        End Operator

    End Structure

End Namespace
