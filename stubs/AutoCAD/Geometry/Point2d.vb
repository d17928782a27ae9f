' Stand-in for AutoCAD: geometry types (AcGe) - the 2D point.
Namespace Autodesk.AutoCAD.Geometry

    ''' <summary>A 2D point. Nothing (a default structure) is the origin.</summary>
    Public Structure Point2d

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

        Public Shared ReadOnly Property Origin As Point2d
            Get
                Return New Point2d(0, 0)
            End Get
        End Property

        Public Function GetVectorTo(point As Point2d) As Vector2d
            Return New Vector2d(point.X - mX, point.Y - mY)
        End Function

        Public Function GetDistanceTo(point As Point2d) As Double
            Dim v As Vector2d = GetVectorTo(point)
            Return Math.Sqrt(v.DotProduct(v))
        End Function

        ''' <summary>The mirror image of this point across the (infinite) line.</summary>
        Public Function Mirror(line As Line2d) As Point2d
            Dim foot As Point2d = line.GetClosestPointTo(Me).Point
            Return New Point2d(2 * foot.X - mX, 2 * foot.Y - mY)
        End Function

        Public Shared Operator +(p As Point2d, v As Vector2d) As Point2d
            Return New Point2d(p.X + v.X, p.Y + v.Y)
        End Operator

        Public Shared Operator -(p As Point2d, v As Vector2d) As Point2d
            Return New Point2d(p.X - v.X, p.Y - v.Y)
        End Operator

    End Structure

End Namespace
