Imports System.ComponentModel

Namespace Messaging

    ''' <summary>
    ''' A small borderless topmost window with a title and a message, shown while long work runs
    ''' (ShowWaitWindow) and taken away after it (HideWaitWindow). It does not take the focus and
    ''' does not stop the calling code: it is painted at once when shown, so it stays readable while
    ''' the UI thread is busy.
    ''' </summary>
    ''' <remarks>
    ''' When SynchronizingObject is set and a call comes from another thread, the window is shown,
    ''' changed and hidden on the thread of the SynchronizingObject.
    ''' </remarks>
    <ToolboxItem(True), DesignTimeVisible(True)> _
    Public Class WaitWindow
        Inherits Component

        Private Const ScreenMargin As Integer = 8
        Private Const FixedWidth As Integer = 300
        Private Const MaxAutoWidth As Integer = 480

        Private _AutoSizeForm As Boolean = True
        Private _DisplayTitle As Boolean = True
        Private _Message As String = ""
        Private _MessageFont As Font = New Font("Arial", 9.0!)
        Private _ShowInScreen As Boolean = True
        Private _SynchronizingObject As ISynchronizeInvoke
        Private _Title As String = ""
        Private _TitleFont As Font = New Font("Arial", 10.0!, FontStyle.Bold)
        Private _WaitWindowLocation As MessagingCardinalPosition = MessagingCardinalPosition.Center
        Private _Window As WaitForm
        Private _ShownLocation As MessagingCardinalPosition

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal container As IContainer)
            MyBase.New()
            If container IsNot Nothing Then container.Add(Me)
        End Sub

