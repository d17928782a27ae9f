' Draws a single section bar, stored as a tagged DBPoint, as the entities of its SecBar, and draws
' the plain point when none is found. The result is held as Object, so DBObjects is resolved by
' late binding at run time.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.GraphicsInterface

Public Class SecBarDrawableOverrule
  Inherits DrawableOverrule

  Public Overrides Function WorldDraw(drawable As Drawable, wd As Autodesk.AutoCAD.GraphicsInterface.WorldDraw) As Boolean

    Dim database As Database = HostApplicationServices.WorkingDatabase
    Dim dbPoint As DBPoint = drawable


    Using secBarObj As Object = SecBar.GetSecBar(database, dbPoint)
      If secBarObj Is Nothing Then
        Return MyBase.WorldDraw(drawable, wd)
      End If

      For Each ent As Entity In secBarObj.DBObjects
        If ent IsNot Nothing Then
          ent.WorldDraw(wd)
        End If
      Next
    End Using

    Return True
  End Function
End Class
