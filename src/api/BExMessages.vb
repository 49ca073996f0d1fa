Namespace Global.com.sap.bi.et.analyzer.api

    ''' <summary>One message of the server or of the library.</summary>
    Public Class BExMessage

        ''' <summary>
        ''' Rises with severity. The server's type letters (MsgTy..) name the same values: S a
        ''' success, I and N an information, W a warning, E an error, A a general error.
        ''' </summary>
        Public Enum MessageType
            bemtGoods = 0
            bemtInfo = 1
            bemtWarning = 2
            bemtError = 3
            bemtErrorMeasure = 4
            bemtGeneralError = 5
            MsgTyS = bemtGoods
            MsgTyI = bemtInfo
            MsgTyN = bemtInfo
            MsgTyW = bemtWarning
            MsgTyE = bemtError
            MsgTyA = bemtGeneralError
        End Enum

        Public ReadOnly Property MsgTy As MessageType
        ''' <summary>The message class.</summary>
        Public ReadOnly Property Arbgb As String
        Public ReadOnly Property TextNR As String
        Public ReadOnly Property Text As String
        Public ReadOnly Property MSGV1 As String
        Public ReadOnly Property MSGV2 As String
        Public ReadOnly Property MSGV3 As String
        Public ReadOnly Property MSGV4 As String

        Friend Sub New(ByVal iType As MessageType, ByVal iClass As String, ByVal iNumber As String, ByVal iText As String, _
                ByVal iV1 As String, ByVal iV2 As String, ByVal iV3 As String, ByVal iV4 As String)
            MsgTy = iType
            Arbgb = iClass
            TextNR = iNumber
            Text = iText
            MSGV1 = iV1
            MSGV2 = iV2
            MSGV3 = iV3
            MSGV4 = iV4
        End Sub

    End Class

    ''' <summary>
    ''' The messages gathered since they were last cleared. The library renders nothing, so there
    ''' are no render messages kept apart: one list holds every message, and ClearAll,
    ''' ClearMessages and ClearRenderMessages each empty it.
    ''' </summary>
    Public Class BExMessages
        Implements IEnumerable

        Private ReadOnly pMessages As New List(Of BExMessage)

        ''' <summary>True once the messages were shown; a new message sets it back to False.</summary>
        Public Property Displayed As Boolean

        Public ReadOnly Property Count As Integer
            Get
                Return pMessages.Count
            End Get
        End Property

        ''' <summary>The highest type of all messages, bemtGoods when there are none.</summary>
        Public ReadOnly Property WorstMessageType As BExMessage.MessageType
            Get
                Dim lWorst As BExMessage.MessageType = BExMessage.MessageType.bemtGoods
                For Each lMessage As BExMessage In pMessages
                    If lMessage.MsgTy > lWorst Then lWorst = lMessage.MsgTy
                Next
                Return lWorst
            End Get
        End Property

        Public Sub ClearAll()
            pMessages.Clear()
        End Sub

        Public Sub ClearMessages()
            pMessages.Clear()
        End Sub

        Public Sub ClearRenderMessages()
            pMessages.Clear()
        End Sub

        ''' <summary>Adds a message of the library. iSource (the caller) and iHasLongText are not kept: the long text is looked up by class and number.</summary>
        Public Sub AddNetMessage(ByVal iText As String, ByVal iType As BExMessage.MessageType, ByVal iSource As String, ByVal iNumber As String, _
                ByVal iClass As String, ByVal iHasLongText As Boolean, ByVal iV1 As String, ByVal iV2 As String, ByVal iV3 As String, ByVal iV4 As String)
            Add(New BExMessage(iType, iClass, iNumber, iText, iV1, iV2, iV3, iV4))
        End Sub

        ''' <summary>Adds the server's messages.</summary>
        Friend Sub AddServerMessages(ByVal iMessages As List(Of ReportingServerStandIn.ServerMessage))
            For Each lMessage As ReportingServerStandIn.ServerMessage In iMessages
                Dim lType As BExMessage.MessageType
                Select Case lMessage.MsgType
                    Case "S" : lType = BExMessage.MessageType.MsgTyS
                    Case "W" : lType = BExMessage.MessageType.MsgTyW
                    Case "E" : lType = BExMessage.MessageType.MsgTyE
                    Case "A" : lType = BExMessage.MessageType.MsgTyA
                    Case Else : lType = BExMessage.MessageType.MsgTyI
                End Select
                Add(New BExMessage(lType, lMessage.MsgClass, lMessage.MsgNumber, lMessage.Text, lMessage.V1, lMessage.V2, lMessage.V3, lMessage.V4))
            Next
        End Sub

        Private Sub Add(ByVal iMessage As BExMessage)
            pMessages.Add(iMessage)
            Displayed = False
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return pMessages.GetEnumerator()
        End Function

    End Class

    ''' <summary>A window showing messages, made by BExApiSession.UiFactory.</summary>
    Public Interface IBExMessagePopup
        ReadOnly Property Visible As Boolean
        Sub Close()
        ''' <summary>Shows the messages modally and marks them displayed.</summary>
        Function ShowDialog() As DialogResult
        ''' <summary>Whether the popup opens by itself for any message, not only for errors.</summary>
        ReadOnly Property DisplayAutomatically As Boolean
    End Interface

    Public NotInheritable Class BExApiSession
        Public NotInheritable Class UiFactory
            ''' <summary>The messages dialog on these messages.</summary>
            Public Shared Function CreateMessagePopup(ByVal iMessages As BExMessages) As IBExMessagePopup
                Return New Global.com.sap.bi.et.analyzer.varscreen.BExServerError(iMessages)
            End Function
        End Class
    End Class

End Namespace
