' Stand-in for a commercial toolbar library (XP-style toolbars and menus) that cannot be had here.
' It keeps the names the variable screen uses and draws the toolbar with a ToolStrip: one button per
' item, a split button with a drop-down for a parent item, shortcuts caught on the toolbar's form.

Namespace Syncfusion.Drawing

    ''' <summary>Background fill of a toolbar; the stand-in keeps the system look.</summary>
    Public Class BrushInfo
    End Class

End Namespace

Namespace Syncfusion.Windows.Forms

    Public Enum VisualStyle
        Office2003
    End Enum

End Namespace

Namespace Syncfusion.Windows.Forms.Tools.XPMenus

    Public Enum ParentBarItemStyle
        Popup
    End Enum

    ''' <summary>A list that tells its owner when items were added.</summary>
    Public Class NotifyList(Of T)
        Inherits List(Of T)

        Private ReadOnly pOnChange As Action

        Friend Sub New(ByVal iOnChange As Action)
            pOnChange = iOnChange
        End Sub

        Public Shadows Sub AddRange(ByVal iItems As IEnumerable(Of T))
            MyBase.AddRange(iItems)
            pOnChange()
        End Sub

    End Class

    ''' <summary>
    ''' A toolbar command. Its state lives here; the ToolStrip item that shows it (View) follows
    ''' every change at once.
    ''' </summary>
    Public Class BarItem
        Inherits System.ComponentModel.Component

        Private pText As String = ""
        Private pTooltip As String = ""
        Private pEnabled As Boolean = True
        Private pChecked As Boolean
        Private pVisible As Boolean = True
        Private pImageIndex As Integer = -1
        Private pImageList As ImageList
        Friend View As ToolStripItem

        Public Event Click As EventHandler

        Public Property CategoryIndex As Integer
        Public Property ID As String
        Public Property Shortcut As Shortcut

        Public Property Text As String
            Get
                Return pText
            End Get
            Set(ByVal value As String)
                pText = value : Apply()
            End Set
        End Property

        Public Property Tooltip As String
            Get
                Return pTooltip
            End Get
            Set(ByVal value As String)
                pTooltip = value : Apply()
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return pEnabled
            End Get
            Set(ByVal value As Boolean)
                pEnabled = value : Apply()
            End Set
        End Property

        Public Property Checked As Boolean
            Get
                Return pChecked
            End Get
            Set(ByVal value As Boolean)
                pChecked = value : Apply()
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return pVisible
            End Get
            Set(ByVal value As Boolean)
                pVisible = value : Apply()
            End Set
        End Property

        Public Property ImageIndex As Integer
            Get
                Return pImageIndex
            End Get
            Set(ByVal value As Integer)
                pImageIndex = value : Apply()
            End Set
        End Property

        Public Property ImageList As ImageList
            Get
                Return pImageList
            End Get
            Set(ByVal value As ImageList)
                pImageList = value : Apply()
            End Set
        End Property

        ''' <summary>Raises Click when the item is enabled.</summary>
        Public Sub PerformClick()
            If pEnabled Then RaiseEvent Click(Me, EventArgs.Empty)
        End Sub

        ''' <summary>The toolbar button that shows this item.</summary>
        Friend Overridable Function CreateView() As ToolStripItem
            Dim lButton As New ToolStripButton With {.AutoToolTip = False, .DisplayStyle = ToolStripItemDisplayStyle.Image}
            AddHandler lButton.Click, Sub(s, e) PerformClick()
            Return lButton
        End Function

        Friend Overridable Sub Attach(ByVal iView As ToolStripItem)
            View = iView
            Apply()
        End Sub

        Private Sub Apply()
            If View Is Nothing Then Return
            View.Text = pText
            View.ToolTipText = pTooltip
            View.Enabled = pEnabled
            View.Visible = pVisible
            If pImageList IsNot Nothing AndAlso pImageIndex >= 0 AndAlso pImageIndex < pImageList.Images.Count Then
                View.Image = pImageList.Images(pImageIndex)
            Else
                View.Image = Nothing
            End If
            If TypeOf View Is ToolStripButton Then CType(View, ToolStripButton).Checked = pChecked
            If TypeOf View Is ToolStripMenuItem Then CType(View, ToolStripMenuItem).Checked = pChecked
        End Sub

    End Class

    ''' <summary>An item with sub-items, shown as a split button: the face raises its own Click, the arrow opens the sub-items.</summary>
    Public Class ParentBarItem
        Inherits BarItem

        Public ReadOnly Property Items As New NotifyList(Of BarItem)(Sub() Attach(View))
        Public Property ParentStyle As ParentBarItemStyle
        Public Property Style As Syncfusion.Windows.Forms.VisualStyle

        Friend Overrides Function CreateView() As ToolStripItem
            Dim lButton As New ToolStripSplitButton With {.AutoToolTip = False, .DisplayStyle = ToolStripItemDisplayStyle.Image}
            AddHandler lButton.ButtonClick, Sub(s, e) PerformClick()
            Return lButton
        End Function

        Friend Overrides Sub Attach(ByVal iView As ToolStripItem)
            MyBase.Attach(iView)
            Dim lDropDown As ToolStripDropDownItem = TryCast(iView, ToolStripDropDownItem)
            If lDropDown Is Nothing Then Return
            lDropDown.DropDownItems.Clear()
            For Each lChild As BarItem In Items
                Dim lMenuItem As New ToolStripMenuItem
                AddHandler lMenuItem.Click, Sub(s, e) lChild.PerformClick()
                lDropDown.DropDownItems.Add(lMenuItem)
                lChild.Attach(lMenuItem)
            Next
        End Sub

    End Class

    ''' <summary>
    ''' The toolbar. Items and SeparatorIndices rebuild it when added to; an item's Shortcut pressed
    ''' anywhere on the toolbar's form raises the item's Click (a message filter, so the focus may be
    ''' in any control of the form).
    ''' </summary>
    Public Class XPToolBar
        Inherits ToolStrip
        Implements IMessageFilter

        Private Const cWmKeyDown As Integer = &H100
        Private Const cWmSysKeyDown As Integer = &H104

        Public Shadows ReadOnly Property Items As New NotifyList(Of BarItem)(AddressOf Rebuild)
        Public ReadOnly Property SeparatorIndices As New NotifyList(Of Integer)(AddressOf Rebuild)
        Public Property BackgroundColor As Syncfusion.Drawing.BrushInfo

        Public Sub New()
            MyBase.New()
            Dock = DockStyle.None
            GripStyle = ToolStripGripStyle.Hidden
            AutoSize = False
        End Sub

        Private Sub Rebuild()
            MyBase.Items.Clear()
            For lIndex As Integer = 0 To Items.Count - 1
                If SeparatorIndices.Contains(lIndex) Then MyBase.Items.Add(New ToolStripSeparator)
                Dim lView As ToolStripItem = Items(lIndex).CreateView()
                MyBase.Items.Add(lView)
                Items(lIndex).Attach(lView)
            Next
        End Sub

        Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
            MyBase.OnHandleCreated(e)
            Application.AddMessageFilter(Me)
        End Sub

        Protected Overrides Sub OnHandleDestroyed(ByVal e As EventArgs)
            Application.RemoveMessageFilter(Me)
            MyBase.OnHandleDestroyed(e)
        End Sub

        Private Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
            If m.Msg <> cWmKeyDown AndAlso m.Msg <> cWmSysKeyDown Then Return False
            Dim lTarget As Control = Control.FromChildHandle(m.HWnd)
            If lTarget Is Nothing OrElse lTarget.FindForm() IsNot FindForm() Then Return False
            Dim lKeys As Keys = CType(m.WParam.ToInt32() And &HFFFF, Keys) Or Control.ModifierKeys
            For Each lItem As BarItem In Items.Concat(Items.OfType(Of ParentBarItem).SelectMany(Function(p) p.Items))
                If lItem.Shortcut <> Shortcut.None AndAlso CInt(lItem.Shortcut) = CInt(lKeys) AndAlso lItem.Enabled AndAlso lItem.Visible Then
                    lItem.PerformClick()
                    Return True
                End If
            Next
            Return False
        End Function

    End Class

End Namespace
