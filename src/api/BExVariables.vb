Namespace Global.com.sap.bi.et.analyzer.api.variables

    ''' <summary>
    ''' The variables of the application's data providers and their values, read from the server when
    ''' created. The same variable objects stay in the container across every call; the server's
    ''' messages of every call go into Application.Messages.
    ''' </summary>
    Public Class BExVariables
        Implements IEnumerable

        Public Enum BExParentType
            ParentTypeDataProvider
            ParentTypeWorkbook
        End Enum

        ''' <summary>
        ''' A variable of a variant or of an exclusion list. A structure, so ArrayList.Contains and
        ''' Hashtable keys compare by value. DataProviderName "" means a common variable.
        ''' </summary>
        Public Structure VariableDetails
            Public DataProviderName As String
            Public VariableName As String
        End Structure

        ''' <summary>The active hierarchy of a hierarchy-node variable.</summary>
        Public Class ActiveHierarchy
            ''' <summary>Nothing when there is none.</summary>
            Public Name As String
            Public Version As String = ""
            ''' <summary>yyyyMMdd, "" when there is none.</summary>
            Public HierDate As String = ""
            Public HierSID As String = ""
        End Class

        ''' <summary>Whether a variant exists and whether the user may change it.</summary>
        Public Class BExVariantInfo
            Public ReadOnly Property Exists As Boolean
            Public ReadOnly Property EditAuth As Boolean
            Public Sub New(ByVal iExists As Boolean, ByVal iEditAuth As Boolean)
                Exists = iExists
                EditAuth = iEditAuth
            End Sub
        End Class

        ''' <summary>The same result under the name the save dialog uses.</summary>
        Public Class CheckEditResult
            Inherits BExVariantInfo
            Public Sub New(ByVal iExists As Boolean, ByVal iEditAuth As Boolean)
                MyBase.New(iExists, iEditAuth)
            End Sub
        End Class

        Private ReadOnly pVariables As New List(Of BExVariable)
        Private pSubmitted As Boolean
        Private pVariants As IDictionary = New Hashtable
        Private pVariantsByText As New List(Of String)

        Public ReadOnly Property Application As BExApplication
        ''' <summary>"X" when the data providers' variables are shown melted together.</summary>
        Public ReadOnly Property MeltVariables As String
        Public Property PresentationMode As selector.api.SELTPresentation

        ''' <summary>Reads the variables and their current values.</summary>
        Public Sub New(ByVal iApplication As BExApplication)
            Application = iApplication
            MeltVariables = Connection.GetSetting("MELT_VARIABLES")
            For Each lRow As DataRow In Connection.GetVariables().Rows
                Dim lProviderName As String = ""
                For Each lProvider As BExDataProvider In iApplication.DataProviders
                    If lProvider.Online AndAlso lProvider.Request.Handle = CStr(lRow("HANDLE")) Then lProviderName = lProvider.Name
                Next
                If CStr(lRow("PARSEL")) = BExVariable.VariableParameterSelection.VAR_parameter_selection_memberset_selection.ToString() AndAlso CStr(lRow("CUSTEXIT")) <> "X" Then
                    pVariables.Add(New BExMemberSetVariable(lRow, lProviderName))
                Else
                    pVariables.Add(New BExVariable(lRow, lProviderName))
                End If
            Next
            SetValues(Connection.GetValues(), True)
            For Each lVariable As BExVariable In pVariables
                ' The screen reads a member-set variable's first value, so it always has one.
                If TypeOf lVariable Is BExMemberSetVariable AndAlso lVariable.VariableValues.Count = 0 Then
                    lVariable.VariableValues.AddValue(New BExValues.VariableValue)
                End If
                lVariable.VariableValues.IsDirty = False
            Next
        End Sub

        Private Shared ReadOnly Property Connection As ReportingServerStandIn.ReportingServer
            Get
                Return Communication.CommunicationFactory.Connection
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return pVariables.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return pVariables.GetEnumerator()
        End Function

        ''' <summary>The application's messages.</summary>
        Public ReadOnly Property Messages As BExMessages
            Get
                Return Application.Messages
            End Get
        End Property

        ''' <summary>True when the last SubmitVariables brought back no error.</summary>
        Public ReadOnly Property Submitted As Boolean
            Get
                Return pSubmitted
            End Get
        End Property

        ''' <summary>Variant key to description, as LoadVariants read them.</summary>
        Public ReadOnly Property Variants As IDictionary
            Get
                Return pVariants
            End Get
        End Property

        ''' <summary>The variants' descriptions.</summary>
        Public ReadOnly Property VariantsByText As List(Of String)
            Get
                Return pVariantsByText
            End Get
        End Property

