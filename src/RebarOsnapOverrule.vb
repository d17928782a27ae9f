' Object-snap overrule for rebar polylines. Both overloads, the second of which also takes an
' insertion matrix, pass every argument unchanged to the base class, so snap points are exactly
' those of the underlying polyline. It only takes effect after RegisterRebarOsnapOverrule has run,
' since RegisterAllOverrules skips it.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Public Class RebarOsnapOverrule
  Inherits OsnapOverrule

  Public Overrides Sub GetObjectSnapPoints(entity As Entity, snapMode As ObjectSnapModes, gsSelectionMark As IntPtr, pickPoint As Point3d, lastPoint As Point3d, viewTransform As Matrix3d,
                                           snapPoints As Point3dCollection, geometryIds As IntegerCollection)
    Dim database As Database = HostApplicationServices.WorkingDatabase
    Dim polyLine As Polyline = entity
    MyBase.GetObjectSnapPoints(entity, snapMode, gsSelectionMark, pickPoint, lastPoint, viewTransform, snapPoints, geometryIds)

  End Sub

  Public Overrides Sub GetObjectSnapPoints(entity As Entity, snapMode As ObjectSnapModes, gsSelectionMark As IntPtr, pickPoint As Point3d, lastPoint As Point3d, viewTransform As Matrix3d,
                                           snapPoints As Point3dCollection, geometryIds As IntegerCollection, insertionMat As Matrix3d)
    Dim database As Database = HostApplicationServices.WorkingDatabase
    Dim polyLine As Polyline = entity
    MyBase.GetObjectSnapPoints(entity, snapMode, gsSelectionMark, pickPoint, lastPoint, viewTransform, snapPoints, geometryIds, insertionMat)

  End Sub

End Class
