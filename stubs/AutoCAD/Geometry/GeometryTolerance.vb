' Stand-in for AutoCAD: geometry types (AcGe) - the default tolerance used by the geometry classes.
Namespace Autodesk.AutoCAD.Geometry

    ''' <summary>
    ''' The default tolerance of the geometry classes: two points (or vectors) are equal when they
    ''' are no more than EqualPoint apart, as with AutoCAD's default tolerance.
    ''' </summary>
    Friend NotInheritable Class GeometryTolerance

        Friend Const EqualPoint As Double = 0.0000000001

        Friend Const EqualVector As Double = 0.0000000001

        Private Sub New()
        End Sub

    End Class

End Namespace
