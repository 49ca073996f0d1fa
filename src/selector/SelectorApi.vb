Namespace Global.com.sap.bi.et.selector.api

    ''' <summary>
    ''' How values are shown. Both naming families of the files name the same modes.
    ''' </summary>
    Public Enum SELTPresentation
        ''' <summary>
        ''' seltpresDefault is 0, the value of an unset DisplayFormat; the dialog counts it as
        ''' neither a two-column mode nor key-first, so it shows a single Description column and
        ''' hands the mode on to FormatPart.
        ''' </summary>
        seltpresDefault = 0
        seltpresText = 1
        seltpresKey = 2
        seltpresKeyText = 3
        seltpresTextKey = 4
        ''' <summary>
        ''' The aliases carry the same numbers as the seltpres members, so comparisons match under
        ''' either name, while ToString on such a value may give either name.
        ''' </summary>
        TEXT = seltpresText
        ID = seltpresKey
        ID_AND_DESC = seltpresKeyText
        DESC_AND_ID = seltpresTextKey
    End Enum

    Public Enum SELTCaller
        SELTCALLER_GUI
    End Enum

    Public Enum SELTSelectorType
        seltypMIXED
        seltypHIERARCHY
    End Enum

    ''' <summary>NONE: not allowed; EQ: exactly one; MANY: any number.</summary>
    Public Enum SELTMultiplicity
        ''' <summary>
        ''' NONE is 0, so any multiplicity field without an initializer (HierMultiplicity) starts as
        ''' not allowed; the dialog drops its check boxes when ValueMultiplicity is NONE and hides
        ''' the from/to boxes when RangeMultiplicity is NONE.
        ''' </summary>
        seltmultNONE
        ''' <summary>
        ''' With ValueMultiplicity EQ the dialog unchecks the other items when one is checked; with
        ''' RangeMultiplicity EQ, ApplyChoice replaces the kept BT values with the new range.
        ''' </summary>
        seltmultEQ
        seltmultMANY
    End Enum

    ''' <summary>HIGH marks a value part as present, LOW as absent.</summary>
    Public Enum SELTLowHighFlag
        ''' <summary>
        ''' LOW is 0, so a new SelSelectedValue starts with LowFlag, HighFlag and HierNameFlag all
        ''' LOW until they are set.
        ''' </summary>
        seltlowhighLOW
        seltlowhighHIGH
    End Enum

    Public Interface ISelFullSelectedValue
        Property ValueSign() As String
        Property ValueOperator() As String
        Property ValueLowInt() As String
        Property ValueHighInt() As String
        Property ValueLowExt() As String
        Property ValueHighExt() As String
        Property ValueLowIntNC() As String
        Property ValueHighIntNC() As String
        Property ValueLowExtNC() As String
        Property ValueHighExtNC() As String
        Property ValueLowText() As String
        Property ValueHighText() As String
        Property LowFlag() As SELTLowHighFlag
        Property HighFlag() As SELTLowHighFlag
        Property InfoObjectName() As String
        Property HierName() As String
        Property HierNameFlag() As SELTLowHighFlag
        Property NodeIObjName() As String
    End Interface

    ''' <summary>One selected value: sign I (include) or E (exclude), operator EQ, BT, CP...</summary>
    Public Class SelSelectedValue
        Implements ISelFullSelectedValue

        ' The NC forms give the plain forms until they are set themselves.
        Private pValueLowIntNC, pValueHighIntNC, pValueLowExtNC, pValueHighExtNC As String

        ''' <summary>
        ''' The defaults make a new value an included single value (I, EQ); the dialog checks
        ''' exactly such values and keeps every other sign or operator (BT, CP, E) as it stands.
        ''' </summary>
        Public Property ValueSign As String = "I" Implements ISelFullSelectedValue.ValueSign
        Public Property ValueOperator As String = "EQ" Implements ISelFullSelectedValue.ValueOperator
        Public Property ValueLowInt As String = "" Implements ISelFullSelectedValue.ValueLowInt
        Public Property ValueHighInt As String = "" Implements ISelFullSelectedValue.ValueHighInt
        Public Property ValueLowExt As String = "" Implements ISelFullSelectedValue.ValueLowExt
        Public Property ValueHighExt As String = "" Implements ISelFullSelectedValue.ValueHighExt
        Public Property ValueLowIntNC As String Implements ISelFullSelectedValue.ValueLowIntNC
            Get
                ' If(a, b) falls back only while the field is Nothing: setting Nothing again
                ' restores the plain form, and any other value, even an empty one, replaces it.
                Return If(pValueLowIntNC, ValueLowInt)
            End Get
            Set(ByVal value As String)
                pValueLowIntNC = value
            End Set
        End Property
        Public Property ValueHighIntNC As String Implements ISelFullSelectedValue.ValueHighIntNC
            Get
                Return If(pValueHighIntNC, ValueHighInt)
            End Get
            Set(ByVal value As String)
                pValueHighIntNC = value
            End Set
        End Property
        Public Property ValueLowExtNC As String Implements ISelFullSelectedValue.ValueLowExtNC
            Get
                Return If(pValueLowExtNC, ValueLowExt)
            End Get
            Set(ByVal value As String)
                pValueLowExtNC = value
            End Set
        End Property
        Public Property ValueHighExtNC As String Implements ISelFullSelectedValue.ValueHighExtNC
            Get
                Return If(pValueHighExtNC, ValueHighExt)
            End Get
            Set(ByVal value As String)
                pValueHighExtNC = value
            End Set
        End Property
        Public Property ValueLowText As String = "" Implements ISelFullSelectedValue.ValueLowText
        Public Property ValueHighText As String = "" Implements ISelFullSelectedValue.ValueHighText
        Public Property LowFlag As SELTLowHighFlag Implements ISelFullSelectedValue.LowFlag
        Public Property HighFlag As SELTLowHighFlag Implements ISelFullSelectedValue.HighFlag
        ''' <summary>
        ''' InfoObjectName and HierName have no initializer and start as Nothing, unlike the "" of
        ''' the other string properties.
        ''' </summary>
        Public Property InfoObjectName As String Implements ISelFullSelectedValue.InfoObjectName
        Public Property HierName As String Implements ISelFullSelectedValue.HierName
        Public Property HierNameFlag As SELTLowHighFlag Implements ISelFullSelectedValue.HierNameFlag
        Public Property NodeIObjName As String = "" Implements ISelFullSelectedValue.NodeIObjName
    End Class

    Public Interface ISelFullSelectedValues
        Inherits IEnumerable
        ReadOnly Property Count() As Integer
        Default ReadOnly Property Item(ByVal iIndex As Integer) As ISelFullSelectedValue
        Sub Add(ByVal iValue As ISelFullSelectedValue)
        Sub Clear()
        Function CreateSelectedValue() As ISelFullSelectedValue
    End Interface

    ''' <summary>An ordered list of selected values; CreateSelectedValue makes one without adding it.</summary>
    Public Class SelSelectedValues
        Implements ISelFullSelectedValues

        ''' <summary>
        ''' The list object is created once and never replaced; Clear empties it in place.
        ''' </summary>
        Private ReadOnly pValues As New List(Of ISelFullSelectedValue)

        ''' <summary>iName, the info object's, does not change the list.</summary>
        Public Sub New(ByVal iName As String)
        End Sub

        Public ReadOnly Property Count() As Integer Implements ISelFullSelectedValues.Count
            Get
                Return pValues.Count
            End Get
        End Property

        ''' <summary>
        ''' The index goes straight to the list, so one outside 0 to Count - 1 throws
        ''' ArgumentOutOfRangeException.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal iIndex As Integer) As ISelFullSelectedValue Implements ISelFullSelectedValues.Item
            Get
                Return pValues(iIndex)
            End Get
        End Property

        ''' <summary>
        ''' No duplicate check: order of Add is order of enumeration, which ApplyChoice relies on
        ''' (checked single values, then kept values, then the new range).
        ''' </summary>
        Public Sub Add(ByVal iValue As ISelFullSelectedValue) Implements ISelFullSelectedValues.Add
            pValues.Add(iValue)
        End Sub

        Public Sub Clear() Implements ISelFullSelectedValues.Clear
            pValues.Clear()
        End Sub

        ''' <summary>
        ''' The new value has the SelSelectedValue defaults and is not in the list until Add is
        ''' called with it.
        ''' </summary>
        Public Function CreateSelectedValue() As ISelFullSelectedValue Implements ISelFullSelectedValues.CreateSelectedValue
            Return New SelSelectedValue()
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            ' The list's own enumerator throws if the list changes during a For Each, which is why
            ' ApplyChoice fills a new SelSelectedValues rather than changing the one it reads.
            Return pValues.GetEnumerator()
        End Function
    End Class

    ''' <summary>What may be selected, and how.</summary>
    Public Class SelSelectionObject
        ''' <summary>
        ''' With both multiplicities MANY by default, the dialog shows check boxes with no limit and
        ''' offers range entry unless a caller narrows them.
        ''' </summary>
        Public ValueMultiplicity As SELTMultiplicity = SELTMultiplicity.seltmultMANY
        Public HierMultiplicity As SELTMultiplicity
        Public RangeMultiplicity As SELTMultiplicity = SELTMultiplicity.seltmultMANY
        Public AllowExcludeOption As Boolean
        Public UseConcatenatedValue As Boolean
        Public AllowFavourites As Boolean
        Public AllowHistory As Boolean
        Public AllowRestrictions As Boolean
        Public AllowSettings As Boolean
        Public AllowValueHelp As Boolean = True
        ''' <summary>
        ''' OfferedValues takes the first server variable whose HANDLE and IOBJ equal SessionHandle
        ''' and InfoObjectName, when the context has no value help of its own.
        ''' </summary>
        Public SessionHandle As String = ""
        Public MetaDataLoaded As Boolean
        Public MaxRows As Integer
        Public InfoObjectName As String = ""
    End Class

    ''' <summary>Marks a context whose values are hierarchies rather than members.</summary>
    Public Class SelHierMetaData
    End Class

    ''' <summary>One value offered by value help: a member, a hierarchy node or a hierarchy.</summary>
    Public Class SelVHMember
        ''' <summary>
        ''' TextOf compares keys exactly, while FindMember compares key, then text, ignoring case.
        ''' </summary>
        Public ReadOnly Key As String
        Public ReadOnly Text As String
        Public Sub New(ByVal iKey As String, ByVal iText As String)
            Key = iKey
            Text = iText
        End Sub
    End Class

    ''' <summary>What value help offers for one variable, in the order given.</summary>
    Public Class SelVHParameters
        ''' <summary>
        ''' ReadOnly fixes only the reference; OfferedValues hands this same list to the dialog,
        ''' which caches it, so changes to its members show there.
        ''' </summary>
        Public ReadOnly Members As New List(Of SelVHMember)
    End Class

    Public Class SelContext
        ''' <summary>
        ''' Each context gets its own SelSelectionObject with the defaults above.
        ''' </summary>
        Public SelectionObject As New SelSelectionObject
        Public SelectorType As SELTSelectorType
        ''' <summary>
        ''' When this holds a SelHierMetaData, OfferedValues looks only for hierarchy variables
        ''' (VARTYPE VAR_e_r_type_hierarchy); any other object or Nothing selects non-hierarchy
        ''' ones.
        ''' </summary>
        Public ValueSource As Object
        Public DisplayFormat As SELTPresentation
        Public AllowExternalInput As Boolean
        Public AllowContainsPattern As Boolean
        ''' <summary>
        ''' Setting SelectorContext on the dialog takes these as its starting selections only while
        ''' the dialog holds none; after OK the dialog's Selections is a new list and this field is
        ''' left as it was.
        ''' </summary>
        Public Selections As ISelFullSelectedValues
        ''' <summary>The values offered; Nothing when value help has not been asked yet.</summary>
        Public ValueHelp As SelVHParameters
    End Class

End Namespace
