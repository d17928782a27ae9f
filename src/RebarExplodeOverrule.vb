' Explodes a rebar polyline by calling DrawMe on its Rebar, or uses the standard explode when none
' is found; in the first case entitySet gets nothing. There is no Using block, so the Rebar is
' disposed by the explicit check after either branch.
Imports Autodesk.AutoCAD.DatabaseServices

Public Class RebarExplodeOverrule
  Inherits Autodesk.AutoCAD.DatabaseServices.TransformOverrule

  Public Overrides Sub Explode(entity As Autodesk.AutoCAD.DatabaseServices.Entity, entitySet As Autodesk.AutoCAD.DatabaseServices.DBObjectCollection)
    Dim pl As Polyline = entity

    Dim database As Database = HostApplicationServices.WorkingDatabase
    Dim currentRebar As Rebar = Rebar.GetRebar(database, pl)
    If currentRebar Is Nothing Then
      MyBase.Explode(entity, entitySet)
    Else
      currentRebar.DrawMe()
    End If
    If currentRebar IsNot Nothing Then
      currentRebar.Dispose()
    End If
  End Sub
End Class
