Partial Class PT_Works
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.chbPlanPlotBoth = New System.Windows.Forms.CheckBox()
        Me.lbl_Not3 = New System.Windows.Forms.Label()
        Me.lbl_Not2 = New System.Windows.Forms.Label()
        Me.lbl_Not1 = New System.Windows.Forms.Label()
        Me.lbl3 = New System.Windows.Forms.Label()
        Me.btnCustomProfile = New System.Windows.Forms.Button()
        Me.chbCustomProfile = New System.Windows.Forms.CheckBox()
        Me.chb_Elongation = New System.Windows.Forms.CheckBox()
        Me.gpbElongation = New System.Windows.Forms.GroupBox()
        Me.txbElong_JStress = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.txbElong_Eps = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.txbElong_Wobble_Fric = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.txbElong_Curv_Fric = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.gpbCurvedAddon = New System.Windows.Forms.GroupBox()
        Me.cmbPlanOutputDirection = New System.Windows.Forms.ComboBox()
        Me.txbPlanOffsetDistance = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txbPlanRadius = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txbPlanInsertionPoint = New System.Windows.Forms.TextBox()
        Me.btnPlanInsertionPoint = New System.Windows.Forms.Button()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.chbVertInverse = New System.Windows.Forms.CheckBox()
        Me.chbExporttoExcel = New System.Windows.Forms.CheckBox()
        Me.chbPlusPlan = New System.Windows.Forms.CheckBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.chbWebControl = New System.Windows.Forms.CheckBox()
        Me.cmbPrefixNumbers = New System.Windows.Forms.ComboBox()
        Me.lbl2 = New System.Windows.Forms.Label()
        Me.lbl1 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.chbExcelDatabase = New System.Windows.Forms.CheckBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.chbXCoorAlongVertical = New System.Windows.Forms.CheckBox()
        Me.chbPlanProfile = New System.Windows.Forms.CheckBox()
        Me.cmbOutputDirection = New System.Windows.Forms.ComboBox()
        Me.txbOffsetDistance = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txbInsertionPoint = New System.Windows.Forms.TextBox()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txbPlanLayer = New System.Windows.Forms.TextBox()
        Me.txbVerticalLayer = New System.Windows.Forms.TextBox()
        Me.btnTendonLayer = New System.Windows.Forms.Button()
        Me.btnVerticalIntersectLine = New System.Windows.Forms.Button()
        Me.btnPlanGuideLine = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnVerticalGuideLine = New System.Windows.Forms.Button()
        Me.txbTendonLayer = New System.Windows.Forms.TextBox()
        Me.lblTendonLayers = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.lblLicense = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        Me.gpbElongation.SuspendLayout()
        Me.gpbCurvedAddon.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(442, 778)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 26
        Me.btnCancel.Text = "Cancel"
        Me.ToolTip1.SetToolTip(Me.btnCancel, "Click to Exit")
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(362, 778)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 25
        Me.btnOK.Text = "OK"
        Me.ToolTip1.SetToolTip(Me.btnOK, "Click to Start Publishing Section")
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.chbPlanPlotBoth)
        Me.GroupBox1.Controls.Add(Me.lbl_Not3)
        Me.GroupBox1.Controls.Add(Me.lbl_Not2)
        Me.GroupBox1.Controls.Add(Me.lbl_Not1)
        Me.GroupBox1.Controls.Add(Me.lbl3)
        Me.GroupBox1.Controls.Add(Me.btnCustomProfile)
        Me.GroupBox1.Controls.Add(Me.chbCustomProfile)
        Me.GroupBox1.Controls.Add(Me.chb_Elongation)
        Me.GroupBox1.Controls.Add(Me.gpbElongation)
        Me.GroupBox1.Controls.Add(Me.gpbCurvedAddon)
        Me.GroupBox1.Controls.Add(Me.GroupBox3)
        Me.GroupBox1.Controls.Add(Me.cmbPrefixNumbers)
        Me.GroupBox1.Controls.Add(Me.lbl2)
        Me.GroupBox1.Controls.Add(Me.lbl1)
        Me.GroupBox1.Controls.Add(Me.GroupBox2)
        Me.GroupBox1.Controls.Add(Me.chbPlanProfile)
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
        Me.GroupBox1.Controls.Add(Me.txbTendonLayer)
        Me.GroupBox1.Controls.Add(Me.lblTendonLayers)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(505, 743)
        Me.GroupBox1.TabIndex = 23
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Control Parameters"
        '
        'chbPlanPlotBoth
        '
        Me.chbPlanPlotBoth.AutoSize = True
        Me.chbPlanPlotBoth.Location = New System.Drawing.Point(30, 252)
        Me.chbPlanPlotBoth.Name = "chbPlanPlotBoth"
        Me.chbPlanPlotBoth.Size = New System.Drawing.Size(331, 17)
        Me.chbPlanPlotBoth.TabIndex = 97
        Me.chbPlanPlotBoth.Text = "Select to draw Tendons on opposite side of Plan Guide Line also"
        Me.chbPlanPlotBoth.UseVisualStyleBackColor = True
        '
        'lbl_Not3
        '
        Me.lbl_Not3.AutoSize = True
        Me.lbl_Not3.ForeColor = System.Drawing.Color.Red
        Me.lbl_Not3.Location = New System.Drawing.Point(372, 227)
        Me.lbl_Not3.Name = "lbl_Not3"
        Me.lbl_Not3.Size = New System.Drawing.Size(69, 13)
        Me.lbl_Not3.TabIndex = 80
        Me.lbl_Not3.Text = "Not Selected"
        Me.lbl_Not3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lbl_Not2
        '
        Me.lbl_Not2.AutoSize = True
        Me.lbl_Not2.ForeColor = System.Drawing.Color.Red
        Me.lbl_Not2.Location = New System.Drawing.Point(372, 98)
        Me.lbl_Not2.Name = "lbl_Not2"
        Me.lbl_Not2.Size = New System.Drawing.Size(69, 13)
        Me.lbl_Not2.TabIndex = 79
        Me.lbl_Not2.Text = "Not Selected"
        Me.lbl_Not2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lbl_Not1
        '
        Me.lbl_Not1.AutoSize = True
        Me.lbl_Not1.ForeColor = System.Drawing.Color.Red
        Me.lbl_Not1.Location = New System.Drawing.Point(372, 46)
        Me.lbl_Not1.Name = "lbl_Not1"
        Me.lbl_Not1.Size = New System.Drawing.Size(69, 13)
        Me.lbl_Not1.TabIndex = 78
        Me.lbl_Not1.Text = "Not Selected"
        Me.lbl_Not1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lbl3
        '
        Me.lbl3.AutoSize = True
        Me.lbl3.Location = New System.Drawing.Point(372, 227)
        Me.lbl3.Name = "lbl3"
        Me.lbl3.Size = New System.Drawing.Size(49, 13)
        Me.lbl3.TabIndex = 77
        Me.lbl3.Text = "Selected"
        Me.lbl3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnCustomProfile
        '
        Me.btnCustomProfile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCustomProfile.Location = New System.Drawing.Point(467, 222)
        Me.btnCustomProfile.Name = "btnCustomProfile"
        Me.btnCustomProfile.Size = New System.Drawing.Size(32, 23)
        Me.btnCustomProfile.TabIndex = 76
        Me.btnCustomProfile.Text = "...."
        Me.ToolTip1.SetToolTip(Me.btnCustomProfile, "Select the line, to be used as reference, to calculate the Vertical Coordinate of " &
        "Tendon")
        Me.btnCustomProfile.UseVisualStyleBackColor = True
        '
        'chbCustomProfile
        '
        Me.chbCustomProfile.AutoSize = True
        Me.chbCustomProfile.Checked = True
        Me.chbCustomProfile.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chbCustomProfile.Location = New System.Drawing.Point(12, 226)
        Me.chbCustomProfile.Name = "chbCustomProfile"
        Me.chbCustomProfile.Size = New System.Drawing.Size(330, 17)
        Me.chbCustomProfile.TabIndex = 75
        Me.chbCustomProfile.Text = "Generate Custom Plan-Profile by Selecting Alignment/Guide Line"
        Me.chbCustomProfile.UseVisualStyleBackColor = True
        '
        'chb_Elongation
        '
        Me.chb_Elongation.AutoSize = True
        Me.chb_Elongation.Checked = True
        Me.chb_Elongation.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chb_Elongation.Location = New System.Drawing.Point(12, 275)
        Me.chb_Elongation.Name = "chb_Elongation"
        Me.chb_Elongation.Size = New System.Drawing.Size(383, 17)
        Me.chb_Elongation.TabIndex = 74
        Me.chb_Elongation.Text = "Generate Elongation Details (Spacing of Sections shall be less than 250mm)"
        Me.chb_Elongation.UseVisualStyleBackColor = True
        '
        'gpbElongation
        '
        Me.gpbElongation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gpbElongation.Controls.Add(Me.txbElong_JStress)
        Me.gpbElongation.Controls.Add(Me.Label16)
        Me.gpbElongation.Controls.Add(Me.txbElong_Eps)
        Me.gpbElongation.Controls.Add(Me.Label15)
        Me.gpbElongation.Controls.Add(Me.txbElong_Wobble_Fric)
        Me.gpbElongation.Controls.Add(Me.Label14)
        Me.gpbElongation.Controls.Add(Me.txbElong_Curv_Fric)
        Me.gpbElongation.Controls.Add(Me.Label13)
        Me.gpbElongation.Location = New System.Drawing.Point(6, 414)
        Me.gpbElongation.Name = "gpbElongation"
        Me.gpbElongation.Size = New System.Drawing.Size(493, 124)
        Me.gpbElongation.TabIndex = 73
        Me.gpbElongation.TabStop = False
        Me.gpbElongation.Text = "Tendon Parameters for Elongation Calculations"
        '
        'txbElong_JStress
        '
        Me.txbElong_JStress.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbElong_JStress.Location = New System.Drawing.Point(297, 94)
        Me.txbElong_JStress.Name = "txbElong_JStress"
        Me.txbElong_JStress.Size = New System.Drawing.Size(152, 20)
        Me.txbElong_JStress.TabIndex = 75
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(6, 97)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(120, 13)
        Me.Label16.TabIndex = 74
        Me.Label16.Text = "Jacking Stress, P (MPa)"
        '
        'txbElong_Eps
        '
        Me.txbElong_Eps.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbElong_Eps.Location = New System.Drawing.Point(297, 68)
        Me.txbElong_Eps.Name = "txbElong_Eps"
        Me.txbElong_Eps.Size = New System.Drawing.Size(152, 20)
        Me.txbElong_Eps.TabIndex = 73
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(6, 71)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(256, 13)
        Me.Label15.TabIndex = 72
        Me.Label15.Text = "Modulus of elasticity of Prestressing Steel, Eps (MPa)"
        '
        'txbElong_Wobble_Fric
        '
        Me.txbElong_Wobble_Fric.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbElong_Wobble_Fric.Location = New System.Drawing.Point(297, 42)
        Me.txbElong_Wobble_Fric.Name = "txbElong_Wobble_Fric"
        Me.txbElong_Wobble_Fric.Size = New System.Drawing.Size(152, 20)
        Me.txbElong_Wobble_Fric.TabIndex = 71
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(6, 45)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(154, 13)
        Me.Label14.TabIndex = 70
        Me.Label14.Text = "Wobble Friction Factor, k (1/m)"
        '
        'txbElong_Curv_Fric
        '
        Me.txbElong_Curv_Fric.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbElong_Curv_Fric.Location = New System.Drawing.Point(297, 16)
        Me.txbElong_Curv_Fric.Name = "txbElong_Curv_Fric"
        Me.txbElong_Curv_Fric.Size = New System.Drawing.Size(152, 20)
        Me.txbElong_Curv_Fric.TabIndex = 69
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(6, 19)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(135, 13)
        Me.Label13.TabIndex = 68
        Me.Label13.Text = "Curvature Friction Factor, µ"
        '
        'gpbCurvedAddon
        '
        Me.gpbCurvedAddon.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gpbCurvedAddon.Controls.Add(Me.cmbPlanOutputDirection)
        Me.gpbCurvedAddon.Controls.Add(Me.txbPlanOffsetDistance)
        Me.gpbCurvedAddon.Controls.Add(Me.Label12)
        Me.gpbCurvedAddon.Controls.Add(Me.Label11)
        Me.gpbCurvedAddon.Controls.Add(Me.txbPlanRadius)
        Me.gpbCurvedAddon.Controls.Add(Me.Label3)
        Me.gpbCurvedAddon.Controls.Add(Me.txbPlanInsertionPoint)
        Me.gpbCurvedAddon.Controls.Add(Me.btnPlanInsertionPoint)
        Me.gpbCurvedAddon.Controls.Add(Me.Label10)
        Me.gpbCurvedAddon.Location = New System.Drawing.Point(6, 303)
        Me.gpbCurvedAddon.Name = "gpbCurvedAddon"
        Me.gpbCurvedAddon.Size = New System.Drawing.Size(493, 105)
        Me.gpbCurvedAddon.TabIndex = 72
        Me.gpbCurvedAddon.TabStop = False
        Me.gpbCurvedAddon.Text = "Curved Plan-Profile Details"
        '
        'cmbPlanOutputDirection
        '
        Me.cmbPlanOutputDirection.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbPlanOutputDirection.AutoCompleteCustomSource.AddRange(New String() {"Yes", "No"})
        Me.cmbPlanOutputDirection.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbPlanOutputDirection.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbPlanOutputDirection.DropDownHeight = 50
        Me.cmbPlanOutputDirection.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPlanOutputDirection.FormattingEnabled = True
        Me.cmbPlanOutputDirection.IntegralHeight = False
        Me.cmbPlanOutputDirection.Items.AddRange(New Object() {"X", "Y"})
        Me.cmbPlanOutputDirection.Location = New System.Drawing.Point(455, 42)
        Me.cmbPlanOutputDirection.Name = "cmbPlanOutputDirection"
        Me.cmbPlanOutputDirection.Size = New System.Drawing.Size(32, 21)
        Me.cmbPlanOutputDirection.TabIndex = 96
        Me.ToolTip1.SetToolTip(Me.cmbPlanOutputDirection, "Select the Direction of Offset Distance")
        '
        'txbPlanOffsetDistance
        '
        Me.txbPlanOffsetDistance.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbPlanOffsetDistance.Location = New System.Drawing.Point(297, 42)
        Me.txbPlanOffsetDistance.Name = "txbPlanOffsetDistance"
        Me.txbPlanOffsetDistance.Size = New System.Drawing.Size(152, 20)
        Me.txbPlanOffsetDistance.TabIndex = 95
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(6, 45)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(238, 13)
        Me.Label12.TabIndex = 94
        Me.Label12.Text = "Offset distance and direction between Each Plan"
        '
        'Label11
        '
        Me.Label11.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(6, 84)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(224, 13)
        Me.Label11.TabIndex = 93
        Me.Label11.Text = "- Example : 128.5, 300, 600, 1000.2854 etc..  "
        '
        'txbPlanRadius
        '
        Me.txbPlanRadius.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbPlanRadius.Location = New System.Drawing.Point(297, 68)
        Me.txbPlanRadius.Name = "txbPlanRadius"
        Me.txbPlanRadius.Size = New System.Drawing.Size(152, 20)
        Me.txbPlanRadius.TabIndex = 67
        '
        'Label3
        '
        Me.Label3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 71)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(168, 13)
        Me.Label3.TabIndex = 66
        Me.Label3.Text = "Radii of Plan Curvatures (m) (< 20)"
        '
        'txbPlanInsertionPoint
        '
        Me.txbPlanInsertionPoint.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbPlanInsertionPoint.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txbPlanInsertionPoint.Location = New System.Drawing.Point(297, 16)
        Me.txbPlanInsertionPoint.Name = "txbPlanInsertionPoint"
        Me.txbPlanInsertionPoint.ReadOnly = True
        Me.txbPlanInsertionPoint.Size = New System.Drawing.Size(152, 20)
        Me.txbPlanInsertionPoint.TabIndex = 65
        Me.ToolTip1.SetToolTip(Me.txbPlanInsertionPoint, "Point, from where, plan profiles will be generated")
        '
        'btnPlanInsertionPoint
        '
        Me.btnPlanInsertionPoint.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPlanInsertionPoint.Location = New System.Drawing.Point(455, 14)
        Me.btnPlanInsertionPoint.Name = "btnPlanInsertionPoint"
        Me.btnPlanInsertionPoint.Size = New System.Drawing.Size(32, 23)
        Me.btnPlanInsertionPoint.TabIndex = 64
        Me.btnPlanInsertionPoint.Text = "...."
        Me.ToolTip1.SetToolTip(Me.btnPlanInsertionPoint, "Select the point, from where you want to start generating the Plan Profiles")
        Me.btnPlanInsertionPoint.UseVisualStyleBackColor = True
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(6, 19)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(142, 13)
        Me.Label10.TabIndex = 63
        Me.Label10.Text = "Insertion Point of Plan Profile"
        '
        'GroupBox3
        '
        Me.GroupBox3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox3.Controls.Add(Me.chbVertInverse)
        Me.GroupBox3.Controls.Add(Me.chbExporttoExcel)
        Me.GroupBox3.Controls.Add(Me.chbPlusPlan)
        Me.GroupBox3.Controls.Add(Me.Label9)
        Me.GroupBox3.Controls.Add(Me.chbWebControl)
        Me.GroupBox3.Location = New System.Drawing.Point(6, 634)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(493, 101)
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
        Me.lbl2.Location = New System.Drawing.Point(372, 98)
        Me.lbl2.Name = "lbl2"
        Me.lbl2.Size = New System.Drawing.Size(49, 13)
        Me.lbl2.TabIndex = 65
        Me.lbl2.Text = "Selected"
        Me.lbl2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lbl1
        '
        Me.lbl1.AutoSize = True
        Me.lbl1.Location = New System.Drawing.Point(372, 46)
        Me.lbl1.Name = "lbl1"
        Me.lbl1.Size = New System.Drawing.Size(49, 13)
        Me.lbl1.TabIndex = 64
        Me.lbl1.Text = "Selected"
        Me.lbl1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.chbExcelDatabase)
        Me.GroupBox2.Controls.Add(Me.Label8)
        Me.GroupBox2.Controls.Add(Me.chbXCoorAlongVertical)
        Me.GroupBox2.Location = New System.Drawing.Point(6, 544)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(493, 86)
        Me.GroupBox2.TabIndex = 26
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Input Control"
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
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(22, 62)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(251, 13)
        Me.Label8.TabIndex = 51
        Me.Label8.Text = "... Unselect to calculate along the vertical guide line"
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
        'chbPlanProfile
        '
        Me.chbPlanProfile.AutoSize = True
        Me.chbPlanProfile.Checked = True
        Me.chbPlanProfile.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chbPlanProfile.Location = New System.Drawing.Point(12, 202)
        Me.chbPlanProfile.Name = "chbPlanProfile"
        Me.chbPlanProfile.Size = New System.Drawing.Size(171, 17)
        Me.chbPlanProfile.TabIndex = 52
        Me.chbPlanProfile.Text = "Generate Curved Plan-Profiles "
        Me.chbPlanProfile.UseVisualStyleBackColor = True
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
        Me.cmbOutputDirection.Location = New System.Drawing.Point(467, 173)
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
        Me.txbOffsetDistance.Size = New System.Drawing.Size(162, 20)
        Me.txbOffsetDistance.TabIndex = 62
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
        Me.txbInsertionPoint.Size = New System.Drawing.Size(162, 20)
        Me.txbInsertionPoint.TabIndex = 60
        Me.ToolTip1.SetToolTip(Me.txbInsertionPoint, "Point, from where, output sections will be generated in Sequence")
        '
        'Button6
        '
        Me.Button6.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button6.Location = New System.Drawing.Point(467, 145)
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
        Me.txbPlanLayer.Size = New System.Drawing.Size(162, 20)
        Me.txbPlanLayer.TabIndex = 57
        Me.ToolTip1.SetToolTip(Me.txbPlanLayer, "Name of the layer containing Lines, which will be used to cut the sections along " &
        "the Plan Profile")
        '
        'txbVerticalLayer
        '
        Me.txbVerticalLayer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbVerticalLayer.Location = New System.Drawing.Point(300, 69)
        Me.txbVerticalLayer.Name = "txbVerticalLayer"
        Me.txbVerticalLayer.ReadOnly = True
        Me.txbVerticalLayer.Size = New System.Drawing.Size(162, 20)
        Me.txbVerticalLayer.TabIndex = 56
        Me.ToolTip1.SetToolTip(Me.txbVerticalLayer, "Name of the layer containing Lines, which will be used to cut the sections along " &
        "the Vertical Profile")
        '
        'btnTendonLayer
        '
        Me.btnTendonLayer.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnTendonLayer.Location = New System.Drawing.Point(467, 15)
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
        Me.btnVerticalIntersectLine.Location = New System.Drawing.Point(467, 67)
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
        Me.btnPlanGuideLine.Location = New System.Drawing.Point(467, 93)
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
        Me.Button2.Location = New System.Drawing.Point(467, 119)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(32, 23)
        Me.Button2.TabIndex = 52
        Me.Button2.Text = "...."
        Me.ToolTip1.SetToolTip(Me.Button2, "Select any line, to select the layer containing Lines, which will be used to cut " &
        "the sections along the Plan Profile")
        Me.Button2.UseVisualStyleBackColor = True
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
        'btnVerticalGuideLine
        '
        Me.btnVerticalGuideLine.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnVerticalGuideLine.Location = New System.Drawing.Point(467, 41)
        Me.btnVerticalGuideLine.Name = "btnVerticalGuideLine"
        Me.btnVerticalGuideLine.Size = New System.Drawing.Size(32, 23)
        Me.btnVerticalGuideLine.TabIndex = 43
        Me.btnVerticalGuideLine.Text = "...."
        Me.ToolTip1.SetToolTip(Me.btnVerticalGuideLine, "Select the line, to be used as reference, to calculate the Vertical Coordinate of" &
        " Tendon")
        Me.btnVerticalGuideLine.UseVisualStyleBackColor = True
        '
        'txbTendonLayer
        '
        Me.txbTendonLayer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbTendonLayer.Location = New System.Drawing.Point(300, 17)
        Me.txbTendonLayer.Name = "txbTendonLayer"
        Me.txbTendonLayer.ReadOnly = True
        Me.txbTendonLayer.Size = New System.Drawing.Size(162, 20)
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
        'Button3
        '
        Me.Button3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Button3.Location = New System.Drawing.Point(12, 778)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(125, 25)
        Me.Button3.TabIndex = 29
        Me.Button3.Text = "Last used Parameters"
        Me.ToolTip1.SetToolTip(Me.Button3, "Click to fill up all parameters with the last used parameters")
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Button1.Location = New System.Drawing.Point(143, 778)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(125, 25)
        Me.Button1.TabIndex = 30
        Me.Button1.Text = "Publish Settings"
        Me.ToolTip1.SetToolTip(Me.Button1, "Click to view or modify Publish Settings")
        Me.Button1.UseVisualStyleBackColor = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'lblLicense
        '
        Me.lblLicense.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblLicense.AutoSize = True
        Me.lblLicense.Location = New System.Drawing.Point(21, 758)
        Me.lblLicense.Name = "lblLicense"
        Me.lblLicense.Size = New System.Drawing.Size(111, 13)
        Me.lblLicense.TabIndex = 52
        Me.lblLicense.Text = "- License valid for ......"
        '
        'PT_Works
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(529, 813)
        Me.Controls.Add(Me.lblLicense)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(534, 658)
        Me.Name = "PT_Works"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Tendon Works"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.gpbElongation.ResumeLayout(False)
        Me.gpbElongation.PerformLayout()
        Me.gpbCurvedAddon.ResumeLayout(False)
        Me.gpbCurvedAddon.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
