' Draws a call line as the entities of its MarkCall instead of the line itself, falling back to
' the line's normal drawing when no MarkCall is found. Returning True tells AutoCAD that no
' viewport-dependent drawing is needed.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.GraphicsInterface

Public Class CallDrawableOverrule
  Inherits DrawableOverrule

  Public Overrides Function WorldDraw(drawable As Drawable, wd As Autodesk.AutoCAD.GraphicsInterface.WorldDraw) As Boolean
    Dim database As Database = HostApplicationServices.WorkingDatabase
    Dim line As Line = drawable

    Using callItem As MarkCall = MarkCall.GetCall(database, line)
      If callItem Is Nothing Then
        Return MyBase.WorldDraw(drawable, wd)
      End If

      For Each ent As Entity In callItem.DBObjects
        If ent IsNot Nothing Then
          ent.WorldDraw(wd)
        End If
      Next
    End Using

    Return True
  End Function
End Class
