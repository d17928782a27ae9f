' Run has an empty body, so calling it changes nothing.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

Public Class CommandAutoRebarMinus

    Public Shared Sub Run()

    End Sub
End Class
