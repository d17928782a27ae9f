Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Xunit

Public Class StartTests

    <Fact>
    Public Sub AutoRebarRegistersTheOverrulesAndTurnsOverrulingOn()
        ' The REGEN listing is expected to show the bar as a circle and no POINT, while the
        ' database still holds a DBPoint on the SecBars layer.
        Dim output As String = Drawing.Run("AUTOREBAR", "SECBAR", "16", "1,1", "REGEN")
        Assert.True(Overrule.Overruling)
        Assert.Contains("CIRCLE [AutoRebar - exploded SecBars] center (1,1) r=0.008", output)
        Assert.DoesNotContain("POINT [", output)
        Assert.Equal("AutoRebar - SecBars", Assert.Single(Drawing.Entities(Of DBPoint)()).Layer)
    End Sub

End Class
