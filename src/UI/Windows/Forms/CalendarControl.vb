Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Namespace UI.Windows.Forms
<System.ComponentModel.ToolboxItem(True)> _
<System.Drawing.ToolboxBitmapAttribute(GetType(VelmeNex.StrataFrame.IconFinder), "CalendarControl.bmp")> _
Public Class CalendarControl
    Inherits StrataUserControlBase
    Implements IThemeChangedWatcher

#Region " Calendar Code "

    'Constants
    Private Const MARGIN_BUFFER As Integer = 4
    Private Const CC_APPEAR As String = "StrataFrame: Appearance"
    Private Const CC_BEHAVE As String = "StrataFrame: Behavior"

#Region " Enumerations "

    Public Enum DateButtonType
        CurrentMonth
        PreviousMonth
        NextMonth
        Today
        NextMonthArrow
        PreviousMonthArrow
    End Enum

#End Region
    ''' <summary>
    ''' A value type, so any change to an item taken from _DateButtons is lost unless it is assigned
    ''' back by index.
    ''' </summary>
    Public Structure DateButtonItem

        Public ButtonType As DateButtonType
        Public Bounds As RectangleF
        Public State As AppointmentButtonState
        Public ButtonDate As Date
        Public Title As String

        Public Sub New(ByVal buttonTypeArg As DateButtonType, ByVal boundsArg As RectangleF, ByVal buttonDateArg As Date, ByVal stateArg As AppointmentButtonState)
            Me.ButtonType = buttonTypeArg
            Me.Bounds = boundsArg
            Me.State = stateArg
            Me.ButtonDate = buttonDateArg
            Me.Title = ""
        End Sub

        Public Sub New(ByVal buttonTypeArg As DateButtonType, ByVal TitleArg As String, ByVal boundsArg As RectangleF, ByVal buttonDateArg As Date, ByVal stateArg As AppointmentButtonState)
            Me.ButtonType = buttonTypeArg
            Me.Bounds = boundsArg
            Me.State = stateArg
            Me.ButtonDate = buttonDateArg
            Me.Title = TitleArg
        End Sub

    End Structure

#Region " Events and Handlers "

    'Events (ME)
    Public Event DateChanged(ByVal sender As Object, ByVal e As DateChangedEventArgs)
    Public Event DateChangedByClick(ByVal sender As Object, ByVal e As DateChangedEventArgs)
    Public Event DateChanging(ByVal sender As Object, ByVal e As DateChangingEventArgs)

    'Delegates
    Public Delegate Sub DateChanged_Delegate(ByVal e As DateChangedEventArgs)
    Public Delegate Sub DateChangedByClick_Delegate(ByVal e As DateChangedEventArgs)
    Public Delegate Sub DateChanging_Delegate(ByVal e As DateChangingEventArgs)

    'Event Invokers
    Private Sub InvokeDateChangedEvent(ByVal e As DateChangedEventArgs)
        RaiseEvent DateChanged(Me, e)
    End Sub

    Private Sub InvokeDateChangedByClickEvent(ByVal e As DateChangedEventArgs)
        RaiseEvent DateChangedByClick(Me, e)
    End Sub

    Private Sub InvokeDateChangingEvent(ByVal e As DateChangingEventArgs)
        RaiseEvent DateChanging(Me, e)
    End Sub

    'On Events
    Public Overridable Sub OnDateChanged(ByVal e As DateChangedEventArgs)
        If Me.InvokeRequired Then
            ' Invoke blocks until the handler finishes on the UI thread.
            Invoke(New DateChanged_Delegate(AddressOf InvokeDateChangedEvent), e)
        Else
            InvokeDateChangedEvent(e)
        End If
    End Sub
    Public Overridable Sub OnDateChangedByClick(ByVal e As DateChangedEventArgs)
        If Me.InvokeRequired Then
            Invoke(New DateChangedByClick_Delegate(AddressOf InvokeDateChangedByClickEvent), e)
        Else
            InvokeDateChangedByClickEvent(e)
        End If
    End Sub
    Public Overridable Sub OnDateChanging(ByVal e As DateChangingEventArgs)
        If Me.InvokeRequired Then
            Invoke(New DateChanging_Delegate(AddressOf InvokeDateChangingEvent), e)
        Else
            InvokeDateChangingEvent(e)
        End If
    End Sub

#End Region

