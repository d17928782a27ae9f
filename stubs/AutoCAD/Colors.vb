' Stand-in for AutoCAD: the Colors namespace.
Namespace Autodesk.AutoCAD.Colors

    Public Enum ColorMethod
        ByLayer = 192
        ByBlock = 193
        ByColor = 194
        ByAci = 195
        None = 200
    End Enum

    Public Class Color
        Public ReadOnly Property ColorIndex As Short

        Public Shared Function FromColorIndex(colorMethod As ColorMethod, colorIndex As Short) As Color
            Return New Color With {._ColorIndex = colorIndex}
        End Function
    End Class

End Namespace
