' Shared drawing and setup helpers for owner-drawn Windows Forms controls. CreateRoundedRectangle
' builds outline paths that callers fill or stroke themselves. RenderVistaStyleComboDropDown
' paints a drop-down button in layers (background, two gradient halves, glyph, border) and calls
' RenderGlyphImage to centre the arrow. No state is kept between calls. Every Graphics object
' passed in stays owned by the caller, and the returned ImageList and GraphicsPath become the
' caller's to dispose.
Namespace UI.Windows.Forms

    Public NotInheritable Class UIBasics
        ''' <summary>
        ''' Private so that no instance is ever created; every member is Shared.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Returns True when the operating system is Windows Vista.
        ''' </summary>
        Public Shared Function IsVista() As Boolean
            ' Major 6 and minor 0 must both match, so version 6.1 and later give False.
            Return (Environment.OSVersion.Platform = PlatformID.Win32NT AndAlso _
                    Environment.OSVersion.Version.Major = 6 AndAlso _
                    Environment.OSVersion.Version.Minor = 0)
        End Function

        ''' <summary>
        ''' Creates an image list with keys indexed against an array of string keys
        ''' </summary>
        Public Shared Function CreateImageList(ByVal keys() As String, ByVal images() As Drawing.Image) As ImageList
            Dim imageList1 As New ImageList
            ' 32-bit depth keeps each image's alpha channel.
            imageList1.ColorDepth = ColorDepth.Depth32Bit

            ' Pairs keys(i) with images(i) by position, looping over keys only, so images needs at
            ' least as many entries; any extra images are ignored.
            For ictr As Integer = 0 To keys.Length - 1
                imageList1.Images.Add(keys(ictr), images(ictr))
            Next
            Return imageList1
        End Function

        ''' <summary>
        ''' Creates a rounded rectangle path - giving the ability to cut off a corner, part of a corner or have no
        ''' rounded corners. Use this to draw the rectangle around a control on the screen controls.
        ''' </summary>
        ''' <param name="ButtonBounds">the area to draw the rectangle path.</param>
        ''' <param name="Part">Flags indicating which corners are rounded</param>
        ''' <returns>a Drawing2D.GraphicsPath for the rectangle.</returns>
        Public Shared Function CreateRoundedRectangle(ByVal ButtonBounds As Drawing.RectangleF, ByVal Part As UIRectanglePart) As System.Drawing.Drawing2D.GraphicsPath
            Dim gp As New Drawing2D.GraphicsPath
            ' The side of the square each corner arc is drawn in, so the corner radius is half of
            ' it, 2.5.
            Dim arcSize As Integer = 5
            ' Half is where the Top and Bottom shapes meet: for a height of 21, 10.5 rounds up to
            ' 11, so Top spans Top..Top+11 and Bottom spans Top+11..Bottom.
            Dim Half As Integer = CInt(Math.Ceiling(ButtonBounds.Height / 2))
            ' Part is compared for equality, so a value other than exactly Full, Top or Bottom
            ' adds nothing and the path comes back empty.
            Select Case Part
                ' All four corners are rounded, clockwise from the upper-left arc, with straight
                ' edges between the arcs.
                Case UIRectanglePart.Full
                    gp.AddArc(New Drawing.RectangleF(ButtonBounds.Left, _
                                ButtonBounds.Top, arcSize, arcSize), 180, 90)
                    gp.AddLine(ButtonBounds.Left + arcSize, _
                                ButtonBounds.Top, ButtonBounds.Right - arcSize, _
                                ButtonBounds.Top)
                    'Upper-right arc
                    gp.AddArc(New Drawing.RectangleF(ButtonBounds.Right - arcSize, _
                                ButtonBounds.Top, arcSize, arcSize), 270, 90)
                    gp.AddLine(ButtonBounds.Right, ButtonBounds.Top + arcSize, _
                                ButtonBounds.Right, ButtonBounds.Bottom - arcSize)
                    'Lower-right arc
                    gp.AddArc(New Drawing.RectangleF(ButtonBounds.Right - arcSize, ButtonBounds.Bottom - arcSize, _
                                arcSize, arcSize), 0, 90)
                    gp.AddLine(ButtonBounds.Left + arcSize, ButtonBounds.Bottom, ButtonBounds.Right - arcSize, ButtonBounds.Bottom)
                    'Lower-left arc
                    gp.AddArc(New Drawing.RectangleF(ButtonBounds.Left, _
                                ButtonBounds.Bottom - arcSize, arcSize, arcSize), 90, 90)
                ' The upper half only: rounded top corners, a square bottom edge at Top+Half, and
                ' the left edge climbing back to where the first arc starts.
                Case UIRectanglePart.Top
                    gp.AddArc(New Drawing.RectangleF(ButtonBounds.Left, ButtonBounds.Top, arcSize, arcSize), 180, 90)
                    gp.AddLine(ButtonBounds.Left + arcSize, ButtonBounds.Top, ButtonBounds.Right - arcSize, ButtonBounds.Top)
                    'Upper-right arc.
                    gp.AddArc(New Drawing.RectangleF(ButtonBounds.Right - arcSize, ButtonBounds.Top, arcSize, arcSize), 270, 90)
                    gp.AddLine(ButtonBounds.Right, ButtonBounds.Top + arcSize, ButtonBounds.Right, ButtonBounds.Top + Half)
                    'Right line.
                    gp.AddLine(ButtonBounds.Right, ButtonBounds.Top + Half, ButtonBounds.Left, ButtonBounds.Top + Half)
                    'Bottom line.
                    gp.AddLine(ButtonBounds.Left, ButtonBounds.Top + Half, ButtonBounds.Left, ButtonBounds.Top + arcSize)
                ' The lower half only: a square top edge at Top+Half, then the right edge, rounded
                ' bottom corners and the left edge back up to the start point.
                Case UIRectanglePart.Bottom
                    gp.AddLine(ButtonBounds.Left, ButtonBounds.Top + Half, ButtonBounds.Right, ButtonBounds.Top + Half)
                    gp.AddLine(ButtonBounds.Right, ButtonBounds.Top + Half, ButtonBounds.Right, ButtonBounds.Bottom - arcSize)
                    'Lower-right arc
                    gp.AddArc(New Drawing.RectangleF(ButtonBounds.Right - arcSize, ButtonBounds.Bottom - arcSize, arcSize, arcSize), 0, 90)
                    gp.AddLine(ButtonBounds.Left + arcSize, ButtonBounds.Bottom, ButtonBounds.Right - arcSize, ButtonBounds.Bottom)
                    'Lower-left arc
                    gp.AddArc(New Drawing.RectangleF(ButtonBounds.Left, ButtonBounds.Bottom - arcSize, arcSize, arcSize), 90, 90)
                    gp.AddLine(ButtonBounds.Left, ButtonBounds.Bottom - arcSize, ButtonBounds.Left, ButtonBounds.Top + Half)
            End Select
            ' Joins each figure's last point to its first; for Full this draws the left edge from
            ' the lower-left arc back up to the upper-left arc.
            gp.CloseAllFigures()
            Return gp
        End Function

        ''' <summary>
        ''' This function will render a triangle of the specified color in the passed rectangle. This will
        ''' draw the Down triangle used in the drop-down drawing code.
        ''' </summary>
        ''' <param name="dc">Graphics object from a Control.CreateGraphics() OR Form.CreateGraphics() call.</param>
        ''' <param name="glyphColor">Drawing.Color which will be used to draw the glyph.</param>
        ''' <param name="renderArea">Rectangle in which to fix the triangle.</param>
        Public Shared Sub RenderGlyphImage(ByVal dc As Drawing.Graphics, _
                                           ByVal glyphColor As Drawing.Color, _
                                           ByVal renderArea As Drawing.Rectangle)
            Dim gp As New System.Drawing.Drawing2D.GraphicsPath
            Dim br As New Drawing.SolidBrush(glyphColor)
            Dim triangleLeft As Integer = 0
            Dim triangleTop As Integer = 0
            ' The glyph is always 7 by 4 pixels, whatever the size of renderArea.
            Dim triangleWidth As Integer = 7
            Dim triangleHeight As Integer = 4

            ' Centres the glyph with Floor: a width of 17 gives Floor(10 / 2) = 5, so the glyph
            ' spans Left+5 to Left+12. In an area narrower than 7, the offset goes negative and
            ' the glyph spills past both edges.
            triangleLeft = renderArea.Left + _
                CInt(Math.Floor((renderArea.Width - triangleWidth) / 2))
            triangleTop = renderArea.Top + _
                CInt(Math.Floor((renderArea.Height - triangleHeight) / 2))

            gp.AddLine(triangleLeft, triangleTop, _
                               triangleLeft + triangleWidth, triangleTop)
            ' The point runs down to triangleLeft + 3, one column left of the exact middle 3.5, so
            ' on a 7-pixel width it sits on a whole pixel.
            gp.AddLine(triangleLeft + triangleWidth, triangleTop, _
                                 triangleLeft + 3, triangleTop + triangleHeight)
            ' A zero-length segment at the start point; CloseAllFigures below then draws the third
            ' side from the tip back to it.
            gp.AddLine(triangleLeft, triangleTop, triangleLeft, triangleTop)

            gp.CloseAllFigures()
            ' The triangle is filled only, with no outline.
            dc.FillPath(br, gp)
            gp.Dispose()
            br.Dispose()
        End Sub

        ''' <summary>
        ''' Renders a Vista style combo box drop-down button on the specified device context.
        ''' </summary>
        Public Shared Sub RenderVistaStyleComboDropDown(ByVal dc As Drawing.Graphics, _
                                                        ByVal dropDownArea As Drawing.Rectangle, _
                                                        ByVal dropDownState As System.Windows.Forms.VisualStyles.ComboBoxState)
            Dim p As New System.Drawing.Pen(Color.FromArgb(200, SystemColors.WindowFrame), 1)
            Dim backgroundColor As System.Drawing.SolidBrush
            ' Each half is inset 2 pixels and is Floor((height - 4) / 2) tall: a height of 21
            ' gives 8, so the halves cover Top+2..Top+18 and, for an odd height, one row of the
            ' background fill still shows below them.
            Dim upperRect As New System.Drawing.Rectangle(dropDownArea.Left + 2, dropDownArea.Top + 2, _
                                            dropDownArea.Width - 4, _
                                            CInt(Math.Floor((dropDownArea.Height - 4) / 2)))
            Dim lowerRect As New System.Drawing.Rectangle(upperRect.Left, upperRect.Bottom, _
                                            upperRect.Width, upperRect.Height)
            Dim lgbUpper As System.Drawing.Drawing2D.LinearGradientBrush
            Dim lgbLower As System.Drawing.Drawing2D.LinearGradientBrush

            ' Pressed changes the background under the halves as well as the gradients chosen
            ' below.
            If dropDownState = System.Windows.Forms.VisualStyles.ComboBoxState.Pressed Then
                backgroundColor = New System.Drawing.SolidBrush(Color.FromArgb(170, 193, 206))
            Else
                backgroundColor = New System.Drawing.SolidBrush(Color.FromArgb(252, 252, 252))
            End If
            dc.FillRectangle(backgroundColor, New System.Drawing.Rectangle(dropDownArea.Left + 1, _
                                    dropDownArea.Top + 1, dropDownArea.Width - 2, dropDownArea.Height - 2))

            ' Disabled uses one grey at both ends, giving a flat fill. Hot and Pressed use blue
            ' gradients, and the Else branch covers Normal and any other state.
            Select Case dropDownState
                Case System.Windows.Forms.VisualStyles.ComboBoxState.Disabled
                    lgbUpper = New System.Drawing.Drawing2D.LinearGradientBrush(upperRect, _
                        Color.FromArgb(244, 244, 244), Color.FromArgb(244, 244, 244), _
                        Drawing2D.LinearGradientMode.Vertical)
                    lgbLower = New System.Drawing.Drawing2D.LinearGradientBrush(lowerRect, _
                        Color.FromArgb(244, 244, 244), Color.FromArgb(244, 244, 244), _
                        Drawing2D.LinearGradientMode.Vertical)
                Case System.Windows.Forms.VisualStyles.ComboBoxState.Hot
                    lgbUpper = New System.Drawing.Drawing2D.LinearGradientBrush(upperRect, _
                        Color.FromArgb(234, 246, 253), Color.FromArgb(217, 240, 252), _
                        Drawing2D.LinearGradientMode.Vertical)
                    lgbLower = New System.Drawing.Drawing2D.LinearGradientBrush(lowerRect, _
                        Color.FromArgb(188, 229, 252), Color.FromArgb(164, 217, 245), _
                        Drawing2D.LinearGradientMode.Vertical)
                Case System.Windows.Forms.VisualStyles.ComboBoxState.Pressed
                    lgbUpper = New System.Drawing.Drawing2D.LinearGradientBrush(upperRect, _
                        Color.FromArgb(222, 237, 246), Color.FromArgb(201, 231, 247), _
                        Drawing2D.LinearGradientMode.Vertical)
                    lgbLower = New System.Drawing.Drawing2D.LinearGradientBrush(lowerRect, _
                        Color.FromArgb(152, 209, 239), Color.FromArgb(102, 175, 215), _
                        Drawing2D.LinearGradientMode.Vertical)
                Case Else
                    lgbUpper = New System.Drawing.Drawing2D.LinearGradientBrush(upperRect, _
                        Color.FromArgb(242, 242, 242), Color.FromArgb(235, 235, 235), _
                        Drawing2D.LinearGradientMode.Vertical)
                    lgbLower = New System.Drawing.Drawing2D.LinearGradientBrush(lowerRect, _
                        Color.FromArgb(219, 219, 219), Color.FromArgb(207, 207, 207), _
                        Drawing2D.LinearGradientMode.Vertical)
            End Select
            ' The fill order matters: the halves cover the 1-pixel-inset background fill, and
            ' everything drawn later sits on top of them.
            dc.FillRectangle(lgbUpper, upperRect)
            dc.FillRectangle(lgbLower, lowerRect)

            ' The glyph is centred on the whole dropDownArea, not on the inset halves, and is grey
            ' only when disabled.
            If dropDownState = System.Windows.Forms.VisualStyles.ComboBoxState.Disabled Then
                RenderGlyphImage(dc, Color.FromArgb(175, 175, 175), dropDownArea)
            Else
                RenderGlyphImage(dc, Color.Black, dropDownArea)
            End If
            ' The border is drawn last so that none of the fills cover it.
            dc.DrawRectangle(p, dropDownArea)
            backgroundColor.Dispose()
            p.Dispose()
        End Sub
    End Class

End Namespace
