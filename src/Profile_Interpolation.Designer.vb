<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Profile_Interpolation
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
        Me.components = New System.ComponentModel.Container()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txbProfileY1 = New System.Windows.Forms.TextBox()
        Me.btnProfileY1 = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txbProfileY2 = New System.Windows.Forms.TextBox()
        Me.btnProfileY2 = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txbProfileY3 = New System.Windows.Forms.TextBox()
        Me.btnProfileY3 = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txbA1 = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txbA2 = New System.Windows.Forms.TextBox()
        Me.btnSettings = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.txbProfileY1)
        Me.GroupBox1.Controls.Add(Me.btnProfileY1)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.txbProfileY2)
        Me.GroupBox1.Controls.Add(Me.btnProfileY2)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.txbProfileY3)
        Me.GroupBox1.Controls.Add(Me.btnProfileY3)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.txbA1)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.txbA2)
        Me.GroupBox1.Location = New System.Drawing.Point(16, 15)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox1.Size = New System.Drawing.Size(607, 190)
        Me.GroupBox1.TabIndex = 54
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Control Parameters"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 25)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(110, 16)
        Me.Label1.TabIndex = 80
        Me.Label1.Text = "Profile of Level Y1"
        '
        'txbProfileY1
        '
        Me.txbProfileY1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbProfileY1.Location = New System.Drawing.Point(312, 20)
        Me.txbProfileY1.Margin = New System.Windows.Forms.Padding(4)
        Me.txbProfileY1.Name = "txbProfileY1"
        Me.txbProfileY1.ReadOnly = True
        Me.txbProfileY1.Size = New System.Drawing.Size(239, 22)
        Me.txbProfileY1.TabIndex = 81
        '
        'btnProfileY1
        '
        Me.btnProfileY1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnProfileY1.Location = New System.Drawing.Point(556, 17)
        Me.btnProfileY1.Margin = New System.Windows.Forms.Padding(4)
        Me.btnProfileY1.Name = "btnProfileY1"
        Me.btnProfileY1.Size = New System.Drawing.Size(43, 28)
        Me.btnProfileY1.TabIndex = 82
        Me.btnProfileY1.Text = "...."
        Me.ToolTip1.SetToolTip(Me.btnProfileY1, "Select the Profile polyline, whose levels are Y1")
        Me.btnProfileY1.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 57)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(170, 16)
        Me.Label2.TabIndex = 83
        Me.Label2.Text = "Profile of Level Y2 (optional)"
        '
        'txbProfileY2
        '
        Me.txbProfileY2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbProfileY2.Location = New System.Drawing.Point(312, 52)
        Me.txbProfileY2.Margin = New System.Windows.Forms.Padding(4)
        Me.txbProfileY2.Name = "txbProfileY2"
        Me.txbProfileY2.ReadOnly = True
        Me.txbProfileY2.Size = New System.Drawing.Size(239, 22)
        Me.txbProfileY2.TabIndex = 84
        '
        'btnProfileY2
        '
        Me.btnProfileY2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnProfileY2.Location = New System.Drawing.Point(556, 49)
        Me.btnProfileY2.Margin = New System.Windows.Forms.Padding(4)
        Me.btnProfileY2.Name = "btnProfileY2"
        Me.btnProfileY2.Size = New System.Drawing.Size(43, 28)
        Me.btnProfileY2.TabIndex = 85
        Me.btnProfileY2.Text = "...."
        Me.ToolTip1.SetToolTip(Me.btnProfileY2, "Select the Profile polyline, whose levels are Y2. Press Enter to leave it out")
        Me.btnProfileY2.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 89)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(170, 16)
        Me.Label3.TabIndex = 86
        Me.Label3.Text = "Profile of Level Y3 (optional)"
        '
        'txbProfileY3
        '
        Me.txbProfileY3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbProfileY3.Location = New System.Drawing.Point(312, 84)
        Me.txbProfileY3.Margin = New System.Windows.Forms.Padding(4)
        Me.txbProfileY3.Name = "txbProfileY3"
        Me.txbProfileY3.ReadOnly = True
        Me.txbProfileY3.Size = New System.Drawing.Size(239, 22)
        Me.txbProfileY3.TabIndex = 87
        '
        'btnProfileY3
        '
        Me.btnProfileY3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnProfileY3.Location = New System.Drawing.Point(556, 81)
        Me.btnProfileY3.Margin = New System.Windows.Forms.Padding(4)
        Me.btnProfileY3.Name = "btnProfileY3"
        Me.btnProfileY3.Size = New System.Drawing.Size(43, 28)
        Me.btnProfileY3.TabIndex = 88
        Me.btnProfileY3.Text = "...."
        Me.ToolTip1.SetToolTip(Me.btnProfileY3, "Select the Profile polyline, whose levels are Y3. Press Enter to leave it out")
        Me.btnProfileY3.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 121)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(126, 16)
        Me.Label4.TabIndex = 89
        Me.Label4.Text = "Value A1 (optional)"
        '
        'txbA1
        '
        Me.txbA1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbA1.Location = New System.Drawing.Point(312, 116)
        Me.txbA1.Margin = New System.Windows.Forms.Padding(4)
        Me.txbA1.Name = "txbA1"
        Me.txbA1.Size = New System.Drawing.Size(239, 22)
        Me.txbA1.TabIndex = 90
        Me.ToolTip1.SetToolTip(Me.txbA1, "Value written as A1 at every point. Leave empty to leave it out")
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 153)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(126, 16)
        Me.Label5.TabIndex = 91
        Me.Label5.Text = "Value A2 (optional)"
        '
        'txbA2
        '
        Me.txbA2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbA2.Location = New System.Drawing.Point(312, 148)
        Me.txbA2.Margin = New System.Windows.Forms.Padding(4)
        Me.txbA2.Name = "txbA2"
        Me.txbA2.Size = New System.Drawing.Size(239, 22)
        Me.txbA2.TabIndex = 92
        Me.ToolTip1.SetToolTip(Me.txbA2, "Value written as A2 at every point. Leave empty to leave it out")
        '
        'btnSettings
        '
        Me.btnSettings.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnSettings.Location = New System.Drawing.Point(16, 220)
        Me.btnSettings.Margin = New System.Windows.Forms.Padding(4)
        Me.btnSettings.Name = "btnSettings"
        Me.btnSettings.Size = New System.Drawing.Size(167, 28)
        Me.btnSettings.TabIndex = 57
        Me.btnSettings.Text = "Publish Settings"
        Me.ToolTip1.SetToolTip(Me.btnSettings, "Click to set the offsets, precisions and text settings of the published values")
        Me.btnSettings.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(409, 220)
        Me.btnOK.Margin = New System.Windows.Forms.Padding(4)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(103, 28)
        Me.btnOK.TabIndex = 55
        Me.btnOK.Text = "OK"
        Me.ToolTip1.SetToolTip(Me.btnOK, "Click to select the Master Insertion points and publish the interpolated values")
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(520, 220)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(4)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(103, 28)
        Me.btnCancel.TabIndex = 56
        Me.btnCancel.Text = "Cancel"
        Me.ToolTip1.SetToolTip(Me.btnCancel, "Click to Exit")
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'Profile_Interpolation
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(634, 263)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnSettings)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "Profile_Interpolation"
        Me.ShowIcon = False
        Me.Text = "Profile Interpolation"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents Label1 As Label
    Friend WithEvents txbProfileY1 As TextBox
    Friend WithEvents btnProfileY1 As Button
    Friend WithEvents Label2 As Label
    Friend WithEvents txbProfileY2 As TextBox
    Friend WithEvents btnProfileY2 As Button
    Friend WithEvents Label3 As Label
    Friend WithEvents txbProfileY3 As TextBox
    Friend WithEvents btnProfileY3 As Button
    Friend WithEvents Label4 As Label
    Friend WithEvents txbA1 As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents txbA2 As TextBox
    Friend WithEvents btnSettings As Button
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button
End Class
