<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormEditMark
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormEditMark))
        Me.TextBoxDescription = New System.Windows.Forms.TextBox()
        Me.ButtonOk = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.LabelExample = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TextBoxn = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TextBoxa = New System.Windows.Forms.TextBox()
        Me.TextBoxb = New System.Windows.Forms.TextBox()
        Me.TextBoxSpacing_cu = New System.Windows.Forms.TextBox()
        Me.LabelSpacingUnits = New System.Windows.Forms.Label()
        Me.RadioButtonManual = New System.Windows.Forms.RadioButton()
        Me.TextBoxExtension_cu = New System.Windows.Forms.TextBox()
        Me.RadioButtonDimension = New System.Windows.Forms.RadioButton()
        Me.LabelExtensionUnits = New System.Windows.Forms.Label()
        Me.ButtonDimension = New System.Windows.Forms.Button()
        Me.LabelDimension = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.TextBoxScale = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TextBoxDescription
        '
        Me.TextBoxDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxDescription.Location = New System.Drawing.Point(44, 222)
        Me.TextBoxDescription.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.TextBoxDescription.Name = "TextBoxDescription"
        Me.TextBoxDescription.Size = New System.Drawing.Size(236, 20)
        Me.TextBoxDescription.TabIndex = 6
        '
        'ButtonOk
        '
        Me.ButtonOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButtonOk.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ButtonOk.Location = New System.Drawing.Point(0, 274)
        Me.ButtonOk.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.ButtonOk.Name = "ButtonOk"
        Me.ButtonOk.Size = New System.Drawing.Size(293, 23)
        Me.ButtonOk.TabIndex = 8
        Me.ButtonOk.Text = "OK"
        Me.ButtonOk.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(9, 224)
        Me.Label2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(33, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Note:"
        '
        'LabelExample
        '
        Me.LabelExample.AutoSize = True
        Me.LabelExample.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelExample.Location = New System.Drawing.Point(29, 9)
        Me.LabelExample.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LabelExample.Name = "LabelExample"
        Me.LabelExample.Size = New System.Drawing.Size(192, 20)
        Me.LabelExample.TabIndex = 6
        Me.LabelExample.Text = "n x (a + b) Φ D / S along E"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 49)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(22, 13)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "n ="
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(94, 49)
        Me.Label3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(25, 13)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "a = "
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(185, 49)
        Me.Label4.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(22, 13)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "b ="
        '
        'TextBoxn
        '
        Me.TextBoxn.Location = New System.Drawing.Point(33, 47)
        Me.TextBoxn.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.TextBoxn.Name = "TextBoxn"
        Me.TextBoxn.Size = New System.Drawing.Size(52, 20)
        Me.TextBoxn.TabIndex = 0
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(9, 79)
        Me.Label5.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(23, 13)
        Me.Label5.TabIndex = 11
        Me.Label5.Text = "S ="
        '
        'TextBoxa
        '
        Me.TextBoxa.Location = New System.Drawing.Point(118, 47)
        Me.TextBoxa.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.TextBoxa.Name = "TextBoxa"
        Me.TextBoxa.Size = New System.Drawing.Size(52, 20)
        Me.TextBoxa.TabIndex = 2
        '
        'TextBoxb
        '
        Me.TextBoxb.Location = New System.Drawing.Point(209, 47)
        Me.TextBoxb.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.TextBoxb.Name = "TextBoxb"
        Me.TextBoxb.Size = New System.Drawing.Size(52, 20)
        Me.TextBoxb.TabIndex = 3
        '
        'TextBoxSpacing_cu
        '
        Me.TextBoxSpacing_cu.Location = New System.Drawing.Point(33, 77)
        Me.TextBoxSpacing_cu.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.TextBoxSpacing_cu.Name = "TextBoxSpacing_cu"
        Me.TextBoxSpacing_cu.Size = New System.Drawing.Size(52, 20)
        Me.TextBoxSpacing_cu.TabIndex = 1
        '
        'LabelSpacingUnits
        '
        Me.LabelSpacingUnits.AutoSize = True
        Me.LabelSpacingUnits.Location = New System.Drawing.Point(86, 79)
        Me.LabelSpacingUnits.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LabelSpacingUnits.Name = "LabelSpacingUnits"
        Me.LabelSpacingUnits.Size = New System.Drawing.Size(19, 13)
        Me.LabelSpacingUnits.TabIndex = 16
        Me.LabelSpacingUnits.Text = "cu"
        '
        'RadioButtonManual
        '
        Me.RadioButtonManual.AutoSize = True
        Me.RadioButtonManual.Location = New System.Drawing.Point(10, 24)
        Me.RadioButtonManual.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.RadioButtonManual.Name = "RadioButtonManual"
        Me.RadioButtonManual.Size = New System.Drawing.Size(85, 17)
        Me.RadioButtonManual.TabIndex = 17
        Me.RadioButtonManual.Text = "Manual   E ="
        Me.RadioButtonManual.UseVisualStyleBackColor = True
        '
        'TextBoxExtension_cu
        '
        Me.TextBoxExtension_cu.Location = New System.Drawing.Point(96, 23)
        Me.TextBoxExtension_cu.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.TextBoxExtension_cu.Name = "TextBoxExtension_cu"
        Me.TextBoxExtension_cu.Size = New System.Drawing.Size(52, 20)
        Me.TextBoxExtension_cu.TabIndex = 4
        Me.TextBoxExtension_cu.TabStop = False
        '
        'RadioButtonDimension
        '
        Me.RadioButtonDimension.AutoSize = True
        Me.RadioButtonDimension.Location = New System.Drawing.Point(10, 52)
        Me.RadioButtonDimension.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.RadioButtonDimension.Name = "RadioButtonDimension"
        Me.RadioButtonDimension.Size = New System.Drawing.Size(14, 13)
        Me.RadioButtonDimension.TabIndex = 19
        Me.RadioButtonDimension.UseVisualStyleBackColor = True
        '
        'LabelExtensionUnits
        '
        Me.LabelExtensionUnits.AutoSize = True
        Me.LabelExtensionUnits.Location = New System.Drawing.Point(148, 25)
        Me.LabelExtensionUnits.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LabelExtensionUnits.Name = "LabelExtensionUnits"
        Me.LabelExtensionUnits.Size = New System.Drawing.Size(19, 13)
        Me.LabelExtensionUnits.TabIndex = 20
        Me.LabelExtensionUnits.Text = "cu"
        '
        'ButtonDimension
        '
        Me.ButtonDimension.Image = CType(resources.GetObject("ButtonDimension.Image"), System.Drawing.Image)
        Me.ButtonDimension.Location = New System.Drawing.Point(27, 49)
        Me.ButtonDimension.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.ButtonDimension.Name = "ButtonDimension"
        Me.ButtonDimension.Size = New System.Drawing.Size(46, 45)
        Me.ButtonDimension.TabIndex = 5
        Me.ButtonDimension.TabStop = False
        Me.ButtonDimension.UseVisualStyleBackColor = True
        '
        'LabelDimension
        '
        Me.LabelDimension.AutoSize = True
        Me.LabelDimension.Location = New System.Drawing.Point(78, 52)
        Me.LabelDimension.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LabelDimension.Name = "LabelDimension"
        Me.LabelDimension.Size = New System.Drawing.Size(29, 13)
        Me.LabelDimension.TabIndex = 22
        Me.LabelDimension.Text = "E cu"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.LabelDimension)
        Me.GroupBox1.Controls.Add(Me.RadioButtonManual)
        Me.GroupBox1.Controls.Add(Me.ButtonDimension)
        Me.GroupBox1.Controls.Add(Me.TextBoxExtension_cu)
        Me.GroupBox1.Controls.Add(Me.LabelExtensionUnits)
        Me.GroupBox1.Controls.Add(Me.RadioButtonDimension)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 109)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.GroupBox1.Size = New System.Drawing.Size(206, 98)
        Me.GroupBox1.TabIndex = 23
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Extension (E = 0 means no extension)"
        '
        'TextBoxScale
        '
        Me.TextBoxScale.Location = New System.Drawing.Point(57, 248)
        Me.TextBoxScale.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.TextBoxScale.Name = "TextBoxScale"
        Me.TextBoxScale.Size = New System.Drawing.Size(34, 20)
        Me.TextBoxScale.TabIndex = 7
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(9, 250)
        Me.Label8.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(49, 13)
        Me.Label8.TabIndex = 25
        Me.Label8.Text = "Scale 1 :"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(116, 79)
        Me.Label6.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(127, 13)
        Me.Label6.TabIndex = 26
        Me.Label6.Text = "(S = 0 means no spacing)"
        '
        'FormEditMark
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(293, 297)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.TextBoxScale)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.LabelSpacingUnits)
        Me.Controls.Add(Me.TextBoxSpacing_cu)
        Me.Controls.Add(Me.TextBoxb)
        Me.Controls.Add(Me.TextBoxa)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.TextBoxn)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.LabelExample)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.ButtonOk)
        Me.Controls.Add(Me.TextBoxDescription)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormEditMark"
        Me.Text = "Mark"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TextBoxDescription As System.Windows.Forms.TextBox
    Friend WithEvents ButtonOk As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents LabelExample As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TextBoxn As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TextBoxa As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxb As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxSpacing_cu As System.Windows.Forms.TextBox
    Friend WithEvents LabelSpacingUnits As System.Windows.Forms.Label
    Friend WithEvents RadioButtonManual As System.Windows.Forms.RadioButton
    Friend WithEvents TextBoxExtension_cu As System.Windows.Forms.TextBox
    Friend WithEvents RadioButtonDimension As System.Windows.Forms.RadioButton
    Friend WithEvents LabelExtensionUnits As System.Windows.Forms.Label
    Friend WithEvents ButtonDimension As System.Windows.Forms.Button
    Friend WithEvents LabelDimension As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents TextBoxScale As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
End Class
