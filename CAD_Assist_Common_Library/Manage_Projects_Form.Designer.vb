<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Manage_Projects_Form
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
        Me.lvwSettings = New System.Windows.Forms.ListView()
        Me.colSetting = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colValue = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.btnClose = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblProjectFolder
        '
        Me.lblProjectFolder.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblProjectFolder.AutoEllipsis = True
        Me.lblProjectFolder.Location = New System.Drawing.Point(16, 12)
        Me.lblProjectFolder.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblProjectFolder.Name = "lblProjectFolder"
        Me.lblProjectFolder.Size = New System.Drawing.Size(480, 20)
        Me.lblProjectFolder.TabIndex = 0
        Me.lblProjectFolder.Text = "Project Folder:"
        '
        'lvwSettings
        '
        Me.lvwSettings.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvwSettings.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colSetting, Me.colValue})
        Me.lvwSettings.FullRowSelect = True
        Me.lvwSettings.GridLines = True
        Me.lvwSettings.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvwSettings.HideSelection = False
        Me.lvwSettings.Location = New System.Drawing.Point(16, 40)
        Me.lvwSettings.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.lvwSettings.MultiSelect = False
        Me.lvwSettings.Name = "lvwSettings"
        Me.lvwSettings.Size = New System.Drawing.Size(480, 420)
        Me.lvwSettings.TabIndex = 1
        Me.lvwSettings.UseCompatibleStateImageBehavior = False
        Me.lvwSettings.View = System.Windows.Forms.View.Details
        '
        'colSetting
        '
        Me.colSetting.Text = "Setting"
        Me.colSetting.Width = 220
        '
        'colValue
        '
        Me.colValue.Text = "Value"
        Me.colValue.Width = 240
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Location = New System.Drawing.Point(396, 472)
        Me.btnClose.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(100, 28)
        Me.btnClose.TabIndex = 2
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'Manage_Projects_Form
        '
        Me.AcceptButton = Me.btnClose
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(512, 514)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.lvwSettings)
        Me.Controls.Add(Me.lblProjectFolder)
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(400, 300)
        Me.Name = "Manage_Projects_Form"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Project Settings"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblProjectFolder As System.Windows.Forms.Label
    Friend WithEvents lvwSettings As System.Windows.Forms.ListView
    Friend WithEvents colSetting As System.Windows.Forms.ColumnHeader
    Friend WithEvents colValue As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnClose As System.Windows.Forms.Button
End Class
