Imports com.sap.bi.et.analyzer.api
Imports com.sap.bi.et.analyzer.api.variables
Imports com.sap.bi.et.Communication
Imports com.sap.bi.et.selector.api
Imports com.sap.bi.et.selector.BExSelectorDialog

''' <summary>The rules the jobs rest on, each reached through the library's own code on the stand-in's system file.</summary>
Public Class RuleTests

#Region "helpers"

    ''' <summary>One row of the system file: Row("Value", "VNAM=ZV_YEAR", "LOW=2023").</summary>
    Private Shared Function Row(ByVal iTable As String, ByVal ParamArray iFields() As String) As String
        ' Each field becomes one child element named by the part before "=", wrapped in an element
        ' named after the table.
        Dim lXml As String = "<" & iTable & ">"
        For Each lField As String In iFields
            ' The limit of 2 keeps any later "=" inside the value. "DATAPROVIDER=" splits into
            ' {"DATAPROVIDER", ""}, which writes an empty element; a field without "=" would have
            ' no lParts(1).
            Dim lParts() As String = lField.Split({"="c}, 2)
            ' Escape turns "&", "<" and ">" in values such as "Delete &1 (&2&3&4)?" into entities,
            ' so the row stays well-formed XML.
            lXml &= "<" & lParts(0) & ">" & Security.SecurityElement.Escape(lParts(1)) & "</" & lParts(0) & ">"
        Next
        Return lXml & "</" & iTable & ">"
    End Function

    ''' <summary>Current values of ZV_COUNTRY besides the shipped DE: an exclusion, a range and a pattern.</summary>
    Private Shared ReadOnly CountryRows As String =
        Row("Value", "VNAM=ZV_COUNTRY", "DATAPROVIDER=DP_1", "HANDLE=0001", "SIGN=E", "OPT=EQ", "LOW=FR") &
        Row("Value", "VNAM=ZV_COUNTRY", "DATAPROVIDER=DP_1", "HANDLE=0001", "SIGN=I", "OPT=BT", "LOW=ES", "HIGH=IT")

    ''' <summary>A global variant MIXED of DEVELOPER holding ZV_TITLE and ZV_COUNTRY with data provider "" and ZV_YEAR of DP_1.</summary>
    Private Shared ReadOnly MixedVariant As String =
        Row("Variant", "KEY=MIXED", "DESCRIPTION=Mixed", "OWNER=DEVELOPER", "GLOBAL=X") &
        Row("VariantValue", "VARIANT=MIXED", "VNAM=ZV_TITLE", "DATAPROVIDER=", "SIGN=I", "OPT=EQ", "LOW=Mixed") &
        Row("VariantValue", "VARIANT=MIXED", "VNAM=ZV_COUNTRY", "DATAPROVIDER=", "SIGN=I", "OPT=EQ", "LOW=IT") &
        Row("VariantValue", "VARIANT=MIXED", "VNAM=ZV_YEAR", "DATAPROVIDER=DP_1", "SIGN=I", "OPT=EQ", "LOW=2021")

    ''' <summary>Replaces the variable's values by these, each "SIGN OPT LOW [HIGH]".</summary>
    Private Shared Sub SetValues(ByVal iVariable As BExVariable, ByVal ParamArray iSpecs() As String)
        ' Removes every existing value first, so the result holds only the given specs.
        iVariable.VariableValues.RemoveAll()
        ' Empty specs are skipped. SetValues(v) with no specs therefore leaves the variable with
        ' no value at all, unlike "I EQ ", which adds one value with an empty low.
        For Each lSpec As String In iSpecs.Where(Function(s) s <> "")
            ' The appended space guarantees four parts. "I EQ 2022" becomes {"I","EQ","2022",""},
            ' so HIGH is "". "I EQ " becomes {"I","EQ","",""}, an include whose low is empty.
            Dim lParts() As String = (lSpec & " ").Split(" "c)
            ' Internal and external forms get the same text, because the test specs are written as
            ' keys.
            iVariable.VariableValues.AddValue(New BExValues.VariableValue With {.Sign = lParts(0), .Operator = lParts(1),
                .LowInt = lParts(2), .VarLowExt = lParts(2), .HighInt = lParts(3), .VarHighExt = lParts(3)})
        Next
    End Sub

    ''' <summary>Selections from "SIGN OPT LOW [HIGH]|...".</summary>
    Private Shared Function Selections(ByVal iSpecs As String) As ISelFullSelectedValues
        Dim lResult As New SelSelectedValues("")
        ' RemoveEmptyEntries makes "" give an empty selection list rather than one blank entry.
        For Each lSpec As String In iSpecs.Split({"|"c}, StringSplitOptions.RemoveEmptyEntries)
            ' The same space padding as SetValues: "I BT M-100 M-200" keeps its high, and "E CP
            ' G*" gets "" as high.
            Dim lParts() As String = (lSpec & " ").Split(" "c)
            lResult.Add(New SelSelectedValue With {.ValueSign = lParts(0), .ValueOperator = lParts(1), .ValueLowExt = lParts(2), .ValueLowInt = lParts(2), .ValueHighExt = lParts(3), .ValueHighInt = lParts(3)})
        Next
        Return lResult
    End Function

    ''' <summary>"SIGN OPT LOW [HIGH] [LOWTEXT] [HIGHTEXT]; ..."; Nothing for Nothing.</summary>
    Private Shared Function Shown(ByVal iValues As ISelFullSelectedValues) As String
        ' Nothing is returned for Nothing, so a refused parse stays distinguishable from an empty
        ' selection list, which gives "".
        If iValues Is Nothing Then Return Nothing
        ' Empty parts are dropped, so a single value shows as "I EQ DE" and a range with texts
        ' shows as "I BT ES GB Spain United Kingdom".
        Return String.Join("; ", iValues.Cast(Of ISelFullSelectedValue)().Select(Function(v) String.Join(" ",
            {v.ValueSign, v.ValueOperator, v.ValueLowExt, v.ValueHighExt, v.ValueLowText, v.ValueHighText}.Where(Function(s) s <> ""))))
    End Function

    ''' <summary>"DP.VARIABLE" of each entry, sorted, joined with " ".</summary>
    Private Shared Function Names(ByVal iList As ArrayList) As String
        ' Ordinal sorting makes the string independent of list order. A common variable has an
        ' empty DataProviderName and prints as ".ZV_PRODGROUP", which sorts before "DP_..."
        ' because "." is below the letters.
        Return String.Join(" ", iList.Cast(Of BExVariables.VariableDetails)().Select(Function(d) d.DataProviderName & "." & d.VariableName).OrderBy(Function(s) s, StringComparer.Ordinal))
    End Function

    Private Shared Function Messages(ByVal iVariables As BExVariables) As String
        ' Each message becomes its type as a number, its class, its number and its text, and the
        ' messages are joined with "|".
        Return String.Join("|", iVariables.Messages.Cast(Of BExMessage)().Select(Function(m) CInt(m.MsgTy) & " " & m.Arbgb & " " & m.TextNR & " " & m.Text))
    End Function

    ''' <summary>The screen's selectors from top to bottom: ZV_YEAR, ZV_COUNTRY, ZV_MATERIAL, ZV_COSTNODE, ZV_COSTHIER.</summary>
    Private Shared Function Selector(ByVal iScreen As BExVarScreen, ByVal iIndex As Integer) As SelUICtrlDDBox
        ' Sorting by Top gives the on-screen order, whatever order the panel holds its controls
        ' in, so iIndex 0 is ZV_YEAR.
        Return iScreen.pnlVariables.Controls.OfType(Of SelUICtrlDDBox)().OrderBy(Function(s) s.Top).ElementAt(iIndex)
    End Function

#End Region

    <Fact>
    Public Sub TextPool_FillsPlaceholdersElseEnglishFallback()
        ' Only text 155 and long text VARCHECK 004 are put into the system file; any other number
        ' has no row.
        StartSystem(Nothing, Nothing, Row("Text", "GROUP=RSR_BEXANALYZER_TEXT", "NUMBER=155", "TEXT=Delete &1 (&2&3&4)?") &
            Row("LongText", "CLASS=VARCHECK", "NUMBER=004", "HTML=&4: &1 > &2 (&3)"))
        Dim lValues() As String = {"M-400", "M-100", "Material", "ZV_MATERIAL"}
        ' "&1" takes "Mine". "&2" to "&4" get no values and become empty, which leaves "()" in the
        ' result.
        Assert.Equal("Delete Mine ()?", BExVariableTexts.DoYouWantToDeleteV1Variant("Mine"))
        ' Each "&n" takes lValues(n - 1): &4 becomes ZV_MATERIAL, &1 becomes M-400, &2 becomes
        ' M-100 and &3 becomes Material.
        Assert.Equal("ZV_MATERIAL: M-400 > M-100 (Material)", BExTextPool.BWMessageLongText("VARCHECK", "004", "short", lValues))
        ' VARCHECK 003 has no long-text row, so the short text passed in comes back unchanged.
        Assert.Equal("short", BExTextPool.BWMessageLongText("VARCHECK", "003", "short", lValues))
    End Sub

    ''' <summary>
    ''' Default shows texts and Key shows keys; KeyText puts the bracketed key before the text and
    ''' TextKey puts it after. "!" marks the exclusion, " - " joins a range, and "; " separates
    ''' values.
    ''' </summary>
    <Theory>
    <InlineData(SELTPresentation.seltpresDefault, "!France; Spain - Italy; Germany; XX; Japan")>
    <InlineData(SELTPresentation.seltpresKey, "!FR; ES - IT; DE; XX; JP")>
    <InlineData(SELTPresentation.seltpresKeyText, "![FR] France; [ES] Spain - [IT] Italy; [DE] Germany; XX; [JP] Japan")>
    <InlineData(SELTPresentation.seltpresTextKey, "!France [FR]; Spain [ES] - Italy [IT]; Germany [DE]; XX; Japan [JP]")>
    Public Sub GetValueAsText_ShowsEachValueByMode(ByVal iMode As SELTPresentation, ByVal iExpected As String)
        ' Germany comes after the two rows of CountryRows in every mode, so the added values are
        ' listed ahead of the value the system file already holds.
        Dim lVariables As BExVariables = NewContainer(Nothing, Nothing, CountryRows)
        Dim lCountry As BExValues = Variable(lVariables, "ZV_COUNTRY").VariableValues
        ' A key without a text prints as the bare key in every mode, with no brackets: "XX".
        lCountry.AddValue(New BExValues.VariableValue With {.LowInt = "XX"})
        ' A value with nothing set adds neither an entry nor a separator to the joined text.
        lCountry.AddValue(New BExValues.VariableValue)
        ' The text passed here appears exactly as text from the server does: "[JP] Japan".
        lCountry.AddValue(New BExValues.VariableValue With {.LowInt = "JP", .VarLowText = "Japan"})
        Assert.Equal(iExpected, Variable(lVariables, "ZV_COUNTRY").GetValueAsText(iMode))
        ' ZV_TITLE shows its external value in all four modes; its VarLowText "not shown" never
        ' appears.
        Variable(lVariables, "ZV_TITLE").VariableValues.AddValue(New BExValues.VariableValue With {.VarLowExt = "Q4 report", .VarLowText = "not shown"})
        Assert.Equal("Q4 report", Variable(lVariables, "ZV_TITLE").GetValueAsText(iMode))
        ' A variable whose only value is empty yields "", not Nothing.
        Variable(lVariables, "ZV_MATERIAL").VariableValues.AddValue(New BExValues.VariableValue)
        Assert.Equal("", Variable(lVariables, "ZV_MATERIAL").GetValueAsText(iMode))
    End Sub

    <Fact>
    Public Sub SaveDialog_EditabilityFollowsKindModeAndRequiredFields()
        Dim lVariables As BExVariables = NewContainer()
        ' Making EUROPE_2024 the default is what checks cbxUseAsDefault when that variant is
        ' edited below.
        lVariables.setDefaultVariant("EUROPE_2024")
        Dim lScreen As BExVarScreen = OpenScreen(lVariables)
        ' lCheck asserts, in order: OK enabled, which button Enter triggers (Cancel whenever OK is
        ' off), whether the name field is editable, and whether the personal/global box is
        ' editable.
        Dim lCheck As Action(Of BExSaveVariant, Boolean, Boolean, Boolean) =
            Sub(iDialog, iOk, iName, iKind)
                Assert.Equal(iOk, iDialog.cmdOk.Enabled)
                Assert.Same(If(iOk, iDialog.cmdOk, iDialog.cmdCancel), iDialog.AcceptButton)
                Assert.Equal(iName, iDialog.tBxName.Enabled)
                Assert.Equal(iKind, iDialog.cbxUserVariant.Enabled)
            End Sub
        ' New: personal needs a description; global a description and a name.
        Dim lNew As New BExSaveVariant(lVariables, lScreen, "", "")
        ' An empty key opens the dialog for a new variant, which starts as personal.
        Assert.True(lNew.cbxUserVariant.Checked)
        ' With no description OK is off; the name field stays locked while the variant is
        ' personal.
        lCheck(lNew, False, False, True)
        lNew.txtDescription.Text = "Mine"
        lCheck(lNew, True, False, True)
        lNew.cbxUserVariant.CheckState = CheckState.Unchecked ' as a click does; under Mono, Checked raises no CheckStateChanged
        ' Switched to global: the name field opens, and OK goes off again until a name is entered.
        lCheck(lNew, False, True, True)
        lNew.tBxName.Text = "glob"
        lCheck(lNew, True, True, True)
        lNew.txtDescription.Text = ""
        ' Clearing the description disables OK even though a name is present.
        lCheck(lNew, False, True, True)
        ' Edit: key and kind fixed, only the description required; the default flag from the screen.
        Dim lGlobal As New BExSaveVariant(lVariables, lScreen, "EUROPE_2024", "Europe 2024")
        ' EUROPE_2024 opens as a global variant: its box is unchecked, and lCheck below shows it
        ' cannot be changed.
        Assert.False(lGlobal.cbxUserVariant.Checked)
        Assert.True(lGlobal.cbxUseAsDefault.Checked)
        ' When editing, OK is on because the description is filled, while name and kind stay
        ' locked.
        lCheck(lGlobal, True, False, False)
        lGlobal.txtDescription.Text = ""
        lCheck(lGlobal, False, False, False)
        ' This key, taken from the screen's variant list, opens as personal. Its description is
        ' empty, so OK starts disabled, and it is not the default variant.
        Dim lPersonal As New BExSaveVariant(lVariables, lScreen, "!PERS4F2A9C0B7D1E6A3F5C8B2D0E9", "")
        Assert.True(lPersonal.cbxUserVariant.Checked)
        Assert.False(lPersonal.cbxUseAsDefault.Checked)
        lCheck(lPersonal, False, False, False)
        lScreen.Close()
    End Sub

    ''' <summary>
    ''' A provider variable stored with data provider "" counts as held when the variables are not
    ''' melted, and as excluded when they are; a common variable stored with "" is held either way.
    ''' </summary>
    <Theory>
    <InlineData("", "")>
    <InlineData("X", "DP_1.ZV_COUNTRY ")>
    Public Sub SaveDialog_ExclusionBoxesFromStoredVariantMeltedOrNot(ByVal iMelt As String, ByVal iCountry As String)
        ' The two cases differ only in MELT_VARIABLES; MixedVariant stores ZV_COUNTRY under data
        ' provider "".
        Dim lVariables As BExVariables = NewContainer(Nothing, {"MELT_VARIABLES=" & iMelt}, MixedVariant)
        Dim lScreen As BExVarScreen = OpenScreen(lVariables)
        Dim lDialog As New BExSaveVariant(lVariables, lScreen, "MIXED", "Mixed")
        Dim lBoxes As List(Of CheckBox) = lDialog.pnlVariables.Controls.OfType(Of CheckBox)().ToList()
        ' One check box per variable, named after the variable, seven in all.
        Assert.Equal(7, lBoxes.Count)
        ' A checked box means excluded. The variant holds ZV_TITLE, ZV_YEAR and, when not melted,
        ' ZV_COUNTRY, so each remaining variable is checked.
        Assert.Equal("ZV_COSTHIER ZV_COSTNODE " & If(iCountry = "", "", "ZV_COUNTRY ") & "ZV_MATERIAL ZV_PRODGROUP",
            String.Join(" ", lBoxes.Where(Function(b) b.Checked).Select(Function(b) b.Name).OrderBy(Function(s) s, StringComparer.Ordinal)))
        ' Each entry carries its data provider: ZV_PRODGROUP with "", the cost and material
        ' variables with DP_2, and ZV_COUNTRY, when excluded, with DP_1. The trailing space in
        ' iCountry lets it join the string in place.
        Assert.Equal(".ZV_PRODGROUP " & iCountry & "DP_2.ZV_COSTHIER DP_2.ZV_COSTNODE DP_2.ZV_MATERIAL", Names(lDialog.CreateExcludeVariablesList()))
        ' Unchecking ZV_PRODGROUP and ZV_COSTNODE takes them off the list, and checking ZV_TITLE
        ' adds it with data provider "", so ".ZV_TITLE" sorts first.
        lBoxes.Single(Function(b) b.Name = "ZV_PRODGROUP").Checked = False
        lBoxes.Single(Function(b) b.Name = "ZV_TITLE").Checked = True
        lBoxes.Single(Function(b) b.Name = "ZV_COSTNODE").Checked = False
        Assert.Equal(".ZV_TITLE " & iCountry & "DP_2.ZV_COSTHIER DP_2.ZV_MATERIAL", Names(lDialog.CreateExcludeVariablesList()))
        lScreen.Close()
    End Sub

    ''' <summary>
    ''' iIndex picks the selector: 0 is ZV_YEAR (one include value only), 1 is ZV_COUNTRY (lists,
    ''' exclusions, ranges, patterns) and 2 is ZV_MATERIAL (a range). Nothing means the typed text
    ''' is refused, as with a pattern inside a range or a range missing an end.
    ''' </summary>
    <Theory>
    <InlineData(1, "DE; !FR; A - C; G*; !G*", "I EQ DE; E EQ FR; I BT A C; I CP G*; E CP G*")>
    <InlineData(1, "A* - C", Nothing)>
    <InlineData(1, "A - B - C", Nothing)>
    <InlineData(1, "- C", Nothing)>
    <InlineData(1, "A -", Nothing)>
    <InlineData(0, "2023", "I EQ 2023")>
    <InlineData(0, "2023; 2024", Nothing)>
    <InlineData(0, "2020 - 2023", Nothing)>
    <InlineData(0, "!2023", Nothing)>
    <InlineData(0, "20*", Nothing)>
    <InlineData(2, "M-100 - M-400", "I BT M-100 M-400")>
    <InlineData(1, "Germany; FR", "I EQ DE Germany; I EQ FR")>
    <InlineData(1, "Germany; france", "I EQ DE Germany; I EQ FR France", True)>
    <InlineData(1, "Germany; XX", Nothing, True)>
    <InlineData(1, "Germany; XX", "I EQ DE Germany; I EQ XX", True, "ANA_NON_EXIST_MDVAL")>
    Public Sub Selector_TypedTextWithinTheMultiplicities(ByVal iIndex As Integer, ByVal iText As String, ByVal iExpected As String, Optional ByVal iWithHelp As Boolean = False, Optional ByVal iSwitch As String = "")
        ' A Switch row is written only when a switch is named; ANA_NON_EXIST_MDVAL lets the
        ' unknown key XX through when value help is set.
        Dim lVariables As BExVariables = NewContainer(Nothing, Nothing, If(iSwitch = "", "", Row("Switch", "NAME=" & iSwitch)))
        Dim lScreen As BExVarScreen = OpenScreen(lVariables)
        Dim lSelector As SelUICtrlDDBox = Selector(lScreen, iIndex)
        If iWithHelp Then
            ' With value help, "france" matches the member France regardless of case and gains its
            ' key, and XX is refused unless the switch is set.
            lSelector.SelectorContext.ValueHelp = lVariables.GetF4Parameters(Variable(lVariables, "ZV_COUNTRY").VarKey, Nothing, True)
        End If
        ' Shown turns a refused parse (Nothing) into Nothing, so the Nothing rows compare
        ' directly.
        Assert.Equal(iExpected, Shown(lSelector.ParseTypedText(iText)))
        lScreen.Close()
    End Sub

    <Theory>
    <InlineData("ZV_YEAR", "I EQ 2023|E EQ 2020", "2024", "", "", "I EQ 2024 2024")>
    <InlineData("ZV_YEAR", "I EQ 2023|E EQ 2020", "", "", "", "E EQ 2020")>
    <InlineData("ZV_COUNTRY", "I EQ DE|I BT A C|E CP G*", "FR,IT", "ES", "GB", "I EQ FR France; I EQ IT Italy; I BT A C; E CP G*; I BT ES GB Spain United Kingdom")>
    <InlineData("ZV_MATERIAL", "I BT M-100 M-200", "", "M-300", "M-400", "I BT M-300 M-400 Standing Desk Bookshelf")>
    <InlineData("ZV_MATERIAL", "I BT M-100 M-200", "", "", "", "I BT M-100 M-200")>
    Public Sub SelectorDialog_ChoiceKeepsWhatTheMultiplicitiesAllow(ByVal iName As String, ByVal iCurrent As String, ByVal iKeys As String, ByVal iLow As String, ByVal iHigh As String, ByVal iExpected As String)
        Dim lVariables As BExVariables = NewContainer()
        Using lDialog As New SelUIDialog
            lDialog.SelectorContext = BExVarScreen.GetSelectorContext(Variable(lVariables, iName))
            lDialog.Selections = Selections(iCurrent)
            ' Checked keys replace the single include values, and a low/high pair adds a range.
            ' ZV_YEAR, which takes one value, drops 2023 for 2024 and keeps only the exclusion
            ' when nothing is chosen. ZV_COUNTRY drops DE but keeps its range and pattern and
            ' appends the new ones. ZV_MATERIAL's range changes only when both ends are given.
            lDialog.ApplyChoice(iKeys.Split({","c}, StringSplitOptions.RemoveEmptyEntries), iLow, iHigh)
            Assert.Equal(iExpected, Shown(lDialog.Selections))
        End Using
    End Sub

    <Fact>
    Public Sub FrontendCheck_EveryMandatoryVariableNeedsAValue()
        ' ZV_RT is added as an eighth variable whose entry is mandatory at runtime.
        Dim lVariables As BExVariables = NewContainer(Nothing, Nothing, Row("Variable", "NAME=ZV_RT", "DESCRIPTION=Runtime Year", "HANDLE=0001", "RANK=80",
            "VARTYPE=VAR_e_r_type_fix_values", "PARSEL=VAR_parameter_selection_single_value_selection", "ENTRY=INPUT_MANDATORY_AT_RUNTIME", "IOBJ=0CALYEAR", "HELP=X"))
        ' "I EQ " leaves a value with an empty low, which the check treats as no value.
        SetValues(Variable(lVariables, "ZV_YEAR"), "I EQ ")
        ' ZV_COUNTRY loses all of its values but raises no message below.
        SetValues(Variable(lVariables, "ZV_COUNTRY"))
        ' With False the check still fails but records no messages.
        Assert.False(lVariables.VarsFrontendCheck(False))
        Assert.Equal(0, lVariables.Messages.Count)
        ' With True each mandatory variable that lacks a value adds one VARCHECK 001 message,
        ' ZV_YEAR before ZV_RT.
        Assert.False(lVariables.VarsFrontendCheck(True))
        Assert.Equal("3 VARCHECK 001 Enter a value for the mandatory variable Calendar Year (ZV_YEAR)|" &
            "3 VARCHECK 001 Enter a value for the mandatory variable Runtime Year (ZV_RT)", Messages(lVariables))
        ' Messages accumulate across checks, so they are cleared before the second run.
        lVariables.Messages.ClearAll()
        SetValues(Variable(lVariables, "ZV_YEAR"), "I EQ 2022")
        ' An exclusion alone is enough to count as a value for the runtime-mandatory variable.
        SetValues(Variable(lVariables, "ZV_RT"), "E EQ 2020")
        Assert.True(lVariables.VarsFrontendCheck(True))
        Assert.Equal(0, lVariables.Messages.Count)
    End Sub

End Class
