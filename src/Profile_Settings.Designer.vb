<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Profile_Settings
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
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Button4 = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.cmbPrecisionX = New System.Windows.Forms.ComboBox()
        Me.cmbPrecisionY1 = New System.Windows.Forms.ComboBox()
        Me.cmbPrecisionY2 = New System.Windows.Forms.ComboBox()
        Me.cmbPrecisionY3 = New System.Windows.Forms.ComboBox()
        Me.cmbPrecisionA1 = New System.Windows.Forms.ComboBox()
        Me.cmbPrecisionA2 = New System.Windows.Forms.ComboBox()
        Me.txbOffsetX = New System.Windows.Forms.TextBox()
        Me.txbOffsetY1 = New System.Windows.Forms.TextBox()
        Me.txbOffsetY2 = New System.Windows.Forms.TextBox()
        Me.txbOffsetY3 = New System.Windows.Forms.TextBox()
        Me.txbOffsetA2 = New System.Windows.Forms.TextBox()
        Me.txbOffsetA1 = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cmbJustifyHori = New System.Windows.Forms.ComboBox()
        Me.cmbJustifyVert = New System.Windows.Forms.ComboBox()
        Me.txbTextLayer = New System.Windows.Forms.TextBox()
        Me.txbRotation = New System.Windows.Forms.TextBox()
        Me.txbTextHeight = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(468, 434)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(100, 28)
        Me.btnCancel.TabIndex = 77
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'Button4
        '
        Me.Button4.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button4.Location = New System.Drawing.Point(501, 46)
        Me.Button4.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(43, 28)
        Me.Button4.TabIndex = 123
        Me.Button4.Text = "...."
        Me.ToolTip1.SetToolTip(Me.Button4, "Select any Text, to read its Settings" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))
        Me.Button4.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(361, 434)
        Me.btnOK.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(100, 28)
        Me.btnOK.TabIndex = 76
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 84)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(23, 16)
        Me.Label1.TabIndex = 115
        Me.Label1.Text = "Y1"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(8, 148)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(23, 16)
        Me.Label2.TabIndex = 120
        Me.Label2.Text = "Y3"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(8, 116)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(23, 16)
        Me.Label4.TabIndex = 121
        Me.Label4.Text = "Y2"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(8, 52)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(84, 16)
        Me.Label8.TabIndex = 124
        Me.Label8.Text = "Chainage (X)"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(8, 180)
        Me.Label9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(23, 16)
        Me.Label9.TabIndex = 127
        Me.Label9.Tag = ""
        Me.Label9.Text = "A1"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(8, 212)
        Me.Label10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(23, 16)
        Me.Label10.TabIndex = 130
        Me.Label10.Tag = ""
        Me.Label10.Text = "A2"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(153, 20)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(46, 16)
        Me.Label6.TabIndex = 134
        Me.Label6.Text = "Offset*"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(245, 20)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(63, 16)
        Me.Label7.TabIndex = 135
        Me.Label7.Text = "Precision"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.cmbPrecisionX)
        Me.GroupBox2.Controls.Add(Me.cmbPrecisionY1)
        Me.GroupBox2.Controls.Add(Me.cmbPrecisionY2)
        Me.GroupBox2.Controls.Add(Me.cmbPrecisionY3)
        Me.GroupBox2.Controls.Add(Me.cmbPrecisionA1)
        Me.GroupBox2.Controls.Add(Me.cmbPrecisionA2)
        Me.GroupBox2.Controls.Add(Me.txbOffsetX)
        Me.GroupBox2.Controls.Add(Me.txbOffsetY1)
        Me.GroupBox2.Controls.Add(Me.txbOffsetY2)
        Me.GroupBox2.Controls.Add(Me.txbOffsetY3)
        Me.GroupBox2.Controls.Add(Me.txbOffsetA2)
        Me.GroupBox2.Controls.Add(Me.txbOffsetA1)
        Me.GroupBox2.Controls.Add(Me.Label7)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.Label10)
        Me.GroupBox2.Controls.Add(Me.Label9)
        Me.GroupBox2.Controls.Add(Me.Label8)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Location = New System.Drawing.Point(16, 15)
        Me.GroupBox2.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox2.Size = New System.Drawing.Size(552, 251)
        Me.GroupBox2.TabIndex = 114
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Settings"
        '
        'cmbPrecisionX
        '
        Me.cmbPrecisionX.AutoCompleteCustomSource.AddRange(New String() {"Yes", "No"})
        Me.cmbPrecisionX.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbPrecisionX.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbPrecisionX.DropDownHeight = 50
        Me.cmbPrecisionX.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPrecisionX.FormattingEnabled = True
        Me.cmbPrecisionX.IntegralHeight = False
        Me.cmbPrecisionX.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "10"})
        Me.cmbPrecisionX.Location = New System.Drawing.Point(249, 48)
        Me.cmbPrecisionX.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cmbPrecisionX.Name = "cmbPrecisionX"
        Me.cmbPrecisionX.Size = New System.Drawing.Size(56, 24)
        Me.cmbPrecisionX.TabIndex = 189
        '
        'cmbPrecisionY1
        '
        Me.cmbPrecisionY1.AutoCompleteCustomSource.AddRange(New String() {"Yes", "No"})
        Me.cmbPrecisionY1.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbPrecisionY1.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbPrecisionY1.DropDownHeight = 50
        Me.cmbPrecisionY1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPrecisionY1.FormattingEnabled = True
        Me.cmbPrecisionY1.IntegralHeight = False
        Me.cmbPrecisionY1.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "10"})
        Me.cmbPrecisionY1.Location = New System.Drawing.Point(249, 80)
        Me.cmbPrecisionY1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cmbPrecisionY1.Name = "cmbPrecisionY1"
        Me.cmbPrecisionY1.Size = New System.Drawing.Size(56, 24)
        Me.cmbPrecisionY1.TabIndex = 188
        '
        'cmbPrecisionY2
        '
        Me.cmbPrecisionY2.AutoCompleteCustomSource.AddRange(New String() {"Yes", "No"})
        Me.cmbPrecisionY2.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbPrecisionY2.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbPrecisionY2.DropDownHeight = 50
        Me.cmbPrecisionY2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPrecisionY2.FormattingEnabled = True
        Me.cmbPrecisionY2.IntegralHeight = False
        Me.cmbPrecisionY2.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "10"})
        Me.cmbPrecisionY2.Location = New System.Drawing.Point(249, 112)
        Me.cmbPrecisionY2.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cmbPrecisionY2.Name = "cmbPrecisionY2"
        Me.cmbPrecisionY2.Size = New System.Drawing.Size(56, 24)
        Me.cmbPrecisionY2.TabIndex = 187
        '
        'cmbPrecisionY3
        '
        Me.cmbPrecisionY3.AutoCompleteCustomSource.AddRange(New String() {"Yes", "No"})
        Me.cmbPrecisionY3.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbPrecisionY3.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbPrecisionY3.DropDownHeight = 50
        Me.cmbPrecisionY3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPrecisionY3.FormattingEnabled = True
        Me.cmbPrecisionY3.IntegralHeight = False
        Me.cmbPrecisionY3.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "10"})
        Me.cmbPrecisionY3.Location = New System.Drawing.Point(249, 144)
        Me.cmbPrecisionY3.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cmbPrecisionY3.Name = "cmbPrecisionY3"
        Me.cmbPrecisionY3.Size = New System.Drawing.Size(56, 24)
        Me.cmbPrecisionY3.TabIndex = 186
        '
        'cmbPrecisionA1
        '
        Me.cmbPrecisionA1.AutoCompleteCustomSource.AddRange(New String() {"Yes", "No"})
        Me.cmbPrecisionA1.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbPrecisionA1.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbPrecisionA1.DropDownHeight = 50
        Me.cmbPrecisionA1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPrecisionA1.FormattingEnabled = True
        Me.cmbPrecisionA1.IntegralHeight = False
        Me.cmbPrecisionA1.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "10"})
        Me.cmbPrecisionA1.Location = New System.Drawing.Point(249, 176)
        Me.cmbPrecisionA1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cmbPrecisionA1.Name = "cmbPrecisionA1"
        Me.cmbPrecisionA1.Size = New System.Drawing.Size(56, 24)
        Me.cmbPrecisionA1.TabIndex = 185
        '
        'cmbPrecisionA2
        '
        Me.cmbPrecisionA2.AutoCompleteCustomSource.AddRange(New String() {"Yes", "No"})
        Me.cmbPrecisionA2.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbPrecisionA2.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbPrecisionA2.DropDownHeight = 50
        Me.cmbPrecisionA2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPrecisionA2.FormattingEnabled = True
        Me.cmbPrecisionA2.IntegralHeight = False
        Me.cmbPrecisionA2.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "10"})
        Me.cmbPrecisionA2.Location = New System.Drawing.Point(249, 208)
        Me.cmbPrecisionA2.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cmbPrecisionA2.Name = "cmbPrecisionA2"
        Me.cmbPrecisionA2.Size = New System.Drawing.Size(56, 24)
        Me.cmbPrecisionA2.TabIndex = 184
        '
        'txbOffsetX
        '
        Me.txbOffsetX.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txbOffsetX.Location = New System.Drawing.Point(123, 48)
        Me.txbOffsetX.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txbOffsetX.Name = "txbOffsetX"
        Me.txbOffsetX.Size = New System.Drawing.Size(107, 22)
        Me.txbOffsetX.TabIndex = 154
        '
        'txbOffsetY1
        '
        Me.txbOffsetY1.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txbOffsetY1.Location = New System.Drawing.Point(123, 80)
        Me.txbOffsetY1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txbOffsetY1.Name = "txbOffsetY1"
        Me.txbOffsetY1.Size = New System.Drawing.Size(107, 22)
        Me.txbOffsetY1.TabIndex = 153
        '
        'txbOffsetY2
        '
        Me.txbOffsetY2.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txbOffsetY2.Location = New System.Drawing.Point(123, 112)
        Me.txbOffsetY2.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txbOffsetY2.Name = "txbOffsetY2"
        Me.txbOffsetY2.Size = New System.Drawing.Size(107, 22)
        Me.txbOffsetY2.TabIndex = 152
        '
        'txbOffsetY3
        '
        Me.txbOffsetY3.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txbOffsetY3.Location = New System.Drawing.Point(123, 144)
        Me.txbOffsetY3.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txbOffsetY3.Name = "txbOffsetY3"
        Me.txbOffsetY3.Size = New System.Drawing.Size(107, 22)
        Me.txbOffsetY3.TabIndex = 151
        '
        'txbOffsetA2
        '
        Me.txbOffsetA2.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txbOffsetA2.Location = New System.Drawing.Point(123, 208)
        Me.txbOffsetA2.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txbOffsetA2.Name = "txbOffsetA2"
        Me.txbOffsetA2.Size = New System.Drawing.Size(107, 22)
        Me.txbOffsetA2.TabIndex = 150
        '
        'txbOffsetA1
        '
        Me.txbOffsetA1.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txbOffsetA1.Location = New System.Drawing.Point(123, 176)
        Me.txbOffsetA1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txbOffsetA1.Name = "txbOffsetA1"
        Me.txbOffsetA1.Size = New System.Drawing.Size(107, 22)
        Me.txbOffsetA1.TabIndex = 149
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.cmbJustifyHori)
        Me.GroupBox1.Controls.Add(Me.cmbJustifyVert)
        Me.GroupBox1.Controls.Add(Me.txbTextLayer)
        Me.GroupBox1.Controls.Add(Me.txbRotation)
        Me.GroupBox1.Controls.Add(Me.txbTextHeight)
        Me.GroupBox1.Controls.Add(Me.Label14)
        Me.GroupBox1.Controls.Add(Me.Label15)
        Me.GroupBox1.Controls.Add(Me.Label16)
        Me.GroupBox1.Controls.Add(Me.Label19)
        Me.GroupBox1.Controls.Add(Me.Label20)
        Me.GroupBox1.Controls.Add(Me.Label23)
        Me.GroupBox1.Controls.Add(Me.Button4)
        Me.GroupBox1.Location = New System.Drawing.Point(16, 273)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox1.Size = New System.Drawing.Size(552, 95)
        Me.GroupBox1.TabIndex = 190
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "General Settings"
        '
        'cmbJustifyHori
        '
        Me.cmbJustifyHori.AutoCompleteCustomSource.AddRange(New String() {"Yes", "No"})
        Me.cmbJustifyHori.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbJustifyHori.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbJustifyHori.DropDownHeight = 50
        Me.cmbJustifyHori.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbJustifyHori.FormattingEnabled = True
        Me.cmbJustifyHori.IntegralHeight = False
        Me.cmbJustifyHori.Items.AddRange(New Object() {"Left", "Center", "Right"})
        Me.cmbJustifyHori.Location = New System.Drawing.Point(319, 48)
        Me.cmbJustifyHori.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cmbJustifyHori.Name = "cmbJustifyHori"
        Me.cmbJustifyHori.Size = New System.Drawing.Size(56, 24)
        Me.cmbJustifyHori.TabIndex = 168
        '
        'cmbJustifyVert
        '
        Me.cmbJustifyVert.AutoCompleteCustomSource.AddRange(New String() {"Yes", "No"})
        Me.cmbJustifyVert.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbJustifyVert.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbJustifyVert.DropDownHeight = 50
        Me.cmbJustifyVert.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbJustifyVert.FormattingEnabled = True
        Me.cmbJustifyVert.IntegralHeight = False
        Me.cmbJustifyVert.Items.AddRange(New Object() {"Top", "Middle", "Bottom"})
        Me.cmbJustifyVert.Location = New System.Drawing.Point(249, 48)
        Me.cmbJustifyVert.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cmbJustifyVert.Name = "cmbJustifyVert"
        Me.cmbJustifyVert.Size = New System.Drawing.Size(56, 24)
        Me.cmbJustifyVert.TabIndex = 167
        '
        'txbTextLayer
        '
        Me.txbTextLayer.Location = New System.Drawing.Point(387, 48)
        Me.txbTextLayer.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txbTextLayer.Name = "txbTextLayer"
        Me.txbTextLayer.Size = New System.Drawing.Size(105, 22)
        Me.txbTextLayer.TabIndex = 166
        '
        'txbRotation
        '
        Me.txbRotation.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txbRotation.Location = New System.Drawing.Point(184, 48)
        Me.txbRotation.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txbRotation.Name = "txbRotation"
        Me.txbRotation.Size = New System.Drawing.Size(45, 22)
        Me.txbRotation.TabIndex = 148
        '
        'txbTextHeight
        '
        Me.txbTextHeight.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txbTextHeight.Location = New System.Drawing.Point(120, 48)
        Me.txbTextHeight.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txbTextHeight.Name = "txbTextHeight"
        Me.txbTextHeight.Size = New System.Drawing.Size(45, 22)
        Me.txbTextHeight.TabIndex = 142
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(416, 20)
        Me.Label14.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(41, 16)
        Me.Label14.TabIndex = 138
        Me.Label14.Text = "Layer"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(321, 20)
        Me.Label15.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(44, 16)
        Me.Label15.TabIndex = 137
        Me.Label15.Text = "Justify"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(253, 20)
        Me.Label16.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(44, 16)
        Me.Label16.TabIndex = 136
        Me.Label16.Text = "Justify"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(177, 20)
        Me.Label19.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(67, 16)
        Me.Label19.TabIndex = 133
        Me.Label19.Text = "Rotation**"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(119, 20)
        Me.Label20.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(46, 16)
        Me.Label20.TabIndex = 132
        Me.Label20.Text = "Height"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(8, 52)
        Me.Label23.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(58, 16)
        Me.Label23.TabIndex = 124
        Me.Label23.Text = "All Texts"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(24, 372)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(472, 32)
        Me.Label3.TabIndex = 191
        Me.Label3.Text = "* Offset is the Distance of Insertion point of Each Text w.r.t Master Insertion p" & _
            "oint," & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "in Y-Direction." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(24, 404)
        Me.Label11.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(311, 16)
        Me.Label11.TabIndex = 193
        Me.Label11.Text = "** Rotation is the angle of rotation of text in Degrees." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'Profile_Settings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(584, 478)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Profile_Settings"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Publish Settings"
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents txbOffsetX As System.Windows.Forms.TextBox
    Friend WithEvents txbOffsetY1 As System.Windows.Forms.TextBox
    Friend WithEvents txbOffsetY2 As System.Windows.Forms.TextBox
    Friend WithEvents txbOffsetY3 As System.Windows.Forms.TextBox
    Friend WithEvents txbOffsetA2 As System.Windows.Forms.TextBox
    Friend WithEvents txbOffsetA1 As System.Windows.Forms.TextBox
    Friend WithEvents cmbPrecisionX As System.Windows.Forms.ComboBox
    Friend WithEvents cmbPrecisionY1 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbPrecisionY2 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbPrecisionY3 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbPrecisionA1 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbPrecisionA2 As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cmbJustifyHori As System.Windows.Forms.ComboBox
    Friend WithEvents cmbJustifyVert As System.Windows.Forms.ComboBox
    Friend WithEvents txbTextLayer As System.Windows.Forms.TextBox
    Friend WithEvents txbRotation As System.Windows.Forms.TextBox
    Friend WithEvents txbTextHeight As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
End Class
