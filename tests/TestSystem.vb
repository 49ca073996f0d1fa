Imports com.sap.bi.et.analyzer.api
Imports com.sap.bi.et.analyzer.api.variables

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
<Assembly: TestSystem.DeleteSystemCopies>

''' <summary>
''' Starts the server stand-in on a fresh copy of the shipped system file with the switches,
''' settings and extra rows a test chooses, opens the screen as the example does, and answers the
''' modal dialogs a test opens, so that no test waits on one.
''' </summary>
Friend Module TestSystem

    Private ReadOnly sCopies As New List(Of String)

    ''' <summary>After each test, deletes the copies of the system file it started on.</summary>
    Friend NotInheritable Class DeleteSystemCopies
        Inherits Xunit.Sdk.BeforeAfterTestAttribute

        Public Overrides Sub After(ByVal iTest As Reflection.MethodInfo)
            sCopies.ForEach(AddressOf File.Delete)
            sCopies.Clear()
        End Sub
    End Class

    ''' <summary>
    ''' iSwitches Nothing keeps the shipped switches; iSettings are "NAME=VALUE"; iExtraXml is
    ''' inserted as rows of the system file. Returns the copy's path.
    ''' </summary>
    Friend Function StartSystem(Optional ByVal iSwitches() As String = Nothing, Optional ByVal iSettings() As String = Nothing, Optional ByVal iExtraXml As String = "") As String
        Dim lText As String = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "system.xml"))
        If iSwitches IsNot Nothing Then
            lText = Regex.Replace(lText, "\s*<Switch>.*?</Switch>", "", RegexOptions.Singleline)
            For Each lSwitch As String In iSwitches
                iExtraXml &= "<Switch><NAME>" & lSwitch & "</NAME></Switch>"
            Next
        End If
        For Each lSetting As String In If(iSettings, New String() {})
            Dim lParts() As String = lSetting.Split("="c)
            lText = Regex.Replace(lText, "\s*<Setting>\s*<NAME>" & lParts(0) & "</NAME>.*?</Setting>", "", RegexOptions.Singleline)
            iExtraXml &= "<Setting><NAME>" & lParts(0) & "</NAME><VALUE>" & lParts(1) & "</VALUE></Setting>"
        Next
        Dim lFile As String = Path.Combine(Path.GetTempPath(), "varscreen-test-" & Guid.NewGuid().ToString("N") & ".xml")
        File.WriteAllText(lFile, lText.Replace("<System>", "<System>" & iExtraXml))
        sCopies.Add(lFile)
        com.sap.bi.et.Communication.CommunicationFactory.Connect(ReportingServerStandIn.ReportingServer.Start(lFile))
        Return lFile
    End Function

    ''' <summary>The application and its container on a fresh system, as the example creates them.</summary>
    Friend Function NewContainer(Optional ByVal iSwitches() As String = Nothing, Optional ByVal iSettings() As String = Nothing, Optional ByVal iExtraXml As String = "") As BExVariables
        StartSystem(iSwitches, iSettings, iExtraXml)
        Return New BExVariables(New BExApplication())
    End Function

    ''' <summary>Shows the screen without blocking (Load runs), so a test can press its buttons.</summary>
    Friend Function OpenScreen(ByVal iVariables As BExVariables, Optional ByVal iQueryTable As DataTable = Nothing) As BExVarScreen
        Dim lScreen As BExVarScreen
        If iQueryTable Is Nothing Then
            lScreen = New BExVarScreen(iVariables)
        Else
            lScreen = New BExVarScreen(iVariables, iQueryTable)
        End If
        lScreen.Show()
        Application.DoEvents()
        Return lScreen
    End Function

    Friend Function NameLabels(ByVal iScreen As BExVarScreen) As List(Of String)
        Return iScreen.pnlVariables.Controls.OfType(Of Label)().Where(Function(l) TypeOf l.Tag Is BExVariable).OrderBy(Function(l) l.Top).Select(Function(l) l.Text).ToList()
    End Function

    Friend Function Groups(ByVal iScreen As BExVarScreen) As List(Of String)
        Return iScreen.pnlVariables.Controls.OfType(Of GroupBox)().OrderBy(Function(g) g.Top).Select(Function(g) g.Text).ToList()
    End Function

    Friend Function Variable(ByVal iVariables As BExVariables, ByVal iName As String) As BExVariable
        For Each lVariable As BExVariable In iVariables
            If lVariable.Name = iName Then Return lVariable
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Runs each action in turn on the next modal form that opens (a message box or a dialog),
    ''' inside that form's own loop. A modal form that no action is left for is closed, so a test
    ''' fails instead of hanging.
    ''' </summary>
    Private sAnswering As Timer

    Friend Sub AnswerDialogs(ByVal ParamArray iActions() As Action(Of Form))
        Dim lKnown As New HashSet(Of Form)(Application.OpenForms.Cast(Of Form)())
        Dim lPending As New Queue(Of Action(Of Form))(iActions)
        Dim lTicks As Integer = 0
        Dim lTimer As New Timer With {.Interval = 100}
        ' A new call retires the previous one, so a finished test's answers can't take a later test's dialogs.
        sAnswering?.Dispose()
        sAnswering = lTimer
        AddHandler lTimer.Tick,
            Sub()
                For Each lForm As Form In Application.OpenForms.Cast(Of Form)().ToList()
                    If lKnown.Contains(lForm) OrElse Not lForm.Modal OrElse Not lForm.Visible Then Continue For
                    lKnown.Add(lForm)
                    lTicks = 0
                    If lPending.Count > 0 Then
                        lPending.Dequeue()(lForm)
                    Else
                        lForm.Close()
                    End If
                    Exit For
                Next
                lTicks += 1
                If lTicks > 100 AndAlso lPending.Count = 0 Then lTimer.Dispose()
            End Sub
        lTimer.Start()
    End Sub

    ''' <summary>Reads the rows of the messages dialog ("icon class number text"), then presses OK or closes it.</summary>
    Friend Function ReadMessages(ByVal eRows As List(Of String), Optional ByVal iOk As Boolean = True) As Action(Of Form)
        Return Sub(iForm As Form)
                   Dim lDialog As BExServerError = TryCast(iForm, BExServerError)
                   If lDialog Is Nothing Then
                       eRows.Add(iForm.GetType().Name)
                       iForm.Close()
                       Return
                   End If
                   For Each lItem As ListViewItem In lDialog.lstErrors.Items
                       eRows.Add(lItem.ImageIndex & " " & lItem.SubItems(1).Text & " " & lItem.SubItems(2).Text & " " & lItem.SubItems(3).Text)
                   Next
                   If iOk Then lDialog.cmdOk.PerformClick() Else lDialog.Close()
               End Sub
    End Function

    ''' <summary>An answer for a message box or dialog: closes it with that result.</summary>
    Friend Function Answer(ByVal iResult As DialogResult) As Action(Of Form)
        Return Sub(iForm As Form) iForm.DialogResult = iResult
    End Function

End Module
