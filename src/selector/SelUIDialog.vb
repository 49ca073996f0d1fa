Imports com.sap.bi.et.selector.api

Namespace Global.com.sap.bi.et.selector.BExSelectorDialog

    ''' <summary>
    ''' The value-help dialog: the values offered for the context with the current ones checked
    ''' (one at most where ValueMultiplicity is EQ), and "from"/"to" boxes that add a range where
    ''' RangeMultiplicity allows one.
    ''' </summary>
    Public Class SelUIDialog
        Inherits Form

        Private WithEvents pList As New ListView
        Private pLblFrom As New Label
        Private pFrom As New TextBox
        Private pLblTo As New Label
        Private pTo As New TextBox
        Private WithEvents pOk As New Button
        Private pCancel As New Button
        Private pContext As SelContext
        Private pSelections As ISelFullSelectedValues
        ''' <summary>The values offered, read once per context.</summary>
        Private pOffered As List(Of SelVHMember)

        Public Sub New()
            Text = Global.com.sap.bi.et.analyzer.varscreen.BExVariableTexts.Selections
            ClientSize = New Size(400, 356)
            MinimizeBox = False
            MaximizeBox = False
            ShowInTaskbar = False
            StartPosition = FormStartPosition.CenterScreen
            pList.SetBounds(8, 8, 384, 272)
            pList.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            pList.View = View.Details
            pList.FullRowSelect = True
            pList.HideSelection = False
            pLblFrom.SetBounds(8, 291, 44, 20)
            pLblFrom.Text = "From"
            pFrom.SetBounds(54, 288, 132, 20)
            pLblTo.SetBounds(196, 291, 30, 20)
            pLblTo.Text = "To"
            pTo.SetBounds(228, 288, 132, 20)
            pOk.SetBounds(236, 322, 75, 23)
            pOk.Text = Global.com.sap.bi.et.analyzer.varscreen.BExVariableTexts.Ok
            pCancel.SetBounds(317, 322, 75, 23)
            pCancel.Text = Global.com.sap.bi.et.analyzer.varscreen.BExVariableTexts.Cancel
            pCancel.DialogResult = DialogResult.Cancel
            For Each lControl As Control In New Control() {pLblFrom, pFrom, pLblTo, pTo}
                lControl.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
            Next
            pOk.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
            pCancel.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
            Controls.AddRange(New Control() {pList, pLblFrom, pFrom, pLblTo, pTo, pOk, pCancel})
            AcceptButton = pOk
            CancelButton = pCancel
        End Sub

        Public Property SelectorContext() As SelContext
            Get
                Return pContext
            End Get
            Set(ByVal value As SelContext)
                pContext = value
                pOffered = Nothing
                If pSelections Is Nothing Then
                    pSelections = value.Selections
                End If
            End Set
        End Property

        ''' <summary>The selections the dialog opens with; after OK, the chosen ones (a new list).</summary>
        Public Property Selections() As ISelFullSelectedValues
            Get
                Return pSelections
            End Get
            Set(ByVal value As ISelFullSelectedValues)
                pSelections = value
            End Set
        End Property

        ''' <summary>Shows the dialog modally; True when closed with OK.</summary>
        Public Function ShowSelector() As Boolean
            FillList()
            Return ShowDialog() = DialogResult.OK
        End Function

        ''' <summary>
        ''' The values offered: the context's value help, else the server's value help for the
        ''' context's variable, as the screen's own value help offers it.
        ''' </summary>
        Friend Function OfferedValues() As List(Of SelVHMember)
            If pOffered Is Nothing Then
                If pContext.ValueHelp IsNot Nothing Then
                    pOffered = pContext.ValueHelp.Members
                Else
                    ' The context's variable: the one of its handle and info object, a hierarchy variable where its ValueSource is a SelHierMetaData.
                    pOffered = New List(Of SelVHMember)
                    Dim lServer As ReportingServerStandIn.ReportingServer = com.sap.bi.et.Communication.CommunicationFactory.Connection
                    Dim lHierarchies As Boolean = TypeOf pContext.ValueSource Is SelHierMetaData
                    For Each lVariable As DataRow In lServer.GetVariables().Rows
                        If CStr(lVariable("HANDLE")) = pContext.SelectionObject.SessionHandle AndAlso CStr(lVariable("IOBJ")) = pContext.SelectionObject.InfoObjectName AndAlso _
                                (CStr(lVariable("VARTYPE")) = "VAR_e_r_type_hierarchy") = lHierarchies Then
                            For Each lRow As DataRow In lServer.GetValueHelp(CStr(lVariable("NAME"))).Rows
                                pOffered.Add(New SelVHMember(CStr(lRow("KEY")), CStr(lRow("TEXT"))))
                            Next
                            Exit For
                        End If
                    Next
                End If
            End If
            Return pOffered
        End Function

        ''' <summary>The member whose key, else whose text, is iTyped in any case; Nothing when none is.</summary>
        Friend Shared Function FindMember(ByVal iMembers As List(Of SelVHMember), ByVal iTyped As String) As SelVHMember
            For Each lMember As SelVHMember In iMembers
                If String.Equals(lMember.Key, iTyped, StringComparison.OrdinalIgnoreCase) Then
                    Return lMember
                End If
            Next
            For Each lMember As SelVHMember In iMembers
                If String.Equals(lMember.Text, iTyped, StringComparison.OrdinalIgnoreCase) Then
                    Return lMember
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Lists the offered values in columns by the context's DisplayFormat, checking the keys of
        ''' the included single values; without single values (ValueMultiplicity NONE) there are no
        ''' check boxes and a double click puts the key into "from", then "to".
        ''' </summary>
        Private Sub FillList()
            Dim lMode As SELTPresentation = pContext.DisplayFormat
            Dim lBoth As Boolean = lMode = SELTPresentation.seltpresKeyText OrElse lMode = SELTPresentation.seltpresTextKey
            Dim lKeyFirst As Boolean = lMode = SELTPresentation.seltpresKeyText OrElse lMode = SELTPresentation.seltpresKey
            Dim lCheckedKeys As New List(Of String)
            For Each lValue As ISelFullSelectedValue In pSelections
                If lValue.ValueSign = "I" AndAlso lValue.ValueOperator = "EQ" Then
                    lCheckedKeys.Add(SelUICtrlDDBox.LowKey(lValue))
                End If
            Next
            Dim lWidth As Integer = pList.ClientSize.Width - SystemInformation.VerticalScrollBarWidth - 4
            pList.Columns.Clear()
            pList.Items.Clear()
            pList.CheckBoxes = pContext.SelectionObject.ValueMultiplicity <> SELTMultiplicity.seltmultNONE
            If lBoth Then
                pList.Columns.Add(If(lKeyFirst, Global.com.sap.bi.et.analyzer.varscreen.BExVariableTexts.TechnicalName, Global.com.sap.bi.et.analyzer.varscreen.BExVariableTexts.Description), lWidth \ 3)
                pList.Columns.Add(If(lKeyFirst, Global.com.sap.bi.et.analyzer.varscreen.BExVariableTexts.Description, Global.com.sap.bi.et.analyzer.varscreen.BExVariableTexts.TechnicalName), lWidth - lWidth \ 3)
            Else
                pList.Columns.Add(If(lKeyFirst, Global.com.sap.bi.et.analyzer.varscreen.BExVariableTexts.TechnicalName, Global.com.sap.bi.et.analyzer.varscreen.BExVariableTexts.Description), lWidth)
            End If
            For Each lMember As SelVHMember In OfferedValues()
                Dim lItem As ListViewItem
                If Not lBoth Then
                    lItem = New ListViewItem(SelUICtrlDDBox.FormatPart(lMember.Key, lMember.Text, lMode))
                ElseIf lKeyFirst Then
                    lItem = New ListViewItem(New String() {lMember.Key, lMember.Text})
                Else
                    lItem = New ListViewItem(New String() {SelUICtrlDDBox.FormatPart(lMember.Key, lMember.Text, SELTPresentation.seltpresText), lMember.Key})
                End If
                lItem.Tag = lMember
                lItem.Checked = lCheckedKeys.Contains(lMember.Key)
                pList.Items.Add(lItem)
            Next
            Dim lRanges As Boolean = pContext.SelectionObject.RangeMultiplicity <> SELTMultiplicity.seltmultNONE
            For Each lControl As Control In New Control() {pLblFrom, pFrom, pLblTo, pTo}
                lControl.Visible = lRanges
            Next
            If Not lRanges Then
                pList.Height = pOk.Top - 8 - pList.Top
            End If
        End Sub

        Private Sub pList_ItemChecked(ByVal sender As Object, ByVal e As ItemCheckedEventArgs) Handles pList.ItemChecked
            If e.Item.Checked AndAlso pContext.SelectionObject.ValueMultiplicity = SELTMultiplicity.seltmultEQ Then
                For Each lItem As ListViewItem In pList.Items
                    If lItem IsNot e.Item AndAlso lItem.Checked Then
                        lItem.Checked = False
                    End If
                Next
            End If
        End Sub

        Private Sub pList_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles pList.DoubleClick
            If pList.CheckBoxes OrElse pList.SelectedItems.Count = 0 OrElse _
                    pContext.SelectionObject.RangeMultiplicity = SELTMultiplicity.seltmultNONE Then
                Return
            End If
            Dim lKey As String = CType(pList.SelectedItems(0).Tag, SelVHMember).Key
            If pFrom.Text = "" Then
                pFrom.Text = lKey
            Else
                pTo.Text = lKey
            End If
        End Sub

        Private Sub pOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles pOk.Click
            Dim lFrom As String = pFrom.Text.Trim()
            Dim lTo As String = pTo.Text.Trim()
            ' A range needs both ends; the empty box is marked and the dialog stays open.
            If (lFrom = "") <> (lTo = "") Then
                If lFrom = "" Then
                    pFrom.BackColor = Color.LightPink
                Else
                    pTo.BackColor = Color.LightPink
                End If
                Return
            End If
            Dim lKeys As New List(Of String)
            For Each lItem As ListViewItem In pList.CheckedItems
                lKeys.Add(CType(lItem.Tag, SelVHMember).Key)
            Next
            ApplyChoice(lKeys, lFrom, lTo)
            DialogResult = DialogResult.OK
        End Sub

        ''' <summary>
        ''' Makes the Selections a new list: an included single value (EQ) per checked key with the
        ''' offered member's text, then the current ranges, patterns and exclusions (the list decides
        ''' the included single values), then the range iRangeLow - iRangeHigh when both are given.
        ''' Where ValueMultiplicity is EQ a checked key drops the kept non-range values; where
        ''' RangeMultiplicity is EQ the new range drops the kept ranges.
        ''' </summary>
        Friend Sub ApplyChoice(ByVal iCheckedKeys As IList, Optional ByVal iRangeLow As String = "", Optional ByVal iRangeHigh As String = "")
            Dim lSelObj As SelSelectionObject = pContext.SelectionObject
            Dim lResult As New SelSelectedValues(lSelObj.InfoObjectName)
            Dim lNewRange As Boolean = iRangeLow <> "" AndAlso iRangeHigh <> ""
            For Each lKey As String In iCheckedKeys
                lResult.Add(SelUICtrlDDBox.NewValue(lKey, TextOf(lKey)))
            Next
            For Each lValue As ISelFullSelectedValue In pSelections
                If lValue.ValueSign = "I" AndAlso lValue.ValueOperator = "EQ" Then
                    Continue For
                ElseIf lValue.ValueOperator = "BT" Then
                    If lNewRange AndAlso lSelObj.RangeMultiplicity = SELTMultiplicity.seltmultEQ Then
                        Continue For
                    End If
                ElseIf iCheckedKeys.Count > 0 AndAlso lSelObj.ValueMultiplicity = SELTMultiplicity.seltmultEQ Then
                    Continue For
                End If
                lResult.Add(lValue)
            Next
            If lNewRange Then
                Dim lRange As ISelFullSelectedValue = SelUICtrlDDBox.NewValue(iRangeLow, TextOf(iRangeLow))
                lRange.ValueOperator = "BT"
                SelUICtrlDDBox.SetHigh(lRange, iRangeHigh, TextOf(iRangeHigh))
                lResult.Add(lRange)
            End If
            pSelections = lResult
        End Sub

        ''' <summary>The text of the offered value with that key, "" when none has it.</summary>
        Private Function TextOf(ByVal iKey As String) As String
            For Each lMember As SelVHMember In OfferedValues()
                If lMember.Key = iKey Then
                    Return lMember.Text
                End If
            Next
            Return ""
        End Function

    End Class

End Namespace
