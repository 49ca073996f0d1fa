Imports com.sap.bi.et.analyzer.api
Imports com.sap.bi.et.analyzer.api.variables
Imports com.sap.bi.et.selector.api
Imports com.sap.bi.et.selector.BExSelectorDialog

''' <summary>One short test each for opening the variable screen and for OK, through the forms as a caller uses them.</summary>
Public Class JobTests

    <Fact>
    Public Sub OpensWithVariablesGroupedByDataProviderInRankOrder()
        ' Group captions alternate between the common caption and a data-provider caption, so
        ' these four entries mean two providers, each preceded by its own group for variables
        ' common to all providers.
        Dim lScreen As BExVarScreen = OpenScreen(NewContainer())
        Assert.Equal({"Variables for All Providers", "DP_1 - Sales Analysis", "Variables for All Providers", "DP_2 - Sales Analysis by Cost Center"}, Groups(lScreen))
        Dim lLabels As List(Of String) = NameLabels(lScreen)
        ' Index 1 is Calendar Year, which the frontend check in RuleTests treats as mandatory; its
        ' label carries the "(*)" suffix.
        Assert.Equal("Calendar Year(*)", lLabels(1))
        Assert.Equal(7, lLabels.Count)
        ' Seven name labels against one text box, one combo box and five selectors: 1 + 1 + 5 = 7,
        ' so there is one input control per variable row.
        Assert.Equal(1, lScreen.pnlVariables.Controls.OfType(Of TextBox)().Count())
        Assert.Equal(1, lScreen.pnlVariables.Controls.OfType(Of ComboBox)().Count())
        Assert.Equal(5, lScreen.pnlVariables.Controls.OfType(Of SelUICtrlDDBox)().Count())
        Assert.Contains(lScreen.pnlVariables.Controls.OfType(Of Label)(), Function(l) l.Text = "Germany")
        Assert.Equal(4, lScreen.cmbVariant.Items.Count)
        lScreen.Close()
    End Sub

    <Fact>
    Public Sub OkSubmitsScreenValuesAndCloses()
        Dim lVariables As BExVariables = NewContainer()
        Dim lScreen As BExVarScreen = OpenScreen(lVariables)
        ' Only ZV_TITLE is shown as a plain text box, so Single finds its field; OK has to copy
        ' this text into the variable before it submits.
        lScreen.pnlVariables.Controls.OfType(Of TextBox)().Single().Text = "Q4 report"
        lScreen.btnOk.PerformClick()
        Assert.True(lVariables.Submitted)
        Assert.Equal(DialogResult.OK, lScreen.DialogResult)
        Assert.Equal("Q4 report", Variable(lVariables, "ZV_TITLE").GetValueAsText(SELTPresentation.seltpresText))
    End Sub

End Class
