Namespace Global.com.sap.bi.et.analyzer.api.variables

    ''' <summary>
    ''' The values of one variable, the live list the forms change in place. A new list becomes its
    ''' variable's values at once; setBExValues puts an earlier list back, its IsDirty included.
    ''' </summary>
    Public Class BExValues
        Implements IEnumerable

        ''' <summary>
        ''' One value: sign I (include) or E (exclude), operator EQ, BT, CP...; the key in internal
        ''' (Int) and external (Ext) format, and its text.
        ''' </summary>
        Public Class VariableValue
            Public VarID As String
            Public VarHandle As String
            Public LowInt As String = ""
            Public HighInt As String = ""
            Public VarLowExt As String = ""
            Public VarHighExt As String = ""
            Public VarLowText As String = ""
            Public VarHighText As String = ""
            Public Sign As String = "I"
            Public [Operator] As String = "EQ"

            ''' <summary>The empty value the screen keeps for a variable without a selection.</summary>
            Friend Function IsEmpty() As Boolean
                Return Sign = "I" AndAlso [Operator] = "EQ" AndAlso LowInt = "" AndAlso VarLowExt = ""
            End Function

            ''' <summary>The low key: the internal one, else the external one.</summary>
            Friend Function LowKey() As String
                Return If(LowInt <> "", LowInt, VarLowExt)
            End Function

            Friend Function HighKey() As String
                Return If(HighInt <> "", HighInt, VarHighExt)
            End Function
        End Class

        Private ReadOnly pVariable As BExVariable
        Private ReadOnly pValues As New List(Of BExValue)
        ''' <summary>Changed since the values were last checked.</summary>
        Friend IsDirty As Boolean

        ''' <summary>An empty list that becomes iVariable's values.</summary>
        Public Sub New(ByVal iVariable As BExVariable)
            pVariable = iVariable
            iVariable.setBExValues(Me)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return pValues.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal iIndex As Integer) As BExValue
            Get
                Return pValues(iIndex)
            End Get
        End Property

        Public Sub RemoveAll()
            pValues.Clear()
            IsDirty = True
        End Sub

        ''' <summary>A member-set variable's value becomes a BExMemberSetValue, its key the LowInt.</summary>
        Public Sub AddValue(ByVal iValue As VariableValue)
            If TypeOf pVariable Is BExMemberSetVariable Then
                pValues.Add(New BExMemberSetValue(iValue))
            Else
                pValues.Add(New BExValue(iValue))
            End If
            IsDirty = True
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return pValues.GetEnumerator()
        End Function

    End Class

    Public Class BExValue
        Private ReadOnly pValue As BExValues.VariableValue

        Friend Sub New(ByVal iValue As BExValues.VariableValue)
            pValue = iValue
        End Sub

        Public Function GetValue() As BExValues.VariableValue
            Return pValue
        End Function
    End Class

    ''' <summary>The value of a member-set variable: the member set's key.</summary>
    Public Class BExMemberSetValue
        Inherits BExValue

        Friend Sub New(ByVal iValue As BExValues.VariableValue)
            MyBase.New(iValue)
        End Sub

        Public ReadOnly Property Key As String
            Get
                Return GetValue.LowKey()
            End Get
        End Property
    End Class

End Namespace
