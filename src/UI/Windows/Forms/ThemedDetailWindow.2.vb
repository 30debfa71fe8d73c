' A user control that paints a two-column list of description and value rows from its Items
' collection. It draws a gradient description column, divider lines between rows, an optional
' border and an optional see-through watermark image. OnPaint picks the colors through
' SetThemeProperties, then calls DrawDescriptionColumn, DrawBorder and DrawWatermark in that order
' onto an off-screen bitmap and copies that bitmap to the screen. Property setters, item
' collection changes, resizes and theme changes all end in Invalidate, and BeginUpdate and
' EndUpdate share the _SuspendDraw flag to skip painting in between. The control also localizes
' its items during form-load initialization and exposes each item as an extra property through its
' own type descriptor.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Windows.Forms

Namespace UI.Windows.Forms

''' <summary>
''' The control acts as its own type descriptor, and the designer finds the private ShouldSerialize
''' and Reset methods below by name, one pair per public property.
''' </summary>
<ToolboxBitmap(GetType(IconFinder), "ThemedDetailWindow.bmp")> _
Public Class ThemedDetailWindow
    Implements IInitOnFormLoad, ICustomTypeDescriptor
    Implements IThemeChangedWatcher

#Region " Declares "

    ''' <summary>
    ''' When True, DrawDescriptionColumn sets the control's Height at run time to the total of the
    ''' row heights it measured while painting.
    ''' </summary>
    Private _AutoAdjustContolHeight As Boolean = False
    Private _BorderColor As Color = SystemColors.MenuHighlight
    Private _DescriptionColumnWidth As Integer = 150
    Private _DrawBorder As Boolean = True
    ''' <summary>
    ''' The four _Draw colors are the ones actually painted with. SetThemeProperties refills them
    ''' from the user colors or from the application theme at the start of every paint, so values
    ''' assigned anywhere else do not last.
    ''' </summary>
    Private _DrawBorderColor As Color
    Private _DrawLineColor As Color
    Private _DrawPrimaryGradient As Color
    Private _DrawSecondaryGradient As Color
    Private _LineColor As Color = SystemColors.MenuHighlight
    Private _PrimaryGradient As Color = SystemColors.MenuHighlight
    ''' <summary>
    ''' Zero means each row takes the measured height of its description text. A positive value acts
    ''' as a minimum row height.
    ''' </summary>
    Private _RowHeight As Integer = 0
    Private _SecondaryGradient As Color = SystemColors.GradientInactiveCaption
    Private _ThemeSupport As ApplicationThemeSupport = ApplicationThemeSupport.UseApplicationTheme
    Private _UseAlternateThemeColors As Boolean = False
    Private _ValueBackColor As Color = SystemColors.Window
    Private _WatermarkImage As Image = Nothing
    Private _WatermarkLocation As ContentAlignment = ContentAlignment.TopLeft
    ''' <summary>
    ''' A percentage from 0 to 100 that DrawWatermark turns into an alpha scale. The setter refuses
    ''' values outside that range.
    ''' </summary>
    Private _WatermarkOpacityPercent As Integer = 100

#End Region

#Region " Constructor "

    Public Sub New()

        'This call is required by the Component Designer.
        InitializeComponent()

        ' OnApplicationThemeChanged below only invalidates. The new theme colors are read by
        ' SetThemeProperties on the next paint.
        ApplicationTheme.AddControlToThemeChangedCollection(Me)

    End Sub

#End Region

#Region " Overrides "

    'These are values overridden for the purpose of serialization and designer.
    'Without these overrides the serialization of these values (Value, Color, Font) would not occur
    'These values would be lost when the designer saves.

    Private WithEvents _Items As DetailWindowItemCollection = New DetailWindowItemCollection()

#Region " Serialization Care Takers "

    ''' <summary>
    ''' The watermark is written to designer code only when an image is set.
    ''' </summary>
    Private Function ShouldSerializeWatermarkImage() As Boolean
        Return (_WatermarkImage IsNot Nothing)
    End Function

    Private Sub ResetWatermarkImage()
        _WatermarkImage = Nothing
        Invalidate()
    End Sub

    Private Sub ResetValueBackColor()
        _ValueBackColor = SystemColors.Window
        Invalidate()
    End Sub

    ''' <summary>
    ''' Each ShouldSerialize function compares against the same default that its Reset method
    ''' restores, so after a reset the property is no longer written when the designer saves.
    ''' </summary>
    Private Function ShouldSerializeValueBackColor() As Boolean
        Return (_ValueBackColor <> SystemColors.Window)
    End Function

    ''' <summary>
    ''' Items are written as content only when at least one item exists. ResetItems empties the same
    ''' collection instance instead of replacing it, so the WithEvents handler stays attached.
    ''' </summary>
    Private Function ShouldSerializeItems() As Boolean
        Return (_Items.Count > 0)
    End Function

    Private Sub ResetLineColor()
        _LineColor = SystemColors.MenuHighlight
    End Sub

    Private Sub ResetItems()
        _Items.Clear()
        Invalidate()
    End Sub

    Protected Function ShouldSerializeLineColor() As Boolean
        Return (_LineColor <> SystemColors.MenuHighlight)
    End Function

    Protected Function ShouldSerializePrimaryGradient() As Boolean
        Return (_PrimaryGradient <> SystemColors.MenuHighlight)
    End Function

    Private Sub ResetPrimaryGradient()
        _PrimaryGradient = SystemColors.MenuHighlight
        Invalidate()
    End Sub

    Protected Function ShouldSerializeSecondaryGradient() As Boolean
        Return (_SecondaryGradient <> SystemColors.GradientInactiveCaption)
    End Function

    Private Sub ResetSecondaryGradient()
        _SecondaryGradient = SystemColors.GradientInactiveCaption
        Invalidate()
    End Sub

    Protected Function ShouldSerializeBorderColor() As Boolean
        Return (_BorderColor <> SystemColors.MenuHighlight)
    End Function

    Private Sub ResetBorderColor()
        _BorderColor = SystemColors.MenuHighlight
        Invalidate()
    End Sub

    ''' <summary>
    ''' ThemeSupport is written only when it differs from UseApplicationTheme, the value Reset
    ''' restores.
    ''' </summary>
    Private Function ShouldSerializeThemeSupport() As Boolean
        Return (_ThemeSupport <> ApplicationThemeSupport.UseApplicationTheme)
    End Function

    Private Sub ResetThemeSupport()
        _ThemeSupport = ApplicationThemeSupport.UseApplicationTheme
        Invalidate()
    End Sub


