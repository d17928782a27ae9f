' Draws a rebar from its Rebar object rather than from the tagged polyline. It draws the Rebar's
' own polyline, then its local dimension texts when enabled, then the objects of both special
' ends, all into the same WorldDraw context. It assumes GetRebar finds a Rebar, since there is no
' branch to base drawing.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.GraphicsInterface

Public Class RebarDrawableOverrule
  Inherits DrawableOverrule

  Public Overrides Function WorldDraw(drawable As Drawable, wd As Autodesk.AutoCAD.GraphicsInterface.WorldDraw) As Boolean
    Dim database As Database = HostApplicationServices.WorkingDatabase
    Dim polyLine As Autodesk.AutoCAD.DatabaseServices.Polyline = drawable

    Using currentRebar As Rebar = Rebar.GetRebar(database, polyLine)

      currentRebar.Polyline.WorldDraw(wd)

      ' And, unlike AndAlso, evaluates LocalDimensionList.IsValid even when local dimensions are
      ' off. The loop also re-checks validity for every text.
      If currentRebar.IncludeLocalDimensions And currentRebar.LocalDimensionList.IsValid Then
        For Each ent As DBText In currentRebar.LocalDimensionList.DBObjectCollection
          If currentRebar.LocalDimensionList.IsValid Then
            If ent IsNot Nothing Then
              ent.WorldDraw(wd)
            End If
          End If
        Next
      End If

      For Each ent As DBObject In currentRebar.SpecialEnd1.DBObjectCollection
        ent.WorldDraw(wd)
      Next
      For Each ent As DBObject In currentRebar.SpecialEnd2.DBObjectCollection
        ent.WorldDraw(wd)
      Next

    End Using
    Return True
  End Function
End Class
