Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.VisualStyles


Namespace UI.Windows.Forms

    ''' <summary>
    ''' The Wizard Control.
    ''' </summary>
    ''' <remarks>
    ''' This control serves as a navigation system for dealing with wizard pages.
    ''' Nothing other than this control should inherit UserControl for this class.  If it does, then events may get dupliated.
    ''' </remarks>
    <ToolboxItem(False)> _
    Public Class WizardNavigation

#Region "Class Fields"

        'Drawing Colors
        Private _GradientBegin As Color = ProfessionalColors.GripDark
        ''' <summary>
        ''' Begin and end share the GripDark default, so the default footer is one flat colour.
        ''' </summary>
        Private _GradientEnd As Color = ProfessionalColors.GripDark
        Private _GradientDirection As LinearGradientMode = LinearGradientMode.Vertical
        Private _SeparatorGradientBegin As Color = ProfessionalColors.MenuItemSelectedGradientBegin
        Private _SeparatorGradientEnd As Color = ProfessionalColors.MenuItemSelectedGradientEnd

        'Default color tracker
        Private _GradientBeginIsDefault As Boolean = False
        Private _GradientEndIsDefault As Boolean = False
        Private _SeparatorGradientBeginIsDefault As Boolean = False
        Private _SeparatorGradientEndIsDefault As Boolean = False

        'Drawing Properties
        Private _SeparatorHeight As Integer = 2
        ''' <summary>
        ''' Default lets the current wizard page's background style choose the footer rendering.
        ''' </summary>
        Private _BackgroundStyle As WizardNavigationBackgroundStyle = WizardNavigationBackgroundStyle.Default
        Private _ShowSeparator As Boolean = True

        'Button Properties
        Private _NextBackSpacer As Integer = 2
        ''' <summary>
        ''' This is the gap between buttons and the margin at both outer edges. The Back and Next
        ''' pair uses the 2-pixel _NextBackSpacer instead.
        ''' </summary>
        Private _OtherButtonSpacer As Integer = 10
        ''' <summary>
        ''' This guards OnPaint against re-entry. It is cleared after the Try, and the Catch
        ''' swallows every exception, so the flag cannot stay set.
        ''' </summary>
        Private _InPaint As Boolean = False
        ''' <summary>
        ''' This starts False, so in shared mode Next, not Finish, is the visible button until
        ''' SetFinishPage(True) is called.
        ''' </summary>
        Private _OnFinishPage As Boolean = False
        ''' <summary>
        ''' This starts True, so Back is disabled on the first layout until SetStartPage(False) is
        ''' called.
        ''' </summary>
        Private _OnStartPage As Boolean = True
        Private _ShowFinishAsDistinctButton As Boolean = False
        Private _ShowHelpButton As Boolean = True
        Private _ShowBackButton As Boolean = True
        Private _ShowNextButton As Boolean = True
        Private _ShowCancelButton As Boolean = True
        Private _HelpButtonOnLeft As Boolean = True
        Private _ButtonStates As New Dictionary(Of Button, Boolean)

        ''' <summary>
        ''' When True, SetButtonEnableStatusByPagePosition leaves that button's Enabled untouched.
        ''' </summary>
        Private _NextStatusInUserControl As Boolean = False
        Private _BackStatusInUserControl As Boolean = False

        'Button Settings
        Private _NextButtonSettings As New WizardNavigationButtonSettings("75", "Next >", "")
        ''' <summary>
        ''' These defaults must stay identical to the matching Reset methods and to the captions
        ''' passed to ShouldSerializeAButtonSetting. Otherwise the designer treats an untouched
        ''' button as changed.
        ''' </summary>
        Private _BackButtonSettings As New WizardNavigationButtonSettings("75", "< Back", "")
        Private _CancelButtonSettings As New WizardNavigationButtonSettings("75", "Cancel", "")
        Private _HelpButtonSettings As New WizardNavigationButtonSettings("75", "Help", "")
        Private _FinishButtonSettings As New WizardNavigationButtonSettings("75", "Finish", "")

#End Region

#Region "Constructor"

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Public Sub New()
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Setup the default properties
            _GradientBeginIsDefault = Not ShouldSerializeGradientBegin()
            ' These flags must be taken before VerifyGradientColors runs. At this point every
            ' colour field still holds its initializer, so each ShouldSerialize call returns False
            ' and each flag becomes True. Once VerifyGradientColors swaps in its fixed colours,
            ' the same calls would return True and the flags would mark the colours as customised.
            _GradientEndIsDefault = Not ShouldSerializeGradientEnd()
            _SeparatorGradientBeginIsDefault = Not ShouldSerializeSeparatorGradientBegin()
            _SeparatorGradientEndIsDefault = Not ShouldSerializeSeparatorGradientEnd()

            'Verify colors
            VerifyGradientColors()

            'Initialize the button settings
            AttachButtonSettings()

        End Sub

#End Region

#Region "Public Properties"

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Display/Hide the separator.
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        <Description("Determines if the separator will be shown when rendering the footer."), _
         DefaultValue(True)> _
        Public Property ShowSeparator() As Boolean
            Get
                Return _ShowSeparator
            End Get
            Set(ByVal value As Boolean)
                _ShowSeparator = value
                ' This repaints and relays out. PositionButtons uses _SeparatorHeight regardless
                ' of ShowSeparator, so toggling the separator does not move the buttons.
                Invalidate()
                PositionButtons()
            End Set
        End Property

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' The height of the separator when it's drawn.
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        <Description("The height that the separator will be drawn.  This is only valid for gradient and WindowsXP background styles."), _
         DefaultValue(2)> _
        Public Property SeparatorHeight() As Integer
            Get
                Return _SeparatorHeight
            End Get
            Set(ByVal value As Integer)
                ' Half of this value, rounded to even, is added to every button's Top: 2 adds 1
                ' and 4 adds 2.
                _SeparatorHeight = value
                Invalidate()
                PositionButtons()
            End Set
        End Property

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Controls how the background is rendered
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        <Description("The background style that will be used to draw the control.")> _
        Public Property BackgroundStyle() As WizardNavigationBackgroundStyle
            Get
                Return _BackgroundStyle
            End Get
            Set(ByVal value As WizardNavigationBackgroundStyle)
                _BackgroundStyle = value
                ' This only repaints, because the background style does not affect layout.
                Invalidate()
            End Set
        End Property

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' The Gradient End for the separator.  Only used when BackgroundStyle is Gradient
        ''' </summary>
        ''' -----------------------------------------------------------------------------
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

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' The Gradient begin for the separator.  Only used when BackgroundStyle is Gradient
        ''' </summary>
        ''' -----------------------------------------------------------------------------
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

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' The settings associated with the finish button
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        <Description("The detailed settings associated with the finish button.")> _
        Public Property FinishButtonSettings() As WizardNavigationButtonSettings
            Get
                Return _FinishButtonSettings
            End Get
            Set(ByVal value As WizardNavigationButtonSettings)
                ' The new settings are applied to the buttons, but unlike the Reset methods this
                ' does not relayout. A changed width shows at the next PositionButtons call.
                _FinishButtonSettings = value
                AttachButtonSettings()
            End Set
        End Property

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' The settings associated with the help button
        ''' </summary>
        ''' -----------------------------------------------------------------------------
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

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' The settings associated with the cancel button
        ''' </summary>
        ''' -----------------------------------------------------------------------------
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

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' The settings associated with the back button
        ''' </summary>
        ''' -----------------------------------------------------------------------------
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

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' The settings associated with the next button
        ''' </summary>
        ''' -----------------------------------------------------------------------------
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

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Display/Hide the cancel button.
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Public Property ShowCancelButton() As Boolean
            Get
                Return _ShowCancelButton
            End Get
            Set(ByVal value As Boolean)
                _ShowCancelButton = value
                PositionButtons()
            End Set
        End Property

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Display/Hide the next button.
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Public Property ShowNextButton() As Boolean
            Get
                Return _ShowNextButton
            End Get
            Set(ByVal value As Boolean)
                _ShowNextButton = value
                PositionButtons()
            End Set
        End Property

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Display/Hide the back button.
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Public Property ShowBackButton() As Boolean
            Get
                Return _ShowBackButton
            End Get
            Set(ByVal value As Boolean)
                _ShowBackButton = value
                PositionButtons()
            End Set
        End Property

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Display/Hide the help button.
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Public Property ShowHelpButton() As Boolean
            Get
                Return _ShowHelpButton
            End Get
            Set(ByVal value As Boolean)
                _ShowHelpButton = value
                PositionButtons()
            End Set
        End Property

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Is the help button on the left or the right?
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Public Property HelpButtonOnLeft() As Boolean
            Get
                Return _HelpButtonOnLeft
            End Get
            Set(ByVal value As Boolean)
                _HelpButtonOnLeft = value
                PositionButtons()
            End Set
        End Property

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Is the finish button in the same place as the next button or is it a distinct
        ''' finish button.
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Public Property ShowFinishAsDistinctButton() As Boolean
            Get
                Return _ShowFinishAsDistinctButton
            End Get
            Set(ByVal value As Boolean)
                _ShowFinishAsDistinctButton = value
                PositionButtons()
            End Set
        End Property

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' The gradient direction when rendering the gradient footer.
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Public Property GradientDirection() As LinearGradientMode
            Get
                Return _GradientDirection
            End Get
            Set(ByVal value As LinearGradientMode)
                _GradientDirection = value
                Invalidate()
            End Set
        End Property

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Get/Set's the start of the gradient for the footer.
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Public Property GradientBegin() As Color
            Get
                Return _GradientBegin
            End Get
            Set(ByVal value As Color)
                _GradientBegin = value
                Invalidate()
            End Set
        End Property

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Get/Set's the end of the gradient for the footer.
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Public Property GradientEnd() As Color
            Get
                Return _GradientEnd
            End Get
            Set(ByVal value As Color)
                _GradientEnd = value
                Invalidate()
            End Set
        End Property

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' This property saves the enabled states of the various buttons within the 
        ''' navigation control.  Since buttons could have their own indepent state (they do not
        ''' need to be either always on or always off), we must save out each button's state
        ''' separately.
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Friend Property ButtonStates() As Dictionary(Of Button, Boolean)
            Get
                Return _ButtonStates
            End Get
            Set(ByVal value As Dictionary(Of Button, Boolean))
                ' Save and Restore work on whatever dictionary this holds, so a dictionary
                ' assigned here is the one filled and emptied.
                _ButtonStates = value
            End Set
        End Property


#End Region

#Region "Custom Events"

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' The cancel button was clicked
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Public Event CancelClicked()

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Raise the Cancel Clicked event
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Private Sub InvokeCancelClicked()
            RaiseEvent CancelClicked()
        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' The help button was clicked
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Public Event HelpClicked()

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Raise the help clicked event
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Private Sub InvokeHelpClicked()
            RaiseEvent HelpClicked()
        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Finish is clicked
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Public Event FinishClicked()

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Raise the finish clicked event
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Private Sub InvokeFinishClicked()
            RaiseEvent FinishClicked()
        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Next was clicked
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Public Event NextClicked(ByVal e As NextBackEventArgs)

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Raise the next clicked event
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Private Sub InvokeNextClicked(ByVal e As NextBackEventArgs)
            RaiseEvent NextClicked(e)
        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Back was clicked
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Public Event BackClicked(ByVal e As NextBackEventArgs)

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Raise the back clicked event
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Private Sub InvokeBackClicked(ByVal e As NextBackEventArgs)
            RaiseEvent BackClicked(e)
        End Sub

#End Region

#Region "Custom Event Invokers"
        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Raise the cancel clicked event on the correct thread based on whether invoked
        ''' or not
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Private Sub RaiseCancelClicked()

            If (InvokeRequired) Then
                Invoke(New Deleg_CancelClicked(AddressOf InvokeCancelClicked))
            Else
                InvokeCancelClicked()
            End If

        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Raise the help clicked event on the correct thread based on whether invoked
        ''' or not
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Private Sub RaiseHelpClicked()

            If (InvokeRequired) Then
                Invoke(New Deleg_HelpClicked(AddressOf InvokeHelpClicked))
            Else
                InvokeHelpClicked()
            End If

        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Raise the finish clicked event on the correct thread based on whether invoked
        ''' or not
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Private Sub RaiseFinishClicked()

            If (InvokeRequired) Then
                Invoke(New Deleg_FinishClicked(AddressOf InvokeFinishClicked))
            Else
                InvokeFinishClicked()
            End If

        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Raise the next clicked event on the correct thread based on whether invoked
        ''' or not
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Private Sub RaiseNextClicked(ByVal e As NextBackEventArgs)

            If (InvokeRequired) Then
                ' Invoke is synchronous, so the caller waits until handlers on the UI thread have
                ' returned. The click handler then reads CancelNavigation and NextPageToLoad from
                ' this same args object, so handler changes must be complete before Invoke
                ' returns.
                Invoke(New Deleg_NextClicked(AddressOf InvokeNextClicked), e)
            Else
                InvokeNextClicked(e)
            End If

        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Raise the back clicked event on the correct thread based on whether invoked
        ''' or not
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Private Sub RaiseBackClicked(ByVal e As NextBackEventArgs)

            If (InvokeRequired) Then
                Invoke(New Deleg_BackClicked(AddressOf InvokeBackClicked), e)
            Else
                InvokeBackClicked(e)
            End If

        End Sub
