Namespace Global.com.sap.bi.et.common.BExControls

    ''' <summary>The variable screen's toolbar.</summary>
    Public Class BExXPToolbar
        Inherits Syncfusion.Windows.Forms.Tools.XPMenus.XPToolBar

        ''' <summary>Gives the focus back to the toolbar, e.g. after its items changed.</summary>
        Public Sub ReselectControl()
            Me.Focus()
        End Sub

    End Class

End Namespace
