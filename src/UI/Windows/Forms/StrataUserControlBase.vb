' Double-buffers painting for derived controls. OnPaint hands a buffer-backed PaintEventArgs to
' the overridable OnStrataPaint hook and then copies the finished image to the screen in one step.
' The buffer is allocated from the shared BufferedGraphicsManager context when the control is
' created and again on every size change after the handle exists. PauseBuffering and
' ResumeBuffering set a flag that makes OnStrataPaint draw straight onto the screen Graphics
' instead.
#Region " Imports "

Imports System.ComponentModel
Imports VelmeNex.StrataFrame.Base

#End Region

#Region " StrataUserControlBase "

Namespace UI.Windows.Forms

    <ToolboxItem(False)> _
    Public Class StrataUserControlBase
        Inherits System.Windows.Forms.UserControl

#Region " Fields "

        Private _bufferManager As BufferedGraphicsContext
        Private _buffer As BufferedGraphics
        Private _IgnoreBuffer As Boolean = False

#End Region

#Region " Methods "

        Private Sub CleanUpBufferManager()

            If Not _buffer Is Nothing Then
                _buffer.Dispose()
            End If

        End Sub

        Private Sub CreateBufferedRenderingManager()

            ' A zero-width or zero-height control gets no new allocation, and any earlier buffer
            ' is kept as it is.
            If Me.Width > 0 AndAlso Me.Height > 0 Then
                'Get the buffered graphics manager
                _bufferManager = BufferedGraphicsManager.Current

                'Resize the buffer
                _bufferManager.MaximumBuffer = New Size(Me.Width + 1, Me.Height + 1)

                'Now that we have a resized buffer, allocate
                CleanUpBufferManager()
                ' The window Graphics only serves to create a compatible buffer and is disposed
                ' right after allocation.
                Using g As Graphics = Me.CreateGraphics()
                    _buffer = _bufferManager.Allocate(g, Me.ClientRectangle)
                End Using
            End If

        End Sub

#End Region

#Region " Overrides "

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)

            If disposing Then

                CleanUpBufferManager()

            End If

            MyBase.Dispose(disposing)

        End Sub

        Protected Overrides Sub OnCreateControl()

            MyBase.OnCreateControl()

            CreateBufferedRenderingManager()

        End Sub

        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

            'Quit if handle has been released
            If Not Me.IsHandleCreated Then
                Exit Sub
            End If

            'Optionally handle design time differently
            If Me.DesignMode AndAlso Not AllowRenderAtDesignTime Then
                e.Graphics.Clear(SystemColors.Control)
                Exit Sub
            End If

            ' While paused, the subclass draws directly on screen and the buffer is left
            ' untouched.
            If _IgnoreBuffer Then
                OnStrataPaint(e)
                Exit Sub
            End If

            If _buffer Is Nothing Then
                CreateBufferedRenderingManager()
            End If

            ' The buffer can still be Nothing here for a zero-sized control, in which case nothing
            ' is painted.
            If Not _buffer Is Nothing Then

                'Compose new event args with the buffer's graphics
                Dim paintArgs As PaintEventArgs = _
                     New PaintEventArgs(_buffer.Graphics, e.ClipRectangle)

                'Tell base class to paint to the buffer
                OnStrataPaint(paintArgs)

                'Copy the cached image to the form
                _buffer.Render(e.Graphics)

            End If

        End Sub

        Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)

            ' Before the handle exists, OnCreateControl makes the first allocation instead.
            If Me.IsHandleCreated Then

                CreateBufferedRenderingManager()

            End If

            MyBase.OnSizeChanged(e)

        End Sub

#End Region

#Region " Properties "

        Protected Overridable ReadOnly Property AllowRenderAtDesignTime() As Boolean
            Get
                Return True
            End Get
        End Property

#End Region

#Region " Methods "

        ''' <summary>
        ''' Subclasses override this to draw; the base class paints nothing.
        ''' </summary>
        Protected Overridable Sub OnStrataPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

        End Sub

        Protected Sub PauseBuffering()
            _IgnoreBuffer = True
        End Sub

        Protected Sub ResumeBuffering()
            _IgnoreBuffer = False
        End Sub

#End Region

    End Class

End Namespace

#End Region
