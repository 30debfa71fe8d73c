' Wraps a modal record-search window as a designer component. Its properties hold search, layout,
' shortcut-key and localized-text settings. ShowDialog passes this instance to a new
' BrowseDialogWindow, shows that window modally and, when the user accepts, moves
' BusinessObjectToPopulate to the chosen record. Events from the window reach consumers through
' small handlers that re-raise them from this component. The protected OnX methods raise the
' remaining search events and can be overridden. Private ResetX and ShouldSerializeX pairs tell
' the Windows Forms designer which values differ from their defaults, and every ShouldSerializeX
' returns False when the instance is a subclass. Window size and splitter positions are kept under
' RegistryKey by RetrieveUserSettings and SaveUserSettings, which are meant to be overridden
' together.
Imports VelmeNex.StrataFrame.Win32
Imports VelmeNex.StrataFrame.Business

Namespace UI.Windows.Forms

    ''' <summary>
    ''' Object used to generate and run a browse window
    ''' </summary>
    <Drawing.ToolboxBitmapAttribute(GetType(IconFinder), "BrowseDialog.bmp"), _
       System.ComponentModel.DefaultEvent("RowPopulating")> _
    Public Class BrowseDialog
        Inherits BrowseDialogBase

#Region "Component Designer generated code "

        ''' <summary>
        ''' Designer overload. It chains to the parameterless constructor so InitializeComponent
        ''' runs first, then registers with the supplied container. Under IContainer rules, the
        ''' container then disposes this component when the container itself is disposed. A Nothing
        ''' container fails at the Add call, after the rest of construction has already run.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()> _
        Public Sub New(ByVal Container As System.ComponentModel.IContainer)
            MyClass.New()

            'Required for Windows.Forms Class Composition Designer support
            Container.Add(Me)
        End Sub

        ''' <summary>
        ''' Runs BrowseDialogBase's constructor first. In Visual Basic, the field initializers below
        ''' run right after that call, including every Localization lookup for the default texts. So
        ''' by the time InitializeComponent creates the components container, all backing fields
        ''' already hold their starting values.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()> _
        Public Sub New()
            MyBase.New()

            'This call is required by the Component Designer.
            InitializeComponent()

        End Sub

        'UserControl overrides dispose to clean up the component list.
        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' On explicit disposal only the reference to the business object is cleared, so this
            ' component stops holding it. The business object itself is not disposed here.
            If disposing Then
                'set references to null
                _BusinessObject = Nothing
            End If

            ' Disposes the designer container and then lets the base class release its own
            ' resources. On a finalizer-driven call (disposing False) both guarded blocks are
            ' skipped and only the base call runs.
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        'Required by the Component Designer
        Private components As System.ComponentModel.IContainer

        'NOTE: The following procedure is required by the Component Designer
        'It can be modified using the Component Designer.  Do not modify it
        'using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            components = New System.ComponentModel.Container
        End Sub

#End Region

#Region "Declares"
        ''' <summary>
        ''' Backing fields for the public properties. Where a ResetX and ShouldSerializeX pair
        ''' exists further down, it encodes its own idea of the default. When an initial value here
        ''' is changed, the matching pair, and any DefaultValue attribute on the property, has to
        ''' change with it. Otherwise the designer would write or omit the wrong values.
        ''' </summary>
        Private _IgnoreTableMappingAndIncludeAllFieldsInResults As Boolean
        Private _AllowClearButton As Boolean = True
        Private _AdvancedOptionsInitiallyShown As Boolean = False
        ''' <summary>
        ''' Protected so subclasses can reach the business object directly. It is typed as
        ''' BusinessLayer while the public property exposes BusinessLayerBase; the setter's cast is
        ''' what keeps this field a BusinessLayer or Nothing.
        ''' </summary>
        Protected _BusinessObject As BusinessLayer = Nothing
        ''' <summary>
        ''' A fresh collection per instance, so two dialogs never share search fields.
        ''' ResetSearchFields empties this same object instead of replacing it, whereas the
        ''' SearchFields setter swaps in a different collection.
        ''' </summary>
        Private _SearchFieldCollection As New SearchFieldCollection
        ''' <summary>
        ''' These Localization lookups run once per instance, during construction. A text changed in
        ''' the lookup source later is not picked up by an existing instance until the matching
        ''' ResetX method runs the lookup again.
        ''' </summary>
        Private _HeaderTitle As String = Localization.RetrieveTextValue("UI_BrowseHeaderTitle", "Record Browse")
        Private _HeaderDesc As String = Localization.RetrieveTextValue("UI_BrowseHeaderDetailText", "Enter the search criteria below to find the desired records.")
        Private _HeaderImage As Image = Nothing
        Private _BusinessObjectType As String = ""
        ''' <summary>
        ''' Nothing means no custom layout has been supplied; ShouldSerializeFormLayout writes the
        ''' property only when this is non-null.
        ''' </summary>
        Private _FormLayout As BrowseDialogLayoutSettings = Nothing
        ''' <summary>
        ''' Starts as an empty settings object rather than Nothing. On a fresh instance,
        ''' ShouldSerializeBrowseResultsLayout can therefore read its BrowseColumns and
        ''' DisplayFieldNames counts directly.
        ''' </summary>
        Private _BrowseResultsLayout As BrowseResultsPopulationSettings = New BrowseResultsPopulationSettings
        Private _AdvancedOptions As Boolean = True
        Private _BrowseResultsImageList As ImageList = Nothing
        ''' <summary>
        ''' Starts at 1000. The property setter ignores values below 1, ResetMaximumReturnedRecords
        ''' restores 1000, and ShouldSerializeMaximumReturnedRecords treats exactly 1000 as the
        ''' default.
        ''' </summary>
        Private _MaxReturnedRecords As Integer = 1000
        Private _ViewResultsAsLedgerCard As Boolean = False
        Private _LedgerCardColor1 As Color = SystemColors.Window
        Private _LedgerCardColor2 As Color = Color.WhiteSmoke
        Private _InformationPanel As String = ""
        ''' <summary>
        ''' Backs only the obsolete EnumTopMostText property; nothing else in this class reads it.
        ''' </summary>
        Private _EnumTopMostText As String = "<Not Used>"
        Private _OrderBy As String = ""
        Private _ForceCaseInsensitive As Boolean = False
        Private _RegistryKey As String = ""
        Private _AllowHideResults As Boolean = True
        Private _ResultsHiddenOnLoad As Boolean = False
        ''' <summary>
        ''' The three key fields start from numeric literals, while ResetSearchKey, ResetCancelKey
        ''' and ResetAcceptKey assign named Keys values. ShouldSerializeSearchKey and
        ''' ShouldSerializeCancelKey compare against the named values, but ShouldSerializeAcceptKey
        ''' compares against the same literal used here. Any change to a default must be mirrored in
        ''' all three places for that key.
        ''' </summary>
        Private _SearchKey As Keys = 13
        Private _AcceptKey As Keys = CType(131085, Keys)
        Private _CancelKey As Keys = 27
        Private _AllowSearchFieldsButton As Boolean = True
        Private _ThemeSupport As ApplicationThemeSupport = ApplicationThemeSupport.DefaultTheme
        Private _InvisibleSplitter As Boolean = False
        Private _TickMarks As Boolean = False
        Private _DrawFlat As Boolean = False
        Private _ForceWindowTopMost As Boolean = False
        Private _HideToolstrip As Boolean = False
        Private _RenderAsSolidBackground As Boolean = False
        ''' <summary>
        ''' Its initial value is the same member that the property's DefaultValue attribute names by
        ''' string, so the designer omits the property while it holds this value.
        ''' </summary>
        Private _SearchFieldsGroupBoxTitleStyle As ThemedGroupBoxTitleType = ThemedGroupBoxTitleType.HeadingInGroupBox
        Private _SetFocusToResultsAfterSearch As Boolean = False
        Private _ReturnSelectedRecordOnly As Boolean = False
        ''' <summary>
        ''' Empty strings are also the DefaultValue of the two override properties, so the designer
        ''' writes them only when text has been entered.
        ''' </summary>
        Private _OverrideSearchTableName As String = ""
        Private _OverrideSearchTableSchema As String = ""
        ''' <summary>
        ''' Unlike the texts below, these two are plain literals, not Localization lookups. Their
        ''' DefaultValue attributes repeat the same literals, so an edit to one must be copied to
        ''' the other or the designer will start writing the property.
        ''' </summary>
        Private _WaitWindowMessageText As String = "Searching for records, please wait..."
        Private _WaitWindowHeaderText As String = "Searching..."

        ''' <summary>
        ''' The two status defaults contain composite-format placeholders: {0} in the first, {0} and
        ''' {1} in the second. Text assigned through the matching properties is stored as given,
        ''' with no check that those placeholders survive.
        ''' </summary>
        Private _EnterSearchCriteraStatusText As String = Localization.RetrieveTextValue("UI_Browse_Status_EnterSearchCriteria", _
                                    "Enter search criteria and press the {0} key to begin the search")
        Private _ResultsStatusText As String = Localization.RetrieveTextValue("UI_Browse_Status_ResultsText", _
                                                                   "{0} results found in {1} seconds")
        Private _AdvancedOptionsText As String = Localization.RetrieveTextValue("UI_BrowseAdvancedOptions", "Advanced Options")
        Private _CancelText As String = Localization.RetrieveTextValue("UI_BrowseCancelButtonText", "Cancel")
        Private _ClearText As String = Localization.RetrieveTextValue("UI_BrowseClearButtonText", "Clear")
        Private _DownText As String = Localization.RetrieveTextValue("UI_BrowseDownButtonText", "Down")
        Private _HideResultsText As String = Localization.RetrieveTextValue("UI_BrowseHideResultsButtonText", "Hide Results")
        Private _ResetText As String = Localization.RetrieveTextValue("UI_BrowseResetButtonText", "Reset")
        Private _SaveText As String = Localization.RetrieveTextValue("UI_BrowseSaveButtonText", "Save")
        Private _SearchText As String = Localization.RetrieveTextValue("UI_BrowseSearchButtonText", "Search")
        Private _SearchCriteriaText As String = Localization.RetrieveTextValue("UI_BrowseSearchCriteria", "Search Criteria")
        Private _SearchFieldsText As String = Localization.RetrieveTextValue("UI_BrowseSearchFields", "Search Fields")
        Private _UpText As String = Localization.RetrieveTextValue("UI_BrowseUpButtonText", "Up")
        Private _OKText As String = Localization.RetrieveTextValue("UI_BrowseOKButtonText", "OK")
        Private _FieldNameText As String = Localization.RetrieveTextValue("UI_BrowseFieldName", "Field Name")
        Private _SearchFieldDownTooltip As String = Localization.RetrieveTextValue("UI_SearchFieldDownTooltip", "Move selected search field down")
        Private _SearchFieldResetTooltip As String = Localization.RetrieveTextValue("UI_SearchFieldResetTooltip", "Move selected search field Reset")
        Private _SearchFieldSaveTooltip As String = Localization.RetrieveTextValue("UI_SearchFieldSaveTooltip", "Move selected search field Save")
        Private _SearchFieldUpTooltip As String = Localization.RetrieveTextValue("UI_SearchFieldUpTooltip", "Move selected search field Up")
        ''' <summary>
        ''' Shared category names for the designer's property grid, used in the Category attributes
        ''' below so related properties group under one heading. The localization constant is used
        ''' as spelled.
        ''' </summary>
        Private Const BD_THEMES As String = "StrataFrame: Application Theme"
        Private Const BD_SPLITTER As String = "StrataFrame: Splitter Settings"
        Private Const BD_LOCALIAZTION As String = "StrataFrame: Localization"

#End Region

#Region "Events"

        ''' <summary>
        ''' BrowseDialogOpening, BrowseDialogClosed, RowPopulating and ComboListPopulating are
        ''' declared without a sender argument, unlike the four events after them. Handlers must
        ''' match each declared signature exactly.
        ''' </summary>
        Public Event BrowseDialogOpening(ByVal e As EventArgs)
        Public Event BeforeSearchExecuted(ByVal sender As Object, ByVal e As BrowseDialogBeforeSearchExecutedEventArgs)
        Public Event BrowseDialogClosed(ByVal e As BrowseDialogClosedEventArgs)
        Public Event RowPopulating(ByVal e As RowPopulatingEventArgs)
        Public Event ComboListPopulating(ByVal FieldName As String, ByVal e As ListPopulatingEventArgs)
        ''' <summary>
        ''' Declared with the standard EventHandler delegate, so handlers receive this component as
        ''' sender and a plain EventArgs.
        ''' </summary>
        Public Event InitializeSearchFields As EventHandler
        Public Event Searching(ByVal sender As Object, ByVal e As BrowseDialogSearchingEventArgs)
        Public Event SearchValueChanged(ByVal sender As Object, ByVal e As BrowseDialogSearchValueChangedEventArgs)

        ''' <summary>
        ''' Protected Friend and Overridable, so it is callable from code in this assembly and can
        ''' be overridden by subclasses. An override that does not call the base method stops
        ''' BeforeSearchExecuted from reaching consumers. The same holds for the three raisers that
        ''' follow.
        ''' </summary>
        Protected Friend Overridable Sub OnBeforeSearchExecuted(ByVal e As BrowseDialogBeforeSearchExecutedEventArgs)
            RaiseEvent BeforeSearchExecuted(Me, e)
        End Sub

        ''' <summary>
        ''' Raises InitializeSearchFields with this component as sender; the caller supplies the
        ''' EventArgs.
        ''' </summary>
        Protected Friend Overridable Sub OnInitializeSearchFields(ByVal e As EventArgs)
            RaiseEvent InitializeSearchFields(Me, e)
        End Sub

        ''' <summary>
        ''' Raises Searching with this component as sender and passes the caller's arguments object
        ''' through unchanged, so any changes handlers make to it are visible to the caller
        ''' afterwards.
        ''' </summary>
        Protected Friend Overridable Sub OnSearching(ByVal e As BrowseDialogSearchingEventArgs)
            RaiseEvent Searching(Me, e)
        End Sub

        ''' <summary>
        ''' Raises SearchValueChanged the same way, with this component as sender.
        ''' </summary>
        Protected Friend Overridable Sub OnSearchValueChanged(ByVal e As BrowseDialogSearchValueChangedEventArgs)
            RaiseEvent SearchValueChanged(Me, e)
        End Sub
        ''' <summary>
        ''' Friend and not overridable, unlike the OnX methods above. It exists so
        ''' HandleComboListPopulating can re-raise the window's event with the field name untouched.
        ''' </summary>
        Friend Sub RaiseComboListPopulatingEvent(ByVal FieldName As String, ByVal e As ListPopulatingEventArgs)
            RaiseEvent ComboListPopulating(FieldName, e)
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' When True, the results include all fields ("*") instead of the AllFieldsList of the business object.
        ''' </summary>
        <System.ComponentModel.Category("StrataFrame: Browse Data"), System.ComponentModel.Description("When set to True, the results will use an ""*"" instead of the AllFieldsList property of a BO.  This will allow a view or custom data type specified to be used and include all fields even if not normally part of " & _
                "the table (i.e. OverrideSearchTableName with a view)."), System.ComponentModel.DefaultValue(False)> _
        Public Property IgnoreTableMappingAndIncludeAllFieldsInResults() As Boolean
            Get
                ' DefaultValue(False) lets the designer omit this property while it is False; no
                ' ShouldSerialize or Reset method exists for it.
                Return _IgnoreTableMappingAndIncludeAllFieldsInResults
            End Get
            Set(ByVal Value As Boolean)
                ' The value is written only when it differs; setting the property has no other
                ' effect.
                If _IgnoreTableMappingAndIncludeAllFieldsInResults <> Value Then
                    _IgnoreTableMappingAndIncludeAllFieldsInResults = Value
                End If
            End Set
        End Property

        'When populated, this property will overwrite the search TABLE.
        <System.ComponentModel.Category("StrataFrame: Browse Data"), _
        System.ComponentModel.Description("Allows the search TABLE name to be overwritten instead of being pulled from the BO.  " & _
            "This allows an alternate table or view to be used during the query.  If not set, this information is pulled " & _
            "from the BO."), _
        System.ComponentModel.DefaultValue("")> _
        Public Property OverrideSearchTableName() As String
            Get
                Return _OverrideSearchTableName
            End Get
            Set(ByVal Value As String)
                ' Stored as given, with no trimming or validation. An empty string matches the
                ' DefaultValue attribute, so it is not written to designer code.
                If _OverrideSearchTableName <> Value Then
                    _OverrideSearchTableName = Value
                End If
            End Set
        End Property

        'When populated, this property will overwrite the search SCHEMA.
        <System.ComponentModel.Category("StrataFrame: Browse Data"), _
        System.ComponentModel.Description("Allows the search SCHEMA name to be overwritten instead of being pulled from " & _
            "the BO.  If not set, this information will be pulled from the BO."), _
        System.ComponentModel.DefaultValue("")> _
        Public Property OverrideSearchTableSchema() As String
            Get
                Return _OverrideSearchTableSchema
            End Get
            Set(ByVal Value As String)
                ' Stored as given, with no trimming or validation, like the table name above; an
                ' empty string is treated as the default by the designer.
                If _OverrideSearchTableSchema <> Value Then
                    _OverrideSearchTableSchema = Value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Determines if the form should jump focus the results after performing a search. Default value is False.
        ''' </summary>
        <System.ComponentModel.Category("StrataFrame: Form Layout"), _
            System.ComponentModel.Description("Determines if the focus will be automatically set to the results list once a search has been executed."), _
            System.ComponentModel.DefaultValue(False)> _
        Public Property SetFocusToResultsAfterSearch() As Boolean
            Get
                ' Stored only. Serialization relies on the DefaultValue(False) attribute, as there
                ' is no ShouldSerialize method for it.
                Return _SetFocusToResultsAfterSearch
            End Get
            Set(ByVal Value As Boolean)
                _SetFocusToResultsAfterSearch = Value
            End Set
        End Property

        ''' <summary>
        ''' Determines how the heading of the group box that contains the search fields will be rendered.
        ''' </summary>
        ''' <remarks>The same options as the ThemedGroupBox.TitleStyle are available.</remarks>
        <System.ComponentModel.Category("StrataFrame: Form Layout"), _
            System.ComponentModel.Description("Determines how the heading of the group box that contains the search fields will be rendered. The same options as the ThemedGroupBox.TitleStyle are available."), _
            System.ComponentModel.DefaultValue(GetType(ThemedGroupBoxTitleType), "HeadingInGroupBox")> _
        Public Property SearchFieldsGroupBoxTitleStyle() As ThemedGroupBoxTitleType
            Get
                ' The DefaultValue attribute names the enum member by type and string, and the
                ' designer converts it to compare with this field.
                Return _SearchFieldsGroupBoxTitleStyle
            End Get
            Set(ByVal Value As ThemedGroupBoxTitleType)
                _SearchFieldsGroupBoxTitleStyle = Value
            End Set
        End Property

        ''' <summary>
        ''' Determines if the browse form background should be rendered as solid or as a gradient
        ''' </summary>
        ''' <remarks>This relates only to panels within the browse dialog window.</remarks>
        <System.ComponentModel.Category("StrataFrame: Form Layout"), _
            System.ComponentModel.Description("When True, the backgrounds of the browse dialog will render as a solid background rather than a gradient.  This relates only to panels within the browse dialog window."), _
            System.ComponentModel.DefaultValue(False)> _
        Public Property RenderAsSolidBackground() As Boolean
            Get
                ' Stored only; the designer omits it while False because of its DefaultValue
                ' attribute.
                Return _RenderAsSolidBackground
            End Get
            Set(ByVal Value As Boolean)
                _RenderAsSolidBackground = Value
            End Set
        End Property

        ''' <summary>
        ''' When True, returns only the selected record from the result set instead of all records. 
        ''' </summary>
        <System.ComponentModel.Category("StrataFrame: Browse Data"), _
            System.ComponentModel.Description("When True, returns only the selected record from the result set instead of all records."), _
            System.ComponentModel.DefaultValue(False)> _
        Public Overridable Property ReturnSelectedRecordOnly() As Boolean
            Get
                ' Although this property is Overridable, ShowDialog reads the backing field
                ' directly. An override of this getter alone does not change whether ShowDialog
                ' navigates the business object after OK.
                Return _ReturnSelectedRecordOnly
            End Get
            Set(ByVal Value As Boolean)
                _ReturnSelectedRecordOnly = Value
            End Set
        End Property

        ''' <summary>
        ''' Determines if the Clear button will appear within the toolstrip.  Default value is True.
        ''' </summary>
        <System.ComponentModel.Category("StrataFrame: Form Layout"), _
        System.ComponentModel.Description("Determines if the Clear button will appear within the toolstrip.  " & _
            "This can be used to prevent teh end-user from clearing pre-initialized search criteria."), _
        System.ComponentModel.DefaultValue(True)> _
        Public Property AllowClearButton() As Boolean
            Get
                ' Stored only in this class. Its DefaultValue(True) agrees with the field's
                ' initial value, so only False is written by the designer.
                Return _AllowClearButton
            End Get
            Set(ByVal Value As Boolean)
                _AllowClearButton = Value
            End Set
        End Property

        ''' <summary>
        ''' Determines if the toolstrip will be hiden within the browse window. Default value is False.
        ''' </summary>
        <System.ComponentModel.Category("StrataFrame: Form Layout"), _
        System.ComponentModel.Description("Determines if the toolstrip will be hiden within the browse window.  " & _
            "This can be useful when the browse will be automatically populated and the end-user should not be able to " & _
            "re-execute a search."), _
        System.ComponentModel.DefaultValue(False)> _
        Public Property HideToolstrip() As Boolean
            Get
                ' Stored only; DefaultValue(False) governs serialization.
                Return _HideToolstrip
            End Get
            Set(ByVal Value As Boolean)
                _HideToolstrip = Value
            End Set
        End Property

        ''' <summary>
        ''' Determines if the Advanced Options will be initially shown when the browse dialog appears.
        ''' The AdvancedOptions property must also be set to True for this to take effect
        ''' </summary>
        <System.ComponentModel.Category("StrataFrame: Form Layout"), _
            System.ComponentModel.Description("When True, the advanced options will be initially shown when the browse dialog appears.  " & "The AdvancedOptions property must also be set to True."), _
            System.ComponentModel.DefaultValue(False)> _
        Public Property AdvancedOptionsInitiallyShown() As Boolean
            Get
                ' Stored only. Nothing here checks AdvancedOptions together with this flag.
                Return _AdvancedOptionsInitiallyShown
            End Get
            Set(ByVal value As Boolean)
                _AdvancedOptionsInitiallyShown = value
            End Set
        End Property

        ''' <summary>
        ''' Determines whether the browse dialog results window should always be on top of other windows
        ''' </summary>
        <System.ComponentModel.Category("StrataFrame: Form Layout"), _
        System.ComponentModel.Description("Determines whether the browse dialog results window should always be on top of other windows.")> _
        Public Property ForceWindowTopMost() As Boolean
            Get
                ' No DefaultValue attribute here. ShouldSerializeForceWindowTopMost writes the
                ' property only when it is True, and ResetForceWindowTopMost sets it back to
                ' False.
                Return _ForceWindowTopMost
            End Get
            Set(ByVal value As Boolean)
                _ForceWindowTopMost = value
            End Set
        End Property

        <System.ComponentModel.Category(BD_LOCALIAZTION), _
        System.ComponentModel.Description("Tooltip for the search field Up button.")> _
        Public Property SearchFieldUpTooltip() As String
            Get
                ' Each localized text property from here on starts as a Localization lookup. Its
                ' ShouldSerializeX method writes it only when it differs from a fresh lookup of
                ' the same key.
                Return _SearchFieldUpTooltip
            End Get
            Set(ByVal value As String)
                _SearchFieldUpTooltip = value
            End Set
        End Property

        <System.ComponentModel.Category(BD_LOCALIAZTION), _
        System.ComponentModel.Description("Tooltip for the search field Save button.")> _
        Public Property SearchFieldSaveTooltip() As String
            Get
                Return _SearchFieldSaveTooltip
            End Get
            Set(ByVal value As String)
                _SearchFieldSaveTooltip = value
            End Set
        End Property

        <System.ComponentModel.Category(BD_LOCALIAZTION), _
        System.ComponentModel.Description("Message text for the WaitWindow shown when searching."), _
        System.ComponentModel.DefaultValue("Searching for records, please wait...")> _
        Public Property WaitWindowMessageText() As String
            Get
                ' The DefaultValue attribute repeats the field's literal, so the designer writes
                ' this only after the text changes.
                Return _WaitWindowMessageText
            End Get
            Set(ByVal value As String)
                _WaitWindowMessageText = value
            End Set
        End Property
        <System.ComponentModel.Category(BD_LOCALIAZTION), _
        System.ComponentModel.Description("Header text for the WaitWindow shown when searching."), _
        System.ComponentModel.DefaultValue("Searching...")> _
        Public Property WaitWindowHeaderText() As String
            Get
                ' Same arrangement as WaitWindowMessageText: the literal in the attribute and the
                ' field initializer must match.
                Return _WaitWindowHeaderText
            End Get
            Set(ByVal value As String)
                _WaitWindowHeaderText = value
            End Set
        End Property

        <System.ComponentModel.Category(BD_LOCALIAZTION), _
        System.ComponentModel.Description("Tooltip for the search field Reset button.")> _
        Public Property SearchFieldResetTooltip() As String
            Get
                Return _SearchFieldResetTooltip
            End Get
            Set(ByVal value As String)
                _SearchFieldResetTooltip = value
            End Set
        End Property

        <System.ComponentModel.Category(BD_LOCALIAZTION), _
        System.ComponentModel.Description("Tooltip for the search field down button.")> _
        Public Property SearchFieldDownTooltip() As String
            Get
                Return _SearchFieldDownTooltip
            End Get
            Set(ByVal value As String)
                _SearchFieldDownTooltip = value
            End Set
        End Property

        <System.ComponentModel.Category(BD_LOCALIAZTION), _
        System.ComponentModel.Description("Field Name localization text.")> _
        Public Property FieldNameText() As String
            Get
                ' The setter accepts any string, including Nothing. The matching
                ' ShouldSerializeFieldNameText calls Equals on the stored value.
                Return _FieldNameText
            End Get
            Set(ByVal value As String)
                _FieldNameText = value
            End Set
        End Property

        <System.ComponentModel.Category(BD_LOCALIAZTION), _
        System.ComponentModel.Description("OK button localization text.")> _
        Public Property OKText() As String
            Get
                ' Defaults to the Localization lookup for the OK button key; written by the
                ' designer only if it differs from that lookup.
                Return _OKText
            End Get
            Set(ByVal value As String)
                _OKText = value
            End Set
        End Property

        <System.ComponentModel.Category(BD_LOCALIAZTION), _
        System.ComponentModel.Description("Up button localization text.")> _
        Public Property UpText() As String
            Get
                Return _UpText
            End Get
            Set(ByVal value As String)
                _UpText = value
            End Set
        End Property

        <System.ComponentModel.Category(BD_LOCALIAZTION), _
        System.ComponentModel.Description("SearchFields button localization text.")> _
        Public Property SearchFieldsText() As String
            Get
                ' One of several button and label texts whose defaults come from Localization.
                ' ResetSearchFieldsText re-runs the same lookup.
                Return _SearchFieldsText
            End Get
            Set(ByVal value As String)
                _SearchFieldsText = value
            End Set
        End Property
        <System.ComponentModel.Category(BD_LOCALIAZTION), _
        System.ComponentModel.Description("SearchCriteria button localization text.")> _
        Public Property SearchCriteriaText() As String
            Get
                Return _SearchCriteriaText
            End Get
            Set(ByVal value As String)
                _SearchCriteriaText = value
            End Set
        End Property
        <System.ComponentModel.Category(BD_LOCALIAZTION), _
        System.ComponentModel.Description("Search button localization text.")> _
        Public Property SearchText() As String
            Get
                ' Changing this does not change which key starts a search; that is SearchKey.
                Return _SearchText
            End Get
            Set(ByVal value As String)
                _SearchText = value
            End Set
        End Property

        <System.ComponentModel.Category(BD_LOCALIAZTION), _
        System.ComponentModel.Description("Save button localization text.")> _
        Public Property SaveText() As String
            Get
                Return _SaveText
            End Get
            Set(ByVal value As String)
                _SaveText = value
            End Set
        End Property

        <System.ComponentModel.Category(BD_LOCALIAZTION), _
        System.ComponentModel.Description("Reset button localization text.")> _
        Public Property ResetText() As String
            Get
                Return _ResetText
            End Get
            Set(ByVal value As String)
                _ResetText = value
            End Set
        End Property
        <System.ComponentModel.Category(BD_LOCALIAZTION), _
        System.ComponentModel.Description("HideResults button localization text.")> _
        Public Property HideResultsText() As String
            Get
                ' Stored only here; its default comes from the Hide Results localization key.
                Return _HideResultsText
            End Get
            Set(ByVal value As String)
                _HideResultsText = value
            End Set
        End Property

        <System.ComponentModel.Category(BD_LOCALIAZTION), _
        System.ComponentModel.Description("Down button localization text.")> _
        Public Property DownText() As String
            Get
                Return _DownText
            End Get
            Set(ByVal value As String)
                _DownText = value
            End Set
        End Property

        <System.ComponentModel.Category(BD_LOCALIAZTION), _
        System.ComponentModel.Description("Clear button localization text.")> _
        Public Property ClearText() As String
            Get
                Return _ClearText
            End Get
            Set(ByVal value As String)
                _ClearText = value
            End Set
        End Property

        <System.ComponentModel.Category(BD_LOCALIAZTION), _
        System.ComponentModel.Description("Cancel button localization text.")> _
        Public Property CancelText() As String
            Get
                Return _CancelText
            End Get
            Set(ByVal value As String)
                _CancelText = value
            End Set
        End Property

        <System.ComponentModel.Category(BD_LOCALIAZTION), _
        System.ComponentModel.Description("Advanced options localization text.")> _
        Public Property AdvancedOptionsText() As String
            Get
                ' Label text only; whether the advanced options appear is governed by
                ' AdvancedOptions.
                Return _AdvancedOptionsText
            End Get
            Set(ByVal value As String)
                _AdvancedOptionsText = value
            End Set
        End Property

        ''' <summary>
        ''' Controls the status bar text shown on the browse dialog when there has never been a 
        ''' search execution within the session.
        ''' </summary>
        <System.ComponentModel.Category(BD_LOCALIAZTION), _
        System.ComponentModel.Description("The status bar text shown on the browse dialog when there has never been " & _
            "a search execution within the session.")> _
        Public Property EnterSearchCriteraStatusText() As String
            Get
                ' Two reset methods, ResetEnterSearchCriteraStatusText and
                ' ResetSearchCriteriaStatusText, write this same field. Likewise two
                ' ShouldSerialize methods test it.
                Return _EnterSearchCriteraStatusText
            End Get
            Set(ByVal Value As String)
                _EnterSearchCriteraStatusText = Value
            End Set
        End Property

        ''' <summary>
        ''' Controls the results text shown witin the status bar after a search is executed.
        ''' </summary>
        <System.ComponentModel.Category(BD_LOCALIAZTION), _
        System.ComponentModel.Description("The results text shown witin the status bar after a search is executed.")> _
        Public Property ResultsStatusText() As String
            Get
                ' The default holds two placeholders; see the field declaration.
                Return _ResultsStatusText
            End Get
            Set(ByVal Value As String)
                _ResultsStatusText = Value
            End Set
        End Property

        ''' <summary>
        ''' Determines if the splitter bars will be rendered within the browse dialog window.
        ''' </summary>
        <System.ComponentModel.Category(BD_SPLITTER), _
        System.ComponentModel.Description("Determines if the splitter bars will be rendered within the browse dialog window.")> _
        Public Overridable Property InvisibleSplitter() As Boolean
            Get
                ' Overridable, but ShouldSerializeInvisibleSplitter and ResetInvisibleSplitter
                ' work on the backing field, so an override does not change what the designer
                ' writes.
                Return _InvisibleSplitter
            End Get
            Set(ByVal Value As Boolean)
                _InvisibleSplitter = Value
            End Set
        End Property

        ''' <summary>
        ''' Determines if tick marks will appear on the splitter bars.
        ''' </summary>
        <System.ComponentModel.Category(BD_SPLITTER), _
        System.ComponentModel.Description("Determines if tick marks will appear on the splitter bars.")> _
        Public Overridable Property TickMarks() As Boolean
            Get
                ' Written by the designer only when True; ResetTickMarks restores False.
                Return _TickMarks
            End Get
            Set(ByVal Value As Boolean)
                _TickMarks = Value
            End Set
        End Property

        ''' <summary>
        ''' Determines if the splitter bars on the browse dialog will be rendered as flat. Default value is False.
        ''' </summary>
        <System.ComponentModel.Category(BD_SPLITTER), _
        System.ComponentModel.Description("Determines if the splitter bars on the browse dialog will be rendered as flat."), System.ComponentModel.DefaultValue(False)> _
        Public Property DrawFlat() As Boolean
            Get
                ' Unlike its splitter neighbours, this has a DefaultValue attribute instead of
                ' ShouldSerialize and Reset methods.
                Return _DrawFlat
            End Get
            Set(ByVal Value As Boolean)
                _DrawFlat = Value
            End Set
        End Property

        ''' <summary>
        ''' Determines how the control will support the application theme.
        ''' </summary>
        <System.ComponentModel.Category(BD_THEMES), _
            System.ComponentModel.Description("Determines how the control will support the application theme.")> _
        Public Overridable Property ThemeSupport() As ApplicationThemeSupport
            Get
                ' ShouldSerializeThemeSupport writes it only when it is not DefaultTheme.
                Return _ThemeSupport
            End Get
            Set(ByVal Value As ApplicationThemeSupport)
                _ThemeSupport = Value
            End Set
        End Property

        ''' <summary>
        ''' Determines whether or not the Show Fields toolstrip button will be available. Default value is True.
        ''' </summary>
        <System.ComponentModel.Category("StrataFrame: Form Layout"), _
        System.ComponentModel.Description("Determines if the Show Fields toolstrip button will be available.")> _
        Public Property AllowSearchFieldsButton() As Boolean
            Get
                Return _AllowSearchFieldsButton
            End Get
            Set(ByVal Value As Boolean)
                _AllowSearchFieldsButton = Value
            End Set
        End Property

        ''' <summary>
        ''' The key to cancel out of the browse form.  Default value is ESC.
        ''' </summary>
        <System.ComponentModel.Category("StrataFrame: Key Shortcuts"), _
        System.ComponentModel.Description("The key that cancels out of the browse dialog.")> _
        Public Property CancelKey() As Keys
            Get
                ' Any Keys value is accepted, including combinations with modifiers.
                Return _CancelKey
            End Get
            Set(ByVal Value As Keys)
                _CancelKey = Value
            End Set
        End Property

        <System.ComponentModel.Category("StrataFrame: Key Shortcuts"), _
        System.ComponentModel.Description("The key that executes the OK button within the browse dialog and returns the " & _
            "results to the calling form.")> _
        Public Property AcceptKey() As Keys
            Get
                ' Defaults to the numeric literal in the field declaration;
                ' ShouldSerializeAcceptKey compares against that same literal.
                Return _AcceptKey
            End Get
            Set(ByVal Value As Keys)
                _AcceptKey = Value
            End Set
        End Property

        ''' <summary>
        ''' The key to use when initiating a search within the browse dialog window. Default value is ENTER. 
        ''' </summary>
        <System.ComponentModel.Category("StrataFrame: Key Shortcuts"), _
        System.ComponentModel.Description("The key that executes the search within the browse dialog.")> _
        Public Property SearchKey() As Keys
            Get
                ' ShouldSerializeSearchKey treats Keys.Enter as the default.
                Return _SearchKey
            End Get
            Set(ByVal Value As Keys)
                _SearchKey = Value
            End Set
        End Property

        ''' <summary>
        ''' Determines if the results panel will be allowed to be hidden at run-time to give always extra room to the search fields.
        ''' </summary>
        <System.ComponentModel.Category("StrataFrame: Form Layout"), _
        System.ComponentModel.Description("Determines if the results panel will be allowed to be hidden at run-time to give more room for search fields.")> _
        Public Property AllowHideResults() As Boolean
            Get
                ' Its default is True, so ShouldSerializeAllowHideResults writes it only when it
                ' is False.
                Return _AllowHideResults
            End Get
            Set(ByVal Value As Boolean)
                _AllowHideResults = Value
            End Set
        End Property

        <System.ComponentModel.Category("StrataFrame: Form Layout"), _
            System.ComponentModel.Description("The results will be automatically hidden when the browse form comes up and no search has taken " & _
            "place.  The results will be automatically displayed once the search has ocurred.  Ignore if AllowHideResults " & _
            "is False.")> _
        Public Property ResultsHiddenOnLoad() As Boolean
            Get
                ' Stored only; written by the designer when True.
                Return _ResultsHiddenOnLoad
            End Get
            Set(ByVal Value As Boolean)
                _ResultsHiddenOnLoad = Value
            End Set
        End Property

        ''' <summary>
        ''' The registry key associated with the browse.  This key will be used to save browse settings, 
        ''' size, and position.
        ''' </summary>
        <System.ComponentModel.Category("StrataFrame: Form Layout"), _
            System.ComponentModel.Description("The registry key associated with the browse.  This key will be used to save browse settings, size, and positions.")> _
        Public Property RegistryKey() As String
            Get
                ' Empty turns persistence off. ResetSavedFormDimensions, RetrieveUserSettings and
                ' SaveUserSettings all do nothing, or return Nothing, when this is empty.
                Return _RegistryKey
            End Get
            Set(ByVal Value As String)
                _RegistryKey = Value
            End Set
        End Property

        <System.ComponentModel.Category("StrataFrame: Browse Data"), _
           System.ComponentModel.Description("When set, all queries will ignore case when testing on the right side of the WHERE clause")> _
        Public Property ForceCaseInsensitive() As Boolean
            Get
                ' Stored only in this class; written by the designer when True.
                Return _ForceCaseInsensitive
            End Get
            Set(ByVal Value As Boolean)
                _ForceCaseInsensitive = Value
            End Set
        End Property

        ''' <summary>
        ''' Primarily used by OLE DB connections that require an ORDER BY statement while using a TOP commmand in a SELECT.
        ''' This is the field or fields that will be used to specify an ORDER BY tag.
        ''' </summary>
        <System.ComponentModel.Category("StrataFrame: Browse Data"), System.ComponentModel.Description( _
            "Primarily used by OLE DB connections that require an ORDER BY statement when using a TOP commmand in" _
            & " a SELECT.  This is the field or fields that will be used to specify an ORDER BY tag.")> _
        Public Property OrderBy() As String
            Get
                ' Stored verbatim, with no trimming. A value of a single space still counts as set
                ' for ShouldSerializeOrderBy.
                Return _OrderBy
            End Get
            Set(ByVal Value As String)
                _OrderBy = Value
            End Set
        End Property

        ''' <summary>
        ''' Places text at the top of any combo list.  Default value is "&lt;Not Used&gt;"
        ''' </summary>
        <Obsolete("This property has been depreciated and is no longer used.  Use the TopMostText and TopMostValue properties on the SearchFieldItem class instead.", False)> _
        <System.ComponentModel.Browsable(False)> _
        <System.ComponentModel.Category("StrataFrame: Browse Data"), System.ComponentModel.Description("The top most item that will be displayed for " + _
        "an enum combo search field."), System.ComponentModel.DefaultValue("<Not Used>")> _
        Public Property EnumTopMostText() As String
            Get
                ' Browsable(False) hides it from the property grid. Obsolete with False gives
                ' callers a compiler warning rather than an error. The value is still stored and
                ' serialized.
                Return _EnumTopMostText
            End Get
            Set(ByVal Value As String)
                _EnumTopMostText = Value
            End Set
        End Property

        ''' <summary>
        ''' The information panel that will be used on the browse dialog window.
        ''' </summary>
        <System.ComponentModel.Category("StrataFrame: Browse Data"), _
        System.ComponentModel.Description("The information panel that will be used on the browse dialog window."), _
        System.ComponentModel.TypeConverter("VelmeNex.StrataFrame.Extensibility.SystemTypeStringConverter, VelmeNex StrataFrame Extensibility, Version=1.8.2026.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7"), _
        System.ComponentModel.Editor("VelmeNex.StrataFrame.Extensibility.BrowseDialogEditor, VelmeNex StrataFrame Extensibility, Version=1.8.2026.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7", GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property InformationPanel() As String
            Get
                ' Stored as a string through the attached converter and editor.
                ' ShouldSerializeInformationPanel writes it when it contains any non-whitespace
                ' character.
                Return _InformationPanel
            End Get
            Set(ByVal Value As String)
                _InformationPanel = Value
            End Set
        End Property

        ''' <summary>
        ''' When True, the browse results will be displayed in a ledger card format.
        ''' </summary>
        <System.ComponentModel.Category("StrataFrame: Form Layout"), _
        System.ComponentModel.Description("When True, the browse results will be displayed in a ledger card format.")> _
        Public Property ViewResultsAsLedgerCard() As Boolean
            Get
                ' ShouldSerializeViewResultsAsLedgerCard writes it only when True.
                Return _ViewResultsAsLedgerCard
            End Get
            Set(ByVal Value As Boolean)
                _ViewResultsAsLedgerCard = Value
            End Set
        End Property

        ''' <summary>
        ''' One of the alternating colors used when displaying the results in a ledger card format.
        ''' </summary>
        <System.ComponentModel.Category("StrataFrame: Form Layout"), _
        System.ComponentModel.Description("One of the alternating colors used when displaying " + _
        "the results in a ledger card format.")> _
        Public Property LedgerCardColor1() As Color
            Get
                ' Serialized when it is not Equal to SystemColors.Window. Color equality in
                ' System.Drawing also compares the named-color state. A color with the same ARGB
                ' as the system color but built from numbers therefore still counts as changed.
                Return _LedgerCardColor1
            End Get
            Set(ByVal Value As Color)
                _LedgerCardColor1 = Value
            End Set
        End Property

        ''' <summary>
        ''' One of the alternating colors used when displaying the results in a ledger card format.
        ''' </summary>
        <System.ComponentModel.Category("StrataFrame: Form Layout"), _
        System.ComponentModel.Description("One of the alternating colors used when displaying " + _
        "the results in a ledger card format.")> _
        Public Property LedgerCardColor2() As Color
            Get
                ' Serialized when not Equal to Color.WhiteSmoke, under the same Color equality
                ' rules as LedgerCardColor1.
                Return _LedgerCardColor2
            End Get
            Set(ByVal Value As Color)
                _LedgerCardColor2 = Value
            End Set
        End Property

        ''' <summary>
        ''' The maximum number of records that will be returned from the search.
        ''' </summary>
        ''' <remarks>Must be greater than zero.</remarks>
        <System.ComponentModel.Category("StrataFrame: Browse Data"), _
        System.ComponentModel.Description("The maximum number of records that will be returned from the search. " + _
        " Must be greater than zero.")> _
        Public Property MaximumReturnedRecords() As Integer
            Get
                Return _MaxReturnedRecords
            End Get
            Set(ByVal Value As Integer)
                ' Values below 1 are dropped without an error. For example, setting 0 or -5 on a
                ' new instance leaves 1000 in place, so a caller can only detect the rejection by
                ' reading the property back.
                If Value > 0 Then
                    _MaxReturnedRecords = Value
                End If
            End Set
        End Property

        ''' <summary>
        ''' When true, the advanced options check box will appear upon the browse form.
        ''' </summary>
        ''' <remarks>The advanced options will only be shown for supported field when this check box is checked on.</remarks>
        <System.ComponentModel.Category("StrataFrame: Form Layout"), _
        System.ComponentModel.Description("When True, the advanced options check box will appear " + _
        "on the browse form.  The advanced options will be shown for supported field when this check box is checked on.")> Public Property AdvancedOptions() As Boolean
            Get
                ' Defaults to True, so ShouldSerializeAdvancedOptions writes only False.
                Return _AdvancedOptions
            End Get
            Set(ByVal Value As Boolean)
                _AdvancedOptions = Value
            End Set
        End Property

        ''' <summary>
        ''' Allows the layout of the browse dialog to be customized.
        ''' </summary>
        <System.ComponentModel.Category("StrataFrame: Form Layout"), _
        System.ComponentModel.Description("Allows the layout of the browse dialog to be customized."), _
        System.ComponentModel.Editor("VelmeNex.StrataFrame.Extensibility.BrowseDialogEditor, VelmeNex StrataFrame Extensibility, Version=1.8.2026.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7", GetType(System.Drawing.Design.UITypeEditor)), _
        System.ComponentModel.TypeConverterAttribute("VelmeNex.StrataFrame.Extensibility.BrowseDialogFormLayoutConverter, VelmeNex StrataFrame Extensibility, Version=1.8.2026.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7")> _
        Public Property FormLayout() As BrowseDialogLayoutSettings
            Get
                ' May be Nothing, which the designer treats as nothing to serialize.
                Return _FormLayout
            End Get
            Set(ByVal Value As BrowseDialogLayoutSettings)
                _FormLayout = Value
            End Set
        End Property

        ''' <summary>
        ''' The image list used for the browse results in the dialog window.
        ''' </summary>
        <System.ComponentModel.Category("StrataFrame: Form Layout"), _
        System.ComponentModel.Description("The image list used for the browse results in the dialog window.")> _
        Public Property BrowseResultsImageList() As ImageList
            Get
                ' Only the reference is held. Dispose does not touch this image list, so its
                ' lifetime stays with whoever created it.
                Return _BrowseResultsImageList
            End Get
            Set(ByVal Value As ImageList)
                _BrowseResultsImageList = Value
            End Set
        End Property

        ''' <summary>
        ''' Determines the layout and the population methods used to load the browse resultsinto the list
        ''' </summary>
        <System.ComponentModel.Category("StrataFrame: Form Layout"), _
        System.ComponentModel.Description("Determines the layout and the population methods used to load the browse resultsinto the list"), _
        System.ComponentModel.Editor("VelmeNex.StrataFrame.Extensibility.BrowseDialogEditor, VelmeNex StrataFrame Extensibility, Version=1.8.2026.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7", GetType(System.Drawing.Design.UITypeEditor)), _
        System.ComponentModel.TypeConverterAttribute("VelmeNex.StrataFrame.Extensibility.BrowseResultsLayoutConverter, VelmeNex StrataFrame Extensibility, Version=1.8.2026.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7")> _
        Public Property BrowseResultsLayout() As BrowseResultsPopulationSettings
            Get
                ' The setter accepts any value. ShouldSerializeBrowseResultsLayout reads
                ' BrowseColumns and DisplayFieldNames on whatever object is stored here.
                Return _BrowseResultsLayout
            End Get
            Set(ByVal Value As BrowseResultsPopulationSettings)
                _BrowseResultsLayout = Value
            End Set
        End Property

        ''' <summary>
        ''' The imaged used for the header of the browse form.
        ''' </summary>
        <System.ComponentModel.Category("StrataFrame: Browse Header"), _
        System.ComponentModel.Description("The imaged used for the header of the browse form.")> _
        Public Property HeaderImage() As Drawing.Image
            Get
                ' ShouldSerializeHeaderImage writes this only when an image is set;
                ' ResetHeaderImage clears it to Nothing.
                Return _HeaderImage
            End Get
            Set(ByVal Value As System.Drawing.Image)
                _HeaderImage = Value
            End Set
        End Property

        ''' <summary>
        ''' The title used on the header of the browse form.
        ''' </summary>
        <System.ComponentModel.Category("StrataFrame: Browse Header"), _
        System.ComponentModel.Description("The title used on the header of the browse form.")> _
        Public Property HeaderTitle() As String
            Get
                Return _HeaderTitle
            End Get
            Set(ByVal Value As String)
                _HeaderTitle = Value
            End Set
        End Property

        ''' <summary>
        ''' The detail text used on the header of the browse form.
        ''' </summary>
        <System.ComponentModel.Category("StrataFrame: Browse Header"), _
        System.ComponentModel.Description("The detail text used on the header of the browse form.")> _
        Public Property HeaderDetailText() As String
            Get
                ' Backed by _HeaderDesc, so the reset and serialize methods for HeaderDetailText
                ' work on that field.
                Return _HeaderDesc
            End Get
            Set(ByVal Value As String)
                _HeaderDesc = Value
            End Set
        End Property

        ''' <summary>
        ''' The Business Object that is populated with the Browse findings. 
        ''' This is generally the primary business object of the form.
        ''' </summary>
        <System.ComponentModel.Category("StrataFrame: Browse Data"), _
        System.ComponentModel.DefaultValue(CType(Nothing, Object)), _
        System.ComponentModel.Description("The business object that is populated with the browse findings.  " & _
        "This is generally the primary business object of the form."), _
        System.ComponentModel.Editor("VelmeNex.StrataFrame.Extensibility.BusinessObjectToPopulateTypeEditor, VelmeNex StrataFrame Extensibility, Version=1.8.2026.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7", _
        GetType(System.Drawing.Design.UITypeEditor))> _
        Public Overrides Property BusinessObjectToPopulate() As BusinessLayerBase
            Get
                ' Returns the field typed as the base class that BrowseDialogBase declares for
                ' this overridden property.
                Return _BusinessObject
            End Get
            Set(ByVal Value As BusinessLayerBase)
                ' CType to BusinessLayer raises InvalidCastException for a BusinessLayerBase that
                ' is not a BusinessLayer; Nothing is stored as Nothing. ShowDialog needs this set
                ' whenever OK can be returned with ReturnSelectedRecordOnly False.
                _BusinessObject = CType(Value, BusinessLayer)
            End Set
        End Property

        ''' <summary>
        ''' Returns or sets the type of BO that will be used in the browse
        ''' </summary>
        <System.ComponentModel.Category("StrataFrame: Browse Data"), _
        System.ComponentModel.Description("The type of business object that will be used in the browse."), _
        System.ComponentModel.Editor("VelmeNex.StrataFrame.Extensibility.BrowseDialogEditor, VelmeNex StrataFrame Extensibility, Version=1.8.2026.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7", GetType(System.Drawing.Design.UITypeEditor)), _
        System.ComponentModel.TypeConverterAttribute("VelmeNex.StrataFrame.Extensibility.SystemTypeStringConverter, VelmeNex StrataFrame Extensibility, Version=1.8.2026.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7")> _
        Public Overrides Property BusinessObjectType() As String
            Get
                ' Stored as text. ShouldSerializeBusinessObjectType trims it before deciding
                ' whether it is empty.
                Return _BusinessObjectType
            End Get
            Set(ByVal Value As String)
                _BusinessObjectType = Value
            End Set
        End Property

        ''' <summary>
        ''' Collection containing all of the search field information for the browse dialog.
        ''' </summary>
        <System.ComponentModel.Category("StrataFrame: Browse Data"), _
        System.ComponentModel.Description("Collection containing all of the search field information for the browse dialog."), _
            System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), _
        System.ComponentModel.Editor("VelmeNex.StrataFrame.Extensibility.BrowseDialogEditor, VelmeNex StrataFrame Extensibility, Version=1.8.2026.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7", GetType(System.Drawing.Design.UITypeEditor)), _
        System.ComponentModel.TypeConverterAttribute("VelmeNex.StrataFrame.Extensibility.SearchFieldCollectionConverter, VelmeNex StrataFrame Extensibility, Version=1.8.2026.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7")> _
        Public Overrides Property SearchFields() As SearchFieldCollection
            Get
                ' Returns the live collection, not a copy. With
                ' DesignerSerializationVisibility.Content, the designer serializes the items
                ' inside it rather than assigning a new collection.
                Return _SearchFieldCollection
            End Get
            Set(ByVal Value As SearchFieldCollection)
                ' Replaces the collection object. Code still holding the previous collection no
                ' longer sees what this dialog uses.
                _SearchFieldCollection = Value
            End Set
        End Property

