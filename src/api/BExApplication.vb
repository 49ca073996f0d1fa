Namespace Global.com.sap.bi.et.analyzer.api

    Public Class BExApplication

        ''' <summary>Raised when the connection to the server is gone.</summary>
        Public Class BExConnectionLostException
            Inherits Exception
            Public Sub New()
                MyBase.New("The connection to the server is lost.")
            End Sub
        End Class

    End Class

End Namespace
