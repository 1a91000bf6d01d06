Partial Class Palette_TendonWorks
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.chbVertInverse = New System.Windows.Forms.CheckBox()
        Me.chbExporttoExcel = New System.Windows.Forms.CheckBox()
        Me.chbPlusPlan = New System.Windows.Forms.CheckBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.chbWebControl = New System.Windows.Forms.CheckBox()
        Me.cmbPrefixNumbers = New System.Windows.Forms.ComboBox()
        Me.lbl2 = New System.Windows.Forms.Label()
        Me.lbl1 = New System.Windows.Forms.Label()
        Me.cmbOutputDirection = New System.Windows.Forms.ComboBox()
        Me.txbOffsetDistance = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txbInsertionPoint = New System.Windows.Forms.TextBox()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txbPlanLayer = New System.Windows.Forms.TextBox()
        Me.chbExcelDatabase = New System.Windows.Forms.CheckBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.txbVerticalLayer = New System.Windows.Forms.TextBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnTendonLayer = New System.Windows.Forms.Button()
        Me.btnVerticalIntersectLine = New System.Windows.Forms.Button()
        Me.btnPlanGuideLine = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.btnVerticalGuideLine = New System.Windows.Forms.Button()
        Me.chbXCoorAlongVertical = New System.Windows.Forms.CheckBox()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.txbTendonLayer = New System.Windows.Forms.TextBox()
        Me.lblTendonLayers = New System.Windows.Forms.Label()
        Me.lblLicense = New System.Windows.Forms.Label()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox3
        '
        Me.GroupBox3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox3.Controls.Add(Me.chbVertInverse)
        Me.GroupBox3.Controls.Add(Me.chbExporttoExcel)
        Me.GroupBox3.Controls.Add(Me.chbPlusPlan)
        Me.GroupBox3.Controls.Add(Me.Label9)
        Me.GroupBox3.Controls.Add(Me.chbWebControl)
        Me.GroupBox3.Location = New System.Drawing.Point(6, 292)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(483, 101)
        Me.GroupBox3.TabIndex = 70
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Output Control"
        '
        'chbVertInverse
        '
        Me.chbVertInverse.AutoSize = True
        Me.chbVertInverse.Location = New System.Drawing.Point(6, 78)
        Me.chbVertInverse.Name = "chbVertInverse"
        Me.chbVertInverse.Size = New System.Drawing.Size(247, 17)
        Me.chbVertInverse.TabIndex = 54
        Me.chbVertInverse.Text = "Inverse Vertical Coordinate value in Table Only"
        Me.chbVertInverse.UseVisualStyleBackColor = True
        '
        'chbExporttoExcel
        '
        Me.chbExporttoExcel.AutoSize = True
        Me.chbExporttoExcel.Location = New System.Drawing.Point(6, 19)
        Me.chbExporttoExcel.Name = "chbExporttoExcel"
        Me.chbExporttoExcel.Size = New System.Drawing.Size(212, 17)
        Me.chbExporttoExcel.TabIndex = 53
        Me.chbExporttoExcel.Text = "Export Tendon Coordinates to Excel file"
        Me.chbExporttoExcel.UseVisualStyleBackColor = True
        '
        'chbPlusPlan
        '
        Me.chbPlusPlan.AutoSize = True
        Me.chbPlusPlan.Location = New System.Drawing.Point(289, 61)
        Me.chbPlusPlan.Name = "chbPlusPlan"
        Me.chbPlusPlan.Size = New System.Drawing.Size(173, 17)
        Me.chbPlusPlan.TabIndex = 52
        Me.chbPlusPlan.Text = "In Direction of X-Axis (+ve only)"
        Me.chbPlusPlan.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(22, 62)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(250, 13)
        Me.Label9.TabIndex = 51
        Me.Label9.Text = "... Unselect to draw tendons as per Plan Profile only"
        '
        'chbWebControl
        '
        Me.chbWebControl.AutoSize = True
        Me.chbWebControl.Location = New System.Drawing.Point(6, 42)
        Me.chbWebControl.Name = "chbWebControl"
        Me.chbWebControl.Size = New System.Drawing.Size(376, 17)
        Me.chbWebControl.TabIndex = 50
        Me.chbWebControl.Text = "Select to draw Tendons (Both side of Plan Guide Line) on one side only/..."
        Me.chbWebControl.UseVisualStyleBackColor = True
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
        Me.cmbPrefixNumbers.Location = New System.Drawing.Point(251, 16)
        Me.cmbPrefixNumbers.Name = "cmbPrefixNumbers"
        Me.cmbPrefixNumbers.Size = New System.Drawing.Size(43, 21)
        Me.cmbPrefixNumbers.TabIndex = 71
        Me.ToolTip1.SetToolTip(Me.cmbPrefixNumbers, "Specify the number of Alphabets of Prefix")
        '
        'lbl2
        '
        Me.lbl2.AutoSize = True
        Me.lbl2.Location = New System.Drawing.Point(297, 98)
        Me.lbl2.Name = "lbl2"
        Me.lbl2.Size = New System.Drawing.Size(49, 13)
        Me.lbl2.TabIndex = 65
        Me.lbl2.Text = "Selected"
        Me.lbl2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lbl1
        '
        Me.lbl1.AutoSize = True
        Me.lbl1.Location = New System.Drawing.Point(297, 46)
        Me.lbl1.Name = "lbl1"
        Me.lbl1.Size = New System.Drawing.Size(49, 13)
        Me.lbl1.TabIndex = 64
        Me.lbl1.Text = "Selected"
        Me.lbl1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmbOutputDirection
        '
        Me.cmbOutputDirection.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbOutputDirection.AutoCompleteCustomSource.AddRange(New String() {"Yes", "No"})
        Me.cmbOutputDirection.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbOutputDirection.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbOutputDirection.DropDownHeight = 50
        Me.cmbOutputDirection.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOutputDirection.FormattingEnabled = True
        Me.cmbOutputDirection.IntegralHeight = False
        Me.cmbOutputDirection.Items.AddRange(New Object() {"X", "Y", "Z"})
        Me.cmbOutputDirection.Location = New System.Drawing.Point(457, 173)
        Me.cmbOutputDirection.Name = "cmbOutputDirection"
        Me.cmbOutputDirection.Size = New System.Drawing.Size(32, 21)
        Me.cmbOutputDirection.TabIndex = 63
        Me.ToolTip1.SetToolTip(Me.cmbOutputDirection, "Select the Direction of Offset Distance")
        '
        'txbOffsetDistance
        '
        Me.txbOffsetDistance.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbOffsetDistance.Location = New System.Drawing.Point(300, 173)
        Me.txbOffsetDistance.Name = "txbOffsetDistance"
        Me.txbOffsetDistance.Size = New System.Drawing.Size(152, 20)
        Me.txbOffsetDistance.TabIndex = 62
        Me.ToolTip1.SetToolTip(Me.txbOffsetDistance, "Please provide an Integer in ""mm""")
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(9, 176)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(253, 13)
        Me.Label7.TabIndex = 61
        Me.Label7.Text = "Offset distance and direction between Each Section"
        '
        'txbInsertionPoint
        '
        Me.txbInsertionPoint.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbInsertionPoint.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txbInsertionPoint.Location = New System.Drawing.Point(300, 147)
        Me.txbInsertionPoint.Name = "txbInsertionPoint"
        Me.txbInsertionPoint.ReadOnly = True
        Me.txbInsertionPoint.Size = New System.Drawing.Size(152, 20)
        Me.txbInsertionPoint.TabIndex = 60
        Me.ToolTip1.SetToolTip(Me.txbInsertionPoint, "Point, from where, output sections will be generated in Sequence")
        '
        'Button6
        '
        Me.Button6.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button6.Location = New System.Drawing.Point(457, 145)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(32, 23)
        Me.Button6.TabIndex = 59
        Me.Button6.Text = "...."
        Me.ToolTip1.SetToolTip(Me.Button6, "Select the point, from where you want to start generating the output sections")
        Me.Button6.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(9, 150)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(165, 13)
        Me.Label6.TabIndex = 58
        Me.Label6.Text = "Insertion Point of Output Sections"
        '
        'txbPlanLayer
        '
        Me.txbPlanLayer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbPlanLayer.Location = New System.Drawing.Point(300, 121)
        Me.txbPlanLayer.Name = "txbPlanLayer"
        Me.txbPlanLayer.ReadOnly = True
        Me.txbPlanLayer.Size = New System.Drawing.Size(152, 20)
        Me.txbPlanLayer.TabIndex = 57
        Me.ToolTip1.SetToolTip(Me.txbPlanLayer, "Name of the layer containing Lines, which will be used to cut the sections along " &
        "the Plan Profile")
        '
        'chbExcelDatabase
        '
        Me.chbExcelDatabase.AutoSize = True
        Me.chbExcelDatabase.Location = New System.Drawing.Point(6, 19)
        Me.chbExcelDatabase.Name = "chbExcelDatabase"
        Me.chbExcelDatabase.Size = New System.Drawing.Size(225, 17)
        Me.chbExcelDatabase.TabIndex = 52
        Me.chbExcelDatabase.Text = "Use Excel database file for Tendon details"
        Me.chbExcelDatabase.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(134, 427)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(125, 25)
        Me.Button1.TabIndex = 57
        Me.Button1.Text = "Publish Settings"
        Me.ToolTip1.SetToolTip(Me.Button1, "Click to view or modify Publish Settings")
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(3, 427)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(125, 25)
        Me.Button3.TabIndex = 56
        Me.Button3.Text = "Last used Parameters"
        Me.ToolTip1.SetToolTip(Me.Button3, "Click to fill up all parameters with the last used parameters")
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(22, 62)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(251, 13)
        Me.Label8.TabIndex = 51
        Me.Label8.Text = "... Unselect to calculate along the vertical guide line"
        '
        'txbVerticalLayer
        '
        Me.txbVerticalLayer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbVerticalLayer.Location = New System.Drawing.Point(300, 69)
        Me.txbVerticalLayer.Name = "txbVerticalLayer"
        Me.txbVerticalLayer.ReadOnly = True
        Me.txbVerticalLayer.Size = New System.Drawing.Size(152, 20)
        Me.txbVerticalLayer.TabIndex = 56
        Me.ToolTip1.SetToolTip(Me.txbVerticalLayer, "Name of the layer containing Lines, which will be used to cut the sections along " &
        "the Vertical Profile")
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(417, 428)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 54
        Me.btnOK.Text = "Generate"
        Me.ToolTip1.SetToolTip(Me.btnOK, "Click to Start Publishing Section")
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnTendonLayer
        '
        Me.btnTendonLayer.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnTendonLayer.Location = New System.Drawing.Point(457, 15)
        Me.btnTendonLayer.Name = "btnTendonLayer"
        Me.btnTendonLayer.Size = New System.Drawing.Size(32, 23)
        Me.btnTendonLayer.TabIndex = 55
        Me.btnTendonLayer.Text = "...."
        Me.ToolTip1.SetToolTip(Me.btnTendonLayer, "Select any Tendon")
        Me.btnTendonLayer.UseVisualStyleBackColor = True
        '
        'btnVerticalIntersectLine
        '
        Me.btnVerticalIntersectLine.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnVerticalIntersectLine.Location = New System.Drawing.Point(457, 67)
        Me.btnVerticalIntersectLine.Name = "btnVerticalIntersectLine"
        Me.btnVerticalIntersectLine.Size = New System.Drawing.Size(32, 23)
        Me.btnVerticalIntersectLine.TabIndex = 54
        Me.btnVerticalIntersectLine.Text = "...."
        Me.ToolTip1.SetToolTip(Me.btnVerticalIntersectLine, "Select any line, to select the layer containing Lines, which will be used to cut " &
        "the sections along the Vertical Profile")
        Me.btnVerticalIntersectLine.UseVisualStyleBackColor = True
        '
        'btnPlanGuideLine
        '
        Me.btnPlanGuideLine.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPlanGuideLine.Location = New System.Drawing.Point(457, 93)
        Me.btnPlanGuideLine.Name = "btnPlanGuideLine"
        Me.btnPlanGuideLine.Size = New System.Drawing.Size(32, 23)
        Me.btnPlanGuideLine.TabIndex = 53
        Me.btnPlanGuideLine.Text = "...."
        Me.ToolTip1.SetToolTip(Me.btnPlanGuideLine, "Select the line, to be used as reference, to calculate the Coordinate in Plan of " &
        "Tendon")
        Me.btnPlanGuideLine.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button2.Location = New System.Drawing.Point(457, 119)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(32, 23)
        Me.Button2.TabIndex = 52
        Me.Button2.Text = "...."
        Me.ToolTip1.SetToolTip(Me.Button2, "Select any line, to select the layer containing Lines, which will be used to cut " &
        "the sections along the Plan Profile")
        Me.Button2.UseVisualStyleBackColor = True
        '
        'btnVerticalGuideLine
        '
        Me.btnVerticalGuideLine.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnVerticalGuideLine.Location = New System.Drawing.Point(457, 41)
        Me.btnVerticalGuideLine.Name = "btnVerticalGuideLine"
        Me.btnVerticalGuideLine.Size = New System.Drawing.Size(32, 23)
        Me.btnVerticalGuideLine.TabIndex = 43
        Me.btnVerticalGuideLine.Text = "...."
        Me.ToolTip1.SetToolTip(Me.btnVerticalGuideLine, "Select the line, to be used as reference, to calculate the Vertical Coordinate of" &
        " Tendon")
        Me.btnVerticalGuideLine.UseVisualStyleBackColor = True
        '
        'chbXCoorAlongVertical
        '
        Me.chbXCoorAlongVertical.AutoSize = True
        Me.chbXCoorAlongVertical.Location = New System.Drawing.Point(6, 42)
        Me.chbXCoorAlongVertical.Name = "chbXCoorAlongVertical"
        Me.chbXCoorAlongVertical.Size = New System.Drawing.Size(433, 17)
        Me.chbXCoorAlongVertical.TabIndex = 50
        Me.chbXCoorAlongVertical.Text = "Select to calculate X-Coord of Vertical Tendon Profile, parallel to X-Axis of Aut" &
    "oCAD/..."
        Me.chbXCoorAlongVertical.UseVisualStyleBackColor = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.GroupBox3)
        Me.GroupBox1.Controls.Add(Me.cmbPrefixNumbers)
        Me.GroupBox1.Controls.Add(Me.lbl2)
        Me.GroupBox1.Controls.Add(Me.lbl1)
        Me.GroupBox1.Controls.Add(Me.cmbOutputDirection)
        Me.GroupBox1.Controls.Add(Me.txbOffsetDistance)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.txbInsertionPoint)
        Me.GroupBox1.Controls.Add(Me.Button6)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.txbPlanLayer)
        Me.GroupBox1.Controls.Add(Me.txbVerticalLayer)
        Me.GroupBox1.Controls.Add(Me.btnTendonLayer)
        Me.GroupBox1.Controls.Add(Me.btnVerticalIntersectLine)
        Me.GroupBox1.Controls.Add(Me.btnPlanGuideLine)
        Me.GroupBox1.Controls.Add(Me.Button2)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.btnVerticalGuideLine)
        Me.GroupBox1.Controls.Add(Me.GroupBox2)
        Me.GroupBox1.Controls.Add(Me.txbTendonLayer)
        Me.GroupBox1.Controls.Add(Me.lblTendonLayers)
        Me.GroupBox1.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(495, 401)
        Me.GroupBox1.TabIndex = 53
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Control Parameters"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(9, 98)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(128, 13)
        Me.Label5.TabIndex = 51
        Me.Label5.Text = "Guide Line for Plan profile"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(9, 124)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(244, 13)
        Me.Label4.TabIndex = 50
        Me.Label4.Text = "Layer containing lines intersecting Plan Guide Line"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(9, 72)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(258, 13)
        Me.Label2.TabIndex = 49
        Me.Label2.Text = "Layer containing lines intersecting Vertical Guide Line"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 46)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(142, 13)
        Me.Label1.TabIndex = 48
        Me.Label1.Text = "Guide Line for Vertical profile"
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.chbExcelDatabase)
        Me.GroupBox2.Controls.Add(Me.Label8)
        Me.GroupBox2.Controls.Add(Me.chbXCoorAlongVertical)
        Me.GroupBox2.Location = New System.Drawing.Point(6, 200)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(483, 86)
        Me.GroupBox2.TabIndex = 26
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Input Control"
        '
        'txbTendonLayer
        '
        Me.txbTendonLayer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbTendonLayer.Location = New System.Drawing.Point(300, 17)
        Me.txbTendonLayer.Name = "txbTendonLayer"
        Me.txbTendonLayer.ReadOnly = True
        Me.txbTendonLayer.Size = New System.Drawing.Size(152, 20)
        Me.txbTendonLayer.TabIndex = 2
        '
        'lblTendonLayers
        '
        Me.lblTendonLayers.AutoSize = True
        Me.lblTendonLayers.Location = New System.Drawing.Point(9, 20)
        Me.lblTendonLayers.Name = "lblTendonLayers"
        Me.lblTendonLayers.Size = New System.Drawing.Size(176, 13)
        Me.lblTendonLayers.TabIndex = 2
        Me.lblTendonLayers.Tag = ""
        Me.lblTendonLayers.Text = "Prefix of Layers containing Tendons"
        '
        'lblLicense
        '
        Me.lblLicense.AutoSize = True
        Me.lblLicense.Location = New System.Drawing.Point(12, 407)
        Me.lblLicense.Name = "lblLicense"
        Me.lblLicense.Size = New System.Drawing.Size(111, 13)
        Me.lblLicense.TabIndex = 58
        Me.lblLicense.Text = "- License valid for ......"
        '
        'TendonWorks
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.lblLicense)
        Me.Name = "TendonWorks"
        Me.Size = New System.Drawing.Size(500, 455)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents chbVertInverse As System.Windows.Forms.CheckBox
    Friend WithEvents chbExporttoExcel As System.Windows.Forms.CheckBox
    Friend WithEvents chbPlusPlan As System.Windows.Forms.CheckBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents chbWebControl As System.Windows.Forms.CheckBox
    Friend WithEvents cmbPrefixNumbers As System.Windows.Forms.ComboBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents lbl2 As System.Windows.Forms.Label
    Friend WithEvents lbl1 As System.Windows.Forms.Label
    Friend WithEvents cmbOutputDirection As System.Windows.Forms.ComboBox
    Friend WithEvents txbOffsetDistance As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txbInsertionPoint As System.Windows.Forms.TextBox
    Friend WithEvents Button6 As System.Windows.Forms.Button
End Class
