Imports System.ComponentModel
Imports System.Net

Namespace UI.Windows.Forms

  <ToolboxItem(False)>
  <Obsolete("The IPControl is no longer supported.  Use a MaskedTextBox instead.")>
  <System.Drawing.ToolboxBitmapAttribute(GetType(IconFinder), "IPControl.bmp")>
  Public Class IPControl
    Inherits TextBox
    Implements IBusinessBindable, System.ComponentModel.INotifyPropertyChanged, IInitializeBusinessObject


#Region " Internal Enums and Member Variables "

    ''' <summary>
    ''' Each entry holds 0 to 3 digit characters; an empty string means the octet has not been
    ''' typed.
    ''' </summary>
    Private _Octets() As String = New String() {String.Empty, String.Empty, String.Empty, String.Empty}
    Private _OctetSizes(3) As SizeF
    Private _OctetPoints(3) As PointF
    ''' <summary>
    ''' Character index of the caret within the current octet; 0 is before the first character.
    ''' </summary>
    Private _CursorLocInOctet As Integer
    ''' <summary>
    ''' Index 0 to 3 of the octet holding the caret.
    ''' </summary>
    Private _CursorInOctet As Integer
    Private _CursorXvalue As Single
    Private _CursorIsVisible As Boolean = False
    Private _AllowMultiCast As Boolean = False
    ''' <summary>
    ''' -1 means no octet is selected. Otherwise that octet is painted highlighted and the next
    ''' digit replaces its text.
    ''' </summary>
    Private _SelectedOctet As Integer = -1

#End Region

#Region " API Declarations "

    Private Declare Function HideCaret Lib "user32" Alias "HideCaret" (ByVal hwnd As IntPtr) As Integer
    Private Declare Function ShowCaret Lib "user32" Alias "ShowCaret" (ByVal hwnd As IntPtr) As Integer
    Private Declare Function NativeSetCaretPos Lib "user32" Alias "SetCaretPos" (ByVal x As Integer, ByVal y As Integer) As Integer

#End Region

#Region " Constructor "

    Public Sub New()
      MyBase.New()

      ' With UserPaint the control draws everything in OnPaint, so the base text box text is never
      ' shown.
      MyBase.SetStyle(ControlStyles.UserPaint, True)

      MyBase.Width = 126
      MyBase.Height = 20

      MyBase.BackColor = SystemColors.Window

    End Sub

#End Region

#Region " Overridden Functionality "

