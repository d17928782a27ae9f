' When a call entity is listed, reads its call xdata and then prints a heading and the line's
' handle to the active document's command line.
Imports Autodesk.AutoCAD.DatabaseServices

Public Class CallPropertiesOverrule
  Inherits Autodesk.AutoCAD.DatabaseServices.PropertiesOverrule

  Public Overrides Sub [List](entity As Autodesk.AutoCAD.DatabaseServices.Entity)
    Dim xd As New XdataCall()
    xd.Read(DirectCast(entity, Line))
    Dim strMessage As String = "               Call " & vbCrLf & "                   Handle: " & entity.Handle.ToString()

    Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(strMessage)
  End Sub


  Public Overrides Function GetClassID(entity As Autodesk.AutoCAD.DatabaseServices.DBObject) As Guid

  End Function
End Class
