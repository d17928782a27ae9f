' Explodes a section-bar point by having its SecBar draw itself into the point's own database, in
' which case entitySet receives nothing. Points without a SecBar explode normally.
Imports Autodesk.AutoCAD.DatabaseServices

Public Class SecBarExplodeOverrule
  Inherits TransformOverrule

  Public Overrides Sub Explode(entity As Autodesk.AutoCAD.DatabaseServices.Entity, entitySet As Autodesk.AutoCAD.DatabaseServices.DBObjectCollection)

    Dim dbPoint As DBPoint = entity

    Using secBarItem As SecBar = DirectCast(SecBar.GetSecBar(entity.Database, dbPoint), SecBar)
      If secBarItem Is Nothing Then
        MyBase.Explode(entity, entitySet)
        Return
      End If
      secBarItem.DrawMe(entity.Database)
    End Using

  End Sub

End Class
