' When a mark line is listed, reads its mark xdata and writes the mark number and the entity
' handle to the active document's command line.
Imports Autodesk.AutoCAD.DatabaseServices

Public Class MarkPropertiesOverrule
  Inherits Autodesk.AutoCAD.DatabaseServices.PropertiesOverrule

  Public Overrides Sub [List](entity As Autodesk.AutoCAD.DatabaseServices.Entity)

    Dim line As Line = entity
    Dim xd As New XdataMark()
    xd.Read(line)
    Dim strMessage As String = "               MARK " & xd.MarkNumber & vbCrLf & "                   Handle: " & entity.Handle.ToString()

    Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(strMessage)

  End Sub


  Public Overrides Function GetClassID(entity As Autodesk.AutoCAD.DatabaseServices.DBObject) As Guid

  End Function
End Class
