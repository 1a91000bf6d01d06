<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PlotPDF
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
        Me.Label11 = New System.Windows.Forms.Label()
        Me.cmbPlotStyleTable = New System.Windows.Forms.ComboBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.cmbPaperSize = New System.Windows.Forms.ComboBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.cmbPreviousSettings = New System.Windows.Forms.ComboBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.chb_ScaleLineweights = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.chb_PlotTransparency = New System.Windows.Forms.CheckBox()
        Me.chb_PlotObjectLineweights = New System.Windows.Forms.CheckBox()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.ButtonAddEdit = New System.Windows.Forms.Button()
        Me.ButtonImport = New System.Windows.Forms.Button()
        Me.ButtonExport = New System.Windows.Forms.Button()
        Me.ButtonDelete = New System.Windows.Forms.Button()
        Me.CheckBox_EditSettings = New System.Windows.Forms.CheckBox()
        Me.GroupBoxSettings = New System.Windows.Forms.GroupBox()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBoxSettings.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(6, 16)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(109, 13)
        Me.Label11.TabIndex = 49
        Me.Label11.Text = "Printer/Plotter - Name"
        '
        'cmbPlotStyleTable
        '
        Me.cmbPlotStyleTable.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbPlotStyleTable.AutoCompleteCustomSource.AddRange(New String() {"Yes", "No"})
        Me.cmbPlotStyleTable.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbPlotStyleTable.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbPlotStyleTable.DropDownHeight = 500
        Me.cmbPlotStyleTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPlotStyleTable.FormattingEnabled = True
        Me.cmbPlotStyleTable.IntegralHeight = False
        Me.cmbPlotStyleTable.Location = New System.Drawing.Point(165, 66)
        Me.cmbPlotStyleTable.Name = "cmbPlotStyleTable"
        Me.cmbPlotStyleTable.Size = New System.Drawing.Size(489, 21)
        Me.cmbPlotStyleTable.TabIndex = 46
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(6, 68)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(111, 13)
        Me.Label10.TabIndex = 48
        Me.Label10.Text = "Plot Style Table (CTB)"
        '
        'cmbPaperSize
        '
        Me.cmbPaperSize.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbPaperSize.AutoCompleteCustomSource.AddRange(New String() {"Yes", "No"})
        Me.cmbPaperSize.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbPaperSize.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbPaperSize.DropDownHeight = 500
        Me.cmbPaperSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPaperSize.FormattingEnabled = True
        Me.cmbPaperSize.IntegralHeight = False
        Me.cmbPaperSize.Location = New System.Drawing.Point(165, 40)
        Me.cmbPaperSize.Name = "cmbPaperSize"
        Me.cmbPaperSize.Size = New System.Drawing.Size(489, 21)
        Me.cmbPaperSize.TabIndex = 44
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(6, 42)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(58, 13)
        Me.Label9.TabIndex = 47
        Me.Label9.Text = "Paper Size"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(572, 403)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(100, 23)
        Me.btnCancel.TabIndex = 55
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(466, 403)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(100, 23)
        Me.btnOK.TabIndex = 54
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(162, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(97, 13)
        Me.Label1.TabIndex = 57
        Me.Label1.Text = "DWG TO PDF.pc3"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(162, 94)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(42, 13)
        Me.Label3.TabIndex = 59
        Me.Label3.Text = "Extents"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 94)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(50, 13)
        Me.Label4.TabIndex = 58
        Me.Label4.Text = "Plot Area"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(162, 118)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(61, 13)
        Me.Label5.TabIndex = 61
        Me.Label5.Text = "Fit to Paper"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(6, 118)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(55, 13)
        Me.Label6.TabIndex = 60
        Me.Label6.Text = "Plot Scale"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(162, 142)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(40, 13)
        Me.Label7.TabIndex = 63
        Me.Label7.Text = "Normal"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(6, 142)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(39, 13)
        Me.Label8.TabIndex = 62
        Me.Label8.Text = "Quality"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(162, 166)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(60, 13)
        Me.Label12.TabIndex = 65
        Me.Label12.Text = "Landscape"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(6, 166)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(100, 13)
        Me.Label13.TabIndex = 64
        Me.Label13.Text = "Drawing Orientation"
        '
        'cmbPreviousSettings
        '
        Me.cmbPreviousSettings.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbPreviousSettings.AutoCompleteCustomSource.AddRange(New String() {"Yes", "No"})
        Me.cmbPreviousSettings.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbPreviousSettings.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbPreviousSettings.DropDownHeight = 500
        Me.cmbPreviousSettings.FormattingEnabled = True
        Me.cmbPreviousSettings.IntegralHeight = False
        Me.cmbPreviousSettings.Location = New System.Drawing.Point(169, 15)
        Me.cmbPreviousSettings.Name = "cmbPreviousSettings"
        Me.cmbPreviousSettings.Size = New System.Drawing.Size(505, 21)
        Me.cmbPreviousSettings.TabIndex = 66
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(10, 17)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(79, 13)
        Me.Label14.TabIndex = 67
        Me.Label14.Text = "Saved Settings"
        '
        'chb_ScaleLineweights
        '
        Me.chb_ScaleLineweights.AutoSize = True
        Me.chb_ScaleLineweights.Checked = True
        Me.chb_ScaleLineweights.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chb_ScaleLineweights.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.chb_ScaleLineweights.Location = New System.Drawing.Point(256, 117)
        Me.chb_ScaleLineweights.Name = "chb_ScaleLineweights"
        Me.chb_ScaleLineweights.Size = New System.Drawing.Size(112, 17)
        Me.chb_ScaleLineweights.TabIndex = 75
        Me.chb_ScaleLineweights.Text = "Scale Lineweights"
        Me.chb_ScaleLineweights.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.chb_PlotTransparency)
        Me.GroupBox1.Controls.Add(Me.chb_PlotObjectLineweights)
        Me.GroupBox1.Location = New System.Drawing.Point(5, 182)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(2)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(2)
        Me.GroupBox1.Size = New System.Drawing.Size(647, 67)
        Me.GroupBox1.TabIndex = 76
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Plot Options"
        '
        'chb_PlotTransparency
        '
        Me.chb_PlotTransparency.AutoSize = True
        Me.chb_PlotTransparency.Checked = True
        Me.chb_PlotTransparency.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chb_PlotTransparency.Location = New System.Drawing.Point(5, 41)
        Me.chb_PlotTransparency.Name = "chb_PlotTransparency"
        Me.chb_PlotTransparency.Size = New System.Drawing.Size(112, 17)
        Me.chb_PlotTransparency.TabIndex = 77
        Me.chb_PlotTransparency.Text = "Plot Transparency"
        Me.chb_PlotTransparency.UseVisualStyleBackColor = True
        '
        'chb_PlotObjectLineweights
        '
        Me.chb_PlotObjectLineweights.AutoSize = True
        Me.chb_PlotObjectLineweights.Checked = True
        Me.chb_PlotObjectLineweights.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chb_PlotObjectLineweights.Location = New System.Drawing.Point(5, 18)
        Me.chb_PlotObjectLineweights.Name = "chb_PlotObjectLineweights"
        Me.chb_PlotObjectLineweights.Size = New System.Drawing.Size(137, 17)
        Me.chb_PlotObjectLineweights.TabIndex = 76
        Me.chb_PlotObjectLineweights.Text = "Plot Object Lineweights"
        Me.chb_PlotObjectLineweights.UseVisualStyleBackColor = True
        '
        'TextBox1
        '
        Me.TextBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox1.Location = New System.Drawing.Point(11, 334)
        Me.TextBox1.Margin = New System.Windows.Forms.Padding(2)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBox1.Size = New System.Drawing.Size(661, 53)
        Me.TextBox1.TabIndex = 77
        Me.TextBox1.Text = "Note:" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "PDFs are saved in the respective Folders, where Drawings are placed, with Same Name" &
    "." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "If file of Same Name is found, suffix with ""_New"" will be added."
        '
        'ButtonAddEdit
        '
        Me.ButtonAddEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonAddEdit.Location = New System.Drawing.Point(360, 403)
        Me.ButtonAddEdit.Name = "ButtonAddEdit"
        Me.ButtonAddEdit.Size = New System.Drawing.Size(100, 23)
        Me.ButtonAddEdit.TabIndex = 78
        Me.ButtonAddEdit.Text = "Add / Update"
        Me.ButtonAddEdit.UseVisualStyleBackColor = True
        '
        'ButtonImport
        '
        Me.ButtonImport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ButtonImport.Location = New System.Drawing.Point(11, 403)
        Me.ButtonImport.Name = "ButtonImport"
        Me.ButtonImport.Size = New System.Drawing.Size(100, 23)
        Me.ButtonImport.TabIndex = 79
        Me.ButtonImport.Text = "Import .."
        Me.ButtonImport.UseVisualStyleBackColor = True
        '
        'ButtonExport
        '
        Me.ButtonExport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ButtonExport.Location = New System.Drawing.Point(117, 403)
        Me.ButtonExport.Name = "ButtonExport"
        Me.ButtonExport.Size = New System.Drawing.Size(100, 23)
        Me.ButtonExport.TabIndex = 80
        Me.ButtonExport.Text = "Export .."
        Me.ButtonExport.UseVisualStyleBackColor = True
        '
        'ButtonDelete
        '
        Me.ButtonDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonDelete.Location = New System.Drawing.Point(254, 403)
        Me.ButtonDelete.Name = "ButtonDelete"
        Me.ButtonDelete.Size = New System.Drawing.Size(100, 23)
        Me.ButtonDelete.TabIndex = 81
        Me.ButtonDelete.Text = "Delete"
        Me.ButtonDelete.UseVisualStyleBackColor = True
        '
        'CheckBox_EditSettings
        '
        Me.CheckBox_EditSettings.AutoSize = True
        Me.CheckBox_EditSettings.Enabled = False
        Me.CheckBox_EditSettings.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.CheckBox_EditSettings.Location = New System.Drawing.Point(11, 47)
        Me.CheckBox_EditSettings.Name = "CheckBox_EditSettings"
        Me.CheckBox_EditSettings.Size = New System.Drawing.Size(91, 17)
        Me.CheckBox_EditSettings.TabIndex = 82
        Me.CheckBox_EditSettings.Text = "Edit Settings?"
        Me.CheckBox_EditSettings.UseVisualStyleBackColor = True
        '
        'GroupBoxSettings
        '
        Me.GroupBoxSettings.Controls.Add(Me.Label11)
        Me.GroupBoxSettings.Controls.Add(Me.Label9)
        Me.GroupBoxSettings.Controls.Add(Me.cmbPaperSize)
        Me.GroupBoxSettings.Controls.Add(Me.Label10)
        Me.GroupBoxSettings.Controls.Add(Me.cmbPlotStyleTable)
        Me.GroupBoxSettings.Controls.Add(Me.chb_ScaleLineweights)
        Me.GroupBoxSettings.Controls.Add(Me.Label1)
        Me.GroupBoxSettings.Controls.Add(Me.Label4)
        Me.GroupBoxSettings.Controls.Add(Me.Label3)
        Me.GroupBoxSettings.Controls.Add(Me.GroupBox1)
        Me.GroupBoxSettings.Controls.Add(Me.Label6)
        Me.GroupBoxSettings.Controls.Add(Me.Label5)
        Me.GroupBoxSettings.Controls.Add(Me.Label8)
        Me.GroupBoxSettings.Controls.Add(Me.Label12)
        Me.GroupBoxSettings.Controls.Add(Me.Label7)
        Me.GroupBoxSettings.Controls.Add(Me.Label13)
        Me.GroupBoxSettings.Location = New System.Drawing.Point(12, 73)
        Me.GroupBoxSettings.Name = "GroupBoxSettings"
        Me.GroupBoxSettings.Size = New System.Drawing.Size(660, 256)
        Me.GroupBoxSettings.TabIndex = 83
        Me.GroupBoxSettings.TabStop = False
        Me.GroupBoxSettings.Text = "Settings Preview :"
        '
        'PlotPDF
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(684, 436)
        Me.Controls.Add(Me.GroupBoxSettings)
        Me.Controls.Add(Me.CheckBox_EditSettings)
        Me.Controls.Add(Me.ButtonDelete)
        Me.Controls.Add(Me.ButtonExport)
        Me.Controls.Add(Me.ButtonImport)
        Me.Controls.Add(Me.ButtonAddEdit)
        Me.Controls.Add(Me.cmbPreviousSettings)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(700, 475)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(600, 345)
        Me.Name = "PlotPDF"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "PDF Plot Settings"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBoxSettings.ResumeLayout(False)
        Me.GroupBoxSettings.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents cmbPlotStyleTable As System.Windows.Forms.ComboBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents cmbPaperSize As System.Windows.Forms.ComboBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents cmbPreviousSettings As System.Windows.Forms.ComboBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents chb_ScaleLineweights As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents chb_PlotTransparency As System.Windows.Forms.CheckBox
    Friend WithEvents chb_PlotObjectLineweights As System.Windows.Forms.CheckBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents ButtonAddEdit As System.Windows.Forms.Button
    Friend WithEvents ButtonImport As System.Windows.Forms.Button
    Friend WithEvents ButtonExport As System.Windows.Forms.Button
    Friend WithEvents ButtonDelete As System.Windows.Forms.Button
    Friend WithEvents CheckBox_EditSettings As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBoxSettings As System.Windows.Forms.GroupBox
End Class
