' Shows a dialog that saves a new variable variant or overwrites an existing one, working on the
' BExVariables and BExVarScreen passed to the constructor. The constructor chooses create mode
' (empty key) or edit mode and prefills the fields. When both BExUtil switches are on, it also
' offers a collapsible table of variables whose check boxes mark variables for exclusion, and
' every box change is mirrored into pVariantSelection. On OK, cmdOk_Click picks a save path, turns
' that selection into a list through CreateExcludeVariablesList, updates the default variant and
' raises OkPressed. adaptEditability runs again after each text or check change, so the OK button
' and the Enter key always match the inputs.
Imports com.sap.bi.et.analyzer.api
Imports com.sap.bi.et.analyzer.api.variables
Imports com.sap.bi.et.common

<CLSCompliant(False)> _
Public Class BExSaveVariant
    Inherits Form

#Region "Members"
    Private pVariables As variables.BExVariables
    Private pVarScreen As BExVarScreen
    Private pSaveAsMode As Boolean
    ''' <summary>
    ''' Keys are VariableDetails with a provider name and a variable name, one per table row; the
    ''' Boolean value is that row's box state, and True means the variable goes into the exclusion
    ''' list. Common variables are keyed under the CommonVariables text, not an empty provider name.
    ''' </summary>
    Private pVariantSelection As Hashtable = New Hashtable 'stores which variables are selected for a variant
    Private pSortedVariablesList As SortedList 'stores all variables of variables screen
    ''' <summary>
    ''' True while the exclusion table is expanded; btnExpandCollapse_Click toggles it, and the Load
    ''' handler reads it.
    ''' </summary>
    Private pExcludeListVisible As Boolean = False
    Private pExpandCollapse As Object
    ''' <summary>
    ''' Variable list stored for the variant being edited, read through GetVariant; it stays Nothing
    ''' in create mode or when nothing is stored, and then every row starts unchecked.
    ''' </summary>
    Private pVariant As ArrayList
#End Region 'Members

#Region "Events"

    ''' <summary>
    ''' Raised only after a save has gone through, with the final technical name (a generated one
    ''' for a new user variant) and the description.
    ''' </summary>
    Public Event OkPressed(ByVal iKey As String, ByVal iDescription As String)
    Public Event CancelPressed()
    ''' <summary>
    ''' Raised when the exclusion table collapses; the form handles it itself and shrinks back to
    ''' its minimum size.
    ''' </summary>
    Public Event ResizeControl(ByVal iWidth As Integer, ByVal iHeight As Integer)
#End Region 'Events

#Region "Constructors"
    ''' <summary>
    ''' Designer constructor: no variables or screen are attached here.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.cmdOk.Enabled = False
    End Sub

    ''' <summary>
    ''' An empty iKey opens create mode; any other key opens edit mode for that variant, with iText
    ''' as its description. iVarScreen supplies the current default variant, the sorted variable
    ''' list and the data providers.
    ''' </summary>
    Public Sub New(ByRef iVariables As variables.BExVariables, _
                   ByRef iVarScreen As BExVarScreen, _
                   Optional ByVal iKey As String = "", _
                   Optional ByVal iText As String = "")
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        pVariables = iVariables
        pVarScreen = iVarScreen

        Me.Text = BExVariableTexts.SaveWindowTitleNew ' "Save Variant"
        Me.lblName.Text = BExVariableTexts.TechnicalName + " (*)" '"Technical Name (*)"
        Me.lblDescription.Text = BExVariableTexts.Description + " (*)" ' "Description (*)"
        Me.cbxUseAsDefault.Text = BExVariableTexts.UseAsDefaultVariant '"Use as default variant"
        Me.cbxUserVariant.Text = BExVariableTexts.SaveAsUserVariant '"Save as user variant"
        Me.cmdOk.Text = BExVariableTexts.Save '"Save Variant"
        cmdOk.Enabled = False
        Me.cmdCancel.Text = BExVariableTexts.Cancel '"Cancel"
        Me.cmdSaveDefault.Text = BExVariableTexts.SaveSettingForInitialVariant '"Save Default"

        ' Technical name, default and user-variant options appear only with the global variants
        ' switch; without it, cmdOk_Click always takes the savePersonalVariant path.
        lblName.Visible = BExUtil.isActive700_ANA_02_GLOB_VARIANTS
        tBxName.Visible = BExUtil.isActive700_ANA_02_GLOB_VARIANTS
        cbxUseAsDefault.Visible = BExUtil.isActive700_ANA_02_GLOB_VARIANTS
        cbxUserVariant.Visible = BExUtil.isActive700_ANA_02_GLOB_VARIANTS
        cbxUseAsDefault.Checked = False
        ' New variants start as user variants, whose name is generated on save.
        cbxUserVariant.Checked = True
        ttpAll.SetToolTip(cmdSaveDefault, BExVariableTexts.SaveSettingForInitialVariantTtp)

        btnExpandCollapse.ImageList = BExSharedImageList.SmallImageList
        btnExpandCollapse.ImageIndex = 384
        ttpAll.SetToolTip(btnExpandCollapse, BExVariableTexts.SelectVariablesForExclusion)

        If iKey.Equals("") Then
            pSaveAsMode = True
        Else
            pSaveAsMode = False
            Me.tBxName.Text = iKey
            Me.txtDescription.Text = iText
            If (iKey.Equals(pVarScreen.CurrentDefaultVariant)) Then
                Me.cbxUseAsDefault.Checked = True
            End If
            ' Only keys with the !PERS prefix, the form savePersonalVariant generates, count as
            ' user variants; any other key unticks the box.
            If (Not iKey.StartsWith("!PERS")) Then
                Me.cbxUserVariant.Checked = False
            End If
        End If
        If Not pSaveAsMode Then
            Me.Text = BExVariableTexts.SaveWindowTitleEdit 'changeVariant
            Me.cmdOk.Enabled = True
            ' Saving only the default setting needs an existing variant, so this button is hidden
            ' in create mode.
            cmdSaveDefault.Visible = BExUtil.isActive700_ANA_02_GLOB_VARIANTS
        Else
            cmdSaveDefault.Visible = False
        End If

        ' The exclusion table needs both switches; in edit mode with a stored list it opens
        ' already expanded, with the boxes prefilled through GetSelection.
        If BExUtil.isActiveANA_ENH_VARIANT_SAVE AndAlso BExUtil.isActive700_ANA_02_GLOB_VARIANTS Then
            pSortedVariablesList = iVarScreen.SortedVariablesList
            btnExpandCollapse.Visible = True
            lblSelect_ExclusionList.Text = BExVariableTexts.SelectVariablesForExclusion
            lblSelect_ExclusionList.Visible = True
            If Not iKey = "" Then
                pVariant = pVariables.GetVariant(iKey)
                If pVariant Is Nothing Then
                    pExcludeListVisible = False
                    pVariantSelection.Clear()
                    btnExpandCollapse.ImageList = BExSharedImageList.SmallImageList
                    btnExpandCollapse.ImageIndex = 384
                Else
                    pExcludeListVisible = True
                    pVariantSelection.Clear()
                    InitializeVariablesPanel()
                    pnlVariables.Visible = True
                    btnExpandCollapse.ImageList = BExSharedImageList.SmallImageList
                    btnExpandCollapse.ImageIndex = 364
                End If
            Else
                btnExpandCollapse.ImageList = BExSharedImageList.SmallImageList
                btnExpandCollapse.ImageIndex = 384
            End If
        Else
            btnExpandCollapse.Visible = False
            lblSelect_ExclusionList.Visible = False
        End If
        ' Runs last so that OK and the accept button reflect the prefilled name and description;
        ' in edit mode with an empty description OK stays disabled.
        adaptEditability()
    End Sub
