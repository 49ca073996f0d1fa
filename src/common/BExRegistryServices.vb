Namespace Global.com.sap.bi.et.common

    Public NotInheritable Class BExRegistryServices

        ''' <summary>
        ''' The user's setting iKey of section iSection (HKEY_CURRENT_USER\Software\VariableScreen\iSection),
        ''' or iDefault when it is not set.
        ''' </summary>
        Public Shared Function RegistryGet(ByVal iSection As String, ByVal iKey As String, ByVal iDefault As String) As String
            ' GetValue gives Nothing when the section is missing, iDefault when only the key is.
            Return CStr(If(Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\VariableScreen\" & iSection, iKey, iDefault), iDefault))
        End Function

    End Class

End Namespace