#End Region

#Region "Serialization Methods"

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Used by the winforms designer to identify if the property should be serialized
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Friend Function ShouldSerializeSeparatorGradientEnd() As Boolean
            Return (_SeparatorGradientEnd <> ProfessionalColors.MenuItemSelectedGradientEnd)
        End Function

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Used by the winforms designer to reset the property
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Friend Sub ResetSeparatorGradientEnd()
            _SeparatorGradientEnd = ProfessionalColors.MenuItemSelectedGradientEnd
            Invalidate()
        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Used by the winforms designer to identify if the property should be serialized
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Friend Function ShouldSerializeSeparatorGradientBegin() As Boolean
            Return (_SeparatorGradientBegin <> ProfessionalColors.MenuItemSelectedGradientBegin)
        End Function

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Used by the winforms designer to reset the property
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Friend Sub ResetSeparatorGradientBegin()
            _SeparatorGradientBegin = ProfessionalColors.MenuItemSelectedGradientBegin
            Invalidate()
        End Sub


        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Used by the winforms designer to identify if the property should be serialized
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Friend Function ShouldSerializeBackgroundStyle() As Boolean
            Return (_BackgroundStyle <> WizardNavigationBackgroundStyle.Default)
        End Function

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Used by the winforms designer to reset the property
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Friend Sub ResetBackgroundStyle()
            _BackgroundStyle = WizardNavigationBackgroundStyle.Default
            Invalidate()
        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Used by the winforms designer to identify if the property should be serialized
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Friend Function ShouldSerializeFinishButtonSettings() As Boolean
            Return ShouldSerializeAButtonSetting(_FinishButtonSettings, "Finish")
        End Function

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Used by the winforms designer to reset the property
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Friend Sub ResetFinishButtonSettings()
            ' Reset builds a fresh settings object. AttachButtonSettings subscribes to it, and the
            ' relayout picks up its width.
            _FinishButtonSettings = New WizardNavigationButtonSettings("75", "Finish", "")
            AttachButtonSettings()
            PositionButtons()
        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Used by the winforms designer to identify if the property should be serialized
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Friend Function ShouldSerializeHelpButtonSettings() As Boolean
            Return ShouldSerializeAButtonSetting(_HelpButtonSettings, "Help")
        End Function

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Used by the winforms designer to reset the property
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Friend Sub ResetHelpButtonSettings()
            _HelpButtonSettings = New WizardNavigationButtonSettings("75", "Help", "")
            AttachButtonSettings()
            PositionButtons()
        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Used by the winforms designer to identify if the property should be serialized
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Friend Function ShouldSerializeCancelButtonSettings() As Boolean
            Return ShouldSerializeAButtonSetting(_CancelButtonSettings, "Cancel")
        End Function

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Used by the winforms designer to reset the property
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Friend Sub ResetCancelButtonSettings()
            _CancelButtonSettings = New WizardNavigationButtonSettings("75", "Cancel", "")
            AttachButtonSettings()
            PositionButtons()
        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Used by the winforms designer to identify if the property should be serialized
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Friend Function ShouldSerializeBackButtonSettings() As Boolean
            Return ShouldSerializeAButtonSetting(_BackButtonSettings, "< Back")
        End Function

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Used by the winforms designer to reset the property
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Friend Sub ResetBackButtonSettings()
            _BackButtonSettings = New WizardNavigationButtonSettings("75", "< Back", "")
            AttachButtonSettings()
            PositionButtons()
        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Used by the winforms designer to identify if the property should be serialized
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Friend Function ShouldSerializeNextButtonSettings() As Boolean
            Return ShouldSerializeAButtonSetting(_NextButtonSettings, "Next >")
        End Function

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Used by the winforms designer to reset the property
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Friend Sub ResetNextButtonSettings()
            _NextButtonSettings = New WizardNavigationButtonSettings("75", "Next >", "")
            AttachButtonSettings()
            PositionButtons()
        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Used by the winforms designer to identify if any of the button settings
        ''' differ from default.
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Private Function ShouldSerializeAButtonSetting(ByVal ButtonSetting As WizardNavigationButtonSettings, _
                                                       ByVal Caption As String) As Boolean

            Dim RetVal As Boolean = True

            ' The result is True, meaning serialize, when any of width, text, localization key or
            ' tab stop differs from its default. The defaults are width 75, the caption passed in,
            ' an empty key and TabStop True.
            RetVal = (ButtonSetting.ButtonWidth = 75)
            If RetVal Then RetVal = ButtonSetting.ButtonText.Equals(Caption)
            If RetVal Then RetVal = ButtonSetting.ButtonLocalizationKey.Equals("")
            If RetVal Then RetVal = ButtonSetting.ButtonTabStop

            Return Not RetVal

        End Function


        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Used by the winforms designer to identify if the property should be serialized
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Friend Function ShouldSerializeShowCancelButton() As Boolean
            ' The default is True, so only a hidden button is serialized. The other Show* pairs
            ' follow the same rule.
            Return Not (_ShowCancelButton)
        End Function

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Used by the winforms designer to reset the property
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Friend Sub ResetShowCancelButton()
            _ShowCancelButton = True
            PositionButtons()
        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Used by the winforms designer to identify if the property should be serialized
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Friend Function ShouldSerializeShowNextButton() As Boolean
            Return Not (_ShowNextButton)
        End Function

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Used by the winforms designer to reset the property
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Friend Sub ResetShowNextButton()
            _ShowNextButton = True
            PositionButtons()
        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Used by the winforms designer to identify if the property should be serialized
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Friend Function ShouldSerializeShowBackButton() As Boolean
            Return Not (_ShowBackButton)
        End Function

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Used by the winforms designer to reset the property
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Friend Sub ResetShowBackButton()
            _ShowBackButton = True
            PositionButtons()
        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Used by the winforms designer to identify if the property should be serialized
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Friend Function ShouldSerializeShowHelpButton() As Boolean
            Return Not (_ShowHelpButton)
        End Function

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Used by the winforms designer to reset the property
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Friend Sub ResetShowHelpButton()
            _ShowHelpButton = True
            PositionButtons()
        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Used by the winforms designer to identify if the property should be serialized
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Friend Function ShouldSerializeShowFinishAsDistinctButton() As Boolean
            ' The default is False, so only distinct mode is serialized.
            Return _ShowFinishAsDistinctButton
        End Function

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Used by the winforms designer to reset the property
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Friend Sub ResetShowFinishAsDistinctButton()
            _ShowFinishAsDistinctButton = False
            PositionButtons()
        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Used by the winforms designer to identify if the property should be serialized
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Friend Function ShouldSerializeHelpButtonOnLeft() As Boolean
            Return Not (_HelpButtonOnLeft)
        End Function

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Used by the winforms designer to reset the property
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Friend Sub ResetHelpButtonOnLeft()
            _HelpButtonOnLeft = True
            PositionButtons()
        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Used by the winforms designer to identify if the property should be serialized
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Friend Function ShouldSerializeGradientDirection() As Boolean
            Return (_GradientDirection <> LinearGradientMode.Vertical)
        End Function

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Used by the winforms designer to reset the property
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Friend Sub ResetGradientDirection()
            _GradientDirection = LinearGradientMode.Vertical
            Invalidate()
        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Used by the winforms designer to identify if the property should be serialized
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Friend Function ShouldSerializeGradientBegin() As Boolean
            Return (_GradientBegin <> ProfessionalColors.GripDark)
        End Function

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Used by the winforms designer to reset the property
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Friend Sub ResetGradientBegin()
            _GradientBegin = ProfessionalColors.GripDark
            Invalidate()
        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Used by the winforms designer to identify if the property should be serialized
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Friend Function ShouldSerializeGradientEnd() As Boolean
            Return (_GradientEnd <> ProfessionalColors.GripDark)
        End Function

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Used by the winforms designer to reset the property
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Friend Sub ResetGradientEnd()
            _GradientEnd = ProfessionalColors.GripDark
            Invalidate()
        End Sub

#End Region

#Region "Control Event Handlers"
        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' The Help button was clicked
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Private Sub cmdHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdHelp.Click

            RaiseHelpClicked()

        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Handles the finish button for the wizard to decide if we should stay on the
        ''' same page or not.
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Private Sub cmdFinish_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdFinish.Click

            RaiseFinishClicked()

        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' The cancel button was clicked
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

            RaiseCancelClicked()

        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' When the control is resized, reposition the buttons.
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Private Sub WizardNavigation_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

            ' A full relayout sets each button's Left and Top directly, replacing wherever its
            ' anchors moved it.
            PositionButtons()

        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' When the control is loaded, reposition the buttons.
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Private Sub WizardNavigation_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

            PositionButtons()
            
        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' When the system colors change, redo the default colors.
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Private Sub WizardNavigation_SystemColorsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SystemColorsChanged

            ' Only colours flagged as default at construction are reset here. The property setters
            ' never change these flags, so a colour assigned through GradientBegin or a sibling
            ' property after construction is still overwritten on the next system colour change.
            If (_GradientBeginIsDefault) Then
                _GradientBegin = ProfessionalColors.GripDark
            End If

            If (_GradientEndIsDefault) Then
                _GradientEnd = ProfessionalColors.GripDark
            End If

            If (_SeparatorGradientBeginIsDefault) Then
                _SeparatorGradientBegin = ProfessionalColors.MenuItemSelectedGradientBegin
            End If

            If (_SeparatorGradientEndIsDefault) Then
                _SeparatorGradientEnd = ProfessionalColors.MenuItemSelectedGradientEnd
            End If

            ' This must run after the resets above. They restore the ProfessionalColors defaults,
            ' and that is the only state in which VerifyGradientColors substitutes its fixed
            ' colours again.
            VerifyGradientColors()
            ' Colours affect painting only, so no relayout is needed.
            Invalidate()

        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' The next button was clicked.
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Private Sub cmdNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNext.Click

            ' The wizard proposes the target page. The page actually loaded is whatever
            ' NextPageToLoad holds after the handlers return, unless one of them set
            ' CancelNavigation. This requires _Wizard, which is set only when the parent is a
            ' WizardControl or derives from it.
            Dim EArg As New NextBackEventArgs(_Wizard.GetNextPage)

            'Allow the consumer to modify if we really go to the next page
            RaiseNextClicked(EArg)

            'If the consumer did not cancel out, proceed to the generated page.
            If Not (EArg.CancelNavigation) Then
                'Otherwise move forward
                _Wizard.SetActivePage(EArg.NextPageToLoad)
                'and reposition the buttons
                PositionButtons(False)
            End If

        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' The back button was clicked
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Private Sub cmdBack_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdBack.Click

            ' This follows the same contract as Next. The wizard proposes the previous page,
            ' handlers may cancel, and NextPageToLoad as left by the handlers is loaded. The
            ' relayout afterwards only updates visibility, enabled states and tab order.
            Dim EArg As New NextBackEventArgs(_Wizard.GetPreviousPage)

            'Allow the consumer to modify if we really go to the previous page
            RaiseBackClicked(EArg)

            'If the consumer did not cancel, proceed with the navigation.
            If Not (EArg.CancelNavigation) Then
                'Otherwise we move back
                _Wizard.SetActivePage(EArg.NextPageToLoad)
                'and reposition the buttons.
                PositionButtons(False)
            End If

        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' When the parent changes, set the parent to the wizard control reference
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Private Sub WizardNavigation_ParentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ParentChanged

            'Since we use the wizard control a bunch, setup a reference for ease of
            'future use.
            If (TypeOf MyBase.Parent Is WizardControl) Then
                ' This is a type test, so a parent derived from WizardControl also sets _Wizard.
                ' Any other parent leaves _Wizard as Nothing. With Nothing, the Next and Back
                ' click handlers, DoesBackAllowEnabled and DoesNextAllowEnabled throw
                ' NullReferenceException, and theme colours are skipped.
                _Wizard = MyBase.Parent
            Else
                _Wizard = Nothing
            End If

        End Sub

