' Provides a masked date entry box with a calendar drop-down. Keystrokes edit a fixed-width text
' such as MM/dd/yyyy, and each edit is parsed back into the Date held in _Value. Typed input runs
' OnKeyPress, then AllowEntry (which may rewrite or skip the keystroke), then the TextValue
' setter, UpdateValue, the Value setter and UpdateText, so the text is rebuilt from the date after
' every commit. _TextIndex is the shared cursor into _TextValue, and the Current* properties map
' it to a segment and read or write that segment at fixed offsets. Mouse handlers and
' OnStrataPaint drive the drop-down button, the popup calendar and painting, and the control also
' acts as a bindable field of a business object.
Imports ContentAlignment = System.Drawing.ContentAlignment
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports VelmeNex.StrataFrame.Business
Imports VelmeNex.StrataFrame.Messaging
Imports System.Runtime.InteropServices
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.VisualStyles

Namespace UI.Windows.Forms
''' <summary>
''' Represents a rich date entry control similar to, but more stylish than, the Microsoft DateTimePicker.
''' </summary>
<ToolboxItem(True), ToolboxBitmapAttribute(GetType(IconFinder), "DateBox.bmp")> _
Public Class DateBox : Inherits StrataUserControlBase : Implements IBusinessBindable, System.ComponentModel.ISupportInitialize

#Region " Imports/Declarations "
    ''' <summary>
    ''' Category names shown in the property grid for the data and behaviour properties declared
    ''' below.
    ''' </summary>
    Private Const DATE_DATA As String = "StrataFrame: Data"
    Private Const DATE_BEHAVIOR As String = "StrataFrame: Behavior"

    ''' <summary>
    ''' Pixel margins around the text area. TextArea insets by these on each side, and the caret
    ''' height of ClientRectangle.Height - 6 is the client height with both vertical margins
    ''' removed.
    ''' </summary>
    Private Const Side_Margin As Integer = 3
    Private Const TopBottom_Margin As Integer = 3

    ''' <summary>
    ''' Shared by all instances. When it is not Default it replaces each box's own DateFormat, and
    ''' setting it raises DateFormatOverrideChanged so subscribed boxes rebuild their text.
    ''' </summary>
    Private Shared _DateFormatOverride As DateFormats = DateFormats.Default
    ''' <summary>
    ''' The same flags are used to measure the text on mouse down and to draw it, so hit-testing
    ''' widths match the drawn layout.
    ''' </summary>
    Private _ActiveTextFormatFlags As TextFormatFlags = TextFormatFlags.PreserveGraphicsClipping Or TextFormatFlags.VerticalCenter
    ''' <summary>
    ''' One-shot flag. Left, Back or Right set it to False while other controls share the parent,
    ''' and it is restored on key up or by the next Validating, which it cancels once.
    ''' </summary>
    Private _AllowFocusChange As Boolean = True

    Private _BusinessObject As BusinessLayer
    Private _CalendarControl As CalendarControl
    ''' <summary>
    ''' Caret location in client coordinates. PositionCaret recomputes it, and OnStrataPaint pushes
    ''' it to the native caret while the control is focused.
    ''' </summary>
    Private _CaretPos As New Point(2, 1)
    Private _CaretSize As New Size(1, 10)
    Private _DateDisplayTrimmingOption As DateDisplayTrimming = DateDisplayTrimming.NeverTrimNonEssentialZeros
    Private _DateFormat As DateFormats = DateFormats.MonthDayYear
    Private _DateSeparator As String = "/"
    Private _DisabledForeColor As Color = Color.FromArgb(70, 70, 70)
    Private _DropDownState As ComboBoxState = ComboBoxState.Normal
    Private _DropdownWidth As Int32 = 15
    ''' <summary>
    ''' Sentinel date meaning "no value". When _Value equals it, the text shows only blanks and
    ''' separators, and Add, Subtract or opening the calendar start from today instead.
    ''' </summary>
    Private _EmptyValue As New Date(1800, 1, 1)
    ''' <summary>
    ''' True while the calendar popup is open. It keeps the drop-down button pressed and makes
    ''' OnLostFocus skip its work.
    ''' </summary>
    Private _IsDroppedDown As Boolean = False
    ''' <summary>
    ''' Default shortcut keys. ProcessCmdKey compares them against the full key data, including
    ''' modifiers.
    ''' </summary>
    Private _LastOfMonthKey As Keys = Keys.H
    Private _LastOfYearKey As Keys = Keys.R
    Private _Popup As Popup
    Private _ReadOnly As Boolean = False
    Private _SelectionStart As Integer = 0
    Private _SelectionStop As Integer = 0
    Private _SelectOnEntry As Boolean = False
    Private _SerializeValue As Boolean = False
    Private _StartOfMonthKey As Keys = Keys.M
    Private _StartOfYearKey As Keys = Keys.Y
    ''' <summary>
    ''' Caret position as a character index into _TextValue, from 0 up to the text length. Every
    ''' segment lookup is derived from it.
    ''' </summary>
    Private _TextIndex As Int32 = 0
    ''' <summary>
    ''' Rebuilt on each left mouse down from the current text, then read by
    ''' SetIndexFromMousePosition for the hit test.
    ''' </summary>
    Private _TextMeasurements As TextSelectionCollection = Nothing
    ''' <summary>
    ''' Kept at the length of a full date text, including when empty, so the fixed Substring offsets
    ''' used by the Current* properties stay in range. Those offsets assume a one-character
    ''' DateSeparator.
    ''' </summary>
    Private _TextValue As String = ""
    Private _TodayKey As Keys = Keys.T
    Private _UseGlobalizationDateSeparator As Boolean = True
    ''' <summary>
    ''' Set to today's date without a time part when the control is constructed.
    ''' </summary>
    Private _Value As Date = Date.Now.Date
    ''' <summary>
    ''' When True, OnValidating prompts for future dates and for dates more than 30 days back.
    ''' </summary>
    Private _VerifyDates As Boolean = False

#End Region

#Region " Shared "

    ' The caret calls go through NativeCaret, which falls back to the Windows Forms driver's caret
    ' where user32 is not there (Mono on Linux).
    Private Shared Sub CreateCaret(ByVal hwnd As IntPtr, ByVal bmp As Bitmap, ByVal nWidth As Int32, ByVal nHeight As Int32)
        NativeCaret.Create(hwnd, nWidth, nHeight)
    End Sub

    Private Shared Sub HideCaret(ByVal hwnd As IntPtr)
        NativeCaret.SetVisible(hwnd, False)
    End Sub

    Private Shared Sub ShowCaret(ByVal hwnd As IntPtr)
        NativeCaret.SetVisible(hwnd, True)
    End Sub

    Private Shared Sub SetCaretPos(ByVal x As Int32, ByVal y As Int32)
        NativeCaret.SetPosition(x, y)
    End Sub

    ''' <summary>
    ''' The effective DateFormat may have changed through the shared override, so the text is
    ''' rebuilt in the new segment order before repainting.
    ''' </summary>
    Private Sub DateBox_DateFormatOverrideChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        UpdateText()
        Invalidate()
    End Sub

#End Region

#Region " Publics "

    'Defaults
    Public Sub New()
        MyBase.New()

        Size = New Size(100, 20)
        Cursor = Cursors.IBeam

        ' This fills _TextValue before any key, mouse or paint code reads it through fixed
        ' Substring offsets. Without it, those reads would run on an empty string.
        UpdateText()

    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)

        If disposing Then
            ' Unsubscribing matters because a Shared event keeps every subscribed instance
            ' reachable until its handler is removed.
            RemoveHandler DateFormatOverrideChanged, AddressOf DateBox_DateFormatOverrideChanged
            If _Popup IsNot Nothing Then _Popup.Dispose()
            If _CalendarControl IsNot Nothing Then _CalendarControl.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Resets the <see cref="DateBox.Value" /> to the date value represented by <see cref="DateBox.EmptyValue" />.
    ''' </summary>
    Public Sub ResetToEmptyValue()
        ' Goes through the Value setter, so the text is blanked and ValueChanged is raised.
        Value = EmptyValue
    End Sub

#End Region

