Partial Class BExSaveVariant
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not components Is Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents cbxUserVariant As System.Windows.Forms.CheckBox
    Friend WithEvents cbxUseAsDefault As System.Windows.Forms.CheckBox
    Friend WithEvents txtDescription As System.Windows.Forms.TextBox
    Friend WithEvents tBxName As System.Windows.Forms.TextBox
    Friend WithEvents ttpAll As System.Windows.Forms.ToolTip
    Friend WithEvents cmdSaveDefault As System.Windows.Forms.Button
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BExSaveVariant))
        Me.txtDescription = New System.Windows.Forms.TextBox()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.lblName = New System.Windows.Forms.Label()
        Me.tBxName = New System.Windows.Forms.TextBox()
        Me.cbxUserVariant = New System.Windows.Forms.CheckBox()
        Me.cbxUseAsDefault = New System.Windows.Forms.CheckBox()
        Me.cmdSaveDefault = New System.Windows.Forms.Button()
        Me.ttpAll = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnExpandCollapse = New System.Windows.Forms.Button()
        Me.lblSelect_ExclusionList = New System.Windows.Forms.Label()
        Me.BottomPanel = New System.Windows.Forms.Panel()
        Me.pnlVariables = New System.Windows.Forms.TableLayoutPanel()
        Me.BottomPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtDescription
        '
        Me.txtDescription.Location = New System.Drawing.Point(140, 12)
        Me.txtDescription.Margin = New System.Windows.Forms.Padding(3, 3, 3, 151)
        Me.txtDescription.MaxLength = 40
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.Size = New System.Drawing.Size(252, 20)
        Me.txtDescription.TabIndex = 2
        '
        'lblDescription
        '
        Me.lblDescription.Location = New System.Drawing.Point(8, 16)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(120, 16)
        Me.lblDescription.TabIndex = 1
        Me.lblDescription.Text = "Description (*)"
        '
        'cmdOk
        '
        Me.cmdOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdOk.Location = New System.Drawing.Point(197, 34)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(92, 24)
        Me.cmdOk.TabIndex = 9
        Me.cmdOk.Text = "Save Variant"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdCancel.Location = New System.Drawing.Point(295, 34)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(92, 24)
        Me.cmdCancel.TabIndex = 10
        Me.cmdCancel.Text = "Cancel"
        '
        'lblName
        '
        Me.lblName.Location = New System.Drawing.Point(8, 44)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(120, 16)
        Me.lblName.TabIndex = 3
        Me.lblName.Text = "Technical Name (*)"
        '
        'tBxName
        '
        Me.tBxName.Location = New System.Drawing.Point(140, 40)
        Me.tBxName.MaxLength = 40
        Me.tBxName.Name = "tBxName"
        Me.tBxName.Size = New System.Drawing.Size(252, 20)
        Me.tBxName.TabIndex = 4
        '
        'cbxUserVariant
        '
        Me.cbxUserVariant.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cbxUserVariant.Location = New System.Drawing.Point(15, 1)
        Me.cbxUserVariant.Name = "cbxUserVariant"
        Me.cbxUserVariant.Size = New System.Drawing.Size(176, 24)
        Me.cbxUserVariant.TabIndex = 6
        Me.cbxUserVariant.Text = "Save as user variant"
        '
        'cbxUseAsDefault
        '
        Me.cbxUseAsDefault.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cbxUseAsDefault.Location = New System.Drawing.Point(202, 1)
        Me.cbxUseAsDefault.Name = "cbxUseAsDefault"
        Me.cbxUseAsDefault.Size = New System.Drawing.Size(192, 24)
        Me.cbxUseAsDefault.TabIndex = 7
        Me.cbxUseAsDefault.Text = "Use as default variant"
        '
        'cmdSaveDefault
        '
        Me.cmdSaveDefault.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdSaveDefault.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdSaveDefault.Location = New System.Drawing.Point(10, 34)
        Me.cmdSaveDefault.Name = "cmdSaveDefault"
        Me.cmdSaveDefault.Size = New System.Drawing.Size(112, 24)
        Me.cmdSaveDefault.TabIndex = 8
        Me.cmdSaveDefault.Text = "Save Default"
        '
        'btnExpandCollapse
        '
        Me.btnExpandCollapse.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnExpandCollapse.BackColor = System.Drawing.Color.Transparent
        Me.btnExpandCollapse.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.btnExpandCollapse.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnExpandCollapse.FlatAppearance.BorderColor = System.Drawing.SystemColors.Control
        Me.btnExpandCollapse.FlatAppearance.BorderSize = 0
        Me.btnExpandCollapse.FlatAppearance.MouseDownBackColor = System.Drawing.SystemColors.Control
        Me.btnExpandCollapse.FlatAppearance.MouseOverBackColor = System.Drawing.SystemColors.Control
        Me.btnExpandCollapse.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnExpandCollapse.ForeColor = System.Drawing.Color.Transparent
        Me.btnExpandCollapse.Location = New System.Drawing.Point(15, 71)
        Me.btnExpandCollapse.Name = "btnExpandCollapse"
        Me.btnExpandCollapse.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnExpandCollapse.Size = New System.Drawing.Size(17, 16)
        Me.btnExpandCollapse.TabIndex = 5
        Me.btnExpandCollapse.UseVisualStyleBackColor = False
        Me.btnExpandCollapse.Visible = False
        '
        'lblSelect_ExclusionList
        '
        Me.lblSelect_ExclusionList.AutoSize = True
        Me.lblSelect_ExclusionList.Location = New System.Drawing.Point(38, 73)
        Me.lblSelect_ExclusionList.Name = "lblSelect_ExclusionList"
        Me.lblSelect_ExclusionList.Size = New System.Drawing.Size(146, 13)
        Me.lblSelect_ExclusionList.TabIndex = 13
        Me.lblSelect_ExclusionList.Text = "Select Variables for Exclusion"
        Me.lblSelect_ExclusionList.Visible = False
        '
        'BottomPanel
        '
        Me.BottomPanel.Controls.Add(Me.cmdSaveDefault)
        Me.BottomPanel.Controls.Add(Me.cbxUserVariant)
        Me.BottomPanel.Controls.Add(Me.cmdCancel)
        Me.BottomPanel.Controls.Add(Me.cmdOk)
        Me.BottomPanel.Controls.Add(Me.cbxUseAsDefault)
        Me.BottomPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BottomPanel.Location = New System.Drawing.Point(0, 113)
        Me.BottomPanel.Name = "BottomPanel"
        Me.BottomPanel.Size = New System.Drawing.Size(398, 70)
        Me.BottomPanel.TabIndex = 14
        '
        'pnlVariables
        '
        Me.pnlVariables.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlVariables.AutoScroll = True
        Me.pnlVariables.AutoSize = True
        Me.pnlVariables.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.pnlVariables.BackColor = System.Drawing.SystemColors.ControlLight
        Me.pnlVariables.ColumnCount = 2
        Me.pnlVariables.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.pnlVariables.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.pnlVariables.Location = New System.Drawing.Point(13, 89)
        Me.pnlVariables.Margin = New System.Windows.Forms.Padding(3, 3, 3, 74)
        Me.pnlVariables.MaximumSize = New System.Drawing.Size(450, 400)
        Me.pnlVariables.MinimumSize = New System.Drawing.Size(371, 20)
        Me.pnlVariables.Name = "pnlVariables"
        Me.pnlVariables.Padding = New System.Windows.Forms.Padding(5, 10, 5, 10)
        Me.pnlVariables.RowCount = 1
        Me.pnlVariables.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlVariables.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlVariables.Size = New System.Drawing.Size(371, 20)
        Me.pnlVariables.TabIndex = 15
        Me.pnlVariables.Visible = False
        '
        'BExSaveVariant
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(398, 183)
        Me.Controls.Add(Me.pnlVariables)
        Me.Controls.Add(Me.BottomPanel)
        Me.Controls.Add(Me.lblSelect_ExclusionList)
        Me.Controls.Add(Me.btnExpandCollapse)
        Me.Controls.Add(Me.tBxName)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.lblName)
        Me.Controls.Add(Me.lblDescription)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(600, 600)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(414, 209)
        Me.Name = "BExSaveVariant"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Save Variant"
        Me.BottomPanel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents btnExpandCollapse As System.Windows.Forms.Button
    Friend WithEvents lblSelect_ExclusionList As System.Windows.Forms.Label
    Friend WithEvents pnlVariables As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents BottomPanel As System.Windows.Forms.Panel

End Class