#End Region

#Region " Overrides "

    ''' <summary>
    ''' This property hides the base DataBindings from the property browser and from designer code.
    ''' zDataBindings below returns the same base collection but with Content visibility, so
    ''' bindings are written only under that name.
    ''' </summary>
    <Browsable(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shadows ReadOnly Property DataBindings() As ControlBindingsCollection
        Get
            Return MyBase.DataBindings
        End Get
    End Property

    <Category("Data"), _
    Description("Overrides the DataBindings for the purpose of the InitializeComponent.  This property is the DataBindings property and is where all of the data bindings associated with the control should be setup within the designer.  The reason for the renaming to to ensure that there is no conflict within the InitializeComponent method (instantiation or serialization order) with the items and the bindings.  For example, it prevents a binding being created before an item is created."), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Public Overloads ReadOnly Property zDataBindings() As ControlBindingsCollection
        Get
            Return MyBase.DataBindings
        End Get
    End Property


#End Region

#End Region

#Region " Properties "

    ''' <summary>
    ''' Only stores the flag. The height change itself happens at the end of DrawDescriptionColumn,
    ''' so it takes effect on the next paint, not when the flag is set.
    ''' </summary>
    <Description("Determines if the control will automatically adjust its height based on the height of the elements within the control.  For example, if an item auto adjusts the column height to account for carriage returns, then the control would automatically adjust its height to compensate for the adjustment and vice versa."), _
    Category("StrataFrame: Detail Window"), _
    DefaultValue(False)> _
    Public Property AutoAdjustContolHeight() As Boolean
        Get
            Return _AutoAdjustContolHeight
        End Get
        Set(ByVal value As Boolean)
            _AutoAdjustContolHeight = value
        End Set
    End Property

    ''' <summary>
    ''' Used for the horizontal divider drawn under each row, unless SetThemeProperties replaces it
    ''' with a theme color.
    ''' </summary>
    <Category("StrataFrame: Detail Window"), _
    Description("The color of the lines between the values.")> _
    Public Property LineColor() As Color
        Get
            Return _LineColor
        End Get
        Set(ByVal value As Color)
            _LineColor = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the value that determines how the control will support the application theme.
    ''' </summary>
    <Category("StrataFrame: Application Theme"), _
    Description("Determines how the control will support the application theme.")> _
    Public Overridable Property ThemeSupport() As ApplicationThemeSupport
        Get
            Return _ThemeSupport
        End Get
        Set(ByVal value As ApplicationThemeSupport)
            _ThemeSupport = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes _DrawBorder, which is the flag DrawBorder checks before drawing the
    ''' outline.
    ''' </summary>
    <Category("StrataFrame: Detail Window"), _
    DefaultValue(True), _
    Description("Determines if a border will be drawn around the control.")> _
    Public Property ShowBorder() As Boolean
        Get
            Return _DrawBorder
        End Get
        Set(ByVal value As Boolean)
            _DrawBorder = value
            Invalidate()
        End Set
    End Property

    <Category("StrataFrame: Detail Window"), _
    Description("The border color drawn around of the detail window.")> _
    Public Property BorderColor() As Color
        Get
            Return _BorderColor
        End Get
        Set(ByVal value As Color)
            _BorderColor = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Any value smaller than the measured description height also falls back to that measured
    ''' height, so a row is never shorter than its description text.
    ''' </summary>
    <Category("StrataFrame: Detail Window"), _
    Description("The height of each row within the detail window.  Set this value to 0 for automatic height calculations."), _
    DefaultValue(0), _
    TypeConverter("VelmeNex.StrataFrame.Extensibility.RowHeightTypeConverter, VelmeNex StrataFrame Extensibility, Version=1.7.20520.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7")> _
    Public Property RowHeight() As Integer
        Get
            Return _RowHeight
        End Get
        Set(ByVal value As Integer)
            _RowHeight = value
            Invalidate()
        End Set
    End Property

    <Category("StrataFrame: Detail Window"), _
    Description("The back color used within the value area (right side of the control).")> _
    Public Property ValueBackColor() As Color
        Get
            Return _ValueBackColor
        End Get
        Set(ByVal value As Color)
            _ValueBackColor = value
            Invalidate()
        End Set
    End Property

    <Category("StrataFrame: Detail Window"), _
    Description("Primary gradient color used when drawing gradients within the control.")> _
    Public Property PrimaryGradient() As Color
        Get
            Return _PrimaryGradient
        End Get
        Set(ByVal value As Color)
            _PrimaryGradient = value
            Invalidate()
        End Set
    End Property

    <Category("StrataFrame: Detail Window"), _
    Description("Secondary gradient color used when drawing gradients within the control.")> _
    Public Property SecondaryGradient() As Color
        Get
            Return _SecondaryGradient
        End Get
        Set(ByVal value As Color)
            _SecondaryGradient = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Sets the x position of the vertical divider. Descriptions are right-aligned against it, and
    ''' the value area starts just to its right.
    ''' </summary>
    <Category("StrataFrame: Detail Window"), _
    Description("The width of the description column."), _
    DefaultValue(150)> _
    Public Property DescriptionColumnWidth() As Integer
        Get
            Return _DescriptionColumnWidth
        End Get
        Set(ByVal value As Integer)
            _DescriptionColumnWidth = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Assigning a new collection moves the CollectionContentsChanged handler to it, because _Items
    ''' is declared WithEvents.
    ''' </summary>
    <Category("StrataFrame: Detail Window"), _
    Description("Collection of items that will be displayed within the detail window."), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Public Property Items() As DetailWindowItemCollection
        Get
            Return _Items
        End Get
        Set(ByVal value As DetailWindowItemCollection)
            _Items = value
            Invalidate()
        End Set
    End Property

    <Category("StrataFrame: Application Theme"), _
    Description("When True, uses alternate colors from the current application theme when rendering the control.  This just produces a different or distinct difference in the appearance of the control versus the standard theme colors."), _
    DefaultValue(False)> _
    Public Property UseAlternateThemeColors() As Boolean
        Get
            Return _UseAlternateThemeColors
        End Get
        Set(ByVal value As Boolean)
            ' Repaints only on an actual change, unlike the other setters, which invalidate on
            ' every assignment.
            If value <> _UseAlternateThemeColors Then
                _UseAlternateThemeColors = value
                Invalidate()
            End If
        End Set
    End Property

