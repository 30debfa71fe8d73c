' Draws a vertical menu of link items and separators on an off-screen bitmap, and shows the
' sub-links of a selected item directly beneath it. Mouse events move each item through the states
' Normal, Hover, Down, Selected and Disabled. A press marks an item Down and sets _MouseDown. A
' release over that same Down item raises ItemClicking, calls SetActiveItem, then raises
' ItemClicked. Each paint first copies the designer values into the _Draw fields and lets the
' application theme override them. DrawStandardLinks then lays items out top to bottom using the
' shared _ItemTop cursor and stores each item's Bounds, which the mouse handlers later hit-test.
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Namespace UI.Windows.Forms
''' <summary>
''' A control used to dynamically render a link menu within a form. It supports multiple
''' levels and also a main menu. This control can also be tied into the PanelManager.
''' </summary>
<System.ComponentModel.DefaultEvent("ItemClicked"), _
 System.ComponentModel.ToolboxItem(True), _
 ToolboxBitmap(GetType(IconFinder), "ThemedLinkMenu.bmp") _
 > _
Public Class ThemedLinkMenu
    Inherits StrataUserControlBase
    Implements IThemeChangedWatcher

#Region "Member variables"
    ' Constants
    Private Const LM_GENERAL As String = "StrataFrame: General Settings"
    ''' <summary>
    ''' These strings, like the general-settings one above, are used only as designer Category
    ''' attribute values to group the public properties in the property grid.
    ''' </summary>
    Private Const LM_APPEAR As String = "StrataFrame: Appearance"
    Private Const LM_BEHAVE As String = "StrataFrame: Behavior"
    Private Const LM_ITEMS As String = "StrataFrame: Item Appearance"
    Private Const LM_THEME As String = "StrataFrame: Application Theme"
    ''' <summary>
    ''' Pixel gap used throughout layout: the Y of the first item, the vertical gap added after
    ''' every item, the left inset of item and separator bounds, and the origin of the no-items
    ''' message. With defaults the first root item's Bounds start at X = 2, Y = 2.
    ''' </summary>
    Private Const PIXEL_BUFFER As Integer = 2

    ' Behavior
    Private _AllowReclickOnSelectedItems As Boolean = False

    ' Appearance
    Private _Background As Image = Nothing                                                      ' Stores the background to draw the buffer on.
    Private _BufferManager As BufferedGraphicsContext                                           ' Manages the buffer.
    Private _Buffer As BufferedGraphics                                                         ' The buffer that will be used for the control rendering.
    ''' <summary>
    ''' The designer value. Each paint copies it into _DrawBackgroundStyle, and the theme never
    ''' overrides that copy. None makes the paint reuse the _Background bitmap built in
    ''' OnPaintBackground; any other value fills the whole control with the begin/end gradient.
    ''' </summary>
    Private _BackgroundStyle As BackgroundStyles = BackgroundStyles.Gradient                    ' The background type to render.
    Private _GradientBegin As Color = SystemColors.ActiveCaptionText                            ' The beginning color of the gradient.
    Private _GradientEnd As Color = SystemColors.ControlLight                                   ' The ending color of the gradient.
    Private _GradientDirection As LinearGradientMode = LinearGradientMode.Horizontal             ' The direction of the gradient.
    Private _BorderColor As Color = SystemColors.ControlText                                    ' The color of the border.
    ''' <summary>
    ''' Pen width used by DrawBorder. It is never copied into a _Draw field, so the theme cannot
    ''' change it.
    ''' </summary>
    Private _BorderWidth As Integer = 1                                                         ' The border width.
    Private _ShowBorder As Boolean = True                                                       ' Show the border?

    ' Item appearance
    Private _ItemCollection As New ThemedLinkMenuItemCollection                                 ' The collection of items to be made available within this control.
    ''' <summary>
    ''' Only Office2007 makes DrawLinkItem paint an item background (rounded gradient, border and
    ''' overlay). Classic draws text, glyph and image only. Under Full theme support the theme's
    ''' value replaces this one at paint time.
    ''' </summary>
    Private _ItemRenderStyle As LinkMenuItemRenderStyle = LinkMenuItemRenderStyle.Classic       ' The style in which the links will be rendered within the menu.
    Private _ItemTextNormalColor As Color = SystemColors.ControlText                            ' The color of the item text when in a normal state.
    Private _ItemTextHoverColor As Color = SystemColors.ControlText                             ' The color of the item text when in a hover state.
    Private _ItemTextDownColor As Color = SystemColors.ControlText                              ' The color of the item text when in a down state.
    Private _ItemTextSelectedColor As Color = SystemColors.ControlText                          ' The color of the item text when in a selected state.
    ''' <summary>
    ''' The four state fonts are read directly while drawing and have no _Draw copies, so themes
    ''' never change them. Root items draw with a clone of the state font; sub-items draw with a new
    ''' font one point smaller in the same style.
    ''' </summary>
    Private _ItemTextNormalFont As Font = New Font("Tahoma", 9, FontStyle.Regular)              ' The font of an item when in a normal state.
    Private _ItemTextHoverFont As Font = New Font("Tahoma", 9, FontStyle.Underline)             ' The font of an item when in a hover state.
    Private _ItemTextDownFont As Font = New Font("Tahoma", 9, FontStyle.Underline)              ' The font of an item when in a down state.
    Private _ItemTextSelectedFont As Font = New Font("Tahoma", 9, FontStyle.Bold)               ' The font of an item when in a selected state.
    ''' <summary>
    ''' Root row height before padding. DrawLinkItem raises it to image height + 4 when the item has
    ''' an image at least this tall. For example, ItemHeight 25 with a 32x32 ImageScalingSize gives
    ''' a 36-pixel row.
    ''' </summary>
    Private _ItemHeight As Integer = 25                                                         ' The height of each item when rendering.
    Private _SubItemHeight As Integer = 20                                                      ' The height of each sub-item when rendering.
    ''' <summary>
    ''' Images are drawn into a rectangle of this size whatever their pixel size. With left-aligned
    ''' text the text also starts Width + 8 pixels further right: 4 pixels before the image and 4
    ''' after it.
    ''' </summary>
    Private _ImageScalingSize As Size = New Size(16, 16)                                        ' The scaling size of the image.
    Private _SubItemImageScalingSize As Size = New Size(16, 16)                                 ' The scaling size of the sub-item images.
    ''' <summary>
    ''' Read at paint time for both text and image placement. It also swaps the separator gradient
    ''' colors: with Right the gradient runs end-to-begin, so separators mirror the text side.
    ''' </summary>
    Private _ItemTextAlignment As LinkMenuTextAlignment = LinkMenuTextAlignment.Left            ' Determines the alignment of the text when drawing each item.
    ''' <summary>
    ''' True from the press that puts an item Down until the next mouse up. While it is set,
    ''' MouseLeave and AdjustMouseCursor leave states alone and HandleMouseMove skips hover changes,
    ''' so a pressed item stays Down even if the pointer drags off it.
    ''' </summary>
    Private _MouseDown As Boolean = False                                                       ' Determines if the mouse is down or not.

    ' Behavior
    Private _LinkItemBehavior As LinkMenuItemBehavior = LinkMenuItemBehavior.ClickAndStick      ' Determines how an item will behave when clicked.

    ' Appearance
    Private _SeparatorHeight As Integer = 1                                                     ' The height of the separator.
    ''' <summary>
    ''' Separator colors are copied into _Draw fields each paint and replaced by theme colors under
    ''' any theme support other than None.
    ''' </summary>
    Private _SeparatorGradientBegin As Color = SystemColors.Highlight                           ' The beginning gradient color of the separator.
    Private _SeparatorGradientEnd As Color = SystemColors.ControlLight                          ' The ending gradient color of the separator.
    Private _SeparatorGradientDirection As LinearGradientMode = LinearGradientMode.Horizontal   ' The separator gradient direction.

    ' Item appearance
    Private _SubItemMarginX As Integer = 15                                                     ' The margin of the sub-item.
    ''' <summary>
    ''' Layout cursor shared by DrawItems, DrawLinkItem, DrawSeparator, DrawStandardLinks and
    ''' DrawSubItemBackgroundArea during one paint. DrawItems resets it to PIXEL_BUFFER. Drawing an
    ''' item reads it as that item's top, and DrawStandardLinks advances it past the item, so the
    ''' draw order of the collection is the vertical order.
    ''' </summary>
    Private _ItemTop As Integer = 0                                                             ' The Y position of each item as they are rendered.
    ''' <summary>
    ''' Added to the text X for left-aligned items and subtracted for right-aligned ones. It shifts
    ''' only the text, not the image, glyph or hit-test bounds.
    ''' </summary>
    Private _ItemTextPaddingX As Integer = 0                                                    ' The X padding that will be added to the text position.
    Private _ItemTextPaddingY As Integer = 0                                                    ' The Y padding that will be added to the text position.
    Private _ItemBackHoverBegin As Color = SystemColors.GradientInactiveCaption                 ' The beginning background gradient color when an item is hovering..
    Private _ItemBackHoverEnd As Color = SystemColors.Highlight                                 ' The ending background gradient color when an item is hovering.
    Private _ItemBackHoverDirection As LinearGradientMode = LinearGradientMode.Vertical         ' The gradient direction for an item when hovering.
    Private _ItemBackDownBegin As Color = SystemColors.Highlight                                ' The beginning background gradient color when an item is down.
    Private _ItemBackDownEnd As Color = SystemColors.GradientInactiveCaption                    ' The ending background gradient color when an item is down.
    Private _ItemBackDownDirection As LinearGradientMode = LinearGradientMode.Vertical          ' The gradient direction for an item when down.
    Private _ItemBackSelectedBegin As Color = SystemColors.Highlight                            ' The beginning background gradient color when the item is selected.
    Private _ItemBackSelectedEnd As Color = SystemColors.GradientInactiveCaption                ' The ending background gradient color when an item is selected.
    Private _ItemBackSelectedDirection As LinearGradientMode = LinearGradientMode.Vertical      ' The gradient direction for an item when selected.
    ''' <summary>
    ''' Gloss draws the overlay from ApplicationTheme.RenderGlassOverlay and Refraction draws the
    ''' one from RenderRefractedOverlay. Both go over the item background, and only when the
    ''' Office2007 background is actually drawn.
    ''' </summary>
    Private _ItemBackSpecialEffect As ApplicationThemeEffects = ApplicationThemeEffects.Gloss       ' The special effect applied to the top of the item background when using Office 2007 style.
    Private _ItemTextDisabledColor As Color = SystemColors.ControlDark                          ' The color of the item text when disabled.
    ''' <summary>
    ''' When set, SetActiveItem searches this manager's PageCollection for a page whose Name matches
    ''' the item's PanelManagerPageName, ignoring case, and activates the first match.
    ''' </summary>
    Private _LinkedPanelManager As PanelManager = Nothing                                       ' The panel manager that will be linked to this control.
    ''' <summary>
    ''' When False, sub-links are never given an Office2007 background, whatever their state. Under
    ''' Full theme support the theme's setting replaces this at paint time.
    ''' </summary>
    Private _RenderSubItemsWithBackground As Boolean = True                                     ' Determines if sub-items will be rendered with a background or just the text.
    Private _ItemBorderColor As Color = SystemColors.Highlight                                  ' The color of the border that will be rendered around an Office2007 menu item.
    Private _ItemBorder As Boolean = True                                                       ' The value indicating whether or not a border will be rendered.
    ''' <summary>
    ''' None keeps every designer value. Any other level lets a non-default theme override the
    ''' colors. Full additionally lets the theme override gradient directions, render style,
    ''' separator height, special effect, item border and the two sub-item flags.
    ''' </summary>
    Private _ThemeSupport As ApplicationThemeSupport = ApplicationThemeSupport.Full             ' Determines the level of theme support.
    ''' <summary>
    ''' When on, a gradient rectangle is drawn behind expanded sub-links, sub-link bounds ignore
    ''' ItemPadding and are 4 pixels narrower, and 4 extra pixels are added below the group.
    ''' </summary>
    Private _SubItemBackgroundArea As Boolean = False                                           ' Determines if a background area will be drawn behind the sub-items.
    Private _SubItemBackgroundGradientBegin As Color = SystemColors.InactiveCaptionText         ' Starting color of gradient for the sub item background region.
    Private _SubItemBackgroundGradientEnd As Color = SystemColors.GradientInactiveCaption       ' Ending color of gradient for the sub item background region.
    Private _SubItemBackgroundDirection As LinearGradientMode = LinearGradientMode.ForwardDiagonal  ' Gradient direction used for the sub item background region.
    Private _SubItemBackgroundBorderColor As Color = SystemColors.InactiveCaption               ' The border color used to draw the sub item background region.
    ''' <summary>
    ''' Extra vertical gap added after each root item only. Sub-links advance by height +
    ''' PIXEL_BUFFER alone.
    ''' </summary>
    Private _ItemRowPaddingY As Integer = 2                                                     ' The padding added between each root element.
    ''' <summary>
    ''' DrawLinkItemBackGround reads this field itself rather than its _Draw copy, so the theme
    ''' never changes whether normal root items get a background.
    ''' </summary>
    Private _ItemBackNormalBackground As Boolean = False                                        ' Determines if a background will be drawn using the normal coloring.
    Private _ItemBackNormalBegin As Color = SystemColors.InactiveCaption                        ' The beginning color of the gradient for the normal state of a root element.
    Private _ItemBackNormalEnd As Color = SystemColors.InactiveCaptionText                      ' The end color of the gradient for the normal state of a root element.
    Private _ItemBackNormalDirection As LinearGradientMode = LinearGradientMode.Vertical        ' The gradient direction used in the normal state of a root element.

    ' Control behavior
    Private _IsUpdating As Boolean = False                                                      ' Indicates if the controls updating mode is set.
    ''' <summary>
    ''' Checked after each collection is drawn: if none of its items is visible, DrawNoItemsMessage
    ''' writes _NoItemsText at the top of the control.
    ''' </summary>
    Private _ShowNoItemsText As Boolean = False                                                 ' Indicates whether or not to show a message if there are no visible items.
    Private _NoItemsText As String = "No items available..."                                    ' Indicates the text that will be shown when no items are visible.

    ' Appearance
    ' Padding allows to have margins around whole items, as will also margin between each separator
    Private _ItemPadding As Padding = New Padding(0)                                            ' Padding that will be applied to the bounds of a root level item when rendering.

    ' Item apperance
    Private _GlyphSize As Size = New Size(4, 8)                                                  ' The default size for a glyph, if used.

    '  ---------- Rendering  Properties ----------
    ' This is a set of properties that are used strictly for rendering.  They allow for Office 2007 themes within the application
    ' to alter the look of the control.
    Private _DrawBackgroundStyle As BackgroundStyles = BackgroundStyles.Gradient                    ' The background type to render.
    ''' <summary>
    ''' The _Draw fields are the only appearance values the drawing code reads for these settings.
    ''' SetThemeProperties overwrites all of them at the start of every paint, so a value assigned
    ''' to one elsewhere lasts only until the next paint.
    ''' </summary>
    Private _DrawGradientBegin As Color = SystemColors.ActiveCaptionText                            ' The beginning color of the gradient.
    Private _DrawGradientEnd As Color = SystemColors.ControlLight                                   ' The ending color of the gradient.
    Private _DrawGradientDirection As LinearGradientMode = LinearGradientMode.Horizontal            ' The direction of the gradient.
    Private _DrawBorderColor As Color = SystemColors.ControlText                                    ' The color of the border.
    Private _DrawItemRenderStyle As LinkMenuItemRenderStyle = LinkMenuItemRenderStyle.Classic       ' The style in which the links will be rendered within the menu.
    Private _DrawItemTextNormalColor As Color = SystemColors.ControlText                            ' The color of the item text when in a normal state.
    Private _DrawItemTextHoverColor As Color = SystemColors.ControlText                             ' The color of the item text when in a hover state.
    Private _DrawItemTextDownColor As Color = SystemColors.ControlText                              ' The color of the item text when in a down state.
    Private _DrawItemTextSelectedColor As Color = SystemColors.ControlText                          ' The color of the item text when in a selected state.
    Private _DrawSeparatorHeight As Integer = 1                                                     ' The height of the separator.
    Private _DrawSeparatorGradientBegin As Color = SystemColors.Highlight                           ' The beginning gradient color of the separator.
    Private _DrawSeparatorGradientEnd As Color = SystemColors.ControlLight                          ' The ending gradient color of the separator.
    Private _DrawSeparatorGradientDirection As LinearGradientMode = LinearGradientMode.Horizontal   ' The separator gradient direction.
    Private _DrawItemBackHoverBegin As Color = SystemColors.GradientInactiveCaption                 ' The beginning background gradient color when an item is hovering..
    Private _DrawItemBackHoverEnd As Color = SystemColors.Highlight                                 ' The ending background gradient color when an item is hovering.
    Private _DrawItemBackHoverDirection As LinearGradientMode = LinearGradientMode.Vertical         ' The gradient direction for an item when hovering.
    Private _DrawItemBackDownBegin As Color = SystemColors.Highlight                                ' The beginning background gradient color when an item is down.
    Private _DrawItemBackDownEnd As Color = SystemColors.GradientInactiveCaption                    ' The ending background gradient color when an item is down.
    Private _DrawItemBackDownDirection As LinearGradientMode = LinearGradientMode.Vertical          ' The gradient direction for an item when down.
    Private _DrawItemBackSelectedBegin As Color = SystemColors.Highlight                            ' The beginning background gradient color when the item is selected.
    Private _DrawItemBackSelectedEnd As Color = SystemColors.GradientInactiveCaption                ' The ending background gradient color when an item is selected.
    Private _DrawItemBackSelectedDirection As LinearGradientMode = LinearGradientMode.Vertical      ' The gradient direction for an item when selected.
    Private _DrawItemBackSpecialEffect As ApplicationThemeEffects = ApplicationThemeEffects.Gloss           ' The special effect applied to the top of the item background when using Office 2007 style.
    Private _DrawItemTextDisabledColor As Color = SystemColors.ControlDark                          ' The color of the item text when disabled.
    Private _DrawRenderSubItemsWithBackground As Boolean = True                                     ' Determines if sub-items will be rendered with a background or just the text.
    Private _DrawItemBorderColor As Color = SystemColors.Highlight                                  ' The color of the border that will be rendered around an Office2007 menu item.
    Private _DrawItemBorder As Boolean = True                                                       ' The value indicating whether or not a border will be rendered.
    Private _DrawSubItemBackgroundArea As Boolean = False                                           ' Determines if a background area will be drawn behind the sub-items.
    ''' <summary>
    ''' The initial values of the _Draw fields never reach the screen, because SetDrawingProperties
    ''' overwrites each one before anything is drawn. They may therefore differ from the designer
    ''' defaults above without effect.
    ''' </summary>
    Private _DrawSubItemBackgroundGradientBegin As Color = SystemColors.GradientInactiveCaption     ' Starting color of gradient for the sub item background region.
    Private _DrawSubItemBackgroundGradientEnd As Color = SystemColors.Highlight                     ' Ending color of gradient for the sub item background region.
    Private _DrawSubItemBackgroundDirection As LinearGradientMode = LinearGradientMode.ForwardDiagonal  ' Gradient direction used for the sub item background region.
    Private _DrawSubItemBackgroundBorderColor As Color = SystemColors.Highlight                     ' The border color used to draw the sub item background region.
    Private _DrawItemBackNormalBackground As Boolean = False                                        ' Determines if a background will be drawn using the normal coloring.
    Private _DrawItemBackNormalBegin As Color = SystemColors.InactiveCaption                        ' The beginning color of the gradient for the normal state of a root element.
    Private _DrawItemBackNormalEnd As Color = SystemColors.InactiveCaptionText                      ' The end color of the gradient for the normal state of a root element.
    Private _DrawItemBackNormalDirection As LinearGradientMode = LinearGradientMode.Vertical        ' The gradient direction used in the normal state of a root element.

    ' The button area
    Private Enum ButtonArea
        Full = 0
        Top = 1
        Bottom = 2
    End Enum

#End Region

#Region "Delegates"

    ''' <summary>
    ''' Delegate type used by OnItemClicked to marshal the ItemClicked raise onto the control's
    ''' thread through Control.Invoke.
    ''' </summary>
    Public Delegate Sub Delegate_ItemClicked(ByVal sender As Object, ByVal e As ThemedLinkMenuClickEventArgs)

    ''' <summary>
    ''' Signature of OwnerDrawItemBackground. A handler that sets Handled on the arguments stops
    ''' DrawLinkItem from drawing the built-in Office2007 background for that item; text, glyph and
    ''' image are still drawn afterwards.
    ''' </summary>
    Public Delegate Sub OwnerDrawItemBackgroundHandler(ByVal sender As Object, ByVal e As ThemedLinkMenuOwnerDrawEventArgs)

#End Region

#Region "Constructors and overrides"

    ''' <summary>
    ''' Registers the control with ApplicationTheme so theme changes can reach
    ''' OnApplicationThemeChanged, which invalidates the control so the next paint re-reads the
    ''' theme.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ApplicationTheme.AddControlToThemeChangedCollection(Me)
    End Sub

    ''' <summary>
    ''' Rebuilds _Background at the control's current size on every background pass. When the drawn
    ''' style is None, it sets BackColor to Transparent and lets the base class paint its background
    ''' into that bitmap instead of onto the screen. For any other style the bitmap is left blank.
    ''' OnStrataPaint later uses the bitmap as the backdrop. Any exception is swallowed, so a
    ''' failure here just leaves the previous or blank backdrop.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal pevent As PaintEventArgs)
        If Me.IsHandleCreated = True Then
            Try
                ' Block if updating
                If _IsUpdating Then Return

                ' Set theme properties before drawing
                SetThemeProperties()

                ' Set a blank image for background in MDI containers to prevent flashing
                Try
                    ' The previous bitmap is released before a new one replaces it, and a failure
                    ' while releasing is ignored so the rebuild still goes ahead.
                    If Not _Background Is Nothing Then _Background.Dispose()
                Catch ex As Exception
                End Try
                ' A zero width or height makes the Bitmap constructor throw. The outer Catch
                ' absorbs that, so a collapsed control paints nothing here.
                _Background = New Bitmap(Me.Width, Me.Height)
                Dim DrawObjBackground As Graphics = Graphics.FromImage(_Background)
                Dim eBackground As New PaintEventArgs(DrawObjBackground, New Rectangle(0, 0, Me.Width, Me.Height))
                ' Only the None style paints into the bitmap. Gradient styles are filled later in
                ' OnStrataPaint, so here they get a blank bitmap.
                If _DrawBackgroundStyle = BackgroundStyles.None Then
                    Me.BackColor = Color.Transparent
                    MyBase.OnPaintBackground(eBackground)
                End If
                DrawObjBackground.Dispose()
                eBackground.Dispose()
            Catch ex As Exception

            End Try
        End If

    End Sub

    ''' <summary>
    ''' Composes the whole control into a new bitmap on every paint, in a fixed order: theme
    ''' resolution, background, border, then items. Later steps overdraw earlier ones. The result is
    ''' copied to the screen only within the clip rectangle. Graphics and bitmap are released in
    ''' Finally. Any drawing exception is swallowed, which leaves the surface unpainted for that
    ''' pass rather than surfacing the error.
    ''' </summary>
    Protected Overrides Sub OnStrataPaint(ByVal e As PaintEventArgs)
        If Me.IsHandleCreated = True Then
            Dim bitmapBuffer As Bitmap = Nothing
            Dim DrawObj As Graphics = Nothing
            Try
                ' Block if updating
                If _IsUpdating Then Return

                ' Initiate everything
                bitmapBuffer = New Bitmap(Me.Width, Me.Height)
                DrawObj = Graphics.FromImage(bitmapBuffer)

                ' Set theme properties before drawing
                SetThemeProperties()

                ' Anti-aliasing smooths the rounded item outlines and the glyph triangle.
                ' DrawSeparator turns it off for its fill and restores it afterwards.
                DrawObj.SmoothingMode = SmoothingMode.AntiAlias

                ' Render the background
                If _DrawBackgroundStyle = BackgroundStyles.None Then
                    ' Uses the bitmap built by OnPaintBackground earlier in the same paint cycle,
                    ' stretched to the current size.
                    DrawObj.DrawImage(_Background, 0, 0, Me.Width, Me.Height)
                Else
                    ' Every style other than None gets a linear gradient across the full client
                    ' rectangle, using the theme-resolved colors and direction.
                    Dim gbg As Drawing2D.LinearGradientBrush = New Drawing2D.LinearGradientBrush(New Rectangle(0, 0, Me.Width, Me.Height), _DrawGradientBegin, _DrawGradientEnd, _DrawGradientDirection)
                    DrawObj.FillRectangle(gbg, New Rectangle(0, 0, Me.Width, Me.Height))
                    gbg.Dispose()
                End If

                ' Render the border if it is set to show.
                If _ShowBorder Then DrawBorder(DrawObj)

                ' Render the links in the collection.
                DrawItems(DrawObj)

                ' Render the surface.
                Dim BufferBrush As TextureBrush = New TextureBrush(bitmapBuffer)
                ' A TextureBrush tiles from the origin, so each pixel in the clip rectangle
                ' receives the matching bitmap pixel. Only the invalidated region is copied, even
                ' though the whole bitmap was drawn.
                e.Graphics.FillRectangle(BufferBrush, e.ClipRectangle)
                BufferBrush.Dispose()
            Catch ex As Exception

            Finally
                If DrawObj IsNot Nothing Then DrawObj.Dispose()
                If bitmapBuffer IsNot Nothing Then bitmapBuffer.Dispose()
            End Try
        End If
    End Sub

#End Region

#Region "Events"

#Region "Event declarations"

    ''' <summary>
    ''' Occurs when the ActiveItem property changes.
    ''' </summary>
    ''' <param name="sender">The control that raised the event.</param>
    ''' <param name="e">The ThemedLinkMenuClickEventArgs object thrown to the event by the control.</param>
    ''' <remarks></remarks>
    <System.ComponentModel.Category("StrataFrame: Events"), _
    System.ComponentModel.Description("Occurs when the ActiveItem property changes.") _
    > Public Event ActiveItemChanged(ByVal sender As Object, ByVal e As ThemedLinkMenuClickEventArgs)

    ''' <summary>
    ''' Occurs when the ActiveItem property is changing.
    ''' </summary>
    ''' <param name="sender">The control that raised the event.</param>
    ''' <param name="e">The ThemedLinkMenuClickingEventArgs object thrown to the event by the control.</param>
    ''' <remarks></remarks>
    <System.ComponentModel.Category("StrataFrame: Events"), _
    System.ComponentModel.Description("Occurs when the ActiveItem property is changing.") _
    > Public Event ActiveItemChanging(ByVal sender As Object, ByVal e As ThemedLinkMenuClickingEventArgs)

    ''' <summary>
    ''' Declares an event that will be raised before a link item is clicked.
    ''' </summary>
    ''' <param name="sender">The control that raised the event.</param>
    ''' <param name="e">The ThemedLinkMenuClickingEventArgs object thrown to the event by the control.</param>
    ''' <remarks></remarks>
    <System.ComponentModel.Category("StrataFrame: Events"), _
    System.ComponentModel.Description("Occurs when an item is clicked within the menu.") _
    > Public Event ItemClicking(ByVal sender As Object, ByVal e As ThemedLinkMenuClickingEventArgs)

    ''' <summary>
    ''' Declares an event that will be raised after a link item has been clicked.
    ''' </summary>
    ''' <param name="sender">The control that raised the event.</param>
    ''' <param name="e">The ThemedLinkMenuClickEventArgs object thrown to the event by the control.</param>
    ''' <remarks></remarks>
    <System.ComponentModel.Category("StrataFrame: Events"), _
    System.ComponentModel.Description("Occurs when an item is being clicked within the menu.") _
    > Public Event ItemClicked(ByVal sender As Object, ByVal e As ThemedLinkMenuClickEventArgs)

    ''' <summary>
    ''' Allows the item background rendering to be overwritten and manually managed.
    ''' </summary>
    <System.ComponentModel.Category("StrataFrame: Events"), _
    System.ComponentModel.Description("Allows the item background rendering to be overwritten and manually managed.") _
    > Public Event OwnerDrawItemBackground As OwnerDrawItemBackgroundHandler

