Namespace Global.com.sap.bi.et.analyzer.api

    ''' <summary>
    ''' The workbook the variables belong to: its settings, data providers and messages, read from
    ''' the connected server when created.
    ''' </summary>
    Public Class BExApplication

        ''' <summary>Raised when the connection to the server is gone.</summary>
        Public Class BExConnectionLostException
            Inherits Exception
            Public Sub New()
                MyBase.New("The connection to the server is lost.")
            End Sub
        End Class

        Public ReadOnly Property Properties As BExApplicationProperties
        ''' <summary>Whether variants can be kept for this workbook: the workbook's setting VARIANTS_POSSIBLE.</summary>
        Public ReadOnly Property areVariantsPossible As Boolean
        Public ReadOnly Property ParentType As variables.BExVariables.BExParentType
        Public ReadOnly Property DataProviders As ObjectModel.ReadOnlyCollection(Of BExDataProvider)
        Public ReadOnly Property Messages As New BExMessages

        Public Sub New()
            Dim lServer As ReportingServerStandIn.ReportingServer = Communication.CommunicationFactory.Connection
            Properties = New BExApplicationProperties(lServer)
            areVariantsPossible = lServer.GetSetting("VARIANTS_POSSIBLE") = "X"
            If lServer.GetSetting("PARENT_TYPE") = "WORKBOOK" Then
                ParentType = variables.BExVariables.BExParentType.ParentTypeWorkbook
            Else
                ParentType = variables.BExVariables.BExParentType.ParentTypeDataProvider
            End If
            Dim lProviders As New List(Of BExDataProvider)
            For Each lRow As DataRow In lServer.GetDataProviders().Rows
                lProviders.Add(New BExDataProvider(lRow))
            Next
            DataProviders = lProviders.AsReadOnly()
        End Sub

    End Class

    Public Class BExApplicationProperties

        Public Enum BExParentMode
            normal
            precalculation
        End Enum

        Public ReadOnly Property ParentMode As BExParentMode
        ''' <summary>The parent's name, "" when there is none.</summary>
        Public ReadOnly Property ParentValue As String
        ''' <summary>Whether the screen shows personalized variables too; the workbook's setting at start.</summary>
        Public Property ShowPersVariables As Boolean

        Friend Sub New(ByVal iServer As ReportingServerStandIn.ReportingServer)
            ShowPersVariables = iServer.GetSetting("SHOW_PERS_VARIABLES") = "X"
            If iServer.GetSetting("PARENT_MODE") = "PRECALCULATION" Then ParentMode = BExParentMode.precalculation
            ParentValue = iServer.GetSetting("PARENT_VALUE")
        End Sub

    End Class

    ''' <summary>A query or query view of the workbook.</summary>
    Public Class BExDataProvider

        Public Enum BExAssignmentType
            BEXDP_AT_QUERY
            BEXDP_AT_VIEW
        End Enum

        Public ReadOnly Property Name As String
        Public ReadOnly Property Online As Boolean
        Public ReadOnly Property Query As String
        Public ReadOnly Property View As String
        Public ReadOnly Property ViewText As String
        Public ReadOnly Property AssignmentType As BExAssignmentType
        Public ReadOnly Property Request As BExRequest

        Friend Sub New(ByVal iRow As DataRow)
            Name = CStr(iRow("NAME"))
            Online = CStr(iRow("ONLINE")) = "X"
            Query = CStr(iRow("QUERY"))
            View = CStr(iRow("VIEW"))
            ViewText = CStr(iRow("VIEWTEXT"))
            If CStr(iRow("ASSIGNMENT")) = "VIEW" Then AssignmentType = BExAssignmentType.BEXDP_AT_VIEW
            Request = New BExRequest(CStr(iRow("HANDLE")), New BExQueryProperties(CStr(iRow("QUERYTEXT"))))
        End Sub

    End Class

    ''' <summary>The data provider's query request; its handle is the one its variables carry.</summary>
    Public Class BExRequest
        Public ReadOnly Property Handle As String
        Public ReadOnly Property Properties As BExQueryProperties
        Friend Sub New(ByVal iHandle As String, ByVal iProperties As BExQueryProperties)
            Handle = iHandle
            Properties = iProperties
        End Sub
    End Class

    Public Class BExQueryProperties
        Public ReadOnly Property QueryDescription As String
        Friend Sub New(ByVal iQueryDescription As String)
            QueryDescription = iQueryDescription
        End Sub
    End Class

    ''' <summary>The connected system's switches, and the folder for temporary files.</summary>
    Public NotInheritable Class BExUtil

        Public Shared Function isActive700_ANA_01_VAR_MESS() As Boolean
            Return IsActive("700_ANA_01_VAR_MESS")
        End Function

        Public Shared Function isActive700_ANA_02_GLOB_VARIANTS() As Boolean
            Return IsActive("700_ANA_02_GLOB_VARIANTS")
        End Function

        Public Shared Function isActiveANA_ENH_VARIANT_SAVE() As Boolean
            Return IsActive("ANA_ENH_VARIANT_SAVE")
        End Function

        Public Shared Function isActiveANA_MAN_HIER_INPUT() As Boolean
            Return IsActive("ANA_MAN_HIER_INPUT")
        End Function

        Public Shared Function isActiveANA_NODE_VAR_RESOLVE() As Boolean
            Return IsActive("ANA_NODE_VAR_RESOLVE")
        End Function

        Public Shared Function isActiveANA_NON_EXIST_MDVAL() As Boolean
            Return IsActive("ANA_NON_EXIST_MDVAL")
        End Function

        Public Shared Function isActiveANA_VAR_MSG_COMP() As Boolean
            Return IsActive("ANA_VAR_MSG_COMP")
        End Function

        Public Shared Function isActiveANA_VARIANT_F4IMM() As Boolean
            Return IsActive("ANA_VARIANT_F4IMM")
        End Function

        Private Shared Function IsActive(ByVal iSwitch As String) As Boolean
            Return Communication.CommunicationFactory.Connection.IsSwitchActive(iSwitch)
        End Function

        ''' <summary>
        ''' The user's folder for temporary files, with its trailing separator: a caller's "\name" then
        ''' stays a path of that folder where the backslash is dropped, as in Process.Start's arguments under Mono.
        ''' </summary>
        Public Shared ReadOnly Property Temp As String
            Get
                Return IO.Path.GetTempPath()
            End Get
        End Property

    End Class

End Namespace
