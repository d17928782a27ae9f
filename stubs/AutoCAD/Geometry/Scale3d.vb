' Stand-in for AutoCAD: geometry types (AcGe) - scale factors along X, Y and Z.
Namespace Autodesk.AutoCAD.Geometry

    ''' <summary>Scale factors along X, Y and Z.</summary>
    Public Structure Scale3d

        Private ReadOnly mX As Double

        Public Sub New(factorX As Double, factorY As Double, factorZ As Double)
            mX = factorX
        End Sub

        Public ReadOnly Property X As Double
            Get
                Return mX
            End Get
        End Property

    End Structure

End Namespace