#Region "values"

        ''' <summary>Without the server: every mandatory variable holds a value. A message for each that does not.</summary>
        Public Function VarsFrontendCheck(ByVal iWithMessages As Boolean) As Boolean
            Dim lResult As Boolean = True
            For Each lVariable As BExVariable In pVariables
                If lVariable.EntryType <> BExVariable.VariableEntryType.INPUT_OPTIONAL AndAlso Not lVariable.HasValue Then
                    lResult = False
                    If iWithMessages Then
                        ' The server's message for the same finding, so its long text applies.
                        Application.Messages.AddNetMessage(Communication.BExTextPool.BWTextReport("VARCHECK", "001", _
                                "Enter a value for the mandatory variable " & lVariable.Text & " (" & lVariable.Name & ")", lVariable.Name, lVariable.Text), _
                            BExMessage.MessageType.bemtError, "BExVariables.VarsFrontendCheck", "001", "VARCHECK", True, lVariable.Name, lVariable.Text, "", "")
                    End If
                End If
            Next
            Return lResult
        End Function

        ''' <summary>The server checks the values and gives back their texts.</summary>
        Public Sub CheckVariables(ByVal iWithMessages As Boolean)
            SendValues(False, iWithMessages)
        End Sub

        ''' <summary>The server checks the values and keeps them when there is no error. The server checks every submit, so iCheck changes nothing.</summary>
        Public Sub SubmitVariables(ByVal iCheck As Boolean, ByVal iWithMessages As Boolean)
            pSubmitted = Not SendValues(True, iWithMessages)
        End Sub

        ''' <summary>Sends every variable's values to check or submit, takes back the texts; returns whether an error came back.</summary>
        Private Function SendValues(ByVal iSubmit As Boolean, ByVal iWithMessages As Boolean) As Boolean
            Dim lValues As New List(Of BExValues.VariableValue)
            Dim lTable As DataTable = ValuesTable(pVariables, False, lValues)
            Dim lMessages As List(Of ReportingServerStandIn.ServerMessage) = If(iSubmit, Connection.Submit(lTable), Connection.Check(lTable))
            For lIndex As Integer = 0 To lValues.Count - 1
                lValues(lIndex).VarLowText = CStr(lTable.Rows(lIndex)("LOWTEXT"))
                lValues(lIndex).VarHighText = CStr(lTable.Rows(lIndex)("HIGHTEXT"))
            Next
            For Each lVariable As BExVariable In pVariables
                lVariable.VariableValues.IsDirty = False
            Next
            If iWithMessages Then AddMessages(lMessages)
            Return HasError(lMessages)
        End Function

        ''' <summary>
        ''' The values of these variables in the server's value schema, one row per value, and each
        ''' row's value in eValues when given. The empty value is left out; with iKeepEmpty a
        ''' variable without a value gets one empty row, so that a variant records it.
        ''' </summary>
        Private Shared Function ValuesTable(ByVal iVariables As IEnumerable(Of BExVariable), ByVal iKeepEmpty As Boolean, ByVal eValues As List(Of BExValues.VariableValue)) As DataTable
            Dim lTable As DataTable = ReportingServerStandIn.ReportingServer.NewValuesTable()
            For Each lVariable As BExVariable In iVariables
                Dim lValues As New List(Of BExValues.VariableValue)
                For Each lValue As BExValue In lVariable.VariableValues
                    If Not lValue.GetValue.IsEmpty() Then lValues.Add(lValue.GetValue)
                Next
                If iKeepEmpty AndAlso lValues.Count = 0 Then lValues.Add(New BExValues.VariableValue)
                For Each lValue As BExValues.VariableValue In lValues
                    Dim lRow As DataRow = lTable.NewRow()
                    lRow("VNAM") = lVariable.Name
                    lRow("DATAPROVIDER") = lVariable.DataProviderName
                    lRow("HANDLE") = lVariable.Handle
                    lRow("SIGN") = lValue.Sign
                    lRow("OPT") = lValue.Operator
                    lRow("LOW") = lValue.LowKey()
                    lRow("HIGH") = lValue.HighKey()
                    lRow("LOWTEXT") = lValue.VarLowText
                    lRow("HIGHTEXT") = lValue.VarHighText
                    lTable.Rows.Add(lRow)
                    If eValues IsNot Nothing Then eValues.Add(lValue)
                Next
            Next
            Return lTable
        End Function

        ''' <summary>
        ''' Puts the rows (value schema) into the variables they belong to, by name and handle
        ''' (iByHandle) or by name and data provider, where a row of data provider "" fits any.
        ''' Variables without rows keep their values.
        ''' </summary>
        Private Sub SetValues(ByVal iRows As DataTable, ByVal iByHandle As Boolean)
            For Each lVariable As BExVariable In pVariables
                Dim lFound As Boolean = False
                For Each lRow As DataRow In iRows.Rows
                    Dim lProvider As String = CStr(lRow("DATAPROVIDER"))
                    If CStr(lRow("VNAM")) = lVariable.Name AndAlso If(iByHandle, CStr(lRow("HANDLE")) = lVariable.Handle, lProvider = "" OrElse lProvider = lVariable.DataProviderName) Then
                        If Not lFound Then lVariable.VariableValues.RemoveAll()
                        lFound = True
                        lVariable.VariableValues.AddValue(New BExValues.VariableValue With {
                            .Sign = CStr(lRow("SIGN")), .Operator = CStr(lRow("OPT")),
                            .LowInt = CStr(lRow("LOW")), .VarLowExt = CStr(lRow("LOW")), .VarLowText = CStr(lRow("LOWTEXT")),
                            .HighInt = CStr(lRow("HIGH")), .VarHighExt = CStr(lRow("HIGH")), .VarHighText = CStr(lRow("HIGHTEXT"))})
                    End If
                Next
            Next
        End Sub

        ''' <summary>What the server's value help offers for the variable, with the active hierarchy of a hierarchy-node variable. iWithValues False gives only the active hierarchy.</summary>
        Public Function GetF4Parameters(ByVal iVarKey As String, ByRef eActiveHierarchy As ActiveHierarchy, ByVal iWithValues As Boolean) As selector.api.SelVHParameters
            Dim lVariable As BExVariable = pVariables.Find(Function(iVariable) iVariable.VarKey = iVarKey)
            Dim lResult As New selector.api.SelVHParameters
            eActiveHierarchy = New ActiveHierarchy
            Dim lHierarchyNode As Boolean = lVariable.VarType = BExVariable.VariableType.VAR_e_r_type_hierarchy_node AndAlso lVariable.HierarchyName <> ""
            If lHierarchyNode Then
                For Each lRow As DataRow In Connection.GetHierarchies(lVariable.ObjectName).Rows
                    If CStr(lRow("NAME")) = lVariable.HierarchyName Then
                        eActiveHierarchy.Name = CStr(lRow("NAME"))
                        eActiveHierarchy.Version = CStr(lRow("VERSION"))
                        eActiveHierarchy.HierDate = CStr(lRow("DATE"))
                        eActiveHierarchy.HierSID = CStr(lRow("SID"))
                    End If
                Next
            End If
            If Not iWithValues Then Return lResult
            For Each lRow As DataRow In Connection.GetValueHelp(lVariable.Name).Rows
                lResult.Members.Add(New selector.api.SelVHMember(CStr(lRow("KEY")), CStr(lRow("TEXT"))))
            Next
            Return lResult
        End Function

#End Region

#Region "variants"

        Public Sub LoadVariants()
            pVariants = New Hashtable
            pVariantsByText = New List(Of String)
            For Each lRow As DataRow In Connection.GetVariants().Rows
                pVariants(CStr(lRow("KEY"))) = CStr(lRow("DESCRIPTION"))
                pVariantsByText.Add(CStr(lRow("DESCRIPTION")))
            Next
        End Sub

        ''' <summary>The variables the variant holds (VariableDetails), Nothing when there is no such variant.</summary>
        Public Function GetVariant(ByVal iKey As String) As ArrayList
            Dim lValues As DataTable = Connection.GetVariantValues(iKey)
            If lValues Is Nothing Then Return Nothing
            Dim lResult As New ArrayList
            For Each lRow As DataRow In lValues.Rows
                Dim lDetails As New VariableDetails With {.DataProviderName = CStr(lRow("DATAPROVIDER")), .VariableName = CStr(lRow("VNAM"))}
                If Not lResult.Contains(lDetails) Then lResult.Add(lDetails)
            Next
            Return lResult
        End Function

        ''' <summary>Stores the current values of every variable not in iExclude (VariableDetails, or Nothing); returns the key stored, Nothing when refused.</summary>
        Public Function SaveVariant(ByVal iDescription As String, ByVal iKey As String, ByVal iExclude As ArrayList) As String
            Dim lIncluded As List(Of BExVariable) = pVariables.FindAll(Function(iVariable) iExclude Is Nothing OrElse Not iExclude.Contains(iVariable.Details))
            Dim lMessages As New List(Of ReportingServerStandIn.ServerMessage)
            Dim lKey As String = Connection.SaveVariant(iKey, iDescription, ValuesTable(lIncluded, True, Nothing), lMessages)
            AddMessages(lMessages)
            Return lKey
        End Function

        ''' <summary>Stores the variant again with the current values.</summary>
        Public Sub ChangeVariant(ByVal iKey As String, ByVal iDescription As String, ByVal iExclude As ArrayList)
            SaveVariant(iDescription, iKey, iExclude)
        End Sub

        Public Sub DeleteVariant(ByVal iKey As String)
            AddMessages(Connection.DeleteVariant(iKey))
        End Sub

        ''' <summary>The variant's values into the variables it holds; the others keep theirs.</summary>
        Public Sub SetVariantValues(ByVal iKey As String)
            Dim lValues As DataTable = Connection.GetVariantValues(iKey)
            If lValues IsNot Nothing Then SetValues(lValues, False)
        End Sub

        Public Function CheckEditVariant(ByVal iKey As String) As CheckEditResult
            Dim lExists, lEditAuth As Boolean
            AddMessages(Connection.CheckEditVariant(iKey, lExists, lEditAuth))
            Return New CheckEditResult(lExists, lEditAuth)
        End Function

        ''' <summary>The user's default variant, "" for none.</summary>
        Public Function getDefaultVariant() As String
            Return Connection.GetDefaultVariant()
        End Function

        ''' <summary>Sets the user's default variant; "" clears it.</summary>
        Public Sub setDefaultVariant(ByVal iKey As String)
            Connection.SetDefaultVariant(iKey)
        End Sub

#End Region

#Region "personalization"

        ''' <summary>Personalizes the variables of these names with their current values (one the server refuses stays as it was); returns this container.</summary>
        Public Function PersonalizeVariable(ByVal iNames As ArrayList) As BExVariables
            For Each lVariable As BExVariable In pVariables
                If iNames.Contains(lVariable.Name) Then
                    Dim lMessages As List(Of ReportingServerStandIn.ServerMessage) = Connection.PersonalizeVariable(lVariable.Name, ValuesTable({lVariable}, True, Nothing))
                    AddMessages(lMessages)
                    If Not HasError(lMessages) Then lVariable.Personalized = BExVariable.VariablePersonalization.VP_PERS
                End If
            Next
            Return Me
        End Function

        ''' <summary>Removes the personalization of the variables of that name; returns this container.</summary>
        Public Function DeletePersonalizeVariable(ByVal iName As String) As BExVariables
            AddMessages(Connection.DeletePersonalization(iName))
            For Each lVariable As BExVariable In pVariables
                If lVariable.Name = iName Then lVariable.Personalized = BExVariable.VariablePersonalization.VP_NOT_PERS
            Next
            Return Me
        End Function

#End Region

        Private Sub AddMessages(ByVal iMessages As List(Of ReportingServerStandIn.ServerMessage))
            Application.Messages.AddServerMessages(iMessages)
        End Sub

        ''' <summary>Whether an error (E or A) is among the server's messages.</summary>
        Private Shared Function HasError(ByVal iMessages As List(Of ReportingServerStandIn.ServerMessage)) As Boolean
            Return iMessages.Exists(Function(iMessage) iMessage.MsgType = "E" OrElse iMessage.MsgType = "A")
        End Function

    End Class

End Namespace
