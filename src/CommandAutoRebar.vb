' Registers the overrules on the working database, keeps a new AutoRebarEvents instance in a
' shared field, then regenerates the active drawing.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput


Public Class CommandAutoRebar
    Public Shared ARebEvents As AutoRebarEvents
    Public Shared Sub Run()
        ' Let's add overruling to the drawing
        AutoRebarOverrules.RegisterAllOverrules(HostApplicationServices.WorkingDatabase)
        ARebEvents = New AutoRebarEvents()
        Application.DocumentManager.MdiActiveDocument.Editor.Regen()
    End Sub
End Class
