' Draws a two-column detail panel: bold descriptions right-aligned on a gradient column at the
' left, each item's value in the area to the right, and a separator line under each row, with an
' optional border and a semi-transparent watermark. Each paint goes from OnPaint to
' SetThemeProperties, which fills the shared _Draw* colour fields, then through the fill,
' description column, border and watermark steps into an off-screen bitmap that is copied to the
' screen once. Property setters, item collection changes, resizes and theme changes all call
' Invalidate, while BeginUpdate and EndUpdate bracket batch edits so nothing is painted in
' between. The control also adds one property descriptor per item for the property grid, and it
' localizes its items when the parent form runs its load-time initialization.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging

Namespace UI.Windows.Forms
<System.Drawing.ToolboxBitmap(GetType(VelmeNex.StrataFrame.IconFinder), "ThemedDetailWindow.bmp")> _
Partial Public Class ThemedDetailWindow
    Implements IInitOnFormLoad, ICustomTypeDescriptor, IThemeChangedWatcher

#Region " Variables "

    ''' <summary>
    ''' Top margin of the first row, and the gap between the description text and the column edge,
    ''' in pixels.
    ''' </summary>
    Private Const Buffer As Integer = 4
    Private Const TD_THEMES As String = "StrataFrame: Application Theme"
    Private Const TD_WATERMARK As String = "StrataFrame: Watermark"
    Private _AutoAdjustContolHeight As Boolean = False
    Protected _BorderColor As Color = SystemColors.MenuHighlight
    Private _DescriptionColumnWidth As Integer = 150
    Protected _DrawBorder As Boolean = True
    ''' <summary>
    ''' Evaluated once per instance. DrawDescriptionColumn uses it to choose a lighter shadow alpha,
    ''' 80 instead of 128.
    ''' </summary>
    Private _isVista As Boolean = UIBasics.IsVista()
    ''' <summary>
    ''' WithEvents keeps the CollectionContentsChanged handler attached to whatever collection the
    ''' Items setter assigns, so replacing the collection still triggers repaints.
    ''' </summary>
    Private WithEvents _Items As New DetailWindowItemCollection()
    Private _LineColor As Color = SystemColors.MenuHighlight
    Protected _PrimaryGradient As Color = SystemColors.MenuHighlight
    ''' <summary>
    ''' Zero means each row takes the measured height of its description text. A positive value is a
    ''' minimum that taller text can exceed.
    ''' </summary>
    Private _RowHeight As Integer = 0
    Protected _SecondaryGradient As Color = SystemColors.GradientInactiveCaption
    ''' <summary>
    ''' While True, OnPaint draws nothing at all. BeginUpdate sets it and EndUpdate clears it. It is
    ''' a plain flag, so a single EndUpdate ends any number of BeginUpdate calls.
    ''' </summary>
    Private _SuspendDraw As Boolean = False
    Private _ThemeSupport As ApplicationThemeSupport = ApplicationThemeSupport.Two
    Private _UseAlternateThemeColors As Boolean = False
    Protected _ValueBackColor As Color = SystemColors.Window
    Private _WatermarkImage As Image = Nothing
    Private _WatermarkLocation As ContentAlignment = ContentAlignment.TopLeft
    Private _WatermarkOpacityPercent As Integer = 100

#End Region

#Region " Constructor "

    Public Sub New()

        ' Setup the control...
        Me.InitializeComponent()
        ' Registration means OnApplicationThemeChanged is called when the application theme
        ' changes, so the control repaints with the new theme colours.
        ApplicationTheme.AddControlToThemeChangedCollection(Me)

    End Sub

#End Region

#Region " Property Pages "

#Region " Serialization "
    ''' <summary>
    ''' The designer finds the ShouldSerializeX and ResetX pairs in this region by name through
    ''' reflection, which is why they can stay private. Each one compares against the same default
    ''' that the matching field is initialized with.
    ''' </summary>
    Private Function ShouldSerializeWatermarkImage() As Boolean
        Return Not _WatermarkImage Is Nothing
    End Function

    Private Sub ResetWatermarkImage()
        _WatermarkImage = Nothing
        Invalidate()
    End Sub

    Private Sub ResetValueBackColor()
        _ValueBackColor = SystemColors.Window
        Invalidate()
    End Sub

    Private Function ShouldSerializeValueBackColor() As Boolean
        Return _ValueBackColor <> SystemColors.Window
    End Function

    ''' <summary>
    ''' An empty collection writes no item code into InitializeComponent.
    ''' </summary>
    Private Function ShouldSerializeItems() As Boolean
        Return _Items.Count > 0
    End Function

    Private Sub ResetLineColor()
        _LineColor = SystemColors.MenuHighlight
    End Sub

    Private Sub ResetItems()
        _Items.Clear()
        Invalidate()
    End Sub

    Protected Function ShouldSerializeLineColor() As Boolean
        Return _LineColor <> SystemColors.MenuHighlight
    End Function

    Protected Function ShouldSerializePrimaryGradient() As Boolean
        Return _PrimaryGradient <> SystemColors.MenuHighlight
    End Function

    Private Sub ResetPrimaryGradient()
        _PrimaryGradient = SystemColors.MenuHighlight
        Invalidate()
    End Sub

    Protected Function ShouldSerializeSecondaryGradient() As Boolean
        Return _SecondaryGradient <> SystemColors.GradientInactiveCaption
    End Function

    Private Sub ResetSecondaryGradient()
        _SecondaryGradient = SystemColors.GradientInactiveCaption
        Invalidate()
    End Sub

    Protected Function ShouldSerializeBorderColor() As Boolean
        Return _BorderColor <> SystemColors.MenuHighlight
    End Function

    Private Sub ResetBorderColor()
        _BorderColor = SystemColors.MenuHighlight
        Invalidate()
    End Sub

    Private Function ShouldSerializeThemeSupport() As Boolean
        Return (Not _ThemeSupport = ApplicationThemeSupport.Two)
    End Function

    Private Sub ResetThemeSupport()
        _ThemeSupport = ApplicationThemeSupport.Two
        Invalidate()
    End Sub