#Region " Properties "

    'Public
    <System.ComponentModel.Category(CC_BEHAVE)> _
    <System.ComponentModel.DefaultValue(False)> _
    <System.ComponentModel.Description("When True, the selected date may be hovered and selected again.  " & _
                                       "This is important for interactions such as a DateBox dropdown.")> _
    Public Property AllowSelectedDateToBeReselected() As Boolean
        Get
            Return _AllowSelectedDateToBeReselected
        End Get
        Set(ByVal value As Boolean)
            _AllowSelectedDateToBeReselected = value
        End Set
    End Property
    <System.ComponentModel.Category(CC_BEHAVE)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Description("The actual date value represented by the date control.  " & _
                                       "May not be the date displayed if the render and current dates " & _
                                       "are not synchronized.  This allows the CurrentDate to remain intact " & _
                                       "until selected by the end-user while still being able to move through " & _
                                       "the calendar.")> _
    Public Property CurrentDate() As Date
        Get
            Return _CurrentDate
        End Get
        Set(ByVal value As Date)
            'Self sets the date but also incorporates events.
            If Me._AllowSelectedDateToBeReselected _
            OrElse value <> _CurrentDate Then
                ' Unless reselecting is allowed, assigning the same value, including its time,
                ' does nothing and raises no events.
                SetActiveDate(_CurrentDate, value, True)
            End If
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property CurrentDateNoEvents() As Date
        Get
            Return _CurrentDate
        End Get
        Set(ByVal value As Date)
            'Sets the date without raising events.
            If value <> _CurrentDate Then
                ' This setter ignores AllowSelectedDateToBeReselected and never raises events.
                SetActiveDate(_CurrentDate, value, False)
            End If
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property CurrentWeek() As Integer
        Get

            Dim foundWeek As Integer = 1

            Dim count As Integer = 0
            ' Looks for the selected cell and takes its week from its date. If none is found,
            ' every seventh cell passed starts a new week. Example: the cell at index 9 is in week 2.
            For Each item As DateButtonItem In _DateButtons
                count = count + 1
                ' A selected cell under the mouse is in SelectedHover, or in Down while pressed.
                If item.State = AppointmentButtonState.Selected _
                OrElse item.State = AppointmentButtonState.SelectedHover _
                OrElse (item.State = AppointmentButtonState.Down _
                        AndAlso item.ButtonDate = _CurrentDate _
                        AndAlso item.ButtonType <> DateButtonType.NextMonthArrow _
                        AndAlso item.ButtonType <> DateButtonType.PreviousMonthArrow) Then
                    foundWeek = ((item.ButtonDate.Date - Me.GetFirstSundayOfCalendarDisplay()).Days \ 7) + 1
                    Exit For
                End If
                If count Mod 7 = 0 Then
                    foundWeek = foundWeek + 1
                End If
            Next item

            Return foundWeek

        End Get
    End Property
    ''' <summary>
    ''' The setter keeps only the day part, and that day is otherwise ignored. Any change rebuilds
    ''' bounds and cells and repaints the control.
    ''' </summary>
    <System.ComponentModel.Category(CC_BEHAVE)> _
     <System.ComponentModel.Browsable(False)> _
     <System.ComponentModel.DefaultValue(True)> _
     <System.ComponentModel.Description("The date that is used to render the control.  " & _
                                        "The day is ignored and the month and year are used to render the control. " & _
                                        " This is NOT the value to which data " & _
                                        "should be bound.  This allows the control to be " & _
                                        "navigated without changing the CurrentDate.")> _
    Public Property RenderDate() As Date
        Get
            Return _RenderDate
        End Get
        Set(ByVal value As Date)
            'Always Date because time is ignored.
            If value <> _RenderDate Then

                'Set to the date we want.
                _RenderDate = value.Date

                'Setup the internal and header bounds because we may need to change the arrow buttons.
                CreateInternalBounds()

                'Re-create the date buttons, and make the invalid.
                CreateDateButtonsMatrix()
                Invalidate()

            End If
        End Set
    End Property
    <System.ComponentModel.Category(CC_APPEAR)> _
    <System.ComponentModel.DefaultValue(True)> _
    <System.ComponentModel.Description("Determines if the arrow buttons will be rendered and allow the date " & _
                                       "to be navigated.")> _
    Public Property ShowArrowButtons() As Boolean
        Get
            Return _ShowArrowButtons
        End Get
        Set(ByVal value As Boolean)
            If Not (value = _ShowArrowButtons) Then
                _ShowArrowButtons = value

                'Setup the internal and header bounds because we may need to change the arrow buttons.
                CreateInternalBounds()

                'Re-create the date buttons, and make the invalid.
                CreateDateButtonsMatrix()
                Invalidate()
            End If
        End Set
    End Property
    <System.ComponentModel.Category(CC_APPEAR)> _
    <System.ComponentModel.DefaultValue(True)> _
    <System.ComponentModel.Description("Determines if any dates outside of the current rendering " & _
                                       "month will be shown.")> _
    Public Property ShowDatesInOtherMonths() As Boolean
        Get
            Return _ShowDatesInOtherMonths
        End Get
        Set(ByVal value As Boolean)
            If Not (value = _ShowDatesInOtherMonths) Then
                _ShowDatesInOtherMonths = value

                'Setup the internal and header bounds because we may need to change the arrow buttons.
                CreateInternalBounds()

                'Re-create the date buttons, and make the invalid.
                CreateDateButtonsMatrix()
                Invalidate()
            End If
        End Set
    End Property
    <System.ComponentModel.Category(CC_APPEAR)> _
    <System.ComponentModel.DefaultValue(True)> _
    <System.ComponentModel.Description("Determines if the today button will be rendered.")> _
    Public Property ShowTodayButton() As Boolean
        Get
            Return _ShowTodayButton
        End Get
        Set(ByVal value As Boolean)
            If Not (value = _ShowTodayButton) Then
                ' This changes the row count and the footer, so bounds are rebuilt before the
                ' cells.
                _ShowTodayButton = value

                'Setup the internal and header bounds because we may need to change the arrow buttons.
                CreateInternalBounds()

                'Re-create the date buttons, and make the invalid.
                CreateDateButtonsMatrix()
                Invalidate()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Only read in SetActiveDate. Changing it does not move the display by itself.
    ''' </summary>
    <System.ComponentModel.Category(CC_BEHAVE)> _
    <System.ComponentModel.DefaultValue(True)> _
    <System.ComponentModel.Description("Ensures that the render and sync dates are always the same.")> _
    Public Property SyncCurrentAndRenderDate() As Boolean
        Get
            Return _SyncCurrentAndRenderDate
        End Get
        Set(ByVal value As Boolean)
            _SyncCurrentAndRenderDate = value
        End Set
    End Property
    <System.ComponentModel.Category(CC_APPEAR)> _
    <System.ComponentModel.DefaultValue("Today:")> _
    <System.ComponentModel.Description("The text that will be used for the today text within the control.")> _
    Public Property TodayText() As String
        Get
            Return _TodayText
        End Get
        Set(ByVal value As String)
            If Not (_TodayText = value) Then
                ' The label width decides where the Today button sits, so the layout is rebuilt.
                _TodayText = value

                'Recreate everything.
                CreateInternalBounds()
                CreateDateButtonsMatrix()
                Invalidate()

            End If
        End Set
    End Property

    'Hidden
    <System.ComponentModel.Browsable(False)> _
    Friend ReadOnly Property ColumnWidth() As Single
        Get
            ' This is not rounded. Example: 176 / 7 = 25.14, so x positions are fractional.
            Return _InternalBounds.Width / 7
        End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    Friend ReadOnly Property RowHeight() As Integer
        Get

            ' Turning the Today button off removes a row, so every other row gets taller. Bounds
            ' and cells must be rebuilt whenever that flag changes.
            Dim numRows As Integer = 9 'Header + weekdays + 6 weeks + today row
            If _ShowTodayButton = False Then
                numRows = numRows - 1
            End If

            ' Floor leaves up to numRows - 1 spare pixels at the bottom. Example: 170 / 9 = 18.9
            ' becomes 18. Without the Today row, 170 / 8 = 21.25 becomes 21.
            Return System.Math.Floor(_InternalBounds.Height / numRows)

        End Get
    End Property

#End Region

#Region " Rendering Routines "

    Private Sub RenderArrowButton(ByVal dc As Graphics, ByVal item As DateButtonItem)

        Dim arrowBrush As SolidBrush = Nothing
        Select Case item.State
            Case AppointmentButtonState.Down
                ' Alpha by state: 200 when pressed, full when hovered, 128 otherwise.
                arrowBrush = New SolidBrush(Color.FromArgb(200, _ap.HeaderAlternateTitleColor))
            Case AppointmentButtonState.Hover
                arrowBrush = New SolidBrush(_ap.HeaderAlternateTitleColor)
            Case Else
                arrowBrush = New SolidBrush(Color.FromArgb(128, _ap.HeaderAlternateTitleColor))
        End Select

        Select Case item.ButtonType
            Case DateButtonType.NextMonthArrow
                ' Fills a triangle whose point is at the right edge. The previous-month arrow
                ' mirrors it.
                dc.FillPolygon(arrowBrush, New PointF() _
                                             {New PointF(item.Bounds.Left, item.Bounds.Top), _
                                              New PointF(item.Bounds.Right, item.Bounds.Top + (item.Bounds.Height / 2)), _
                                              New PointF(item.Bounds.Left, item.Bounds.Bottom)})

            Case DateButtonType.PreviousMonthArrow
                dc.FillPolygon(arrowBrush, New PointF() _
                                             {New PointF(item.Bounds.Right, item.Bounds.Top), _
                                              New PointF(item.Bounds.Left, item.Bounds.Top + (item.Bounds.Height / 2)), _
                                              New PointF(item.Bounds.Right, item.Bounds.Bottom)})
        End Select

        arrowBrush.Dispose()

    End Sub
    Private Sub RenderDateButtons(ByVal dc As Graphics)

        Dim dateButton As DateButtonItem

        'Use Strings so that simple DrawString(x) call may be used.
        'This is useful so that we may utilize an individual Title property.
        Dim buttonBackBrush As LinearGradientBrush
        Dim buttonTextBrush As SolidBrush
        Dim buttonTextFormattter As New StringFormat

        Dim buttonTextColor As Color
        Dim buttonBorderDraw As Pen
        Dim buttonGlossDraw As Image
        Dim renderAsCurrentMonth As Boolean = True

        Dim ap As ApplicationThemeProperties = _ap
        buttonTextFormattter.Alignment = StringAlignment.Center
        buttonTextFormattter.LineAlignment = StringAlignment.Center

        For Each dateButton In _DateButtons

            'Draw the arrow artwork.
            Select Case dateButton.ButtonType
                Case DateButtonType.NextMonthArrow, DateButtonType.PreviousMonthArrow
                    Me.RenderArrowButton(dc, dateButton)
                Case Else

                    'Reset the renderToCurrentMonth flag if necessary.
                    renderAsCurrentMonth = True

                    Select Case dateButton.State

                        Case AppointmentButtonState.Down

                            'Setup the brush.
                            buttonBackBrush = New LinearGradientBrush(dateButton.Bounds, _
                                                                      ap.ThemedLinkMenuItemBackDownBegin, _
                                                                      ap.ThemedLinkMenuItemBackDownEnd, _
                                                                      ap.ThemedLinkMenuItemBackDownDirection)

                            'Setup the text.
                            buttonTextColor = ap.ThemedLinkMenuItemTextDownColor

                        Case AppointmentButtonState.Hover, AppointmentButtonState.SelectedHover

                            'Setup the brush.
                            buttonBackBrush = New LinearGradientBrush(dateButton.Bounds, _
                                                                      ap.ThemedLinkMenuItemBackHoverBegin, _
                                                                      ap.ThemedLinkMenuItemBackHoverEnd, _
                                                                      ap.ThemedLinkMenuItemBackHoverDirection)

                            'Setup the text.
                            buttonTextColor = ap.ThemedLinkMenuItemTextHoverColor

                        Case AppointmentButtonState.Selected

                            'Setup the brush.
                            buttonBackBrush = New LinearGradientBrush(dateButton.Bounds, _
                                                                      ap.ThemedLinkMenuItemBackSelectedBegin, _
                                                                      ap.ThemedLinkMenuItemBackSelectedEnd, _
                                                                      ap.ThemedLinkMenuItemBackSelectedDirection)

                            'Setup the text.
                            buttonTextColor = ap.ThemedLinkMenuItemTextSelectedColor

                        ' Normal cells get no background, only text.
                        Case Else
                            buttonBackBrush = Nothing
                            'Setup the text.
                            buttonTextColor = ap.ThemedLinkMenuItemTextNormalColor
                    End Select

                    'Render the button's back.
                    If (buttonBackBrush IsNot Nothing) Then

                        'Paint the background aspect of the button.
                        Dim buttonPath As GraphicsPath = UIBasics.CreateRoundedRectangle(dateButton.Bounds, UIRectanglePart.Full)
                        dc.FillPath(buttonBackBrush, buttonPath)

                        Dim upperCirclePaint As New RectangleF(dateButton.Bounds.Left, _
                                                               dateButton.Bounds.Top, _
                                                               dateButton.Bounds.Width, _
                                                               CInt(Math.Ceiling(dateButton.Bounds.Height / 2)))

                        Dim lowerCirclePaint As New RectangleF(dateButton.Bounds.Left, _
                                                               dateButton.Bounds.Top + CInt(Math.Ceiling(dateButton.Bounds.Height / 2)), _
                                                               dateButton.Bounds.Width, _
                                                               CInt(Math.Ceiling(dateButton.Bounds.Height / 2)))


                        'Create the pen.
                        buttonBorderDraw = New Pen(ap.ThemedLinkMenuItemBorderColor, 1)
                        dc.DrawPath(buttonBorderDraw, buttonPath)
                        buttonBorderDraw.Dispose()
                        buttonPath.Dispose()

                        'Draw the gloss or refraction.
                        buttonGlossDraw = Nothing
                        Select Case ap.ThemedLinkMenuItemBackSpecialEffect
                            Case ApplicationThemeEffects.PrimaryGlassOverlay
                                ' The overlay image is created for each button on each paint and
                                ' disposed right after it is drawn.
                                buttonGlossDraw = ApplicationTheme.RenderGlassOverlay(New Rectangle(Math.Floor(dateButton.Bounds.Left), _
                                                                                                       Math.Floor(dateButton.Bounds.Top), _
                                                                                                       Math.Floor(dateButton.Bounds.Width), _
                                                                                                       Math.Floor(dateButton.Bounds.Height)))
                            Case ApplicationThemeEffects.RefractedOverlay
                                buttonGlossDraw = ApplicationTheme.RenderRefractedOverlay(New Rectangle(Math.Floor(dateButton.Bounds.Left), _
                                                                                                           Math.Floor(dateButton.Bounds.Top), _
                                                                                                           Math.Floor(dateButton.Bounds.Width), _
                                                                                                           Math.Floor(dateButton.Bounds.Height)))
                        End Select
                        If buttonGlossDraw IsNot Nothing Then
                            dc.DrawImage(buttonGlossDraw, dateButton.Bounds, _
                                         New RectangleF(0, 0, buttonGlossDraw.Width, buttonGlossDraw.Height), _
                                         GraphicsUnit.Pixel)
                            buttonGlossDraw.Dispose()
                            buttonGlossDraw = Nothing
                        End If
                    End If

                    'Are we rendering the title and do we adjust secondary month rendering.
                    If dateButton.ButtonType = DateButtonType.Today Then
                        renderAsCurrentMonth = False
                    End If

                    'Dims the text for the secondary months.
                    If renderAsCurrentMonth _
                    AndAlso Not (dateButton.State = AppointmentButtonState.Hover) _
                    AndAlso (Not (dateButton.ButtonDate.Month = _RenderDate.Month)) Then
                        ' Days from the adjacent months are drawn at half alpha. A hovered cell
                        ' and the Today button keep full colour.
                        buttonTextColor = Color.FromArgb(128, buttonTextColor)
                    End If

                    'Render the button's text.
                    buttonTextBrush = New SolidBrush(buttonTextColor)
                    ' An empty Title means a day cell, which shows its day number. The Today
                    ' button shows its date string instead.
                    If dateButton.Title.Length = 0 Then
                        dc.DrawString(dateButton.ButtonDate.Day.ToString, _HeaderFont, buttonTextBrush, dateButton.Bounds, buttonTextFormattter)
                    Else
                        dc.DrawString(dateButton.Title, _HeaderFont, buttonTextBrush, dateButton.Bounds, buttonTextFormattter)
                    End If
                    If buttonBackBrush IsNot Nothing Then
                        buttonBackBrush.Dispose()
                    End If
                    buttonBackBrush = Nothing
                    buttonTextBrush.Dispose()
            End Select
        Next
        buttonTextFormattter.Dispose()
        ap = Nothing

    End Sub
    ''' <summary>
    ''' A new canvas sized to the control is created on every paint, so a resize needs no separate
    ''' canvas update.
    ''' </summary>
    Private Sub RenderBackground()

        'Creates the background for rendering borders.
        'Also renders a transparent color over the entire surface to make the control "glassy" and to go
        'with the contents of the landscape on which it is placed.
        Dim backBrush As New LinearGradientBrush(ClientRectangle, Color.WhiteSmoke, Color.White, LinearGradientMode.ForwardDiagonal)
        Dim borderDraw As New Pen(_ap.HeaderAlternateGradientBegin)

        'Used to determine the transparent level of the main color.
        Dim gradientAlpha As Integer = 60

        'Setup the render bitmap.
        CreateRenderCanvas()

        'Render the background.
        Dim ghostBrush As SolidBrush
        Dim mainColor As Color = _ap.HeaderAlternateGradientBegin
        ' For a neutral grey at 128 or darker, the column tint uses alpha 20 instead of 60, so
        ' dark themes do not darken the weekend columns too much.
        If mainColor.R = mainColor.G _
        AndAlso mainColor.R = mainColor.B _
        AndAlso mainColor.R <= 128 Then
            gradientAlpha = 20
        End If
        mainColor = Nothing
        ghostBrush = New SolidBrush(Color.FromArgb(gradientAlpha, _ap.HeaderAlternateGradientBegin))
        Dim dc As Graphics = CreateRenderGraphics()
        dc.FillRectangle(backBrush, ClientRectangle)
        dc.DrawRectangle(borderDraw, New Rectangle(0, 0, Width - 1, Height - 1))
        ' These two strips shade the Sunday and Saturday columns, from below the weekday row down
        ' to the footer. With the default size that is y 40 to 156.
        dc.FillRectangle(ghostBrush, New RectangleF(_InternalBounds.Left, _HeaderBounds.Bottom + Me.RowHeight, Me.ColumnWidth, _FooterBounds.Top - (_HeaderBounds.Bottom + Me.RowHeight)))
        dc.FillRectangle(ghostBrush, New RectangleF(_InternalBounds.Right - Me.ColumnWidth, _HeaderBounds.Bottom + Me.RowHeight, Me.ColumnWidth, _FooterBounds.Top - (_HeaderBounds.Bottom + Me.RowHeight)))
        ghostBrush.Dispose()

        'Clean Up.
        borderDraw.Dispose()
        dc.Dispose()
        backBrush.Dispose()
    End Sub
    Private Sub RenderExtendedCalendar(ByVal e As PaintEventArgs)

    End Sub
    Private Sub RenderMonthCalendar(ByVal e As PaintEventArgs)

        'Render the days, etc.
        Me.RenderBackground()
        Dim dc As Graphics = Me.CreateRenderGraphics
        Me.RenderHeader(dc)
        Me.RenderDateButtons(dc)
        If _ShowTodayButton Then
            Me.RenderTodayFooter(dc)
        End If

        'Render to the actual e.Graphics
        Dim bufferBrush As New TextureBrush(_Canvas)
        ' The TextureBrush tiles the canvas from the origin, so the canvas lines up pixel for
        ' pixel with the control and only the clipped area is copied.
        e.Graphics.FillRectangle(bufferBrush, e.ClipRectangle)
        bufferBrush.Dispose()

        'Clean up
        dc.Dispose()

    End Sub
    Private Sub RenderHeader(ByVal dc As Graphics)

        'Collection Variables
        Dim headerBackBrush As SolidBrush
        Dim headerTextBrush As SolidBrush
        Dim headerDateTime As String
        Dim headerTextFormattter As New StringFormat

        Dim weekdaysBounds As Rectangle
        Dim weekdayText As String
        Dim weekDayRectangle As RectangleF
        Dim weekDayX As Single

        Dim headerDrawBorder As Pen

        'Setup Collection Variables
        headerBackBrush = New SolidBrush(_ap.HeaderAlternateGradientBegin)
        headerTextBrush = New SolidBrush(_ap.HeaderAlternateTitleColor)
        ' The month name follows the current culture.
        headerDateTime = Me._RenderDate.ToString("MMMM, yyyy")
        weekdaysBounds = New Rectangle(Me._HeaderBounds.Left, Me._HeaderBounds.Bottom, Me._HeaderBounds.Width, Me.RowHeight)
        weekDayX = weekdaysBounds.Left
        headerDrawBorder = New Pen(_ap.HeaderAlternateGradientBegin)

        'Header Formatting
        headerTextFormattter.Alignment = StringAlignment.Center
        headerTextFormattter.LineAlignment = StringAlignment.Center

        'Draw the background and text for the header.
        dc.FillRectangle(headerBackBrush, _HeaderBounds)
        dc.DrawString(headerDateTime, _HeaderFont, headerTextBrush, _HeaderBounds, headerTextFormattter)

        'Draw the weekdays day letters.
        'The actual rectangles start mid phase of the row because the day should be centered
        'around the weekdaysBounds center line (y).
        'Below because weekdayText will change
        For Each weekdayText In _WeekDays
            weekDayRectangle = New RectangleF(weekDayX, weekdaysBounds.Top, Me.ColumnWidth, weekdaysBounds.Height)
            dc.DrawString(weekdayText, _HeaderFont, Brushes.Black, weekDayRectangle, headerTextFormattter)
            weekDayX = weekDayX + Me.ColumnWidth
        Next

        'Draw the line seperating the weekday header from the rest of the control.
        dc.DrawLine(headerDrawBorder, weekdaysBounds.Left, weekdaysBounds.Bottom, weekdaysBounds.Right, weekdaysBounds.Bottom)

        'Clean Up
        headerBackBrush.Dispose()
        headerTextBrush.Dispose()
        headerTextFormattter.Dispose()
        headerDrawBorder.Dispose()

    End Sub
    Private Sub RenderTodayFooter(ByVal dc As Graphics)

        'Create the buttons.
        Dim todayTextFont As New Font(_HeaderFont, FontStyle.Bold)

        'formatters and drawing devices
        Dim todayTextFormatter As New StringFormat
        ' Requires the Today button to be in the list. This method is only called when
        ' _ShowTodayButton is True, and in that case the rebuild always adds one.
        Dim todayDateButtonIndex As Integer = GetTodayButtonIndex()
        Dim todayDateButton As DateButtonItem = _DateButtons(todayDateButtonIndex)
        Dim todayBorderDraw As New Pen(_ap.HeaderAlternateGradientBegin)

        'Draw the elements.
        todayTextFormatter.Alignment = StringAlignment.Near
        todayTextFormatter.LineAlignment = StringAlignment.Center
        ' Only the label is drawn here. The clickable date after it is drawn with the other
        ' buttons.
        dc.DrawString(Me._TodayText, todayTextFont, Brushes.Black, Me._FooterBounds, todayTextFormatter)
        dc.DrawLine(todayBorderDraw, _FooterBounds.Left, _FooterBounds.Top, _FooterBounds.Right, _FooterBounds.Top)

        'Dispose of renderers.
        todayBorderDraw.Dispose()
        todayTextFont.Dispose()
        todayTextFormatter.Dispose()

    End Sub

#End Region

#Region " Create Methods "

    Private Sub CreateArrowButtons()
        If _ShowArrowButtons Then

            'Create the arrow x days before so that the bounds may be used for hit-testing.
            Dim previousArrow As New RectangleF(_HeaderBounds.Left + MARGIN_BUFFER, _
                                                _HeaderBounds.Top + 3, _
                                                8, _
                                                _HeaderBounds.Height - 6)
            ' Both arrows are 8 wide and inset 3 at top and bottom. With an 18-pixel header they
            ' are 12 tall. The next arrow ends 4 pixels inside the right edge, the same margin the
            ' previous arrow has on the left.
            Dim nextArrow As New RectangleF(_HeaderBounds.Right - 12, _
                                            _HeaderBounds.Top + 3, _
                                            8, _
                                            _HeaderBounds.Height - 6)

            ' Each arrow holds the first day of the adjacent month. With sync on, clicking it
            ' selects that day and moves the display there; with sync off it only moves the display.
            Dim currentMonth As New Date(RenderDate.Year, RenderDate.Month, 1)
            _DateButtons.Add(New DateButtonItem(DateButtonType.PreviousMonthArrow, _
                                                previousArrow, _
                                                currentMonth.AddMonths(-1), _
                                                AppointmentButtonState.Normal))
            _DateButtons.Add(New DateButtonItem(DateButtonType.NextMonthArrow, _
                                                nextArrow, _
                                                currentMonth.AddMonths(1), _
                                                AppointmentButtonState.Normal))

        End If
    End Sub
    ''' <summary>
    ''' Clears and refills _DateButtons in this order: day cells row by row, then the Today button,
    ''' then the arrows. CurrentWeek depends on the day cells coming first.
    ''' </summary>
    Private Sub CreateDateButtonsMatrix()

        'Used when drawing an actual day and when iterating.
        Dim firstSundayOfCalendar As Date = Me.GetFirstSundayOfCalendarDisplay
        Dim dayDate As Date

        'Used to handle rendering of non-month days.
        Dim firstDayOfMonth As New Date(RenderDate.Year, RenderDate.Month, 1)
        Dim lastDayOfMonth As New Date(RenderDate.Year, RenderDate.Month, Date.DaysInMonth(RenderDate.Year, RenderDate.Month))

        'Utilized in loop to create buttons.
        Dim currentDateButton As DateButtonItem
        Dim counter As Integer
        Dim buttonType As DateButtonType
        Dim dayBounds As RectangleF

        'Preset column and row for better iteration algorithm.
        Dim x As Single = _HeaderBounds.Left
        ' The first week row starts below the title row and the weekday-letter row.
        Dim y As Integer = _HeaderBounds.Bottom + Me.RowHeight


        Dim buttonState As AppointmentButtonState
        ' The time is removed so the comparison with the midnight dayDate values can match.
        Dim currentDateNoTime As New Date(_CurrentDate.Year, _CurrentDate.Month, _CurrentDate.Day)

        'Create the buttons
        _DateButtons.Clear()
        ' The grid always covers 42 days, six weeks of seven, starting on the Sunday on or before
        ' the 1st. Every layout has room for a 31-day month that starts on a Saturday.
        For counter = 0 To 41

            'Get the current date.
            dayDate = firstSundayOfCalendar.AddDays(counter)

            'Reset the value of control and button.
            'Skips this rendering and all processing below.
            If Not (Me._ShowDatesInOtherMonths) Then
                ' Hidden days outside the month still move x and y forward, so the remaining cells
                ' keep their fixed row and column.
                If dayDate < firstDayOfMonth OrElse dayDate > lastDayOfMonth Then

                    If dayDate.DayOfWeek = DayOfWeek.Saturday Then
                        x = _HeaderBounds.Left
                        y = y + Me.RowHeight
                    Else
                        x = x + Me.ColumnWidth
                    End If
                    Continue For
                End If
            End If

            'Determine the type of button.
            If dayDate < firstDayOfMonth Then
                buttonType = DateButtonType.PreviousMonth
            ElseIf dayDate > lastDayOfMonth Then
                buttonType = DateButtonType.NextMonth
            Else
                buttonType = DateButtonType.CurrentMonth
            End If

            'Determine information for new item.
            dayBounds = New RectangleF(x, y, Me.ColumnWidth, Me.RowHeight)
            If (dayDate = currentDateNoTime) Then
                buttonState = AppointmentButtonState.Selected
            Else
                buttonState = AppointmentButtonState.Normal
            End If

            'Create the button.
            currentDateButton = New DateButtonItem(buttonType, dayBounds, dayDate, buttonState)

            _DateButtons.Add(currentDateButton)

            'Check to see if the day is a Saturday.  If it is, then go to the next row.  Always increment the x value.
            If dayDate.DayOfWeek = DayOfWeek.Saturday Then
                ' Columns run Sunday to Saturday, so a Saturday ends a row.
                x = _HeaderBounds.Left
                y = y + Me.RowHeight
            Else
                x = x + Me.ColumnWidth
            End If

        Next counter

        'Create the today button.
        Me.CreateTodayButton()

        'Create the arrow buttons, if requested.
        Me.CreateArrowButtons()

    End Sub
    ''' <summary>
    ''' Example with the default 184x178 size: the inner area is 176x170 and rows are 18 high. The
    ''' header then spans y 4-22, and the footer starts at 174 - 18 = 156.
    ''' </summary>
    Private Sub CreateInternalBounds()

        'All Set here for easy updates when changing the bounds.

        'Set up the control area and the headers
        _InternalBounds = New Rectangle(MARGIN_BUFFER, MARGIN_BUFFER, Width - (MARGIN_BUFFER * 2), Height - (MARGIN_BUFFER * 2))
        ' _InternalBounds must be set first because RowHeight divides its height.
        _HeaderBounds = New Rectangle(_InternalBounds.Left, _InternalBounds.Top, _InternalBounds.Width, Me.RowHeight)

        'Set up the footer area.
        If _ShowTodayButton Then
            _FooterBounds = New Rectangle(_InternalBounds.Left, _InternalBounds.Bottom - Me.RowHeight, _InternalBounds.Width, Me.RowHeight)
        Else
            _FooterBounds = New Rectangle(_InternalBounds.Left, _InternalBounds.Bottom, _InternalBounds.Width, 0)
        End If

    End Sub
    Private Function CreateInvalidationRegion(ByVal itemBounds As RectangleF) As Region
        ' The area is grown by one pixel on each side so the button's one-pixel border is
        ' repainted too.
        Return New Region(New RectangleF(itemBounds.Left - 1, itemBounds.Top - 1, itemBounds.Width + 2, itemBounds.Height + 2))
    End Function
    Private Sub CreateRenderCanvas()

        If _Canvas IsNot Nothing Then
            Try
                _Canvas.Dispose()
                _Canvas = Nothing
            Catch ex As Exception
                'Do nothing.
            End Try
        End If

        _Canvas = New Bitmap(Width, Height)

    End Sub
    Private Function CreateRenderGraphics() As Graphics

        'Creates and configs the graphics.
        Dim dc As Graphics = Graphics.FromImage(_Canvas)
        dc.SmoothingMode = SmoothingMode.HighQuality
        dc.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit

        Return dc

    End Function
    Private Sub CreateTodayButton()
        If _ShowTodayButton Then
            'Create the buttons.
            Dim footerButtonBounds As RectangleF
            Dim todayDateButton As DateButtonItem
            Dim todayTextFont As New Font(_HeaderFont, FontStyle.Bold)
            Dim currentDateString As String
            Dim currentDateTime As Date
            Dim todayTextWidth As Single
            Dim dateNumberWidth As Single
            Dim dc As Graphics

            dc = Me.CreateGraphics
            currentDateTime = Date.Now
            currentDateString = currentDateTime.ToShortDateString
            ' The label width plus 2 sets where the Today button starts. Its width is the date
            ' text width plus 4.
            todayTextWidth = dc.MeasureString(_TodayText, todayTextFont).Width + 2
            dateNumberWidth = dc.MeasureString(currentDateString, _HeaderFont).Width + 4

            footerButtonBounds = New RectangleF(_FooterBounds.Left + todayTextWidth, _
                                                _FooterBounds.Top, _
                                                dateNumberWidth, _
                                                _FooterBounds.Height)

            ' Date.Now keeps its time here. SetActiveDate removes the time when this button is
            ' clicked.
            todayDateButton = New DateButtonItem(DateButtonType.Today, _
                                                 currentDateString, _
                                                 footerButtonBounds, _
                                                 Date.Now, _
                                                 AppointmentButtonState.Normal)

            _DateButtons.Add(todayDateButton)

            'Clean up
            dc.Dispose()
            todayTextFont.Dispose()
        End If
    End Sub
    Private Function GetFirstSundayOfCalendarDisplay() As Date
        Dim firstDay As New Date(_RenderDate.Year, _RenderDate.Month, 1)
        ' DayOfWeek counts Sunday as 0. A 1st falling on a Wednesday (3) moves back 3 days to the
        ' Sunday.
        Return firstDay.AddDays(firstDay.DayOfWeek * -1)
    End Function

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Returns -1 when no Today button exists.
    ''' </summary>
    Private Function GetTodayButtonIndex() As Integer
        Dim indexFound As Integer = -1
        For counter As Integer = 0 To _DateButtons.Count - 1
            If _DateButtons(counter).ButtonType = DateButtonType.Today Then
                indexFound = counter
                Exit For
            End If
        Next
        Return indexFound
    End Function
    Private Sub HandleThemeChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If ApplicationTheme.ThemeProperties Is Nothing Then
            _ap = New CoolBreezeTheme
        Else
            _ap = ApplicationTheme.ThemeProperties
        End If
    End Sub
    ''' <summary>
    ''' Runs every button through the hover and press state machine, then repaints only the buttons
    ''' whose state changed.
    ''' </summary>
    Private Sub ManageMouse(ByVal position As Point, ByVal mouseUpFired As Boolean)

        'I decided to include the mouse up in the manage mouse routine so that the "up" could be managed for hover effects.
        Dim changedButtons As New List(Of RectangleF)
        Dim itemRegion As Region

        'Handles normal Calendar Buttons.
        Dim counter As Integer
        Dim currentItem As DateButtonItem
        For counter = 0 To _DateButtons.Count - 1
            ' A click may rebuild the list with fewer buttons.
            If counter >= _DateButtons.Count Then Exit For
            currentItem = _DateButtons(counter)
            changedButtons.AddRange(Me.ManageMouseDateButton(counter, currentItem, position, mouseUpFired))
        Next

        'Invalidate the appropriate button parts that were updated. 
        For Each itemRectangle As RectangleF In changedButtons
            itemRegion = Me.CreateInvalidationRegion(itemRectangle)
            Me.Invalidate(itemRegion)
            itemRegion.Dispose()
        Next itemRectangle

    End Sub
    Private Function ManageMouseDateButton(ByVal index As Integer, ByVal buttonItem As DateButtonItem, ByVal position As Point, ByVal mouseUpFired As Boolean) As RectangleF()

        'Used to handle the expansion.
        Dim changedButtons As New List(Of RectangleF)
        Dim doNotReplaceButtonItem As Boolean = False

        'Handles Hover
        If buttonItem.Bounds.Contains(position) Then

            'If the item is not hover.
            If Not (buttonItem.State = AppointmentButtonState.Hover) _
            AndAlso Not (buttonItem.State = AppointmentButtonState.SelectedHover) _
            AndAlso Not (buttonItem.State = AppointmentButtonState.Down) Then
                ' While the button is held, moving onto another cell does not hover it, so only
                ' the cell where the press started can become Down. Its bounds are still queued
                ' for repaint.
                If Me._IsMouseDown = False Then
                    If buttonItem.State = AppointmentButtonState.Selected Then
                        buttonItem.State = AppointmentButtonState.SelectedHover
                    Else
                        buttonItem.State = AppointmentButtonState.Hover
                    End If
                End If
                changedButtons.Add(buttonItem.Bounds)

            Else

                'If the item was hovered and the mouse is down on it, make it down.
                If (buttonItem.State = AppointmentButtonState.Hover OrElse buttonItem.State = AppointmentButtonState.SelectedHover) _
                AndAlso Me._IsMouseDown = True Then

                    'Set it to down and add it to the changed buttons.
                    buttonItem.State = AppointmentButtonState.Down
                    ' Hover turns into Down only on a press that starts over a hovered cell, so a
                    ' press needs at least one move event over the cell first.
                    changedButtons.Add(buttonItem.Bounds)

                Else

                    ' A click counts only when the mouse is released over the same button that
                    ' went Down. A release elsewhere returns a Down button to Normal in the
                    ' outside branch and changes no date.
                    If mouseUpFired Then
                        If buttonItem.State = AppointmentButtonState.Down Then

                            ' The pressed cell shows as selected even when the setter below changes nothing.
                            buttonItem.State = AppointmentButtonState.Selected
                            _DateButtons(index) = buttonItem
                            changedButtons.Add(buttonItem.Bounds)

                            'Change the date/CurrentDate from the rendered item. With sync off, an
                            'arrow only turns the month shown and leaves CurrentDate as it was.
                            If Not _SyncCurrentAndRenderDate AndAlso (buttonItem.ButtonType = DateButtonType.NextMonthArrow OrElse
                            buttonItem.ButtonType = DateButtonType.PreviousMonthArrow) Then
                                Me.RenderDate = buttonItem.ButtonDate
                            Else
                                Me.CurrentDate = buttonItem.ButtonDate
                            End If

                            'Only invoke the DateChangedByClick event if user clicks a Current,
                            '  Previous, or Next month day.
                            If buttonItem.ButtonType <> DateButtonType.NextMonthArrow AndAlso
                            buttonItem.ButtonType <> DateButtonType.PreviousMonthArrow Then

                                ' With sync on, arrow buttons also set CurrentDate, to the first
                                ' day of the adjacent month, but they do not raise
                                ' DateChangedByClick. Day cells and the Today button do.
                                Me.OnDateChangedByClick(New DateChangedEventArgs(Me.CurrentDate))
                            End If

                            'Set a flag to ensure that this button isn't replaced.
                            'The set current date process should set everything right.
                            doNotReplaceButtonItem = True

                        End If

                    End If

                End If
            End If

        Else

            'Checks to see if the value was already hovered and if it was turned off by the application.
            If buttonItem.State = AppointmentButtonState.Hover Then

                'Invalidate the region the mouse left
                buttonItem.State = AppointmentButtonState.Normal
                changedButtons.Add(buttonItem.Bounds)


            ElseIf buttonItem.State = AppointmentButtonState.SelectedHover Then

                'Invalidate the region the mouse left
                buttonItem.State = AppointmentButtonState.Selected
                changedButtons.Add(buttonItem.Bounds)

            Else

                'Deals with any leftover button state.
                If mouseUpFired Then
                    If buttonItem.State = AppointmentButtonState.Down Then
                        buttonItem.State = AppointmentButtonState.Normal
                        changedButtons.Add(buttonItem.Bounds)
                    End If
                End If
            End If

        End If

        'Replace the previous version of the button item.
        If doNotReplaceButtonItem = False Then
            ' DateButtonItem is a structure, so buttonItem is a copy and its state changes only
            ' take effect once written back here. After a click, the CurrentDate setter may
            ' already have cleared and rebuilt _DateButtons, or reset every state through
            ' SetActiveDate. Writing the stale Down copy back would then overwrite the new
            ' Selected state or the new list.
            _DateButtons(index) = buttonItem
        End If

        Return changedButtons.ToArray

    End Function
    ''' <summary>
    ''' Raises DateChanging, applies the date unless it is cancelled, updates cell states and
    ''' repaint areas, then raises DateChanged. Events are raised only when allowEvents is True.
    ''' </summary>
    Private Sub SetActiveDate(ByVal originalDate As Date, ByVal newDate As Date, ByVal allowEvents As Boolean)

        'Date variables
        Dim setDate As New Date(newDate.Year, newDate.Month, newDate.Day)
        Dim workingFirst As New Date(originalDate.Year, originalDate.Month, 1)
        Dim workingLast As New Date(originalDate.Year, originalDate.Month, Date.DaysInMonth(originalDate.Year, originalDate.Month))

        'Used to manage the invalidation calls.
        Dim doInvalidate As Boolean = False
        Dim invalidationItems As New List(Of RectangleF)

        'DateChanging Event
        Dim changingEventArg As New DateChangingEventArgs(originalDate, newDate)

        'Handles all processing in an all or nothing manner (depends on the cancel flag).
        Dim doChangedProcessing As Boolean = True

        'Run Events if necessary.
        If allowEvents Then
            ' OnDateChanging uses Invoke when called off the UI thread. Invoke waits for the
            ' handlers, so any Cancel they set is visible on the next line.
            Me.OnDateChanging(changingEventArg)
        End If

        'If cancelled restore the originalDate and invalidate.
        'All processing aborted.
        If changingEventArg.Cancel Then
            ' A cancel keeps the original day with its time removed, but _CurrentDate is still
            ' reassigned and the cells are still repainted. Only DateChanged is skipped.
            setDate = New Date(originalDate.Year, originalDate.Month, originalDate.Day)
            doChangedProcessing = False
        End If

        'Set the date even if this is the same date.
        _CurrentDate = setDate
        ' With sync on, the RenderDate setter rebuilds the cells whenever the date changes at all.
        ' The state loop below then works on that new list.
        If Me._SyncCurrentAndRenderDate Then
            Me.RenderDate = _CurrentDate
        End If

        'Handle new month since the currentDate is syncd to the Render Date.
        If setDate < workingFirst OrElse setDate > workingLast Then
            ' The range comes from the original date's month. If the new date leaves that month,
            ' every cell is rebuilt and the whole control repainted. Otherwise only the cells
            ' whose state changes are repainted.
            Me.CreateDateButtonsMatrix()
            doInvalidate = True
        End If

        'Manage the invalidation routine to ensure invalidation only occurs on necessary pieces.
        Dim counter As Integer
        Dim currentItem As DateButtonItem
        If Not (doInvalidate) Then
            For counter = 0 To _DateButtons.Count - 1

                'Gets the item.
                currentItem = _DateButtons(counter)

                ' setDate has no time part. The Today button carries Date.Now with its time, so it
                ' normally fails this test and is reset to Normal.
                If currentItem.ButtonDate = setDate Then

                    'Sets the state to selected and adds it to the list for invalidation.
                    currentItem.State = AppointmentButtonState.Selected
                    invalidationItems.Add(currentItem.Bounds)

                Else

                    'Resets the current state to normal unless the state is currently normal.
                    'In this case add the item to the invalidation list.
                    If Not (currentItem.State = AppointmentButtonState.Normal) Then
                        currentItem.State = AppointmentButtonState.Normal
                        invalidationItems.Add(currentItem.Bounds)
                    End If
                End If
                ' The copy must be written back because the list holds structures.
                _DateButtons(counter) = currentItem
            Next
        End If

        'Invalidate everything if doInvalidate is True, otherwise invalidate the necessary buttons.
        If doInvalidate Then
            Me.Invalidate()
        Else

            For Each itemRectangle As RectangleF In invalidationItems
                Dim itemRegion As Region = Me.CreateInvalidationRegion(itemRectangle)
                Me.Invalidate(itemRegion)
                itemRegion.Dispose()
            Next itemRectangle

        End If

        'Run Events if necessary.
        If doChangedProcessing Then
            If allowEvents Then
                Me.OnDateChanged(New DateChangedEventArgs(_CurrentDate))
            End If
        End If

    End Sub

