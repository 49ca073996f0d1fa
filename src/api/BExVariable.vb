Namespace Global.com.sap.bi.et.analyzer.api.variables

    ''' <summary>A variable of the query, as the server describes it, with its current values.</summary>
    Public Class BExVariable

        Public Enum VariableType
            VAR_e_r_type_fix_values
            VAR_e_r_type_hierarchy_node
            VAR_e_r_type_hierarchy
            VAR_e_r_type_variable_input_field
            VAR_e_r_type_time_variable_input_field
            LIST_SELECTION
            HIERARCHY_SELECTION
        End Enum

        Public Enum VariableParameterSelection
            VAR_parameter_selection_single_value_selection
            VAR_parameter_selection_range_value_selection
            VAR_parameter_selection_multiple_value_selection
            VAR_parameter_selection_multiple_single_value_selection
            VAR_parameter_selection_memberset_selection
            ''' <summary>The values come from a customer exit.</summary>
            CUSTOMER_EXIT
        End Enum

        Public Enum VariableEntryType
            INPUT_OPTIONAL
            INPUT_MANDATORY
            INPUT_MANDATORY_AT_RUNTIME
        End Enum

        ''' <summary>VP_NOT_PERS and PERSONALIZATION_VARIABLE both name a variable that is not personalized.</summary>
        Public Enum VariablePersonalization
            VP_NOT_PERS = 0
            PERSONALIZATION_VARIABLE = VP_NOT_PERS
            VP_PERS = 1
        End Enum

        Private pValues As BExValues
        Private pPersonalized As VariablePersonalization

        Public ReadOnly Property Name As String
        Public ReadOnly Property Text As String
        ''' <summary>The request handle of the variable's data provider.</summary>
        Public ReadOnly Property Handle As String
        Public ReadOnly Property Rank As Integer
        Public ReadOnly Property VarType As VariableType
        Public ReadOnly Property ParameterSelection As VariableParameterSelection
        Public ReadOnly Property EntryType As VariableEntryType
        ''' <summary>"X" when value help is offered, else "".</summary>
        Public ReadOnly Property HelpAvailable As String
        ''' <summary>The info object the values belong to.</summary>
        Public ReadOnly Property ObjectName As String
        ''' <summary>The active hierarchy of a hierarchy-node variable, else "".</summary>
        Friend ReadOnly Property HierarchyName As String
        ''' <summary>The name of the online data provider owning the variable, "" for a common variable.</summary>
        Friend ReadOnly Property DataProviderName As String

        Friend Sub New(ByVal iRow As DataRow, ByVal iDataProviderName As String)
            Name = CStr(iRow("NAME"))
            Text = CStr(iRow("DESCRIPTION"))
            Handle = CStr(iRow("HANDLE"))
            Rank = CInt(iRow("RANK"))
            VarType = CType([Enum].Parse(GetType(VariableType), CStr(iRow("VARTYPE"))), VariableType)
            ParameterSelection = CType([Enum].Parse(GetType(VariableParameterSelection), CStr(iRow("PARSEL"))), VariableParameterSelection)
            If CStr(iRow("CUSTEXIT")) = "X" Then ParameterSelection = VariableParameterSelection.CUSTOMER_EXIT
            EntryType = CType([Enum].Parse(GetType(VariableEntryType), CStr(iRow("ENTRY"))), VariableEntryType)
            ObjectName = CStr(iRow("IOBJ"))
            HelpAvailable = CStr(iRow("HELP"))
            If CStr(iRow("PERSONALIZED")) = "X" Then pPersonalized = VariablePersonalization.VP_PERS
            HierarchyName = CStr(iRow("HIERARCHY"))
            DataProviderName = iDataProviderName
            pValues = New BExValues(Me)
        End Sub

        ''' <summary>Unique in the container: handle and name.</summary>
        Public ReadOnly Property VarKey As String
            Get
                Return Handle & "." & Name
            End Get
        End Property

        Public Property Personalized As VariablePersonalization
            Get
                Return pPersonalized
            End Get
            Friend Set(ByVal value As VariablePersonalization)
                pPersonalized = value
            End Set
        End Property

        ''' <summary>Whether the values changed since the last check.</summary>
        Public ReadOnly Property IsDirty As Boolean
            Get
                Return pValues.IsDirty
            End Get
        End Property

        Public ReadOnly Property VariableValues As BExValues
            Get
                Return pValues
            End Get
        End Property

        Public Sub setBExValues(ByVal iValues As BExValues)
            pValues = iValues
        End Sub

        Friend ReadOnly Property Details As BExVariables.VariableDetails
            Get
                Return New BExVariables.VariableDetails With {.DataProviderName = DataProviderName, .VariableName = Name}
            End Get
        End Property

        ''' <summary>Whether a value other than the empty one is held.</summary>
        Friend ReadOnly Property HasValue As Boolean
            Get
                For Each lValue As BExValue In pValues
                    If Not lValue.GetValue.IsEmpty() Then Return True
                Next
                Return False
            End Get
        End Property

        ''' <summary>
        ''' The values as text, joined with "; ": each by the mode (a value without text shows its
        ''' key), a range as "low - high", "!" before an excluded value. An input field shows what
        ''' was entered; the empty value shows nothing.
        ''' </summary>
        Public Function GetValueAsText(ByVal iPresentation As selector.api.SELTPresentation) As String
            Dim lInputField As Boolean = VarType = VariableType.VAR_e_r_type_variable_input_field OrElse VarType = VariableType.VAR_e_r_type_time_variable_input_field
            Dim lParts As New List(Of String)
            For Each lBExValue As BExValue In pValues
                Dim lValue As BExValues.VariableValue = lBExValue.GetValue
                If lValue.IsEmpty() Then Continue For
                Dim lText As String = selector.BExSelectorDialog.SelUICtrlDDBox.FormatPart(If(lValue.VarLowExt <> "", lValue.VarLowExt, lValue.LowInt), If(lInputField, "", lValue.VarLowText), iPresentation)
                If lValue.Operator = "BT" Then
                    lText &= " - " & selector.BExSelectorDialog.SelUICtrlDDBox.FormatPart(If(lValue.VarHighExt <> "", lValue.VarHighExt, lValue.HighInt), lValue.VarHighText, iPresentation)
                End If
                If lValue.Sign = "E" Then lText = "!" & lText
                lParts.Add(lText)
            Next
            Return String.Join("; ", lParts)
        End Function

    End Class

    ''' <summary>A variable whose value is one of its member sets, picked from a list.</summary>
    Public Class BExMemberSetVariable
        Inherits BExVariable

        ''' <summary>A member set as the list binds it, by the property names Key and Presentation.</summary>
        Public Class MemberSet
            Friend pPresentation As String
            Public ReadOnly Property Key As String
            Public ReadOnly Property Text As String
            Public ReadOnly Property Presentation As String
                Get
                    Return pPresentation
                End Get
            End Property
            Friend Sub New(ByVal iKey As String, ByVal iText As String)
                Key = iKey
                Text = iText
            End Sub
        End Class

        ''' <summary>In the order of the last sort.</summary>
        Private ReadOnly pMemberSets As New List(Of MemberSet)

        Friend Sub New(ByVal iRow As DataRow, ByVal iDataProviderName As String)
            MyBase.New(iRow, iDataProviderName)
            For Each lRow As DataRow In Communication.CommunicationFactory.Connection.GetMemberSets(Name).Rows
                pMemberSets.Add(New MemberSet(CStr(lRow("KEY")), CStr(lRow("TEXT"))))
            Next
            SortObjectValues(selector.api.SELTPresentation.seltpresKey)
        End Sub

        ''' <summary>Presents the member sets in this mode and sorts them by that presentation.</summary>
        Public Sub SortObjectValues(ByVal iMode As selector.api.SELTPresentation)
            For Each lMemberSet As MemberSet In pMemberSets
                lMemberSet.pPresentation = selector.BExSelectorDialog.SelUICtrlDDBox.FormatPart(lMemberSet.Key, lMemberSet.Text, iMode)
            Next
            pMemberSets.Sort(Function(iA, iB) String.Compare(iA.Presentation, iB.Presentation, StringComparison.CurrentCulture))
        End Sub

        ''' <summary>Key to MemberSet, in the order of the last sort.</summary>
        Public Function GetObjectValues() As IDictionary
            Dim lResult As New Specialized.OrderedDictionary
            For Each lMemberSet As MemberSet In pMemberSets
                lResult.Add(lMemberSet.Key, lMemberSet)
            Next
            Return lResult
        End Function

        ''' <summary>The position of that member set in the order of the last sort, -1 when there is none.</summary>
        Public Function GetIndexForKey(ByVal iKey As String) As Integer
            Return pMemberSets.FindIndex(Function(iMemberSet) iMemberSet.Key = iKey)
        End Function

    End Class

End Namespace
