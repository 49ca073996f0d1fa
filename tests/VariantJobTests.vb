Imports com.sap.bi.et.analyzer.api
Imports com.sap.bi.et.analyzer.api.variables
Imports com.sap.bi.et.selector.api

''' <summary>The variant jobs of the screen and the variant store's rules, through the screen and its save dialog.</summary>
Public Class VariantJobTests

    ''' <summary>
    ''' Key of a shipped variant that the tests choose, overwrite, delete and edit; after a reload
    ''' its shipped description reads "Europe 2024" and its stored ZV_TITLE value is "Europe".
    ''' </summary>
    Private Const cEurope As String = "EUROPE_2024"
    ''' <summary>
    ''' Key of a shipped variant that the tests expect the store to refuse to change, with a message
    ''' naming user CONTROLLER as its owner.
    ''' </summary>
    Private Const cControlling As String = "CONTROLLING"
    ''' <summary>
    ''' A non-Nothing switch list makes StartSystem strip every shipped Switch row, so each set
    ''' names all the switches a test needs, not just the ones it adds.
    ''' </summary>
    Private Shared ReadOnly sGlobal() As String = {"700_ANA_01_VAR_MESS", "700_ANA_02_GLOB_VARIANTS"}
    ''' <summary>
    ''' The global set plus ANA_ENH_VARIANT_SAVE; with it, an overwrite keeps the variables the
    ''' variant lacks out of it (see the overwrite test's cases).
    ''' </summary>
    Private Shared ReadOnly sEnhanced() As String = {"700_ANA_01_VAR_MESS", "700_ANA_02_GLOB_VARIANTS", "ANA_ENH_VARIANT_SAVE"}

    ''' <summary>Selects the variant by code and, with iCommit, raises the combo's committed choice as a user's pick does.</summary>
    Private Shared Sub Choose(ByVal iScreen As BExVarScreen, ByVal iKey As String, Optional ByVal iCommit As Boolean = True)
        ' Setting SelectedValue alone changes the selection without raising
        ' SelectionChangeCommitted, the event a user's pick raises; the first test depends on that
        ' difference.
        iScreen.cmbVariant.SelectedValue = iKey
        ' OnSelectionChangeCommitted is protected on ComboBox, so it is reached by reflection and
        ' invoked on the screen's combo with empty event args.
        If iCommit Then GetType(ComboBox).GetMethod("OnSelectionChangeCommitted", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(iScreen.cmbVariant, {EventArgs.Empty})
    End Sub

    ''' <summary>The names of the variables the stored variant holds, comma-separated.</summary>
    Private Shared Function Stored(ByVal iVariables As BExVariables, ByVal iKey As String) As String
        ' The names come in the order the store returns them, and the assertions compare that
        ' joined order exactly.
        Return String.Join(",", iVariables.GetVariant(iKey).Cast(Of BExVariables.VariableDetails)().Select(Function(d) d.VariableName))
    End Function

    ''' <summary>The stored variant's value of the variable, read by a new container on the same system.</summary>
    Private Shared Function StoredValue(ByVal iKey As String, ByVal iName As String) As String
        ' A second container started on the same system reads what was really stored, not the
        ' values held in the screen's container.
        Dim lVariables As New BExVariables(New BExApplication())
        lVariables.SetVariantValues(iKey)
        ' As the first test shows, several values come out joined by "; " ("DE; FR; IT; ES"); the
        ' result is "" when the variant leaves the variable unset, as CONTROLLING does for
        ' ZV_TITLE.
        Return Variable(lVariables, iName).GetValueAsText(SELTPresentation.seltpresKey)
    End Function

    ''' <summary>
    ''' Fills the save dialog (iName Nothing: personal; iExclude: a variable whose box is checked in
    ''' the expanded exclusion list), logging whether Save is enabled before and after the
    ''' description; then presses Save from the dialog's loop (so a nested message box can be
    ''' answered) and closes the dialog if it stays open.
    ''' </summary>
    Private Shared Function Fill(ByVal eLog As List(Of Object), ByVal iDescription As String, Optional ByVal iName As String = Nothing, Optional ByVal iDefault As Boolean = False, Optional ByVal iExclude As String = Nothing) As Action(Of Form)
        ' Runs inside the dialog's modal loop when AnswerDialogs hands it the save dialog; the
        ' cast fails if another form opens first.
        Return Sub(iForm As Form)
                   Dim lDialog As BExSaveVariant = CType(iForm, BExSaveVariant)
                   ' The kind is set before the first log, so the logged Enabled states belong to
                   ' the chosen kind.
                   lDialog.cbxUserVariant.Checked = iName Is Nothing
                   ' With no description yet, Save is expected to be disabled for either kind.
                   eLog.Add(lDialog.cmdOk.Enabled)
                   lDialog.txtDescription.Text = iDescription
                   ' For a personal variant the description alone enables Save (False, True); for
                   ' a global one the name is still empty here, so both entries are False.
                   eLog.Add(lDialog.cmdOk.Enabled)
                   ' The name is entered only after both logs, so the second log shows the state
                   ' without a name.
                   If iName IsNot Nothing Then lDialog.tBxName.Text = iName
                   lDialog.cbxUseAsDefault.Checked = iDefault
                   If iExclude IsNot Nothing Then
                       ' The list is expanded before its box is ticked; Single fails the test if
                       ' there is not exactly one such button anywhere in the dialog.
                       CType(lDialog.Controls.Find("btnExpandCollapse", True).Single(), Button).PerformClick()
                       ' The boxes carry variable names; Single fails the test rather than
                       ' silently excluding nothing when the name matches no box or several.
                       lDialog.pnlVariables.Controls.OfType(Of CheckBox)().Single(Function(c) c.Name = iExclude).Checked = True
                   End If
                   ' BeginInvoke defers Save until this action has returned, so the next timer
                   ' tick can answer a message box Save opens; the dialog is closed only if Save
                   ' left it open.
                   lDialog.BeginInvoke(Sub()
                                           lDialog.cmdOk.PerformClick()
                                           If lDialog.Visible Then lDialog.Close()
                                       End Sub)
               End Sub
    End Function

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub ChoosingVariantAppliesItsValuesAndShowsAllVariables(ByVal iImmediate As Boolean)
        ' Adds a personalized ZV_TITLE value "Mine" for DEVELOPER to the system copy; once the
        ' variant is chosen, the single text box is expected to show the variant's "Europe"
        ' instead.
        Dim lPersonalized As String = "<Personalization><USER>DEVELOPER</USER><VNAM>ZV_TITLE</VNAM><HANDLE>COMMON</HANDLE><SIGN>I</SIGN><OPT>EQ</OPT><LOW>Mine</LOW></Personalization>"
        Dim lVariables As BExVariables = NewContainer(If(iImmediate, {"700_ANA_02_GLOB_VARIANTS", "ANA_VARIANT_F4IMM"}, {"700_ANA_02_GLOB_VARIANTS"}), iExtraXml:=lPersonalized)
        Dim lScreen As BExVarScreen = OpenScreen(lVariables)
        ' No text box is on the panel before a variant is chosen; one appears once the choice is
        ' committed.
        Assert.Empty(lScreen.pnlVariables.Controls.OfType(Of TextBox)())
        ' A selection by code applies the variant only when ANA_VARIANT_F4IMM is active.
        Choose(lScreen, cEurope, False)
        ' Without the switch, ZV_COUNTRY keeps its earlier value "DE".
        Assert.Equal(If(iImmediate, "DE; FR; IT; ES", "DE"), Variable(lVariables, "ZV_COUNTRY").GetValueAsText(SELTPresentation.seltpresKey))
        ' A committed choice applies the variant in both cases.
        Choose(lScreen, cEurope)
        Assert.Equal("DE; FR; IT; ES", Variable(lVariables, "ZV_COUNTRY").GetValueAsText(SELTPresentation.seltpresKey))
        Assert.Equal("Europe", lScreen.pnlVariables.Controls.OfType(Of TextBox)().Single().Text)
        ' With a variant selected, Save, Delete and Properties all become available.
        Assert.True(lScreen.btnSaveVariant.Enabled AndAlso lScreen.btnDelete.Enabled AndAlso lScreen.btnProperties.Enabled)
        lScreen.Close()
    End Sub

    <Theory>
    <InlineData(True, True, "ZV_TITLE,ZV_YEAR,ZV_COUNTRY,ZV_PRODGROUP")>
    <InlineData(True, False, "ZV_TITLE,ZV_YEAR,ZV_COUNTRY,ZV_PRODGROUP,ZV_MATERIAL,ZV_COSTNODE,ZV_COSTHIER")>
    <InlineData(False, False, "ZV_TITLE,ZV_YEAR,ZV_COUNTRY,ZV_PRODGROUP,ZV_MATERIAL,ZV_COSTNODE,ZV_COSTHIER")>
    Public Sub SaveOverwritesSelectedVariantAfterConfirmation(ByVal iGlobal As Boolean, ByVal iEnhanced As Boolean, ByVal iStored As String)
        ' The enhanced set wins, then the global set; otherwise only 700_ANA_01_VAR_MESS is
        ' active.
        Dim lVariables As BExVariables = NewContainer(If(iEnhanced, sEnhanced, If(iGlobal, sGlobal, {"700_ANA_01_VAR_MESS"})))
        Dim lScreen As BExVarScreen = OpenScreen(lVariables)
        Choose(lScreen, cEurope)
        ' The edited title makes the value to save differ from the stored "Europe".
        lScreen.pnlVariables.Controls.OfType(Of TextBox)().Single().Text = "Changed"
        ' Answers are used in order, one per modal form: the first Save's confirmation is
        ' cancelled and the second is accepted.
        AnswerDialogs(Answer(DialogResult.Cancel), Answer(DialogResult.OK))
        lScreen.btnSaveVariant.PerformClick()
        ' A cancelled confirmation leaves the stored value as shipped.
        Assert.Equal("Europe", StoredValue(cEurope, "ZV_TITLE"))
        lScreen.btnSaveVariant.PerformClick()
        Assert.Equal("Changed", StoredValue(cEurope, "ZV_TITLE"))
        ' With enhanced save the variables the variant lacks stay out of it.
        Assert.Equal(iStored, Stored(lVariables, cEurope))
        ' After overwriting, the combo stays on the same variant.
        Assert.Equal(cEurope, lScreen.cmbVariant.SelectedValue)
        lScreen.Close()
    End Sub

    <Fact>
    Public Sub SaveAsPersonalVariantWithDefaultAndExclusion()
        Dim lVariables As BExVariables = NewContainer()
        Dim lScreen As BExVarScreen = OpenScreen(lVariables)
        Dim lLog As New List(Of Object)
        ' The second save uses a description that exists already: asked, and cancelled.
        AnswerDialogs(Fill(lLog, "My groups", iDefault:=True, iExclude:="ZV_PRODGROUP"), Fill(New List(Of Object), "My groups"), Answer(DialogResult.Cancel))
        lScreen.btnSaveAs.PerformClick()
        ' Save needs a description.
        Assert.Equal(New Object() {False, True}, lLog)
        Dim lKey As String = CStr(lScreen.cmbVariant.SelectedValue)
        ' The new personal variant's key starts with "!PERS".
        Assert.StartsWith("!PERS", lKey)
        Assert.Equal("My groups", lVariables.Variants(lKey))
        ' One entry more than the four the combo lists for the shipped system in the delete test.
        Assert.Equal(5, lScreen.cmbVariant.Items.Count)
        Assert.Equal(lKey, lVariables.getDefaultVariant())
        ' The stored list is the full set minus ZV_PRODGROUP, the box ticked in the exclusion
        ' list.
        Assert.Equal("ZV_TITLE,ZV_YEAR,ZV_COUNTRY,ZV_MATERIAL,ZV_COSTNODE,ZV_COSTHIER", Stored(lVariables, lKey))
        lScreen.btnSaveAs.PerformClick()
        ' The cancelled duplicate leaves the selection on the first save's key.
        Assert.Equal(lKey, lScreen.cmbVariant.SelectedValue)
        lVariables.LoadVariants()
        ' After reloading from the store, the cancelled duplicate has added no variant.
        Assert.Equal(4, lVariables.Variants.Count)
        lScreen.Close()
    End Sub

    <Fact>
    Public Sub SaveAsGlobalVariantStoresUpperCaseKeyAndAsksBeforeOverwriting()
        Dim lVariables As BExVariables = NewContainer()
        Dim lScreen As BExVarScreen = OpenScreen(lVariables)
        Dim lLog As New List(Of Object)
        ' The keys are typed in lower case; europe_2024 collides with the shipped key, and the
        ' question is first cancelled, then accepted on a second try.
        AnswerDialogs(Fill(lLog, "Mine", "my_global"), Fill(lLog, "Europe new", "europe_2024"), Answer(DialogResult.Cancel), Fill(lLog, "Europe new", "europe_2024"), Answer(DialogResult.OK))
        lScreen.btnSaveAs.PerformClick()
        ' A global variant needs a name as well as a description; its key is stored upper-case.
        Assert.Equal(New Object() {False, False}, lLog.Take(2))
        Assert.Equal("MY_GLOBAL", lScreen.cmbVariant.SelectedValue)
        Assert.Equal("Mine", lVariables.Variants("MY_GLOBAL"))
        lScreen.btnSaveAs.PerformClick()
        lVariables.LoadVariants()
        ' The cancelled overwrite leaves the shipped description in the store.
        Assert.Equal("Europe 2024", lVariables.Variants(cEurope))
        lScreen.btnSaveAs.PerformClick()
        Assert.Equal("Europe new", lVariables.Variants(cEurope))
        Assert.Equal(cEurope, lScreen.cmbVariant.SelectedValue)
        lScreen.Close()
    End Sub

    ''' <summary>A variant of another user: overwriting, saving it as new and deleting are refused with the server's message, and it stays as it was.</summary>
    <Fact>
    Public Sub VariantOfAnotherUserIsRefusedOnSaveSaveAsAndDelete()
        Dim lVariables As BExVariables = NewContainer()
        Dim lScreen As BExVarScreen = OpenScreen(lVariables)
        Choose(lScreen, cControlling)
        Dim lLog As New List(Of String)
        ' Pairs with the three presses: OK for the overwrite confirmation, Fill naming
        ' "controlling" for Save As, and Yes for the delete question, each followed by reading the
        ' messages dialog the refusal opens.
        AnswerDialogs(Answer(DialogResult.OK), ReadMessages(lLog), Fill(New List(Of Object), "Mine", "controlling"), ReadMessages(lLog), Answer(DialogResult.Yes), ReadMessages(lLog))
        lScreen.btnSaveVariant.PerformClick()
        lScreen.btnSaveAs.PerformClick()
        lScreen.btnDelete.PerformClick()
        ' Each row is "icon class number text" as ReadMessages builds it; all three refusals must
        ' be identical.
        Assert.Equal(Enumerable.Repeat("2 VARIANT 001 Variant CONTROLLING belongs to user CONTROLLER and cannot be changed by you", 3), lLog)
        lVariables.LoadVariants()
        Assert.Equal("Controlling Standard", lVariables.Variants(cControlling))
        ' The stored variables and values are unchanged after all three refusals.
        Assert.Equal("ZV_YEAR,ZV_MATERIAL,ZV_COSTNODE,ZV_COSTHIER", Stored(lVariables, cControlling))
        Assert.Equal("", StoredValue(cControlling, "ZV_TITLE"))
        lScreen.Close()
    End Sub

    <Fact>
    Public Sub DeleteRemovesSelectedVariantOnlyAfterYes()
        Dim lVariables As BExVariables = NewContainer()
        Dim lScreen As BExVarScreen = OpenScreen(lVariables)
        Choose(lScreen, cEurope)
        ' The first delete question is answered No, the second Yes.
        AnswerDialogs(Answer(DialogResult.No), Answer(DialogResult.Yes))
        lScreen.btnDelete.PerformClick()
        ' No leaves all four combo entries.
        Assert.Equal(4, lScreen.cmbVariant.Items.Count)
        lScreen.btnDelete.PerformClick()
        Assert.Equal(3, lScreen.cmbVariant.Items.Count)
        Assert.DoesNotContain(cEurope, lScreen.cmbVariant.Items.Cast(Of BExVarScreen.VariantInComboBox)().Select(Function(v) v.Key))
        ' A deleted key yields Nothing from GetVariant.
        Assert.Null(lVariables.GetVariant(cEurope))
        lScreen.Close()
    End Sub

    <Fact>
    Public Sub PropertiesEditSelectedVariantWithFixedKey()
        ' Makes EUROPE_2024 DEVELOPER's default, so the dialog opens with the default box checked.
        Dim lVariables As BExVariables = NewContainer(iExtraXml:="<DefaultVariant><USER>DEVELOPER</USER><KEY>EUROPE_2024</KEY></DefaultVariant>")
        Dim lScreen As BExVarScreen = OpenScreen(lVariables)
        Choose(lScreen, cEurope)
        Dim lLog As New List(Of Object)
        AnswerDialogs(
            Sub(iForm As Form)
                Dim lDialog As BExSaveVariant = CType(iForm, BExSaveVariant)
                ' Logs the name, whether the name and kind boxes can be changed, the kind, the
                ' default flag and the description, in that order.
                lLog.AddRange({lDialog.tBxName.Text, lDialog.tBxName.Enabled, lDialog.cbxUserVariant.Enabled, lDialog.cbxUserVariant.Checked, lDialog.cbxUseAsDefault.Checked, lDialog.txtDescription.Text})
                ' The exclusion list opens expanded, the variables the variant lacks checked.
                lLog.Add(String.Join(",", lDialog.pnlVariables.Controls.OfType(Of CheckBox)().Where(Function(c) c.Checked).Select(Function(c) c.Name)))
                ' Nothing covered: the list below the fields and above the buttons, its boxes within it.
                lLog.Add(lDialog.pnlVariables.Top >= lDialog.txtDescription.Bottom AndAlso lDialog.pnlVariables.Bottom <= lDialog.BottomPanel.Top AndAlso
                         lDialog.pnlVariables.Controls.OfType(Of CheckBox)().All(Function(c) lDialog.pnlVariables.ClientRectangle.Contains(c.Bounds)))
                ' Save Default stores the default flag and nothing else.
                lDialog.cbxUseAsDefault.Checked = False
                ' The default box was just unchecked, so this Save Default clears the default; the
                ' reload below shows the description unchanged.
                lDialog.cmdSaveDefault.PerformClick()
                lVariables.LoadVariants()
                lLog.AddRange({lVariables.getDefaultVariant(), lVariables.Variants(cEurope)})
                lDialog.txtDescription.Text = "Europe new"
                ' Deferred as in Fill; the Answer(OK) that follows takes the question this save
                ' raises.
                lDialog.BeginInvoke(Sub() lDialog.cmdOk.PerformClick())
            End Sub, Answer(DialogResult.OK))
        lScreen.btnProperties.PerformClick()
        Assert.Equal(New Object() {cEurope, False, False, False, True, "Europe 2024", "ZV_MATERIAL,ZV_COSTNODE,ZV_COSTHIER", True, "", "Europe 2024"}, lLog)
        Assert.Equal("Europe new", lVariables.Variants(cEurope))
        ' The variables ticked as lacking in the exclusion list stay out of the saved variant.
        Assert.Equal("ZV_TITLE,ZV_YEAR,ZV_COUNTRY,ZV_PRODGROUP", Stored(lVariables, cEurope))
        ' The default cleared by Save Default is not restored by the later save.
        Assert.Equal("", lVariables.getDefaultVariant())
        lScreen.Close()
    End Sub

    <Theory>
    <InlineData("WORKBOOK", "DP_1", True, "No variants possible, because workbook has not yet been saved to server")>
    <InlineData("DATAPROVIDER", "", False, "No variants possible, because no Dataprovider is selected as parent object")>
    <InlineData("DATAPROVIDER", "DP_1", True, "No variants possible, because DP_1 has not assigned an object")>
    Public Sub NoVariantsPossibleShowsWhyAndRefusesSaving(ByVal iParentType As String, ByVal iParentValue As String, ByVal iCompact As Boolean, ByVal iWhy As String)
        ' The compact cases add ANA_VAR_MSG_COMP to the global set.
        Dim lSwitches() As String = If(iCompact, {"700_ANA_01_VAR_MESS", "700_ANA_02_GLOB_VARIANTS", "ANA_VAR_MSG_COMP"}, sGlobal)
        ' StartSystem replaces any shipped rows for these three settings; an empty
        ' VARIANTS_POSSIBLE value makes the combo show the reason instead of variants.
        Dim lScreen As BExVarScreen = OpenScreen(NewContainer(lSwitches, {"VARIANTS_POSSIBLE=", "PARENT_TYPE=" & iParentType, "PARENT_VALUE=" & iParentValue}))
        ' The reason is the combo's only entry.
        Assert.Equal(iWhy, lScreen.cmbVariant.Text)
        Assert.Equal(1, lScreen.cmbVariant.Items.Count)
        Assert.False(lScreen.btnSaveVariant.Enabled OrElse lScreen.btnSaveAs.Enabled OrElse lScreen.btnDelete.Enabled OrElse lScreen.btnProperties.Enabled)
        ' Pressed all the same (e.g. by a caller), Save and Save As refuse with a warning.
        lScreen.btnSaveVariant.Enabled = True
        ' Both buttons are enabled by hand so that the refusal itself is tested.
        lScreen.btnSaveAs.Enabled = True
        Dim lLog As New List(Of String)
        ' Compact messages: warnings only show the label, so any window that opens is closed.
        AnswerDialogs(If(iCompact, {}, {ReadMessages(lLog), ReadMessages(lLog)}))
        For Each lButton As Syncfusion.Windows.Forms.Tools.XPMenus.BarItem In {lScreen.btnSaveVariant, lScreen.btnSaveAs}
            lButton.PerformClick()
            If iCompact Then lLog.Add(CStr(lScreen.lblMessages.Visible AndAlso lScreen.lblMessages.Text.Trim() = BExVariableTexts.ThereAreMessages))
        Next
        ' Each press gives one entry: the label check in compact mode, otherwise one message row.
        Assert.Equal(Enumerable.Repeat(If(iCompact, "True", "0 RSR_EXCEL_RUNTIME_DE 015 Variants can not be saved (see longtext)"), 2), lLog)
        lScreen.Close()
    End Sub

End Class
