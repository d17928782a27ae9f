' Shows the options dialog modally and, only when it closes with OK, copies each control's state
' into the shared Options.Current settings, then regenerates every open drawing and writes the
' settings to file. Combo box text is matched against fixed strings and mapped onto unit, mass or
' modality enum values. Digit, cross-hair and hook settings store the raw SelectedIndex, so item
' order in the form is part of the stored meaning. Free-text fields are either validated with a
' fallback or converted directly. Both exit paths record the selected tab name on FormOptions
' before disposing the form.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

Public Class CommandAROptions
    ''' <summary>
    ''' Every control is read after ShowModalDialog has returned, which works because the form is
    ''' not disposed until the end of each path, so Dispose must stay the last use of aroptionsform.
    ''' </summary>
    Public Shared Sub Run()

        ' Create an instace of the Options Form
        Dim aroptionsform As FormOptions = New FormOptions()
        ' ShowModalDialog parents the form to the host window, so the drawing cannot be edited
        ' until the dialog closes.
        ' Any result other than OK throws away every edit made in the dialog. Nothing in
        ' Options.Current changes and nothing is written to file.
        If Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(aroptionsform) <> System.Windows.Forms.DialogResult.OK Then
            ' The tab name is saved even when the edits are discarded, and it is read before
            ' Dispose because the form's controls are released with it.
            FormOptions.lastSelectedTabPageName = aroptionsform.TabControl1.SelectedTab.Name
            aroptionsform.Dispose()
            Exit Sub
        End If

        '--------------------------------------------------------- Units -------------------------------------------------------------------

        ' ModelUnits
        If aroptionsform.ComboBoxModelUnits.SelectedItem = "Meters" Then
            ' SelectedItem is compared with literal item text, so these strings must match the
            ' combo box items' text; when no branch matches, for example with nothing selected,
            ' ModelUnit keeps its previous value rather than being reset.
            Options.Current.Units.ModelUnit = Autodesk.AutoCAD.DatabaseServices.UnitsValue.Meters
        ElseIf aroptionsform.ComboBoxModelUnits.SelectedItem = "Millimeters" Then
            Options.Current.Units.ModelUnit = Autodesk.AutoCAD.DatabaseServices.UnitsValue.Millimeters
        ElseIf aroptionsform.ComboBoxModelUnits.SelectedItem = "Centimeters" Then
            Options.Current.Units.ModelUnit = Autodesk.AutoCAD.DatabaseServices.UnitsValue.Centimeters
        ElseIf aroptionsform.ComboBoxModelUnits.SelectedItem = "Inches" Then
            Options.Current.Units.ModelUnit = Autodesk.AutoCAD.DatabaseServices.UnitsValue.Inches
        ElseIf aroptionsform.ComboBoxModelUnits.SelectedItem = "Feet" Then
            Options.Current.Units.ModelUnit = Autodesk.AutoCAD.DatabaseServices.UnitsValue.Feet
        End If

        ' LayoutUnits
        If aroptionsform.ComboBoxlayoutUnits.SelectedItem = "Millimeters" Then
            ' Only Millimeters and Inches are mapped for layouts; any other selection leaves
            ' LayoutUnit unchanged.
            Options.Current.Units.LayoutUnit = Autodesk.AutoCAD.DatabaseServices.UnitsValue.Millimeters
        ElseIf aroptionsform.ComboBoxlayoutUnits.SelectedItem = "Inches" Then
            Options.Current.Units.LayoutUnit = Autodesk.AutoCAD.DatabaseServices.UnitsValue.Inches
        End If

        'LocalDimensionUnits
        If aroptionsform.ComboBoxPartialDimensionUnits.SelectedItem = "Meters" Then
            ' This is the same five-way mapping as the model unit, repeated for each length
            ' setting below, so a new unit has to be added to every block separately.
            Options.Current.Units.LocalDimensionUnit = Autodesk.AutoCAD.DatabaseServices.UnitsValue.Meters
        ElseIf aroptionsform.ComboBoxPartialDimensionUnits.SelectedItem = "Millimeters" Then
            Options.Current.Units.LocalDimensionUnit = Autodesk.AutoCAD.DatabaseServices.UnitsValue.Millimeters
        ElseIf aroptionsform.ComboBoxPartialDimensionUnits.SelectedItem = "Centimeters" Then
            Options.Current.Units.LocalDimensionUnit = Autodesk.AutoCAD.DatabaseServices.UnitsValue.Centimeters
        ElseIf aroptionsform.ComboBoxPartialDimensionUnits.SelectedItem = "Inches" Then
            Options.Current.Units.LocalDimensionUnit = Autodesk.AutoCAD.DatabaseServices.UnitsValue.Inches
        ElseIf aroptionsform.ComboBoxPartialDimensionUnits.SelectedItem = "Feet" Then
            Options.Current.Units.LocalDimensionUnit = Autodesk.AutoCAD.DatabaseServices.UnitsValue.Feet
        End If

        'RebarDiameterUnits
        If aroptionsform.ComboBoxRebarDiameterUnits.SelectedItem = "Meters" Then
            Options.Current.Units.RebarDiameterUnit = Autodesk.AutoCAD.DatabaseServices.UnitsValue.Meters
        ElseIf aroptionsform.ComboBoxRebarDiameterUnits.SelectedItem = "Millimeters" Then
            Options.Current.Units.RebarDiameterUnit = Autodesk.AutoCAD.DatabaseServices.UnitsValue.Millimeters
        ElseIf aroptionsform.ComboBoxRebarDiameterUnits.SelectedItem = "Centimeters" Then
            Options.Current.Units.RebarDiameterUnit = Autodesk.AutoCAD.DatabaseServices.UnitsValue.Centimeters
        ElseIf aroptionsform.ComboBoxRebarDiameterUnits.SelectedItem = "Inches" Then
            Options.Current.Units.RebarDiameterUnit = Autodesk.AutoCAD.DatabaseServices.UnitsValue.Inches
        ElseIf aroptionsform.ComboBoxRebarDiameterUnits.SelectedItem = "Feet" Then
            Options.Current.Units.RebarDiameterUnit = Autodesk.AutoCAD.DatabaseServices.UnitsValue.Feet
        End If

        'RebarTotalLengthUnits
        If aroptionsform.ComboBoxRebarTotalLengthUnit.SelectedItem = "Meters" Then
            Options.Current.Units.RebarTotalLengthUnit = Autodesk.AutoCAD.DatabaseServices.UnitsValue.Meters
        ElseIf aroptionsform.ComboBoxRebarTotalLengthUnit.SelectedItem = "Millimeters" Then
            Options.Current.Units.RebarTotalLengthUnit = Autodesk.AutoCAD.DatabaseServices.UnitsValue.Millimeters
        ElseIf aroptionsform.ComboBoxRebarTotalLengthUnit.SelectedItem = "Centimeters" Then
            Options.Current.Units.RebarTotalLengthUnit = Autodesk.AutoCAD.DatabaseServices.UnitsValue.Centimeters
        ElseIf aroptionsform.ComboBoxRebarTotalLengthUnit.SelectedItem = "Inches" Then
            Options.Current.Units.RebarTotalLengthUnit = Autodesk.AutoCAD.DatabaseServices.UnitsValue.Inches
        ElseIf aroptionsform.ComboBoxRebarTotalLengthUnit.SelectedItem = "Feet" Then
            Options.Current.Units.RebarTotalLengthUnit = Autodesk.AutoCAD.DatabaseServices.UnitsValue.Feet
        End If

        'SpacingUnits
        If aroptionsform.ComboBoxSpacingUnits.SelectedItem = "Meters" Then
            Options.Current.Units.SpacingUnit = Autodesk.AutoCAD.DatabaseServices.UnitsValue.Meters
        ElseIf aroptionsform.ComboBoxSpacingUnits.SelectedItem = "Millimeters" Then
            Options.Current.Units.SpacingUnit = Autodesk.AutoCAD.DatabaseServices.UnitsValue.Millimeters
        ElseIf aroptionsform.ComboBoxSpacingUnits.SelectedItem = "Centimeters" Then
            Options.Current.Units.SpacingUnit = Autodesk.AutoCAD.DatabaseServices.UnitsValue.Centimeters
        ElseIf aroptionsform.ComboBoxSpacingUnits.SelectedItem = "Inches" Then
            Options.Current.Units.SpacingUnit = Autodesk.AutoCAD.DatabaseServices.UnitsValue.Inches
        ElseIf aroptionsform.ComboBoxSpacingUnits.SelectedItem = "Feet" Then
            Options.Current.Units.SpacingUnit = Autodesk.AutoCAD.DatabaseServices.UnitsValue.Feet
        End If

        'ExtensionUnits
        If aroptionsform.ComboBoxExtensionUnits.SelectedItem = "Meters" Then
            Options.Current.Units.ExtensionUnit = Autodesk.AutoCAD.DatabaseServices.UnitsValue.Meters
        ElseIf aroptionsform.ComboBoxExtensionUnits.SelectedItem = "Millimeters" Then
            Options.Current.Units.ExtensionUnit = Autodesk.AutoCAD.DatabaseServices.UnitsValue.Millimeters
        ElseIf aroptionsform.ComboBoxExtensionUnits.SelectedItem = "Centimeters" Then
            Options.Current.Units.ExtensionUnit = Autodesk.AutoCAD.DatabaseServices.UnitsValue.Centimeters
        ElseIf aroptionsform.ComboBoxExtensionUnits.SelectedItem = "Inches" Then
            Options.Current.Units.ExtensionUnit = Autodesk.AutoCAD.DatabaseServices.UnitsValue.Inches
        ElseIf aroptionsform.ComboBoxExtensionUnits.SelectedItem = "Feet" Then
            Options.Current.Units.ExtensionUnit = Autodesk.AutoCAD.DatabaseServices.UnitsValue.Feet
        End If

        'Units of mass
        If aroptionsform.ComboBoxUnitsOfMass.SelectedItem = "Kilograms" Then
            ' Mass maps onto the separate UnitsOfMass enum instead of UnitsValue, and unmatched
            ' text keeps the old mass unit.
            Options.Current.Units.UnitOfMass = UnitsOfMass.Kilograms
        ElseIf aroptionsform.ComboBoxUnitsOfMass.SelectedItem = "Pounds" Then
            Options.Current.Units.UnitOfMass = UnitsOfMass.Pounds
        End If


        '-------------------------------------------------------------- Numeric Formats ----------------------------------------------------------
        Options.Current.Digits.LocalDimensionDigits = aroptionsform.ComboBoxRebarLocalDimensionDigits.SelectedIndex
        ' Digit settings store the item's position, not its text: choosing the third item stores
        ' 2. Reordering the form's items changes what is saved, and with nothing selected
        ' SelectedIndex is -1, which is stored as is.
        Options.Current.Digits.RebarDiameterDigits = aroptionsform.ComboBoxRebarDiameterDigits.SelectedIndex
        Options.Current.Digits.RebarTotalLengthDigits = aroptionsform.ComboBoxRebarTotalLengthDigits.SelectedIndex
        Options.Current.Digits.SpacingDigits = aroptionsform.ComboBoxSpacingDigits.SelectedIndex
        Options.Current.Digits.ExtensionDigits = aroptionsform.ComboBoxExtensionDigits.SelectedIndex
        Options.Current.Digits.SingleRebarMassDigits = aroptionsform.ComboBoxSingleRebarMassDigits.SelectedIndex

        'Scale

        Select Case True
            ' Select Case True runs the first case whose Checked is True, in the listed order; if
            ' no button is checked, Scale keeps its previous value.
            Case aroptionsform.RadioButton5.Checked
                Options.Current.Scale = 5
            Case aroptionsform.RadioButton10.Checked
                Options.Current.Scale = 10
            Case aroptionsform.RadioButton20.Checked
                Options.Current.Scale = 20
            Case aroptionsform.RadioButton25.Checked
                Options.Current.Scale = 25
            Case aroptionsform.RadioButton40.Checked
                Options.Current.Scale = 40
            Case aroptionsform.RadioButton50.Checked
                Options.Current.Scale = 50
            Case aroptionsform.RadioButton100.Checked
                Options.Current.Scale = 100
            Case aroptionsform.RadioButton200.Checked
                Options.Current.Scale = 200
            Case aroptionsform.RadioButton250.Checked
                Options.Current.Scale = 250
            Case aroptionsform.RadioButtonCustomScale.Checked
                ' A custom value is used only if it is numeric and above zero; otherwise the
                ' remembered custom text is used. For example, "12.5" gives a scale of 12.5, while
                ' "abc" or "0" fall back.
                Dim CustomScale As Double
                Dim ScaleString As String = aroptionsform.TextBoxCustomScale.Text
                ' IsNumeric is tested first and ElseIf is only reached when it passes, so CDbl
                ' only ever sees text that converts.
                If Not IsNumeric(ScaleString) Then
                    CustomScale = FormOptions.LastCustomScaleTextBoxText
                ElseIf CDbl(ScaleString) <= 0 Then
                    CustomScale = FormOptions.LastCustomScaleTextBoxText
                Else
                    CustomScale = CDbl(ScaleString)
                End If
                Options.Current.Scale = CustomScale
        End Select
        ' This runs whichever scale button is checked, so the remembered text follows the text box
        ' even when a preset scale was chosen.
        FormOptions.LastCustomScaleTextBoxText = aroptionsform.TextBoxCustomScale.Text

        ' Font
        Options.Current.Font.TypeFace = aroptionsform.FontTypeFace
        Options.Current.Font.Bold = aroptionsform.FontBold
        Options.Current.Font.Italic = aroptionsform.FontItalic
        ' This is called only after TypeFace, Bold and Italic are all assigned, so the style is
        ' updated once from the complete new font.
        Styles.TextStyle.Update()


        'Modality
        If aroptionsform.ComboBoxModality.SelectedItem = "Thin" Then
            ' The combo text "Double line", with its space, is what selects DoubleLine; as in the
            ' unit blocks, unmatched text keeps the old modality.
            Options.Current.Rebar.Modality = zalranex.AutoRebar.Rebar.Modality.Thin
        ElseIf aroptionsform.ComboBoxModality.SelectedItem = "Thick" Then
            Options.Current.Rebar.Modality = zalranex.AutoRebar.Rebar.Modality.Thick
        ElseIf aroptionsform.ComboBoxModality.SelectedItem = "Double line" Then
            Options.Current.Rebar.Modality = zalranex.AutoRebar.Rebar.Modality.DoubleLine
        End If

        'SecBar cross hairs
        Options.Current.SecBars.CrossHairs = aroptionsform.ComboBoxCrossHairs.SelectedIndex

        ' include local dimensions (of rebar) in rebar drawing
        Options.Current.Rebar.IncludeLocalDimensions = aroptionsform.CheckBoxLocalDimension.Checked

        'Text height of local Dimensions
        ' if the user inputs a non-numeric value or a number less than or equal to zero, the default value is used
        Dim MyDimPaperText As String = aroptionsform.TextBoxDimensionsPaperTextHeight.Text
        Dim NewDimPaperTexth As Double
        ' The fallback is the default height, not the current one: with a customized height of 3,
        ' entering "x" or "-1" resets it to the Options.Defaults value, while "2.5" stores 2.5.
        If Not IsNumeric(MyDimPaperText) Then
            NewDimPaperTexth = Options.Defaults.LocalDimension.TextHeight_pa
        ElseIf CDbl(MyDimPaperText) <= 0 Then
            NewDimPaperTexth = Options.Defaults.LocalDimension.TextHeight_pa
        Else
            NewDimPaperTexth = CDbl(MyDimPaperText)
        End If
        Options.Current.LocalDimension.TextHeight_pa = NewDimPaperTexth

        'LocalDimension: unitar Offset
        ' if the user inputs a non-numeric value or a number less than or equal to zero, the default value is used
        Dim MyUnitarOffset As String = aroptionsform.TextBoxUnitarOffset.Text
        Dim NewUnitarOffset As Double
        ' The offset follows the same rule as the text height: invalid or non-positive input
        ' restores the default offset, not the previous value.
        If Not IsNumeric(MyUnitarOffset) Then
            NewUnitarOffset = Options.Defaults.LocalDimension.UnitarOffset
        ElseIf CDbl(MyUnitarOffset) <= 0 Then
            NewUnitarOffset = Options.Defaults.LocalDimension.UnitarOffset
        Else
            NewUnitarOffset = CDbl(MyUnitarOffset)
        End If
        Options.Current.LocalDimension.UnitarOffset = NewUnitarOffset

        'Hide45
        Options.Current.LocalDimension.Hide45 = aroptionsform.CheckBoxHide45.Checked

        'Hide90
        Options.Current.LocalDimension.Hide90 = aroptionsform.CheckBoxHide90.Checked

        'Hide135
        Options.Current.LocalDimension.Hide135 = aroptionsform.CheckBoxHide135.Checked

        'IncludeThickness
        Options.Current.LocalDimension.IncludeThickness = aroptionsform.CheckBoxIncludeThickness.Checked

        ' Stirrup hook position
        Options.Current.Rebar.StirrupHookPosition = aroptionsform.ComboBoxStirrupHookPosition.SelectedIndex

        ' crosstie hook angle
        Options.Current.Rebar.CrosstieHookAngle1 = aroptionsform.ComboBoxCrosstieHookAngle1.SelectedIndex
        ' Each crosstie end keeps its own angle, again stored as the combo's SelectedIndex.
        Options.Current.Rebar.CrosstieHookAngle2 = aroptionsform.ComboBoxCrosstieHookAngle2.SelectedIndex
        ' marks
        Options.Current.Mark.TextHeight_pa = CDbl(aroptionsform.TextBoxMarkPaperTextHeight.Text)
        ' Unlike the validated fields above, the mark text height and starting mark are converted
        ' without a numeric check, so both texts must already be numeric. CInt rounds a tie to the
        ' nearest even integer: "2.5" gives 2 and "3.5" gives 4.
        Options.Current.Mark.StartingMark = CInt(aroptionsform.TextBoxStartingMark.Text)
        Options.Current.Mark.DisplayL = aroptionsform.CheckBoxDisplayL.Checked
        Options.Current.Mark.DisplayN = aroptionsform.CheckBoxDisplayN.Checked
        Options.Current.Mark.DisplayE = aroptionsform.CheckBoxDisplayE.Checked
        'notes are not here
        'marks call
        Options.Current.MarkCall.DisplayD = aroptionsform.CheckBoxDisplayDforCalls.Checked
        Options.Current.MarkCall.DisplayN = aroptionsform.CheckBoxDisplayNforCalls.Checked
        Options.Current.MarkCall.DisplayL = aroptionsform.CheckBoxDisplayLforCalls.Checked
        Options.Current.MarkCall.DisplayE = aroptionsform.CheckBoxDisplayEforCalls.Checked
        Options.Current.MarkCall.DisplayNotes = aroptionsform.CheckBoxDisplayNotesForCalls.Checked

        ' The tab name is recorded before Dispose, as on the cancel path, because the tab control
        ' is released with the form.
        FormOptions.lastSelectedTabPageName = aroptionsform.TabControl1.SelectedTab.Name
        aroptionsform.Dispose()
        ' Options.Current is reached through the type rather than through a document, so each open
        ' document is regenerated, not only the active one.
        For Each doc As Document In Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager
            doc.Editor.Regen()
        Next
        ' The settings are written last and only on the OK path, after all of them have been
        ' applied.
        Files.WriteOptionsToFile()
    End Sub
End Class