#End Region

#Region "Event methods"

    ''' <summary>
    ''' Each Invoke method only raises its event. They exist as delegate targets that the matching
    ''' On method can pass to Control.Invoke.
    ''' </summary>
    Private Sub InvokeActiveItemChanged(ByVal sender As Object, ByVal e As ThemedLinkMenuClickEventArgs)
        RaiseEvent ActiveItemChanged(sender, e)
    End Sub

    Private Sub InvokeActiveItemChanging(ByVal sender As Object, ByVal e As ThemedLinkMenuClickingEventArgs)
        RaiseEvent ActiveItemChanging(sender, e)
    End Sub

    Private Sub InvokeItemClicked(ByVal sender As Object, ByVal e As ThemedLinkMenuClickEventArgs)
        RaiseEvent ItemClicked(sender, e)
    End Sub

    Private Sub InvokeItemClicking(ByVal sender As Object, ByVal e As ThemedLinkMenuClickingEventArgs)
        RaiseEvent ItemClicking(sender, e)
    End Sub

    ''' <summary>
    ''' If called from a thread other than the control's, re-runs the raise synchronously on the
    ''' control's thread. In both paths the sender passed to handlers is replaced by Me.
    ''' </summary>
    Private Sub OnActiveItemChanged(ByVal sender As Object, ByVal e As ThemedLinkMenuClickEventArgs)
        If Me.InvokeRequired Then
            ' ActiveItemChangedEventHandler is the delegate type Visual Basic generates for the
            ' ActiveItemChanged event declaration, so its signature matches
            ' InvokeActiveItemChanged.
            Dim d As New ActiveItemChangedEventHandler(AddressOf InvokeActiveItemChanged)
            Me.Invoke(d, New Object() {Me, e})
        Else
            InvokeActiveItemChanged(Me, e)
        End If
    End Sub

    ''' <summary>
    ''' Control.Invoke is synchronous, so when this returns, any Cancel a handler set on the
    ''' arguments is already visible to SetActiveItem.
    ''' </summary>
    Private Sub OnActiveItemChanging(ByVal sender As Object, ByVal e As ThemedLinkMenuClickingEventArgs)
        If Me.InvokeRequired Then
            Dim d As New ActiveItemChangingEventHandler(AddressOf InvokeActiveItemChanging)
            Me.Invoke(d, New Object() {Me, e})
        Else
            InvokeActiveItemChanging(Me, e)
        End If
    End Sub

    Private Sub OnItemClicked(ByVal sender As Object, ByVal e As ThemedLinkMenuClickEventArgs)
        If Me.InvokeRequired Then
            Dim d As New Delegate_ItemClicked(AddressOf InvokeItemClicked)
            Me.Invoke(d, New Object() {Me, e})
        Else
            InvokeItemClicked(Me, e)
        End If
    End Sub

    ''' <summary>
    ''' Raises ItemClicking synchronously on the control's thread. The callers, HandleMouseUp and
    ''' ClickItem, read Cancel as soon as this returns to decide whether to activate the item.
    ''' </summary>
    Private Sub OnItemClicking(ByVal e As ThemedLinkMenuClickingEventArgs)
        If Me.InvokeRequired Then
            Dim d As New ItemClickingEventHandler(AddressOf InvokeItemClicking)
            Me.Invoke(d, New Object() {Me, e})
        Else
            InvokeItemClicking(Me, e)
        End If
    End Sub

    ''' <summary>
    ''' Called once for every visible link item drawn, before its background and text. It is raised
    ''' whatever the render style, but Handled only matters under the Office2007 style. Derived
    ''' classes can override it to intercept owner drawing.
    ''' </summary>
    Protected Overridable Sub OnOwnerDrawItemBackground(ByVal e As ThemedLinkMenuOwnerDrawEventArgs)
        RaiseEvent OwnerDrawItemBackground(Me, e)
    End Sub

#End Region

#End Region

#Region "Event handlers"

    ''' <summary>
    ''' Hit-tests from the root collection. HandleMouseDown recurses into the sub-links of selected
    ''' items itself.
    ''' </summary>
    Private Sub ThemedLinkMenu_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        HandleMouseDown(e, _ItemCollection)
    End Sub

    ''' <summary>
    ''' States are reset only when no button is held. That keeps a pressed item drawn Down while the
    ''' user drags outside the control. Selected and Disabled items are skipped by ResetAllStates
    ''' and keep their look.
    ''' </summary>
    Private Sub ThemedLinkMenu_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
        If Me._MouseDown = False Then
            ResetAllStates(_ItemCollection, LinkMenuItemState.Normal)
            If Me.IsHandleCreated Then Me.Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' The move handler both updates the cursor and applies hover highlighting, starting from the
    ''' root items.
    ''' </summary>
    Private Sub ThemedLinkMenu_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        HandleMouseMove(e, _ItemCollection)
    End Sub

    ''' <summary>
    ''' The return value of HandleMouseUp is not needed at the top level. The method clears
    ''' _MouseDown and repaints on its own.
    ''' </summary>
    Private Sub ThemedLinkMenu_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        HandleMouseUp(e, _ItemCollection)
    End Sub

    ''' <summary>
    ''' Repaints after a move, since a transparent None-style background comes from the base class
    ''' and can change with position.
    ''' </summary>
    Private Sub ThemedLinkMenu_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Move
        If Me.IsHandleCreated Then Me.Invalidate()
    End Sub

    Private Sub ThemedLinkMenu_ParentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ParentChanged
        If Me.IsHandleCreated Then Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Item bounds, separator widths and the border are all computed from Width at paint time, so
    ''' any size change needs a full repaint to lay items out again.
    ''' </summary>
    Private Sub ThemedLinkMenu_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        If Me.IsHandleCreated Then Me.Invalidate()
    End Sub

