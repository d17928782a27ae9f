Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Xunit

''' <summary>The host's prompts, overrule dispatch and events, as the plug-in's commands meet them.</summary>
Public Class HostTests
    Private Shared ReadOnly NL As String = Environment.NewLine

    <Fact>
    Public Sub PromptsRefuseWhatTheyDoNotAllowAndAskAgain()
        Dim output As String = Drawing.Run("SECBAR", "0", "-16", "", "16", "1,1",
                                           "REBAR", "16", "0,0", "2,0", "",
                                           "MARK", "1,1", "1,0", "v", "*Cancel*")
        ' Zero, negative and Enter (a default is set, but not UseDefaultValue) are asked again.
        Assert.Contains("Value must be nonzero." & NL & "Specify diameter (Millimeters): -16" & NL & "Value must be positive." & NL &
                        "Specify diameter (Millimeters): " & NL & "Requires numeric value." & NL & "Specify diameter (Millimeters): 16", output)
        Assert.Equal(0.016, CDbl(Drawing.XValues(Assert.Single(Drawing.Entities(Of DBPoint)()), "AReb.SecBar")(1)), 9)
        ' The point is not a Polyline: rejected with the reject message and asked again.
        Assert.Contains("Select rebar: 1,1" & NL & "Select rebar:" & NL & "Select rebar: 1,0", output)
        ' "v" is the leading part of Variable, and MARK gets the full name back.
        Assert.Contains("Select second Rebar for variable Mark: *Cancel*" & NL & "Command:", output)
    End Sub

    <Fact>
    Public Sub TheXDataFilterPicksTheOverruleOfEachLine()
        Dim output As String = Drawing.Run("AUTOREBAR", "REBAR", "16", "0,0", "2,0", "",
                                           "MARK", "1,0", "1,1", "1,2", "CALL", "1,1", "3,1", "3,2",
                                           "SECBARS", "12", "Number", "3", "0,-1", "1,-1", "REGEN", "LIST", "ALL", "")
        Assert.Matches("TEXT \[[^]]*\] ""L=2000""", output)
        Assert.Matches("TEXT \[[^]]*\] ""1"" at \([23]\.", output)
        Assert.Contains("CIRCLE [AutoRebar - exploded SecBars] center (0.5,-1) r=0.006", output)
        Assert.DoesNotMatch("LINE \[AutoRebar - (Marks|Calls|SecBars)\]", output)
        Assert.Contains("MARK 1" & NL & "                   Handle: ", output)
        Assert.Contains("Call " & NL & "                   Handle: ", output)
        Assert.Contains("Number of bars = 3", output)
    End Sub

    ''' <summary>Runs the lines; at AROPTIONS the dialog is closed after action has been done on the drawing.</summary>
    Private Shared Function RunWithOptionsDialog(action As Action(Of Document), ParamArray lines As String()) As String
        Host.DialogHandler = Sub(form)
                                 action(Application.DocumentManager.MdiActiveDocument)
                                 form.Close()
                             End Sub
        Try
            Return Drawing.Run(lines)
        Finally
            Host.DialogHandler = Nothing
        End Try
    End Function

    <Fact>
    Public Sub MyBaseGoesOnToTheEntitysOwnDisplay()
        ' A row whose mode SecBars does not know: its overrule hands the line to MyBase.
        Dim output As String = RunWithOptionsDialog(
            Sub(doc)
                Using tr As Transaction = doc.TransactionManager.StartTransaction()
                    Dim row As Line = tr.GetObject(Drawing.Entities(Of Line)()(0).Id, OpenMode.ForWrite)
                    row.XData = New ResultBuffer(New TypedValue(1001, "AReb.SecBars"), New TypedValue(1040, 0.012),
                                                 New TypedValue(1070, CShort(2)), New TypedValue(1040, 0.15), New TypedValue(1071, 0))
                    tr.Commit()
                End Using
            End Sub,
            "AUTOREBAR", "SECBARS", "12", "150", "0,0", "1,0", "AROPTIONS", "REGEN")
        Assert.EndsWith("Command: REGEN" & NL & "LINE [AutoRebar - SecBars] (0,0) - (1,0)" & NL & "Command: " & NL, output)
    End Sub

    <Fact>
    Public Sub CommandEndedFollowsEveryCommand()
        Dim ended As New List(Of String)
        RunWithOptionsDialog(Sub(doc) AddHandler doc.CommandEnded, Sub(sender, e) ended.Add(e.GlobalCommandName),
                             "AROPTIONS", "SECBAR", "16", "1,1", "_regen")
        Assert.Equal({"AROPTIONS", "SECBAR", "REGEN"}, ended)
    End Sub

End Class
