' Provides a toolbar control for choosing how entries are labelled: text, key, either combination,
' or the default. A drop-down menu holds one item per mode, and every choice goes through
' ChangeDisplayMode. ChangeDisplayMode keeps exactly one item checked and raises
' DisplayModeChanged for the owner to react to. Clicking the toolbar button itself steps to the
' next mode, reading the current mode from which item is checked. SetDefaultMode lets the owner
' set the starting mode through the same path.
Imports com.sap.bi.et.common

Public Class BExTechTextDisplay

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        InitDisplayMenu()
    End Sub

    ''' <summary>
    ''' Raised on every change, including the one from SetDefaultMode, and also when the chosen mode
    ''' equals the current one.
    ''' </summary>
    Friend Event DisplayModeChanged(ByVal iMode As DisplayMode)

    Friend Sub SetDefaultMode(ByVal iMode As DisplayMode)
        ChangeDisplayMode(iMode)
    End Sub

    Private WithEvents tbiDescription As New MenuItem
    Private WithEvents tbiTechnicalName As New MenuItem
    Private WithEvents tbiDescTechName As New MenuItem
    Private WithEvents tbiTechNameDesc As New MenuItem
    Private WithEvents tbiDefault As New MenuItem
    Private WithEvents ctxDisplayMenu As ContextMenu

    ''' <summary>
    ''' All checkmarks are cleared before one is set, so exactly one stays checked. The toolbar
    ''' cycle depends on that to know the current mode.
    ''' </summary>
    Private Sub ChangeDisplayMode(ByVal iNewMode As DisplayMode)
        tbiDescription.Checked = False
        tbiDescTechName.Checked = False
        tbiTechNameDesc.Checked = False
        tbiTechnicalName.Checked = False
        tbiDefault.Checked = False

        GetDisplayModeButton(iNewMode).Checked = True

        RaiseEvent DisplayModeChanged(iNewMode)
    End Sub

    ''' <summary>
    ''' Default1, and any value not listed, maps to the default item.
    ''' </summary>
    Private Function GetDisplayModeButton(ByVal iMode As DisplayMode) As MenuItem
        Select Case iMode
            Case DisplayMode.Key
                Return tbiTechnicalName
            Case DisplayMode.KeyText
                Return tbiTechNameDesc
            Case DisplayMode.Text
                Return tbiDescription
            Case DisplayMode.TextKey
                Return tbiDescTechName
            Case Else
                Return tbiDefault
        End Select
    End Function

    Private Sub InitDisplayMenu()
        Me.tbiDefault.Text = BExVariableTexts.Default + "(" + BExVariableTexts.Description + ")"
        Me.tbiDescription.Text = BExVariableTexts.Text
        Me.tbiTechnicalName.Text = BExVariableTexts.Key
        Me.tbiDescTechName.Text = BExVariableTexts.TextAndKey
        Me.tbiTechNameDesc.Text = BExVariableTexts.KeyAndText

        ' The array order sets the order in which the items appear in the drop-down.
        Me.ctxDisplayMenu = New ContextMenu(New MenuItem() {Me.tbiDefault, Me.tbiDescription, Me.tbiTechnicalName, Me.tbiDescTechName, Me.tbiTechNameDesc})
        Me.tblTechButton.DropDownMenu = Me.ctxDisplayMenu

        Me.tlbTechName.ImageList = BExSharedImageList.SmallImageList

        Me.tblTechButton.ImageIndex = 30 'Description as default - this _must_ be in sync with the tbiDefault.
    End Sub

    Friend Enum DisplayMode
        Default1
        Text
        Key
        TextKey
        KeyText
    End Enum

    Private Sub tbiDescription_Click(ByVal iSender As Object, ByVal iEventArgs As EventArgs) Handles tbiDescription.Click
        ChangeDisplayMode(DisplayMode.Text)
    End Sub

    Private Sub tbiDescTechName_Click(ByVal iSender As Object, ByVal iEventArgs As EventArgs) Handles tbiDescTechName.Click
        ChangeDisplayMode(DisplayMode.TextKey)
    End Sub

    Private Sub tbiTechnicalName_Click(ByVal iSender As Object, ByVal iEventArgs As EventArgs) Handles tbiTechnicalName.Click
        ChangeDisplayMode(DisplayMode.Key)
    End Sub

    Private Sub tbiTechNameDesc_Click(ByVal iSender As Object, ByVal iEventArgs As EventArgs) Handles tbiTechNameDesc.Click
        ChangeDisplayMode(DisplayMode.KeyText)
    End Sub

    Private Sub tbiDefault_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbiDefault.Click
        ChangeDisplayMode(DisplayMode.Default1)
    End Sub

    ''' <summary>
    ''' Steps through a fixed cycle: Text, KeyText, TextKey, Key, Default1, then back to Text. The
    ''' Else branch covers Default1, and also the case where nothing is checked yet because no mode
    ''' was set. For example, with Key checked, a click selects Default1; a second click reaches
    ''' Else and selects Text.
    ''' </summary>
    Private Sub tlbTechName_ButtonClick(ByVal iSender As Object, ByVal iEventArgs As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tlbTechName.ButtonClick
        ' Toggle the Description/Technical Name buttons
        If Me.tbiDescription.Checked Then
            ChangeDisplayMode(DisplayMode.KeyText)
        ElseIf Me.tbiTechNameDesc.Checked Then
            ChangeDisplayMode(DisplayMode.TextKey)
        ElseIf Me.tbiDescTechName.Checked Then
            ChangeDisplayMode(DisplayMode.Key)
        ElseIf Me.tbiTechnicalName.Checked Then
            ChangeDisplayMode(DisplayMode.Default1)
        Else
            ChangeDisplayMode(DisplayMode.Text)
        End If
    End Sub

    ''' <summary>
    ''' Focus received by the control is passed on to the toolbar, so keyboard input reaches the
    ''' button.
    ''' </summary>
    Private Sub BExTechTextDisplay_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.GotFocus

        Me.tlbTechName.Focus()

    End Sub
End Class
