' STAND-IN: the reporting server behind the variable screen, which can't be had here. An
' in-process replacement that keeps one system file (plain XML read and written with
' DataSet.ReadXml/WriteXml) and does the server's work on it for real: texts, checks, value
' help, variants, personalization and default variants. The library reaches it only through
' com.sap.bi.et.Communication.CommunicationFactory.

Namespace ReportingServerStandIn

    ''' <summary>
    ''' One message of the server: type letter (S, I, N, W, E, A), class, number, the text from the
    ''' text pool with &amp;1 to &amp;4 replaced by V1 to V4, and whether a long text exists.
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
        Public HasLongText As Boolean
    End Class

    ''' <summary>
    ''' Tables handed out are copies; tables handed in are read (Check and Submit also fill the
    ''' text columns of the table they are given). "X" means true and "" false in every flag column.
    ''' </summary>
    Public Class ReportingServer

        ''' <summary>
        ''' Loads the system file and makes this server the running one. Throws when the file cannot
        ''' be read.
        ''' </summary>
        Public Shared Function Start(ByVal iSystemFile As String) As ReportingServer
            Throw New NotImplementedException()
        End Function

        ''' <summary>After Stop, Running is False and every call throws InvalidOperationException.</summary>
        Public Sub [Stop]()
            Throw New NotImplementedException()
        End Sub

        Public ReadOnly Property Running() As Boolean
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        ''' <summary>The current user of the connected system.</summary>
        Public ReadOnly Property User() As String
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        ''' <summary>True when the system lists the switch (for example "ANA_VAR_MSG_COMP").</summary>
        Public Function IsSwitchActive(ByVal iName As String) As Boolean
            Throw New NotImplementedException()
        End Function

        ''' <summary>The text pool's text of that group and number, with its &amp;1..&amp;4 placeholders; Nothing when the pool has none.</summary>
        Public Function ReadText(ByVal iGroup As String, ByVal iNumber As String) As String
            Throw New NotImplementedException()
        End Function

        ''' <summary>The message's long text (HTML, may hold &amp;1..&amp;4); Nothing when there is none.</summary>
        Public Function ReadLongText(ByVal iMsgClass As String, ByVal iNumber As String) As String
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' Workbook settings: VARIANTS_POSSIBLE ("X"/""), PARENT_TYPE ("DATAPROVIDER" or
        ''' "WORKBOOK"), PARENT_VALUE, PARENT_MODE ("NORMAL" or "PRECALCULATION"), MELT_VARIABLES
        ''' ("X"/""), SHOW_PERS_VARIABLES ("X"/""). "" when absent.
        ''' </summary>
        Public Function GetSetting(ByVal iName As String) As String
            Throw New NotImplementedException()
        End Function

        ''' <summary>Stores a workbook setting in the system file.</summary>
        Public Sub SetSetting(ByVal iName As String, ByVal iValue As String)
            Throw New NotImplementedException()
        End Sub

        ''' <summary>Columns NAME, ONLINE, HANDLE, QUERY, QUERYTEXT, VIEW, VIEWTEXT, ASSIGNMENT ("VIEW" or "QUERY").</summary>
        Public Function GetDataProviders() As DataTable
            Throw New NotImplementedException()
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
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' An empty table of the value schema used everywhere: VNAM, DATAPROVIDER, HANDLE, SIGN
        ''' ("I"/"E"), OPT ("EQ", "BT", "CP", ...), LOW, HIGH, LOWTEXT, HIGHTEXT.
        ''' </summary>
        Public Shared Function NewValuesTable() As DataTable
            Throw New NotImplementedException()
        End Function

        ''' <summary>The current values of all variables (personalized ones hold their personalized values).</summary>
        Public Function GetValues() As DataTable
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' Checks the values (all variables' rows) against the rules: mandatory without value,
        ''' unknown master-data value (unless ANA_NON_EXIST_MDVAL), several values for a single-value
        ''' variable, range low above high, node not in the active hierarchy (BRAIN 643, E). Fills
        ''' LOWTEXT and HIGHTEXT from the master data in the given table.
        ''' </summary>
        Public Function Check(ByVal iValues As DataTable) As List(Of ServerMessage)
            Throw New NotImplementedException()
        End Function

        ''' <summary>Check, then, when no error (E or A) came back, keeps the values as the current ones.</summary>
        Public Function Submit(ByVal iValues As DataTable) As List(Of ServerMessage)
            Throw New NotImplementedException()
        End Function

        ''' <summary>Columns KEY, TEXT: the master data of the info object.</summary>
        Public Function GetMembers(ByVal iInfoObject As String) As DataTable
            Throw New NotImplementedException()
        End Function

        ''' <summary>Columns KEY, TEXT: the member sets of a member-set variable.</summary>
        Public Function GetMemberSets(ByVal iVariableName As String) As DataTable
            Throw New NotImplementedException()
        End Function

        ''' <summary>Columns NAME, VERSION, DATE (yyyyMMdd), SID: the hierarchies of the info object.</summary>
        Public Function GetHierarchies(ByVal iInfoObject As String) As DataTable
            Throw New NotImplementedException()
        End Function

        ''' <summary>Columns KEY, TEXT: the nodes of that hierarchy.</summary>
        Public Function GetHierarchyNodes(ByVal iInfoObject As String, ByVal iHierarchyName As String) As DataTable
            Throw New NotImplementedException()
        End Function

        ''' <summary>Columns KEY, DESCRIPTION, OWNER, GLOBAL: the global variants and the user's personal ones.</summary>
        Public Function GetVariants() As DataTable
            Throw New NotImplementedException()
        End Function

        ''' <summary>The variant's values in the value schema (DATAPROVIDER "" for common variables); Nothing when there is no such variant.</summary>
        Public Function GetVariantValues(ByVal iKey As String) As DataTable
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' Stores (creates or replaces) a variant with these values. A key starting with "!PERS" is
        ''' the user's personal variant; any other is global and stored upper-case, and may be
        ''' replaced only by its owner. Returns the key stored, or Nothing with a message in
        ''' eMessages when refused.
        ''' </summary>
        Public Function SaveVariant(ByVal iKey As String, ByVal iDescription As String, ByVal iValues As DataTable, ByVal eMessages As List(Of ServerMessage)) As String
            Throw New NotImplementedException()
        End Function

        ''' <summary>Deletes the variant (a global one only by its owner); the messages say why when refused.</summary>
        Public Function DeleteVariant(ByVal iKey As String) As List(Of ServerMessage)
            Throw New NotImplementedException()
        End Function

        ''' <summary>Whether the variant exists and whether the user may change it; a refusal adds a message.</summary>
        Public Function CheckEditVariant(ByVal iKey As String, ByRef eExists As Boolean, ByRef eEditAuth As Boolean) As List(Of ServerMessage)
            Throw New NotImplementedException()
        End Function

        ''' <summary>The user's default variant key, "" for none.</summary>
        Public Function GetDefaultVariant() As String
            Throw New NotImplementedException()
        End Function

        ''' <summary>Sets ("" clears) the user's default variant.</summary>
        Public Sub SetDefaultVariant(ByVal iKey As String)
            Throw New NotImplementedException()
        End Sub

        ''' <summary>Marks the variable personalized for the user with these values (rows of that variable).</summary>
        Public Function PersonalizeVariable(ByVal iVariableName As String, ByVal iValues As DataTable) As List(Of ServerMessage)
            Throw New NotImplementedException()
        End Function

        ''' <summary>Removes the variable's personalization.</summary>
        Public Function DeletePersonalization(ByVal iVariableName As String) As List(Of ServerMessage)
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