#Region " Properties "

        ''' <summary>
        ''' True sizes the window to its texts; False keeps a fixed width and wraps the texts.
        ''' </summary>
        <Category("Appearance"), DefaultValue(True)> _
        Public Property AutoSizeForm As Boolean
            Get
                Return _AutoSizeForm
            End Get
            Set(ByVal value As Boolean)
                _AutoSizeForm = value
                UpdateShownWindow()
            End Set
        End Property

        ''' <summary>
        ''' Whether the title is shown above the message.
        ''' </summary>
        <Category("Appearance"), DefaultValue(True)> _
        Public Property DisplayTitle As Boolean
            Get
                Return _DisplayTitle
            End Get
            Set(ByVal value As Boolean)
                _DisplayTitle = value
                UpdateShownWindow()
            End Set
        End Property

        ''' <summary>
        ''' The message; setting it while the window shows changes the window.
        ''' </summary>
        <Category("Appearance"), DefaultValue("")> _
        Public Property Message As String
            Get
                Return _Message
            End Get
            Set(ByVal value As String)
                _Message = If(value, "")
                UpdateShownWindow()
            End Set
        End Property

        ''' <summary>
        ''' The font of the message.
        ''' </summary>
        <Category("Appearance")> _
        Public Property MessageFont As Font
            Get
                Return _MessageFont
            End Get
            Set(ByVal value As Font)
                _MessageFont = value
                UpdateShownWindow()
            End Set
        End Property

        ''' <summary>
        ''' True places the window in the working area of the screen; False places it in the form
        ''' of the SynchronizingObject (in the screen when there is no such visible form).
        ''' </summary>
        <Category("Behavior"), DefaultValue(True)> _
        Public Property ShowInScreen As Boolean
            Get
                Return _ShowInScreen
            End Get
            Set(ByVal value As Boolean)
                _ShowInScreen = value
            End Set
        End Property

        ''' <summary>
        ''' The object (normally the form or control that owns this component) on whose thread the
        ''' window lives, and in whose form it is placed when ShowInScreen is False.
        ''' </summary>
        <Browsable(False)> _
        Public Property SynchronizingObject As ISynchronizeInvoke
            Get
                Return _SynchronizingObject
            End Get
            Set(ByVal value As ISynchronizeInvoke)
                _SynchronizingObject = value
            End Set
        End Property

        ''' <summary>
        ''' The title; setting it while the window shows changes the window.
        ''' </summary>
        <Category("Appearance"), DefaultValue("")> _
        Public Property Title As String
            Get
                Return _Title
            End Get
            Set(ByVal value As String)
                _Title = If(value, "")
                UpdateShownWindow()
            End Set
        End Property

        ''' <summary>
        ''' The font of the title.
        ''' </summary>
        <Category("Appearance")> _
        Public Property TitleFont As Font
            Get
                Return _TitleFont
            End Get
            Set(ByVal value As Font)
                _TitleFont = value
                UpdateShownWindow()
            End Set
        End Property

        ''' <summary>
        ''' Where the window is placed in its reference area, unless ShowWaitWindow names a place.
        ''' </summary>
        <Category("Behavior"), DefaultValue(GetType(MessagingCardinalPosition), "Center")> _
        Public Property WaitWindowLocation As MessagingCardinalPosition
            Get
                Return _WaitWindowLocation
            End Get
            Set(ByVal value As MessagingCardinalPosition)
                _WaitWindowLocation = value
            End Set
        End Property

        ''' <summary>
        ''' Whether the window is showing.
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property IsShown As Boolean
            Get
                Dim Window As WaitForm = _Window
                Return Window IsNot Nothing AndAlso Not Window.IsDisposed AndAlso Window.Visible
            End Get
        End Property

#End Region

#Region " Show and Hide "

        ''' <summary>
        ''' Shows the window with the title and message at WaitWindowLocation; a window already
        ''' showing takes the new texts.
        ''' </summary>
        Public Sub ShowWaitWindow(ByVal title As String, ByVal message As String)
            ShowWaitWindow(title, message, _WaitWindowLocation)
        End Sub

        ''' <summary>
        ''' Shows the window with the title and message at the location given (for this showing
        ''' only); a window already showing takes the new texts and place.
        ''' </summary>
        Public Sub ShowWaitWindow(ByVal title As String, ByVal message As String, ByVal location As MessagingCardinalPosition)
            If OnOtherThread() Then
                _SynchronizingObject.Invoke(New Action(Of String, String, MessagingCardinalPosition)(AddressOf ShowWaitWindow), New Object() {title, message, location})
                Return
            End If
            _Title = If(title, "")
            _Message = If(message, "")
            _ShownLocation = location
            If _Window Is Nothing OrElse _Window.IsDisposed Then _Window = New WaitForm()
            Arrange()
            If Not _Window.Visible Then _Window.Show()
            _Window.BringToFront()
            _Window.Refresh()
        End Sub

        ''' <summary>
        ''' Hides the window; nothing happens when it is not showing.
        ''' </summary>
        Public Sub HideWaitWindow()
            If OnOtherThread() Then
                _SynchronizingObject.Invoke(New Action(AddressOf HideWaitWindow), Nothing)
                Return
            End If
            If _Window IsNot Nothing AndAlso Not _Window.IsDisposed Then _Window.Hide()
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                Dim Window As WaitForm = _Window
                _Window = Nothing
                If Window IsNot Nothing AndAlso Not Window.IsDisposed Then
                    If Window.InvokeRequired Then
                        Window.BeginInvoke(New Action(AddressOf Window.Dispose))
                    Else
                        Window.Dispose()
                    End If
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        Private Function OnOtherThread() As Boolean
            Return _SynchronizingObject IsNot Nothing AndAlso _SynchronizingObject.InvokeRequired
        End Function

        ''' <summary>
        ''' Lays out and repaints a window that is showing, after a property has changed.
        ''' </summary>
        Private Sub UpdateShownWindow()
            If Not IsShown OrElse OnOtherThread() OrElse _Window.InvokeRequired Then Return
            Arrange()
            _Window.Refresh()
        End Sub

        ''' <summary>
        ''' Sizes the window to the texts and places it in its reference area.
        ''' </summary>
        Private Sub Arrange()
            Dim Window As WaitForm = _Window
            Dim ShownTitle As String = If(_DisplayTitle, _Title, "")
            Dim ShownTitleFont As Font = If(_TitleFont, Window.Font)
            Dim ShownMessageFont As Font = If(_MessageFont, Window.Font)
            Dim TextLeft As Integer = WaitForm.EdgeSpace * 2 + WaitForm.PictureSize
            Dim MaxText As Integer = If(_AutoSizeForm, MaxAutoWidth, FixedWidth) - TextLeft - WaitForm.EdgeSpace
            Dim Flags As TextFormatFlags = TextFormatFlags.WordBreak Or TextFormatFlags.NoPrefix
            Dim TitleSize As Size = If(ShownTitle.Length = 0, Size.Empty, TextRenderer.MeasureText(ShownTitle, ShownTitleFont, New Size(MaxText, 0), Flags))
            Dim MessageSize As Size = If(_Message.Length = 0, Size.Empty, TextRenderer.MeasureText(_Message, ShownMessageFont, New Size(MaxText, 0), Flags))

            Dim TextWidth As Integer = If(_AutoSizeForm, Math.Min(MaxText, Math.Max(TitleSize.Width, MessageSize.Width)), MaxText)
            Dim Gap As Integer = If(TitleSize.IsEmpty OrElse MessageSize.IsEmpty, 0, 4)
            Dim TextHeight As Integer = TitleSize.Height + Gap + MessageSize.Height
            Dim ContentHeight As Integer = Math.Max(TextHeight, WaitForm.PictureSize)
            Window.ShowTexts(ShownTitle, ShownTitleFont, New Rectangle(TextLeft, WaitForm.EdgeSpace, TextWidth, TitleSize.Height), _
                          _Message, ShownMessageFont, New Rectangle(TextLeft, WaitForm.EdgeSpace + TitleSize.Height + Gap, TextWidth, MessageSize.Height))
            Window.Size = New Size(TextLeft + TextWidth + WaitForm.EdgeSpace, ContentHeight + WaitForm.EdgeSpace * 2)
            Window.Location = PlaceIn(ReferenceArea(), Window.Size, _ShownLocation)
        End Sub

        ''' <summary>
        ''' The screen bounds the window is placed in: the form of the SynchronizingObject, or the
        ''' working area of the screen.
        ''' </summary>
        Private Function ReferenceArea() As Rectangle
            Dim Owner As Control = TryCast(_SynchronizingObject, Control)
            Dim OwnerForm As Form = Nothing
            If Owner IsNot Nothing AndAlso Not Owner.IsDisposed Then
                OwnerForm = TryCast(Owner.TopLevelControl, Form)
                If OwnerForm Is Nothing Then OwnerForm = Owner.FindForm()
            End If
            If Not _ShowInScreen AndAlso OwnerForm IsNot Nothing AndAlso OwnerForm.Visible AndAlso OwnerForm.WindowState <> FormWindowState.Minimized Then
                Return OwnerForm.Bounds
            End If
            If OwnerForm IsNot Nothing AndAlso OwnerForm.Visible Then Return Screen.FromControl(OwnerForm).WorkingArea
            Return Screen.FromPoint(Cursor.Position).WorkingArea
        End Function

        Private Shared Function PlaceIn(ByVal area As Rectangle, ByVal size As Size, ByVal location As MessagingCardinalPosition) As Point
            Dim Left As Integer = area.Left + ScreenMargin
            Dim CenterX As Integer = area.Left + (area.Width - size.Width) \ 2
            Dim Right As Integer = area.Right - size.Width - ScreenMargin
            Dim Top As Integer = area.Top + ScreenMargin
            Dim CenterY As Integer = area.Top + (area.Height - size.Height) \ 2
            Dim Bottom As Integer = area.Bottom - size.Height - ScreenMargin
            Select Case location
                Case MessagingCardinalPosition.North
                    Return New Point(CenterX, Top)
                Case MessagingCardinalPosition.NorthEast
                    Return New Point(Right, Top)
                Case MessagingCardinalPosition.East
                    Return New Point(Right, CenterY)
                Case MessagingCardinalPosition.SouthEast
                    Return New Point(Right, Bottom)
                Case MessagingCardinalPosition.South
                    Return New Point(CenterX, Bottom)
                Case MessagingCardinalPosition.SouthWest
                    Return New Point(Left, Bottom)
                Case MessagingCardinalPosition.West
                    Return New Point(Left, CenterY)
                Case MessagingCardinalPosition.NorthWest
                    Return New Point(Left, Top)
                Case Else
                    Return New Point(CenterX, CenterY)
            End Select
        End Function

