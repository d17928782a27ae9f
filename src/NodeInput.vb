' Wraps a single Point3d as an Input subtype; the constructor fixes it and a read-only property
' returns it.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Public Class NodeInput
    Inherits Input
    Private mPoint As Point3d
    Public ReadOnly Property Point() As Point3d
        Get
            Return mPoint
        End Get
    End Property

    Public Sub New(ByVal PointIn As Point3d)
        mPoint = PointIn
    End Sub
End Class
