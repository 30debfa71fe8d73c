' Draws and lays out a wizard footer: a row of Cancel, Finish, Next, Back and Help buttons over a
' gradient or flat background, and turns their clicks into events. When the parent is a
' WizardControl, a Next or Back click asks it for the proposed page, raises NextClicked or
' BackClicked so handlers can cancel, and then tells the wizard to switch pages. Button
' visibility, tab order, placement and enabled state are all set in PositionButtons, which
' property setters, Reset routines, resizes and the start/finish page flags call. Painting first
' resolves colors from the control's own properties or the application theme into the _Draw
' fields, then renders into an off-screen bitmap and copies it to the screen.
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.Windows.Forms.VisualStyles

Namespace UI.Windows.Forms
<ToolboxItem(False)> _
Partial Public Class WizardNavigation

#Region "Constructor"

    ''' <summary>
    ''' These delegate signatures match the Invoke routines, so each event raise can be marshalled
    ''' onto the control's thread through Control.Invoke.
    ''' </summary>
    Delegate Sub Deleg_CancelClicked()
    Delegate Sub Deleg_HelpClicked()
    Delegate Sub Deleg_FinishClicked()
    Delegate Sub Deleg_NextClicked(ByVal e As NextBackEventArgs)
    Delegate Sub Deleg_BackClicked(ByVal e As NextBackEventArgs)

    ''' <summary>
    ''' The IsDefault flags record whether each color still equals its ProfessionalColors default
    ''' before VerifyGradientColors may replace it, so SystemColorsChanged later refreshes only
    ''' colors nobody customized; calling VerifyGradientColors first would clear the flags for the
    ''' colors it replaced. AttachButtonSettings then pushes the default settings onto the buttons
    ''' and subscribes to their changes.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        _GradientBeginIsDefault = Not ShouldSerializeGradientBegin()
        _GradientEndIsDefault = Not ShouldSerializeGradientEnd()
        _SeparatorGradientBeginIsDefault = Not ShouldSerializeSeparatorGradientBegin()
        _SeparatorGradientEndIsDefault = Not ShouldSerializeSeparatorGradientEnd()
        VerifyGradientColors()
        AttachButtonSettings()
    End Sub
#End Region