#End Region

#Region "Methods"

        ''' <summary>
        ''' Detaches the two pass-through handlers that AddHandlers attaches. In Visual Basic,
        ''' RemoveHandler for a handler that was never attached does nothing, so this is harmless if
        ''' AddHandlers did not run.
        ''' </summary>
        Private Sub RemoveHandlers(ByVal DialogForm As BrowseDialogWindow)
            'remove the events passed through from the form
            RemoveHandler DialogForm.RowPopulating, AddressOf HandleRowPopulating
            RemoveHandler DialogForm.ComboListPopulating, AddressOf HandleComboListPopulating
        End Sub

#Region "Reset and Serialize properties"

        ''' <summary>
        ''' The designer finds ResetX methods by reflection, even private ones, and calls them for
        ''' the property grid's Reset command. Each one below restores the value its
        ''' ShouldSerializeX partner treats as the default.
        ''' </summary>
        Private Sub ResetAcceptKey()
            _AcceptKey = Keys.Control Or Keys.Enter
        End Sub

        ''' <summary>
        ''' The localized resets call Localization.RetrieveTextValue again instead of reusing a
        ''' cached string. A reset therefore yields whatever the lookup returns at that moment,
        ''' matching what the ShouldSerialize check compares against.
        ''' </summary>
        Private Sub ResetAdvancedOptionsText()
            _AdvancedOptionsText = Localization.RetrieveTextValue("UI_BrowseAdvancedOptions", "Advanced Options")
        End Sub

        Private Sub ResetBrowseResultsImageList()
            _BrowseResultsImageList = Nothing
        End Sub

        Private Sub ResetBrowseResultsLayout()
            _BrowseResultsLayout = New BrowseResultsPopulationSettings
        End Sub

        ''' <summary>
        ''' Empty, which ShouldSerializeBusinessObjectType treats as not set.
        ''' </summary>
        Private Sub ResetBusinessObjectType()
            _BusinessObjectType = ""
        End Sub

        Private Sub ResetSearchFieldUpTooltip()
            _SearchFieldUpTooltip = Localization.RetrieveTextValue("UI_SearchFieldUpTooltip", "Move selected search field Up")
        End Sub

        Private Sub ResetSearchFieldSaveTooltip()
            _SearchFieldSaveTooltip = Localization.RetrieveTextValue("UI_SearchFieldSaveTooltip", "Move selected search field Save")
        End Sub

        Private Sub ResetSearchFieldResetTooltip()
            _SearchFieldResetTooltip = Localization.RetrieveTextValue("UI_SearchFieldResetTooltip", "Move selected search field Reset")
        End Sub

        Private Sub ResetSearchFieldDownTooltip()
            _SearchFieldDownTooltip = Localization.RetrieveTextValue("UI_SearchFieldDownTooltip", "Move selected search field down")
        End Sub

        Private Sub ResetFieldNameText()
            _FieldNameText = Localization.RetrieveTextValue("UI_BrowseFieldName", "Field Name")
        End Sub

        Private Sub ResetHeaderDetailText()
            _HeaderDesc = Localization.RetrieveTextValue("UI_BrowseHeaderDetailText", "Enter the search criteria below to find the desired records.")
        End Sub

        Private Sub ResetHeaderTitle()
            _HeaderTitle = Localization.RetrieveTextValue("UI_BrowseHeaderTitle", "Record Browse")
        End Sub

        Private Sub ResetOKText()
            _OKText = Localization.RetrieveTextValue("UI_BrowseOKButtonText", "OK")
        End Sub

        Private Sub ResetUpText()
            _UpText = Localization.RetrieveTextValue("UI_BrowseUpButtonText", "Up")
        End Sub

        Private Sub ResetSearchFieldsText()
            _SearchFieldsText = Localization.RetrieveTextValue("UI_BrowseSearchFields", "Search Fields")
        End Sub

        Private Sub ResetSearchCriteriaText()
            _SearchCriteriaText = Localization.RetrieveTextValue("UI_BrowseSearchCriteria", "Search Criteria")
        End Sub

        Private Sub ResetSearchText()
            _SearchText = Localization.RetrieveTextValue("UI_BrowseSearchButtonText", "Search")
        End Sub

        Private Sub ResetSaveText()
            _SaveText = Localization.RetrieveTextValue("UI_BrowseSaveButtonText", "Save")
        End Sub

        Private Sub ResetResetText()
            _ResetText = Localization.RetrieveTextValue("UI_BrowseResetButtonText", "Reset")
        End Sub

        Private Sub ResetHideResultsText()
            _HideResultsText = Localization.RetrieveTextValue("UI_BrowseHideResultsButtonText", "Hide Results")
        End Sub

        Private Sub ResetDownText()
            _DownText = Localization.RetrieveTextValue("UI_BrowseDownButtonText", "Down")
        End Sub

        Private Sub ResetClearText()
            _ClearText = Localization.RetrieveTextValue("UI_BrowseClearButtonText", "Clear")
        End Sub

        Private Sub ResetCancelText()
            _CancelText = Localization.RetrieveTextValue("UI_BrowseCancelButtonText", "Cancel")
        End Sub

        Private Sub ResetResultsStatusText()
            _ResultsStatusText = Localization.RetrieveTextValue("UI_Browse_Status_ResultsText", _
                                 "{0} results found in {1} seconds")
        End Sub

        ''' <summary>
        ''' Restores the search-criteria status text from its localization key, with its {0}
        ''' placeholder.
        ''' </summary>
        Private Sub ResetEnterSearchCriteraStatusText()
            _EnterSearchCriteraStatusText = Localization.RetrieveTextValue("UI_Browse_Status_EnterSearchCriteria", _
                                                "Enter search criteria and press the {0} key to begin the search")
        End Sub

        ''' <summary>
        ''' Writes the same field as ResetEnterSearchCriteraStatusText, with the same lookup, so
        ''' both resets give an identical result.
        ''' </summary>
        Private Sub ResetSearchCriteriaStatusText()
            _EnterSearchCriteraStatusText = Localization.RetrieveTextValue("UI_Browse_Status_EnterSearchCriteria", _
                                                                "Enter search criteria and press the {0} key to begin the search")
        End Sub

        ''' <summary>
        ''' Clears the existing collection in place, so references already handed out see it empty
        ''' instead of receiving a new collection.
        ''' </summary>
        Private Sub ResetSearchFields()
            _SearchFieldCollection.Clear()
        End Sub

        Private Sub ResetHeaderImage()
            _HeaderImage = Nothing
        End Sub

        ''' <summary>
        ''' Nothing is the designer default for FormLayout; ShouldSerializeFormLayout returns False
        ''' for it.
        ''' </summary>
        Private Sub ResetFormLayout()
            _FormLayout = Nothing
        End Sub

        Private Sub ResetLedgerCardColor1()
            _LedgerCardColor1 = SystemColors.Window
        End Sub

        Private Sub ResetLedgerCardColor2()
            _LedgerCardColor2 = Color.WhiteSmoke
        End Sub

        Private Sub ResetInformationPanel()
            _InformationPanel = ""
        End Sub

        Private Sub ResetSearchKey()
            _SearchKey = Keys.Enter
        End Sub

        Private Sub ResetCancelKey()
            _CancelKey = Keys.Escape
        End Sub

        Private Sub ResetThemeSupport()
            _ThemeSupport = ApplicationThemeSupport.DefaultTheme
        End Sub

        Private Sub ResetInvisibleSplitter()
            _InvisibleSplitter = False
        End Sub

        Private Sub ResetTickMarks()
            _TickMarks = False
        End Sub

        Private Sub ResetAllowSearchFieldsButton()
            _AllowSearchFieldsButton = True
        End Sub

        Private Sub ResetAllowHideResults()
            _AllowHideResults = True
        End Sub

        Private Sub ResetResultsHiddenOnLoad()
            _ResultsHiddenOnLoad = False
        End Sub

        Private Sub ResetRegistryKey()
            _RegistryKey = String.Empty
        End Sub

        Private Sub ResetForceCaseInsensitive()
            ' Assigning Nothing to a Boolean in Visual Basic yields False, the default
            ' ShouldSerializeForceCaseInsensitive expects.
            _ForceCaseInsensitive = Nothing
        End Sub

        Private Sub ResetOrderBy()
            _OrderBy = String.Empty
        End Sub

        Private Sub ResetViewResultsAsLedgerCard()
            ' Nothing here also becomes False for this Boolean field.
            _ViewResultsAsLedgerCard = Nothing
        End Sub

        Private Sub ResetMaximumReturnedRecords()
            ' Same value as the field initializer and the constant in
            ' ShouldSerializeMaximumReturnedRecords.
            _MaxReturnedRecords = 1000
        End Sub

        Private Sub ResetAdvancedOptions()
            _AdvancedOptions = True
        End Sub

        Private Sub ResetForceWindowTopMost()
            ' Yields False, which ShouldSerializeForceWindowTopMost treats as the default.
            _ForceWindowTopMost = Nothing
        End Sub

        ''' <summary>
        ''' The designer calls ShouldSerializeX by reflection to decide whether to emit a property
        ''' into the form's designer code. Every one of these returns False first when
        ''' IsInheritedBrowseDialog is True, so no setting is written for a subclass instance.
        ''' Otherwise they compare the field to its default.
        ''' </summary>
        Private Function ShouldSerializeForceWindowTopMost() As Boolean
            If IsInheritedBrowseDialog() = True Then
                Return False
            Else
                Return _ForceWindowTopMost
            End If
        End Function

        ''' <summary>
        ''' Inverted because the default is True: the method returns True, meaning write, only when
        ''' AdvancedOptions has been set to False.
        ''' </summary>
        Private Function ShouldSerializeAdvancedOptions() As Boolean
            If IsInheritedBrowseDialog() = True Then
                Return False
            Else
                If _AdvancedOptions = True Then
                    Return False
                Else
                    Return True
                End If
            End If
        End Function

        ''' <summary>
        ''' For example, 500 is written and 1000 is omitted. The setter already rules out values
        ''' below 1.
        ''' </summary>
        Private Function ShouldSerializeMaximumReturnedRecords() As Boolean
            If IsInheritedBrowseDialog() = True Then
                Return False
            Else
                If _MaxReturnedRecords = 1000 Then
                    Return False
                Else
                    Return True
                End If
            End If
        End Function

        Private Function ShouldSerializeViewResultsAsLedgerCard() As Boolean
            If IsInheritedBrowseDialog() = True Then
                Return False
            Else
                Return _ViewResultsAsLedgerCard
            End If
        End Function

        Private Function ShouldSerializeOrderBy() As Boolean
            If IsInheritedBrowseDialog() = True Then
                Return False
            Else
                ' IsNullOrEmpty does not trim, so an OrderBy of one space is written.
                ' BusinessObjectType and InformationPanel trim before testing instead.
                Return Not String.IsNullOrEmpty(_OrderBy)
            End If
        End Function

        Private Function ShouldSerializeForceCaseInsensitive() As Boolean
            If IsInheritedBrowseDialog() = True Then
                Return False
            Else
                Return _ForceCaseInsensitive
            End If
        End Function

        Private Function ShouldSerializeRegistryKey() As Boolean
            If IsInheritedBrowseDialog() = True Then
                Return False
            Else
                Return Not String.IsNullOrEmpty(_RegistryKey)
            End If
        End Function

        Private Function ShouldSerializeResultsHiddenOnLoad() As Boolean
            If IsInheritedBrowseDialog() = True Then
                Return False
            Else
                Return _ResultsHiddenOnLoad
            End If
        End Function

        Private Function ShouldSerializeAllowHideResults() As Boolean
            If IsInheritedBrowseDialog() = True Then
                Return False
            Else
                ' Written only when the value is False, since True is the default here.
                Return Not _AllowHideResults
            End If
        End Function

        Private Function ShouldSerializeAllowSearchFieldsButton() As Boolean
            If IsInheritedBrowseDialog() = True Then
                Return False
            Else
                ' Same inversion as AllowHideResults: only False is written.
                Return Not _AllowSearchFieldsButton
            End If
        End Function

        Private Function ShouldSerializeTickMarks() As Boolean
            If IsInheritedBrowseDialog() = True Then
                Return False
            Else
                Return _TickMarks
            End If
        End Function

        Private Function ShouldSerializeInvisibleSplitter() As Boolean
            If IsInheritedBrowseDialog() = True Then
                Return False
            Else
                Return _InvisibleSplitter
            End If
        End Function

        Private Function ShouldSerializeSearchFieldUpTooltip() As Boolean
            If IsInheritedBrowseDialog() = True Then
                Return False
            Else
                ' The default is looked up again at serialize time so the comparison matches what
                ' ResetSearchFieldUpTooltip would restore.
                Dim DefaultValue As String = Localization.RetrieveTextValue("UI_SearchFieldUpTooltip", "Move selected search field Up")
                ' String.Equals here is ordinal and case-sensitive. For example, a tooltip
                ' differing from the lookup only in letter case counts as changed and is written.
                ' The same holds for the text checks below.
                Return (Not _SearchFieldUpTooltip.Equals(DefaultValue))
            End If
        End Function

        Private Function ShouldSerializeSearchFieldSaveTooltip() As Boolean
            If IsInheritedBrowseDialog() = True Then
                Return False
            Else
                Dim DefaultValue As String = Localization.RetrieveTextValue("UI_SearchFieldSaveTooltip", "Move selected search field Save")
                Return (Not _SearchFieldSaveTooltip.Equals(DefaultValue))
            End If
        End Function

        Private Function ShouldSerializeSearchFieldResetTooltip() As Boolean
            If IsInheritedBrowseDialog() = True Then
                Return False
            Else
                Dim DefaultValue As String = Localization.RetrieveTextValue("UI_SearchFieldResetTooltip", "Move selected search field Reset")
                Return (Not _SearchFieldResetTooltip.Equals(DefaultValue))
            End If
        End Function

        Private Function ShouldSerializeSearchFieldDownTooltip() As Boolean
            If IsInheritedBrowseDialog() = True Then
                Return False
            Else
                Dim DefaultValue As String = Localization.RetrieveTextValue("UI_SearchFieldDownTooltip", "Move selected search field down")
                Return (Not _SearchFieldDownTooltip.Equals(DefaultValue))
            End If
        End Function

        Private Function ShouldSerializeFieldNameText() As Boolean
            If IsInheritedBrowseDialog() = True Then
                Return False
            Else
                Dim DefaultValue As String = Localization.RetrieveTextValue("UI_BrowseFieldName", "Field Name")
                Return (Not _FieldNameText.Equals(DefaultValue))
            End If
        End Function
        Private Function ShouldSerializeHeaderDetailText() As Boolean
            If IsInheritedBrowseDialog() = True Then
                Return False
            Else
                Dim DefaultValue As String = Localization.RetrieveTextValue("UI_BrowseHeaderDetailText", "Enter the search criteria below to find the desired records.")
                ' Compares _HeaderDesc, the field behind HeaderDetailText, with a fresh lookup of
                ' the detail text key.
                Return (Not _HeaderDesc.Equals(DefaultValue))
            End If
        End Function

        Private Function ShouldSerializeHeaderTitle() As Boolean
            If IsInheritedBrowseDialog() = True Then
                Return False
            Else
                Dim DefaultValue As String = Localization.RetrieveTextValue("UI_BrowseHeaderTitle", "Record Browse")
                ' If a user types exactly what the lookup returns, the title is treated as
                ' unchanged and omitted.
                Return (Not _HeaderTitle.Equals(DefaultValue))
            End If
        End Function

        Private Function ShouldSerializeOKText() As Boolean
            If IsInheritedBrowseDialog() = True Then
                Return False
            Else
                Dim DefaultValue As String = Localization.RetrieveTextValue("UI_BrowseOKButtonText", "OK")
                Return (Not _OKText.Equals(DefaultValue))
            End If
        End Function

        Private Function ShouldSerializeUpText() As Boolean
            If IsInheritedBrowseDialog() = True Then
                Return False
            Else
                Dim DefaultValue As String = Localization.RetrieveTextValue("UI_BrowseUpButtonText", "Up")
                Return (Not _UpText.Equals(DefaultValue))
            End If
        End Function

        Private Function ShouldSerializeSearchFieldsText() As Boolean
            If IsInheritedBrowseDialog() = True Then
                Return False
            Else
                Dim DefaultValue As String = Localization.RetrieveTextValue("UI_BrowseSearchFields", "Search Fields")
                Return (Not _SearchFieldsText.Equals(DefaultValue))
            End If
        End Function

        Private Function ShouldSerializeSearchCriteriaText() As Boolean
            If IsInheritedBrowseDialog() = True Then
                Return False
            Else
                Dim DefaultValue As String = Localization.RetrieveTextValue("UI_BrowseSearchCriteria", "Search Criteria")
                Return (Not _SearchCriteriaText.Equals(DefaultValue))
            End If
        End Function

        Private Function ShouldSerializeSearchText() As Boolean
            If IsInheritedBrowseDialog() = True Then
                Return False
            Else
                Dim DefaultValue As String = Localization.RetrieveTextValue("UI_BrowseSearchButtonText", "Search")
                Return (Not _SearchText.Equals(DefaultValue))
            End If
        End Function

        Private Function ShouldSerializeSaveText() As Boolean
            If IsInheritedBrowseDialog() = True Then
                Return False
            Else
                Dim DefaultValue As String = Localization.RetrieveTextValue("UI_BrowseSaveButtonText", "Save")
                Return (Not _SaveText.Equals(DefaultValue))
            End If
        End Function

        Private Function ShouldSerializeResetText() As Boolean
            If IsInheritedBrowseDialog() = True Then
                Return False
            Else
                Dim DefaultValue As String = Localization.RetrieveTextValue("UI_BrowseResetButtonText", "Reset")
                Return (Not _ResetText.Equals(DefaultValue))
            End If
        End Function

        Private Function ShouldSerializeHideResultsText() As Boolean
            If IsInheritedBrowseDialog() = True Then
                Return False
            Else
                Dim DefaultValue As String = Localization.RetrieveTextValue("UI_BrowseHideResultsButtonText", "Hide Results")
                Return (Not _HideResultsText.Equals(DefaultValue))
            End If
        End Function

        Private Function ShouldSerializeDownText() As Boolean
            If IsInheritedBrowseDialog() = True Then
                Return False
            Else
                Dim DefaultValue As String = Localization.RetrieveTextValue("UI_BrowseDownButtonText", "Down")
                Return (Not _DownText.Equals(DefaultValue))
            End If
        End Function

        Private Function ShouldSerializeClearText() As Boolean
            If IsInheritedBrowseDialog() = True Then
                Return False
            Else
                Dim DefaultValue As String = Localization.RetrieveTextValue("UI_BrowseClearButtonText", "Clear")
                Return (Not _ClearText.Equals(DefaultValue))
            End If
        End Function

        Private Function ShouldSerializeCancelText() As Boolean
            If IsInheritedBrowseDialog() = True Then
                Return False
            Else
                Dim DefaultValue As String = Localization.RetrieveTextValue("UI_BrowseCancelButtonText", "Cancel")
                Return (Not _CancelText.Equals(DefaultValue))
            End If
        End Function

        Private Function ShouldSerializeAdvancedOptionsText() As Boolean
            If IsInheritedBrowseDialog() = True Then
                Return False
            Else
                Dim DefaultValue As String = Localization.RetrieveTextValue("UI_BrowseAdvancedOptions", "Advanced Options")
                Return (Not _AdvancedOptionsText.Equals(DefaultValue))
            End If
        End Function

        Private Function ShouldSerializeResultsStatusText() As Boolean
            If IsInheritedBrowseDialog() = True Then
                Return False
            Else
                Dim DefaultValue As String = Localization.RetrieveTextValue("UI_Browse_Status_ResultsText", _
                            "{0} results found in {1} seconds")
                ' The comparison includes the placeholders, so editing only a placeholder still
                ' marks the text as changed.
                Return (Not _ResultsStatusText.Equals(DefaultValue))
            End If
        End Function

        Private Function ShouldSerializeEnterSearchCriteraStatusText() As Boolean
            If IsInheritedBrowseDialog() = True Then
                Return False
            Else
                Dim DefaultValue As String = Localization.RetrieveTextValue("UI_Browse_Status_EnterSearchCriteria", _
                            "Enter search criteria and press the {0} key to begin the search")
                ' Tests the same field as ShouldSerializeSearchCriteriaStatusText below, against
                ' the same key and fallback.
                Return (Not _EnterSearchCriteraStatusText.Equals(DefaultValue))
            End If
        End Function

        Private Function ShouldSerializeSearchCriteriaStatusText() As Boolean
            If IsInheritedBrowseDialog() = True Then
                Return False
            Else
                Dim DefaultValue As String = Localization.RetrieveTextValue("UI_Browse_Status_EnterSearchCriteria", _
                          "Enter search criteria and press the {0} key to begin the search")
                ' Tests _EnterSearchCriteraStatusText with the same lookup as
                ' ShouldSerializeEnterSearchCriteraStatusText, so both methods give the same
                ' answer.
                Return (Not _EnterSearchCriteraStatusText.Equals(DefaultValue))
            End If
        End Function

        Private Function ShouldSerializeSearchFields() As Boolean
            If IsInheritedBrowseDialog() = True Then
                Return False
            Else
                ' An empty collection is omitted. One or more items cause the designer to write
                ' the collection's contents.
                If _SearchFieldCollection.Count > 0 Then
                    Return True
                Else
                    Return False
                End If
            End If
        End Function

        Private Function ShouldSerializeHeaderImage() As Boolean
            If IsInheritedBrowseDialog() = True Then
                Return False
            Else
                ' Any non-null image is written; no comparison with a default image is made.
                If _HeaderImage Is Nothing Then
                    Return False
                Else
                    Return True
                End If
            End If
        End Function

        Private Function ShouldSerializeBusinessObjectType() As Boolean
            If IsInheritedBrowseDialog() = True Then
                Return False
            Else
                ' The value is trimmed first, so "   " counts as empty and is not written.
                If _BusinessObjectType.Trim.Length <= 0 Then
                    Return False
                Else
                    Return True
                End If
            End If
        End Function

        Private Function ShouldSerializeFormLayout() As Boolean
            If IsInheritedBrowseDialog() = True Then
                Return False
            Else
                If _FormLayout Is Nothing Then
                    Return False
                Else
                    Return True
                End If
            End If
        End Function

        Private Function ShouldSerializeBrowseResultsLayout() As Boolean
            If IsInheritedBrowseDialog() = True Then
                Return False
            Else
                ' Written when either list has at least one entry. For example, zero columns and
                ' two display field names is still True.
                If _BrowseResultsLayout.BrowseColumns.Count() > 0 OrElse _BrowseResultsLayout.DisplayFieldNames.Count > 0 Then
                    Return True
                Else
                    Return False
                End If
            End If
        End Function

        Private Function ShouldSerializeBrowseResultsImageList() As Boolean
            If IsInheritedBrowseDialog() = True Then
                Return False
            Else
                If _BrowseResultsImageList Is Nothing Then
                    Return False
                Else
                    Return True
                End If
            End If
        End Function

        Private Function ShouldSerializeLedgerCardColor1() As Boolean
            If IsInheritedBrowseDialog() = True Then
                Return False
            Else
                ' Uses Color.Equals, so the named-color state matters as well as the ARGB value.
                If _LedgerCardColor1.Equals(SystemColors.Window) Then
                    Return False
                Else
                    Return True
                End If
            End If
        End Function

        Private Function ShouldSerializeLedgerCardColor2() As Boolean
            If IsInheritedBrowseDialog() = True Then
                Return False
            Else
                If _LedgerCardColor2.Equals(Color.WhiteSmoke) Then
                    Return False
                Else
                    Return True
                End If
            End If
        End Function

        Private Function ShouldSerializeInformationPanel() As Boolean
            If IsInheritedBrowseDialog() = True Then
                Return False
            Else
                ' Trimmed like BusinessObjectType, so whitespace-only text is omitted.
                If _InformationPanel.Trim.Length <= 0 Then
                    Return False
                Else
                    Return True
                End If
            End If
        End Function

        Private Function ShouldSerializeSearchKey() As Boolean
            If IsInheritedBrowseDialog() = True Then
                Return False
            Else
                ' Keys.Enter is the default for this check, matching ResetSearchKey.
                If _SearchKey = Keys.Enter Then
                    Return False
                Else
                    Return True
                End If
            End If
        End Function

        Private Function ShouldSerializeAcceptKey() As Boolean
            If IsInheritedBrowseDialog() = True Then
                Return False
            Else
                ' Compared with the numeric literal from the field initializer rather than with
                ' the named keys used in ResetAcceptKey.
                If _AcceptKey = (131085) Then
                    Return False
                Else
                    Return True
                End If
            End If
        End Function

        ''' <summary>
        ''' Keys.Escape is treated as the default, matching ResetCancelKey.
        ''' </summary>
        Private Function ShouldSerializeCancelKey() As Boolean
            If IsInheritedBrowseDialog() = True Then
                Return False
            Else
                If _CancelKey = Keys.Escape Then
                    Return False
                Else
                    Return True
                End If
            End If
        End Function

        Private Function ShouldSerializeThemeSupport() As Boolean
            If IsInheritedBrowseDialog() = True Then
                Return False
            Else
                ' DefaultTheme matches both the field initializer and ResetThemeSupport.
                If _ThemeSupport = ApplicationThemeSupport.DefaultTheme Then
                    Return False
                Else
                    Return True
                End If
            End If
        End Function

        ''' <summary>
        ''' IsSubclassOf is False for BrowseDialog itself and True for any type deriving from it. A
        ''' component declared as a class inheriting BrowseDialog therefore makes every
        ''' ShouldSerializeX return False, and none of those properties are written to the hosting
        ''' form's designer code. A subclass can override this to return False and restore normal
        ''' serialization.
        ''' </summary>
        Protected Overridable Function IsInheritedBrowseDialog() As Boolean
            Dim Results As Boolean = False
            If Me.GetType.IsSubclassOf(GetType(BrowseDialog)) Then
                Results = True
            End If
            Return Results
        End Function

