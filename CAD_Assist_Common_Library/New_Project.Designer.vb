<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class New_Project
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
        Me.lblProjectFolder = New System.Windows.Forms.Label()
        Me.gpbNames = New System.Windows.Forms.GroupBox()
        Me.lblProjectName = New System.Windows.Forms.Label()
        Me.txbProjectName = New System.Windows.Forms.TextBox()
        Me.lblPrefixTitleBlock = New System.Windows.Forms.Label()
        Me.txbPrefixTitleBlock = New System.Windows.Forms.TextBox()
        Me.lblPrefixLayoutBlock = New System.Windows.Forms.Label()
        Me.txbPrefixLayoutBlock = New System.Windows.Forms.TextBox()
        Me.lblPrefixPresentationDrawing = New System.Windows.Forms.Label()
        Me.txbPrefixPresentationDrawing = New System.Windows.Forms.TextBox()
        Me.lblPrefixMainDrawing = New System.Windows.Forms.Label()
        Me.txbPrefixMainDrawing = New System.Windows.Forms.TextBox()
        Me.lblWorkingDwgRevisionNumber = New System.Windows.Forms.Label()
        Me.txbWorkingDwgRevisionNumber = New System.Windows.Forms.TextBox()
        Me.lblPrefixSignature = New System.Windows.Forms.Label()
        Me.txbPrefixSignature = New System.Windows.Forms.TextBox()
        Me.lblDefaultCADSettingsFile = New System.Windows.Forms.Label()
        Me.txbDefaultCADSettingsFile = New System.Windows.Forms.TextBox()
        Me.gpbOptions = New System.Windows.Forms.GroupBox()
        Me.chbIncludeDateInLastRev = New System.Windows.Forms.CheckBox()
        Me.chbAttachDetachDraft = New System.Windows.Forms.CheckBox()
        Me.chbBindLayoutBlock = New System.Windows.Forms.CheckBox()
        Me.chbRevCloudLayerControl = New System.Windows.Forms.CheckBox()
        Me.chbShiftTextToTextLayer = New System.Windows.Forms.CheckBox()
        Me.chbShiftHatchToHatchLayer = New System.Windows.Forms.CheckBox()
        Me.chbShiftDimToDimLayer = New System.Windows.Forms.CheckBox()
        Me.chbShowColorsByLayer = New System.Windows.Forms.CheckBox()
        Me.chbCheckEntitiesInLayer0 = New System.Windows.Forms.CheckBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.gpbNames.SuspendLayout()
        Me.gpbOptions.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblProjectFolder
        '
        Me.lblProjectFolder.AutoEllipsis = True
        Me.lblProjectFolder.Location = New System.Drawing.Point(16, 12)
        Me.lblProjectFolder.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblProjectFolder.Name = "lblProjectFolder"
        Me.lblProjectFolder.Size = New System.Drawing.Size(528, 20)
        Me.lblProjectFolder.TabIndex = 0
        Me.lblProjectFolder.Text = "Project Folder:"
        '
        'gpbNames
        '
        Me.gpbNames.Controls.Add(Me.lblProjectName)
        Me.gpbNames.Controls.Add(Me.txbProjectName)
        Me.gpbNames.Controls.Add(Me.lblPrefixTitleBlock)
        Me.gpbNames.Controls.Add(Me.txbPrefixTitleBlock)
        Me.gpbNames.Controls.Add(Me.lblPrefixLayoutBlock)
        Me.gpbNames.Controls.Add(Me.txbPrefixLayoutBlock)
        Me.gpbNames.Controls.Add(Me.lblPrefixPresentationDrawing)
        Me.gpbNames.Controls.Add(Me.txbPrefixPresentationDrawing)
        Me.gpbNames.Controls.Add(Me.lblPrefixMainDrawing)
        Me.gpbNames.Controls.Add(Me.txbPrefixMainDrawing)
        Me.gpbNames.Controls.Add(Me.lblWorkingDwgRevisionNumber)
        Me.gpbNames.Controls.Add(Me.txbWorkingDwgRevisionNumber)
        Me.gpbNames.Controls.Add(Me.lblPrefixSignature)
        Me.gpbNames.Controls.Add(Me.txbPrefixSignature)
        Me.gpbNames.Controls.Add(Me.lblDefaultCADSettingsFile)
        Me.gpbNames.Controls.Add(Me.txbDefaultCADSettingsFile)
        Me.gpbNames.Location = New System.Drawing.Point(16, 40)
        Me.gpbNames.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.gpbNames.Name = "gpbNames"
        Me.gpbNames.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.gpbNames.Size = New System.Drawing.Size(528, 284)
        Me.gpbNames.TabIndex = 1
        Me.gpbNames.TabStop = False
        Me.gpbNames.Text = "Project Name, Prefixes and Files"
        '
        'lblProjectName
        '
        Me.lblProjectName.AutoSize = True
        Me.lblProjectName.Location = New System.Drawing.Point(8, 27)
        Me.lblProjectName.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblProjectName.Name = "lblProjectName"
        Me.lblProjectName.Size = New System.Drawing.Size(220, 16)
        Me.lblProjectName.TabIndex = 0
        Me.lblProjectName.Text = "Project Name:"
        '
        'txbProjectName
        '
        Me.txbProjectName.Location = New System.Drawing.Point(248, 24)
        Me.txbProjectName.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txbProjectName.Name = "txbProjectName"
        Me.txbProjectName.Size = New System.Drawing.Size(268, 22)
        Me.txbProjectName.TabIndex = 1
        '
        'lblPrefixTitleBlock
        '
        Me.lblPrefixTitleBlock.AutoSize = True
        Me.lblPrefixTitleBlock.Location = New System.Drawing.Point(8, 59)
        Me.lblPrefixTitleBlock.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblPrefixTitleBlock.Name = "lblPrefixTitleBlock"
        Me.lblPrefixTitleBlock.Size = New System.Drawing.Size(220, 16)
        Me.lblPrefixTitleBlock.TabIndex = 2
        Me.lblPrefixTitleBlock.Text = "Title Block Name Prefix:"
        '
        'txbPrefixTitleBlock
        '
        Me.txbPrefixTitleBlock.Location = New System.Drawing.Point(248, 56)
        Me.txbPrefixTitleBlock.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txbPrefixTitleBlock.Name = "txbPrefixTitleBlock"
        Me.txbPrefixTitleBlock.Size = New System.Drawing.Size(268, 22)
        Me.txbPrefixTitleBlock.TabIndex = 3
        '
        'lblPrefixLayoutBlock
        '
        Me.lblPrefixLayoutBlock.AutoSize = True
        Me.lblPrefixLayoutBlock.Location = New System.Drawing.Point(8, 91)
        Me.lblPrefixLayoutBlock.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblPrefixLayoutBlock.Name = "lblPrefixLayoutBlock"
        Me.lblPrefixLayoutBlock.Size = New System.Drawing.Size(220, 16)
        Me.lblPrefixLayoutBlock.TabIndex = 4
        Me.lblPrefixLayoutBlock.Text = "Layout Block Name Prefix:"
        '
        'txbPrefixLayoutBlock
        '
        Me.txbPrefixLayoutBlock.Location = New System.Drawing.Point(248, 88)
        Me.txbPrefixLayoutBlock.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txbPrefixLayoutBlock.Name = "txbPrefixLayoutBlock"
        Me.txbPrefixLayoutBlock.Size = New System.Drawing.Size(268, 22)
        Me.txbPrefixLayoutBlock.TabIndex = 5
        '
        'lblPrefixPresentationDrawing
        '
        Me.lblPrefixPresentationDrawing.AutoSize = True
        Me.lblPrefixPresentationDrawing.Location = New System.Drawing.Point(8, 123)
        Me.lblPrefixPresentationDrawing.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblPrefixPresentationDrawing.Name = "lblPrefixPresentationDrawing"
        Me.lblPrefixPresentationDrawing.Size = New System.Drawing.Size(220, 16)
        Me.lblPrefixPresentationDrawing.TabIndex = 6
        Me.lblPrefixPresentationDrawing.Text = "Presentation Dwg Name Prefix:"
        '
        'txbPrefixPresentationDrawing
        '
        Me.txbPrefixPresentationDrawing.Location = New System.Drawing.Point(248, 120)
        Me.txbPrefixPresentationDrawing.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txbPrefixPresentationDrawing.Name = "txbPrefixPresentationDrawing"
        Me.txbPrefixPresentationDrawing.Size = New System.Drawing.Size(268, 22)
        Me.txbPrefixPresentationDrawing.TabIndex = 7
        '
        'lblPrefixMainDrawing
        '
        Me.lblPrefixMainDrawing.AutoSize = True
        Me.lblPrefixMainDrawing.Location = New System.Drawing.Point(8, 155)
        Me.lblPrefixMainDrawing.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblPrefixMainDrawing.Name = "lblPrefixMainDrawing"
        Me.lblPrefixMainDrawing.Size = New System.Drawing.Size(220, 16)
        Me.lblPrefixMainDrawing.TabIndex = 8
        Me.lblPrefixMainDrawing.Text = "Main (XRef) Dwg Name Prefix:"
        '
        'txbPrefixMainDrawing
        '
        Me.txbPrefixMainDrawing.Location = New System.Drawing.Point(248, 152)
        Me.txbPrefixMainDrawing.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txbPrefixMainDrawing.Name = "txbPrefixMainDrawing"
        Me.txbPrefixMainDrawing.Size = New System.Drawing.Size(268, 22)
        Me.txbPrefixMainDrawing.TabIndex = 9
        '
        'lblWorkingDwgRevisionNumber
        '
        Me.lblWorkingDwgRevisionNumber.AutoSize = True
        Me.lblWorkingDwgRevisionNumber.Location = New System.Drawing.Point(8, 187)
        Me.lblWorkingDwgRevisionNumber.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblWorkingDwgRevisionNumber.Name = "lblWorkingDwgRevisionNumber"
        Me.lblWorkingDwgRevisionNumber.Size = New System.Drawing.Size(220, 16)
        Me.lblWorkingDwgRevisionNumber.TabIndex = 10
        Me.lblWorkingDwgRevisionNumber.Text = "Working Dwg Revision:"
        '
        'txbWorkingDwgRevisionNumber
        '
        Me.txbWorkingDwgRevisionNumber.Location = New System.Drawing.Point(248, 184)
        Me.txbWorkingDwgRevisionNumber.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txbWorkingDwgRevisionNumber.Name = "txbWorkingDwgRevisionNumber"
        Me.txbWorkingDwgRevisionNumber.Size = New System.Drawing.Size(268, 22)
        Me.txbWorkingDwgRevisionNumber.TabIndex = 11
        '
        'lblPrefixSignature
        '
        Me.lblPrefixSignature.AutoSize = True
        Me.lblPrefixSignature.Location = New System.Drawing.Point(8, 219)
        Me.lblPrefixSignature.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblPrefixSignature.Name = "lblPrefixSignature"
        Me.lblPrefixSignature.Size = New System.Drawing.Size(220, 16)
        Me.lblPrefixSignature.TabIndex = 12
        Me.lblPrefixSignature.Text = "Signature Prefix:"
        '
        'txbPrefixSignature
        '
        Me.txbPrefixSignature.Location = New System.Drawing.Point(248, 216)
        Me.txbPrefixSignature.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txbPrefixSignature.Name = "txbPrefixSignature"
        Me.txbPrefixSignature.Size = New System.Drawing.Size(268, 22)
        Me.txbPrefixSignature.TabIndex = 13
        '
        'lblDefaultCADSettingsFile
        '
        Me.lblDefaultCADSettingsFile.AutoSize = True
        Me.lblDefaultCADSettingsFile.Location = New System.Drawing.Point(8, 251)
        Me.lblDefaultCADSettingsFile.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblDefaultCADSettingsFile.Name = "lblDefaultCADSettingsFile"
        Me.lblDefaultCADSettingsFile.Size = New System.Drawing.Size(220, 16)
        Me.lblDefaultCADSettingsFile.TabIndex = 14
        Me.lblDefaultCADSettingsFile.Text = "CAD Settings File (no extension):"
        '
        'txbDefaultCADSettingsFile
        '
        Me.txbDefaultCADSettingsFile.Location = New System.Drawing.Point(248, 248)
        Me.txbDefaultCADSettingsFile.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txbDefaultCADSettingsFile.Name = "txbDefaultCADSettingsFile"
        Me.txbDefaultCADSettingsFile.Size = New System.Drawing.Size(268, 22)
        Me.txbDefaultCADSettingsFile.TabIndex = 15
        '
        'gpbOptions
        '
        Me.gpbOptions.Controls.Add(Me.chbIncludeDateInLastRev)
        Me.gpbOptions.Controls.Add(Me.chbAttachDetachDraft)
        Me.gpbOptions.Controls.Add(Me.chbBindLayoutBlock)
        Me.gpbOptions.Controls.Add(Me.chbRevCloudLayerControl)
        Me.gpbOptions.Controls.Add(Me.chbShiftTextToTextLayer)
        Me.gpbOptions.Controls.Add(Me.chbShiftHatchToHatchLayer)
        Me.gpbOptions.Controls.Add(Me.chbShiftDimToDimLayer)
        Me.gpbOptions.Controls.Add(Me.chbShowColorsByLayer)
        Me.gpbOptions.Controls.Add(Me.chbCheckEntitiesInLayer0)
        Me.gpbOptions.Location = New System.Drawing.Point(16, 332)
        Me.gpbOptions.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.gpbOptions.Name = "gpbOptions"
        Me.gpbOptions.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.gpbOptions.Size = New System.Drawing.Size(528, 262)
        Me.gpbOptions.TabIndex = 2
        Me.gpbOptions.TabStop = False
        Me.gpbOptions.Text = "Options"
        '
        'chbIncludeDateInLastRev
        '
        Me.chbIncludeDateInLastRev.AutoSize = True
        Me.chbIncludeDateInLastRev.Location = New System.Drawing.Point(8, 24)
        Me.chbIncludeDateInLastRev.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.chbIncludeDateInLastRev.Name = "chbIncludeDateInLastRev"
        Me.chbIncludeDateInLastRev.Size = New System.Drawing.Size(400, 20)
        Me.chbIncludeDateInLastRev.TabIndex = 0
        Me.chbIncludeDateInLastRev.Text = "Include the date in names of recorded (LASTREV) Dwgs"
        Me.chbIncludeDateInLastRev.UseVisualStyleBackColor = True
        '
        'chbAttachDetachDraft
        '
        Me.chbAttachDetachDraft.AutoSize = True
        Me.chbAttachDetachDraft.Location = New System.Drawing.Point(8, 50)
        Me.chbAttachDetachDraft.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.chbAttachDetachDraft.Name = "chbAttachDetachDraft"
        Me.chbAttachDetachDraft.Size = New System.Drawing.Size(400, 20)
        Me.chbAttachDetachDraft.TabIndex = 1
        Me.chbAttachDetachDraft.Text = "Attach DRAFT to Presentation Dwgs (detach it when unchecked)"
        Me.chbAttachDetachDraft.UseVisualStyleBackColor = True
        '
        'chbBindLayoutBlock
        '
        Me.chbBindLayoutBlock.AutoSize = True
        Me.chbBindLayoutBlock.Location = New System.Drawing.Point(8, 76)
        Me.chbBindLayoutBlock.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.chbBindLayoutBlock.Name = "chbBindLayoutBlock"
        Me.chbBindLayoutBlock.Size = New System.Drawing.Size(400, 20)
        Me.chbBindLayoutBlock.TabIndex = 2
        Me.chbBindLayoutBlock.Text = "Bind the Layout Block when recording"
        Me.chbBindLayoutBlock.UseVisualStyleBackColor = True
        '
        'chbRevCloudLayerControl
        '
        Me.chbRevCloudLayerControl.AutoSize = True
        Me.chbRevCloudLayerControl.Location = New System.Drawing.Point(8, 102)
        Me.chbRevCloudLayerControl.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.chbRevCloudLayerControl.Name = "chbRevCloudLayerControl"
        Me.chbRevCloudLayerControl.Size = New System.Drawing.Size(400, 20)
        Me.chbRevCloudLayerControl.TabIndex = 3
        Me.chbRevCloudLayerControl.Text = "Control Revision Cloud layers when recording"
        Me.chbRevCloudLayerControl.UseVisualStyleBackColor = True
        '
        'chbShiftTextToTextLayer
        '
        Me.chbShiftTextToTextLayer.AutoSize = True
        Me.chbShiftTextToTextLayer.Location = New System.Drawing.Point(8, 128)
        Me.chbShiftTextToTextLayer.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.chbShiftTextToTextLayer.Name = "chbShiftTextToTextLayer"
        Me.chbShiftTextToTextLayer.Size = New System.Drawing.Size(400, 20)
        Me.chbShiftTextToTextLayer.TabIndex = 4
        Me.chbShiftTextToTextLayer.Text = "All Tasks: shift Text to the Text layer"
        Me.chbShiftTextToTextLayer.UseVisualStyleBackColor = True
        '
        'chbShiftHatchToHatchLayer
        '
        Me.chbShiftHatchToHatchLayer.AutoSize = True
        Me.chbShiftHatchToHatchLayer.Location = New System.Drawing.Point(8, 154)
        Me.chbShiftHatchToHatchLayer.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.chbShiftHatchToHatchLayer.Name = "chbShiftHatchToHatchLayer"
        Me.chbShiftHatchToHatchLayer.Size = New System.Drawing.Size(400, 20)
        Me.chbShiftHatchToHatchLayer.TabIndex = 5
        Me.chbShiftHatchToHatchLayer.Text = "All Tasks: shift Hatches to the Hatch layer"
        Me.chbShiftHatchToHatchLayer.UseVisualStyleBackColor = True
        '
        'chbShiftDimToDimLayer
        '
        Me.chbShiftDimToDimLayer.AutoSize = True
        Me.chbShiftDimToDimLayer.Location = New System.Drawing.Point(8, 180)
        Me.chbShiftDimToDimLayer.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.chbShiftDimToDimLayer.Name = "chbShiftDimToDimLayer"
        Me.chbShiftDimToDimLayer.Size = New System.Drawing.Size(400, 20)
        Me.chbShiftDimToDimLayer.TabIndex = 6
        Me.chbShiftDimToDimLayer.Text = "All Tasks: shift Dimensions to the Dimension layer"
        Me.chbShiftDimToDimLayer.UseVisualStyleBackColor = True
        '
        'chbShowColorsByLayer
        '
        Me.chbShowColorsByLayer.AutoSize = True
        Me.chbShowColorsByLayer.Location = New System.Drawing.Point(8, 206)
        Me.chbShowColorsByLayer.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.chbShowColorsByLayer.Name = "chbShowColorsByLayer"
        Me.chbShowColorsByLayer.Size = New System.Drawing.Size(400, 20)
        Me.chbShowColorsByLayer.TabIndex = 7
        Me.chbShowColorsByLayer.Text = "All Tasks: set all colours BYLAYER"
        Me.chbShowColorsByLayer.UseVisualStyleBackColor = True
        '
        'chbCheckEntitiesInLayer0
        '
        Me.chbCheckEntitiesInLayer0.AutoSize = True
        Me.chbCheckEntitiesInLayer0.Location = New System.Drawing.Point(8, 232)
        Me.chbCheckEntitiesInLayer0.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.chbCheckEntitiesInLayer0.Name = "chbCheckEntitiesInLayer0"
        Me.chbCheckEntitiesInLayer0.Size = New System.Drawing.Size(400, 20)
        Me.chbCheckEntitiesInLayer0.TabIndex = 8
        Me.chbCheckEntitiesInLayer0.Text = "All Tasks: check for entities in Layer 0"
        Me.chbCheckEntitiesInLayer0.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(336, 610)
        Me.btnOK.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(100, 28)
        Me.btnOK.TabIndex = 3
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(444, 610)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(100, 28)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'New_Project
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(560, 654)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.gpbOptions)
        Me.Controls.Add(Me.gpbNames)
        Me.Controls.Add(Me.lblProjectFolder)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "New_Project"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "New Project"
        Me.gpbNames.ResumeLayout(False)
        Me.gpbNames.PerformLayout()
        Me.gpbOptions.ResumeLayout(False)
        Me.gpbOptions.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblProjectFolder As System.Windows.Forms.Label
    Friend WithEvents gpbNames As System.Windows.Forms.GroupBox
    Friend WithEvents lblProjectName As System.Windows.Forms.Label
    Friend WithEvents txbProjectName As System.Windows.Forms.TextBox
    Friend WithEvents lblPrefixTitleBlock As System.Windows.Forms.Label
    Friend WithEvents txbPrefixTitleBlock As System.Windows.Forms.TextBox
    Friend WithEvents lblPrefixLayoutBlock As System.Windows.Forms.Label
    Friend WithEvents txbPrefixLayoutBlock As System.Windows.Forms.TextBox
    Friend WithEvents lblPrefixPresentationDrawing As System.Windows.Forms.Label
    Friend WithEvents txbPrefixPresentationDrawing As System.Windows.Forms.TextBox
    Friend WithEvents lblPrefixMainDrawing As System.Windows.Forms.Label
    Friend WithEvents txbPrefixMainDrawing As System.Windows.Forms.TextBox
    Friend WithEvents lblWorkingDwgRevisionNumber As System.Windows.Forms.Label
    Friend WithEvents txbWorkingDwgRevisionNumber As System.Windows.Forms.TextBox
    Friend WithEvents lblPrefixSignature As System.Windows.Forms.Label
    Friend WithEvents txbPrefixSignature As System.Windows.Forms.TextBox
    Friend WithEvents lblDefaultCADSettingsFile As System.Windows.Forms.Label
    Friend WithEvents txbDefaultCADSettingsFile As System.Windows.Forms.TextBox
    Friend WithEvents gpbOptions As System.Windows.Forms.GroupBox
    Friend WithEvents chbIncludeDateInLastRev As System.Windows.Forms.CheckBox
    Friend WithEvents chbAttachDetachDraft As System.Windows.Forms.CheckBox
    Friend WithEvents chbBindLayoutBlock As System.Windows.Forms.CheckBox
    Friend WithEvents chbRevCloudLayerControl As System.Windows.Forms.CheckBox
    Friend WithEvents chbShiftTextToTextLayer As System.Windows.Forms.CheckBox
    Friend WithEvents chbShiftHatchToHatchLayer As System.Windows.Forms.CheckBox
    Friend WithEvents chbShiftDimToDimLayer As System.Windows.Forms.CheckBox
    Friend WithEvents chbShowColorsByLayer As System.Windows.Forms.CheckBox
    Friend WithEvents chbCheckEntitiesInLayer0 As System.Windows.Forms.CheckBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
