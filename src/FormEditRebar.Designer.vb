<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormEditRebar
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormEditRebar))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TextBoxDiameter = New System.Windows.Forms.TextBox()
        Me.LabelDiameterUnit = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.CheckBoxIncludeLocalDimension = New System.Windows.Forms.CheckBox()
        Me.ComboBoxModality = New System.Windows.Forms.ComboBox()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.ButtonOk = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TextBoxScale = New System.Windows.Forms.TextBox()
        Me.CheckBoxHide135 = New System.Windows.Forms.CheckBox()
        Me.CheckBoxHide90 = New System.Windows.Forms.CheckBox()
        Me.CheckBoxHide45 = New System.Windows.Forms.CheckBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.ComboBoxSpecialEnd1 = New System.Windows.Forms.ComboBox()
        Me.ComboBoxSpecialEnd2 = New System.Windows.Forms.ComboBox()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 17)
        Me.Label1.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(104, 25)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Diameter:"
        '
        'TextBoxDiameter
        '
        Me.TextBoxDiameter.Location = New System.Drawing.Point(128, 12)
        Me.TextBoxDiameter.Margin = New System.Windows.Forms.Padding(6)
        Me.TextBoxDiameter.Name = "TextBoxDiameter"
        Me.TextBoxDiameter.Size = New System.Drawing.Size(84, 31)
        Me.TextBoxDiameter.TabIndex = 1
        '
        'LabelDiameterUnit
        '
        Me.LabelDiameterUnit.AutoSize = True
        Me.LabelDiameterUnit.Location = New System.Drawing.Point(228, 17)
        Me.LabelDiameterUnit.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.LabelDiameterUnit.Name = "LabelDiameterUnit"
        Me.LabelDiameterUnit.Size = New System.Drawing.Size(50, 25)
        Me.LabelDiameterUnit.TabIndex = 6
        Me.LabelDiameterUnit.Text = "Unit"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 63)
        Me.Label3.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(99, 25)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "Modality:"
        '
        'CheckBoxIncludeLocalDimension
        '
        Me.CheckBoxIncludeLocalDimension.AutoSize = True
        Me.CheckBoxIncludeLocalDimension.Location = New System.Drawing.Point(18, 106)
        Me.CheckBoxIncludeLocalDimension.Margin = New System.Windows.Forms.Padding(6)
        Me.CheckBoxIncludeLocalDimension.Name = "CheckBoxIncludeLocalDimension"
        Me.CheckBoxIncludeLocalDimension.Size = New System.Drawing.Size(281, 29)
        Me.CheckBoxIncludeLocalDimension.TabIndex = 3
        Me.CheckBoxIncludeLocalDimension.Text = "Display local dimensions"
        Me.CheckBoxIncludeLocalDimension.UseVisualStyleBackColor = True
        '
        'ComboBoxModality
        '
        Me.ComboBoxModality.FormattingEnabled = True
        Me.ComboBoxModality.Items.AddRange(New Object() {"Thin", "Thick", "Double line"})
        Me.ComboBoxModality.Location = New System.Drawing.Point(128, 58)
        Me.ComboBoxModality.Margin = New System.Windows.Forms.Padding(2)
        Me.ComboBoxModality.Name = "ComboBoxModality"
        Me.ComboBoxModality.Size = New System.Drawing.Size(194, 33)
        Me.ComboBoxModality.TabIndex = 2
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(284, 337)
        Me.ButtonCancel.Margin = New System.Windows.Forms.Padding(6)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(150, 44)
        Me.ButtonCancel.TabIndex = 5
        Me.ButtonCancel.Text = "Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'ButtonOk
        '
        Me.ButtonOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ButtonOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButtonOk.Location = New System.Drawing.Point(122, 337)
        Me.ButtonOk.Margin = New System.Windows.Forms.Padding(6)
        Me.ButtonOk.Name = "ButtonOk"
        Me.ButtonOk.Size = New System.Drawing.Size(150, 44)
        Me.ButtonOk.TabIndex = 4
        Me.ButtonOk.Text = "Ok"
        Me.ButtonOk.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(10, 196)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(96, 25)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Scale 1 :"
        '
        'TextBoxScale
        '
        Me.TextBoxScale.Location = New System.Drawing.Point(106, 192)
        Me.TextBoxScale.Margin = New System.Windows.Forms.Padding(4)
        Me.TextBoxScale.Name = "TextBoxScale"
        Me.TextBoxScale.Size = New System.Drawing.Size(64, 31)
        Me.TextBoxScale.TabIndex = 8
        '
        'CheckBoxHide135
        '
        Me.CheckBoxHide135.AutoSize = True
        Me.CheckBoxHide135.Location = New System.Drawing.Point(310, 150)
        Me.CheckBoxHide135.Margin = New System.Windows.Forms.Padding(6)
        Me.CheckBoxHide135.Name = "CheckBoxHide135"
        Me.CheckBoxHide135.Size = New System.Drawing.Size(138, 29)
        Me.CheckBoxHide135.TabIndex = 15
        Me.CheckBoxHide135.Text = "Hide 135°"
        Me.CheckBoxHide135.UseVisualStyleBackColor = True
        '
        'CheckBoxHide90
        '
        Me.CheckBoxHide90.AutoSize = True
        Me.CheckBoxHide90.Location = New System.Drawing.Point(164, 150)
        Me.CheckBoxHide90.Margin = New System.Windows.Forms.Padding(6)
        Me.CheckBoxHide90.Name = "CheckBoxHide90"
        Me.CheckBoxHide90.Size = New System.Drawing.Size(126, 29)
        Me.CheckBoxHide90.TabIndex = 14
        Me.CheckBoxHide90.Text = "Hide 90°"
        Me.CheckBoxHide90.UseVisualStyleBackColor = True
        '
        'CheckBoxHide45
        '
        Me.CheckBoxHide45.AutoSize = True
        Me.CheckBoxHide45.Location = New System.Drawing.Point(18, 150)
        Me.CheckBoxHide45.Margin = New System.Windows.Forms.Padding(6)
        Me.CheckBoxHide45.Name = "CheckBoxHide45"
        Me.CheckBoxHide45.Size = New System.Drawing.Size(126, 29)
        Me.CheckBoxHide45.TabIndex = 13
        Me.CheckBoxHide45.Text = "Hide 45°"
        Me.CheckBoxHide45.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 243)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(149, 25)
        Me.Label4.TabIndex = 16
        Me.Label4.Text = "Special end 1:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(10, 288)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(149, 25)
        Me.Label5.TabIndex = 17
        Me.Label5.Text = "Special end 2:"
        '
        'ComboBoxSpecialEnd1
        '
        Me.ComboBoxSpecialEnd1.FormattingEnabled = True
        Me.ComboBoxSpecialEnd1.Items.AddRange(New Object() {"None", "Section", "Thread", "Coupler"})
        Me.ComboBoxSpecialEnd1.Location = New System.Drawing.Point(167, 240)
        Me.ComboBoxSpecialEnd1.Name = "ComboBoxSpecialEnd1"
        Me.ComboBoxSpecialEnd1.Size = New System.Drawing.Size(121, 33)
        Me.ComboBoxSpecialEnd1.TabIndex = 18
        '
        'ComboBoxSpecialEnd2
        '
        Me.ComboBoxSpecialEnd2.FormattingEnabled = True
        Me.ComboBoxSpecialEnd2.Items.AddRange(New Object() {"None", "Section", "Thread", "Coupler"})
        Me.ComboBoxSpecialEnd2.Location = New System.Drawing.Point(167, 285)
        Me.ComboBoxSpecialEnd2.Name = "ComboBoxSpecialEnd2"
        Me.ComboBoxSpecialEnd2.Size = New System.Drawing.Size(121, 33)
        Me.ComboBoxSpecialEnd2.TabIndex = 19
        '
        'FormEditRebar
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(12.0!, 25.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(458, 403)
        Me.Controls.Add(Me.ComboBoxSpecialEnd2)
        Me.Controls.Add(Me.ComboBoxSpecialEnd1)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.CheckBoxHide135)
        Me.Controls.Add(Me.CheckBoxHide90)
        Me.Controls.Add(Me.CheckBoxHide45)
        Me.Controls.Add(Me.TextBoxScale)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.ButtonOk)
        Me.Controls.Add(Me.ComboBoxModality)
        Me.Controls.Add(Me.CheckBoxIncludeLocalDimension)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.LabelDiameterUnit)
        Me.Controls.Add(Me.TextBoxDiameter)
        Me.Controls.Add(Me.Label1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(6)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormEditRebar"
        Me.Text = "Edit Rebar"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TextBoxDiameter As System.Windows.Forms.TextBox
    Friend WithEvents LabelDiameterUnit As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents CheckBoxIncludeLocalDimension As System.Windows.Forms.CheckBox
    Friend WithEvents ComboBoxModality As System.Windows.Forms.ComboBox
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents ButtonOk As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TextBoxScale As System.Windows.Forms.TextBox
    Friend WithEvents CheckBoxHide135 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxHide90 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxHide45 As System.Windows.Forms.CheckBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxSpecialEnd1 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBoxSpecialEnd2 As System.Windows.Forms.ComboBox
End Class
