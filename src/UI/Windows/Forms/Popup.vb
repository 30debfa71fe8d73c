' A drop-down that hosts any control as its only item and places itself against an owner control
' on screen. The constructor wraps the content in a ToolStripControlHost and pins the content's
' size limits, so the popup's own size governs layout. Each Show overload taking an owner first
' walks the owner's parent chain to link this popup under an enclosing Popup. The area-based
' overload then works out a position inside the owner's screen working area before calling the
' base Show.
Imports System.ComponentModel

Namespace UI.Windows.Forms

    <ToolboxItem(False)>
    Public Class Popup
        Inherits System.Windows.Forms.ToolStripDropDown

        ''' <summary>
        ''' Set on an enclosing popup by SetOwnerItem of a popup shown from inside it, linking
        ''' nested popups.
        ''' </summary>
        Private _ChildPopup As Popup
        Private _Content As Control
        Private _Host As ToolStripControlHost
        Private _OwnerPopup As Popup
        ''' <summary>
        ''' Record whether the last area-based Show pulled the popup left or flipped it above the
        ''' area to keep it on screen.
        ''' </summary>
        Private _ResizableLeft As Boolean
        Private _ResizableTop As Boolean

        Public Sub New(ByVal content As Control)
            _Content = content

            AutoSize = False
            Me.DoubleBuffered = True
            ResizeRedraw = True
            _Host = New ToolStripControlHost(_Content)
            Padding = Padding.Empty
            Margin = Padding.Empty
            _Host.Padding = Padding.Empty
            _Host.Margin = Padding.Empty
            ' Order matters: the popup takes the content's original limits before those limits are
            ' pinned to the content's current size. Example: content of 200x100 with no minimum
            ' gives the popup a minimum of 0x0 and the content a minimum of 200x100.
            Me.MinimumSize = content.MinimumSize
            content.MinimumSize = content.Size
            Me.MaximumSize = content.MaximumSize
            content.MaximumSize = content.Size
            Me.Size = content.Size
            content.Location = Point.Empty
            Items.Add(_Host)

        End Sub
        ''' <summary>
        ''' Walks up the parent chain until it finds a control whose exact type is Popup; a subclass
        ''' of Popup does not match, and the walk goes on. The match records this popup as its
        ''' ChildPopup, and its host item becomes this popup's OwnerItem. Without a match, both stay
        ''' unchanged.
        ''' </summary>
        Private Sub SetOwnerItem(ByVal owner As Control)

            If Not owner Is Nothing Then
                If owner.[GetType]() Is GetType(Popup) Then
                    Dim popup As Popup = DirectCast(owner, Popup)
                    _OwnerPopup = popup
                    _OwnerPopup.ChildPopup = Me
                    OwnerItem = popup.Items(0)
                Else
                    If Not owner.Parent Is Nothing Then
                        SetOwnerItem(owner.Parent)
                    End If
                End If
            End If

        End Sub
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property ChildPopup() As Popup
            Get
                Return _ChildPopup
            End Get
            Set(ByVal value As Popup)
                _ChildPopup = value
            End Set
        End Property

        Public Overloads Sub Show(ByVal location As Point)
            MyBase.Show(location)
        End Sub
        Public Overloads Sub Show(ByVal owner As Control, ByVal location As Point)
            If owner Is Nothing Then
                Throw New ArgumentNullException("owner")
            End If
            SetOwnerItem(owner)

            MyBase.Show(owner, location)
        End Sub
        Public Overloads Sub Show(ByVal location As Point, ByVal direction As ToolStripDropDownDirection)
            MyBase.Show(location, direction)
        End Sub
        Public Overloads Sub Show(ByVal owner As Control)
            If owner Is Nothing Then
                Throw New ArgumentNullException("owner")
            End If
            SetOwnerItem(owner)

            Show(owner, owner.ClientRectangle, ToolStripDropDownDirection.BelowRight)
        End Sub

        Public Overloads Sub Show(ByVal owner As Control, ByVal direction As ToolStripDropDownDirection)
            If owner Is Nothing Then
                Throw New ArgumentNullException("owner")
            End If
            SetOwnerItem(owner)

            Show(owner, owner.ClientRectangle, direction)
        End Sub
        Public Overloads Sub Show(ByVal owner As Control, ByVal area As Rectangle, ByVal direction As ToolStripDropDownDirection)
            If owner Is Nothing Then
                Throw New ArgumentNullException("owner")
            End If
            SetOwnerItem(owner)

            _ResizableTop = False
            _ResizableLeft = False
            ' Starts just below the area, in screen coordinates. Past the right edge the popup is
            ' pulled left to end at that edge; past the bottom it flips above the area. Example:
            ' area bottom at screen y 720, area height 20, popup height 150, working area ending
            ' at 800: 870 exceeds 800, so y becomes 720 - 170 = 550 and the popup ends at the
            ' area's top.
            Dim location As Point = owner.PointToScreen(New Point(area.Left, area.Top + area.Height))
            Dim screenArea As Rectangle = Screen.FromControl(owner).WorkingArea
            If location.X + [Size].Width > screenArea.Left + screenArea.Width Then
                _ResizableLeft = True
                location.X = screenArea.Left + screenArea.Width - [Size].Width
            End If
            If direction = ToolStripDropDownDirection.Right Then
                location.X = location.X + owner.Width
            End If
            If location.Y + [Size].Height > screenArea.Top + screenArea.Height Then
                _ResizableTop = True
                location.Y = location.Y - ([Size].Height + area.Height)
            End If
            ' Sideways directions raise the popup by the owner's height, so it starts level with
            ' the owner instead of below it.
            If direction = ToolStripDropDownDirection.Right OrElse
               direction = ToolStripDropDownDirection.Left Then
                location.Y = location.Y - owner.Height
            End If
            ' The base Show with an owner takes a point relative to that owner, so the screen
            ' point is converted back first.
            location = owner.PointToClient(location)
            MyBase.Show(owner, location, direction)
        End Sub

    End Class
End Namespace
