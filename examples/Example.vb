''' <summary>
''' The caller's part: starts the server stand-in on a system file (first argument, default the
''' copy of stubs/ReportingServer/system.xml beside this program), builds the application and its
''' variable container, shows the variable screen, and prints the result and the values. A second
''' argument names a tab-separated query value table (header VNAM, LOW, HIGH, IOBJNM, SIGN, OPT).
''' </summary>
Module Example

    <STAThread()>
    Sub Main(ByVal iArgs() As String)
        Dim lSystemFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "system.xml")
        If iArgs.Length > 0 Then lSystemFile = iArgs(0)
        com.sap.bi.et.Communication.CommunicationFactory.Connect(ReportingServerStandIn.ReportingServer.Start(lSystemFile))

        Dim lApplication As New com.sap.bi.et.analyzer.api.BExApplication()
        Dim lVariables As New com.sap.bi.et.analyzer.api.variables.BExVariables(lApplication)
        Dim lScreen As com.sap.bi.et.analyzer.varscreen.BExVarScreen
        If iArgs.Length > 1 Then
            lScreen = New com.sap.bi.et.analyzer.varscreen.BExVarScreen(lVariables, ReadQueryTable(iArgs(1)))
        Else
            lScreen = New com.sap.bi.et.analyzer.varscreen.BExVarScreen(lVariables)
        End If

        Console.WriteLine("Result: " & lScreen.ShowDialog().ToString())
        For Each lVariable As com.sap.bi.et.analyzer.api.variables.BExVariable In lVariables
            Console.WriteLine(lVariable.Name & ": " & lVariable.GetValueAsText(com.sap.bi.et.selector.api.SELTPresentation.seltpresText))
        Next
    End Sub

    Private Function ReadQueryTable(ByVal iFile As String) As DataTable
        Dim lLines() As String = File.ReadAllLines(iFile)
        Dim lTable As New DataTable("QueryVariables")
        For Each lColumn As String In lLines(0).Split(ControlChars.Tab)
            lTable.Columns.Add(lColumn)
        Next
        For lIndex As Integer = 1 To lLines.Length - 1
            If lLines(lIndex) <> "" Then lTable.Rows.Add(lLines(lIndex).Split(ControlChars.Tab))
        Next
        Return lTable
    End Function

End Module
