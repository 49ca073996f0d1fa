Imports com.sap.bi.et.selector.api

Namespace Global.com.sap.bi.et.selector.BExSelectorDialog

    ''' <summary>
    ''' The input control of a selector: a text box that shows the selections in the context's
    ''' DisplayFormat and takes typed values, and a value-help button that opens SelUIDialog.
    ''' </summary>
    Public Class SelUICtrlDDBox
        Inherits UserControl

        ''' <summary>Raised before value help opens; the handler may put a fresh SelectorContext in place.</summary>
        Public Event ContextNeeded(ByVal iSender As Object)
        ''' <summary>Raised when typed text or value help changed the Selections.</summary>
        Public Event SelectionChanged(ByVal iSender As Object)

        Private WithEvents pTextBox As New TextBox
        Private WithEvents pButton As New Button
        Private pContext As SelContext
        Private pSelections As ISelFullSelectedValues = New SelSelectedValues("")
        ''' <summary>The text last shown for the selections; typed text equal to it changes nothing.</summary>
        Private pShownText As String = ""
        Private pIsEditable As Boolean = True
        Private pIsHierEditable As Boolean
        Private pIsVarNodeToResolve As Boolean
        Private pIsNonExistingSupported As Boolean
        Private pContainsErrors As Boolean

        Public Sub New()
            pTextBox.Dock = DockStyle.Fill
            pButton.Dock = DockStyle.Right
            pButton.Width = 24
            pButton.Text = "..."
            ' A smaller font keeps the dots visible on a button as low as the screen's rows (21).
            pButton.Font = New Font(Font.FontFamily, 6.5F)
            Controls.Add(pTextBox)
            Controls.Add(pButton)
            Height = pTextBox.PreferredHeight
        End Sub

#Region "Properties"

        Public Property SelectorContext() As SelContext
            Get
                Return pContext
            End Get
            Set(ByVal value As SelContext)
                pContext = value
                UpdateState()
                ShowSelections()
            End Set
        End Property

        ''' <summary>Setting shows the values, unmarked; a caller may also fill the list it gets in place and set it back.</summary>
        Public Property Selections() As ISelFullSelectedValues
            Get
                Return pSelections
            End Get
            Set(ByVal value As ISelFullSelectedValues)
                pSelections = value
                ContainsErrors = False
                ShowSelections()
            End Set
        End Property

        Public Property IsEditable() As Boolean
            Get
                Return pIsEditable
            End Get
            Set(ByVal value As Boolean)
                pIsEditable = value
                UpdateState()
            End Set
        End Property

        ''' <summary>A hierarchy-node selector (HierMultiplicity not NONE) takes typed input only when set.</summary>
        Public Property IsHierEditable() As Boolean
            Get
                Return pIsHierEditable
            End Get
            Set(ByVal value As Boolean)
                pIsHierEditable = value
                UpdateState()
            End Set
        End Property

        ''' <summary>Kept for the screen; nothing here depends on it.</summary>
        Public Property IsVarNodeToResolve() As Boolean
            Get
                Return pIsVarNodeToResolve
            End Get
            Set(ByVal value As Boolean)
                pIsVarNodeToResolve = value
            End Set
        End Property

        ''' <summary>
        ''' When False and the context carries value help, a typed single value must be one of the
        ''' values offered.
        ''' </summary>
        Public Property IsNonExisitngMasterDataValuesSupported() As Boolean
            Get
                Return pIsNonExistingSupported
            End Get
            Set(ByVal value As Boolean)
                pIsNonExistingSupported = value
            End Set
        End Property

        ''' <summary>Marks the text box red until set False.</summary>
        Public Property ContainsErrors() As Boolean
            Get
                Return pContainsErrors
            End Get
            Set(ByVal value As Boolean)
                pContainsErrors = value
                UpdateState()
            End Set
        End Property

        Private ReadOnly Property DisplayMode() As SELTPresentation
            Get
                If pContext Is Nothing Then
                    Return SELTPresentation.seltpresDefault
                End If
                Return pContext.DisplayFormat
            End Get
        End Property

#End Region

        ''' <summary>Shows the selections again in another mode (kept in the context's DisplayFormat).</summary>
        Public Sub ChangeDisplayFormat(ByVal iMode As SELTPresentation)
            If pContext IsNot Nothing Then
                pContext.DisplayFormat = iMode
            End If
            ShowSelections()
        End Sub

        Private Sub ShowSelections()
            pShownText = FormatSelections(pSelections, DisplayMode)
            pTextBox.Text = pShownText
        End Sub

        Private Sub UpdateState()
            pTextBox.ReadOnly = Not (pIsEditable AndAlso pContext IsNot Nothing AndAlso _
                (pContext.SelectionObject.HierMultiplicity = SELTMultiplicity.seltmultNONE OrElse pIsHierEditable))
            pButton.Enabled = pContext Is Nothing OrElse pContext.SelectionObject.AllowValueHelp
            If pContainsErrors Then
                pTextBox.BackColor = Color.LightPink
            Else
                pTextBox.ResetBackColor()
            End If
        End Sub

#Region "Typed input"

        ''' <summary>
        ''' The selections that typed text stands for: values separated by ";", "low - high" a range,
        ''' "!" in front an exclusion, a "*" a pattern (CP). A part equal to how a current value is
        ''' shown keeps that value. Nothing when the context refuses what was typed.
        ''' </summary>
        Friend Function ParseTypedText(ByVal iText As String) As ISelFullSelectedValues
            Dim lSelObj As SelSelectionObject = pContext.SelectionObject
            Dim lResult As New SelSelectedValues(lSelObj.InfoObjectName)
            Dim lShown As New Dictionary(Of String, ISelFullSelectedValue)
            Dim lValue As ISelFullSelectedValue = Nothing
            Dim lValues As Integer = 0
            Dim lRanges As Integer = 0
            For Each lCurrent As ISelFullSelectedValue In pSelections
                lShown(FormatValue(lCurrent, DisplayMode)) = lCurrent
            Next
            For Each lPart As String In iText.Split(";"c)
                lPart = lPart.Trim()
                If lPart = "" Then
                    Continue For
                End If
                If Not lShown.TryGetValue(lPart, lValue) Then
                    lValue = ParsePart(lPart)
                    If lValue Is Nothing Then
                        Return Nothing
                    End If
                End If
                If lValue.ValueOperator = "BT" Then
                    lRanges += 1
                Else
                    lValues += 1
                End If
                lResult.Add(lValue)
            Next
            If Exceeds(lValues, lSelObj.ValueMultiplicity) OrElse Exceeds(lRanges, lSelObj.RangeMultiplicity) Then
                Return Nothing
            End If
            Return lResult
        End Function

        ''' <summary>One typed value, or Nothing when the context refuses it.</summary>
        Private Function ParsePart(ByVal iPart As String) As ISelFullSelectedValue
            Dim lSign As String = "I"
            If iPart.StartsWith("!") Then
                If Not pContext.SelectionObject.AllowExcludeOption Then
                    Return Nothing
                End If
                lSign = "E"
                iPart = iPart.Substring(1).Trim()
            End If
            ' Padded, so that "low -" and "- high" count as ranges with an empty end.
            Dim lBounds() As String = (" " & iPart & " ").Split(New String() {" - "}, StringSplitOptions.None)
            Dim lLow As String = lBounds(0).Trim()
            If lLow = "" OrElse lBounds.Length > 2 OrElse (iPart.Contains("*") AndAlso (lBounds.Length = 2 OrElse Not pContext.AllowContainsPattern)) Then
                Return Nothing
            End If
            Dim lLowMember As SelVHMember = FindMember(lLow)
            Dim lValue As ISelFullSelectedValue
            If lBounds.Length = 2 Then
                Dim lHigh As String = lBounds(1).Trim()
                If lHigh = "" Then
                    Return Nothing
                End If
                Dim lHighMember As SelVHMember = FindMember(lHigh)
                lValue = NewValue(KeyOf(lLowMember, lLow), TextOf(lLowMember))
                lValue.ValueOperator = "BT"
                SetHigh(lValue, KeyOf(lHighMember, lHigh), TextOf(lHighMember))
            ElseIf iPart.Contains("*") Then
                lValue = NewValue(lLow, "")
                lValue.ValueOperator = "CP"
            Else
                If lLowMember Is Nothing AndAlso pContext.ValueHelp IsNot Nothing AndAlso Not pIsNonExistingSupported Then
                    Return Nothing
                End If
                lValue = NewValue(KeyOf(lLowMember, lLow), TextOf(lLowMember))
            End If
            lValue.ValueSign = lSign
            Return lValue
        End Function

        ''' <summary>The offered value whose key, else whose text, is the typed one (any case); Nothing without value help.</summary>
        Private Function FindMember(ByVal iTyped As String) As SelVHMember
            If pContext.ValueHelp Is Nothing Then
                Return Nothing
            End If
            Return SelUIDialog.FindMember(pContext.ValueHelp.Members, iTyped)
        End Function

        Private Shared Function KeyOf(ByVal iMember As SelVHMember, ByVal iTyped As String) As String
            If iMember Is Nothing Then
                Return iTyped
            End If
            Return iMember.Key
        End Function

        Private Shared Function TextOf(ByVal iMember As SelVHMember) As String
            If iMember Is Nothing Then
                Return ""
            End If
            Return iMember.Text
        End Function

        Private Shared Function Exceeds(ByVal iCount As Integer, ByVal iMultiplicity As SELTMultiplicity) As Boolean
            Return (iMultiplicity = SELTMultiplicity.seltmultNONE AndAlso iCount > 0) OrElse _
                (iMultiplicity = SELTMultiplicity.seltmultEQ AndAlso iCount > 1)
        End Function

        ''' <summary>Typed text that differs from what is shown becomes the Selections, or marks the control when refused.</summary>
        Private Sub CommitTypedText()
            If pTextBox.ReadOnly OrElse pTextBox.Text = pShownText Then
                Return
            End If
            Dim lSelections As ISelFullSelectedValues = ParseTypedText(pTextBox.Text)
            If lSelections Is Nothing Then
                ContainsErrors = True
                Return
            End If
            ContainsErrors = False
            Selections = lSelections
            RaiseEvent SelectionChanged(Me)
        End Sub

        Private Sub pTextBox_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles pTextBox.Leave
            CommitTypedText()
        End Sub

        ''' <summary>Enter reaches the form's accept button without leaving the field, so typed text is taken first.</summary>
        Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
            If keyData = Keys.Enter Then
                CommitTypedText()
            End If
            Return MyBase.ProcessCmdKey(msg, keyData)
        End Function

        ''' <summary>Where Enter goes to the text box itself (Mono), it takes the typed text too.</summary>
        Private Sub pTextBox_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles pTextBox.KeyDown
            If e.KeyCode = Keys.Enter Then
                CommitTypedText()
            End If
        End Sub

#End Region

        Private Sub pButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles pButton.Click
            CommitTypedText()
            Dim lContext As SelContext = pContext
            RaiseEvent ContextNeeded(Me)
            ' The screen keeps the context and marks the control when what was typed can't be used.
            If pContainsErrors AndAlso pContext Is lContext Then
                Return
            End If
            Using lDialog As New SelUIDialog
                lDialog.SelectorContext = pContext
                lDialog.Selections = pSelections
                If lDialog.ShowSelector() Then
                    Selections = lDialog.Selections
                    RaiseEvent SelectionChanged(Me)
                End If
            End Using
        End Sub

#Region "Shared helpers"

        ''' <summary>The first non-empty of the four forms of a key.</summary>
        Private Shared Function FirstKey(ByVal ParamArray iKeys() As String) As String
            For Each lKey As String In iKeys
                If Not String.IsNullOrEmpty(lKey) Then
                    Return lKey
                End If
            Next
            Return ""
        End Function

        Friend Shared Function LowKey(ByVal iValue As ISelFullSelectedValue) As String
            Return FirstKey(iValue.ValueLowExt, iValue.ValueLowExtNC, iValue.ValueLowInt, iValue.ValueLowIntNC)
        End Function

        ''' <summary>Key, text, "[key] text" or "text [key]" by mode (default: text); the key when there is no text.</summary>
        Friend Shared Function FormatPart(ByVal iKey As String, ByVal iText As String, ByVal iMode As SELTPresentation) As String
            If String.IsNullOrEmpty(iText) OrElse iMode = SELTPresentation.seltpresKey Then
                Return iKey
            End If
            Select Case iMode
                Case SELTPresentation.seltpresKeyText
                    Return "[" & iKey & "] " & iText
                Case SELTPresentation.seltpresTextKey
                    Return iText & " [" & iKey & "]"
                Case Else
                    Return iText
            End Select
        End Function

        ''' <summary>One value as shown: "!" before an excluded one, "low - high" for a range, a pattern by its key.</summary>
        Friend Shared Function FormatValue(ByVal iValue As ISelFullSelectedValue, ByVal iMode As SELTPresentation) As String
            Dim lText As String
            If iValue.ValueOperator = "CP" Then
                lText = LowKey(iValue)
            Else
                lText = FormatPart(LowKey(iValue), iValue.ValueLowText, iMode)
            End If
            If iValue.ValueOperator = "BT" Then
                lText &= " - " & FormatPart(FirstKey(iValue.ValueHighExt, iValue.ValueHighExtNC, iValue.ValueHighInt, iValue.ValueHighIntNC), iValue.ValueHighText, iMode)
            End If
            If iValue.ValueSign = "E" Then
                lText = "!" & lText
            End If
            Return lText
        End Function

        Friend Shared Function FormatSelections(ByVal iSelections As ISelFullSelectedValues, ByVal iMode As SELTPresentation) As String
            Dim lParts As New List(Of String)
            If iSelections IsNot Nothing Then
                For Each lValue As ISelFullSelectedValue In iSelections
                    lParts.Add(FormatValue(lValue, iMode))
                Next
            End If
            Return String.Join("; ", lParts.ToArray())
        End Function

        ''' <summary>An included single value (EQ): internal and external forms (and so their NC forms) the key.</summary>
        Friend Shared Function NewValue(ByVal iKey As String, ByVal iText As String) As ISelFullSelectedValue
            Return New SelSelectedValue With {.ValueLowInt = iKey, .ValueLowExt = iKey, .ValueLowText = iText}
        End Function

        Friend Shared Sub SetHigh(ByVal iValue As ISelFullSelectedValue, ByVal iKey As String, ByVal iText As String)
            iValue.ValueHighInt = iKey
            iValue.ValueHighExt = iKey
            iValue.ValueHighText = iText
        End Sub

#End Region

    End Class

End Namespace