#End Region

    ''' <summary>
    ''' Shadowed and hidden from both the grid and serialization. The base collection is still
    ''' reachable through zDataBindings, which is the one the designer writes out.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public Shadows ReadOnly Property DataBindings() As System.Windows.Forms.ControlBindingsCollection
        Get
            Return MyBase.DataBindings
        End Get
    End Property

    <Category("Data"), _
    Description("Overrides the DataBindings for the purpose of the " & _
        "InitializeComponent.  This property is the DataBindings property and " & _
        "is where all of the data bindings associated with the control should " & _
        "be setup within the designer.  The reason for the renaming to to " & _
        "ensure that there is no conflict within the InitializeComponent " & _
        "method (instantiation or serialization order) with the items and the " & _
        "bindings.  For example, it prevents a binding being created before an " & _
        "item is created."), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> Public ReadOnly Property zDataBindings() As System.Windows.Forms.ControlBindingsCollection
        Get
            ' Returns the same collection as DataBindings. Only the exposed name and the
            ' serialization attributes differ.
            Return MyBase.DataBindings
        End Get
    End Property

    <Category("StrataFrame: Detail Window"), _
     DefaultValue(False), _
     Description("Determines if the control will automatically adjust its " & _
        "height based on the height of the elements within the control.  " & _
        "For example, if an item auto adjusts the column height to account " & _
        "for carriage returns, then the control would automatically adjust " & _
        "its height to compensate for the adjustment and vice versa.")> _
    Public Property AutoAdjustContolHeight() As Boolean
        Get
            ' Only read at the end of DrawDescriptionColumn, where it resizes the control to fit
            ' its rows outside the designer.
            Return _AutoAdjustContolHeight
        End Get
        Set(ByVal Value As Boolean)
            _AutoAdjustContolHeight = Value
        End Set
    End Property

    <Category("StrataFrame: Detail Window"), _
    Description("The color of the lines between the values.")> _
    Public Property LineColor() As Color
        Get
            Return _LineColor
        End Get

        Set(ByVal Value As Color)
            _LineColor = Value
            Invalidate()
        End Set
    End Property

    <Category(TD_THEMES), _
    Description("Determines how the control will support the application theme.")> _
    Public Overridable Property ThemeSupport() As ApplicationThemeSupport
        Get
            Return _ThemeSupport
        End Get
        Set(ByVal Value As ApplicationThemeSupport)
            _ThemeSupport = Value
            Invalidate()
        End Set
    End Property

    <Category("StrataFrame: Detail Window"), _
    DefaultValue(True), _
    Description("Determines if a border will be drawn around the control.")> _
    Public Property ShowBorder() As Boolean
        Get
            Return _DrawBorder
        End Get
        Set(ByVal Value As Boolean)
            _DrawBorder = Value
            Invalidate()
        End Set
    End Property

    <Category("StrataFrame: Detail Window"), _
    Description("The border color drawn around of the detail window.")> _
    Public Property BorderColor() As Color
        Get
            Return _BorderColor
        End Get
        Set(ByVal Value As Color)
            _BorderColor = Value
            Invalidate()
        End Set
    End Property

    <Category("StrataFrame: Detail Window"), _
    DefaultValue(0), _
    Description("The height of each row within the detail window.  " & _
        "Set this value to 0 for automatic height calculations."), _
    TypeConverter("VelmeNex.StrataFrame.Extensibility.RowHeightTypeConverter, VelmeNex StrataFrame Extensibility, Version=1.8.2026.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7")> _
    Public Property RowHeight() As Integer
        Get
            ' Setting this does not change the control's own height directly. It changes row
            ' heights, which only resize the control when AutoAdjustContolHeight is on.
            Return _RowHeight
        End Get
        Set(ByVal Value As Integer)
            _RowHeight = Value
            Invalidate()
        End Set
    End Property

    <Category("StrataFrame: Detail Window"), _
    Description("The back color used within the value area (right side of the control).")> _
    Public Property ValueBackColor() As Color
        Get
            Return _ValueBackColor
        End Get
        Set(ByVal Value As Color)
            _ValueBackColor = Value
            Invalidate()
        End Set
    End Property

    <Category("StrataFrame: Detail Window"), _
    Description("Primary gradient color used when drawing gradients within the control.")> _
    Public Property PrimaryGradient() As Color
        Get
            Return _PrimaryGradient
        End Get
        Set(ByVal Value As Color)
            _PrimaryGradient = Value
            Invalidate()
        End Set
    End Property

    <Category("StrataFrame: Detail Window"), _
    Description("Secondary gradient color used when drawing gradients within the control.")> _
    Public Property SecondaryGradient() As Color
        Get
            Return _SecondaryGradient
        End Get
        Set(ByVal Value As Color)
            _SecondaryGradient = Value
            Invalidate()
        End Set
    End Property

    <Category("StrataFrame: Detail Window"), _
    Description("The width of the description column."), _
    DefaultValue(150)> _
    Public Property DescriptionColumnWidth() As Integer
        Get
            Return _DescriptionColumnWidth
        End Get
        Set(ByVal Value As Integer)
            ' Also sets where the value column starts. Every x position in DrawDescriptionColumn
            ' is measured from this width.
            _DescriptionColumnWidth = Value
            Invalidate()
        End Set
    End Property

    <Category("StrataFrame: Detail Window"), _
    Description("Collection of items that will be displayed within the detail window."), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Public Property Items() As DetailWindowItemCollection
        Get
            Return _Items
        End Get
        Set(ByVal Value As DetailWindowItemCollection)
            ' The new collection is not checked for Nothing. Through WithEvents the change handler
            ' moves to the new instance.
            _Items = Value
            Invalidate()
        End Set
    End Property

    <Category(TD_THEMES), _
    Description("When True, uses alternate colors from the current application " & _
        "theme when rendering the control.  This just produces a different or " & _
        "distinct difference in the appearance of the control versus the " & _
        "standard theme colors."), _
    DefaultValue(False)> _
    Public Property UseAlternateThemeColors() As Boolean
        Get
            Return _UseAlternateThemeColors
        End Get
        Set(ByVal Value As Boolean)
            ' Repaints only on an actual change.
            If Value <> _UseAlternateThemeColors Then
                _UseAlternateThemeColors = Value
                Invalidate()
            End If
        End Set
    End Property

    <Category(TD_WATERMARK), _
    Description("Allows an image to be applied to the detail window as a watermark.")> _
    Public Property WatermarkImage() As Image
        Get
            Return _WatermarkImage
        End Get
        Set(ByVal Value As Image)
            _WatermarkImage = Value
            Invalidate()
        End Set
    End Property

    <Category(TD_WATERMARK), _
    Description("The location that the watermark image will be rendering within the detail window."), _
    DefaultValue(GetType(ContentAlignment), "TopLeft")> _
    Public Property WatermarkLocation() As ContentAlignment
        Get
            Return _WatermarkLocation
        End Get
        Set(ByVal Value As ContentAlignment)
            _WatermarkLocation = Value
            Invalidate()
        End Set
    End Property

    <Category(TD_WATERMARK), _
    Description("The opacity of the watermark.  Valid values are between 0 and 100."), _
   DefaultValue(100)> _
    Public Property WatermarkOpacityPercent() As Integer
        Get
            Return _WatermarkOpacityPercent
        End Get
        Set(ByVal Value As Integer)
            ' Values outside 0 to 100 are ignored silently, and the previous opacity is kept.
            If Value >= 0 AndAlso Value <= 100 Then
                _WatermarkOpacityPercent = Value
                Invalidate()
            End If
        End Set
    End Property

#End Region

#Region " Paint Methods "

    ''' <summary>
    ''' Left empty so the background is never erased separately. OnPaint covers the whole client
    ''' area with its bitmap, so the screen receives only the finished frame.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)
    End Sub

    ''' <summary>
    ''' Colours actually used for one paint. They are refilled by SetThemeProperties at the start of
    ''' every OnPaint, and read by DrawBorder and DrawDescriptionColumn.
    ''' </summary>
    Dim _DrawBorderColor As Color
    Dim _DrawLineColor As Color
    Dim _DrawPrimaryGradient As Color
    Dim _DrawSecondaryGradient As Color

    Private Sub SetDrawingProperties()
        _DrawBorderColor = _BorderColor
        _DrawLineColor = _LineColor
        _DrawPrimaryGradient = _PrimaryGradient
        _DrawSecondaryGradient = _SecondaryGradient
    End Sub

    ''' <summary>
    ''' Starts from the user-set colours and keeps them when ThemeSupport is Zero or the theme is
    ''' Classic. Otherwise all four colours are replaced with theme colours.
    ''' </summary>
    Private Sub SetThemeProperties()

        'Set defaults
        SetDrawingProperties()

        If _ThemeSupport <> ApplicationThemeSupport.Zero AndAlso _
            ApplicationTheme.Theme <> ApplicationThemeName.Classic Then

            If Not _UseAlternateThemeColors Then
                _DrawBorderColor = ApplicationTheme.ThemeProperties.HeaderAlternateLineColor
                _DrawLineColor = ApplicationTheme.ThemeProperties.HeaderAlternateGradientBegin
                _DrawPrimaryGradient = ApplicationTheme.ThemeProperties.HeaderAlternateGradientBegin
                _DrawSecondaryGradient = ApplicationTheme.ThemeProperties.HeaderAlternateGradientEnd
            Else
                ' The alternate scheme uses one status-strip colour for all four values, so the
                ' description gradient comes out as a flat fill and the lines match the border.
                _DrawBorderColor = ApplicationTheme.ThemeProperties.StatusStripGradientEnd
                _DrawLineColor = ApplicationTheme.ThemeProperties.StatusStripGradientEnd
                _DrawPrimaryGradient = ApplicationTheme.ThemeProperties.StatusStripGradientEnd
                _DrawSecondaryGradient = ApplicationTheme.ThemeProperties.StatusStripGradientEnd
            End If
        End If

    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)

        ' The drawing order matters. The value background is laid first, the description column
        ' and row lines next, then the border, and the watermark last so it is blended over
        ' everything.
        If Not _SuspendDraw Then
            SetThemeProperties()
            ' The bitmap and its Graphics are created per paint at the current size and disposed
            ' after being copied to the screen.
            Dim bufferImage As Bitmap = New Bitmap(Width, Height)
            Dim dc As Graphics = Graphics.FromImage(bufferImage)
            Dim ControlFace As New Rectangle(0, 0, Width, Height)
            Dim ValueFace As New SolidBrush(_ValueBackColor)
            dc.FillRectangle(ValueFace, ControlFace)
            DrawDescriptionColumn(dc)
            DrawBorder(dc)
            DrawWatermark(dc)

            e.Graphics.DrawImage(bufferImage, 0, 0, bufferImage.Width, bufferImage.Height)

            ValueFace.Dispose()
            bufferImage.Dispose()
            dc.Dispose()
            ControlFace = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Public entry point for a repaint. It only invalidates, so the drawing happens later in
    ''' OnPaint.
    ''' </summary>
    Public Sub Redraw()
        Invalidate()
    End Sub

    Private Sub DrawBorder(ByRef DrawObj As Graphics)

        If _DrawBorder Then
            Dim BorderPen As Pen = New Pen(_DrawBorderColor, 1)
            ' Width - 1 and Height - 1 keep the one-pixel pen inside the client area on the right
            ' and bottom edges.
            DrawObj.DrawRectangle(BorderPen, New Rectangle(0, 0, Width - 1, Height - 1))
            BorderPen.Dispose()
        End If

    End Sub

    Private Sub DrawDescriptionColumn(ByRef DrawObj As Graphics)

        ' The gradient runs diagonally from the top-left corner to the column's bottom-right
        ' corner, not purely vertically.
        Dim DescriptionColumnFace As LinearGradientBrush = New LinearGradientBrush(New Point(0, 0), New Point(_DescriptionColumnWidth, Height), _DrawPrimaryGradient, _DrawSecondaryGradient)
        Dim DescriptionColumnForeBrush As SolidBrush
        Dim DescriptionColumnBackBrush As SolidBrush = New SolidBrush(Color.FromArgb(128, 0, 0, 0))
        Dim ValueForeBrush As SolidBrush
        Dim DetailWindowItemValue As DetailWindowItem
        Dim NextDrawYStart As Integer = Buffer
        Dim ValueXPointStart As Integer = 0
        Dim ValueYPointStart As Integer
        Dim CurrentItemHeight As Integer
        Dim FontBold As Font
        Dim LineYEnd As Integer
        Dim LinePen As Pen = New Pen(_DrawLineColor)
        Dim BorderPen As Pen = New Pen(_DrawBorderColor, 1)
        Dim ValueColumnWidth As Integer = Width - _DescriptionColumnWidth
        Dim ValueXPointDrawStart As Integer
        Dim ValueBackBrush As SolidBrush
        Dim TotalHeight As Integer = Buffer
        Dim DrawSizeF As SizeF

        ' The shadow brush starts at alpha 128. On Vista it is swapped for alpha 80, and the first
        ' brush is disposed before the reassignment so it is not leaked.
        If _isVista Then DescriptionColumnBackBrush.Dispose() : DescriptionColumnBackBrush = New SolidBrush(Color.FromArgb(80, 0, 0, 0))

        ' Setup the description columns face...
        DrawObj.FillRectangle(DescriptionColumnFace, New Rectangle(0, 0, _DescriptionColumnWidth, Height))
        ' Vertical divider between the description and value columns, drawn in the border colour.
        DrawObj.DrawLine(BorderPen, _DescriptionColumnWidth, 0, _DescriptionColumnWidth, Height)

        ' Draw each item...
        For Each DetailWindowItemValue In _Items

            ' A new bold font is created for each item, because the value step may swap it for the
            ' control font and dispose it.
            FontBold = New Font(Font, FontStyle.Bold)

            ' Define the colors to be used when rendering the description...
            If _ThemeSupport = ApplicationThemeSupport.Zero OrElse ApplicationTheme.Theme = ApplicationThemeName.Classic Then
                DescriptionColumnForeBrush = New SolidBrush(DetailWindowItemValue.DescriptionColor)
            Else
                If Not _UseAlternateThemeColors Then
                    DescriptionColumnForeBrush = New SolidBrush(ApplicationTheme.ThemeProperties.ThemedDetailWindowDescriptionTextColor)
                Else
                    DescriptionColumnForeBrush = New SolidBrush(ApplicationTheme.ThemeProperties.StatusStripNormalTextColor)
                End If
            End If

            ' Define the color to be used when rendering the value...
            ValueForeBrush = New SolidBrush(DetailWindowItemValue.ValueColor)

            ' Define the background color to be used when rendering the value...
            ValueBackBrush = New SolidBrush(DetailWindowItemValue.ValueBackColor)

            ' Setup the heights(s)...
            DrawSizeF = DrawObj.MeasureString(DetailWindowItemValue.Description, FontBold)

            ' Determine the row's height...
            If _RowHeight = 0 OrElse _RowHeight < DrawSizeF.Height Then
                CurrentItemHeight = DrawSizeF.Height
            Else
                CurrentItemHeight = _RowHeight
            End If

            'Determine x and y upper left corner (Y = Top, X = Left) for
            'drawing the description text...
            ValueXPointStart = _DescriptionColumnWidth - DrawSizeF.Width - Buffer
            ' Centres the text vertically inside the row. Row 24 with text 15.6 gives (24 - 15.6)
            ' / 2 = 4.2, stored as 4, which is then offset by the row's top.
            ValueYPointStart = (CurrentItemHeight - DrawSizeF.Height) / 2
            ValueYPointStart += NextDrawYStart

            ' Perform auto adjust row height if required...
            Dim Value As String = DetailWindowItemValue.Value.Replace( _
                vbCrLf, vbCr)

            If Value.Contains(vbCr) OrElse Value.Contains(vbLf) Then
                Dim CarriageReturnCount As Integer = 0
                For Each ch As Char In Value.ToCharArray()
                    If ch.Equals(ControlChars.Cr) OrElse ch.Equals(ControlChars.Lf) Then
                        CarriageReturnCount += 1
                    End If
                Next
                ' Each line break adds one more full row height. A base height of 15 with one
                ' break gives 30, and with two breaks gives 45.
                CurrentItemHeight = CurrentItemHeight + CurrentItemHeight * CarriageReturnCount
            End If

            ' Determine how to adjust the row if auto adjust is required...
            If CurrentItemHeight < _RowHeight Then
                TotalHeight += _RowHeight
            Else
                TotalHeight += CurrentItemHeight
            End If

            TotalHeight += 4

            'Draw color shadow...
            If DetailWindowItemValue.DescriptionShadow Then
                ' The shadow is the same text, offset one pixel right and down, in the translucent
                ' black brush.
                DrawObj.DrawString(DetailWindowItemValue.Description, FontBold, DescriptionColumnBackBrush, ValueXPointStart + 1, ValueYPointStart + 1)
            End If

            'Draw color text...
            DrawObj.DrawString(DetailWindowItemValue.Description, FontBold, DescriptionColumnForeBrush, ValueXPointStart, ValueYPointStart)

            ' For a non-bold value, the bold font is disposed and the control's own Font is used
            ' for the value text instead.
            If Not DetailWindowItemValue.ValueBold Then FontBold.Dispose() : FontBold = Font

            ' Fill in the back color for the value area...
            DrawObj.FillRectangle(ValueBackBrush, _DescriptionColumnWidth + 1, LineYEnd + 1, Width - _DescriptionColumnWidth - 2, NextDrawYStart + CurrentItemHeight + 2 - (LineYEnd + 1))

            ' Setup heights...
            DrawSizeF = DrawObj.MeasureString(DetailWindowItemValue.Value, FontBold)

            ' Determine where to begin rendering and the text...
            Select Case DetailWindowItemValue.ValueTextAlignment
                Case HorizontalAlignment.Left
                    ValueXPointDrawStart = _DescriptionColumnWidth + 4

                Case HorizontalAlignment.Right
                    ' A positive ValueMaxWidth moves the right edge to that distance from the
                    ' divider. With a width of 150, a maximum of 100 and text 40 wide, the text
                    ' starts at 150 + 100 - 44 = 206.
                    If DetailWindowItemValue.ValueMaxWidth > 0 Then
                        ValueXPointDrawStart = _DescriptionColumnWidth + DetailWindowItemValue.ValueMaxWidth - CInt(DrawSizeF.Width + 4)
                    Else
                        ' Without a maximum, the text ends 4 pixels from the control's right edge.
                        ValueXPointDrawStart = Width - CInt(DrawSizeF.Width + 4)
                    End If

                Case HorizontalAlignment.Center
                    ValueXPointDrawStart = _DescriptionColumnWidth + 4
                    ' Centres within the whole value column, measured from 4 pixels past the
                    ' divider. With Width 400 and column width 150, the value column is 250, so
                    ' text 50 wide starts at 154 + 100 = 254.
                    ValueXPointDrawStart += CInt(Math.Floor((ValueColumnWidth - DrawSizeF.Width) / 2))
            End Select

            'Draw value text...
            DrawObj.DrawString(DetailWindowItemValue.Value, FontBold, ValueForeBrush, ValueXPointDrawStart, ValueYPointStart)

            ' Determine the end point where a horizonal lined will be drawn...
            LineYEnd = NextDrawYStart + CurrentItemHeight + 2

            ' Draw the horizontal line...
            DrawObj.DrawLine(LinePen, 1, LineYEnd, Width - 2, LineYEnd)

            ' Increment the drawing area...
            NextDrawYStart += (CurrentItemHeight + 4)

            ' Brushes are per item. FontBold is disposed only when it is the font created here,
            ' never the control's own Font.
            DescriptionColumnForeBrush.Dispose()
            ValueForeBrush.Dispose()
            ValueBackBrush.Dispose()
            If FontBold IsNot Font Then FontBold.Dispose()

        Next

        ' Auto adjust the height if required...
        If _AutoAdjustContolHeight AndAlso Not DesignMode Then
            Height = (TotalHeight - 1)
        End If

        BorderPen.Dispose()
        LinePen.Dispose()
        DescriptionColumnFace.Dispose()
        DescriptionColumnBackBrush.Dispose()

    End Sub

    ''' <summary>
    ''' Positions the image on a 4-pixel margin, with one extra pixel on the right and bottom for
    ''' the border. Draws it with its alpha scaled by the opacity percentage.
    ''' </summary>
    Private Sub DrawWatermark(ByVal dc As Graphics)

        ' If a watermark image exists...
        If Not _WatermarkImage Is Nothing Then

            Dim iXStart As Integer = 0
            Dim iYStart As Integer = 0

            ' Determine where (by text alignment) to draw the watermark...
            Select Case _WatermarkLocation

                Case ContentAlignment.TopLeft
                    iYStart = 4
                    iXStart = 4

                Case ContentAlignment.TopCenter
                    iYStart = 4
                    ' Math.Floor returns a Double, which is converted to Integer on assignment.
                    ' Width 300 and an image 64 wide give 118.
                    iXStart = Math.Floor((Width - _WatermarkImage.Width) / 2)

                Case ContentAlignment.TopRight
                    iYStart = 4
                    ' Width 300 and an image 64 wide give 300 - 4 - 1 - 64 = 231.
                    iXStart = Width - 4 - 1 - _WatermarkImage.Width

                Case ContentAlignment.MiddleLeft
                    iXStart = 4
                    iYStart = Math.Floor((Height - _WatermarkImage.Height) / 2)

                Case ContentAlignment.MiddleCenter
                    iXStart = Math.Floor((Width - _WatermarkImage.Width) / 2)
                    iYStart = Math.Floor((Height - _WatermarkImage.Height) / 2)

                Case ContentAlignment.MiddleRight
                    iXStart = Width - 4 - 1 - _WatermarkImage.Width
                    iYStart = Math.Floor((Height - _WatermarkImage.Height) / 2)

                Case ContentAlignment.BottomLeft
                    iXStart = 4
                    iYStart = Height - 4 - 1 - _WatermarkImage.Height

                Case ContentAlignment.BottomCenter
                    iXStart = Math.Floor((Width - _WatermarkImage.Width) / 2)
                    iYStart = Height - 4 - 1 - _WatermarkImage.Height

                Case ContentAlignment.BottomRight
                    iXStart = Width - 4 - 1 - _WatermarkImage.Width
                    iYStart = Height - 4 - 1 - _WatermarkImage.Height

            End Select

            ' Setup maxtrix...
            Dim cm As New ColorMatrix()
            ' A new ColorMatrix starts as the identity, so only the alpha row's scale changes. The
            ' VB / operator divides as floating point, so 40 becomes 0.4 and not 0.
            cm.Matrix33 = _WatermarkOpacityPercent / 100

            Dim ia As New ImageAttributes()
            ia.SetColorMatrix(cm)

            ' Draw the image...
            dc.DrawImage( _
                _WatermarkImage, _
                New Rectangle( _
                    iXStart, _
                    iYStart, _
                    _WatermarkImage.Width, _
                    _WatermarkImage.Height), _
                0, _
                0, _
                _WatermarkImage.Width, _
                _WatermarkImage.Height, _
                GraphicsUnit.Pixel, _
                ia)

            ia.Dispose()


        End If

    End Sub

