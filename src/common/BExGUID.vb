Namespace Global.com.sap.bi.et.common

    Public NotInheritable Class BExGUID

        ''' <summary>A new unique key of 25 upper-case hex digits, the last 25 of a new GUID.</summary>
        Public Shared Function GetGuid25() As String
            Return Guid.NewGuid().ToString("N").ToUpperInvariant().Substring(7)
        End Function

    End Class

End Namespace
