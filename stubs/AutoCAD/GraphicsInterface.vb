' Stand-in for AutoCAD: the GraphicsInterface namespace. What is drawn is kept as text lines, one per
' thing drawn, so that the host's REGEN can print a drawing.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.GraphicsInterface

    Public Class Drawable
        Inherits RXObject

        ''' <summary>Draws this object itself into wd (overrules are applied by the host, not here).</summary>
        Public Function WorldDraw(wd As WorldDraw) As Boolean
            SubWorldDraw(wd)
            Return True
        End Function

        Friend Overridable Sub SubWorldDraw(wd As WorldDraw)
        End Sub
    End Class

    ''' <summary>Collects one line of text for each thing drawn.</summary>
    Public Class WorldDraw
        Inherits RXObject

        Friend ReadOnly Lines As New List(Of String)

        ''' <summary>Draws a database entity as AutoCAD shows it: through the drawable overrules, else by itself.</summary>
        Friend Sub Draw(ent As Entity)
            Dim chain As List(Of DrawableOverrule) = Overrule.Chain(Of DrawableOverrule)(ent)
            If chain.Count > 0 Then chain(0).WorldDraw(ent, Me) Else ent.WorldDraw(Me)
        End Sub
    End Class

    Public Class DrawableOverrule
        Inherits Overrule

        Public Overridable Function WorldDraw(drawable As Drawable, wd As WorldDraw) As Boolean
            Dim nextOne As DrawableOverrule = NextInChain(Of DrawableOverrule)(DirectCast(drawable, DBObject))
            If nextOne IsNot Nothing Then Return nextOne.WorldDraw(drawable, wd)
            Return drawable.WorldDraw(wd)
        End Function
    End Class

    Public Structure FontDescriptor
        Public Sub New(typeface As String, bold As Boolean, italic As Boolean, characterSet As Integer, pitchAndFamily As Integer)
        End Sub
    End Structure

End Namespace
