' Draws a crosstie between two hooked bars. It prompts, in order, for the crosstie diameter, the
' diameters of the first and second hooked bars, and the centres of both hooked bars. After each
' prompt, an OK status stores the answer, None or Cancel return at once, and any other status
' jumps to ExitCommand, so nothing is drawn unless all five answers arrive. Diameters are
' converted from the rebar diameter unit to the model unit and points from UCS to world before
' they reach the Crosstie constructor, whose IsValid decides whether anything is drawn.
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Command for the creation of a crosstie.
''' </summary>
Public Class CommandCrosstie
    ''' <summary>
    ''' Creates a crosstie.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub Run()


        ' The active document supplies the database for the layer check and the editor for the
        ' final message, while the Crosstie itself is built on the working database.
        Dim doc = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument

        'Check for valid layers, create new ones if necessary
        Call AutoRebarLayers.ControllaTutti(doc.Database)

        'Store Preferences
        Dim modality As Rebar.Modality = Options.Current.Rebar.Modality
        Dim includeLocalDimensions As Boolean = Options.Current.Rebar.IncludeLocalDimensions
        Dim isOverruling As Boolean = Options.Current.Rebar.IsOverruling
        Dim hid45 As Boolean = Options.Current.LocalDimension.Hide45
        Dim hid90 As Boolean = Options.Current.LocalDimension.Hide90
        Dim hid135 As Boolean = Options.Current.LocalDimension.Hide135
        ' The three hide flags from the local dimension options are bundled once and handed to the
        ' Crosstie as they are.
        Dim hide As New HideData(hid45, hid90, hid135)
        Dim hookAngle1 As Crosstie.HookAngle = Options.Current.Rebar.CrosstieHookAngle1
        Dim hookAngle2 As Crosstie.HookAngle = Options.Current.Rebar.CrosstieHookAngle2

        ' Declare variables
        Dim status As PromptStatus

        'Diameter main rebars
        Dim diameterResult1 As PromptDoubleResult = EditorAutoRebar.GetDiameter_rebarUnit(Utility.RebarType.Crosstie)
        Dim diameter As Double

        status = diameterResult1.Status
        ' Only OK continues; None (an empty answer) and Cancel end the command with nothing drawn,
        ' and any other status reaches ExitCommand, which likewise does nothing more.
        If status = PromptStatus.OK Then
            diameter = Units.Convert(diameterResult1.Value, Options.Current.Units.RebarDiameterUnit, Options.Current.Units.ModelUnit)
        ElseIf status = PromptStatus.None Then
            Return
        ElseIf status = PromptStatus.Cancel Then
            Return
        Else
            GoTo ExitCommand
        End If

        'Diameter 1st hooked bar
        Dim diameterResult2 As PromptDoubleResult = EditorAutoRebar.GetHookedDiameter_RebarUnit(1)
        ' Each end of the crosstie is asked for separately, so the two hooked bars may have
        ' different diameters, and both go through the same unit conversion as the main diameter.
        Dim diameter1 As Double
        status = diameterResult2.Status
        If status = PromptStatus.OK Then
            diameter1 = Units.Convert(diameterResult2.Value, Options.Current.Units.RebarDiameterUnit, Options.Current.Units.ModelUnit)
        ElseIf status = PromptStatus.None Then
            Return
        ElseIf status = PromptStatus.Cancel Then
            Return
        Else
            GoTo ExitCommand
        End If

        'Diameter 2nd hooked bar
        Dim diameterResult3 As PromptDoubleResult = EditorAutoRebar.GetHookedDiameter_RebarUnit(2)
        Dim diameter2 As Double
        status = diameterResult3.Status
        If status = PromptStatus.OK Then
            diameter2 = Units.Convert(diameterResult3.Value, Options.Current.Units.RebarDiameterUnit, Options.Current.Units.ModelUnit)
        ElseIf status = PromptStatus.None Then
            Return
        ElseIf status = PromptStatus.Cancel Then
            Return
        Else
            GoTo ExitCommand
        End If

        'Center of the first hooked bar
        Dim pointResult1 As PromptPointResult = EditorAutoRebar.GetHookedBarCenter1()
        Dim startPoint As Point3d
        Dim startPoint_ucs As Point3d

        status = pointResult1.Status
        If status = PromptStatus.OK Then
            ' The world point goes to the Crosstie, while the raw UCS value is kept as the base
            ' point of the second prompt, because editor prompts work in UCS coordinates.
            startPoint = Utility.ToGlobal(pointResult1.Value, doc)
            startPoint_ucs = pointResult1.Value
        ElseIf status = PromptStatus.Cancel Then
            Return
        ElseIf status = PromptStatus.None Then
            Return
        Else
            GoTo ExitCommand
        End If

        'Center of the second hooked bar
        Dim pointResult2 As PromptPointResult = EditorAutoRebar.GetHookedBarCenter2(startPoint_ucs)
        Dim endPoint As Point3d

        status = pointResult2.Status
        If status = PromptStatus.OK Then
            endPoint = Utility.ToGlobal(pointResult2.Value, doc)
        ElseIf status = PromptStatus.Cancel Then
            Return
        ElseIf status = PromptStatus.None Then
            Return
        Else
            GoTo ExitCommand
        End If

        'Draw hooked bar.
        Dim cr As New Crosstie(HostApplicationServices.WorkingDatabase, diameter, diameter1, diameter2, startPoint, endPoint,
                                   Options.Current.Rebar.CrosstieHookAngle1, Options.Current.Rebar.CrosstieHookAngle2, Rebar.DefaultDirection, isOverruling, modality, Options.Current.Scale, hide,
                                   Options.Current.Rebar.HookLength_ud(diameter))
        ' Only a valid crosstie is drawn; otherwise the user gets the message and the drawing is
        ' left unchanged.
        If cr.IsValid Then
            cr.DrawMe()
        Else
            doc.Editor.WriteMessage(vbNewLine & "Concrete corners are too close together for this diameter. No crosstie has been drawn.")
        End If

' Target of the jumps for unexpected prompt statuses; nothing runs after it.
ExitCommand: ' esce

    End Sub
End Class