#Region " Painting "

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
      MyBase.SuspendLayout()

      MyBase.OnPaint(e)

      Dim BackBrush As Brush
      Dim ForeBrush As Brush
      Dim framePen As Pen

      If MyBase.Enabled Then
        BackBrush = New SolidBrush(Me.BackColor)
        framePen = New Pen(Me.ForeColor)
        ForeBrush = New SolidBrush(Me.ForeColor)

        ' The caret is moved on every enabled paint, with Y fixed at 1.
        SetCaretPos(Convert.ToInt32(_CursorXvalue), 1)

      Else
        BackBrush = New SolidBrush(SystemColors.Control)
        framePen = New Pen(SystemColors.ControlDark)
        ForeBrush = New SolidBrush(SystemColors.ControlDark)

      End If

      Dim g As System.Drawing.Graphics = e.Graphics

      'Draw the back of the textbox
      g.FillRectangle(BackBrush, 0, 0, MyBase.Width, MyBase.Height)

      'Draw the octet separators
      g.DrawRectangle(framePen, Convert.ToInt32(MyBase.Width * 0.25), MyBase.Height - 8, 1, 1)
      ' The separators sit at a quarter, a half and three quarters of the width. Convert.ToInt32
      ' rounds halves to even, so width 126 gives x 32, 63 and 94.
      g.DrawRectangle(framePen, Convert.ToInt32(MyBase.Width * 0.5), MyBase.Height - 8, 1, 1)
      g.DrawRectangle(framePen, Convert.ToInt32(MyBase.Width * 0.75), MyBase.Height - 8, 1, 1)

      'Calculate the position to draw the octets
      CalcOctetsSizeAndPos()

      'Loop through the octets and paint them.
      For i As Integer = 0 To 3
        If MyBase.Enabled Then
          If _SelectedOctet = i Then
            'Octet is selected.
            g.FillRectangle(SystemBrushes.Highlight, _OctetPoints(i).X, _OctetPoints(i).Y - 3, _OctetSizes(i).Width, _OctetSizes(i).Height + 3)
            g.DrawString(_Octets(i), Me.Font, SystemBrushes.HighlightText, _OctetPoints(i).X, _OctetPoints(i).Y)
          Else
            'Not selected.
            g.DrawString(_Octets(i), Me.Font, ForeBrush, _OctetPoints(i))
          End If
        Else
          'Not enabled
          g.DrawString(_Octets(i), Me.Font, ForeBrush, _OctetPoints(i))
        End If
      Next

      g = Nothing

      ' Only the brushes and pen created here are disposed; e.Graphics belongs to the paint event.
      BackBrush.Dispose()
      ForeBrush.Dispose()
      framePen.Dispose()

      MyBase.ResumeLayout(False)

    End Sub

    Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
      'Do nothing.
    End Sub

    Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
      'Do nothing.
    End Sub

    Protected Overrides Sub OnAcceptsTabChanged(ByVal e As EventArgs)
      'Do nothing.
    End Sub

    ''' <summary>
    ''' Refresh does nothing here, so repaints go through Invalidate.
    ''' </summary>
    Public Overloads Overrides Sub Refresh()
      'Do nothing.
    End Sub

    Protected Overrides Sub OnEnter(ByVal e As EventArgs)
      SetCaretPos(Convert.ToInt32(_CursorXvalue), 1)
      MyBase.Invalidate()
    End Sub

    ''' <summary>
    ''' PropertyChanged for the bound property is raised on every leave, even when the entry is
    ''' empty or invalid. _BindingProperty is the backing field of BindingProperty, which defaults
    ''' to "IPText".
    ''' </summary>
    Protected Overrides Sub OnLeave(ByVal e As EventArgs)

      'Make sure that the control contains some data first.
      If _Octets(0).Length Or _Octets(1).Length Or _Octets(2).Length Or _Octets(3).Length Then
        ' Or on the four lengths is nonzero when any octet has text. ParseIP then throws on an
        ' empty octet, on a first octet of 0, or on any value over 255, and every such failure is
        ' reported through ErrorParsing.
        Try
          'Now try to check if the input is valid.
          ParseIP(Me.IPText)

        Catch ex As Exception
          'The value entered was not valid.  One of the octets is too high.
          RaiseEvent ErrorParsing("The IP address entered was not valid.")

        End Try

        MyBase.Invalidate()

      End If

      'Just make sure...
      RaisePropertyChangedEvent(Me, New System.ComponentModel.PropertyChangedEventArgs(_BindingProperty))

    End Sub

    ''' <summary>
    ''' Only Backspace, period and number characters act; everything else is dropped without
    ''' reaching the base text box.
    ''' </summary>
    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)

      Select Case e.KeyChar
        Case Microsoft.VisualBasic.ChrW(Keys.Back)
          KeyPressed_Backspace()

        Case "."c
          KeyPressed_Period()

        Case Else
          If Char.IsNumber(e.KeyChar) Then
            KeyPressed_Number(e.KeyChar)

          End If

      End Select

      MyBase.Invalidate()

    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)

    End Sub

    Protected Overrides Sub OnKeyUp(ByVal e As KeyEventArgs)

    End Sub

    ''' <summary>
    ''' Left, Right and Delete are handled here because they produce no KeyPress. Enter moves focus
    ''' to the next control in the parent.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
      Select Case keyData
        Case Keys.Right
          IncreaseCursorPosition(False)

        Case Keys.Left
          DecreaseCursorPosition()

        Case Keys.Delete
          KeyPressed_Delete()

        Case Keys.Enter
          MyBase.Parent.SelectNextControl(Me, True, True, True, True)
          Exit Select

        Case Else
          Return MyBase.ProcessCmdKey(msg, keyData)

      End Select

      Return True

    End Function

    ''' <summary>
    ''' Claiming Left and Right keeps them from being used for dialog navigation, so they reach
    ''' ProcessCmdKey as caret moves.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
      Select Case keyData
        Case Keys.Left, Keys.Right
          Return True

        Case Else
          Return MyBase.ProcessDialogKey(keyData)

      End Select

    End Function

    Protected Overrides Sub OnMouseClick(ByVal e As System.Windows.Forms.MouseEventArgs)

      MyBase.Focus()

      For i As Integer = 0 To 3
        ' Clicks map to quarters of the width: with width 126, X below 31.5 picks octet 0, below
        ' 63 octet 1, below 94.5 octet 2, otherwise octet 3. The octet is selected so the next
        ' digit replaces it.
        If e.Location.X < (i + 1) * (MyBase.Width / 4) Then
          SetCursorPosition(i, 0)
          _SelectedOctet = i
          Exit For
        End If
      Next

      MyBase.OnMouseClick(e)

    End Sub

