Imports com.sap.bi.et.analyzer.api
Imports com.sap.bi.et.analyzer.api.variables
Imports com.sap.bi.et.selector.api
Imports com.sap.bi.et.selector.BExSelectorDialog

''' <summary>The screen's jobs other than variants, and the case with no window to show, through the forms.</summary>
Public Class ScreenJobTests

#Region "helpers"

    ''' <summary>The control of type T in the row of that variable (not its name label).</summary>
    Private Shared Function Row(Of T As Control)(ByVal iScreen As BExVarScreen, ByVal iName As String) As T
        ' The name label holds its BExVariable in Tag, and its Top identifies the row.
        Dim lTop As Integer = iScreen.pnlVariables.Controls.OfType(Of Label)().First(Function(l) TypeOf l.Tag Is BExVariable AndAlso CType(l.Tag, BExVariable).Name = iName).Top
        ' The name label itself is skipped, so Row(Of Label) returns the row's value label, e.g.
        ' "Germany" for ZV_COUNTRY; the first match at that Top wins.
        Return iScreen.pnlVariables.Controls.OfType(Of T)().First(Function(c) c.Top = lTop AndAlso Not (TypeOf c Is Label AndAlso TypeOf c.Tag Is BExVariable))
    End Function

    Private Shared Function Shown(ByVal iSelector As SelUICtrlDDBox) As String
        ' A selector holds exactly one text box, which shows its selections as text.
        Return iSelector.Controls.OfType(Of TextBox)().Single().Text
    End Function

    Private Shared Function Items(ByVal iList As ComboBox) As List(Of String)
        ' GetItemText honours the list's display member, so the items read as shown on screen,
        ' e.g. "Europe 2024 [EUROPE_2024]".
        Return iList.Items.Cast(Of Object)().Select(Function(o) iList.GetItemText(o)).ToList()
    End Function

    ''' <summary>Raises a protected On... event method of a control, as the user's action would.</summary>
    Private Shared Sub Raise(ByVal iControl As Object, ByVal iMethod As String, ByVal iArgs As EventArgs)
        ' The overload is looked up by the runtime type of iArgs, so ToolBarButtonClickEventArgs
        ' finds OnButtonClick; if no such method exists, GetMethod returns Nothing and Invoke
        ' throws.
        iControl.GetType().GetMethod(iMethod, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance, Nothing, {iArgs.GetType()}, Nothing).Invoke(iControl, {iArgs})
    End Sub

    ''' <summary>Types into the selector's field and leaves it.</summary>
    Private Shared Sub TypeInto(ByVal iSelector As SelUICtrlDDBox, ByVal iText As String)
        Dim lBox As TextBox = iSelector.Controls.OfType(Of TextBox)().Single()
        lBox.Text = iText
        ' OnLeave is raised because setting Text moves no focus, and the selector takes the typed
        ' text when the field is left.
        Raise(lBox, "OnLeave", EventArgs.Empty)
    End Sub

    Private Shared Sub ValueHelp(ByVal iSelector As SelUICtrlDDBox)
        ' The selector's one button opens its value help, so the dialog it opens has to be
        ' answered beforehand.
        iSelector.Controls.OfType(Of Button)().Single().PerformClick()
    End Sub

    ''' <summary>ShowDialog with a guard that closes the form when it is still open after 5 s.</summary>
    Private Shared Function ShowModal(ByVal iForm As Form) As DialogResult
        ' A Windows Forms Timer ticks on the UI thread inside ShowDialog's loop, so Close runs
        ' there. The guard is disposed once ShowDialog returns.
        Using lGuard As New Timer With {.Interval = 5000}
            AddHandler lGuard.Tick, Sub() iForm.Close()
            lGuard.Start()
            ' A form closed by the guard returns Cancel, so OK proves that the form closed itself.
            Return iForm.ShowDialog()
        End Using
    End Function

    ''' <summary>The variable's personalized values (keys) in the system file, read by a server started anew on it; Nothing when it is not personalized.</summary>
    Private Shared Function StoredPersonalization(ByVal iFile As String, ByVal iName As String) As String
        com.sap.bi.et.Communication.CommunicationFactory.Connect(ReportingServerStandIn.ReportingServer.Start(iFile))
        ' A new BExVariables reads the values from the file, not from the open screen's container.
        Dim lVariable As BExVariable = Variable(New BExVariables(New BExApplication()), iName)
        ' Keys are returned only for VP_PERS, e.g. "DE" for ZV_COUNTRY or "MS_NEW" for
        ' ZV_PRODGROUP after personalizing.
        Return If(lVariable.Personalized = BExVariable.VariablePersonalization.VP_PERS, lVariable.GetValueAsText(SELTPresentation.seltpresKey), Nothing)
    End Function

    ''' <summary>A query value table with a row per "VNAM,SIGN,OPT,LOW,HIGH,IOBJNM".</summary>
    Private Shared Function QueryTable(ByVal ParamArray iRows() As String) As DataTable
        Dim lTable As New DataTable
        For Each lColumn As String In {"VNAM", "SIGN", "OPT", "LOW", "HIGH", "IOBJNM"}
            lTable.Columns.Add(lColumn)
        Next
        For Each lRow As String In iRows
            ' Split gives the columns in the order above; an empty item, such as HIGH in
            ' "Country,I,EQ,FR,,0COUNTRY", becomes "".
            lTable.Rows.Add(lRow.Split(","c))
        Next
        Return lTable
    End Function

#End Region

    <Fact>
    Public Sub NoWindowWhenEveryVariableIsPersonalized()
        Dim lRows As String = ""
        ' Each entry is "VNAM,HANDLE,LOW": ZV_YEAR and ZV_COSTNODE carry a handle and a key, and
        ' the others have both empty.
        For Each lValue As String In {"ZV_TITLE,,", "ZV_YEAR,0001,2023", "ZV_COUNTRY,,", "ZV_PRODGROUP,,", "ZV_MATERIAL,,", "ZV_COSTNODE,0002,ADMIN", "ZV_COSTHIER,,"}
            Dim lParts() As String = lValue.Split(","c)
            ' Every row belongs to user DEVELOPER as an include EQ value, so each of the seven
            ' variables is personalized.
            lRows &= "<Personalization><USER>DEVELOPER</USER><VNAM>" & lParts(0) & "</VNAM><HANDLE>" & lParts(1) & "</HANDLE><SIGN>I</SIGN><OPT>EQ</OPT><LOW>" & lParts(2) & "</LOW></Personalization>"
        Next
        Dim lVariables As BExVariables = NewContainer(Nothing, Nothing, lRows)
        ' OK comes back without any dialog being answered, so the screen submitted and closed on
        ' its own.
        Assert.Equal(DialogResult.OK, ShowModal(New BExVarScreen(lVariables)))
        Assert.True(lVariables.Submitted)
    End Sub

    <Fact>
    Public Sub CheckRunsFrontendThenServerCheckAndRefreshesValuesAndTexts()
        Dim lScreen As BExVarScreen = OpenScreen(NewContainer())
        Dim lRows As New List(Of String)
        ' One answer for each Check click below; each records the rows of the messages dialog it
        ' meets.
        AnswerDialogs(ReadMessages(lRows), ReadMessages(lRows))
        ' Empties the mandatory ZV_YEAR so that the first check stops in the frontend.
        TypeInto(Row(Of SelUICtrlDDBox)(lScreen, "ZV_YEAR"), "")
        TypeInto(Row(Of SelUICtrlDDBox)(lScreen, "ZV_COUNTRY"), "FR; XX")
        lScreen.btnCheck.PerformClick()
        ' The frontend check stops before the server: only the mandatory message, texts as they were.
        Assert.Equal({"2 VARCHECK 001 Enter a value for the mandatory variable Calendar Year (ZV_YEAR)"}, lRows)
        ' Row(Of Label) is the value label, which still shows Germany because nothing was sent to
        ' the server.
        Assert.Equal("Germany", Row(Of Label)(lScreen, "ZV_COUNTRY").Text)
        lRows.Clear()
        TypeInto(Row(Of SelUICtrlDDBox)(lScreen, "ZV_YEAR"), "2023")
        lScreen.btnCheck.PerformClick()
        ' With the year filled the server check runs and reports only XX; FR is accepted.
        Assert.Equal({"2 VARCHECK 002 Value XX does not exist for variable Country (ZV_COUNTRY)"}, lRows)
        ' After the server check, both the label and the field are rewritten: France gets its text
        ' and XX stays as typed.
        Assert.Equal("France; XX", Row(Of Label)(lScreen, "ZV_COUNTRY").Text)
        Assert.Equal("France; XX", Shown(Row(Of SelUICtrlDDBox)(lScreen, "ZV_COUNTRY")))
        lScreen.Close()
    End Sub

    <Fact>
    Public Sub CancelClosesAndSubmitsNothing()
        Dim lVariables As BExVariables = NewContainer()
        Dim lScreen As BExVarScreen = OpenScreen(lVariables)
        ' This text must not reach the variable when Cancel is pressed.
        Row(Of TextBox)(lScreen, "ZV_TITLE").Text = "Q4 report"
        lScreen.btnCancel.PerformClick()
        ' Cancel disposes the screen instead of only hiding it.
        Assert.True(lScreen.IsDisposed)
        Assert.Equal(DialogResult.Cancel, lScreen.DialogResult)
        ' A later unhandled exception of the program no longer reaches the closed screen.
        Dim lIgnore As Threading.ThreadExceptionEventHandler = Sub(s, e) Return
        AddHandler Application.ThreadException, lIgnore
        ' OnThreadException raises Application.ThreadException; lIgnore is attached so that the
        ' raised exception is absorbed here.
        Application.OnThreadException(New InvalidOperationException())
        RemoveHandler Application.ThreadException, lIgnore
        Assert.Null(lScreen.Tag)
        Assert.False(lVariables.Submitted)
        Assert.Equal("", Variable(lVariables, "ZV_TITLE").GetValueAsText(SELTPresentation.seltpresText))
        ' A fresh container reads the system again and also finds ZV_TITLE empty, so Cancel wrote
        ' nothing back to the server.
        Assert.Equal("", Variable(New BExVariables(New BExApplication()), "ZV_TITLE").GetValueAsText(SELTPresentation.seltpresText))
    End Sub

    <Fact>
    Public Sub DisplayModeFollowsDropDownAndFaceClickCycle()
        Dim lVariables As BExVariables = NewContainer()
        Dim lScreen As BExVarScreen = OpenScreen(lVariables)
        Dim lCountry As SelUICtrlDDBox = Row(Of SelUICtrlDDBox)(lScreen, "ZV_COUNTRY")
        ' Key mode shows technical names throughout: provider captions show query names, labels
        ' show variable names, the selector shows keys, and the variant list shows keys.
        lScreen.btnDisplayKey.PerformClick()
        Assert.Equal({"Variables for All Providers", "DP_1 - SALES_Q01", "Variables for All Providers", "DP_2 - SALES_V01"}, Groups(lScreen))
        Assert.Equal("ZV_YEAR(*)", NameLabels(lScreen)(1))
        Assert.Equal("DE", Shown(lCountry))
        Assert.Equal({"", "CONTROLLING", "EUROPE_2024", "!PERS4F2A9C0B7D1E6A3F5C8B2D0E9"}, Items(lScreen.cmbVariant))
        Assert.True(lScreen.btnDisplayKey.Checked)
        ' Text-and-key mode puts the key in brackets after the text, both in the captions and in
        ' the variant list.
        lScreen.btnDisplayTextKey.PerformClick()
        Assert.Equal("DP_2 - Sales Analysis by Cost Center [SALES_V01]", Groups(lScreen)(3))
        Assert.Equal("Europe 2024 [EUROPE_2024]", Items(lScreen.cmbVariant)(2))
        ' Each click on the face steps on: Text and key -> Key -> Default -> Text -> Key and text.
        Dim lCycle As New List(Of String)
        ' Four clicks starting from text-and-key. Each record holds PresentationMode as a number,
        ' the third name label, the country field and the first provider caption.
        For lClick As Integer = 1 To 4
            lScreen.prntKeyTextDisplay.PerformClick()
            lCycle.Add(CInt(lVariables.PresentationMode) & "|" & NameLabels(lScreen)(2) & "|" & Shown(lCountry) & "|" & Groups(lScreen)(1))
        Next
        ' The face steps to Key (2), Default (0), Text (1), then Key and text (3). Default and
        ' Text render identically for these variables.
        Assert.Equal({"2|ZV_COUNTRY|DE|DP_1 - SALES_Q01", "0|Country|Germany|DP_1 - Sales Analysis",
                      "1|Country|Germany|DP_1 - Sales Analysis", "3|[ZV_COUNTRY] Country|[DE] Germany|DP_1 - [SALES_Q01] Sales Analysis"}, lCycle)
        ' The drop-down follows the face: after the last click key-and-text is checked and Key no
        ' longer is.
        Assert.True(lScreen.btnDisplayKeyText.Checked)
        Assert.False(lScreen.btnDisplayKey.Checked)
        lScreen.Close()
    End Sub

    <Fact>
    Public Sub PersonalizeStoresOnServerAndRebuildsScreen()
        ' StartSystem returns the system file, which StoredPersonalization later reads back.
        Dim lFile As String = StartSystem()
        Dim lScreen As BExVarScreen = OpenScreen(New BExVariables(New BExApplication()))
        ' lPersonalize(iOk, iShowAll) answers the personalize dialog. Unless iShowAll, it moves
        ' Country and Product Group to the personalized side; it sets the show box; then, from the
        ' dialog's own loop, it presses Modify Selections (when not show-all) and then OK or
        ' Cancel.
        Dim lPersonalize As Func(Of Boolean, Boolean, Action(Of Form)) =
            Function(iOk, iShowAll) Sub(iForm As Form)
                                        Dim lDialog As BExVarPersonalize = CType(iForm, BExVarPersonalize)
                                        If Not iShowAll Then
                                            For Each lName As String In {"Country", "Product Group"}
                                                lDialog.ltvAvailableVariables.Items.Cast(Of ListViewItem)().First(Function(i) i.Text = lName).Selected = True
                                                CType(lDialog.Controls.Find("btnMoveRight", True)(0), Button).PerformClick()
                                            Next
                                        End If
                                        lDialog.chkShowInVarScreen.Checked = iShowAll
                                        ' From the dialog's loop, so that the selector can be answered.
                                        lDialog.BeginInvoke(Sub()
                                                                If Not iShowAll Then lDialog.cmdModifySelections.PerformClick()
                                                                If iOk Then lDialog.cmdOk.PerformClick() Else lDialog.cmdCancel.PerformClick()
                                                            End Sub)
                                    End Sub
        ' Modify Selections on Product Group offers its member sets.
        Dim lOffered As New List(Of String)
        ' Records the member sets offered, checks only New Products and accepts.
        Dim lPickNew As Action(Of Form) = Sub(iForm As Form)
                                              Dim lList As ListView = iForm.Controls.OfType(Of ListView)().Single()
                                              lOffered.AddRange(lList.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text))
                                              For Each lItem As ListViewItem In lList.Items
                                                  lItem.Checked = lItem.Text = "New Products"
                                              Next
                                              iForm.AcceptButton.PerformClick()
                                          End Sub
        ' Cancel changes nothing.
        AnswerDialogs(lPersonalize(False, False), lPickNew)
        lScreen.btnPersonalize.PerformClick()
        ' lPickNew ran once on this first attempt, so lOffered holds a single list.
        Assert.Equal({"Top Sellers", "New Products", "All Products"}, lOffered)
        Assert.Contains("Country", NameLabels(lScreen))
        ' Cancel stores nothing, even though a member set was picked.
        Assert.Null(StoredPersonalization(lFile, "ZV_PRODGROUP"))
        ' OK stores them with the chosen member set and the screen is rebuilt without them.
        AnswerDialogs(lPersonalize(True, False), lPickNew)
        lScreen.btnPersonalize.PerformClick()
        Assert.DoesNotContain("Country", NameLabels(lScreen))
        ' Seven variables less the two personalized leave five rows.
        Assert.Equal(5, NameLabels(lScreen).Count)
        ' Country stores its current DE; Product Group stores the key of the picked set, MS_NEW.
        Assert.Equal("DE", StoredPersonalization(lFile, "ZV_COUNTRY"))
        Assert.Equal("MS_NEW", StoredPersonalization(lFile, "ZV_PRODGROUP"))
        ' With "show personalized variables" the screen shows it again.
        AnswerDialogs(lPersonalize(True, True))
        lScreen.btnPersonalize.PerformClick()
        ' Country stays personalized but appears on the screen again.
        Assert.Contains("Country", NameLabels(lScreen))
        lScreen.Close()
    End Sub

    <Fact>
    Public Sub PersonalizeDisplayButtonCyclesTheListTexts()
        Dim lScreen As BExVarScreen = OpenScreen(NewContainer())
        Dim lTexts As New List(Of String)
        AnswerDialogs(Sub(iForm As Form)
                          Dim lDialog As BExVarPersonalize = CType(iForm, BExVarPersonalize)
                          Dim lButton As BExTechTextDisplay = lDialog.ctlDisplayMode
                          Dim lRecord As Action = Sub()
                                                      ' The row is found through its Tag's variable, not
                                                      ' by its text, because the text changes with the
                                                      ' mode.
                                                      Dim lItem As ListViewItem = lDialog.ltvAvailableVariables.Items.Cast(Of ListViewItem)().First(Function(i) CType(i.Tag, BExVarPersonalize.VariableSelections).Variable.Name = "ZV_COUNTRY")
                                                      lTexts.Add(lItem.SubItems(0).Text & "|" & lItem.SubItems(1).Text)
                                                  End Sub
                          ' Key mode: both columns show keys.
                          lButton.SetDefaultMode(BExTechTextDisplay.DisplayMode.Key)
                          lRecord()
                          ' Menu item index 4 gives the bracketed key before the text, as the
                          ' second record shows.
                          lButton.tblTechButton.DropDownMenu.MenuItems(4).PerformClick()
                          lRecord()
                          ' Each face click steps on: text-key, key, default, then text; default
                          ' and text both read Country|Germany.
                          For lClick As Integer = 1 To 4
                              Raise(lButton.tlbTechName, "OnButtonClick", New ToolBarButtonClickEventArgs(lButton.tblTechButton))
                              lRecord()
                          Next
                          lDialog.cmdCancel.PerformClick()
                      End Sub)
        lScreen.btnPersonalize.PerformClick()
        Assert.Equal({"ZV_COUNTRY|DE", "[ZV_COUNTRY] Country|[DE] Germany", "Country [ZV_COUNTRY]|Germany [DE]", "ZV_COUNTRY|DE", "Country|Germany", "Country|Germany"}, lTexts)
        lScreen.Close()
    End Sub

    <Fact>
    Public Sub MessagesDialogShowsIconByTypeClassNumberAndTextAndOkClears()
        NewContainer()
        Dim lMessages As New BExMessages
        Dim lNumber As Integer = 0
        ' These five types give the type numbers 0, 1, 2, 3, 2 in the rows, so bemtGeneralError is
        ' shown like bemtError.
        For Each lType As BExMessage.MessageType In {BExMessage.MessageType.bemtWarning, BExMessage.MessageType.bemtInfo, BExMessage.MessageType.bemtError, BExMessage.MessageType.bemtGoods, BExMessage.MessageType.bemtGeneralError}
            lNumber += 1
            ' "00" & lNumber gives numbers 001 to 005, all under class CLASS.
            lMessages.AddNetMessage("Text " & lNumber, lType, "test", "00" & lNumber, "CLASS", False, "", "", "", "")
        Next
        Dim lDialog As New BExServerError(lMessages)
        Dim lRows As New List(Of String)
        lDialog.Show()
        ' The dialog is shown without a modal loop, so the reader is applied to it directly.
        ReadMessages(lRows)(lDialog)
        Assert.Equal({"0 CLASS 001 Text 1", "1 CLASS 002 Text 2", "2 CLASS 003 Text 3", "3 CLASS 004 Text 4", "2 CLASS 005 Text 5"}, lRows)
        ' Reading ends with OK, which empties the collection the dialog was built on and disposes
        ' the dialog.
        Assert.Equal(0, lMessages.Count)
        Assert.True(lDialog.IsDisposed)
    End Sub

    <Fact>
    Public Sub DoubleClickWritesTheLongTextAndStartsTheBrowser()
        Dim lScreen As BExVarScreen = OpenScreen(NewContainer())
        ' A snapshot of the existing BExError_*.html files, so that the new one is found by
        ' difference afterwards.
        Dim lBefore As String() = Directory.GetFiles(Path.GetTempPath(), "BExError_*.html")
        Dim lRows As New List(Of String)
        ' The browser, ln, links the file it is given into the current folder.
        Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\Software\VariableScreen\Analyzer", "DefaultBrowser", "ln")
        ' The registry value is removed in Finally even when the dialog or the check throws.
        Try
            AnswerDialogs(Sub(iForm As Form)
                              Dim lDialog As BExServerError = CType(iForm, BExServerError)
                              ' Selecting the first row before the double-click decides which
                              ' message's long text is written.
                              lDialog.lstErrors.Items(0).Selected = True
                              Raise(lDialog.lstErrors, "OnDoubleClick", EventArgs.Empty)
                              ReadMessages(lRows)(iForm)
                          End Sub)
            ' The empty mandatory ZV_YEAR makes Check open the messages dialog answered above.
            TypeInto(Row(Of SelUICtrlDDBox)(lScreen, "ZV_YEAR"), "")
            lScreen.btnCheck.PerformClick()
        Finally
            Using lKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\VariableScreen\Analyzer", True)
                ' False means no exception when the value is already gone.
                lKey.DeleteValue("DefaultBrowser", False)
            End Using
        End Try
        ' Where backslash paths are not mapped (MONO_IOMAP unset) the file is not in the temp folder.
        Dim lFile As String = Directory.GetFiles(Path.GetTempPath(), "BExError_*.html").Except(lBefore).Single()
        ' The link has the same file name in the current folder, so GetFullPath on the bare name
        ' finds it.
        Dim lLink As String = Path.GetFullPath(Path.GetFileName(lFile))
        ' The browser runs as its own process, so the test polls 50 times 100 ms, up to 5 s, for
        ' the link.
        For lWait As Integer = 1 To 50
            If File.Exists(lLink) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Dim lText As String = File.ReadAllText(lLink)
        File.Delete(lFile)
        File.Delete(lLink)
        Assert.Single(lRows)
        ' The application's messages are empty once the dialog has been read.
        Assert.Equal(0, lScreen.Variables.Application.Messages.Count)
        Assert.Contains("<h3>Mandatory variable Calendar Year</h3>", lText)
        Assert.Contains("a value for variable ZV_YEAR before", lText)
        lScreen.Close()
    End Sub

    <Fact>
    Public Sub MessageLabelOpensThePopupForErrorsByItselfElseOnClick()
        Dim lScreen As BExVarScreen = OpenScreen(NewContainer({"700_ANA_01_VAR_MESS", "700_ANA_02_GLOB_VARIANTS", "ANA_VAR_MSG_COMP"}, {"PARENT_MODE=PRECALCULATION"}))
        Dim lRows As New List(Of String)
        ' A warning only (no variant can be saved in precalculation with two providers): the label, no popup.
        AnswerDialogs(ReadMessages(lRows))
        ' Save As here yields a warning only.
        lScreen.btnSaveAs.PerformClick()
        ' The answer set up above waits unused, because a warning opens no popup.
        Assert.Empty(lRows)
        Assert.True(lScreen.lblMessages.Visible)
        Assert.Equal("There are Messages. Click to Display", lScreen.lblMessages.Text.Trim())
        Assert.NotNull(lScreen.lblMessages.Image)
        ' Clicking the label opens the popup, and the waiting answer reads it.
        Raise(lScreen.lblMessages, "OnClick", EventArgs.Empty)
        Assert.Equal({"0 RSR_EXCEL_RUNTIME_DE 015 Variants can not be saved (see longtext)"}, lRows)
        ' Once shown, the label switches its text.
        Assert.Equal("Already Displayed Messages", lScreen.lblMessages.Text.Trim())
        ' An error opens the popup by itself.
        lRows.Clear()
        AnswerDialogs(ReadMessages(lRows))
        TypeInto(Row(Of SelUICtrlDDBox)(lScreen, "ZV_COUNTRY"), "XX")
        lScreen.btnCheck.PerformClick()
        Assert.Equal({"2 VARCHECK 002 Value XX does not exist for variable Country (ZV_COUNTRY)"}, lRows)
        ' The error was shown at once, so the label reads as already displayed.
        Assert.Equal("Already Displayed Messages", lScreen.lblMessages.Text.Trim())
        lScreen.Close()
    End Sub

    <Fact>
    Public Sub ValueHelpTakesTypedValuesAndTheDialogsChoice()
        Dim lVariables As BExVariables = NewContainer()
        Dim lScreen As BExVarScreen = OpenScreen(lVariables)
        Dim lCountry As SelUICtrlDDBox = Row(Of SelUICtrlDDBox)(lScreen, "ZV_COUNTRY")
        Dim lYear As SelUICtrlDDBox = Row(Of SelUICtrlDDBox)(lScreen, "ZV_YEAR")
        ' No space after ";" is needed; the text still splits into two selections.
        TypeInto(lCountry, "DE;FR")
        Assert.Equal(2, lCountry.Selections.Count)
        ' A range is refused for a single value and marked until the screen shows the valid value again.
        TypeInto(lYear, "2020 - 2022")
        Assert.True(lYear.ContainsErrors)
        lScreen.btnCheck.PerformClick()
        ' The refused range never reached the variable, so Check shows its last valid value, 2024,
        ' and clears the mark.
        Assert.Equal("2024", Shown(lYear))
        Assert.False(lYear.ContainsErrors)
        ' The same check also rewrote the country label from the typed keys.
        Assert.Equal("Germany; France", Row(Of Label)(lScreen, "ZV_COUNTRY").Text)
        Dim lChecked As New List(Of String)
        ' Value help opens with the current selections checked; the answer swaps them for Italy
        ' and Japan.
        AnswerDialogs(Sub(iForm As Form)
                          Dim lList As ListView = iForm.Controls.OfType(Of ListView)().Single()
                          lChecked.AddRange(lList.CheckedItems.Cast(Of ListViewItem)().Select(Function(i) i.Text))
                          For Each lItem As ListViewItem In lList.Items
                              lItem.Checked = lItem.Text = "Italy" OrElse lItem.Text = "Japan"
                          Next
                          iForm.AcceptButton.PerformClick()
                      End Sub)
        ValueHelp(lCountry)
        Assert.Equal({"Germany", "France"}, lChecked)
        Assert.Equal("Italy; Japan", Shown(lCountry))
        lScreen.btnOk.PerformClick()
        Assert.True(lVariables.Submitted)
        ' OK writes keys, not texts, into the variable.
        Assert.Equal("IT; JP", Variable(lVariables, "ZV_COUNTRY").GetValueAsText(SELTPresentation.seltpresKey))
    End Sub

    <Theory>
    <InlineData("ZV_COSTNODE", "Corporation;Sales;Sales North;Sales South;Administration and IT;Administration;Information Technology")>
    <InlineData("ZV_COSTHIER", "Standard Cost Center Hierarchy;Cost Centers by Region")>
    Public Sub HierarchyVariablesOfferNodesOfTheActiveHierarchyOrHierarchies(ByVal iName As String, ByVal iOffered As String)
        Dim lScreen As BExVarScreen = OpenScreen(NewContainer())
        Dim lOffered As New List(Of String)
        ' Records what value help offers and closes without choosing anything.
        AnswerDialogs(Sub(iForm As Form)
                          lOffered.AddRange(iForm.Controls.OfType(Of ListView)().Single().Items.Cast(Of ListViewItem)().Select(Function(i) i.Text))
                          iForm.Close()
                      End Sub)
        ValueHelp(Row(Of SelUICtrlDDBox)(lScreen, iName))
        ' ZV_COSTNODE lists the nodes of its active hierarchy in tree order; ZV_COSTHIER lists the
        ' hierarchies themselves.
        Assert.Equal(iOffered.Split(";"c), lOffered)
        lScreen.Close()
    End Sub

    <Fact>
    Public Sub HierarchyNodeNotInTheHierarchyMarksTheSelectorInsteadOfValueHelp()
        Dim lScreen As BExVarScreen = OpenScreen(NewContainer({"700_ANA_01_VAR_MESS", "ANA_MAN_HIER_INPUT"}))
        Dim lNode As SelUICtrlDDBox = Row(Of SelUICtrlDDBox)(lScreen, "ZV_COSTNODE")
        Dim lRows As New List(Of String)
        ' NORTH is typed but not yet checked.
        TypeInto(lNode, "NORTH")
        ' Value help on another selector hands the typed node to the container unchecked.
        AnswerDialogs(Sub(iForm As Form) iForm.Close(), ReadMessages(lRows, False))
        ValueHelp(Row(Of SelUICtrlDDBox)(lScreen, "ZV_COUNTRY"))
        ' The node's value help checks first; BRAIN 643 marks the selector and opens no value help.
        ValueHelp(lNode)
        Assert.Equal({"2 BRAIN 643 Node NORTH is not in hierarchy CC_STANDARD of variable Cost Center Node (ZV_COSTNODE)"}, lRows)
        Assert.True(lNode.ContainsErrors)
        ' The message went to the dialog and was not left in the application's list.
        Assert.Equal(0, lScreen.Variables.Application.Messages.Count)
        lScreen.Close()
    End Sub

    <Fact>
    Public Sub MemberSetListSortsByDisplayModeOnClickAndOkSubmitsThePick()
        ' An extra set, MS_AAA "Zero Stock", whose key sorts first and whose text sorts last.
        Dim lVariables As BExVariables = NewContainer(Nothing, Nothing, "<MemberSet><VNAM>ZV_PRODGROUP</VNAM><KEY>MS_AAA</KEY><TEXT>Zero Stock</TEXT></MemberSet>")
        Dim lScreen As BExVarScreen = OpenScreen(lVariables)
        Dim lList As ComboBox = Row(Of ComboBox)(lScreen, "ZV_PRODGROUP")
        ' Before any display change the list shows keys in key order.
        Assert.Equal({"MS_AAA", "MS_ALL", "MS_NEW", "MS_TOP"}, Items(lList))
        Assert.Equal("MS_TOP", lList.SelectedValue)
        lScreen.btnDisplayTextKey.PerformClick()
        ' The list re-sorts on a click, by the text shown for the current mode.
        Raise(lList, "OnClick", EventArgs.Empty)
        Assert.Equal({"All Products [MS_ALL]", "New Products [MS_NEW]", "Top Sellers [MS_TOP]", "Zero Stock [MS_AAA]"}, Items(lList))
        ' The selection follows its item, not its index.
        Assert.Equal("MS_TOP", lList.SelectedValue)
        ' After re-sorting, index 1 is New Products.
        lList.SelectedIndex = 1
        Assert.Equal("MS_NEW", lList.SelectedValue)
        lScreen.btnOk.PerformClick()
        Assert.True(lVariables.Submitted)
        ' The variable takes the picked set; its text reads New Products.
        Assert.Equal("New Products", Variable(lVariables, "ZV_PRODGROUP").GetValueAsText(SELTPresentation.seltpresText))
    End Sub

    <Fact>
    Public Sub QueryTablePrefillsEmptySelectorsByNameOrDescriptionAndChecksAtLoad()
        ' Rows match ZV_MATERIAL by name and the cost hierarchy and Country by description.
        Dim lTable As DataTable = QueryTable("ZV_MATERIAL,I,BT,M-100,M-300,0MATERIAL", "Cost Center Hierarchy,I,EQ,CC_REGIONS,,0COSTCENTER", "Country,I,EQ,FR,,0COUNTRY")
        Dim lScreen As BExVarScreen = OpenScreen(NewContainer(), lTable)
        ' The texts come from the check that ran by itself.
        Assert.Equal("Desk Lamp - Standing Desk", Row(Of Label)(lScreen, "ZV_MATERIAL").Text)
        Assert.Equal("Cost Centers by Region", Row(Of Label)(lScreen, "ZV_COSTHIER").Text)
        ' Country already had DE, so its FR row is ignored.
        Assert.Equal("Germany", Row(Of Label)(lScreen, "ZV_COUNTRY").Text)
        lScreen.Close()
    End Sub

    <Fact>
    Public Sub CaptionsFromTheTextPoolElseEnglish()
        Dim lScreen As BExVarScreen = OpenScreen(NewContainer())
        Assert.Equal("Enter Values for Variables", lScreen.Text)
        Assert.Equal("Check values", lScreen.btnCheck.Text)
        Assert.Equal("Variants", lScreen.lblVariant.Text)
        Assert.Equal("Display Mode", lScreen.prntKeyTextDisplay.Tooltip)
        Assert.Equal("Variables for All Providers", Groups(lScreen)(0))
        Assert.Equal("OK", lScreen.btnOk.Text)
        Assert.Equal("Cancel", lScreen.btnCancel.Text)
        Assert.Equal("Technical Names only", lScreen.btnDisplayKey.Text)
        Assert.Equal("Default(Description)", lScreen.btnDisplayDefault.Text)
        lScreen.Close()
    End Sub

    ''' <summary>
    ''' Per variable: the selector type; the value, hierarchy and range multiplicities; and whether
    ''' exclusion and patterns both apply. Only ZV_COUNTRY allows many values with exclusion.
    ''' </summary>
    <Theory>
    <InlineData("ZV_YEAR", SELTSelectorType.seltypHIERARCHY, SELTMultiplicity.seltmultEQ, SELTMultiplicity.seltmultNONE, SELTMultiplicity.seltmultNONE, False)>
    <InlineData("ZV_COUNTRY", SELTSelectorType.seltypMIXED, SELTMultiplicity.seltmultMANY, SELTMultiplicity.seltmultNONE, SELTMultiplicity.seltmultMANY, True)>
    <InlineData("ZV_MATERIAL", SELTSelectorType.seltypMIXED, SELTMultiplicity.seltmultNONE, SELTMultiplicity.seltmultNONE, SELTMultiplicity.seltmultEQ, False)>
    <InlineData("ZV_COSTNODE", SELTSelectorType.seltypMIXED, SELTMultiplicity.seltmultEQ, SELTMultiplicity.seltmultEQ, SELTMultiplicity.seltmultNONE, False)>
    <InlineData("ZV_COSTHIER", SELTSelectorType.seltypHIERARCHY, SELTMultiplicity.seltmultEQ, SELTMultiplicity.seltmultNONE, SELTMultiplicity.seltmultNONE, False)>
    Public Sub GetSelectorContextSetsMultiplicitiesPerParameterSelection(ByVal iName As String, ByVal iType As SELTSelectorType, ByVal iValues As SELTMultiplicity, ByVal iHier As SELTMultiplicity, ByVal iRanges As SELTMultiplicity, ByVal iExclude As Boolean)
        Dim lVariable As BExVariable = Variable(NewContainer(), iName)
        Dim lContext As SelContext = BExVarScreen.GetSelectorContext(lVariable)
        Assert.Equal({CInt(iType), CInt(iValues), CInt(iHier), CInt(iRanges)}, {CInt(lContext.SelectorType), CInt(lContext.SelectionObject.ValueMultiplicity), CInt(lContext.SelectionObject.HierMultiplicity), CInt(lContext.SelectionObject.RangeMultiplicity)})
        ' iExclude requires both flags, so a single false flag fails the row without saying which
        ' one.
        Assert.Equal(iExclude, lContext.SelectionObject.AllowExcludeOption AndAlso lContext.AllowContainsPattern)
        ' The selection object takes the variable's object name and handle unchanged.
        Assert.Equal(lVariable.ObjectName, lContext.SelectionObject.InfoObjectName)
        Assert.Equal(lVariable.Handle, lContext.SelectionObject.SessionHandle)
        ' Only ZV_COSTHIER draws its values from hierarchy metadata; ZV_YEAR shares its selector
        ' type but not this source.
        Assert.Equal(iName = "ZV_COSTHIER", TypeOf lContext.ValueSource Is SelHierMetaData)
    End Sub

    <Fact>
    Public Sub SelectionsAndVariableValuesConvertBothWays()
        Dim lVariables As BExVariables = NewContainer()
        Dim lCountry As BExVariable = Variable(lVariables, "ZV_COUNTRY")
        Dim lSelections As ISelFullSelectedValues = New SelSelectedValues("0COUNTRY")
        ' Reads the current DE together with its text, Germany.
        BExVarScreen.GetSelectorSelectionFromVariable(lCountry, lSelections, lVariables)
        Assert.Equal("DE Germany", lSelections(0).ValueLowExt & " " & lSelections(0).ValueLowText)
        ' Adds an exclusion range from FR to IT beside DE.
        lSelections.Add(New SelSelectedValue With {.ValueSign = "E", .ValueOperator = "BT", .ValueLowIntNC = "FR", .ValueLowExtNC = "FR", .ValueHighIntNC = "IT", .ValueHighExtNC = "IT"})
        BExVarScreen.setUiSelectorValueToVariable(lCountry, lSelections)
        ' Written back and read in key mode: the include DE and the exclusion "!FR - IT".
        Assert.Equal("DE; !FR - IT", lCountry.GetValueAsText(SELTPresentation.seltpresKey))
        ' No selection leaves one empty value, which gives no selection back.
        BExVarScreen.setUiSelectorValueToVariable(lCountry, New SelSelectedValues(""))
        Assert.Equal(1, lCountry.VariableValues.Count)
        Assert.Equal("", lCountry.GetValueAsText(SELTPresentation.seltpresKey))
        ' Re-reading leaves lSelections empty, although it held two entries before.
        BExVarScreen.GetSelectorSelectionFromVariable(lCountry, lSelections, lVariables)
        Assert.Equal(0, lSelections.Count)
        ' A node carries the active hierarchy.
        BExVarScreen.GetSelectorSelectionFromVariable(Variable(lVariables, "ZV_COSTNODE"), lSelections, lVariables)
        Assert.Equal("SALES CC_STANDARD", lSelections(0).ValueLowExt & " " & lSelections(0).HierName)
        ' The query table counts only for a variable without values, by description or name.
        Dim lTable As DataTable = QueryTable("Material,I,EQ,M-200,,0MATERIAL", "ZV_COUNTRY,I,EQ,ES,,0COUNTRY")
        ' ZV_MATERIAL has no values and matches the "Material" row; InfoObjectName comes from
        ' IOBJNM.
        BExVarScreen.GetSelectorSelectionFromQueryVariable(Variable(lVariables, "ZV_MATERIAL"), lSelections, lVariables, lTable)
        Assert.Equal("M-200 0MATERIAL", lSelections(0).ValueLowExt & " " & lSelections(0).InfoObjectName)
        ' ZV_COUNTRY still holds the one empty value left above, which counts as a value here, so
        ' its ES row is not taken and nothing is selected.
        BExVarScreen.GetSelectorSelectionFromQueryVariable(lCountry, lSelections, lVariables, lTable)
        Assert.Equal(0, lSelections.Count)
    End Sub

End Class
