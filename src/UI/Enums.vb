Namespace UI

    Public Enum BackgroundStyles
        None = 0
        Gradient = 1
    End Enum

    Public Enum CloseButtonBehaviorType
        [Event] = 0
        FormClose = 1
    End Enum

    Public Enum CloseButtonType
        None = 0
        StandardCross = 1
        CrossWithBorder = 2
        ThreeDCross = 3
        WindowsCloseButton = 4
        WindowsExplorerCloseButton = 5
        CustomPicture = 6
    End Enum

    Public Enum InitialBodyVisibilityOptions
        Visible = 0
        Collapsed = 1
    End Enum

    Public Enum MinimizeBodyBehaviorType
        Scroll = 0
        Jump = 1
    End Enum

    Public Enum MinimizeButtonBehaviorType
        Internal = 0
        [Event] = 1
        MinimizeWindow = 2
    End Enum

    Public Enum MinimizeButtonType
        None = 0
        Triangle = 1
        TriangleWithBorder = 2
        ThreeDTriangle = 3
        WINDOWSMinimizeButton = 4
        WINDOWSThemedDoubleArrow = 5
        Custom = 6
    End Enum

    Public Enum LinkMenuItemBehavior
        ClickAndStick = 0
        ClickOnly = 1
    End Enum

    Public Enum LinkMenuItemState
        Normal = 0
        Hover = 1
        Down = 2
        Selected = 3
        Disabled = 4
    End Enum

    Public Enum LinkMenuItemType
        LinkItem = 0
        Seperator = 1
    End Enum

    Public Enum LinkMenuTextAlignment
        Left = 0
        Right = 1
    End Enum

    Public Enum ThemedLinkMenuGlyph
        None = 0
        TriangleRight = 1
    End Enum

    Public Enum ThemedLinkMenuItemGroupAction
        Enable = 0
        Disable = 1
        Hide = 2
        Show = 3
    End Enum

    ''' <summary>
    ''' How the items of a themed list view are selected; the soft collision list names whole-row
    ''' selection Row and FullRow.
    ''' </summary>
    Public Enum ListViewItemSelectionType
        None = 0
        [Single] = 1
        Multi = 2
        DisabledItemsOnly = 3
        Row = 4
        FullRow = 4
    End Enum

    Public Enum PopulateOnLoadOptions
        Populate = 0
        Yes = 0
        DoNotPopulate = 1
        UseFormSetting = 2
    End Enum

End Namespace

Namespace UI

    ''' <summary>
    ''' The kind of a wizard page: a welcome page, an interior page, or a setup (finish) page;
    ''' the pages name them in several ways.
    ''' </summary>
    Public Enum WizardPageType
        InteriorPage = 0
        DefaultValue = 0
        Middle = 0
        EditData = 0
        Datasource = 0
        WelcomePage = 1
        Start = 1
        Initial = 1
        SetupPage = 2
        Finish = 2
    End Enum

    Public Enum WizardPageDisplayStyle
        DisplayHeader = 0
        DefaultValue = 0
        StandardPage = 1
    End Enum

    Public Enum WizardPageNavigationType
        AllowBackwardsNavigation = 0
        DefaultValue = 0
        PreventBackwardsNavigation = 1
    End Enum

    Public Enum WizardPageBackgroundStyle
        Gradient = 0
        Solid = 1
        Standard = 1
        XPStyle = 2
        Inherit = 3
    End Enum

    Public Enum WizardNavigationBackgroundStyle
        Inherit = 0
        Gradient = 1
        WindowsXP = 2
        Standard = 3
    End Enum

    ''' <summary>
    ''' Unknown leaves a navigation button to the wizard; Disabled keeps it disabled.
    ''' </summary>
    Public Enum WizardNavigationButtonStatus
        Unknown = 0
        Disabled = 1
    End Enum

    <Flags()>
    Public Enum WizardNavigationButtons
        cmdBack = 1
        cmdNext = 2
        cmdFinish = 4
        cmdCancel = 8
        cmdHelp = 16
    End Enum

    Public Enum WizardPageAcceptButton
        NextOrFinish = 0
        NextOnly = 1
        FinishOnly = 2
    End Enum

    Public Enum WizardPageCancelButton
        Cancel = 0
        None = 1
    End Enum

End Namespace

Namespace UI

    ''' <summary>
    ''' The state of a progress indicator step: waiting (to do), active (current), completed, or
    ''' failed; the callers name these states in several ways.
    ''' </summary>
    Public Enum ProgressIndicatorItemStatus
        Waiting = 0
        Pending = 0
        ToDo = 0
        [Default] = 0
        Incomplete = 0
        Active = 1
        Current = 1
        Completed = 2
        [Error] = 3
    End Enum

    Public Enum ProgressIndicatorItemType
        AutoDetermine = 0
        [Default] = 0
        Item = 1
        DataItem = 1
        Header = 2
    End Enum

    Public Enum ProgressIndicatorImageType
        StandardImages = 0
        RadioButtons = 1
        CustomImages = 2
    End Enum

    ''' <summary>
    ''' Gradient paints the theme gradient; ContainerColor (ClearBackground) shows what lies behind.
    ''' </summary>
    Public Enum ProgressIndicatorBackgroundStyle
        Gradient = 0
        Auto = 0
        ContainerColor = 1
        ClearBackground = 1
    End Enum

End Namespace