#Region " Overrides "

    ''' <summary>
    ''' Subscribes this instance to the shared format override; Dispose removes the handler again.
    ''' </summary>
    Protected Overrides Sub OnCreateControl()
        MyBase.OnCreateControl()
        'Allow for Shared pass-thru event
        AddHandler DateFormatOverrideChanged, AddressOf DateBox_DateFormatOverrideChanged
    End Sub

    Protected Overrides Sub OnHandleCreated(ByVal e As System.EventArgs)
        MyBase.OnHandleCreated(e)

        'Allows for the lazy loading of some functionality for the pop-up and calendar control
        If _Popup IsNot Nothing Then _Popup.Dispose()
        ' A handle can be created more than once. Disposing the previous popup and calendar here
        ' keeps a recreated handle from leaving the old pair alive.
        If _CalendarControl IsNot Nothing Then _CalendarControl.Dispose()
        _CalendarControl = New CalendarControl
        _CalendarControl.AllowSelectedDateToBeReselected = True
        ' The popup hosts the calendar control. Handlers on both are attached only while the
        ' drop-down is open, through AddDropDownHandlers and RemoveDropDownHandlers.
        _Popup = New Popup(_CalendarControl)

    End Sub

    'Invalidates the control when the enabled state changes
    Protected Overrides Sub OnEnabledChanged(ByVal e As System.EventArgs)
        MyBase.OnEnabledChanged(e)
        Invalidate()
    End Sub

    Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
        MyBase.OnGotFocus(e)

        If DesignMode = False Then
            ' Gaining focus always restarts editing at index 0, the first segment of the current
            ' format.
            _TextIndex = 0

            'Handle caret
            CreateTextBoxCaret()
            ' CreateTextBoxCaret has already run PositionCaret, so _CaretPos reflects index 0 at
            ' this point.
            SetCaretPos(_CaretPos.X, _CaretPos.Y)

            'Show the caret
            ShowCaret(Handle)

            Invalidate()
        End If
    End Sub

    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)

        ' A separator keystroke only jumps to the next segment. Every other character is treated
        ' as a digit for the segment under the caret.
        If CheckForSeparatorKey(e.KeyChar) = False Then

            ' When the caret sits on a separator, it steps over it first so the digit lands in the
            ' next segment. For example, in MonthDayYear the index is 2 after two month digits, so
            ' the next digit goes to index 3. The < 10 guard keeps Substring(_TextIndex, 1) inside
            ' a ten-character text.
            If _TextIndex < 10 AndAlso _TextValue.Substring(_TextIndex, 1).Equals(DateSeparator) = True Then
                MoveTextIndex(TextDirection.RightOneCharacter)
            End If

            ' The character is cast to Keys through its code, so a carriage return (13) equals
            ' Keys.Enter and is refused. AllowEntry may also rewrite segments itself and return
            ' False, in which case the typed character is not written here.
            If AllowEntry(CType(Asc(e.KeyChar), System.Windows.Forms.Keys), e.KeyChar) = True Then
                ' Assigning TextValue runs UpdateValue, so the date may be committed, and the text
                ' rebuilt from it, before the caret advances.
                TextValue = ReplaceCharOnTextIndex(_TextValue, _TextIndex, e.KeyChar)
                MoveTextIndex(TextDirection.RightOneCharacter)
                PositionCaret()
                Invalidate()
            End If

        End If

    End Sub

    Protected Overrides Sub OnKeyUp(ByVal e As System.Windows.Forms.KeyEventArgs)
        MyBase.OnKeyUp(e)
        ' Releasing any key re-arms focus changes, so the block set by CheckFocusPrevention lasts
        ' only while the key is held.
        _AllowFocusChange = True
    End Sub

    Protected Overrides Sub OnLostFocus(ByVal e As System.EventArgs)

        ' While the popup is open, this whole body is skipped: the year is not expanded, the caret
        ' is not hidden and the text is not rebuilt.
        If _IsDroppedDown = False Then

            ' VerifyYear runs before the base handler, so a short year is already expanded and
            ' committed when LostFocus subscribers run.
            If DesignMode = False Then VerifyYear()

            MyBase.OnLostFocus(e)

            If DesignMode = False Then
                'Hide the caret
                HideCaret(Handle)

                If _IsDroppedDown = True Then
                    CloseDropDown()
                End If

                ' Rebuilding from _Value drops any half-typed segment that never formed a valid
                ' date, and applies trimming that depends on focus.
                UpdateText()
                Invalidate()
            End If

        End If

    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(e)

        ' ManageDropDownMouse returns True when the pointer is over the drop-down button, so only
        ' clicks elsewhere move the caret.
        If ManageDropDownMouse(e, True, False) = False Then

            If e.Button = MouseButtons.Left Then

                'Move caret if clicked
                If Me.Focused = False Then
                    Focus()
                End If
                ' CreateGraphics is used because this runs outside a paint pass; the Using block
                ' disposes it after the hit test.
                Using oGraphics As Graphics = CreateGraphics()
                    ' The measurements use the same font, text, area size and flags as RenderText,
                    ' so the item widths line up with the drawn text.
                    _TextMeasurements = New TextSelectionCollection(oGraphics, Font, _TextValue, New Size(TextArea.Width, TextArea.Height), _ActiveTextFormatFlags)
                    SetIndexFromMousePosition(e)
                End Using

            End If
        End If

    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
        MyBase.OnMouseLeave(e)
        ' For any control wider than the button, location (0, 0) lies left of DropDownArea.
        ' Passing it makes ManageDropDownMouse treat the pointer as outside the button and clear a
        ' hot state.
        ManageDropDownMouse(New MouseEventArgs(MouseButtons.None, 0, 0, 0, 0), False, False)
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseMove(e)
        ManageDropDownMouse(e, False, False)
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseUp(e)
        ManageDropDownMouse(e, False, True)
    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        'NOOP because OnStrataPaint handles this more deliberately
    End Sub

    Protected Overrides Sub OnStrataPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

        ' The background is painted first and the text over it. The native caret is moved here
        ' because PositionCaret only updates _CaretPos, and callers follow it with Invalidate.
        RenderBackground(e.Graphics)
        RenderText(e.Graphics)

        If Focused Then SetCaretPos(_CaretPos.X, _CaretPos.Y)

    End Sub

    Protected Overrides Sub OnValidating(ByVal e As System.ComponentModel.CancelEventArgs)
        ' Expanding a short year first means the checks below see the full four-digit year.
        VerifyYear()

        If _VerifyDates Then

            ' The empty sentinel and the Date limits are exempt, so a blank box passes without
            ' prompts.
            If (_Value <> _EmptyValue AndAlso _Value <> Date.MinValue AndAlso _Value <> Date.MaxValue) Then
                Dim iDiff As Int32
                ' This gives whole days from today to the value. A value 45 days ago gives -45 and
                ' one 2 days ahead gives 2; rounding away from zero only matters if _Value carries
                ' a time.
                iDiff = CType(Math.Round(_Value.Subtract(Date.Now.Date).TotalDays, 0, MidpointRounding.AwayFromZero), Int32)
                ' A future date, or one more than 30 days back, raises a prompt, and validation is
                ' cancelled unless the answer is OK. A date exactly 30 days back (-30) passes
                ' silently.
                If iDiff > 0 Then e.Cancel = MessageForm.ShowMessageByKey("DateTimePicker_DateGreaterThanNow", iDiff, Date.Now.Date) <> MessageFunctionType.OK
                If iDiff < -30 Then e.Cancel = MessageForm.ShowMessageByKey("DateTimePicker_DateLessThan30DaysPrevious", -iDiff, Date.Now.Date) <> MessageFunctionType.OK
            End If

        End If

        ' This runs after the date prompts, so a pending focus block cancels validation even when
        ' the prompts were accepted. The flag is cleared so only one Validating is cancelled.
        If _AllowFocusChange = False Then
            _AllowFocusChange = True
            e.Cancel = True
        End If
        MyBase.OnValidating(e)
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        ' In read-only mode, the shortcut keys that would set Value are passed to the base class
        ' unprocessed, while AllowEntry refuses typed digits. Keys.C is not in this list: the
        ' calendar still opens, but HandleCalendarDateChanged ignores the pick.
        If _ReadOnly AndAlso (keyData = Keys.F6 OrElse keyData = Me.LastOfMonthKey OrElse keyData = Me.LastOfYearKey OrElse _
            keyData = Me.StartOfMonthKey OrElse keyData = Me.StartOfYearKey OrElse keyData = Me.TodayKey OrElse _
            keyData = Keys.Add OrElse keyData = Keys.Subtract) Then
            Return MyBase.ProcessCmdKey(msg, keyData)
        End If

        ' Keys are compared as whole key data, so a shortcut matches only without Shift, Ctrl or
        ' Alt. For example, Shift+T is not TodayKey.
        Select Case keyData
            Case Keys.F6
                _TextIndex = 0
                ' The caret moves to index 0 and the date is blanked, leaving the caret at the
                ' start of an empty text.
                ResetToEmptyValue()

            Case Me.LastOfMonthKey
                ' These dates are built from today, not from the current Value. For example, in a
                ' 30-day month LastOfMonthKey gives day 30 of the current month and year.
                Value = New Date(Date.Now.Year, Date.Now.Month, Date.DaysInMonth(Date.Now.Year, Date.Now.Month))

            Case Me.LastOfYearKey
                Value = New Date(Date.Now.Year, 12, Date.DaysInMonth(Date.Now.Year, 12))

            Case Me.StartOfMonthKey
                Value = New Date(Date.Now.Year, Date.Now.Month, 1)

            Case Me.StartOfYearKey
                Value = New Date(Date.Now.Year, 1, 1)

            Case Me.TodayKey
                Value = Date.Now.Date

            Case Keys.Add
                ' On an empty box, plus or minus starts from today rather than stepping away from
                ' the sentinel date.
                If _Value = _EmptyValue Then
                    Value = Date.Now.Date
                Else
                    Value = Value.AddDays(1)
                End If

            Case Keys.Subtract
                If _Value = _EmptyValue Then
                    Value = Date.Now.Date
                Else
                    Value = Value.AddDays(-1)
                End If

            Case Keys.C
                ' Opens the calendar without a mouse click. ShowCalendarControl attaches the popup
                ' handlers and seeds the calendar date.
                ShowCalendarControl()

            Case Keys.Left, Keys.Back
                MoveTextIndex(TextDirection.LeftOneCharacter)
                ' Left, Back and Right set a one-shot flag. It cancels a Validating raised before
                ' the key is released, which keeps focus in the box if the key also moves focus.
                ' Backspace only moves the caret; it does not clear a digit.
                CheckFocusPrevention()
                Invalidate()

            Case Keys.Right
                MoveTextIndex(TextDirection.RightOneCharacter)
                CheckFocusPrevention()
                msg.Result = IntPtr.Zero
                Invalidate()

            Case Keys.Home
                MoveTextIndex(TextDirection.Home)
                Invalidate()

            ' End lands on the start of the last segment (index 6, or 8 for YearMonthDay), not
            ' after the last character.
            Case Keys.End
                MoveTextIndex(TextDirection.End)
                Invalidate()

            Case Keys.Enter
                'OnKeyPress traps this and provides delegated behavior
                Return False

            Case Else
                ' Keys not handled above are left to the base class.
                Return MyBase.ProcessCmdKey(msg, keyData)

        End Select

        ' Each handled key falls through to here and the caret position is recomputed. Returning
        ' False reports the key as not consumed; the character that follows still reaches
        ' OnKeyPress, where AllowEntry refuses non-digits such as the shortcut letters.
        PositionCaret()

        Return False
    End Function

#End Region

#Region " Events/Methods "

    ''' <summary>
    ''' Raised with a Nothing sender when DateFormatOverride changes. Each DateBox subscribes in
    ''' OnCreateControl.
    ''' </summary>
    Public Shared Event DateFormatOverrideChanged As EventHandler

    ''' <summary>
    ''' Fires when the value of the control has been change and <see cref="DateBox.Value" /> updated.
    ''' </summary>
    Public Event ValueChanged As EventHandler

    ''' <summary>
    ''' Fires when the drop down button has been clicked.
    ''' </summary>
    Public Event DropDownClicked As EventHandler

    Private Shared Sub OnDateFormatOverrideChanged()
        RaiseEvent DateFormatOverrideChanged(Nothing, EventArgs.Empty)
    End Sub

    Private Sub OnDropDownClicked()
        RaiseEvent DropDownClicked(Me, EventArgs.Empty)
    End Sub

    Private Sub OnValueChanged()
        RaiseEvent ValueChanged(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Called each time the calendar opens. CloseDropDown removes the same two handlers, so they
    ''' are attached only while the popup is shown.
    ''' </summary>
    Private Sub AddDropDownHandlers()
        ' Attach to the popup to detect when it closes.
        AddHandler _Popup.Closed, AddressOf HandlePopupClosed
        ' Attach to the calendar control to detect when a date has been picked.
        AddHandler _CalendarControl.DateChangedByClick, AddressOf HandleCalendarDateChanged
    End Sub

    ''' <summary>
    ''' Returns whether OnKeyPress should write the typed character at _TextIndex. It refuses Enter,
    ''' non-digits, read-only input and anything past index 9. For some digits it writes the segment
    ''' itself, jumps to the next segment and returns False, so nothing is written twice.
    ''' </summary>
    Private Function AllowEntry(ByVal KeyData As System.Windows.Forms.Keys, ByVal singleChar As Char) As Boolean
        'If value exceeds maximum number of digits, disallow
        'if digit exceeds first digit of maximum value of number of days in month or year, then update and go to next segment

        Dim blnAllow As Boolean = True
        Dim iCurrentChar As Int32 = 0

        'If Enter key quit
        If KeyData = Keys.Enter Then Return False

        ' ReadOnly is checked here for typed digits. ProcessCmdKey checks it for the shortcut keys
        ' before they set Value.
        blnAllow = _ReadOnly = False
        ' The Char is widened to a String for TryParse, so letters and punctuation fail here.
        blnAllow = blnAllow AndAlso Int32.TryParse(singleChar, iCurrentChar) = True

        'If value exceeds maximum number of digits, disallow
        If _TextIndex + 1 > 10 Then blnAllow = False

        'if digit exceeds first digit of maximum value of number of days in month or year, then update and go to next segment
        If blnAllow = True Then

            'Create value
            Dim iCurrentValue As Int32 = Int32.Parse(CStr(singleChar))

            'Determine relative month, day and year
            Select Case CurrentDateSegment

                'Month
                Case DateSegment.Month
                    ' A first month digit above 1 cannot start a two-digit month, so it becomes
                    ' the whole month. Typing 4 writes "04" and jumps to the day.
                    If CurrentMonthTextIndex = 0 AndAlso iCurrentValue > 1 Then
                        blnAllow = False
                        CurrentMonth = iCurrentValue
                        MoveTextIndexToNextSegment()
                    ElseIf iCurrentValue = 1 AndAlso CurrentMonthTextIndex = 0 AndAlso CurrentMonth > 2 Then
                        CurrentMonth = 12
                    ElseIf iCurrentValue > 2 AndAlso CurrentMonthTextIndex = 1 Then
                        CurrentMonth = iCurrentValue
                        blnAllow = False
                        MoveTextIndexToNextSegment()
                    End If

                    'Day
                Case DateSegment.Day
                    Dim iDaysInMonth As Int32
                    Dim iFirstDigit As Int32
                    Try
                        ' The maximum comes from the month and year already in the text; a blank
                        ' year reads as 1800 and a blank month as 1. If DaysInMonth throws on an
                        ' out-of-range month or year, 31 with a first digit of 3 is assumed.
                        iDaysInMonth = Date.DaysInMonth(CurrentYear, CurrentMonth)
                        ' This is the first digit of the maximum: 2 for a 28- or 29-day month, and
                        ' 3 for 30 or 31 days.
                        iFirstDigit = Int32.Parse(CStr(iDaysInMonth.ToString.Chars(0)))
                    Catch exException As Exception
                        iDaysInMonth = 31
                        iFirstDigit = 3
                    End Try

                    Dim sCurrentDay As String = CurrentDayRawText
                    Dim iTestDay As Int32 = 0

                    ' A first day digit above that digit can only be a single-digit day. In a
                    ' 30-day month, typing 5 writes "05" and moves to the year.
                    If CurrentDayTextIndex = 0 AndAlso iCurrentValue > iFirstDigit Then
                        blnAllow = False
                        CurrentDay = iCurrentValue
                        MoveTextIndexToNextSegment()
                    Else
                        ' Otherwise the day is tested as it would read after this keystroke. In a
                        ' 30-day month, "3" then 1 reads 31, so the day is clamped to 30 and,
                        ' being the second digit, the keystroke is swallowed and the caret jumps.
                        ' On a first digit, "28" with 3 typed reads 38, the clamp writes 30, and
                        ' the typed 3 lands on the same digit.
                        sCurrentDay = ReplaceCharOnTextIndex(sCurrentDay, CurrentDayTextIndex, singleChar)

                        If Int32.TryParse(sCurrentDay, iTestDay) Then
                            If iTestDay > iDaysInMonth Then
                                CurrentDay = iDaysInMonth
                                If CurrentDayTextIndex = 1 Then
                                    blnAllow = False
                                    MoveTextIndexToNextSegment()
                                End If
                            End If
                        End If
                    End If

                    'Year
                Case DateSegment.Year

                    'Set index accordingly on year if at start since it retains the current value
                    '  from when it was entered until it is overwritten.
                    If CurrentYearTextIndex = 0 Then CurrentYearRawText = ""

            End Select

        End If

        Return blnAllow
    End Function

    ''' <summary>
    ''' Blocks the next focus change only when the parent holds other controls to move to. A missing
    ''' Parent throws, the exception is ignored and the flag stays unchanged.
    ''' </summary>
    Private Sub CheckFocusPrevention()
        Try
            If Parent.Controls.Count > 1 Then
                _AllowFocusChange = False
            End If
        Catch ex As Exception
            'Not important
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the key is the separator's first character and the caret is not in the
    ''' last segment. The caret then jumps to the next segment's start: 3 or 6 for the
    ''' two-digit-first formats, 5 or 8 for YearMonthDay. In the last segment it returns False, and
    ''' the key falls through to digit handling, which refuses it.
    ''' </summary>
    Private Function CheckForSeparatorKey(ByVal selectedKey As Char) As Boolean
        Dim blnIsSeparator As Boolean = False

        If selectedKey.Equals(Me.DateSeparator.Chars(0)) = True Then

            Select Case Me.DateFormat

                Case DateFormats.MonthDayYear

                    Select Case CurrentDateSegment
                        Case DateSegment.Month
                            _TextIndex = 3
                            blnIsSeparator = True
                        Case DateSegment.Day
                            _TextIndex = 6
                            blnIsSeparator = True
                    End Select

                Case DateFormats.DayMonthYear

                    Select Case CurrentDateSegment
                        Case DateSegment.Day
                            _TextIndex = 3
                            blnIsSeparator = True
                        Case DateSegment.Month
                            _TextIndex = 6
                            blnIsSeparator = True
                    End Select

                Case DateFormats.YearMonthDay

                    Select Case CurrentDateSegment
                        Case DateSegment.Month
                            _TextIndex = 8
                            blnIsSeparator = True
                        Case DateSegment.Year
                            _TextIndex = 5
                            blnIsSeparator = True
                    End Select

            End Select

            ' The caret is repositioned only when a jump actually happened.
            If blnIsSeparator = True Then
                PositionCaret()
                Invalidate()
            End If

            Return blnIsSeparator
        End If

        Return False
    End Function

    ' Creates a text box caret looking like what it is.
    Private Sub CreateTextBoxCaret()

        ' The caret spans the text height inside the 3-pixel top and bottom margins, for example
        ' 14 pixels on a 20-pixel control. While focused, a changed CaretSize re-enters this
        ' method once; the nested call sees an equal size and stops.
        CaretSize = New Size(1, ClientRectangle.Height - 6)
        PositionCaret()
        ' The native caret is created after the position has been computed, so OnGotFocus can
        ' place it immediately.
        CreateCaret(Handle, Nothing, _CaretSize.Width, _CaretSize.Height)

    End Sub

    ''' <summary>
    ''' Closes the popup and detaches its handlers. A button left pressed is returned to Normal and
    ''' repainted. It runs for button clicks, calendar picks and the popup's own Closed event.
    ''' </summary>
    Private Sub CloseDropDown()
        _IsDroppedDown = False
        _Popup.Close(ToolStripDropDownCloseReason.CloseCalled)
        RemoveDropDownHandlers()
        If _DropDownState = ComboBoxState.Pressed Then
            _DropDownState = ComboBoxState.Normal
            Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' A blank template with separators at the same positions as a full date, so segment offsets
    ''' and IsDateSegmentEmpty work on an empty box. Case Else covers any other format value with
    ''' the two-digit-first layout.
    ''' </summary>
    Private Function GetEmptyText() As String
        Select Case DateFormat

            Case DateFormats.DayMonthYear
                Return "  " & DateSeparator & "  " & DateSeparator & "    "

            Case DateFormats.MonthDayYear
                Return "  " & DateSeparator & "  " & DateSeparator & "    "

            Case DateFormats.YearMonthDay
                Return "    " & DateSeparator & "  " & DateSeparator & "  "

            Case Else
                Return "  " & DateSeparator & "  " & DateSeparator & "    "

        End Select
    End Function

    ''' <summary>
    ''' Returns the three segments in display order. When trimming applies, TrimLeftZero replaces a
    ''' leading zero with a space, so the width is kept: month 3 shows " 3" instead of "03". Years
    ''' are never trimmed.
    ''' </summary>
    Private Function GetTextParts() As String()
        Dim oList As New List(Of String)

        Dim option_ As DateDisplayTrimming = DateDisplayTrimmingOption
        ' TrimNonEssentialZerosWhenNoFocus resolves to no trimming while focused and to trimming
        ' otherwise, so both digits are visible during editing.
        If option_ = DateDisplayTrimming.TrimNonEssentialZerosWhenNoFocus Then
            If Focused = True Then
                option_ = DateDisplayTrimming.NeverTrimNonEssentialZeros
            Else
                option_ = DateDisplayTrimming.AlwaysTrimNonEssentialZeros
            End If
        End If

        If option_ = DateDisplayTrimming.AlwaysTrimNonEssentialZeros Then

            Select Case DateFormat

                Case DateFormats.DayMonthYear
                    oList.Add(TrimLeftZero(_Value.ToString("dd"), DateSegment.Day))
                    oList.Add(TrimLeftZero(_Value.ToString("MM"), DateSegment.Month))
                    oList.Add(_Value.ToString("yyyy"))

                Case DateFormats.MonthDayYear
                    oList.Add(TrimLeftZero(_Value.ToString("MM"), DateSegment.Month))
                    oList.Add(TrimLeftZero(_Value.ToString("dd"), DateSegment.Day))
                    oList.Add(_Value.ToString("yyyy"))

                Case DateFormats.YearMonthDay
                    oList.Add(_Value.ToString("yyyy"))
                    oList.Add(TrimLeftZero(_Value.ToString("MM"), DateSegment.Month))
                    oList.Add(TrimLeftZero(_Value.ToString("dd"), DateSegment.Day))

            End Select

        Else

            Select Case DateFormat

                Case DateFormats.DayMonthYear
                    oList.Add(_Value.ToString("dd"))
                    oList.Add(_Value.ToString("MM"))
                    oList.Add(_Value.ToString("yyyy"))

                Case DateFormats.MonthDayYear
                    oList.Add(_Value.ToString("MM"))
                    oList.Add(_Value.ToString("dd"))
                    oList.Add(_Value.ToString("yyyy"))

                Case DateFormats.YearMonthDay
                    oList.Add(_Value.ToString("yyyy"))
                    oList.Add(_Value.ToString("MM"))
                    oList.Add(_Value.ToString("dd"))

            End Select

        End If

        Return oList.ToArray
    End Function

    Private Sub HandleCalendarDateChanged( _
ByVal sender As Object, ByVal e As DateChangedEventArgs)
        ' Close the dropdown and, unless read-only, set the control value to the picked date.
        If Not _ReadOnly Then Value = e.CalendarDate
        CloseDropDown()
    End Sub

    ''' <summary>
    ''' Handles the popup closing on its own, so the button state, _IsDroppedDown and the handlers
    ''' are reset there too.
    ''' </summary>
    Private Sub HandlePopupClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripDropDownClosedEventArgs)
        ' Close the dropdown.
        CloseDropDown()
    End Sub

    ''' <summary>
    ''' A segment is empty when its text is only spaces, as after GetEmptyText or when the year is
    ''' blanked at its first digit. With ignoreCurrent True, the segment under the caret also counts
    ''' as empty; the parameterless UpdateValue overload passes False.
    ''' </summary>
    Private Function IsDateSegmentEmpty(ByVal segment As DateSegment, ByVal ignoreCurrent As Boolean) As Boolean
        If ignoreCurrent = True AndAlso segment = CurrentDateSegment Then Return True

        Select Case segment
            Case DateSegment.Month
                Return String.IsNullOrEmpty(CurrentMonthRawText.Trim)

            Case DateSegment.Day
                Return String.IsNullOrEmpty(CurrentDayRawText.Trim)

            Case DateSegment.Year
                Return String.IsNullOrEmpty(CurrentYearRawText.Trim)

        End Select

        Return False
    End Function

    ''' <summary>
    ''' Drives the drop-down button's visual state from mouse events, toggles the popup on a
    ''' left-button release over the button, and returns whether the pointer is over the button.
    ''' When the control is disabled, DropDownState reads Disabled and only the cursor is updated.
    ''' </summary>
    Private Function ManageDropDownMouse(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal mouseDown As Boolean, ByVal mouseUp As Boolean) As Boolean
        Dim blnInDropDown As Boolean = DropDownArea.Contains(e.Location)

        If DropDownState <> ComboBoxState.Disabled Then

            If blnInDropDown Then
                'While dropped down the button shows the pressed state to appear like a Combo Box.
                If _IsDroppedDown AndAlso _DropDownState <> ComboBoxState.Pressed Then
                    _DropDownState = ComboBoxState.Pressed
                    Me.Invalidate()

                ElseIf e.Button = MouseButtons.Left AndAlso mouseDown = True AndAlso DropDownState <> ComboBoxState.Pressed Then
                    _DropDownState = ComboBoxState.Pressed
                    Me.Invalidate()

                ElseIf e.Button = MouseButtons.Left AndAlso mouseUp = True Then
                    If _IsDroppedDown = True Then
                        _DropDownState = ComboBoxState.Hot
                        _IsDroppedDown = False
                        Me.Invalidate()
                        CloseDropDown()
                    Else
                        _DropDownState = ComboBoxState.Hot
                        _IsDroppedDown = True
                        Me.Invalidate()
                        ShowCalendarControl()
                        OnDropDownClicked()
                    End If

                ElseIf DropDownState <> ComboBoxState.Pressed AndAlso DropDownState <> ComboBoxState.Hot Then
                    _DropDownState = ComboBoxState.Hot
                    Me.Invalidate()

                End If
            ElseIf _IsDroppedDown AndAlso _DropDownState <> ComboBoxState.Pressed Then
                _DropDownState = ComboBoxState.Pressed
                Me.Invalidate()
            ElseIf DropDownState <> ComboBoxState.Pressed AndAlso DropDownState <> ComboBoxState.Normal Then
                _DropDownState = ComboBoxState.Normal
                Me.Invalidate()
            ElseIf mouseUp = True Then
                _DropDownState = ComboBoxState.Normal
                Me.Invalidate()
            End If

        End If

        If blnInDropDown = True Then
            Cursor = Cursors.Arrow
        Else
            Cursor = Cursors.IBeam
        End If

        Return blnInDropDown
    End Function

    ''' <summary>
    ''' Moves the text index in the string value tied to the current textbox.
    ''' </summary>
    ''' <param name="Direction">The direction of movement in the string.</param>
    Private Sub MoveTextIndex(ByVal Direction As TextDirection)
        Select Case Direction
            Case TextDirection.RightOneCharacter
                ' Right stops at TextValue.Length, one past the last character (10 for a full
                ' text). Separators are not skipped here, so walking a whole date takes ten
                ' presses.
                If _TextIndex + 1 > TextValue.Length Then Exit Sub
                _TextIndex += 1

            Case TextDirection.LeftOneCharacter
                If _TextIndex - 1 < 0 Then Exit Sub
                _TextIndex -= 1

            Case TextDirection.Home
                _TextIndex = 0

            ' End lands on the start of the last segment (the year at 6, or the day at 8 for
            ' YearMonthDay), not after the last character.
            Case TextDirection.End
                Select Case DateFormat
                    Case DateFormats.DayMonthYear
                        _TextIndex = 6

                    Case DateFormats.MonthDayYear
                        _TextIndex = 6

                    Case DateFormats.YearMonthDay
                        _TextIndex = 8

                End Select

            Case Else
                Exit Sub

        End Select
    End Sub

    ''' <summary>
    ''' Reuses the separator jump: passing the separator's own first character moves the caret to
    ''' the next segment's start, and does nothing in the last segment.
    ''' </summary>
    Private Sub MoveTextIndexToNextSegment()
        CheckForSeparatorKey(Me.DateSeparator.Chars(0))
    End Sub

    ''' <summary>
    ''' Snaps _TextIndex to the first character of its segment, then repositions the caret. For
    ''' example, index 4 in MonthDayYear is inside the day and becomes 3.
    ''' </summary>
    Private Sub MoveToStartOfCurrentSegment()
        ' Depending on the date format, move to the start of the current date segment.
        Select Case Me.DateFormat
            Case DateFormats.MonthDayYear
                Select Case CurrentDateSegment
                    Case DateSegment.Month
                        _TextIndex = 0
                    Case DateSegment.Day
                        _TextIndex = 3
                    Case DateSegment.Year
                        _TextIndex = 6
                End Select
            Case DateFormats.DayMonthYear
                Select Case CurrentDateSegment
                    Case DateSegment.Day
                        _TextIndex = 0
                    Case DateSegment.Month
                        _TextIndex = 3
                    Case DateSegment.Year
                        _TextIndex = 6
                End Select
            Case DateFormats.YearMonthDay
                Select Case CurrentDateSegment
                    Case DateSegment.Year
                        _TextIndex = 0
                    Case DateSegment.Month
                        _TextIndex = 5
                    Case DateSegment.Day
                        _TextIndex = 8
                End Select
        End Select

        PositionCaret()
        Invalidate()
    End Sub

    ''' <summary>
    ''' Positions the caret along the x-axis accordingly of it's index.
    ''' </summary>
    Private Sub PositionCaret()
        ' Only _CaretPos is updated here; the native caret moves on the next paint while focused.
        ' y stays at TextArea.Top (3 pixels), and only x depends on the index.
        Dim x As Integer = TextArea.Left
        Dim y As Integer = TextArea.Top

        ' Adjust for text alignment.
        Dim textAlign As ContentAlignment = ContentAlignment.MiddleLeft

        'Godforsaken fudge factor to spread out the evil caret movement due to font size for easy reading of caret position
        ' for users, we more care about the green than red
        Dim iSizeAdjustment As Int32 = CType(Math.Floor(Font.Size / 5), Int32)
        ' The adjustment grows with font size. A 12-point font gives Floor(12 / 5) = 2, placing
        ' the caret 2 pixels further left; fonts of 9 points or less get none.
        If Font.Size <= 9 Then iSizeAdjustment = 0 'Calender resize

        Select Case textAlign
            Case ContentAlignment.BottomLeft, ContentAlignment.MiddleLeft, ContentAlignment.TopLeft
                ' Text is left aligned.
                If _TextIndex = 0 Then
                    ' At index 0, the caret sits 2 pixels inside the text area instead of relying
                    ' on a measurement.
                    x = TextArea.Left + 2
                    'Return and LeftArrow when text index = 0 is placing the caret 1 pixel to the right
                Else
                    ' Elsewhere, x is the text area's left edge plus the measured width of the
                    ' text before the index, minus 4 pixels and the adjustment. With a measured
                    ' width of 30 and a 12-point font, x = 3 + 30 - 4 - 2 = 27.
                    x += TextSizeToIndex.Width - 4 - iSizeAdjustment
                End If
            Case ContentAlignment.BottomCenter, ContentAlignment.MiddleCenter, ContentAlignment.TopCenter
                ' Text is center aligned.
                If _TextIndex = 0 Then
                    If TextValue.Length = 0 Then
                        x += CInt(TextArea.Width / 2)
                    Else
                        x = CInt((TextArea.Width - FullTextSize.Width) / 2) + 2
                    End If
                Else
                    x = CInt(Me.Size.Width / 2 - FullTextSize.Width / 2)
                    x += TextSizeToIndex.Width - 6 - iSizeAdjustment
                End If
                If x > TextArea.Left + TextArea.Width Then
                    x = TextArea.Left + TextSizeToIndex.Width - 4
                End If
            Case ContentAlignment.BottomRight, ContentAlignment.MiddleRight, ContentAlignment.TopRight
                ' Text is right aligned.
                If _TextIndex = TextValue.Length Then
                    x = TextArea.Right
                ElseIf _TextIndex = 0 AndAlso TextValue.Length > 0 Then
                    x = TextArea.Right - FullTextSize.Width + Side_Margin + Side_Margin
                Else
                    x = CInt(TextArea.Right - (FullTextSize.Width - TextSizeToIndex.Width) - iSizeAdjustment)
                End If
        End Select

        ' Set the CaretPos.
        _CaretPos = New Point(x, y)

    End Sub

    ''' <summary>
    ''' Must mirror AddDropDownHandlers exactly so each open/close pair leaves no handler behind.
    ''' </summary>
    Private Sub RemoveDropDownHandlers()
        ' Detach handles added in AddDropDownHandlers.
        RemoveHandler _Popup.Closed, AddressOf HandlePopupClosed
        RemoveHandler _CalendarControl.DateChangedByClick, AddressOf HandleCalendarDateChanged
    End Sub

    ''' <summary>
    ''' Returns a copy of input with the character at index replaced, so the length never changes.
    ''' An index outside 0 to Length - 1 returns an unchanged copy, and empty input returns "".
    ''' </summary>
    Private Function ReplaceCharOnTextIndex(ByVal input As String, ByVal index As Integer, ByVal newChar As Char) As String
        Dim sTemp As String = ""
        Dim iCounter As Int32

        For iCounter = 0 To input.Length - 1
            If iCounter <> index Then
                sTemp &= input.Chars(iCounter)
            Else
                sTemp &= newChar
            End If
        Next

        Return sTemp
    End Function

    ''' <summary>
    ''' Uses the visual-style renderers when available, and otherwise a hand-drawn fill, border and
    ''' button. Either path covers the whole client area, which is why OnPaintBackground does
    ''' nothing.
    ''' </summary>
    Private Sub RenderBackground(ByVal dc As Graphics)
        Dim oPen As Pen = New Pen(Color.FromArgb(200, SystemColors.WindowFrame), 1)
        Dim oBackgroundBrush As New SolidBrush(SystemColors.Window)

        If TextBoxRenderer.IsSupported = True Then
            TextBoxRenderer.DrawTextBox(dc, ClientRectangle, State)
        Else
            dc.FillRectangle(oBackgroundBrush, ClientRectangle)
            dc.DrawRectangle(oPen, New Rectangle(0, 0, Me.Width - 1, Me.Height - 1))
        End If

        If ComboBoxRenderer.IsSupported = True Then
            ComboBoxRenderer.DrawDropDownButton(dc, DropDownArea, DropDownState)
        Else
            RenderManualComboDropDown(dc)
        End If

        oPen.Dispose()
        oBackgroundBrush.Dispose()
    End Sub

    ''' <summary>
    ''' Draws a 7-by-4-pixel downward triangle centred in renderArea. In a 15-pixel-wide area the
    ''' left edge is Floor((15 - 7) / 2) = 4 pixels in.
    ''' </summary>
    Private Sub RenderGlyphImage(ByVal dc As Graphics, ByVal glyphColor As Color, ByVal renderArea As Rectangle)
        Dim oGraphPath As New GraphicsPath
        Dim oBackgroundBrush As New SolidBrush(glyphColor)
        Dim iLeft As Int32 = 0
        Dim iTop As Int32 = 0

        Dim iWidth As Int32 = 7
        Dim iHeight As Int32 = 4

        iLeft = renderArea.Left + CType(Math.Floor((renderArea.Width - iWidth) / 2), Int32)
        iTop = renderArea.Top + CType(Math.Floor((renderArea.Height - iHeight) / 2), Int32)

        ' Draws the top edge left to right, then the line down to the tip at 7 \ 2 = 3 pixels from
        ' the left. CloseAllFigures closes the path back to the start to complete the triangle.
        oGraphPath.AddLine(iLeft, iTop, iLeft + iWidth, iTop)
        oGraphPath.AddLine(iLeft + iWidth, iTop, iLeft + iWidth \ 2, iTop + iHeight)
        oGraphPath.AddLine(iLeft, iTop, iLeft, iTop)

        oGraphPath.CloseAllFigures()

        dc.FillPath(oBackgroundBrush, oGraphPath)

        oGraphPath.Dispose()
        oBackgroundBrush.Dispose()

    End Sub

    ''' <summary>
    ''' Fallback button for when combo-box visual styles are unavailable. It draws a background
    ''' fill, then the inset area split into top and bottom gradient halves whose colours depend on
    ''' DropDownState, then the glyph and a border.
    ''' </summary>
    Private Sub RenderManualComboDropDown(ByVal dc As Graphics)
        Dim oPen As Pen = New Pen(Color.FromArgb(200, SystemColors.WindowFrame), 1)
        Dim oBackgroundBrushDrop As SolidBrush
        ' The inner rectangle is inset 2 pixels and takes half the remaining height. For a
        ' 20-pixel-high button, Floor((20 - 4) / 2) = 8, so the top half covers y 2 to 10 and
        ' oRect2 the next 8 pixels.
        Dim oRect As Rectangle = New Rectangle(DropDownArea.Left + 2, DropDownArea.Top + 2, DropDownArea.Width - 4, CType(Math.Floor((DropDownArea.Height - 4) / 2), Int32))
        Dim oRect2 As Rectangle = New Rectangle(oRect.Left, oRect.Bottom, oRect.Width, oRect.Height)
        Dim oTopBrush As Drawing2D.LinearGradientBrush
        Dim oBottomBrush As Drawing2D.LinearGradientBrush

        If DropDownState = ComboBoxState.Pressed Then
            oBackgroundBrushDrop = New SolidBrush(Color.FromArgb(170, 193, 206))
        Else
            oBackgroundBrushDrop = New SolidBrush(Color.FromArgb(252, 252, 252))
        End If

        dc.FillRectangle(oBackgroundBrushDrop, New Rectangle(DropDownArea.Left + 1, DropDownArea.Top + 1, DropDownArea.Width - 2, DropDownArea.Height - 2))

        Select Case DropDownState
            Case ComboBoxState.Disabled
                oTopBrush = New Drawing2D.LinearGradientBrush(oRect, Color.FromArgb(244, 244, 244), Color.FromArgb(244, 244, 244), Drawing2D.LinearGradientMode.Vertical)
                oBottomBrush = New Drawing2D.LinearGradientBrush(oRect2, Color.FromArgb(244, 244, 244), Color.FromArgb(244, 244, 244), Drawing2D.LinearGradientMode.Vertical)

            Case ComboBoxState.Hot
                oTopBrush = New Drawing2D.LinearGradientBrush(oRect, Color.FromArgb(234, 246, 253), Color.FromArgb(217, 240, 252), Drawing2D.LinearGradientMode.Vertical)
                oBottomBrush = New Drawing2D.LinearGradientBrush(oRect2, Color.FromArgb(188, 229, 252), Color.FromArgb(164, 217, 245), Drawing2D.LinearGradientMode.Vertical)

            Case ComboBoxState.Pressed
                oTopBrush = New Drawing2D.LinearGradientBrush(oRect, Color.FromArgb(222, 237, 246), Color.FromArgb(201, 231, 247), Drawing2D.LinearGradientMode.Vertical)
                oBottomBrush = New Drawing2D.LinearGradientBrush(oRect2, Color.FromArgb(152, 209, 239), Color.FromArgb(102, 175, 215), Drawing2D.LinearGradientMode.Vertical)

            Case Else
                oTopBrush = New Drawing2D.LinearGradientBrush(oRect, Color.FromArgb(242, 242, 242), Color.FromArgb(235, 235, 235), Drawing2D.LinearGradientMode.Vertical)
                oBottomBrush = New Drawing2D.LinearGradientBrush(oRect2, Color.FromArgb(219, 219, 219), Color.FromArgb(207, 207, 207), Drawing2D.LinearGradientMode.Vertical)

        End Select

        dc.FillRectangle(oTopBrush, oRect)
        dc.FillRectangle(oBottomBrush, oRect2)

        If DropDownState = ComboBoxState.Disabled Then
            RenderGlyphImage(dc, Color.FromArgb(175, 175, 175), DropDownArea)
        Else
            RenderGlyphImage(dc, Color.Black, DropDownArea)
        End If

        dc.DrawRectangle(oPen, DropDownArea)

        oBackgroundBrushDrop.Dispose()
        oTopBrush.Dispose()
        oBottomBrush.Dispose()
        oPen.Dispose()
    End Sub

    ''' <summary>
    ''' When focused, the text is drawn item by item: items the collection flags as Selected, based
    ''' on the current segment's start and stop indices, get the highlight colours, and iStartX
    ''' advances by each item's measured width. When unfocused, the whole text is drawn in one call.
    ''' A disabled control uses DisabledForeColor.
    ''' </summary>
    Private Sub RenderText(ByVal dc As Graphics)
        Dim sfFormat As StringFormat = New StringFormat
        Dim iStartX As Integer = TextArea.Left
        Dim oColor As Color = Me.ForeColor
        Dim oTextItems As TextSelectionCollection

        If (Enabled = False) Then oColor = _DisabledForeColor

        oTextItems = New TextSelectionCollection(dc, Font, _TextValue, New Size(TextArea.Width, TextArea.Height), _ActiveTextFormatFlags, Me.CurrentDateSegmentStartIndex, Me.CurrentDateSegmentStopIndex)

        If Me.Focused Then
            ' If the control has focus:
            For Each oTextItem As TextSelectionItem In oTextItems
                If oTextItem.Selected Then
                    ' The highlight is filled first: Mono's TextRenderer ignores the back colour.
                    dc.FillRectangle(SystemBrushes.Highlight, New Rectangle(iStartX, TextArea.Top, oTextItem.Width, TextArea.Height))
                    TextRenderer.DrawText(dc, oTextItem.Text, Font, New Rectangle(iStartX, TextArea.Top, TextArea.Width - iStartX, TextArea.Height), SystemColors.HighlightText, SystemColors.Highlight, _ActiveTextFormatFlags)
                Else
                    TextRenderer.DrawText(dc, oTextItem.Text, Font, New Rectangle(iStartX, TextArea.Top, TextArea.Width - iStartX, TextArea.Height), oColor, _ActiveTextFormatFlags)
                End If  ' If oTextItem.Selected
                iStartX += oTextItem.Width
            Next    ' For Each oTextItem
        Else
            ' Otherwise:
            TextRenderer.DrawText(dc, TextValue, Font, TextArea, oColor, _ActiveTextFormatFlags)
        End If  ' If Me.Focused

        sfFormat.Dispose()
        Return
    End Sub

    ''' <summary>
    ''' ResetX and ShouldSerializeX methods are found by name by the Windows Forms designer. They
    ''' decide whether the property grid shows the value as changed and whether it is written to
    ''' designer code.
    ''' </summary>
    Private Sub ResetDisabledForeColor()
        _DisabledForeColor = Color.FromArgb(70, 70, 70)
        Me.Invalidate()
    End Sub

    Private Sub ResetEmptyValue()
        _EmptyValue = New Date(1800, 1, 1)
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Clearing _SerializeValue as well means the reset Value is no longer persisted.
    ''' </summary>
    Private Sub ResetValue()
        _Value = Date.Now.Date
        ' Reset the SerializeValue.
        _SerializeValue = False
    End Sub

    ''' <summary>
    ''' Sets the index within the textbox according to the mouse position.
    ''' </summary>
    ''' <param name="e">The mouse event arguments.</param>
    ''' <remarks>Very ugly hack, but it works fine.  Cannot make a mathematical conversion due to no firm reference to the Text "" in this RESX "UI" DLL.</remarks>
    Private Sub SetIndexFromMousePosition(ByVal e As MouseEventArgs)
        ' Finds the measured item whose horizontal span contains the click, uses its position as
        ' the new index, then snaps to the start of that segment. A click anywhere in a segment
        ' therefore lands on the segment's first character.
        Dim iNewIndex As Int32 = 0
        Dim iCounter As Int32
        Dim oSelectionItem As TextSelectionItem

        Dim iWidth As Int32 = TextArea.Left
        Dim iSavedIndex As Int32 = 0

        'First determine what the hit text rect should be
        For iCounter = 0 To _TextMeasurements.Count - 1
            oSelectionItem = _TextMeasurements(iCounter)
            If iWidth >= 0 Then
                iSavedIndex = iCounter
                Exit For
            End If
            iWidth += oSelectionItem.Width
        Next

        For iCounter = iSavedIndex To _TextMeasurements.Count - 1
            oSelectionItem = _TextMeasurements(iCounter)
            ' The first item also accepts clicks to its left, in the margin.
            If iCounter = 0 Then
                If e.X <= iWidth + oSelectionItem.Width Then
                    iNewIndex = iCounter
                    Exit For
                End If
            ElseIf e.X >= iWidth AndAlso _
                     e.X <= iWidth + oSelectionItem.Width Then
                iNewIndex = iCounter
                Exit For
            End If
            iWidth += oSelectionItem.Width
        Next

        ' A hit on item 0 exits with iWidth still equal to TextArea.Left. iWidth only exceeds it
        ' when the loop added widths past every item without a match. That click is then placed
        ' after the text and snaps to the start of the last segment.
        If iNewIndex = 0 AndAlso e.X > iWidth AndAlso iWidth > TextArea.Left Then
            iNewIndex = _TextValue.Length
        End If

        _TextIndex = iNewIndex
        MoveToStartOfCurrentSegment()

        PositionCaret()
        Invalidate()
    End Sub

    Private Function ShouldSerializeDisabledForeColor() As Boolean
        Return _DisabledForeColor <> Color.FromArgb(70, 70, 70)
    End Function

    Private Function ShouldSerializeEmptyValue() As Boolean
        Return _EmptyValue <> New Date(1800, 1, 1)
    End Function

    ''' <summary>
    ''' Value is written to designer code only when SerializeValue is on, or when Value or ValueOnly
    ''' was set in the designer, since those setters then set _SerializeValue.
    ''' </summary>
    Private Function ShouldSerializeValue() As Boolean
        Return _SerializeValue
    End Function

    ''' <summary>
    ''' Marks the button pressed, attaches the popup handlers, seeds the calendar and shows the
    ''' popup for this control.
    ''' </summary>
    Private Sub ShowCalendarControl()

        _DropDownState = ComboBoxState.Pressed
        Me.Invalidate()

        AddDropDownHandlers()

        ' An empty box opens the calendar on today's date rather than on the sentinel.
        If Value = _EmptyValue Then
            _CalendarControl.CurrentDate = Date.Now.Date
        Else
            _CalendarControl.CurrentDate = Value
        End If

        _Popup.Show(Me)

    End Sub

    ''' <summary>
    ''' While focused, the segment under the caret is left untouched, so the digit being edited
    ''' keeps its zero. Otherwise a leading "0" becomes a space, keeping the width: "07" becomes "
    ''' 7".
    ''' </summary>
    Private Function TrimLeftZero(ByVal input As String, ByVal segment As DateSegment) As String
        Dim sOutput As String = input
        If Focused AndAlso segment = CurrentDateSegment Then Return input
        If sOutput.StartsWith("0") Then sOutput = ReplaceCharOnTextIndex(input, 0, " "c)

        Return sOutput
    End Function

    ''' <summary>
    ''' Updates the visible string with the associated value (date).
    ''' </summary>
    Private Sub UpdateText()

        ' Writes _TextValue directly, not through TextValue, so rebuilding the text never triggers
        ' UpdateValue and cannot loop back into the Value setter.
        If _Value = _EmptyValue Then
            _TextValue = GetEmptyText()
        Else
            _TextValue = ""

            Dim iPart As Int32
            Dim sDateParts() As String = GetTextParts()

            For iPart = 0 To sDateParts.Length - 1
                If iPart > 0 Then _TextValue &= DateSeparator
                _TextValue &= sDateParts(iPart)
            Next

        End If

    End Sub

    ''' <summary>
    ''' Called by the TextValue setter after every text change.
    ''' </summary>
    Private Sub UpdateValue()
        UpdateValue(False, False)
    End Sub

    ''' <summary>
    ''' Tries to turn the text back into a date and assign it to Value. Invalid combinations, such
    ''' as month 13 or day 31 in a 30-day month, throw in the Date constructor and are swallowed,
    ''' leaving Value unchanged.
    ''' </summary>
    Private Sub UpdateValue(ByVal ignoreCurrentSegment As Boolean, ByVal forceYearValidation As Boolean)

        If DesignMode = True Then Exit Sub

        Try

            'Short-circuit update when the year has not yet been verified.
            If CurrentDateSegment = DateSegment.Year AndAlso CurrentYearTextIndex < 3 AndAlso Focused AndAlso forceYearValidation = False Then
                Exit Sub
            End If

            Dim typedDate As Date = New Date(CurrentYear, CurrentMonth, CurrentDay)
            ' All three segments filled gives a full commit. The second branch only matters when
            ' ignoreCurrentSegment treats a typed year as empty. A blank year reads as 1800, so it
            ' is not committed by either branch.
            If IsDateSegmentEmpty(DateSegment.Month, ignoreCurrentSegment) = False AndAlso IsDateSegmentEmpty(DateSegment.Day, ignoreCurrentSegment) = False AndAlso IsDateSegmentEmpty(DateSegment.Year, ignoreCurrentSegment) = False Then
                Value = typedDate
            ElseIf IsDateSegmentEmpty(DateSegment.Month, ignoreCurrentSegment) = False AndAlso IsDateSegmentEmpty(DateSegment.Day, ignoreCurrentSegment) = False AndAlso typedDate.Year > 1800 Then
                Value = typedDate
            End If

        Catch ex As Exception
            'No interruption guaranteed to MUX
        End Try

    End Sub

    ''' <summary>
    ''' Expands a year typed with fewer than four digits: values below 20 get 2000 added and the
    ''' rest get 1900. So "7" becomes 2007, "85" becomes 1985 and "123" becomes 2023. A blank year
    ''' or a four-digit year is left alone.
    ''' </summary>
    Private Sub VerifyYear()
        Dim bolChanged As Boolean = False

        If CurrentYearRawText.Trim.Length <> 0 Then

            If CurrentYearRawText.Trim.Length < 4 AndAlso _
      CurrentYear < 20 Then

                ' The CurrentYear setter writes through TextValue, whose UpdateValue call can
                ' short-circuit while the caret is in the year. The forced UpdateValue below
                ' commits regardless.
                CurrentYear = CurrentYear + 2000
                bolChanged = True

            ElseIf CurrentYearRawText.Trim.Length < 4 AndAlso _
              CurrentYear >= 20 Then

                CurrentYear = CurrentYear + 1900
                bolChanged = True

            End If

            If bolChanged = True Then
                UpdateValue(False, True)
                Me.Invalidate()
            End If

        End If
    End Sub

