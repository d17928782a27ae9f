Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Xunit

Public Class StartTests

    <Fact>
    Public Sub AutoRebarRegistersTheOverrulesAndTurnsOverrulingOn()
        Dim output As String = Drawing.Run("AUTOREBAR", "SECBAR", "16", "1,1", "REGEN")
        Assert.True(Overrule.Overruling)
        Assert.Contains("CIRCLE [AutoRebar - exploded SecBars] center (1,1) r=0.008", output)
        Assert.DoesNotContain("POINT [", output)
    End Sub

    <Fact>
    Public Sub SecBarStoresAPointWithItsXData()
        Drawing.Run("SECBAR", "16", "1,1")
        Dim point As DBPoint = Assert.Single(Drawing.Entities(Of DBPoint)())
        Assert.Equal("AutoRebar - SecBars", point.Layer)
        Dim values As Object() = Drawing.XValues(point, "AReb.SecBar")
        Assert.Equal(New Point3d(1, 0, 0), values(0))
        Assert.Equal(0.016, CDbl(values(1)), 9)
    End Sub

End Class
