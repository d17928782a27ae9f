''' <summary>
''' Dialog for editing one rebar's settings: PresetMe loads an XdataRebar into the controls, then
''' the user edits diameter, display modality, dimension and angle-hiding flags, scale and the two
''' special end types. Every change handler calls CheckButtonOk, which enables OK only when diameter
''' and scale both parse as positive numbers. Every KeyPress handler routes Enter to the OK button
''' and Escape to the Cancel button. PresetMe must run before showing the form, and it disables OK
''' as its last step, so OK stays off until the user changes something.
''' </summary>
Public Class FormEditRebar

    Private Sub FormEditRebar_Shown(sender As Object, e As System.EventArgs) Handles Me.Shown
        ' Select edittext and wait for edit
        TextBoxDiameter.SelectAll()
    End Sub

    ''' <summary>
    ''' Keys that are not part of a numeric entry are marked handled, so they never reach the text
    ''' box; Enter and Escape are checked first so they still trigger OK or Cancel.
    ''' </summary>
    Private Sub TextBoxDiameter_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles TextBoxDiameter.KeyPress
        If Utility.IsNumericEntryKeyChar(e.KeyChar) = False Then
            PerformEnterOKEscapeCancel(e)
            e.Handled = True
        End If
    End Sub

    Private Sub TextBoxDiameter_TextChanged(ByVal sender As System.Object, e As System.EventArgs) Handles TextBoxDiameter.TextChanged
        Utility.RedIfNotNumericPositive(TextBoxDiameter)
        CheckButtonOk()
    End Sub

    ''' <summary>
    ''' Every typed character is marked handled after the Enter/Escape check, so typing never
    ''' changes the combo box's text.
    ''' </summary>
    Private Sub ComboBoxModality_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles ComboBoxModality.KeyPress
        PerformEnterOKEscapeCancel(e)
        e.Handled = True
    End Sub

    Private Sub ComboBoxModality_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles ComboBoxModality.SelectedIndexChanged
        CheckButtonOk()
    End Sub

    Private Sub CheckBoxIncludeLocalDimension_CheckedChanged(sender As Object, e As System.EventArgs) Handles CheckBoxIncludeLocalDimension.CheckedChanged
        CheckButtonOk()
    End Sub

    Private Sub CheckBoxIncludeLocalDimension_KeyPress(sender As Object, e As KeyPressEventArgs) Handles CheckBoxIncludeLocalDimension.KeyPress
        PerformEnterOKEscapeCancel(e)
    End Sub

    Private Sub CheckBoxHide45_CheckedChanged(sender As Object, e As System.EventArgs) Handles CheckBoxHide45.CheckedChanged
        CheckButtonOk()
    End Sub

    Private Sub CheckBoxHide45_KeyPress(sender As Object, e As KeyPressEventArgs) Handles CheckBoxHide45.KeyPress
        PerformEnterOKEscapeCancel(e)
    End Sub

    Private Sub CheckBoxHide90_CheckedChanged(sender As Object, e As System.EventArgs) Handles CheckBoxHide90.CheckedChanged
        CheckButtonOk()
    End Sub

    Private Sub CheckBoxHide90_KeyPress(sender As Object, e As KeyPressEventArgs) Handles CheckBoxHide90.KeyPress
        PerformEnterOKEscapeCancel(e)
    End Sub

    Private Sub CheckBoxHide135_CheckedChanged(sender As Object, e As System.EventArgs) Handles CheckBoxHide135.CheckedChanged
        CheckButtonOk()
    End Sub

    Private Sub CheckBoxHide135_KeyPress(sender As Object, e As KeyPressEventArgs) Handles CheckBoxHide135.KeyPress
        PerformEnterOKEscapeCancel(e)
    End Sub

    Private Sub TextBoxScale_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles TextBoxScale.KeyPress
        If Utility.IsNumericEntryKeyChar(e.KeyChar) = False Then
            PerformEnterOKEscapeCancel(e)
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Same validation as the diameter box: the box is marked red when its text is not a positive
    ''' number, then OK is re-evaluated.
    ''' </summary>
    Private Sub TextBoxScale_TextChanged(ByVal sender As System.Object, e As System.EventArgs) Handles TextBoxScale.TextChanged
        Utility.RedIfNotNumericPositive(TextBoxScale)
        CheckButtonOk()
    End Sub
    ''' <summary>
    ''' Shared by all change handlers, so OK reflects the current state of every control after each
    ''' edit.
    ''' </summary>
    Private Sub CheckButtonOk()
        If AllDataAreValid() Then
            ButtonOk.Enabled = True
        Else
            ButtonOk.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Only the two text boxes can be invalid; combo boxes and check boxes accept any state.
    ''' </summary>
    Private Function AllDataAreValid() As Boolean

        If Not Utility.IsNumericPositive(TextBoxDiameter.Text) Then
            Return False
        End If

        If Not Utility.IsNumericPositive(TextBoxScale.Text) Then
            Return False
        End If

        Return True
    End Function

    Public Sub PresetMe(xData As XdataRebar)
        ' The stored diameter is in model units; it is converted to the configured rebar diameter
        ' unit and rounded to the configured digits, e.g. a converted 12.3456 with 2 digits shows
        ' as 12.35.
        TextBoxDiameter.Text = Math.Round(Units.Convert(xData.Diameter_ud, Options.Current.Units.ModelUnit, Options.Current.Units.RebarDiameterUnit), Options.Current.Digits.RebarDiameterDigits).ToString()
        LabelDiameterUnit.Text = Units.LongName(Options.Current.Units.RebarDiameterUnit)
        ' A modality outside these three cases leaves the combo box selection unchanged.
        Select Case xData.Modality
            Case Rebar.Modality.Thin
                ComboBoxModality.SelectedItem = "Thin"
            Case Rebar.Modality.Thick
                ComboBoxModality.SelectedItem = "Thick"
            Case Rebar.Modality.DoubleLine
                ComboBoxModality.SelectedItem = "Double line"
        End Select
        CheckBoxIncludeLocalDimension.Checked = xData.IncludeLocalDimensions
        CheckBoxHide45.Checked = xData.Hide45
        CheckBoxHide90.Checked = xData.Hide90
        CheckBoxHide135.Checked = xData.Hide135
        TextBoxScale.Text = xData.Scale.ToString()
        ' The stored end types are used directly as list indices, so the combo box items must be
        ' in the same order as those type values.
        ComboBoxSpecialEnd1.SelectedIndex = xData.SpecialEnd1Type
        ComboBoxSpecialEnd2.SelectedIndex = xData.SpecialEnd2Type

        ' Setting the controls above raises their change events, which can enable OK; disabling it
        ' last keeps OK off until the user edits a value.
        ButtonOk.Enabled = False 'This preset values
    End Sub

    ''' <summary>
    ''' Compares the typed character's code with the Enter and Escape key values and clicks the
    ''' matching button; other keys do nothing here.
    ''' </summary>
    Private Sub PerformEnterOKEscapeCancel(ByVal e As KeyPressEventArgs)

        If Asc(e.KeyChar).Equals(Keys.Enter) Then
            ButtonOk.PerformClick()
        End If

        If Asc(e.KeyChar).Equals(Keys.Escape) Then
            ButtonCancel.PerformClick()
        End If

    End Sub

    Private Sub ComboBoxSpecialEnd1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles ComboBoxSpecialEnd1.KeyPress
        PerformEnterOKEscapeCancel(e)
    End Sub

    Private Sub ComboBoxSpecialEnd1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxSpecialEnd1.SelectedIndexChanged
        CheckButtonOk()
    End Sub

    Private Sub ComboBoxSpecialEnd2_KeyPress(sender As Object, e As KeyPressEventArgs) Handles ComboBoxSpecialEnd2.KeyPress
        PerformEnterOKEscapeCancel(e)
    End Sub

    Private Sub ComboBoxSpecialEnd2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxSpecialEnd2.SelectedIndexChanged
        CheckButtonOk()
    End Sub
End Class
