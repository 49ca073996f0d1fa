' Supplies the user-facing strings for the variable and variant dialogs as shared read-only
' properties of a class that keeps no state. Every getter makes one call to BWTextReport with a
' text-pool name, a three-digit key within that pool and an English literal, and returns that
' call's result unchanged, so each access repeats the call. Three pools are used. The keys 010,
' 011 and 013 each appear in more than one pool, so a key identifies a text only together with its
' pool. The four getters that take a name also pass that value as a fourth argument after building
' it into the literal.
Imports com.sap.bi.et.Communication.BExTextPool

''' <summary>
''' Friend and NotInheritable with only Shared members, so callers in the assembly read texts as
''' BExVariableTexts.Cancel and similar, and nothing is held per instance or inherited.
''' </summary>
Friend NotInheritable Class BExVariableTexts

    ''' <summary>
    ''' Keys are passed as strings, not numbers, so leading zeros such as those in "068" or "004"
    ''' are part of the value and must be kept when an entry is added or edited.
    ''' </summary>
    Friend Shared ReadOnly Property AvailableVariants() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT", "117", "Available Variants")
        End Get
    End Property

    Friend Shared ReadOnly Property AvailableVariables() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT", "120", "Available Variables")
        End Get
    End Property

    Friend Shared ReadOnly Property Cancel() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT", "124", "Cancel")
        End Get
    End Property

    Friend Shared ReadOnly Property Check() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT", "123", "Check")
        End Get
    End Property

    Friend Shared ReadOnly Property CommonVariables() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT", "184", "Common Variables")
        End Get
    End Property

    ''' <summary>
    ''' This is the first getter to use RSR_BEXANALYZER_TEXT_DE instead of RSR_BEXANALYZER_TEXT. Its
    ''' key is read only within that pool, so moving a property to the other pool changes which
    ''' entry its number selects.
    ''' </summary>
    Friend Shared ReadOnly Property ConfirmationDialog() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT_DE", "004", "Confirmation Dialog")
        End Get
    End Property

    ''' <summary>
    ''' The brackets let the keyword Default serve as the property name.
    ''' </summary>
    Friend Shared ReadOnly Property [Default]() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT", "142", "Default")
        End Get
    End Property

    Friend Shared ReadOnly Property DeleteVariant() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT", "127", "Delete Variant")
        End Get
    End Property

    Friend Shared ReadOnly Property Description() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT", "135", "Description")
        End Get
    End Property

    ''' <summary>
    ''' This entry, together with Key (010), Text (011), TextAndKey (012) and KeyAndText (013),
    ''' comes from RSOBJS_DIALOGTEXTS. Judging by their literals, "Key" in these names means
    ''' technical names and "Text" means descriptions.
    ''' </summary>
    Friend Shared ReadOnly Property DisplayKeyText() As String
        Get
            Return BWTextReport("RSOBJS_DIALOGTEXTS", "009", "Display Descriptions / Technical Names")
        End Get
    End Property

    Friend Shared ReadOnly Property DisplayTechnicalNamesAndDescriptions() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT", "138", "Display Technical Names and Desciptions")
        End Get
    End Property

    Friend Shared ReadOnly Property DoNotDisplayTechnicalNames() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT", "137", "Do Not Display Technical Names")
        End Get
    End Property

    ''' <summary>
    ''' Called with an argument, for example DoYouWantToDeleteV1Variant("Q1"). The name is used
    ''' twice: built into the literal, giving "Do you want to delete variant 'Q1'?", and passed
    ''' again as the fourth argument. VB string + treats Nothing as empty, so Nothing yields
    ''' "variant ''?" in the literal rather than failing here.
    ''' </summary>
    Friend Shared ReadOnly Property DoYouWantToDeleteV1Variant(ByVal iVariantName As String) As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT", "155", "Do you want to delete variant '" + iVariantName + "'?", iVariantName)
        End Get
    End Property

    Friend Shared ReadOnly Property DoYouWanttoOverwriteThisVariantWithTheCurrentSettings() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT", "161", "Do you want to overwrite this variant with the current settings?")
        End Get
    End Property

    Friend Shared ReadOnly Property Help() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT", "125", "Help")
        End Get
    End Property

    ''' <summary>
    ''' Same pool and key range as DisplayKeyText; the four display-mode texts differ only in key
    ''' and literal.
    ''' </summary>
    Friend Shared ReadOnly Property Key() As String
        Get
            Return BWTextReport("RSOBJS_DIALOGTEXTS", "010", "Technical Names only")
        End Get
    End Property

    Friend Shared ReadOnly Property KeyAndText() As String
        Get
            Return BWTextReport("RSOBJS_DIALOGTEXTS", "013", "Technical Names and Descriptions")
        End Get
    End Property

    Friend Shared ReadOnly Property ListOfVariantsForUser() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT", "139", "List of Variants for User")
        End Get
    End Property

    Friend Shared ReadOnly Property MessageClass() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT", "148", "Message Class")
        End Get
    End Property

    Friend Shared ReadOnly Property MessageNumber() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT", "149", "Message Number")
        End Get
    End Property

    Friend Shared ReadOnly Property ModifySelections() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT", "122", "Modify Selections ...")
        End Get
    End Property

    Friend Shared ReadOnly Property MovePersonalizedVariableToAvailableVariableCollection() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT", "129", "Move Personalized Variable to Available Variable Collection")
        End Get
    End Property

    Friend Shared ReadOnly Property MoveSelectedVariableToPersonalizedVariableCollection() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT", "130", "Move Selected Variable to Personalized Variable Collection")
        End Get
    End Property

    Friend Shared ReadOnly Property Name() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT", "152", "Name")
        End Get
    End Property

    ''' <summary>
    ''' The value is inserted without quotes, unlike the variant-name texts. For example, "DP_1"
    ''' gives "No variants possible, because DP_1 has not assigned an object", and the same value is
    ''' also passed on as the fourth argument.
    ''' </summary>
    Friend Shared ReadOnly Property NoVariantsPossibleDataProvider(ByVal iDataProvider As String) As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT_DE", "010", "No variants possible, because " + iDataProvider + " has not assigned an object", iDataProvider)
        End Get
    End Property

    ''' <summary>
    ''' This is one of three separate "no variants" texts in the _DE pool (010, 035 and 011). They
    ''' cover a data provider without an assigned object, no data provider selected and an unsaved
    ''' workbook, so a caller must pick the one matching its case.
    ''' </summary>
    Friend Shared ReadOnly Property NoVariantsPossibleNoDataProvider() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT_DE", "035", "No variants possible, because no Dataprovider is selected as parent object")
        End Get
    End Property

    Friend Shared ReadOnly Property NoVariantsPossibleWorkbook() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT_DE", "011", "No variants possible, because workbook has not yet been saved to server")
        End Get
    End Property

    Friend Shared ReadOnly Property Ok() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT", "119", "OK")
        End Get
    End Property

    Friend Shared ReadOnly Property OverwriteExistingVariant() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT", "154", "Overwrite Existing Variant")
        End Get
    End Property

    Friend Shared ReadOnly Property PersonalizeVariables() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT", "118", "Personalize Variables ...")
        End Get
    End Property

    Friend Shared ReadOnly Property PersonalizedVariables() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT", "121", "Personalized Variables")
        End Get
    End Property

    Friend Shared ReadOnly Property PersonalizedVariablesDoNotAppearOnAnyVariableScreensAnymore() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT", "132", "Personalized Variables do not Appear on any Variable Screens Anymore")
        End Get
    End Property

    Friend Shared ReadOnly Property Properties() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT", "162", "Properties...")
        End Get
    End Property

    Friend Shared ReadOnly Property SaveAsNewVariant() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT", "153", "Save as New Variant...")
        End Get
    End Property

    ''' <summary>
    ''' The Ttp and non-Ttp getters are distinct entries with different literals:
    ''' SaveSettingForInitialVariantTtp uses 014 and SaveSettingForInitialVariant uses 013, and
    ''' likewise SaveVariantTtp uses 019 and Save uses 020. Changing one of them does not affect its
    ''' partner.
    ''' </summary>
    Friend Shared ReadOnly Property SaveSettingForInitialVariantTtp() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT_DE", "014", "Save setting default variant")
        End Get
    End Property

    Friend Shared ReadOnly Property SaveSettingForInitialVariant() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT_DE", "013", "Save default")
        End Get
    End Property

    Friend Shared ReadOnly Property Save() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT_DE", "020", "Save")
        End Get
    End Property

    Friend Shared ReadOnly Property SaveVariantTtp() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT_DE", "019", "Save Variant")
        End Get
    End Property

    Friend Shared ReadOnly Property Selections() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT", "134", "Selections")
        End Get
    End Property

    ''' <summary>
    ''' The new-variant and edit-variant window titles are adjacent keys 017 and 018 in the _DE
    ''' pool.
    ''' </summary>
    Friend Shared ReadOnly Property SaveWindowTitleNew() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT_DE", "017", "Create new variant")
        End Get
    End Property

    Friend Shared ReadOnly Property SaveWindowTitleEdit() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT_DE", "018", "Edit variant")
        End Get
    End Property

    Friend Shared ReadOnly Property SelectValuesForVariables() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT", "133", "Select Values for Variables")
        End Get
    End Property

    Friend Shared ReadOnly Property ShowPersonalizedVariablesInVariableScreen() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT", "141", "Show Personalized Variables in Variable Screen")
        End Get
    End Property

    Friend Shared ReadOnly Property StartWithTheseValuesNextTime() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT", "126", "Start With These Values Next Time")
        End Get
    End Property

    ''' <summary>
    ''' SubtitleErrorPopup (150) and TitleErrorPopup (151) come from the main pool. ThereAreMessages
    ''' uses 064 in the _DE pool, so the similar wordings are independent entries.
    ''' </summary>
    Friend Shared ReadOnly Property SubtitleErrorPopup() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT", "150", "There are messages")
        End Get
    End Property

    Friend Shared ReadOnly Property TechnicalName() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT", "136", "Technical Name")
        End Get
    End Property

    Friend Shared ReadOnly Property Text() As String
        Get
            Return BWTextReport("RSOBJS_DIALOGTEXTS", "011", "Descriptions only")
        End Get
    End Property

    Friend Shared ReadOnly Property TextAndKey() As String
        Get
            Return BWTextReport("RSOBJS_DIALOGTEXTS", "012", "Descriptions and Technical Names")
        End Get
    End Property

    Friend Shared ReadOnly Property TitleErrorPopup() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT", "151", "Messages")
        End Get
    End Property

    ''' <summary>
    ''' Like the other parameterless getters, this passes only pool, key and literal, so
    ''' BWTextReport receives three arguments here.
    ''' </summary>
    Friend Shared ReadOnly Property Type() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT", "147", "Type")
        End Get
    End Property

    ''' <summary>
    ''' UseAsDefaultVariant (015) and SaveAsUserVariant (016) are consecutive _DE keys, placed
    ''' beside the other save-option texts 013 and 014.
    ''' </summary>
    Friend Shared ReadOnly Property UseAsDefaultVariant() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT_DE", "015", "Use as default variant")
        End Get
    End Property
    Friend Shared ReadOnly Property SaveAsUserVariant() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT_DE", "016", "Save as user variant")
        End Get
    End Property
    ''' <summary>
    ''' The literal ends with a space after the period; with "A" it becomes "Variant 'A' already
    ''' exists. ". The name is also passed as the fourth argument, as in the other parameterized
    ''' getters.
    ''' </summary>
    Friend Shared ReadOnly Property VariantAlreadyExists(ByVal iVariantName As String) As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT", "160", "Variant '" + iVariantName + "' already exists. ", iVariantName)
        End Get
    End Property


    ''' <summary>
    ''' This has the same parameter and wording start as VariantAlreadyExists but comes from the _DE
    ''' pool with key 003. With "A", the literal reads "Variant 'A' already exists. Save anyway?".
    ''' </summary>
    Friend Shared ReadOnly Property VariantAlreadyExistsSaveAnyway(ByVal iVariantName As String) As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT_DE", "003", "Variant '" + iVariantName + "' already exists. Save anyway?", iVariantName)
        End Get
    End Property


    Friend Shared ReadOnly Property YouCanPersonalizeSingleVariablesWithASpecificSelection() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT", "131", "You can Personalize Single Variables With a Specific Selection")
        End Get
    End Property

    ''' <summary>
    ''' ThereAreMessages (064) and DisplayedMessages (065) are a consecutive pair in the _DE pool,
    ''' kept apart from the main-pool message popup texts 150 and 151.
    ''' </summary>
    Friend Shared ReadOnly Property ThereAreMessages() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT_DE", "064", "There are Messages. Click to Display")
        End Get
    End Property

    Friend Shared ReadOnly Property DisplayedMessages() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT_DE", "065", "Already Displayed Messages")
        End Get
    End Property

    ''' <summary>
    ''' SelectVariablesForExclusion (068) and ExcludeValue (069) sit in the main pool. Their keys
    ''' are below every other main-pool key used here, so the pool's numbering is not ordered the
    ''' way the properties are listed.
    ''' </summary>
    Friend Shared ReadOnly Property SelectVariablesForExclusion() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT", "068", "Select Variables For Exclusion")
        End Get
    End Property

    ''' <summary>
    ''' DataProviderName uses 183 and CommonVariables uses 184 in the main pool, two adjacent keys
    ''' spread across the class.
    ''' </summary>
    Friend Shared ReadOnly Property DataProviderName() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT", "183", "Data Provider Name")
        End Get
    End Property

    Friend Shared ReadOnly Property ExcludeValue() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT", "069", "Exclude Value")
        End Get
    End Property

    ''' <summary>
    ''' Key "970" is passed unchanged like the others. A new text follows the same shape: one shared
    ''' read-only getter with a key unused in its chosen pool and an English literal.
    ''' </summary>
    Friend Shared ReadOnly Property VariableName() As String
        Get
            Return BWTextReport("RSR_BEXANALYZER_TEXT", "970", "Variable Name")
        End Get
    End Property

End Class
