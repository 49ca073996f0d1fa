Partial Class BExVarScreen

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
            RemoveHandler AppDomain.CurrentDomain.UnhandledException, AddressOf ExHandlerAppDomainUnhandledException
            RemoveHandler System.Windows.Forms.Application.ThreadException, AddressOf ExHandlerGuiUnhandledException
            If Not pGraphics Is Nothing Then pGraphics.Dispose()
            If Not pDummyBitmap Is Nothing Then pDummyBitmap.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BExVarScreen))
        Me.btnOk = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.lblVariant = New System.Windows.Forms.Label
        Me.cmbVariant = New System.Windows.Forms.ComboBox
        Me.tlbCommands = New com.sap.bi.et.common.BExControls.BExXPToolbar
        Me.btnSaveVariant = New Syncfusion.Windows.Forms.Tools.XPMenus.BarItem
        Me.btnSaveAs = New Syncfusion.Windows.Forms.Tools.XPMenus.BarItem
        Me.btnDelete = New Syncfusion.Windows.Forms.Tools.XPMenus.BarItem
        Me.btnProperties = New Syncfusion.Windows.Forms.Tools.XPMenus.BarItem
        Me.prntKeyTextDisplay = New Syncfusion.Windows.Forms.Tools.XPMenus.ParentBarItem
        Me.btnDisplayDefault = New Syncfusion.Windows.Forms.Tools.XPMenus.BarItem
        Me.btnDisplayText = New Syncfusion.Windows.Forms.Tools.XPMenus.BarItem
        Me.btnDisplayKeyText = New Syncfusion.Windows.Forms.Tools.XPMenus.BarItem
        Me.btnDisplayTextKey = New Syncfusion.Windows.Forms.Tools.XPMenus.BarItem
        Me.btnDisplayKey = New Syncfusion.Windows.Forms.Tools.XPMenus.BarItem
        Me.btnPersonalize = New Syncfusion.Windows.Forms.Tools.XPMenus.BarItem
        Me.ttpVariableScreen = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnCheck = New System.Windows.Forms.Button
        Me.hlpVarScreen = New System.Windows.Forms.HelpProvider
        Me.pnlVariables = New System.Windows.Forms.Panel
        Me.lblMessages = New System.Windows.Forms.Label
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.SuspendLayout()
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOk.Location = New System.Drawing.Point(404, 136)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(75, 23)
        Me.btnOk.TabIndex = 0
        Me.btnOk.Text = "Ok"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(487, 136)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel"
        '
        'lblVariant
        '
        Me.lblVariant.Location = New System.Drawing.Point(8, 12)
        Me.lblVariant.Name = "lblVariant"
        Me.lblVariant.Size = New System.Drawing.Size(192, 16)
        Me.lblVariant.TabIndex = 2
        Me.lblVariant.Text = "Label1"
        Me.lblVariant.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbVariant
        '
        Me.cmbVariant.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbVariant.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbVariant.Location = New System.Drawing.Point(210, 8)
        Me.cmbVariant.Name = "cmbVariant"
        Me.cmbVariant.Size = New System.Drawing.Size(192, 21)
        Me.cmbVariant.TabIndex = 3
        '
        'tlbCommands
        '
        Me.tlbCommands.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tlbCommands.BackgroundColor = New Syncfusion.Drawing.BrushInfo
        Me.tlbCommands.Items.AddRange(New Syncfusion.Windows.Forms.Tools.XPMenus.BarItem() {Me.btnSaveVariant, Me.btnSaveAs, Me.btnDelete, Me.btnProperties, Me.prntKeyTextDisplay, Me.btnPersonalize})
        Me.tlbCommands.Location = New System.Drawing.Point(412, 8)
        Me.tlbCommands.Name = "tlbCommands"
        Me.tlbCommands.SeparatorIndices.AddRange(New Integer() {4})
        Me.tlbCommands.Size = New System.Drawing.Size(216, 25)
        Me.tlbCommands.TabIndex = 4
        Me.tlbCommands.TabStop = True
        Me.tlbCommands.Text = "XpToolBar1"
        '
        'btnSaveVariant
        '
        Me.btnSaveVariant.CategoryIndex = -1
        Me.btnSaveVariant.ID = "btnSaveVariant"
        Me.btnSaveVariant.ImageIndex = 0
        Me.btnSaveVariant.Shortcut = System.Windows.Forms.Shortcut.CtrlS
        Me.btnSaveVariant.Text = "btnSaveVariant"
        Me.btnSaveVariant.Tooltip = "Save Variant"
        '
        'btnSaveAs
        '
        Me.btnSaveAs.CategoryIndex = -1
        Me.btnSaveAs.ID = "btnSaveAs"
        Me.btnSaveAs.ImageIndex = 1
        Me.btnSaveAs.Shortcut = System.Windows.Forms.Shortcut.CtrlA
        '
        'btnDelete
        '
        Me.btnDelete.CategoryIndex = -1
        Me.btnDelete.ID = "btnDelete"
        Me.btnDelete.ImageIndex = 2
        Me.btnDelete.Shortcut = System.Windows.Forms.Shortcut.CtrlD
        '
        'btnProperties
        '
        Me.btnProperties.CategoryIndex = -1
        Me.btnProperties.ID = "btnProperties"
        Me.btnProperties.ImageIndex = 3
        Me.btnProperties.Shortcut = System.Windows.Forms.Shortcut.CtrlP
        '
        'prntKeyTextDisplay
        '
        Me.prntKeyTextDisplay.CategoryIndex = -1
        Me.prntKeyTextDisplay.ID = "prntKeyTextDisplay"
        Me.prntKeyTextDisplay.ImageIndex = 4
        Me.prntKeyTextDisplay.Items.AddRange(New Syncfusion.Windows.Forms.Tools.XPMenus.BarItem() {Me.btnDisplayDefault, Me.btnDisplayText, Me.btnDisplayKeyText, Me.btnDisplayTextKey, Me.btnDisplayKey})
        Me.prntKeyTextDisplay.ParentStyle = Syncfusion.Windows.Forms.Tools.XPMenus.ParentBarItemStyle.Popup
        Me.prntKeyTextDisplay.Shortcut = System.Windows.Forms.Shortcut.CtrlR
        Me.prntKeyTextDisplay.Style = Syncfusion.Windows.Forms.VisualStyle.Office2003
        '
        'btnDisplayDefault
        '
        Me.btnDisplayDefault.CategoryIndex = -1
        Me.btnDisplayDefault.ID = "btnDisplayDefault"
        '
        'btnDisplayText
        '
        Me.btnDisplayText.CategoryIndex = -1
        Me.btnDisplayText.ID = "btnDisplayText"
        '
        'btnDisplayKeyText
        '
        Me.btnDisplayKeyText.CategoryIndex = -1
        Me.btnDisplayKeyText.ID = "btnDisplayKeyText"
        '
        'btnDisplayTextKey
        '
        Me.btnDisplayTextKey.CategoryIndex = -1
        Me.btnDisplayTextKey.ID = "btnDisplayTextKey"
        '
        'btnDisplayKey
        '
        Me.btnDisplayKey.CategoryIndex = -1
        Me.btnDisplayKey.ID = "btnDisplayKey"
        '
        'btnPersonalize
        '
        Me.btnPersonalize.CategoryIndex = -1
        Me.btnPersonalize.ID = "btnPersonalize"
        Me.btnPersonalize.ImageIndex = 5
        Me.btnPersonalize.Shortcut = System.Windows.Forms.Shortcut.CtrlE
        '
        'btnCheck
        '
        Me.btnCheck.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCheck.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCheck.Location = New System.Drawing.Point(568, 136)
        Me.btnCheck.Name = "btnCheck"
        Me.hlpVarScreen.SetShowHelp(Me.btnCheck, True)
        Me.btnCheck.Size = New System.Drawing.Size(75, 23)
        Me.btnCheck.TabIndex = 2
        Me.btnCheck.Text = "Check"
        '
        'pnlVariables
        '
        Me.pnlVariables.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlVariables.AutoScroll = True
        Me.pnlVariables.Location = New System.Drawing.Point(0, 36)
        Me.pnlVariables.Name = "pnlVariables"
        Me.pnlVariables.Size = New System.Drawing.Size(652, 92)
        Me.pnlVariables.TabIndex = 6
        '
        'lblMessages
        '
        Me.lblMessages.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblMessages.AutoSize = True
        Me.lblMessages.BackColor = System.Drawing.SystemColors.Control
        Me.lblMessages.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblMessages.ImageIndex = 1
        Me.lblMessages.Location = New System.Drawing.Point(7, 140)
        Me.lblMessages.Name = "lblMessages"
        Me.lblMessages.Size = New System.Drawing.Size(210, 13)
        Me.lblMessages.TabIndex = 7
        Me.lblMessages.Text = "       There are Messages. Click To Display."
        Me.lblMessages.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'BExVarScreen
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(652, 173)
        Me.Controls.Add(Me.lblMessages)
        Me.Controls.Add(Me.pnlVariables)
        Me.Controls.Add(Me.btnCheck)
        Me.Controls.Add(Me.tlbCommands)
        Me.Controls.Add(Me.cmbVariant)
        Me.Controls.Add(Me.lblVariant)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.DoubleBuffered = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(520, 200)
        Me.Name = "BExVarScreen"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Select values for variables"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblMessages As System.Windows.Forms.Label
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblVariant As System.Windows.Forms.Label
    Friend WithEvents tlbCommands As com.sap.bi.et.common.BExControls.BExXPToolbar
    Friend WithEvents btnSaveVariant As Syncfusion.Windows.Forms.Tools.XPMenus.BarItem
    Friend WithEvents btnSaveAs As Syncfusion.Windows.Forms.Tools.XPMenus.BarItem
    Friend WithEvents btnDelete As Syncfusion.Windows.Forms.Tools.XPMenus.BarItem
    Friend WithEvents btnProperties As Syncfusion.Windows.Forms.Tools.XPMenus.BarItem
    Friend WithEvents prntKeyTextDisplay As Syncfusion.Windows.Forms.Tools.XPMenus.ParentBarItem
    Friend WithEvents btnPersonalize As Syncfusion.Windows.Forms.Tools.XPMenus.BarItem
    Friend WithEvents ttpVariableScreen As System.Windows.Forms.ToolTip
    Friend WithEvents btnCheck As System.Windows.Forms.Button
    Friend WithEvents hlpVarScreen As System.Windows.Forms.HelpProvider
    Friend WithEvents cmbVariant As System.Windows.Forms.ComboBox
    Friend WithEvents btnDisplayText As Syncfusion.Windows.Forms.Tools.XPMenus.BarItem
    Friend WithEvents btnDisplayTextKey As Syncfusion.Windows.Forms.Tools.XPMenus.BarItem
    Friend WithEvents btnDisplayKeyText As Syncfusion.Windows.Forms.Tools.XPMenus.BarItem
    Friend WithEvents btnDisplayKey As Syncfusion.Windows.Forms.Tools.XPMenus.BarItem
    Friend WithEvents pnlVariables As System.Windows.Forms.Panel
    Friend WithEvents btnDisplayDefault As Syncfusion.Windows.Forms.Tools.XPMenus.BarItem

End Class