#Region "Properties"

    <DefaultValue(True), Description("Determines if the separator will be shown when rendering the footer.")> _
    Public Property ShowSeparator() As Boolean
        Get
            Return _ShowSeparator
        End Get
        Set(ByVal value As Boolean)
            _ShowSeparator = value
            Invalidate()
            PositionButtons(True)
        End Set
    End Property

    ''' <summary>
    ''' PositionButtons shifts the buttons down by half this height, so a change moves them as well
    ''' as repainting; for example, a height of 2 lowers every button by 1 pixel.
    ''' </summary>
    <DefaultValue(2), Description("The height that the separator will be drawn.  This is only valid for gradient and WindowsXP background styles.")> _
    Public Property SeparatorHeight() As Integer
        Get
            Return _SeparatorHeight
        End Get
        Set(ByVal value As Integer)
            _SeparatorHeight = value
            Invalidate()
            PositionButtons(True)
        End Set
    End Property

    ''' <summary>
    ''' OnPaint uses this to choose the drawing routine; UseWizardPageDetails follows the current
    ''' wizard page's own background style instead.
    ''' </summary>
    <Description("The background style that will be used to draw the control.")> _
    Public Property BackgroundStyle() As WizardNavigationBackgroundStyle
        Get
            Return _BackgroundStyle
        End Get
        Set(ByVal value As WizardNavigationBackgroundStyle)
            _BackgroundStyle = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' This is only the base value: SetThemeProperties replaces it with a theme color at paint time
    ''' when a theme applies, so a change here may not show on screen.
    ''' </summary>
    <Description("The ending gradient used when drawing the footer.")> _
    Public Property SeparatorGradientEnd() As Color
        Get
            Return _SeparatorGradientEnd
        End Get
        Set(ByVal value As Color)
            _SeparatorGradientEnd = value
            Invalidate()
        End Set
    End Property

    <Description("The beginning gradient used when drawing the footer.")> _
    Public Property SeparatorGradientBegin() As Color
        Get
            Return _SeparatorGradientBegin
        End Get
        Set(ByVal value As Color)
            _SeparatorGradientBegin = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Replacing a settings object re-applies all five settings to the buttons and subscribes to
    ''' the new object's change notifications; the layout is only recomputed later, on a change
    ''' notification, resize or other PositionButtons call.
    ''' </summary>
    <Description("The detailed settings associated with the finish button.")> _
    Public Property FinishButtonSettings() As WizardNavigationButtonSettings
        Get
            Return _FinishButtonSettings
        End Get
        Set(ByVal value As WizardNavigationButtonSettings)
            _FinishButtonSettings = value
            AttachButtonSettings()
        End Set
    End Property

    <Description("The detailed settings associated with the help button.")> _
    Public Property HelpButtonSettings() As WizardNavigationButtonSettings
        Get
            Return _HelpButtonSettings
        End Get
        Set(ByVal value As WizardNavigationButtonSettings)
            _HelpButtonSettings = value
            AttachButtonSettings()
        End Set
    End Property

    <Description("The detailed settings associated with the cancel button.")> _
    Public Property CancelButtonSettings() As WizardNavigationButtonSettings
        Get
            Return _CancelButtonSettings
        End Get
        Set(ByVal value As WizardNavigationButtonSettings)
            _CancelButtonSettings = value
            AttachButtonSettings()
        End Set
    End Property

    <Description("The detailed settings associated with the back button.")> _
    Public Property BackButtonSettings() As WizardNavigationButtonSettings
        Get
            Return _BackButtonSettings
        End Get
        Set(ByVal value As WizardNavigationButtonSettings)
            _BackButtonSettings = value
            AttachButtonSettings()
        End Set
    End Property

    <Description("The detailed settings associated with the next button.")> _
    Public Property NextButtonSettings() As WizardNavigationButtonSettings
        Get
            Return _NextButtonSettings
        End Get

        Set(ByVal value As WizardNavigationButtonSettings)
            _NextButtonSettings = value
            AttachButtonSettings()
        End Set
    End Property


    ''' <summary>
    ''' Each Show flag is read by SetButtonVisibility; the setter re-runs the full layout so the
    ''' remaining visible buttons close up from the right.
    ''' </summary>
    Public Property ShowCancelButton() As Boolean
        Get
            Return _ShowCancelButton
        End Get
        Set(ByVal value As Boolean)
            _ShowCancelButton = value
            PositionButtons(True)
        End Set
    End Property

    Public Property ShowNextButton() As Boolean
        Get
            Return _ShowNextButton
        End Get
        Set(ByVal value As Boolean)
            _ShowNextButton = value
            PositionButtons(True)
        End Set
    End Property

    Public Property ShowBackButton() As Boolean
        Get
            Return _ShowBackButton
        End Get
        Set(ByVal value As Boolean)
            _ShowBackButton = value
            PositionButtons(True)
        End Set
    End Property

    Public Property ShowHelpButton() As Boolean
        Get
            Return _ShowHelpButton
        End Get
        Set(ByVal value As Boolean)
            _ShowHelpButton = value
            PositionButtons(True)
        End Set
    End Property

    ''' <summary>
    ''' When True, Help is pinned to the left margin instead of joining the right-aligned row.
    ''' </summary>
    Public Property HelpButtonOnLeft() As Boolean
        Get
            Return _HelpButtonOnLeft
        End Get
        Set(ByVal value As Boolean)
            _HelpButtonOnLeft = value
            PositionButtons(True)
        End Set
    End Property

    ''' <summary>
    ''' When False, Finish and Next share one slot and only one of them shows, chosen by the
    ''' finish-page flag; when True, Finish is always visible in a slot of its own.
    ''' </summary>
    Public Property ShowFinishAsDistinctButton() As Boolean
        Get
            Return _ShowFinishAsDistinctButton
        End Get
        Set(ByVal value As Boolean)
            _ShowFinishAsDistinctButton = value
            PositionButtons(True)
        End Set
    End Property

    ''' <summary>
    ''' Under ApplicationThemeSupport.ColorAndDirection the theme's direction overrides this value
    ''' at paint time.
    ''' </summary>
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
            Invalidate()
        End Set
    End Property

    Public Property GradientEnd() As Color
        Get
            Return _GradientEnd
        End Get
        Set(ByVal value As Color)
            _GradientEnd = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Holds the snapshot written by SaveButtonEnabledStates and consumed by RestoreButtonStates;
    ''' it is hidden from the designer and the property grid.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
    Browsable(False)> _
    Friend Property ButtonStates() As Dictionary(Of Button, Boolean)
        Get
            Return _ButtonStates
        End Get
        Set(ByVal value As Dictionary(Of Button, Boolean))
            _ButtonStates = value
        End Set
    End Property

    ''' <summary>
    ''' These defaults must stay in step with the Reset routines and ShouldSerializeAButtonSetting,
    ''' which compare against width 75, the same caption, an empty localization key and TabStop
    ''' True.
    ''' </summary>
    Private _NextButtonSettings As WizardNavigationButtonSettings = New WizardNavigationButtonSettings("75", "Next >", "")
    Private _BackButtonSettings As WizardNavigationButtonSettings = New WizardNavigationButtonSettings("75", "< Back", "")
    Private _CancelButtonSettings As WizardNavigationButtonSettings = New WizardNavigationButtonSettings("75", "Cancel", "")
    Private _HelpButtonSettings As WizardNavigationButtonSettings = New WizardNavigationButtonSettings("75", "Help", "")
    Private _FinishButtonSettings As WizardNavigationButtonSettings = New WizardNavigationButtonSettings("75", "Finish", "")
    ''' <summary>
    ''' Matches the default checked by ShouldSerializeBackgroundStyle and restored by
    ''' ResetBackgroundStyle.
    ''' </summary>
    Private _BackgroundStyle As WizardNavigationBackgroundStyle = WizardNavigationBackgroundStyle.UseWizardPageDetails

#End Region

#Region "Events"

#End Region

