' Lets a line that has SecBars data explode into its bars: the SecBars set is looked up from the
' line's database and the line itself, and each bar draws itself into that database.
Imports Acad = Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime

Imports System.Collections.Generic
Imports AcadApp = Autodesk.AutoCAD.ApplicationServices.Application

Public Class SecBarsExplodeOverrule
    Inherits TransformOverrule

    Public Overrides Sub Explode(ByVal entity As Entity, ByVal entitySet As DBObjectCollection)
        ' The implicit conversion needs the entity to be a Line; any other entity type fails here
        ' at run time.
        Dim entLine As Line = entity
        Using the_SecBars As SecBars = SecBars.GetSecBars(entity.Database, entLine)
            ' A line with no SecBars data falls back to the standard explode.
            If the_SecBars Is Nothing Then
                MyBase.Explode(entity, entitySet)
            Else
                For Each the_SecBar As SecBar In the_SecBars.List
                    the_SecBar.DrawMe(entity.Database)
                Next
            End If
        End Using
    End Sub

End Class
