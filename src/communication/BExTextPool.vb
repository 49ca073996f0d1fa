Namespace Global.com.sap.bi.et.Communication

    ''' <summary>
    ''' Texts from the server's text pool, read on every call; the English fallback when the server
    ''' has none or is not connected.
    ''' </summary>
    Public NotInheritable Class BExTextPool

        Public Shared Function BWTextReport(ByVal iGroup As String, ByVal iNumber As String, ByVal iFallback As String, ByVal ParamArray iArguments() As String) As String
            Dim lText As String = Nothing
            If CommunicationFactory.Connected Then
                lText = CommunicationFactory.Connection.ReadText(iGroup, iNumber)
            End If
            If lText Is Nothing Then
                Return iFallback
            End If
            Return FillPlaceholders(lText, iArguments)
        End Function

        ''' <summary>The message's long text with the values put in, or the short text when the server has none.</summary>
        Public Shared Function BWMessageLongText(ByVal iMsgClass As String, ByVal iNumber As String, ByVal iShortText As String, ByVal iValues() As String) As String
            Dim lText As String = Nothing
            If CommunicationFactory.Connected Then
                lText = CommunicationFactory.Connection.ReadLongText(iMsgClass, iNumber)
            End If
            If lText Is Nothing Then
                Return iShortText
            End If
            Return FillPlaceholders(lText, iValues)
        End Function

        ''' <summary>Replaces &amp;1 to &amp;4 by the arguments; a missing argument leaves its placeholder empty.</summary>
        Friend Shared Function FillPlaceholders(ByVal iText As String, ByVal iArguments() As String) As String
            For lIndex As Integer = 4 To 1 Step -1
                Dim lValue As String = ""
                If iArguments IsNot Nothing AndAlso iArguments.Length >= lIndex AndAlso iArguments(lIndex - 1) IsNot Nothing Then
                    lValue = iArguments(lIndex - 1)
                End If
                iText = iText.Replace("&" & lIndex, lValue)
            Next
            Return iText
        End Function

    End Class

    ''' <summary>The server interface's structures; only the message structure is used.</summary>
    Public NotInheritable Class RSR_XLS_RFC
        ''' <summary>A message; the library hands it on unread, so only its text is kept.</summary>
        Public Structure BICS_PROV_T_MESSAGE
            Public MESSAGE As String
        End Structure
    End Class

End Namespace
