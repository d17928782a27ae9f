<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormEditCall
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
        Me.CheckBoxDisplayNotesForCalls = New System.Windows.Forms.CheckBox()
        Me.CheckBoxDisplayDforCalls = New System.Windows.Forms.CheckBox()
        Me.CheckBoxDisplayEforCalls = New System.Windows.Forms.CheckBox()
        Me.CheckBoxDisplayNforCalls = New System.Windows.Forms.CheckBox()
        Me.CheckBoxDisplayLforCalls = New System.Windows.Forms.CheckBox()
        Me.ButtonOk = New System.Windows.Forms.Button()
        Me.TextBoxScale = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'CheckBoxDisplayNotesForCalls
        '
        Me.CheckBoxDisplayNotesForCalls.AutoSize = True
        Me.CheckBoxDisplayNotesForCalls.Location = New System.Drawing.Point(12, 241)
        Me.CheckBoxDisplayNotesForCalls.Name = "CheckBoxDisplayNotesForCalls"
        Me.CheckBoxDisplayNotesForCalls.Size = New System.Drawing.Size(174, 29)
        Me.CheckBoxDisplayNotesForCalls.TabIndex = 21
        Me.CheckBoxDisplayNotesForCalls.Text = "Display notes"
        Me.CheckBoxDisplayNotesForCalls.UseVisualStyleBackColor = True
        '
        'CheckBoxDisplayDforCalls
        '
        Me.CheckBoxDisplayDforCalls.AutoSize = True
        Me.CheckBoxDisplayDforCalls.Location = New System.Drawing.Point(12, 25)
        Me.CheckBoxDisplayDforCalls.Name = "CheckBoxDisplayDforCalls"
        Me.CheckBoxDisplayDforCalls.Size = New System.Drawing.Size(282, 29)
        Me.CheckBoxDisplayDforCalls.TabIndex = 20
        Me.CheckBoxDisplayDforCalls.Text = "Display n x (a+b) Φ D / S"
        Me.CheckBoxDisplayDforCalls.UseVisualStyleBackColor = True
        '
        'CheckBoxDisplayEforCalls
        '
        Me.CheckBoxDisplayEforCalls.AutoSize = True
        Me.CheckBoxDisplayEforCalls.Location = New System.Drawing.Point(12, 187)
        Me.CheckBoxDisplayEforCalls.Name = "CheckBoxDisplayEforCalls"
        Me.CheckBoxDisplayEforCalls.Size = New System.Drawing.Size(298, 29)
        Me.CheckBoxDisplayEforCalls.TabIndex = 19
        Me.CheckBoxDisplayEforCalls.Text = "Display E = extension field"
        Me.CheckBoxDisplayEforCalls.UseVisualStyleBackColor = True
        '
        'CheckBoxDisplayNforCalls
        '
        Me.CheckBoxDisplayNforCalls.AutoSize = True
        Me.CheckBoxDisplayNforCalls.Location = New System.Drawing.Point(12, 76)
        Me.CheckBoxDisplayNforCalls.Name = "CheckBoxDisplayNforCalls"
        Me.CheckBoxDisplayNforCalls.Size = New System.Drawing.Size(323, 29)
        Me.CheckBoxDisplayNforCalls.TabIndex = 17
        Me.CheckBoxDisplayNforCalls.Text = "Display N = number of rebars"
        Me.CheckBoxDisplayNforCalls.UseVisualStyleBackColor = True
        '
        'CheckBoxDisplayLforCalls
        '
        Me.CheckBoxDisplayLforCalls.AutoSize = True
        Me.CheckBoxDisplayLforCalls.Location = New System.Drawing.Point(12, 130)
        Me.CheckBoxDisplayLforCalls.Name = "CheckBoxDisplayLforCalls"
        Me.CheckBoxDisplayLforCalls.Size = New System.Drawing.Size(296, 29)
        Me.CheckBoxDisplayLforCalls.TabIndex = 18
        Me.CheckBoxDisplayLforCalls.Text = "Display L = length of rebar"
        Me.CheckBoxDisplayLforCalls.UseVisualStyleBackColor = True
        '
        'ButtonOk
        '
        Me.ButtonOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButtonOk.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ButtonOk.Location = New System.Drawing.Point(0, 346)
        Me.ButtonOk.Name = "ButtonOk"
        Me.ButtonOk.Size = New System.Drawing.Size(366, 44)
        Me.ButtonOk.TabIndex = 22
        Me.ButtonOk.Text = "OK"
        Me.ButtonOk.UseVisualStyleBackColor = True
        '
        'TextBoxScale
        '
        Me.TextBoxScale.Location = New System.Drawing.Point(105, 292)
        Me.TextBoxScale.Margin = New System.Windows.Forms.Padding(4)
        Me.TextBoxScale.Name = "TextBoxScale"
        Me.TextBoxScale.Size = New System.Drawing.Size(64, 31)
        Me.TextBoxScale.TabIndex = 26
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(9, 296)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(96, 25)
        Me.Label8.TabIndex = 27
        Me.Label8.Text = "Scale 1 :"
        '
        'FormEditCall
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(12.0!, 25.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(366, 390)
        Me.Controls.Add(Me.TextBoxScale)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.ButtonOk)
        Me.Controls.Add(Me.CheckBoxDisplayNotesForCalls)
        Me.Controls.Add(Me.CheckBoxDisplayDforCalls)
        Me.Controls.Add(Me.CheckBoxDisplayEforCalls)
        Me.Controls.Add(Me.CheckBoxDisplayNforCalls)
        Me.Controls.Add(Me.CheckBoxDisplayLforCalls)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormEditCall"
        Me.Text = "Edit Call"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CheckBoxDisplayNotesForCalls As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxDisplayDforCalls As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxDisplayEforCalls As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxDisplayNforCalls As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxDisplayLforCalls As System.Windows.Forms.CheckBox
    Friend WithEvents ButtonOk As System.Windows.Forms.Button
    Friend WithEvents TextBoxScale As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label

End Class