#End Region

#Region "Private methods"

#Region "Auto-serialization methods"

    ''' <summary>
    ''' The ShouldSerialize and Reset methods below follow the designer naming convention: the
    ''' property grid and code serializer find them by name for the matching property.
    ''' ShouldSerialize returns True when the value differs from the field's declared default. Reset
    ''' restores that default and repaints if a window handle exists.
    ''' </summary>
    Private Function ShouldSerializeSubItemBackgroundGradientBegin() As Boolean
        ' Color equality compares the known-color identity as well as ARGB, so a literal color
        ' with the same ARGB as this system color still counts as changed and is serialized.
        If _SubItemBackgroundGradientBegin <> SystemColors.InactiveCaptionText Then Return True
        Return False
    End Function

    Private Function ShouldSerializeSubItemBackgroundGradientEnd() As Boolean
        Return _SubItemBackgroundGradientEnd <> SystemColors.GradientInactiveCaption
    End Function

    Private Sub ResetSubItemBackgroundGradientEnd()
        _SubItemBackgroundGradientEnd = SystemColors.GradientInactiveCaption
        If Me.IsHandleCreated Then Me.Invalidate()
    End Sub

    Private Function ShouldSerializeSubItemBackgroundDirection() As Boolean
        Return _SubItemBackgroundDirection <> LinearGradientMode.ForwardDiagonal
    End Function

    Private Sub ResetSubItemBackgroundDirection()
        _SubItemBackgroundDirection = LinearGradientMode.ForwardDiagonal
        If Me.IsHandleCreated Then Me.Invalidate()
    End Sub

    Private Function ShouldSerializeSubItemBackgroundBorderColor() As Boolean
        If _SubItemBackgroundBorderColor <> SystemColors.InactiveCaption Then Return True
        Return False
    End Function

    Private Sub ResetSubItemBackgroundBorderColor()
        _SubItemBackgroundBorderColor = SystemColors.InactiveCaption
        If Me.IsHandleCreated Then Me.Invalidate()
    End Sub

    Private Function ShouldSerializeSeparatorGradientBegin() As Boolean
        If _SeparatorGradientBegin <> SystemColors.Highlight Then Return True
        Return False
    End Function

    Private Sub ResetSeparatorGradientBegin()
        _SeparatorGradientBegin = SystemColors.Highlight
        If Me.IsHandleCreated Then Me.Invalidate()
    End Sub

    Private Function ShouldSerializeSeparatorGradientEnd() As Boolean
        If _SeparatorGradientEnd <> SystemColors.ControlLight Then Return True
        Return False
    End Function

    Private Sub ResetSeparatorGradientEnd()
        _SeparatorGradientEnd = SystemColors.ControlLight
        If Me.IsHandleCreated Then Me.Invalidate()
    End Sub

    Private Function ShouldSerializeSeparatorGradientDirection() As Boolean
        Return _SeparatorGradientDirection <> LinearGradientMode.Horizontal
    End Function

    Private Sub ResetSeparatorGradientDirection()
        _SeparatorGradientDirection = LinearGradientMode.Horizontal
        If Me.IsHandleCreated Then Me.Invalidate()
    End Sub

    Private Function ShouldSerializeLinkItemBehavior() As Boolean
        Return _LinkItemBehavior <> LinkMenuItemBehavior.ClickAndStick
    End Function

    ''' <summary>
    ''' This reset does not repaint because the behavior setting only affects how later clicks are
    ''' handled, not what is drawn.
    ''' </summary>
    Private Sub ResetLinkItemBehavior()
        _LinkItemBehavior = LinkMenuItemBehavior.ClickAndStick
    End Sub

    Private Function ShouldSerializeItemTextAlignment() As Boolean
        Return _ItemTextAlignment <> LinkMenuTextAlignment.Left
    End Function

    Private Sub ResetItemTextAlignment()
        _ItemTextAlignment = LinkMenuTextAlignment.Left
        If Me.IsHandleCreated Then Me.Invalidate()
    End Sub

    Private Function ShouldSerializeImageScalingSize() As Boolean
        ' Size is compared by value, so only a width or height other than 16 marks the property
        ' for serialization.
        Return _ImageScalingSize.Equals(New Size(16, 16)) = False
    End Function

    Private Sub ResetImageScalingSize()
        _ImageScalingSize = New Size(16, 16)
        If Me.IsHandleCreated Then Me.Invalidate()
    End Sub

    Private Function ShouldSerializeSubItemImageScalingSize() As Boolean
        Return _SubItemImageScalingSize.Equals(New Size(16, 16)) = False
    End Function

    Private Sub ResetSubItemImageScalingSize()
        _SubItemImageScalingSize = New Size(16, 16)
        If Me.IsHandleCreated Then Me.Invalidate()
    End Sub

    Private Function ShouldSerializeItemTextSelectedColor() As Boolean
        Return _ItemTextSelectedColor <> SystemColors.ControlText
    End Function

    Private Sub ResetItemTextSelectedColor()
        _ItemTextSelectedColor = SystemColors.ControlText
        If Me.IsHandleCreated Then Me.Invalidate()
    End Sub

    Private Function ShouldSerializeItemBorderColor() As Boolean
        Return _ItemBorderColor <> SystemColors.Highlight
    End Function

    Private Sub ResetItemBorderColor()
        _ItemBorderColor = SystemColors.Highlight
        If Me.IsHandleCreated Then Me.Invalidate()
    End Sub

    Private Function ShouldSerializeItemTextHoverColor() As Boolean
        Return _ItemTextHoverColor <> SystemColors.ControlText
    End Function

    Private Sub ResetItemTextHoverColor()
        _ItemTextHoverColor = SystemColors.ControlText
        If Me.IsHandleCreated Then Me.Invalidate()
    End Sub

    Private Function ShouldSerializeItemTextNormalColor() As Boolean
        Return _ItemTextNormalColor <> SystemColors.ControlText
    End Function

    Private Sub ResetItemTextNormalColor()
        _ItemTextNormalColor = SystemColors.ControlText
        If Me.IsHandleCreated Then Me.Invalidate()
    End Sub

    Private Function ShouldSerializeItemTextDownColor() As Boolean
        Return _ItemTextDownColor <> SystemColors.ControlText
    End Function

    Private Sub ResetItemTextDownColor()
        _ItemTextDownColor = SystemColors.ControlText
        If Me.IsHandleCreated Then Me.Invalidate()
    End Sub

    Private Sub ResetItemTextDownFont()
        _ItemTextDownFont = New Font("Tahoma", 9.0!, FontStyle.Underline)
        If Me.IsHandleCreated Then Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Builds a temporary default font and compares with Font.Equals, which compares family, size,
    ''' style and unit rather than the reference. The temporary font is disposed before returning.
    ''' </summary>
    Private Function ShouldSerializeItemTextDownFont() As Boolean
        Dim TestFont As New Font("Tahoma", 9.0!, FontStyle.Underline)
        Dim Result As Boolean = Not _ItemTextDownFont.Equals(TestFont)
        TestFont.Dispose()
        Return Result
    End Function

    Private Sub ResetItemTextSelectedFont()
        _ItemTextSelectedFont = New Font("Tahoma", 9.0!, FontStyle.Bold)
        If Me.IsHandleCreated Then Me.Invalidate()
    End Sub

    Private Function ShouldSerializeItemTextSelectedFont() As Boolean
        Dim TestFont As New Font("Tahoma", 9.0!, FontStyle.Bold)
        Dim Result As Boolean = Not _ItemTextSelectedFont.Equals(TestFont)
        TestFont.Dispose()
        Return Result
    End Function

    Private Sub ResetItemTextHoverFont()
        _ItemTextHoverFont = New Font("Tahoma", 9.0!, FontStyle.Underline)
        If Me.IsHandleCreated Then Me.Invalidate()
    End Sub

    Private Function ShouldSerializeItemTextHoverFont() As Boolean
        Dim TestFont As New Font("Tahoma", 9.0!, FontStyle.Underline)
        Dim Result As Boolean = Not _ItemTextHoverFont.Equals(TestFont)
        TestFont.Dispose()
        Return Result
    End Function

    Private Sub ResetItemTextNormalFont()
        _ItemTextNormalFont = New Font("Tahoma", 9.0!, FontStyle.Regular)
        If Me.IsHandleCreated Then Me.Invalidate()
    End Sub

    Private Function ShouldSerializeItemTextNormalFont() As Boolean
        Dim TestFont As New Font("Tahoma", 9.0!, FontStyle.Regular)
        Dim Result As Boolean = Not _ItemTextNormalFont.Equals(TestFont)
        TestFont.Dispose()
        Return Result
    End Function

    ''' <summary>
    ''' The designer value is compared here, not the theme-resolved one, so a theme never affects
    ''' what gets serialized.
    ''' </summary>
    Private Function ShouldSerializeItemRenderStyle() As Boolean
        Return _ItemRenderStyle <> LinkMenuItemRenderStyle.Classic
    End Function

    Private Sub ResetItemRenderStyle()
        _ItemRenderStyle = LinkMenuItemRenderStyle.Classic
        If Me.IsHandleCreated Then Me.Invalidate()
    End Sub

    Private Function ShouldSerializeBorderColor() As Boolean
        Return _BorderColor <> SystemColors.ControlText
    End Function

    Private Sub ResetBorderColor()
        _BorderColor = SystemColors.ControlText
        If Me.IsHandleCreated Then Me.Invalidate()
    End Sub

    Private Function ShouldSerializeGradientEnd() As Boolean
        Return _GradientEnd <> SystemColors.ControlLight
    End Function

    Private Sub ResetGradientEnd()
        _GradientEnd = SystemColors.ControlLight
        If Me.IsHandleCreated Then Me.Invalidate()
    End Sub

    Private Function ShouldSerializeItemBackHoverEnd() As Boolean
        Return _ItemBackHoverEnd <> SystemColors.Highlight
    End Function

    Private Sub ResetItemBackHoverEnd()
        _ItemBackHoverEnd = SystemColors.Highlight
        If Me.IsHandleCreated Then Me.Invalidate()
    End Sub

    Private Function ShouldSerializeItemTextDisabledColor() As Boolean
        Return _ItemTextDisabledColor <> SystemColors.ControlDark
    End Function

    Private Sub ResetItemTextDisabledColor()
        _ItemTextDisabledColor = SystemColors.ControlDark
        If Me.IsHandleCreated Then Me.Invalidate()
    End Sub

    Private Function ShouldSerializeItemBackHoverBegin() As Boolean
        Return _ItemBackHoverBegin <> SystemColors.GradientInactiveCaption
    End Function

    Private Sub ResetItemBackHoverBegin()
        _ItemBackHoverBegin = SystemColors.GradientInactiveCaption
        If Me.IsHandleCreated Then Me.Invalidate()
    End Sub

    Private Function ShouldSerializeItemBackSpecialEffect() As Boolean
        Return _ItemBackSpecialEffect <> ApplicationThemeEffects.Gloss
    End Function

    Private Sub ResetItemBackSpecialEffect()
        _ItemBackSpecialEffect = ApplicationThemeEffects.Gloss
        If Me.IsHandleCreated Then Me.Invalidate()
    End Sub

    Private Function ShouldSerializeItemBackDownDirection() As Boolean
        Return _ItemBackDownDirection <> LinearGradientMode.Vertical
    End Function

    Private Sub ResetItemBackDownDirection()
        _ItemBackDownDirection = LinearGradientMode.Vertical
        If Me.IsHandleCreated Then Me.Invalidate()
    End Sub

    Private Function ShouldSerializeItemBackHoverDirection() As Boolean
        Return _ItemBackHoverDirection <> LinearGradientMode.Vertical
    End Function

    Private Sub ResetItemBackHoverDirection()
        _ItemBackHoverDirection = LinearGradientMode.Vertical
        If Me.IsHandleCreated Then Me.Invalidate()
    End Sub

    Private Function ShouldSerializeItemBackNormalDirection() As Boolean
        Return _ItemBackNormalDirection <> LinearGradientMode.Vertical
    End Function

    Private Sub ResetItemBackNormalDirection()
        _ItemBackNormalDirection = LinearGradientMode.Vertical
        If Me.IsHandleCreated Then Me.Invalidate()
    End Sub

    Private Function ShouldSerializeItemBackNormalBegin() As Boolean
        Return _ItemBackNormalBegin <> SystemColors.InactiveCaption
    End Function

    Private Sub ResetItemBackNormalBegin()
        _ItemBackNormalBegin = SystemColors.InactiveCaption
        If Me.IsHandleCreated Then Me.Invalidate()
    End Sub

    Private Function ShouldSerializeItemBackNormalEnd() As Boolean
        Return _ItemBackNormalEnd <> SystemColors.InactiveCaptionText
    End Function

    Private Sub ResetItemBackNormalEnd()
        _ItemBackNormalEnd = SystemColors.InactiveCaptionText
        If Me.IsHandleCreated Then Me.Invalidate()
    End Sub

    Private Function ShouldSerializeItemBackSelectedDirection() As Boolean
        Return _ItemBackSelectedDirection <> LinearGradientMode.Vertical
    End Function

    Private Sub ResetItemBackSelectedDirection()
        _ItemBackSelectedDirection = LinearGradientMode.Vertical
        If Me.IsHandleCreated Then Me.Invalidate()
    End Sub

    Private Function ShouldSerializeItemBackSelectedBegin() As Boolean
        Return _ItemBackSelectedBegin <> SystemColors.Highlight
    End Function

    Private Sub ResetItemBackSelectedBegin()
        _ItemBackSelectedBegin = SystemColors.Highlight
        If Me.IsHandleCreated Then Me.Invalidate()
    End Sub

    Private Function ShouldSerializeItemBackSelectedEnd() As Boolean
        Return _ItemBackSelectedEnd <> SystemColors.GradientInactiveCaption
    End Function

    Private Sub ResetItemBackSelectedEnd()
        _ItemBackSelectedEnd = SystemColors.GradientInactiveCaption
        If Me.IsHandleCreated Then Me.Invalidate()
    End Sub

    Private Function ShouldSerializeItemBackDownEnd() As Boolean
        Return _ItemBackDownEnd <> SystemColors.GradientInactiveCaption
    End Function

    Private Sub ResetItemBackDownEnd()
        _ItemBackDownEnd = SystemColors.GradientInactiveCaption
        If Me.IsHandleCreated Then Me.Invalidate()
    End Sub

    Private Function ShouldSerializeItemBackDownBegin() As Boolean
        Return _ItemBackDownBegin <> SystemColors.Highlight
    End Function

    Private Sub ResetItemBackDownBegin()
        _ItemBackDownBegin = SystemColors.Highlight
        If Me.IsHandleCreated Then Me.Invalidate()
    End Sub

    Private Function ShouldSerializeGradientBegin() As Boolean
        Return _GradientBegin <> SystemColors.ActiveCaptionText
    End Function

    Private Sub ResetGradientBegin()
        _GradientBegin = SystemColors.ActiveCaptionText
        If Me.IsHandleCreated Then Me.Invalidate()
    End Sub

    Private Function ShouldSerializeGradientDirection() As Boolean
        Return _GradientDirection <> LinearGradientMode.Horizontal
    End Function

    Private Sub ResetGradientDirection()
        _GradientDirection = LinearGradientMode.Horizontal
        If Me.IsHandleCreated Then Me.Invalidate()
    End Sub

    Private Function ShouldSerializeBackgroundStyle() As Boolean
        Return _BackgroundStyle <> BackgroundStyles.Gradient
    End Function

    Private Sub ResetBackgroundStyle()
        _BackgroundStyle = BackgroundStyles.Gradient
        If Me.IsHandleCreated Then Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Full is the default, so only a reduced level of theme support is written to designer code.
    ''' </summary>
    Private Function ShouldSerializeThemeSupport() As Boolean
        Return _ThemeSupport <> ApplicationThemeSupport.Full
    End Function

    Private Sub ResetThemeSupport()
        _ThemeSupport = ApplicationThemeSupport.Full
        If Me.IsHandleCreated Then Me.Invalidate()
    End Sub

#End Region

    ''' <summary>
    ''' Checks the pointer against every visible link among the root items and their direct
    ''' sub-links. Sub-links are included whether or not their parent is expanded, using the Bounds
    ''' each item received when it was last drawn. Over an enabled, unselected link the cursor
    ''' becomes a hand. Over a Selected or Disabled link the cursor is left as it is. Over no link,
    ''' with no button held, the cursor reverts to an arrow and all transient states are cleared.
    ''' </summary>
    Private Sub AdjustMouseCursor(ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Set the background back behind the buffered area
        Dim ExecuteMouseLeave As Boolean = True
        Dim Items As New List(Of ThemedLinkMenuItem)
        ' The list is flattened to two levels only: root items plus their immediate SubLinks.
        Items.AddRange(_ItemCollection.ToArray)
        ' Make sure to add each sub link for evaluation as well
        For Each ItemParent As ThemedLinkMenuItem In _ItemCollection
            If ItemParent.SubLinks.Count > 0 Then
                Items.AddRange(ItemParent.SubLinks.ToArray)
            End If
        Next
        For Each Item As ThemedLinkMenuItem In Items
            If Item.ItemType = LinkMenuItemType.LinkItem Then
                If Item.Visible Then
                    If Item.Bounds.Contains(e.X, e.Y) Then
                        ExecuteMouseLeave = False
                        ' Being over any link, even a Selected or Disabled one, suppresses the
                        ' reset below. The cursor simply keeps whatever it was.
                        If Item.State = LinkMenuItemState.Selected Or Item.State = LinkMenuItemState.Disabled Then Exit For
                        If Me.Cursor <> Cursors.Hand Then
                            Me.Cursor = Cursors.Hand
                            Exit For
                        Else
                            Exit For
                        End If
                    End If
                End If
            End If
        Next
        ' Both conditions are required, so moving across empty space during a press does not
        ' cancel the pressed item's Down state.
        If ExecuteMouseLeave = True And Me._MouseDown = False Then
            Me.Cursor = Cursors.Arrow
            ResetAllStates(_ItemCollection, LinkMenuItemState.Normal)
            ' The whole control is invalidated on each such move, because a hover highlight may
            ' have just been removed from any item.
            Me.Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' Scans one collection level. The first visible link under the pointer gets Hover, after
    ''' clearing transient states across the whole tree, and the control repaints. For selected
    ''' items not under the pointer, the method recurses into their sub-links. For example, with
    ''' root A selected and the pointer over its sub-link B, A misses, the method recurses into A's
    ''' sub-links, and B becomes Hover.
    ''' </summary>
    Private Sub HandleMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal Items As ThemedLinkMenuItemCollection)
        AdjustMouseCursor(e)

        ' If the mouse it down, don't buffer the menu for performance reasons
        If Me._MouseDown = True Then Exit Sub

        Dim Item As ThemedLinkMenuItem

        ' Set the background back behind the buffered area
        For Each Item In Items
            If Item.ItemType = LinkMenuItemType.LinkItem Then
                If Item.Visible Then
                    If Item.Bounds.Contains(e.X, e.Y) Then
                        ' The item already shows the right state for the pointer, so scanning
                        ' stops without a repaint. Selected and Disabled items never take Hover.
                        If Item.State = LinkMenuItemState.Hover Or Item.State = LinkMenuItemState.Disabled Or Item.State = LinkMenuItemState.Selected Then Exit For
                        ' The reset starts from the root collection rather than the current level,
                        ' so hovering a sub-link also clears a hover left on any root item.
                        ResetAllStates(_ItemCollection, LinkMenuItemState.Normal)
                        Item.State = LinkMenuItemState.Hover
                        Me.Invalidate()
                        ' Exit Sub ends only this level. A recursive caller's loop continues, but
                        ' the following items are not under the pointer, so they change nothing.
                        Exit Sub
                    Else
                        ' If this item is visible and is active, check the the sub items to see if a hover event needs to be handled
                        If Item.SubLinks.Count > 0 Then
                            If Item.State = LinkMenuItemState.Selected Then
                                ' Only selected parents are descended into, because only their
                                ' sub-links are drawn and so only they have current Bounds.
                                HandleMouseMove(e, Item.SubLinks)
                            End If
                        End If
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Finds the visible link under the pointer at this level and, if it is Normal or Hover, makes
    ''' it Down, resets its siblings and sets _MouseDown. A Selected item goes Down only when
    ''' re-clicks are allowed. Down and Disabled items end the search. Selected parents not under
    ''' the pointer are searched recursively, and the search stops as soon as a deeper level has
    ''' started a press.
    ''' </summary>
    Private Sub HandleMouseDown(ByVal e As MouseEventArgs, ByVal Items As ThemedLinkMenuItemCollection)
        AdjustMouseCursor(e)

        Dim Item As ThemedLinkMenuItem

        For Each Item In Items
            If Item.ItemType = LinkMenuItemType.LinkItem Then
                If Item.Visible Then
                    If Item.Bounds.Contains(e.X, e.Y) Then
                        If Item.State <> LinkMenuItemState.Down Then
                            If Item.State <> LinkMenuItemState.Disabled Then
                                If Item.State <> LinkMenuItemState.Selected Then
                                    ' Unlike the hover path, this reset covers only the current
                                    ' level and its descendants, so pressing a sub-link leaves
                                    ' root items untouched.
                                    ResetAllStates(Items, LinkMenuItemState.Normal)
                                    Item.State = LinkMenuItemState.Down
                                    _MouseDown = True
                                    Me.Invalidate()
                                    Exit Sub
                                Else
                                    ' A re-click marks the selected item Down without resetting
                                    ' siblings. The following mouse up then runs it through the
                                    ' full click sequence again.
                                    If _AllowReclickOnSelectedItems = True Then
                                        Item.State = LinkMenuItemState.Down
                                        _MouseDown = True
                                        Me.Invalidate()
                                        Exit Sub
                                    Else
                                        Exit For
                                    End If
                                End If
                            Else
                                Exit For
                            End If
                        Else
                            Exit For
                        End If
                    Else
                        ' If this item is visible and is active, check the the sub items to see if a down event needs to be handled
                        If Item.SubLinks.Count > 0 Then
                            If Item.State = LinkMenuItemState.Selected Then
                                HandleMouseDown(e, Item.SubLinks)
                                ' _MouseDown being set is the only signal that the recursive call
                                ' pressed something, so the outer loop stops instead of testing
                                ' the remaining items.
                                If _MouseDown = True Then Exit Sub
                            End If
                        End If
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Completes a click only when the pointer is released inside the item that is currently Down,
    ''' so pressing one item and releasing elsewhere clicks nothing. Returns True when a click was
    ''' completed at this level or below. Callers use that result to keep the new state instead of
    ''' resetting it. Each level, including each recursive call, clears _MouseDown and repaints.
    ''' </summary>
    Private Function HandleMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal Items As ThemedLinkMenuItemCollection) As Boolean
        Dim HandledMouseDown As Boolean = False

        AdjustMouseCursor(e)

        For Each Item As ThemedLinkMenuItem In Items
            If Item.ItemType = LinkMenuItemType.LinkItem Then
                If Item.Visible Then
                    ' Both tests are needed: Bounds alone would fire a click on release over an
                    ' item that was never pressed.
                    If Item.Bounds.Contains(e.X, e.Y) AndAlso Item.State = LinkMenuItemState.Down Then
                        Dim ClickingEvent As New ThemedLinkMenuClickingEventArgs(Item)
                        OnItemClicking(ClickingEvent)
                        ' A cancelled click leaves HandledMouseDown False, so the reset below
                        ' returns the Down item to Normal and no activation or ItemClicked
                        ' follows.
                        If ClickingEvent.Cancel Then Exit For
                        ' Activation runs between ItemClicking and ItemClicked, so
                        ' ActiveItemChanging and ActiveItemChanged are raised nested inside the
                        ' click pair. The value SetActiveItem returns is ignored, so ItemClicked
                        ' fires even when ActiveItemChanging was cancelled.
                        SetActiveItem(Item)
                        HandledMouseDown = True
                        OnItemClicked(Me, New ThemedLinkMenuClickEventArgs(Item))
                        Exit For
                    Else
                        ' If this item is visible and is active, check the the sub items to see if a mouse up event needs to be handled
                        If Item.SubLinks.Count > 0 Then
                            If Item.State = LinkMenuItemState.Selected Then
                                ' Example: root A is Selected, sub-link B is Down, and the release
                                ' is over B. A misses, so the method recurses. B is clicked, and
                                ' SetActiveItem leaves B Normal because it is a sub item, while A
                                ' stays Selected. The inner call returns True, so this level skips
                                ' its reset and A stays expanded.
                                HandledMouseDown = HandleMouseUp(e, Item.SubLinks)
                                If HandledMouseDown = True Then Exit For
                            End If
                        End If
                    End If
                End If
            End If
        Next
        _MouseDown = False
        ' Without a completed click, every transient state at this level returns to Normal. That
        ' includes a selected item that was put Down for a re-click, because Down is not one of
        ' the states ResetAllStates skips.
        If HandledMouseDown = False Then ResetAllStates(Items, LinkMenuItemState.Normal)
        Me.Invalidate()
        Return HandledMouseDown
    End Function

    ''' <summary>
    ''' Initiates the updating of the control.  This prevents rendering until EndUpdate is called.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub BeginUpdate()
        ' Takes no count, so nested BeginUpdate calls are ended by a single EndUpdate.
        Me._IsUpdating = True
    End Sub

    ''' <summary>
    ''' Resumes the updating of the control.  It will allow the standard rendering to continue after
    ''' this has been called.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub EndUpdate()
        ' Repaints once so that all property and item changes made during the update appear
        ' together.
        Me._IsUpdating = False
        If Me.IsHandleCreated Then Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Resets every theme-able _Draw field to the designer value before the theme is applied, so
    ''' switching back to the default theme, or to ThemeSupport None, restores the designer look at
    ''' the next paint. Fonts, item heights, margins and padding have no _Draw copies and are always
    ''' read directly.
    ''' </summary>
    Private Sub SetDrawingProperties()
        _DrawBackgroundStyle = _BackgroundStyle
        _DrawGradientBegin = _GradientBegin
        _DrawGradientEnd = _GradientEnd
        _DrawGradientDirection = _GradientDirection
        _DrawBorderColor = _BorderColor
        _DrawItemRenderStyle = _ItemRenderStyle
        _DrawItemTextNormalColor = _ItemTextNormalColor
        _DrawItemTextHoverColor = _ItemTextHoverColor
        _DrawItemTextDownColor = _ItemTextDownColor
        _DrawItemTextSelectedColor = _ItemTextSelectedColor
        _DrawSeparatorHeight = _SeparatorHeight
        _DrawSeparatorGradientBegin = _SeparatorGradientBegin
        _DrawSeparatorGradientEnd = _SeparatorGradientEnd
        _DrawSeparatorGradientDirection = _SeparatorGradientDirection
        _DrawItemBackHoverBegin = _ItemBackHoverBegin
        _DrawItemBackHoverEnd = _ItemBackHoverEnd
        _DrawItemBackHoverDirection = _ItemBackHoverDirection
        _DrawItemBackDownBegin = _ItemBackDownBegin
        _DrawItemBackDownEnd = _ItemBackDownEnd
        _DrawItemBackDownDirection = _ItemBackDownDirection
        _DrawItemBackSelectedBegin = _ItemBackSelectedBegin
        _DrawItemBackSelectedEnd = _ItemBackSelectedEnd
        _DrawItemBackSelectedDirection = _ItemBackSelectedDirection
        _DrawItemBackSpecialEffect = _ItemBackSpecialEffect
        _DrawItemTextDisabledColor = _ItemTextDisabledColor
        _DrawRenderSubItemsWithBackground = _RenderSubItemsWithBackground
        _DrawItemBorderColor = _ItemBorderColor
        _DrawItemBorder = _ItemBorder
        _DrawSubItemBackgroundArea = _SubItemBackgroundArea
        _DrawSubItemBackgroundGradientBegin = _SubItemBackgroundGradientBegin
        _DrawSubItemBackgroundGradientEnd = _SubItemBackgroundGradientEnd
        _DrawSubItemBackgroundDirection = _SubItemBackgroundDirection
        _DrawSubItemBackgroundBorderColor = _SubItemBackgroundBorderColor
        _DrawItemBackNormalBackground = _ItemBackNormalBackground
        _DrawItemBackNormalBegin = _ItemBackNormalBegin
        _DrawItemBackNormalEnd = _ItemBackNormalEnd
        _DrawItemBackNormalDirection = _ItemBackNormalDirection
    End Sub

    ''' <summary>
    ''' Sets the theme specific properties for drawing.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetThemeProperties()
        ' Set the drawing properties to the default,
        ' then override with the theme properties
        SetDrawingProperties()

        ' Only override if theme support is active and the theme
        ' is not the default one
        If _ThemeSupport <> ApplicationThemeSupport.None AndAlso ApplicationTheme.Theme <> ApplicationThemeName.[Default] Then

            ' Set the drawing properties to the theme properties
            Dim ApplicationThemeProperties As ApplicationThemeProperties = ApplicationTheme.ThemeProperties
            ' These color overrides apply at every support level other than None, and only when
            ' the active theme is not the default one.
            _DrawGradientBegin = ApplicationThemeProperties.ThemedLinkMenuGradientBegin
            _DrawGradientEnd = ApplicationThemeProperties.ThemedLinkMenuGradientEnd
            _DrawBorderColor = ApplicationThemeProperties.ThemedLinkMenuBorderColor
            _DrawItemTextNormalColor = ApplicationThemeProperties.ThemedLinkMenuItemTextNormalColor
            _DrawItemTextHoverColor = ApplicationThemeProperties.ThemedLinkMenuItemTextHoverColor
            _DrawItemTextDownColor = ApplicationThemeProperties.ThemedLinkMenuItemTextDownColor
            _DrawItemTextSelectedColor = ApplicationThemeProperties.ThemedLinkMenuItemTextSelectedColor
            _DrawSeparatorGradientBegin = ApplicationThemeProperties.ThemedLinkMenuSeparatorGradientBegin
            _DrawSeparatorGradientEnd = ApplicationThemeProperties.ThemedLinkMenuSeparatorGradientEnd
            _DrawItemBackHoverBegin = ApplicationThemeProperties.ThemedLinkMenuItemBackHoverBegin
            _DrawItemBackHoverEnd = ApplicationThemeProperties.ThemedLinkMenuItemBackHoverEnd
            _DrawItemBackDownBegin = ApplicationThemeProperties.ThemedLinkMenuItemBackDownBegin
            _DrawItemBackDownEnd = ApplicationThemeProperties.ThemedLinkMenuItemBackDownEnd
            _DrawItemBackSelectedBegin = ApplicationThemeProperties.ThemedLinkMenuItemBackSelectedBegin
            _DrawItemBackSelectedEnd = ApplicationThemeProperties.ThemedLinkMenuItemBackSelectedEnd
            _DrawItemTextDisabledColor = ApplicationThemeProperties.ThemedLinkMenuItemTextDisabledColor
            _DrawItemBorderColor = ApplicationThemeProperties.ThemedLinkMenuItemBorderColor
            _DrawSubItemBackgroundGradientBegin = ApplicationThemeProperties.ThemedLinkMenuSubItemBackgroundGradientBegin
            _DrawSubItemBackgroundGradientEnd = ApplicationThemeProperties.ThemedLinkMenuSubItemBackgroundGradientEnd
            _DrawSubItemBackgroundBorderColor = ApplicationThemeProperties.ThemedLinkMenuSubItemBackgroundBorderColor
            _DrawItemBackNormalBegin = ApplicationThemeProperties.ThemedLinkMenuItemBackNormalBegin
            _DrawItemBackNormalEnd = ApplicationThemeProperties.ThemedLinkMenuItemBackNormalEnd

            ' Only set these values when the theme support is full
            If _ThemeSupport = ApplicationThemeSupport.Full Then
                ' Only Full support lets the theme also change directions, render style, separator
                ' height, effect and the sub-item and border switches. A reduced level keeps the
                ' designer values for these.
                _DrawItemBackNormalDirection = ApplicationThemeProperties.ThemedLinkMenuItemBackNormalDirection
                _DrawSubItemBackgroundArea = ApplicationThemeProperties.ThemedLinkMenuSubItemBackgroundArea
                _DrawSubItemBackgroundDirection = ApplicationThemeProperties.ThemedLinkMenuSubItemBackgroundDirection
                _DrawGradientDirection = ApplicationThemeProperties.ThemedLinkMenuGradientDirection
                _DrawItemRenderStyle = ApplicationThemeProperties.ThemedLinkMenuItemRenderStyle
                _DrawSeparatorHeight = ApplicationThemeProperties.ThemedLinkMenuSeparatorHeight
                _DrawSeparatorGradientDirection = ApplicationThemeProperties.ThemedLinkMenuSeparatorGradientDirection
                _DrawItemBackHoverDirection = ApplicationThemeProperties.ThemedLinkMenuItemBackHoverDirection
                _DrawItemBackDownDirection = ApplicationThemeProperties.ThemedLinkMenuItemBackDownDirection
                _DrawItemBackSelectedDirection = ApplicationThemeProperties.ThemedLinkMenuItemBackSelectedDirection
                _DrawItemBackSpecialEffect = ApplicationThemeProperties.ThemedLinkMenuItemBackSpecialEffect
                _DrawRenderSubItemsWithBackground = ApplicationThemeProperties.ThemedLinkMenuRenderSubItemsWithBackground
                _DrawItemBorder = ApplicationThemeProperties.ThemedLinkMenuItemBorder
            End If
            ' Clears only the local variable; the theme properties object itself is left as it is.
            ApplicationThemeProperties = Nothing
        End If

    End Sub

#Region "DrawObj Methods"

    ''' <summary>
    ''' Starts layout at the top for every paint, so item positions are recalculated from scratch.
    ''' Mouse hit-testing depends on the Bounds this pass writes, so before the first paint no item
    ''' can be hovered or clicked.
    ''' </summary>
    Private Sub DrawItems(ByVal DrawObj As Graphics)
        ' Draw all links
        _ItemTop = PIXEL_BUFFER
        ' Root items are drawn with AreSubItems False. DrawStandardLinks recurses with True for
        ' the sub-links of selected items.
        DrawStandardLinks(DrawObj, _ItemCollection, False)
    End Sub

    ''' <summary>
    ''' Draws one link row at the current _ItemTop and stores its rectangle in Item.Bounds, which is
    ''' the hit-test area for the mouse handlers. It picks font and brush from the state, takes
    ''' height from the root or sub settings (grown for tall images), positions the text, and raises
    ''' OwnerDrawItemBackground. Then it draws the Office2007 background unless the handler took
    ''' over, followed by text, right glyph and image. It does not advance _ItemTop;
    ''' DrawStandardLinks does that from Bounds.Height.
    ''' </summary>
    Private Sub DrawLinkItem(ByVal DrawObj As Graphics, ByVal Item As ThemedLinkMenuItem, ByVal IsSubItem As Boolean)
        ' Set member object, create other variables, etc.
        Dim sizeContent As SizeF
        Dim startingPoint As Point
        Dim RenderFont As Font
        Dim RenderBrush As SolidBrush
        Dim ItemHeight As Integer
        Dim ImageDrawingArea As Rectangle
        Dim marginX As Integer
        Dim DefaultFont As Font
        Dim DefaultFontStyle As FontStyle
        Dim DrawImageScalingSize As Size
        ' The arguments are created before Bounds are set. The item is a reference type, as the Is
        ' comparisons elsewhere require, so the handler still sees the Bounds computed below.
        Dim OwnerDrawEventArgs As New ThemedLinkMenuOwnerDrawEventArgs(Item, DrawObj)

        ' Setup margin
        If Not IsSubItem Then
            marginX = 0
        Else
            marginX = _SubItemMarginX
        End If

        ' IsSubItem is recorded only when the item is drawn. SetActiveItem and DrawStandardLinks
        ' read it later, so an item's level is known only after it has been painted.
        Item.IsSubItem = IsSubItem

        ' Set the RenderFont and RenderBrush based on the state of the item
        Select Case Item.State
            Case LinkMenuItemState.Disabled
                RenderFont = _ItemTextNormalFont
                RenderBrush = New SolidBrush(_DrawItemTextDisabledColor)
            Case LinkMenuItemState.Normal
                RenderFont = _ItemTextNormalFont
                RenderBrush = New SolidBrush(_DrawItemTextNormalColor)
            Case LinkMenuItemState.Down
                RenderFont = _ItemTextDownFont
                RenderBrush = New SolidBrush(_DrawItemTextDownColor)
            Case LinkMenuItemState.Hover
                RenderFont = _ItemTextHoverFont
                RenderBrush = New SolidBrush(_DrawItemTextHoverColor)
            Case LinkMenuItemState.Selected
                RenderFont = _ItemTextSelectedFont
                RenderBrush = New SolidBrush(_DrawItemTextSelectedColor)
            Case Else
                RenderFont = _ItemTextNormalFont
                RenderBrush = New SolidBrush(_DrawItemTextNormalColor)
        End Select

        ' Draw text
        If Item.IsSubItem Then
            ' Sub-items use a new font one point smaller with the same style flags copied one by
            ' one. For example, a 9 pt underlined hover font becomes 8 pt underlined. A source
            ' font of 1 pt or less gives a non-positive size, which the Font constructor rejects,
            ' ending the paint in OnStrataPaint's Catch.
            ItemHeight = _SubItemHeight
            DefaultFontStyle = Nothing
            DefaultFontStyle = FontStyle.Regular
            If RenderFont.Bold Then DefaultFontStyle = DefaultFontStyle Or FontStyle.Bold
            If RenderFont.Italic Then DefaultFontStyle = DefaultFontStyle Or FontStyle.Italic
            If RenderFont.Strikeout Then DefaultFontStyle = DefaultFontStyle Or FontStyle.Strikeout
            If RenderFont.Underline Then DefaultFontStyle = DefaultFontStyle Or FontStyle.Underline
            DefaultFont = New Font(RenderFont.FontFamily, RenderFont.SizeInPoints - 1, DefaultFontStyle, GraphicsUnit.Point)
        Else
            ItemHeight = _ItemHeight
            ' Root items draw with a clone, so the Dispose at the end of this method never
            ' releases the shared property font.
            DefaultFont = CType(RenderFont.Clone, Font)
        End If

        ' Set scaling size
        If Item.IsSubItem Then
            DrawImageScalingSize = _SubItemImageScalingSize
        Else
            DrawImageScalingSize = _ImageScalingSize
        End If
        If Not Item.ItemImage Is Nothing Then
            ' The row grows only when the image is at least as tall as the row. For example, a
            ' sub-height of 20 with 24x24 images gives a 28-pixel row, and a sub-height of 16 with
            ' 16x16 images gives 20.
            If DrawImageScalingSize.Height >= ItemHeight Then ItemHeight = DrawImageScalingSize.Height + 4
        End If

        ' For a control 200 wide with zero padding: a root item gets (2, top, 195, 25), a sub-link
        ' without the background area gets (17, top, 180, 20), and a sub-link with the area gets
        ' (17, top, 176, 20). ItemPadding is skipped in the area case, and elsewhere it shrinks
        ' the rectangle on all four sides.
        If Item.IsSubItem AndAlso _DrawSubItemBackgroundArea Then
            ' Set item's bounds - smaller to allow for background
            Item.Bounds = New Rectangle(marginX + PIXEL_BUFFER, _ItemTop, Me.Width - marginX - 9, ItemHeight)
        Else
            ' Set item's bounds
            Item.Bounds = New Rectangle(marginX + PIXEL_BUFFER + _ItemPadding.Left, _ItemTop + _ItemPadding.Top, Me.Width - marginX - 5 - _ItemPadding.Horizontal, ItemHeight - _ItemPadding.Vertical)
        End If

        ' Draw the item text
        sizeContent = DrawObj.MeasureString(Item.Title, DefaultFont)
        ' Text is centered vertically by rounding up half the spare height. A 25-pixel row with
        ' 14.5-pixel text gives ceil(5.25) = 6, so Y = Top + 6. Left alignment starts 2 pixels in,
        ' or past the image plus 8. Right alignment ends 2 pixels before Right minus the sub-item
        ' margin: width 195 from X 2 with text 50.3 wide gives X = 197 - 53 = 144.
        Select Case _ItemTextAlignment
            Case LinkMenuTextAlignment.Left
                If Item.ItemImage Is Nothing Then
                    startingPoint = New Point(2 + Item.Bounds.Left, CInt(Math.Ceiling((Item.Bounds.Height - sizeContent.Height) / 2)) + Item.Bounds.Top)
                Else
                    startingPoint = New Point(4 + DrawImageScalingSize.Width + 4 + Item.Bounds.Left, CInt(Math.Ceiling((Item.Bounds.Height - sizeContent.Height) / 2)) + Item.Bounds.Top)
                End If
                ' Adjust for padding
                startingPoint.X = startingPoint.X + _ItemTextPaddingX
            Case LinkMenuTextAlignment.Right
                If Item.ItemImage Is Nothing Then
                    startingPoint = New Point(CInt(Item.Bounds.Right - (Math.Ceiling(sizeContent.Width) + 2)) - marginX, CInt(Math.Ceiling((Item.Bounds.Height - sizeContent.Height) / 2)) + Item.Bounds.Top)
                Else
                    startingPoint = New Point(CInt(Item.Bounds.Right - (Math.Ceiling(sizeContent.Width) + 2)) - marginX - (4 + DrawImageScalingSize.Width + 4), CInt(Math.Ceiling((Item.Bounds.Height - sizeContent.Height) / 2)) + Item.Bounds.Top)
                End If
                ' Adjust for padding
                startingPoint.X = startingPoint.X - _ItemTextPaddingX
        End Select

        ' Adjust for padding
        startingPoint.Y += _ItemTextPaddingY

        ' Raise owner draw event
        OnOwnerDrawItemBackground(OwnerDrawEventArgs)

        ' Draw the item background when using the Office 2007 style
        If _DrawItemRenderStyle = LinkMenuItemRenderStyle.Office2007 AndAlso OwnerDrawEventArgs.Handled = False Then DrawLinkItemBackGround(DrawObj, Item)

        ' Draw the text item
        DrawObj.DrawString(Item.Title, DefaultFont, RenderBrush, startingPoint.X, startingPoint.Y)

        ' Draw the glyph
        If Item.RightGlyph <> ThemedLinkMenuGlyph.None Then DrawRightGlyph(DrawObj, Item, RenderBrush)

        ' Draw the Item image
        If Not Item.ItemImage Is Nothing Then
            ' Images sit 4 pixels in from the aligned edge and are centered vertically in the same
            ' way as the text. With left alignment the text starts 4 pixels after the image.
            Select Case _ItemTextAlignment
                Case LinkMenuTextAlignment.Left
                    ImageDrawingArea = New Rectangle(4 + Item.Bounds.Left, Item.Bounds.Top + CType(Math.Ceiling((Item.Bounds.Height - DrawImageScalingSize.Height) / 2), Integer), DrawImageScalingSize.Width, DrawImageScalingSize.Height)
                Case LinkMenuTextAlignment.Right
                    ImageDrawingArea = New Rectangle(Item.Bounds.Right - 4 - DrawImageScalingSize.Width, Item.Bounds.Top + CType(Math.Ceiling((Item.Bounds.Height - DrawImageScalingSize.Height) / 2), Integer), DrawImageScalingSize.Width, DrawImageScalingSize.Height)
            End Select
            ' The source rectangle is the whole image, so any image is scaled to fit the scaling
            ' size. It is drawn after the text and can cover it if the two overlap.
            DrawObj.DrawImage(Item.ItemImage, ImageDrawingArea, 0, 0, Item.ItemImage.Width, Item.ItemImage.Height, GraphicsUnit.Pixel)
        End If

        ' Dispose objects
        RenderBrush.Dispose()
        ' This releases only the clone or the reduced copy made above, never the state font held
        ' by the control.
        DefaultFont.Dispose()
    End Sub

    ''' <summary>
    ''' Places a glyph box of GlyphSize 6 pixels in from the item's right edge, centered vertically
    ''' with rounding down, and fills it with the text brush so the glyph follows the state's text
    ''' color. With bounds (2, 2, 195, 25) and a 4x8 glyph the box starts at (187, 10), and the
    ''' triangle is (187,10), (191,14), (187,18). Glyph values other than TriangleRight draw
    ''' nothing.
    ''' </summary>
    Private Sub DrawRightGlyph(ByVal DrawObj As Graphics, ByVal Item As ThemedLinkMenuItem, ByVal RenderBrush As SolidBrush)
        Dim GlyphBounds As New Rectangle(Item.Bounds.Left + Item.Bounds.Width - _GlyphSize.Width - 6, CInt(Math.Floor((Item.Bounds.Height - _GlyphSize.Height) / 2)) + Item.Bounds.Top, _GlyphSize.Width, _GlyphSize.Height)
        Select Case Item.RightGlyph
            Case ThemedLinkMenuGlyph.TriangleRight
                ' Draw triangle
                DrawObj.FillPolygon(RenderBrush, New PointF() {New PointF(CSng(GlyphBounds.Left), CSng(GlyphBounds.Top)), New PointF(CSng(GlyphBounds.Right), CSng(GlyphBounds.Top + (GlyphBounds.Height / 2))), New PointF(CSng(GlyphBounds.Left), CSng(GlyphBounds.Bottom))})
        End Select
    End Sub

    ''' <summary>
    ''' Fills the item's rounded outline with the gradient for its state, optionally outlines it,
    ''' then lays the theme's overlay image over it. It runs only for the Office2007 style and only
    ''' when no owner-draw handler set Handled.
    ''' </summary>
    Private Sub DrawLinkItemBackGround(ByVal DrawObj As Graphics, ByVal Item As ThemedLinkMenuItem)

        Dim GradientBrush As LinearGradientBrush = Nothing

        ' Only draw a background for an active item, or for a root item when the normal background is set
        If Not ((Item.State <> LinkMenuItemState.Normal AndAlso Item.State <> LinkMenuItemState.Disabled) OrElse (Item.IsSubItem = False AndAlso _ItemBackNormalBackground)) Then Exit Sub
        ' This switch is the theme-resolved copy, so a Full theme can hide or show sub-link
        ' backgrounds regardless of the designer setting.
        If Item.IsSubItem AndAlso _DrawRenderSubItemsWithBackground = False Then Exit Sub

        Select Case Item.State
            Case LinkMenuItemState.Down
                GradientBrush = New LinearGradientBrush(Item.Bounds, _DrawItemBackDownBegin, _DrawItemBackDownEnd, _DrawItemBackDownDirection)
            Case LinkMenuItemState.Hover
                GradientBrush = New LinearGradientBrush(Item.Bounds, _DrawItemBackHoverBegin, _DrawItemBackHoverEnd, _DrawItemBackHoverDirection)
            Case LinkMenuItemState.Selected
                GradientBrush = New LinearGradientBrush(Item.Bounds, _DrawItemBackSelectedBegin, _DrawItemBackSelectedEnd, _DrawItemBackSelectedDirection)
            Case Else
                GradientBrush = New LinearGradientBrush(Item.Bounds, _DrawItemBackNormalBegin, _DrawItemBackNormalEnd, _DrawItemBackNormalDirection)
        End Select

        ' CreateButton returns a new path each call. The fill path and the border path are
        ' separate objects, and each is disposed by its own Using block.
        Using roundButtonPath As GraphicsPath = CreateButton(Item.Bounds, ButtonArea.Full)
            DrawObj.FillPath(GradientBrush, roundButtonPath)
        End Using
        If _DrawItemBorder Then
            Dim BorderPen As New Pen(_DrawItemBorderColor, 1.0!)
            Using path As GraphicsPath = CreateButton(Item.Bounds, ButtonArea.Full)
                DrawObj.DrawPath(BorderPen, path)
            End Using
            BorderPen.Dispose()
        End If

        Select Case _DrawItemBackSpecialEffect
            Case ApplicationThemeEffects.Gloss
                ' Gloss builds its overlay from the item's actual bounds, while Refraction builds
                ' one at the origin with the same size. Both are drawn from their top-left corner
                ' into the item rectangle, and other effect values add no overlay.
                Using RefractionHighlights As Image = ApplicationTheme.RenderGlassOverlay(Item.Bounds)
                    DrawObj.DrawImage(RefractionHighlights, Item.Bounds, 0, 0, Item.Bounds.Width, Item.Bounds.Height, GraphicsUnit.Pixel)
                End Using
            Case ApplicationThemeEffects.Refraction
                Using RefractionHighlights As Image = ApplicationTheme.RenderRefractedOverlay(New Rectangle(0, 0, Item.Bounds.Width, Item.Bounds.Height))
                    DrawObj.DrawImage(RefractionHighlights, Item.Bounds, 0, 0, Item.Bounds.Width, Item.Bounds.Height, GraphicsUnit.Pixel)
                End Using
        End Select

        GradientBrush.Dispose()
    End Sub

    ''' <summary>
    ''' Fills a full-width bar at the current _ItemTop and stores it as the separator's Bounds. It
    ''' ignores ItemPadding and the sub-item margin, so its X is always 2 and its width is Width -
    ''' 5. The theme-resolved height must be positive, since an empty rectangle is rejected by
    ''' LinearGradientBrush. Smoothing is switched off for the fill and then restored, so the items
    ''' drawn after it keep anti-aliasing.
    ''' </summary>
    Private Sub DrawSeparator(ByVal DrawObj As Graphics, ByVal Item As ThemedLinkMenuItem)
        Dim PreviousSmoothingMode As SmoothingMode = DrawObj.SmoothingMode
        Dim GradientBrush As LinearGradientBrush = Nothing
        DrawObj.SmoothingMode = SmoothingMode.None

        ' Setup menu separator
        Item.Bounds = New Rectangle(PIXEL_BUFFER, _ItemTop, Me.Width - 5, _DrawSeparatorHeight)

        ' Set the gradient brush
        Select Case _ItemTextAlignment
            Case LinkMenuTextAlignment.Left
                ' With Left alignment the gradient runs from begin to end. Right alignment swaps
                ' the colors so the gradient mirrors the text side.
                GradientBrush = New LinearGradientBrush(Item.Bounds, _DrawSeparatorGradientBegin, _DrawSeparatorGradientEnd, _DrawSeparatorGradientDirection)
            Case LinkMenuTextAlignment.Right
                GradientBrush = New LinearGradientBrush(Item.Bounds, _DrawSeparatorGradientEnd, _DrawSeparatorGradientBegin, _DrawSeparatorGradientDirection)
        End Select

        ' Fill separator
        DrawObj.FillRectangle(GradientBrush, Item.Bounds)

        ' Dispose
        GradientBrush.Dispose()
        DrawObj.SmoothingMode = PreviousSmoothingMode
    End Sub

    ''' <summary>
    ''' Walks one collection in order and hands each visible item to DrawLinkItem or DrawSeparator.
    ''' It then advances _ItemTop by the item height plus the gap, and recursively draws the
    ''' sub-links of a selected item right below it. With defaults, three 25-pixel root items get
    ''' tops 2, 31 and 60. Hidden items are skipped and keep whatever Bounds they had before.
    ''' </summary>
    Private Sub DrawStandardLinks(ByVal DrawObj As Graphics, ByVal Items As ThemedLinkMenuItemCollection, ByVal AreSubItems As Boolean)
        Dim Item As ThemedLinkMenuItem
        Dim AnyVisible As Boolean = False

        For Each Item In Items
            ' Parent is assigned on every pass, hidden items included, so items added to the
            ' collection at any time get linked to this control at the next paint.
            Item.Parent = Me
            ' Only draw if visibile
            If Item.Visible Then
                AnyVisible = True
                Select Case Item.ItemType
                    Case LinkMenuItemType.LinkItem
                        DrawLinkItem(DrawObj, Item, AreSubItems)
                    Case LinkMenuItemType.Seperator
                        DrawSeparator(DrawObj, Item)
                End Select
                ' IsSubItem is set only by DrawLinkItem, so for a separator the value it already
                ' carries decides whether the row padding is added.
                If Not Item.IsSubItem Then
                    _ItemTop += Item.Bounds.Height + PIXEL_BUFFER + _ItemRowPaddingY
                Else
                    _ItemTop += Item.Bounds.Height + PIXEL_BUFFER
                End If

                ' Draw sub item
                If Item.SubLinks.Count > 0 AndAlso Item.State = LinkMenuItemState.Selected Then
                    ' The background area is painted before the sub-links so they draw on top of
                    ' it. The extra 4 pixels afterwards leave space below the area's bottom edge.
                    If _DrawSubItemBackgroundArea Then DrawSubItemBackgroundArea(DrawObj, Item)
                    DrawStandardLinks(DrawObj, Item.SubLinks, True)
                    If _DrawSubItemBackgroundArea Then _ItemTop += 4
                End If
            End If
        Next

        ' Show the no items message if all items are hidden
        If AnyVisible = False AndAlso _ShowNoItemsText Then DrawNoItemsMessage(DrawObj)

    End Sub

    ''' <summary>
    ''' Writes the message in one row of root-item height at the top-left, left-aligned and centered
    ''' vertically. It uses the designer normal color and font through the public properties, so the
    ''' theme does not change it.
    ''' </summary>
    Private Sub DrawNoItemsMessage(ByVal DrawObj As Graphics)
        Dim Rect As New Rectangle(PIXEL_BUFFER, PIXEL_BUFFER, Me.Width - PIXEL_BUFFER - 9, _ItemHeight)
        Dim strFormat As StringFormat = New StringFormat()
        Dim DrawingBrush As New SolidBrush(ItemTextNormalColor)

        strFormat.Alignment = StringAlignment.Near

        strFormat.LineAlignment = StringAlignment.Center
        DrawObj.DrawString(_NoItemsText, ItemTextNormalFont, DrawingBrush, Rect, strFormat)
        strFormat.Dispose()
        DrawingBrush.Dispose()
    End Sub

    ''' <summary>
    ''' Draws the gradient box behind a selected item's sub-links, sized before they are drawn.
    ''' Every sub-link in the collection is counted, hidden ones and separators included, at the
    ''' sub-item height or image height + 4. Three image-less sub-links at the default 20 pixels
    ''' give 3 × (20 + 2) + 2 = 68 pixels. The box starts 2 pixels below the parent's bottom at X =
    ''' SubItemMarginX, and is 180 wide in a 200-pixel control.
    ''' </summary>
    Private Sub DrawSubItemBackgroundArea(ByVal DrawObj As Graphics, ByVal Item As ThemedLinkMenuItem)
        ' Draws the rectangle for the sub-links
        Dim SubItemBackgroundArea As Rectangle
        Dim SubItemHeight As Integer = 0
        Dim OuterHeight As Integer = 0
        Dim SubItemBackgroundPen As Pen = New Pen(_DrawSubItemBackgroundBorderColor)
        Dim SubItemBackgroundBrush As LinearGradientBrush

        ' Find the last item of the sub links and get its bounds
        For Each ThisItem As ThemedLinkMenuItem In Item.SubLinks
            ' Determine height
            OuterHeight = _SubItemHeight
            If Not ThisItem.ItemImage Is Nothing Then
                If _SubItemImageScalingSize.Height >= _SubItemHeight Then OuterHeight = _SubItemImageScalingSize.Height + 4
            End If
            ' Adjust by height and padding (2 pixels) - plus buffers
            SubItemHeight += OuterHeight + PIXEL_BUFFER
        Next

        ' Adjust for buffer
        SubItemHeight += PIXEL_BUFFER

        ' Draw the data using the bounds
        SubItemBackgroundArea = New Rectangle(_SubItemMarginX, Item.Bounds.Bottom + PIXEL_BUFFER, Me.Width - 1 - (_SubItemMarginX + 4), SubItemHeight)

        ' Draw background
        SubItemBackgroundBrush = New LinearGradientBrush(SubItemBackgroundArea, _DrawSubItemBackgroundGradientBegin, _DrawSubItemBackgroundGradientEnd, _DrawSubItemBackgroundDirection)
        DrawObj.FillRectangle(SubItemBackgroundBrush, SubItemBackgroundArea)
        DrawObj.DrawRectangle(SubItemBackgroundPen, SubItemBackgroundArea)

        ' Dispose
        SubItemBackgroundBrush.Dispose()
        SubItemBackgroundPen.Dispose()
    End Sub

    ''' <summary>
    ''' The rectangle is one pixel smaller than the client size so a 1-pixel border lands on the
    ''' last row and column. A wider pen is centered on that line, so part of its width falls
    ''' outside and is clipped.
    ''' </summary>
    Private Sub DrawBorder(ByVal DrawObj As Graphics)
        Dim BorderPen As New Pen(_DrawBorderColor, _BorderWidth)
        DrawObj.DrawRectangle(BorderPen, New Rectangle(0, 0, Me.Width - 1, Me.Height - 1))
        BorderPen.Dispose()
    End Sub

    ''' <summary>
    ''' Builds a rounded-rectangle outline whose corner arcs sit in 5x5 boxes, together with
    ''' straight edges inset 5 pixels from each corner. GraphicsPath joins consecutive segments into
    ''' one figure, which bridges the gap between the arcs and the inset lines. Top and Bottom build
    ''' half outlines split at MidHeight, which rounds up: a 25-pixel button splits at 13.
    ''' </summary>
    Private Function CreateButton(ByVal ButtonBounds As Rectangle, ByVal Part As ButtonArea) As GraphicsPath
        Dim Path As New GraphicsPath()
        Dim Radius As Integer = 5
        Dim MidHeight As Integer = CType(Math.Ceiling(ButtonBounds.Height / 2), Integer)
        Select Case Part
            Case ButtonArea.Full
                Path.AddArc(New RectangleF(ButtonBounds.Left, ButtonBounds.Top, Radius, Radius), 180, 90)
                Path.AddLine(ButtonBounds.Left + Radius, ButtonBounds.Top, ButtonBounds.Right - Radius, ButtonBounds.Top)
                Path.AddArc(New RectangleF(ButtonBounds.Right - Radius, ButtonBounds.Top, Radius, Radius), 270, 90)
                Path.AddLine(ButtonBounds.Right, ButtonBounds.Top + Radius, ButtonBounds.Right, ButtonBounds.Bottom - Radius)
                Path.AddArc(New RectangleF(ButtonBounds.Right - Radius, ButtonBounds.Bottom - Radius, Radius, Radius), 0, 90)
                Path.AddLine(ButtonBounds.Left + Radius, ButtonBounds.Bottom, ButtonBounds.Right - Radius, ButtonBounds.Bottom)
                Path.AddArc(New Rectangle(ButtonBounds.Left, ButtonBounds.Bottom - Radius, Radius, Radius), 90, 90)
            Case ButtonArea.Top
                Path.AddArc(New RectangleF(ButtonBounds.Left, ButtonBounds.Top, Radius, Radius), 180, 90)
                Path.AddLine(ButtonBounds.Left + Radius, ButtonBounds.Top, ButtonBounds.Right - Radius, ButtonBounds.Top)
                Path.AddArc(New RectangleF(ButtonBounds.Right - Radius, ButtonBounds.Top, Radius, Radius), 270, 90)
                Path.AddLine(ButtonBounds.Right, ButtonBounds.Top + Radius, ButtonBounds.Right, ButtonBounds.Top + MidHeight)
                Path.AddLine(ButtonBounds.Right, ButtonBounds.Top + MidHeight, ButtonBounds.Left, ButtonBounds.Top + MidHeight)
                Path.AddLine(ButtonBounds.Left, ButtonBounds.Top + MidHeight, ButtonBounds.Left, ButtonBounds.Top + Radius)
            Case ButtonArea.Bottom
                Path.AddLine(ButtonBounds.Left, ButtonBounds.Top + MidHeight, ButtonBounds.Right, ButtonBounds.Top + MidHeight)
                Path.AddLine(ButtonBounds.Right, ButtonBounds.Top + MidHeight, ButtonBounds.Right, ButtonBounds.Bottom - Radius)
                Path.AddArc(New RectangleF(ButtonBounds.Right - Radius, ButtonBounds.Bottom - Radius, Radius, Radius), 0, 90)
                Path.AddLine(ButtonBounds.Left + Radius, ButtonBounds.Bottom, ButtonBounds.Right - Radius, ButtonBounds.Bottom)
                Path.AddArc(New Rectangle(ButtonBounds.Left, ButtonBounds.Bottom - Radius, Radius, Radius), 90, 90)
                Path.AddLine(ButtonBounds.Left, ButtonBounds.Bottom - Radius, ButtonBounds.Left, ButtonBounds.Top + MidHeight)
        End Select
        ' Closing the figure adds the final segment back to the start, so the outline is a closed
        ' shape for both FillPath and DrawPath.
        Path.CloseAllFigures()
        Return Path
    End Function

    ''' <summary>
    ''' Applies ResetState to every item in the collection and all its descendants except Disabled
    ''' and Selected ones. Only Normal, Hover and Down are ever changed, so disabled items stay
    ''' disabled and an active item keeps its sub-links expanded.
    ''' </summary>
    Private Sub ResetAllStates(ByVal Items As ThemedLinkMenuItemCollection, ByVal ResetState As LinkMenuItemState)
        For Each Item As ThemedLinkMenuItem In Items
            If Item.State <> LinkMenuItemState.Disabled AndAlso Item.State <> LinkMenuItemState.Selected Then Item.State = ResetState
            If Item.SubLinks.Count > 0 Then ResetAllStates(Item.SubLinks, ResetState)
        Next
    End Sub

#End Region

#End Region

#Region "Public methods"


    ''' <summary>
    ''' Clears the active menu item
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ClearActiveItem()
        ' ActiveItem looks only at root items, so this clears only a selected root item. It raises
        ' no ActiveItemChanging or ActiveItemChanged event. It repaints a full-width band from 2
        ' pixels above to 2 pixels below the item: Bounds top 31 and height 25 give (0, 29, Width,
        ' 29).
        Dim ActivatedItem As ThemedLinkMenuItem = Me.ActiveItem
        If ActivatedItem Is Nothing = False Then
            ActivatedItem.State = LinkMenuItemState.Normal
            Dim ItemBounds As Rectangle = ActivatedItem.Bounds
            Me.Invalidate(New Rectangle(0, ItemBounds.Top - PIXEL_BUFFER, Me.Width, ItemBounds.Height + PIXEL_BUFFER + PIXEL_BUFFER))
        End If

    End Sub

    ''' <summary>
    ''' Simulates a click event for the specified menu item.
    ''' </summary>
    ''' <param name="key">Indicates the key property of the item.</param>
    ''' <remarks></remarks>
    Public Sub ClickItem(ByVal key As String)
        ' Setup
        Dim ClickedItem As ThemedLinkMenuItem = _ItemCollection(key)

        ' Only allow links to be clicked
        If ClickedItem.ItemType = LinkMenuItemType.LinkItem Then
            ' Only allow items that are visible
            If ClickedItem.Visible Then
                ' Create event args, set active target, raise active event
                Dim ClickingEvent As New ThemedLinkMenuClickingEventArgs(ClickedItem)
                ' Runs the same sequence as a completed mouse click, for a root item looked up by
                ' key, but skips the Down-state check. Only the item type and visibility are
                ' checked, so a Disabled item can be clicked this way.
                OnItemClicking(ClickingEvent)
                If Not ClickingEvent.Cancel Then
                    ' The result is ignored, so ItemClicked is raised even when an
                    ' ActiveItemChanging handler cancelled the activation.
                    SetActiveItem(ClickedItem)
                    OnItemClicked(Me, New ThemedLinkMenuClickEventArgs(ClickedItem))
                End If

                ' Invalidate objects
                Me.Invalidate()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets the active item based on what is in the ThemedLinkMenuItemCollection zero-based index.
    ''' </summary>
    ''' <param name="Index">The index of the item that is to be activated.</param>
    ''' <remarks></remarks>
    Public Sub SetActiveItem(ByVal Index As Integer)
        ' The index refers only to the root collection. The overload below does the actual
        ' activation.
        SetActiveItem(_ItemCollection(Index))
    End Sub

    ''' <summary>
    ''' Sets a value indicating which item is selected, 
    ''' based on the link menu item behavior.
    ''' </summary>
    ''' <param name="Item">Indicates the item that is to be activated.</param>
    ''' <remarks></remarks>
    Public Function SetActiveItem(ByVal Item As ThemedLinkMenuItem) As Boolean
        ' Variables
        Dim ChangingArgs As ThemedLinkMenuClickingEventArgs = New ThemedLinkMenuClickingEventArgs(Item)
        ' Both argument objects are created before the early-exit check, which is why the unused
        ' pair is built even when nothing changes.
        Dim ChangedArgs As ThemedLinkMenuClickEventArgs = New ThemedLinkMenuClickEventArgs(Item)
        Dim ReturnValue As Boolean = False

        ' Nothing to do if the item is already the active item
        If _LinkItemBehavior = LinkMenuItemBehavior.ClickAndStick AndAlso Item Is Me.ActiveItem Then
            ' Under ClickAndStick, activating the root item that is already Selected returns False
            ' without raising events or repainting. A sub-link never matches here, because
            ' ActiveItem returns only root items.
            Return False
        End If

        ' Raise ActivatedChanging Event
        OnActiveItemChanging(Me, ChangingArgs)

        ' A cancelled change forces the item back to Normal whatever it was, returns False, and
        ' still repaints below.
        If ChangingArgs.Cancel Then
            ' Set the item's state
            Item.State = LinkMenuItemState.Normal
        Else
            ' A new root item puts the previous one back to Normal, which collapses its sub-links
            ' at the next paint. Activating a sub-link leaves its parent Selected so the group
            ' stays open.
            ReturnValue = True

            ' Reset the previous active item if this is not a sub item
            If Me.ActiveItem Is Nothing = False AndAlso Item.IsSubItem = False Then Me.ActiveItem.State = LinkMenuItemState.Normal

            ' If the behavior is set to ClickAndStick, simply activate the item
            If _LinkItemBehavior = LinkMenuItemBehavior.ClickAndStick AndAlso Item.IsSubItem = False Then

                ' Only root items under ClickAndStick become Selected. Every other activation
                ' leaves the item Normal, so ActiveItem afterwards does not report it.
                Item.State = LinkMenuItemState.Selected

            Else

                ' Set the item back to normal
                Item.State = LinkMenuItemState.Normal

            End If

            ' Modify the active panel if the PanelManagerPageName is provided
            If Not (_LinkedPanelManager Is Nothing) Then
                ' An empty page name skips the lookup. With several matching pages the first in
                ' PageCollection order is activated, and when none matches the manager is left
                ' unchanged.
                If Item.PanelManagerPageName.Length > 0 Then
                    For Each Page As PanelManagerPage In _LinkedPanelManager.PageCollection
                        If Page.Name.Equals(Item.PanelManagerPageName, StringComparison.OrdinalIgnoreCase) Then
                            _LinkedPanelManager.SetActivePage(Page)
                            Exit For
                        End If
                    Next
                End If
            End If

            ' Raise the ActiveItemChanged event
            OnActiveItemChanged(Me, ChangedArgs)

        End If

        ' Invalidate objects
        Me.Invalidate()

        ' True means the activation went ahead: states are updated and ActiveItemChanged has been
        ' raised.
        Return ReturnValue
    End Function

#End Region

#Region "Public properties"

    ''' <summary>
    ''' Determines if a re-click will be allowed for an item that is already selected.  This
    ''' only applies when the action is set to ClickAndStick.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.ComponentModel.Category(LM_BEHAVE), _
    System.ComponentModel.DefaultValue(False), _
    System.ComponentModel.Description("Determines if a re-click will be allowed for an item that is already selected.  This only applies when the action is set to ClickAndStick.") _
    > Public Property AllowReclickOnSelectedItems() As Boolean
        Get
            Return _AllowReclickOnSelectedItems
        End Get
        Set(ByVal value As Boolean)
            ' Checked only in HandleMouseDown when a Selected item is pressed. Under other link
            ' behaviors items are never left Selected by SetActiveItem, so it has no effect there.
            _AllowReclickOnSelectedItems = value
        End Set
    End Property

    <System.ComponentModel.Category(LM_APPEAR), _
     System.ComponentModel.DefaultValue(GetType(Size), "4, 8"), _
     System.ComponentModel.Description("Determines the size of the glyph that may be rendered on a menu item.  This property is only used when a glyph has been set to a value other than None on a menu item.") _
     > Public Property GlyphSize() As Size
        Get
            Return _GlyphSize
        End Get
        Set(ByVal value As Size)
            ' Read on each glyph draw to size and place the glyph box, 6 pixels from the item's
            ' right edge.
            _GlyphSize = value
            If Me.IsHandleCreated Then Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Category(LM_ITEMS), _
      System.ComponentModel.DefaultValue(GetType(Padding), "0, 0, 0, 0"), _
      System.ComponentModel.Description("Allow padding to be added to the bounds of the root items.") _
     > Public Property ItemPadding() As Padding
        Get
            Return _ItemPadding
        End Get
        Set(ByVal value As Padding)
            ' Shrinks each root item's Bounds on all sides, which changes both the drawn area and
            ' the hit-test area. Sub-links drawn with the background area turned on ignore it.
            _ItemPadding = value
        End Set
    End Property

    <System.ComponentModel.Category(LM_BEHAVE), _
     System.ComponentModel.DefaultValue(False), _
     System.ComponentModel.Description("Determines if a text message will be displayed when there are no menu items visible within the collection for rendering.") _
    > Public Property ShowNoItemsText() As Boolean
        Get
            Return _ShowNoItemsText
        End Get
        Set(ByVal value As Boolean)
            _ShowNoItemsText = value
        End Set
    End Property

    <System.ComponentModel.Category(LM_BEHAVE), _
     System.ComponentModel.DefaultValue("No items available..."), _
     System.ComponentModel.Description("The text that will be displayed if there are no items visible when rendering the control.  This value is only used if the ShowNoItemsText is set to True.") _
    > Public Property NoItemsText() As String
        Get
            Return _NoItemsText
        End Get
        Set(ByVal value As String)
            _NoItemsText = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.Description("Indicates whether or not the control is allowing rendering. This is only set through the BeginUpdate and EndUpdate methods.")> _
    Public ReadOnly Property IsUpdating() As Boolean
        Get
            ' Reflects only BeginUpdate and EndUpdate calls. While it is True, paint requests
            ' arrive but nothing is drawn.
            Return _IsUpdating
        End Get
    End Property

    <System.ComponentModel.Category(LM_ITEMS), _
     System.ComponentModel.DefaultValue(False), _
     System.ComponentModel.Description("Determines if a background appearance will be rendered for a normal root item.  This option is only respected when using a rendering style that supports a background such as the Office 2007 Styles.  This property does NOT follow themes and is set on a per control basis.") _
    > Public Property ItemBackNormalBackground() As Boolean
        Get
            ' Governs backgrounds for Normal and Disabled root items under the Office2007 style.
            ' DrawLinkItemBackGround reads this value directly, so themes do not change it.
            Return _ItemBackNormalBackground
        End Get
        Set(ByVal value As Boolean)
            _ItemBackNormalBackground = value
            If Me.IsHandleCreated Then Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Category(LM_ITEMS), _
     System.ComponentModel.Description("The beginning background color of a menu item when Normal and the rendering style is set to Office 2007 buttons.  This property is only respected when the ItemBackNormalBackground property is set to True and using a rendering style that supports a background such as the Office 2007 Styles.") _
    > Public Property ItemBackNormalBegin() As Color
        Get
            ' A non-default theme replaces this color at paint time unless ThemeSupport is None.
            Return _ItemBackNormalBegin
        End Get
        Set(ByVal value As Color)
            _ItemBackNormalBegin = value
            If Me.IsHandleCreated Then Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Category(LM_ITEMS), _
     System.ComponentModel.Description("The ending background color of a menu item when Normal and the rendering style is set to Office 2007 buttons.  This property is only respected when the ItemBackNormalBackground property is set to True and using a rendering style that supports a background such as the Office 2007 Styles.") _
    > Public Property ItemBackNormalEnd() As Color
        Get
            Return _ItemBackNormalEnd
        End Get
        Set(ByVal value As Color)
            _ItemBackNormalEnd = value
            If Me.IsHandleCreated Then Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Category(LM_ITEMS), _
     System.ComponentModel.Description("The Normal gradient direction when the rendering style is set to Office 2007 buttons.  This property is only respected when the ItemBackNormalBackground property is set to True and using a rendering style that supports a background such as the Office 2007 Styles.") _
    > Public Property ItemBackNormalDirection() As LinearGradientMode
        Get
            ' Only Full theme support replaces this direction. With any lower support level the
            ' designer value is used.
            Return _ItemBackNormalDirection
        End Get
        Set(ByVal value As LinearGradientMode)
            _ItemBackNormalDirection = value
            If Me.IsHandleCreated Then Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Category(LM_ITEMS), _
     System.ComponentModel.DefaultValue(False), _
     System.ComponentModel.Description("Determines if a background area will be rendered for the entire sub item region.") _
    > Public Property SubItemBackgroundArea() As Boolean
        Get
            ' Under Full theme support the theme's own setting replaces this at paint time.
            Return _SubItemBackgroundArea
        End Get
        Set(ByVal value As Boolean)
            _SubItemBackgroundArea = value
        End Set
    End Property

    <System.ComponentModel.Category(LM_ITEMS), _
     System.ComponentModel.Description("The beginning gradient color used when rendering a sub-item background area.  This property is only respected when the SubItemBackgroundArea property is set to True..") _
    > Public Property SubItemBackgroundGradientBegin() As Color
        Get
            Return _SubItemBackgroundGradientBegin
        End Get
        Set(ByVal value As Color)
            _SubItemBackgroundGradientBegin = value
        End Set
    End Property

    <System.ComponentModel.Category(LM_ITEMS), _
     System.ComponentModel.Description("The ending gradient color used when rendering a sub-item background area.  This property is only respected when the SubItemBackgroundArea property is set to True..") _
    > Public Property SubItemBackgroundGradientEnd() As Color
        Get
            Return _SubItemBackgroundGradientEnd
        End Get
        Set(ByVal value As Color)
            _SubItemBackgroundGradientEnd = value
        End Set
    End Property

    <System.ComponentModel.Category(LM_ITEMS), _
     System.ComponentModel.Description("The gradient direction when rendering a sub-item background area.  This property is only respected when the SubItemBackgroundArea property is set to True..") _
    > Public Property SubItemBackgroundDirection() As LinearGradientMode
        Get
            Return _SubItemBackgroundDirection
        End Get
        Set(ByVal value As LinearGradientMode)
            _SubItemBackgroundDirection = value
        End Set
    End Property

    <System.ComponentModel.Category(LM_ITEMS), _
     System.ComponentModel.Description("The border color used when rendering a sub-item background area.  This property is only respected when the SubItemBackgroundArea property is set to True..") _
    > Public Property SubItemBackgroundBorderColor() As Color
        Get
            Return _SubItemBackgroundBorderColor
        End Get
        Set(ByVal value As Color)
            _SubItemBackgroundBorderColor = value
        End Set
    End Property

    <System.ComponentModel.Category(LM_THEME), _
     System.ComponentModel.Description("Determines how the control will support the application theme.") _
    > Public Overridable Property ThemeSupport() As ApplicationThemeSupport
        Get
            ' Changing this repaints, and the next paint re-resolves every _Draw field for the new
            ' support level.
            Return _ThemeSupport
        End Get
        Set(ByVal value As ApplicationThemeSupport)
            _ThemeSupport = value
            If Me.IsHandleCreated Then Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Category(LM_ITEMS), _
     System.ComponentModel.DefaultValue(True), _
     System.ComponentModel.Description("Determines if a border will be rendered using the ItemBorderColor when using a style that supports a background.") _
    > Public Property ItemBorder() As Boolean
        Get
            Return _ItemBorder
        End Get
        Set(ByVal value As Boolean)
            _ItemBorder = value
            ' Used only when the Office2007 background is drawn. Full theme support replaces it
            ' with the theme's setting.
            If Me.IsHandleCreated Then Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Category(LM_ITEMS), _
     System.ComponentModel.Description("The border color of the menu item when rendering with a style that has a background.") _
    > Public Property ItemBorderColor() As Color
        Get
            Return _ItemBorderColor
        End Get
        Set(ByVal value As Color)
            _ItemBorderColor = value
            If Me.IsHandleCreated Then Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Category(LM_APPEAR), _
     System.ComponentModel.DefaultValue(True), _
     System.ComponentModel.Description("When rendering sub-items and the render style is set to Office 2007 style, then the background will be rendered on sub-items the same as root items.  When False, the sub-items will appear as links only.") _
    > Public Property RenderSubItemsWithBackground() As Boolean
        Get
            Return _RenderSubItemsWithBackground
        End Get
        Set(ByVal value As Boolean)
            _RenderSubItemsWithBackground = value
            If Me.IsHandleCreated Then Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Category(LM_BEHAVE), _
     System.ComponentModel.Description("The linked panel manager which will be dynamically managed through associated page references in menu items."), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden) _
    > Public Property LinkedPanelManager() As PanelManager
        Get
            ' Hidden from designer serialization, so the link is not written into
            ' designer-generated code and has to be assigned at run time for page switching to
            ' happen.
            Return _LinkedPanelManager
        End Get
        Set(ByVal value As PanelManager)
            _LinkedPanelManager = value
        End Set
    End Property

    <System.ComponentModel.Category(LM_ITEMS), _
     System.ComponentModel.Description("The text color of the menu item when disabled.") _
    > Public Property ItemTextDisabledColor() As Color
        Get
            Return _ItemTextDisabledColor
        End Get
        Set(ByVal value As Color)
            _ItemTextDisabledColor = value
        End Set
    End Property

    <System.ComponentModel.Category(LM_ITEMS), _
     System.ComponentModel.Description("The special effect that will be applied to a menu item when rendering as Office 2007 style.") _
    > Public Property ItemBackSpecialEffect() As ApplicationThemeEffects
        Get
            Return _ItemBackSpecialEffect
        End Get
        Set(ByVal value As ApplicationThemeEffects)
            _ItemBackSpecialEffect = value
        End Set
    End Property

    <System.ComponentModel.Category(LM_ITEMS), _
     System.ComponentModel.Description("The beginning background color of a menu item when selected and the rendering style is set to Office 2007 buttons.") _
    > Public Property ItemBackSelectedBegin() As Color
        Get
            Return _ItemBackSelectedBegin
        End Get
        Set(ByVal value As Color)
            _ItemBackSelectedBegin = value
        End Set
    End Property

    <System.ComponentModel.Category(LM_ITEMS), _
     System.ComponentModel.Description("The ending background color of a menu item when selected and the rendering style is set to Office 2007 buttons.") _
    > Public Property ItemBackSelectedEnd() As Color
        Get
            Return _ItemBackSelectedEnd
        End Get
        Set(ByVal value As Color)
            _ItemBackSelectedEnd = value
        End Set
    End Property

    <System.ComponentModel.Category(LM_ITEMS), _
     System.ComponentModel.Description("The selected gradient direction when the rendering style is set to Office 2007 buttons.") _
    > Public Property ItemBackSelectedDirection() As LinearGradientMode
        Get
            Return _ItemBackSelectedDirection
        End Get
        Set(ByVal value As LinearGradientMode)
            _ItemBackSelectedDirection = value
        End Set
    End Property

    <System.ComponentModel.Category(LM_ITEMS), _
     System.ComponentModel.Description("The beginning background color of a menu item when down and the rendering style is set to Office 2007 buttons.") _
    > Public Property ItemBackDownBegin() As Color
        Get
            Return _ItemBackDownBegin
        End Get
        Set(ByVal value As Color)
            _ItemBackDownBegin = value
        End Set
    End Property

    <System.ComponentModel.Category(LM_ITEMS), _
     System.ComponentModel.Description("The ending background color of a menu item when down and the rendering style is set to Office 2007 buttons.") _
    > Public Property ItemBackDownEnd() As Color
        Get
            Return _ItemBackDownEnd
        End Get
        Set(ByVal value As Color)
            _ItemBackDownEnd = value
        End Set
    End Property

    <System.ComponentModel.Category(LM_ITEMS), _
     System.ComponentModel.Description("The down gradient direction when the rendering style is set to Office 2007 buttons.") _
    > Public Property ItemBackDownDirection() As LinearGradientMode
        Get
            Return _ItemBackDownDirection
        End Get
        Set(ByVal value As LinearGradientMode)
            _ItemBackDownDirection = value
        End Set
    End Property

    <System.ComponentModel.Category(LM_ITEMS), _
     System.ComponentModel.Description("The beginning background color of a menu item when hovering and the rendering style is set to Office 2007 buttons.") _
    > Public Property ItemBackHoverBegin() As Color
        Get
            Return _ItemBackHoverBegin
        End Get
        Set(ByVal value As Color)
            _ItemBackHoverBegin = value
        End Set
    End Property

    <System.ComponentModel.Category(LM_ITEMS), _
     System.ComponentModel.Description("The ending background color of a menu item when hovering and the rendering style is set to Office 2007 buttons.") _
    > Public Property ItemBackHoverEnd() As Color
        Get
            Return _ItemBackHoverEnd
        End Get
        Set(ByVal value As Color)
            _ItemBackHoverEnd = value
        End Set
    End Property

    <System.ComponentModel.Category(LM_ITEMS), _
     System.ComponentModel.Description("The hovering gradient direction when the rendering style is set to Office 2007 buttons.") _
    > Public Property ItemBackHoverDirection() As LinearGradientMode
        Get
            Return _ItemBackHoverDirection
        End Get
        Set(ByVal value As LinearGradientMode)
            _ItemBackHoverDirection = value
        End Set
    End Property

    <System.ComponentModel.Category(LM_ITEMS), _
     System.ComponentModel.DefaultValue(2), _
     System.ComponentModel.Description("Padding between each root element on the Y axis.") _
    > Public Property ItemRowPaddingY() As Integer
        Get
            Return _ItemRowPaddingY
        End Get
        Set(ByVal value As Integer)
            _ItemRowPaddingY = value
            If Me.IsHandleCreated Then Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Category(LM_ITEMS), _
     System.ComponentModel.DefaultValue(0), _
     System.ComponentModel.Description("Padding added to the X axis position of the text when rendering.") _
    > Public Property ItemTextPaddingX() As Integer
        Get
            Return _ItemTextPaddingX
        End Get
        Set(ByVal value As Integer)
            _ItemTextPaddingX = value
            If Me.IsHandleCreated Then Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Category(LM_ITEMS), _
     System.ComponentModel.DefaultValue(0), _
     System.ComponentModel.Description("Padding added to the Y axis position of the text when rendering.") _
    > Public Property ItemTextPaddingY() As Integer
        Get
            Return _ItemTextPaddingY
        End Get
        Set(ByVal value As Integer)
            _ItemTextPaddingY = value
            If Me.IsHandleCreated Then Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Category(LM_ITEMS), _
     System.ComponentModel.DefaultValue(20), _
     System.ComponentModel.Description("Determines the height of each sub item within the collection when rendering.") _
    > Public Property SubItemHeight() As Integer
        Get
            Return _SubItemHeight
        End Get
        Set(ByVal value As Integer)
            _SubItemHeight = value
            If Me.IsHandleCreated Then Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Category(LM_ITEMS), _
     System.ComponentModel.DefaultValue(15), _
     System.ComponentModel.Description("Indicates the margin that will be applied to any sub links on the X-axis.") _
    > Public Property SubItemMarginX() As Integer
        Get
            Return _SubItemMarginX
        End Get
        Set(ByVal value As Integer)
            _SubItemMarginX = value
            If Me.IsHandleCreated Then Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Category(LM_APPEAR), _
     System.ComponentModel.DefaultValue(1), _
     System.ComponentModel.Description("Determines the height of the separator.") _
    > Public Property SeparatorHeight() As Integer
        Get
            Return _SeparatorHeight
        End Get
        Set(ByVal value As Integer)
            _SeparatorHeight = value
            If Me.IsHandleCreated Then Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Category(LM_APPEAR), _
     System.ComponentModel.Description("The beginning gradient color used for rendering the separators.") _
    > Public Property SeparatorGradientBegin() As Color
        Get
            Return _SeparatorGradientBegin
        End Get
        Set(ByVal value As Color)
            _SeparatorGradientBegin = value
            If Me.IsHandleCreated Then Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Category(LM_APPEAR), _
     System.ComponentModel.Description("The ending gradient color used for rendering the separators.") _
    > Public Property SeparatorGradientEnd() As Color
        Get
            Return _SeparatorGradientEnd
        End Get
        Set(ByVal value As Color)
            _SeparatorGradientEnd = value
            If Me.IsHandleCreated Then Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Category(LM_APPEAR), _
     System.ComponentModel.Description("The gradient direction used for rendering the separators.") _
    > Public Property SeparatorGradientDirection() As LinearGradientMode
        Get
            Return _SeparatorGradientDirection
        End Get
        Set(ByVal value As LinearGradientMode)
            _SeparatorGradientDirection = value
            If Me.IsHandleCreated Then Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Category(LM_BEHAVE), _
     System.ComponentModel.Description("Determines how the control will behave with respect to an active item and the individual menu items.") _
    > Public Property LinkItemBehavior() As LinkMenuItemBehavior
        Get
            ' Read by SetActiveItem on each activation; the change applies to the next click
            ' without a repaint.
            Return _LinkItemBehavior
        End Get
        Set(ByVal Value As LinkMenuItemBehavior)
            _LinkItemBehavior = Value
        End Set
    End Property

    <System.ComponentModel.Category(LM_APPEAR), _
     System.ComponentModel.Description("The size to which the images associated with sub menu items will be scaled.") _
    > Public Property SubItemImageScalingSize() As Size
        Get
            Return _SubItemImageScalingSize
        End Get
        Set(ByVal Value As Size)
            _SubItemImageScalingSize = Value
            If Me.IsHandleCreated Then Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Category(LM_APPEAR), _
     System.ComponentModel.Description("The size to which the images associated with menu items will be scaled.") _
    > Public Property ImageScalingSize() As Size
        Get
            Return _ImageScalingSize
        End Get
        Set(ByVal Value As Size)
            _ImageScalingSize = Value
            If Me.IsHandleCreated Then Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Category(LM_ITEMS), _
     System.ComponentModel.Description("Determines the positioning of the menu item text.") _
     > Public Property ItemTextAlignment() As LinkMenuTextAlignment
        Get
            Return _ItemTextAlignment
        End Get
        Set(ByVal Value As LinkMenuTextAlignment)
            _ItemTextAlignment = Value
            If Me.IsHandleCreated Then Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Category(LM_ITEMS), _
     System.ComponentModel.DefaultValue(25), _
     System.ComponentModel.Description("Determines the height of each root level item within the collection when rendering.") _
    > Public Property ItemHeight() As Integer
        Get
            ' Also sets the height of the no-items message row. The sub-item background area is
            ' sized from SubItemHeight instead.
            Return _ItemHeight
        End Get
        Set(ByVal value As Integer)
            _ItemHeight = value
            If Me.IsHandleCreated Then Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Category(LM_ITEMS), _
     System.ComponentModel.Description("The font of a text item in a normal state.") _
     > Public Property ItemTextNormalFont() As Font
        Get
            ' Also used for the no-items message. Sub-links render with a copy one point smaller.
            Return _ItemTextNormalFont
        End Get
        Set(ByVal value As Font)
            _ItemTextNormalFont = value
            If Me.IsHandleCreated Then Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Category(LM_ITEMS), _
     System.ComponentModel.Description("The font of a text item in a down state.") _
     > Public Property ItemTextDownFont() As Font
        Get
            Return _ItemTextDownFont
        End Get
        Set(ByVal value As Font)
            _ItemTextDownFont = value
            If Me.IsHandleCreated Then Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Category(LM_ITEMS), _
     System.ComponentModel.Description("The font of a text item in a hover state.") _
     > Public Property ItemTextHoverFont() As Font
        Get
            Return _ItemTextHoverFont
        End Get
        Set(ByVal value As Font)
            _ItemTextHoverFont = value
            If Me.IsHandleCreated Then Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Category(LM_ITEMS), _
     System.ComponentModel.Description("The font of a text item in a selected state.") _
     > Public Property ItemTextSelectedFont() As Font
        Get
            Return _ItemTextSelectedFont
        End Get
        Set(ByVal value As Font)
            _ItemTextSelectedFont = value
            If Me.IsHandleCreated Then Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Category(LM_ITEMS), _
     System.ComponentModel.Description("The color of a text item in a normal state.") _
     > Public Property ItemTextNormalColor() As Color
        Get
            Return _ItemTextNormalColor
        End Get
        Set(ByVal value As Color)
            _ItemTextNormalColor = value
            If Me.IsHandleCreated Then Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Category(LM_ITEMS), _
     System.ComponentModel.Description("The color of a text item in a down state.") _
     > Public Property ItemTextDownColor() As Color
        Get
            Return _ItemTextDownColor
        End Get
        Set(ByVal value As Color)
            _ItemTextDownColor = value
            If Me.IsHandleCreated Then Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Category(LM_ITEMS), _
     System.ComponentModel.Description("The color of a text item in a hover state.") _
     > Public Property ItemTextHoverColor() As Color
        Get
            Return _ItemTextHoverColor
        End Get
        Set(ByVal value As Color)
            _ItemTextHoverColor = value
            If Me.IsHandleCreated Then Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Category(LM_ITEMS), _
     System.ComponentModel.Description("The color of a text item in a selected state.") _
     > Public Property ItemTextSelectedColor() As Color
        Get
            Return _ItemTextSelectedColor
        End Get
        Set(ByVal value As Color)
            _ItemTextSelectedColor = value
            If Me.IsHandleCreated Then Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Category(LM_BEHAVE), _
     System.ComponentModel.Description("Determines how the link items will be rendered within the control") _
    > Public Property ItemRenderStyle() As LinkMenuItemRenderStyle
        Get
            ' Returns the designer value. Under Full theme support the style actually drawn may
            ' differ.
            Return Me._ItemRenderStyle
        End Get
        Set(ByVal value As LinkMenuItemRenderStyle)
            _ItemRenderStyle = value
            If Me.IsHandleCreated Then Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Category(LM_APPEAR), _
     System.ComponentModel.DefaultValue(True), _
     System.ComponentModel.Description("Determines if a border will be drawn on the control.") _
     > Public Property ShowBorder() As Boolean
        Get
            Return Me._ShowBorder
        End Get
        Set(ByVal Value As Boolean)
            Me._ShowBorder = Value
            If Me.IsHandleCreated Then Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Category(LM_APPEAR), _
     System.ComponentModel.Description("The color that will be used to draw the border.") _
     > Public Property BorderColor() As Color
        Get
            Return Me._BorderColor
        End Get
        Set(ByVal Value As Color)
            Me._BorderColor = Value
            If Me.IsHandleCreated Then Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Category(LM_APPEAR), _
     System.ComponentModel.Description("The ending gradient used when rendering the background.  This property is only used when the background style is set to Gradient.") _
     > Public Property GradientEnd() As Color
        Get
            Return Me._GradientEnd
        End Get
        Set(ByVal Value As Color)
            Me._GradientEnd = Value
            If Me.IsHandleCreated Then Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Category(LM_APPEAR), _
     System.ComponentModel.Description("The beginning gradient used when rendering the background.  This property is only used when the background style is set to Gradient.") _
     > Public Property GradientBegin() As Color
        Get
            Return Me._GradientBegin
        End Get
        Set(ByVal Value As Color)
            Me._GradientBegin = Value
            If Me.IsHandleCreated Then Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Category(LM_APPEAR), _
     System.ComponentModel.Description("The direction the gradient will be rendered for the background.  This property is only used when the background style is set to Gradient.") _
     > Public Property GradientDirection() As LinearGradientMode
        Get
            Return Me._GradientDirection
        End Get
        Set(ByVal Value As LinearGradientMode)
            Me._GradientDirection = Value
            If Me.IsHandleCreated Then Me.Invalidate()
        End Set
    End Property


    <System.ComponentModel.Category(LM_APPEAR), _
     System.ComponentModel.Description("Determines how the background of the control will be drawn.") _
     > Public Property BackgroundStyle() As BackgroundStyles
        Get
            Return Me._BackgroundStyle
        End Get
        Set(ByVal Value As BackgroundStyles)
            Me._BackgroundStyle = Value
            If Me.IsHandleCreated Then Me.Invalidate()
        End Set
    End Property


    <System.ComponentModel.Category(LM_GENERAL), _
    System.ComponentModel.Description("The collection of items that will be displayed in the control."), _
        System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content) _
        > Public Property ItemCollection() As ThemedLinkMenuItemCollection
        Get
            ' Content serialization makes the designer write out the items inside the collection
            ' rather than the collection reference. Assigning a new collection repaints with the
            ' new items, whose Bounds exist only after that paint.
            Return Me._ItemCollection
        End Get
        Set(ByVal Value As ThemedLinkMenuItemCollection)
            Me._ItemCollection = Value
            If Me.IsHandleCreated Then Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Browsable(False), _
      System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden) _
    > Public ReadOnly Property ActiveItem() As ThemedLinkMenuItem
        Get
            ' Returns the first root item in collection order whose state is Selected, or Nothing.
            ' Sub-links are never returned, and SetActiveItem marks items Selected only under
            ' ClickAndStick.
            Dim FoundItem As ThemedLinkMenuItem = Nothing
            For Each Item As ThemedLinkMenuItem In _ItemCollection
                If Item.State = LinkMenuItemState.Selected Then
                    FoundItem = Item
                    Exit For
                End If
            Next
            Return FoundItem
        End Get
    End Property

#End Region

#Region "IThemeChangedWatcher"

    Public Sub OnApplicationThemeChanged(ByVal properties As ApplicationThemeProperties) Implements IThemeChangedWatcher.OnApplicationThemeChanged
        ' The passed properties are not used. The repaint calls SetThemeProperties, which reads
        ' the current theme from ApplicationTheme again.
        If Me.IsHandleCreated Then Me.Invalidate()
    End Sub

#End Region

End Class
End Namespace
