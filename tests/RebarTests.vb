Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Xunit

''' <summary>The jobs REBAR, PREBAR, APPEND, REMOVE and the rebar's display, explode and listing.</summary>
Public Class RebarTests

    ''' <summary>The vertices of a polyline as "x,y" (4 places), with " b=bulge" where there is one, joined by "; ".</summary>
    Friend Shared Function Nodes(pl As Polyline) As String
        ' Rounding to 4 places keeps floating noise out of string comparisons, and a bulge is
        ' added only when it is nonzero, so a bar with straight legs through (0,0), (1,0) and
        ' (1,1) reads "0,0; 1,0; 1,1".
        Dim parts As New List(Of String)
        For i As Integer = 0 To pl.NumberOfVertices - 1
            Dim p As Point3d = pl.GetPoint3dAt(i)
            ' InvariantCulture keeps the decimal separator a dot whatever the machine's culture,
            ' so expected strings such as "0.4142" match everywhere.
            Dim s As String = String.Format(CultureInfo.InvariantCulture, "{0},{1}", Math.Round(p.X, 4), Math.Round(p.Y, 4))
            ' GetBulgeAt(i) belongs to the segment that starts at vertex i; 0 means that segment
            ' is straight.
            If pl.GetBulgeAt(i) <> 0 Then s &= String.Format(CultureInfo.InvariantCulture, " b={0}", Math.Round(pl.GetBulgeAt(i), 4))
            parts.Add(s)
        Next
        Return String.Join("; ", parts)
    End Function

    ''' <summary>
    ''' Regex.Escape makes quotes, dots and parentheses in the text match literally, so
    ''' Count("\"1000\"") counts only the quoted label.
    ''' </summary>
    Private Shared Function Count(output As String, text As String) As Integer
        Return Regex.Matches(output, Regex.Escape(text)).Count
    End Function

    <Fact>
    Public Sub RebarDrawsTheBarNodeByNodeWithItsXData()
        ' The second REBAR answers the diameter prompt with an empty line, so it can only get 12
        ' from the value remembered from the first bar; each bar ends on an empty input.
        Dim output As String = Drawing.Run("REBAR", "12", "0,0", "1,0", "1,1", "", "REBAR", "", "5,0", "6,0", "")
        ' bars(0) is checked as the first bar and bars(1) as the second, so this test depends on
        ' the entities coming back in drawing order.
        Dim bars As List(Of Polyline) = Drawing.Entities(Of Polyline)()
        Assert.Equal("0,0; 1,0; 1,1", Nodes(bars(0)))
        Assert.Equal("AutoRebar - Rebars", bars(0).Layer)
        ' The diameter is typed in millimetres but stored in metres (12 becomes 0.012), and the
        ' comparison uses 9 decimal places to absorb floating error.
        Assert.Equal(0.012, CDbl(Drawing.XValues(bars(0), "AReb.Rebar")(0)), 9)
        Dim bar As Rebar = Rebar.GetRebar(bars(0).Database, bars(0))
        ' A bar with two right-angle bends is expected to keep Hide45 off and have Hide90 and
        ' Hide135 on.
        Assert.Equal({False, True, True}, {bar.HideData.Hide45, bar.HideData.Hide90, bar.HideData.Hide135})
        ' The remembered diameter is offered and Enter takes it.
        Assert.Contains("Specify diameter (Millimeters) <12>: " & Environment.NewLine, output)
        Assert.Equal(0.012, CDbl(Drawing.XValues(bars(1), "AReb.Rebar")(0)), 9)
    End Sub

    <Fact>
    Public Sub RegenShowsTheBarFilletedAsADoubleLineWithItsLengths()
        ' The expected outline lies half a diameter (0.006) either side of the centreline, and the
        ' straight runs stop 0.03 short of the corner at 0.97. The bulge 0.4142 = tan(90°/4) makes
        ' each fillet a quarter circle: inner radius 0.024 and outer radius 0.036, both about
        ' (0.97,0.03).
        Dim output As String = Drawing.Run("AUTOREBAR", "REBAR", "12", "0,0", "1,0", "1,1", "", "REGEN")
        Assert.Contains("closed (0,0.006) (0.97,0.006) b=0.4142 (0.994,0.03) (0.994,1) (1.006,1) (1.006,0.03) b=-0.4142 (0.97,-0.006) (0,-0.006) (0,0.006)", output)
        ' Each of the two 1 m legs gets one length label in millimetres, so "1000" appears twice.
        Assert.Equal(2, Count(output, """1000"""))
    End Sub

    <Fact>
    Public Sub UndoTakesBackTheLastStepAndTheBarGoesOn()
        ' Undo is tried after a plain node, after an Arc point and after a Bending answer. In each
        ' case the undone step is replaced (1,1 by 0,1, the arc to 7,1 by a straight leg to 6,1,
        ' the bend by 2,4) and the bar goes on.
        Dim output As String = Drawing.Run(
            "REBAR", "12", "0,0", "1,0", "1,1", "Undo", "0,1", "",
            "REBAR", "12", "5,0", "6,0", "Arc", "7,1", "Undo", "6,1", "",
            "REBAR", "12", "0,3", "2,3", "Bending", "90", "Undo", "2,4", "")
        Assert.DoesNotContain("Unhandled", output)
        ' The node strings are sorted so the check does not depend on the order in which the bars
        ' are returned.
        Assert.Equal({"0,0; 1,0; 0,1", "0,3; 2,3; 2,4", "5,0; 6,0; 6,1"}, Drawing.Entities(Of Polyline)().Select(Function(pl) Nodes(pl)).OrderBy(Function(s) s))
    End Sub

    <Fact>
    Public Sub AFirstArcOnThreePointsInLineIsAStraight()
        ' Three collinear points define no circle, so the arc is expected to become one straight
        ' segment from 0,0 to 2,0, with no bulge and no node at 1,0.
        Dim output As String = Drawing.Run("REBAR", "12", "0,0", "Arc", "1,0", "2,0", "")
        Assert.DoesNotContain("Unhandled", output)
        Assert.Equal("0,0; 2,0", Nodes(Assert.Single(Drawing.Entities(Of Polyline)())))
    End Sub

    <Fact>
    Public Sub PRebarTurnsAPolylineIntoABarOnlyOnce()
        ' The first PREBAR converts the polyline picked at 0.5,0. The second picks the same
        ' polyline, which is already a bar, and ends on *Cancel*. The third takes the polyline
        ' preselected with SELECT and asks for no pick.
        Dim output As String = Drawing.Run(
            "PLINE", "0,0", "1,0", "1,1", "", "PREBAR", "12", "0.5,0",
            "PREBAR", "12", "0.5,0", "*Cancel*",
            "PLINE", "3,0", "4,0", "", "SELECT", "3.5,0", "", "PREBAR", "12")
        Assert.Equal(3, Count(output, "Select polyline:"))
        Dim bars As List(Of Polyline) = Drawing.Entities(Of Polyline)()
        ' Only the first and third polylines are expected as bars; the second PREBAR adds none.
        Assert.Equal(2, bars.Where(Function(bar) bar.Layer = "AutoRebar - Rebars" AndAlso Drawing.XValues(bar, "AReb.Rebar") IsNot Nothing).Count())
    End Sub

    <Fact>
    Public Sub AppendAddsANodeAtTheNearerEnd()
        ' The pick at 1,0.9 is nearer the end node 1,1 than the start 0,0, so 0,1 is added after
        ' 1,1. The second APPEND ends on Enter without adding a node.
        Drawing.Run("REBAR", "12", "0,0", "1,0", "1,1", "", "APPEND", "1,0.9", "0,1", "APPEND", "1,0.9", "")
        Assert.Equal("0,0; 1,0; 1,1; 0,1", Nodes(Assert.Single(Drawing.Entities(Of Polyline)())))
    End Sub

    <Fact>
    Public Sub RemoveTakesTheNearerEndNodeAndErasesATwoNodeBar()
        ' The pick at 0.1,0 is nearer the start node 0,0, so that node is removed.
        Drawing.Run("REBAR", "12", "0,0", "1,0", "1,1", "", "REMOVE", "0.1,0")
        Assert.Equal("1,0; 1,1", Nodes(Assert.Single(Drawing.Entities(Of Polyline)())))
        ' No polyline is expected after this run, not even the bar left by the run above, so each
        ' Run starts from an empty drawing.
        Dim output As String = Drawing.Run("REBAR", "12", "0,0", "1,0", "", "LINE", "5,5", "6,5", "", "REMOVE", "5.5,5", "0.5,0")
        ' The line picked at 5.5,5 is not taken as a rebar; three prompts are expected in all.
        Assert.Equal(3, Count(output, "Select rebar:"))
        ' Removing a node from the two-node bar erases it rather than leaving a single node.
        Assert.Empty(Drawing.Entities(Of Polyline)())
        Assert.Single(Drawing.Entities(Of Line)())
    End Sub

    <Fact>
    Public Sub ExplodeLeavesTheStaticBarAndItsLengths()
        ' After EXPLODE, the displayed outline and its two "1000" labels are expected to remain as
        ' plain entities.
        Drawing.Run("AUTOREBAR", "REBAR", "12", "0,0", "1,0", "1,1", "", "EXPLODE", "ALL", "")
        Dim outline As Polyline = Assert.Single(Drawing.Entities(Of Polyline)())
        Assert.Equal("AutoRebar - exploded Rebars", outline.Layer)
        ' The exploded outline carries no "AReb.Rebar" XData, so it is no longer a rebar.
        Assert.Null(Drawing.XValues(outline, "AReb.Rebar"))
        Assert.Equal(2, Drawing.Entities(Of DBText)().Where(Function(t) t.TextString = "1000").Count())
    End Sub

    <Fact>
    Public Sub ListGivesTheBarsSectionLengthAndMass()
        Dim output As String = Drawing.Run("AUTOREBAR", "REBAR", "12", "0,0", "1,0", "1,1", "", "LIST", "ALL", "")
        ' π·6² = 113.1 mm², shown with the diameter's digits; 2·970 + π/2·30 = 1987.1 mm; × 7850 kg/m³ = 1.76 kg.
        Assert.Contains("Cross section: 113 mm2", output)
        Assert.Contains("Length: 1987 mm", output)
        Assert.Contains("Mass: 1.76 kg", output)
    End Sub

End Class
