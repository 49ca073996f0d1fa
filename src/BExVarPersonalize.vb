' Implements a dialog for choosing which query variables are personalized and with which
' selections. Each row in the two list views carries a VariableSelections tag holding the
' variable, its selector values and a changed flag. That tag is the shared state that loading,
' moving rows, the selector dialog, display-mode relabelling and OK all read and write. The Friend
' constructor must be used so that the variable container is set before Init and Load run.
' Pressing OK writes changed selections back to the variables, then personalizes the right-hand
' list and unpersonalizes the previously personalized rows left on the left.
Imports com.sap.bi.et.analyzer.api.variables
Imports com.sap.bi.et.Communication
Imports com.sap.bi.et.common
Imports com.sap.bi.et.selector
Imports com.sap.bi.et.selector.api

Public NotInheritable Class BExVarPersonalize
#Region "Member declarations"
    ''' <summary>
    ''' Variable container. cmdOk_Click replaces it with the objects returned by PersonalizeVariable
    ''' and DeletePersonalizeVariable.
    ''' </summary>
    Private pVariables As BExVariables
    Private pVarScreen As BExVarScreen
    Private pTechnicalNames As Boolean
    ''' <summary>
    ''' Caller-supplied table keyed by BExVariable. For non-personalized variables it gives the
    ''' VariableSelections object used as the row tag.
    ''' </summary>
    Private pSelections As Hashtable
    ''' <summary>
    ''' Set only by SetDisplayMode. Until the first change event it keeps the enum's default value,
    ''' and both presentation methods fall back to text in their Case Else branch.
    ''' </summary>
    Private pDisplayMode As BExTechTextDisplay.DisplayMode
    ''' <summary>
    ''' Item and coordinates under the last mouse press on the personalized list, recorded by
    ''' ltvPersonalizedVariables_MouseDown.
    ''' </summary>
    Private pSelectedItem As ListViewItem
    Private pX As Int32
    Private pY As Int32
    Private pSubItemSelected As Int32
    Private pSubItemText As String
