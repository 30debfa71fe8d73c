Option Strict On
Option Explicit On 

Imports System
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Imports System.Drawing

Namespace UI.Windows.Forms
    ''' <summary>
    ''' Base for flicker-free controls: each paint is drawn into an off-screen buffer sized to the
    ''' control, then copied to the screen in one step.
    ''' </summary>
    Public MustInherit Class StrataControlBase
        Inherits UserControl

#Region " Instance Fields "

        Dim _bufferManager As BufferedGraphicsContext
        Dim _buffer As BufferedGraphics

#End Region

#Region " Instance Methods "

        ''' <summary>
        ''' Only the buffer is disposed; the context from BufferedGraphicsManager.Current is shared
        ''' application-wide and not owned here.
        ''' </summary>
        Private Sub CleanUpBufferManager()
            If (Not _buffer Is Nothing) Then
                _buffer.Dispose()
            End If
        End Sub

        Private Sub CreateBufferedRenderingManager()
            'Make sure the container in visible first
            If (Me.Width <= 0) Then Return
            If (Me.Height <= 0) Then Return

            '1) Extract the current application context.
            _bufferManager = BufferedGraphicsManager.Current

            'Set the maximum size for the primary graphics buffer of 
            'the buffered graphics context. Any allocation requests 
            'for a buffer larger than this will create a 
            'temporary buffered graphics context to host the graphics
            'buffer.
            _bufferManager.MaximumBuffer = New Size(Me.Width + 1, Me.Height + 1)

            '3) Allocates a graphics buffer the size of this form
            '   and stores it in a BufferedGraphics instance
            CleanUpBufferManager()
            ' The buffer is allocated at the current client size, so it must be rebuilt whenever
            ' the size changes.
            Using targetGraphics As Graphics = Me.CreateGraphics()
                _buffer = _bufferManager.Allocate(targetGraphics, Me.ClientRectangle)
            End Using
        End Sub

#End Region

#Region " Overriden Methods "

        Protected Overrides Sub OnCreateControl()
            MyBase.OnCreateControl()
            CreateBufferedRenderingManager()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            'We want to avoid flickering by always painting on the back buffer
            '   We will then render the buffer onto the graphics object 

            'We have to modify the PaintEvent's graphics instance:
            Dim paintArgs As New PaintEventArgs(_buffer.Graphics, e.ClipRectangle)

            OnStrataPaint(paintArgs)

            'Render the buffered graphics object onto the current Graphics
            _buffer.Render(e.Graphics)
        End Sub

        Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)
            ' Rebuilt before the base raises SizeChanged, so handlers already see a buffer of the
            ' new size.
            CreateBufferedRenderingManager()
            MyBase.OnSizeChanged(e)
        End Sub

#End Region

#Region " Overridable Methods "

        ''' <summary>
        ''' Draw only through e.Graphics, which targets the back buffer.
        ''' </summary>
        Protected MustOverride Sub OnStrataPaint(ByVal e As PaintEventArgs)

#End Region

    End Class
End Namespace
