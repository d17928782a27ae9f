' Holds one Point3d that the constructor sets and a read-only property returns; it has the same
' shape as NodeInput but is a separate Input subtype.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Public Class SingleNodeCurvedSectionInput
    Inherits Input

    Private mPoint As Point3d
    Public ReadOnly Property Point() As Point3d
        Get
            Return mPoint
        End Get
    End Property

    Public Sub New(ByVal Point As Point3d)
        Me.mPoint = Point
    End Sub

End Class
