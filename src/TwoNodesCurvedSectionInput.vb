' Holds an ordered pair of Point3d values as an Input subtype; the constructor fixes them and they
' are read back as Point1 and Point2.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Public Class TwoNodesCurvedSectionInput
    Inherits Input

    Private mPoint1 As Point3d
    Private mPoint2 As Point3d

    Public ReadOnly Property Point1() As Point3d
        Get
            Return mPoint1
        End Get
    End Property

    Public ReadOnly Property Point2() As Point3d
        Get
            Return mPoint2
        End Get
    End Property

    ''' <summary>
    ''' The points keep the argument order and are stored unchecked, so two equal points are
    ''' accepted.
    ''' </summary>
    Public Sub New(ByVal Point1 As Point3d, ByVal Point2 As Point3d)
        Me.mPoint1 = Point1
        Me.mPoint2 = Point2
    End Sub

End Class
