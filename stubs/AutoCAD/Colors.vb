' Stand-in for AutoCAD: the Colors namespace.
Namespace Autodesk.AutoCAD.Colors

    Public Enum ColorMethod
        ByAci = 195
        None = 200
    End Enum

    Public Class Color
        Public Shared Function FromColorIndex(colorMethod As ColorMethod, colorIndex As Short) As Color
            ' Both arguments are ignored here, unlike AutoCAD.
            Return New Color
        End Function
    End Class

End Namespace
