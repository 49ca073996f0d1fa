''' <summary>
''' Shows a dialog in which the user enters values for the variables of a variable container,
''' grouped by data provider, and hands them back to the container for checking, submitting,
''' personalising or storing as variants. The constructor sorts the variables by rank and creates
''' one input control per variable, once. BuildScreen then lays out group boxes, name labels and
''' value labels around those controls each time the visible set changes. The check, save,
''' personalise and submit actions copy control values into the container, validate them, call the
''' container operation and show messages. They then refill the rank list and write values and texts
''' back to the controls. The presentation mode field controls how keys and texts appear in labels,
''' group titles, selectors and the variant list, and unhandled exceptions end the dialog with Abort
''' and the exception in Tag.
''' </summary>
<CLSCompliant(False)> _
Public Class BExVarScreen
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Starting panel width. BuildScreen replaces it with a width derived from the form's current
    ''' width, so this value only matters before the first layout.
    ''' </summary>
    Private Const cInitiallyUsablePanelWidth As Integer = 636 ' decreased from 744

    'Dim screen layout
    Private Const cYSpaceBetweenVariables As Integer = 4

    Private Const cYSpaceGroupToGroup As Integer = 12
    Private Const cYSpaceGroupToPanel As Integer = 2
    Private Const cYSpaceGroupToVar As Integer = 20
    Private Const cXSpacePanelToGroup As Integer = 4 'neu
    Private Const cXSpaceGroupToVar As Integer = 8
    Private Const cXSpacePanelToVar As Integer = 12 'eigentlich einzurücken, da neue gruppe; nehmen wir nicht
    ''' <summary>
    ''' Fixed sizes of the name label, the value text label and the input control heights. The
    ''' selector and text box widths are not constants, because BuildScreen derives them from the
    ''' form width.
    ''' </summary>
    Private Const cVariableDescWidth As Integer = 199
    Private Const cVariableDescHeight As Integer = 21
    Private Const cVariableDDHeight As Integer = 21
    Private Const cVariableValTextWidth As Integer = 202
    Private Const cVariableValTextHeigth As Integer = 21
    Private Const cVariableTextBoxHeight As Integer = 21
    ''' <summary>
    ''' Horizontal gaps between the name label and the input control, and between the input control
    ''' and the value label. BuildScreen subtracts both when it derives the selector width.
    ''' </summary>
    Private Const cXSpaceDescToDd As Integer = 1
    Private Const cXSpaceDdToText As Integer = 10

    ''' <summary>
    ''' Property names bound as ValueMember and DisplayMember of the variant combo box. They must
    ''' match the Key and DisplayText properties of VariantInComboBox, or the combo box cannot
    ''' resolve them.
    ''' </summary>
    Private Const cVariantComboBoxKey As String = "Key"
    Private Const cVariantComboBoxDisplayText As String = "DisplayText"
    ''' <summary>
    ''' Bound as ValueMember and DisplayMember of member-set combo boxes, so the object values
    ''' returned by a member-set variable must expose properties of these names.
    ''' </summary>
    Private Const cMemberSetComboBoxKey As String = "Key"
    Private Const cMemberSetComboBoxDisplayText As String = "Presentation"

    'Dim data objects
    Private pVariables As com.sap.bi.et.analyzer.api.variables.BExVariables
    ''' <summary>
    ''' Iterating Values visits variables in rank order. Every layout and value loop in this form
    ''' walks this list, and it is refilled from the container after each server call.
    ''' </summary>
    Private pSortedVars As SortedList 'sorted by rank
    ''' <summary>
    ''' Controls whose captions depend on the presentation mode: each selector (added once at
    ''' construction) plus the group boxes and variable name labels that BuildScreen recreates.
    ''' updateKeyTextDisplay walks this list.
    ''' </summary>
    Private pListKeyTextControls As IList
    ''' <summary>
    ''' Filled once by buildUiElements with a TextBox, ComboBox or selector per VarKey. The controls
    ''' outlive rebuilds of the screen and are looked up by VarKey whenever values move between the
    ''' container and the UI.
    ''' </summary>
    Private pDictVarkeyToUi As IDictionary 'maps variablkeys to UI objects

    'Dim display properties
    Private pPresentationMode As com.sap.bi.et.selector.api.SELTPresentation
    ''' <summary>
    ''' Form height taken in the constructor before any layout. BuildScreen computes each new height
    ''' from this value, so repeated rebuilds do not add up.
    ''' </summary>
    Private pInitialWindowHeigth As Integer
    Private pUsablePanelWidth As Integer
    ''' <summary>
    ''' Widths of the selector control and of text boxes and member-set combo boxes, recomputed from
    ''' the form width in BuildScreen.
    ''' </summary>
    Private pVariableDDWidth As Integer
    Private pVariableTextBoxWidth As Integer

    ''' <summary>
    ''' Error dialog of the older message display path. It is kept so that an open one can be closed
    ''' before the next one is shown.
    ''' </summary>
    Private pCheckErrors As BExServerError
    ''' <summary>
    ''' Message popup of the newer display path. It is kept after display so that clicking the
    ''' message label can show it again.
    ''' </summary>
    Private pMessagePopup As com.sap.bi.et.analyzer.api.IBExMessagePopup

    ''' <summary>
    ''' Measuring surface for text widths: a Graphics obtained from a 1x1 bitmap, so MeasureString
    ''' works without relying on any visible control.
    ''' </summary>
    Private pGraphics As Graphics
    Private pDummyBitmap As Bitmap

    ''' <summary>
    ''' Data source of cmbVariant, so an index into this list equals the combo box's SelectedIndex.
    ''' btnProperties_Click and btnSaveVariant_Click rely on that when they read
    ''' pVariantsInComboBox.Item(SelectedIndex).
    ''' </summary>
    Private pVariantsInComboBox As ArrayList 'contains Variant instances
    Private pSaveVariantDialog As BExSaveVariant
    ''' <summary>
    ''' Becomes True on the first Activated event while connected; after that, Activated no longer
    ''' shows messages.
    ''' </summary>
    Private pErrorsShownAfterShow As Boolean 'used to determine, whether construction failed or connection to the server not possible
    ''' <summary>
    ''' Raised around changes of cmbVariant made in code, so that handleVariantChanged ignores the
    ''' events they cause. It must be reset to False afterwards, or the user's choice of a variant
    ''' is ignored.
    ''' </summary>
    Private pJustSetSelectedForTechnicalReason As Boolean = False
    ''' <summary>
    ''' Compared with a variant's key in btnProperties_Click to preset the default flag of the save
    ''' dialog.
    ''' </summary>
    Private pCurrentDefaultVariant As String 'proposed variant from websetting 
    ''' <summary>
    ''' Optional table of preset values whose rows carry the columns VNAM, LOW, HIGH, IOBJNM, SIGN
    ''' and OPT. It is used only by the fallback in SetVarValueToSelector and the automatic check in
    ''' Load.
    ''' </summary>
    Private pQueryVariable As DataTable
    ''' <summary>
    ''' Load-phase state for the query table fallback. It is 0 after construction, 1 once the
    ''' fallback produced selections, and 2 after Load has run its automatic check, which ends the
    ''' fallback.
    ''' </summary>
    Private pProcessCounter As Integer
#Region " VariantInComboBox"
    ''' <summary>
    ''' Item of the variant combo box. It holds a variant's key and text plus the string shown for
    ''' the current presentation mode; sorting compares the texts.
    ''' </summary>
    Public Class VariantInComboBox
        Implements IComparable
        Private pVariantKey As String
        Private pVariantText As String
        Private pDisplayText As String

        ''' <summary>
        ''' The display text starts as the plain text until setPresentation is called, which
        ''' updateVariantKeyText does for every item.
        ''' </summary>
        Public Sub New(ByVal iKey As String, ByVal iText As String)
            pVariantKey = iKey
            pVariantText = iText
            pDisplayText = iText
        End Sub

        Public ReadOnly Property Key() As String
            Get
                Return pVariantKey
            End Get
        End Property

        Public ReadOnly Property Text() As String
            Get
                Return pVariantText
            End Get
        End Property

        Public ReadOnly Property DisplayText() As String
            Get
                Return pDisplayText
            End Get
        End Property

        ''' <summary>
        ''' Builds the shown string from key and text for the given mode. For example, key K1 and
        ''' text Sales give "[K1] Sales" in key-text mode and "Sales [K1]" in text-key mode, while
        ''' the default mode and any unknown mode show the text alone.
        ''' </summary>
        Public Sub setPresentation(ByVal iPresentationMode As Integer)
            Select Case iPresentationMode
                Case com.sap.bi.et.selector.api.SELTPresentation.seltpresKey
                    pDisplayText = pVariantKey
                Case com.sap.bi.et.selector.api.SELTPresentation.seltpresText
                    pDisplayText = pVariantText
                Case com.sap.bi.et.selector.api.SELTPresentation.seltpresKeyText
                    pDisplayText = "[" & pVariantKey & "] " & pVariantText
                Case com.sap.bi.et.selector.api.SELTPresentation.seltpresTextKey
                    pDisplayText = pVariantText & " [" & pVariantKey & "]"
                Case Else
                    pDisplayText = pVariantText
            End Select
        End Sub

        ''' <summary>
        ''' Orders items by Text only, using the culture-sensitive String.CompareTo; Nothing and
        ''' objects of other types count as smaller, because 1 is returned. The empty entry added by
        ''' LoadVariants has an empty text, which compares before any non-empty text, so sorting
        ''' keeps it first.
        ''' </summary>
        Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
            If obj Is Nothing Then
                Return 1
            End If
            If TypeOf obj Is VariantInComboBox Then
                Dim lObj As VariantInComboBox = CType(obj, VariantInComboBox)
                Return pVariantText.CompareTo(lObj.pVariantText)
            End If
            Return 1
        End Function
    End Class
#End Region

#Region "constructor and destructor"
    ''' <summary>
    ''' Designer constructor. It creates only the designer components and sets none of the variable
    ''' fields, which the layout code in this class expects the other constructors to fill.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Constructor requires a container with variables. The container object contains all variables.
    ''' </summary>
    ''' <param name="iVariableContainer">invariantContainer is the main container for all variables. This 
    ''' container contains the variables, which will be displayed by this dialog.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal iVariableContainer As com.sap.bi.et.analyzer.api.variables.BExVariables)
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Both handlers end the dialog with DialogResult Abort and keep the exception in Tag, so
        ' the code that showed the dialog can rethrow it. They are registered for the whole
        ' application domain and UI thread, not just for this form.
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf ExHandlerAppDomainUnhandledException
        AddHandler System.Windows.Forms.Application.ThreadException, AddressOf ExHandlerGuiUnhandledException
        InitTexts()
        pVariables = iVariableContainer
        pSortedVars = New SortedList
        pDictVarkeyToUi = New Hashtable
        pListKeyTextControls = New ArrayList
        ' The initial display mode comes from the container; updateKeyTextDisplay writes later
        ' changes back.
        pPresentationMode = pVariables.PresentationMode
        ' Captured before BuildScreen resizes the form.
        pInitialWindowHeigth = Me.Height
        pUsablePanelWidth = cInitiallyUsablePanelWidth
        ' The variant properties button is visible only when global variants are switched on.
        btnProperties.Visible = com.sap.bi.et.analyzer.api.BExUtil.isActive700_ANA_02_GLOB_VARIANTS
        pErrorsShownAfterShow = False
        pCurrentDefaultVariant = ""
        ' Order matters: pSortedVars must be filled before buildUiElements, which iterates that
        ' list to create one input control per variable.
        fillSortedVarsFromContainer()
        buildUiElements()
        ' The measuring surface is first needed when Load lays out the labels, so creating it
        ' after the controls is enough.
        pDummyBitmap = New Bitmap(1, 1, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        pGraphics = Graphics.FromImage(pDummyBitmap)
    End Sub
    ''' <summary>
    ''' Same set-up as the container-only constructor. It then keeps a table of preset values and
    ''' resets pProcessCounter, which enables the fallback in SetVarValueToSelector and the
    ''' automatic check in Load.
    ''' </summary>
    Public Sub New(ByVal iVariableContainer As com.sap.bi.et.analyzer.api.variables.BExVariables, ByVal iQueryVariable As DataTable)
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf ExHandlerAppDomainUnhandledException
        AddHandler System.Windows.Forms.Application.ThreadException, AddressOf ExHandlerGuiUnhandledException
        InitTexts()
        pVariables = iVariableContainer
        pSortedVars = New SortedList
        pDictVarkeyToUi = New Hashtable
        pListKeyTextControls = New ArrayList
        pPresentationMode = pVariables.PresentationMode
        pInitialWindowHeigth = Me.Height
        pUsablePanelWidth = cInitiallyUsablePanelWidth
        btnProperties.Visible = com.sap.bi.et.analyzer.api.BExUtil.isActive700_ANA_02_GLOB_VARIANTS
        pErrorsShownAfterShow = False
        pCurrentDefaultVariant = ""
        fillSortedVarsFromContainer()
        buildUiElements()
        pDummyBitmap = New Bitmap(1, 1, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        pGraphics = Graphics.FromImage(pDummyBitmap)
        pQueryVariable = iQueryVariable
        pProcessCounter = 0
    End Sub

#End Region

#Region "privat properties"
    ''' <summary>
    ''' Variants can be saved only if the application allows variants at all and the parent is not
    ''' precalculation with more than one data provider. For example, precalculation with two data
    ''' providers gives False, and with one gives True.
    ''' </summary>
    Friend ReadOnly Property isSaveOfVariantPossible() As Boolean
        Get
            Dim lResult As Boolean
            If Not pVariables.Application.areVariantsPossible Then
                lResult = False
            ElseIf pVariables.Application.Properties.ParentMode = com.sap.bi.et.analyzer.api.BExApplicationProperties.BExParentMode.precalculation AndAlso pVariables.Application.DataProviders.Count > 1 Then
                lResult = False
            Else
                lResult = True
            End If
            Return lResult
        End Get
    End Property

    Friend ReadOnly Property Variables() As com.sap.bi.et.analyzer.api.variables.BExVariables
        Get
            Return pVariables
        End Get
    End Property

    ''' <summary>
    ''' Key of the default variant, empty when there is none. Load fills it from the container when
    ''' global variants are on.
    ''' </summary>
    Friend Property CurrentDefaultVariant() As String
        Get
            Return pCurrentDefaultVariant
        End Get
        Set(ByVal Value As String)
            pCurrentDefaultVariant = Value
        End Set
    End Property

    ''' <summary>
    ''' Exposes the rank-ordered list itself rather than a new one. fillSortedVarsFromContainer
    ''' clears and refills this same object, so callers see later refills.
    ''' </summary>
    Public ReadOnly Property SortedVariablesList() As SortedList
        Get
            Return pSortedVars
        End Get
    End Property

#End Region

#Region "Public Shared Functions"

    ''' <summary>
    ''' Creates a selector context for a variable and tunes what may be selected, by type and
    ''' parameter selection. Fixed-value variables get a single value, one range, many values and
    ''' ranges with exclusion and contains patterns, or many single values. Hierarchy-node variables
    ''' get node multiplicity one or many and never ranges. Hierarchy variables pick one hierarchy
    ''' from hierarchy metadata, with favourites, history, restrictions and settings off. Other
    ''' types keep the factory defaults apart from external input and the session handle.
    ''' </summary>
    Public Shared Function GetSelectorContext(ByVal iVariable As com.sap.bi.et.analyzer.api.variables.BExVariable) As com.sap.bi.et.selector.api.SelContext
        Dim lObjectName As String = ""
        Dim lReturnContext As com.sap.bi.et.selector.api.SelContext = com.sap.bi.et.selector.api.SELContextFactory.GetDefaultContext( _
                                                    com.sap.bi.et.selector.api.SELTCaller.SELTCALLER_GUI, _
                                                    iVariable.ObjectName, lObjectName)
        lReturnContext.AllowExternalInput = True
        If iVariable.VarType = com.sap.bi.et.analyzer.api.variables.BExVariable.VariableType.VAR_e_r_type_fix_values Then
            If iVariable.ParameterSelection = com.sap.bi.et.analyzer.api.variables.BExVariable.VariableParameterSelection.VAR_parameter_selection_single_value_selection Then
                'single selection
                lReturnContext.SelectorType = com.sap.bi.et.selector.api.SELTSelectorType.seltypHIERARCHY
                lReturnContext.SelectionObject.ValueMultiplicity = com.sap.bi.et.selector.api.SELTMultiplicity.seltmultEQ
                lReturnContext.SelectionObject.HierMultiplicity = com.sap.bi.et.selector.api.SELTMultiplicity.seltmultNONE
                lReturnContext.SelectionObject.RangeMultiplicity = com.sap.bi.et.selector.api.SELTMultiplicity.seltmultNONE
            ElseIf iVariable.ParameterSelection = com.sap.bi.et.analyzer.api.variables.BExVariable.VariableParameterSelection.VAR_parameter_selection_range_value_selection Then
                lReturnContext.SelectorType = com.sap.bi.et.selector.api.SELTSelectorType.seltypMIXED
                lReturnContext.SelectionObject.ValueMultiplicity = com.sap.bi.et.selector.api.SELTMultiplicity.seltmultNONE
                lReturnContext.SelectionObject.HierMultiplicity = com.sap.bi.et.selector.api.SELTMultiplicity.seltmultNONE
                lReturnContext.SelectionObject.RangeMultiplicity = com.sap.bi.et.selector.api.SELTMultiplicity.seltmultEQ
            ElseIf iVariable.ParameterSelection = com.sap.bi.et.analyzer.api.variables.BExVariable.VariableParameterSelection.VAR_parameter_selection_multiple_value_selection Then
                lReturnContext.SelectorType = com.sap.bi.et.selector.api.SELTSelectorType.seltypMIXED
                lReturnContext.SelectionObject.ValueMultiplicity = com.sap.bi.et.selector.api.SELTMultiplicity.seltmultMANY
                lReturnContext.SelectionObject.HierMultiplicity = com.sap.bi.et.selector.api.SELTMultiplicity.seltmultNONE
                lReturnContext.SelectionObject.RangeMultiplicity = com.sap.bi.et.selector.api.SELTMultiplicity.seltmultMANY
                ' Only free multiple selection allows excluding values and contains patterns;
                ' multiple single selection sets exclusion off explicitly.
                lReturnContext.SelectionObject.AllowExcludeOption = True
                lReturnContext.AllowContainsPattern = True
            ElseIf iVariable.ParameterSelection = com.sap.bi.et.analyzer.api.variables.BExVariable.VariableParameterSelection.VAR_parameter_selection_multiple_single_value_selection Then
                lReturnContext.SelectorType = com.sap.bi.et.selector.api.SELTSelectorType.seltypMIXED
                lReturnContext.SelectionObject.ValueMultiplicity = com.sap.bi.et.selector.api.SELTMultiplicity.seltmultMANY
                lReturnContext.SelectionObject.HierMultiplicity = com.sap.bi.et.selector.api.SELTMultiplicity.seltmultNONE
                lReturnContext.SelectionObject.RangeMultiplicity = com.sap.bi.et.selector.api.SELTMultiplicity.seltmultNONE
                lReturnContext.SelectionObject.AllowExcludeOption = False
            Else
                lReturnContext.SelectorType = com.sap.bi.et.selector.api.SELTSelectorType.seltypMIXED
                lReturnContext.SelectionObject.ValueMultiplicity = com.sap.bi.et.selector.api.SELTMultiplicity.seltmultMANY
                lReturnContext.SelectionObject.HierMultiplicity = com.sap.bi.et.selector.api.SELTMultiplicity.seltmultNONE
                lReturnContext.SelectionObject.RangeMultiplicity = com.sap.bi.et.selector.api.SELTMultiplicity.seltmultNONE
            End If

        ElseIf iVariable.VarType = com.sap.bi.et.analyzer.api.variables.BExVariable.VariableType.VAR_e_r_type_hierarchy_node Then
            ' Only the multiple-single and single cases are set here. For other parameter
            ' selections of a node variable, the factory's selector type and multiplicities stay,
            ' except that ranges are switched off below.
            If iVariable.ParameterSelection = com.sap.bi.et.analyzer.api.variables.BExVariable.VariableParameterSelection.VAR_parameter_selection_multiple_single_value_selection Then
                lReturnContext.SelectionObject.HierMultiplicity = com.sap.bi.et.selector.api.SELTMultiplicity.seltmultMANY
                lReturnContext.SelectionObject.ValueMultiplicity = com.sap.bi.et.selector.api.SELTMultiplicity.seltmultMANY
                lReturnContext.SelectorType = com.sap.bi.et.selector.api.SELTSelectorType.seltypMIXED
                lReturnContext.SelectionObject.AllowExcludeOption = False
                lReturnContext.SelectionObject.UseConcatenatedValue = True
            ElseIf iVariable.ParameterSelection = com.sap.bi.et.analyzer.api.variables.BExVariable.VariableParameterSelection.VAR_parameter_selection_single_value_selection Then
                lReturnContext.SelectionObject.HierMultiplicity = com.sap.bi.et.selector.api.SELTMultiplicity.seltmultEQ
                lReturnContext.SelectionObject.ValueMultiplicity = com.sap.bi.et.selector.api.SELTMultiplicity.seltmultEQ
            End If
            lReturnContext.AllowExternalInput = True
            lReturnContext.SelectionObject.RangeMultiplicity = com.sap.bi.et.selector.api.SELTMultiplicity.seltmultNONE
        ElseIf iVariable.VarType = com.sap.bi.et.analyzer.api.variables.BExVariable.VariableType.VAR_e_r_type_hierarchy Then
            lReturnContext.SelectorType = com.sap.bi.et.selector.api.SELTSelectorType.seltypHIERARCHY
            lReturnContext.ValueSource = New com.sap.bi.et.selector.api.SelHierMetaData
            lReturnContext.SelectionObject.ValueMultiplicity = com.sap.bi.et.selector.api.SELTMultiplicity.seltmultEQ
            lReturnContext.SelectionObject.HierMultiplicity = com.sap.bi.et.selector.api.SELTMultiplicity.seltmultNONE
            lReturnContext.SelectionObject.RangeMultiplicity = com.sap.bi.et.selector.api.SELTMultiplicity.seltmultNONE
            lReturnContext.SelectionObject.AllowFavourites = False
            lReturnContext.SelectionObject.AllowHistory = False
            lReturnContext.SelectionObject.AllowRestrictions = False
            lReturnContext.SelectionObject.AllowSettings = False
        End If
        ' Ties the selection to the variable's Handle, the same property BuildScreen uses to group
        ' variables by data provider.
        lReturnContext.SelectionObject.SessionHandle = iVariable.Handle
        Return lReturnContext
    End Function

    ''' <summary>
    ''' Replaces all values of the variable with the selector's selections, one VariableValue per
    ''' selection, copying low and high in internal, external and text form plus operator and sign.
    ''' With no selections it stores a single EQ/I entry with empty low and high values rather than
    ''' nothing. GetSelectorSelectionFromVariable skips exactly that entry when reading back, so an
    ''' empty selector comes back empty.
    ''' </summary>
    Public Shared Sub setUiSelectorValueToVariable(ByRef iVariable As com.sap.bi.et.analyzer.api.variables.BExVariable, _
            ByRef iSelections As com.sap.bi.et.selector.api.ISelFullSelectedValues)
        iVariable.VariableValues.RemoveAll()
        If iSelections IsNot Nothing AndAlso iSelections.Count > 0 Then
            For Each lSelection As com.sap.bi.et.selector.api.ISelFullSelectedValue In iSelections
                Dim lValue As New com.sap.bi.et.analyzer.api.variables.BExValues.VariableValue()
                lValue.LowInt = lSelection.ValueLowIntNC
                If iVariable.VarType = com.sap.bi.et.analyzer.api.variables.BExVariable.VariableType.VAR_e_r_type_hierarchy_node Then
                    lValue.VarLowExt = lSelection.ValueLowExt 'for Bug 36260: reset to blank when node has been changed to manual input
                Else
                    lValue.VarLowExt = lSelection.ValueLowExtNC
                End If
                lValue.VarLowText = lSelection.ValueLowText
                lValue.HighInt = lSelection.ValueHighIntNC
                lValue.VarHighExt = lSelection.ValueHighExtNC
                lValue.VarHighText = lSelection.ValueHighText
                lValue.Operator = lSelection.ValueOperator
                lValue.Sign = lSelection.ValueSign
                lValue.VarID = iVariable.Name
                lValue.VarHandle = iVariable.Handle
                ' For node variables, HighInt is overwritten with the node's info-object name
                ' after the high value was copied. GetSelectorSelectionFromVariable reads HighInt
                ' back into NodeIObjName, so both methods must keep this use of HighInt.
                If iVariable.VarType = com.sap.bi.et.analyzer.api.variables.BExVariable.VariableType.VAR_e_r_type_hierarchy_node Then
                    lValue.HighInt = lSelection.NodeIObjName
                End If
                iVariable.VariableValues.AddValue(lValue)
            Next lSelection
        Else
            'save as complete parameter
            Dim lValue As New com.sap.bi.et.analyzer.api.variables.BExValues.VariableValue()
            lValue.HighInt = ""
            lValue.LowInt = ""
            lValue.Operator = "EQ"
            lValue.VarHighExt = ""
            lValue.VarLowExt = ""
            lValue.Sign = "I"
            lValue.VarID = iVariable.Name
            lValue.VarHandle = iVariable.Handle
            iVariable.VariableValues.AddValue(lValue)
        End If

    End Sub

    ''' <summary>
    ''' This function fills the Iselections with values from the variable values.
    ''' </summary>
    ''' <param name="iVariable"></param>
    ''' <param name="iSelections"></param>
    ''' <remarks></remarks>
    Public Shared Sub GetSelectorSelectionFromVariable(ByVal iVariable As com.sap.bi.et.analyzer.api.variables.BExVariable, _
                    ByRef iSelections As com.sap.bi.et.selector.api.ISelFullSelectedValues, _
                    ByRef iVarContainer As com.sap.bi.et.analyzer.api.variables.BExVariables)
        Dim lF4Parameters As com.sap.bi.et.analyzer.api.variables.BExVariables.ActiveHierarchy = New com.sap.bi.et.analyzer.api.variables.BExVariables.ActiveHierarchy
        iSelections.Clear()
        'code for the hierarchy, 06.02.2008
        If iVariable.VarType = com.sap.bi.et.analyzer.api.variables.BExVariable.VariableType.VAR_e_r_type_hierarchy_node Then
            ' Only node variables need the active hierarchy; for other types lF4Parameters stays a
            ' fresh object and its name is not read.
            iVarContainer.GetF4Parameters(iVariable.VarKey, lF4Parameters, False)
        End If
        For Each lValue As com.sap.bi.et.analyzer.api.variables.BExValue In iVariable.VariableValues
            'take actual value not default value
            If Not lValue.GetValue.Operator.Equals("EQ") OrElse Not lValue.GetValue.Sign.Equals("I") OrElse Not lValue.GetValue.VarLowExt.Equals("") Then
                Dim lSelection As com.sap.bi.et.selector.api.ISelFullSelectedValue = iSelections.CreateSelectedValue()
                ' The low flag is set for every selection; the high flag is set only for operator
                ' BT, so single values carry one bound and BT ranges two.
                lSelection.LowFlag = com.sap.bi.et.selector.api.SELTLowHighFlag.seltlowhighHIGH
                lSelection.ValueHighInt = lValue.GetValue.HighInt
                lSelection.ValueLowInt = lValue.GetValue.LowInt
                lSelection.ValueHighIntNC = lValue.GetValue.HighInt
                lSelection.ValueLowIntNC = lValue.GetValue.LowInt
                lSelection.ValueLowText = lValue.GetValue.VarLowText
                lSelection.ValueHighText = lValue.GetValue.VarHighText

                lSelection.ValueHighExt = lValue.GetValue.VarHighExt
                lSelection.ValueLowExt = lValue.GetValue.VarLowExt
                lSelection.ValueHighExtNC = lValue.GetValue.VarHighExt
                lSelection.ValueLowExtNC = lValue.GetValue.VarLowExt

                If iVariable.VarType = com.sap.bi.et.analyzer.api.variables.BExVariable.VariableType.VAR_e_r_type_hierarchy_node Then
                    ' Mirrors the use of HighInt as the node info-object name in
                    ' setUiSelectorValueToVariable.
                    lSelection.NodeIObjName = lValue.GetValue.HighInt
                    lSelection.HierName = lF4Parameters.Name
                    lSelection.HierNameFlag = com.sap.bi.et.selector.api.SELTLowHighFlag.seltlowhighHIGH
                End If
                lSelection.InfoObjectName = iVariable.ObjectName
                lSelection.ValueSign = lValue.GetValue.Sign
                lSelection.ValueOperator = lValue.GetValue.Operator
                If lSelection.ValueOperator.Equals("BT") Then
                    lSelection.HighFlag = com.sap.bi.et.selector.api.SELTLowHighFlag.seltlowhighHIGH
                End If
                iSelections.Add(lSelection)
            End If
        Next
    End Sub

    ''' <summary>
    '''  This Function fills the ISelections with Values from the Querycontainer.
    ''' </summary>
    ''' <param name="iVariable"></param>
    ''' <param name="iSelections"></param>
    ''' <remarks></remarks>

    Public Shared Sub GetSelectorSelectionFromQueryVariable(ByVal iVariable As com.sap.bi.et.analyzer.api.variables.BExVariable, _
                    ByRef iSelections As com.sap.bi.et.selector.api.ISelFullSelectedValues, _
                    ByRef iVarContainer As com.sap.bi.et.analyzer.api.variables.BExVariables, _
                    ByVal iQueryVariable As DataTable)

        ' Fills the selections from the variable's own values whenever it has any, in the same way
        ' as GetSelectorSelectionFromVariable. The difference is that no active hierarchy is
        ' fetched, so node selections take the name of a fresh ActiveHierarchy object. Only a
        ' variable with no values at all takes rows from the query table.
        Dim lActiveHierarchy As com.sap.bi.et.analyzer.api.variables.BExVariables.ActiveHierarchy = New com.sap.bi.et.analyzer.api.variables.BExVariables.ActiveHierarchy
        iSelections.Clear()
        If iVariable.VariableValues.Count > 0 Then
            For Each lValue As com.sap.bi.et.analyzer.api.variables.BExValue In iVariable.VariableValues
                'take actual value not default value
                If Not lValue.GetValue.Operator.Equals("EQ") OrElse Not lValue.GetValue.Sign.Equals("I") OrElse Not lValue.GetValue.VarLowExt.Equals("") Then
                    Dim lSelection As com.sap.bi.et.selector.api.ISelFullSelectedValue = iSelections.CreateSelectedValue()
                    lSelection.LowFlag = com.sap.bi.et.selector.api.SELTLowHighFlag.seltlowhighHIGH
                    lSelection.ValueHighInt = lValue.GetValue.HighInt
                    lSelection.ValueLowInt = lValue.GetValue.LowInt
                    lSelection.ValueHighIntNC = lValue.GetValue.HighInt
                    lSelection.ValueLowIntNC = lValue.GetValue.LowInt
                    lSelection.ValueLowText = lValue.GetValue.VarLowText
                    lSelection.ValueHighText = lValue.GetValue.VarHighText
                    lSelection.ValueHighExt = lValue.GetValue.VarHighExt
                    lSelection.ValueLowExt = lValue.GetValue.VarLowExt
                    lSelection.ValueHighExtNC = lValue.GetValue.VarHighExt
                    lSelection.ValueLowExtNC = lValue.GetValue.VarLowExt
                    If iVariable.VarType = com.sap.bi.et.analyzer.api.variables.BExVariable.VariableType.VAR_e_r_type_hierarchy_node Then
                        lSelection.NodeIObjName = lValue.GetValue.HighInt
                        lSelection.HierName = lActiveHierarchy.Name
                        lSelection.HierNameFlag = com.sap.bi.et.selector.api.SELTLowHighFlag.seltlowhighHIGH
                    End If
                    lSelection.InfoObjectName = iVariable.ObjectName
                    lSelection.ValueSign = lValue.GetValue.Sign
                    lSelection.ValueOperator = lValue.GetValue.Operator
                    If lSelection.ValueOperator.Equals("BT") Then
                        lSelection.HighFlag = com.sap.bi.et.selector.api.SELTLowHighFlag.seltlowhighHIGH
                    End If
                    iSelections.Add(lSelection)
                End If
            Next
        Else
            For Each lRow As DataRow In iQueryVariable.Rows
                ' A row belongs to the variable when VNAM equals either its text or its name; Or
                ' evaluates both comparisons. Example: VNAM equal to the name, LOW "A", HIGH "",
                ' SIGN "I" and OPT "EQ" give one selection with low A and no high value. OPT "BT"
                ' with HIGH "Z" also sets the high value and the high flag.
                If CStr(lRow.Item("VNAM")) = iVariable.Text Or CStr(lRow.Item("VNAM")) = iVariable.Name Then
                    Dim lSelection As com.sap.bi.et.selector.api.ISelFullSelectedValue = iSelections.CreateSelectedValue()
                    lSelection.LowFlag = com.sap.bi.et.selector.api.SELTLowHighFlag.seltlowhighHIGH
                    ' An empty HIGH leaves the high fields at the selection's defaults instead of
                    ' storing an empty string.
                    If CStr(lRow.Item("HIGH")) <> "" Then
                        lSelection.ValueHighInt = CStr(lRow.Item("HIGH"))
                        lSelection.ValueHighExt = CStr(lRow.Item("HIGH"))
                    End If
                    ' Rows fill only the internal and external values, not the NC fields or texts,
                    ' and the info-object name comes from the row rather than from the variable.
                    lSelection.ValueLowInt = CStr(lRow.Item("LOW"))
                    lSelection.ValueLowExt = CStr(lRow.Item("LOW"))
                    lSelection.InfoObjectName = CStr(lRow.Item("IOBJNM"))
                    lSelection.ValueSign = CStr(lRow.Item("SIGN"))
                    lSelection.ValueOperator = CStr(lRow.Item("OPT"))
                    If lSelection.ValueOperator.Equals("BT") Then
                        lSelection.HighFlag = com.sap.bi.et.selector.api.SELTLowHighFlag.seltlowhighHIGH
                    End If
                    iSelections.Add(lSelection)
                End If
            Next
        End If
    End Sub

#End Region
#Region "Private Functions"


    ''' <summary>
    ''' The value-changing and variant actions begin here, with a wait cursor and an empty
    ''' application message list, so the following DisplayErrors shows only messages from this
    ''' action.
    ''' </summary>
    Private Sub actionStart()
        Me.Cursor = Cursors.WaitCursor
        pVariables.Application.Messages.ClearAll()
    End Sub

    ''' <summary>
    ''' Handlers call this on their exit paths to restore the arrow cursor; a return that skips it
    ''' leaves the wait cursor showing.
    ''' </summary>
    Private Sub actionEnd()
        Me.Cursor = Cursors.Arrow

    End Sub

    ''' <summary>
    ''' Rebinds a member-set combo box to the variable's object values, sorted for the given mode,
    ''' and keeps the selection by key. With iUseSelectedValue the key of the current selection is
    ''' read before rebinding; otherwise iKeyToUse is taken. The new index comes from
    ''' GetIndexForKey, since sorting can move the entry. If nothing was selected and the current
    ''' selection is used, no index is set.
    ''' </summary>
    Private Sub adaptMemberSetDropDown(ByRef iComboBox As ComboBox, _
            ByVal iPresentationMode As com.sap.bi.et.selector.api.SELTPresentation, _
            Optional ByVal iUseSelectedValue As Boolean = True, Optional ByVal iKeyToUse As String = "")
        Dim lKey As String = ""
        Dim lVarLabel As VariableAndLabel
        Dim lMemberSetBexVariable As com.sap.bi.et.analyzer.api.variables.BExMemberSetVariable
        Dim lCurrentSelectedIndex As Integer
        Dim lNewListIndex As Integer
        Dim lObjectValues As ArrayList = New ArrayList
        If iUseSelectedValue Then
            lCurrentSelectedIndex = iComboBox.SelectedIndex()
            If lCurrentSelectedIndex >= 0 Then
                lKey = CStr(iComboBox.SelectedValue)
            End If
        Else
            lCurrentSelectedIndex = 0
            lKey = iKeyToUse
        End If
        lVarLabel = CType(iComboBox.Tag, VariableAndLabel)
        lMemberSetBexVariable = CType(lVarLabel.nVariable, com.sap.bi.et.analyzer.api.variables.BExMemberSetVariable)
        lMemberSetBexVariable.SortObjectValues(iPresentationMode)
        lVarLabel.nIgnoreNextUiEvent = True 'Do NOT set DataSource immediately, since SelectedIndexChanged EventHandler may be triggered.
        lObjectValues.AddRange(lMemberSetBexVariable.GetObjectValues.Values)
        iComboBox.DataSource = lObjectValues
        iComboBox.ValueMember = cMemberSetComboBoxKey
        iComboBox.DisplayMember = cMemberSetComboBoxDisplayText
        If lCurrentSelectedIndex >= 0 Then
            lVarLabel.nIgnoreNextUiEvent = True
            lNewListIndex = lMemberSetBexVariable.GetIndexForKey(lKey)
            iComboBox.SelectedIndex = lNewListIndex
        End If
        ' Cleared only after both the DataSource and SelectedIndex assignments, so
        ' ehMemberSetSelectionChanged returns early for every event raised inside this method and
        ' reacts again to changes made by the user.
        lVarLabel.nIgnoreNextUiEvent = False
    End Sub

    ''' <summary>
    ''' Cuts the text roughly before the exact trimming. If the text measures wider than the label
    ''' plus 50 pixels, the excess is divided by the average character width and that many
    ''' characters are removed from the end. Example: a 50-character text measuring 400 pixels on a
    ''' 199-pixel label gives a limit of 249, an excess of 151, a character width of 8 and 19
    ''' removed characters, leaving 31.
    ''' </summary>
    Private Function AdjustTextRawly(ByVal iText As String, ByRef iLabel As Label) As String
        ' make as long as label is broader than panel
        Dim lTextWidth As Integer
        Dim lTextHeight As Integer
        Dim lCharWidth As Double
        Dim lNumOfCharsToRemove As Integer
        Dim lRoughCutWidth As Integer
        GetWidthForFontAndText(iText, iLabel.Font, lTextWidth, lTextHeight)
        lRoughCutWidth = iLabel.Width + 50
        If lTextWidth > lRoughCutWidth Then
            Dim lWidthToCut As Integer = lTextWidth - lRoughCutWidth
            lCharWidth = lTextWidth / (iText.Length)
            lNumOfCharsToRemove = CInt(Math.Ceiling(lWidthToCut / lCharWidth))
            AdjustTextRawly = iText.Substring(0, iText.Length - lNumOfCharsToRemove)
        Else
            AdjustTextRawly = iText
        End If
    End Function

    ''' <summary>
    ''' Shortens text until it measures narrower than the label, starting from the rough cut. Each
    ''' round removes one more character from the cut text, trims it and appends "..", plus "(*)"
    ''' for mandatory variables so the marker survives shortening. The first candidate that fits is
    ''' returned; text that fits at once is returned trimmed, without "..".
    ''' </summary>
    Public Function AdjustTextForDisplay(ByVal iText As String, ByRef iLabel As Label, ByVal iIsMandatory As Boolean) As String
        Dim lWasBigEnough As Boolean = True
        Dim lWidth As Integer
        Dim lHeight As Integer
        Dim lText As String
        Dim lTmpText As String
        'first make as long as label is narrower than variable DDBox. Then make 3 chars sorter, to reserve Space for '...' text
        'AdjustTextRawly checks for nothing input
        lText = AdjustTextRawly(iText, iLabel)
        lTmpText = Trim(lText)
        ' The loop ends through Exit Function once a candidate fits the label width.
        While lWasBigEnough
            GetWidthForFontAndText(lTmpText, iLabel.Font, lWidth, lHeight)
            If lWidth < iLabel.Width Then
                AdjustTextForDisplay = lTmpText
                Exit Function
            Else
                lText = lText.Substring(0, lText.Length - 1)
                lTmpText = Trim(lText) & ".."
                If iIsMandatory Then
                    lTmpText = lTmpText & "(*)"
                End If
            End If
        End While
        AdjustTextForDisplay = lTmpText
    End Function

    ''' <summary>
    ''' Input fields get a TextBox tagged with the variable, and member-set variables get a ComboBox
    ''' with selection and click handlers. Every other variable gets a selector control with a
    ''' context from GetSelectorContext. All are stored by VarKey, and only the selectors join
    ''' pListKeyTextControls, since among the input controls only their captions follow the
    ''' presentation mode. The controls are created once per form, so later layouts reuse them.
    ''' </summary>
    Private Sub buildUiElements()
        'This Method creates the UI-Objects; they are moved calculated and moved to the right place
        'in BuildScreen()
        Dim lCurrentVar As com.sap.bi.et.analyzer.api.variables.BExVariable
        Dim lVarTextBox As TextBox
        Dim lVarComboBox As ComboBox
        Dim lVarSelector As com.sap.bi.et.selector.BExSelectorDialog.SelUICtrlDDBox
        Dim lSelContext As com.sap.bi.et.selector.api.SelContext

        For Each lCurrentVar In pSortedVars.Values
            Select Case lCurrentVar.VarType
                Case com.sap.bi.et.analyzer.api.variables.BExVariable.VariableType.VAR_e_r_type_variable_input_field, com.sap.bi.et.analyzer.api.variables.BExVariable.VariableType.VAR_e_r_type_time_variable_input_field
                    lVarTextBox = New TextBox
                    lVarTextBox.Tag = lCurrentVar
                    pDictVarkeyToUi.Item(lCurrentVar.VarKey) = lVarTextBox
                Case Else
                    If lCurrentVar.ParameterSelection = com.sap.bi.et.analyzer.api.variables.BExVariable.VariableParameterSelection.VAR_parameter_selection_memberset_selection Then
                        lVarComboBox = New ComboBox
                        AddHandler lVarComboBox.SelectedIndexChanged, AddressOf ehMemberSetSelectionChanged
                        AddHandler lVarComboBox.Click, AddressOf ehMemberSetClick
                        pDictVarkeyToUi.Item(lCurrentVar.VarKey) = lVarComboBox
                    Else
                        lSelContext = GetSelectorContext(lCurrentVar)
                        lSelContext.DisplayFormat = pPresentationMode
                        lVarSelector = New com.sap.bi.et.selector.BExSelectorDialog.SelUICtrlDDBox
                        lVarSelector.IsNonExisitngMasterDataValuesSupported = com.sap.bi.et.analyzer.api.BExUtil.isActiveANA_NON_EXIST_MDVAL
                        ' Node variables are editable, including their hierarchy, only when manual
                        ' hierarchy input is on. Other selectors are editable, and they resolve
                        ' node variables when both manual hierarchy input and node resolution are
                        ' on.
                        If lCurrentVar.VarType = com.sap.bi.et.analyzer.api.variables.BExVariable.VariableType.VAR_e_r_type_hierarchy_node Then
                            If com.sap.bi.et.analyzer.api.BExUtil.isActiveANA_MAN_HIER_INPUT Then
                                lSelContext.AllowExternalInput = True 'for BUG 36260
                                lVarSelector.IsEditable = True
                                lVarSelector.IsHierEditable = True
                            Else
                                lVarSelector.IsEditable = False

                            End If
                        Else
                            lVarSelector.IsEditable = True
                            If com.sap.bi.et.analyzer.api.BExUtil.isActiveANA_MAN_HIER_INPUT AndAlso com.sap.bi.et.analyzer.api.BExUtil.isActiveANA_NODE_VAR_RESOLVE Then
                                lVarSelector.IsVarNodeToResolve = True '20080124 puts regrouping
                            End If
                        End If
                        If lCurrentVar.HelpAvailable = "" Then
                            lSelContext.SelectionObject.AllowValueHelp = False
                        End If
                        lVarSelector.SelectorContext = lSelContext
                        ' ContextNeeded is answered by ehContextNeed, which builds a context from
                        ' the current container state. SelectionChanged resets the loaded metadata
                        ' of all visible selectors.
                        AddHandler lVarSelector.ContextNeeded, AddressOf ehContextNeed
                        AddHandler lVarSelector.SelectionChanged, AddressOf ehSelectionChanged
                        pDictVarkeyToUi.Item(lCurrentVar.VarKey) = lVarSelector
                        pListKeyTextControls.Add(lVarSelector)
                    End If
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Lays out the visible variables top to bottom in rank order. A new group box opens whenever a
    ''' variable's handle differs from the previous visible one, so groups are formed from
    ''' consecutive runs, and a handle that reappears after another gets a second box. Each row
    ''' holds a name label and then a text box, member-set combo box or selector with a value label.
    ''' If nothing is visible, the container is submitted and the dialog result set to OK.
    ''' </summary>
    Private Sub BuildScreen()
        Dim lYposition As Integer = 0
        Dim lXPosition As Integer = 0
        Dim lGroupBox As System.Windows.Forms.GroupBox = Nothing

        Dim lCurrentVar As com.sap.bi.et.analyzer.api.variables.BExVariable
        Dim lNoVariableVisible As Boolean = True 'intila value for NO variable
        Dim lHandle As String = "" 'Handle of last processed group
        Dim lInsertVisGroup As Boolean = True

        ' The usable width follows the current form width, so a resized form gets wider selectors
        ' on the next rebuild.
        pUsablePanelWidth = Me.Width - 8 - 16
        ' The selector takes what the name column, the value column, their gaps and a right margin
        ' of 12 leave. Example: Me.Width 668 gives a usable width of 644, a selector width of
        ' 644 - 436 = 208 and a text box width of 644 - 460 = 184.
        pVariableDDWidth = pUsablePanelWidth - cXSpacePanelToVar - cVariableDescWidth - cXSpaceDescToDd _
            - cXSpaceDdToText - cVariableValTextWidth - 12
        pVariableTextBoxWidth = pUsablePanelWidth - 460

        ' Group boxes, name labels and value labels are made anew below; the input controls stay.
        For lIndex As Integer = pnlVariables.Controls.Count - 1 To 0 Step -1
            Dim lOldControl As Control = pnlVariables.Controls(lIndex)
            If TypeOf lOldControl Is Label OrElse TypeOf lOldControl Is GroupBox Then
                ' Removed from the caption list as well as disposed, so updateKeyTextDisplay never
                ' touches a disposed label or group box. Input controls are only detached by Clear
                ' and then added again below.
                pListKeyTextControls.Remove(lOldControl)
                lOldControl.Dispose()
            End If
        Next
        pnlVariables.Controls.Clear()
        For Each lCurrentVar In pSortedVars.Values
            ' A variable is shown when its Personalized value is PERSONALIZATION_VARIABLE or
            ' ShowPersVariables is on. SetVarValuesToUi, SetUiValuesToContainer, updateValueTexts
            ' and invalidateSelectorContexts use the same test and must keep it, because only
            ' selectors and member-set combo boxes placed here get a VariableAndLabel tag.
            If lCurrentVar.Personalized = com.sap.bi.et.analyzer.api.variables.BExVariable.VariablePersonalization.PERSONALIZATION_VARIABLE Or pVariables.Application.Properties.ShowPersVariables = True Then
                lNoVariableVisible = False
                If lHandle <> lCurrentVar.Handle Then
                    ' The first group only gets the small top margin. Each later change first
                    ' closes the previous box 8 pixels below its last row and sends it behind the
                    ' rows, which sit on the panel rather than inside the box. It then leaves a
                    ' gap before the new box.
                    If lInsertVisGroup Then
                        lYposition += cYSpaceGroupToPanel
                        lInsertVisGroup = False
                    Else
                        lYposition += 8
                        lGroupBox.Size = New System.Drawing.Size(pUsablePanelWidth - 8, lYposition - lGroupBox.Location.Y)
                        lGroupBox.SendToBack()
                        lYposition += cYSpaceGroupToGroup
                    End If

                    lHandle = lCurrentVar.Handle
                    lGroupBox = New Windows.Forms.GroupBox
                    lGroupBox.Location = New System.Drawing.Point(cXSpacePanelToGroup, lYposition)
                    lGroupBox.FlatStyle = Windows.Forms.FlatStyle.System
                    lGroupBox.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right

                    ' The group title comes from the data provider whose request handle matches.
                    ' With no online match the tag holds Nothing and the title becomes the
                    ' common-variables text.
                    lGroupBox.Tag = New DataProviderTextKey(GetDataProvider(lCurrentVar.Handle))
                    pnlVariables.Controls.Add(lGroupBox)
                    pListKeyTextControls.Add(lGroupBox)
                    ' Example: a box at y 2 puts its first row at 22, and the next row sits at 22
                    ' + 21 + 4 = 47.
                    lYposition = lYposition + cYSpaceGroupToVar
                Else
                    lYposition = lYposition + cYSpaceBetweenVariables

                End If


                Dim lVarNameLabel As New Label
                ' updateKeyTextDisplay reads this tag to build the label's caption.
                lVarNameLabel.Tag = lCurrentVar
                lVarNameLabel.TextAlign = ContentAlignment.MiddleLeft
                lXPosition = cXSpacePanelToVar
                lVarNameLabel.Location = New System.Drawing.Point(lXPosition, lYposition)
                lVarNameLabel.Size = New System.Drawing.Size(cVariableDescWidth, cVariableDescHeight)
                lVarNameLabel.Anchor = AnchorStyles.Top Or AnchorStyles.Left
                pnlVariables.Controls.Add(lVarNameLabel)
                pListKeyTextControls.Add(lVarNameLabel)
                lXPosition = lXPosition + cVariableDescWidth + cXSpaceDescToDd

                Select Case lCurrentVar.VarType
                    Case com.sap.bi.et.analyzer.api.variables.BExVariable.VariableType.VAR_e_r_type_variable_input_field, com.sap.bi.et.analyzer.api.variables.BExVariable.VariableType.VAR_e_r_type_time_variable_input_field
                        Dim lVarTextBox As TextBox
                        lVarTextBox = CType(pDictVarkeyToUi.Item(lCurrentVar.VarKey), TextBox)
                        lVarTextBox.Location = New System.Drawing.Point(lXPosition, lYposition)
                        lVarTextBox.Size = New System.Drawing.Size(pVariableTextBoxWidth, cVariableTextBoxHeight)
                        lVarTextBox.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
                        pnlVariables.Controls.Add(lVarTextBox)
                    Case Else
                        Dim lVariableText As New Label
                        If lCurrentVar.ParameterSelection = com.sap.bi.et.analyzer.api.variables.BExVariable.VariableParameterSelection.VAR_parameter_selection_memberset_selection Then
                            Dim lVarComboBox As ComboBox
                            lVarComboBox = CType(pDictVarkeyToUi.Item(lCurrentVar.VarKey), ComboBox)
                            ' The value label is created here and paired with the variable in the
                            ' control's tag, so updateValueTexts and the SetVarValueTo methods
                            ' find it through the control; the pairing is made anew on every
                            ' rebuild.
                            lVarComboBox.Tag = New VariableAndLabel(lCurrentVar, lVariableText)
                            lVarComboBox.Location = New System.Drawing.Point(lXPosition, lYposition)
                            lVarComboBox.Size = New System.Drawing.Size(pVariableTextBoxWidth, cVariableDDHeight)
                            lVarComboBox.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
                            pnlVariables.Controls.Add(lVarComboBox)
                        Else
                            Dim lVarSelector As com.sap.bi.et.selector.BExSelectorDialog.SelUICtrlDDBox = _
                                CType(pDictVarkeyToUi.Item(lCurrentVar.VarKey), com.sap.bi.et.selector.BExSelectorDialog.SelUICtrlDDBox)
                            lVarSelector.Tag = New VariableAndLabel(lCurrentVar, lVariableText)
                            lVarSelector.Location = New System.Drawing.Point(lXPosition, lYposition)
                            lVarSelector.Size = New System.Drawing.Size(pVariableDDWidth, cVariableDDHeight)
                            lVarSelector.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
                            pnlVariables.Controls.Add(lVarSelector)
                        End If
                        lXPosition = lXPosition + pVariableDDWidth + cXSpaceDdToText
                        lVariableText.Location = New System.Drawing.Point(lXPosition, lYposition)
                        lVariableText.Size = New System.Drawing.Size(cVariableValTextWidth, cVariableValTextHeigth)
                        ' Anchored to the right only, so when the form widens the label moves with
                        ' the right edge while the stretching input control fills the gap.
                        lVariableText.Anchor = AnchorStyles.Top Or AnchorStyles.Right
                        lVariableText.TextAlign = ContentAlignment.MiddleLeft
                        pnlVariables.Controls.Add(lVariableText)
                End Select
                lYposition = lYposition + cVariableDescHeight
            End If
        Next
        ' With nothing to show, the dialog submits without user input; setting DialogResult on a
        ' modal form closes it after the current event.
        If lNoVariableVisible Then
            'no visible elements, so don't display the window at all
            pVariables.SubmitVariables(False, False)
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Else
            'last persval group before first nonpers
            lYposition = lYposition + cYSpaceGroupToVar
            ' lGroupBox is set here, because lNoVariableVisible becomes False only after a visible
            ' variable has opened a group.
            lGroupBox.Size = New System.Drawing.Size(pUsablePanelWidth - 8, lYposition - lGroupBox.Location.Y)
            lGroupBox.SendToBack()
        End If

        ' The height grows with the content, up to 500 pixels of rows. Example: an initial height
        ' of 400 and content ending at 300 give 608, while content ending at 700 is capped at 808.
        If lYposition < 500 Then
            Me.Height = pInitialWindowHeigth - 92 + lYposition
        Else
            Me.Height = pInitialWindowHeigth - 92 + 500
        End If
    End Sub


    ''' <summary>
    ''' Shows the application messages gathered since the last actionStart. With the newer message
    ''' handling on, the label shows an icon for the worst message type and a popup is created. The
    ''' popup is shown modally if not yet displayed and it displays automatically or the worst type
    ''' is error or worse. The messages are then cleared, but the popup is kept for
    ''' lblMessages_Click. Otherwise an error dialog shows the application's or the container's
    ''' messages, chosen by another switch.
    ''' </summary>
    Friend Sub DisplayErrors()

        If com.sap.bi.et.analyzer.api.BExUtil.isActiveANA_VAR_MSG_COMP Then
            ' New ErrorMessage 
            Dim lImage As System.Drawing.Image = Nothing
            Dim lMessages As com.sap.bi.et.analyzer.api.BExMessages = pVariables.Application.Messages

            ' A popup still open from an earlier call is closed first, so two popups are not open
            ' at once.
            If Not pMessagePopup Is Nothing AndAlso pMessagePopup.Visible Then
                pMessagePopup.Close()
                pMessagePopup = Nothing
            End If

            If lMessages.Count > 0 Then

                lblMessages.Visible = True
                lblMessages.Text = "       " & BExVariableTexts.ThereAreMessages
                Select Case lMessages.WorstMessageType
                    Case Analyzer.API.BExMessage.MessageType.bemtGeneralError
                        lImage = com.sap.bi.et.common.BExSharedImageList.Image(com.sap.bi.et.common.BExSharedImageList.BExImage.bexImgImportantYellow)
                    Case Analyzer.API.BExMessage.MessageType.bemtError
                        lImage = com.sap.bi.et.common.BExSharedImageList.Image(com.sap.bi.et.common.BExSharedImageList.BExImage.bexImgImportantRed)
                    Case Analyzer.API.BExMessage.MessageType.bemtInfo
                        lImage = com.sap.bi.et.common.BExSharedImageList.Image(com.sap.bi.et.common.BExSharedImageList.BExImage.bexImgImportantBlue)
                    Case Analyzer.API.BExMessage.MessageType.bemtGoods
                        lImage = com.sap.bi.et.common.BExSharedImageList.Image(com.sap.bi.et.common.BExSharedImageList.BExImage.bexImgImportantBlue)
                    Case Analyzer.API.BExMessage.MessageType.bemtWarning
                        lImage = com.sap.bi.et.common.BExSharedImageList.Image(com.sap.bi.et.common.BExSharedImageList.BExImage.bexImgImportantGreen)
                    Case Analyzer.API.BExMessage.MessageType.bemtErrorMeasure
                        lImage = com.sap.bi.et.common.BExSharedImageList.Image(com.sap.bi.et.common.BExSharedImageList.BExImage.bexImgImportantYellow)
                End Select
                lblMessages.Image = lImage

                pMessagePopup = com.sap.bi.et.analyzer.api.BExApiSession.UiFactory.CreateMessagePopup(lMessages)
                If Not lMessages.Displayed Then
                    ' The >= comparison relies on the declared order of the message types,
                    ' counting bemtError and every type after it.
                    If pMessagePopup.DisplayAutomatically OrElse lMessages.WorstMessageType >= Analyzer.API.BExMessage.MessageType.bemtError Then
                        pMessagePopup.ShowDialog()
                        lblMessages.Text = "       " & BExVariableTexts.DisplayedMessages
                    End If
                End If
                ' Clearing here makes the next call show only new messages; the label stays
                ' visible until a later call finds none.
                pVariables.Application.Messages.ClearAll()
            Else
                lblMessages.Visible = False
            End If
        Else

            ' Older path: a still visible error dialog from an earlier call is closed before a new
            ' one is made.
            If Not pCheckErrors Is Nothing Then
                If pCheckErrors.Visible Then
                    pCheckErrors.Close()
                    pCheckErrors = Nothing
                End If
            End If

            If com.sap.bi.et.analyzer.api.BExUtil.isActive700_ANA_01_VAR_MESS Then
                ' It may be that we need to replace pVariables.Messages by pVariables.Application.Messages
                If pVariables.Application.Messages.Count > 0 Then
                    pCheckErrors = New BExServerError(pVariables.Application.Messages)
                    pCheckErrors.ShowDialog()
                End If
            Else
                If pVariables.Messages.Count > 0 Then
                    pCheckErrors = New BExServerError(pVariables.Messages)
                    pCheckErrors.ShowDialog()
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Repeats DisplayErrors step for step on both message paths, and nothing in this class calls
    ''' it; a change to either method has to be copied to the other to keep the displays alike.
    ''' </summary>
    Friend Sub DisplayErrorsRRMXQuery()

        If com.sap.bi.et.analyzer.api.BExUtil.isActiveANA_VAR_MSG_COMP Then
            ' New ErrorMessage 
            Dim lImage As System.Drawing.Image = Nothing
            Dim lMessages As com.sap.bi.et.analyzer.api.BExMessages = pVariables.Application.Messages

            If Not pMessagePopup Is Nothing AndAlso pMessagePopup.Visible Then
                pMessagePopup.Close()
                pMessagePopup = Nothing
            End If


            If lMessages.Count > 0 Then

                lblMessages.Visible = True
                lblMessages.Text = "       " & BExVariableTexts.ThereAreMessages

                Select Case lMessages.WorstMessageType
                    Case Analyzer.API.BExMessage.MessageType.bemtGeneralError
                        lImage = com.sap.bi.et.common.BExSharedImageList.Image(com.sap.bi.et.common.BExSharedImageList.BExImage.bexImgImportantYellow)
                    Case Analyzer.API.BExMessage.MessageType.bemtError
                        lImage = com.sap.bi.et.common.BExSharedImageList.Image(com.sap.bi.et.common.BExSharedImageList.BExImage.bexImgImportantRed)
                    Case Analyzer.API.BExMessage.MessageType.bemtInfo
                        lImage = com.sap.bi.et.common.BExSharedImageList.Image(com.sap.bi.et.common.BExSharedImageList.BExImage.bexImgImportantBlue)
                    Case Analyzer.API.BExMessage.MessageType.bemtGoods
                        lImage = com.sap.bi.et.common.BExSharedImageList.Image(com.sap.bi.et.common.BExSharedImageList.BExImage.bexImgImportantBlue)
                    Case Analyzer.API.BExMessage.MessageType.bemtWarning
                        lImage = com.sap.bi.et.common.BExSharedImageList.Image(com.sap.bi.et.common.BExSharedImageList.BExImage.bexImgImportantGreen)
                    Case Analyzer.API.BExMessage.MessageType.bemtErrorMeasure
                        lImage = com.sap.bi.et.common.BExSharedImageList.Image(com.sap.bi.et.common.BExSharedImageList.BExImage.bexImgImportantYellow)
                End Select

                lblMessages.Image = lImage

                pMessagePopup = com.sap.bi.et.analyzer.api.BExApiSession.UiFactory.CreateMessagePopup(lMessages)
                If Not lMessages.Displayed Then
                    If pMessagePopup.DisplayAutomatically OrElse lMessages.WorstMessageType >= Analyzer.API.BExMessage.MessageType.bemtError Then
                        pMessagePopup.ShowDialog()
                        lblMessages.Text = "       " & BExVariableTexts.DisplayedMessages
                    End If
                End If
                pVariables.Application.Messages.ClearAll()
            Else
                lblMessages.Visible = False
            End If
        Else
            If Not pCheckErrors Is Nothing Then
                If pCheckErrors.Visible Then
                    pCheckErrors.Close()
                    pCheckErrors = Nothing
                End If
            End If

            If com.sap.bi.et.analyzer.api.BExUtil.isActive700_ANA_01_VAR_MESS Then
                ' It may be that we need to replace pVariables.Messages by pVariables.Application.Messages
                If pVariables.Application.Messages.Count > 0 Then
                    pCheckErrors = New BExServerError(pVariables.Application.Messages)
                    pCheckErrors.ShowDialog()
                End If
            Else
                If pVariables.Messages.Count > 0 Then
                    pCheckErrors = New BExServerError(pVariables.Messages)
                    pCheckErrors.ShowDialog()
                End If
            End If
        End If


    End Sub

    ''' <summary>
    ''' Objects that are not exceptions are wrapped in a new Exception carrying the sender's text,
    ''' so HandleUnhandledException receives an Exception in both branches.
    ''' </summary>
    Private Sub ExHandlerAppDomainUnhandledException(ByVal iSender As Object, ByVal iEventArgs As UnhandledExceptionEventArgs)
        If TypeOf iEventArgs.ExceptionObject Is Exception Then
            HandleUnhandledException(CType(iEventArgs.ExceptionObject, Exception))
        Else
            HandleUnhandledException(New Exception(iSender.ToString))
        End If

    End Sub

    Private Sub ExHandlerGuiUnhandledException(ByVal iSender As Object, ByVal iEventArgs As System.Threading.ThreadExceptionEventArgs)
        HandleUnhandledException(iEventArgs.Exception)
    End Sub

    ''' <summary>
    ''' Logs the stack trace, stores the exception in Tag and sets DialogResult to Abort. The code
    ''' that showed the dialog can then check for Abort and rethrow Tag, the way this form treats
    ''' BexVarPersonalize and BexSaveVariant.
    ''' </summary>
    Private Sub HandleUnhandledException(ByVal iException As Exception)

        ' Reading the stack trace or writing the trace can fail itself; the fallback line keeps
        ' the handler from throwing.
        Try
            Trace.WriteLine("BExVarScreen.HandleUnhandledException-01: " + iException.StackTrace)
            Trace.Flush()
        Catch ex As Exception
            Trace.WriteLine("BExVarScreen.HandleUnhandledException-01: error when accessing stack trace")
        End Try
        Me.Tag = iException
        Me.DialogResult = System.Windows.Forms.DialogResult.Abort
    End Sub

    ''' <summary>
    ''' Rebuilds the rank-ordered list from the container. SortedList.Add throws on a duplicate key,
    ''' so each variable needs a distinct Rank. It is called again after each check, submit or
    ''' variant change, so the loops see the container's current variables.
    ''' </summary>
    Private Sub fillSortedVarsFromContainer()
        pSortedVars.Clear()
        For Each lBExVariable As com.sap.bi.et.analyzer.api.variables.BExVariable In pVariables
            pSortedVars.Add(lBExVariable.Rank, lBExVariable)
        Next
    End Sub

    ''' <summary>
    ''' Finds the online data provider whose request handle equals the variable handle. And
    ''' evaluates both operands, so Request is read even for offline providers. Any exception during
    ''' the search yields Nothing, as does no match, and callers treat Nothing as the common group
    ''' or an empty provider name.
    ''' </summary>
    Friend Function GetDataProvider(ByVal iVariableHandle As String) As com.sap.bi.et.analyzer.api.BExDataProvider
        Try
            Dim lDataprovider As com.sap.bi.et.analyzer.api.BExDataProvider

            For Each lDataprovider In pVariables.Application.DataProviders
                If lDataprovider.Online And lDataprovider.Request.Handle = iVariableHandle Then
                    Return lDataprovider
                End If
            Next
            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    Private Sub getDefaultVariant()

        pCurrentDefaultVariant = pVariables.getDefaultVariant()

    End Sub

    ''' <summary>
    ''' Measures text with the shared Graphics and rounds the results to whole pixels. If measuring
    ''' fails, the width falls back to the value label width. The text, passed by reference, is then
    ''' cut to the first prefix that measures at least that wide, so the caller's variable changes
    ''' too.
    ''' </summary>
    Private Sub GetWidthForFontAndText(ByRef iText As String, ByRef iFont As Font, ByRef eWidth As Integer, ByRef eHeight As Integer)
        Try
            Dim lTextSize As SizeF = pGraphics.MeasureString(iText, iFont)
            eWidth = CType(lTextSize.Width, Integer)
            eHeight = CType(lTextSize.Height, Integer)
        Catch exc As Exception
            eWidth = cVariableValTextWidth
            Dim lPos As Integer = 0
            Dim lWidth As Single = 0
            Do
                lWidth = pGraphics.MeasureString(iText.Substring(0, lPos), iFont).Width
                eHeight = CType(pGraphics.MeasureString(iText.Substring(0, lPos), iFont).Height, Integer)
                lPos = lPos + 1
            Loop Until lWidth >= cVariableValTextWidth
            iText = iText.Substring(0, lPos)
        End Try

    End Sub

    ''' <summary>
    ''' Sets localised captions, tooltips and toolbar images; the image indexes point into the
    ''' shared small image list.
    ''' </summary>
    Private Sub InitTexts()

        Me.Text = BExVariableTexts.SelectValuesForVariables
        lblMessages.Text = "" 'reset - ther may be messages from previous user actions
        lblVariant.Text = BExVariableTexts.AvailableVariants
        ttpVariableScreen.SetToolTip(cmbVariant, BExVariableTexts.AvailableVariants)
        hlpVarScreen.SetHelpString(cmbVariant, BExVariableTexts.ListOfVariantsForUser)
        hlpVarScreen.SetShowHelp(cmbVariant, True)

        btnSaveVariant.ImageList = com.sap.bi.et.common.BExSharedImageList.SmallImageList
        btnSaveVariant.ImageIndex = 25
        btnSaveVariant.Tooltip = BExVariableTexts.SaveVariantTtp

        btnSaveAs.ImageList = com.sap.bi.et.common.BExSharedImageList.SmallImageList
        btnSaveAs.ImageIndex = 26
        btnSaveAs.Tooltip = BExVariableTexts.SaveAsNewVariant

        btnDelete.ImageList = com.sap.bi.et.common.BExSharedImageList.SmallImageList
        btnDelete.ImageIndex = 10
        btnDelete.Tooltip = BExVariableTexts.DeleteVariant

        btnProperties.ImageList = com.sap.bi.et.common.BExSharedImageList.SmallImageList
        btnProperties.ImageIndex = 29
        btnProperties.Tooltip = BExVariableTexts.Properties

        prntKeyTextDisplay.ImageList = com.sap.bi.et.common.BExSharedImageList.SmallImageList
        prntKeyTextDisplay.ImageIndex = 30
        prntKeyTextDisplay.Enabled = True
        prntKeyTextDisplay.Tooltip = BExVariableTexts.DisplayKeyText

        btnDisplayKey.Text = BExVariableTexts.Key
        btnDisplayKey.Tooltip = BExVariableTexts.Key
        btnDisplayText.Text = BExVariableTexts.Text
        btnDisplayText.Tooltip = BExVariableTexts.Text
        btnDisplayKeyText.Text = BExVariableTexts.KeyAndText
        btnDisplayKeyText.Tooltip = BExVariableTexts.KeyAndText
        btnDisplayTextKey.Text = BExVariableTexts.TextAndKey
        btnDisplayTextKey.Tooltip = BExVariableTexts.TextAndKey
        btnDisplayDefault.Text = BExVariableTexts.Default & "(" & BExVariableTexts.Description & ")"
        btnDisplayDefault.Tooltip = BExVariableTexts.Default & "(" & BExVariableTexts.Description & ")"
        btnPersonalize.ImageList = com.sap.bi.et.common.BExSharedImageList.SmallImageList
        btnPersonalize.ImageIndex = 11
        btnPersonalize.Enabled = True
        btnPersonalize.Tooltip = BExVariableTexts.PersonalizeVariables

        btnOk.Text = BExVariableTexts.Ok
        btnCancel.Text = BExVariableTexts.Cancel
        btnCheck.Text = BExVariableTexts.Check 'check
    End Sub

    ''' <summary>
    ''' After a selection change, sets MetaDataLoaded to False on the context of each visible
    ''' selector. It skips text boxes, member-set combo boxes and selectors without a context or
    ''' selection object, so no selector keeps metadata loaded before the change.
    ''' </summary>
    Private Sub invalidateSelectorContexts()
        Dim lCurrentVar As com.sap.bi.et.analyzer.api.variables.BExVariable

        Dim lVarSelector As com.sap.bi.et.selector.BExSelectorDialog.SelUICtrlDDBox
        For Each lCurrentVar In pSortedVars.Values
            If lCurrentVar.Personalized = com.sap.bi.et.analyzer.api.variables.BExVariable.VariablePersonalization.PERSONALIZATION_VARIABLE Or pVariables.Application.Properties.ShowPersVariables = True Then
                Select Case lCurrentVar.VarType
                    Case com.sap.bi.et.analyzer.api.variables.BExVariable.VariableType.VAR_e_r_type_variable_input_field, com.sap.bi.et.analyzer.api.variables.BExVariable.VariableType.VAR_e_r_type_time_variable_input_field
                        'ok, nothing to be done
                    Case Else
                        If lCurrentVar.ParameterSelection <> com.sap.bi.et.analyzer.api.variables.BExVariable.VariableParameterSelection.VAR_parameter_selection_memberset_selection Then
                            ' nothing to be done for member set
                            lVarSelector = CType(pDictVarkeyToUi.Item(lCurrentVar.VarKey), _
                                com.sap.bi.et.selector.BExSelectorDialog.SelUICtrlDDBox)
                            If Not lVarSelector.SelectorContext Is Nothing AndAlso _
                                    Not lVarSelector.SelectorContext.SelectionObject Is Nothing Then
                                lVarSelector.SelectorContext.SelectionObject.MetaDataLoaded = False
                            End If
                        End If
                End Select
            End If
        Next

    End Sub

    ''' <summary>
    ''' Reloads variants from the container and rebinds cmbVariant to a new list. When variants are
    ''' possible, the list is an empty entry followed by one entry per key of the container's
    ''' Variants dictionary. Otherwise it is a single entry whose text explains why, also used as
    ''' the tooltip. It returns early, leaving the combo box unchanged, when the container has no
    ''' variant dictionary. updateVariantKeyText then applies the presentation mode and sorts.
    ''' </summary>
    Private Sub LoadVariants()

        pVariables.LoadVariants()

        Dim lVariantsOfVariables As IDictionary
        lVariantsOfVariables = pVariables.Variants
        If lVariantsOfVariables Is Nothing Then
            Exit Sub
        End If
        Dim lVariantKey As String
        Dim lVariantText As String
        Dim lVariant As VariantInComboBox
        pVariantsInComboBox = New ArrayList
        If pVariables.Application.areVariantsPossible Then
            ' The empty entry lets the user choose no variant; its empty key keeps the variant
            ' buttons disabled and is ignored by handleVariantChanged.
            lVariant = New VariantInComboBox("", "") ' empty entry
            pVariantsInComboBox.Add(lVariant)
            Dim lEnum As IEnumerator = lVariantsOfVariables.Keys.GetEnumerator
            While lEnum.MoveNext
                lVariantKey = CStr(lEnum.Current)
                lVariantText = CStr(lVariantsOfVariables.Item(lVariantKey))
                lVariant = New VariantInComboBox(lVariantKey, lVariantText)
                pVariantsInComboBox.Add(lVariant)
            End While

            cmbVariant.DataSource = pVariantsInComboBox
            cmbVariant.ValueMember = cVariantComboBoxKey
            cmbVariant.DisplayMember = cVariantComboBoxDisplayText

        Else ' no variants possible -  simulate
            ' The explanation depends on the parent: a data provider parent with a name gets a
            ' text naming it, one without a name gets another text, and workbooks a third.
            Dim lNoVariantsText As String
            ' display a special text for variants why no variant is possible
            If pVariables.Application.ParentType = com.sap.bi.et.analyzer.api.variables.BExVariables.BExParentType.ParentTypeDataProvider Then
                If pVariables.Application.Properties.ParentValue.Equals("") Then
                    lNoVariantsText = BExVariableTexts.NoVariantsPossibleNoDataProvider
                Else
                    lNoVariantsText = BExVariableTexts.NoVariantsPossibleDataProvider(pVariables.Application.Properties.ParentValue)
                End If
            Else
                lNoVariantsText = BExVariableTexts.NoVariantsPossibleWorkbook
            End If
            ' The explanation goes into the entry's text with an empty key, so no variant action
            ' treats it as a real variant.
            lVariant = New VariantInComboBox("", lNoVariantsText) ' empty entry
            pVariantsInComboBox.Add(lVariant)
            cmbVariant.DataSource = pVariantsInComboBox
            cmbVariant.ValueMember = cVariantComboBoxKey
            cmbVariant.DisplayMember = cVariantComboBoxDisplayText
            ttpVariableScreen.SetToolTip(cmbVariant, lNoVariantsText)
            cmbVariant.SelectedIndex = 0


        End If
        updateVariantKeyText()
    End Sub

    ''' <summary>
    ''' Copies the control of every visible variable into the container; hidden variables keep their
    ''' container values. The check, save, personalise, properties, submit and context paths call
    ''' this first.
    ''' </summary>
    Private Sub SetUiValuesToContainer()
        Dim lCurrentVar As com.sap.bi.et.analyzer.api.variables.BExVariable

        For Each lCurrentVar In pSortedVars.Values
            If lCurrentVar.Personalized = com.sap.bi.et.analyzer.api.variables.BExVariable.VariablePersonalization.PERSONALIZATION_VARIABLE Or pVariables.Application.Properties.ShowPersVariables = True Then
                setUiValueToVariable(lCurrentVar)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes one control's value into the variable, replacing all its values. Text boxes and
    ''' member-set combo boxes yield one value, with the text or the selected key as both low
    ''' internal and low external value. Selectors go through setUiSelectorValueToVariable.
    ''' </summary>
    Private Sub setUiValueToVariable(ByRef iVariable As com.sap.bi.et.analyzer.api.variables.BExVariable)
        Dim lVarTextBox As TextBox
        Dim lVarSelector As com.sap.bi.et.selector.BExSelectorDialog.SelUICtrlDDBox
        Dim lCbVariable As ComboBox
        Dim lValue As com.sap.bi.et.analyzer.api.variables.BExValues.VariableValue
        Select Case iVariable.VarType
            Case com.sap.bi.et.analyzer.api.variables.BExVariable.VariableType.VAR_e_r_type_variable_input_field, com.sap.bi.et.analyzer.api.variables.BExVariable.VariableType.VAR_e_r_type_time_variable_input_field
                lVarTextBox = CType(pDictVarkeyToUi.Item(iVariable.VarKey), TextBox)
                iVariable.VariableValues.RemoveAll()
                lValue = New com.sap.bi.et.analyzer.api.variables.BExValues.VariableValue()
                lValue.VarID = iVariable.Name
                lValue.VarHandle = iVariable.Handle
                lValue.LowInt = lVarTextBox.Text
                lValue.VarLowExt = lVarTextBox.Text
                iVariable.VariableValues.AddValue(lValue)

            Case Else
                If iVariable.ParameterSelection = com.sap.bi.et.analyzer.api.variables.BExVariable.VariableParameterSelection.VAR_parameter_selection_memberset_selection Then
                    lCbVariable = CType(pDictVarkeyToUi.Item(iVariable.VarKey), ComboBox)
                    iVariable.VariableValues.RemoveAll()
                    lValue = New com.sap.bi.et.analyzer.api.variables.BExValues.VariableValue() '10.06.2008
                    lValue.VarID = iVariable.Name
                    lValue.VarHandle = iVariable.Handle
                    lValue.LowInt = CStr(lCbVariable.SelectedValue)
                    lValue.VarLowExt = lValue.LowInt
                    iVariable.VariableValues.AddValue(lValue)
                Else
                    lVarSelector = CType(pDictVarkeyToUi.Item(iVariable.VarKey), com.sap.bi.et.selector.BExSelectorDialog.SelUICtrlDDBox)
                    setUiSelectorValueToVariable(iVariable, lVarSelector.Selections)
                End If

        End Select
    End Sub

    ''' <summary>
    ''' Pushes container values into the controls of each visible variable, splitting by type and
    ''' parameter selection in the same way buildUiElements chose the control type; a different
    ''' split would make the casts in the called methods fail.
    ''' </summary>
    Private Sub SetVarValuesToUi()
        Dim lCurrentVar As com.sap.bi.et.analyzer.api.variables.BExVariable
        For Each lCurrentVar In pSortedVars.Values
            If lCurrentVar.Personalized = com.sap.bi.et.analyzer.api.variables.BExVariable.VariablePersonalization.PERSONALIZATION_VARIABLE Or pVariables.Application.Properties.ShowPersVariables = True Then
                Select Case lCurrentVar.VarType
                    Case com.sap.bi.et.analyzer.api.variables.BExVariable.VariableType.VAR_e_r_type_variable_input_field, com.sap.bi.et.analyzer.api.variables.BExVariable.VariableType.VAR_e_r_type_time_variable_input_field
                        SetVarValueToTextBox(lCurrentVar)
                    Case Else
                        If lCurrentVar.ParameterSelection = com.sap.bi.et.analyzer.api.variables.BExVariable.VariableParameterSelection.VAR_parameter_selection_memberset_selection Then
                            SetVarValueToMemberSetDropDown(lCurrentVar)
                        Else
                            SetVarValueToSelector(lCurrentVar)
                        End If
                End Select
            End If
        Next
    End Sub

    ''' <summary>
    ''' Refreshes a selector from its variable. The tag is re-paired with the current variable
    ''' object while the value label is kept, and the selections are rebuilt from the container,
    ''' falling back to the query table while loading. MetaDataLoaded is reset at the end, so the
    ''' selector does not keep metadata from before the refresh.
    ''' </summary>
    Private Sub SetVarValueToSelector(ByVal iVariable As com.sap.bi.et.analyzer.api.variables.BExVariable)
        Dim lSelUICtrlDdBox As com.sap.bi.et.selector.BExSelectorDialog.SelUICtrlDDBox
        Dim lSelValues As com.sap.bi.et.selector.api.ISelFullSelectedValues
        Dim lVarLabel As VariableAndLabel

        lSelUICtrlDdBox = CType(pDictVarkeyToUi.Item(iVariable.VarKey), com.sap.bi.et.selector.BExSelectorDialog.SelUICtrlDDBox)
        lVarLabel = CType(lSelUICtrlDdBox.Tag, VariableAndLabel)
        ' The tag is replaced rather than edited, because VariableAndLabel's fields are read-only;
        ' after fillSortedVarsFromContainer the variable object can be a different one.
        lVarLabel = New VariableAndLabel(iVariable, lVarLabel.nLabel)
        lSelUICtrlDdBox.Tag = lVarLabel

        lSelValues = lSelUICtrlDdBox.Selections()
        GetSelectorSelectionFromVariable(iVariable, lSelValues, pVariables)
        lSelUICtrlDdBox.Selections = lSelValues
        ' Query-table values are used only when three conditions hold: the container gave no
        ' selection, pProcessCounter is below 2, and a table with rows was passed. Load raises the
        ' counter to 2 after its automatic check, so this fallback applies only while the form is
        ' loading.
        If lSelValues.Count = 0 And pProcessCounter < 2 And Not pQueryVariable Is Nothing Then
            If pQueryVariable.Rows.Count > 0 Then
                GetSelectorSelectionFromQueryVariable(iVariable, lSelValues, pVariables, pQueryVariable)
                lSelUICtrlDdBox.Selections = lSelValues
                If lSelValues.Count <> 0 Then
                    ' distinguish between first and following calls
                    pProcessCounter = 1
                End If
            End If

        End If
        lSelUICtrlDdBox.SelectorContext.SelectionObject.MetaDataLoaded = False
    End Sub

    ''' <summary>
    ''' Shows the variable's value in text presentation, trimmed, and re-tags the text box. A
    ''' VariableAndLabel tag keeps its label and takes the new variable; otherwise the tag becomes
    ''' the variable itself, which btnPersonalize_Click reads back. Variables without a control in
    ''' the dictionary are skipped.
    ''' </summary>
    Private Sub SetVarValueToTextBox(ByVal iVariable As com.sap.bi.et.analyzer.api.variables.BExVariable)
        Dim lVarTextBox As TextBox
        Dim lText As String
        Dim lVarLabel As VariableAndLabel

        If pDictVarkeyToUi.Contains(iVariable.VarKey) Then

            lVarTextBox = CType(pDictVarkeyToUi.Item(iVariable.VarKey), TextBox)

            lText = iVariable.GetValueAsText(com.sap.bi.et.selector.api.SELTPresentation.seltpresText)
            lVarTextBox.Text = Trim(lText)
            If TypeOf lVarTextBox.Tag Is VariableAndLabel Then
                lVarLabel = CType(lVarTextBox.Tag, VariableAndLabel)
                lVarTextBox.Tag = New VariableAndLabel(iVariable, lVarLabel.nLabel)
            Else
                lVarTextBox.Tag = iVariable
            End If
        End If
    End Sub

    ''' <summary>
    ''' Selects the member set stored in the variable: the first value's Key becomes the selection,
    ''' with the list sorted by key. The variable must hold at least one value, since Item(0) is
    ''' read unconditionally.
    ''' </summary>
    Private Sub SetVarValueToMemberSetDropDown(ByVal iVariable As com.sap.bi.et.analyzer.api.variables.BExVariable)
        Dim lVarComboBox As ComboBox
        Dim lVarLabel As VariableAndLabel
        lVarComboBox = CType(pDictVarkeyToUi.Item(iVariable.VarKey), ComboBox)
        lVarLabel = CType(lVarComboBox.Tag, VariableAndLabel)
        lVarLabel = New VariableAndLabel(iVariable, lVarLabel.nLabel)
        lVarComboBox.Tag = lVarLabel
        Dim lValue As com.sap.bi.et.analyzer.api.variables.BExMemberSetValue = _
            CType(lVarLabel.nVariable.VariableValues.Item(0), com.sap.bi.et.analyzer.api.variables.BExMemberSetValue)
        adaptMemberSetDropDown(lVarComboBox, com.sap.bi.et.selector.api.SELTPresentation.seltpresKey, False, lValue.Key)
    End Sub

    ''' <summary>
    ''' Applies pPresentationMode everywhere. It writes the mode to the container, checks the one
    ''' matching menu entry and rewrites each control in pListKeyTextControls: group titles through
    ''' DataProviderTextKey, name labels from the variable's name and text, and selectors through
    ''' ChangeDisplayFormat. It then reformats the variant list. Any mode other than the four
    ''' explicit ones is stored in the field as the default mode.
    ''' </summary>
    Private Sub updateKeyTextDisplay()
        pVariables.PresentationMode = pPresentationMode
        ' first disable all menu items
        btnDisplayKey.Checked = False
        btnDisplayKeyText.Checked = False
        btnDisplayText.Checked = False
        btnDisplayTextKey.Checked = False
        btnDisplayDefault.Checked = False
        'set the one item corresponding to the display mode
        Select Case pPresentationMode
            Case com.sap.bi.et.selector.api.SELTPresentation.seltpresKey
                btnDisplayKey.Checked = True
            Case com.sap.bi.et.selector.api.SELTPresentation.seltpresKeyText
                btnDisplayKeyText.Checked = True
            Case com.sap.bi.et.selector.api.SELTPresentation.seltpresText
                btnDisplayText.Checked = True
            Case com.sap.bi.et.selector.api.SELTPresentation.seltpresTextKey
                btnDisplayTextKey.Checked = True
            Case Else
                btnDisplayDefault.Checked = True
                pPresentationMode = com.sap.bi.et.selector.api.SELTPresentation.seltpresDefault '20070724
        End Select

        Dim lControl As Control
        Dim lVariable As com.sap.bi.et.analyzer.api.variables.BExVariable
        Dim lDescription As String
        Dim lIsMandatory As Boolean
        Dim lDispVariableTextNew As String
        Dim lLabel As Label
        Dim lInputControl As System.Windows.Forms.Control
        For Each lControl In pListKeyTextControls
            If TypeOf (lControl) Is GroupBox Then
                Dim lDataProvider As BExVarScreen.DataProviderTextKey
                lDataProvider = CType(lControl.Tag, BExVarScreen.DataProviderTextKey)
                lControl.Text = lDataProvider.getDisplayText(pPresentationMode)
            ElseIf TypeOf (lControl) Is Label Then
                lVariable = CType(lControl.Tag, com.sap.bi.et.analyzer.api.variables.BExVariable)
                lLabel = CType(lControl, Label)
                ' Example: name V1 and text Month in key-text mode give "[V1] Month". A mandatory
                ' variable gets "(*)" appended, giving "[V1] Month(*)", and this untruncated
                ' string becomes the tooltip.
                Select Case pPresentationMode
                    Case com.sap.bi.et.selector.api.SELTPresentation.seltpresKey
                        lDescription = lVariable.Name
                    Case com.sap.bi.et.selector.api.SELTPresentation.seltpresText
                        lDescription = lVariable.Text
                    Case com.sap.bi.et.selector.api.SELTPresentation.seltpresKeyText
                        lDescription = "[" & lVariable.Name & "] " & lVariable.Text
                    Case com.sap.bi.et.selector.api.SELTPresentation.seltpresTextKey
                        lDescription = lVariable.Text & " [" & lVariable.Name & "]"
                    Case Else
                        lDescription = lVariable.Text
                End Select
                lIsMandatory = False
                If lVariable.EntryType = com.sap.bi.et.analyzer.api.variables.BExVariable.VariableEntryType.INPUT_MANDATORY _
                        Or lVariable.EntryType = com.sap.bi.et.analyzer.api.variables.BExVariable.VariableEntryType.INPUT_MANDATORY_AT_RUNTIME Then
                    lDescription = lDescription & "(*)"
                    lIsMandatory = True
                End If
                ' The shortened caption also becomes the accessible name of the variable's input
                ' control, so assistive tools announce what the label shows.
                lDispVariableTextNew = AdjustTextForDisplay(lDescription, lLabel, lIsMandatory)
                lControl.Text = lDispVariableTextNew
                ttpVariableScreen.SetToolTip(lControl, lDescription)
                lInputControl = CType(pDictVarkeyToUi.Item(lVariable.VarKey), System.Windows.Forms.Control)
                If TypeOf lInputControl Is com.sap.bi.et.selector.BExSelectorDialog.SelUICtrlDDBox _
                        OrElse TypeOf lInputControl Is ComboBox OrElse TypeOf lInputControl Is TextBox Then
                    lInputControl.AccessibleName = lDispVariableTextNew
                End If
            ElseIf TypeOf (lControl) Is com.sap.bi.et.selector.BExSelectorDialog.SelUICtrlDDBox Then
                CType(lControl, com.sap.bi.et.selector.BExSelectorDialog.SelUICtrlDDBox).ChangeDisplayFormat(pPresentationMode)
            Else
            End If
        Next
        updateVariantKeyText()
    End Sub

    ''' <summary>
    ''' Reapplies the presentation mode to each variant, sorts the variants into a new list and
    ''' rebinds cmbVariant, restoring the previous selected index and tooltip. The technical flag is
    ''' held during the rebind, so handleVariantChanged ignores the events it raises. Nothing
    ''' happens when variants are not possible, so the explanation entry keeps its text.
    ''' </summary>
    Private Sub updateVariantKeyText()
        'update key parts in cmbVariant
        Dim lNewListSortedVariants As ArrayList
        Dim lVariantInCmb As VariantInComboBox = Nothing
        Dim lCurrentListIndex As Integer
        lNewListSortedVariants = New ArrayList

        If pVariables.Application.areVariantsPossible Then
            For Each lVariantInCmb In pVariantsInComboBox
                lVariantInCmb.setPresentation(pPresentationMode)
                lNewListSortedVariants.Add(lVariantInCmb) 'copy reference to new list
            Next
            ' Sorting uses VariantInComboBox.CompareTo, that is, the variant texts, regardless of
            ' the display mode.
            lNewListSortedVariants.Sort()
            lCurrentListIndex = cmbVariant.SelectedIndex
            pJustSetSelectedForTechnicalReason = True
            pVariantsInComboBox = lNewListSortedVariants
            cmbVariant.DataSource = lNewListSortedVariants
            cmbVariant.ValueMember = cVariantComboBoxKey
            cmbVariant.DisplayMember = cVariantComboBoxDisplayText
            ' The index is restored by position, not by key; because the order depends only on
            ' texts, a list that was already sorted keeps each variant in its place.
            cmbVariant.SelectedIndex = lCurrentListIndex

            If lCurrentListIndex >= 0 Then
                lVariantInCmb = CType(pVariantsInComboBox.Item(lCurrentListIndex), VariantInComboBox)
            End If
            ttpVariableScreen.SetToolTip(cmbVariant, lVariantInCmb.DisplayText)
            pJustSetSelectedForTechnicalReason = False
        End If
    End Sub

    ''' <summary>
    ''' Delete, properties and save need variant support and a selected real variant, one with a
    ''' non-empty key; save-as needs only variant support. Example: with the empty entry selected,
    ''' only save-as is enabled.
    ''' </summary>
    Private Sub updateVariantButtons()
        Dim lbButtonsOn As Boolean = False
        If pVariables.Application.areVariantsPossible _
                AndAlso cmbVariant.SelectedIndex > -1 AndAlso _
                Not CType(cmbVariant.SelectedItem, VariantInComboBox).Key.Equals("") Then
            lbButtonsOn = True
        End If
        btnDelete.Enabled = lbButtonsOn
        btnProperties.Enabled = lbButtonsOn
        btnSaveVariant.Enabled = lbButtonsOn
        btnSaveAs.Enabled = pVariables.Application.areVariantsPossible
    End Sub

    ''' <summary>
    ''' Writes each visible selector's or member set's value as text into its value label, shortened
    ''' to the label width without the mandatory marker, with the full text as tooltip. Text boxes
    ''' have no value label and are skipped. The variable is read through the control's tag, which
    ''' SetVarValuesToUi keeps current, so this should run after that method.
    ''' </summary>
    Private Sub updateValueTexts()
        Dim lCurrentVar As com.sap.bi.et.analyzer.api.variables.BExVariable
        Dim lValueText As String
        Dim lDispText As String
        Dim lVariableAndLabel As VariableAndLabel
        For Each lCurrentVar In pSortedVars.Values
            If lCurrentVar.Personalized = com.sap.bi.et.analyzer.api.variables.BExVariable.VariablePersonalization.PERSONALIZATION_VARIABLE Or pVariables.Application.Properties.ShowPersVariables = True Then
                Select Case lCurrentVar.VarType
                    'nothing to do with texts
                    Case com.sap.bi.et.analyzer.api.variables.BExVariable.VariableType.VAR_e_r_type_variable_input_field, com.sap.bi.et.analyzer.api.variables.BExVariable.VariableType.VAR_e_r_type_time_variable_input_field
                    Case Else
                        If lCurrentVar.ParameterSelection = com.sap.bi.et.analyzer.api.variables.BExVariable.VariableParameterSelection.VAR_parameter_selection_memberset_selection Then
                            lVariableAndLabel = CType(CType(pDictVarkeyToUi.Item(lCurrentVar.VarKey), ComboBox).Tag, VariableAndLabel)
                        Else
                            lVariableAndLabel = CType(CType(pDictVarkeyToUi.Item(lCurrentVar.VarKey), com.sap.bi.et.selector.BExSelectorDialog.SelUICtrlDDBox).Tag, VariableAndLabel)
                        End If
                        lValueText = lVariableAndLabel.nVariable.GetValueAsText(com.sap.bi.et.selector.api.SELTPresentation.seltpresText)
                        lDispText = AdjustTextForDisplay(lValueText, lVariableAndLabel.nLabel, False)
                        ttpVariableScreen.SetToolTip(lVariableAndLabel.nLabel, lValueText)
                        lVariableAndLabel.nLabel.Text = lDispText
                End Select
            End If
        Next
    End Sub

    ''' <summary>
    ''' Validation run before any server call in this form; a False result stops each caller, which
    ''' then shows messages and returns.
    ''' </summary>
    Private Function varsFrontendCheck() As Boolean
        Return pVariables.VarsFrontendCheck(True)
    End Function

    ''' <summary>
    ''' Finds a variant's position in the combo list by key, first exactly and then by the
    ''' uppercased key, so "abc" finds a stored "ABC". It returns -1 when neither matches, which
    ''' clears the selection when assigned to SelectedIndex.
    ''' </summary>
    Private Function getIndexOfVariantKey(ByVal iKey As String) As Integer
        Dim lCount As Integer = -1
        Dim lVariant As VariantInComboBox
        For Each lVariant In pVariantsInComboBox
            lCount = lCount + 1
            If lVariant.Key.Equals(iKey) Then
                Return lCount
            End If
        Next
        lCount = -1
        Dim lUKey As String = iKey.ToUpper
        For Each lVariant In pVariantsInComboBox
            lCount = lCount + 1
            If lVariant.Key.Equals(lUKey) Then
                Return lCount
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Lists each variable of the container that is not part of the given variant. For each
    ''' variable, a data-provider name (empty without an online provider) and the variable name are
    ''' formed, and the entry is kept if the variant's list does not contain an equal one. Equality
    ''' is whatever VariableDetails defines for ArrayList.Contains.
    ''' </summary>
    Friend Function CreateExcludeVariablesList(Optional ByVal iVariantKey As String = "") As ArrayList
        Dim lExcludeList As New ArrayList
        Dim lVariantList As ArrayList
        Dim lNewExcludeVariableInst As com.sap.bi.et.analyzer.api.variables.BExVariables.VariableDetails
        lNewExcludeVariableInst = New com.sap.bi.et.analyzer.api.variables.BExVariables.VariableDetails

        lVariantList = pVariables.GetVariant(iVariantKey)

        Dim lCurrentVar As com.sap.bi.et.analyzer.api.variables.BExVariable

        For Each lCurrentVar In pVariables
            Dim lCurrentVarDataprovider As com.sap.bi.et.analyzer.api.BExDataProvider = _
                GetDataProvider(lCurrentVar.Handle)

            If lCurrentVarDataprovider Is Nothing Then
                lNewExcludeVariableInst.DataProviderName = ""
            Else
                lNewExcludeVariableInst.DataProviderName = lCurrentVarDataprovider.Name
            End If
            lNewExcludeVariableInst.VariableName = lCurrentVar.Name
            If Not lVariantList.Contains(lNewExcludeVariableInst) Then
                lExcludeList.Add(lNewExcludeVariableInst)
            End If
        Next

        Return lExcludeList

    End Function

#End Region

#Region "event handler executed on user event"

    ''' <summary>
    ''' Closes without copying control values into the container, so the variables keep what they
    ''' held before.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        actionStart()
        Me.Close()

        actionEnd()
    End Sub

    ''' <summary>
    ''' Check cycle: copy the controls into the container, validate, let the container check the
    ''' variables and show messages. The rank list, controls and value texts are then refreshed from
    ''' the result. ehContextNeed also calls this directly for dirty node variables.
    ''' </summary>
    Private Sub btnCheck_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCheck.Click
        actionStart()
        SetUiValuesToContainer()

        If varsFrontendCheck() = False Then
            DisplayErrors()
            actionEnd()
            Exit Sub
        End If
        pVariables.CheckVariables(True)
        DisplayErrors()

        fillSortedVarsFromContainer()
        SetVarValuesToUi()
        updateValueTexts()
        actionEnd()

    End Sub

    ''' <summary>
    ''' Deletes the selected variant after confirmation, stopping if the deletion produced messages.
    ''' Otherwise the entry is removed from the list while the technical flag suppresses variant
    ''' handling, and the list is reloaded from the container. Selecting the empty entry only shows
    ''' pending messages and refreshes the buttons.
    ''' </summary>
    Private Sub btnDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        Dim lSelIndex As Integer

        lSelIndex = cmbVariant.SelectedIndex
        If lSelIndex < 0 Then
            Exit Sub
        End If

        actionStart()
        Dim lVariant As VariantInComboBox = CType(cmbVariant.SelectedItem, VariantInComboBox)
        Dim lVarKey As String = lVariant.Key
        Dim lVarText As String = lVariant.Text
        If Not lVarKey.Equals("") Then
            If MsgBoxResult.Yes <> MsgBox(BExVariableTexts.DoYouWantToDeleteV1Variant(lVarText), _
                        MsgBoxStyle.YesNo, BExVariableTexts.DeleteVariant) Then
                actionEnd()
                Exit Sub
            End If
            pVariables.DeleteVariant(lVarKey)
            If pVariables.Application.Messages.Count > 0 Then
                DisplayErrors()
                actionEnd()
                Exit Sub
            End If
            pJustSetSelectedForTechnicalReason = True 'prevent SelectionChangecommitted from acting
            ' The selection is cleared before RemoveAt, so the combo box does not point at the
            ' item being removed while the list changes.
            cmbVariant.SelectedIndex = -1
            pVariantsInComboBox.RemoveAt(lSelIndex)
            cmbVariant.DataSource = pVariantsInComboBox
            cmbVariant.ValueMember = cVariantComboBoxKey
            cmbVariant.DisplayMember = cVariantComboBoxDisplayText
            cmbVariant.SelectedIndex = -1
            pJustSetSelectedForTechnicalReason = False
            ' The reload rebuilds the list from the container; the local removal above only keeps
            ' the combo box consistent until then.
            LoadVariants()
            updateVariantButtons()
            tlbCommands.ReselectControl()
        Else
            DisplayErrors()
            updateVariantButtons()
        End If
        actionEnd()
    End Sub

    ''' <summary>
    ''' Each display-mode menu entry only sets the mode; updateKeyTextDisplay does the rest.
    ''' </summary>
    Private Sub btnDisplayDefault_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDisplayDefault.Click
        pPresentationMode = com.sap.bi.et.selector.api.SELTPresentation.seltpresDefault
        updateKeyTextDisplay()
    End Sub

    Private Sub btnDisplayKey_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDisplayKey.Click
        pPresentationMode = com.sap.bi.et.selector.api.SELTPresentation.seltpresKey
        updateKeyTextDisplay()
    End Sub

    Private Sub btnDisplayKeyText_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDisplayKeyText.Click
        pPresentationMode = com.sap.bi.et.selector.api.SELTPresentation.seltpresKeyText
        updateKeyTextDisplay()
    End Sub

    Private Sub btnDisplayText_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDisplayText.Click
        pPresentationMode = com.sap.bi.et.selector.api.SELTPresentation.seltpresText
        updateKeyTextDisplay()
    End Sub

    Private Sub btnDisplayTextKey_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDisplayTextKey.Click
        pPresentationMode = com.sap.bi.et.selector.api.SELTPresentation.seltpresTextKey
        updateKeyTextDisplay()
    End Sub

    ''' <summary>
    ''' Runs the check cycle, then hands the current selections of each selector and text box, keyed
    ''' by variable, to the personalisation dialog; member-set combo boxes are not passed. After OK
    ''' the whole screen is rebuilt, because the set of visible variables can change. An Abort
    ''' carrying an exception is rethrown here.
    ''' </summary>
    Private Sub btnPersonalize_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPersonalize.Click
        actionStart()
        SetUiValuesToContainer()

        If varsFrontendCheck() = False Then
            DisplayErrors()
            actionEnd()
            Exit Sub
        End If
        pVariables.CheckVariables(True)
        fillSortedVarsFromContainer()
        SetVarValuesToUi()
        updateValueTexts()
        DisplayErrors()

        ' =========ZUM DURCHREICHEN DER AKTUELLEN WERTE AN PERSONALIZE================== 
        Dim lPersoData As Hashtable = New Hashtable
        For Each lControl As Control In pnlVariables.Controls
            If TypeOf lControl Is com.sap.bi.et.selector.BExSelectorDialog.SelUICtrlDDBox Then
                Dim lSelector As com.sap.bi.et.selector.BExSelectorDialog.SelUICtrlDDBox = CType(lControl, com.sap.bi.et.selector.BExSelectorDialog.SelUICtrlDDBox)
                Dim lVarLabel As VariableAndLabel = CType(lControl.Tag, VariableAndLabel)
                Dim lSelValues As com.sap.bi.et.selector.api.ISelFullSelectedValues = lSelector.Selections
                Dim lVarSelected As New BexVarPersonalize.VariableSelections
                lVarSelected.Variable = lVarLabel.nVariable
                lVarSelected.Selections = lSelValues
                lVarSelected.selChanged = False
                ' Hashtable.Add throws on a duplicate key; the dictionary gives each VarKey one
                ' control, so each variable is added once.
                lPersoData.Add(lVarLabel.nVariable, lVarSelected)

            ElseIf TypeOf lControl Is TextBox Then
                Dim lTextBox As TextBox = CType(lControl, TextBox)
                Dim lBexVariable As com.sap.bi.et.analyzer.api.variables.BExVariable = _
                    CType(lTextBox.Tag, com.sap.bi.et.analyzer.api.variables.BExVariable)

                ' Text boxes have no selections of their own, so their text is wrapped as a single
                ' selection with low text and low internal value.
                Dim lSelValues As com.sap.bi.et.selector.api.ISelFullSelectedValues = New com.sap.bi.et.selector.api.SelSelectedValues("dummy")
                Dim lValue As com.sap.bi.et.selector.api.ISelFullSelectedValue = New com.sap.bi.et.selector.api.SelSelectedValue
                lValue.ValueLowText = lTextBox.Text
                lValue.ValueLowInt = lTextBox.Text
                lSelValues.Add(lValue)
                Dim lVarSelected As New BexVarPersonalize.VariableSelections
                lVarSelected.Variable = lBexVariable
                lVarSelected.Selections = lSelValues
                lVarSelected.selChanged = False
                lPersoData.Add(lBexVariable, lVarSelected)

            Else
                'do nothing
            End If

        Next
        '=====================================================================
        ' . IV. Personalization-Maske initalisieren
        '       und die Liste der bisherigen Variablen sowie die Referenz auf sich selbst reinreichen
        Dim lVarPersonalizeDialog As New BexVarPersonalize(pVariables, lPersoData, Me)


        ' . V. Personalizierungsmaske aufrufen
        Dim lDialogResult As DialogResult = lVarPersonalizeDialog.ShowDialog()
        If lDialogResult = DialogResult.OK Then
            fillSortedVarsFromContainer()
            ' Rebuild order: layout first, since it creates the labels and tags that the following
            ' steps write to.
            BuildScreen()
            updateKeyTextDisplay()
            SetVarValuesToUi()
            updateValueTexts()
            DisplayErrors()
        ElseIf lDialogResult = DialogResult.Abort Then
            If TypeOf lVarPersonalizeDialog.Tag Is Exception Then
                Throw CType(lVarPersonalizeDialog.Tag, Exception)
            End If
        End If

        actionEnd()

    End Sub
 
    ''' <summary>
    ''' Opens the save dialog in edit mode for the selected real variant after the check cycle. The
    ''' default flag is preset when the variant's key is the current default variant. The dialog's
    ''' OK event reloads the variants and reselects the saved one, and an Abort carrying an
    ''' exception disposes the dialog before rethrowing. With the empty entry selected, only the
    ''' buttons are refreshed.
    ''' </summary>
    Private Sub btnProperties_Click( _
            ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnProperties.Click
        Dim lSelIndex As Integer
        lSelIndex = cmbVariant.SelectedIndex
        If lSelIndex < 0 Then
            Exit Sub
        End If
        actionStart()
        ' Reads the item by index from pVariantsInComboBox, the combo box's data source, so the
        ' index matches the selected entry.
        Dim lVariant As VariantInComboBox = CType(pVariantsInComboBox.Item(lSelIndex), VariantInComboBox)
        Dim lVarKey As String = lVariant.Key
        If Not lVarKey.Equals("") Then
            SetUiValuesToContainer()
            actionStart()
            SetUiValuesToContainer()
            If varsFrontendCheck() = False Then
                DisplayErrors()
                actionEnd()
                Exit Sub
            End If
            pVariables.CheckVariables(True)
            fillSortedVarsFromContainer()
            SetVarValuesToUi()
            updateValueTexts()

            DisplayErrors()

            pSaveVariantDialog = _
                New BexSaveVariant(pVariables, Me, lVariant.Key, lVariant.Text)
            ' Parsed as (Not (default = "")) And (default = key), so the flag is set only when a
            ' non-empty default equals this variant's key.
            If Not pCurrentDefaultVariant = "" And pCurrentDefaultVariant = lVariant.Key Then
                pSaveVariantDialog.SetDefaultvariant(True)
            Else
                pSaveVariantDialog.SetDefaultvariant(False)
            End If
            AddHandler pSaveVariantDialog.OkPressed, AddressOf ehSaveAsDialogOk

            Dim lDlgStatus As DialogResult

            lDlgStatus = pSaveVariantDialog.ShowDialog()
            If lDlgStatus = DialogResult.Abort Then
                If TypeOf pSaveVariantDialog.Tag Is Exception Then
                    ' In a dialog, exceptions won't be caught. Tunnel this exception to the 1st level 
                    Dim lException As Exception = CType(pSaveVariantDialog.Tag, Exception)
                    pSaveVariantDialog.Dispose()
                    Throw lException
                End If
            End If
            pSaveVariantDialog.Dispose()

        Else
            updateVariantButtons()
        End If
        actionEnd()
    End Sub

    ''' <summary>
    ''' Clears the ordinary and render messages, copies the controls into the container, validates
    ''' and submits. A submitted container closes the dialog with OK; otherwise the messages stay on
    ''' screen and the controls are refreshed from the container's values.
    ''' </summary>
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        actionStart()
        pVariables.Application.Messages.ClearMessages()
        pVariables.Application.Messages.ClearRenderMessages()
        SetUiValuesToContainer()
        If varsFrontendCheck() = False Then
            DisplayErrors()
            actionEnd()
            Exit Sub
        End If
        pVariables.SubmitVariables(True, True)
        DisplayErrors()
        ' Only when the container reports the values as submitted does the dialog close.
        If pVariables.Submitted Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            fillSortedVarsFromContainer()
            SetVarValuesToUi()
            updateValueTexts()
            actionEnd()
        End If

    End Sub

    ''' <summary>
    ''' Overwrites the selected variant with the current values after the check cycle and a
    ''' confirmation. With global variants, the user's edit authority is checked and the variant
    ''' changed in place, with an exclusion list when enhanced saving is on. Without them, the
    ''' variant is deleted and saved again under the same key and text, stopping if the delete
    ''' produced an error. The list is then reloaded and the same key selected again.
    ''' </summary>
    Private Sub btnSaveVariant_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSaveVariant.Click

        If Not isSaveOfVariantPossible Then
            ' When saving is not possible, a warning is added to the application messages and
            ' shown before anything else runs.
            pVariables.Application.Messages.AddNetMessage("Variants can not be saved (see longtext)", _
                Analyzer.API.BExMessage.MessageType.bemtWarning, _
                "BExVarScreen.btnSaveVariant_Click", "015", "RSR_EXCEL_RUNTIME_DE", True, "", "", "", "")
            DisplayErrors()
            Exit Sub
        End If


        Dim lSelIndex As Integer
        lSelIndex = cmbVariant.SelectedIndex
        If lSelIndex < 0 Then
            Exit Sub
        End If
        actionStart()
        Dim lVariant As VariantInComboBox = CType(pVariantsInComboBox.Item(lSelIndex), VariantInComboBox)
        Dim lVarKey As String = lVariant.Key
        If Not lVarKey.Equals("") Then
            SetUiValuesToContainer()
            If varsFrontendCheck() = False Then
                DisplayErrors()
                actionEnd()
                Exit Sub
            End If
            pVariables.CheckVariables(True)
            fillSortedVarsFromContainer()
            SetVarValuesToUi()
            updateValueTexts()
            DisplayErrors()

            '  NEW: update existing variant. Question whether to save
            If MsgBox(BExVariableTexts.DoYouWanttoOverwriteThisVariantWithTheCurrentSettings, _
                    MsgBoxStyle.OkCancel, BExVariableTexts.OverwriteExistingVariant) _
                    = MsgBoxResult.Ok Then
                If com.sap.bi.et.analyzer.api.BExUtil.isActive700_ANA_02_GLOB_VARIANTS Then
                    Dim lEditInfo As com.sap.bi.et.analyzer.api.variables.BExVariables.BExVariantInfo
                    lEditInfo = pVariables.CheckEditVariant(lVariant.Key)
                    If lEditInfo.EditAuth = False Then
                        DisplayErrors()
                        actionEnd()
                        Exit Sub
                    End If

                    ' New switch 
                    If com.sap.bi.et.analyzer.api.BExUtil.isActiveANA_ENH_VARIANT_SAVE Then
                        pVariables.ChangeVariant(lVariant.Key, lVariant.Text, CreateExcludeVariablesList(lVariant.Key))
                    Else
                        pVariables.ChangeVariant(lVariant.Key, lVariant.Text, Nothing)
                    End If
                Else
                    pVariables.DeleteVariant(lVariant.Key) 'consider deleting only when something went wrong!!
                    If pVariables.Application.Messages.WorstMessageType >= com.sap.bi.et.analyzer.api.BExMessage.MessageType.bemtError Then
                        DisplayErrors()
                        actionEnd()
                        Exit Sub
                    End If
                    pVariables.SaveVariant(lVariant.Text, lVariant.Key, Nothing)
                End If

                fillSortedVarsFromContainer()
                LoadVariants()
                ' Reselects by key because the reload rebuilds the list. This assignment is made
                ' without the technical flag, so on the SelectedValueChanged route
                ' handleVariantChanged runs for it.
                cmbVariant.SelectedIndex = getIndexOfVariantKey(lVariant.Key)
            End If
        Else
            updateVariantButtons()
        End If
        DisplayErrors()
        actionEnd()
    End Sub

    ''' <summary>
    ''' Runs the check cycle and opens the save dialog with an empty key and text for a new variant;
    ''' ehSaveAsDialogOk handles the dialog's OK.
    ''' </summary>
    Private Sub btnSaveAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveAs.Click
        If Not isSaveOfVariantPossible Then
            pVariables.Application.Messages.AddNetMessage("Variants can not be saved (see longtext)", _
                Analyzer.API.BExMessage.MessageType.bemtWarning, _
                "BExVarScreen.btnSaveAs_Click", "015", "RSR_EXCEL_RUNTIME_DE", True, "", "", "", "")
            DisplayErrors()
            Exit Sub
        End If
        actionStart()
        SetUiValuesToContainer()
        If varsFrontendCheck() = False Then
            DisplayErrors()
            actionEnd()
            Exit Sub
        End If
        pVariables.CheckVariables(True)
        fillSortedVarsFromContainer()
        SetVarValuesToUi()
        updateValueTexts()
        DisplayErrors()
        pSaveVariantDialog = New BexSaveVariant(pVariables, Me, "", "")
        AddHandler pSaveVariantDialog.OkPressed, AddressOf ehSaveAsDialogOk
        If pSaveVariantDialog.ShowDialog = DialogResult.Abort Then
            If TypeOf pSaveVariantDialog.Tag Is Exception Then
                ' In a dialog, exceptions won't be caught. Tunnel this exception to the 1st level upstream.
                ' The pSaveVariantDialog object must be disposed before we throw the exception
                ' Otherwise, SAP.Frontend.Wnd32 complains captureStdErr about undisposed objects
                Dim lException As Exception = CType(pSaveVariantDialog.Tag, Exception)
                Trace.WriteLine("BExVarScreen.btnSaveAs_Click-01: calling pSaveVariantDialog.Dispose()")
                pSaveVariantDialog.Dispose()
                Trace.WriteLine("BExVarScreen.btnSaveAs_Click-02: throwing " + lException.StackTrace)
                Throw lException
            End If
        End If

        pSaveVariantDialog.Dispose()
        actionEnd()
    End Sub

    ''' <summary>
    ''' Two routes into handleVariantChanged, chosen by one switch. SelectionChangeCommitted fires
    ''' only for changes the user makes, while SelectedValueChanged also fires for changes made in
    ''' code, which is why handleVariantChanged checks the technical flag.
    ''' </summary>
    Private Sub cmbVariant_SelectionChangeCommitted(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbVariant.SelectionChangeCommitted
        If Not com.sap.bi.et.analyzer.api.BExUtil.isActiveANA_VARIANT_F4IMM Then
            Me.handleVariantChanged()
        End If
    End Sub

    Private Sub cmbVariant_SelectedValueChanged(sender As Object, e As EventArgs) Handles cmbVariant.SelectedValueChanged
        If com.sap.bi.et.analyzer.api.BExUtil.isActiveANA_VARIANT_F4IMM Then
            Me.handleVariantChanged()
        End If
    End Sub

    ''' <summary>
    ''' Is called from cmbVariant_SelectionChangeCommitted() or cmbVariant_SelectValueChanged(), depending on 
    ''' isActiveANA_VARIANT_F4IMM(). Constants are checked before this method is called.
    ''' The call conditions in this method are checked for both cases.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub handleVariantChanged()
        Dim lSelIndex As Integer
        ' Rebinding the list in code raises the same events; this flag marks those and stops them
        ' here.
        If pJustSetSelectedForTechnicalReason Then
            Exit Sub
        End If
        If Not pVariables.Application.areVariantsPossible Then
            Exit Sub
        End If
        actionStart()
        lSelIndex = cmbVariant.SelectedIndex
        If lSelIndex > -1 Then
            Dim lVariantKey As String
            Dim lVariant As VariantInComboBox = CType(cmbVariant.SelectedItem, VariantInComboBox)
            lVariantKey = lVariant.Key
            ttpVariableScreen.SetToolTip(cmbVariant, lVariant.DisplayText)
            ' Applying a real variant switches ShowPersVariables on, so all variables become
            ' visible, and rebuilds the screen from the container. The empty entry only updates
            ' the tooltip and the buttons.
            If Not lVariantKey.Equals("") Then
                pVariables.SetVariantValues(lVariantKey)
                pVariables.Application.Properties.ShowPersVariables = True
                fillSortedVarsFromContainer()
                BuildScreen()
                updateKeyTextDisplay()
                SetVarValuesToUi()
                updateValueTexts()
            End If
        End If
        updateVariantButtons()
        actionEnd()
    End Sub

    Private Sub lblMessages_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblMessages.Click
        If Not pMessagePopup Is Nothing Then
            pMessagePopup.ShowDialog()
            lblMessages.Text = "       " & BExVariableTexts.DisplayedMessages
        End If
    End Sub

    ''' <summary>
    ''' Cycles the display mode per click: text, key-text, text-key, key, default, then text again;
    ''' any other mode starts the cycle at text.
    ''' </summary>
    Private Sub prntKeyTextDisplay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles prntKeyTextDisplay.Click
        Select Case pPresentationMode
            Case com.sap.bi.et.selector.api.SELTPresentation.seltpresText
                pPresentationMode = com.sap.bi.et.selector.api.SELTPresentation.seltpresKeyText
            Case com.sap.bi.et.selector.api.SELTPresentation.seltpresKeyText
                pPresentationMode = com.sap.bi.et.selector.api.SELTPresentation.seltpresTextKey
            Case com.sap.bi.et.selector.api.SELTPresentation.seltpresTextKey
                pPresentationMode = com.sap.bi.et.selector.api.SELTPresentation.seltpresKey
            Case com.sap.bi.et.selector.api.SELTPresentation.seltpresKey
                pPresentationMode = com.sap.bi.et.selector.api.SELTPresentation.seltpresDefault
            Case Else
                pPresentationMode = com.sap.bi.et.selector.api.SELTPresentation.seltpresText
        End Select
        updateKeyTextDisplay()
    End Sub

    ''' <summary>
    ''' Answers a selector's request for a context by building a new one from the current container
    ''' state. Control values are copied into the container, and value-help parameters and the
    ''' active hierarchy are fetched for the variable. A fresh factory context then receives the
    ''' selector's selection object, the hierarchy details, the current selections and the display
    ''' mode. For editable node variables a pending change is checked first, and a particular check
    ''' error marks the selector as erroneous and ends the method.
    ''' </summary>
    Private Sub ehContextNeed(ByVal iSender As Object)
        Dim lResultF4Parameters As com.sap.bi.et.selector.api.SelVHParameters
        Dim lCurrentAddinSelector As com.sap.bi.et.selector.BExSelectorDialog.SelUICtrlDDBox
        Dim lVariable As com.sap.bi.et.analyzer.api.variables.BExVariable
        Dim lNewSelectorContext As com.sap.bi.et.selector.api.SelContext
        Dim lActiveHierarchy As com.sap.bi.et.analyzer.api.variables.BExVariables.ActiveHierarchy
        Dim lHierarchyDate As Date
        lActiveHierarchy = New com.sap.bi.et.analyzer.api.variables.BExVariables.ActiveHierarchy

        lCurrentAddinSelector = CType(iSender, com.sap.bi.et.selector.BExSelectorDialog.SelUICtrlDDBox)
        lVariable = CType(lCurrentAddinSelector.Tag, VariableAndLabel).nVariable
        If com.sap.bi.et.analyzer.api.BExUtil.isActiveANA_MAN_HIER_INPUT AndAlso lVariable.VarType = com.sap.bi.et.analyzer.api.variables.BExVariable.VariableType.VAR_e_r_type_hierarchy_node AndAlso lCurrentAddinSelector.IsHierEditable Then
            If lVariable.IsDirty Then
                btnCheck_Click(Nothing, Nothing)
            End If

            If pVariables.Application.Messages.Count > 0 AndAlso pVariables.Application.Messages.WorstMessageType >= Analyzer.API.BExMessage.MessageType.bemtError Then
                For Each lMessage As com.sap.bi.et.analyzer.api.BExMessage In pVariables.Application.Messages
                    ' Only the message whose Arbgb and TextNR equal the compared values marks the
                    ' selector; other errors fall through and a context is built anyway. Clearing
                    ' the messages keeps them from being shown later.
                    If lMessage.Arbgb = "BRAIN" And lMessage.TextNR = "643" Then
                        lCurrentAddinSelector.ContainsErrors = True
                        pVariables.Application.Messages.ClearAll()
                        Exit Sub
                    End If
                Next

            End If
        End If

        SetUiValuesToContainer()
        lResultF4Parameters = pVariables.GetF4Parameters(lVariable.VarKey, lActiveHierarchy, True)
        ' A successful fetch clears any error mark left by an earlier request.
        lCurrentAddinSelector.ContainsErrors = False

        'check HierarchyDate and convert it to a Date
        Dim lDateTimeFormatInfoCurrent As New System.Globalization.DateTimeFormatInfo
        ' With ShortDatePattern set to yyyyMMdd, the standard format "d" parses an eight-digit
        ' date string, and a string in another form makes ParseExact throw. An empty or missing
        ' hierarchy date leaves lHierarchyDate at its default value.
        lDateTimeFormatInfoCurrent.ShortDatePattern = "yyyyMMdd"
        If Not lActiveHierarchy.HierDate Is Nothing AndAlso Not lActiveHierarchy.HierDate = "" Then
            lHierarchyDate = Date.ParseExact(lActiveHierarchy.HierDate, "d", lDateTimeFormatInfoCurrent)
        End If

        ' Hierarchy variables get a context without hierarchy name, version, date or SID and pick
        ' from hierarchy metadata; all other types are bound to the active hierarchy.
        If lVariable.VarType = com.sap.bi.et.analyzer.api.variables.BExVariable.VariableType.VAR_e_r_type_hierarchy Then
            lNewSelectorContext = com.sap.bi.et.selector.api.SELContextFactory.GetDefaultContext( _
                lCurrentAddinSelector.SelectorContext.SelectionObject, lResultF4Parameters, _
                "", "", Nothing, "", "")
            lNewSelectorContext.SelectorType = com.sap.bi.et.selector.api.SELTSelectorType.seltypHIERARCHY
            lNewSelectorContext.ValueSource = New com.sap.bi.et.selector.api.SelHierMetaData
        Else
            lNewSelectorContext = com.sap.bi.et.selector.api.SELContextFactory.GetDefaultContext( _
                lCurrentAddinSelector.SelectorContext.SelectionObject, lResultF4Parameters, _
                lActiveHierarchy.Name, lActiveHierarchy.Version, lHierarchyDate, "", lActiveHierarchy.HierSID.ToString)
        End If
        lNewSelectorContext.SelectionObject.MaxRows = 100
        Dim lSelection As com.sap.bi.et.selector.api.ISelFullSelectedValue
        For ix As Integer = 0 To lCurrentAddinSelector.Selections.Count - 1
            lSelection = lCurrentAddinSelector.Selections(ix)
            ' Selections are relabelled before being handed to the new context: with the active
            ' hierarchy name and high flag, or with !FLATLIST and the low flag when no hierarchy
            ' name is set.
            If lActiveHierarchy.Name Is Nothing Then
                lSelection.HierName = "!FLATLIST"
                lSelection.HierNameFlag = com.sap.bi.et.selector.api.SELTLowHighFlag.seltlowhighLOW
            Else
                lSelection.HierName = lActiveHierarchy.Name
                lSelection.HierNameFlag = com.sap.bi.et.selector.api.SELTLowHighFlag.seltlowhighHIGH
            End If
        Next

        lNewSelectorContext.Selections = lCurrentAddinSelector.Selections

        lNewSelectorContext.DisplayFormat = pPresentationMode
        lNewSelectorContext.AllowExternalInput = True
        ' Applies the same node-variable editability switches as buildUiElements to the selector.
        If lVariable.VarType = com.sap.bi.et.analyzer.api.variables.BExVariable.VariableType.VAR_e_r_type_hierarchy_node Then
            If com.sap.bi.et.analyzer.api.BExUtil.isActiveANA_MAN_HIER_INPUT Then
                lNewSelectorContext.AllowExternalInput = True 'for BUG 36260
                lCurrentAddinSelector.IsEditable = True
                lCurrentAddinSelector.IsHierEditable = True
            Else
                lCurrentAddinSelector.IsEditable = False

            End If
        Else
            If com.sap.bi.et.analyzer.api.BExUtil.isActiveANA_MAN_HIER_INPUT AndAlso com.sap.bi.et.analyzer.api.BExUtil.isActiveANA_NODE_VAR_RESOLVE Then
                lCurrentAddinSelector.IsVarNodeToResolve = True
            End If
        End If

        ' Contains patterns are set here as GetSelectorContext sets them for this case, since this
        ' context is built anew by the factory.
        If lVariable.VarType = com.sap.bi.et.analyzer.api.variables.BExVariable.VariableType.VAR_e_r_type_fix_values AndAlso _
                lVariable.ParameterSelection = com.sap.bi.et.analyzer.api.variables.BExVariable.VariableParameterSelection.VAR_parameter_selection_multiple_value_selection Then
            lNewSelectorContext.AllowContainsPattern = True
        End If

        lCurrentAddinSelector.SelectorContext = lNewSelectorContext
        lCurrentAddinSelector.SelectorContext.SelectionObject.MetaDataLoaded = False

    End Sub 'ehContextNeed    

    ''' <summary>
    ''' A selection change in any selector invalidates the metadata of every visible selector.
    ''' </summary>
    Private Sub ehSelectionChanged(ByVal iSender As Object)
        invalidateSelectorContexts()
    End Sub

    ''' <summary>
    ''' Ignores events raised while adaptMemberSetDropDown rebinds. A user choice re-sorts the list
    ''' by key, keeps the chosen key selected and then invalidates all selector metadata.
    ''' </summary>
    Private Sub ehMemberSetSelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim lVarComboBox As ComboBox
        Dim lVarLabel As VariableAndLabel
        lVarComboBox = CType(sender, ComboBox)
        lVarLabel = CType(lVarComboBox.Tag, VariableAndLabel)
        If lVarLabel.nIgnoreNextUiEvent Then
            Exit Sub
        End If
        adaptMemberSetDropDown(lVarComboBox, _
            com.sap.bi.et.selector.api.SELTPresentation.seltpresKey, True)

        invalidateSelectorContexts()
    End Sub

    ''' <summary>
    ''' On click the list is re-sorted for the current display mode, keeping the selected key; after
    ''' a selection ehMemberSetSelectionChanged sorts it by key again.
    ''' </summary>
    Private Sub ehMemberSetClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim lVarComboBox As ComboBox
        lVarComboBox = CType(sender, ComboBox)
        adaptMemberSetDropDown(lVarComboBox, pPresentationMode, True)
    End Sub

    ''' <summary>
    ''' Reloads the list after the save dialog's OK and selects the saved key under the technical
    ''' flag, so selecting it does not load the variant's values into the screen again.
    ''' </summary>
    Private Sub ehSaveAsDialogOk(ByVal iKey As String, ByVal iDescription As String)
        LoadVariants()
        pJustSetSelectedForTechnicalReason = True
        cmbVariant.SelectedIndex = getIndexOfVariantKey(iKey)
        pJustSetSelectedForTechnicalReason = False
        updateVariantButtons()
    End Sub

#End Region

#Region "events handled by the UI object"

    ''' <summary>
    ''' Shows construction-time messages once, on the first activation while a connection exists;
    ''' later activations do nothing.
    ''' </summary>
    Private Sub BExVarScreen_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        If com.sap.bi.et.Communication.CommunicationFactory.Connected AndAlso pErrorsShownAfterShow = False Then
            pErrorsShownAfterShow = True
            DisplayErrors()
        End If
    End Sub

    ''' <summary>
    ''' Builds the layout first, because the later steps write to the labels and tags it creates. It
    ''' then loads the variants and the default variant, fills controls and texts and applies the
    ''' display mode. With a non-empty query table, the check runs once through the check button and
    ''' pProcessCounter is set to 2, ending the table fallback.
    ''' </summary>
    Private Sub BExVarScreen_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        BuildScreen()
        LoadVariants()
        If com.sap.bi.et.analyzer.api.BExUtil.isActive700_ANA_02_GLOB_VARIANTS Then
            getDefaultVariant()
        End If
        updateVariantButtons()
        SetVarValuesToUi()
        updateValueTexts()
        updateKeyTextDisplay()
        If pProcessCounter < 2 And Not pQueryVariable Is Nothing Then
            If pQueryVariable.Rows.Count > 0 Then
                btnCheck.PerformClick()
                pProcessCounter = 2
            End If
        End If

    End Sub
#End Region

#Region "private classes"
    ''' <summary>
    ''' Tag of selectors and member-set combo boxes, pairing the variable with the value label to
    ''' its right. The pair is replaced, not edited, when the variable object changes;
    ''' nIgnoreNextUiEvent is the re-entrancy guard used by adaptMemberSetDropDown.
    ''' </summary>
    Private Class VariableAndLabel
        Public ReadOnly nVariable As com.sap.bi.et.analyzer.api.variables.BExVariable
        Public ReadOnly nLabel As Label
        Public nIgnoreNextUiEvent As Boolean
        Public Sub New(ByVal iVariable As com.sap.bi.et.analyzer.api.variables.BExVariable, ByVal iLabel As Label)
            nVariable = iVariable
            nLabel = iLabel
        End Sub
    End Class

    ''' <summary>
    ''' Tag of a group box. It captures the data provider's name, query name and query text at
    ''' creation and formats the group title for a display mode.
    ''' </summary>
    Private Class DataProviderTextKey
        'provides DisplayText

        Private pDataProvider As com.sap.bi.et.analyzer.api.BExDataProvider
        Private pDpName, pQueryName, pQueryText As String
        Public Sub New(ByVal iDp As com.sap.bi.et.analyzer.api.BExDataProvider)
            pDataProvider = iDp
            If Not iDp Is Nothing Then
                pDpName = iDp.Name
                pQueryName = iDp.Query
                ' An empty query description falls back to the query name.
                If Not iDp.Request.Properties.QueryDescription = "" Then
                    pQueryText = iDp.Request.Properties.QueryDescription
                Else
                    pQueryText = pQueryName
                End If
            End If
        End Sub

        Public ReadOnly Property dataProvider() As com.sap.bi.et.analyzer.api.BExDataProvider
            Get
                Return pDataProvider
            End Get
        End Property

        ''' <summary>
        ''' Nothing as data provider stands for variables without an online provider and is titled
        ''' with the common-variables text. View assignments use view key and text, others the
        ''' query, with the provider name and " - " in front. Example: provider DP1 and query Q1
        ''' with an empty description give "DP1 - Q1" in text mode.
        ''' </summary>
        Public Function getDisplayText(ByVal iPresentation As Integer) As String
            Dim lDpPresentationText As String
            If pDataProvider Is Nothing Then
                Return BExVariableTexts.CommonVariables
            End If
            If pDataProvider.AssignmentType = com.sap.bi.et.analyzer.api.BExDataProvider.BExAssignmentType.BEXDP_AT_VIEW Then
                Select Case iPresentation
                    Case com.sap.bi.et.selector.api.SELTPresentation.seltpresKey
                        lDpPresentationText = pDataProvider.View
                    Case com.sap.bi.et.selector.api.SELTPresentation.seltpresText
                        lDpPresentationText = pDataProvider.ViewText
                    Case com.sap.bi.et.selector.api.SELTPresentation.seltpresKeyText
                        lDpPresentationText = "[" & pDataProvider.View & "] " & pDataProvider.ViewText
                    Case com.sap.bi.et.selector.api.SELTPresentation.seltpresTextKey
                        lDpPresentationText = pDataProvider.ViewText & " [" & pDataProvider.View & "]"
                    Case Else
                        lDpPresentationText = pDataProvider.ViewText
                End Select
            Else
                Select Case iPresentation
                    Case com.sap.bi.et.selector.api.SELTPresentation.seltpresKey
                        lDpPresentationText = pQueryName
                    Case com.sap.bi.et.selector.api.SELTPresentation.seltpresText
                        lDpPresentationText = pQueryText
                    Case com.sap.bi.et.selector.api.SELTPresentation.seltpresKeyText
                        lDpPresentationText = "[" & pQueryName & "] " & pQueryText
                    Case com.sap.bi.et.selector.api.SELTPresentation.seltpresTextKey
                        lDpPresentationText = pQueryText & " [" & pQueryName & "]"
                    Case Else
                        lDpPresentationText = pQueryText
                End Select
            End If
            lDpPresentationText = pDpName & " - " & lDpPresentationText
            Return lDpPresentationText
        End Function

    End Class
#End Region

End Class
