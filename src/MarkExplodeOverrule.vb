' Explodes a mark line by calling DrawMe on the Mark found in the working database, leaving
' entitySet untouched. Lines without a Mark fall back to the standard explode. The Mark is
' disposed after DrawMe returns.
Imports Autodesk.AutoCAD.DatabaseServices

Public Class MarkExplodeOverrule
  Inherits Autodesk.AutoCAD.DatabaseServices.TransformOverrule

  Public Overrides Sub Explode(entity As Autodesk.AutoCAD.DatabaseServices.Entity, entitySet As Autodesk.AutoCAD.DatabaseServices.DBObjectCollection)

    Dim database As Database = HostApplicationServices.WorkingDatabase
    Dim line As Line = entity

    Using markItem As Mark = Mark.GetMark(database, line)
      If markItem Is Nothing Then
        MyBase.Explode(entity, entitySet)
        Return
      End If
      markItem.DrawMe()
    End Using
  End Sub

End Class