#End Region

#Region "Paint Methods"

        Private _DrawGradientBegin As Color
        Private _DrawGradientEnd As Color
        Private _DrawGradientDirection As LinearGradientMode
        Private _DrawSeparatorGradientBegin As Color
        Private _DrawSeparatorGradientEnd As Color

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' We don't want to paint the background because it keeps flicking so we do
        ''' everything in OnPaint.
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)
            ' do nothing
        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Setup the properties used for drawing to the default value (not using theme
        ''' settings).
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Private Sub SetDrawingProperties()

            ' These are copied afresh on every paint, so theme colours live only in the _Draw*
            ' fields and never overwrite the public colour properties. Turning theme support off,
            ' or switching the theme to DEFAULT, brings the control's own colours back on the next
            ' paint.
            _DrawGradientBegin = _GradientBegin
            _DrawGradientEnd = _GradientEnd
            _DrawGradientDirection = _GradientDirection
            _DrawSeparatorGradientBegin = _SeparatorGradientBegin
            _DrawSeparatorGradientEnd = _SeparatorGradientEnd

        End Sub


        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Set the properties used for drawing to theme settings if theming is enabled
        ''' and the theme is not set to DEFAULT.
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Private Sub SetThemeProperties()

            'Use some default properties, if necessary
            SetDrawingProperties()

            'Now set the drawing properties if theming is enabled
            If _Wizard IsNot Nothing Then

                'If they don't have THEME support, just keep going
                If CType(_Wizard, WizardControl).ThemeSupport = ApplicationThemeSupport.NO_Support Then Return

                'If the theme is set to default, then don't mess with the colors.
                If ApplicationTheme.Theme = ApplicationThemeName.DEFAULT Then Return

                'If we get this far, grab the theme colors
                _DrawGradientBegin = ApplicationTheme.ThemeProperties.WizardPageFooterGradientBegin
                _DrawGradientEnd = ApplicationTheme.ThemeProperties.WizardPageFooterGradientEnd
                _DrawSeparatorGradientBegin = ApplicationTheme.ThemeProperties.WizardPageFooterSeparatorGradientBegin
                _DrawSeparatorGradientEnd = ApplicationTheme.ThemeProperties.WizardPageFooterSeparatorGradientEnd

                'And grab the direction - but ONLY IF FULL THEME SUPPORT is enabled
                If CType(_Wizard, WizardControl).ThemeSupport = ApplicationThemeSupport.Full_Theme_Support Then
                    ' With partial theme support the colours come from the theme, but the gradient
                    ' direction stays the control's own GradientDirection.
                    _DrawGradientDirection = ApplicationTheme.ThemeProperties.WizardPageFooterGradientDirection
                End If

            End If

        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Paints the control, but first double buffers it.
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)

            'Don't paint if we are already painting - we sometimes get called multiple times.
            If Not (_InPaint) Then

                'Set the flag that we are painting
                _InPaint = True

                'Set our theme settings if necessary
                SetThemeProperties()

                'Double buffered paint to prevent flicker 
                Dim BufferBmp As Bitmap = Nothing
                Dim DrawObj As Graphics = Nothing
                Try

                    'Create the buffer bitmap
                    BufferBmp = New Bitmap(MyBase.Width, MyBase.Height)

                    'Then create the Render Object from the buffer bitmap
                    DrawObj = Graphics.FromImage(BufferBmp)

                    'Now see if we should do gradient stuff
                    Select Case _BackgroundStyle

                        'Does this default to gradient except when in edit mode
                        Case WizardNavigationBackgroundStyle.Default

                            ' CType on a parent that is not a WizardControl throws
                            ' InvalidCastException. A Nothing parent casts to Nothing, so reading
                            ' CurrentPage throws NullReferenceException. Both cases fall through
                            ' to the gradient.
                            Try

                                'These lines might bomb if we don't have a descendent of a wizard.  This would happen
                                'in design mode.
                                Dim TmpWizard As WizardControl = CType(MyBase.Parent, WizardControl)

                                If TmpWizard.CurrentPage IsNot Nothing Then
                                    'When we have a current page, alter the appearance based on what it's doing.  If it's a gradient
                                    'we let it through even when we are default.
                                    Select Case TmpWizard.CurrentPage.BackgroundStyle
                                        ' Under the Default style the current page decides:
                                        ' Gradient and WindowsXP pages get the gradient footer,
                                        ' and Standard pages get a footer in the page's own
                                        ' colour.
                                        Case WizardPageBackgroundStyle.Gradient, WizardPageBackgroundStyle.WindowsXP
                                            DrawGradientBackground(DrawObj)
                                        Case WizardPageBackgroundStyle.Standard
                                            DrawStandardBackground(DrawObj)
                                    End Select
                                Else
                                    'By default, wizard controls render gradients
                                    DrawGradientBackground(DrawObj)
                                End If

                                TmpWizard = Nothing

                            Catch ex As Exception

                                'Wizard page was null, the current page was null, the parent was null - take your pick
                                'It wasn't a wizard page.  In this case just render gradients.
                                DrawGradientBackground(DrawObj)

                            End Try

                        ' Gradient and WindowsXP render identically in this control.
                        Case WizardNavigationBackgroundStyle.Gradient, WizardNavigationBackgroundStyle.WindowsXP

                            DrawGradientBackground(DrawObj)

                        Case WizardNavigationBackgroundStyle.Standard

                            DrawStandardBackground(DrawObj)

                    End Select

                    'Now draw the final image to the screen
                    pe.Graphics.DrawImage(BufferBmp, 0, 0, BufferBmp.Width, BufferBmp.Height)

                    'Dispose of the buffer bitmap and Render Object
                    BufferBmp.Dispose()
                    DrawObj.Dispose()

                Catch ex As Exception

                    If DrawObj IsNot Nothing Then DrawObj.Dispose()
                    If BufferBmp IsNot Nothing Then BufferBmp.Dispose()

                End Try

                'Turn off the flag that we are painting
                _InPaint = False

            End If

        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Draw the standard background of the footer.
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Private Sub DrawStandardBackground(ByVal DrawObj As Graphics)

            'When we do a standard render, we need to grab the currently selected page's background color and render
            'it just like that.  All the other gradients match the back color when not used so this is only done
            'in the standard render.
            Dim TmpWizard As WizardControl = CType(MyBase.Parent, WizardControl)
            ' The cast has no local catch. If the parent is not a WizardControl, the exception
            ' travels up to the handler in OnPaint and that paint is dropped.
            Dim BackColorBrush As SolidBrush

            ' With no current page the footer falls back to SystemColors.Control.
            If TmpWizard.CurrentPage IsNot Nothing Then
                BackColorBrush = New SolidBrush(TmpWizard.CurrentPage.BackColor)
            Else
                BackColorBrush = New SolidBrush(SystemColors.Control)
            End If
            TmpWizard = Nothing

            'Now fillin the rectangle with the selected colors
            DrawObj.FillRectangle(BackColorBrush, New Rectangle(0, 0, Width, Height))

            'Draw a separator if desired
            If (ShowSeparator) Then
                ' The standard separator is a fixed two-pixel etched line: dark at y 0, and light
                ' at y 1 shifted one pixel right. SeparatorHeight has no effect here.
                DrawObj.DrawLine(SystemPens.ControlDark, New Point(5, 0), New Point(Width - 5, 0))
                DrawObj.DrawLine(SystemPens.ControlLight, New Point(6, 1), New Point(Width - 4, 1))
            End If

            'Finally, dispose of the brush adds to memory
            BackColorBrush.Dispose()

        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Draw the gradient background.
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Private Sub DrawGradientBackground(ByVal DrawObj As Graphics)

            'To draw the gradient shape, we need to setup the GradientBrushes and ColorBlends.  Since we might have
            'to render the gradient twice (once for the background and once for the separator, we do this here.

            'Setup the gradient brush for the background
            Dim LGrad As New LinearGradientBrush(New Rectangle(0, 0, Width, Height), _DrawGradientBegin, _DrawGradientEnd, _DrawGradientDirection)

            'Setup the separator render objects
            Dim CBlend As New ColorBlend(3)
            ' Width and _SeparatorHeight must both be above zero. The separator brush is built
            ' even when ShowSeparator is False, and LinearGradientBrush rejects an empty
            ' rectangle. The exception is caught in OnPaint and nothing is drawn for that paint.
            Dim GradRect As New Rectangle(0, 0, Width, _SeparatorHeight)
            Dim SeparatorLGrad As New LinearGradientBrush(GradRect, _DrawSeparatorGradientEnd, _DrawSeparatorGradientBegin, LinearGradientMode.Horizontal)

            'Now setup the color blending style
            CBlend.Colors = New Color() {_DrawSeparatorGradientBegin, _DrawSeparatorGradientEnd, _DrawSeparatorGradientBegin}
            ' The three-stop blend puts the separator's end colour in the middle and its begin
            ' colour at both edges. On a 492-pixel footer the end colour peaks at x 246. GDI+
            ' requires the first position to be 0 and the last to be 1. The two colours passed to
            ' the constructor above are replaced by this blend.
            CBlend.Positions = New Single() {0.0F, 0.5F, 1.0F}
            SeparatorLGrad.InterpolationColors = CBlend

            'Now draw the gradient footer with the gradient brush
            DrawObj.FillRectangle(LGrad, New Rectangle(0, 0, Width, Height))

            'Draw the gradient separator if desired
            If (ShowSeparator) Then
                DrawObj.FillRectangle(SeparatorLGrad, GradRect)
            End If

            'Finally, dispose of the brush adds to memory
            LGrad.Dispose()
            SeparatorLGrad.Dispose()

        End Sub

#End Region

#Region "Methods - Butons and Wizard Navigation"

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Verify that the gradients are valid.
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Friend Sub VerifyGradientColors()

            'Setup the gradient
            If Not ShouldSerializeGradientBegin() AndAlso _
               Not ShouldSerializeGradientEnd() AndAlso _
               Not VisualStyleInformation.DisplayName.Equals("Windows XP Style", System.StringComparison.OrdinalIgnoreCase) Then

                'Do not use the default color scheme, use the .NET 2.0 colors
                _GradientBegin = Color.FromArgb(CType(39, Byte), CType(65, Byte), CType(118, Byte))
                ' Begin and end get the same value, so the footer paints as one flat colour even
                ' though a gradient brush is used.
                _GradientEnd = Color.FromArgb(CType(39, Byte), CType(65, Byte), CType(118, Byte))

            End If

            ' Substitution needs both ends of the pair still at their ProfessionalColors default
            ' and a visual style whose display name is not "Windows XP Style". If either end was
            ' customised, both are left alone. After substitution ShouldSerialize reports True for
            ' both, so a second call changes nothing and the designer writes the substituted
            ' values out.
            If Not ShouldSerializeSeparatorGradientBegin() AndAlso _
               Not ShouldSerializeSeparatorGradientEnd() AndAlso _
                Not VisualStyleInformation.DisplayName.Equals("Windows XP Style", System.StringComparison.OrdinalIgnoreCase) Then

                'Use the .NET 2.0 separator colors
                _SeparatorGradientBegin = Color.FromArgb(CType(255, Byte), CType(255, Byte), CType(222, Byte))
                _SeparatorGradientEnd = Color.FromArgb(CType(255, Byte), CType(203, Byte), CType(136, Byte))

            End If

        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Used in concert with the ButtonStates property and are used by the accept cancel
        ''' button manager.  We have two properties since the accept cancel button manager
        ''' does not know about this control and just uses ButtonStates to set the button's
        ''' enabled status.  The first method is called before any changes are applied and the
        ''' second method is called after.
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Friend Sub SaveButtonEnabledStates()

            'Clear the contents
            _ButtonStates.Clear()

            'And populate with the current state for each button
            _ButtonStates.Add(cmdCancel, cmdCancel.Enabled)
            ' Adding after Clear means each button appears once. Calling Save twice simply
            ' replaces the snapshot.
            _ButtonStates.Add(cmdFinish, cmdFinish.Enabled)
            _ButtonStates.Add(cmdNext, cmdNext.Enabled)
            _ButtonStates.Add(cmdBack, cmdBack.Enabled)
            _ButtonStates.Add(cmdHelp, cmdHelp.Enabled)

        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Used in concert with the ButtonStates property and are used by the accept cancel
        ''' button manager.  We have two properties since the accept cancel button manager
        ''' does not know about this control and just uses ButtonStates to set the button's
        ''' enabled status.  This method restores the enabled status to the value saved out
        ''' in the SaveButtonEnabledStates method.
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Friend Sub RestoreButtonStates()

            ' Each saved state is written back and the dictionary is then cleared. A second
            ' Restore, or one without a prior Save, changes nothing.
            For Each Btn As Button In _ButtonStates.Keys
                Btn.Enabled = _ButtonStates(Btn)
            Next

            _ButtonStates.Clear()

        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Attach the button settings to their respective buttons.
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Private Sub AttachButtonSettings()

            'Performance tweak
            SuspendLayout()

            'Verify each button setting - note that the state of the enabled button is not
            'covered by the button setting - that's taken care of with the ButtonStates property.
            UpdateButtonSettings(cmdNext, _NextButtonSettings)
            UpdateButtonSettings(cmdBack, _BackButtonSettings)
            UpdateButtonSettings(cmdCancel, _CancelButtonSettings)
            UpdateButtonSettings(cmdHelp, _HelpButtonSettings)
            UpdateButtonSettings(cmdFinish, _FinishButtonSettings)

            ResumeLayout()

        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Update the button with the passed settings.  Note that we remove the handlers
        ''' for the button settings before applying the new settings so that there is
        ''' no infinite loop caused when we change the settings through the AttachButtonSettings
        ''' method.
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Private Sub UpdateButtonSettings(ByVal UpdateButton As Button, _
                                          ByVal Settings As WizardNavigationButtonSettings)

            'Remove the handler since we want to apply changes without causing infinite loops.
            Try
                ' RemoveHandler for a delegate that is not attached does nothing. Removing and
                ' then adding keeps exactly one subscription per settings object, however often
                ' AttachButtonSettings runs.
                RemoveHandler Settings.PropertyValueChanged, AddressOf HandlePropertyValueChanged
            Catch ex As Exception
                'Might throw a NULL REF exception if the buttons are not setup yet.
                'Do nothing.
            End Try

            ' Only width, text, localization key and tab stop are copied. Enabled is not part of
            ' the settings.
            UpdateButton.Width = Settings.ButtonWidth
            UpdateButton.Text = Settings.ButtonText
            UpdateButton.LocalizationKey = Settings.ButtonLocalizationKey
            UpdateButton.TabStop = Settings.ButtonTabStop

            'Put back the handler.
            AddHandler Settings.PropertyValueChanged, AddressOf HandlePropertyValueChanged

        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Update the settings of the buttons when one of the settings changes.
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Private Sub HandlePropertyValueChanged()

            ' A change in any one settings object reapplies all five and relays out, because a
            ' width change moves every button to its left.
            AttachButtonSettings()
            PositionButtons()

        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Position the buttons on the footer control.
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Private Sub PositionButtons(Optional ByVal Reposition As Boolean = True)

            'Setup some default markers
            Dim NextMarker As Integer = Me.Width - _OtherButtonSpacer
            ' Every button is centred using cmdNext's height, so all buttons are expected to share
            ' that height. "/" yields a Double, which VB rounds to Integer on assignment with
            ' halves going to the even neighbour. Height 45 with a 23-pixel button gives 11, and
            ' Height 46 gives 11.5, which rounds to 12. The separator shift that follows adds half
            ' of _SeparatorHeight, rounded the same way: 2 adds 1, 3 adds 2, 5 adds 2. With the
            ' designer sizes the buttons sit at Top 12. The shift applies even when ShowSeparator
            ' is False.
            Dim RepositionY As Integer = (Me.Height - cmdNext.Height) / 2

            'Move the Y up if we have a separator
            RepositionY += CInt(_SeparatorHeight / 2)

            ' With False, buttons keep their positions, and only visibility, tab order and enabled
            ' state change. Navigation, SetFinishPage and SetStartPage use this path.
            If (Reposition) Then

                'This line causes a redraw of the buttons.  This fixes a bug when you hide the
                'back and next buttons (or right shift everything) the buttons will revert to 
                'their OnPaint method and you can see the control as it appeared at design time.
                Invalidate()

                ' Visibility must be settled first, because only visible buttons are returned and
                ' placed.
                Dim ButtonOrder As List(Of Button) = SetButtonVisibility()

                'Now step through each button
                For Each ShowButton As Button In ButtonOrder
                    'Bump I'm over for the spacer on the back
                    If (ShowButton Is cmdBack) Then
                        ' Back is pulled toward the button before it. The full _OtherButtonSpacer
                        ' gap already subtracted is handed back, and only _NextBackSpacer is kept.
                        ' If Next and Finish are both hidden, this reduced gap sits between Back
                        ' and Cancel.
                        NextMarker += _OtherButtonSpacer
                        NextMarker -= _NextBackSpacer
                    End If

                    'Put the help button on the left or on the right based on settings
                    If (ShowButton Is cmdHelp AndAlso _HelpButtonOnLeft) Then
                        cmdHelp.Left = _OtherButtonSpacer
                        cmdHelp.Top = RepositionY
                    Else
                        'Set the button at it's next marker position
                        ShowButton.Top = RepositionY
                        ' The button's right edge lands on the marker. The marker then moves left
                        ' by the button width plus _OtherButtonSpacer.
                        ShowButton.Left = NextMarker - ShowButton.Width
                        'Then reset it's spacing marker to the left of the current button.
                        NextMarker -= (_OtherButtonSpacer + ShowButton.Width)
                    End If

                Next

                'There is a glitch in the generated design code which causes the finish button
                'to always be positioned in a weird spot. This code sets its position correctly
                'based on whether we are showing it as part of the next button or as a separate
                'finish button.
                If Not (ShowFinishAsDistinctButton) Then
                    ' In shared mode the button placed in this pass hands its Location to the
                    ' other one. That lets the two swap visibility later without a relayout.
                    If _ShowNextButton AndAlso _OnFinishPage Then
                        cmdNext.Location = cmdFinish.Location
                    Else
                        cmdFinish.Location = cmdNext.Location
                    End If
                End If

            Else

                'Only set the button visibility
                SetButtonVisibility()

            End If

            'Needs to be handled outside the previous if block becasue the Bw issue pops up
            'even when we just set button visibility.
            If Not (ShowFinishAsDistinctButton) AndAlso _ShowNextButton AndAlso _OnFinishPage Then
                cmdFinish.Visible = True
                cmdNext.Visible = False
            ElseIf Not (ShowFinishAsDistinctButton) AndAlso _ShowNextButton AndAlso Not (_OnFinishPage) Then
                cmdFinish.Visible = False
                cmdNext.Visible = True
            End If

            'One final step
            SetButtonEnableStatusByPagePosition()

            'If the parent is not nothing and is a wizard control then we set the accept and cancel
            'buttons to the appropriate values.
            If MyBase.Parent IsNot Nothing AndAlso MyBase.Parent.GetType Is GetType(WizardControl) Then
                ' SetFormAcceptAndCancelButtons runs last, after visibility and enabled states are
                ' final. The check is an exact type match, so a class derived from WizardControl
                ' does not qualify.
                CType(MyBase.Parent, WizardControl).SetFormAcceptAndCancelButtons()
            End If


        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Set the button to be seen depending if the to show or not to show a wizard 
        ''' button.  Also fixes up tab spacing
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Private Function SetButtonVisibility() As List(Of Button)

            'We need to know the order to set the tab indes
            Dim ButtonOrder As New List(Of Button)

            'Buttons are shown only when the settings say to do so
            cmdHelp.Visible = _ShowHelpButton
            cmdBack.Visible = _ShowBackButton

            'If the finish button is in it's own spot then we show both the next and finish
            'buttons.  They only change visibility when the page is set.
            If _ShowFinishAsDistinctButton Then
                cmdNext.Visible = _ShowNextButton
                ' In distinct mode Finish is always visible, whatever _ShowNextButton or the page
                ' position says. Only Next follows its setting.
                cmdFinish.Visible = True
            Else
                'Otherwise we only show one of the two.  The Next button is visible if we are not
                'on the finish  page, the finish button is visible when we are.
                cmdNext.Visible = _ShowNextButton AndAlso Not (_OnFinishPage)
                ' In shared mode exactly one of Next and Finish is visible when _ShowNextButton is
                ' True, and neither is visible when it is False.
                cmdFinish.Visible = _ShowNextButton AndAlso _OnFinishPage
            End If

            cmdCancel.Visible = _ShowCancelButton

            'Now set correct tab indexes - do it in reverse order since we are hooking 
            'end of the button to the start of the button. This'll puts cancel at index 0.
            If cmdCancel.Visible Then ButtonOrder.Add(cmdCancel)
            ' List order is both the right-to-left placement order in PositionButtons and the tab
            ' order. Hidden buttons are left out, so their TabIndex and position keep their
            ' previous values.
            If cmdFinish.Visible Then ButtonOrder.Add(cmdFinish)
            If cmdNext.Visible Then ButtonOrder.Add(cmdNext)
            If cmdBack.Visible Then ButtonOrder.Add(cmdBack)
            If cmdHelp.Visible Then

                'Conditional add since the help button properties change the order
                If _HelpButtonOnLeft OrElse ButtonOrder.Count = 0 Then
                    ButtonOrder.Add(cmdHelp)
                Else
                    ButtonOrder.Insert(0, cmdHelp)
                End If

            End If

            'This'll set the tab order to be serial
            For TabIndex As Integer = ButtonOrder.Count - 1 To 0 Step -1
                ' Each button's TabIndex equals its list position, and the loop direction makes no
                ' difference. With the defaults Cancel gets 0, then Finish or Next, then Back,
                ' with Help last.
                ButtonOrder(TabIndex).TabIndex = TabIndex
            Next

            Return ButtonOrder

        End Function

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' This block handles enable/disabling of buttons and locking them on to 
        ''' attempt to work around the BW issues
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Private Sub SetButtonEnableStatusByPagePosition()

            ' Enabled comes only from the page flags: Back is off on the start page and Next is
            ' off on the finish page. A True *StatusInUserControl flag leaves that button's
            ' Enabled as it was.
            If Not (_BackStatusInUserControl) Then cmdBack.Enabled = Not (_OnStartPage)
            If Not (_NextStatusInUserControl) Then cmdNext.Enabled = Not (_OnFinishPage)

        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Test if the back button should be turned on.
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Friend Function DoesBackAllowEnabled() As Boolean

            Dim RetVal As Boolean = False

            ' This requires _Wizard to be set. With three pages, index 0 gives False and indexes 1
            ' and 2 give True. A single page always gives False.
            If _Wizard.PageCollection.Count > 1 AndAlso _Wizard.CurrentPageIndex > 0 Then RetVal = True

            Return RetVal

        End Function

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Test if the next button should be enabled.
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Friend Function DoesNextAllowEnabled() As Boolean

            Dim RetVal As Boolean = False

            ' This requires _Wizard to be set. With three pages, indexes 0 and 1 give True and
            ' index 2, the last, gives False. A single page always gives False.
            If _Wizard.PageCollection.Count > 1 AndAlso _Wizard.CurrentPageIndex < _Wizard.PageCollection.Count - 1 Then RetVal = True

            Return RetVal

        End Function


        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Set the fact that we are on the finish page.
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Friend Sub SetFinishPage(ByVal OnFinishPage As Boolean)

            ' This is a visibility-only update: Next and Finish swap and the enabled states are
            ' recomputed without moving any button.
            _OnFinishPage = OnFinishPage
            PositionButtons(False)

        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Set that we are on the start page.  Can only go forward in this case.
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Friend Sub SetStartPage(ByVal OnStartPage As Boolean)

            ' Back stays disabled while this is True, unless _BackStatusInUserControl is set.
            _OnStartPage = OnStartPage
            PositionButtons(False)

        End Sub


        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Get's a reference to the next navigation button.
        ''' </summary>
        ''' <returns>The ctlButton that identifies the next nav button.</returns>
        ''' <remarks>This will be a StrataFrame Button and not a winforms button as you'd
        ''' expect. Therefore cast this to a StrataFrame button - or it'll confuse 
        ''' your code.
        ''' </remarks>
        ''' -----------------------------------------------------------------------------
        Public Function GetNextButtonReference() As Button
            Return cmdNext
        End Function

#End Region

    End Class

End Namespace
