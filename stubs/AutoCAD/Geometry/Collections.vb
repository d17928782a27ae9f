' Stand-in for AutoCAD: geometry types (AcGe) - the point and integer collections.
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.Geometry

    ''' <summary>A list of points.</summary>
    Public Class Point3dCollection
        Inherits DisposableWrapper

        Private ReadOnly mItems As New List(Of Point3d)

        ''' <summary>Adds the point at the end and returns its index.</summary>
        Public Function Add(value As Point3d) As Integer
            mItems.Add(value)
            Return mItems.Count - 1
        End Function

    End Class

    ''' <summary>A list of integers; the plug-in only names the type (object snap signatures).</summary>
    Public Class IntegerCollection
        Inherits DisposableWrapper
    End Class

End Namespace