#End Region 'Painting

#End Region

#Region " Delegates "

    Public Delegate Sub ErrorParsingEventHandler(ByVal msg As String)
    Public Shadows Event ErrorParsing As ErrorParsingEventHandler

    Public Delegate Sub PropertyChanged_Delegate(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
    Public Shadows Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    Private Shadows Sub InvokePropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
      RaiseEvent PropertyChanged(sender, e)

    End Sub

    ''' <summary>
    ''' Handlers are always called on the control's thread; calls from other threads are marshalled
    ''' with Invoke.
    ''' </summary>
    Private Sub RaisePropertyChangedEvent(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
      If Me.InvokeRequired Then
        Me.Invoke(New PropertyChanged_Delegate(AddressOf InvokePropertyChanged), New Object() {sender, e})

      Else
        InvokePropertyChanged(sender, e)

      End If

    End Sub


#End Region

#Region " Methods "


    Private Sub CalcOctetsSizeAndPos()
      For i As Integer = 0 To 3
        Using mg As Graphics = Me.CreateGraphics
          _OctetSizes(i) = mg.MeasureString(_Octets(i), Me.Font, New SizeF(1000, 1000))
        End Using

        ' Each octet is centred in its quarter of the width, and its text bottom sits 3 pixels
        ' above the control's bottom. For example, width 126 and octet 1 at 20 wide gives 126 *
        ' 0.375 - 10 = 37.25.
        _OctetPoints(i).X = Convert.ToSingle(Me.Width * (0.125 + (0.25 * i)) - _OctetSizes(i).Width / 2)
        _OctetPoints(i).Y = Me.Height - (_OctetSizes(i).Height + 3)
      Next

    End Sub

    Private Sub IncreaseCursorPosition(ByVal clearNext As Boolean)

      'Determine if the last character of the current octet is about to be typed.  If so,
      'move the cursor to the next octet.
      If _CursorInOctet < 3 Then
        ' After a digit is inserted the caret index still points at that digit, so typing "1",
        ' "2", "3" gives lengths 1, 2, 3 at index 0, 1, 2. The third digit meets the second test
        ' and jumps to the next octet. The first test moves on when the caret is already past the
        ' last character, as with Right at the end of the text.
        If _Octets(_CursorInOctet).Length = _CursorLocInOctet OrElse (_Octets(_CursorInOctet).Length = 3 AndAlso _CursorLocInOctet = 2) Then
          'Move the cursor to the next location.
          SetCursorPosition(_CursorInOctet + 1, 0)
          _SelectedOctet = _CursorInOctet

        Else
          SetCursorPosition(_CursorInOctet, _CursorLocInOctet + 1)
          _SelectedOctet = -1

        End If

      Else
        ' In the last octet the caret stops at the end of the text.
        If _Octets(_CursorInOctet).Length = _CursorLocInOctet Then
          _SelectedOctet = -1

        Else
          SetCursorPosition(_CursorInOctet, _CursorLocInOctet + 1)
          _SelectedOctet = -1

        End If

      End If

    End Sub

    ''' <summary>
    ''' The integer fields are used as Booleans, so nonzero means true. At the start of octet 0 the
    ''' caret stays put.
    ''' </summary>
    Private Sub DecreaseCursorPosition()
      _SelectedOctet = -1

      'Either has the current character to go back to the last character of the
      'previous octet.
      If _CursorInOctet Then
        If _CursorLocInOctet Then
          SetCursorPosition(_CursorInOctet, _CursorLocInOctet - 1)

        Else
          'No character remain in this octet, go to the previous octet
          SetCursorPosition(_CursorInOctet - 1, _Octets(_CursorInOctet - 1).Length)
        End If

      Else
        If _CursorLocInOctet Then
          'Move the cursor back one character.
          SetCursorPosition(_CursorInOctet, _CursorLocInOctet - 1)

        End If

      End If

    End Sub

    ''' <summary>
    ''' At the end of octets 0 to 2, Delete moves into the next octet instead of joining text across
    ''' the separator. Otherwise it removes the character right of the caret. An empty octet does
    ''' nothing.
    ''' </summary>
    Private Sub KeyPressed_Delete()

      If _Octets(_CursorInOctet).Length Then
        'We have something to delete!  There is no backspace key though.
        'Check first if we are at the end of an octet and if there is 
        'another octet following.

        If (_Octets(_CursorInOctet).Length = _CursorLocInOctet) AndAlso (_CursorInOctet < 3) Then
          IncreaseCursorPosition(False)

        ElseIf _CursorLocInOctet < _Octets(_CursorInOctet).Length Then
          _Octets(_CursorInOctet) = _Octets(_CursorInOctet).Remove(_CursorLocInOctet, 1)
          SetCursorPosition(_CursorInOctet, _CursorLocInOctet)

        End If

      End If

    End Sub

    ''' <summary>
    ''' Removes the character left of the caret. At the start of an octet nothing is deleted, and
    ''' the caret moves to the end of the previous octet.
    ''' </summary>
    Private Sub KeyPressed_Backspace()

      'Check to see if we are to the left of the current octet.
      If _CursorLocInOctet Then
        _Octets(_CursorInOctet) = _Octets(_CursorInOctet).Remove(_CursorLocInOctet - 1, 1)
        DecreaseCursorPosition()

      Else
        'We are to the extreme left of each octet.  Check to see if there is 
        'a previous octet and if so, decrement the cursor position.
        If _CursorInOctet Then
          DecreaseCursorPosition()

        End If

      End If

    End Sub

    Private Sub KeyPressed_Number(ByVal num As Char)
      Dim value As Integer
      Dim tmpValue As String

      ' A selected octet is replaced: its text is cleared before the digit is inserted, so typing
      ' into a highlighted "10" starts a new value.
      If _SelectedOctet > -1 Then
        _Octets(_CursorInOctet) = String.Empty
        _SelectedOctet = -1

      End If

      'Make sure that the octet can take another value.
      If _Octets(_CursorInOctet).Length < 3 Then
        If _Octets(_CursorInOctet).Equals("0") Then
          tmpValue = _Octets(_CursorInOctet).Insert(_CursorLocInOctet, num)
          value = Integer.Parse(tmpValue)
          _CursorLocInOctet -= 1

        Else
          tmpValue = _Octets(_CursorInOctet).Insert(_CursorLocInOctet, num)
          value = Integer.Parse(tmpValue)

        End If

        'Verify that the octet value are legit.
        If _CursorInOctet = 0 Then
          ' The length is checked before the insert, so this rejects a third zero ("00" becoming
          ' "000"). A shorter first octet of zeros is caught later by the period check or by
          ' ParseIP.
          If _Octets(_CursorInOctet).Length = 2 AndAlso value = 0 Then
            'This is not a valid entry.  The first octet cannot be all zeroes.
            RaiseEvent ErrorParsing("The number must be between 1 and 255.")
            Exit Sub

          End If

          'Make sure that the first octet is not multicast.
          If _AllowMultiCast = False Then
            ' The value is checked on the partly typed text, so "22" followed by "4" gives 224 and
            ' is refused. The octet keeps "22" and the caret does not move.
            If value > 223 Then
              RaiseEvent ErrorParsing("Multicast addresses are not allowed (number must be between 1 and 223).")
              Exit Sub

            End If

          ElseIf value > 255 Then
            RaiseEvent ErrorParsing("The number must be between 1 and 255")
            Exit Sub
          End If

        ElseIf value > 255 Then
          RaiseEvent ErrorParsing("The number must be between 0 and 255.")
          Exit Sub

        End If

      Else
        'Raise an error.
        RaiseEvent ErrorParsing("The number must be between 0 and 255.")
        Exit Sub

      End If

      ' Only reached when every check passed; on any refusal the octet text and caret stay as they
      ' were.
      _Octets(_CursorInOctet) = tmpValue
      'IncreaseCursorPosition
      IncreaseCursorPosition(False)

    End Sub

    ''' <summary>
    ''' A period is ignored in the last octet and also while the current octet is selected. So a
    ''' period typed right after a three-digit auto-advance does not skip a second octet.
    ''' </summary>
    Private Sub KeyPressed_Period()

      'Check to verify that the current octet is not the last one.
      If Not _CursorInOctet = 3 AndAlso Not _SelectedOctet = _CursorInOctet Then
        If _CursorInOctet = 0 Then
          If _Octets(_CursorInOctet).Length = 0 OrElse _Octets(_CursorInOctet).Equals("0") Then
            RaiseEvent ErrorParsing("The value must be between 1 and 255")
            Exit Sub

          End If

        End If
        'Check to see if we are to the left of the current octet.
        If _CursorLocInOctet = 0 AndAlso _Octets(_CursorInOctet).Length = 0 Then
          _Octets(_CursorInOctet) = "0"
          SetCursorPosition(_CursorInOctet + 1, 0)
          _SelectedOctet = _CursorInOctet
          'Then this is ok, the cursor can still jump ahead, but put
          'a zero inplace of whatever where at before.

        Else
          SetCursorPosition(_CursorInOctet + 1, 0)
          _SelectedOctet = _CursorInOctet
        End If
      End If

    End Sub

    Private Sub KeyPressed_Other()

    End Sub

    ''' <summary>
    ''' afterOctetCharacter must be between 0 and the length of that octet's text, or Substring
    ''' throws. The layout is recomputed first because the caret X is derived from the octet's drawn
    ''' position.
    ''' </summary>
    Private Sub SetCursorPosition(ByVal octetNumber As Integer, ByVal afterOctetCharacter As Integer)
      Dim g As Graphics = Me.CreateGraphics
      Dim length As Single

      _CursorInOctet = octetNumber
      _CursorLocInOctet = afterOctetCharacter

      CalcOctetsSizeAndPos()

      'Deals with the cursor. If cursor moved inside an octet -> measuring the length 
      'of the string from 0 to cursor position, then set it as the new cursorXvalue.
      If afterOctetCharacter = 0 Then
        _CursorXvalue = _OctetPoints(octetNumber).X

      Else
        length = g.MeasureString(_Octets(octetNumber).Substring(0, afterOctetCharacter), Me.Font, New SizeF(1000, 1000)).Width
        ' The caret sits at the octet's left edge plus 0.85 of the measured prefix width. For
        ' example, X 40 and a prefix 12 wide give 50.2, set as 50.
        _CursorXvalue = Convert.ToSingle(_OctetPoints(octetNumber).X + (length * 0.85))

      End If

      g.Dispose()

      SetCaretPos(Convert.ToInt32(_CursorXvalue), 1)

      MyBase.Invalidate()

    End Sub

    ''' <summary>
    ''' Needs at least four dot-separated parts. The first must be 1 to 255 and the rest 0 to 255;
    ''' non-numeric or empty parts throw from Integer.Parse. The split strings are returned, not the
    ''' parsed numbers, so leading zeros are kept.
    ''' </summary>
    Private Function ParseIP(ByVal value As String) As String()
      Dim tmpPart As Integer
      Dim outOfRange As Boolean = False
      Dim parts() As String

      parts = value.Split("."c)

      tmpPart = Integer.Parse(parts(0))
      If tmpPart < 1 OrElse tmpPart > 255 Then
        outOfRange = True

      End If

      tmpPart = Integer.Parse(parts(1))
      If tmpPart < 0 OrElse tmpPart > 255 Then
        outOfRange = True

      End If

      tmpPart = Integer.Parse(parts(2))
      If tmpPart < 0 OrElse tmpPart > 255 Then
        outOfRange = True

      End If

      tmpPart = Integer.Parse(parts(3))
      If tmpPart < 0 OrElse tmpPart > 255 Then
        outOfRange = True

      End If

      If outOfRange Then
        Throw New Exception

      End If

      'Return good parts
      Return parts

    End Function

#Region " IBusiness Implementation "

    ''' <summary>
    ''' Designer rule: the value is serialized only when it differs from the OnPropertyChanged
    ''' default.
    ''' </summary>
    Private Function ShouldSerializeBindingUpdateMode() As Boolean Implements IBusinessBindable.ShouldSerializeBindingUpdateMode
      'Return False if the we are the default value.
      Return Not (_BindingUpdateMode = System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged)

    End Function

    Private Sub ResetBindingUpdateMode() Implements IBusinessBindable.ResetBindingUpdateMode
      'Reset the default value.
      _BindingUpdateMode = System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged

    End Sub
#End Region

#End Region

#Region " Properties "

    <Browsable(False)> _
    <Bindable(True)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property IPText() As String
      Get
        Return _Octets(0) & "." & _Octets(1) & "." & _Octets(2) & "." & _Octets(3)
      End Get
      Set(ByVal Value As String)
        ' A blank string and "..." both clear the control; "..." is what the getter returns when
        ' every octet is empty.
        If Value.Trim.Length = 0 Then
          _Octets = New String() {String.Empty, String.Empty, String.Empty, String.Empty}

        ElseIf Value.Equals("...") Then
          _Octets = New String() {String.Empty, String.Empty, String.Empty, String.Empty}

        Else
          Try
            ' ParseIP runs before any octet is assigned, so invalid text leaves the current
            ' address unchanged and throws. Multicast is not checked on this path.
            Dim octets() As String = ParseIP(Value)

            _Octets(0) = octets(0)
            _Octets(1) = octets(1)
            _Octets(2) = octets(2)
            _Octets(3) = octets(3)

            RaisePropertyChangedEvent(Me, New System.ComponentModel.PropertyChangedEventArgs(_BindingProperty))

          Catch ex As Exception
            Throw New Exception("The value given does not appear to be a valid IP address")

          End Try

        End If

        'Invalidate the control to repaint it.
        MyBase.Invalidate()

      End Set
    End Property

    <Browsable(False)> _
    Public Overrides Property Text() As String
      Get
        ' The base text is always empty and sets are ignored; the address is only reached through
        ' IPText and IPAddressValue.
        Return String.Empty
      End Get

      Set(ByVal Value As String)

      End Set
    End Property


    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <Description("Gets or Sets the IP Address of the control in System.Net.IPAddress format.")> _
    Public Property IPAddressValue() As IPAddress
      Get
        Try
          ' Returns Nothing rather than throwing when the joined octets do not parse.
          Return IPAddress.Parse(_Octets(0) & "." & _Octets(1) & "." & _Octets(2) & "." & _Octets(3))
        Catch ex As Exception
          Return Nothing
        End Try
      End Get
      Set(ByVal Value As IPAddress)
        If Value Is Nothing Then
          _Octets = New String() {String.Empty, String.Empty, String.Empty, String.Empty}

        Else
          ' Parse it over to the array of strings.
          Dim octets() As String = Value.ToString.Split("."c)
          ' Expects an IPv4 address whose text form has four dot-separated parts. No range or
          ' multicast check is made here.
          _Octets(0) = octets(0)
          _Octets(1) = octets(1)
          _Octets(2) = octets(2)
          _Octets(3) = octets(3)

        End If
        RaisePropertyChangedEvent(Me, New System.ComponentModel.PropertyChangedEventArgs(_BindingProperty))

        'Invalidate the control to repaint it.
        MyBase.Invalidate()

      End Set
    End Property

#Region " IBusiness Implementation "

    <Category("StrataFrame: Framework")> _
    <Description("Determines how the data source will be updated from the interaction with the control.")> _
    Public Property DataSourceUpdateMode() As System.Windows.Forms.DataSourceUpdateMode Implements IBusinessBindable.BindingUpdateMode
      Get
        Return _BindingUpdateMode
      End Get
      Set(ByVal value As System.Windows.Forms.DataSourceUpdateMode)
        _BindingUpdateMode = value
      End Set
    End Property
    Private _BindingUpdateMode As System.Windows.Forms.DataSourceUpdateMode = System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged
    Public Property BindingField() As String = "" Implements IBusinessBindable.BindingField

    Public Property BusinessObject() As VelmeNex.StrataFrame.Business.BusinessLayerBase Implements IBusinessBindable.BusinessObject
      Get
        'Allow the business object to be auto located.
        If _BusinessObjectEvaluated = False Then
          'Do this only once per request to the business object.
          _BusinessObjectEvaluated = True

          ' Auto-location runs only once, guarded by the backing field of BusinessObjectEvaluated.
          ' Any failure is swallowed and the current value is returned.
          Try
            VelmeNex.StrataFrame.Business.BusinessBasics.DefaultBusinessObjectToFormPrimary(MyBase.DesignMode, _BusinessObject, _
                CType(Me.GetService(GetType(System.ComponentModel.Design.IDesignerHost)), System.ComponentModel.Design.IDesignerHost))

          Catch ex As Exception

          End Try

        End If

        Return _BusinessObject

      End Get

      Set(ByVal Value As VelmeNex.StrataFrame.Business.BusinessLayerBase)
        'If we are being removed from the business object then clean up. 
        If _BusinessObject IsNot Nothing AndAlso Value IsNot _BusinessObject Then
          ' Unregistering happens when the object is cleared or replaced. Registering with a new
          ' object is skipped in design mode.
          _BusinessObject.RemoveFromListOfBoundControls(Me)

        End If

        'Add the new object reference to the list of bound controls.
        If MyBase.DesignMode = False AndAlso Value IsNot Nothing Then
          Value.AddToListOfBoundControls(Me)

        End If

        _BusinessObject = Value

      End Set

    End Property

    Private _BusinessObject As VelmeNex.StrataFrame.Business.BusinessLayer

    Public Property BindingProperty() As String = "IPText" Implements IBusinessBindable.BindingProperty

    <Category("StrataFrame: Framework")> _
    <Description("If True, the control will ignore that auto manage editing state of the business object.  The control will not be automatically enabled/disabled by the business object.")> _
    <DefaultValue(False)> _
    Public Property IgnoreManageUIReadOnlyState() As Boolean Implements IBusinessBindable.IgnoreManageUIReadOnlyState

    ''' <summary>
    ''' Should not be used by developers. Runtime use only.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property BindingFormat() As String = "" Implements IBusinessBindable.BindingFormat

    ''' <summary>
    ''' Should not be used by developers. Rumtime use only.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property BindingEditable() As Boolean Implements IBusinessBindable.BindingEditable
      Get
        ' Editability maps to Enabled. A disabled control paints in system control colours and
        ' skips the selection highlight.
        Return MyBase.Enabled
      End Get
      Set(ByVal Value As Boolean)
        MyBase.Enabled = Value
      End Set
    End Property

    ''' <summary>
    ''' Should not be used by developers. Rumtime use only.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property BusinessObjectEvaluated() As Boolean Implements IInitializeBusinessObject.BusinessObjectEvaluated

    Public Property ControlSourceUpdateMode() As System.Windows.Forms.ControlUpdateMode Implements IBusinessBindable.ControlSourceUpdateMode
      Get
        Return _ControlSourceUpdateMode

      End Get
      Set(ByVal value As System.Windows.Forms.ControlUpdateMode)
        _ControlSourceUpdateMode = value

      End Set
    End Property

    Private _ControlSourceUpdateMode As System.Windows.Forms.ControlUpdateMode = System.Windows.Forms.ControlUpdateMode.OnPropertyChanged


    Private Sub ResetControlSourceUpdateMode()
      _ControlSourceUpdateMode = System.Windows.Forms.ControlUpdateMode.OnPropertyChanged
    End Sub

    Private Function ShouldSerializeControlSourceUpdateMode() As Boolean
      Return _ControlSourceUpdateMode <> System.Windows.Forms.ControlUpdateMode.OnPropertyChanged
    End Function

#End Region

#End Region

  End Class


End Namespace