#End Region

    ''' <summary>
    ''' actionStart and actionEnd bracket longer actions with a wait cursor and the arrow cursor.
    ''' </summary>
    Private Sub actionStart()
        Cursor = Cursors.WaitCursor
    End Sub

    Private Sub actionEnd()
        Cursor = Cursors.Arrow
    End Sub

    'Begin: Form Events
    Private Sub BExVarPersonalize_Load(ByVal iSender As Object, ByVal iEventArgs As EventArgs) Handles MyBase.Load
        ' With the parameterless constructor the container stays Nothing, so both lists stay
        ' empty.
        If Not pVariables Is Nothing Then
            Dim var As BExVariable
            For Each var In pVariables
                ' Rows go to the left list when the variable is not personalized and to the right
                ' list otherwise.
                If var.Personalized = BExVariable.VariablePersonalization.VP_NOT_PERS Then
                    Dim availItem As ListViewItem = New ListViewItem(New String() {var.Text, var.GetValueAsText(SELTPresentation.TEXT)})
                    ' A Hashtable indexer returns Nothing for a missing key, which the next line
                    ' handles.
                    availItem.Tag = pSelections(var)
                    ' Member-set variables have no entry in the table; their tag is built from the
                    ' variable's current values like a personalized item's.
                    If availItem.Tag Is Nothing Then availItem.Tag = CreateTag(var)
                    ltvAvailableVariables.Items.AddRange(New ListViewItem() {availItem})
                Else
                    Dim persItem As ListViewItem = New ListViewItem(New String() {var.Text, var.GetValueAsText(SELTPresentation.TEXT)})
                    persItem.Tag = CreateTag(var)
                    ltvPersonalizedVariables.Items.AddRange(New ListViewItem() {persItem})
                End If
            Next

            ' Sorting is switched on after all rows are added, so both lists are sorted once.
            ltvPersonalizedVariables.Sorting = SortOrder.Ascending
            ltvAvailableVariables.Sorting = SortOrder.Ascending
            ' Rows were first filled with plain text. This call relabels both columns according to
            ' the current display mode.
            SetTechnicalNames()
        End If
    End Sub

    Private Sub BExVarPersonalize_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Gets the width of the client area
        Dim clientWidth As Int32 = Me.ClientSize.Width
        ' As all the objects have to be equidistant to the form border and so also to the center,
        ' each list takes 45 per cent of the client width.
        Dim listWidth As Int32 = CInt(Math.Floor(clientWidth * 0.45))
        ' Assign first listview location and size #
        Dim controlLocation As Point = ltvAvailableVariables.Location
        controlLocation.X = 8
        ltvAvailableVariables.Location = controlLocation
        ltvAvailableVariables.Width = listWidth
        ' Assign second listview location and size #
        controlLocation = ltvPersonalizedVariables.Location
        ' For example, a client width of 600 gives listWidth floor(270) = 270 and rightSideX 600 -
        ' 8 - 270 = 322, so the right list ends 8 pixels from the border.
        Dim rightSideX As Int32 = clientWidth - 8 - listWidth
        controlLocation.X = rightSideX
        ltvPersonalizedVariables.Location = controlLocation
        ltvPersonalizedVariables.Width = listWidth
        ' Assign label "Personalized variables" location #
        controlLocation = lblPersonalizedVariables.Location
        controlLocation.X = rightSideX
        lblPersonalizedVariables.Location = controlLocation
        ' Assign button "Modify selections..." location #
        controlLocation = cmdModifySelections.Location
        controlLocation.X = rightSideX
        cmdModifySelections.Location = controlLocation
    End Sub

    ''' <summary>
    ''' Builds a documentation URL with an empty release and no message and opens it with the shell.
    ''' Any failure is only traced, and the cursor is reset on both paths.
    ''' </summary>
    Private Sub cmdHelp_Click(ByVal sender As Object, ByVal e As EventArgs)
        actionStart()
        Try
            Dim topic As BExURLServices.BExTopic = BExURLServices.BExTopic.HOW_TO_VARIABLES_PERSONALIZED
            Dim sapRelease As String = String.Empty
            Dim message As Communication.RSR_XLS_RFC.BICS_PROV_T_MESSAGE = Nothing
            Dim target As String = BExURLServices.GetDocuUrl(topic, sapRelease, message)
            System.Diagnostics.Process.Start(target)
            actionEnd()
        Catch ex As Exception
            Trace.WriteLine("Failed in invoking the help")
            actionEnd()
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub cmdModifySelections_Click(ByVal iSender As Object, ByVal iEventArgs As EventArgs) Handles cmdModifySelections.Click
        actionStart()
        If ltvPersonalizedVariables.SelectedItems.Count > 0 Then
            ' VariableSelections is a structure, so this is a copy of the tag. The copy is passed
            ' ByRef to InvokeSelector and has to be stored back in the row.
            Dim persVarSel As VariableSelections = CType(ltvPersonalizedVariables.SelectedItems(0).Tag, VariableSelections)
            ' List-selection and hierarchy-selection variables are never edited here. The
            ' selection-change handler disables the button for them too.
            If persVarSel.Variable.VarType <> BExVariable.VariableType.LIST_SELECTION And _
            persVarSel.Variable.VarType <> BExVariable.VariableType.HIERARCHY_SELECTION Then
                InvokeSelector(persVarSel)
                If persVarSel.selChanged Then
                    ' Without this write-back the edited copy would be lost, and OK would still
                    ' see the old selections with selChanged False.
                    ltvPersonalizedVariables.SelectedItems(0).Tag = persVarSel
                    ' Rerenders the value column from the new selections in the current display
                    ' mode.
                    ltvPersonalizedVariables.SelectedItems(0).SubItems(1).Text = GetValuePresentationFromTag(persVarSel)
                End If
            End If

        End If
        actionEnd()
    End Sub

    Private Sub cmdMoveLeft_Click(ByVal iSender As Object, ByVal iEventargs As EventArgs)
        MoveLeft()
    End Sub

    Private Sub cmdMoveRight_Click(ByVal iSender As Object, ByVal iEventargs As EventArgs)
        MoveRight()
    End Sub

    ''' <summary>
    ''' Works in a fixed order: write changed selections of right-hand rows into their variables,
    ''' personalize all right-hand names in one call, then handle left-hand rows. On any exception
    ''' the error is traced and stored in Tag, and DialogResult becomes Abort.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal iSender As Object, ByVal iEventArgs As EventArgs) Handles cmdOk.Click
        Dim persNames As ArrayList = New ArrayList
        Dim varSel As VariableSelections

        actionStart()

        Try
            ' release to show personalized variables in variable screen property to variables container
            pVariables.Application.Properties.ShowPersVariables = chkShowInVarScreen.Checked
            Dim item As ListViewItem
            For Each item In ltvPersonalizedVariables.Items
                varSel = CType(item.Tag, VariableSelections)
                Dim var As BExVariable = varSel.Variable
                Dim selValues As Selector.api.ISelFullSelectedValues = varSel.Selections
                ' Hierarchy, list and customer-exit variables keep their current values. For the
                ' others, only selections edited in the selector are pushed into the variable.
                If var.VarType <> BExVariable.VariableType.HIERARCHY_SELECTION _
                AndAlso var.VarType <> BExVariable.VariableType.LIST_SELECTION _
                AndAlso var.ParameterSelection <> BExVariable.VariableParameterSelection.CUSTOMER_EXIT Then
                    If varSel.selChanged Then
                        BExVarScreen.setUiSelectorValueToVariable(var, selValues)
                    End If
                End If
                ' Every right-hand row is personalized, whether or not its selections changed.
                persNames.Add(var.Name)
            Next
            ' With an empty right-hand list, PersonalizeVariable is not called.
            If persNames.Count > 0 Then
                pVariables = pVariables.PersonalizeVariable(persNames)
            End If
            For Each item In ltvAvailableVariables.Items
                varSel = CType(item.Tag, VariableSelections)
                Dim var As BExVariable = varSel.Variable
                Dim selValues As Selector.api.ISelFullSelectedValues = varSel.Selections
                If var.VarType <> BExVariable.VariableType.HIERARCHY_SELECTION _
                AndAlso var.VarType <> BExVariable.VariableType.LIST_SELECTION _
                AndAlso var.ParameterSelection <> BExVariable.VariableParameterSelection.CUSTOMER_EXIT Then
                    If varSel.selChanged Then
                        BExVarScreen.setUiSelectorValueToVariable(var, selValues)
                    End If
                End If
                If Not var Is Nothing Then
                    ' Only left-hand variables whose Personalized flag is not VP_NOT_PERS get
                    ' DeletePersonalizeVariable. Rows that were never personalized just keep any
                    ' value written above.
                    If var.Personalized <> BExVariable.VariablePersonalization.VP_NOT_PERS Then
                        pVariables = pVariables.DeletePersonalizeVariable(var.Name)
                    End If
                End If
            Next
            ' Close is only reached when every container call succeeded.
            Me.DialogResult = DialogResult.OK
            Me.Close()
            actionEnd()
        Catch ex As Exception
            Trace.WriteLine("Error occured at BexVarPersonalize.cmdOk: " & ex.ToString())
            Tag = ex
            Me.DialogResult = DialogResult.Abort
        End Try
    End Sub

    Private Sub cmdTechnicalNames_Click(ByVal sender As Object, ByVal e As EventArgs)
        SetTechnicalNames()
    End Sub

    Public Sub New()
        MyBase.New()

        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Fields are assigned before Init because Init reads pVariables.Application. A Nothing
    ''' container would make Init fail.
    ''' </summary>
    Friend Sub New(ByVal iVariableContainer As BExVariables, ByVal iVarSelections As Hashtable, ByVal iVarScreen As BExVarScreen)
        MyBase.New()

        'Diese Methode ist für die Windows Form-Designer erforderlich.
        InitializeComponent()

        'Fügen Sie neuen Konstruktorcode nach InitializeComponent() ein.
        pVariables = iVariableContainer
        pVarScreen = iVarScreen
        pSelections = iVarSelections
        ' SetTechnicalNames inverts this flag on every call, so the call from Load leaves it
        ' False.
        pTechnicalNames = True
        Init()
    End Sub

#Region "PrivateFunctions"
    Private Sub Init()
        lblAvailableVariables.Text = BExVariableTexts.AvailableVariables
        lblPersonalizedVariables.Text = BExVariableTexts.PersonalizedVariables
        cmdOk.Text = BExVariableTexts.Ok
        cmdCancel.Text = BExVariableTexts.Cancel
        lblPersonalize.Text = BExVariableTexts.YouCanPersonalizeSingleVariablesWithASpecificSelection + ". " + BExVariableTexts.PersonalizedVariablesDoNotAppearOnAnyVariableScreensAnymore + ". "
        cmdModifySelections.Text = BExVariableTexts.ModifySelections
        Me.Text = BExVariableTexts.PersonalizeVariables
        clhAvailSelections.Text = BExVariableTexts.Selections
        clhAvailVarDesc.Text = BExVariableTexts.Description
        clhPersSelections.Text = BExVariableTexts.Selections
        clhPersVarDesc.Text = BExVariableTexts.Description
        ltvAvailableVariables.AccessibleDescription = BExVariableTexts.AvailableVariables
        ltvPersonalizedVariables.AccessibleDescription = BExVariableTexts.PersonalizedVariables
        ltvAvailableVariables.AccessibleName = BExVariableTexts.AvailableVariables
        ltvPersonalizedVariables.AccessibleName = BExVariableTexts.PersonalizedVariables
        ' Stays disabled until a suitable personalized row is selected (see
        ' ltvPersonalizedVariables_SelectedIndexChanged).
        cmdModifySelections.Enabled = False
        chkShowInVarScreen.Text = BExVariableTexts.ShowPersonalizedVariablesInVariableScreen
        ' Initial state of the check box. cmdOk_Click writes it back to the same property.
        chkShowInVarScreen.Checked = pVariables.Application.Properties.ShowPersVariables

        btnMoveLeft.Image = BExSharedImageList.SmallImageList.Images(19)
        btnMoveRight.Image = BExSharedImageList.SmallImageList.Images(20)
        SetToolTip()
    End Sub

    ''' <summary>
    ''' Row tag payload. As a value type it is copied on every CType from Tag. selChanged False
    ''' means Selections came from CreateTag or the caller's table, not from the selector dialog.
    ''' </summary>
    Friend Structure VariableSelections
        Friend Variable As BExVariable
        Friend Selections As Selector.api.ISelFullSelectedValues
        Friend selChanged As Boolean
    End Structure

    ''' <summary>
    ''' ByRef so the caller's copy receives the new selections. A second edit starts from the last
    ''' edited selections. A first edit starts from the variable's current values, read into a fresh
    ''' SelSelectedValues.
    ''' </summary>
    Private Sub InvokeSelector(ByRef iTag As VariableSelections)
        Dim Context As SelContext
        Dim UIDialog As com.sap.bi.et.selector.BExSelectorDialog.SelUIDialog
        Dim FullSelValues As ISelFullSelectedValues = New SelSelectedValues("dummy")
        Try
            Context = BExVarScreen.GetSelectorContext(iTag.Variable)
            UIDialog = New com.sap.bi.et.selector.BExSelectorDialog.SelUIDialog
            UIDialog.SelectorContext = Context
            ' Metadata loaded is reset on the context before the dialog is shown.
            UIDialog.SelectorContext.SelectionObject.MetaDataLoaded = False
            If iTag.selChanged Then
                UIDialog.Selections = iTag.Selections
            Else
                BExVarScreen.GetSelectorSelectionFromVariable(iTag.Variable, FullSelValues, pVariables)
                UIDialog.Selections = FullSelValues
            End If

            ' Cancelling the selector leaves the tag unchanged, including selChanged.
            If UIDialog.ShowSelector Then
                iTag.Selections = UIDialog.Selections
                iTag.selChanged = True
            End If
        Catch ex As com.sap.bi.et.analyzer.api.BExApplication.BExConnectionLostException
            Me.DialogResult = System.Windows.Forms.DialogResult.Abort
            Me.Tag = ex
        End Try
    End Sub

    Private Sub ltvPersonalizedVariables_MouseDown(ByVal iSender As Object, ByVal iEventArgs As MouseEventArgs) Handles ltvPersonalizedVariables.MouseDown
        pSelectedItem = ltvPersonalizedVariables.GetItemAt(iEventArgs.X, iEventArgs.Y)
        pX = iEventArgs.X
        pY = iEventArgs.Y

    End Sub   'ltvPersonalizedVariables_MouseDown

    Private Sub ltvPersonalizedVariables_SelectedIndexChanged(ByVal iSender As Object, ByVal iEventArgs As EventArgs) Handles ltvPersonalizedVariables.SelectedIndexChanged
        If ltvPersonalizedVariables.SelectedItems.Count > 0 Then
            Dim persVarSel As VariableSelections = CType(ltvPersonalizedVariables.SelectedItems(0).Tag, VariableSelections)
            Dim var As BExVariable = persVarSel.Variable
            ' Modify is enabled only for variables that are neither list- nor hierarchy-selection
            ' and whose HelpAvailable field is "X".
            If var.VarType <> BExVariable.VariableType.LIST_SELECTION AndAlso _
            var.VarType <> BExVariable.VariableType.HIERARCHY_SELECTION AndAlso _
            var.HelpAvailable = "X" Then
                cmdModifySelections.Enabled = True
            Else
                cmdModifySelections.Enabled = False
            End If
        Else
            cmdModifySelections.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Moves the selected personalized row to the end of the available list with its texts and tag.
    ''' The neighbouring row is then selected: removing index 2 of 3 clamps ind to 1, and removing
    ''' the only row gives -1, so nothing is selected.
    ''' </summary>
    Private Sub MoveLeft()
        If ltvPersonalizedVariables.SelectedItems.Count <> 0 Then
            Dim availItem As ListViewItem = New ListViewItem(New String() {ltvPersonalizedVariables.SelectedItems(0).SubItems(0).Text, ltvPersonalizedVariables.SelectedItems(0).SubItems(1).Text})
            availItem.Tag = ltvPersonalizedVariables.SelectedItems(0).Tag
            ltvAvailableVariables.Items.AddRange(New ListViewItem() {availItem})

            Dim ind As Int32 = ltvPersonalizedVariables.SelectedItems(0).Index
            ltvPersonalizedVariables.SelectedItems(0).Remove()
            If ind > ltvPersonalizedVariables.Items.Count - 1 Then
                ind = ltvPersonalizedVariables.Items.Count - 1
            End If
            If ind >= 0 Then
                ltvPersonalizedVariables.Items(ind).Selected = True
                ltvPersonalizedVariables.Items(ind).Focused = True
            End If

            availItem.Selected = True
            availItem.Focused = True
        End If
    End Sub

    ''' <summary>
    ''' Moves the selected available row to the personalized list. The loop finds a personalized row
    ''' with the same variable name, so that the right-hand list keeps at most one row per name.
    ''' </summary>
    Private Sub MoveRight()
        Dim existItem As ListViewItem = Nothing
        Dim persItem As ListViewItem = Nothing
        Dim existVarIndex As Int32 = -1
        If ltvAvailableVariables.SelectedItems.Count <> 0 Then
            Dim availVarSel As VariableSelections = CType(ltvAvailableVariables.SelectedItems(0).Tag, VariableSelections)
            Dim existVarSel As VariableSelections   'for loop
            Dim var As BExVariable = availVarSel.Variable

            'Check for existing personalized variable of the same name, remove it if it exists
            For i As Int32 = 0 To ltvPersonalizedVariables.Items.Count - 1
                existVarSel = CType(ltvPersonalizedVariables.Items(i).Tag, VariableSelections)
                If existVarSel.Variable.Name.Equals(var.Name) Then
                    existVarIndex = i
                    Exit For
                End If
            Next
            ' The matching row is copied before removal, because its index is no longer valid
            ' after Remove.
            If existVarIndex >= 0 Then
                existItem = New ListViewItem(New String() {ltvPersonalizedVariables.Items(existVarIndex).SubItems(0).Text, ltvPersonalizedVariables.Items(existVarIndex).SubItems(1).Text})
                existItem.Tag = ltvPersonalizedVariables.Items(existVarIndex).Tag
                ltvPersonalizedVariables.Items(existVarIndex).Remove()
            End If

            persItem = New ListViewItem(New String() {ltvAvailableVariables.SelectedItems(0).SubItems(0).Text, ltvAvailableVariables.SelectedItems(0).SubItems(1).Text})
            persItem.Tag = ltvAvailableVariables.SelectedItems(0).Tag
            Dim ind As Int32 = ltvAvailableVariables.SelectedItems(0).Index
            ltvAvailableVariables.SelectedItems(0).Remove()
            ' Same neighbour selection as in MoveLeft. The ind value is clamped to the last
            ' remaining row, or -1 when the list is empty.
            If ind > ltvAvailableVariables.Items.Count - 1 Then
                ind = ltvAvailableVariables.Items.Count - 1
            End If
            If ind >= 0 Then
                ltvAvailableVariables.Items(ind).Selected = True
                ltvAvailableVariables.Items(ind).Focused = True
            End If
            ltvPersonalizedVariables.Items.AddRange(New ListViewItem() {persItem})
            persItem.Selected = True
            persItem.Focused = True

            ' The displaced personalized row is added to the available list only after the new row
            ' has moved, so both lists keep the variable once.
            If existVarIndex >= 0 Then
                ltvAvailableVariables.Items.AddRange(New ListViewItem() {existItem})
            End If

        End If
    End Sub

    Private Sub pcbTechnicalNames_Click(ByVal sender As Object, ByVal e As EventArgs)
        SetTechnicalNames()
    End Sub

    Private Sub btnMoveRight_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnMoveRight.Click
        MoveRight()
    End Sub

    Private Sub btnMoveLeft_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnMoveLeft.Click
        MoveLeft()
    End Sub

    ''' <summary>
    ''' Handler for the display-mode control. It stores the mode and relabels every row.
    ''' </summary>
    Private Sub SetDisplayMode(ByVal iMode As BExTechTextDisplay.DisplayMode) Handles ctlDisplayMode.DisplayModeChanged
        pDisplayMode = iMode
        SetTechnicalNames()
    End Sub

    ''' <summary>
    ''' Builds a name label from a text and a key. For text "Region" and key "REG": Key gives "REG",
    ''' KeyText "[REG] Region", Text "Region", TextKey "Region [REG]".
    ''' </summary>
    Private Function GetPresentation(ByVal iText As String, ByVal iKey As String) As String

        Select Case pDisplayMode
            Case BExTechTextDisplay.DisplayMode.Key
                Return iKey
            Case BExTechTextDisplay.DisplayMode.KeyText
                Return "[" & iKey & "] " & iText
            Case BExTechTextDisplay.DisplayMode.Text
                Return iText
            Case BExTechTextDisplay.DisplayMode.TextKey
                Return iText & " [" & iKey & "]"
            Case Else
                Return iText
        End Select
    End Function

    ''' <summary>
    ''' Maps the display mode to a SELTPresentation. Edited selections of editable types are
    ''' rendered by putting them into the variable temporarily. Everything else is rendered from the
    ''' variable's current values, and a Nothing selection set yields an empty string.
    ''' </summary>
    Private Function GetValuePresentationFromTag(ByVal iTag As VariableSelections) As String
        Dim bVar As BExVariable = iTag.Variable
        Dim selValues As Selector.api.ISelFullSelectedValues = iTag.Selections
        Dim presentation As SELTPresentation
        Select Case pDisplayMode
            Case BExTechTextDisplay.DisplayMode.Key
                presentation = SELTPresentation.ID
            Case BExTechTextDisplay.DisplayMode.KeyText
                presentation = SELTPresentation.ID_AND_DESC
            Case BExTechTextDisplay.DisplayMode.Text
                presentation = SELTPresentation.TEXT
            Case BExTechTextDisplay.DisplayMode.TextKey
                presentation = SELTPresentation.DESC_AND_ID
            Case Else
                presentation = SELTPresentation.TEXT
        End Select
        If bVar.VarType <> BExVariable.VariableType.HIERARCHY_SELECTION _
        AndAlso bVar.VarType <> BExVariable.VariableType.LIST_SELECTION _
        AndAlso bVar.ParameterSelection <> BExVariable.VariableParameterSelection.CUSTOMER_EXIT _
        AndAlso iTag.selChanged Then
            If selValues Is Nothing Then
                Return ""
            Else
                Dim originalValues As BExValues = bVar.VariableValues
                Dim newValues As BExValues = New BExValues(bVar)
                BExVarScreen.setUiSelectorValueToVariable(bVar, iTag.Selections)
                GetValuePresentationFromTag = bVar.GetValueAsText(presentation)
                ' Restores the variable's values after rendering, so unconfirmed selector edits do
                ' not stay in the variable if the dialog is cancelled.
                bVar.setBExValues(originalValues)
            End If
        Else
            Return iTag.Variable.GetValueAsText(presentation)
        End If

    End Function

    ''' <summary>
    ''' Converts each value of the variable into a selector value. The NC fields take the same
    ''' internal low and high and the external texts. A variable without values gives an empty
    ''' collection, and selChanged stays False.
    ''' </summary>
    Private Function CreateTag(ByVal iVariable As BExVariable) As VariableSelections
        Dim selVal As ISelFullSelectedValue
        Dim selValues As Selector.api.ISelFullSelectedValues = New SelSelectedValues("dummy")

        Dim bVal As BExValue
        For Each bVal In iVariable.VariableValues
            selVal = New SelSelectedValue()
            selVal.ValueLowInt = bVal.GetValue.LowInt
            selVal.ValueHighInt = bVal.GetValue.HighInt
            selVal.ValueLowText = bVal.GetValue.VarLowText
            selVal.ValueHighText = bVal.GetValue.VarHighText
            selVal.ValueHighExtNC = bVal.GetValue.VarHighExt
            selVal.ValueHighIntNC = bVal.GetValue.HighInt
            selVal.ValueLowExtNC = bVal.GetValue.VarLowExt
            selVal.ValueLowIntNC = bVal.GetValue.LowInt
            selVal.ValueOperator = bVal.GetValue.Operator
            selVal.ValueSign = bVal.GetValue.Sign
            selValues.Add(selVal)
        Next
        Dim varSel As VariableSelections = New VariableSelections
        varSel.Variable = iVariable
        varSel.Selections = selValues

        Return varSel
    End Function

    ''' <summary>
    ''' Sets tooltip, accessible description and accessible name of each control to the same text.
    ''' SetTechnicalNames calls it again after relabelling.
    ''' </summary>
    Private Sub SetToolTip()
        ttpPersonalizeVariables.SetToolTip(btnMoveRight, BExVariableTexts.MoveSelectedVariableToPersonalizedVariableCollection)
        btnMoveRight.AccessibleDescription = BExVariableTexts.MoveSelectedVariableToPersonalizedVariableCollection
        btnMoveRight.AccessibleName = BExVariableTexts.MoveSelectedVariableToPersonalizedVariableCollection

        ttpPersonalizeVariables.SetToolTip(btnMoveLeft, BExVariableTexts.MovePersonalizedVariableToAvailableVariableCollection)
        btnMoveLeft.AccessibleDescription = BExVariableTexts.MovePersonalizedVariableToAvailableVariableCollection
        btnMoveLeft.AccessibleName = BExVariableTexts.MovePersonalizedVariableToAvailableVariableCollection

        ttpPersonalizeVariables.SetToolTip(ctlDisplayMode, BExVariableTexts.DisplayTechnicalNamesAndDescriptions)
        ctlDisplayMode.AccessibleDescription = BExVariableTexts.DisplayTechnicalNamesAndDescriptions
        ctlDisplayMode.AccessibleName = BExVariableTexts.DisplayTechnicalNamesAndDescriptions
    End Sub

    ''' <summary>
    ''' Recomputes both columns of every row in both lists from its tag. It runs after Load and
    ''' after each display-mode change.
    ''' </summary>
    Private Sub SetTechnicalNames()
        Dim varSel As New VariableSelections

        pTechnicalNames = Not pTechnicalNames
        Dim lvItem As Windows.Forms.ListViewItem
        For Each lvItem In ltvAvailableVariables.Items
            varSel = CType(lvItem.Tag, VariableSelections)
            lvItem.SubItems(0).Text = GetPresentation(varSel.Variable.Text, varSel.Variable.Name)
            lvItem.SubItems(1).Text = GetValuePresentationFromTag(varSel)
        Next

        For Each lvItem In ltvPersonalizedVariables.Items
            varSel = CType(lvItem.Tag, VariableSelections)
            lvItem.SubItems(0).Text = GetPresentation(varSel.Variable.Text, varSel.Variable.Name)
            lvItem.SubItems(1).Text = GetValuePresentationFromTag(varSel)
        Next

        SetToolTip()
    End Sub

