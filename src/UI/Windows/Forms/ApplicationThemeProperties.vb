Imports System.Drawing.Drawing2D

Namespace UI.Windows.Forms

    ''' <summary>
    ''' The colours, gradients and widths that the themed controls read from
    ''' <see cref="ApplicationTheme.ThemeProperties" /> when they paint.
    ''' </summary>
    Public Class ApplicationThemeProperties
        ''' <summary>
        ''' Each member is a plain auto-property with no validation, so whatever value a theme
        ''' assigns is stored unchanged. The Color members are structures, so every read returns a
        ''' copy, and changing that copy does not change the theme.
        ''' </summary>
        Public Property HeaderAlternateTitleColor As Color
        Public Property ThemedLinkMenuItemBackDownBegin As Color
        Public Property ThemedLinkMenuItemBackDownEnd As Color
        ''' <summary>
        ''' A LinearGradientMode property that no theme assigns holds LinearGradientMode.Horizontal,
        ''' because that is the enum's zero value.
        ''' </summary>
        Public Property ThemedLinkMenuItemBackDownDirection As LinearGradientMode
        Public Property ThemedLinkMenuItemTextDownColor As Color
        Public Property ThemedLinkMenuItemBackHoverBegin As Color
        Public Property ThemedLinkMenuItemBackHoverEnd As Color
        Public Property ThemedLinkMenuItemBackHoverDirection As LinearGradientMode
        Public Property ThemedLinkMenuItemTextHoverColor As Color
        Public Property ThemedLinkMenuItemBackSelectedBegin As Color
        Public Property ThemedLinkMenuItemBackSelectedEnd As Color
        Public Property ThemedLinkMenuItemBackSelectedDirection As LinearGradientMode
        Public Property ThemedLinkMenuItemTextSelectedColor As Color
        Public Property ThemedLinkMenuItemTextNormalColor As Color
        Public Property ThemedLinkMenuItemBorderColor As Color
        ''' <summary>
        ''' This is an enum-typed effect member. If a theme leaves it unset, it keeps the enum's
        ''' zero value.
        ''' </summary>
        Public Property ThemedLinkMenuItemBackSpecialEffect As ApplicationThemeEffects
        Public Property HeaderAlternateGradientBegin As Color
        Public Property ThemedLinkMenuGradientBegin As Color
        Public Property ThemedLinkMenuGradientEnd As Color
        Public Property ThemedLinkMenuBorderColor As Color
        Public Property ThemedLinkMenuSeparatorGradientBegin As Color
        Public Property ThemedLinkMenuSeparatorGradientEnd As Color
        Public Property ThemedLinkMenuItemTextDisabledColor As Color
        Public Property ThemedLinkMenuSubItemBackgroundGradientBegin As Color
        Public Property ThemedLinkMenuSubItemBackgroundGradientEnd As Color
        Public Property ThemedLinkMenuSubItemBackgroundBorderColor As Color
        Public Property ThemedLinkMenuItemBackNormalBegin As Color
        Public Property ThemedLinkMenuItemBackNormalEnd As Color
        Public Property ThemedLinkMenuItemBackNormalDirection As LinearGradientMode
        ''' <summary>
        ''' Boolean switches hold False in any theme that does not assign them, so True must always
        ''' be set explicitly.
        ''' </summary>
        Public Property ThemedLinkMenuSubItemBackgroundArea As Boolean
        Public Property ThemedLinkMenuSubItemBackgroundDirection As LinearGradientMode
        Public Property ThemedLinkMenuGradientDirection As LinearGradientMode
        Public Property ThemedLinkMenuItemRenderStyle As LinkMenuItemRenderStyle
        ''' <summary>
        ''' Integer sizes and offsets hold 0 in a theme that leaves them unset. They accept negative
        ''' values, because nothing here restricts the range.
        ''' </summary>
        Public Property ThemedLinkMenuSeparatorHeight As Integer
        Public Property ThemedLinkMenuSeparatorGradientDirection As LinearGradientMode
        Public Property ThemedLinkMenuRenderSubItemsWithBackground As Boolean
        Public Property ThemedLinkMenuItemBorder As Boolean
        Public Property HeaderAlternateLineColor As Color
        Public Property HeaderAlternateGradientEnd As Color
        Public Property HeaderLineColor As Color
        Public Property HeaderGradientBegin As Color
        Public Property HeaderGradientEnd As Color
        Public Property HeaderTitleColor As Color
        Public Property HeaderTitleShadowColor As Color
        Public Property HeaderWatermarkBackLayerColor As Color
        Public Property HeaderWatermarkFrontLayerColor As Color
        Public Property HeaderAlternateGradientDirection As LinearGradientMode
        Public Property HeaderAlternateTitleShadow As Boolean
        Public Property HeaderGradientDirection As LinearGradientMode
        Public Property HeaderTitleShadow As Boolean
        ''' <summary>
        ''' This alpha is a plain Integer with no range limit. Color.FromArgb(alpha, color) throws
        ''' ArgumentException outside 0–255, so a value of 150 passes that overload and 300 would
        ''' not.
        ''' </summary>
        Public Property HeaderTitleShadowAlpha As Integer
        Public Property HeaderLineWidth As Integer
        Public Property HeaderSeparatorLine As Boolean
        Public Property HeaderTitleXOffset As Integer
        Public Property HeaderTitleYOffset As Integer
        Public Property HeaderAlternateSpecialEffect As ApplicationThemeEffects
        Public Property HeaderSpecialEffect As ApplicationThemeEffects
        Public Property TextboxDisabledBackcolor As Color
        Public Property TextboxDisabledForecolor As Color
        Public Property SolidBackground As Color
        Public Property GroupTitleHeadingGradientEnd As Color
        Public Property GroupTitleHeadingGradientBegin As Color
        Public Property GroupTitleTextColor As Color
        Public Property BorderColor As Color
        Public Property ContainerSymbolHot As Color
        Public Property ContainerSymbolPressed As Color
        Public Property ContainerSymbolNormal As Color
        Public Property BodyGradientBegin As Color
        Public Property BodyGradientEnd As Color
        Public Property GroupTitleHeadingGradientDirection As LinearGradientMode
        Public Property BodyGradientDirection As LinearGradientMode
        Public Property GroupSpecialEffect As ApplicationThemeEffects
        Public Property StatusStripGradientEnd As Color
        Public Property ThemedDetailWindowDescriptionTextColor As Color
        Public Property StatusStripNormalTextColor As Color
        Public Property GroupTabbedTitleTextColor As Color
        Public Property GroupBorderWidth As Integer
        Public Property GroupCornerStyle As ThemedGroupBoxCornerType
        Public Property GroupDrawBorder As Boolean
        Public Property GroupFillBody As Boolean
        ''' <summary>
        ''' Opacity is an Integer with no range check. CoolBreezeTheme sets 255 here and on the
        ''' panel opacity below, which is the highest alpha that Color.FromArgb accepts.
        ''' </summary>
        Public Property GroupBackgroundOpacity As Integer
        Public Property GroupTitleHeight As Integer
        Public Property GroupTitleShadow As Boolean
        Public Property GroupTitleStyle As ThemedGroupBoxTitleType
        Public Property GroupTitleXOffset As Integer
        Public Property GroupTitleYOffset As Integer
        Public Property PanelGradientBegin As Color
        Public Property PanelGradientEnd As Color
        Public Property PanelBaseColor As Color
        Public Property PanelGradientDirection As LinearGradientMode
        Public Property PanelBackgroundOpacity As Integer
        Public Property SplitterBorderColor As Color
        Public Property SplitterGradientBegin As Color
        Public Property SplitterGradientEnd As Color
        Public Property SplitterHorizontalGradientDirection As LinearGradientMode
        Public Property SplitterVerticalGradientDirection As LinearGradientMode
        Public Property WizardPageFooterGradientBegin As Color
        Public Property WizardPageFooterGradientEnd As Color
        Public Property WizardPageFooterSeparatorGradientBegin As Color
        Public Property WizardPageFooterSeparatorGradientEnd As Color
        Public Property WizardPageFooterGradientDirection As LinearGradientMode
        Public Property WizardPageGradientBegin As Color
        Public Property WizardPageGradientEnd As Color
        Public Property WizardPageSetupPageAdornmentBackColor As Color
        ''' <summary>
        ''' This is the only reference-type member. A theme that does not set it leaves it as
        ''' Nothing. The getter returns the same array each time, so writing to an element changes
        ''' the colours of this theme instance for every later reader.
        ''' </summary>
        Public Property WizardPageSetupPageAdornmentRadialColors As Color()
        Public Property WizardPageSeparatorGradientBegin As Color
        Public Property WizardPageSeparatorGradientEnd As Color
        Public Property WizardPageGradientDirection As LinearGradientMode
        Public Property WizardPageSeparatorWidth As Integer
    End Class

    ''' <summary>
    ''' The blue theme used for every themed application theme name.
    ''' </summary>
    Public Class CoolBreezeTheme
        Inherits ApplicationThemeProperties

        ''' <summary>
        ''' The constructor assigns all 109 properties exactly once, in the order they are declared,
        ''' so each assignment lines up with the base class declaration 118 lines earlier. Any
        ''' property added to the base class without a matching line here keeps its default:
        ''' Color.Empty, 0, False, Nothing, or the enum's zero value.
        ''' </summary>
        Public Sub New()
            ' The three-argument Color.FromArgb produces an opaque colour with alpha 255. RGB
            ' triples such as (21, 66, 139) and (101, 147, 207) recur across many properties as
            ' separate values, so recolouring the theme means editing every occurrence.
            HeaderAlternateTitleColor = Color.FromArgb(21, 66, 139)
            ThemedLinkMenuItemBackDownBegin = Color.FromArgb(254, 142, 75)
            ThemedLinkMenuItemBackDownEnd = Color.FromArgb(255, 207, 139)
            ThemedLinkMenuItemBackDownDirection = LinearGradientMode.Vertical
            ThemedLinkMenuItemTextDownColor = Color.FromArgb(21, 66, 139)
            ThemedLinkMenuItemBackHoverBegin = Color.FromArgb(255, 244, 204)
            ThemedLinkMenuItemBackHoverEnd = Color.FromArgb(255, 208, 145)
            ThemedLinkMenuItemBackHoverDirection = LinearGradientMode.Vertical
            ThemedLinkMenuItemTextHoverColor = Color.FromArgb(21, 66, 139)
            ThemedLinkMenuItemBackSelectedBegin = Color.FromArgb(255, 223, 154)
            ThemedLinkMenuItemBackSelectedEnd = Color.FromArgb(255, 166, 76)
            ThemedLinkMenuItemBackSelectedDirection = LinearGradientMode.Vertical
            ThemedLinkMenuItemTextSelectedColor = Color.FromArgb(21, 66, 139)
            ThemedLinkMenuItemTextNormalColor = Color.FromArgb(21, 66, 139)
            ' The item border, menu border and separator colours share the triple (101, 147, 207).
            ' They are still independent values, so changing one leaves the others as they are.
            ThemedLinkMenuItemBorderColor = Color.FromArgb(101, 147, 207)
            ThemedLinkMenuItemBackSpecialEffect = ApplicationThemeEffects.None
            HeaderAlternateGradientBegin = Color.FromArgb(227, 239, 255)
            ThemedLinkMenuGradientBegin = Color.FromArgb(227, 239, 255)
            ThemedLinkMenuGradientEnd = Color.FromArgb(175, 210, 255)
            ThemedLinkMenuBorderColor = Color.FromArgb(101, 147, 207)
            ' Begin and End are the same colour here. Any linear gradient between them is
            ' therefore one solid colour, whichever direction is set below.
            ThemedLinkMenuSeparatorGradientBegin = Color.FromArgb(101, 147, 207)
            ThemedLinkMenuSeparatorGradientEnd = Color.FromArgb(101, 147, 207)
            ' Color.Gray is a named known colour. Color.Equals reports it as unequal to
            ' Color.FromArgb(128, 128, 128) even though the channels match, which matters for code
            ' that compares theme colours by equality.
            ThemedLinkMenuItemTextDisabledColor = Color.Gray
            ThemedLinkMenuSubItemBackgroundGradientBegin = Color.FromArgb(227, 239, 255)
            ThemedLinkMenuSubItemBackgroundGradientEnd = Color.FromArgb(175, 210, 255)
            ThemedLinkMenuSubItemBackgroundBorderColor = Color.FromArgb(101, 147, 207)
            ThemedLinkMenuItemBackNormalBegin = Color.FromArgb(227, 239, 255)
            ThemedLinkMenuItemBackNormalEnd = Color.FromArgb(175, 210, 255)
            ThemedLinkMenuItemBackNormalDirection = LinearGradientMode.Vertical
            ThemedLinkMenuSubItemBackgroundArea = True
            ThemedLinkMenuSubItemBackgroundDirection = LinearGradientMode.Vertical
            ThemedLinkMenuGradientDirection = LinearGradientMode.Vertical
            ' The menu item render style is set to the Office2007 member of
            ' LinkMenuItemRenderStyle.
            ThemedLinkMenuItemRenderStyle = LinkMenuItemRenderStyle.Office2007
            ' The separator height is 1 and the header line width below is 2. Both are Integers,
            ' and nothing in this class enforces a minimum.
            ThemedLinkMenuSeparatorHeight = 1
            ThemedLinkMenuSeparatorGradientDirection = LinearGradientMode.Vertical
            ThemedLinkMenuRenderSubItemsWithBackground = True
            ThemedLinkMenuItemBorder = True
            HeaderAlternateLineColor = Color.FromArgb(101, 147, 207)
            HeaderAlternateGradientEnd = Color.FromArgb(175, 210, 255)
            HeaderLineColor = Color.FromArgb(0, 45, 150)
            HeaderGradientBegin = Color.FromArgb(59, 110, 165)
            HeaderGradientEnd = Color.FromArgb(196, 218, 250)
            ' White and Black are named known colours, so the same equality caveat as for
            ' Color.Gray applies to them.
            HeaderTitleColor = Color.White
            HeaderTitleShadowColor = Color.Black
            HeaderWatermarkBackLayerColor = Color.FromArgb(101, 147, 207)
            HeaderWatermarkFrontLayerColor = Color.FromArgb(196, 218, 250)
            HeaderAlternateGradientDirection = LinearGradientMode.Vertical
            ' Only the main header has a title shadow enabled (True below). The alternate header's
            ' shadow stays off, which makes its shadow colour and alpha irrelevant unless this
            ' changes.
            HeaderAlternateTitleShadow = False
            HeaderGradientDirection = LinearGradientMode.Vertical
            HeaderTitleShadow = True
            HeaderTitleShadowAlpha = 150
            HeaderLineWidth = 2
            HeaderSeparatorLine = True
            HeaderTitleXOffset = 0
            ' The title is offset 0 horizontally and 5 vertically. The group title offsets later
            ' (5 and 2) are separate properties, so changing one pair does not move the other.
            HeaderTitleYOffset = 5
            HeaderAlternateSpecialEffect = ApplicationThemeEffects.None
            HeaderSpecialEffect = ApplicationThemeEffects.None
            TextboxDisabledBackcolor = Color.FromArgb(240, 244, 250)
            TextboxDisabledForecolor = Color.Gray
            ' The solid background matches BodyGradientEnd and PanelBaseColor as values only. Each
            ' is assigned separately.
            SolidBackground = Color.FromArgb(213, 228, 242)
            GroupTitleHeadingGradientEnd = Color.FromArgb(175, 210, 255)
            GroupTitleHeadingGradientBegin = Color.FromArgb(227, 239, 255)
            GroupTitleTextColor = Color.FromArgb(21, 66, 139)
            BorderColor = Color.FromArgb(101, 147, 207)
            ContainerSymbolHot = Color.FromArgb(255, 180, 70)
            ContainerSymbolPressed = Color.FromArgb(230, 140, 30)
            ContainerSymbolNormal = Color.FromArgb(21, 66, 139)
            BodyGradientBegin = Color.FromArgb(241, 246, 253)
            BodyGradientEnd = Color.FromArgb(213, 228, 242)
            GroupTitleHeadingGradientDirection = LinearGradientMode.Vertical
            BodyGradientDirection = LinearGradientMode.Vertical
            GroupSpecialEffect = ApplicationThemeEffects.None
            StatusStripGradientEnd = Color.FromArgb(175, 210, 255)
            ThemedDetailWindowDescriptionTextColor = Color.FromArgb(21, 66, 139)
            StatusStripNormalTextColor = Color.FromArgb(21, 66, 139)
            GroupTabbedTitleTextColor = Color.FromArgb(21, 66, 139)
            GroupBorderWidth = 1
            ' The group corner style and title style come from the ThemedGroupBoxCornerType and
            ' ThemedGroupBoxTitleType enums. Rounded and HeadingInGroupBox are the members chosen
            ' here.
            GroupCornerStyle = ThemedGroupBoxCornerType.Rounded
            GroupDrawBorder = True
            GroupFillBody = True
            GroupBackgroundOpacity = 255
            ' The title height is 20 and the border width is 1. Both are plain Integers set once
            ' here, with no relation enforced between them.
            GroupTitleHeight = 20
            GroupTitleShadow = False
            GroupTitleStyle = ThemedGroupBoxTitleType.HeadingInGroupBox
            GroupTitleXOffset = 5
            GroupTitleYOffset = 2
            PanelGradientBegin = Color.FromArgb(227, 239, 255)
            PanelGradientEnd = Color.FromArgb(175, 210, 255)
            PanelBaseColor = Color.FromArgb(213, 228, 242)
            PanelGradientDirection = LinearGradientMode.Vertical
            PanelBackgroundOpacity = 255
            SplitterBorderColor = Color.FromArgb(101, 147, 207)
            SplitterGradientBegin = Color.FromArgb(227, 239, 255)
            SplitterGradientEnd = Color.FromArgb(175, 210, 255)
            ' This is the only direction assignment in this constructor that uses Horizontal.
            ' Every other ...Direction property is set to Vertical, including the splitter's
            ' vertical counterpart on the next line.
            SplitterHorizontalGradientDirection = LinearGradientMode.Horizontal
            SplitterVerticalGradientDirection = LinearGradientMode.Vertical
            WizardPageFooterGradientBegin = Color.FromArgb(227, 239, 255)
            WizardPageFooterGradientEnd = Color.FromArgb(175, 210, 255)
            ' The footer separator, like the menu separator, has equal Begin and End colours, so
            ' it renders as a solid line.
            WizardPageFooterSeparatorGradientBegin = Color.FromArgb(101, 147, 207)
            WizardPageFooterSeparatorGradientEnd = Color.FromArgb(101, 147, 207)
            WizardPageFooterGradientDirection = LinearGradientMode.Vertical
            WizardPageGradientBegin = Color.FromArgb(227, 239, 255)
            WizardPageGradientEnd = Color.FromArgb(175, 210, 255)
            WizardPageSetupPageAdornmentBackColor = Color.FromArgb(59, 110, 165)
            ' A new two-element array is created on each constructor call, so separate
            ' CoolBreezeTheme instances never share it. Its entries repeat the triples used for
            ' HeaderGradientEnd (196, 218, 250) and the adornment back colour (59, 110, 165).
            WizardPageSetupPageAdornmentRadialColors = New Color() {Color.FromArgb(196, 218, 250), Color.FromArgb(59, 110, 165)}
            WizardPageSeparatorGradientBegin = Color.FromArgb(101, 147, 207)
            ' The page separator also has equal Begin and End colours, so its gradient is solid
            ' regardless of WizardPageGradientDirection.
            WizardPageSeparatorGradientEnd = Color.FromArgb(101, 147, 207)
            WizardPageGradientDirection = LinearGradientMode.Vertical
            ' The separator width is 1. This is the last assignment, which completes the
            ' one-to-one match with the base class's property list.
            WizardPageSeparatorWidth = 1
        End Sub
    End Class

End Namespace