#End Region

        ''' <summary>
        ''' Public, so the window or other code can raise RowPopulating directly.
        ''' HandleRowPopulating also routes the window's own event through here.
        ''' </summary>
        Public Sub RaiseRowPopulatingEvent(ByVal e As RowPopulatingEventArgs)
            RaiseEvent RowPopulating(e)
        End Sub

        ''' <summary>
        ''' Removes the saved size and position settings of the browse window
        ''' </summary>
        Public Sub ResetSavedFormDimensions()
            ' Does nothing when RegistryKey is empty. Otherwise it deletes the key named by
            ' RegistryKey through a temporary RegistryRepository, which is disposed right after.
            If _RegistryKey.Length > 0 Then
                Dim Repository As New RegistryRepository
                With Repository
                    .RegistryKey = _RegistryKey
                    .DeleteKey()
                    .Dispose()
                End With
            End If
        End Sub

        ''' <summary>
        ''' Retrieves settings from the Registry that will be used to populate the BrowseDialogWindow.  
        ''' Returns Nothing when no RegistryKey is set.
        ''' </summary>
        ''' <param name="formWidth">The default width of the browse window.</param>
        ''' <param name="formHeight">The default height of the browse window.</param>
        ''' <param name="formX">The default X coordinate of the browse window.</param>
        ''' <param name="formY">The default Y coordinate of the browse window.</param>
        ''' <param name="leftSplitter">The default left splitter width.</param>
        ''' <param name="mainSplitter">The default main splitter height.</param>
        ''' <returns>The BrowseDialogUserSettings for this browse dialog. </returns>
        ''' <remarks>
        ''' <para>Override this method together with 
        ''' <see cref="VelmeNex.StrataFrame.UI.Windows.Forms.BrowseDialog.SaveUserSettings" /> to store the
        ''' user settings somewhere other than the registry.</para>
        ''' </remarks>
        Public Overridable Function RetrieveUserSettings( _
                       ByVal formWidth As Integer, _
                       ByVal formHeight As Integer, _
                       ByVal formX As Integer, _
                       ByVal formY As Integer, _
                       ByVal leftSplitter As Integer, _
                       ByVal mainSplitter As Integer) As IBrowseDialogUserSettings

            ' Settings exist only when RegistryKey is set. The caller's numbers go in through
            ' InitializeFields first, then ReadFromRegistry is called with the key. Reading second
            ' keeps InitializeFields from overwriting what was read.
            If Not String.IsNullOrEmpty(RegistryKey) Then
                Dim results As New BrowseDialogUserSettings
                ' The arguments go in as height, width, X, Y, left splitter, main splitter, then a
                ' zero-length string array (an upper bound of -1 gives no elements). A change to
                ' InitializeFields' parameters must keep this order.
                results.InitializeFields(formHeight, formWidth, formX, formY, leftSplitter, mainSplitter, New String(-1) {})
                results.ReadFromRegistry(RegistryKey)
                Return results
            End If
            ' Callers must handle Nothing, which is returned whenever RegistryKey is Nothing or
            ' empty.
            Return Nothing

        End Function

        ''' <summary>
        ''' Saves settings to the Registry from the current run-time browse dialog. 
        ''' </summary>
        ''' <param name="settings">The settings to save, supply your application-specific class derived from
        ''' BrowseDialogUserSettings.</param>
        ''' <remarks>
        ''' <para>Override this method together with 
        ''' <see cref="VelmeNex.StrataFrame.UI.Windows.Forms.BrowseDialog.RetrieveUserSettings" /> to store the
        ''' user settings somewhere other than the registry.</para>
        ''' </remarks>
        Public Overridable Sub SaveUserSettings(ByVal settings As IBrowseDialogUserSettings)

            ' Does nothing without a RegistryKey or with Nothing settings.
            If Not String.IsNullOrEmpty(RegistryKey) AndAlso Not settings Is Nothing Then
                ' CType raises InvalidCastException for an IBrowseDialogUserSettings that is not a
                ' BrowseDialogUserSettings. Using another settings class therefore means
                ' overriding this method together with RetrieveUserSettings.
                CType(settings, BrowseDialogUserSettings).SaveToRegistry(RegistryKey)
            End If

        End Sub

        ''' <summary>
        ''' Shorthand for showing without populating on show and without an owner window.
        ''' </summary>
        Public Function ShowDialog() As System.Windows.Forms.DialogResult
            Return ShowDialog(False)
        End Function

        ''' <summary>
        ''' Passes Nothing as the owner, so the three-argument overload uses the window's
        ''' parameterless ShowDialog.
        ''' </summary>
        Public Overridable Function ShowDialog(ByVal PopulateOnShow As Boolean) As System.Windows.Forms.DialogResult
            Return ShowDialog(PopulateOnShow, Nothing)
        End Function

        ''' <summary>
        ''' Control flows as follows. The window is built around this component, BrowseDialogOpening
        ''' fires, and the window runs modally. On OK the business object is moved to the selection,
        ''' the pass-through handlers are removed, and the window is closed and disposed.
        ''' BrowseDialogClosed then reports the reason. The window's DialogResult is returned
        ''' unchanged.
        ''' </summary>
        Public Overridable Function ShowDialog(ByVal PopulateOnShow As Boolean, ByVal ResultsWindowOwner As System.Windows.Forms.IWin32Window) _
            As System.Windows.Forms.DialogResult
            'create the form to be used for browse results
            Dim DialogForm As New BrowseDialogWindow(Me, PopulateOnShow)

            Dim BrowseResults As DialogResult
            ' Initialized to UserCancelled, but both branches below assign it again before use.
            Dim ClosedReason As BrowseDialogClosedReasons = BrowseDialogClosedReasons.UserCancelled
            Dim BrowseClosedEvent As BrowseDialogClosedEventArgs

            ' Raised after the window object has been constructed but before it is shown.
            RaiseEvent BrowseDialogOpening(EventArgs.Empty)

            ' With an owner the window is shown modally over that owner; otherwise the
            ' parameterless form ShowDialog is used.
            If Not ResultsWindowOwner Is Nothing Then
                BrowseResults = DialogForm.ShowDialog(ResultsWindowOwner)
            Else
                BrowseResults = DialogForm.ShowDialog()
            End If

            ' Only an OK result moves the business object. Any other result is reported as
            ' UserCancelled, whatever its actual value.
            If BrowseResults = DialogResult.OK Then
                ' With ReturnSelectedRecordOnly True the business object is left where it is.
                ' BusinessObjectToPopulate must be set before an OK result arrives with this
                ' False, or the navigation below fails on Nothing.
                If _ReturnSelectedRecordOnly = False Then
                    ' No selected key falls back to navigating to the last record of the business
                    ' object.
                    If DialogForm.SelectedPrimaryKey Is Nothing Then
                        _BusinessObject.Navigate(BusinessNavigationDirection.LastRecord)
                    Else
                        ' GetValues supplies the selected key's values to NavigateToPrimaryKey.
                        _BusinessObject.NavigateToPrimaryKey(DialogForm.SelectedPrimaryKey.GetValues)
                    End If
                End If
                ClosedReason = BrowseDialogClosedReasons.UserSelectedResult
            Else
                ClosedReason = BrowseDialogClosedReasons.UserCancelled
            End If

            ' Handlers are detached before Close and Dispose, so this component is no longer
            ' subscribed to the window's RowPopulating and ComboListPopulating once it is torn
            ' down.
            RemoveHandlers(DialogForm)
            'unload the form
            DialogForm.Close()
            DialogForm.Dispose()

            ' The closed event is raised after the window is disposed. Handlers receive only the
            ' reason and cannot reach the window.
            BrowseClosedEvent = New BrowseDialogClosedEventArgs
            BrowseClosedEvent.Reason = ClosedReason
            RaiseEvent BrowseDialogClosed(BrowseClosedEvent)

            Return BrowseResults

        End Function

        ''' <summary>
        ''' Forwards the window's RowPopulating to this component's subscribers through the public
        ''' raiser.
        ''' </summary>
        Private Sub HandleRowPopulating(ByVal e As RowPopulatingEventArgs)
            'pass the event of the form on to the consumers of this component
            RaiseRowPopulatingEvent(e)
        End Sub

        ''' <summary>
        ''' Forwards the window's ComboListPopulating with the field name unchanged.
        ''' </summary>
        Private Sub HandleComboListPopulating(ByVal FieldName As String, ByVal e As ListPopulatingEventArgs)
            RaiseComboListPopulatingEvent(FieldName, e)
        End Sub

        ''' <summary>
        ''' Friend, so code in this assembly can attach the two pass-through handlers to a window.
        ''' RemoveHandlers detaches the same pair in ShowDialog after the window returns.
        ''' </summary>
        Friend Sub AddHandlers(ByVal DialogForm As BrowseDialogWindow)
            'add RowPopulating Event of the form to this component
            AddHandler DialogForm.RowPopulating, AddressOf HandleRowPopulating
            AddHandler DialogForm.ComboListPopulating, AddressOf HandleComboListPopulating
        End Sub

#End Region

    End Class

End Namespace