#End Region 'Constructors

#Region "Private Methods"
    ''' <summary>
    ''' Paired with actionEnd; cmdOk_Click skips actionEnd when it closes the form.
    ''' </summary>
    Private Sub actionStart()
        Cursor = Cursors.WaitCursor
    End Sub

    Private Sub actionEnd()
        Cursor = Cursors.Arrow
    End Sub

    ''' <summary>Returns False when the user declines to save under an existing description.</summary>
    Private Function savePersonalVariant() As Boolean
        ' Starts at Ok so that a description not yet in use saves without a question.
        Dim lMResult As MsgBoxResult = MsgBoxResult.Ok
        ' Only the description is checked for duplicates here.
        If pVariables.VariantsByText.Contains(txtDescription.Text) Then
            lMResult = MsgBox(BExVariableTexts.VariantAlreadyExistsSaveAnyway(txtDescription.Text), _
                                MsgBoxStyle.OkCancel, BExVariableTexts.ConfirmationDialog)
        End If
        If lMResult = MsgBoxResult.Ok Then
            If pSaveAsMode Then
                ' The generated name goes into tBxName before saving so that updateDefaultVariant
                ' and the OkPressed raised by cmdOk_Click both see the new key.
                tBxName.Text = "!PERS" + Common.BExGUID.GetGuid25()
                pVariables.SaveVariant(txtDescription.Text, tBxName.Text, CreateExcludeVariablesList)
            Else
                ' In edit mode the existing key is kept, and its description and exclusion list
                ' are replaced.
                pVariables.ChangeVariant(Me.tBxName.Text, Me.txtDescription.Text, CreateExcludeVariablesList)
            End If
            updateDefaultVariant()
        End If
        ' False lets cmdOk_Click keep the dialog open after the user cancels.
        Return lMResult = MsgBoxResult.Ok
    End Function

    ''' <summary>
    ''' Changes the default in only two cases. If the default is ABC, the box shows ABC and the
    ''' default option is unticked, the default is cleared to an empty key. If the default is ABC,
    ''' the box shows XYZ and the option is ticked, XYZ becomes the default for both variables and
    ''' screen. Every other combination leaves it alone, so call this only once tBxName holds the
    ''' final key.
    ''' </summary>
    Private Sub updateDefaultVariant()
        If tBxName.Text.Equals(pVarScreen.CurrentDefaultVariant) And Not (cbxUseAsDefault.Checked) Then
            pVariables.setDefaultVariant("")
            pVarScreen.CurrentDefaultVariant = ""
        ElseIf Not tBxName.Text.Equals(pVarScreen.CurrentDefaultVariant) AndAlso cbxUseAsDefault.Checked Then
            pVariables.setDefaultVariant(tBxName.Text)
            pVarScreen.CurrentDefaultVariant = tBxName.Text
        End If
    End Sub

    ''' <summary>
    ''' Create mode: the user-variant box is editable, and the name box only when no user variant is
    ''' being saved. OK needs a description and, outside user-variant mode, also a name; with user
    ''' variant ticked and description Q1, OK is enabled even with an empty name. Edit mode locks
    ''' both name and user-variant box and needs only a description. While OK is disabled, Enter
    ''' triggers Cancel.
    ''' </summary>
    Private Sub adaptEditability()
        If Me.pSaveAsMode Then
            Me.cbxUserVariant.Enabled = True
            Me.tBxName.Enabled = Not Me.cbxUserVariant.Checked
            Me.cmdOk.Enabled = True
            Me.AcceptButton = cmdOk
            If Me.txtDescription.Text.Equals("") Then
                Me.cmdOk.Enabled = False
                Me.AcceptButton = cmdCancel
            End If
            If Not (Me.cbxUserVariant.Checked) And Me.tBxName.Text.Equals("") Then
                Me.cmdOk.Enabled = False
                Me.AcceptButton = cmdCancel
            End If
        Else
            Me.cbxUserVariant.Enabled = False
            Me.tBxName.Enabled = False
            Me.cmdOk.Enabled = True
            Me.AcceptButton = cmdOk
            If Me.txtDescription.Text.Equals("") Then
                Me.cmdOk.Enabled = False
                Me.AcceptButton = cmdCancel
            End If
        End If
    End Sub

