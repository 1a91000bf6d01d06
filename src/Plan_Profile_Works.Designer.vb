<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Plan_Profile_Works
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
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.btnPierLayer = New System.Windows.Forms.Button()
        Me.txbPierLayer = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txbBlockName = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.btnBlockLayer = New System.Windows.Forms.Button()
        Me.lblPrefixBloxk = New System.Windows.Forms.Label()
        Me.lblChainage = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.chbAlignmentLine_Use = New System.Windows.Forms.CheckBox()
        Me.lblAttributeTag = New System.Windows.Forms.Label()
        Me.btnPileLayer = New System.Windows.Forms.Button()
        Me.txbPileLayer = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cmbPrefixNumbers = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txbStartChainage = New System.Windows.Forms.TextBox()
        Me.txbSecondPoint = New System.Windows.Forms.TextBox()
        Me.txbStartingPoint = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.btnAlignmentLine = New System.Windows.Forms.Button()
        Me.btnSecondPoint = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnStartingPoint = New System.Windows.Forms.Button()
        Me.lblLicense = New System.Windows.Forms.Label()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnLastParameters = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnExtractNE = New System.Windows.Forms.Button()
        Me.cmbAttributeTags = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'btnPierLayer
        '
        Me.btnPierLayer.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPierLayer.Location = New System.Drawing.Point(556, 78)
        Me.btnPierLayer.Margin = New System.Windows.Forms.Padding(4)
        Me.btnPierLayer.Name = "btnPierLayer"
        Me.btnPierLayer.Size = New System.Drawing.Size(43, 28)
        Me.btnPierLayer.TabIndex = 88
        Me.btnPierLayer.Text = "...."
        Me.ToolTip1.SetToolTip(Me.btnPierLayer, "Select the point, from where you want to start inserting Interpolated Values")
        Me.btnPierLayer.UseVisualStyleBackColor = True
        '
        'txbPierLayer
        '
        Me.txbPierLayer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbPierLayer.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txbPierLayer.Location = New System.Drawing.Point(312, 81)
        Me.txbPierLayer.Margin = New System.Windows.Forms.Padding(4)
        Me.txbPierLayer.Name = "txbPierLayer"
        Me.txbPierLayer.ReadOnly = True
        Me.txbPierLayer.Size = New System.Drawing.Size(239, 22)
        Me.txbPierLayer.TabIndex = 87
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 86)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(139, 16)
        Me.Label3.TabIndex = 86
        Me.Label3.Tag = ""
        Me.Label3.Text = "Layer containing Piers"
        '
        'txbBlockName
        '
        Me.txbBlockName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbBlockName.Location = New System.Drawing.Point(312, 20)
        Me.txbBlockName.Margin = New System.Windows.Forms.Padding(4)
        Me.txbBlockName.Name = "txbBlockName"
        Me.txbBlockName.ReadOnly = True
        Me.txbBlockName.Size = New System.Drawing.Size(239, 22)
        Me.txbBlockName.TabIndex = 83
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 245)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(167, 16)
        Me.Label4.TabIndex = 76
        Me.Label4.Text = "Second Point on Alignment"
        '
        'btnBlockLayer
        '
        Me.btnBlockLayer.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnBlockLayer.Location = New System.Drawing.Point(556, 17)
        Me.btnBlockLayer.Margin = New System.Windows.Forms.Padding(4)
        Me.btnBlockLayer.Name = "btnBlockLayer"
        Me.btnBlockLayer.Size = New System.Drawing.Size(43, 28)
        Me.btnBlockLayer.TabIndex = 84
        Me.btnBlockLayer.Text = "...."
        Me.ToolTip1.SetToolTip(Me.btnBlockLayer, "Select any Pier/Foundation block" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))
        Me.btnBlockLayer.UseVisualStyleBackColor = True
        '
        'lblPrefixBloxk
        '
        Me.lblPrefixBloxk.AutoSize = True
        Me.lblPrefixBloxk.Location = New System.Drawing.Point(12, 25)
        Me.lblPrefixBloxk.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblPrefixBloxk.Name = "lblPrefixBloxk"
        Me.lblPrefixBloxk.Size = New System.Drawing.Size(189, 16)
        Me.lblPrefixBloxk.TabIndex = 82
        Me.lblPrefixBloxk.Tag = ""
        Me.lblPrefixBloxk.Text = "Prefix of Pier/Foundation Block"
        '
        'lblChainage
        '
        Me.lblChainage.AutoSize = True
        Me.lblChainage.Location = New System.Drawing.Point(308, 181)
        Me.lblChainage.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblChainage.Name = "lblChainage"
        Me.lblChainage.Size = New System.Drawing.Size(61, 16)
        Me.lblChainage.TabIndex = 81
        Me.lblChainage.Text = "Selected"
        Me.lblChainage.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.cmbAttributeTags)
        Me.GroupBox1.Controls.Add(Me.chbAlignmentLine_Use)
        Me.GroupBox1.Controls.Add(Me.lblAttributeTag)
        Me.GroupBox1.Controls.Add(Me.btnPileLayer)
        Me.GroupBox1.Controls.Add(Me.txbPileLayer)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.cmbPrefixNumbers)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.txbStartChainage)
        Me.GroupBox1.Controls.Add(Me.txbSecondPoint)
        Me.GroupBox1.Controls.Add(Me.txbStartingPoint)
        Me.GroupBox1.Controls.Add(Me.btnPierLayer)
        Me.GroupBox1.Controls.Add(Me.txbPierLayer)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.btnBlockLayer)
        Me.GroupBox1.Controls.Add(Me.txbBlockName)
        Me.GroupBox1.Controls.Add(Me.lblPrefixBloxk)
        Me.GroupBox1.Controls.Add(Me.lblChainage)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.btnAlignmentLine)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.btnSecondPoint)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.btnStartingPoint)
        Me.GroupBox1.Location = New System.Drawing.Point(16, 15)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox1.Size = New System.Drawing.Size(607, 317)
        Me.GroupBox1.TabIndex = 54
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Control Parameters"
        '
        'chbAlignmentLine_Use
        '
        Me.chbAlignmentLine_Use.AutoSize = True
        Me.chbAlignmentLine_Use.Checked = True
        Me.chbAlignmentLine_Use.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chbAlignmentLine_Use.Location = New System.Drawing.Point(14, 157)
        Me.chbAlignmentLine_Use.Margin = New System.Windows.Forms.Padding(4)
        Me.chbAlignmentLine_Use.Name = "chbAlignmentLine_Use"
        Me.chbAlignmentLine_Use.Size = New System.Drawing.Size(401, 20)
        Me.chbAlignmentLine_Use.TabIndex = 56
        Me.chbAlignmentLine_Use.Text = "Use Alignment Line to calculate Chainage at each Pier Location"
        Me.chbAlignmentLine_Use.UseVisualStyleBackColor = True
        '
        'lblAttributeTag
        '
        Me.lblAttributeTag.AutoSize = True
        Me.lblAttributeTag.Location = New System.Drawing.Point(11, 55)
        Me.lblAttributeTag.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblAttributeTag.Name = "lblAttributeTag"
        Me.lblAttributeTag.Size = New System.Drawing.Size(145, 16)
        Me.lblAttributeTag.TabIndex = 105
        Me.lblAttributeTag.Tag = ""
        Me.lblAttributeTag.Text = "Attribute Tag of Pier No"
        '
        'btnPileLayer
        '
        Me.btnPileLayer.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPileLayer.Location = New System.Drawing.Point(556, 110)
        Me.btnPileLayer.Margin = New System.Windows.Forms.Padding(4)
        Me.btnPileLayer.Name = "btnPileLayer"
        Me.btnPileLayer.Size = New System.Drawing.Size(43, 28)
        Me.btnPileLayer.TabIndex = 103
        Me.btnPileLayer.Text = "...."
        Me.ToolTip1.SetToolTip(Me.btnPileLayer, "Select the point, from where you want to start inserting Interpolated Values")
        Me.btnPileLayer.UseVisualStyleBackColor = True
        '
        'txbPileLayer
        '
        Me.txbPileLayer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbPileLayer.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txbPileLayer.Location = New System.Drawing.Point(312, 113)
        Me.txbPileLayer.Margin = New System.Windows.Forms.Padding(4)
        Me.txbPileLayer.Name = "txbPileLayer"
        Me.txbPileLayer.ReadOnly = True
        Me.txbPileLayer.Size = New System.Drawing.Size(239, 22)
        Me.txbPileLayer.TabIndex = 102
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 118)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(138, 16)
        Me.Label6.TabIndex = 101
        Me.Label6.Tag = ""
        Me.Label6.Text = "Layer containing Piles"
        '
        'cmbPrefixNumbers
        '
        Me.cmbPrefixNumbers.AutoCompleteCustomSource.AddRange(New String() {"Yes", "No"})
        Me.cmbPrefixNumbers.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbPrefixNumbers.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbPrefixNumbers.DropDownHeight = 50
        Me.cmbPrefixNumbers.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPrefixNumbers.FormattingEnabled = True
        Me.cmbPrefixNumbers.IntegralHeight = False
        Me.cmbPrefixNumbers.Items.AddRange(New Object() {"1", "2", "3", "4", "5", "6", "7", "8", "9", "10"})
        Me.cmbPrefixNumbers.Location = New System.Drawing.Point(247, 20)
        Me.cmbPrefixNumbers.Margin = New System.Windows.Forms.Padding(4)
        Me.cmbPrefixNumbers.Name = "cmbPrefixNumbers"
        Me.cmbPrefixNumbers.Size = New System.Drawing.Size(56, 24)
        Me.cmbPrefixNumbers.TabIndex = 99
        Me.ToolTip1.SetToolTip(Me.cmbPrefixNumbers, "Specify the number of Alphabets of Prefix")
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 277)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(208, 16)
        Me.Label2.TabIndex = 98
        Me.Label2.Tag = ""
        Me.Label2.Text = "Starting Chainage at Starting Point"
        '
        'txbStartChainage
        '
        Me.txbStartChainage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbStartChainage.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txbStartChainage.Location = New System.Drawing.Point(312, 273)
        Me.txbStartChainage.Margin = New System.Windows.Forms.Padding(4)
        Me.txbStartChainage.Name = "txbStartChainage"
        Me.txbStartChainage.Size = New System.Drawing.Size(239, 22)
        Me.txbStartChainage.TabIndex = 97
        '
        'txbSecondPoint
        '
        Me.txbSecondPoint.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbSecondPoint.Location = New System.Drawing.Point(312, 241)
        Me.txbSecondPoint.Margin = New System.Windows.Forms.Padding(4)
        Me.txbSecondPoint.Name = "txbSecondPoint"
        Me.txbSecondPoint.ReadOnly = True
        Me.txbSecondPoint.Size = New System.Drawing.Size(239, 22)
        Me.txbSecondPoint.TabIndex = 96
        '
        'txbStartingPoint
        '
        Me.txbStartingPoint.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbStartingPoint.Location = New System.Drawing.Point(312, 209)
        Me.txbStartingPoint.Margin = New System.Windows.Forms.Padding(4)
        Me.txbStartingPoint.Name = "txbStartingPoint"
        Me.txbStartingPoint.ReadOnly = True
        Me.txbStartingPoint.Size = New System.Drawing.Size(239, 22)
        Me.txbStartingPoint.TabIndex = 95
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(12, 181)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(94, 16)
        Me.Label8.TabIndex = 80
        Me.Label8.Text = "Alignment Line"
        '
        'btnAlignmentLine
        '
        Me.btnAlignmentLine.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAlignmentLine.Location = New System.Drawing.Point(556, 174)
        Me.btnAlignmentLine.Margin = New System.Windows.Forms.Padding(4)
        Me.btnAlignmentLine.Name = "btnAlignmentLine"
        Me.btnAlignmentLine.Size = New System.Drawing.Size(43, 28)
        Me.btnAlignmentLine.TabIndex = 79
        Me.btnAlignmentLine.Text = "...."
        Me.ToolTip1.SetToolTip(Me.btnAlignmentLine, "Select the line, to be used as reference, to calculate Chainage/Datum")
        Me.btnAlignmentLine.UseVisualStyleBackColor = True
        '
        'btnSecondPoint
        '
        Me.btnSecondPoint.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSecondPoint.Location = New System.Drawing.Point(556, 238)
        Me.btnSecondPoint.Margin = New System.Windows.Forms.Padding(4)
        Me.btnSecondPoint.Name = "btnSecondPoint"
        Me.btnSecondPoint.Size = New System.Drawing.Size(43, 28)
        Me.btnSecondPoint.TabIndex = 59
        Me.btnSecondPoint.Text = "...."
        Me.btnSecondPoint.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 213)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(165, 16)
        Me.Label1.TabIndex = 48
        Me.Label1.Text = "Starting Point on Alignment"
        '
        'btnStartingPoint
        '
        Me.btnStartingPoint.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnStartingPoint.Location = New System.Drawing.Point(556, 206)
        Me.btnStartingPoint.Margin = New System.Windows.Forms.Padding(4)
        Me.btnStartingPoint.Name = "btnStartingPoint"
        Me.btnStartingPoint.Size = New System.Drawing.Size(43, 28)
        Me.btnStartingPoint.TabIndex = 43
        Me.btnStartingPoint.Text = "...."
        Me.btnStartingPoint.UseVisualStyleBackColor = True
        '
        'lblLicense
        '
        Me.lblLicense.AllowDrop = True
        Me.lblLicense.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblLicense.AutoSize = True
        Me.lblLicense.Location = New System.Drawing.Point(28, 344)
        Me.lblLicense.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblLicense.Name = "lblLicense"
        Me.lblLicense.Size = New System.Drawing.Size(132, 16)
        Me.lblLicense.TabIndex = 59
        Me.lblLicense.Text = "- License valid for ......"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(520, 368)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(4)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(103, 28)
        Me.btnCancel.TabIndex = 56
        Me.btnCancel.Text = "Cancel"
        Me.ToolTip1.SetToolTip(Me.btnCancel, "Click to Exit")
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnLastParameters
        '
        Me.btnLastParameters.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnLastParameters.Location = New System.Drawing.Point(16, 368)
        Me.btnLastParameters.Margin = New System.Windows.Forms.Padding(4)
        Me.btnLastParameters.Name = "btnLastParameters"
        Me.btnLastParameters.Size = New System.Drawing.Size(167, 28)
        Me.btnLastParameters.TabIndex = 57
        Me.btnLastParameters.Text = "Last used Parameters"
        Me.ToolTip1.SetToolTip(Me.btnLastParameters, "Click to fill up all parameters with the last used parameters")
        Me.btnLastParameters.UseVisualStyleBackColor = True
        '
        'btnExtractNE
        '
        Me.btnExtractNE.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnExtractNE.Location = New System.Drawing.Point(365, 368)
        Me.btnExtractNE.Margin = New System.Windows.Forms.Padding(4)
        Me.btnExtractNE.Name = "btnExtractNE"
        Me.btnExtractNE.Size = New System.Drawing.Size(147, 28)
        Me.btnExtractNE.TabIndex = 61
        Me.btnExtractNE.Text = "Extract N-E"
        Me.ToolTip1.SetToolTip(Me.btnExtractNE, "Click to Start Publishing Section")
        Me.btnExtractNE.UseVisualStyleBackColor = True
        '
        'cmbAttributeTags
        '
        Me.cmbAttributeTags.AutoCompleteCustomSource.AddRange(New String() {"Yes", "No"})
        Me.cmbAttributeTags.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbAttributeTags.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbAttributeTags.DropDownHeight = 50
        Me.cmbAttributeTags.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAttributeTags.FormattingEnabled = True
        Me.cmbAttributeTags.IntegralHeight = False
        Me.cmbAttributeTags.Location = New System.Drawing.Point(312, 51)
        Me.cmbAttributeTags.Margin = New System.Windows.Forms.Padding(4)
        Me.cmbAttributeTags.Name = "cmbAttributeTags"
        Me.cmbAttributeTags.Size = New System.Drawing.Size(238, 24)
        Me.cmbAttributeTags.TabIndex = 106
        Me.ToolTip1.SetToolTip(Me.cmbAttributeTags, "Specify the number of Alphabets of Prefix")
        '
        'Label5
        '
        Me.Label5.AllowDrop = True
        Me.Label5.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(227, 344)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(39, 16)
        Me.Label5.TabIndex = 62
        Me.Label5.Text = "Hello"
        '
        'Plan_Profile_Works
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(634, 411)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.btnExtractNE)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.lblLicense)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnLastParameters)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "Plan_Profile_Works"
        Me.ShowIcon = False
        Me.Text = "Pile Grid Works"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents OpenFileDialog1 As OpenFileDialog
    Friend WithEvents btnPierLayer As Button
    Friend WithEvents txbPierLayer As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents txbBlockName As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents btnBlockLayer As Button
    Friend WithEvents lblPrefixBloxk As Label
    Friend WithEvents lblChainage As Label
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents Label8 As Label
    Friend WithEvents btnAlignmentLine As Button
    Friend WithEvents chbAlignmentLine_Use As CheckBox
    Friend WithEvents btnSecondPoint As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents btnStartingPoint As Button
    Friend WithEvents lblLicense As Label
    Friend WithEvents btnCancel As Button
    Friend WithEvents btnLastParameters As Button
    Friend WithEvents txbSecondPoint As TextBox
    Friend WithEvents txbStartingPoint As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents txbStartChainage As TextBox
    Friend WithEvents btnExtractNE As Button
    Friend WithEvents cmbPrefixNumbers As ComboBox
    Friend WithEvents btnPileLayer As Button
    Friend WithEvents txbPileLayer As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents lblAttributeTag As Label
    Friend WithEvents cmbAttributeTags As ComboBox
    Friend WithEvents Label5 As Label
End Class
