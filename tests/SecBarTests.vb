Imports System.Text.RegularExpressions
Imports Autodesk.AutoCAD.DatabaseServices
Imports Xunit

''' <summary>SECBAR and SECBARS: their rows, display, explode, listing and AREDIT.</summary>
Public Class SecBarTests
    ''' <summary>
    ''' Rows holds one Φ16 bar at 1,1, a Φ12 row spaced 150 mm from 0,0 to 1,0, and a Φ12 row of 3
    ''' bars from 0,-1 to 1,-1.
    ''' </summary>
    Private Shared ReadOnly Rows As String() = {"AUTOREBAR", "SECBAR", "16", "1,1",
                                                "SECBARS", "12", "150", "0,0", "1,0",
                                                "SECBARS", "12", "Number", "3", "0,-1", "1,-1"}

    ''' <summary>
    ''' The Rows inputs run before each test's own commands.
    ''' </summary>
    Private Shared Function Run(ParamArray more As String()) As String
        Return Drawing.Run(Rows.Concat(more).ToArray())
    End Function

    <Fact>
    Public Sub SecBarsStoresALineBySpacingOrByNumber()
        ' SECBAR is answered with Enter instead of a point, and the SECBARS cancelled after its
        ' first point; neither adds a bar or row.
        Run("SECBAR", "16", "", "SECBARS", "12", "150", "0,0", "*Cancel*")
        Dim rows As List(Of Line) = Drawing.Entities(Of Line)()
        Assert.Equal(2, rows.Count)
        Assert.Single(Drawing.Entities(Of DBPoint)())
        Assert.Equal("AutoRebar - SecBars", rows(0).Layer)
        ' The row data is diameter in metres, mode (0 = by spacing, 1 = by number), spacing in
        ' metres and count; a row by number stores spacing 0.
        Assert.Equal(New Object() {0.012, 0S, 0.15, 0}, Drawing.XValues(rows(0), "AReb.SecBars"))
        Assert.Equal(New Object() {0.012, 1S, 0.0, 3}, Drawing.XValues(rows(1), "AReb.SecBars"))
    End Sub

    <Fact>
    Public Sub EachBarIsDrawnAsACircleWithItsCrossHair()
        Dim output As String = Run("SECBARS", "12", "200", "0,-2", "0.6,-2", "REGEN")
        ' A bar of radius r = 0.008 has cross-hair arms of 2r across and 3r up and down:
        ' 0.984–1.016 and 0.976–1.024.
        Assert.Contains("CIRCLE [AutoRebar - exploded SecBars] center (1,1) r=0.008" & Environment.NewLine &
                        "LINE [AutoRebar - exploded SecBars] (0.984,1) - (1.016,1)" & Environment.NewLine &
                        "LINE [AutoRebar - exploded SecBars] (1,0.976) - (1,1.024)", output)
        ' 150 mm over 1 m gives bars at 0 to 0.9 (a bar at 1.05 would overrun), 3 bars over 1 m
        ' give 0, 0.5 and 1, and 200 mm over 0.6 m gives 4 bars including both ends.
        Dim centers As String() = Regex.Matches(output, "CIRCLE \[AutoRebar - exploded SecBars\] center (\S+) r=0.006").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToArray()
        Assert.Equal({"(0,0)", "(0.15,0)", "(0.3,0)", "(0.45,0)", "(0.6,0)", "(0.75,0)", "(0.9,0)", "(0,-1)", "(0.5,-1)", "(1,-1)",
                      "(0,-2)", "(0.2,-2)", "(0.4,-2)", "(0.6,-2)"}, centers)
    End Sub

    <Fact>
    Public Sub ExplodeLeavesPlainCirclesAndLines()
        Run("EXPLODE", "ALL", "")
        ' 11 circles are 1 single bar plus 7 and 3 in the rows; each has a two-line cross hair,
        ' hence 22 lines.
        Assert.Equal(11, Drawing.Entities(Of Circle)().Count)
        Dim lines As List(Of Line) = Drawing.Entities(Of Line)()
        Assert.Equal(22, lines.Count)
        Assert.All(lines, Sub(l) Assert.Equal("AutoRebar - exploded SecBars", l.Layer))
        Assert.All(lines, Sub(l) Assert.Null(l.XData))
        Assert.Empty(Drawing.Entities(Of DBPoint)())
    End Sub

    <Fact>
    Public Sub ListShowsTheRow()
        Dim output As String = Run("LIST", "0.5,0", "0.5,-1", "")
        Dim handle As String = Drawing.Entities(Of Line)()(0).Handle.ToString()
        Assert.Contains("SecBars" & Environment.NewLine & "            Handle: " & handle & Environment.NewLine &
                        "            Diameter = 12 Millimeters" & Environment.NewLine & "            Spacing = 150 Millimeters", output)
        Assert.Contains("Number of bars = 3", output)
    End Sub

    <Fact>
    Public Sub AREditChangesARowAndABar()
        ' The row at 0.5,0 gets Φ16 at 100 mm, the single bar at 1,1 gets Φ20, and the AREDIT on
        ' the row by number is cancelled.
        Dim output As String = Run("SELECT", "0.5,0", "", "AREDIT", "16", "100", "REGEN",
                                   "SELECT", "1,1", "", "AREDIT", "20",
                                   "SELECT", "0,-1", "", "AREDIT", "*Cancel*")
        Dim rows As List(Of Line) = Drawing.Entities(Of Line)()
        Assert.Equal(New Object() {0.016, 0S, 0.1, 0}, Drawing.XValues(rows(0), "AReb.SecBars"))
        ' 100 mm over 1 m fits exactly, so both ends are included: 0, 0.1 … 1 makes 11 bars. The
        ' bar at 1,1 lies off y = 0 and is not counted.
        Assert.Equal(11, Regex.Matches(output, "center \(\S+,0\) r=0.008").Count)
        Assert.Equal(0.02, CDbl(Drawing.XValues(Assert.Single(Drawing.Entities(Of DBPoint)()), "AReb.SecBar")(1)), 9)
        ' The cancelled AREDIT leaves the row by number unchanged.
        Assert.Equal(New Object() {0.012, 1S, 0.0, 3}, Drawing.XValues(rows(1), "AReb.SecBars"))
    End Sub

End Class