#End Region

        ''' <summary>
        ''' The borderless window itself: a picture, the title and the message inside a frame, all
        ''' painted by the window, so that one Refresh draws it whole.
        ''' </summary>
        Private Class WaitForm
            Inherits Form

            Public Const EdgeSpace As Integer = 10
            Public Const PictureSize As Integer = 32

            Private ReadOnly _Picture As Image = My.Resources.WaitWindow
            Private _Title As String = ""
            Private _TitleFont As Font
            Private _TitleBounds As Rectangle
            Private _Message As String = ""
            Private _MessageFont As Font
            Private _MessageBounds As Rectangle

            Public Sub New()
                FormBorderStyle = FormBorderStyle.None
                StartPosition = FormStartPosition.Manual
                ShowInTaskbar = False
                TopMost = True
                ControlBox = False
                BackColor = SystemColors.Info
                ForeColor = SystemColors.InfoText
                SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint Or ControlStyles.ResizeRedraw, True)
            End Sub

            Protected Overrides ReadOnly Property ShowWithoutActivation As Boolean
                Get
                    Return True
                End Get
            End Property

            Public Sub ShowTexts(ByVal title As String, ByVal titleFont As Font, ByVal titleBounds As Rectangle, ByVal message As String, ByVal messageFont As Font, ByVal messageBounds As Rectangle)
                _Title = title
                _TitleFont = titleFont
                _TitleBounds = titleBounds
                _Message = message
                _MessageFont = messageFont
                _MessageBounds = messageBounds
                Invalidate()
            End Sub

            Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
                MyBase.OnPaint(e)
                Dim Flags As TextFormatFlags = TextFormatFlags.WordBreak Or TextFormatFlags.NoPrefix Or TextFormatFlags.EndEllipsis
                If _Picture IsNot Nothing Then e.Graphics.DrawImage(_Picture, New Rectangle(EdgeSpace, EdgeSpace, PictureSize, PictureSize))
                If _Title.Length > 0 Then TextRenderer.DrawText(e.Graphics, _Title, _TitleFont, _TitleBounds, ForeColor, Flags)
                If _Message.Length > 0 Then TextRenderer.DrawText(e.Graphics, _Message, _MessageFont, _MessageBounds, ForeColor, Flags)
                ControlPaint.DrawBorder(e.Graphics, ClientRectangle, SystemColors.WindowFrame, ButtonBorderStyle.Solid)
            End Sub

        End Class

    End Class

End Namespace
