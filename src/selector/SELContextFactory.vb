Namespace Global.com.sap.bi.et.selector.api

    ''' <summary>Makes the contexts selectors and their dialog open on.</summary>
    Public NotInheritable Class SELContextFactory

        ''' <summary>
        ''' A new context for the info object with the defaults of SelContext and SelSelectionObject
        ''' and no selections. iCaller and iDescription do not change the context.
        ''' </summary>
        Public Shared Function GetDefaultContext(ByVal iCaller As SELTCaller, ByVal iInfoObjectName As String, ByVal iDescription As String) As SelContext
            Dim lContext As New SelContext
            lContext.SelectionObject.InfoObjectName = iInfoObjectName
            lContext.Selections = New SelSelectedValues(iInfoObjectName)
            Return lContext
        End Function

        ''' <summary>
        ''' The context value help opens on: the same selection object (not a copy) and the values
        ''' offered in iValueHelp. The active hierarchy's fields do not change the context.
        ''' </summary>
        Public Shared Function GetDefaultContext(ByVal iSelectionObject As SelSelectionObject, ByVal iValueHelp As SelVHParameters, _
                ByVal iHierarchyName As String, ByVal iHierarchyVersion As String, ByVal iHierarchyDate As Date, _
                ByVal iHierarchyNode As String, ByVal iHierarchySID As String) As SelContext
            Dim lContext As New SelContext
            lContext.SelectionObject = iSelectionObject
            lContext.Selections = New SelSelectedValues(iSelectionObject.InfoObjectName)
            lContext.ValueHelp = iValueHelp
            Return lContext
        End Function

    End Class

End Namespace