#Region " Watermark Properties "

    ''' <summary>
    ''' The image is drawn at its own pixel size without scaling, so a large image can reach past
    ''' the control's edges and be clipped.
    ''' </summary>
    <Category("StrataFrame: Watermark"), _
    Description("Allows an image to be applied to the detail window as a watermark.")> _
    Public Property WatermarkImage() As Image
        Get
            Return _WatermarkImage
        End Get
        Set(ByVal value As Image)
            _WatermarkImage = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' All nine ContentAlignment positions are handled in DrawWatermark, each with a 4 pixel
    ''' margin.
    ''' </summary>
    <Category("StrataFrame: Watermark"), _
    Description("The location that the watermark image will be rendering within the detail window."), _
    DefaultValue(GetType(ContentAlignment), "TopLeft")> _
    Public Property WatermarkLocation() As ContentAlignment
        Get
            Return _WatermarkLocation
        End Get
        Set(ByVal value As ContentAlignment)
            _WatermarkLocation = value
            Invalidate()
        End Set
    End Property

    <Category("StrataFrame: Watermark"), _
    Description("The opacity of the watermark.  Valid values are between 0 and 100."), _
    DefaultValue(100)> _
    Public Property WatermarkOpacityPercent() As Integer
        Get
            Return _WatermarkOpacityPercent
        End Get
        Set(ByVal value As Integer)
            ' Values outside 0 to 100 are ignored: the previous value stays and no repaint is
            ' requested.
            If value >= 0 AndAlso value <= 100 Then
                _WatermarkOpacityPercent = value
                Invalidate()
            End If
        End Set
    End Property

#End Region

#End Region

#Region " Fields "

    ''' <summary>
    ''' Evaluated once when the control is constructed. DrawDescriptionColumn uses it to choose a
    ''' lighter text shadow.
    ''' </summary>
    Private _isVista As Boolean = UIBasics.IsVista()

#End Region

