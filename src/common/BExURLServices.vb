Namespace Global.com.sap.bi.et.common

    Public NotInheritable Class BExURLServices

        Public Enum BExTopic
            HOW_TO_VARIABLES_PERSONALIZED
        End Enum

        ''' <summary>The help address for a topic; a placeholder site; release and message do not change it.</summary>
        Public Shared Function GetDocuUrl(ByVal iTopic As BExTopic, ByVal iRelease As String, ByVal iMessage As com.sap.bi.et.Communication.RSR_XLS_RFC.BICS_PROV_T_MESSAGE) As String
            Return "https://help.invalid/docu/" & iTopic.ToString() & ".htm"
        End Function

    End Class

End Namespace
