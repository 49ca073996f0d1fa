Namespace Global.com.sap.bi.et.Communication

    ''' <summary>
    ''' The connection to the reporting server. Every part of the library reaches the server through
    ''' Connection, which raises BExConnectionLostException once the server is gone.
    ''' </summary>
    Public NotInheritable Class CommunicationFactory

        Private Shared sServer As ReportingServerStandIn.ReportingServer

        Public Shared Sub Connect(ByVal iServer As ReportingServerStandIn.ReportingServer)
            sServer = iServer
        End Sub

        Public Shared ReadOnly Property Connected() As Boolean
            Get
                Return sServer IsNot Nothing
            End Get
        End Property

        Public Shared ReadOnly Property Connection() As ReportingServerStandIn.ReportingServer
            Get
                If Not Connected Then
                    Throw New com.sap.bi.et.analyzer.api.BExApplication.BExConnectionLostException()
                End If
                Return sServer
            End Get
        End Property

        ''' <summary>The program that opens a long-text file; a per-user setting.</summary>
        Public Shared ReadOnly Property DefaultBrowser() As String
            Get
                Return com.sap.bi.et.common.BExRegistryServices.RegistryGet("Analyzer", "DefaultBrowser", "xdg-open")
            End Get
        End Property

    End Class

End Namespace