#Region " Overrides "

    ''' <summary>
    ''' OnPaint fills the whole client rectangle with ValueBackColor first, so skipping the base
    ''' background erase loses nothing and avoids painting the area twice.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal pevent As PaintEventArgs)
        ' Do nothing here - prevent the background from being painted... The OnPaint will handle this instead...
    End Sub

    ''' <summary>
    ''' Copies the user-set colors into the drawing colors. These copies are what gets painted when
    ''' no theme applies.
    ''' </summary>
    Private Sub SetDrawingProperties()
        _DrawBorderColor = _BorderColor
        _DrawLineColor = _LineColor
        _DrawPrimaryGradient = _PrimaryGradient
        _DrawSecondaryGradient = _SecondaryGradient
    End Sub

    ''' <summary>
    ''' The user colors are copied first and then overwritten as a group when ThemeSupport is not
    ''' DoNotUseApplicationTheme and the current theme is not Custom. UseAlternateThemeColors
    ''' switches from the header alternate colors to the status strip end color, which is then used
    ''' for all four.
    ''' </summary>
    Private Sub SetThemeProperties()

        SetDrawingProperties()

        If (_ThemeSupport <> ApplicationThemeSupport.DoNotUseApplicationTheme AndAlso _
           Not ApplicationTheme.Theme = ApplicationThemeName.Custom) Then
            If Not _UseAlternateThemeColors Then
                _DrawBorderColor = ApplicationTheme.ThemeProperties.HeaderAlternateLineColor
                ' In the standard theme the row lines and the primary gradient share the header
                ' gradient begin color.
                _DrawLineColor = ApplicationTheme.ThemeProperties.HeaderAlternateGradientBegin
                _DrawPrimaryGradient = ApplicationTheme.ThemeProperties.HeaderAlternateGradientBegin
                _DrawSecondaryGradient = ApplicationTheme.ThemeProperties.HeaderAlternateGradientEnd
            Else
                _DrawBorderColor = ApplicationTheme.ThemeProperties.StatusStripGradientEnd
                _DrawLineColor = ApplicationTheme.ThemeProperties.StatusStripGradientEnd
                _DrawPrimaryGradient = ApplicationTheme.ThemeProperties.StatusStripGradientEnd
                _DrawSecondaryGradient = ApplicationTheme.ThemeProperties.StatusStripGradientEnd
            End If

        End If

    End Sub

    ''' <summary>
    ''' Nothing is drawn while BeginUpdate has set _SuspendDraw. The pending repaint is requested
    ''' again by EndUpdate.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)

        If Not _SuspendDraw Then

            ' Theme colors are resolved on every paint, which is why a theme change only needs an
            ' Invalidate.
            SetThemeProperties()

            ' Everything is drawn to a bitmap the size of the control and copied to the screen
            ' with a single DrawImage, so partly finished stages never show.
            Dim DrawSurface As Bitmap = New Bitmap(Width, Height)
            Dim DC As Graphics = Graphics.FromImage(DrawSurface)
            Dim ControlRectangle As Rectangle = New Rectangle(0, 0, Width, Height)
            Dim brush As SolidBrush = New SolidBrush(_ValueBackColor)

            ' Fill the entire drawing surface.
            DC.FillRectangle(brush, ControlRectangle)

            ' The call order sets the layering: rows over the background, then the border over the
            ' row edges, then the watermark on top of everything.
            DrawDescriptionColumn(DC)
            DrawBorder(DC)
            DrawWatermark(DC)

            e.Graphics.DrawImage(DrawSurface, 0, 0, DrawSurface.Width, DrawSurface.Height)

            brush.Dispose()

            DrawSurface.Dispose()
            DC.Dispose()

            ControlRectangle = Nothing

        End If
    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' Public way to request a repaint. It does exactly what Invalidate does.
    ''' </summary>
    Public Sub Redraw()

        Invalidate()

    End Sub

    ''' <summary>
    ''' Uses Width - 1 and Height - 1 because a one pixel pen rectangle also covers its right and
    ''' bottom coordinates. The full size would put those edges outside the bitmap.
    ''' </summary>
    Private Sub DrawBorder(ByRef DrawObj As Graphics)

        If _DrawBorder Then
            Using BorderPen As New Pen(_DrawBorderColor, 1)
                DrawObj.DrawRectangle(BorderPen, New Rectangle(0, 0, Width - 1, Height - 1))
            End Using
        End If

    End Sub

    ''' <summary>
    ''' Draws the description column, then walks Items from top to bottom. OffsetY is the top of the
    ''' current row and grows by the row height plus 4. LastOffsetPartingBorder is the y of the
    ''' previous divider, 0 before the first row. FullHeight adds up the same sizes for
    ''' AutoAdjustContolHeight.
    ''' </summary>
    Private Sub DrawDescriptionColumn(ByRef DrawObj As Graphics)

        Dim DescriptionBackgroundBrush As New LinearGradientBrush(New Point(0, 0), New Point(_DescriptionColumnWidth, Height), _DrawPrimaryGradient, _DrawSecondaryGradient)
        Dim DescriptionTextBrush As SolidBrush
        Dim DescriptionTextShadowBrush As SolidBrush = New SolidBrush(Color.FromArgb(128, 0, 0, 0))
        Dim ValueTextBrush As SolidBrush
        Dim Item As DetailWindowItem
        Dim OffsetY As Integer = 4
        Dim OffsetX As Integer = 0
        Dim DescriptionFont As Font
        Dim LastOffsetPartingBorder As Integer
        Dim RowParingPen As Pen = New Pen(_DrawLineColor)
        Dim CurrentRowHeight As Integer
        Dim ValueOffsetY As Integer
        Dim DescriptionBorderPen As Pen = New Pen(_DrawBorderColor, 1)
        Dim ValueColumnWidth As Integer = Width - _DescriptionColumnWidth
        Dim ValueX As Integer
        Dim BackgroundSpecifierBrush As SolidBrush
        Dim FullHeight As Integer = 4

        ' When UIBasics.IsVista returned True, the alpha 128 shadow brush is swapped for a lighter
        ' alpha 80 one.
        If _isVista Then
            DescriptionTextShadowBrush.Dispose()
            DescriptionTextShadowBrush = New SolidBrush(Color.FromArgb(80, 0, 0, 0))
        End If

        ' Fill the description column gradient and border.
        DrawObj.FillRectangle(DescriptionBackgroundBrush, New Rectangle(0, 0, _DescriptionColumnWidth, Height))

        ' Draw the border that goes between the key and the values.
        DrawObj.DrawLine(DescriptionBorderPen, _DescriptionColumnWidth, 0, _DescriptionColumnWidth, Height)

        ' Iterate through each item within the detail window itself.
        For Each Item In _Items

            ' A new bold font is made for each item. It draws the description and, when ValueBold
            ' is True, also the value, and it is disposed at the end of the iteration.
            DescriptionFont = New Font(Me.Font, FontStyle.Bold)
            ' The item's own DescriptionColor is used only when the theme does not apply, which is
            ' the same test SetThemeProperties makes.
            If (_ThemeSupport = ApplicationThemeSupport.DoNotUseApplicationTheme OrElse _
                ApplicationTheme.Theme = ApplicationThemeName.Custom) Then
                DescriptionTextBrush = New SolidBrush(Item.DescriptionColor)
            Else
                If Not _UseAlternateThemeColors Then
                    DescriptionTextBrush = New SolidBrush(ApplicationTheme.ThemeProperties.ThemedDetailWindowDescriptionTextColor)
                Else
                    DescriptionTextBrush = New SolidBrush(ApplicationTheme.ThemeProperties.StatusStripNormalTextColor)
                End If
            End If
            ValueTextBrush = New SolidBrush(Item.ValueColor)
            BackgroundSpecifierBrush = New SolidBrush(Item.ValueBackColor)
            Dim SF As SizeF = DrawObj.MeasureString(Item.Description, DescriptionFont)

            ' For example, RowHeight 0 or 10 with text measuring 15 gives a 15 pixel row, while
            ' RowHeight 25 gives 25.
            If _RowHeight = 0 OrElse _RowHeight < SF.Height Then
                CurrentRowHeight = Convert.ToInt32(SF.Height)
            Else
                CurrentRowHeight = _RowHeight
            End If

            ' Right-aligns the description. With a column width of 150 and text 60 wide, x = 150 -
            ' 60 - 4 = 86, leaving 4 pixels before the divider.
            OffsetX = Convert.ToInt32(_DescriptionColumnWidth - SF.Width - 4)
            ' Centers the text vertically in its row. A 25 pixel row with 15 pixel text gives 5,
            ' plus OffsetY 4, so 9 for the first row. Convert.ToInt32 rounds halves to even, so
            ' 4.5 becomes 4.
            ValueOffsetY = Convert.ToInt32((CurrentRowHeight - SF.Height) / 2)
            ValueOffsetY += OffsetY

            ' CR LF pairs are collapsed to a single CR before counting, so a Windows line break
            ' counts once, not twice.
            Dim s As String = Item.Value.Replace(vbCrLf, vbCr)

            If (s.Contains(vbCr) OrElse s.Contains(vbLf)) Then
                Dim SuspectedCount As Integer = 0

                For Each c As Char In s
                    If (c.Equals(ControlChars.Cr) OrElse c.Equals(ControlChars.Lf)) Then SuspectedCount += 1
                Next

                ' Each line break adds one more full row height: a 15 pixel row with two breaks
                ' becomes 15 + 30 = 45. ValueOffsetY was already computed from the single-line
                ' height, so multi-line text starts near the top of the taller row.
                CurrentRowHeight += (CurrentRowHeight * SuspectedCount)
            End If

            ' FullHeight starts at 4 and grows by each row's height plus a 4 pixel gap. Three
            ' single-line rows of 15 give 4 + 3 × 19 = 61, so the control height becomes 60.
            If CurrentRowHeight < _RowHeight Then
                FullHeight += _RowHeight
            Else
                FullHeight += CurrentRowHeight
            End If

            FullHeight += 4

            ' The shadow is drawn first, 1 pixel down and right, so the real text lands on top of
            ' it.
            If Item.DescriptionShadow Then
                DrawObj.DrawString(Item.Description, DescriptionFont, DescriptionTextShadowBrush, OffsetX + 1, ValueOffsetY + 1)
            End If

            DrawObj.DrawString(Item.Description, DescriptionFont, DescriptionTextBrush, OffsetX, ValueOffsetY)

            ' For a non-bold value, the bold font is disposed here and the control's Font is used
            ' instead. The disposal at the end of the loop runs only when ValueBold is True, so
            ' the control's own Font is never disposed.
            If Not Item.ValueBold Then
                DescriptionFont.Dispose()
                DescriptionFont = Me.Font
            End If

            ' Fills the value cell inside the border, from just below the previous divider down to
            ' where the new divider goes. For a first row of 15 the cell starts at y 1 with height
            ' 21 - 1 = 20, reaching y 21 where the divider is drawn.
            DrawObj.FillRectangle( _
                    BackgroundSpecifierBrush, _
                    _DescriptionColumnWidth + 1, _
                    LastOffsetPartingBorder + 1, _
                    (Width - _DescriptionColumnWidth - 2), _
                    Convert.ToInt32(OffsetY + CurrentRowHeight + 2.0) - (LastOffsetPartingBorder + 1) _
                )

            ' Set the rectangle of the value.
            SF = DrawObj.MeasureString(Item.Value, DescriptionFont)

            ' Left places the value 4 pixels right of the divider. Right with ValueMaxWidth 200
            ' and text 50 wide gives 150 + 200 - 54 = 296; without a max width it is Width minus
            ' the text width minus 4. Center with Width 400 and column 150 gives 154 + (250 - 50)
            ' / 2 = 254.
            Select Case Item.ValueTextAlignment

                Case HorizontalAlignment.Left

                    ValueX = _DescriptionColumnWidth + 4

                Case HorizontalAlignment.Right

                    If Item.ValueMaxWidth > 0 Then
                        ValueX = _DescriptionColumnWidth + _
                                 Item.ValueMaxWidth - _
                                 Convert.ToInt32(SF.Width + 4)
                    Else
                        ValueX = Width - Convert.ToInt32(SF.Width + 4)
                    End If

                Case HorizontalAlignment.Center

                    ValueX = _DescriptionColumnWidth + 4
                    ValueX += CInt(Math.Floor((ValueColumnWidth - SF.Width) / 2))

            End Select

            ' The value shares the description's y. A multi-line value grows downward into the
            ' extra height added for its line breaks.
            DrawObj.DrawString(Item.Value, DescriptionFont, ValueTextBrush, ValueX, ValueOffsetY)

            ' The divider runs from x 1 to Width - 2 to stay inside the border, 2 pixels below the
            ' row content. OffsetY grows by height plus 4, so the next row's text starts 2 pixels
            ' below this line.
            LastOffsetPartingBorder = Convert.ToInt32(OffsetY + CurrentRowHeight + 2.0)
            DrawObj.DrawLine(RowParingPen, 1, LastOffsetPartingBorder, Width - 2, LastOffsetPartingBorder)
            OffsetY += (CurrentRowHeight + 4)

            DescriptionTextBrush.Dispose()
            ValueTextBrush.Dispose()
            BackgroundSpecifierBrush.Dispose()
            If Item.ValueBold Then DescriptionFont.Dispose()

        Next

        ' The height is changed only at run time, so the size stored in the designer is kept.
        ' Setting Height raises Resize, and the Resize handler invalidates again.
        If _AutoAdjustContolHeight AndAlso Not DesignMode Then Me.Height = FullHeight - 1

        DescriptionBorderPen.Dispose()
        RowParingPen.Dispose()
        DescriptionBackgroundBrush.Dispose()
        DescriptionTextShadowBrush.Dispose()

    End Sub

    ''' <summary>
    ''' Places the image with a 4 pixel margin, and right and bottom positions take off one more
    ''' pixel for the border. Centered positions use the floor of half the spare space: with Width
    ''' 400 and a 64 pixel image, TopRight gives x 331 and TopCenter gives x 168. An image larger
    ''' than the control gets negative positions and is clipped.
    ''' </summary>
    Private Sub DrawWatermark(ByVal dc As Graphics)

        ' See if we have a blank or nonsense watermark.
        Dim WMY As Integer = 0
        Dim WMX As Integer = 0

        If _WatermarkImage IsNot Nothing Then
            Select Case _WatermarkLocation
                Case ContentAlignment.TopLeft
                    WMY = 4
                    WMX = 4
                Case ContentAlignment.TopCenter
                    WMY = 4
                    WMX = CInt(Math.Floor((Width - _WatermarkImage.Width) / 2))
                Case ContentAlignment.TopRight
                    WMY = 4
                    WMX = Width - 4 - 1 - _WatermarkImage.Width
                Case ContentAlignment.MiddleLeft
                    WMY = CInt(Math.Floor((Height - _WatermarkImage.Height) / 2))
                    WMX = 4
                Case ContentAlignment.MiddleCenter
                    WMY = CInt(Math.Floor((Height - _WatermarkImage.Height) / 2))
                    WMX = CInt(Math.Floor((Width - _WatermarkImage.Width) / 2))
                Case ContentAlignment.MiddleRight
                    WMY = CInt(Math.Floor((Height - _WatermarkImage.Height) / 2))
                    WMX = Width - 4 - 1 - _WatermarkImage.Width
                Case ContentAlignment.BottomLeft
                    WMY = Height - 4 - 1 - _WatermarkImage.Height
                    WMX = 4
                Case ContentAlignment.BottomCenter
                    WMY = Height - 4 - 1 - _WatermarkImage.Height
                    WMX = CInt(Math.Floor((Width - _WatermarkImage.Width) / 2))
                Case ContentAlignment.BottomRight
                    WMY = Height - 4 - 1 - _WatermarkImage.Height
                    WMX = Width - 4 - 1 - _WatermarkImage.Width
            End Select

            ' A new ColorMatrix starts as identity, and Matrix33 scales alpha. At 50 percent each
            ' pixel's alpha is multiplied by 0.5, and at 0 the image disappears.
            Dim WatermarkMatrix As New ColorMatrix
            Dim WatermarkAttributes As ImageAttributes
            WatermarkMatrix.Matrix33 = CSng(_WatermarkOpacityPercent / 100)
            WatermarkAttributes = New ImageAttributes
            WatermarkAttributes.SetColorMatrix(WatermarkMatrix)

            ' The source rectangle is the whole image in pixels and the destination has the same
            ' size, so nothing is scaled.
            dc.DrawImage(_WatermarkImage, _
                    New Rectangle( _
                        WMX, WMY, _
                        _WatermarkImage.Width, _
                        _WatermarkImage.Height _
                    ), _
                    0, 0, _WatermarkImage.Width, _WatermarkImage.Height, GraphicsUnit.Pixel, WatermarkAttributes)

            WatermarkAttributes.Dispose()
        End If

    End Sub

    ''' <summary>
    ''' Replaces every item's Value with three dots.
    ''' </summary>
    Public Sub ResetAllValues()
        ResetAllValues("...")
    End Sub

    ''' <summary>
    ''' Wraps the loop in BeginUpdate and EndUpdate, so paints requested while values change are
    ''' skipped and a single Invalidate follows. An empty collection still gets that one repaint.
    ''' </summary>
    Public Sub ResetAllValues(ByVal ReplacementValue As String)

        BeginUpdate()

        Dim Item As DetailWindowItem

        For Each Item In _Items
            Item.Value = ReplacementValue
        Next

        EndUpdate()

    End Sub

