' Footer control for a wizard that lays out Cancel, Finish, Next, Back and Help buttons from the
' right edge, paints a gradient or flat background with a separator strip along the top, and turns
' button clicks into events. Next and Back build NextBackEventArgs from the parent WizardControl
' and raise the event so handlers can redirect or cancel the move, then ask the wizard to activate
' the chosen page. Appearance and layout setters call Invalidate, PositionButtons or both, and
' PositionButtons also sets visibility, tab order and enabled state. The parent wizard reports
' page position through SetStartPage and SetFinishPage. ShouldSerialize/Reset pairs tell the
' designer which values differ from their defaults, and default-color flags let
' SystemColorsChanged refresh only the colors the user never set.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.VisualStyles

Namespace UI.Windows.Forms

<System.ComponentModel.ToolboxItem(False)> _
Partial Public Class WizardNavigation
    Inherits UserControl

    ''' <summary>
    ''' Background gradient colors. They start as ProfessionalColors.GripDark, but the constructor's
    ''' VerifyGradientColors may replace both with a fixed color.
    ''' </summary>
    Dim _GradientBegin As Color = ProfessionalColors.GripDark
    Dim _GradientEnd As Color = ProfessionalColors.GripDark

    ''' <summary>
    ''' Direction of the background brush. A theme can override it at paint time, but only through
    ''' the _Draw copy, so this stored value is not changed.
    ''' </summary>
    Dim _GradientDirection As LinearGradientMode = LinearGradientMode.Vertical

    ''' <summary>
    ''' When True, Help sits at the left edge, _OtherButtonSpacer pixels in. When False, it joins
    ''' the right-aligned row.
    ''' </summary>
    Dim _HelpButtonOnLeft As Boolean = True

    ''' <summary>
    ''' False means Finish shares Next's slot, and the two swap visibility according to
    ''' _OnFinishPage. True shows Finish on its own beside Next.
    ''' </summary>
    Dim _ShowFinishAsDistinctButton As Boolean = False
    Dim _ShowHelpButton As Boolean = True
    Dim _ShowBackButton As Boolean = True
    Dim _ShowNextButton As Boolean = True
    Dim _ShowCancelButton As Boolean = True

    ' Draw the line with these colors, never draw the line "defined" within the button heights
    Dim _SeparatorGradientBegin As Color = ProfessionalColors.MenuItemSelectedGradientBegin
    Dim _SeparatorGradientEnd As Color = ProfessionalColors.MenuItemSelectedGradientEnd
    ' Draw the line along the top of the bot control..
    Dim _SeparatorHeight As Integer = 2

    ' Detailed button settings that keep track of button text, width, and 
    ' localization for the various wizard navigation buttons
    Dim _NextButtonSettings As New WizardNavigationButtonSettings("75", "Next >", "")
    ''' <summary>
    ''' The Reset...ButtonSettings methods rebuild these same defaults, and
    ''' ShouldSerializeAButtonSetting compares against the same captions. A default caption changed
    ''' here must be changed in those places too.
    ''' </summary>
    Dim _BackButtonSettings As New WizardNavigationButtonSettings("75", "< Back", "")
    Dim _CancelButtonSettings As New WizardNavigationButtonSettings("75", "Cancel", "")
    Dim _HelpButtonSettings As New WizardNavigationButtonSettings("75", "Help", "")
    Dim _FinishButtonSettings As New WizardNavigationButtonSettings("75", "Finish", "")

    ' Background style of the control
    Dim _BackgroundStyle As WizardNavigationBackgroundStyle = WizardNavigationBackgroundStyle.Inherit

    ''' <summary>
    ''' Read by both DrawStandardBackground and DrawGradientBackground. Each draws its own form of
    ''' separator.
    ''' </summary>
    Dim _ShowSeparator As Boolean = True

    ' Flag to denote that we are in the "on-paint" event
    Dim _InPaint As Boolean = False

    ''' <summary>
    ''' Set by ParentChanged, and Nothing unless the parent is a WizardControl. Read by the Next and
    ''' Back click handlers, the theme lookup and DoesBack/NextAllowEnabled.
    ''' </summary>
    Dim _Wizard As WizardControl

    ' Initial left and right spacers for the buttons
    Dim _NextBackSpacer As Integer = 2
    ''' <summary>
    ''' _OtherButtonSpacer is the gap between buttons and also the margin from the right edge.
    ''' _NextBackSpacer is the narrower gap PositionButtons places between Next and Back.
    ''' </summary>
    Dim _OtherButtonSpacer As Integer = 10

    ' Flag denoting what page we are on
    Dim _OnFinishPage As Boolean = False
    ''' <summary>
    ''' Starting on the start page leaves Back disabled after the first layout. Starting off the
    ''' finish page shows Next instead of Finish.
    ''' </summary>
    Dim _OnStartPage As Boolean = True

    ' True if the color is the default system color, false if set by user
    Dim _GradientBeginIsDefault As Boolean = False
    Dim _GradientEndIsDefault As Boolean = False
    Dim _SeparatorGradientBeginIsDefault As Boolean = False
    Dim _SeparatorGradientEndIsDefault As Boolean = False

    ''' <summary>
    ''' Snapshot of each button's Enabled value. SaveButtonEnabledStates fills it and
    ''' RestoreButtonStates empties it.
    ''' </summary>
    Dim _ButtonStates As New Dictionary(Of Button, Boolean)

    'these flags is used to mark the status of NextStatus and BackStatus defined in UserControl level
    Friend _NextStatusInUserControl As Boolean = False
    ''' <summary>
    ''' When either flag is True, SetButtonEnableStatusByPagePosition leaves that button's Enabled
    ''' alone, so a value set elsewhere is not overwritten by the page position.
    ''' </summary>
    Friend _BackStatusInUserControl As Boolean = False

    Sub New()
        ' InitializeComponent must run before AttachButtonSettings, because that call writes
        ' width, text and tab stop into the button controls it creates.
        MyBase.New()

        InitializeComponent()

        ' These flags must be read before VerifyGradientColors runs. That call may replace the
        ' ProfessionalColors defaults with fixed colors, after which every ShouldSerialize check
        ' would report the colors as user-set. The color setters clear the flags when a color is
        ' set, and the Reset methods set them again.
        _GradientBeginIsDefault = Not ShouldSerializeGradientBegin()
        _GradientEndIsDefault = Not ShouldSerializeGradientEnd()
        _SeparatorGradientBeginIsDefault = Not ShouldSerializeSeparatorGradientBegin()
        _SeparatorGradientEndIsDefault = Not ShouldSerializeSeparatorGradientEnd()

        VerifyGradientColors()
        ' Copies the five default settings objects into their buttons and subscribes to each one's
        ' PropertyValueChanged, so later edits to a settings object re-layout the footer.
        AttachButtonSettings()

    End Sub

    <Description("Determines if the separator will be shown when rendering the footer."), DefaultValue(True)> _
    Public Property ShowSeparator() As Boolean
        Get
            Return _ShowSeparator
        End Get
        Set(ByVal Value As Boolean)
            _ShowSeparator = Value
            Invalidate()
            ' PositionButtons with its default argument also calls Invalidate, so the separator
            ' change is repainted and the buttons are laid out again in one pass.
            PositionButtons()
        End Set
    End Property
    <Description("The height that the separator will be drawn.  This is only valid for gradient and WindowsXP background styles."), DefaultValue(2)> _
    Public Property SeparatorHeight() As Integer
        Get
            Return _SeparatorHeight
        End Get
        Set(ByVal Value As Integer)
            ' The height also moves the buttons down. PositionButtons adds half of it to the
            ' centred Top, so a height of 2 moves them 1 pixel.
            _SeparatorHeight = Value
            Invalidate()
            PositionButtons()
        End Set
    End Property
    <Description("The background style that will be used to draw the control.")> _
    Public Property BackgroundStyle() As WizardNavigationBackgroundStyle
        Get
            Return _BackgroundStyle
        End Get
        Set(ByVal value As WizardNavigationBackgroundStyle)
            ' Style only affects painting, so no re-layout is done.
            _BackgroundStyle = value
            Invalidate()
        End Set
    End Property
    <Description("The ending gradient used when drawing the footer.")> _
    Public Property SeparatorGradientEnd() As Color
        Get
            Return _SeparatorGradientEnd
        End Get
        Set(ByVal Value As Color)
            _SeparatorGradientEnd = Value
            ' Clearing the default flag stops SystemColorsChanged from overwriting a color the
            ' user chose.
            _SeparatorGradientEndIsDefault = False
            Invalidate()
        End Set
    End Property
    <Description("The beginning gradient used when drawing the footer.")> _
    Public Property SeparatorGradientBegin() As Color
        Get
            Return _SeparatorGradientBegin
        End Get
        Set(ByVal Value As Color)
            _SeparatorGradientBegin = Value
            _SeparatorGradientBeginIsDefault = False
            Invalidate()
        End Set
    End Property
    <Description("The detailed settings associated with the finish button.")> _
    Public Property FinishButtonSettings() As WizardNavigationButtonSettings
        Get
            Return _FinishButtonSettings
        End Get
        Set(ByVal Value As WizardNavigationButtonSettings)
            _FinishButtonSettings = Value
            ' AttachButtonSettings reapplies all five settings objects, not just this one, and
            ' subscribes to the new object's change event.
            AttachButtonSettings()
            PositionButtons()
        End Set
    End Property
    <Description("The detailed settings associated with the help button.")> _
    Public Property HelpButtonSettings() As WizardNavigationButtonSettings
        Get
            Return _HelpButtonSettings
        End Get
        Set(ByVal Value As WizardNavigationButtonSettings)
            _HelpButtonSettings = Value
            AttachButtonSettings()
            PositionButtons()
        End Set
    End Property
    <Description("The detailed settings associated with the cancel button.")> _
    Public Property CancelButtonSettings() As WizardNavigationButtonSettings
        Get
            Return _CancelButtonSettings
        End Get
        Set(ByVal Value As WizardNavigationButtonSettings)
            _CancelButtonSettings = Value
            AttachButtonSettings()
            PositionButtons()
        End Set
    End Property
    <Description("The detailed settings associated with the back button.")> _
    Public Property BackButtonSettings() As WizardNavigationButtonSettings
        Get
            Return _BackButtonSettings
        End Get
        Set(ByVal Value As WizardNavigationButtonSettings)
            _BackButtonSettings = Value
            AttachButtonSettings()
            PositionButtons()
        End Set
    End Property
    <Description("The detailed settings associated with the next button.")> _
    Public Property NextButtonSettings() As WizardNavigationButtonSettings
        Get
            Return _NextButtonSettings
        End Get
        Set(ByVal Value As WizardNavigationButtonSettings)
            _NextButtonSettings = Value
            AttachButtonSettings()
            PositionButtons()
        End Set
    End Property

    Public Property ShowCancelButton() As Boolean
        Get
            Return _ShowCancelButton
        End Get
        Set(ByVal Value As Boolean)
            _ShowCancelButton = Value
            ' PositionButtons invalidates when it repositions, so the Show... setters need no
            ' separate Invalidate.
            PositionButtons()
        End Set
    End Property
    Public Property ShowNextButton() As Boolean
        Get
            Return _ShowNextButton
        End Get
        Set(ByVal Value As Boolean)
            _ShowNextButton = Value
            PositionButtons()
        End Set
    End Property
    Public Property ShowBackButton() As Boolean
        Get
            Return _ShowBackButton
        End Get
        Set(ByVal Value As Boolean)
            _ShowBackButton = Value
            PositionButtons()
        End Set
    End Property
    Public Property ShowHelpButton() As Boolean
        Get
            Return _ShowHelpButton
        End Get
        Set(ByVal Value As Boolean)
            _ShowHelpButton = Value
            PositionButtons()
        End Set
    End Property
    Public Property HelpButtonOnLeft() As Boolean
        Get
            Return _HelpButtonOnLeft
        End Get
        Set(ByVal Value As Boolean)
            _HelpButtonOnLeft = Value
            PositionButtons()
        End Set
    End Property
    Public Property ShowFinishAsDistinctButton() As Boolean
        Get
            Return _ShowFinishAsDistinctButton
        End Get
        Set(ByVal Value As Boolean)
            _ShowFinishAsDistinctButton = Value
            PositionButtons()
        End Set
    End Property

    Public Property GradientDirection() As LinearGradientMode
        Get
            Return _GradientDirection
        End Get
        Set(ByVal value As LinearGradientMode)
            _GradientDirection = value
            Invalidate()
        End Set
    End Property

    Public Property GradientBegin() As Color
        Get
            Return _GradientBegin
        End Get
        Set(ByVal value As Color)
            _GradientBegin = value
            ' Once set by the user, this color no longer follows system color changes, until
            ' ResetGradientBegin restores the flag.
            _GradientBeginIsDefault = False
            Invalidate()
        End Set
    End Property

    Public Property GradientEnd() As Color
        Get
            Return _GradientEnd
        End Get
        Set(ByVal value As Color)
            _GradientEnd = value
            _GradientEndIsDefault = False
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Browsable(False) and the Hidden serialization setting keep this runtime map of control
    ''' references out of the property grid and the designer-generated code.
    ''' </summary>
    <Browsable(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Friend Property ButtonStates() As Dictionary(Of Button, Boolean)
        Get
            Return _ButtonStates
        End Get
        Set(ByVal Value As Dictionary(Of Button, Boolean))
            _ButtonStates = Value
        End Set
    End Property

    Public Event CancelClicked()
    Public Event NextClicked(ByVal e As NextBackEventArgs)
    Public Event BackClicked(ByVal e As NextBackEventArgs)
    Public Event HelpClicked()
    Public Event FinishClicked()

    ''' <summary>
    ''' Delegate types whose signatures match the events, so the Raise... methods can pass the
    ''' Invoke... methods to Control.Invoke.
    ''' </summary>
    Public Delegate Sub Deleg_BackClicked(ByVal e As NextBackEventArgs)
    Public Delegate Sub Deleg_CancelClicked()
    Public Delegate Sub Deleg_FinishClicked()
    Public Delegate Sub Deleg_HelpClicked()
    Public Delegate Sub Deleg_NextClicked(ByVal e As NextBackEventArgs)

    ''' <summary>
    ''' The Invoke... methods raise the event on whatever thread calls them. The Raise... methods
    ''' below choose that thread.
    ''' </summary>
    Private Sub InvokeCancelClicked()
        RaiseEvent CancelClicked()
    End Sub

    Private Sub InvokeHelpClicked()
        RaiseEvent HelpClicked()
    End Sub

    Private Sub InvokeFinishClicked()
        RaiseEvent FinishClicked()
    End Sub

    Private Sub InvokeNextClicked(ByVal e As NextBackEventArgs)
        RaiseEvent NextClicked(e)
    End Sub

    Private Sub InvokeBackClicked(ByVal e As NextBackEventArgs)
        RaiseEvent BackClicked(e)
    End Sub

    Private Sub RaiseCancelClicked()

        ' Off the UI thread, Control.Invoke runs the handlers on the control's thread and blocks
        ' until they return. On the UI thread, the event is raised directly.
        If InvokeRequired Then
            Invoke(New Deleg_CancelClicked(AddressOf InvokeCancelClicked))
        Else
            InvokeCancelClicked()
        End If

    End Sub

    Private Sub RaiseHelpClicked()

        If InvokeRequired Then
            Invoke(New Deleg_HelpClicked(AddressOf InvokeHelpClicked))
        Else
            InvokeHelpClicked()
        End If

    End Sub

    Private Sub RaiseFinishClicked()

        If InvokeRequired Then
            Invoke(New Deleg_FinishClicked(AddressOf InvokeFinishClicked))
        Else
            InvokeFinishClicked()
        End If

    End Sub

    Private Sub RaiseNextClicked(ByVal e As NextBackEventArgs)

        If InvokeRequired Then
            ' Control.Invoke takes the handler arguments as an object array, here holding the
            ' single event-args object.
            Invoke(New Deleg_NextClicked(AddressOf InvokeNextClicked), New Object() {e})
        Else
            InvokeNextClicked(e)
        End If

    End Sub

    Private Sub RaiseBackClicked(ByVal e As NextBackEventArgs)

        If InvokeRequired Then
            Invoke(New Deleg_BackClicked(AddressOf InvokeBackClicked), New Object() {e})
        Else
            InvokeBackClicked(e)
        End If

    End Sub

    ''' <summary>
    ''' Designer pattern: each ShouldSerialize... returns True only when the value differs from its
    ''' default, and the matching Reset... puts the default back.
    ''' </summary>
    Friend Function ShouldSerializeSeparatorGradientEnd() As Boolean

        Return _SeparatorGradientEnd <> ProfessionalColors.MenuItemSelectedGradientEnd

    End Function
    Friend Sub ResetSeparatorGradientEnd()

        _SeparatorGradientEnd = ProfessionalColors.MenuItemSelectedGradientEnd
        ' Setting the flag again lets this color follow the next SystemColorsChanged.
        _SeparatorGradientEndIsDefault = True
        Invalidate()

    End Sub
    Friend Function ShouldSerializeSeparatorGradientBegin() As Boolean

        Return _SeparatorGradientBegin <> ProfessionalColors.MenuItemSelectedGradientBegin

    End Function
    Friend Sub ResetSeparatorGradientBegin()

        _SeparatorGradientBegin = ProfessionalColors.MenuItemSelectedGradientBegin
        _SeparatorGradientBeginIsDefault = True
        Invalidate()

    End Sub
    Friend Function ShouldSerializeBackgroundStyle() As Boolean

        ' Inherit is the default style, so only other styles are written out.
        Return Not (_BackgroundStyle = WizardNavigationBackgroundStyle.Inherit)

    End Function
    Friend Sub ResetBackgroundStyle()

        _BackgroundStyle = WizardNavigationBackgroundStyle.Inherit
        Invalidate()

    End Sub
    Friend Function ShouldSerializeFinishButtonSettings() As Boolean

        Return ShouldSerializeAButtonSetting(_FinishButtonSettings, "Finish")

    End Function
    Friend Sub ResetFinishButtonSettings()

        _FinishButtonSettings = New WizardNavigationButtonSettings("75", "Finish", "")
        AttachButtonSettings()
        PositionButtons()

    End Sub
    Friend Function ShouldSerializeHelpButtonSettings() As Boolean

        Return ShouldSerializeAButtonSetting(_HelpButtonSettings, "Help")

    End Function
    Friend Sub ResetHelpButtonSettings()

        _HelpButtonSettings = New WizardNavigationButtonSettings("75", "Help", "")
        AttachButtonSettings()
        PositionButtons()

    End Sub
    Friend Function ShouldSerializeCancelButtonSettings() As Boolean

        Return ShouldSerializeAButtonSetting(_CancelButtonSettings, "Cancel")

    End Function
    Friend Sub ResetCancelButtonSettings()

        _CancelButtonSettings = New WizardNavigationButtonSettings("75", "Cancel", "")
        AttachButtonSettings()
        PositionButtons()

    End Sub
    Friend Function ShouldSerializeBackButtonSettings() As Boolean

        Return ShouldSerializeAButtonSetting(_BackButtonSettings, "< Back")

    End Function
    Friend Sub ResetBackButtonSettings()

        _BackButtonSettings = New WizardNavigationButtonSettings("75", "< Back", "")
        AttachButtonSettings()
        PositionButtons()

    End Sub
    Friend Function ShouldSerializeNextButtonSettings() As Boolean

        Return ShouldSerializeAButtonSetting(_NextButtonSettings, "Next >")

    End Function
    Friend Sub ResetNextButtonSettings()

        _NextButtonSettings = New WizardNavigationButtonSettings("75", "Next >", "")
        AttachButtonSettings()
        PositionButtons()

    End Sub
    ''' <summary>
    ''' Returns False only when every field still matches the default: width 75, text equal to
    ''' Caption, an empty localization key, and TabStop True. The chained Ifs stop at the first
    ''' mismatch. For example, a Next setting with text "Continue" fails the text check, so
    ''' ShouldSerialize stays False and the function returns True.
    ''' </summary>
    Private Function ShouldSerializeAButtonSetting(ByVal ButtonSetting As WizardNavigationButtonSettings, ByVal Caption As String) As Boolean
        ' True if ButtonSetting <> default
        Dim ShouldSerialize As Boolean = True

        ShouldSerialize = ButtonSetting.ButtonWidth = 75
        If ShouldSerialize Then ShouldSerialize = ButtonSetting.ButtonText.Equals(Caption)
        If ShouldSerialize Then ShouldSerialize = ButtonSetting.ButtonLocalizationKey.Equals("")
        If ShouldSerialize Then ShouldSerialize = ButtonSetting.ButtonTabStop

        Return Not ShouldSerialize

    End Function
    Friend Function ShouldSerializeShowCancelButton() As Boolean

        ' The default is True, so the value is serialized only when the button is hidden. The
        ' other Show... and HelpButtonOnLeft checks follow the same pattern.
        Return Not _ShowCancelButton

    End Function
    Friend Sub ResetShowCancelButton()

        _ShowCancelButton = True
        PositionButtons()

    End Sub
    Friend Function ShouldSerializeShowNextButton() As Boolean

        Return Not _ShowNextButton

    End Function
    Friend Sub ResetShowNextButton()

        _ShowNextButton = True
        PositionButtons()

    End Sub
    Friend Function ShouldSerializeShowBackButton() As Boolean

        Return Not _ShowBackButton

    End Function
    Friend Sub ResetShowBackButton()

        _ShowBackButton = True
        PositionButtons()

    End Sub
    Friend Function ShouldSerializeShowHelpButton() As Boolean

        Return Not _ShowHelpButton

    End Function
    Friend Sub ResetShowHelpButton()

        _ShowHelpButton = True
        PositionButtons()

    End Sub
    Friend Function ShouldSerializeShowFinishAsDistinctButton() As Boolean

        ' The default here is False, so the value is serialized only when Finish is set to be
        ' distinct.
        Return _ShowFinishAsDistinctButton

    End Function
    Friend Sub ResetShowFinishAsDistinctButton()

        _ShowFinishAsDistinctButton = False
        PositionButtons()

    End Sub
    Friend Function ShouldSerializeHelpButtonOnLeft() As Boolean

        Return Not _HelpButtonOnLeft

    End Function
    Friend Sub ResetHelpButtonOnLeft()

        _HelpButtonOnLeft = True
        PositionButtons()

    End Sub

    Friend Function ShouldSerializeGradientDirection() As Boolean

        Return Not _GradientDirection = LinearGradientMode.Vertical
    End Function

    Friend Sub ResetGradientDirection()

        _GradientDirection = LinearGradientMode.Vertical
        Invalidate()

    End Sub

    Friend Function ShouldSerializeGradientBegin() As Boolean

        ' The comparison uses the current ProfessionalColors value. Once VerifyGradientColors has
        ' replaced the color, this returns True even though the user never set it.
        Return Not _GradientBegin = ProfessionalColors.GripDark

    End Function

    Friend Sub ResetGradientBegin()

        _GradientBegin = ProfessionalColors.GripDark
        _GradientBeginIsDefault = True
        Invalidate()

    End Sub

    Friend Function ShouldSerializeGradientEnd() As Boolean

        Return Not _GradientEnd = ProfessionalColors.GripDark

    End Function

    Friend Sub ResetGradientEnd()

        _GradientEnd = ProfessionalColors.GripDark
        _GradientEndIsDefault = True
        Invalidate()

    End Sub

    Private Sub cmdHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        RaiseHelpClicked()
    End Sub

    Private Sub cmdFinish_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdFinish.Click
        RaiseFinishClicked()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        RaiseCancelClicked()
    End Sub

    ''' <summary>
    ''' Button positions are computed from Width and Height, so every resize repeats the layout.
    ''' </summary>
    Private Sub WizardNavigation_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        PositionButtons()
    End Sub

    Private Sub WizardNavigation_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        PositionButtons()
    End Sub

    ''' <summary>
    ''' Only colors still flagged as default take the new ProfessionalColors values.
    ''' VerifyGradientColors may then swap them for fixed colors again, as the constructor does.
    ''' User-set colors are left as they are.
    ''' </summary>
    Private Sub WizardNavigation_SystemColorsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SystemColorsChanged

        If _GradientBeginIsDefault Then
            _GradientBegin = ProfessionalColors.GripDark
        End If

        If _GradientEndIsDefault Then
            _GradientEnd = ProfessionalColors.GripDark
        End If

        If _SeparatorGradientBeginIsDefault Then
            _SeparatorGradientBegin = ProfessionalColors.MenuItemSelectedGradientBegin
        End If

        If _SeparatorGradientEndIsDefault Then
            _SeparatorGradientEnd = ProfessionalColors.MenuItemSelectedGradientEnd
        End If

        VerifyGradientColors()
        Invalidate()
    End Sub

    Private Sub cmdNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNext.Click

        ' Next and Back need _Wizard. ParentChanged sets it only when the parent is a
        ' WizardControl or derives from it; any other parent leaves it Nothing. The page loaded
        ' is read back from the args after the handlers run, and a handler can stop the move with
        ' CancelNavigation.
        Dim NBEvent As New NextBackEventArgs(_Wizard.GetNextPage)
        ' The event is raised before the move, so handlers see the wizard's default target page.
        ' They may replace it or cancel the move.
        RaiseNextClicked(NBEvent)

        If Not NBEvent.CancelNavigation Then
            _Wizard.SetActivePage(NBEvent.NextPageToLoad)
            ' False refreshes button visibility and enabled state without moving any button, since
            ' the layout itself has not changed.
            Me.PositionButtons(False)
        End If

    End Sub

    Private Sub cmdBack_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdBack.Click

        ' Mirrors cmdNext_Click, but starts from the wizard's previous page.
        Dim NBEvent As New NextBackEventArgs(_Wizard.GetPreviousPage)

        RaiseBackClicked(NBEvent)

        If Not NBEvent.CancelNavigation Then
            _Wizard.SetActivePage(NBEvent.NextPageToLoad)
            PositionButtons(False)
        End If

    End Sub

    Private Sub WizardNavigation_ParentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ParentChanged
        ' TypeOf Is also accepts a class derived from WizardControl.
        If TypeOf Parent Is WizardControl Then
            _Wizard = Parent
        Else
            _Wizard = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Left empty so nothing is painted before OnPaint. OnPaint covers the whole control with its
    ''' own bitmap.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)

    End Sub

    ''' <summary>
    ''' Per-paint copies of the colors and direction. A theme can change what is drawn without
    ''' altering the user's property values or what the designer serializes.
    ''' </summary>
    Dim _DrawGradientBegin As Color
    Dim _DrawGradientEnd As Color
    Dim _DrawGradientDirection As LinearGradientMode

    Dim _DrawSeparatorGradientBegin As Color
    Dim _DrawSeparatorGradientEnd As Color

    ''' <summary>
    ''' Resets the copies from the properties on every paint, so a switch back to the Classic theme,
    ''' or to no theme support, takes effect at once.
    ''' </summary>
    Private Sub SetDrawingProperties()
        _DrawGradientBegin = _GradientBegin
        _DrawGradientEnd = _GradientEnd
        _DrawGradientDirection = _GradientDirection

        _DrawSeparatorGradientBegin = _SeparatorGradientBegin
        _DrawSeparatorGradientEnd = _SeparatorGradientEnd
    End Sub

    Private Sub SetThemeProperties()

        SetDrawingProperties()

        ' Theme colors apply only when a wizard parent exists, its ThemeSupport is not NoSupport,
        ' and the theme is not Classic. The gradient direction is also taken from the theme only
        ' with FormatAndColors. Other support levels take just the colors.
        If Not _Wizard Is Nothing AndAlso _Wizard.ThemeSupport <> ApplicationThemeSupport.NoSupport Then

            If ApplicationTheme.Theme <> ApplicationThemeName.Classic Then
                _DrawGradientBegin = ApplicationTheme.ThemeProperties.WizardPageFooterGradientBegin
                _DrawGradientEnd = ApplicationTheme.ThemeProperties.WizardPageFooterGradientEnd
                _DrawSeparatorGradientBegin = ApplicationTheme.ThemeProperties.WizardPageFooterSeparatorGradientBegin
                _DrawSeparatorGradientEnd = ApplicationTheme.ThemeProperties.WizardPageFooterSeparatorGradientEnd

                If _Wizard.ThemeSupport = ApplicationThemeSupport.FormatAndColors Then
                    _DrawGradientDirection = ApplicationTheme.ThemeProperties.WizardPageFooterGradientDirection
                End If

            End If

        End If

    End Sub

    Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)

        ' A paint that re-enters while one is running is skipped.
        If Not _InPaint Then

            _InPaint = True

            SetThemeProperties()
            Dim bm As Bitmap = Nothing
            Dim g As Graphics = Nothing
            Try

                ' Everything is drawn to an off-screen bitmap the size of the control and copied
                ' in one DrawImage. A zero width or height makes the Bitmap constructor throw. The
                ' outer Catch then swallows the error and nothing is drawn.
                bm = New Bitmap(Width, Height)
                g = Graphics.FromImage(bm)

                Select Case _BackgroundStyle

                    ' Inherit follows the current page's style. If the parent is not a
                    ' WizardControl, the cast or the member access throws, and the Catch falls
                    ' back to the gradient.
                    Case WizardNavigationBackgroundStyle.Inherit
                        Try
                            With CType(Parent, WizardControl)
                                If .CurrentPage IsNot Nothing Then
                                    Select Case .CurrentPage.BackgroundStyle
                                        Case WizardPageBackgroundStyle.Inherit, WizardPageBackgroundStyle.Gradient
                                            DrawGradientBackground(g)
                                        Case WizardPageBackgroundStyle.Standard
                                            DrawStandardBackground(g)
                                    End Select
                                Else

                                    ' With no current page, the gradient is used.
                                    DrawGradientBackground(g)
                                End If
                            End With

                        Catch ex As Exception
                            DrawGradientBackground(g)
                        End Try

                    ' The WindowsXP style is drawn exactly like Gradient.
                    Case WizardNavigationBackgroundStyle.Gradient, WizardNavigationBackgroundStyle.WindowsXP
                        DrawGradientBackground(g)
                    Case WizardNavigationBackgroundStyle.Standard
                        DrawStandardBackground(g)

                End Select

                pe.Graphics.DrawImage(bm, 0, 0, bm.Width, bm.Height)

            Catch ex As Exception
            Finally
                If g IsNot Nothing Then g.Dispose()
                If bm IsNot Nothing Then bm.Dispose()
            End Try
            ' Reached even when drawing fails, because the Catch above swallows the error, so the
            ' guard is always released.
            _InPaint = False

        End If
    End Sub

    Private Sub DrawStandardBackground(ByVal DrawObj As Graphics)
        'The background style of the control is Standard.
        'draw the background using the background color of the current page.
        Dim Brush As SolidBrush
        ' Standard fills with the current page's back color, so the footer blends with the page.
        ' With no page, it uses the system control color.
        With CType(Parent, WizardControl)

            If .CurrentPage IsNot Nothing Then
                Brush = New SolidBrush(.CurrentPage.BackColor)
            Else
                Brush = New SolidBrush(SystemColors.Control)
            End If

        End With

        DrawObj.FillRectangle(Brush, New Rectangle(0, 0, Width, Height))
        If ShowSeparator Then

            ' An etched two-line separator. A dark line on row 0 is inset 5 pixels from each side,
            ' and a light line on row 1 is shifted 1 pixel right. For Width 400, that gives 5..395
            ' and 6..396. SeparatorHeight is not used here.
            DrawObj.DrawLine(SystemPens.ControlDark, New Point(5, 0), New Point(Width - 5, 0))
            DrawObj.DrawLine(SystemPens.ControlLight, New Point(6, 1), New Point(Width - 4, 1))

        End If
        Brush.Dispose()
    End Sub

    Private Sub DrawGradientBackground(ByVal DrawObj As Graphics)

        Dim GradientBrush As New LinearGradientBrush(New Rectangle(0, 0, Width, Height), _DrawGradientBegin, _DrawGradientEnd, _DrawGradientDirection)
        Dim SeparatorBrush As LinearGradientBrush

        'The background style is gradient, draw the gradient based on the
        'background gradient setting provided by user.
        Dim cb As New ColorBlend(3)
        ' LinearGradientBrush throws for a rectangle with zero width or height, so the brush is
        ' built at least one pixel high. A SeparatorHeight of 0 then fills nothing.
        Dim r As New Rectangle(0, 0, Width, _SeparatorHeight)
        ' The brush's two end colors are replaced by InterpolationColors below, so their order
        ' here has no effect on the result.
        SeparatorBrush = New LinearGradientBrush(New Rectangle(0, 0, Width, Math.Max(1, _SeparatorHeight)), _DrawSeparatorGradientEnd, _DrawSeparatorGradientBegin, LinearGradientMode.Horizontal)

        ' Begin at both edges and End in the middle. For Width 400, pure End at x = 200 fades to
        ' Begin at x = 0 and x = 400.
        cb.Colors = New Color() {_DrawSeparatorGradientBegin, _DrawSeparatorGradientEnd, _DrawSeparatorGradientBegin}
        cb.Positions = New Single() {0.0F, 0.5F, 1.0F}

        SeparatorBrush.InterpolationColors = cb

        ' The background fills the whole control first. The separator is then drawn over its top
        ' SeparatorHeight rows.
        DrawObj.FillRectangle(GradientBrush, New Rectangle(0, 0, Width, Height))
        If ShowSeparator Then

            DrawObj.FillRectangle(SeparatorBrush, r)

        End If

        GradientBrush.Dispose()
        SeparatorBrush.Dispose()
    End Sub

    ''' <summary>
    ''' Each color pair is handled on its own. A pair is replaced with fixed colors only when both
    ''' colors still equal their ProfessionalColors defaults and the visual style display name is
    ''' not "Windows XP Style", compared case-insensitively. A pair with either color set by the
    ''' user is left alone. After a replacement, the ShouldSerialize checks report those colors as
    ''' set.
    ''' </summary>
    Friend Sub VerifyGradientColors()

        If Not ShouldSerializeGradientBegin AndAlso Not ShouldSerializeGradientEnd AndAlso _
            Not VisualStyleInformation.DisplayName.Equals("Windows XP Style", StringComparison.OrdinalIgnoreCase) Then

            'dark blue: 39, 65, 118
            _GradientBegin = Color.FromArgb(39, 65, 118)
            _GradientEnd = Color.FromArgb(39, 65, 118)
        End If

        If Not ShouldSerializeSeparatorGradientBegin AndAlso Not ShouldSerializeSeparatorGradientEnd AndAlso _
            Not VisualStyleInformation.DisplayName.Equals("Windows XP Style", StringComparison.OrdinalIgnoreCase) Then
            _SeparatorGradientBegin = Color.FromArgb(255, 255, 222)
            _SeparatorGradientEnd = Color.FromArgb(255, 203, 136)
        End If

    End Sub

    ' Stores the enabled status of the buttons
    Friend Sub SaveButtonEnabledStates()

        ' Clearing first matters because Dictionary.Add throws on a duplicate key. A second save
        ' without a restore in between would otherwise fail.
        _ButtonStates.Clear()
        _ButtonStates.Add(Me.cmdCancel, Me.cmdCancel.Enabled)
        _ButtonStates.Add(Me.cmdFinish, Me.cmdFinish.Enabled)
        _ButtonStates.Add(Me.cmdNext, Me.cmdNext.Enabled)
        _ButtonStates.Add(Me.cmdBack, Me.cmdBack.Enabled)
        _ButtonStates.Add(Me.cmdHelp, Me.cmdHelp.Enabled)

    End Sub

    ' restores the enabled status of the buttons
    Friend Sub RestoreButtonStates()
        Dim myButton As Button

        ' Each saved button gets its recorded Enabled value back. The map is then cleared, so a
        ' second restore without a new save changes nothing.
        For Each myButton In _ButtonStates.Keys

            myButton.Enabled = _ButtonStates.Item(myButton)

        Next

        _ButtonStates.Clear()

    End Sub

    Private Sub AttachButtonSettings()

        ' Suspending layout groups the five width and text changes into one layout pass.
        Me.SuspendLayout()

        UpdateButtonSettings(cmdNext, _NextButtonSettings)
        UpdateButtonSettings(cmdBack, _BackButtonSettings)
        UpdateButtonSettings(cmdCancel, _CancelButtonSettings)
        UpdateButtonSettings(cmdHelp, _HelpButtonSettings)
        UpdateButtonSettings(cmdFinish, _FinishButtonSettings)

        Me.ResumeLayout()

    End Sub

    Private Sub UpdateButtonSettings(ByVal UpdateButton As Button, ByVal Settings As WizardNavigationButtonSettings)

        Try
            ' Removing the handler first keeps a single subscription per settings object, even
            ' though AttachButtonSettings runs again on every property change.
            RemoveHandler Settings.PropertyValueChanged, AddressOf HandlePropertyValueChanged
        Catch ex As Exception
            'nothing
        End Try

        UpdateButton.Width = Settings.ButtonWidth
        UpdateButton.Text = Settings.ButtonText
        UpdateButton.LocalizationKey = Settings.ButtonLocalizationKey
        UpdateButton.TabStop = Settings.ButtonTabStop
        AddHandler Settings.PropertyValueChanged, AddressOf HandlePropertyValueChanged
    End Sub

    ''' <summary>
    ''' A change to any one settings object reapplies all five and repeats the layout.
    ''' </summary>
    Private Sub HandlePropertyValueChanged()
        AttachButtonSettings()
        PositionButtons()
    End Sub

    Private Sub PositionButtons(Optional ByVal Reposition As Boolean = True)

        ' Layout runs right to left. Left starts one spacer in from the right edge, and each
        ' placed button moves it further left.
        Dim Left As Integer = Width - _OtherButtonSpacer
        ' The button is centred vertically, then shifted down by half the separator height. For
        ' Height 40, button height 23 and separator 2: 17 / 2 = 8.5, which the Integer assignment
        ' rounds to 8, plus CInt(1) gives Top 9.
        Dim Top As Integer = (Height - cmdNext.Height) / 2

        Top += CInt(_SeparatorHeight / 2)

        If Reposition Then

            Me.Invalidate()
            For Each ThisButton As Button In SetButtonVisibility()
                If ThisButton Is cmdBack Then
                    ' Back is placed next to Next by undoing the normal gap and using the narrow
                    ' one. For Width 400 with 75-pixel buttons: Cancel at 315, Next at 230, and
                    ' Back's right edge at 228, leaving a 2-pixel gap.
                    Left += _OtherButtonSpacer
                    Left -= _NextBackSpacer
                End If

                ' Help on the left sits at a fixed x and does not use up Left, so the
                ' right-aligned row is unaffected.
                If ThisButton Is cmdHelp AndAlso _HelpButtonOnLeft Then
                    cmdHelp.Left = _OtherButtonSpacer
                    cmdHelp.Top = Top
                Else
                    ThisButton.Top = Top
                    ThisButton.Left = Left - ThisButton.Width
                    Left -= (_OtherButtonSpacer + ThisButton.Width)
                End If

            Next

            If Not _ShowFinishAsDistinctButton AndAlso cmdNext.Visible Then
                ' Finish takes Next's position, so swapping which one is visible later, without a
                ' re-layout, keeps the button in the same place.
                cmdFinish.Location = cmdNext.Location
            End If

        Else
            SetButtonVisibility()
        End If

        ' Repeats the Next/Finish swap after layout. When ShowNextButton is False, neither branch
        ' applies and SetButtonVisibility has already hidden both.
        If Not _ShowFinishAsDistinctButton AndAlso _ShowNextButton AndAlso _OnFinishPage Then
            cmdFinish.Visible = True
            cmdNext.Visible = False
        ElseIf Not _ShowFinishAsDistinctButton AndAlso _ShowNextButton AndAlso Not _OnFinishPage Then
            cmdFinish.Visible = False
            cmdNext.Visible = True
        End If

        SetButtonEnableStatusByPagePosition()

        ' The parent wizard is called back after every layout or visibility pass, but only when
        ' the parent is a WizardControl.
        If TypeOf Parent Is WizardControl Then
            DirectCast(Parent, WizardControl).SetFormAcceptAndCancelButtons()
        End If

    End Sub

    ''' <summary>
    ''' Returns the visible buttons in right-to-left order: Cancel, Finish, Next, Back. Help comes
    ''' last when it is on the left. Otherwise it is inserted first, which places it at the far
    ''' right.
    ''' </summary>
    Private Function SetButtonVisibility() As List(Of Button)

        Dim VisibleButtons As New List(Of Button)

        ' Set the visible status of the toggleable buttons
        cmdHelp.Visible = _ShowHelpButton
        cmdBack.Visible = _ShowBackButton
        If _ShowFinishAsDistinctButton Then
            cmdNext.Visible = _ShowNextButton
            cmdFinish.Visible = True
        Else
            ' In shared-slot mode, only one of Next and Finish is visible, chosen by
            ' _OnFinishPage. Both are hidden when ShowNextButton is False.
            cmdNext.Visible = _ShowNextButton AndAlso Not _OnFinishPage
            cmdFinish.Visible = _ShowNextButton AndAlso _OnFinishPage
        End If
        cmdCancel.Visible = _ShowCancelButton

        ' Load all the visible buttons into the collection
        If cmdCancel.Visible Then VisibleButtons.Add(cmdCancel)
        If cmdFinish.Visible Then VisibleButtons.Add(cmdFinish)
        If cmdNext.Visible Then VisibleButtons.Add(cmdNext)
        If cmdBack.Visible Then VisibleButtons.Add(cmdBack)
        If cmdHelp.Visible Then
            ' With an empty list, Add and Insert(0) give the same result, so Help on the right
            ' goes down the Add path.
            If _HelpButtonOnLeft OrElse VisibleButtons.Count = 0 Then
                VisibleButtons.Add(cmdHelp)
            Else
                VisibleButtons.Insert(0, cmdHelp)
            End If
        End If

        ' Repair tab order
        For i As Integer = VisibleButtons.Count - 1 To 0 Step -1
            ' Tab order runs opposite to list order, so the leftmost button gets TabIndex 0. For
            ' example, Cancel, Next, Back gives Back 0, Next 1, Cancel 2.
            VisibleButtons(i).TabIndex = VisibleButtons.Count - 1 - i
        Next

        Return VisibleButtons

    End Function

    Private Sub SetButtonEnableStatusByPagePosition()

        ' Set the enabled status of the navigation buttons
        If Not _BackStatusInUserControl Then
            ' Back is disabled on the start page and Next on the finish page, unless the matching
            ' ...StatusInUserControl flag keeps an Enabled value set elsewhere.
            cmdBack.Enabled = Not _OnStartPage
        End If

        If Not _NextStatusInUserControl Then
            cmdNext.Enabled = Not _OnFinishPage
        End If

    End Sub
    ''' <summary>
    ''' True only when the wizard has more than one page and the current index is above 0. With 3
    ''' pages, index 0 gives False and index 2 gives True. Requires _Wizard to be set.
    ''' </summary>
    Friend Function DoesBackAllowEnabled() As Boolean
        Dim Result As Boolean = False

        'if the wizard only have one page or the current page is the first page
        If _Wizard.PageCollection.Count > 1 AndAlso _Wizard.CurrentPageIndex > 0 Then
            Result = True
        End If

        Return Result
    End Function
    ''' <summary>
    ''' True only when there is more than one page and the current page is not the last. With 3
    ''' pages, index 2 gives False and index 1 gives True.
    ''' </summary>
    Friend Function DoesNextAllowEnabled() As Boolean
        Dim Result As Boolean = False

        'if the wizard only have one page or the current page is the last page
        If _Wizard.PageCollection.Count > 1 AndAlso _Wizard.CurrentPageIndex < _Wizard.PageCollection.Count - 1 Then
            Result = True
        End If

        Return Result
    End Function
    Friend Sub SetFinishPage(ByVal OnFinishPage As Boolean)

        _OnFinishPage = OnFinishPage
        ' Page position changes only visibility and enabled state, so the buttons are not moved.
        PositionButtons(False)

    End Sub
    Friend Sub SetStartPage(ByVal OnStartPage As Boolean)
        _OnStartPage = OnStartPage
        PositionButtons(False)
    End Sub

    ''' <summary>
    ''' Returns a reference to the next button cmdNext.
    ''' </summary>
    ''' <returns>A Button object reference.</returns>
    ''' <remarks></remarks>
    Public Function GetNextButtonReference() As Button
        ' Returns the live control, so any change a caller makes to it applies to the footer's own
        ' Next button.
        Return cmdNext
    End Function

End Class
End Namespace
