' Abstract base with no members, inherited by the node, curved-section and angle-radius input
' classes.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Public MustInherit Class Input

End Class
