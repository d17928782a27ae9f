' Regenerates the active drawing's display and does nothing else.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

Public Class CommandAutoRebarPlus
    Public Shared Sub Run()
        Application.DocumentManager.MdiActiveDocument.Editor.Regen()
    End Sub
End Class
