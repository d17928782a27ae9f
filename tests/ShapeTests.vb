Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Autodesk.AutoCAD.DatabaseServices
Imports Xunit

''' <summary>STIRRUP, CROSSTIE and CHAIR with the default options, as typed at the command line.</summary>
Public Class ShapeTests

    ''' <summary>The only bar of the drawing: its nodes, each with the bulge of the segment it starts when that is not 0.</summary>
    Private Shared Function StoredBar() As String
        ' StoredBar also asserts exactly one polyline, on the rebar layer and with its XData, so
        ' each shape must yield a single bar.
        Dim pl As Polyline = Assert.Single(Drawing.Entities(Of Polyline)())
        Assert.Equal("AutoRebar - Rebars", pl.Layer)
        Assert.NotNull(pl.GetXDataForApplication("AReb.Rebar"))
        Dim nodes As New List(Of String)
        For i As Integer = 0 To pl.NumberOfVertices - 1
            Dim p = pl.GetPoint3dAt(i)
            Dim b As Double = pl.GetBulgeAt(i)
            ' Bulges are rounded to 3 places here, against 4 in RebarTests.Nodes.
            nodes.Add(String.Format(CultureInfo.InvariantCulture, "({0},{1})", Math.Round(p.X, 4), Math.Round(p.Y, 4)) &
                      If(b = 0, "", String.Format(CultureInfo.InvariantCulture, " b={0}", Math.Round(b, 3))))
        Next
        Return String.Join(" ", nodes)
    End Function

    <Fact>
    Public Sub StirrupIsAClosedBarWithTwo135DegreeHooksInsideTheCover()
        ' The nodes sit 0.029 in from the box, 25 mm cover plus 4 mm half diameter, so the far
        ' sides are at 0.3 - 0.029 = 0.271 and 0.5 - 0.029 = 0.471.
        Dim output As String = Drawing.Run("AUTOREBAR", "STIRRUP", "8", "25", "0,0", "0.3,0.5", "REGEN")
        Assert.Equal("(0.0914,0.3803) (0.0007,0.471) (0.271,0.471) (0.271,0.029) (0.029,0.029) (0.029,0.4993) (0.1197,0.4086)", StoredBar())
        ' The outline shows each bend on both sides. The two 135° hook bends give 4 arcs with
        ' tan(135°/4) = 0.6682, and the three square corners give 6 arcs with tan(90°/4) = 0.4142.
        Assert.Equal(4, Regex.Matches(output, "b=-?0\.6682 ").Count)
        Assert.Equal(6, Regex.Matches(output, "b=-?0\.4142 ").Count)
    End Sub

    <Fact>
    Public Sub CrosstieHooksAroundBothBars()
        Drawing.Run("AUTOREBAR", "CROSSTIE", "8", "20", "20", "0,0", "0.3,0")
        ' The expected bar runs at y = -0.02, reaches beyond both picked points and hooks back
        ' upward at each end.
        Assert.Equal("(0.0484,0.0707) (-0.0423,-0.02) (0.3423,-0.02) (0.2516,0.0707)", StoredBar())
    End Sub

    <Fact>
    Public Sub ChairRunsFromItsStartPointOverItsBody()
        Drawing.Run("AUTOREBAR", "CHAIR", "12", "0.1", "0.2", "0.15", "0,0")
        ' The top of the expected body spans 0.0857 to 0.2357, 0.15 wide.
        Assert.Equal("(0,0) (0.0601,-0.0601) b=0.668 (0.0857,-0.0495) (0.0857,0.1355) (0.2357,0.1355) (0.2357,-0.0521) b=0.199 (0.2445,-0.0733) (0.3064,-0.1352)",
                     StoredBar())
    End Sub

    <Fact>
    Public Sub ShapesThatDoNotFitAreNotDrawn()
        ' The cover -5 is refused and 25 used instead, but the 0.08-wide box is still too narrow.
        ' The crosstie has two coincident points, and the chair a 0.01 value.
        Dim output As String = Drawing.Run("AUTOREBAR", "STIRRUP", "8", "-5", "25", "0,0", "0.08,0.3",
                                           "CROSSTIE", "8", "20", "20", "0,0", "0,0",
                                           "CHAIR", "12", "0.01", "0.2", "0.15", "0,0")
        Assert.Contains("Value must be positive." & Environment.NewLine & "Specify concrete cover (Millimeters) <", output)
        Assert.Contains("No stirrup has been drawn.", output)
        Assert.Contains("No crosstie has been drawn.", output)
        ' Not one entity is expected, so a shape that does not fit leaves nothing behind.
        Assert.Empty(Drawing.Entities(Of Entity)())
    End Sub

End Class