#End Region

#Region " Other Methods "

    Public Sub ResetAllValues()
        ' Uses "..." as the placeholder value for every item.
        ResetAllValues("...")
    End Sub

    Public Sub ResetAllValues(ByVal ReplacementValue As String)

        ' Suspending the drawing means item changes made in the loop do not paint one at a time.
        ' EndUpdate then repaints once.
        BeginUpdate()

        For Each DetailWindowItemValue As DetailWindowItem In _Items
            DetailWindowItemValue.Value = ReplacementValue
        Next DetailWindowItemValue

        EndUpdate()

    End Sub

    Public Sub BeginUpdate()
        _SuspendDraw = True
    End Sub

    Public Sub EndUpdate()
        _SuspendDraw = False
        ' Clearing the flag alone would not redraw, so the invalidate makes the changes made
        ' during the suspension appear.
        Invalidate()
    End Sub

#End Region

#Region " Events "

    ''' <summary>
    ''' Raised by the item collection when its contents change, so edits to items appear without an
    ''' explicit Redraw.
    ''' </summary>
    Private Sub _Items_CollectionContentsChanged() Handles _Items.CollectionContentsChanged
        Invalidate()
    End Sub

    Private Sub ThemedDetailWindow_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Invalidate()
    End Sub

#End Region