#End Region

#Region " Overridden Members "

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        'Handle Theme Changes
        If ApplicationTheme.ThemeProperties Is Nothing Then
            _ap = New CoolBreezeTheme
        Else
            _ap = ApplicationTheme.ThemeProperties
        End If
        ' Registers for theme changes. OnApplicationThemeChanged takes the new theme and repaints.
        ApplicationTheme.AddControlToThemeChangedCollection(Me)

    End Sub
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = MouseButtons.Left Then
            _IsMouseDown = True
            ManageMouse(e.Location, False)
        End If
        MyBase.OnMouseDown(e)
    End Sub
    Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
        ' This point lies to the right of every button, so any hover state is cleared when the
        ' mouse leaves.
        ManageMouse(New Point(Me.Width + 1, 0), False)
        MyBase.OnMouseLeave(e)
    End Sub
    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        ManageMouse(e.Location, False)
        MyBase.OnMouseMove(e)
    End Sub
    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        ' A release counts only after a left-button press inside the control. Presses with other
        ' buttons and releases of drags that began elsewhere are ignored.
        If _IsMouseDown Then
            _IsMouseDown = False
            ManageMouse(e.Location, True)
        End If
        MyBase.OnMouseUp(e)
    End Sub
    ''' <summary>
    ''' Left empty because the canvas covers the whole client area. Erasing first would only cause
    ''' flicker.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)

    End Sub
    Protected Overrides Sub OnStrataPaint(ByVal e As PaintEventArgs)

        'I pulled the painting routine here to try and reduce the overhead associated with paint events.
        RenderMonthCalendar(e)

    End Sub
    Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)
        ' Bounds must come before the cells because cell positions are taken from them.
        Me.CreateInternalBounds()
        Me.CreateDateButtonsMatrix()
        MyBase.OnSizeChanged(e)
        Me.Invalidate()
    End Sub

#End Region

#End Region

#Region " Class Variables "

    ''' <summary>
    ''' A default theme lets the control paint before OnLoad chooses the application theme.
    ''' </summary>
    Private _ap As ApplicationThemeProperties = New CoolBreezeTheme
    Private _AllowSelectedDateToBeReselected As Boolean = False
    Private _Canvas As Bitmap
    ''' <summary>
    ''' Both dates start as today with no time part.
    ''' </summary>
    Private _CurrentDate As Date = Date.Now.Date
    Private _InternalBounds As Rectangle '(minus the magin)
    Private _HeaderBounds As Rectangle
    Private _FooterBounds As Rectangle

    Private _HeaderFont As New Font("Microsoft Sans Serif", 9, FontStyle.Regular, GraphicsUnit.Point)
    Private _DateButtons As New List(Of DateButtonItem)
    Private _WeekDays() As String = {"S", "M", "T", "W", "T", "F", "S"}

    Private _IsMouseDown As Boolean = False
    Private _RenderDate As Date = Date.Now.Date
    Private _ShowArrowButtons As Boolean = True
    Private _ShowDatesInOtherMonths As Boolean = True
    Private _ShowTodayButton As Boolean = True
    Private _SyncCurrentAndRenderDate As Boolean = True
    Private _TodayText As String = "Today:"

#End Region

#Region " Constructor "
    Public Sub New()
        InitializeComponent()
        Me.CreateInternalBounds()
        Me.CreateDateButtonsMatrix()
        ' Replaces the fixed fallback letters in _WeekDays with initials from the current culture.
        Me.BuildWeekdaysList()
    End Sub
#End Region

#Region " Private Methods "
    Private Sub BuildWeekdaysList()

        'Builds the weekday letter list.
        Dim weekdays As New List(Of String)
        For Each weekdayName As String In System.Globalization.DateTimeFormatInfo.CurrentInfo.DayNames
            ' DayNames always starts with Sunday, which matches the grid's Sunday-first columns
            ' whatever the culture.
            weekdays.Add(weekdayName.Substring(0, 1).ToUpper)
        Next weekdayName

        'Make the final assignment
        _WeekDays = weekdays.ToArray

    End Sub
#End Region

#Region " IThemeChanged Members "
    Public Sub OnApplicationThemeChanged(ByVal properties As ApplicationThemeProperties) _
                Implements IThemeChangedWatcher.OnApplicationThemeChanged
        If properties Is Nothing Then
            _ap = New CoolBreezeTheme
        Else
            _ap = properties
        End If
        Me.Invalidate()
    End Sub
#End Region

End Class
End Namespace
