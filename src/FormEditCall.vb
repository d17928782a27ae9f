''' <summary>
''' Dialog for how a mark call is displayed. PresetMe copies an XdataCall's display flags and scale
''' into the controls. The scale box accepts numeric keys plus Enter and Escape, and OK is enabled
''' only while the scale text is a positive number.
''' </summary>
Public Class FormEditCall

    Public Sub PresetMe(ByVal xdc As XdataCall)
        CheckBoxDisplayDforCalls.Checked = xdc.DisplayD
        CheckBoxDisplayNforCalls.Checked = xdc.DisplayN
        CheckBoxDisplayLforCalls.Checked = xdc.DisplayL
        CheckBoxDisplayEforCalls.Checked = xdc.DisplayE
        CheckBoxDisplayNotesForCalls.Checked = xdc.DisplayNotes
        ' Setting Text raises TextChanged when the value differs, which runs the OK-button check
        ' for the preset scale.
        TextBoxScale.Text = xdc.Scale.ToString
    End Sub

    Private Sub TextBoxScale_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBoxScale.KeyPress
        If Utility.IsNumericEntryKeyChar(e.KeyChar) Then
            Exit Sub
        End If

        ' Only keys that are not numeric entry keys reach this point. Enter and Escape get their
        ' actions, and the next line discards every other key.
        PerformEnterOKEscapeCancel(e)

        e.Handled = True

    End Sub

    Private Sub PerformEnterOKEscapeCancel(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If Asc(e.KeyChar).Equals(13) Then
            ButtonOk.PerformClick()
            e.Handled = True
        End If

        If Asc(e.KeyChar).Equals(27) Then
            Me.Close()
            e.Handled = True
        End If

    End Sub

    Private Sub TextBoxScale_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxScale.TextChanged
        Utility.RedIfNotNumericPositive(TextBoxScale)
        CheckButtonOk()
    End Sub

    Private Sub CheckButtonOk()
        If AllDataAreValid() Then
            ButtonOk.Enabled = True
        Else
            ButtonOk.Enabled = False
        End If
    End Sub

    Private Function AllDataAreValid() As Boolean
        If Not Utility.IsNumericPositive(TextBoxScale.Text) Then Return False

        Return True
    End Function

End Class