#Region " Implemented Property Pages "

#Region " IInitOnFormLoad "
    Public Property ParentContainer() As IContainerControl Implements IInitOnFormLoad.ParentContainer
        Get
            Try
                ' At design time, and only while no parent has been set, the designer's root
                ' component is taken as the parent when it implements IContainerControl and is not
                ' this control. Errors here are swallowed, and the field is returned as it stands.
                If _ParentContainer Is Nothing AndAlso Me.DesignMode Then
                    Dim DesignerHost As IDesignerHost = CType(GetService(GetType(IDesignerHost)), IDesignerHost)
                    If Not DesignerHost Is Nothing Then
                        If Array.IndexOf(DesignerHost.RootComponent.GetType.GetInterfaces, GetType(IContainerControl)) <= -1 AndAlso Not DesignerHost.RootComponent Is Me Then
                            _ParentContainer = Nothing
                        ElseIf DesignerHost.RootComponent Is Me Then
                            _ParentContainer = Nothing
                        Else
                            _ParentContainer = CType(DesignerHost.RootComponent, IContainerControl)
                        End If
                    End If
                End If
            Catch ex As Exception
                'do nothing, allow silent failure
            End Try
            Return _ParentContainer
        End Get
        Set(ByVal Value As IContainerControl)
            ' Registration with the container happens only at run time and only for a non-null
            ' value. The field is stored in every case.
            If Not Me.DesignMode AndAlso Not Value Is Nothing Then
                Value.AddObjectToInitOnLoad(Me)
            End If
            _ParentContainer = Value
        End Set
    End Property
    Private _ParentContainer As IContainerControl

    ''' <summary>
    ''' Determines the order in which the objects are initialized
    ''' when <see cref="InitializeObject"/> is executed within the
    ''' parent form.
    ''' </summary>
    Public Property InitializationPriority() As Integer Implements IInitOnFormLoad.InitializationPriority
        Get
            Return _InitializationPriority
        End Get
        Set(ByVal Value As Integer)
            _InitializationPriority = Value
        End Set
    End Property
    ''' <summary>
    ''' Default priority used when the parent container orders its initialization calls.
    ''' </summary>
    Private _InitializationPriority As Integer = 150

    ''' <summary>
    ''' Is raised when the <see cref="InitializeObject"/> is being
    ''' executed within <see cref="ParentContainer"/>; otherwise, this
    ''' event will not be raised.  The event is raised for each object
    ''' implementing the <see cref="IInitOnFormLoad"/> object.  If the
    ''' <see cref="ParentContainer"/> object is not setup, then this event
    ''' will not be raised.
    ''' </summary>
    Public Event ParentFormLoading() Implements IInitOnFormLoad.ParentFormLoading

    ''' <summary>
    ''' Initializes the object.
    ''' </summary>
    Protected Sub InitializeObject()

        ' Localization is applied per item, so each DetailWindowItem is handled separately.
        For Each DetailWindowItemValue As DetailWindowItem In _Items
            Localization.SetLocalizationOnControl(DetailWindowItemValue)
        Next
    End Sub
    Private Sub RaiseParentFormLoadingEvent() Implements IInitOnFormLoad.RaiseParentFormLoadingEvent
        RaiseEvent ParentFormLoading()
    End Sub
    Private Sub IInitOnFormLoad_InitializeObject() Implements IInitOnFormLoad.InitializeObject
        Call Me.InitializeObject()
    End Sub
#End Region

#Region " ICustomTypeDescriptor "
    ''' <summary>
    ''' The members of this region pass True for noCustomTypeDesc, so TypeDescriptor reads the
    ''' type's metadata directly instead of calling back into this descriptor and recursing.
    ''' </summary>
    Private Function GetAttributes() As System.ComponentModel.AttributeCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetAttributes
        Return TypeDescriptor.GetAttributes(Me, True)
    End Function
    Private Function GetClassName() As String Implements System.ComponentModel.ICustomTypeDescriptor.GetClassName
        Return TypeDescriptor.GetClassName(Me, True)
    End Function
    Private Function GetComponentName() As String Implements System.ComponentModel.ICustomTypeDescriptor.GetComponentName
        Return TypeDescriptor.GetComponentName(Me, True)
    End Function
    Private Function GetConverter() As System.ComponentModel.TypeConverter Implements System.ComponentModel.ICustomTypeDescriptor.GetConverter
        Return TypeDescriptor.GetConverter(Me, True)
    End Function
    Private Function GetDefaultEvent() As System.ComponentModel.EventDescriptor Implements System.ComponentModel.ICustomTypeDescriptor.GetDefaultEvent
        Return TypeDescriptor.GetDefaultEvent(Me, True)
    End Function
    Private Function GetDefaultProperty() As System.ComponentModel.PropertyDescriptor Implements System.ComponentModel.ICustomTypeDescriptor.GetDefaultProperty
        Return TypeDescriptor.GetDefaultProperty(Me, True)
    End Function
    Private Function GetEditor(ByVal editorBaseType As System.Type) As Object Implements System.ComponentModel.ICustomTypeDescriptor.GetEditor
        Return TypeDescriptor.GetEditor(Me, editorBaseType, True)
    End Function
    Private Overloads Function GetEvents() As System.ComponentModel.EventDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, True)
    End Function
    Private Overloads Function GetEvents(ByVal attributes() As System.Attribute) As System.ComponentModel.EventDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, attributes, True)
    End Function
    Private Overloads Function GetProperties() As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties
        ' Routes through the filtered overload with Nothing, which always takes the branch that
        ' appends the item descriptors.
        Return CType(Me, ICustomTypeDescriptor).GetProperties(Nothing)
    End Function
    Private Function GetConverterFromRegisteredType() As System.ComponentModel.TypeConverter
        Return TypeDescriptor.GetConverter(Me.GetType)
    End Function
    Private Function GetEventsFromRegisteredType() As System.ComponentModel.EventDescriptorCollection
        Return TypeDescriptor.GetEvents(Me.GetType)
    End Function
    Private Function GetPropertiesFromRegisteredType() As System.ComponentModel.PropertyDescriptorCollection
        Return TypeDescriptor.GetProperties(Me.GetType)
    End Function
    Private ReadOnly Property RequireRegisteredTypes() As Boolean?
        Get
            Return False
        End Get
    End Property
    ''' <summary>
    ''' The descriptor set is extended only when there is no filter or when the filter includes
    ''' Browsable(True). Any other filter returns just the control's own properties.
    ''' </summary>
    Private Overloads Function GetProperties(ByVal attributes() As System.Attribute) As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties
        Dim pds As PropertyDescriptorCollection = TypeDescriptor.GetProperties(Me, attributes, True)
        Dim effectiveInclusion As Boolean = False
        If attributes IsNot Nothing Then
            For Each attr As Attribute In attributes
                Dim browsableAttr As BrowsableAttribute = TryCast(attr, BrowsableAttribute)
                If browsableAttr IsNot Nothing AndAlso browsableAttr.Browsable Then
                    effectiveInclusion = True
                End If
            Next
        Else
            effectiveInclusion = True
        End If
        If effectiveInclusion Then
            ' Capacity is the base count plus one slot for each item, and the item descriptors
            ' come after the regular properties.
            Dim descriptors As New List(Of PropertyDescriptor)(pds.Count + _Items.Count)
            For Each pd As PropertyDescriptor In pds
                descriptors.Add(pd)
            Next pd
            For Each EachDetailWindowItem As DetailWindowItem In _Items
                descriptors.Add(New DetailWindowItem.Descriptor(EachDetailWindowItem))
            Next EachDetailWindowItem
            pds = New PropertyDescriptorCollection(descriptors.ToArray)
        End If

        Return pds
    End Function
    Private Function GetPropertyOwner(ByVal pd As System.ComponentModel.PropertyDescriptor) As Object Implements System.ComponentModel.ICustomTypeDescriptor.GetPropertyOwner
        ' Every descriptor, including the added item descriptors, is told this control is the
        ' owner.
        Return Me
    End Function
#End Region

#Region " IThemeChangedWatcher "
    Public Sub OnApplicationThemeChanged(ByVal properties As ApplicationThemeProperties) Implements IThemeChangedWatcher.OnApplicationThemeChanged
        ' No colours are stored here. SetThemeProperties reads the current theme at the next
        ' paint.
        Invalidate()
    End Sub
#End Region

#End Region

End Class
End Namespace
