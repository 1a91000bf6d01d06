<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Tendon_Settings_Modify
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
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.txbTendonTag_Rotation = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.txbTendonTag_Height = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.txbBlockLayer = New System.Windows.Forms.TextBox()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txbTendonTag_offset_Y = New System.Windows.Forms.TextBox()
        Me.txbTendonTag_offset_X = New System.Windows.Forms.TextBox()
        Me.txbSectionTag_Height = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txbSectionTag_offset_Y = New System.Windows.Forms.TextBox()
        Me.txbBlockPath = New System.Windows.Forms.TextBox()
        Me.txbSectionTextLayer = New System.Windows.Forms.TextBox()
        Me.btnPlanGuideLine = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txbSectionTag_offset_X = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txbTable_Cell_Y = New System.Windows.Forms.TextBox()
        Me.txbTable_Cell_X = New System.Windows.Forms.TextBox()
        Me.txbTable_textheight = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txbTable_offset_Y = New System.Windows.Forms.TextBox()
        Me.txbTable_LineLayer = New System.Windows.Forms.TextBox()
        Me.txbTable_textlayer = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.txbTable_offset_X = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(541, 494)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(4)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(100, 28)
        Me.btnCancel.TabIndex = 30
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(435, 494)
        Me.btnOK.Margin = New System.Windows.Forms.Padding(4)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(100, 28)
        Me.btnOK.TabIndex = 29
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.txbTendonTag_Rotation)
        Me.GroupBox1.Controls.Add(Me.Label21)
        Me.GroupBox1.Controls.Add(Me.txbTendonTag_Height)
        Me.GroupBox1.Controls.Add(Me.Label20)
        Me.GroupBox1.Controls.Add(Me.txbBlockLayer)
        Me.GroupBox1.Controls.Add(Me.Button4)
        Me.GroupBox1.Controls.Add(Me.Label19)
        Me.GroupBox1.Controls.Add(Me.Label10)
        Me.GroupBox1.Controls.Add(Me.Label11)
        Me.GroupBox1.Controls.Add(Me.txbTendonTag_offset_Y)
        Me.GroupBox1.Controls.Add(Me.txbTendonTag_offset_X)
        Me.GroupBox1.Controls.Add(Me.txbSectionTag_Height)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.txbSectionTag_offset_Y)
        Me.GroupBox1.Controls.Add(Me.txbBlockPath)
        Me.GroupBox1.Controls.Add(Me.txbSectionTextLayer)
        Me.GroupBox1.Controls.Add(Me.btnPlanGuideLine)
        Me.GroupBox1.Controls.Add(Me.Button2)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.txbSectionTag_offset_X)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Location = New System.Drawing.Point(16, 15)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox1.Size = New System.Drawing.Size(625, 278)
        Me.GroupBox1.TabIndex = 27
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Section Settings"
        '
        'txbTendonTag_Rotation
        '
        Me.txbTendonTag_Rotation.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbTendonTag_Rotation.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txbTendonTag_Rotation.Location = New System.Drawing.Point(375, 149)
        Me.txbTendonTag_Rotation.Margin = New System.Windows.Forms.Padding(4)
        Me.txbTendonTag_Rotation.Name = "txbTendonTag_Rotation"
        Me.txbTendonTag_Rotation.Size = New System.Drawing.Size(96, 22)
        Me.txbTendonTag_Rotation.TabIndex = 80
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(12, 153)
        Me.Label21.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(221, 16)
        Me.Label21.TabIndex = 79
        Me.Label21.Text = "Tendon Tag Text Rotation (Degree)"
        '
        'txbTendonTag_Height
        '
        Me.txbTendonTag_Height.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbTendonTag_Height.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txbTendonTag_Height.Location = New System.Drawing.Point(375, 117)
        Me.txbTendonTag_Height.Margin = New System.Windows.Forms.Padding(4)
        Me.txbTendonTag_Height.Name = "txbTendonTag_Height"
        Me.txbTendonTag_Height.Size = New System.Drawing.Size(96, 22)
        Me.txbTendonTag_Height.TabIndex = 78
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(12, 121)
        Me.Label20.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(153, 16)
        Me.Label20.TabIndex = 77
        Me.Label20.Text = "Tendon Tag Text Height"
        '
        'txbBlockLayer
        '
        Me.txbBlockLayer.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbBlockLayer.Location = New System.Drawing.Point(375, 245)
        Me.txbBlockLayer.Margin = New System.Windows.Forms.Padding(4)
        Me.txbBlockLayer.Name = "txbBlockLayer"
        Me.txbBlockLayer.ReadOnly = True
        Me.txbBlockLayer.Size = New System.Drawing.Size(192, 22)
        Me.txbBlockLayer.TabIndex = 76
        '
        'Button4
        '
        Me.Button4.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button4.Location = New System.Drawing.Point(575, 242)
        Me.Button4.Margin = New System.Windows.Forms.Padding(4)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(43, 28)
        Me.Button4.TabIndex = 75
        Me.Button4.Text = "...."
        Me.ToolTip1.SetToolTip(Me.Button4, "Select any entity to select its layer")
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(12, 249)
        Me.Label19.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(206, 16)
        Me.Label19.TabIndex = 74
        Me.Label19.Text = "Layer of Section Reference Block"
        '
        'Label10
        '
        Me.Label10.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(493, 89)
        Me.Label10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(16, 16)
        Me.Label10.TabIndex = 73
        Me.Label10.Text = "Y"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label11
        '
        Me.Label11.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(348, 89)
        Me.Label11.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(15, 16)
        Me.Label11.TabIndex = 72
        Me.Label11.Text = "X"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txbTendonTag_offset_Y
        '
        Me.txbTendonTag_offset_Y.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbTendonTag_offset_Y.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txbTendonTag_offset_Y.Location = New System.Drawing.Point(520, 85)
        Me.txbTendonTag_offset_Y.Margin = New System.Windows.Forms.Padding(4)
        Me.txbTendonTag_offset_Y.Name = "txbTendonTag_offset_Y"
        Me.txbTendonTag_offset_Y.Size = New System.Drawing.Size(96, 22)
        Me.txbTendonTag_offset_Y.TabIndex = 71
        '
        'txbTendonTag_offset_X
        '
        Me.txbTendonTag_offset_X.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbTendonTag_offset_X.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txbTendonTag_offset_X.Location = New System.Drawing.Point(375, 85)
        Me.txbTendonTag_offset_X.Margin = New System.Windows.Forms.Padding(4)
        Me.txbTendonTag_offset_X.Name = "txbTendonTag_offset_X"
        Me.txbTendonTag_offset_X.Size = New System.Drawing.Size(96, 22)
        Me.txbTendonTag_offset_X.TabIndex = 70
        '
        'txbSectionTag_Height
        '
        Me.txbSectionTag_Height.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbSectionTag_Height.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txbSectionTag_Height.Location = New System.Drawing.Point(375, 53)
        Me.txbSectionTag_Height.Margin = New System.Windows.Forms.Padding(4)
        Me.txbSectionTag_Height.Name = "txbSectionTag_Height"
        Me.txbSectionTag_Height.Size = New System.Drawing.Size(96, 22)
        Me.txbSectionTag_Height.TabIndex = 69
        '
        'Label9
        '
        Me.Label9.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(493, 25)
        Me.Label9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(16, 16)
        Me.Label9.TabIndex = 68
        Me.Label9.Text = "Y"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label8
        '
        Me.Label8.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(348, 25)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(15, 16)
        Me.Label8.TabIndex = 67
        Me.Label8.Text = "X"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txbSectionTag_offset_Y
        '
        Me.txbSectionTag_offset_Y.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbSectionTag_offset_Y.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txbSectionTag_offset_Y.Location = New System.Drawing.Point(520, 21)
        Me.txbSectionTag_offset_Y.Margin = New System.Windows.Forms.Padding(4)
        Me.txbSectionTag_offset_Y.Name = "txbSectionTag_offset_Y"
        Me.txbSectionTag_offset_Y.Size = New System.Drawing.Size(96, 22)
        Me.txbSectionTag_offset_Y.TabIndex = 66
        '
        'txbBlockPath
        '
        Me.txbBlockPath.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbBlockPath.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txbBlockPath.Location = New System.Drawing.Point(375, 213)
        Me.txbBlockPath.Margin = New System.Windows.Forms.Padding(4)
        Me.txbBlockPath.Name = "txbBlockPath"
        Me.txbBlockPath.ReadOnly = True
        Me.txbBlockPath.Size = New System.Drawing.Size(192, 22)
        Me.txbBlockPath.TabIndex = 60
        '
        'txbSectionTextLayer
        '
        Me.txbSectionTextLayer.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbSectionTextLayer.Location = New System.Drawing.Point(375, 181)
        Me.txbSectionTextLayer.Margin = New System.Windows.Forms.Padding(4)
        Me.txbSectionTextLayer.Name = "txbSectionTextLayer"
        Me.txbSectionTextLayer.ReadOnly = True
        Me.txbSectionTextLayer.Size = New System.Drawing.Size(192, 22)
        Me.txbSectionTextLayer.TabIndex = 57
        '
        'btnPlanGuideLine
        '
        Me.btnPlanGuideLine.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPlanGuideLine.Location = New System.Drawing.Point(575, 178)
        Me.btnPlanGuideLine.Margin = New System.Windows.Forms.Padding(4)
        Me.btnPlanGuideLine.Name = "btnPlanGuideLine"
        Me.btnPlanGuideLine.Size = New System.Drawing.Size(43, 28)
        Me.btnPlanGuideLine.TabIndex = 53
        Me.btnPlanGuideLine.Text = "...."
        Me.ToolTip1.SetToolTip(Me.btnPlanGuideLine, "Select any entity to select its layer")
        Me.btnPlanGuideLine.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button2.Location = New System.Drawing.Point(575, 210)
        Me.Button2.Margin = New System.Windows.Forms.Padding(4)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(43, 28)
        Me.Button2.TabIndex = 52
        Me.Button2.Text = "...."
        Me.ToolTip1.SetToolTip(Me.Button2, "Select the Section reference block to be inserted at Section Insertion Point")
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 185)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(108, 16)
        Me.Label5.TabIndex = 51
        Me.Label5.Text = "Layer of all Texts"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 217)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(199, 16)
        Me.Label4.TabIndex = 50
        Me.Label4.Text = "Path of Section Reference Block"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 89)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(248, 16)
        Me.Label2.TabIndex = 49
        Me.Label2.Text = "Tendon Tag Offset w.r.t Tendon Location"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 57)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(151, 16)
        Me.Label1.TabIndex = 48
        Me.Label1.Text = "Section Tag Text Height"
        '
        'txbSectionTag_offset_X
        '
        Me.txbSectionTag_offset_X.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbSectionTag_offset_X.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txbSectionTag_offset_X.Location = New System.Drawing.Point(375, 21)
        Me.txbSectionTag_offset_X.Margin = New System.Windows.Forms.Padding(4)
        Me.txbSectionTag_offset_X.Name = "txbSectionTag_offset_X"
        Me.txbSectionTag_offset_X.Size = New System.Drawing.Size(96, 22)
        Me.txbSectionTag_offset_X.TabIndex = 2
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 25)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(276, 16)
        Me.Label3.TabIndex = 2
        Me.Label3.Tag = ""
        Me.Label3.Text = "Section Tag Offset w.r.t Section Insertion Point"
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.Label7)
        Me.GroupBox2.Controls.Add(Me.txbTable_Cell_Y)
        Me.GroupBox2.Controls.Add(Me.txbTable_Cell_X)
        Me.GroupBox2.Controls.Add(Me.txbTable_textheight)
        Me.GroupBox2.Controls.Add(Me.Label12)
        Me.GroupBox2.Controls.Add(Me.Label13)
        Me.GroupBox2.Controls.Add(Me.txbTable_offset_Y)
        Me.GroupBox2.Controls.Add(Me.txbTable_LineLayer)
        Me.GroupBox2.Controls.Add(Me.txbTable_textlayer)
        Me.GroupBox2.Controls.Add(Me.Button1)
        Me.GroupBox2.Controls.Add(Me.Button3)
        Me.GroupBox2.Controls.Add(Me.Label14)
        Me.GroupBox2.Controls.Add(Me.Label15)
        Me.GroupBox2.Controls.Add(Me.Label16)
        Me.GroupBox2.Controls.Add(Me.Label17)
        Me.GroupBox2.Controls.Add(Me.txbTable_offset_X)
        Me.GroupBox2.Controls.Add(Me.Label18)
        Me.GroupBox2.Location = New System.Drawing.Point(16, 302)
        Me.GroupBox2.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox2.Size = New System.Drawing.Size(625, 182)
        Me.GroupBox2.TabIndex = 74
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Coordinate Table"
        '
        'Label6
        '
        Me.Label6.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(493, 89)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(16, 16)
        Me.Label6.TabIndex = 73
        Me.Label6.Text = "Y"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label7
        '
        Me.Label7.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(348, 89)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(15, 16)
        Me.Label7.TabIndex = 72
        Me.Label7.Text = "X"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txbTable_Cell_Y
        '
        Me.txbTable_Cell_Y.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbTable_Cell_Y.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txbTable_Cell_Y.Location = New System.Drawing.Point(520, 85)
        Me.txbTable_Cell_Y.Margin = New System.Windows.Forms.Padding(4)
        Me.txbTable_Cell_Y.Name = "txbTable_Cell_Y"
        Me.txbTable_Cell_Y.Size = New System.Drawing.Size(96, 22)
        Me.txbTable_Cell_Y.TabIndex = 71
        '
        'txbTable_Cell_X
        '
        Me.txbTable_Cell_X.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbTable_Cell_X.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txbTable_Cell_X.Location = New System.Drawing.Point(375, 85)
        Me.txbTable_Cell_X.Margin = New System.Windows.Forms.Padding(4)
        Me.txbTable_Cell_X.Name = "txbTable_Cell_X"
        Me.txbTable_Cell_X.Size = New System.Drawing.Size(96, 22)
        Me.txbTable_Cell_X.TabIndex = 70
        '
        'txbTable_textheight
        '
        Me.txbTable_textheight.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbTable_textheight.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txbTable_textheight.Location = New System.Drawing.Point(375, 53)
        Me.txbTable_textheight.Margin = New System.Windows.Forms.Padding(4)
        Me.txbTable_textheight.Name = "txbTable_textheight"
        Me.txbTable_textheight.Size = New System.Drawing.Size(96, 22)
        Me.txbTable_textheight.TabIndex = 69
        '
        'Label12
        '
        Me.Label12.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(493, 25)
        Me.Label12.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(16, 16)
        Me.Label12.TabIndex = 68
        Me.Label12.Text = "Y"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label13
        '
        Me.Label13.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(348, 25)
        Me.Label13.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(15, 16)
        Me.Label13.TabIndex = 67
        Me.Label13.Text = "X"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txbTable_offset_Y
        '
        Me.txbTable_offset_Y.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbTable_offset_Y.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txbTable_offset_Y.Location = New System.Drawing.Point(520, 21)
        Me.txbTable_offset_Y.Margin = New System.Windows.Forms.Padding(4)
        Me.txbTable_offset_Y.Name = "txbTable_offset_Y"
        Me.txbTable_offset_Y.Size = New System.Drawing.Size(96, 22)
        Me.txbTable_offset_Y.TabIndex = 66
        '
        'txbTable_LineLayer
        '
        Me.txbTable_LineLayer.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbTable_LineLayer.Location = New System.Drawing.Point(375, 149)
        Me.txbTable_LineLayer.Margin = New System.Windows.Forms.Padding(4)
        Me.txbTable_LineLayer.Name = "txbTable_LineLayer"
        Me.txbTable_LineLayer.ReadOnly = True
        Me.txbTable_LineLayer.Size = New System.Drawing.Size(192, 22)
        Me.txbTable_LineLayer.TabIndex = 60
        '
        'txbTable_textlayer
        '
        Me.txbTable_textlayer.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbTable_textlayer.Location = New System.Drawing.Point(375, 117)
        Me.txbTable_textlayer.Margin = New System.Windows.Forms.Padding(4)
        Me.txbTable_textlayer.Name = "txbTable_textlayer"
        Me.txbTable_textlayer.ReadOnly = True
        Me.txbTable_textlayer.Size = New System.Drawing.Size(192, 22)
        Me.txbTable_textlayer.TabIndex = 57
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button1.Location = New System.Drawing.Point(575, 114)
        Me.Button1.Margin = New System.Windows.Forms.Padding(4)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(43, 28)
        Me.Button1.TabIndex = 53
        Me.Button1.Text = "...."
        Me.ToolTip1.SetToolTip(Me.Button1, "Select any entity to select its layer")
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button3
        '
        Me.Button3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button3.Location = New System.Drawing.Point(575, 146)
        Me.Button3.Margin = New System.Windows.Forms.Padding(4)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(43, 28)
        Me.Button3.TabIndex = 52
        Me.Button3.Text = "...."
        Me.ToolTip1.SetToolTip(Me.Button3, "Select any entity to select its layer")
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(12, 121)
        Me.Label14.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(123, 16)
        Me.Label14.TabIndex = 51
        Me.Label14.Text = "Layer of Table Text"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(12, 153)
        Me.Label15.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(129, 16)
        Me.Label15.TabIndex = 50
        Me.Label15.Text = "Layer of Table Lines"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(12, 89)
        Me.Label16.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(104, 16)
        Me.Label16.TabIndex = 49
        Me.Label16.Text = "Cell Dimensions"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(12, 57)
        Me.Label17.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(75, 16)
        Me.Label17.TabIndex = 48
        Me.Label17.Text = "Text Height"
        '
        'txbTable_offset_X
        '
        Me.txbTable_offset_X.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbTable_offset_X.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txbTable_offset_X.Location = New System.Drawing.Point(375, 21)
        Me.txbTable_offset_X.Margin = New System.Windows.Forms.Padding(4)
        Me.txbTable_offset_X.Name = "txbTable_offset_X"
        Me.txbTable_offset_X.Size = New System.Drawing.Size(96, 22)
        Me.txbTable_offset_X.TabIndex = 2
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(12, 25)
        Me.Label18.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(200, 16)
        Me.Label18.TabIndex = 2
        Me.Label18.Tag = ""
        Me.Label18.Text = "Offset w.r.t Section Insertion Point"
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'Tendon_Settings_Modify
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(657, 537)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Tendon_Settings_Modify"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Publish Settings"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents txbBlockPath As System.Windows.Forms.TextBox
    Friend WithEvents txbSectionTextLayer As System.Windows.Forms.TextBox
    Friend WithEvents btnPlanGuideLine As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txbSectionTag_offset_X As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txbBlockLayer As System.Windows.Forms.TextBox
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txbTendonTag_offset_Y As System.Windows.Forms.TextBox
    Friend WithEvents txbTendonTag_offset_X As System.Windows.Forms.TextBox
    Friend WithEvents txbSectionTag_Height As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txbSectionTag_offset_Y As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txbTable_Cell_Y As System.Windows.Forms.TextBox
    Friend WithEvents txbTable_Cell_X As System.Windows.Forms.TextBox
    Friend WithEvents txbTable_textheight As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txbTable_offset_Y As System.Windows.Forms.TextBox
    Friend WithEvents txbTable_LineLayer As System.Windows.Forms.TextBox
    Friend WithEvents txbTable_textlayer As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents txbTable_offset_X As System.Windows.Forms.TextBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents txbTendonTag_Height As System.Windows.Forms.TextBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents txbTendonTag_Rotation As System.Windows.Forms.TextBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
End Class
