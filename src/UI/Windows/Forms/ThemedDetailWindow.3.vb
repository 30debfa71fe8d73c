Imports System.ComponentModel
Imports System.ComponentModel.Design

Namespace UI.Windows.Forms

    ''' <summary>
    ''' Themed detail window (like a property grid) for displaying an item and it's current value
    ''' </summary>
    ''' <remarks></remarks>
    <ToolboxBitmap(GetType(StrataFrame.IconFinder), "ThemedDetailWindow.bmp")> _
    Partial Public Class ThemedDetailWindow
        Inherits Control
        Implements ICustomTypeDescriptor, IThemeChangedWatcher, IInitOnFormLoad

        ''' <summary>
        ''' The control joins the theme watcher list when it is created, so
        ''' OnApplicationThemeChanged is called when the application theme changes.
        ''' </summary>
        Sub New()

            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            ApplicationTheme.AddControlToThemeChangedCollection(Me)
        End Sub

#Region " Serialization methods "
        ''' <summary>
        ''' Called by the framework to determine if the WatermarkImage property
        ''' should be serialized.
        ''' </summary>
        ''' <returns>True if a watermark image is set, false otherwise.</returns>
        ''' <remarks></remarks>
        Private Function ShouldSerializeWatermarkImage() As Boolean
            ' The ShouldSerialize and Reset pairs are found by name through reflection. The
            ' defaults used here must match the field initializers, or the designer will write out
            ' or reset to the wrong value.
            Return Not _WatermarkImage Is Nothing
        End Function

        ''' <summary>
        ''' Called by the framework to reset any image
        ''' applied to the watermark.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub ResetWatermarkImage()
            _WatermarkImage = Nothing
            Invalidate()
        End Sub

        ''' <summary>
        ''' Called by the framework to reset the value background color
        ''' to the default Windows color.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub ResetValueBackColor()
            _ValueBackColor = SystemColors.Window
            Invalidate()
        End Sub

        ''' <summary>
        ''' Called by the framework to determine if the ValueBackColor
        ''' property should be serialized.
        ''' </summary>
        ''' <returns>True if the value back color is different than the default window color.</returns>
        ''' <remarks></remarks>
        Private Function ShouldSerializeValueBackColor() As Boolean
            ' SystemColors.Window is the default, so it is not written to the designer file.
            Return _ValueBackColor <> SystemColors.Window
        End Function

        ''' <summary>
        ''' Called by the framework to determine if the items
        ''' on the impacted property should be serialized.
        ''' </summary>
        ''' <returns>True if these items are set, otherwise false.</returns>
        ''' <remarks></remarks>
        Private Function ShouldSerializeItems() As Boolean
            ' An empty collection is not written to the designer file.
            Return _Items.Count > 0
        End Function

        ''' <summary>
        ''' Called by the framework to reset the line color
        ''' to the default Windows color.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub ResetLineColor()
            _LineColor = SystemColors.MenuHighlight
        End Sub

        ''' <summary>
        ''' Sub procedure exposed to the framework to clear out
        ''' all items within the contro.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub ResetItems()
            _Items.Clear()
            Invalidate()
        End Sub

        ''' <summary>
        ''' Called by the framework to determine if the line color
        ''' needs to be serialized.
        ''' </summary>
        ''' <returns>True if the line color is set to a different
        ''' value than the Windows default, otherwise false</returns>
        ''' <remarks></remarks>
        Protected Function ShouldSerializeLineColor() As Boolean
            ' MenuHighlight is the default here and in ResetLineColor, matching the field
            ' initializer.
            Return _LineColor <> SystemColors.MenuHighlight
        End Function

        ''' <summary>
        ''' Called by the framework to determine if the primary gradient
        ''' needs to be serialized
        ''' </summary>
        ''' <returns>True if the primary gradient is set to a value different
        ''' than the Windows default, otherwise false</returns>
        ''' <remarks></remarks>
        Protected Function ShouldSerializePrimaryGradient() As Boolean
            ' The default here and in ResetPrimaryGradient is MenuHighlight, matching the field
            ' initializer.
            Return _PrimaryGradient <> SystemColors.MenuHighlight
        End Function

        ''' <summary>
        ''' Resets the primary gradient color to the Windows default
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub ResetPrimaryGradient()
            _PrimaryGradient = SystemColors.MenuHighlight
            Invalidate()
        End Sub

        ''' <summary>
        ''' Called by the framework to determine if the secondary gradient
        ''' needs to be serialized.  
        ''' </summary>
        ''' <returns>True if the secondary gradient is set to a different
        ''' value than the Windows default, otherwise false</returns>
        ''' <remarks></remarks>
        Protected Function ShouldSerializeSecondaryGradient() As Boolean
            ' The default here and in ResetSecondaryGradient is GradientInactiveCaption, matching
            ' the field initializer.
            Return _SecondaryGradient <> SystemColors.GradientInactiveCaption
        End Function

        ''' <summary>
        ''' Resets the seconday gradient color to the Windows default
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub ResetSecondaryGradient()
            _SecondaryGradient = SystemColors.GradientInactiveCaption
            Invalidate()
        End Sub

        ''' <summary>
        ''' Called by the framework to determine if the border color
        ''' needs to be serialized.
        ''' </summary>
        ''' <returns>True if the border color is set to a different
        ''' value than the Windows default, false otherwise</returns>
        ''' <remarks></remarks>
        Protected Function ShouldSerializeBorderColor() As Boolean
            ' The default here and in ResetBorderColor is MenuHighlight, matching the field
            ' initializer.
            Return _BorderColor <> SystemColors.MenuHighlight
        End Function

        ''' <summary>
        ''' Resets the border color to the Windows default.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub ResetBorderColor()
            _BorderColor = SystemColors.MenuHighlight
            Invalidate()
        End Sub

        ''' <summary>
        ''' Called by the framework to determine if the theme support
        ''' needs to be serialized.
        ''' </summary>
        ''' <returns>True if the property is set to a different value
        ''' than the default otherwise false</returns>
        ''' <remarks></remarks>
        Private Function ShouldSerializeThemeSupport() As Boolean
            ' Automatic is the default, matching the field initializer.
            Return Not _ThemeSupport = ApplicationThemeSupport.Automatic
        End Function

        ''' <summary>
        ''' Called by the framework to reset the theme support property to the
        ''' StrataFrame default.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub ResetThemeSupport()
            _ThemeSupport = ApplicationThemeSupport.Automatic
            Invalidate()
        End Sub

