' STAND-IN: the reporting server behind the variable screen, which can't be had here. An
' in-process replacement that keeps one system file (plain XML read and written with
' DataSet.ReadXml/WriteXml) and does the server's work on it for real: texts, checks, value
' help, variants, personalization and default variants. The library reaches it only through
' com.sap.bi.et.Communication.CommunicationFactory.

Namespace ReportingServerStandIn

    ''' <summary>
    ''' One message of the server: type letter (S, I, N, W, E, A), class, number, the text from the
    ''' text pool with &amp;1 to &amp;4 replaced by V1 to V4.
    ''' </summary>
    Public Class ServerMessage
        Public MsgType As String = ""
        Public MsgClass As String = ""
        Public MsgNumber As String = ""
        Public Text As String = ""
        Public V1 As String = ""
        Public V2 As String = ""
        Public V3 As String = ""
        Public V4 As String = ""
    End Class

    ''' <summary>
    ''' Tables handed out are copies; tables handed in are read (Check and Submit also fill the
    ''' text columns of the table they are given). "X" means true and "" false in every flag column.
    ''' </summary>
    Public Class ReportingServer

        ''' <summary>The stored columns of a value row (without the texts, which come from the master data).</summary>
        Private Const cValueColumns As String = "VNAM,DATAPROVIDER,HANDLE,SIGN,OPT,LOW,HIGH"

        ''' <summary>The tables of the system file (one element per row) and their columns, all strings.</summary>
        Private Shared ReadOnly sSchema As String() = {
            "Switch:NAME", "User:NAME", "Text:GROUP,NUMBER,TEXT", "LongText:CLASS,NUMBER,HTML", "Setting:NAME,VALUE",
            "DataProvider:NAME,ONLINE,HANDLE,QUERY,QUERYTEXT,VIEW,VIEWTEXT,ASSIGNMENT",
            "Variable:NAME,DESCRIPTION,HANDLE,RANK,VARTYPE,PARSEL,CUSTEXIT,ENTRY,IOBJ,HELP,HIERARCHY",
            "Value:" & cValueColumns, "Member:IOBJ,KEY,TEXT", "MemberSet:VNAM,KEY,TEXT",
            "Hierarchy:IOBJ,NAME,TEXT,VERSION,DATE,SID", "HierarchyNode:IOBJ,HIERARCHY,KEY,TEXT",
            "Variant:KEY,DESCRIPTION,OWNER,GLOBAL", "VariantValue:VARIANT," & cValueColumns, "DefaultVariant:USER,KEY",
            "Personalization:USER," & cValueColumns}

        Private pFile As String
        Private pData As DataSet
        Private pCurrent As DataTable

        ''' <summary>
        ''' A server on the system file, loaded now. Throws when the file cannot be read.
        ''' </summary>
        Public Shared Function Start(ByVal iSystemFile As String) As ReportingServer
            Dim lServer As New ReportingServer
            lServer.pFile = IO.Path.GetFullPath(iSystemFile)
            lServer.pData = New DataSet("System")
            For Each lDefinition As String In sSchema
                Dim lTable As DataTable = lServer.pData.Tables.Add(lDefinition.Split(":"c)(0))
                For Each lColumn As String In lDefinition.Split(":"c)(1).Split(","c)
                    lTable.Columns.Add(lColumn).DefaultValue = ""
                Next
            Next
            lServer.pData.ReadXml(lServer.pFile, XmlReadMode.IgnoreSchema)
            ' The current values live in memory only; the file keeps the values a run starts with.
            lServer.pCurrent = NewValuesTable()
            CopyRows(lServer.pData.Tables("Value").Rows.Cast(Of DataRow)(), lServer.pCurrent)
            Return lServer
        End Function

        ''' <summary>The current user of the connected system.</summary>
        Private ReadOnly Property User() As String
            Get
                Return Value("User", "NAME")
            End Get
        End Property

        ''' <summary>True when the system lists the switch (for example "ANA_VAR_MSG_COMP").</summary>
        Public Function IsSwitchActive(ByVal iName As String) As Boolean
            Return Rows("Switch", "NAME", iName).Count > 0
        End Function

        ''' <summary>The text pool's text of that group and number, with its &amp;1..&amp;4 placeholders; Nothing when the pool has none.</summary>
        Public Function ReadText(ByVal iGroup As String, ByVal iNumber As String) As String
            Return Value("Text", "TEXT", "GROUP", iGroup, "NUMBER", iNumber)
        End Function

        ''' <summary>The message's long text (HTML, may hold &amp;1..&amp;4); Nothing when there is none.</summary>
        Public Function ReadLongText(ByVal iMsgClass As String, ByVal iNumber As String) As String
            Return Value("LongText", "HTML", "CLASS", iMsgClass, "NUMBER", iNumber)
        End Function

        ''' <summary>
        ''' Workbook settings: VARIANTS_POSSIBLE ("X"/""), PARENT_TYPE ("DATAPROVIDER" or
        ''' "WORKBOOK"), PARENT_VALUE, PARENT_MODE ("NORMAL" or "PRECALCULATION"), MELT_VARIABLES
        ''' ("X"/""), SHOW_PERS_VARIABLES ("X"/""). "" when absent.
        ''' </summary>
        Public Function GetSetting(ByVal iName As String) As String
            Return If(Value("Setting", "VALUE", "NAME", iName), "")
        End Function

        ''' <summary>Columns NAME, ONLINE, HANDLE, QUERY, QUERYTEXT, VIEW, VIEWTEXT, ASSIGNMENT ("VIEW" or "QUERY").</summary>
        Public Function GetDataProviders() As DataTable
            Return pData.Tables("DataProvider").Copy()
        End Function

        ''' <summary>
        ''' Columns NAME, DESCRIPTION, HANDLE (request handle of its data provider; a handle no
        ''' provider has for variables that none owns), RANK (integer), VARTYPE, PARSEL, CUSTEXIT,
        ''' ENTRY, IOBJ, HELP, PERSONALIZED, HIERARCHY (active hierarchy name of a hierarchy-node
        ''' variable, else ""). VARTYPE, PARSEL and ENTRY hold the member names of the enums
        ''' BExVariable.VariableType, .VariableParameterSelection and .VariableEntryType
        ''' (INPUT_OPTIONAL, INPUT_MANDATORY, INPUT_MANDATORY_AT_RUNTIME).
        ''' </summary>
        Public Function GetVariables() As DataTable
            Dim lResult As New DataTable
            For Each lColumn As String In "NAME,DESCRIPTION,HANDLE,RANK,VARTYPE,PARSEL,CUSTEXIT,ENTRY,IOBJ,HELP,PERSONALIZED,HIERARCHY".Split(","c)
                lResult.Columns.Add(lColumn, If(lColumn = "RANK", GetType(Integer), GetType(String)))
            Next
            CopyRows(Variables(), lResult)
            For Each lRow As DataRow In lResult.Rows
                lRow("PERSONALIZED") = If(Rows("Personalization", "USER", User, "VNAM", Field(lRow, "NAME")).Count > 0, "X", "")
            Next
            Return lResult
        End Function

        ''' <summary>
        ''' An empty table of the value schema used everywhere: VNAM, DATAPROVIDER, HANDLE, SIGN
        ''' ("I"/"E"), OPT ("EQ", "BT", "CP", ...), LOW, HIGH, LOWTEXT, HIGHTEXT.
        ''' </summary>
        Public Shared Function NewValuesTable() As DataTable
            Dim lTable As New DataTable("Values")
            For Each lColumn As String In (cValueColumns & ",LOWTEXT,HIGHTEXT").Split(","c)
                lTable.Columns.Add(lColumn).DefaultValue = ""
            Next
            Return lTable
        End Function

        ''' <summary>The current values of all variables (personalized ones hold their personalized values).</summary>
        Public Function GetValues() As DataTable
            Dim lResult As DataTable = NewValuesTable()
            Dim lPersonalized As List(Of DataRow) = Rows("Personalization", "USER", User)
            CopyRows(pCurrent.Rows.Cast(Of DataRow)().Where(Function(iRow) Not lPersonalized.Any(Function(iPers) Field(iPers, "VNAM") = Field(iRow, "VNAM"))), lResult)
            ' A personalization without values is kept as one empty row, which is not a value.
            CopyRows(lPersonalized.Where(Function(iRow) Field(iRow, "LOW") & Field(iRow, "HIGH") <> ""), lResult)
            FillTexts(lResult)
            Return lResult
        End Function

        ''' <summary>
        ''' Checks the values (all variables' rows) against the rules: mandatory without value,
        ''' unknown master-data value (unless ANA_NON_EXIST_MDVAL), several values for a single-value
        ''' variable, range low above high, node not in the active hierarchy (BRAIN 643, E). Fills
        ''' LOWTEXT and HIGHTEXT from the master data in the given table.
        ''' </summary>
        Public Function Check(ByVal iValues As DataTable) As List(Of ServerMessage)
            Dim lMessages As New List(Of ServerMessage)
            For Each lVariable As DataRow In Variables()
                CheckVariable(lVariable, iValues, lMessages)
            Next
            Return lMessages
        End Function

        ''' <summary>Check, then, when no error (E or A) came back, keeps the values as the current ones.</summary>
        Public Function Submit(ByVal iValues As DataTable) As List(Of ServerMessage)
            Dim lMessages As List(Of ServerMessage) = Check(iValues)
            If Not HasError(lMessages) Then
                pCurrent.Rows.Clear()
                CopyRows(iValues.Rows.Cast(Of DataRow)(), pCurrent)
            End If
            Return lMessages
        End Function

        ''' <summary>Columns KEY, TEXT: the member sets of a member-set variable.</summary>
        Public Function GetMemberSets(ByVal iVariableName As String) As DataTable
            Return Project(Rows("MemberSet", "VNAM", iVariableName), "KEY,TEXT")
        End Function

        ''' <summary>Columns NAME, VERSION, DATE (yyyyMMdd), SID, TEXT: the hierarchies of the info object.</summary>
        Public Function GetHierarchies(ByVal iInfoObject As String) As DataTable
            Return Project(Rows("Hierarchy", "IOBJ", iInfoObject), "NAME,VERSION,DATE,SID,TEXT")
        End Function

        ''' <summary>Columns KEY, TEXT: what value help offers for the variable of that name, the keys its values are checked against.</summary>
        Public Function GetValueHelp(ByVal iVariableName As String) As DataTable
            Return ValueHelp(Rows("Variable", "NAME", iVariableName).First())
        End Function

        ''' <summary>The member sets of a member-set variable, the nodes of a node variable's active hierarchy, the hierarchies of a hierarchy variable, else the master data of its info object (a table named Member).</summary>
        Private Function ValueHelp(ByVal iVariable As DataRow) As DataTable
            Dim lObject As String = Field(iVariable, "IOBJ")
            If Field(iVariable, "PARSEL") = "VAR_parameter_selection_memberset_selection" Then
                Return GetMemberSets(Field(iVariable, "NAME"))
            ElseIf Field(iVariable, "VARTYPE") = "VAR_e_r_type_hierarchy_node" Then
                Return Project(Rows("HierarchyNode", "IOBJ", lObject, "HIERARCHY", Field(iVariable, "HIERARCHY")), "KEY,TEXT")
            ElseIf Field(iVariable, "VARTYPE") = "VAR_e_r_type_hierarchy" Then
                Dim lHierarchies As DataTable = Project(Rows("Hierarchy", "IOBJ", lObject), "NAME,TEXT")
                lHierarchies.Columns("NAME").ColumnName = "KEY"
                Return lHierarchies
            End If
            Dim lMembers As DataTable = Project(Rows("Member", "IOBJ", lObject), "KEY,TEXT")
            lMembers.TableName = "Member"
            Return lMembers
        End Function

        ''' <summary>Columns KEY, DESCRIPTION, OWNER, GLOBAL: the global variants and the user's personal ones.</summary>
        Public Function GetVariants() As DataTable
            Return Project(Rows("Variant").Where(Function(iRow) IsVisible(iRow)), "KEY,DESCRIPTION,OWNER,GLOBAL")
        End Function

        ''' <summary>The variant's values in the value schema (DATAPROVIDER "" for common variables); Nothing when there is no such variant.</summary>
        Public Function GetVariantValues(ByVal iKey As String) As DataTable
            Dim lVariant As DataRow = FindVariant(iKey)
            If lVariant Is Nothing OrElse Not IsVisible(lVariant) Then
                Return Nothing
            End If
            Dim lResult As DataTable = NewValuesTable()
            CopyRows(Rows("VariantValue", "VARIANT", Field(lVariant, "KEY")), lResult)
            FillTexts(lResult)
            Return lResult
        End Function

        ''' <summary>
        ''' Stores (creates or replaces) a variant with these values. A key starting with "!PERS" is
        ''' the user's personal variant; any other is global and stored upper-case, and may be
        ''' replaced only by its owner. Returns the key stored, or Nothing with a message in
        ''' eMessages when refused.
        ''' </summary>
        Public Function SaveVariant(ByVal iKey As String, ByVal iDescription As String, ByVal iValues As DataTable, ByVal eMessages As List(Of ServerMessage)) As String
            Dim lKey As String = VariantKey(iKey)
            Dim lVariant As DataRow = FindVariant(lKey)
            If IsRefused(lVariant, eMessages) Then
                Return Nothing
            End If
            If lVariant Is Nothing Then
                lVariant = pData.Tables("Variant").Rows.Add(lKey, "", User, If(IsPersonal(lKey), "", "X"))
            End If
            lVariant("DESCRIPTION") = iDescription
            RemoveRows(Rows("VariantValue", "VARIANT", lKey))
            For Each lRow As DataRow In iValues.Rows
                Dim lStored As DataRow = pData.Tables("VariantValue").Rows.Add(lKey)
                CopyValue(lRow, lStored)
            Next
            Save()
            Return lKey
        End Function

        ''' <summary>Deletes the variant (a global one only by its owner); the messages say why when refused.</summary>
        Public Function DeleteVariant(ByVal iKey As String) As List(Of ServerMessage)
            Dim lMessages As New List(Of ServerMessage)
            Dim lVariant As DataRow = FindVariant(iKey)
            If lVariant Is Nothing Then
                lMessages.Add(NewMessage("E", "VARIANT", "002", VariantKey(iKey)))
            ElseIf Not IsRefused(lVariant, lMessages) Then
                Dim lKey As String = Field(lVariant, "KEY")
                RemoveRows(Rows("VariantValue", "VARIANT", lKey))
                RemoveRows(Rows("DefaultVariant", "KEY", lKey))
                pData.Tables("Variant").Rows.Remove(lVariant)
                Save()
            End If
            Return lMessages
        End Function

        ''' <summary>Whether the variant exists and whether the user may change it; a refusal adds a message.</summary>
        Public Function CheckEditVariant(ByVal iKey As String, ByRef eExists As Boolean, ByRef eEditAuth As Boolean) As List(Of ServerMessage)
            Dim lMessages As New List(Of ServerMessage)
            Dim lVariant As DataRow = FindVariant(iKey)
            eExists = lVariant IsNot Nothing
            eEditAuth = Not IsRefused(lVariant, lMessages)
            Return lMessages
        End Function

        ''' <summary>The user's default variant key, "" for none.</summary>
        Public Function GetDefaultVariant() As String
            Return If(Value("DefaultVariant", "KEY", "USER", User), "")
        End Function

        ''' <summary>Sets ("" clears) the user's default variant.</summary>
        Public Sub SetDefaultVariant(ByVal iKey As String)
            RemoveRows(Rows("DefaultVariant", "USER", User))
            If iKey <> "" Then
                pData.Tables("DefaultVariant").Rows.Add(User, VariantKey(iKey))
            End If
            Save()
        End Sub

        ''' <summary>
        ''' Marks the variable personalized for the user with these values (rows of that variable),
        ''' after checking them as Check does; an error leaves the personalization unchanged.
        ''' </summary>
        Public Function PersonalizeVariable(ByVal iVariableName As String, ByVal iValues As DataTable) As List(Of ServerMessage)
            Dim lMessages As New List(Of ServerMessage)
            Dim lVariable As DataRow = Rows("Variable", "NAME", iVariableName).FirstOrDefault()
            If lVariable IsNot Nothing Then
                CheckVariable(lVariable, iValues, lMessages)
            End If
            If Not HasError(lMessages) Then
                RemoveRows(Rows("Personalization", "USER", User, "VNAM", iVariableName))
                Dim lTable As DataTable = pData.Tables("Personalization")
                For Each lRow As DataRow In ValueRows(iValues, iVariableName).Where(Function(iRow) Field(iRow, "LOW") & Field(iRow, "HIGH") <> "")
                    CopyValue(lRow, lTable.Rows.Add(User))
                Next
                If Rows("Personalization", "USER", User, "VNAM", iVariableName).Count = 0 Then
                    lTable.Rows.Add(User, iVariableName)
                End If
                Save()
            End If
            Return lMessages
        End Function

        ''' <summary>Removes the variable's personalization.</summary>
        Public Function DeletePersonalization(ByVal iVariableName As String) As List(Of ServerMessage)
            RemoveRows(Rows("Personalization", "USER", User, "VNAM", iVariableName))
            Save()
            Return New List(Of ServerMessage)
        End Function

#Region "Checks"

        ''' <summary>
        ''' Applies the rules to one variable's rows of iValues, adding a message per finding, and
        ''' fills LOWTEXT and HIGHTEXT of those rows from the keys the variable offers.
        ''' </summary>
        Private Sub CheckVariable(ByVal iVariable As DataRow, ByVal iValues As DataTable, ByVal eMessages As List(Of ServerMessage))
            Dim lName As String = Field(iVariable, "NAME")
            Dim lText As String = Field(iVariable, "DESCRIPTION")
            Dim lType As String = Field(iVariable, "VARTYPE")
            Dim lRows As List(Of DataRow) = ValueRows(iValues, lName)
            Dim lFilled As Integer = lRows.Where(Function(iRow) Field(iRow, "LOW") <> "").Count()
            If lFilled = 0 AndAlso Field(iVariable, "ENTRY").StartsWith("INPUT_MANDATORY") Then
                eMessages.Add(NewMessage("E", "VARCHECK", "001", lName, lText))
            End If
            If lType.EndsWith("input_field") Then
                Return
            End If
            If lFilled > 1 AndAlso Field(iVariable, "PARSEL") = "VAR_parameter_selection_single_value_selection" Then
                eMessages.Add(NewMessage("E", "VARCHECK", "003", lName, lText))
            End If
            Dim lKeys As Dictionary(Of String, String) = KeysOf(iVariable)
            For Each lRow As DataRow In lRows
                Dim lOption As String = Field(lRow, "OPT")
                For Each lColumn As String In {"LOW", "HIGH"}
                    Dim lValue As String = Field(lRow, lColumn)
                    Dim lValueText As String = ""
                    If lValue = "" OrElse lOption = "CP" OrElse (lColumn = "HIGH" AndAlso lOption <> "BT") OrElse lKeys Is Nothing Then
                        ' Nothing to look up.
                    ElseIf lKeys.TryGetValue(lValue, lValueText) Then
                    ElseIf lType = "VAR_e_r_type_hierarchy_node" Then
                        eMessages.Add(NewMessage("E", "BRAIN", "643", lValue, Field(iVariable, "HIERARCHY"), lText, lName))
                    ElseIf Field(iVariable, "PARSEL") = "VAR_parameter_selection_memberset_selection" OrElse lType = "VAR_e_r_type_hierarchy" OrElse Not IsSwitchActive("ANA_NON_EXIST_MDVAL") Then
                        eMessages.Add(NewMessage("E", "VARCHECK", "002", lValue, lText, lName))
                    End If
                    If iValues.Columns.Contains(lColumn & "TEXT") Then
                        lRow(lColumn & "TEXT") = If(lValueText, "")
                    End If
                Next
                If lOption = "BT" AndAlso Field(lRow, "LOW") <> "" AndAlso Field(lRow, "HIGH") <> "" AndAlso CompareValues(Field(lRow, "LOW"), Field(lRow, "HIGH")) > 0 Then
                    eMessages.Add(NewMessage("E", "VARCHECK", "004", Field(lRow, "LOW"), Field(lRow, "HIGH"), lText, lName))
                End If
            Next
        End Sub

        ''' <summary>The keys of the variable's value help with their texts; Nothing, so that any value passes, for a plain variable whose info object has no master data.</summary>
        Private Function KeysOf(ByVal iVariable As DataRow) As Dictionary(Of String, String)
            Dim lValueHelp As DataTable = ValueHelp(iVariable)
            If lValueHelp.TableName = "Member" AndAlso lValueHelp.Rows.Count = 0 Then
                Return Nothing
            End If
            Dim lKeys As New Dictionary(Of String, String)
            For Each lRow As DataRow In lValueHelp.Rows
                lKeys(Field(lRow, "KEY")) = Field(lRow, "TEXT")
            Next
            Return lKeys
        End Function

        ''' <summary>Fills the value texts of a table handed out; the check's findings are dropped.</summary>
        Private Sub FillTexts(ByVal iValues As DataTable)
            For Each lVariable As DataRow In Variables()
                CheckVariable(lVariable, iValues, New List(Of ServerMessage))
            Next
        End Sub

        ''' <summary>Compares as numbers when both are numbers, else as ordinal strings.</summary>
        Private Shared Function CompareValues(ByVal iLow As String, ByVal iHigh As String) As Integer
            Dim lLow, lHigh As Double
            Dim lCulture As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
            If Double.TryParse(iLow, Globalization.NumberStyles.Float, lCulture, lLow) AndAlso Double.TryParse(iHigh, Globalization.NumberStyles.Float, lCulture, lHigh) Then
                Return lLow.CompareTo(lHigh)
            End If
            Return String.CompareOrdinal(iLow, iHigh)
        End Function

        Private Shared Function HasError(ByVal iMessages As List(Of ServerMessage)) As Boolean
            Return iMessages.Any(Function(iMessage) iMessage.MsgType = "E" OrElse iMessage.MsgType = "A")
        End Function

        ''' <summary>A message with its text from the pool (group = class), or "class number v1 ..." when the pool has none.</summary>
        Private Function NewMessage(ByVal iType As String, ByVal iClass As String, ByVal iNumber As String, ByVal ParamArray iValues() As String) As ServerMessage
            Dim lValues As String() = iValues.Concat({"", "", "", ""}).Take(4).ToArray()
            Dim lText As String = Value("Text", "TEXT", "GROUP", iClass, "NUMBER", iNumber)
            If lText Is Nothing Then
                lText = String.Join(" ", {iClass, iNumber}.Concat(lValues.Where(Function(iValue) iValue <> "")))
            End If
            For lIndex As Integer = 4 To 1 Step -1
                lText = lText.Replace("&" & lIndex, lValues(lIndex - 1))
            Next
            Return New ServerMessage With {.MsgType = iType, .MsgClass = iClass, .MsgNumber = iNumber, .Text = lText,
                .V1 = lValues(0), .V2 = lValues(1), .V3 = lValues(2), .V4 = lValues(3)}
        End Function

#End Region

#Region "Variants"

        Private Shared Function IsPersonal(ByVal iKey As String) As Boolean
            Return iKey.StartsWith("!PERS")
        End Function

        ''' <summary>The key as stored: personal keys as they are, global ones upper-case.</summary>
        Private Shared Function VariantKey(ByVal iKey As String) As String
            Return If(IsPersonal(iKey), iKey, iKey.ToUpperInvariant())
        End Function

        Private Function FindVariant(ByVal iKey As String) As DataRow
            Return Rows("Variant", "KEY", VariantKey(iKey)).FirstOrDefault()
        End Function

        Private Function IsVisible(ByVal iVariant As DataRow) As Boolean
            Return Field(iVariant, "GLOBAL") = "X" OrElse Field(iVariant, "OWNER") = User
        End Function

        ''' <summary>True, with a message, when the variant exists and belongs to another user.</summary>
        Private Function IsRefused(ByVal iVariant As DataRow, ByVal eMessages As List(Of ServerMessage)) As Boolean
            If iVariant Is Nothing OrElse Field(iVariant, "OWNER") = User Then
                Return False
            End If
            eMessages.Add(NewMessage("E", "VARIANT", "001", Field(iVariant, "KEY"), Field(iVariant, "OWNER")))
            Return True
        End Function

#End Region

#Region "Tables"

        ''' <summary>Writes every table back to the system file, so the next run sees the change.</summary>
        Private Sub Save()
            pData.WriteXml(pFile)
        End Sub

        ''' <summary>The rows of a system table whose columns hold the values given as name, value pairs.</summary>
        Private Function Rows(ByVal iTable As String, ByVal ParamArray iPairs() As String) As List(Of DataRow)
            Dim lResult As New List(Of DataRow)
            For Each lRow As DataRow In pData.Tables(iTable).Rows
                Dim lMatch As Boolean = True
                For lIndex As Integer = 0 To iPairs.Length - 2 Step 2
                    lMatch = lMatch AndAlso Field(lRow, iPairs(lIndex)) = iPairs(lIndex + 1)
                Next
                If lMatch Then
                    lResult.Add(lRow)
                End If
            Next
            Return lResult
        End Function

        ''' <summary>One column of the first matching row; Nothing when no row matches.</summary>
        Private Function Value(ByVal iTable As String, ByVal iColumn As String, ByVal ParamArray iPairs() As String) As String
            Dim lRow As DataRow = Rows(iTable, iPairs).FirstOrDefault()
            Return If(lRow Is Nothing, Nothing, Field(lRow, iColumn))
        End Function

        Private Function Variables() As IEnumerable(Of DataRow)
            Return Rows("Variable").OrderBy(Function(iRow) Val(Field(iRow, "RANK")))
        End Function

        Private Shared Function ValueRows(ByVal iValues As DataTable, ByVal iVariableName As String) As List(Of DataRow)
            Return iValues.Rows.Cast(Of DataRow)().Where(Function(iRow) Field(iRow, "VNAM") = iVariableName).ToList()
        End Function

        ''' <summary>The column's text; "" when the table has no such column or the row no value.</summary>
        Private Shared Function Field(ByVal iRow As DataRow, ByVal iColumn As String) As String
            Return If(iRow.Table.Columns.Contains(iColumn) AndAlso Not iRow.IsNull(iColumn), CStr(iRow(iColumn)), "")
        End Function

        ''' <summary>A new table with these columns (comma-separated), filled from the rows.</summary>
        Private Shared Function Project(ByVal iRows As IEnumerable(Of DataRow), ByVal iColumns As String) As DataTable
            Dim lResult As New DataTable
            For Each lColumn As String In iColumns.Split(","c)
                lResult.Columns.Add(lColumn).DefaultValue = ""
            Next
            CopyRows(iRows, lResult)
            Return lResult
        End Function

        Private Shared Sub CopyRows(ByVal iRows As IEnumerable(Of DataRow), ByVal iTarget As DataTable)
            For Each lRow As DataRow In iRows.ToList()
                Dim lNew As DataRow = iTarget.NewRow()
                For Each lColumn As DataColumn In iTarget.Columns
                    lNew(lColumn) = Field(lRow, lColumn.ColumnName)
                Next
                iTarget.Rows.Add(lNew)
            Next
        End Sub

        ''' <summary>Copies the stored value columns of a value row.</summary>
        Private Shared Sub CopyValue(ByVal iSource As DataRow, ByVal iTarget As DataRow)
            For Each lColumn As String In cValueColumns.Split(","c)
                iTarget(lColumn) = Field(iSource, lColumn)
            Next
        End Sub

        Private Shared Sub RemoveRows(ByVal iRows As List(Of DataRow))
            For Each lRow As DataRow In iRows
                lRow.Table.Rows.Remove(lRow)
            Next
        End Sub

#End Region

    End Class

End Namespace
