' Shows a dialog listing the messages in a BExMessages collection, one row per message, and opens
' a message's long text in the default browser. The constructor hands the collection to Init,
' which stores it, sets the captions and fills the list. Each row carries its message in Tag, so a
' double-click can pass the message to GetLongText, which writes the long text to a temporary HTML
' file. OK empties the collection and closes the form. The IBExMessagePopup members are private
' and forward to the form itself.
#Region "Imports"

Imports System.ComponentModel
Imports System.IO
Imports com.sap.bi.et.analyzer.api
Imports com.sap.bi.et.common
Imports com.sap.bi.et.communication

#End Region

<CLSCompliant(False)> _
Public Class BExServerError
    Implements IBExMessagePopup

    Public Sub New(ByVal iMessages As BExMessages)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        Me.Init(iMessages)
    End Sub

    Private Class ListBoxEntry
        Dim pKey As Object
        Dim pText As String

        Public ReadOnly Property Key() As Object
            Get
                Return pKey
            End Get
        End Property

        Public Sub New(ByVal iKey As Object, ByVal iText As String)
            pKey = iKey
            pText = iText
        End Sub

        Public Overrides Function ToString() As String
            Return pText
        End Function
    End Class

    Private pMessages As BExMessages

    Private Sub AddMessageToList()
        Dim lImageIndex As Integer
        Dim lMessage As BExMessage

        For Each lMessage In pMessages
            Select Case lMessage.MsgTy
                Case BExMessage.MessageType.MsgTyA
                    lImageIndex = 2 'Error image
                Case BExMessage.MessageType.MsgTyE
                    lImageIndex = 2 'Error image
                Case BExMessage.MessageType.MsgTyI
                    lImageIndex = 1 'Info image
                Case BExMessage.MessageType.MsgTyN
                    lImageIndex = 1 'Info image
                Case BExMessage.MessageType.MsgTyS
                    lImageIndex = 3 'Successful image
                Case BExMessage.MessageType.MsgTyW
                    lImageIndex = 0 'Warning image
            End Select

            ' The first column is left empty because the image is shown there; Tag keeps the
            ' message so the double-click handler can get it back.
            Dim lListItem As New ListViewItem(New String() {"", lMessage.Arbgb, lMessage.TextNR, lMessage.Text}, lImageIndex)
            lListItem.Tag = lMessage

            lstErrors.Items.AddRange(New ListViewItem() {lListItem})
        Next
    End Sub

    ''' <summary>
    ''' Both the message and render-message lists are emptied before closing, so the collection
    ''' holds nothing once the dialog is gone.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        pMessages.ClearMessages()
        pMessages.ClearRenderMessages()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Returns "" when the message has no class, or when the long text equals the short text.
    ''' Otherwise it returns the path of a new HTML file holding the long text. For example, Arbgb
    ''' "" gives "" without any lookup.
    ''' </summary>
    Private Shared Function GetLongText(ByVal iMessage As BExMessage) As String
        If iMessage.Arbgb = "" Then
            Return ""
        End If

        Dim lLongText As String = BExTextPool.BWMessageLongText(iMessage.Arbgb, iMessage.TextNR, iMessage.Text, New String() {iMessage.MSGV1, iMessage.MSGV2, iMessage.MSGV3, iMessage.MSGV4})
        If lLongText = iMessage.Text Then
            Return ""
        End If

        ' A fresh GUID in the name gives each double-click its own file, so an earlier file is
        ' never overwritten.
        Dim lFileName As String = BExUtil.Temp + "\BExError_" + BExGUID.GetGuid25() + ".html"

        Dim lFile As New StreamWriter(lFileName)
        lFile.Write(lLongText)
        lFile.Close()

        Return lFileName
    End Function

    Private Sub Init(ByVal iMessages As BExMessages)
        pMessages = iMessages

        Me.lblCheckError.Text = BExVariableTexts.SubtitleErrorPopup
        Me.cmdOk.Text = BExVariableTexts.Ok

        Me.clhType.Text = BExVariableTexts.Type
        Me.clhMsgClass.Text = BExVariableTexts.MessageClass
        Me.clhNumber.Text = BExVariableTexts.MessageNumber
        Me.clhDescription.Text = BExVariableTexts.Description

        Me.Text = BExVariableTexts.TitleErrorPopup

        ' With an empty collection the list stays empty and the form shows only its captions.
        If (pMessages.Count > 0) Then
            AddMessageToList()
        End If
    End Sub

    Private Sub lstErrors_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstErrors.DoubleClick
        ' A double-click on blank space leaves nothing selected, so the check avoids indexing an
        ' empty selection.
        If lstErrors.SelectedItems.Count > 0 AndAlso Not (lstErrors.SelectedItems(0) Is Nothing) Then
            Dim lLink As String = BExServerError.GetLongText(CType(lstErrors.SelectedItems(0).Tag, BExMessage))
            ' "" means there is no separate long text, so no browser is started.
            If lLink <> "" Then
                Process.Start(CommunicationFactory.DefaultBrowser, lLink)
            End If
        End If
    End Sub

    Private ReadOnly Property PopupVisible() As Boolean Implements IBExMessagePopup.Visible
        Get
            Return Visible
        End Get
    End Property

    Private Sub PopupClose() Implements IBExMessagePopup.Close
        Close()
    End Sub

    ''' <summary>
    ''' Displayed is set before ShowDialog because ShowDialog blocks until the form closes.
    ''' </summary>
    Private Function PopupShowDialog() As DialogResult Implements IBExMessagePopup.ShowDialog
        pMessages.Displayed = True
        Return ShowDialog()
    End Function

    ''' <summary>The user's setting "X" opens the popup for every message, not only for errors.</summary>
    Private ReadOnly Property DisplayAutomatically() As Boolean Implements IBExMessagePopup.DisplayAutomatically
        Get
            ' A missing value reads as "", so the result is True only for the exact string "X".
            Return BExRegistryServices.RegistryGet("Analyzer", "DisplayMessagesAutomatically", "") = "X"
        End Get
    End Property
End Class
