' Explodes a call line by having its MarkCall draw itself into the line's database, with False as
' the second argument. In that case entitySet gets nothing from this method; lines without a
' MarkCall explode normally.
Imports Autodesk.AutoCAD.DatabaseServices

Public Class CallExplodeOverrule
  Inherits Autodesk.AutoCAD.DatabaseServices.TransformOverrule

  Public Overrides Sub Explode(entity As Autodesk.AutoCAD.DatabaseServices.Entity, entitySet As Autodesk.AutoCAD.DatabaseServices.DBObjectCollection)
    Dim callLine As Line = entity

    Using callItem As MarkCall = MarkCall.GetCall(entity.Database, callLine)
      If callItem Is Nothing Then
        MyBase.Explode(entity, entitySet)
        Return
      End If
      callItem.DrawMe(entity.Database, False)
    End Using
  End Sub

End Class