#End Region

#Region " Properties "

    ''' <summary>
    ''' Determines how the data source will be updated from the interaction with the control.
    ''' </summary>
    <Category("StrataFrame: Framework"), _
    Description("Determines how the data source will be updated from the interaction with the control.")> _
    Public Property DataSourceUpdateMode() As System.Windows.Forms.DataSourceUpdateMode Implements IBusinessBindable.BindingUpdateMode
        Get
            Return _BindingUpdateMode
        End Get
        Set(ByVal value As System.Windows.Forms.DataSourceUpdateMode)
            _BindingUpdateMode = value
        End Set
    End Property
    ''' <summary>
    ''' Defaults to OnPropertyChanged. ShouldSerializeBindingUpdateMode and ResetBindingUpdateMode
    ''' compare against the same value.
    ''' </summary>
    Private _BindingUpdateMode As System.Windows.Forms.DataSourceUpdateMode = System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged

    Public Property BindingField() As String Implements IBusinessBindable.BindingField
        Get
            Return _BindingField
        End Get
        Set(ByVal Value As String)
            _BindingField = Value
        End Set
    End Property
    ''' <summary>
    ''' Name of the business-object field this control is bound to; empty by default.
    ''' </summary>
    Private _BindingField As String = ""

    ''' <summary>
    '''   Gets or sets a class that implements the <see cref="BusinessLayerBase" /> class.
    ''' </summary>
    ''' <value>The business object.</value>
    Public Property BusinessObject() As BusinessLayerBase Implements IBusinessBindable.BusinessObject
        Get
            Return _BusinessObject
        End Get
        Set(ByVal Value As BusinessLayerBase)
            ' Setting Nothing or another object unregisters from the current object, and in the
            ' designer a new object is not registered.
            If _BusinessObject IsNot Nothing AndAlso Value IsNot _BusinessObject Then _
                    _BusinessObject.RemoveFromListOfBoundControls(Me)
            If Not Me.DesignMode AndAlso Not Value Is Nothing Then _
                    Value.AddToListOfBoundControls(Me)
            ' DirectCast requires the object to be a BusinessLayer or Nothing; any other
            ' BusinessLayerBase throws InvalidCastException here.
            _BusinessObject = DirectCast(Value, BusinessLayer)
        End Set
    End Property

    ''' <summary>
    ''' Sets or gets the property in which value the control will be rendered.
    ''' </summary>
    Public Property BindingProperty() As String Implements IBusinessBindable.BindingProperty
        Get
            Return _BindingProperty
        End Get
        Set(ByVal Value As String)
            _BindingProperty = Value
        End Set
    End Property
    ''' <summary>
    ''' The bound property defaults to Value, the Date property that raises ValueChanged.
    ''' </summary>
    Private _BindingProperty As String = "Value"

    ''' <summary>
    ''' If True, the control will ignore that auto manage editing state of the business object.  
    ''' The control will not be automatically enabled/disabled by the business object.
    ''' </summary>
    <Category("StrataFrame: Framework"), _
     DefaultValue(True), _
     Description("If True, the control will ignore that auto manage " & _
                 "editing state of the business object.  The control will not be automatically " & _
                 "enabled/disabled by the business object.")> _
    Public Property IgnoreManageUIReadOnlyState() As Boolean Implements IBusinessBindable.IgnoreManageUIReadOnlyState
        Get
            Return _IgnoreManageUIReadOnlyState
        End Get
        Set(ByVal Value As Boolean)
            _IgnoreManageUIReadOnlyState = Value
        End Set
    End Property
    Private _IgnoreManageUIReadOnlyState As Boolean = True

    ''' <summary>
    ''' The date format in which the database field is expecting.
    ''' </summary>
    Public Property BindingFormat() As String Implements IBusinessBindable.BindingFormat
        Get
            Return _BindingFormat
        End Get
        Set(ByVal Value As String)
            _BindingFormat = Value
        End Set
    End Property
    Private _BindingFormat As String = ""

    ''' <summary>
    ''' Editability maps to Enabled, so a binding that makes the field non-editable disables the
    ''' whole control. That includes the drop-down button, whose DropDownState then reads Disabled.
    ''' </summary>
    Public Property BindingEditable() As Boolean Implements IBusinessBindable.BindingEditable
        Get
            Return Enabled
        End Get
        Set(ByVal Value As Boolean)
            Enabled = Value
        End Set
    End Property

    ''' <summary>
    ''' Determines when the value of the control will be applied to the value of the property to which it is
    ''' bound in the business object.
    ''' </summary>
    ''' <remarks>When set to AlwaysAtTextChanged for a ListViewControl, the business object is updated when the SelectIndex
    ''' of the ListViewControl is changed.</remarks>
    <Category("StrataFrame: Framework"), _
       Description("Determines when the value of the control will be applied to the value " & _
                   "of the property to which it is bound in the business object.")> _
    Public Property ControlSourceUpdateMode() As System.Windows.Forms.ControlUpdateMode Implements IBusinessBindable.ControlSourceUpdateMode
        Get
            Return _ControlSourceUpdateMode
        End Get
        Set(ByVal Value As System.Windows.Forms.ControlUpdateMode)
            _ControlSourceUpdateMode = Value
        End Set
    End Property
    Private _ControlSourceUpdateMode As System.Windows.Forms.ControlUpdateMode = System.Windows.Forms.ControlUpdateMode.OnPropertyChanged

    ''' <summary>
    ''' Designer reset for ControlSourceUpdateMode, paired with the ShouldSerialize method below.
    ''' </summary>
    Private Sub ResetControlSourceUpdateMode()
        _ControlSourceUpdateMode = System.Windows.Forms.ControlUpdateMode.OnPropertyChanged
    End Sub

    Private Function ShouldSerializeControlSourceUpdateMode() As Boolean
        Return (Not _ControlSourceUpdateMode = System.Windows.Forms.ControlUpdateMode.OnPropertyChanged)
    End Function

    Private Function ShouldSerializeBindingUpdateMode() As Boolean Implements IBusinessBindable.ShouldSerializeBindingUpdateMode
        Return _BindingUpdateMode <> System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged
    End Function

    Private Sub ResetBindingUpdateMode() Implements IBusinessBindable.ResetBindingUpdateMode
        _BindingUpdateMode = System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged
    End Sub

    ''' <summary>
    ''' Determines how non-essential zeroes will be treated within the control.
    ''' </summary>
    <Category(DATE_BEHAVIOR), _
    Description("Determines how non-essential zeroes will be treated within the control"), _
    DefaultValue(GetType(DateDisplayTrimming), "NeverTrimNonEssentialZeros")> _
    Public Property DateDisplayTrimmingOption() As DateDisplayTrimming
        Get
            Return _DateDisplayTrimmingOption
        End Get
        Set(ByVal Value As DateDisplayTrimming)
            ' The text is rebuilt at once, since trimming changes which characters are spaces.
            _DateDisplayTrimmingOption = Value
            UpdateText()
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Determines how the date format will be shown.
    ''' </summary>
    <Category(DATE_BEHAVIOR), _
    DefaultValue(GetType(DateFormats), "MonthDayYear"), _
    Description("Determines how the date format will be shown.")> _
    Public Property DateFormat() As DateFormats
        Get
            'Added check for override value
            DateFormat = _DateFormat  'Saved Value

            ' A non-Default shared override wins; otherwise the instance's own format is used, and
            ' Default on both maps to MonthDayYear. For example, an override of YearMonthDay with
            ' an instance setting of DayMonthYear gives YearMonthDay.
            If _DateFormatOverride <> DateFormats.Default Then
                '   Based on system override
                DateFormat = _DateFormatOverride

            ElseIf _DateFormatOverride = DateFormats.Default AndAlso _DateFormat = DateFormats.Default Then
                '   Load default if either is default
                DateFormat = DateFormats.MonthDayYear

            End If
        End Get
        Set(ByVal Value As DateFormats)
            ' The stored value is kept even while an override hides it, and it applies again once
            ' the override returns to Default.
            _DateFormat = Value
            UpdateText()
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Determines how the date format will be shown.
    ''' </summary>
    <Browsable(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shared Property DateFormatOverride() As DateFormats
        Get
            Return _DateFormatOverride
        End Get
        Set(ByVal Value As DateFormats)
            ' Each subscribed instance rebuilds its text through the shared event, because each
            ' reads the override in its DateFormat getter.
            _DateFormatOverride = Value
            OnDateFormatOverrideChanged()
        End Set
    End Property

    ''' <summary>
    ''' The disabled fore color of the control.
    ''' </summary>
    <Category(DATE_BEHAVIOR), _
     Description("The disabled fore color of the control.")> _
    Public Property DisabledForeColor() As Color
        Get
            Return _DisabledForeColor
        End Get
        Set(ByVal Value As Color)
            _DisabledForeColor = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets the drop down area on the control.
    ''' </summary>
    <Browsable(False)> _
    Friend ReadOnly Property DropDownArea() As Rectangle
        Get
            ' The button is the rightmost 15 pixels over the full height; TextArea stops before
            ' it.
            Return New Rectangle(ClientRectangle.Width - _DropdownWidth, 0, _DropdownWidth, ClientRectangle.Height)
        End Get
    End Property

    ''' <summary>
    ''' Gets the state of the drop down button based on mouse event behavior.
    ''' </summary>
    <Browsable(False)> _
    Friend ReadOnly Property DropDownState() As ComboBoxState
        Get
            ' Reports Disabled whenever the control is disabled. This stops ManageDropDownMouse
            ' from changing the stored state and selects the grey drawing.
            If Me.Enabled = True Then
                Return _DropDownState
            Else
                Return ComboBoxState.Disabled
            End If
        End Get
    End Property

    ''' <summary>
    ''' The date separator that will be used between date segments.
    ''' </summary>
    <Category(DATE_BEHAVIOR), _
    DefaultValue("/"), _
     Description("The date separator that will be used between date segments.")> _
    Public Property DateSeparator() As String
        Get
            ' In the designer the stored separator is used. At run time the culture's separator
            ' replaces it while UseGlobalizationDateSeparator is True, so a value set here only
            ' shows when that flag is False.
            If DesignMode = True Then
                Return _DateSeparator
            Else
                'Reset globalization separator when localized
                If UseGlobalizationDateSeparator = True Then
                    Return System.Globalization.DateTimeFormatInfo.CurrentInfo.DateSeparator
                Else
                    Return _DateSeparator
                End If
            End If
        End Get
        Set(ByVal Value As String)
            _DateSeparator = Value
            UpdateText()
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' The value at which the control will show no value.
    ''' </summary>
    <Category(DATE_BEHAVIOR), _
     Description("The value at which the control will show no value.")> _
    Public Property EmptyValue() As Date
        Get
            Return _EmptyValue
        End Get
        Set(ByVal Value As Date)
            _EmptyValue = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets the size of the full value string.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property FullTextSize() As System.Drawing.Size
        Get
            Return TextRenderer.MeasureText(TextValue, Font)
        End Get
    End Property

    ''' <summary>
    ''' The key that sets the value to the last day of the month.
    ''' </summary>
    <Category(DATE_BEHAVIOR), _
     DefaultValue(GetType(Keys), "H"), _
     Description("The key that sets the value to the last day of the month.")> _
    Public Property LastOfMonthKey() As Keys
        Get
            Return _LastOfMonthKey
        End Get
        Set(ByVal Value As Keys)
            _LastOfMonthKey = Value
        End Set
    End Property

    ''' <summary>
    ''' The key that sets the value to the last day of the year.
    ''' </summary>
    <Category(DATE_BEHAVIOR), _
     DefaultValue(GetType(Keys), "R"), _
     Description("The key that sets the value to the last day of the year.")> _
    Public Property LastOfYearKey() As Keys
        Get
            Return _LastOfYearKey
        End Get
        Set(ByVal Value As Keys)
            _LastOfYearKey = Value
        End Set
    End Property

    ''' <summary>
    ''' Determines if the control is in a read-only state.
    ''' </summary>
    <Category(DATE_BEHAVIOR), _
     DefaultValue(False), _
     Description("Determines if the control is in a read-only state.")> _
    Public Property [ReadOnly]() As Boolean
        Get
            Return _ReadOnly
        End Get
        Set(ByVal Value As Boolean)
            ' Read-only blocks digits in AllowEntry, shortcut keys in ProcessCmdKey and calendar
            ' picks in HandleCalendarDateChanged. Caret movement and the drop-down still work.
            _ReadOnly = Value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Indicates that the value of this DateBox should be serialized.
    ''' </summary>
    <Category(DATE_DATA), _
     DefaultValue(False), _
     Description("Indicates that the value of this DateBox should be serialized.")> _
    Public Property SerializeValue() As Boolean
        Get
            Return _SerializeValue
        End Get
        Set(ByVal Value As Boolean)
            ' Turning this on in code or in the property grid makes ShouldSerializeValue return
            ' True.
            _SerializeValue = Value
        End Set
    End Property

    ''' <summary>
    ''' The key that sets the value to the first day of the month.
    ''' </summary>
    <Category(DATE_BEHAVIOR), _
     DefaultValue(GetType(Keys), "M"), _
     Description("The key that sets the value to the first day of the month.")> _
    Public Property StartOfMonthKey() As Keys
        Get
            Return _StartOfMonthKey
        End Get
        Set(ByVal Value As Keys)
            _StartOfMonthKey = Value
        End Set
    End Property

    ''' <summary>
    ''' The key that sets the value to the first day of the year.
    ''' </summary>
    <Category(DATE_BEHAVIOR), _
     DefaultValue(GetType(Keys), "Y"), _
     Description("The key that sets the value to the first day of the year.")> _
    Public Property StartOfYearKey() As Keys
        Get
            Return _StartOfYearKey
        End Get
        Set(ByVal Value As Keys)
            _StartOfYearKey = Value
        End Set
    End Property

    <Browsable(False)> _
    Public ReadOnly Property State() As TextBoxState
        Get
            If Me.Focused = False AndAlso Me.Enabled = False Then

            End If
        End Get
    End Property

    ''' <summary>
    ''' Gets the text area render specifics.
    ''' </summary>
    ''' <value>The text area.</value>
    <Browsable(False)> _
    Public ReadOnly Property TextArea() As System.Drawing.Rectangle
        Get
            ' At the default 100 × 20 size, this is a rectangle at (3, 3) of 100 - 6 - 15 = 79 by
            ' 20 - 6 = 14 pixels.
            Return New Rectangle( _
                Side_Margin, _
                TopBottom_Margin, _
                Me.Width - Side_Margin * 2 - _DropdownWidth, _
                Me.Height - TopBottom_Margin * 2)
        End Get
    End Property

    ''' <summary>
    ''' Gets the size of the text to the current text index.
    ''' </summary>
    ''' <value>The size of the text to the current text index.</value>
    <Browsable(False)> _
    Public ReadOnly Property TextSizeToIndex() As Size
        Get
            ' Width of the text before the caret. It relies on _TextIndex not exceeding the text
            ' length, which MoveTextIndex enforces for arrow keys.
            Return TextRenderer.MeasureText(TextValue.Substring(0, _TextIndex), Me.Font)
        End Get
    End Property

    ''' <summary>
    ''' Represents the actual text value of the internal textbox.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Friend Property TextValue() As String
        Get
            Return _TextValue
        End Get
        Set(ByVal Value As String)
            ' Writing here commits the date when possible. UpdateText and CurrentYearRawText write
            ' _TextValue directly to avoid that.
            _TextValue = Value
            Me.UpdateValue()
        End Set
    End Property

    ''' <summary>
    ''' The key which will set the date to the current date.
    ''' </summary>
    <Category(DATE_BEHAVIOR), _
     DefaultValue(GetType(Keys), "T"), _
     Description("The key which will set the date to the current date.")> _
    Public Property TodayKey() As Keys
        Get
            Return _TodayKey
        End Get
        Set(ByVal Value As Keys)
            _TodayKey = Value
        End Set
    End Property

    ''' <summary>
    ''' Determines if the separator will be pulled from the globalization culture information.
    ''' </summary>
    <Category(DATE_BEHAVIOR), _
    DefaultValue(True), _
    Description("Determines if the separator will be pulled from the globalization culture information.")> _
    Public Property UseGlobalizationDateSeparator() As Boolean
        Get
            Return _UseGlobalizationDateSeparator
        End Get
        Set(ByVal Value As Boolean)
            _UseGlobalizationDateSeparator = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the value.
    ''' </summary>
    ''' <value>The value.</value>
    <Category(DATE_DATA), _
     Description("The date value of the control.")> _
    <Bindable(True)> _
    Public Property Value() As Date
        Get
            Return _Value
        End Get
        Set(ByVal Value As Date)
            ' The value is applied, and ValueChanged raised, even when it equals the old one. The
            ' text is rebuilt from it, which overwrites any half-typed segment.
            Me._Value = Value
            If Me.DesignMode = True Then
                ' Set the SerializeValue to true in the designer.
                _SerializeValue = True
            End If
            Me.UpdateText()
            Me.Invalidate()
            ' Raise the ValueChanged event.
            Me.OnValueChanged()
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the date of the control without firing the value change event.
    ''' </summary>
    ''' <value>The value.</value>
    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <Bindable(False)> _
    Public Property ValueOnly() As Date
        Get
            Return _Value
        End Get
        Set(ByVal Value As Date)
            ' Behaves like the Value setter, including designer serialization and the text
            ' rebuild, but raises no ValueChanged.
            Me._Value = Value
            If Me.DesignMode = True Then
                ' Set the SerializeValue to true in the designer.
                _SerializeValue = True
            End If
            Me.UpdateText()
            Me.Invalidate()
            'Don't raise value changed event
        End Set
    End Property

    ''' <summary>
    ''' Determines whether dates will be verified against the DateTime.MinValue and DateTime.MaxValue before being set.  This will display a message if the date is less than 30 days old or is a date in the future.  Validation requires acknowledgement through a prompt.
    ''' </summary>
    <Category(DATE_BEHAVIOR), _
    DefaultValue(False), _
    Description("Determines whether dates will be verified against the DateTime.MinValue and " & _
                "DateTime.MaxValue before being set.  This will display a message if the date is less " & _
                "than 30 days old or is a date in the future.  Validation requires acknowledgement " & _
                "through a prompt.")> _
    Public Property VerifyDates() As Boolean
        Get
            Return _VerifyDates
        End Get
        Set(ByVal value As Boolean)
            _VerifyDates = value
        End Set
    End Property

    Public Sub BeginInit() Implements ISupportInitialize.BeginInit

    End Sub

    Public Sub EndInit() Implements ISupportInitialize.EndInit

    End Sub

#Region " Internal / Private "

    ''' <summary>
    ''' Gets or sets the CaretPos.
    ''' </summary>
    ''' <value>The CaretPos.</value>
    <Browsable(False), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Friend Property CaretPos() As Point
        Get
            Return _CaretPos
        End Get
        Set(ByVal Value As Point)
            ' The native caret moves only when focused, outside the designer and with a non-zero
            ' Y.
            _CaretPos = Value
            If Me.DesignMode = False AndAlso Me.Focused = True AndAlso _
                _CaretPos.Y <> 0 Then
                SetCaretPos(_CaretPos.X, _CaretPos.Y)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the CaretSize.
    ''' </summary>
    ''' <value>The Size.</value>
    <Browsable(False), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Friend Property CaretSize() As Size
        Get
            Return _CaretSize
        End Get
        Set(ByVal Value As Size)
            ' Recreating the caret only on a real change keeps CreateTextBoxCaret, which sets this
            ' property, from recursing more than once.
            If _CaretSize.Equals(Value) = False Then
                _CaretSize = Value
                If Me.DesignMode = False AndAlso Me.Focused = True Then
                    CreateTextBoxCaret()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets the acting date segment.
    ''' </summary>
    ''' <value>The date segment.</value>
    Friend ReadOnly Property CurrentDateSegment() As DateSegment
        Get
            ' Maps the index to a segment. MonthDayYear and DayMonthYear treat 0–2 as the first
            ' segment (including the separator at 2), 3–5 as the second and 6 onward as the year.
            ' YearMonthDay uses 0–4, 5–7 and 8 onward, so index 5 is the day in MonthDayYear but
            ' the month in YearMonthDay.
            Dim eSegment As DateSegment = DateSegment.Month

            Select Case Me.DateFormat
                Case DateFormats.MonthDayYear
                    If _TextIndex >= 0 AndAlso _TextIndex <= 2 Then
                        eSegment = DateSegment.Month
                    ElseIf _TextIndex >= 3 AndAlso _TextIndex <= 5 Then
                        eSegment = DateSegment.Day
                    Else
                        eSegment = DateSegment.Year
                    End If
                Case DateFormats.DayMonthYear
                    If _TextIndex >= 0 AndAlso _TextIndex <= 2 Then
                        eSegment = DateSegment.Day
                    ElseIf _TextIndex >= 3 AndAlso _TextIndex <= 5 Then
                        eSegment = DateSegment.Month
                    Else
                        eSegment = DateSegment.Year
                    End If
                Case DateFormats.YearMonthDay
                    If _TextIndex >= 0 AndAlso _TextIndex <= 4 Then
                        eSegment = DateSegment.Year
                    ElseIf _TextIndex >= 5 AndAlso _TextIndex <= 7 Then
                        eSegment = DateSegment.Month
                    Else
                        eSegment = DateSegment.Day
                    End If
            End Select

            Return eSegment
        End Get
    End Property

    ''' <summary>
    ''' Gets the on screen start index of the current date segment.
    ''' </summary>
    ''' <value>The start index.</value>
    Friend ReadOnly Property CurrentDateSegmentStartIndex() As Integer
        Get
            ' Segment start offsets are 0, 3 and 6 for the two-digit-first formats, and 0, 5 and 8
            ' for YearMonthDay. The same numbers appear in MoveToStartOfCurrentSegment,
            ' CheckForSeparatorKey and the Current* properties, so a layout change must update all
            ' of them.
            Dim iIndex As Int32 = 0

            Select Case Me.DateFormat
                Case DateFormats.MonthDayYear
                    Select Case CurrentDateSegment
                        Case DateSegment.Month
                            iIndex = 0
                        Case DateSegment.Day
                            iIndex = 3
                        Case DateSegment.Year
                            iIndex = 6
                    End Select
                Case DateFormats.DayMonthYear
                    Select Case CurrentDateSegment
                        Case DateSegment.Day
                            iIndex = 0
                        Case DateSegment.Month
                            iIndex = 3
                        Case DateSegment.Year
                            iIndex = 6
                    End Select
                Case DateFormats.YearMonthDay
                    Select Case CurrentDateSegment
                        Case DateSegment.Year
                            iIndex = 0
                        Case DateSegment.Month
                            iIndex = 5
                        Case DateSegment.Day
                            iIndex = 8
                    End Select
            End Select

            Return iIndex
        End Get
    End Property

    ''' <summary>
    ''' Gets the on screen stop index of the current date segment.
    ''' </summary>
    ''' <value>The stop index.</value>
    Friend ReadOnly Property CurrentDateSegmentStopIndex() As Integer
        Get
            ' Stop offsets include the following separator, and 10 for the last segment, the end
            ' of a ten-character text.
            Dim iIndex As Int32 = 0

            Select Case Me.DateFormat
                Case DateFormats.MonthDayYear
                    Select Case CurrentDateSegment
                        Case DateSegment.Month
                            iIndex = 2
                        Case DateSegment.Day
                            iIndex = 5
                        Case DateSegment.Year
                            iIndex = 10
                    End Select
                Case DateFormats.DayMonthYear
                    Select Case CurrentDateSegment
                        Case DateSegment.Day
                            iIndex = 2
                        Case DateSegment.Month
                            iIndex = 5
                        Case DateSegment.Year
                            iIndex = 10
                    End Select
                Case DateFormats.YearMonthDay
                    Select Case CurrentDateSegment
                        Case DateSegment.Year
                            iIndex = 4
                        Case DateSegment.Month
                            iIndex = 7
                        Case DateSegment.Day
                            iIndex = 10
                    End Select

            End Select

            Return iIndex
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the value of the current day if there is one.
    ''' </summary>
    ''' <value>Value of the current day if there is one.</value>
    <Browsable(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property CurrentDay() As Int32
        Get
            ' Reads the two day characters. An all-blank day reads as 1, so DaysInMonth and the
            ' Date constructor still get a usable value.
            Dim iDay As Int32 = 1
            Dim sDay As String = ""
            Select Case DateFormat
                Case DateFormats.MonthDayYear
                    sDay = Me.TextValue.Substring(3, 2)
                Case DateFormats.DayMonthYear
                    sDay = Me.TextValue.Substring(0, 2)
                Case DateFormats.YearMonthDay
                    sDay = Me.TextValue.Substring(8, 2)
            End Select
            If Int32.TryParse(sDay, iDay) = False Then iDay = 1

            Return iDay
        End Get
        Set(ByVal Value As Int32)

            ' Pads to two digits and writes through TextValue, which commits when possible; values
            ' above 31 are ignored.
            Dim sValue As String = Value.ToString.PadLeft(2, "0"c)

            If Value <= 31 Then
                Select Case Me.DateFormat
                    Case DateFormats.MonthDayYear
                        Me.TextValue = Me.TextValue.Substring(0, 3) & sValue & Me.TextValue.Substring(5)
                    Case DateFormats.DayMonthYear
                        Me.TextValue = sValue & Me.TextValue.Substring(2)
                    Case DateFormats.YearMonthDay
                        Me.TextValue = Me.TextValue.Substring(0, 8) & sValue
                End Select
                Me.Invalidate()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets the current day's raw text.
    ''' </summary>
    ''' <value>The current day's raw text.</value>
    Friend ReadOnly Property CurrentDayRawText() As String
        Get
            ' Returns the raw two characters, spaces included, for the emptiness test and the
            ' digit-by-digit check in AllowEntry.
            Dim sDay As String = ""
            Select Case Me.DateFormat
                Case DateFormats.MonthDayYear
                    sDay = TextValue.Substring(3, 2)
                Case DateFormats.DayMonthYear
                    sDay = Me.TextValue.Substring(0, 2)
                Case DateFormats.YearMonthDay
                    sDay = Me.TextValue.Substring(8, 2)
            End Select
            Return sDay
        End Get
    End Property

    ''' <summary>
    '''Returns which day , day zero or one that is currently being edited.
    ''' </summary>
    ''' <value>The index.</value>
    Friend ReadOnly Property CurrentDayTextIndex() As Integer
        Get
            ' Returns -1 outside the day segment. Otherwise it is the offset within the segment: 0
            ' or 1 on a digit, and 2 on the following separator or at the end of the text.
            Dim iIndex As Int32 = 0

            If Me.CurrentDateSegment <> DateSegment.Day Then
                Return -1
            End If

            Select Case Me.DateFormat
                Case DateFormats.MonthDayYear
                    iIndex = _TextIndex - 3
                Case DateFormats.DayMonthYear
                    iIndex = _TextIndex
                Case DateFormats.YearMonthDay
                    iIndex = _TextIndex - 8
            End Select

            Return iIndex
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the value of the current month if there is one.
    ''' </summary>
    ''' <value>Value of the current month if there is one.</value>
    <Browsable(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property CurrentMonth() As Int32
        Get
            ' An all-blank month reads as 1.
            Dim iMonth As Int32 = 1
            Dim sMonth As String = ""
            Select Case Me.DateFormat
                Case DateFormats.MonthDayYear
                    sMonth = Me.TextValue.Substring(0, 2)
                Case DateFormats.DayMonthYear
                    sMonth = Me.TextValue.Substring(3, 2)
                Case DateFormats.YearMonthDay
                    sMonth = Me.TextValue.Substring(5, 2)
            End Select
            If Int32.TryParse(sMonth, iMonth) = False Then iMonth = 1

            Return iMonth
        End Get
        Set(ByVal Value As Int32)

            ' Values above 12 are ignored; AllowEntry only passes single digits or 12.
            Dim sValue As String = Value.ToString.PadLeft(2, "0"c)

            If Value <= 12 Then
                Select Case Me.DateFormat
                    Case DateFormats.MonthDayYear
                        Me.TextValue = sValue & Me.TextValue.Substring(2)
                    Case DateFormats.DayMonthYear
                        Me.TextValue = Me.TextValue.Substring(0, 3) & sValue & Me.TextValue.Substring(5)
                    Case DateFormats.YearMonthDay
                        Me.TextValue = Me.TextValue.Substring(0, 5) & sValue & Me.TextValue.Substring(7)
                End Select
                Me.Invalidate()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets the current month's raw text.
    ''' </summary>
    ''' <value>The current month's raw text.</value>
    Friend ReadOnly Property CurrentMonthRawText() As String
        Get
            Dim sMonth As String = ""
            Select Case Me.DateFormat
                Case DateFormats.MonthDayYear
                    sMonth = Me.TextValue.Substring(0, 2)
                Case DateFormats.DayMonthYear
                    sMonth = Me.TextValue.Substring(3, 2)
                Case DateFormats.YearMonthDay
                    sMonth = Me.TextValue.Substring(5, 2)
            End Select
            Return sMonth
        End Get
    End Property

    ''' <summary>
    ''' Returns which month , month zero or one that is currently being edited.
    ''' </summary>
    ''' <value>The index.</value>
    Friend ReadOnly Property CurrentMonthTextIndex() As Integer
        Get
            ' Returns -1 outside the month segment, otherwise 0 or 1 on a digit and 2 on the
            ' separator after it.
            Dim iIndex As Int32 = 0

            If Me.CurrentDateSegment <> DateSegment.Month Then
                Return -1
            End If

            Select Case Me.DateFormat
                Case DateFormats.MonthDayYear
                    iIndex = _TextIndex
                Case DateFormats.DayMonthYear
                    iIndex = _TextIndex - 3
                Case DateFormats.YearMonthDay
                    iIndex = _TextIndex - 5
            End Select

            Return iIndex
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the value of the current year if there is one.
    ''' </summary>
    ''' <value>Value of the current year if there is one.</value>
    <Browsable(False), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property CurrentYear() As Int32
        Get
            ' A blank year reads as 1800, the year of the default EmptyValue, so UpdateValue's
            ' year check treats it as missing.
            Dim iYear As Int32 = 1
            Dim sYear As String = ""
            Select Case Me.DateFormat
                Case DateFormats.MonthDayYear
                    sYear = Me.TextValue.Substring(6, 4)
                Case DateFormats.DayMonthYear
                    sYear = Me.TextValue.Substring(6, 4)
                Case DateFormats.YearMonthDay
                    sYear = Me.TextValue.Substring(0, 4)
            End Select
            If Int32.TryParse(sYear, iYear) = False Then iYear = 1800

            Return iYear
        End Get
        Set(ByVal Value As Int32)

            ' Padded to four digits, so 7 becomes "0007"; values above 9999 are ignored.
            Dim sValue As String = Value.ToString.PadLeft(4, "0"c)

            If Value <= 9999 Then
                Select Case Me.DateFormat
                    Case DateFormats.MonthDayYear
                        Me.TextValue = Me.TextValue.Substring(0, 6) & sValue
                    Case DateFormats.DayMonthYear
                        Me.TextValue = Me.TextValue.Substring(0, 6) & sValue
                    Case DateFormats.YearMonthDay
                        Me.TextValue = sValue & Me.TextValue.Substring(4)
                End Select
                Me.Invalidate()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the current year's raw text.
    ''' </summary>
    ''' <value>The current year's raw text.</value>
    <Browsable(False), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Friend Property CurrentYearRawText() As String
        Get
            Dim sYear As String = ""
            Select Case Me.DateFormat
                Case DateFormats.MonthDayYear
                    sYear = Me.TextValue.Substring(6, 4)
                Case DateFormats.DayMonthYear
                    sYear = Me.TextValue.Substring(6, 4)
                Case DateFormats.YearMonthDay
                    sYear = Me.TextValue.Substring(0, 4)
            End Select
            Return sYear
        End Get
        Set(ByVal Value As String)

            ' Truncated to four characters and right-padded with spaces. It is written to
            ' _TextValue directly, so blanking the year at its first digit does not trigger
            ' UpdateValue.
            If Value.Length > 4 Then
                Value = Value.Substring(0, 4)
            End If

            ' Pad with spaces for empty segment selection.
            Value = Value.PadRight(4, " "c)

            Select Case Me.DateFormat
                Case DateFormats.MonthDayYear
                    _TextValue = Me.TextValue.Substring(0, 6) & Value
                Case DateFormats.DayMonthYear
                    _TextValue = Me.TextValue.Substring(0, 6) & Value
                Case DateFormats.YearMonthDay
                    _TextValue = Value & Me.TextValue.Substring(4)
            End Select

            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Returns which year , year zero , one, or two that is currently being edited.
    ''' </summary>
    ''' <value>The index.</value>
    Friend ReadOnly Property CurrentYearTextIndex() As Integer
        Get
            ' Returns -1 outside the year segment. Otherwise it is 0–3 on a digit, and 4 at the
            ' end of a MonthDayYear or DayMonthYear text or on the separator in YearMonthDay;
            ' UpdateValue's < 3 test relies on these values.
            Dim iIndex As Int32 = 0

            If Me.CurrentDateSegment <> DateSegment.Year Then
                Return -1
            End If

            Select Case Me.DateFormat
                Case DateFormats.MonthDayYear
                    iIndex = _TextIndex - 6
                Case DateFormats.DayMonthYear
                    iIndex = _TextIndex - 6
                Case DateFormats.YearMonthDay
                    iIndex = _TextIndex
            End Select

            Return iIndex
        End Get
    End Property

#End Region

#End Region

End Class
End Namespace
