' Draws a mark line as the entities of the Mark found in the working database, or as the plain
' line when there is none. The Mark is disposed once drawing ends, and returning True skips
' viewport-dependent drawing.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.GraphicsInterface

Public Class MarkDrawableOverrule
  Inherits DrawableOverrule

  Public Overrides Function WorldDraw(drawable As Drawable, wd As Autodesk.AutoCAD.GraphicsInterface.WorldDraw) As Boolean
    Dim database As Database = HostApplicationServices.WorkingDatabase
    Dim line As Line = drawable

    Using markItem As Mark = Mark.GetMark(database, line)
      If markItem Is Nothing Then
        Return MyBase.WorldDraw(drawable, wd)
      End If

      For Each ent As Entity In markItem.DBObjects
        If ent IsNot Nothing Then
          ent.WorldDraw(wd)
        End If
      Next
    End Using

    Return True
  End Function
End Class
