' Stand-in for AutoCAD: geometry types (AcGe) - scale factors along X, Y and Z.
Namespace Autodesk.AutoCAD.Geometry

    ''' <summary>Scale factors along X, Y and Z.</summary>
    Public Structure Scale3d

        Private ReadOnly mX As Double
        Private ReadOnly mY As Double
        Private ReadOnly mZ As Double

        Public Sub New(factorX As Double, factorY As Double, factorZ As Double)
            mX = factorX
            mY = factorY
            mZ = factorZ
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

    End Structure

End Namespace
