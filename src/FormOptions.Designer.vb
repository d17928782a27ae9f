<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormOptions
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormOptions))
        Me.ButtonDefault = New System.Windows.Forms.Button()
        Me.ButtonOk = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.TabPageRebars = New System.Windows.Forms.TabPage()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.ComboBoxCrossHairs = New System.Windows.Forms.ComboBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.ComboBoxModality = New System.Windows.Forms.ComboBox()
        Me.TabPageScale = New System.Windows.Forms.TabPage()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.RadioButton40 = New System.Windows.Forms.RadioButton()
        Me.TextBoxCustomScale = New System.Windows.Forms.TextBox()
        Me.RadioButton5 = New System.Windows.Forms.RadioButton()
        Me.RadioButtonCustomScale = New System.Windows.Forms.RadioButton()
        Me.RadioButton10 = New System.Windows.Forms.RadioButton()
        Me.RadioButton250 = New System.Windows.Forms.RadioButton()
        Me.RadioButton20 = New System.Windows.Forms.RadioButton()
        Me.RadioButton200 = New System.Windows.Forms.RadioButton()
        Me.RadioButton25 = New System.Windows.Forms.RadioButton()
        Me.RadioButton100 = New System.Windows.Forms.RadioButton()
        Me.RadioButton50 = New System.Windows.Forms.RadioButton()
        Me.TabPageDigits = New System.Windows.Forms.TabPage()
        Me.ComboBoxExtensionDigits = New System.Windows.Forms.ComboBox()
        Me.ComboBoxSpacingDigits = New System.Windows.Forms.ComboBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.ComboBoxSingleRebarMassDigits = New System.Windows.Forms.ComboBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.ComboBoxRebarDiameterDigits = New System.Windows.Forms.ComboBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.ComboBoxRebarTotalLengthDigits = New System.Windows.Forms.ComboBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.ComboBoxRebarLocalDimensionDigits = New System.Windows.Forms.ComboBox()
        Me.TabPageUnits = New System.Windows.Forms.TabPage()
        Me.ComboBoxExtensionUnits = New System.Windows.Forms.ComboBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.ComboBoxSpacingUnits = New System.Windows.Forms.ComboBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.ComboBoxUnitsOfMass = New System.Windows.Forms.ComboBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.ComboBoxRebarTotalLengthUnit = New System.Windows.Forms.ComboBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.ComboBoxRebarDiameterUnits = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.ComboBoxPartialDimensionUnits = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ComboBoxlayoutUnits = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ComboBoxModelUnits = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPageDimensions = New System.Windows.Forms.TabPage()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.CheckBoxLocalDimension = New System.Windows.Forms.CheckBox()
        Me.CheckBoxHide45 = New System.Windows.Forms.CheckBox()
        Me.CheckBoxIncludeThickness = New System.Windows.Forms.CheckBox()
        Me.CheckBoxHide90 = New System.Windows.Forms.CheckBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.CheckBoxHide135 = New System.Windows.Forms.CheckBox()
        Me.TextBoxUnitarOffset = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TextBoxDimensionsPaperTextHeight = New System.Windows.Forms.TextBox()
        Me.TabPageStirrups = New System.Windows.Forms.TabPage()
        Me.ComboBoxCrosstieHookAngle2 = New System.Windows.Forms.ComboBox()
        Me.ComboBoxCrosstieHookAngle1 = New System.Windows.Forms.ComboBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.ComboBoxStirrupHookPosition = New System.Windows.Forms.ComboBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.TabPageMarks = New System.Windows.Forms.TabPage()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.CheckBoxDisplayE = New System.Windows.Forms.CheckBox()
        Me.CheckBoxDisplayN = New System.Windows.Forms.CheckBox()
        Me.CheckBoxDisplayL = New System.Windows.Forms.CheckBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.TextBoxStartingMark = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.TextBoxMarkPaperTextHeight = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.TabPageCalls = New System.Windows.Forms.TabPage()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.CheckBoxDisplayNotesForCalls = New System.Windows.Forms.CheckBox()
        Me.CheckBoxDisplayDforCalls = New System.Windows.Forms.CheckBox()
        Me.CheckBoxDisplayEforCalls = New System.Windows.Forms.CheckBox()
        Me.CheckBoxDisplayNforCalls = New System.Windows.Forms.CheckBox()
        Me.CheckBoxDisplayLforCalls = New System.Windows.Forms.CheckBox()
        Me.TabPageFont = New System.Windows.Forms.TabPage()
        Me.ButtonFont = New System.Windows.Forms.Button()
        Me.TabPageRebars.SuspendLayout
        Me.GroupBox8.SuspendLayout
        Me.GroupBox3.SuspendLayout
        Me.TabPageScale.SuspendLayout
        Me.GroupBox7.SuspendLayout
        Me.TabPageDigits.SuspendLayout
        Me.TabPageUnits.SuspendLayout
        Me.TabControl1.SuspendLayout
        Me.TabPageDimensions.SuspendLayout
        Me.GroupBox4.SuspendLayout
        Me.TabPageStirrups.SuspendLayout
        Me.TabPageMarks.SuspendLayout
        Me.GroupBox1.SuspendLayout
        Me.GroupBox2.SuspendLayout
        Me.TabPageCalls.SuspendLayout
        Me.GroupBox6.SuspendLayout
        Me.TabPageFont.SuspendLayout
        Me.SuspendLayout
        '
        'ButtonDefault
        '
        Me.ButtonDefault.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.ButtonDefault.Location = New System.Drawing.Point(249, 643)
        Me.ButtonDefault.Margin = New System.Windows.Forms.Padding(2)
        Me.ButtonDefault.Name = "ButtonDefault"
        Me.ButtonDefault.Size = New System.Drawing.Size(150, 44)
        Me.ButtonDefault.TabIndex = 6
        Me.ButtonDefault.Text = "Default"
        Me.ButtonDefault.UseVisualStyleBackColor = true
        '
        'ButtonOk
        '
        Me.ButtonOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.ButtonOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButtonOk.Enabled = false
        Me.ButtonOk.Location = New System.Drawing.Point(455, 643)
        Me.ButtonOk.Margin = New System.Windows.Forms.Padding(6)
        Me.ButtonOk.Name = "ButtonOk"
        Me.ButtonOk.Size = New System.Drawing.Size(150, 44)
        Me.ButtonOk.TabIndex = 1
        Me.ButtonOk.Text = "Ok"
        Me.ButtonOk.UseVisualStyleBackColor = true
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(617, 643)
        Me.ButtonCancel.Margin = New System.Windows.Forms.Padding(6)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(150, 44)
        Me.ButtonCancel.TabIndex = 2
        Me.ButtonCancel.Text = "Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = true
        '
        'TabPageRebars
        '
        Me.TabPageRebars.Controls.Add(Me.GroupBox8)
        Me.TabPageRebars.Controls.Add(Me.GroupBox3)
        Me.TabPageRebars.Location = New System.Drawing.Point(4, 34)
        Me.TabPageRebars.Margin = New System.Windows.Forms.Padding(6)
        Me.TabPageRebars.Name = "TabPageRebars"
        Me.TabPageRebars.Padding = New System.Windows.Forms.Padding(6)
        Me.TabPageRebars.Size = New System.Drawing.Size(770, 579)
        Me.TabPageRebars.TabIndex = 2
        Me.TabPageRebars.Text = "Rebars"
        Me.TabPageRebars.UseVisualStyleBackColor = true
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.ComboBoxCrossHairs)
        Me.GroupBox8.Controls.Add(Me.Label23)
        Me.GroupBox8.Location = New System.Drawing.Point(10, 141)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(444, 104)
        Me.GroupBox8.TabIndex = 11
        Me.GroupBox8.TabStop = false
        Me.GroupBox8.Text = "SecBars"
        '
        'ComboBoxCrossHairs
        '
        Me.ComboBoxCrossHairs.FormattingEnabled = true
        Me.ComboBoxCrossHairs.Items.AddRange(New Object() {"none", "internal x", "external x", "internal +", "external +"})
        Me.ComboBoxCrossHairs.Location = New System.Drawing.Point(193, 38)
        Me.ComboBoxCrossHairs.Name = "ComboBoxCrossHairs"
        Me.ComboBoxCrossHairs.Size = New System.Drawing.Size(175, 33)
        Me.ComboBoxCrossHairs.TabIndex = 1
        '
        'Label23
        '
        Me.Label23.AutoSize = true
        Me.Label23.Location = New System.Drawing.Point(13, 41)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(174, 25)
        Me.Label23.TabIndex = 0
        Me.Label23.Text = "Cross hairs type:"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Label4)
        Me.GroupBox3.Controls.Add(Me.ComboBoxModality)
        Me.GroupBox3.Location = New System.Drawing.Point(9, 9)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(445, 106)
        Me.GroupBox3.TabIndex = 10
        Me.GroupBox3.TabStop = false
        Me.GroupBox3.Text = "Modality for newly created Rebars"
        '
        'Label4
        '
        Me.Label4.AutoSize = true
        Me.Label4.Location = New System.Drawing.Point(9, 44)
        Me.Label4.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(162, 25)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "Rebar modality:"
        '
        'ComboBoxModality
        '
        Me.ComboBoxModality.FormattingEnabled = true
        Me.ComboBoxModality.Items.AddRange(New Object() {"Thin", "Thick", "Double line"})
        Me.ComboBoxModality.Location = New System.Drawing.Point(175, 41)
        Me.ComboBoxModality.Margin = New System.Windows.Forms.Padding(2)
        Me.ComboBoxModality.Name = "ComboBoxModality"
        Me.ComboBoxModality.Size = New System.Drawing.Size(194, 33)
        Me.ComboBoxModality.TabIndex = 4
        '
        'TabPageScale
        '
        Me.TabPageScale.Controls.Add(Me.GroupBox7)
        Me.TabPageScale.Location = New System.Drawing.Point(4, 34)
        Me.TabPageScale.Margin = New System.Windows.Forms.Padding(6)
        Me.TabPageScale.Name = "TabPageScale"
        Me.TabPageScale.Padding = New System.Windows.Forms.Padding(6)
        Me.TabPageScale.Size = New System.Drawing.Size(770, 579)
        Me.TabPageScale.TabIndex = 1
        Me.TabPageScale.Text = "Scale"
        Me.TabPageScale.UseVisualStyleBackColor = true
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.RadioButton40)
        Me.GroupBox7.Controls.Add(Me.TextBoxCustomScale)
        Me.GroupBox7.Controls.Add(Me.RadioButton5)
        Me.GroupBox7.Controls.Add(Me.RadioButtonCustomScale)
        Me.GroupBox7.Controls.Add(Me.RadioButton10)
        Me.GroupBox7.Controls.Add(Me.RadioButton250)
        Me.GroupBox7.Controls.Add(Me.RadioButton20)
        Me.GroupBox7.Controls.Add(Me.RadioButton200)
        Me.GroupBox7.Controls.Add(Me.RadioButton25)
        Me.GroupBox7.Controls.Add(Me.RadioButton100)
        Me.GroupBox7.Controls.Add(Me.RadioButton50)
        Me.GroupBox7.Location = New System.Drawing.Point(9, 20)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(521, 384)
        Me.GroupBox7.TabIndex = 11
        Me.GroupBox7.TabStop = false
        Me.GroupBox7.Text = "Scale for newly created AutoRebar objects"
        '
        'RadioButton40
        '
        Me.RadioButton40.AutoSize = true
        Me.RadioButton40.Location = New System.Drawing.Point(27, 303)
        Me.RadioButton40.Margin = New System.Windows.Forms.Padding(2)
        Me.RadioButton40.Name = "RadioButton40"
        Me.RadioButton40.Size = New System.Drawing.Size(145, 29)
        Me.RadioButton40.TabIndex = 4
        Me.RadioButton40.Text = "Scale 1:40"
        Me.RadioButton40.UseVisualStyleBackColor = true
        '
        'TextBoxCustomScale
        '
        Me.TextBoxCustomScale.Location = New System.Drawing.Point(407, 301)
        Me.TextBoxCustomScale.Margin = New System.Windows.Forms.Padding(2)
        Me.TextBoxCustomScale.Name = "TextBoxCustomScale"
        Me.TextBoxCustomScale.Size = New System.Drawing.Size(80, 31)
        Me.TextBoxCustomScale.TabIndex = 10
        '
        'RadioButton5
        '
        Me.RadioButton5.AutoSize = true
        Me.RadioButton5.Location = New System.Drawing.Point(27, 51)
        Me.RadioButton5.Margin = New System.Windows.Forms.Padding(2)
        Me.RadioButton5.Name = "RadioButton5"
        Me.RadioButton5.Size = New System.Drawing.Size(133, 29)
        Me.RadioButton5.TabIndex = 0
        Me.RadioButton5.Text = "Scale 1:5"
        Me.RadioButton5.UseVisualStyleBackColor = true
        '
        'RadioButtonCustomScale
        '
        Me.RadioButtonCustomScale.AutoSize = true
        Me.RadioButtonCustomScale.Location = New System.Drawing.Point(275, 303)
        Me.RadioButtonCustomScale.Margin = New System.Windows.Forms.Padding(2)
        Me.RadioButtonCustomScale.Name = "RadioButtonCustomScale"
        Me.RadioButtonCustomScale.Size = New System.Drawing.Size(121, 29)
        Me.RadioButtonCustomScale.TabIndex = 9
        Me.RadioButtonCustomScale.Text = "Scale 1:"
        Me.RadioButtonCustomScale.UseVisualStyleBackColor = true
        '
        'RadioButton10
        '
        Me.RadioButton10.AutoSize = true
        Me.RadioButton10.Location = New System.Drawing.Point(27, 113)
        Me.RadioButton10.Margin = New System.Windows.Forms.Padding(2)
        Me.RadioButton10.Name = "RadioButton10"
        Me.RadioButton10.Size = New System.Drawing.Size(145, 29)
        Me.RadioButton10.TabIndex = 1
        Me.RadioButton10.Text = "Scale 1:10"
        Me.RadioButton10.UseVisualStyleBackColor = true
        '
        'RadioButton250
        '
        Me.RadioButton250.AutoSize = true
        Me.RadioButton250.Location = New System.Drawing.Point(275, 240)
        Me.RadioButton250.Margin = New System.Windows.Forms.Padding(2)
        Me.RadioButton250.Name = "RadioButton250"
        Me.RadioButton250.Size = New System.Drawing.Size(157, 29)
        Me.RadioButton250.TabIndex = 8
        Me.RadioButton250.Text = "Scale 1:250"
        Me.RadioButton250.UseVisualStyleBackColor = true
        '
        'RadioButton20
        '
        Me.RadioButton20.AutoSize = true
        Me.RadioButton20.Location = New System.Drawing.Point(27, 174)
        Me.RadioButton20.Margin = New System.Windows.Forms.Padding(2)
        Me.RadioButton20.Name = "RadioButton20"
        Me.RadioButton20.Size = New System.Drawing.Size(145, 29)
        Me.RadioButton20.TabIndex = 2
        Me.RadioButton20.Text = "Scale 1:20"
        Me.RadioButton20.UseVisualStyleBackColor = true
        '
        'RadioButton200
        '
        Me.RadioButton200.AutoSize = true
        Me.RadioButton200.Location = New System.Drawing.Point(275, 174)
        Me.RadioButton200.Margin = New System.Windows.Forms.Padding(2)
        Me.RadioButton200.Name = "RadioButton200"
        Me.RadioButton200.Size = New System.Drawing.Size(157, 29)
        Me.RadioButton200.TabIndex = 7
        Me.RadioButton200.Text = "Scale 1:200"&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)
        Me.RadioButton200.UseVisualStyleBackColor = true
        '
        'RadioButton25
        '
        Me.RadioButton25.AutoSize = true
        Me.RadioButton25.Location = New System.Drawing.Point(27, 240)
        Me.RadioButton25.Margin = New System.Windows.Forms.Padding(2)
        Me.RadioButton25.Name = "RadioButton25"
        Me.RadioButton25.Size = New System.Drawing.Size(145, 29)
        Me.RadioButton25.TabIndex = 3
        Me.RadioButton25.Text = "Scale 1:25"
        Me.RadioButton25.UseVisualStyleBackColor = true
        '
        'RadioButton100
        '
        Me.RadioButton100.AutoSize = true
        Me.RadioButton100.Location = New System.Drawing.Point(275, 113)
        Me.RadioButton100.Margin = New System.Windows.Forms.Padding(2)
        Me.RadioButton100.Name = "RadioButton100"
        Me.RadioButton100.Size = New System.Drawing.Size(157, 29)
        Me.RadioButton100.TabIndex = 6
        Me.RadioButton100.Text = "Scale 1:100"
        Me.RadioButton100.UseVisualStyleBackColor = true
        '
        'RadioButton50
        '
        Me.RadioButton50.AutoSize = true
        Me.RadioButton50.Location = New System.Drawing.Point(275, 51)
        Me.RadioButton50.Margin = New System.Windows.Forms.Padding(2)
        Me.RadioButton50.Name = "RadioButton50"
        Me.RadioButton50.Size = New System.Drawing.Size(145, 29)
        Me.RadioButton50.TabIndex = 5
        Me.RadioButton50.Text = "Scale 1:50"
        Me.RadioButton50.UseVisualStyleBackColor = true
        '
        'TabPageDigits
        '
        Me.TabPageDigits.Controls.Add(Me.ComboBoxExtensionDigits)
        Me.TabPageDigits.Controls.Add(Me.ComboBoxSpacingDigits)
        Me.TabPageDigits.Controls.Add(Me.Label22)
        Me.TabPageDigits.Controls.Add(Me.Label21)
        Me.TabPageDigits.Controls.Add(Me.ComboBoxSingleRebarMassDigits)
        Me.TabPageDigits.Controls.Add(Me.Label13)
        Me.TabPageDigits.Controls.Add(Me.ComboBoxRebarDiameterDigits)
        Me.TabPageDigits.Controls.Add(Me.Label11)
        Me.TabPageDigits.Controls.Add(Me.ComboBoxRebarTotalLengthDigits)
        Me.TabPageDigits.Controls.Add(Me.Label10)
        Me.TabPageDigits.Controls.Add(Me.Label5)
        Me.TabPageDigits.Controls.Add(Me.ComboBoxRebarLocalDimensionDigits)
        Me.TabPageDigits.Location = New System.Drawing.Point(4, 34)
        Me.TabPageDigits.Margin = New System.Windows.Forms.Padding(6)
        Me.TabPageDigits.Name = "TabPageDigits"
        Me.TabPageDigits.Size = New System.Drawing.Size(770, 579)
        Me.TabPageDigits.TabIndex = 4
        Me.TabPageDigits.Text = "Digits"
        Me.TabPageDigits.UseVisualStyleBackColor = true
        '
        'ComboBoxExtensionDigits
        '
        Me.ComboBoxExtensionDigits.FormattingEnabled = true
        Me.ComboBoxExtensionDigits.Items.AddRange(New Object() {"0", "0.0", "0.00", "0.000", "0.0000"})
        Me.ComboBoxExtensionDigits.Location = New System.Drawing.Point(254, 236)
        Me.ComboBoxExtensionDigits.Name = "ComboBoxExtensionDigits"
        Me.ComboBoxExtensionDigits.Size = New System.Drawing.Size(214, 33)
        Me.ComboBoxExtensionDigits.TabIndex = 13
        '
        'ComboBoxSpacingDigits
        '
        Me.ComboBoxSpacingDigits.FormattingEnabled = true
        Me.ComboBoxSpacingDigits.Items.AddRange(New Object() {"0", "0.0", "0.00", "0.000", "0.0000"})
        Me.ComboBoxSpacingDigits.Location = New System.Drawing.Point(252, 189)
        Me.ComboBoxSpacingDigits.Name = "ComboBoxSpacingDigits"
        Me.ComboBoxSpacingDigits.Size = New System.Drawing.Size(216, 33)
        Me.ComboBoxSpacingDigits.TabIndex = 12
        '
        'Label22
        '
        Me.Label22.AutoSize = true
        Me.Label22.Location = New System.Drawing.Point(16, 239)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(232, 25)
        Me.Label22.TabIndex = 11
        Me.Label22.Text = "Rebar extension digits:"
        '
        'Label21
        '
        Me.Label21.AutoSize = true
        Me.Label21.Location = New System.Drawing.Point(16, 192)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(214, 25)
        Me.Label21.TabIndex = 10
        Me.Label21.Text = "Rebar spacing digits:"
        '
        'ComboBoxSingleRebarMassDigits
        '
        Me.ComboBoxSingleRebarMassDigits.FormattingEnabled = true
        Me.ComboBoxSingleRebarMassDigits.Items.AddRange(New Object() {"0", "0.0", "0.00", "0.000", "0.0000"})
        Me.ComboBoxSingleRebarMassDigits.Location = New System.Drawing.Point(268, 288)
        Me.ComboBoxSingleRebarMassDigits.Margin = New System.Windows.Forms.Padding(6)
        Me.ComboBoxSingleRebarMassDigits.Name = "ComboBoxSingleRebarMassDigits"
        Me.ComboBoxSingleRebarMassDigits.Size = New System.Drawing.Size(200, 33)
        Me.ComboBoxSingleRebarMassDigits.TabIndex = 9
        '
        'Label13
        '
        Me.Label13.AutoSize = true
        Me.Label13.Location = New System.Drawing.Point(16, 291)
        Me.Label13.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(248, 25)
        Me.Label13.TabIndex = 8
        Me.Label13.Text = "Single rebar mass digits:"
        '
        'ComboBoxRebarDiameterDigits
        '
        Me.ComboBoxRebarDiameterDigits.FormattingEnabled = true
        Me.ComboBoxRebarDiameterDigits.Items.AddRange(New Object() {"0", "0.0", "0.00", "0.000", "0.0000"})
        Me.ComboBoxRebarDiameterDigits.Location = New System.Drawing.Point(252, 83)
        Me.ComboBoxRebarDiameterDigits.Margin = New System.Windows.Forms.Padding(6)
        Me.ComboBoxRebarDiameterDigits.Name = "ComboBoxRebarDiameterDigits"
        Me.ComboBoxRebarDiameterDigits.Size = New System.Drawing.Size(216, 33)
        Me.ComboBoxRebarDiameterDigits.TabIndex = 7
        '
        'Label11
        '
        Me.Label11.AutoSize = true
        Me.Label11.Location = New System.Drawing.Point(16, 86)
        Me.Label11.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(222, 25)
        Me.Label11.TabIndex = 6
        Me.Label11.Text = "Rebar diameter digits:"
        '
        'ComboBoxRebarTotalLengthDigits
        '
        Me.ComboBoxRebarTotalLengthDigits.FormattingEnabled = true
        Me.ComboBoxRebarTotalLengthDigits.Items.AddRange(New Object() {"0", "0.0", "0.00", "0.000", "0.0000"})
        Me.ComboBoxRebarTotalLengthDigits.Location = New System.Drawing.Point(268, 135)
        Me.ComboBoxRebarTotalLengthDigits.Margin = New System.Windows.Forms.Padding(6)
        Me.ComboBoxRebarTotalLengthDigits.Name = "ComboBoxRebarTotalLengthDigits"
        Me.ComboBoxRebarTotalLengthDigits.Size = New System.Drawing.Size(200, 33)
        Me.ComboBoxRebarTotalLengthDigits.TabIndex = 5
        '
        'Label10
        '
        Me.Label10.AutoSize = true
        Me.Label10.Location = New System.Drawing.Point(16, 138)
        Me.Label10.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(245, 25)
        Me.Label10.TabIndex = 4
        Me.Label10.Text = "Rebar total length digits:"
        '
        'Label5
        '
        Me.Label5.AutoSize = true
        Me.Label5.Location = New System.Drawing.Point(16, 38)
        Me.Label5.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(288, 25)
        Me.Label5.TabIndex = 3
        Me.Label5.Text = "Rebar local dimension digits:"
        '
        'ComboBoxRebarLocalDimensionDigits
        '
        Me.ComboBoxRebarLocalDimensionDigits.FormattingEnabled = true
        Me.ComboBoxRebarLocalDimensionDigits.Items.AddRange(New Object() {"0", "0.0", "0.00", "0.000", "0.0000"})
        Me.ComboBoxRebarLocalDimensionDigits.Location = New System.Drawing.Point(324, 35)
        Me.ComboBoxRebarLocalDimensionDigits.Margin = New System.Windows.Forms.Padding(2)
        Me.ComboBoxRebarLocalDimensionDigits.Name = "ComboBoxRebarLocalDimensionDigits"
        Me.ComboBoxRebarLocalDimensionDigits.Size = New System.Drawing.Size(144, 33)
        Me.ComboBoxRebarLocalDimensionDigits.TabIndex = 2
        '
        'TabPageUnits
        '
        Me.TabPageUnits.Controls.Add(Me.ComboBoxExtensionUnits)
        Me.TabPageUnits.Controls.Add(Me.Label18)
        Me.TabPageUnits.Controls.Add(Me.ComboBoxSpacingUnits)
        Me.TabPageUnits.Controls.Add(Me.Label17)
        Me.TabPageUnits.Controls.Add(Me.ComboBoxUnitsOfMass)
        Me.TabPageUnits.Controls.Add(Me.Label12)
        Me.TabPageUnits.Controls.Add(Me.ComboBoxRebarTotalLengthUnit)
        Me.TabPageUnits.Controls.Add(Me.Label9)
        Me.TabPageUnits.Controls.Add(Me.ComboBoxRebarDiameterUnits)
        Me.TabPageUnits.Controls.Add(Me.Label7)
        Me.TabPageUnits.Controls.Add(Me.ComboBoxPartialDimensionUnits)
        Me.TabPageUnits.Controls.Add(Me.Label3)
        Me.TabPageUnits.Controls.Add(Me.ComboBoxlayoutUnits)
        Me.TabPageUnits.Controls.Add(Me.Label2)
        Me.TabPageUnits.Controls.Add(Me.ComboBoxModelUnits)
        Me.TabPageUnits.Controls.Add(Me.Label1)
        Me.TabPageUnits.Location = New System.Drawing.Point(4, 34)
        Me.TabPageUnits.Margin = New System.Windows.Forms.Padding(6)
        Me.TabPageUnits.Name = "TabPageUnits"
        Me.TabPageUnits.Padding = New System.Windows.Forms.Padding(6)
        Me.TabPageUnits.Size = New System.Drawing.Size(770, 579)
        Me.TabPageUnits.TabIndex = 0
        Me.TabPageUnits.Text = "Units"
        Me.TabPageUnits.UseVisualStyleBackColor = true
        '
        'ComboBoxExtensionUnits
        '
        Me.ComboBoxExtensionUnits.FormattingEnabled = true
        Me.ComboBoxExtensionUnits.Items.AddRange(New Object() {"Meters", "Millimeters", "Centimeters", "Inches", "Feet"})
        Me.ComboBoxExtensionUnits.Location = New System.Drawing.Point(195, 386)
        Me.ComboBoxExtensionUnits.Name = "ComboBoxExtensionUnits"
        Me.ComboBoxExtensionUnits.Size = New System.Drawing.Size(287, 33)
        Me.ComboBoxExtensionUnits.TabIndex = 15
        '
        'Label18
        '
        Me.Label18.AutoSize = true
        Me.Label18.Location = New System.Drawing.Point(24, 389)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(165, 25)
        Me.Label18.TabIndex = 14
        Me.Label18.Text = "Extension units:"
        '
        'ComboBoxSpacingUnits
        '
        Me.ComboBoxSpacingUnits.FormattingEnabled = true
        Me.ComboBoxSpacingUnits.Items.AddRange(New Object() {"Meters", "Millimeters", "Centimeters", "Inches", "Feet"})
        Me.ComboBoxSpacingUnits.Location = New System.Drawing.Point(246, 329)
        Me.ComboBoxSpacingUnits.Name = "ComboBoxSpacingUnits"
        Me.ComboBoxSpacingUnits.Size = New System.Drawing.Size(236, 33)
        Me.ComboBoxSpacingUnits.TabIndex = 13
        '
        'Label17
        '
        Me.Label17.AutoSize = true
        Me.Label17.Location = New System.Drawing.Point(24, 332)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(209, 25)
        Me.Label17.TabIndex = 12
        Me.Label17.Text = "Rebar spacing units:"
        '
        'ComboBoxUnitsOfMass
        '
        Me.ComboBoxUnitsOfMass.FormattingEnabled = true
        Me.ComboBoxUnitsOfMass.Items.AddRange(New Object() {"Kilograms", "Pounds"})
        Me.ComboBoxUnitsOfMass.Location = New System.Drawing.Point(204, 443)
        Me.ComboBoxUnitsOfMass.Margin = New System.Windows.Forms.Padding(6)
        Me.ComboBoxUnitsOfMass.Name = "ComboBoxUnitsOfMass"
        Me.ComboBoxUnitsOfMass.Size = New System.Drawing.Size(278, 33)
        Me.ComboBoxUnitsOfMass.TabIndex = 11
        '
        'Label12
        '
        Me.Label12.AutoSize = true
        Me.Label12.Location = New System.Drawing.Point(24, 449)
        Me.Label12.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(148, 25)
        Me.Label12.TabIndex = 10
        Me.Label12.Text = "Units of mass:"
        '
        'ComboBoxRebarTotalLengthUnit
        '
        Me.ComboBoxRebarTotalLengthUnit.FormattingEnabled = true
        Me.ComboBoxRebarTotalLengthUnit.Items.AddRange(New Object() {"Meters", "Millimeters", "Centimeters", "Inches", "Feet"})
        Me.ComboBoxRebarTotalLengthUnit.Location = New System.Drawing.Point(270, 269)
        Me.ComboBoxRebarTotalLengthUnit.Margin = New System.Windows.Forms.Padding(6)
        Me.ComboBoxRebarTotalLengthUnit.Name = "ComboBoxRebarTotalLengthUnit"
        Me.ComboBoxRebarTotalLengthUnit.Size = New System.Drawing.Size(212, 33)
        Me.ComboBoxRebarTotalLengthUnit.TabIndex = 9
        '
        'Label9
        '
        Me.Label9.AutoSize = true
        Me.Label9.Location = New System.Drawing.Point(24, 275)
        Me.Label9.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(240, 25)
        Me.Label9.TabIndex = 8
        Me.Label9.Text = "Rebar total length units:"
        '
        'ComboBoxRebarDiameterUnits
        '
        Me.ComboBoxRebarDiameterUnits.FormattingEnabled = true
        Me.ComboBoxRebarDiameterUnits.Items.AddRange(New Object() {"Meters", "Millimeters", "Centimeters", "Inches", "Feet"})
        Me.ComboBoxRebarDiameterUnits.Location = New System.Drawing.Point(246, 212)
        Me.ComboBoxRebarDiameterUnits.Margin = New System.Windows.Forms.Padding(6)
        Me.ComboBoxRebarDiameterUnits.Name = "ComboBoxRebarDiameterUnits"
        Me.ComboBoxRebarDiameterUnits.Size = New System.Drawing.Size(236, 33)
        Me.ComboBoxRebarDiameterUnits.TabIndex = 7
        '
        'Label7
        '
        Me.Label7.AutoSize = true
        Me.Label7.Location = New System.Drawing.Point(24, 217)
        Me.Label7.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(217, 25)
        Me.Label7.TabIndex = 6
        Me.Label7.Text = "Rebar diameter units:"
        '
        'ComboBoxPartialDimensionUnits
        '
        Me.ComboBoxPartialDimensionUnits.FormattingEnabled = true
        Me.ComboBoxPartialDimensionUnits.Items.AddRange(New Object() {"Meters", "Millimeters", "Centimeters", "Inches", "Feet"})
        Me.ComboBoxPartialDimensionUnits.Location = New System.Drawing.Point(326, 154)
        Me.ComboBoxPartialDimensionUnits.Margin = New System.Windows.Forms.Padding(6)
        Me.ComboBoxPartialDimensionUnits.Name = "ComboBoxPartialDimensionUnits"
        Me.ComboBoxPartialDimensionUnits.Size = New System.Drawing.Size(156, 33)
        Me.ComboBoxPartialDimensionUnits.TabIndex = 5
        '
        'Label3
        '
        Me.Label3.AutoSize = true
        Me.Label3.Location = New System.Drawing.Point(24, 160)
        Me.Label3.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(294, 25)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Rebar local dimensions units:"
        '
        'ComboBoxlayoutUnits
        '
        Me.ComboBoxlayoutUnits.FormattingEnabled = true
        Me.ComboBoxlayoutUnits.Items.AddRange(New Object() {"Millimeters", "Inches"})
        Me.ComboBoxlayoutUnits.Location = New System.Drawing.Point(264, 92)
        Me.ComboBoxlayoutUnits.Margin = New System.Windows.Forms.Padding(6)
        Me.ComboBoxlayoutUnits.Name = "ComboBoxlayoutUnits"
        Me.ComboBoxlayoutUnits.Size = New System.Drawing.Size(218, 33)
        Me.ComboBoxlayoutUnits.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.AutoSize = true
        Me.Label2.Location = New System.Drawing.Point(24, 96)
        Me.Label2.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(232, 25)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Layout units represent:"
        '
        'ComboBoxModelUnits
        '
        Me.ComboBoxModelUnits.FormattingEnabled = true
        Me.ComboBoxModelUnits.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.ComboBoxModelUnits.Items.AddRange(New Object() {"Meters", "Millimeters", "Centimeters", "Inches", "Feet"})
        Me.ComboBoxModelUnits.Location = New System.Drawing.Point(260, 35)
        Me.ComboBoxModelUnits.Margin = New System.Windows.Forms.Padding(6)
        Me.ComboBoxModelUnits.Name = "ComboBoxModelUnits"
        Me.ComboBoxModelUnits.Size = New System.Drawing.Size(222, 33)
        Me.ComboBoxModelUnits.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = true
        Me.Label1.Location = New System.Drawing.Point(24, 42)
        Me.Label1.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(226, 25)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Model units represent:"
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPageUnits)
        Me.TabControl1.Controls.Add(Me.TabPageDigits)
        Me.TabControl1.Controls.Add(Me.TabPageScale)
        Me.TabControl1.Controls.Add(Me.TabPageRebars)
        Me.TabControl1.Controls.Add(Me.TabPageDimensions)
        Me.TabControl1.Controls.Add(Me.TabPageStirrups)
        Me.TabControl1.Controls.Add(Me.TabPageMarks)
        Me.TabControl1.Controls.Add(Me.TabPageCalls)
        Me.TabControl1.Controls.Add(Me.TabPageFont)
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Margin = New System.Windows.Forms.Padding(6)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(778, 617)
        Me.TabControl1.TabIndex = 0
        '
        'TabPageDimensions
        '
        Me.TabPageDimensions.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.TabPageDimensions.Controls.Add(Me.GroupBox5)
        Me.TabPageDimensions.Controls.Add(Me.GroupBox4)
        Me.TabPageDimensions.Location = New System.Drawing.Point(4, 34)
        Me.TabPageDimensions.Name = "TabPageDimensions"
        Me.TabPageDimensions.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageDimensions.Size = New System.Drawing.Size(770, 579)
        Me.TabPageDimensions.TabIndex = 7
        Me.TabPageDimensions.Text = "Dimensions"
        Me.TabPageDimensions.UseVisualStyleBackColor = true
        '
        'GroupBox5
        '
        Me.GroupBox5.BackgroundImage = CType(resources.GetObject("GroupBox5.BackgroundImage"),System.Drawing.Image)
        Me.GroupBox5.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.GroupBox5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox5.Location = New System.Drawing.Point(3, 216)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(764, 360)
        Me.GroupBox5.TabIndex = 28
        Me.GroupBox5.TabStop = false
        Me.GroupBox5.Text = "Dimensioning Criteria"
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.CheckBoxLocalDimension)
        Me.GroupBox4.Controls.Add(Me.CheckBoxHide45)
        Me.GroupBox4.Controls.Add(Me.CheckBoxIncludeThickness)
        Me.GroupBox4.Controls.Add(Me.CheckBoxHide90)
        Me.GroupBox4.Controls.Add(Me.Label8)
        Me.GroupBox4.Controls.Add(Me.CheckBoxHide135)
        Me.GroupBox4.Controls.Add(Me.TextBoxUnitarOffset)
        Me.GroupBox4.Controls.Add(Me.Label6)
        Me.GroupBox4.Controls.Add(Me.TextBoxDimensionsPaperTextHeight)
        Me.GroupBox4.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox4.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(764, 213)
        Me.GroupBox4.TabIndex = 27
        Me.GroupBox4.TabStop = false
        Me.GroupBox4.Text = "Dimensions"
        '
        'CheckBoxLocalDimension
        '
        Me.CheckBoxLocalDimension.AutoSize = true
        Me.CheckBoxLocalDimension.Location = New System.Drawing.Point(14, 29)
        Me.CheckBoxLocalDimension.Margin = New System.Windows.Forms.Padding(2)
        Me.CheckBoxLocalDimension.Name = "CheckBoxLocalDimension"
        Me.CheckBoxLocalDimension.Size = New System.Drawing.Size(259, 29)
        Me.CheckBoxLocalDimension.TabIndex = 18
        Me.CheckBoxLocalDimension.Text = "Draw local dimensions"
        Me.CheckBoxLocalDimension.UseVisualStyleBackColor = true
        '
        'CheckBoxHide45
        '
        Me.CheckBoxHide45.AutoSize = true
        Me.CheckBoxHide45.Location = New System.Drawing.Point(358, 29)
        Me.CheckBoxHide45.Margin = New System.Windows.Forms.Padding(6)
        Me.CheckBoxHide45.Name = "CheckBoxHide45"
        Me.CheckBoxHide45.Size = New System.Drawing.Size(126, 29)
        Me.CheckBoxHide45.TabIndex = 19
        Me.CheckBoxHide45.Text = "Hide 45°"
        Me.CheckBoxHide45.UseVisualStyleBackColor = true
        '
        'CheckBoxIncludeThickness
        '
        Me.CheckBoxIncludeThickness.AutoSize = true
        Me.CheckBoxIncludeThickness.Location = New System.Drawing.Point(13, 164)
        Me.CheckBoxIncludeThickness.Name = "CheckBoxIncludeThickness"
        Me.CheckBoxIncludeThickness.Size = New System.Drawing.Size(274, 29)
        Me.CheckBoxIncludeThickness.TabIndex = 26
        Me.CheckBoxIncludeThickness.Text = "Include Rebar thickness"
        Me.CheckBoxIncludeThickness.UseVisualStyleBackColor = true
        '
        'CheckBoxHide90
        '
        Me.CheckBoxHide90.AutoSize = true
        Me.CheckBoxHide90.Location = New System.Drawing.Point(358, 73)
        Me.CheckBoxHide90.Margin = New System.Windows.Forms.Padding(6)
        Me.CheckBoxHide90.Name = "CheckBoxHide90"
        Me.CheckBoxHide90.Size = New System.Drawing.Size(126, 29)
        Me.CheckBoxHide90.TabIndex = 20
        Me.CheckBoxHide90.Text = "Hide 90°"
        Me.CheckBoxHide90.UseVisualStyleBackColor = true
        '
        'Label8
        '
        Me.Label8.AutoSize = true
        Me.Label8.Location = New System.Drawing.Point(8, 121)
        Me.Label8.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(238, 25)
        Me.Label8.TabIndex = 25
        Me.Label8.Text = "Unitar offset from rebar:"
        '
        'CheckBoxHide135
        '
        Me.CheckBoxHide135.AutoSize = true
        Me.CheckBoxHide135.Location = New System.Drawing.Point(358, 119)
        Me.CheckBoxHide135.Margin = New System.Windows.Forms.Padding(6)
        Me.CheckBoxHide135.Name = "CheckBoxHide135"
        Me.CheckBoxHide135.Size = New System.Drawing.Size(138, 29)
        Me.CheckBoxHide135.TabIndex = 21
        Me.CheckBoxHide135.Text = "Hide 135°"
        Me.CheckBoxHide135.UseVisualStyleBackColor = true
        '
        'TextBoxUnitarOffset
        '
        Me.TextBoxUnitarOffset.Location = New System.Drawing.Point(250, 116)
        Me.TextBoxUnitarOffset.Margin = New System.Windows.Forms.Padding(2)
        Me.TextBoxUnitarOffset.Name = "TextBoxUnitarOffset"
        Me.TextBoxUnitarOffset.Size = New System.Drawing.Size(60, 31)
        Me.TextBoxUnitarOffset.TabIndex = 24
        '
        'Label6
        '
        Me.Label6.AutoSize = true
        Me.Label6.Location = New System.Drawing.Point(8, 75)
        Me.Label6.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(181, 25)
        Me.Label6.TabIndex = 22
        Me.Label6.Text = "Paper text height:"
        '
        'TextBoxDimensionsPaperTextHeight
        '
        Me.TextBoxDimensionsPaperTextHeight.Location = New System.Drawing.Point(196, 69)
        Me.TextBoxDimensionsPaperTextHeight.Margin = New System.Windows.Forms.Padding(2)
        Me.TextBoxDimensionsPaperTextHeight.Name = "TextBoxDimensionsPaperTextHeight"
        Me.TextBoxDimensionsPaperTextHeight.Size = New System.Drawing.Size(52, 31)
        Me.TextBoxDimensionsPaperTextHeight.TabIndex = 23
        '
        'TabPageStirrups
        '
        Me.TabPageStirrups.Controls.Add(Me.ComboBoxCrosstieHookAngle2)
        Me.TabPageStirrups.Controls.Add(Me.ComboBoxCrosstieHookAngle1)
        Me.TabPageStirrups.Controls.Add(Me.Label16)
        Me.TabPageStirrups.Controls.Add(Me.Label15)
        Me.TabPageStirrups.Controls.Add(Me.ComboBoxStirrupHookPosition)
        Me.TabPageStirrups.Controls.Add(Me.Label14)
        Me.TabPageStirrups.Location = New System.Drawing.Point(4, 34)
        Me.TabPageStirrups.Name = "TabPageStirrups"
        Me.TabPageStirrups.Size = New System.Drawing.Size(770, 579)
        Me.TabPageStirrups.TabIndex = 5
        Me.TabPageStirrups.Text = "Stirrups"
        Me.TabPageStirrups.UseVisualStyleBackColor = true
        '
        'ComboBoxCrosstieHookAngle2
        '
        Me.ComboBoxCrosstieHookAngle2.FormattingEnabled = true
        Me.ComboBoxCrosstieHookAngle2.Items.AddRange(New Object() {"90°", "120°", "135°", "180°"})
        Me.ComboBoxCrosstieHookAngle2.Location = New System.Drawing.Point(247, 127)
        Me.ComboBoxCrosstieHookAngle2.Name = "ComboBoxCrosstieHookAngle2"
        Me.ComboBoxCrosstieHookAngle2.Size = New System.Drawing.Size(121, 33)
        Me.ComboBoxCrosstieHookAngle2.TabIndex = 5
        '
        'ComboBoxCrosstieHookAngle1
        '
        Me.ComboBoxCrosstieHookAngle1.FormattingEnabled = true
        Me.ComboBoxCrosstieHookAngle1.Items.AddRange(New Object() {"90°", "120°", "135°", "180°"})
        Me.ComboBoxCrosstieHookAngle1.Location = New System.Drawing.Point(247, 76)
        Me.ComboBoxCrosstieHookAngle1.Name = "ComboBoxCrosstieHookAngle1"
        Me.ComboBoxCrosstieHookAngle1.Size = New System.Drawing.Size(121, 33)
        Me.ComboBoxCrosstieHookAngle1.TabIndex = 4
        '
        'Label16
        '
        Me.Label16.AutoSize = true
        Me.Label16.Location = New System.Drawing.Point(20, 130)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(221, 25)
        Me.Label16.TabIndex = 3
        Me.Label16.Text = "Crosstie hook angle 2"
        '
        'Label15
        '
        Me.Label15.AutoSize = true
        Me.Label15.Location = New System.Drawing.Point(20, 79)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(221, 25)
        Me.Label15.TabIndex = 2
        Me.Label15.Text = "Crosstie hook angle 1"
        '
        'ComboBoxStirrupHookPosition
        '
        Me.ComboBoxStirrupHookPosition.FormattingEnabled = true
        Me.ComboBoxStirrupHookPosition.Items.AddRange(New Object() {"TopLeft", "TopRight", "BottomLeft", "BottomRight"})
        Me.ComboBoxStirrupHookPosition.Location = New System.Drawing.Point(235, 20)
        Me.ComboBoxStirrupHookPosition.Name = "ComboBoxStirrupHookPosition"
        Me.ComboBoxStirrupHookPosition.Size = New System.Drawing.Size(162, 33)
        Me.ComboBoxStirrupHookPosition.TabIndex = 1
        '
        'Label14
        '
        Me.Label14.AutoSize = true
        Me.Label14.Location = New System.Drawing.Point(20, 23)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(209, 25)
        Me.Label14.TabIndex = 0
        Me.Label14.Text = "Stirrup hook position"
        '
        'TabPageMarks
        '
        Me.TabPageMarks.Controls.Add(Me.GroupBox1)
        Me.TabPageMarks.Controls.Add(Me.GroupBox2)
        Me.TabPageMarks.Location = New System.Drawing.Point(4, 34)
        Me.TabPageMarks.Name = "TabPageMarks"
        Me.TabPageMarks.Size = New System.Drawing.Size(770, 579)
        Me.TabPageMarks.TabIndex = 6
        Me.TabPageMarks.Text = "Marks"
        Me.TabPageMarks.UseVisualStyleBackColor = true
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.CheckBoxDisplayE)
        Me.GroupBox1.Controls.Add(Me.CheckBoxDisplayN)
        Me.GroupBox1.Controls.Add(Me.CheckBoxDisplayL)
        Me.GroupBox1.Location = New System.Drawing.Point(16, 232)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(505, 210)
        Me.GroupBox1.TabIndex = 15
        Me.GroupBox1.TabStop = false
        Me.GroupBox1.Text = "Display options for newly created Marks"
        '
        'CheckBoxDisplayE
        '
        Me.CheckBoxDisplayE.AutoSize = true
        Me.CheckBoxDisplayE.Location = New System.Drawing.Point(22, 160)
        Me.CheckBoxDisplayE.Name = "CheckBoxDisplayE"
        Me.CheckBoxDisplayE.Size = New System.Drawing.Size(298, 29)
        Me.CheckBoxDisplayE.TabIndex = 14
        Me.CheckBoxDisplayE.Text = "Display E = extension field"
        Me.CheckBoxDisplayE.UseVisualStyleBackColor = true
        '
        'CheckBoxDisplayN
        '
        Me.CheckBoxDisplayN.AutoSize = true
        Me.CheckBoxDisplayN.Location = New System.Drawing.Point(22, 49)
        Me.CheckBoxDisplayN.Name = "CheckBoxDisplayN"
        Me.CheckBoxDisplayN.Size = New System.Drawing.Size(323, 29)
        Me.CheckBoxDisplayN.TabIndex = 12
        Me.CheckBoxDisplayN.Text = "Display N = number of rebars"
        Me.CheckBoxDisplayN.UseVisualStyleBackColor = true
        '
        'CheckBoxDisplayL
        '
        Me.CheckBoxDisplayL.AutoSize = true
        Me.CheckBoxDisplayL.Location = New System.Drawing.Point(22, 103)
        Me.CheckBoxDisplayL.Name = "CheckBoxDisplayL"
        Me.CheckBoxDisplayL.Size = New System.Drawing.Size(296, 29)
        Me.CheckBoxDisplayL.TabIndex = 13
        Me.CheckBoxDisplayL.Text = "Display L = length of rebar"
        Me.CheckBoxDisplayL.UseVisualStyleBackColor = true
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.TextBoxStartingMark)
        Me.GroupBox2.Controls.Add(Me.Label20)
        Me.GroupBox2.Controls.Add(Me.TextBoxMarkPaperTextHeight)
        Me.GroupBox2.Controls.Add(Me.Label19)
        Me.GroupBox2.Location = New System.Drawing.Point(16, 18)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(505, 181)
        Me.GroupBox2.TabIndex = 11
        Me.GroupBox2.TabStop = false
        Me.GroupBox2.Text = "Mark Data"
        '
        'TextBoxStartingMark
        '
        Me.TextBoxStartingMark.Location = New System.Drawing.Point(361, 97)
        Me.TextBoxStartingMark.Name = "TextBoxStartingMark"
        Me.TextBoxStartingMark.Size = New System.Drawing.Size(84, 31)
        Me.TextBoxStartingMark.TabIndex = 18
        '
        'Label20
        '
        Me.Label20.AutoSize = true
        Me.Label20.Location = New System.Drawing.Point(11, 100)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(317, 25)
        Me.Label20.TabIndex = 17
        Me.Label20.Text = "New Mark numbers start from n."
        '
        'TextBoxMarkPaperTextHeight
        '
        Me.TextBoxMarkPaperTextHeight.Location = New System.Drawing.Point(196, 42)
        Me.TextBoxMarkPaperTextHeight.Margin = New System.Windows.Forms.Padding(2)
        Me.TextBoxMarkPaperTextHeight.Name = "TextBoxMarkPaperTextHeight"
        Me.TextBoxMarkPaperTextHeight.Size = New System.Drawing.Size(52, 31)
        Me.TextBoxMarkPaperTextHeight.TabIndex = 16
        '
        'Label19
        '
        Me.Label19.AutoSize = true
        Me.Label19.Location = New System.Drawing.Point(11, 45)
        Me.Label19.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(181, 25)
        Me.Label19.TabIndex = 15
        Me.Label19.Text = "Paper text height:"
        '
        'TabPageCalls
        '
        Me.TabPageCalls.Controls.Add(Me.GroupBox6)
        Me.TabPageCalls.Location = New System.Drawing.Point(4, 34)
        Me.TabPageCalls.Name = "TabPageCalls"
        Me.TabPageCalls.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageCalls.Size = New System.Drawing.Size(770, 579)
        Me.TabPageCalls.TabIndex = 8
        Me.TabPageCalls.Text = "Calls"
        Me.TabPageCalls.UseVisualStyleBackColor = true
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.CheckBoxDisplayNotesForCalls)
        Me.GroupBox6.Controls.Add(Me.CheckBoxDisplayDforCalls)
        Me.GroupBox6.Controls.Add(Me.CheckBoxDisplayEforCalls)
        Me.GroupBox6.Controls.Add(Me.CheckBoxDisplayNforCalls)
        Me.GroupBox6.Controls.Add(Me.CheckBoxDisplayLforCalls)
        Me.GroupBox6.Location = New System.Drawing.Point(19, 24)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(480, 347)
        Me.GroupBox6.TabIndex = 16
        Me.GroupBox6.TabStop = false
        Me.GroupBox6.Text = "Display options for newly created Calls"
        '
        'CheckBoxDisplayNotesForCalls
        '
        Me.CheckBoxDisplayNotesForCalls.AutoSize = true
        Me.CheckBoxDisplayNotesForCalls.Location = New System.Drawing.Point(20, 287)
        Me.CheckBoxDisplayNotesForCalls.Name = "CheckBoxDisplayNotesForCalls"
        Me.CheckBoxDisplayNotesForCalls.Size = New System.Drawing.Size(174, 29)
        Me.CheckBoxDisplayNotesForCalls.TabIndex = 16
        Me.CheckBoxDisplayNotesForCalls.Text = "Display notes"
        Me.CheckBoxDisplayNotesForCalls.UseVisualStyleBackColor = true
        '
        'CheckBoxDisplayDforCalls
        '
        Me.CheckBoxDisplayDforCalls.AutoSize = true
        Me.CheckBoxDisplayDforCalls.Location = New System.Drawing.Point(20, 71)
        Me.CheckBoxDisplayDforCalls.Name = "CheckBoxDisplayDforCalls"
        Me.CheckBoxDisplayDforCalls.Size = New System.Drawing.Size(282, 29)
        Me.CheckBoxDisplayDforCalls.TabIndex = 15
        Me.CheckBoxDisplayDforCalls.Text = "Display n x (a+b) Φ D / S"
        Me.CheckBoxDisplayDforCalls.UseVisualStyleBackColor = true
        '
        'CheckBoxDisplayEforCalls
        '
        Me.CheckBoxDisplayEforCalls.AutoSize = true
        Me.CheckBoxDisplayEforCalls.Location = New System.Drawing.Point(20, 233)
        Me.CheckBoxDisplayEforCalls.Name = "CheckBoxDisplayEforCalls"
        Me.CheckBoxDisplayEforCalls.Size = New System.Drawing.Size(298, 29)
        Me.CheckBoxDisplayEforCalls.TabIndex = 14
        Me.CheckBoxDisplayEforCalls.Text = "Display E = extension field"
        Me.CheckBoxDisplayEforCalls.UseVisualStyleBackColor = true
        '
        'CheckBoxDisplayNforCalls
        '
        Me.CheckBoxDisplayNforCalls.AutoSize = true
        Me.CheckBoxDisplayNforCalls.Location = New System.Drawing.Point(20, 122)
        Me.CheckBoxDisplayNforCalls.Name = "CheckBoxDisplayNforCalls"
        Me.CheckBoxDisplayNforCalls.Size = New System.Drawing.Size(323, 29)
        Me.CheckBoxDisplayNforCalls.TabIndex = 12
        Me.CheckBoxDisplayNforCalls.Text = "Display N = number of rebars"
        Me.CheckBoxDisplayNforCalls.UseVisualStyleBackColor = true
        '
        'CheckBoxDisplayLforCalls
        '
        Me.CheckBoxDisplayLforCalls.AutoSize = true
        Me.CheckBoxDisplayLforCalls.Location = New System.Drawing.Point(20, 176)
        Me.CheckBoxDisplayLforCalls.Name = "CheckBoxDisplayLforCalls"
        Me.CheckBoxDisplayLforCalls.Size = New System.Drawing.Size(296, 29)
        Me.CheckBoxDisplayLforCalls.TabIndex = 13
        Me.CheckBoxDisplayLforCalls.Text = "Display L = length of rebar"
        Me.CheckBoxDisplayLforCalls.UseVisualStyleBackColor = true
        '
        'TabPageFont
        '
        Me.TabPageFont.Controls.Add(Me.ButtonFont)
        Me.TabPageFont.Location = New System.Drawing.Point(4, 34)
        Me.TabPageFont.Name = "TabPageFont"
        Me.TabPageFont.Size = New System.Drawing.Size(770, 579)
        Me.TabPageFont.TabIndex = 9
        Me.TabPageFont.Text = "Font"
        Me.TabPageFont.UseVisualStyleBackColor = true
        '
        'ButtonFont
        '
        Me.ButtonFont.Location = New System.Drawing.Point(29, 33)
        Me.ButtonFont.Margin = New System.Windows.Forms.Padding(2)
        Me.ButtonFont.Name = "ButtonFont"
        Me.ButtonFont.Size = New System.Drawing.Size(150, 44)
        Me.ButtonFont.TabIndex = 4
        Me.ButtonFont.Text = "Font"
        Me.ButtonFont.UseVisualStyleBackColor = true
        '
        'FormOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(12!, 25!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(782, 702)
        Me.Controls.Add(Me.ButtonDefault)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.ButtonOk)
        Me.Controls.Add(Me.TabControl1)
        Me.Icon = CType(resources.GetObject("$this.Icon"),System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(6)
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "FormOptions"
        Me.Text = "AutoRebar Options"
        Me.TabPageRebars.ResumeLayout(false)
        Me.GroupBox8.ResumeLayout(false)
        Me.GroupBox8.PerformLayout
        Me.GroupBox3.ResumeLayout(false)
        Me.GroupBox3.PerformLayout
        Me.TabPageScale.ResumeLayout(false)
        Me.GroupBox7.ResumeLayout(false)
        Me.GroupBox7.PerformLayout
        Me.TabPageDigits.ResumeLayout(false)
        Me.TabPageDigits.PerformLayout
        Me.TabPageUnits.ResumeLayout(false)
        Me.TabPageUnits.PerformLayout
        Me.TabControl1.ResumeLayout(false)
        Me.TabPageDimensions.ResumeLayout(false)
        Me.GroupBox4.ResumeLayout(false)
        Me.GroupBox4.PerformLayout
        Me.TabPageStirrups.ResumeLayout(false)
        Me.TabPageStirrups.PerformLayout
        Me.TabPageMarks.ResumeLayout(false)
        Me.GroupBox1.ResumeLayout(false)
        Me.GroupBox1.PerformLayout
        Me.GroupBox2.ResumeLayout(false)
        Me.GroupBox2.PerformLayout
        Me.TabPageCalls.ResumeLayout(false)
        Me.GroupBox6.ResumeLayout(false)
        Me.GroupBox6.PerformLayout
        Me.TabPageFont.ResumeLayout(false)
        Me.ResumeLayout(false)

End Sub
    Friend WithEvents ButtonOk As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents ButtonDefault As System.Windows.Forms.Button
    Friend WithEvents TabPageRebars As System.Windows.Forms.TabPage
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxModality As System.Windows.Forms.ComboBox
    Friend WithEvents TabPageScale As System.Windows.Forms.TabPage
    Friend WithEvents TextBoxCustomScale As System.Windows.Forms.TextBox
    Friend WithEvents RadioButtonCustomScale As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton250 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton200 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton100 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton50 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton40 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton25 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton20 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton10 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton5 As System.Windows.Forms.RadioButton
    Friend WithEvents TabPageDigits As System.Windows.Forms.TabPage
    Friend WithEvents ComboBoxSingleRebarMassDigits As System.Windows.Forms.ComboBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxRebarDiameterDigits As System.Windows.Forms.ComboBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxRebarTotalLengthDigits As System.Windows.Forms.ComboBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxRebarLocalDimensionDigits As System.Windows.Forms.ComboBox
    Friend WithEvents TabPageUnits As System.Windows.Forms.TabPage
    Friend WithEvents ComboBoxUnitsOfMass As System.Windows.Forms.ComboBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxRebarTotalLengthUnit As System.Windows.Forms.ComboBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxRebarDiameterUnits As System.Windows.Forms.ComboBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxPartialDimensionUnits As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxlayoutUnits As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxModelUnits As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPageStirrups As System.Windows.Forms.TabPage
    Friend WithEvents ComboBoxStirrupHookPosition As System.Windows.Forms.ComboBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxCrosstieHookAngle2 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBoxCrosstieHookAngle1 As System.Windows.Forms.ComboBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents TabPageMarks As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents TextBoxMarkPaperTextHeight As System.Windows.Forms.TextBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents TextBoxStartingMark As System.Windows.Forms.TextBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents ComboBoxExtensionUnits As System.Windows.Forms.ComboBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxSpacingUnits As System.Windows.Forms.ComboBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxExtensionDigits As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBoxSpacingDigits As System.Windows.Forms.ComboBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents CheckBoxDisplayE As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxDisplayL As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxDisplayN As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents TabPageCalls As System.Windows.Forms.TabPage
    Friend WithEvents TabPageDimensions As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents CheckBoxLocalDimension As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxHide45 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxIncludeThickness As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxHide90 As System.Windows.Forms.CheckBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents CheckBoxHide135 As System.Windows.Forms.CheckBox
    Friend WithEvents TextBoxUnitarOffset As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TextBoxDimensionsPaperTextHeight As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents CheckBoxDisplayDforCalls As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxDisplayEforCalls As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxDisplayNforCalls As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxDisplayLforCalls As System.Windows.Forms.CheckBox
    Friend WithEvents TabPageFont As System.Windows.Forms.TabPage
    Friend WithEvents ButtonFont As System.Windows.Forms.Button
    Friend WithEvents CheckBoxDisplayNotesForCalls As System.Windows.Forms.CheckBox

    Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox8 As System.Windows.Forms.GroupBox
    Friend WithEvents ComboBoxCrossHairs As System.Windows.Forms.ComboBox
    Friend WithEvents Label23 As System.Windows.Forms.Label
End Class