#End Region

        ''' <summary>
        ''' This property has been set to a value of false and is therefore invisible
        ''' to designers and this control should not make use of this property to be
        ''' populated by the user.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public Overloads ReadOnly Property DataBindings() As ControlBindingsCollection
            Get
                ' This is hidden from the designer so the bindings are written only once, through
                ' zDataBindings.
                Return MyBase.DataBindings
            End Get
        End Property

        ''' <summary>
        ''' Overrides the DataBindings for the purpose of the InitializeComponent.  This property is the DataBindings property and is where all of
        ''' the data bindings associated with the control should be setup within the designer.  The reason for the renaming to to ensure that there
        ''' is no conflict within the InitializeComponent method (instantiation or serialization order) with the items and the bindings.
        ''' 
        ''' For example, it prevents a binding being created before an item is created.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), Category("Data"), Description("Overrides the DataBindings for the purpose of the InitializeComponent.  This property is the DataBindings property and is where all of the data bindings associated with the control should be setup within the designer.  The reason for the renaming to to ensure that there is no conflict within the InitializeComponent method (instantiation or serialization order) with the items and the bindings.  For example, it prevents a binding being created before an item is created.")> _
        Public Shadows ReadOnly Property zDataBindings() As ControlBindingsCollection
            Get
                ' This returns the same collection as MyBase.DataBindings.
                Return MyBase.DataBindings
            End Get
        End Property

        ''' <summary>
        ''' Determines if the control will automatically adjust its height based on the height
        ''' of the elements within the control.  For example, if an item auto adjusts the column height to
        ''' account for carriage returns, then the control would automatically adjust its height to
        ''' compensate for the adjustment and vice versa.
        ''' </summary>
        ''' <value>True to automatically adjust control height, false to disable automatic adjustment</value>
        ''' <remarks>This property is read and write</remarks>
        <DefaultValue(False), Description("Determines if the control will automatically adjust its height based on the height of the elements within the control.  For example, if an item auto adjusts the column height to account for carriage returns, then the control would automatically adjust its height to compensate for the adjustment and vice versa."), Category("StrataFrame: Detail Window")> _
        Public Property AutoAdjustContolHeight() As Boolean
            Get
                Return _AutoAdjustContolHeight
            End Get
            Set(ByVal value As Boolean)
                _AutoAdjustContolHeight = value
            End Set
        End Property

        ''' <summary>
        ''' The color of the lines between the values.
        ''' </summary>
        ''' <value>The color of the horizontal lines within the control</value>
        ''' <remarks>This property is read and write.</remarks>
        <Category("StrataFrame: Detail Window"), Description("The color of the lines between the values.")> _
        Public Property LineColor() As Color
            Get
                Return _LineColor
            End Get
            Set(ByVal value As Color)
                _LineColor = value
                Invalidate()
            End Set
        End Property

        Private _ThemeSupport As ApplicationThemeSupport = ApplicationThemeSupport.Automatic
        ''' <summary>
        ''' Determines how the control will support the application theme.
        ''' </summary>
        ''' <value></value>
        ''' <returns>Theme support be lifted from global theme or have no theme support</returns>
        ''' <remarks>This property is read and write.</remarks>
        <Category("StrataFrame: Application Theme"), Description("Determines how the control will support the application theme.")> _
        Overridable Property ThemeSupport() As ApplicationThemeSupport
            Get
                Return _ThemeSupport
            End Get
            Set(ByVal value As ApplicationThemeSupport)
                _ThemeSupport = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Determines if a border will be drawn around the control.
        ''' </summary>
        ''' <value>True to draw a border, false to disable border drawing</value>
        ''' <remarks>This property is read and write.</remarks>
        <DefaultValue(True), Description("Determines if a border will be drawn around the control."), Category("StrataFrame: Detail Window")> _
        Public Property ShowBorder() As Boolean
            Get
                Return _DrawBorder
            End Get
            Set(ByVal value As Boolean)
                _DrawBorder = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' The border color drawn around of the detail window.
        ''' </summary>
        ''' <value></value>
        ''' <remarks>This property is read and write.</remarks>
        <Category("StrataFrame: Detail Window"), Description("The border color drawn around of the detail window.")> _
        Public Property BorderColor() As Color
            Get
                Return _BorderColor
            End Get
            Set(ByVal value As Color)
                _BorderColor = value
                Invalidate()
            End Set
        End Property

        Private _isVista As Boolean = My.Computer.Info.OSFullName.ToUpper.Contains("VISTA")
        ''' <summary>
        ''' The height of each row within the detail window.  Set this value to 0 for automatic height calculations.
        ''' </summary>
        ''' <value>The row height</value>
        ''' <remarks>This property is read and write.</remarks>
        <TypeConverter("VelmeNex.StrataFrame.Extensibility.RowHeightTypeConverter, VelmeNex StrataFrame Extensibility, Version=1.7.0.0, Culture=neutral, PublicKeyToken=99fe9917f71608a7"), Category("StrataFrame: Detail Window"), DefaultValue(0), Description("The height of each row within the detail window.  Set this value to 0 for automatic height calculations.")> _
        Public Property RowHeight() As Integer
            Get
                Return _RowHeight
            End Get
            Set(ByVal value As Integer)
                _RowHeight = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' The back color used within the value area (right side of the control).
        ''' </summary>
        ''' <value></value>
        ''' <remarks>This property is read and write.</remarks>
        <Category("StrataFrame: Detail Window"), Description("The back color used within the value area (right side of the control).")> _
        Public Property ValueBackColor() As Color
            Get
                Return _ValueBackColor
            End Get
            Set(ByVal value As Color)
                _ValueBackColor = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Primary gradient color used when drawing gradients within the control.
        ''' </summary>
        ''' <value>The primary gradient color</value>
        ''' <remarks>This property is read and write.</remarks>
        <Category("StrataFrame: Detail Window"), Description("Primary gradient color used when drawing gradients within the control.")> _
        Public Property PrimaryGradient() As Color
            Get
                Return _PrimaryGradient
            End Get
            Set(ByVal value As Color)
                _PrimaryGradient = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Secondary gradient color used when drawing gradients within the control.
        ''' </summary>
        ''' <value></value>
        ''' <remarks>This property is read and write.</remarks>
        <Category("StrataFrame: Detail Window"), Description("Secondary gradient color used when drawing gradients within the control.")> _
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
        ''' The width of the description column.
        ''' </summary>
        ''' <value>The width of the description column in pixels</value>
        ''' <remarks>This property is read and write.</remarks>
        <DefaultValue(150), Description("The width of the description column."), Category("StrataFrame: Detail Window")> _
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
        ''' Collection of items that will be displayed within the detail window.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks>This property is read and write.</remarks>
        <Category("StrataFrame: Detail Window"), Description("Collection of items that will be displayed within the detail window."), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public Property Items() As DetailWindowItemCollection
            Get
                Return _Items
            End Get
            Set(ByVal value As DetailWindowItemCollection)
                _Items = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' When True, uses alternate colors from the current application theme when
        ''' rendering the control.  This just produces a different or distinct difference
        ''' in the appearance of the control versus the standard theme colors.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks>This property is read and write.</remarks>
        <DefaultValue(False), Description("When True, uses alternate colors from the current application theme when rendering the control.  This just produces a different or distinct difference in the appearance of the control versus the standard theme colors."), Category("StrataFrame: Application Theme")> _
        Public Property UseAlternateThemeColors() As Boolean
            Get
                Return _UseAlternateThemeColors
            End Get
            Set(ByVal value As Boolean)
                ' The control is repainted only when the value actually changes.
                If Not value = _UseAlternateThemeColors Then
                    _UseAlternateThemeColors = value

                    Invalidate()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Allows an image to be applied to the detail window as a watermark.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        <Description("Allows an image to be applied to the detail window as a watermark."), Category("StrataFrame: Watermark")> _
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
        ''' The location that the watermark image will be rendering within the detail window.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        <Description("The location that the watermark image will be rendering within the detail window."), Category("StrataFrame: Watermark"), DefaultValue(GetType(System.Drawing.ContentAlignment), "TopLeft")> _
        Public Property WatermarkLocation() As ContentAlignment
            Get
                Return _WatermarkLocation
            End Get
            Set(ByVal value As ContentAlignment)
                _WatermarkLocation = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' The opacity of the watermark.  Valid values are between 0 and 100.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        <Description("The opacity of the watermark.  Valid values are between 0 and 100."), DefaultValue(100), Category("StrataFrame: Watermark")> _
        Public Property WatermarkOpacityPercent() As Integer
            Get
                Return _WatermarkOpacityPercent
            End Get
            Set(ByVal value As Integer)
                ' Values outside 0 to 100 are ignored, and the previous opacity is kept.
                If value >= 0 AndAlso value <= 100 Then
                    _WatermarkOpacityPercent = value
                    Invalidate()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Overriden to suppress the painting of the background so flicker is reduced
        ''' </summary>
        ''' <param name="pevent">Not used</param>
        ''' <remarks></remarks>
        Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)
            'Do nothing
        End Sub

        ''' <summary>
        ''' Sets the various properties that will be used in the drawing operations
        ''' within this control.  This makes it possible to use the current property values
        ''' regardless of whether the theme support is enabled.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub SetDrawingProperties()
            _DrawBorderColor = _BorderColor
            _DrawLineColor = _LineColor
            _DrawPrimaryGradient = _PrimaryGradient
            _DrawSecondaryGradient = _SecondaryGradient
        End Sub

        ''' <summary>
        ''' Sets the current theme related properties and also manages handling the application
        ''' theme colors.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub SetThemeProperties()
            'This subroutine essentially sets all of the appropriate border and content backgrounds
            'based on the current default theme.  PLEASE NOTE:  This subroutine actually changes the property
            'value if the theme support has been enabled.  THIS IS BY DESIGN!!!  I know from a personal sense
            'it kind of bothers me doing this but it was a decision that was made through consensus.  Fact of
            'the matter is that these news properties should be removed and contrained exclusively to theme
            'related assets.
            '
            '-- (not necessary but here is more of a change history/good description of the principles of this method)
            'For example, if the theme is set to OliveGreen and currently the theme is set to Silver, then the
            'primary gradient color, which should be a silver variant, would be changed to a olive green varient.
            'This is for support of backwards compatability for the option theme color (Themed) and to a lesser
            'degree manage the extent to which the property color remain independant of the theme color as it
            'is modified based on the user rather than just the theme.

            SetDrawingProperties()

            'Set the theme related properties
            If Not _ThemeSupport = ApplicationThemeSupport.Disabled Then
                ' With the Xml theme, the drawing colours stay as the control's own property
                ' values. Description text also uses each item's DescriptionColor in that case.
                If ApplicationTheme.Theme = ApplicationThemeName.Xml Then
                    Exit Sub
                End If

                ' The standard colours come from the header alternate entries, and lines share the
                ' gradient begin colour. The alternate colours take all four values from
                ' StatusStripGradientEnd, which gives a flat, single-colour look.
                If Not _UseAlternateThemeColors Then
                    _DrawBorderColor = ApplicationTheme.ThemeProperties.HeaderAlternateLineColor
                    _DrawLineColor = ApplicationTheme.ThemeProperties.HeaderAlternateGradientBegin
                    _DrawPrimaryGradient = ApplicationTheme.ThemeProperties.HeaderAlternateGradientBegin
                    _DrawSecondaryGradient = ApplicationTheme.ThemeProperties.HeaderAlternateGradientEnd
                Else
                    _DrawBorderColor = ApplicationTheme.ThemeProperties.StatusStripGradientEnd
                    _DrawLineColor = ApplicationTheme.ThemeProperties.StatusStripGradientEnd
                    _DrawPrimaryGradient = ApplicationTheme.ThemeProperties.StatusStripGradientEnd
                    _DrawSecondaryGradient = ApplicationTheme.ThemeProperties.StatusStripGradientEnd
                End If

                If _ThemeSupport = ApplicationThemeSupport.Automatic Then
                    Exit Sub
                End If

            End If
        End Sub

        ''' <summary>
        ''' Overriden to suppress the painting of the background so flicker is reduced
        ''' but to allow for the watermark to be drawn.
        ''' </summary>
        ''' <param name="e">The paint event arguments for the paint method</param>
        ''' <remarks></remarks>
        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            ' While an update is pending, nothing is drawn. Because background painting is also
            ' suppressed, the old pixels stay on screen until EndUpdate.
            If _SuspendDraw Then Return

            ' Theme colours are read again on every paint. Invalidating is therefore enough to
            ' pick up a theme change or a change to ThemeSupport.
            Me.SetThemeProperties()

            'Create the proper bitmap and graphics objects for manipulating the image in a double buffer type manner
            Dim TempBitMap As New Bitmap(Me.Width, Me.Height)
            Dim TempGraphicsContainer As Graphics = Graphics.FromImage(TempBitMap)
            Dim TempRect As New Rectangle(0, 0, Width, Height)

            'Start off by clearing the background with the value back color
            Dim TempBrush As New SolidBrush(_ValueBackColor)
            TempGraphicsContainer.FillRectangle(TempBrush, TempRect)

            'Draw each subcomponent in order so that they display correctly based on how the container handles 
            'Z ordering
            DrawDescriptionColumn(TempGraphicsContainer)
            ' The watermark is drawn last, so it lies over the descriptions, values, lines and
            ' border. The border is drawn after the column, so the gradient does not cover it.
            DrawBorder(TempGraphicsContainer)

            DrawWatermark(TempGraphicsContainer)

            'Render the double-buffered image
            e.Graphics.DrawImage(TempBitMap, 0, 0, TempBitMap.Width, TempBitMap.Height)

            'Clean up
            TempBrush.Dispose()
            TempBitMap.Dispose()
            TempGraphicsContainer.Dispose()
            TempRect = Nothing
        End Sub

#Region " Draw subroutines "
        ''' <summary>
        ''' Forces the control to redraw
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Redraw()
            Invalidate()
        End Sub

        ''' <summary>
        ''' Draws the border around the control.
        ''' </summary>
        ''' <param name="DrawObj"></param>
        ''' <remarks></remarks>
        Private Sub DrawBorder(ByRef DrawObj As Graphics)
            ' The rectangle is one pixel smaller than the control, so its right and bottom edges
            ' stay inside it.
            If _DrawBorder Then
                Using BorderPen As New Pen(_DrawBorderColor, 1)
                    DrawObj.DrawRectangle(BorderPen, New Rectangle(0, 0, Width - 1, Height - 1))
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Draws out the primary display area of the control which includes the description alone with its
        ''' value.
        ''' </summary>
        ''' <param name="DrawObj">The  graphics object upon which properties will be drawn.</param>
        ''' <remarks></remarks>
        Private Sub DrawDescriptionColumn(ByRef DrawObj As Graphics)
            Dim RowH As Integer 'Holds the height of the current row
            Dim y As Char 'Holds the current character of the value
            Dim x As Integer 'Holds the number of line breaks within the value
            Dim Shim As Integer = 4 'Holds the amount of white space between rows
            Dim FromPoint As New Point(0, 0)
            Dim ToPoint As New Point(_DescriptionColumnWidth, Me.Height)
            ' The gradient runs diagonally from the top-left corner to the bottom of the
            ' description column. A tall control therefore stretches the colour change over its
            ' full height.
            Dim LGB As New Drawing2D.LinearGradientBrush(FromPoint, ToPoint, _DrawPrimaryGradient, _DrawSecondaryGradient)

            Dim CurTextColor As SolidBrush 'Color that will be used for drawing descriptions
            Dim CurfntNormal As Font 'General Font that will be used in drawing operations

            Dim ShadowBrush As New SolidBrush(Color.FromArgb(128, 0, 0, 0)) 'Brush that will draw the shadow

            Dim LeftPos As Integer = 0 'Left position for which the description text should be displayed
            Dim TopPos As Integer 'Tope position for which the descripttion text should be displayed
            Dim szTemp As SizeF 'Holds information regarding the height of the strings
            Dim LastPos As Integer 'Retains the location of the last line displayed
            Dim BorderPen As New Pen(_DrawLineColor)
            Dim OutsideBorder As New Pen(_DrawBorderColor, 1)
            Dim ValTextColor As SolidBrush 'Value color
            Dim ValBackColor As SolidBrush 'Color that will be used for the value background
            ' This is the width of the value area, used for centring. It is not checked against
            ' DescriptionColumnWidth.
            Dim TotalColumnWidth As Integer = Me.Width - _DescriptionColumnWidth
            Dim TotalHeight As Integer = 4 'This will be the result that provides the calculations as to how big the container should be
            Dim ValLeft As Integer 'Position for the value to begin being drawn

            ' The shadow is lighter, with alpha 80 instead of 128, when the operating system name
            ' contains "VISTA". That name is checked once, when the control is created.
            If _isVista Then
                ShadowBrush.Dispose()
                ShadowBrush = New SolidBrush(Color.FromArgb(80, 0, 0, 0))
            End If

            'Draw the description column
            DrawObj.FillRectangle(LGB, New Rectangle(0, 0, _DescriptionColumnWidth, Me.Height))
            DrawObj.DrawLine(OutsideBorder, _DescriptionColumnWidth, 0, _DescriptionColumnWidth, Me.Height)

            For Each Item As DetailWindowItem In _Items
                ' Descriptions are always drawn bold. Values use this bold font too only when
                ' ValueBold is set.
                CurfntNormal = New Font(Me.Font, FontStyle.Bold)
                'Determine the text color to be used
                If _ThemeSupport = ApplicationThemeSupport.Disabled OrElse ApplicationTheme.Theme = ApplicationThemeName.Xml Then
                    CurTextColor = New SolidBrush(Item.DescriptionColor)
                Else
                    If Not _UseAlternateThemeColors Then
                        CurTextColor = New SolidBrush(ApplicationTheme.ThemeProperties.ThemedDetailWindowDescriptionTextColor)
                    Else
                        CurTextColor = New SolidBrush(ApplicationTheme.ThemeProperties.StatusStripNormalTextColor)
                    End If
                End If

                'Colors that will be used within the value column
                ValTextColor = New SolidBrush(Item.ValueColor)
                ValBackColor = New SolidBrush(Item.ValueBackColor)

                'Figure out what the current row height should be.  If a row height has not been specified, then 
                szTemp = DrawObj.MeasureString(Item.Description, CurfntNormal)

                ' A RowHeight of 0, or one smaller than the measured height of the bold
                ' description text, falls back to that measured height, so a row is never shorter
                ' than its description. For example, a measured height of 13.8 gives RowH 14, and
                ' RowHeight 20 gives 20.
                If _RowHeight = 0 OrElse _RowHeight < szTemp.Height Then 'calculate the row height based on the
                    'current font measurement.
                    RowH = Convert.ToInt32(szTemp.Height)
                Else
                    'The row height has been specified and therefore should be enforced.  To ensure that items don't
                    'collide into one another row heights override everything but must be at least the size of the
                    'display font.
                    RowH = _RowHeight
                End If

                'Now that the current height is known center the current description string
                LeftPos = Convert.ToInt32(_DescriptionColumnWidth - szTemp.Width - 4.0!)
                ' TopPos is worked out before any line-break growth, so multi-line values start at
                ' the top of their row and are not centred. Shim holds the running top of the
                ' current row: it is 4 for the first row and grows by RowH + 4 after each row.
                TopPos = Convert.ToInt32((RowH - szTemp.Height) / 2.0!)
                TopPos = TopPos + Shim

                'Figure out what the image size will be and vertically center the item on the row
                'First, check for CrLf information
                Dim vItemValue As String = Item.Value.Replace(vbCrLf, vbCr)

                'Now count up the number of CrLf combos or the new char
                If vItemValue.Contains(vbCr) OrElse vItemValue.Contains(vbLf) Then
                    'Adjust the height of the row based on the number of crlf conditionals that
                    x = 0 'holds the counter for the number of CRLF occurances
                    For Each y In vItemValue
                        If y.Equals(ControlChars.Cr) OrElse y.Equals(ControlChars.Lf) Then
                            x = x + 1
                        End If
                    Next

                    'Now adjust the height of row
                    RowH = RowH + (RowH * x)
                End If

                'Last check to ensure that the row height wasn't shrunk
                If RowH < _RowHeight Then
                    TotalHeight = TotalHeight + _RowHeight
                Else
                    TotalHeight = TotalHeight + RowH
                End If

                TotalHeight = TotalHeight + 4 'Add in padding of 4 to the bottom of the row

                'Display the string
                'For the shadow
                If Item.DescriptionShadow Then
                    DrawObj.DrawString(Item.Description, CurfntNormal, ShadowBrush, LeftPos + 1, TopPos + 1)
                End If

                DrawObj.DrawString(Item.Description, CurfntNormal, CurTextColor, LeftPos, TopPos)

                'Use the regular font for the value unless it should be bold
                If Not Item.ValueBold Then
                    CurfntNormal.Dispose()
                    CurfntNormal = Me.Font
                End If

                'Draw the background for the value field
                DrawObj.FillRectangle(ValBackColor, _DescriptionColumnWidth + 1, LastPos + 1, Me.Width - _DescriptionColumnWidth - 2, Convert.ToInt32(Shim + RowH + 2.0) - (LastPos + 1))

                'Draw out the value based on the justification passed
                szTemp = DrawObj.MeasureString(Item.Value, CurfntNormal) 'Determine the starting location of the string

                ' Left and Center start 4 pixels inside the value column. Right ends 4 pixels
                ' before the right edge, or before DescriptionColumnWidth + ValueMaxWidth when
                ' ValueMaxWidth is positive. For Center with Width 464, a column of 150 and text
                ' 100 wide: 154 + Floor((314 - 100) / 2) = 261.
                Select Case Item.ValueTextAlignment
                    Case HorizontalAlignment.Left
                        ValLeft = _DescriptionColumnWidth + 4
                    Case HorizontalAlignment.Right
                        If Item.ValueMaxWidth > 0 Then
                            ValLeft = _DescriptionColumnWidth + Item.ValueMaxWidth - Convert.ToInt32(szTemp.Width + 4.0!)
                        Else
                            ValLeft = Me.Width - Convert.ToInt32(szTemp.Width + 4.0!)
                        End If
                    Case HorizontalAlignment.Center
                        ValLeft = _DescriptionColumnWidth + 4
                        ValLeft = ValLeft + CInt(Math.Floor((TotalColumnWidth - szTemp.Width) / 2.0!))
                End Select

                DrawObj.DrawString(Item.Value, CurfntNormal, ValTextColor, ValLeft, TopPos)

                'Draw the baseline that will seperate this value from the next one
                LastPos = Convert.ToInt32(Shim + RowH + 2.0)
                DrawObj.DrawLine(BorderPen, 1, LastPos, Me.Width - 2, LastPos)

                Shim = Shim + (RowH + 4) 'Increment the amount of white space for the next row

                'Release the resources for the next iteration
                CurTextColor.Dispose()
                ValTextColor.Dispose()
                ValBackColor.Dispose()
                If Not CurfntNormal Is Me.Font Then
                    CurfntNormal.Dispose()
                End If
            Next

            ' The height follows the rows only at run time, so painting in the designer never
            ' rewrites the size stored on the form. TotalHeight starts at 4 and adds each row
            ' height plus 4. For example, two rows of 14 give 4 + 18 + 18 = 40, so Height becomes
            ' 39. A change of Height raises Resize, and that handler invalidates, so one more
            ' paint follows at the new size.
            If Me._AutoAdjustContolHeight AndAlso Not DesignMode Then
                Me.Height = TotalHeight - 1
            End If

            OutsideBorder.Dispose()
            BorderPen.Dispose()

            'Cleanup
            LGB.Dispose()
            ShadowBrush.Dispose()
        End Sub

        ''' <summary>
        ''' Handles the drawing of the watermark
        ''' </summary>
        ''' <param name="dc">The DC</param>
        ''' <remarks></remarks>
        Private Sub DrawWatermark(ByVal dc As Graphics)
            Dim x As Integer = 0
            Dim y As Integer = 0

            ' Nothing is drawn when no watermark image is set.
            If _WatermarkImage Is Nothing Then Exit Sub

            'Calculate the proper coordinates
            Select Case _WatermarkLocation
                Case ContentAlignment.TopLeft
                    x = 4
                    y = 4
                Case ContentAlignment.TopCenter
                    x = CInt(Math.Floor((Me.Width - _WatermarkImage.Width) / 2.0))
                    y = 4
                Case ContentAlignment.TopRight
                    ' Right and bottom placements keep a 4 pixel margin plus 1 pixel for the
                    ' border drawn at Width - 1. With Width 464 and an image 32 wide, x is 427;
                    ' centred, x is Floor((464 - 32) / 2) = 216. An image larger than the control
                    ' gets a negative offset.
                    x = Me.Width - 4 - 1 - _WatermarkImage.Width
                    y = 4
                Case ContentAlignment.MiddleLeft
                    x = 4
                    y = CInt(Math.Floor((Me.Height - _WatermarkImage.Height) / 2.0))
                Case ContentAlignment.MiddleCenter
                    x = CInt(Math.Floor((Me.Width - _WatermarkImage.Width) / 2.0))
                    y = CInt(Math.Floor((Me.Height - _WatermarkImage.Height) / 2.0))
                Case ContentAlignment.MiddleRight
                    x = Me.Width - 4 - 1 - _WatermarkImage.Width
                    y = CInt(Math.Floor((Me.Height - _WatermarkImage.Height) / 2.0))
                Case ContentAlignment.BottomLeft
                    x = 4
                    y = Me.Height - 4 - 1 - _WatermarkImage.Height
                Case ContentAlignment.BottomCenter
                    x = CInt(Math.Floor((Me.Width - _WatermarkImage.Width) / 2.0))
                    y = Me.Height - 4 - 1 - _WatermarkImage.Height
                Case ContentAlignment.BottomRight
                    x = Me.Width - 4 - 1 - _WatermarkImage.Width
                    y = Me.Height - 4 - 1 - _WatermarkImage.Height
            End Select

            'Make sure the opacity is correct
            Dim cm As New System.Drawing.Imaging.ColorMatrix
            ' The alpha entry of the colour matrix scales the image's transparency. For example,
            ' 75 percent gives 0.75 and 0 makes the watermark invisible.
            cm.Matrix33 = CSng(_WatermarkOpacityPercent / 100.0) 'opacity from 0 to 1

            Dim Att As New System.Drawing.Imaging.ImageAttributes
            Att.SetColorMatrix(cm)

            'Draw it into the proper coordinates on the control
            dc.DrawImage(_WatermarkImage, New Rectangle(x, y, _WatermarkImage.Width, _WatermarkImage.Height), 0, 0, _WatermarkImage.Width, _WatermarkImage.Height, GraphicsUnit.Pixel, Att)

            'Cleanup
            Att.Dispose()
        End Sub
#End Region

        Public Sub ResetAllValues()
            ResetAllValues("...")
        End Sub

        Public Sub ResetAllValues(ByVal ReplacementValue As String)
            'Resets all values within the control to ... or the specified replacement value
            BeginUpdate()

            For Each item As DetailWindowItem In _Items
                item.Value = ReplacementValue
            Next

            EndUpdate()
        End Sub

        Public Sub BeginUpdate()
            ' This is a single flag, not a counter. Any EndUpdate, including the one inside
            ' ResetAllValues, turns drawing back on even when an outer BeginUpdate is still open.
            _SuspendDraw = True
        End Sub

        Public Sub EndUpdate()
            _SuspendDraw = False
            Invalidate()
        End Sub

        ''' <summary>
        ''' Adding, removing or changing items triggers a repaint.
        ''' </summary>
        Private Sub _Items_CollectionContentsChanged() Handles _Items.CollectionContentsChanged
            Invalidate()
        End Sub

        ''' <summary>
        ''' A resize needs a full redraw, because positions depend on Width and Height.
        ''' </summary>
        Private Sub ThemedDetailWindow_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
            'Force the control to redraw when the control size is changed.
            Invalidate()
        End Sub

        ''' <summary>
        ''' The form that is going to be requesting to load the initialization
        ''' information.  This can be called early or late by the initiating form
        ''' but should be set on form load based on the current active form at the
        ''' time that the control initialization information is called.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        Public Property ParentContainer() As IContainerControl Implements IInitOnFormLoad.ParentContainer
            Get
                Try
                    ' In the designer, the container is taken from the designer host the first
                    ' time it is needed. A root that is this control, or a root that does not
                    ' implement IContainerControl, leaves it as Nothing. Any exception leaves the
                    ' stored value as it is.
                    If _ParentContainer Is Nothing AndAlso Me.DesignMode Then
                        Dim Host As IDesignerHost = DirectCast(Me.GetService(GetType(IDesignerHost)), IDesignerHost)

                        If Not Host Is Nothing Then
                            If Array.IndexOf(Host.RootComponent.GetType.GetInterfaces(), GetType(IContainerControl)) <= -1 AndAlso Not Host.RootComponent Is Me Then
                                _ParentContainer = Nothing
                            ElseIf Host.RootComponent Is Me Then
                                _ParentContainer = Nothing
                            Else
                                _ParentContainer = CType(Host.RootComponent, IContainerControl)
                            End If
                        End If
                    End If
                Catch ex As Exception
                    'Do nothing
                End Try

                Return Me._ParentContainer
            End Get
            Set(ByVal value As IContainerControl)
                ' Registration for form-load initialization happens only at run time and only for
                ' a non-null container. In the designer, the value is only stored.
                If Not Me.DesignMode AndAlso Not value Is Nothing Then
                    value.AddObjectToInitOnLoad(Me)
                End If

                _ParentContainer = value
            End Set
        End Property

        Public Property InitializationPriority() As Integer Implements StrataFrame.UI.IInitOnFormLoad.InitializationPriority
            Get
                Return _InitializationPriority
            End Get
            Set(ByVal value As Integer)
                _InitializationPriority = value
            End Set
        End Property

        Public Event ParentFormLoading() Implements StrataFrame.UI.IInitOnFormLoad.ParentFormLoading

        Private Sub RaiseParentFormLoadingEvent() Implements StrataFrame.UI.IInitOnFormLoad.RaiseParentFormLoadingEvent
            RaiseEvent ParentFormLoading()
        End Sub

        ''' <summary>
        ''' Executes all of the initialization code that needs to be run after
        ''' the form is loaded and therefore allows much of the initialization to be done
        ''' asynchronously rather than have the form delayed from appearing.
        ''' </summary>
        ''' <remarks>All initialization code should occur within the
        ''' InitializeObject method which should be called from the loading event of the form.</remarks>
        Protected Sub InitializeObject()
            ' Each item is localized when the parent form loads and not in the constructor.
            For Each item As DetailWindowItem In _Items
                Localization.SetLocalizationOnControl(item)
            Next
        End Sub

        Private Sub IInitOnFormLoad_InitializeObject() Implements IInitOnFormLoad.InitializeObject
            Me.InitializeObject()
        End Sub


#Region " Custom type descriptor implementation "
        Private Function GetAttributes() As System.ComponentModel.AttributeCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetAttributes
            ' The True argument makes TypeDescriptor skip this class's own ICustomTypeDescriptor.
            ' Without it, each of these calls would re-enter this implementation and never return.
            ' This applies to every call in this region.
            Return System.ComponentModel.TypeDescriptor.GetAttributes(Me, True)
        End Function

        Private Function GetClassName() As String Implements System.ComponentModel.ICustomTypeDescriptor.GetClassName
            Return System.ComponentModel.TypeDescriptor.GetClassName(Me, True)
        End Function

        Private Function GetComponentName() As String Implements System.ComponentModel.ICustomTypeDescriptor.GetComponentName
            Return System.ComponentModel.TypeDescriptor.GetComponentName(Me, True)
        End Function

        Private Function GetConverter() As System.ComponentModel.TypeConverter Implements System.ComponentModel.ICustomTypeDescriptor.GetConverter
            Return System.ComponentModel.TypeDescriptor.GetConverter(Me, True)
        End Function

        Private Function GetDefaultEvent() As System.ComponentModel.EventDescriptor Implements System.ComponentModel.ICustomTypeDescriptor.GetDefaultEvent
            Return System.ComponentModel.TypeDescriptor.GetDefaultEvent(Me, True)
        End Function

        Private Function GetDefaultProperty() As System.ComponentModel.PropertyDescriptor Implements System.ComponentModel.ICustomTypeDescriptor.GetDefaultProperty
            Return System.ComponentModel.TypeDescriptor.GetDefaultProperty(Me, True)
        End Function

        Private Function GetEditor(ByVal editorBaseType As System.Type) As Object Implements System.ComponentModel.ICustomTypeDescriptor.GetEditor
            Return System.ComponentModel.TypeDescriptor.GetEditor(Me, editorBaseType, True)
        End Function

        Private Function GetEvents(ByVal attributes() As System.Attribute) As System.ComponentModel.EventDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetEvents
            Return System.ComponentModel.TypeDescriptor.GetEvents(Me, attributes, True)
        End Function

        Private Function GetEvents() As System.ComponentModel.EventDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetEvents
            Return System.ComponentModel.TypeDescriptor.GetEvents(Me, True)
        End Function

        ''' <summary>
        ''' The designer grid receives the normal properties, followed by one extra descriptor for
        ''' each item. Items are added only when no filter is passed or the filter holds
        ''' Browsable(True). Any other filter returns only the normal properties.
        ''' </summary>
        Private Function ICustomTypeDescriptor_GetProperties(ByVal attributes() As System.Attribute) As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties
            'Get the starting list of properties
            Dim TempCollection As PropertyDescriptorCollection = _
                System.ComponentModel.TypeDescriptor.GetProperties(Me, attributes, True)

            'If the collection contains the browsable attribute then allow it to be populated
            Dim FoundBrowsable As Boolean = False

            If Not attributes Is Nothing Then
                For Each attr As Attribute In attributes
                    Dim BA As BrowsableAttribute = TryCast(attr, BrowsableAttribute)
                    If Not BA Is Nothing AndAlso BA.Browsable Then
                        FoundBrowsable = True
                    End If
                Next
            Else
                FoundBrowsable = True
            End If

            If FoundBrowsable Then
                'Otherwise setup the customized properties and append them to the collection
                Dim CustomProperties As New List(Of PropertyDescriptor) _
                    (TempCollection.Count + _Items.Count)

                For Each descriptor As PropertyDescriptor In TempCollection
                    CustomProperties.Add(descriptor)
                Next

                'Now populate the custom properites based on the collection of items
                For Each DWI As DetailWindowItem In _Items
                    CustomProperties.Add(New DetailWindowItem.Descriptor(DWI))
                Next

                TempCollection = New PropertyDescriptorCollection(CustomProperties.ToArray)
            End If

            'Return the cleaned up properties
            Return TempCollection
        End Function

        Private Function GetProperties() As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties
            Return ICustomTypeDescriptor_GetProperties(Nothing)
        End Function

        Private Function GetPropertyOwner(ByVal pd As System.ComponentModel.PropertyDescriptor) As Object Implements System.ComponentModel.ICustomTypeDescriptor.GetPropertyOwner
            ' Every descriptor, including the per-item ones, reports this control as its owner.
            ' Item descriptors are therefore read and written through the control.
            Return Me
        End Function

#End Region

        Public Sub OnApplicationThemeChanged(ByVal properties As ApplicationThemeProperties) Implements IThemeChangedWatcher.OnApplicationThemeChanged
            ' Colours are worked out again at paint time, so a redraw is all a theme change needs.
            Me.Invalidate()
        End Sub
    End Class
End Namespace