#End Region

#Region "Code for expand exclude variables list"
    ''' <summary>
    ''' Builds a header row, then one row per variable of pSortedVariablesList in its sort order:
    ''' provider label, variable label and check box. Each row adds its key to pVariantSelection
    ''' with Hashtable.Add, which throws on a key already present, so callers clear the selection
    ''' first.
    ''' </summary>
    Private Sub InitializeVariablesPanel()
        Const TWO_COLUMNS As Integer = 2
        Const ONE_COLUMNS As Integer = 1
        Const CHECKED_DEFAULT As Boolean = False

        Dim lRowIndex As Integer

        Dim lProviderAlreadyListed As Boolean

        pnlVariables.Controls.Clear()
        pnlVariables.ColumnCount = TWO_COLUMNS + ONE_COLUMNS
        ' One header row plus one row per variable.
        pnlVariables.RowCount = pVariables.Count + ONE_COLUMNS

        ' Codes For Header Part
        lRowIndex = 0

        Dim DataProviderNameLabel As Label = New Label
        DataProviderNameLabel.Text = BExVariableTexts.DataProviderName
        DataProviderNameLabel.AutoSize = True
        ' Header labels get their own underlined Font objects, which the collapse handler disposes
        ' because they are not the panel's font.
        DataProviderNameLabel.Font = New Font("Microsoft Sans Serif", 8.25!, FontStyle.Underline, GraphicsUnit.Point, Byte.MinValue)
        pnlVariables.Controls.Add(DataProviderNameLabel, 0, lRowIndex)

        Dim VariableNameLabel As Label = New Label
        VariableNameLabel.Text = BExVariableTexts.VariableName
        VariableNameLabel.AutoSize = True
        VariableNameLabel.Font = New Font("Microsoft Sans Serif", 8.25!, FontStyle.Underline, GraphicsUnit.Point, Byte.MinValue)
        pnlVariables.Controls.Add(VariableNameLabel, 1, lRowIndex)

        Dim ExcludeValueLabel As Label = New Label
        ExcludeValueLabel.Text = BExVariableTexts.ExcludeValue
        ExcludeValueLabel.AutoSize = True
        ExcludeValueLabel.Font = New Font("Microsoft Sans Serif", 8.25!, FontStyle.Underline, GraphicsUnit.Point, Byte.MinValue)
        pnlVariables.Controls.Add(ExcludeValueLabel, TWO_COLUMNS, lRowIndex)

        For Each lVariable As variables.BExVariable In pSortedVariablesList.Values

            ' A variable with no data provider is listed under CommonVariables.
            Dim lDataProvider As BExDataProvider = pVarScreen.getDataProvider(lVariable.Handle)

            lRowIndex = lRowIndex + 1
            pnlVariables.RowStyles.Add(New RowStyle(SizeType.AutoSize))

            Dim lDataProviderNameLabel As Label = New Label()
            Dim lVarId As BExVariables.VariableDetails

            If lDataProvider Is Nothing Then
                lProviderAlreadyListed = False
                ' The provider name is printed only on the first row of each provider, judged from
                ' keys added by earlier rows: rows for A, A, B get the labels A, blank, B.
                For Each lKey As Object In pVariantSelection.Keys
                    Dim lListedVariable As BExVariables.VariableDetails = DirectCast(lKey, BExVariables.VariableDetails)
                    If lListedVariable.DataProviderName = BExVariableTexts.CommonVariables Then lProviderAlreadyListed = True
                Next

                If Not lProviderAlreadyListed Then
                    lDataProviderNameLabel.Text = BExVariableTexts.CommonVariables
                Else
                    lDataProviderNameLabel.Text = Nothing
                End If
                ' Name is set even when Text is blank; CheckBoxes_CheckedChanged reads the
                ' provider back from this label, an empty Name meaning common variables.
                lDataProviderNameLabel.Name = ""
                lVarId.DataProviderName = BExVariableTexts.CommonVariables
            Else
                lProviderAlreadyListed = False
                For Each lKey As Object In pVariantSelection.Keys
                    Dim lListedVariable As BExVariables.VariableDetails = DirectCast(lKey, BExVariables.VariableDetails)
                    If lListedVariable.DataProviderName = lDataProvider.Name Then lProviderAlreadyListed = True
                Next
                If Not lProviderAlreadyListed Then
                    lDataProviderNameLabel.Text = lDataProvider.Name
                Else
                    lDataProviderNameLabel.Text = Nothing
                End If
                ' Name always carries the provider, so every row can be resolved even when its
                ' label text is blank.
                lDataProviderNameLabel.Name = lDataProvider.Name
                lVarId.DataProviderName = lDataProvider.Name
            End If

            lDataProviderNameLabel.AutoSize = True
            lDataProviderNameLabel.Anchor = AnchorStyles.Left Or AnchorStyles.Bottom

            pnlVariables.Controls.Add(lDataProviderNameLabel, 0, lRowIndex)

            Dim lVariableNameLabel As Label = New Label()
            lVariableNameLabel.Text = lVariable.Text
            lVariableNameLabel.Name = lVariable.Name
            lVariableNameLabel.AutoSize = True
            lVariableNameLabel.Anchor = AnchorStyles.Left Or AnchorStyles.Bottom

            pnlVariables.Controls.Add(lVariableNameLabel, 1, lRowIndex)

            Dim lCheckBox As New CheckBox
            lCheckBox.Checked = CHECKED_DEFAULT
            ' The box's Name is the variable name, which CheckBoxes_CheckedChanged matches against
            ' the keys.
            lCheckBox.Name = lVariable.Name
            lCheckBox.CheckAlign = ContentAlignment.BottomCenter
            pnlVariables.Controls.Add(lCheckBox, TWO_COLUMNS, lRowIndex)
            ' TableLayoutPanelCellPosition takes (column, row), but here the row goes into Column
            ' and 2 into Row. CheckBoxes_CheckedChanged reads the tag back with the same swap, so
            ' both places must change together.
            Dim lCheckBoxPosition As TableLayoutPanelCellPosition = New TableLayoutPanelCellPosition(lRowIndex, TWO_COLUMNS)
            lCheckBox.Tag = lCheckBoxPosition
            AddHandler lCheckBox.CheckedChanged, AddressOf CheckBoxes_CheckedChanged

            lVarId.VariableName = lVariable.Name

            ' Without a stored variant each row starts unchecked; otherwise GetSelection decides.
            ' The key is added before Checked is set, so the CheckedChanged event raised by
            ' setting it finds the row.
            If pVariant Is Nothing Then
                pVariantSelection.Add(lVarId, CHECKED_DEFAULT)
            Else
                Dim lChecked As Boolean = GetSelection(lVarId)
                pVariantSelection.Add(lVarId, lChecked)
                lCheckBox.Checked = lChecked
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns True (box checked, variable excluded) unless the variable shows up in pVariant. An
    ''' exact provider-and-name match unchecks. In melted display a common variable is also matched
    ''' with an empty provider, and nothing else is tried. Otherwise any stored entry with an empty
    ''' provider and the same variable name unchecks, whatever the row's provider. A stored entry
    ''' with empty provider and name V1 leaves the row P1/V1 unchecked when not melted, but checked
    ''' when melted.
    ''' </summary>
    Private Function GetSelection(ByVal iVariableDetails As BExVariables.VariableDetails) As Boolean
        Const VARIABLE_NOT_EXCLUDED As Boolean = False
        Const CHECKBOX_UNCHECKED As Boolean = False

        Dim lCurrentVariable As BExVariables.VariableDetails

        If pVariant.Contains(iVariableDetails) Then
            Return CHECKBOX_UNCHECKED
        Else
            If pVariables.MeltVariables = "X" Then  'melted display of data providers
                If iVariableDetails.DataProviderName = BExVariableTexts.CommonVariables Then
                    lCurrentVariable.DataProviderName = ""
                    lCurrentVariable.VariableName = iVariableDetails.VariableName
                    If pVariant.Contains(lCurrentVariable) Then
                        Return CHECKBOX_UNCHECKED
                    End If
                End If
                Return True
            End If
            For Each lVariable As BExVariables.VariableDetails In pVariant
                lCurrentVariable = lVariable
                If lCurrentVariable.DataProviderName = "" Then
                    If lCurrentVariable.VariableName = iVariableDetails.VariableName Then
                        Return VARIABLE_NOT_EXCLUDED
                    End If
                End If
            Next
        End If

        Return True
    End Function

    ''' <summary>
    ''' Collects the checked keys from pVariantSelection, not from the panel, so the ticks still
    ''' count after the table is collapsed. Common variables get an empty provider name in the added
    ''' entry, the same form GetSelection looks for.
    ''' </summary>
    Friend Function CreateExcludeVariablesList() As ArrayList
        Dim lResult As ArrayList = New ArrayList
        For Each lVariable As BExVariables.VariableDetails In pVariantSelection.Keys
            If pVariantSelection.Item(lVariable) Then
                If lVariable.DataProviderName = BExVariableTexts.CommonVariables Then
                    lVariable.DataProviderName = ""
                End If
                lResult.Add(lVariable)
            End If
        Next
        Return lResult
    End Function

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Presets the default option; it takes effect only through updateDefaultVariant, on save or
    ''' Save Default.
    ''' </summary>
    Public Sub SetDefaultvariant(ByVal bDefault As Boolean)
        Me.cbxUseAsDefault.Checked = bDefault
    End Sub

#End Region 'Public Methods

#Region "Event Handlers"

    Private Sub cbxUserVariant_CheckStateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cbxUserVariant.CheckStateChanged
        adaptEditability()
    End Sub

    Private Sub cmdOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOk.Click
        Trace.WriteLine("BExSaveVariant.cmdOk_Click-01")
        Trace.Flush()

        Dim lCheckResult As BExVariables.CheckEditResult = New BExVariables.CheckEditResult(False, True)
        Trace.WriteLine("BExSaveVariant.cmdOk_Click-02")

        Dim lKey As String
        Dim lCloseForm As Boolean = False
        ' The wait cursor is reset only when the form stays open.
        actionStart()
        Try
            If BExUtil.isActive700_ANA_02_GLOB_VARIANTS Then
                ' Create mode for a shared variant: an existing name needs confirmation and is
                ' then overwritten through ChangeVariant. A new name goes through SaveVariant, and
                ' the key it returns, if any, replaces the typed name before the default is
                ' updated and OkPressed is raised.
                If Me.pSaveAsMode Then  ' => Create a new variant
                    If Me.cbxUserVariant.Checked Then
                        Trace.WriteLine("BExSaveVariant.cmdOk_Click-03-a")
                        If savePersonalVariant() Then
                            RaiseEvent OkPressed(tBxName.Text, txtDescription.Text)
                            lCloseForm = True
                        End If
                    Else
                        Trace.WriteLine("BExSaveVariant.cmdOk_Click-03-b")
                        lCheckResult = pVariables.CheckEditVariant(Me.tBxName.Text)
                        ' Without edit authorization the screen shows its errors and the dialog
                        ' stays open.
                        If Not (lCheckResult.EditAuth) Then
                            pVarScreen.DisplayErrors()
                        Else
                            If lCheckResult.Exists Then
                                Dim lMResult As MsgBoxResult = MsgBox(BExVariableTexts.VariantAlreadyExistsSaveAnyway(tBxName.Text), _
                                                MsgBoxStyle.OkCancel, BExVariableTexts.ConfirmationDialog)
                                If lMResult = MsgBoxResult.Ok Then
                                    pVariables.ChangeVariant(Me.tBxName.Text, Me.txtDescription.Text, CreateExcludeVariablesList)
                                    updateDefaultVariant()
                                    RaiseEvent OkPressed(tBxName.Text, txtDescription.Text)
                                    lCloseForm = True
                                End If
                            Else
                                lKey = pVariables.SaveVariant(Me.txtDescription.Text, Me.tBxName.Text, CreateExcludeVariablesList)
                                If Not lKey Is Nothing Then
                                    Me.tBxName.Text = lKey
                                End If
                                updateDefaultVariant()
                                RaiseEvent OkPressed(tBxName.Text, txtDescription.Text)
                                lCloseForm = True
                            End If
                        End If
                    End If
                Else    ' => Overwrite a variant
                    ' Edit mode with the user-variant box ticked, which only a !PERS key sets,
                    ' goes through savePersonalVariant, which keeps the key and calls
                    ' ChangeVariant.
                    If Me.cbxUserVariant.Checked Then  ' a new variant will be created
                        Trace.WriteLine("BExSaveVariant.cmdOk_Click-03-c")
                        If savePersonalVariant() Then
                            RaiseEvent OkPressed(tBxName.Text, txtDescription.Text)
                            lCloseForm = True
                        End If
                    Else  ' the variant will be overwritten
                        Trace.WriteLine("BExSaveVariant.cmdOk_Click-03-d")
                        lCheckResult = pVariables.CheckEditVariant(Me.tBxName.Text)
                        If Not (lCheckResult.EditAuth) Then
                            pVarScreen.DisplayErrors()
                        Else
                            ' Overwrites only when the variant exists and the user confirms; if
                            ' CheckEditVariant reports it missing, nothing is saved and the dialog
                            ' stays open.
                            If lCheckResult.Exists AndAlso MsgBox(BExVariableTexts.DoYouWanttoOverwriteThisVariantWithTheCurrentSettings, MsgBoxStyle.OkCancel, BExVariableTexts.OverwriteExistingVariant) = MsgBoxResult.Ok Then
                                pVariables.ChangeVariant(Me.tBxName.Text, Me.txtDescription.Text, CreateExcludeVariablesList)
                                updateDefaultVariant()
                                RaiseEvent OkPressed(tBxName.Text, txtDescription.Text)
                                lCloseForm = True
                            End If
                        End If
                    End If
                End If
            Else  ' no Variant Landscapes
                Trace.WriteLine("BExSaveVariant.cmdOk_Click-03-e")
                If savePersonalVariant() Then
                    RaiseEvent OkPressed(tBxName.Text, txtDescription.Text)
                    lCloseForm = True
                End If
            End If
            If lCloseForm Then
                Close()
            Else
                actionEnd()
            End If
            ' The selection is emptied after every OK press, whether or not anything was saved.
            If Not pVariantSelection Is Nothing Then pVariantSelection.Clear()
        Catch ex As Exception
            Trace.WriteLine("Error occured at BexSaveVariant.cmdOk_Click: " + ex.ToString())
            ' The exception is kept in Tag. Setting DialogResult to Abort ends a form shown with
            ' ShowDialog, and the caller can read the exception from Tag.
            Tag = ex
            Me.DialogResult = Windows.Forms.DialogResult.Abort
        End Try
        Trace.WriteLine("BExSaveVariant.cmdOk_Click-04")
    End Sub

    ''' <summary>
    ''' Updates only the default-variant setting for the name shown; the variant itself is not saved
    ''' and the form stays open.
    ''' </summary>
    Private Sub cmdSaveDefault_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSaveDefault.Click
        Try
            actionStart()
            updateDefaultVariant()
            actionEnd()
        Catch ex As Exception
            Trace.WriteLine("Error occured at BexSaveVariant.cmdSaveDefault_Click: " + ex.ToString())
            Tag = ex
            Me.DialogResult = Windows.Forms.DialogResult.Abort
        End Try
    End Sub

    Private Sub tBxName_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tBxName.TextChanged
        adaptEditability()
    End Sub

    Private Sub txtDescription_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtDescription.TextChanged
        adaptEditability()
    End Sub


    ''' <summary>
    ''' Mirrors one box into pVariantSelection. The tag's Row field holds 2, so the lookup column is
    ''' 0, and its Column field holds the table row: a box in row 3 reads the provider label at
    ''' column 0, row 3. That label's empty Name stands for common variables and is mapped to
    ''' CommonVariables to match the keys.
    ''' </summary>
    Private Sub CheckBoxes_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)

        Dim lCheckBox As CheckBox = CType(sender, CheckBox)
        Dim lVariableName As String
        Dim lColumn As Integer
        Dim lDataProviderName As String

        If Not lCheckBox.Tag Is Nothing AndAlso TypeOf lCheckBox.Tag Is TableLayoutPanelCellPosition Then
            lVariableName = lCheckBox.Name
            Dim lCheckBoxPosition As TableLayoutPanelCellPosition = CType(lCheckBox.Tag, TableLayoutPanelCellPosition)
            lColumn = lCheckBoxPosition.Row
            lDataProviderName = pnlVariables.GetControlFromPosition(lColumn - 2, lCheckBoxPosition.Column).Name
            For Each lVariableDetail As BExVariables.VariableDetails In pVariantSelection.Keys
                If lDataProviderName = "" Then lDataProviderName = BExVariableTexts.CommonVariables
                If lVariableDetail.VariableName = lVariableName And lVariableDetail.DataProviderName = lDataProviderName Then
                    pVariantSelection.Item(lVariableDetail) = lCheckBox.Checked
                    Exit For
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Under Mono, a list open from the start is built again after the form's auto scaling, which
    ''' widens its check boxes beyond the list's width.
    ''' </summary>
    Private Sub BExSaveVariant_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' The constructor has already filled pVariantSelection, and the rebuild adds the same keys
        ' again, so the selection is emptied first. The box states are taken again from pVariant.
        If pExcludeListVisible AndAlso Not Type.GetType("Mono.Runtime") Is Nothing Then
            pVariantSelection.Clear()
            InitializeVariablesPanel()
        End If
    End Sub

    ''' <summary>
    ''' Expanding rebuilds the rows from pVariant or from unchecked defaults, so ticks set before an
    ''' earlier collapse are replaced. Collapsing leaves pVariantSelection as it is, so a save made
    ''' while collapsed still sends the last ticks.
    ''' </summary>
    Private Sub btnExpandCollapse_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExpandCollapse.Click
        If Not pExcludeListVisible Then
            pExcludeListVisible = True
            pVariantSelection.Clear()
            InitializeVariablesPanel()
            pnlVariables.Visible = True
            btnExpandCollapse.ImageList = BExSharedImageList.SmallImageList
            btnExpandCollapse.ImageIndex = 364
        ElseIf pExcludeListVisible Then
            pExcludeListVisible = False
            pnlVariables.Visible = False
            ' Iterates over a copy because disposing a control removes it from
            ' pnlVariables.Controls. A label without a font of its own returns the panel's Font,
            ' which must stay alive, so only fonts the control owns are disposed.
            For Each lOldControl As Control In New ArrayList(pnlVariables.Controls)
                If Not lOldControl.Font Is pnlVariables.Font Then lOldControl.Font.Dispose()
                lOldControl.Dispose()
            Next
            pnlVariables.Controls.Clear()
            pnlVariables.RowCount = 1
            pnlVariables.ColumnCount = 2
            btnExpandCollapse.ImageList = BExSharedImageList.SmallImageList
            btnExpandCollapse.ImageIndex = 384
            RaiseEvent ResizeControl(Me.MinimumSize.Width, Me.MinimumSize.Height)
        End If
    End Sub
    ''' <summary>
    ''' Shrinks to the given size when either dimension is larger, and sets both: a 600x400 form
    ''' with a 400x300 minimum becomes 400x300.
    ''' </summary>
    Private Sub BExSaveVariant_ResizeControl(ByVal iWidth As Integer, ByVal iHeight As Integer) Handles Me.ResizeControl
        If Size.Height > iHeight Or Size.Width > iWidth Then
            Size = New Size(iWidth, iHeight)
        End If
    End Sub
#End Region 'EventHandlers

End Class
