' Stand-in for AutoCAD: geometry types (AcGe) - the 2D circular arc.
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.Geometry

    ''' <summary>
    ''' A 2D circular arc. The plug-in reads only Center and Radius.
    ''' </summary>
    Public Class CircularArc2d
        Inherits DisposableWrapper

        Private ReadOnly mCenter As Point2d
        Private ReadOnly mRadius As Double

        Public Sub New(center As Point2d, radius As Double, startAngle As Double, endAngle As Double, referenceVector As Vector2d, isClockWise As Boolean)
            mCenter = center
            mRadius = radius
        End Sub

        ''' <summary>
        ''' The arc from point1 through point2 to point3, on the circle through the three points.
        ''' Collinear points throw ArgumentException.
        ''' </summary>
        Public Sub New(point1 As Point2d, point2 As Point2d, point3 As Point2d)
            Dim b As Vector2d = point1.GetVectorTo(point2)
            Dim c As Vector2d = point1.GetVectorTo(point3)
            Dim d As Double = 2 * (b.X * c.Y - b.Y * c.X)
            Dim bb As Double = b.DotProduct(b)
            Dim cc As Double = c.DotProduct(c)
            If d = 0.0 OrElse Math.Abs(d) <= 2 * GeometryTolerance.EqualVector * Math.Sqrt(bb * cc) Then
                Throw New ArgumentException("CircularArc2d: the three points are collinear or coincident.")
            End If
            ' The circumcentre, relative to point1.
            Dim ux As Double = (c.Y * bb - b.Y * cc) / d
            Dim uy As Double = (b.X * cc - c.X * bb) / d
            mCenter = point1 + New Vector2d(ux, uy)
            mRadius = Math.Sqrt(ux * ux + uy * uy)
        End Sub

        Public ReadOnly Property Center As Point2d
            Get
                Return mCenter
            End Get
        End Property

        Public ReadOnly Property Radius As Double
            Get
                Return mRadius
            End Get
        End Property

    End Class

End Namespace
