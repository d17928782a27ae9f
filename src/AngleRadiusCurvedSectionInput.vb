' Holds a signed angle and a radius as one Input subtype; the constructor sets both once and two
' read-only properties return them.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Public Class AngleRadiusCurvedSectionInput
    Inherits Input

    Private mSignedAngolo As Double
    Public ReadOnly Property SignedAngle() As Double
        Get
            Return mSignedAngolo
        End Get
    End Property

    Private mRaggio As Double
    Public ReadOnly Property Raggio() As Double
        Get
            Return mRaggio
        End Get
    End Property

    ''' <summary>
    ''' Both values are stored unchecked, so a zero or negative radius and an angle of any sign are
    ''' kept exactly as given.
    ''' </summary>
    Public Sub New(ByVal signedAngle As Double, ByVal radius As Double)
        mSignedAngolo = signedAngle
        mRaggio = radius
    End Sub

End Class
