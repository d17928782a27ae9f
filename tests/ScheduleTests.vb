Imports System.Windows.Forms
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Xunit

''' <summary>
''' Every test here except ExplodeAllExplodesThroughTheOverrulesWithoutAutoRebar runs after the
''' bars, marks and call set up by Bars.
''' </summary>
Public Class ScheduleTests

    ''' <summary>A 3 m bar with mark 1, a 2.5 m bar with mark 2 and a call on mark 1.</summary>
    Private Shared ReadOnly Bars As String() = {"AUTOREBAR", "REBAR", "12", "0,0", "3,0", "", "REBAR", "12", "0,2", "2.5,2", "",
        "MARK", "1.5,0", "1.5,1", "2.5,1", "MARK", "1,2", "1,3", "2,3", "CALL", "1.6,1", "5,5", "6,5"}

    ''' <summary>
    ''' The shared Bars inputs run first, so the two marks and the call exist before the test's own
    ''' commands.
    ''' </summary>
    Private Shared Function RunOnBars(ParamArray lines As String()) As String
        Return Drawing.Run(Bars.Concat(lines).ToArray())
    End Function

    <Fact>
    Public Sub BBSDrawsOneRowPerMarkInOneReference()
        ' BBS is issued twice, yet only one block reference is expected, so the schedule is not
        ' duplicated.
        Dim output As String = RunOnBars("BBS", "10,0", "BBS", "REGEN", "LIST", "ALL", "")
        Assert.Single(Drawing.Entities(Of BlockReference)())
        Assert.Contains("""AutoRebar_BBS"" at (10,0)", output)
        For Each header In {"Mark", "Φ", "Shape", "Length", "QTY", "Mass", "% of", "Notes"}
            Assert.Contains("TEXT [AutoRebar - BBS] """ & header & """", output)
        Next
        ' Lengths are written in millimetres, 3 m as "3000" and 2.5 m as "2500". The rows sit 1.45
        ' apart below the insertion point 10,0, in the column at x = 10 + 4.55.
        Assert.Contains("""3000"" at (14.55,-1.4)", output)
        Assert.Contains("""2500"" at (14.55,-2.85)", output)
        ' With no bar count set on the marks, the quantity stays 0, and so does the mass.
        Assert.Contains("""Total mass = 0 kg""", output)
    End Sub

    <Fact>
    Public Sub BBSWithoutMarksDrawsTheHeaderAndTheTotal()
        ' With no marks, the header, its frame 8.75 wide and the total are still drawn, but no Φ12
        ' row.
        Dim output As String = Drawing.Run("AUTOREBAR", "BBS", "0,0", "REGEN")
        Assert.Contains("TEXT [AutoRebar - BBS] ""Notes""", output)
        Assert.Contains("LWPOLYLINE [AutoRebar - BBS] (0,-0.6) (0,-0.95) (8.75,-0.95)", output)
        Assert.Contains("""Total mass = 0 kg""", output)
        Assert.DoesNotContain("Φ12", output)
    End Sub

    <Fact>
    Public Sub BBSCountsTheBarsGroupedInAMark()
        ' The Finally block clears the shared DialogHandler so later tests do not get this
        ' handler.
        Try
            ' The handler answers the dialog opened by AREDIT on the call: it sets TextBoxn to 10
            ' and clicks OK.
            Host.DialogHandler = Sub(form)
                                     form.Controls.Find("TextBoxn", True)(0).Text = "10"
                                     DirectCast(form.Controls.Find("ButtonOk", True)(0), Button).PerformClick()
                                 End Sub
            Dim output As String = RunOnBars("AREDIT", "1.6,1", "BBS", "10,0", "REGEN")
            Assert.Contains("""10"" at (15.575,-1.4)", output)
            ' The expected mass follows from π·0.006²·7850 = 0.888 kg/m, times 3 m = 2.663 kg,
            ' times 10 bars = 26.63 kg, shown as a 27 kg total.
            Assert.Contains("""26.63"" at", output)
            Assert.Contains("""Total mass = 27 kg""", output)
        Finally
            Host.DialogHandler = Nothing
        End Try
    End Sub

    <Fact>
    Public Sub NewScaleWritesTheScaleOfBarsMarksAndCalls()
        ' NEWSCALE first gets 0, which is rejected as "Value must be nonzero.", and then 100.
        Dim output As String = RunOnBars("LINE", "0,5", "1,5", "", "NEWSCALE", "ALL", "", "0", "100", "REGEN")
        Assert.Contains("5 found", output)
        Assert.Contains("Value must be nonzero.", output)
        Dim plines As List(Of Polyline) = Drawing.Entities(Of Polyline)()
        Assert.Equal(2, plines.Count)
        For Each pl In plines
            ' The new scale is expected at index 3 of the bar's XData, index 5 of a mark's and
            ' index 6 of the call's.
            Assert.Equal(100.0, Drawing.XValues(pl, "AReb.Rebar")(3))
        Next
        Dim lines As List(Of Line) = Drawing.Entities(Of Line)()
        Assert.Equal(100.0, Drawing.XValues(lines(0), "AReb.Mark")(5))
        Assert.Equal(100.0, Drawing.XValues(lines(1), "AReb.Mark")(5))
        Assert.Equal(100.0, Drawing.XValues(lines(2), "AReb.Call")(6))
        ' The plain line has no XData, so NEWSCALE writes nothing to it.
        Assert.Null(lines(3).XData)
        Assert.Contains("TEXT [0] ""L=3000"" at (2.205,0.13) h=0.3", output)
    End Sub

    <Fact>
    Public Sub ExplodeAllExplodesThroughTheOverrulesWithoutAutoRebar()
        ' Overruling is switched off and AUTOREBAR is never run, so EXPLODEALL has to explode the
        ' bar without the display being on.
        Autodesk.AutoCAD.Runtime.Overrule.Overruling = False
        Dim output As String = Drawing.Run("SECBAR", "16", "1,1", "EXPLODEALL")
        Assert.DoesNotContain("Unhandled", output)
        ' No DBPoint is left; the bar becomes a circle on the exploded layer.
        Assert.Empty(Drawing.Entities(Of DBPoint)())
        Assert.Equal("AutoRebar - exploded SecBars", Assert.Single(Drawing.Entities(Of Circle)()).Layer)
    End Sub

    <Fact>
    Public Sub ExplodeAllLeavesPlainEntitiesOnTheExplodedLayers()
        Dim output As String = RunOnBars("BBS", "10,0", "EXPLODEALL", "REGEN")
        Dim entities As List(Of Entity) = Drawing.Entities(Of Entity)()
        ' A 1001 XData entry holds an application name, so any "AReb." name would mark a leftover
        ' AutoRebar object.
        Assert.DoesNotContain(entities, Function(e) TypeOf e Is BlockReference OrElse
                                  (e.XData IsNot Nothing AndAlso e.XData.AsArray().Any(Function(tv) tv.TypeCode = 1001 AndAlso CStr(tv.Value).StartsWith("AReb."))))
        ' Only the listing after the last REGEN is checked, so text printed before the explode
        ' cannot satisfy the asserts.
        output = output.Substring(output.LastIndexOf("Command: REGEN"))
        Assert.Contains("LWPOLYLINE [AutoRebar - exploded Rebars] closed (0,0.006) (3,0.006)", output)
        Assert.Contains("TEXT [AutoRebar - exploded Marks] ""L=2500""", output)
        Assert.Contains("TEXT [AutoRebar - exploded Calls] ""0Φ12"" at (5.3525,5.045)", output)
        Assert.Contains("TEXT [AutoRebar - exploded BBS] ""Total mass = 0 kg""", output)
        ' Nothing is expected on layer 0, so every exploded piece, mark text included, must land
        ' on an exploded layer.
        Assert.DoesNotContain("[0]", output)
    End Sub

End Class
