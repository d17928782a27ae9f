Imports Autodesk.AutoCAD.DatabaseServices
Imports Xunit

''' <summary>The stand-in's geometry conventions that the bar shapes rest on, through the plug-in's jobs.</summary>
Public Class GeometryTests

    ''' <summary>The bend and the hook turn left (+90° perpendicular, angles counter-clockwise) with bulges tan(sweep/4).</summary>
    <Fact>
    Public Sub ABendAndALeftHookTurnLeftWithTheirBulges()
        Dim output As String = Drawing.Run("REBAR", "12", "0,0", "2,0", "Bending", "400", "90", "Hook", "Left", "")
        ' 400° is out of range and asked again.
        Assert.Equal(2, Text.RegularExpressions.Regex.Matches(output, "Specify bending angle").Count)
        Assert.Equal("0,0; 2,0 b=0.4142; 2.03,0.03 b=1; 1.97,0.03", RebarTests.Nodes(Assert.Single(Drawing.Entities(Of Polyline)())))
    End Sub

    ''' <summary>The three-point arc runs clockwise (bulge -1), and a node after it is taken along its end tangent.
    ''' The arc's label gives its length, π × 1000.</summary>
    <Fact>
    Public Sub ANodeAfterAClockwiseArcFollowsItsEndTangent()
        Dim output As String = Drawing.Run("AUTOREBAR", "REBAR", "12", "0,0", "Arc", "1,1", "2,0", "3,-0.5", "", "REGEN")
        Assert.Equal("0,0 b=-1; 2,0; 2,-0.5", RebarTests.Nodes(Assert.Single(Drawing.Entities(Of Polyline)())))
        Assert.Contains("""R1000-180°-L3142""", output)
    End Sub

End Class
