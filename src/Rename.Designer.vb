<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Rename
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Rename))
        Me.ListofDwgs = New System.Windows.Forms.CheckedListBox()
        Me.gpbDwgList = New System.Windows.Forms.GroupBox()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.txbDwgName = New System.Windows.Forms.TextBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.lbl1 = New System.Windows.Forms.Label()
        Me.txbNewDwgName = New System.Windows.Forms.TextBox()
        Me.lbl2 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.chbSaveClose = New System.Windows.Forms.CheckBox()
        Me.chbReplaceDwg = New System.Windows.Forms.CheckBox()
        Me.btnReplacedDwg = New System.Windows.Forms.Button()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.gpbDwgList.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'ListofDwgs
        '
        Me.ListofDwgs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListofDwgs.CheckOnClick = True
        Me.ListofDwgs.FormattingEnabled = True
        Me.ListofDwgs.ImeMode = System.Windows.Forms.ImeMode.[On]
        Me.ListofDwgs.Location = New System.Drawing.Point(7, 52)
        Me.ListofDwgs.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.ListofDwgs.Name = "ListofDwgs"
        Me.ListofDwgs.ScrollAlwaysVisible = True
        Me.ListofDwgs.Size = New System.Drawing.Size(484, 157)
        Me.ListofDwgs.TabIndex = 9
        '
        'gpbDwgList
        '
        Me.gpbDwgList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gpbDwgList.Controls.Add(Me.Button3)
        Me.gpbDwgList.Controls.Add(Me.Button1)
        Me.gpbDwgList.Controls.Add(Me.ListofDwgs)
        Me.gpbDwgList.Controls.Add(Me.CheckBox1)
        Me.gpbDwgList.Location = New System.Drawing.Point(16, 167)
        Me.gpbDwgList.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.gpbDwgList.Name = "gpbDwgList"
        Me.gpbDwgList.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.gpbDwgList.Size = New System.Drawing.Size(500, 231)
        Me.gpbDwgList.TabIndex = 17
        Me.gpbDwgList.TabStop = False
        Me.gpbDwgList.Text = "Select Dwgs with External reference of Dwg"
        '
        'Button3
        '
        Me.Button3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button3.Location = New System.Drawing.Point(284, 18)
        Me.Button3.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(100, 28)
        Me.Button3.TabIndex = 15
        Me.Button3.Text = "Clear List"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button1.Location = New System.Drawing.Point(392, 18)
        Me.Button1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(100, 28)
        Me.Button1.TabIndex = 14
        Me.Button1.Text = "Add More..."
        Me.Button1.UseVisualStyleBackColor = True
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(7, 23)
        Me.CheckBox1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(139, 20)
        Me.CheckBox1.TabIndex = 0
        Me.CheckBox1.Text = "Select/Unselect All"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(416, 553)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(100, 28)
        Me.btnCancel.TabIndex = 14
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(308, 553)
        Me.btnOK.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(100, 28)
        Me.btnOK.TabIndex = 13
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'txbDwgName
        '
        Me.txbDwgName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbDwgName.Location = New System.Drawing.Point(241, 7)
        Me.txbDwgName.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txbDwgName.Name = "txbDwgName"
        Me.txbDwgName.ReadOnly = True
        Me.txbDwgName.Size = New System.Drawing.Size(223, 22)
        Me.txbDwgName.TabIndex = 60
        '
        'Button2
        '
        Me.Button2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button2.Location = New System.Drawing.Point(473, 5)
        Me.Button2.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(43, 28)
        Me.Button2.TabIndex = 59
        Me.Button2.Text = "...."
        Me.Button2.UseVisualStyleBackColor = True
        '
        'lbl1
        '
        Me.lbl1.AutoSize = True
        Me.lbl1.Location = New System.Drawing.Point(12, 11)
        Me.lbl1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbl1.Name = "lbl1"
        Me.lbl1.Size = New System.Drawing.Size(124, 16)
        Me.lbl1.TabIndex = 58
        Me.lbl1.Text = "Dwg to be renamed"
        '
        'txbNewDwgName
        '
        Me.txbNewDwgName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbNewDwgName.Location = New System.Drawing.Point(241, 39)
        Me.txbNewDwgName.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txbNewDwgName.Name = "txbNewDwgName"
        Me.txbNewDwgName.Size = New System.Drawing.Size(223, 22)
        Me.txbNewDwgName.TabIndex = 63
        '
        'lbl2
        '
        Me.lbl2.AutoSize = True
        Me.lbl2.Location = New System.Drawing.Point(12, 43)
        Me.lbl2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbl2.Name = "lbl2"
        Me.lbl2.Size = New System.Drawing.Size(118, 16)
        Me.lbl2.TabIndex = 61
        Me.lbl2.Text = "New Name of Dwg"
        '
        'Label2
        '
        Me.Label2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 402)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(399, 144)
        Me.Label2.TabIndex = 53
        Me.Label2.Text = resources.GetString("Label2.Text")
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.chbSaveClose)
        Me.GroupBox2.Controls.Add(Me.chbReplaceDwg)
        Me.GroupBox2.Location = New System.Drawing.Point(16, 75)
        Me.GroupBox2.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox2.Size = New System.Drawing.Size(500, 85)
        Me.GroupBox2.TabIndex = 64
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Options"
        '
        'chbSaveClose
        '
        Me.chbSaveClose.AutoSize = True
        Me.chbSaveClose.Location = New System.Drawing.Point(8, 52)
        Me.chbSaveClose.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.chbSaveClose.Name = "chbSaveClose"
        Me.chbSaveClose.Size = New System.Drawing.Size(447, 20)
        Me.chbSaveClose.TabIndex = 54
        Me.chbSaveClose.Text = "Save && Close Each Dwg with Ext. Reference after Renaming/Replacing"
        Me.chbSaveClose.UseVisualStyleBackColor = True
        '
        'chbReplaceDwg
        '
        Me.chbReplaceDwg.AutoSize = True
        Me.chbReplaceDwg.Location = New System.Drawing.Point(8, 23)
        Me.chbReplaceDwg.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.chbReplaceDwg.Name = "chbReplaceDwg"
        Me.chbReplaceDwg.Size = New System.Drawing.Size(243, 20)
        Me.chbReplaceDwg.TabIndex = 53
        Me.chbReplaceDwg.Text = "Replace Dwg instead of Renaming it"
        Me.chbReplaceDwg.UseVisualStyleBackColor = True
        '
        'btnReplacedDwg
        '
        Me.btnReplacedDwg.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnReplacedDwg.Location = New System.Drawing.Point(473, 37)
        Me.btnReplacedDwg.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnReplacedDwg.Name = "btnReplacedDwg"
        Me.btnReplacedDwg.Size = New System.Drawing.Size(43, 28)
        Me.btnReplacedDwg.TabIndex = 65
        Me.btnReplacedDwg.Text = "...."
        Me.btnReplacedDwg.UseVisualStyleBackColor = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'Rename
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(532, 592)
        Me.Controls.Add(Me.btnReplacedDwg)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txbNewDwgName)
        Me.Controls.Add(Me.lbl2)
        Me.Controls.Add(Me.txbDwgName)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.lbl1)
        Me.Controls.Add(Me.gpbDwgList)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(548, 630)
        Me.Name = "Rename"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Rename/Replace Dwg"
        Me.gpbDwgList.ResumeLayout(False)
        Me.gpbDwgList.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ListofDwgs As System.Windows.Forms.CheckedListBox
    Friend WithEvents gpbDwgList As System.Windows.Forms.GroupBox
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents txbDwgName As System.Windows.Forms.TextBox
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents lbl1 As System.Windows.Forms.Label
    Friend WithEvents txbNewDwgName As System.Windows.Forms.TextBox
    Friend WithEvents lbl2 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents chbReplaceDwg As System.Windows.Forms.CheckBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents btnReplacedDwg As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents chbSaveClose As System.Windows.Forms.CheckBox
End Class
