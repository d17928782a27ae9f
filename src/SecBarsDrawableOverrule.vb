' Draws a section-bar group line as the entities of every SecBar in its SecBars list, all into the
' same WorldDraw context. It falls back to the line's own drawing when GetSecBars finds nothing.
' Returning True marks the drawing complete without a viewport pass.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.GraphicsInterface

Public Class SecBarsDrawableOverrule
  Inherits DrawableOverrule

  Public Overrides Function WorldDraw(drawable As Drawable, wd As Autodesk.AutoCAD.GraphicsInterface.WorldDraw) As Boolean
    Dim database As Database = HostApplicationServices.WorkingDatabase
    Dim barsLine As Line = drawable

    Using secBarList As SecBars = SecBars.GetSecBars(database, barsLine)
      If secBarList Is Nothing Then
        Return MyBase.WorldDraw(drawable, wd)
      End If

      For Each secBarItem As SecBar In secBarList.List
        For Each ent As Entity In secBarItem.DBObjects
          If ent IsNot Nothing Then
            ent.WorldDraw(wd)
          End If
        Next
      Next
    End Using
    Return True
  End Function
End Class