#End Region


    ''' <summary>
    ''' While a list has focus, Enter triggers its move button, and the first row is selected when
    ''' none is. Losing focus returns Enter to OK.
    ''' </summary>
    Private Sub ltvAvailableVariables_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ltvAvailableVariables.GotFocus
        AcceptButton = btnMoveRight
        If ltvAvailableVariables.SelectedItems.Count = 0 AndAlso ltvAvailableVariables.Items.Count > 0 Then
            ltvAvailableVariables.Items(0).Selected = True
            ltvAvailableVariables.Items(0).Focused = True
        End If
    End Sub

    Private Sub ltvAvailableVariables_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ltvAvailableVariables.LostFocus
        AcceptButton = cmdOk
    End Sub
    Private Sub ltvPersonalizedVariables_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ltvPersonalizedVariables.GotFocus
        AcceptButton = btnMoveLeft
        If ltvPersonalizedVariables.SelectedItems.Count = 0 AndAlso ltvPersonalizedVariables.Items.Count > 0 Then
            ltvPersonalizedVariables.Items(0).Selected = True
            ltvPersonalizedVariables.Items(0).Focused = True
        End If
    End Sub

    Private Sub ltvPersonalizedVariables_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ltvPersonalizedVariables.LostFocus
        AcceptButton = cmdOk
    End Sub

    Private Sub BExVarPersonalize_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Me.Width = Me.Width + 2 ' Because otherwise the second column of list is cut by one pixel.
        Trace.WriteLine("VarPersonalize adapt Width: " & Me.Width)
    End Sub
End Class
