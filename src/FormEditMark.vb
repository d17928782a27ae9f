' Lets the user edit a rebar mark's values: count, a, b, spacing, extension, description and
' scale. PresetMe fills the controls from an XdataMark, converting model-unit values into the
' configured display units and rounding them to the configured digits. The extension is either
' typed by hand or taken from a linked dimension. DimensionHandle, DimensionMeasurement_ud and
' DimensionStatus record that link; PresetMe or a dimension pick sets them, and SetLabelDimension
' and AllDataAreValid read them. KeyPress handlers filter keys and route Enter/Esc, while
' TextChanged and CheckedChanged handlers recolor fields and call CheckButtonOk to re-decide
' whether OK is enabled.
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports ae = zalranex.AutoRebar.EditorAutoRebar
Public Class FormEditMark

    ''' <summary>
    ''' Handle of the linked dimension, copied from the xdata in PresetMe or taken from the entity
    ''' the user picks in TryGetDimension.
    ''' </summary>
    Public Property DimensionHandle As Autodesk.AutoCAD.DatabaseServices.Handle
    ''' <summary>
    ''' Raw Measurement of the linked dimension in model units; SetLabelDimension converts it to the
    ''' extension unit only for display.
    ''' </summary>
    Public Property DimensionMeasurement_ud As Double
    Public Property DimensionStatus As Status

    ''' <summary>
    ''' notconnected means manual extension mode, found means the stored handle resolved to a
    ''' dimension, lost means a handle is stored but no dimension came back; dimension mode passes
    ''' validation only when found.
    ''' </summary>
    Public Enum Status
        notconnected
        found
        lost
    End Enum

    Private Sub FormEditMark_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' when the form is shown select the whole count entry. makes quicker data input.
        TextBoxn.SelectAll()
    End Sub

    ''' <summary>
    ''' Sets DimensionStatus in both branches before calling SetLabelDimension, so the dimension
    ''' label always matches the link state read from the xdata.
    ''' </summary>
    Public Sub PresetMe(ByVal xdata As XdataMark)
        Me.Text = "Mark " & xdata.MarkNumber.ToString
        TextBoxn.Text = xdata.n.ToString
        TextBoxa.Text = xdata.a.ToString
        TextBoxb.Text = xdata.b.ToString
        ' Spacing is stored in the model unit; it is converted to SpacingUnit and rounded by
        ' Math.Round, e.g. a converted 12.347 with 2 digits shows as 12.35.
        TextBoxSpacing_cu.Text = Math.Round(Units.Convert(xdata.Spacing_ud, _
            Options.Current.Units.ModelUnit, Options.Current.Units.SpacingUnit), _
            CInt(Options.Current.Digits.SpacingDigits)).ToString
        LabelSpacingUnits.Text = Units.ShortName(Options.Current.Units.SpacingUnit)
        ' get the mode of extension
        If xdata.IsconnectedToDimension Then
            ' dimension mode
            Me.DimensionHandle = xdata.DimensionHandle
            RadioButtonDimension.Checked = True
            ' In dimension mode the extension comes from the dimension, so the box is locked and
            ' shows 0.
            TextBoxExtension_cu.Enabled = False
            TextBoxExtension_cu.Text = "0"
            ' A Nothing result means the handle no longer resolves, which marks the link as lost
            ' and keeps OK disabled while dimension mode is selected.
            Using [dim] As Dimension = Utility.TryGetDimension(HostApplicationServices.WorkingDatabase, DimensionHandle)
                If [dim] IsNot Nothing Then
                    Me.DimensionMeasurement_ud = [dim].Measurement
                    DimensionStatus = Status.found
                Else
                    DimensionStatus = Status.lost
                End If
            End Using
            LabelExtensionUnits.Text &= Units.ShortName(Options.Current.Units.ExtensionUnit)
        Else
            ' manual entry mode
            RadioButtonManual.Checked = True
            ' Manual mode shows the stored extension converted from the model unit to
            ' ExtensionUnit and rounded to ExtensionDigits.
            TextBoxExtension_cu.Text = Math.Round(Units.Convert(xdata.Extension_ud, _
                Options.Current.Units.ModelUnit, Options.Current.Units.ExtensionUnit), _
                CInt(Options.Current.Digits.ExtensionDigits)).ToString
            DimensionStatus = Status.notconnected
        End If
        SetLabelDimension(DimensionStatus)
        LabelExtensionUnits.Text = Units.ShortName(Options.Current.Units.ExtensionUnit)
        TextBoxDescription.Text = xdata.Description
        TextBoxScale.Text = xdata.Scale.ToString
    End Sub

    ''' <summary>
    ''' Enter (13) runs the same code as clicking OK and Esc (27) closes the form; both set
    ''' e.Handled so the key goes no further, while any other key is left for the caller to handle.
    ''' </summary>
    Private Sub PerformEnterOKEscapeCancel(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If Asc(e.KeyChar).Equals(13) Then
            ' [Enter] key
            ButtonOk.PerformClick() ' code identical to clicking Ok button
            e.Handled = True
        End If
        If Asc(e.KeyChar).Equals(27) Then
            ' [Esc] key
            Me.Close() ' assume the escape intends to leave the form altogether
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Builds a preview text of the form n x (a + b) Φ diameter / S  L = length. A Mark is created
    ''' from the xdata only to read its diameter and lengths, and the Using block disposes it. A
    ''' variable mark is built from two rebar handles and shows its length as a range.
    ''' </summary>
    Private Function GetExampleLabel(ByVal xdata As XdataMark) As String
        Dim s As String = ""
        s &= "n x (a + b) Φ "
        Dim groupingData As New GroupingData
        If xdata.IsVariable Then
            Using mark As New Mark( _
                HostApplicationServices.WorkingDatabase, xdata.MarkNumber, _
                groupingData, _
                xdata.RebarHandle1, xdata.RebarHandle2, _
                xdata.Description, _
                New Point3d(0, 0, 0), _
                New Point3d(1, 0, 0), _
                1, _
                False)
                ' mark diameter
                s &= Math.Round(Units.Convert(mark.Diameter_mm, UnitsValue.Millimeters, Options.Current.Units.RebarDiameterUnit), CInt(Options.Current.Digits.RebarDiameterDigits)).ToString
                s &= " / S"
                ' mark total length
                s &= "  L = "
                ' Both ends use the same unit and digits; if 1200 mm and 1500 mm convert to 1.2
                ' and 1.5, the text reads 1.2~1.5.
                Dim sd As String = Math.Round(Units.Convert(mark.StartLength_mm, UnitsValue.Millimeters, Options.Current.Units.RebarTotalLengthUnit), CInt(Options.Current.Digits.RebarTotalLengthDigits)).ToString
                Dim ed As String = Math.Round(Units.Convert(mark.EndLength_mm, UnitsValue.Millimeters, Options.Current.Units.RebarTotalLengthUnit), CInt(Options.Current.Digits.RebarTotalLengthDigits)).ToString
                s &= sd & "~" & ed

            End Using
        Else
            ' A non-variable mark is built from one rebar handle and shows a single length taken
            ' from StartLength_mm.
            Using mark As Mark = New Mark( _
                HostApplicationServices.WorkingDatabase, xdata.MarkNumber, _
                groupingData, _
                xdata.RebarHandle1, xdata.Description, _
                New Point3d(0, 0, 0), _
                New Point3d(1, 0, 0), _
                1, _
                False)
                ' mark diameter
                s &= Math.Round(Units.Convert(mark.Diameter_mm, UnitsValue.Millimeters, Options.Current.Units.RebarDiameterUnit), CInt(Options.Current.Digits.RebarDiameterDigits)).ToString
                s &= " / S"
                ' mark total length
                s &= "  L = "
                s &= Math.Round(Units.Convert(mark.StartLength_mm, UnitsValue.Millimeters, Options.Current.Units.RebarTotalLengthUnit), CInt(Options.Current.Digits.RebarTotalLengthDigits)).ToString
            End Using
        End If
        Return s
    End Function

    ''' <summary>
    ''' Dimension mode is selected even if the pick is cancelled; the status then stays as it was,
    ''' so a lost or notconnected link keeps OK disabled.
    ''' </summary>
    Private Sub ButtonDimension_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDimension.Click
        RadioButtonDimension.Checked = True
        If TryGetDimension() Then
            DimensionStatus = Status.found
            SetLabelDimension(DimensionStatus)
        End If
        CheckButtonOk()
    End Sub

    ''' <summary>
    ''' Prompts for a dimension and, on PromptStatus.OK, stores its handle and measurement; on any
    ''' other status no Return runs, so the function returns False and the stored values stay
    ''' unchanged.
    ''' </summary>
    Private Function TryGetDimension() As Boolean
        Dim result As PromptEntityResult = ae.GetDimension()
        If result.Status = PromptStatus.OK Then
            Using ts As Transaction = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.TransactionManager.StartTransaction
                ' The object is opened inside the transaction, and committing only closes the
                ' read.
                Dim [dim] As Dimension = result.ObjectId.GetObject(OpenMode.ForRead)
                Me.DimensionHandle = [dim].Handle
                Me.DimensionMeasurement_ud = [dim].Measurement
                ts.Commit()
            End Using
            Return True
        End If
    End Function

    ''' <summary>
    ''' For found, the text shows the measurement converted to ExtensionUnit with its short unit
    ''' name, e.g. linked, E = 250 mm.
    ''' </summary>
    Private Sub SetLabelDimension(ByVal status As Status)
        Select Case status
            Case status.found
                Dim s As String = "linked"
                s &= vbNewLine & "E = "
                s &= Math.Round(Units.Convert(Me.DimensionMeasurement_ud, _
                    Options.Current.Units.ModelUnit, Options.Current.Units.ExtensionUnit), _
                    CInt(Options.Current.Digits.ExtensionDigits)).ToString
                s &= " " & Units.ShortName(Options.Current.Units.ExtensionUnit)
                LabelDimension.Text = s
            Case status.lost
                LabelDimension.Text = "connection lost" & vbNewLine & "E = ...?"
            Case status.notconnected
                LabelDimension.Text = "not linked"
        End Select
    End Sub

    ''' <summary>
    ''' Runs after every change that can affect validity, so OK is enabled only while
    ''' AllDataAreValid holds.
    ''' </summary>
    Private Sub CheckButtonOk()
        If AllDataAreValid() Then
            ButtonOk.Enabled = True
        Else
            ButtonOk.Enabled = False
        End If
    End Sub

    Private Function AllDataAreValid() As Boolean
        ' n, a and b are limited by their KeyPress filters only
        If Utility.IsNumericNegative(Me.TextBoxSpacing_cu.Text) Then Return False
        ' The extension text is checked only in manual mode, since dimension mode takes its value
        ' from the dimension.
        If RadioButtonManual.Checked And Utility.IsNumericNegative(TextBoxExtension_cu.Text) Then Return False
        If Utility.IsNumericPositive(TextBoxScale.Text) = False Then Return False
        ' In dimension mode a dimension must currently be resolved; a lost or never-picked link
        ' blocks OK.
        If RadioButtonDimension.Checked And DimensionStatus <> Status.found Then Return False
        Return True
    End Function

#Region "KeyPress"
    ' KeyPress handlers control what characters can be entered by the user.

    Private Sub RadioButtonManual_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles RadioButtonManual.KeyPress
        ' Defeat [Spacebar] function of selecting/deselecting the radio button
        PerformEnterOKEscapeCancel(e)
        ' Setting Handled after the helper suppresses every key, including Space, so the key
        ' cannot toggle the radio button; Enter and Esc still act.
        e.Handled = True
    End Sub

    Private Sub TextBoxn_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBoxn.KeyPress
        ' Keys accepted by IsNumberEntryKeyChar pass through untouched; any other key may trigger
        ' Enter/Esc and is then discarded.
        If Utility.IsNumberEntryKeyChar(e.KeyChar) = True Then Exit Sub
        PerformEnterOKEscapeCancel(e)
        e.Handled = True
    End Sub

    Private Sub TextBoxa_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBoxa.KeyPress
        If Utility.IsNumberEntryKeyChar(e.KeyChar) = True Then Exit Sub
        PerformEnterOKEscapeCancel(e)
        e.Handled = True
    End Sub

    Private Sub TextBoxb_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBoxb.KeyPress
        If Utility.IsNumberEntryKeyChar(e.KeyChar) = True Then Exit Sub
        PerformEnterOKEscapeCancel(e)
        e.Handled = True
    End Sub

    Private Sub TextBoxSpacing_cu_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBoxSpacing_cu.KeyPress
        ' Spacing, extension and scale use IsNumericEntryKeyChar, a separate filter from the one
        ' used for n, a and b.
        If Utility.IsNumericEntryKeyChar(e.KeyChar) = True Then Exit Sub
        PerformEnterOKEscapeCancel(e)
        e.Handled = True
    End Sub

    Private Sub TextBoxExtension_cu_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBoxExtension_cu.KeyPress
        If Utility.IsNumericEntryKeyChar(e.KeyChar) = True Then Exit Sub
        PerformEnterOKEscapeCancel(e)
        e.Handled = True
    End Sub

    Private Sub RadioButtonDimension_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles RadioButtonDimension.KeyPress
        ' Defeat [Spacebar] function of selecting/deselecting the radio button
        PerformEnterOKEscapeCancel(e)
        e.Handled = True
    End Sub

    Private Sub ButtonDimension_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ButtonDimension.KeyPress
        ' Defeat [Spacebar] function of triggering the button
        PerformEnterOKEscapeCancel(e)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Handled is never set here, so every character reaches the box; only Enter and Esc get their
    ''' extra action.
    ''' </summary>
    Private Sub TextBoxDescription_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBoxDescription.KeyPress
        ' All characters can be entered in the description
        PerformEnterOKEscapeCancel(e)
    End Sub

    Private Sub TextBoxScale_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBoxScale.KeyPress
        If Utility.IsNumericEntryKeyChar(e.KeyChar) = True Then Exit Sub
        PerformEnterOKEscapeCancel(e)
        e.Handled = True
    End Sub

#End Region

#Region "TextChanged"
    ' TextChanged handlers change TextBox color when contents are not compliant.
    ' They also manage CheckButtonOk when changes occur.

    Private Sub TextBoxSpacing_cu_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxSpacing_cu.TextChanged
        ' Recolors first and then re-checks OK, so the color and the button state follow the same
        ' text.
        Utility.RedIfNumericNegative(TextBoxSpacing_cu)
        CheckButtonOk()
    End Sub

    Private Sub TextBoxExtension_cu_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxExtension_cu.TextChanged
        Utility.RedIfNumericNegative(TextBoxExtension_cu)
        CheckButtonOk()
    End Sub

    Private Sub TextBoxScale_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxScale.TextChanged
        ' Scale must be positive, whereas spacing and extension are only rejected when negative.
        Utility.RedIfNotNumericPositive(TextBoxScale)
        CheckButtonOk()
    End Sub

#End Region

    ''' <summary>
    ''' Switching modes changes which validation rules apply, so OK is checked again after the
    ''' extension box is enabled or disabled.
    ''' </summary>
    Private Sub RadioButtonManual_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButtonManual.CheckedChanged
        If RadioButtonManual.Checked Then
            TextBoxExtension_cu.Enabled = True
            ' Focusing and selecting the whole extension lets the user overwrite it at once.
            TextBoxExtension_cu.Focus()
            TextBoxExtension_cu.SelectAll()
        Else
            TextBoxExtension_cu.Enabled = False
        End If
        CheckButtonOk()
    End Sub

End Class
