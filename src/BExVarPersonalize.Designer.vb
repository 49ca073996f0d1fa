Partial Class BExVarPersonalize
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code"
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'Make sure your Dispose calls Dispose on the base class.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private WithEvents btnMoveRight As System.Windows.Forms.Button
    Private WithEvents btnMoveLeft As System.Windows.Forms.Button
    Friend WithEvents lblPersonalize As System.Windows.Forms.Label
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents ttpPersonalizeVariables As System.Windows.Forms.ToolTip
    Friend WithEvents chkShowInVarScreen As System.Windows.Forms.CheckBox
    Friend WithEvents cmdModifySelections As System.Windows.Forms.Button
    Friend WithEvents lblPersonalizedVariables As System.Windows.Forms.Label
    Friend WithEvents ltvPersonalizedVariables As System.Windows.Forms.ListView
    Friend WithEvents clhPersVarDesc As System.Windows.Forms.ColumnHeader
    Friend WithEvents clhPersSelections As System.Windows.Forms.ColumnHeader
    Friend WithEvents lblAvailableVariables As System.Windows.Forms.Label
    Friend WithEvents ltvAvailableVariables As System.Windows.Forms.ListView
    Friend WithEvents clhAvailVarDesc As System.Windows.Forms.ColumnHeader
    Friend WithEvents clhAvailSelections As System.Windows.Forms.ColumnHeader
    Friend WithEvents ctlDisplayMode As BExTechTextDisplay

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BExVarPersonalize))
        Me.lblPersonalize = New System.Windows.Forms.Label
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOk = New System.Windows.Forms.Button
        Me.ttpPersonalizeVariables = New System.Windows.Forms.ToolTip(Me.components)
        Me.chkShowInVarScreen = New System.Windows.Forms.CheckBox
        Me.cmdModifySelections = New System.Windows.Forms.Button
        Me.lblPersonalizedVariables = New System.Windows.Forms.Label
        Me.ltvPersonalizedVariables = New System.Windows.Forms.ListView
        Me.clhPersVarDesc = New System.Windows.Forms.ColumnHeader
        Me.clhPersSelections = New System.Windows.Forms.ColumnHeader
        Me.lblAvailableVariables = New System.Windows.Forms.Label
        Me.ltvAvailableVariables = New System.Windows.Forms.ListView
        Me.clhAvailVarDesc = New System.Windows.Forms.ColumnHeader
        Me.clhAvailSelections = New System.Windows.Forms.ColumnHeader
        Me.btnMoveRight = New System.Windows.Forms.Button
        Me.btnMoveLeft = New System.Windows.Forms.Button
        Me.ctlDisplayMode = New BExTechTextDisplay
        Me.SuspendLayout()
        '
        'lblPersonalize
        '
        Me.lblPersonalize.Location = New System.Drawing.Point(8, 8)
        Me.lblPersonalize.Name = "lblPersonalize"
        Me.lblPersonalize.Size = New System.Drawing.Size(408, 32)
        Me.lblPersonalize.TabIndex = 0
        Me.lblPersonalize.Text = "You can personalize single variables with a specific selection. Personalized varia" & _
            "bles do not appear on any variable screens anymore."
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdCancel.Location = New System.Drawing.Point(510, 359)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(80, 22)
        Me.cmdCancel.TabIndex = 8
        Me.cmdCancel.Text = "Cancel"
        '
        'cmdOk
        '
        Me.cmdOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdOk.Location = New System.Drawing.Point(422, 359)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(80, 22)
        Me.cmdOk.TabIndex = 7
        Me.cmdOk.Text = "Ok"
        '
        'chkShowInVarScreen
        '
        Me.chkShowInVarScreen.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkShowInVarScreen.Location = New System.Drawing.Point(16, 320)
        Me.chkShowInVarScreen.Name = "chkShowInVarScreen"
        Me.chkShowInVarScreen.Size = New System.Drawing.Size(248, 32)
        Me.chkShowInVarScreen.TabIndex = 5
        Me.chkShowInVarScreen.Text = "Show personalized variables in the variable screen"
        '
        'cmdModifySelections
        '
        Me.cmdModifySelections.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdModifySelections.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdModifySelections.Location = New System.Drawing.Point(336, 320)
        Me.cmdModifySelections.Name = "cmdModifySelections"
        Me.cmdModifySelections.Size = New System.Drawing.Size(128, 22)
        Me.cmdModifySelections.TabIndex = 6
        Me.cmdModifySelections.Text = "Modify selections ..."
        '
        'lblPersonalizedVariables
        '
        Me.lblPersonalizedVariables.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblPersonalizedVariables.Location = New System.Drawing.Point(336, 56)
        Me.lblPersonalizedVariables.Name = "lblPersonalizedVariables"
        Me.lblPersonalizedVariables.Size = New System.Drawing.Size(254, 16)
        Me.lblPersonalizedVariables.TabIndex = 11
        Me.lblPersonalizedVariables.Text = "Personalized variables"
        '
        'ltvPersonalizedVariables
        '
        Me.ltvPersonalizedVariables.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.ltvPersonalizedVariables.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.clhPersVarDesc, Me.clhPersSelections})
        Me.ltvPersonalizedVariables.FullRowSelect = True
        Me.ltvPersonalizedVariables.GridLines = True
        Me.ltvPersonalizedVariables.Location = New System.Drawing.Point(336, 80)
        Me.ltvPersonalizedVariables.MultiSelect = False
        Me.ltvPersonalizedVariables.Name = "ltvPersonalizedVariables"
        Me.ltvPersonalizedVariables.Size = New System.Drawing.Size(256, 232)
        Me.ltvPersonalizedVariables.TabIndex = 4
        Me.ltvPersonalizedVariables.UseCompatibleStateImageBehavior = False
        Me.ltvPersonalizedVariables.View = System.Windows.Forms.View.Details
        '
        'clhPersVarDesc
        '
        Me.clhPersVarDesc.Text = "Description"
        Me.clhPersVarDesc.Width = 130
        '
        'clhPersSelections
        '
        Me.clhPersSelections.Text = "Selections"
        Me.clhPersSelections.Width = 300
        '
        'lblAvailableVariables
        '
        Me.lblAvailableVariables.Location = New System.Drawing.Point(8, 56)
        Me.lblAvailableVariables.Name = "lblAvailableVariables"
        Me.lblAvailableVariables.Size = New System.Drawing.Size(256, 16)
        Me.lblAvailableVariables.TabIndex = 7
        Me.lblAvailableVariables.Text = "Available variables"
        '
        'ltvAvailableVariables
        '
        Me.ltvAvailableVariables.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.ltvAvailableVariables.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.clhAvailVarDesc, Me.clhAvailSelections})
        Me.ltvAvailableVariables.GridLines = True
        Me.ltvAvailableVariables.Location = New System.Drawing.Point(8, 80)
        Me.ltvAvailableVariables.MultiSelect = False
        Me.ltvAvailableVariables.Name = "ltvAvailableVariables"
        Me.ltvAvailableVariables.Size = New System.Drawing.Size(256, 231)
        Me.ltvAvailableVariables.TabIndex = 1
        Me.ltvAvailableVariables.UseCompatibleStateImageBehavior = False
        Me.ltvAvailableVariables.View = System.Windows.Forms.View.Details
        '
        'clhAvailVarDesc
        '
        Me.clhAvailVarDesc.Text = "Description"
        Me.clhAvailVarDesc.Width = 130
        '
        'clhAvailSelections
        '
        Me.clhAvailSelections.Text = "Selections"
        Me.clhAvailSelections.Width = 300
        '
        'btnMoveRight
        '
        Me.btnMoveRight.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnMoveRight.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnMoveRight.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnMoveRight.Location = New System.Drawing.Point(292, 132)
        Me.btnMoveRight.Name = "btnMoveRight"
        Me.btnMoveRight.Size = New System.Drawing.Size(22, 22)
        Me.btnMoveRight.TabIndex = 2
        '
        'btnMoveLeft
        '
        Me.btnMoveLeft.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnMoveLeft.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnMoveLeft.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnMoveLeft.Location = New System.Drawing.Point(292, 204)
        Me.btnMoveLeft.Name = "btnMoveLeft"
        Me.btnMoveLeft.Size = New System.Drawing.Size(22, 22)
        Me.btnMoveLeft.TabIndex = 3
        Me.btnMoveLeft.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ctlDisplayMode
        '
        Me.ctlDisplayMode.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ctlDisplayMode.Location = New System.Drawing.Point(544, 8)
        Me.ctlDisplayMode.Name = "ctlDisplayMode"
        Me.ctlDisplayMode.Size = New System.Drawing.Size(48, 32)
        Me.ctlDisplayMode.TabIndex = 9
        '
        'BExVarPersonalize
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(602, 392)
        Me.Controls.Add(Me.btnMoveLeft)
        Me.Controls.Add(Me.btnMoveRight)
        Me.Controls.Add(Me.ctlDisplayMode)
        Me.Controls.Add(Me.chkShowInVarScreen)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.lblPersonalize)
        Me.Controls.Add(Me.cmdModifySelections)
        Me.Controls.Add(Me.lblAvailableVariables)
        Me.Controls.Add(Me.lblPersonalizedVariables)
        Me.Controls.Add(Me.ltvAvailableVariables)
        Me.Controls.Add(Me.ltvPersonalizedVariables)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(506, 354)
        Me.Name = "BExVarPersonalize"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Personalize variables"
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class