#Region "Event Invocators"

    ''' <summary>
    ''' The Invoke routines perform the actual RaiseEvent; the Raise routines reach them either
    ''' directly or through Control.Invoke.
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

#End Region

#Region "Event Raisers"

    ''' <summary>
    ''' Control.Invoke blocks until the delegate has run on the thread that owns the control's
    ''' handle, so a caller on another thread continues only after the handlers have finished.
    ''' </summary>
    Private Sub RaiseCancelClicked()
        If Me.InvokeRequired Then
            Me.Invoke(New Deleg_CancelClicked(AddressOf InvokeCancelClicked))
        Else
            InvokeCancelClicked()
        End If
    End Sub

    Private Sub RaiseHelpClicked()
        If Me.InvokeRequired Then
            Me.Invoke(New Deleg_HelpClicked(AddressOf InvokeHelpClicked))
        Else
            InvokeHelpClicked()
        End If
    End Sub

    Private Sub RaiseFinishClicked()
        If Me.InvokeRequired Then
            Me.Invoke(New Deleg_FinishClicked(AddressOf InvokeFinishClicked))
        Else
            InvokeFinishClicked()
        End If
    End Sub

    ''' <summary>
    ''' Because Invoke is synchronous, any change a handler makes to e, such as CancelNavigation, is
    ''' in place before cmdNext_Click reads it back.
    ''' </summary>
    Private Sub RaiseNextClicked(ByVal e As NextBackEventArgs)
        If Me.InvokeRequired Then
            Me.Invoke(New Deleg_NextClicked(AddressOf InvokeNextClicked), e)
        Else
            InvokeNextClicked(e)
        End If
    End Sub

    Private Sub RaiseBackClicked(ByVal e As NextBackEventArgs)
        If Me.InvokeRequired Then
            Me.Invoke(New Deleg_BackClicked(AddressOf InvokeBackClicked), e)
        Else
            InvokeBackClicked(e)
        End If
    End Sub

#End Region

#Region "Serialization Routines"
    '// To avoid as much as possible problems with designer generated code
    '// these routines badly mimic the PropertyGrid's serialization behavior

    Friend Function ShouldSerializeSeparatorGradientEnd() As Boolean
        ' A color equal to the current ProfessionalColors value counts as the default; the
        ' constructor also relies on this test to set its IsDefault flags.
        Return (_SeparatorGradientEnd <> ProfessionalColors.MenuItemSelectedGradientEnd)
    End Function

    Friend Sub ResetSeparatorGradientEnd()
        Me._SeparatorGradientEnd = ProfessionalColors.MenuItemSelectedGradientEnd
        Me.Invalidate()
    End Sub

    Friend Function ShouldSerializeSeparatorGradientBegin() As Boolean
        Return (_SeparatorGradientBegin <> ProfessionalColors.MenuItemSelectedGradientBegin)
    End Function

    Friend Sub ResetSeparatorGradientBegin()
        Me._SeparatorGradientBegin = ProfessionalColors.MenuItemSelectedGradientBegin
        Me.Invalidate()
    End Sub

    Friend Function ShouldSerializeBackgroundStyle() As Boolean
        Return (_BackgroundStyle <> WizardNavigationBackgroundStyle.UseWizardPageDetails)
    End Function

    Friend Sub ResetBackgroundStyle()
        Me._BackgroundStyle = WizardNavigationBackgroundStyle.UseWizardPageDetails
        Me.Invalidate()
    End Sub

    Friend Function ShouldSerializeFinishButtonSettings() As Boolean
        ' Each button passes its own default caption, which must match the text used in its field
        ' initializer and Reset routine.
        Return ShouldSerializeAButtonSetting(_FinishButtonSettings, "Finish")
    End Function

    Friend Sub ResetFinishButtonSettings()
        ' A fresh settings object replaces the old one; AttachButtonSettings subscribes to it, and
        ' the layout is recomputed because the default width may differ from the one being
        ' discarded.
        Me._FinishButtonSettings = New WizardNavigationButtonSettings("75", "Finish", "")
        AttachButtonSettings()
        PositionButtons(True)
    End Sub

    Friend Function ShouldSerializeHelpButtonSettings() As Boolean
        Return ShouldSerializeAButtonSetting(_HelpButtonSettings, "Help")
    End Function

    Friend Sub ResetHelpButtonSettings()
        Me._HelpButtonSettings = New WizardNavigationButtonSettings("75", "Help", "")
        AttachButtonSettings()
        PositionButtons(True)
    End Sub

    Friend Function ShouldSerializeCancelButtonSettings() As Boolean
        Return ShouldSerializeAButtonSetting(_CancelButtonSettings, "Cancel")
    End Function

    Friend Sub ResetCancelButtonSettings()
        Me._CancelButtonSettings = New WizardNavigationButtonSettings("75", "Cancel", "")
        AttachButtonSettings()
        PositionButtons(True)
    End Sub

    Friend Function ShouldSerializeBackButtonSettings() As Boolean
        ' The caption checked here is "< Back", the same text the Back default uses, not the
        ' property name.
        Return ShouldSerializeAButtonSetting(_BackButtonSettings, "< Back")
    End Function

    Friend Sub ResetBackButtonSettings()
        Me._BackButtonSettings = New WizardNavigationButtonSettings("75", "< Back", "")
        AttachButtonSettings()
        PositionButtons(True)
    End Sub

    Friend Function ShouldSerializeNextButtonSettings() As Boolean
        Return ShouldSerializeAButtonSetting(_NextButtonSettings, "Next >")
    End Function

    Friend Sub ResetNextButtonSettings()
        Me._NextButtonSettings = New WizardNavigationButtonSettings("75", "Next >", "")
        AttachButtonSettings()
        PositionButtons(True)
    End Sub

    ''' <summary>
    ''' RetVal stays True only while every field matches its default, checked in the order width,
    ''' text, localization key, tab stop. The result is negated, so any single difference, such as a
    ''' width of 80, makes the setting serialize.
    ''' </summary>
    Private Function ShouldSerializeAButtonSetting(ByVal ButtonSetting As WizardNavigationButtonSettings, ByVal Caption As String) As Boolean
        Dim RetVal As Boolean = True
        RetVal = (ButtonSetting.ButtonWidth = 75)
        If RetVal Then RetVal = ButtonSetting.ButtonText.Equals(Caption)
        If RetVal Then RetVal = ButtonSetting.ButtonLocalizationKey.Equals("")
        If RetVal Then RetVal = ButtonSetting.ButtonTabStop()
        Return (Not RetVal)
    End Function

    ''' <summary>
    ''' The buttons default to shown, so only a hidden button needs saving; the Reset routines for
    ''' the other Show flags follow the same pattern.
    ''' </summary>
    Friend Function ShouldSerializeShowCancelButton() As Boolean
        Return Not _ShowCancelButton
    End Function

    Friend Sub ResetShowCancelButton()
        Me._ShowCancelButton = True
        PositionButtons(True)
    End Sub

    Friend Function ShouldSerializeShowNextButton() As Boolean
        Return Not _ShowNextButton
    End Function

    Friend Sub ResetShowNextButton()
        Me._ShowNextButton = True
        PositionButtons(True)
    End Sub

    Friend Function ShouldSerializeShowBackButton() As Boolean
        Return Not _ShowBackButton
    End Function

    Friend Sub ResetShowBackButton()
        Me._ShowBackButton = True
        PositionButtons(True)
    End Sub

    Friend Function ShouldSerializeShowHelpButton() As Boolean
        Return Not _ShowHelpButton
    End Function

    Friend Sub ResetShowHelpButton()
        Me._ShowHelpButton = True
        PositionButtons(True)
    End Sub

    ''' <summary>
    ''' This flag defaults to False, so the value is saved only when it is True.
    ''' </summary>
    Friend Function ShouldSerializeShowFinishAsDistinctButton() As Boolean
        Return _ShowFinishAsDistinctButton
    End Function

    Friend Sub ResetShowFinishAsDistinctButton()
        Me._ShowFinishAsDistinctButton = False
        PositionButtons(True)
    End Sub

    ''' <summary>
    ''' Help defaults to the left side, so only False is saved.
    ''' </summary>
    Friend Function ShouldSerializeHelpButtonOnLeft() As Boolean
        Return Not _HelpButtonOnLeft
    End Function

    Friend Sub ResetHelpButtonOnLeft()
        Me._HelpButtonOnLeft = True
        PositionButtons(True)
    End Sub

    ''' <summary>
    ''' Vertical is the default direction; any other LinearGradientMode is saved.
    ''' </summary>
    Friend Function ShouldSerializeGradientDirection() As Boolean
        Return (Not _GradientDirection = LinearGradientMode.Vertical)
    End Function

    Friend Sub ResetGradientDirection()
        ' This is, unfortunately, needed for design-time only and i could not find the right
        '  way to achieve the same result using UITypeEditor yet.
        Me._GradientDirection = LinearGradientMode.Vertical
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Both main gradient colors default to ProfessionalColors.GripDark, the same value
    ''' SystemColorsChanged restores.
    ''' </summary>
    Friend Function ShouldSerializeGradientBegin() As Boolean
        Return (Not _GradientBegin = ProfessionalColors.GripDark)
    End Function

    Friend Sub ResetGradientBegin()
        ' This is, unfortunately, needed for design-time only and i could not find the right
        '  way to achieve the same result using UITypeEditor yet.
        Me._GradientBegin = ProfessionalColors.GripDark
        Me.Invalidate()
    End Sub

    Friend Function ShouldSerializeGradientEnd() As Boolean
        Return (Not _GradientEnd = ProfessionalColors.GripDark)
    End Function

    Friend Sub ResetGradientEnd()
        ' This is, unfortunately, needed for design-time only and i could not find the right
        '  way to achieve the same result using UITypeEditor yet.
        Me._GradientEnd = ProfessionalColors.GripDark
        Me.Invalidate()
    End Sub

#End Region

#Region "Event Handlers"

    Private Sub cmdHelp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdHelp.Click
        RaiseHelpClicked()
    End Sub

    Private Sub cmdFinish_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdFinish.Click
        RaiseFinishClicked()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        RaiseCancelClicked()
    End Sub

    Private Sub WizardNavigation_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        PositionButtons(True)
    End Sub

    Private Sub WizardNavigation_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        PositionButtons(True)
    End Sub

    Private Sub WizardNavigation_SystemColorsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SystemColorsChanged
        ' ProfessionalColors track the system palette, so colors still marked as default are
        ' re-read here. VerifyGradientColors may then swap them for its fixed colors again when
        ' the visual style is not Windows XP Style, and the control repaints.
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
        Me.Invalidate()
    End Sub

    Private Sub cmdNext_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdNext.Click
        Dim NBEventArgs As NextBackEventArgs
        ' GetNextPage supplies the proposed target. After the handlers run, the wizard navigates
        ' to whatever NextPageToLoad holds unless CancelNavigation was set. _Wizard is assigned
        ' only when the parent is exactly a WizardControl, so this handler needs that parent.
        NBEventArgs = New NextBackEventArgs(_Wizard.GetNextPage)
        RaiseNextClicked(NBEventArgs)

        If NBEventArgs.CancelNavigation = False Then
            _Wizard.SetActivePage(NBEventArgs.NextPageToLoad)
            ' False refreshes only visibility and enabled state for the new page, without moving
            ' any button.
            PositionButtons(False)
        End If
    End Sub

    Private Sub cmdBack_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdBack.Click
        Dim NBEventArgs As NextBackEventArgs
        ' Mirrors cmdNext_Click, using the wizard's previous page as the proposed target.
        NBEventArgs = New NextBackEventArgs(_Wizard.GetPreviousPage)
        RaiseBackClicked(NBEventArgs)

        If NBEventArgs.CancelNavigation = False Then
            _Wizard.SetActivePage(NBEventArgs.NextPageToLoad)
            PositionButtons(False)
        End If
    End Sub

#End Region

    Private Sub WizardNavigation_ParentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ParentChanged
        ' The exact-type comparison means a parent of a class derived from WizardControl also
        ' leaves _Wizard as Nothing.
        If Not Me.Parent Is Nothing Then
            If Me.Parent.GetType() Is GetType(WizardControl) Then
                _Wizard = CType(Me.Parent, WizardControl)
            Else
                _Wizard = Nothing
            End If
        Else
            _Wizard = Nothing
        End If
    End Sub

#Region "Rendering"

    ''' <summary>
    ''' OnPaint copies a bitmap covering the whole control, so the base background erase is skipped.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)
        ' Explicitly avoid any handling of this event.
    End Sub

    ''' <summary>
    ''' Copying the base values into the _Draw fields lets the theme override colors for a paint
    ''' without overwriting the user's properties.
    ''' </summary>
    Private Sub SetDrawingProperties()
        Me._DrawGradientBegin = _GradientBegin
        Me._DrawGradientEnd = _GradientEnd
        Me._DrawGradientDirection = _GradientDirection
        Me._DrawSeparatorGradientBegin = _SeparatorGradientBegin
        Me._DrawSeparatorGradientEnd = _SeparatorGradientEnd
    End Sub

    Private Sub SetThemeProperties()
        Me.SetDrawingProperties()
        ' Each early return keeps the control's own colors: there is no wizard parent, the
        ' wizard's ThemeSupport is NoSupport, or the application theme is None.
        If Me._Wizard Is Nothing Then
            Return
        End If

        ' Determine if there is no theme support.
        If Me._Wizard.ThemeSupport = ApplicationThemeSupport.NoSupport Then
            Return
        End If

        ' Determine if theme is set to none.
        If ApplicationTheme.Theme = ApplicationThemeName.None Then
            Return
        End If

        ' From here the four colors come from the theme, while the direction comes from the theme
        ' only under ColorAndDirection.
        Me._DrawGradientBegin = ApplicationTheme.ThemeProperties.WizardPageFooterGradientBegin
        Me._DrawGradientEnd = ApplicationTheme.ThemeProperties.WizardPageFooterGradientEnd
        Me._DrawSeparatorGradientBegin = ApplicationTheme.ThemeProperties.WizardPageFooterSeparatorGradientBegin
        Me._DrawSeparatorGradientEnd = ApplicationTheme.ThemeProperties.WizardPageFooterSeparatorGradientEnd

        ' Change the gradient direction only for 'color+direction' support.
        If Me._Wizard.ThemeSupport = ApplicationThemeSupport.ColorAndDirection Then
            Me._DrawGradientDirection = ApplicationTheme.ThemeProperties.WizardPageFooterGradientDirection
        End If
    End Sub

    Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)
        ' _InPaint blocks a nested paint while one is in progress. It is cleared after the Try, so
        ' an exception during drawing does not leave it set.
        If Me._InPaint Then
            Return
        End If

        Me._InPaint = True

        Me.SetThemeProperties()
        Try
            ' Drawing into a bitmap and copying it with a single DrawImage puts a finished frame
            ' on screen. A zero width or height makes the Bitmap constructor throw, and the outer
            ' Catch swallows that, so nothing is painted.
            Using BackImage As New Bitmap(Me.Width, Me.Height)
            Using HoldDrawingObject As Graphics = Graphics.FromImage(BackImage)

            Select Case _BackgroundStyle
                Case WizardNavigationBackgroundStyle.UseWizardPageDetails
                    Try
                        ' If the parent is not a WizardControl the cast throws, and with no parent
                        ' theWiz is Nothing, so reading CurrentPage throws; in either case the
                        ' Catch falls back to the gradient. A page style not listed below leaves
                        ' the bitmap undrawn.
                        Dim theWiz As WizardControl = CType(Me.Parent, WizardControl)
                        If Not theWiz.CurrentPage Is Nothing Then
                            Dim CurrentWizardPage As WizardPage = theWiz.CurrentPage
                            Select Case CurrentWizardPage.BackgroundStyle
                                Case WizardPageBackgroundStyle.GradientBackground, WizardPageBackgroundStyle.EmbossedLogo
                                    Me.DrawGradientBackground(HoldDrawingObject)
                                Case WizardPageBackgroundStyle.FlatBackGround
                                    Me.DrawStandardBackground(HoldDrawingObject)
                            End Select
                        Else
                            Me.DrawGradientBackground(HoldDrawingObject)
                        End If
                    Catch ex As Exception
                        Me.DrawGradientBackground(HoldDrawingObject)
                    End Try
                Case WizardNavigationBackgroundStyle.Gradient, WizardNavigationBackgroundStyle.WindowsXPStyle
                    Me.DrawGradientBackground(HoldDrawingObject)
                Case WizardNavigationBackgroundStyle.Standard
                    Me.DrawStandardBackground(HoldDrawingObject)
            End Select

            pe.Graphics.DrawImage(BackImage, 0, 0, BackImage.Width, BackImage.Height)
            End Using
            End Using
        Catch ex As Exception

        End Try
        Me._InPaint = False
    End Sub

    Private Sub DrawStandardBackground(ByVal DrawObj As Graphics)
        Dim BackgroundBrush As SolidBrush
        ' The cast throws when the parent is not a WizardControl, and OnPaint's Catch absorbs the
        ' exception. With no current page the fill uses SystemColors.Control.
        Dim theWiz As WizardControl = CType(Me.Parent, WizardControl)
        If Not theWiz.CurrentPage Is Nothing Then
            BackgroundBrush = New SolidBrush(theWiz.CurrentPage.BackColor)
        Else
            BackgroundBrush = New SolidBrush(System.Drawing.SystemColors.Control)
        End If
        DrawObj.FillRectangle(BackgroundBrush, New Rectangle(0, 0, Me.Width, Me.Height))
        ' The separator is a dark line on row 0 and a light line on row 1 shifted one pixel right,
        ' inset about five pixels from each side. SeparatorHeight is not used here.
        If Me.ShowSeparator Then
            DrawObj.DrawLine(SystemPens.ControlDark, New Point(5, 0), New Point(Me.Width - 5, 0))
            DrawObj.DrawLine(SystemPens.ControlLight, New Point(6, 1), New Point(Me.Width - 4, 1))
        End If
        BackgroundBrush.Dispose()
    End Sub

    Private Sub DrawGradientBackground(ByVal DrawObj As Graphics)
        Dim BackRec As New Rectangle(0, 0, Me.Width, Me.Height)
        Dim SeparatorRec As New Rectangle(0, 0, Me.Width, Me._SeparatorHeight)
        Dim BackGroundBrush As New LinearGradientBrush(BackRec, _DrawGradientBegin, _DrawGradientEnd, _DrawGradientDirection)
        Dim ColorBlend As New ColorBlend(3)
        ' SeparatorRec keeps the raw height, so a SeparatorHeight of 0 fills nothing, while the
        ' brush rectangle is at least 1 high because LinearGradientBrush rejects a zero-height
        ' rectangle. The three-stop blend replaces the brush's two constructor colors: Begin at
        ' both edges and End at the middle, so across a 400-wide footer End peaks at x = 200.
        Dim SeparatorBrush As New LinearGradientBrush(New Rectangle(0, 0, Me.Width, Math.Max(1, Me._SeparatorHeight)), _DrawSeparatorGradientEnd, _DrawSeparatorGradientBegin, LinearGradientMode.Horizontal)
        ' Create a color for each position
        ColorBlend.Colors = New Color() {Me._DrawSeparatorGradientBegin, Me._DrawSeparatorGradientEnd, Me._DrawSeparatorGradientBegin}
        ' Create a position for each color
        ColorBlend.Positions = New Single() {0.0F, 0.5F, 1.0F}
        ' Set the ColorBlend property of the LinearGradientBrush
        SeparatorBrush.InterpolationColors = ColorBlend
        DrawObj.FillRectangle(BackGroundBrush, New Rectangle(0, 0, Me.Width, Me.Height))
        If Me.ShowSeparator Then
            DrawObj.FillRectangle(SeparatorBrush, SeparatorRec)
        End If
        BackGroundBrush.Dispose()
        SeparatorBrush.Dispose()
    End Sub

#End Region


    Friend Sub VerifyGradientColors()
        ' Each pair is replaced with fixed colors only when both of its colors still equal their
        ' ProfessionalColors defaults and the visual style's display name is not Windows XP Style.
        ' If either color in a pair has been customized, the pair is left unchanged.
        If Not (Me.ShouldSerializeGradientBegin() OrElse Me.ShouldSerializeGradientEnd()) AndAlso Not VisualStyleInformation.DisplayName.Equals("Windows XP Style", StringComparison.OrdinalIgnoreCase) Then
            _GradientBegin = Color.FromArgb(39, 65, 118)
            _GradientEnd = Color.FromArgb(39, 65, 118)
        End If

        If Not (Me.ShouldSerializeSeparatorGradientBegin() OrElse Me.ShouldSerializeSeparatorGradientEnd()) AndAlso Not VisualStyleInformation.DisplayName.Equals("Windows XP Style", StringComparison.OrdinalIgnoreCase) Then
            _SeparatorGradientBegin = Color.FromArgb(255, 255, 222)
            _SeparatorGradientEnd = Color.FromArgb(255, 203, 136)
        End If
    End Sub


    Friend Sub SaveButtonEnabledStates()
        ' Clearing first matters because Dictionary.Add throws on a key that is already present,
        ' so a second save would otherwise fail.
        _ButtonStates.Clear()
        _ButtonStates.Add(cmdCancel, cmdCancel.Enabled)
        _ButtonStates.Add(cmdFinish, cmdFinish.Enabled)
        _ButtonStates.Add(cmdNext, cmdNext.Enabled)
        _ButtonStates.Add(cmdBack, cmdBack.Enabled)
        _ButtonStates.Add(cmdHelp, cmdHelp.Enabled)
    End Sub

    Friend Sub RestoreButtonStates()
        ' Puts back each saved Enabled value, then clears the snapshot, so a second restore
        ' without a new save changes nothing.
        For Each theButton As Button In _ButtonStates.Keys
            theButton.Enabled = _ButtonStates(theButton)
        Next
        _ButtonStates.Clear()
    End Sub

    Private Sub AttachButtonSettings()
        ' Suspending layout lets the five width and text updates settle in one layout pass.
        Me.SuspendLayout()
        Me.UpdateButtonSettings(Me.cmdNext, _NextButtonSettings)
        Me.UpdateButtonSettings(Me.cmdBack, _BackButtonSettings)
        Me.UpdateButtonSettings(Me.cmdCancel, _CancelButtonSettings)
        Me.UpdateButtonSettings(Me.cmdHelp, _HelpButtonSettings)
        Me.UpdateButtonSettings(Me.cmdFinish, _FinishButtonSettings)
        Me.ResumeLayout()
    End Sub

    Private Sub UpdateButtonSettings(ByVal UpdateButton As Button, ByVal Settings As WizardNavigationButtonSettings)
        Try
            ' Removing the handler before adding it keeps a single subscription on each settings
            ' object, even though this runs on every attach.
            RemoveHandler Settings.PropertyValueChanged, AddressOf Me.HandlePropertyValueChanged
        Catch ex As Exception
            '// Shouldn't happen.
        End Try
        UpdateButton.Width = Settings.ButtonWidth
        UpdateButton.Text = Settings.ButtonText
        UpdateButton.LocalizationKey = Settings.ButtonLocalizationKey
        UpdateButton.TabStop = Settings.ButtonTabStop
        AddHandler Settings.PropertyValueChanged, AddressOf Me.HandlePropertyValueChanged
    End Sub

    Private Sub HandlePropertyValueChanged()
        ' A change in any one settings object re-applies all five and then lays out again, because
        ' a new width shifts every button to its left.
        Me.AttachButtonSettings()
        Me.PositionButtons()
    End Sub

    Private Sub PositionButtons(Optional ByVal Reposition As Boolean = True)
        ' Buttons are placed right to left from StartSpot, each taking its width plus
        ' _OtherButtonSpacer. Vertically they are centered and then lowered by half the separator
        ' height: with Height 48, a button height of 23 and a separator of 2, CInt(12.5) rounds to
        ' the even 12, and adding 1 gives a Top of 13.
        Dim StartSpot As Integer = Me.Width - _OtherButtonSpacer
        Dim StartVertical As Integer = CInt((Me.Height - cmdNext.Height) / 2)
        StartVertical += CInt(_SeparatorHeight / 2)

        If Reposition Then
            Invalidate()
            For Each buttonControl As Button In Me.SetButtonVisibility()
                ' Before Back, the usual gap is swapped for _NextBackSpacer, so Back sits that far
                ' from the button to its right instead of at the standard spacing.
                If buttonControl Is cmdBack Then
                    'Move start spot as back is right justified before the finish button
                    StartSpot += _OtherButtonSpacer
                    StartSpot -= Me._NextBackSpacer
                End If

                ' When pinned left, Help goes to the left margin and does not use up StartSpot;
                ' SetButtonVisibility puts it last in the list in that case.
                If buttonControl Is cmdHelp AndAlso Me._HelpButtonOnLeft Then
                    Me.cmdHelp.Left = Me._OtherButtonSpacer
                    Me.cmdHelp.Top = StartVertical
                Else
                    buttonControl.Top = StartVertical
                    ' For example, with Width 400, a spacer of 8 and 75-wide buttons, Cancel gets
                    ' Left 317 and StartSpot drops to 309, so the next button's right edge sits
                    ' eight pixels left of Cancel.
                    buttonControl.Left = StartSpot - buttonControl.Width
                    StartSpot -= (_OtherButtonSpacer + buttonControl.Width)
                End If
            Next

            ' In shared-slot mode Finish takes Next's location, so the two can swap later through
            ' PositionButtons(False) without a full layout.
            If Not Me._ShowFinishAsDistinctButton Then
                cmdFinish.Location = cmdNext.Location
            End If
        Else
            SetButtonVisibility()
        End If

        ' This repeats the Next/Finish choice already made in SetButtonVisibility. When
        ' ShowNextButton is False neither branch runs, and both buttons stay hidden.
        If Me._ShowFinishAsDistinctButton = False AndAlso Me._ShowNextButton AndAlso Me._OnFinishPage Then
            Me.cmdFinish.Visible = True
            Me.cmdNext.Visible = False
        ElseIf Me._ShowFinishAsDistinctButton = False AndAlso Me._ShowNextButton AndAlso Not Me._OnFinishPage Then
            Me.cmdFinish.Visible = False
            Me.cmdNext.Visible = True
        End If

        ' Enabled state is then refreshed, and a WizardControl parent is asked to reassign the
        ' form's Accept and Cancel buttons, since which buttons are visible may have changed.
        Me.SetButtonEnableStatusByPagePosition()
        If Not Me.Parent Is Nothing AndAlso Me.Parent.GetType() Is GetType(WizardControl) Then
            CType(Me.Parent, WizardControl).SetFormAcceptAndCancelButtons()
        End If
    End Sub

    Private Function SetButtonVisibility() As List(Of Button)
        ' The list runs in the right-to-left order PositionButtons uses: Cancel, Finish, Next,
        ' Back. Help goes last when pinned left or when it is the only button, and otherwise
        ' first, which makes it the rightmost. TabIndex equals the list position, so with Help on
        ' the left Cancel gets 0 and Help the highest index.
        Dim unsortedButtons As New List(Of Button)
        Dim index As Integer

        cmdHelp.Visible = ShowHelpButton
        cmdBack.Visible = ShowBackButton

        If _ShowFinishAsDistinctButton Then
            cmdNext.Visible = ShowNextButton
            cmdFinish.Visible = True
        Else
            cmdNext.Visible = _ShowNextButton AndAlso Not _OnFinishPage
            cmdFinish.Visible = _ShowNextButton AndAlso _OnFinishPage
        End If

        cmdCancel.Visible = _ShowCancelButton

        If cmdCancel.Visible Then unsortedButtons.Add(cmdCancel)
        If cmdFinish.Visible Then unsortedButtons.Add(cmdFinish)
        If cmdNext.Visible Then unsortedButtons.Add(cmdNext)
        If cmdBack.Visible Then unsortedButtons.Add(cmdBack)
        If cmdHelp.Visible Then
            If _HelpButtonOnLeft OrElse unsortedButtons.Count = 0 Then
                unsortedButtons.Add(cmdHelp)
            Else
                unsortedButtons.Insert(0, cmdHelp)
            End If
        End If

        'Now adjust the tab orders.
        For index = unsortedButtons.Count - 1 To 0 Step -1
            unsortedButtons(index).TabIndex = index
        Next

        Return unsortedButtons
    End Function

    Private Sub SetButtonEnableStatusByPagePosition()
        '// Override the default position-based behavior if the UC wants to control the status.
        If Not Me._BackStatusInUserControl Then Me.cmdBack.Enabled = Not Me._OnStartPage
        ' Without those flags, Back is disabled on the start page and Next on the finish page.
        If Not Me._NextStatusInUserControl Then Me.cmdNext.Enabled = Not Me._OnFinishPage
    End Sub


    Friend Function DoesBackAllowEnabled() As Boolean
        ' The wizard must have more than one page and not be on the first. For example, with 3
        ' pages index 0 gives False and index 2 gives True; a single page always gives False.
        Dim RetVal As Boolean = False
        If Me._Wizard.PageCollection.Count > 1 AndAlso Me._Wizard.CurrentPageIndex > 0 Then
            RetVal = True
        End If
        Return RetVal
    End Function

    Friend Function DoesNextAllowEnabled() As Boolean
        Dim RetVal As Boolean = False
        ' The wizard must have more than one page and not be on the last. For example, with 3
        ' pages index 2 fails because 2 < 2 is false, while index 1 gives True.
        If Me._Wizard.PageCollection.Count > 1 AndAlso _
           Me._Wizard.CurrentPageIndex < (Me._Wizard.PageCollection.Count - 1) Then
            RetVal = True
        End If
        Return RetVal
    End Function

    Friend Sub SetFinishPage(ByVal OnFinishPage As Boolean)
        ' Only visibility and enabled state are refreshed; in shared-slot mode Finish appears at
        ' the location the last full layout copied from Next.
        Me._OnFinishPage = OnFinishPage
        Me.PositionButtons(False)
    End Sub

    Friend Sub SetStartPage(ByVal OnStartPage As Boolean)
        Me._OnStartPage = OnStartPage
        Me.PositionButtons(False)
    End Sub

    ''' <summary>
    ''' Returns the live button itself; any text or width a caller sets on it is overwritten the
    ''' next time AttachButtonSettings runs.
    ''' </summary>
    Public Function GetNextButtonReference() As Button
        Return Me.cmdNext
    End Function
End Class
End Namespace