#End Region


#Region " Updating Interface "

    ''' <summary>
    ''' A plain Boolean, not a counter, so the first EndUpdate ends every nested BeginUpdate.
    ''' </summary>
    Private _SuspendDraw As Boolean = False

    Public Sub BeginUpdate()
        _SuspendDraw = True
    End Sub

    Public Sub EndUpdate()
        _SuspendDraw = False
        Invalidate()
    End Sub

#End Region

#Region " Event Handlers "

    ''' <summary>
    ''' Any change the collection reports leads to a full repaint.
    ''' </summary>
    Private Sub _Items_CollectionContentsChanged() Handles _Items.CollectionContentsChanged
        Invalidate()
    End Sub

    ''' <summary>
    ''' Layout depends on Width and Height (the gradient, right-aligned values, watermark position
    ''' and dividers), so every resize repaints.
    ''' </summary>
    Private Sub ThemedDetailWindow_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Resize
        Invalidate()
    End Sub

#End Region

#Region " IThemeChangedWatcher Members "

    ''' <summary>
    ''' The theme properties argument is not read here. Colors are taken from ApplicationTheme
    ''' during the next paint.
    ''' </summary>
    Public Sub OnApplicationThemeChanged(ByVal properties As ApplicationThemeProperties) Implements IThemeChangedWatcher.OnApplicationThemeChanged
        Invalidate()
    End Sub

#End Region

#Region " IInitOnFormLoad Members "

    Private _ParentContainer As IContainerControl

    ''' <summary>
    ''' In design mode with no container set, the getter asks the designer host for the root
    ''' component. It keeps that component only when it implements IContainerControl and is not this
    ''' control itself. Any exception is swallowed, leaving Nothing. At run time it just returns
    ''' what was set.
    ''' </summary>
    Public Property ParentContainer() As IContainerControl Implements IInitOnFormLoad.ParentContainer
        Get
            Try
                If (_ParentContainer Is Nothing AndAlso Me.DesignMode) Then
                    Dim DH As IDesignerHost = CType(Me.GetService(GetType(IDesignerHost)), IDesignerHost)

                    If DH IsNot Nothing Then
                        If (Array.IndexOf(DH.RootComponent.GetType.GetInterfaces, GetType(IContainerControl)) <= -1 AndAlso Not DH.RootComponent Is Me) Then
                            ' Do nothing...
                            _ParentContainer = Nothing
                        ElseIf (DH.RootComponent Is Me) Then
                            _ParentContainer = Nothing
                        Else
                            _ParentContainer = DirectCast(DH.RootComponent, IContainerControl)
                        End If
                    End If

                End If
            Catch ex As Exception
                ' Do nothing...
            End Try
            Return _ParentContainer
        End Get
        Set(ByVal value As IContainerControl)
            ' Only at run time and with a non-Nothing value is this control handed to
            ' AddObjectToInitOnLoad. Each such assignment makes that call again.
            If (Not Me.DesignMode AndAlso Not value Is Nothing) Then value.AddObjectToInitOnLoad(Me)
            _ParentContainer = value
        End Set
    End Property

    Private _InitializationPriority As Integer = 150

    Public Property InitializationPriority() As Integer Implements IInitOnFormLoad.InitializationPriority
        Get
            Return _InitializationPriority
        End Get
        Set(ByVal value As Integer)
            _InitializationPriority = value
        End Set
    End Property

    Public Event ParentFormLoading() Implements IInitOnFormLoad.ParentFormLoading

    ''' <summary>
    ''' Private implementation, so callers reach it only through the IInitOnFormLoad interface.
    ''' </summary>
    Private Sub RaiseParentFormLoadingEvent() Implements IInitOnFormLoad.RaiseParentFormLoadingEvent
        RaiseEvent ParentFormLoading()
    End Sub

    ''' <summary>
    ''' Passes each item to Localization.SetLocalizationOnControl, in collection order.
    ''' </summary>
    Protected Sub InitializeObject() Implements IInitOnFormLoad.InitializeObject

        Dim DI As DetailWindowItem

        For Each DI In _Items
            ' Set the values from the string table.
            Localization.SetLocalizationOnControl(DI)
        Next

    End Sub

#End Region

#Region " ICustomTypeDescriptor Members "

    ''' <summary>
    ''' Passing True for noCustomTypeDesc makes TypeDescriptor skip this class's own
    ''' ICustomTypeDescriptor, so these calls return default reflection data instead of calling back
    ''' into themselves.
    ''' </summary>
    Private Function ICustomTypeDescriptor_GetAttributes() As System.ComponentModel.AttributeCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetAttributes
        Return TypeDescriptor.GetAttributes(Me, True)
    End Function

    Private Function ICustomTypeDescriptor_GetClassName() As String Implements System.ComponentModel.ICustomTypeDescriptor.GetClassName
        Return TypeDescriptor.GetClassName(Me, True)
    End Function

    Private Function ICustomTypeDescriptor_GetComponentName() As String Implements System.ComponentModel.ICustomTypeDescriptor.GetComponentName
        Return TypeDescriptor.GetComponentName(Me, True)
    End Function

    Private Function ICustomTypeDescriptor_GetConverter() As System.ComponentModel.TypeConverter Implements System.ComponentModel.ICustomTypeDescriptor.GetConverter
        Return TypeDescriptor.GetConverter(Me, True)
    End Function

    Private Function ICustomTypeDescriptor_GetDefaultEvent() As System.ComponentModel.EventDescriptor Implements System.ComponentModel.ICustomTypeDescriptor.GetDefaultEvent
        Return TypeDescriptor.GetDefaultEvent(Me, True)
    End Function

    Private Function ICustomTypeDescriptor_GetDefaultProperty() As System.ComponentModel.PropertyDescriptor Implements System.ComponentModel.ICustomTypeDescriptor.GetDefaultProperty
        Return TypeDescriptor.GetDefaultProperty(Me, True)
    End Function

    Private Function ICustomTypeDescriptor_GetEditor(ByVal editorBaseType As System.Type) As Object Implements System.ComponentModel.ICustomTypeDescriptor.GetEditor
        Return TypeDescriptor.GetEditor(Me, editorBaseType, True)
    End Function

    Private Function ICustomTypeDescriptor_GetEvents() As System.ComponentModel.EventDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, True)
    End Function

    Private Function ICustomTypeDescriptor_GetEvents(ByVal attributes() As System.Attribute) As System.ComponentModel.EventDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, attributes, True)
    End Function

    ''' <summary>
    ''' Passes Nothing as the filter, which takes the browsable path and so includes the item
    ''' descriptors.
    ''' </summary>
    Private Function ICustomTypeDescriptor_GetProperties() As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties
        Return ICustomTypeDescriptor_GetProperties(Nothing)
    End Function

    ''' <summary>
    ''' Starts from the default properties and appends one DetailWindowItem.Descriptor per item.
    ''' With no attribute filter the items are always appended. With a filter, they are appended
    ''' only when it holds a BrowsableAttribute whose Browsable is True.
    ''' </summary>
    Private Function ICustomTypeDescriptor_GetProperties(ByVal attributes() As System.Attribute) As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties
        ' Get the core tree
        Dim Properties As PropertyDescriptorCollection = TypeDescriptor.GetProperties(Me, attributes, True)
        ' Filter for browsability
        Dim Browsable As Boolean
        If attributes Is Nothing Then
            Browsable = True
        Else
            For Each Attribute As Attribute In attributes
                Dim BAttribute As BrowsableAttribute = TryCast(Attribute, BrowsableAttribute)
                If Not BAttribute Is Nothing AndAlso BAttribute.Browsable Then Browsable = True
            Next
        End If
        If Browsable Then
            ' Enumerate all of the items and add them into the properties
            Dim AllProperties As New List(Of PropertyDescriptor)(Properties.Count + _Items.Count)
            For Each ExistingProperty As PropertyDescriptor In Properties
                AllProperties.Add(ExistingProperty)
            Next
            For Each Item As DetailWindowItem In _Items
                AllProperties.Add(New DetailWindowItem.Descriptor(Item))
            Next
            Properties = New PropertyDescriptorCollection(AllProperties.ToArray)
        End If
        Return Properties
    End Function

    ''' <summary>
    ''' Returns this control for every descriptor, including the ones made per item, so callers
    ''' treat the control as the owner of all of them.
    ''' </summary>
    Private Function ICustomTypeDescriptor_GetPropertyOwner(ByVal pd As System.ComponentModel.PropertyDescriptor) As Object Implements System.ComponentModel.ICustomTypeDescriptor.GetPropertyOwner
        Return Me
    End Function

#End Region

End Class

End Namespace
