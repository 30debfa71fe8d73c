' Draws a strip of line numbers against the left or right edge of an attached SyntaxEditor and
' repaints as that editor changes. Setting Editor moves the Resize, TextChanged and VScroll
' handlers from the old editor to the new one. Resize repositions the strip through ApplyToEditor,
' while the other two only invalidate. Each paint fills the background and draws a dotted
' separator, then draws either numbers for the editor's visible lines or, with no editor, a
' vertical hint. The ShouldSerialize and Reset pairs tell the designer when Editor and NumbersFont
' differ from their defaults.
Imports System.Drawing.Drawing2D

Namespace UI.Windows.Forms

	<System.Drawing.ToolboxBitmap(GetType(IconFinder), "SyntaxEditorLineNumbers.bmp")> _
	<System.ComponentModel.ToolboxItem(True)> _
	Public Class SyntaxEditorLineNumbers

		Private Const SE_APPEAR As String = "StrataFrame: Appearance"

		Private _DockSide As EditorDockSide = EditorDockSide.Left
		Private _Editor As SyntaxEditor
		Private _NumbersBackground As System.Drawing.Color = Color.White
		Private _NumbersFont As System.Drawing.Font = New Font("Courier New", 9, FontStyle.Regular, GraphicsUnit.Point)
		Private _NumbersForeColor As System.Drawing.Color = System.Drawing.Color.DarkGreen
		Private _NumbersSeparatorColor As System.Drawing.Color = System.Drawing.Color.DarkGreen
		''' <summary>
		''' Gap in pixels between the separator line and the strip's edge facing the editor; numbers
		''' are laid out on the other side of the separator.
		''' </summary>
		Private _XMargin As Integer = 2

		Private Sub AddEditorHandlers()
			AddHandler _Editor.Resize, AddressOf HandleEditorResize
			AddHandler _Editor.TextChanged, AddressOf HandleEditorTextChanged
			AddHandler _Editor.VScroll, AddressOf HandleEditorVScroll
		End Sub

		''' <summary>
		''' Matches the editor's height and top and places the strip flush against it. Docked left,
		''' its right edge meets the editor's left edge (Left = editor.Left - Width); docked right,
		''' it starts at editor.Right. Width is left unchanged, and nothing happens while no editor
		''' is attached.
		''' </summary>
		Private Sub ApplyToEditor()
			If _Editor Is Nothing Then Return

			If _DockSide = EditorDockSide.Left Then
				Height = _Editor.Height
				Left = _Editor.Left - Width
				Top = _Editor.Top
			Else
				Height = _Editor.Height
				Left = _Editor.Right
				Top = _Editor.Top
			End If
		End Sub

		Private Sub HandleEditorResize(ByVal sender As Object, ByVal e As EventArgs)
			ApplyToEditor()
			Invalidate()
		End Sub
		Private Sub HandleEditorTextChanged(ByVal sender As Object, ByVal e As EventArgs)
			Invalidate()
		End Sub

		Private Sub HandleEditorVScroll(ByVal sender As Object, ByVal e As EventArgs)
			Invalidate()
		End Sub

		Private Sub RemoveEditorHandlers()
			RemoveHandler _Editor.Resize, AddressOf HandleEditorResize
			RemoveHandler _Editor.TextChanged, AddressOf HandleEditorTextChanged
			RemoveHandler _Editor.VScroll, AddressOf HandleEditorVScroll
		End Sub

		''' <summary>
		''' The fill and separator are drawn with smoothing off so the one-pixel dotted line stays
		''' sharp, and HighQuality is restored afterwards for the text.
		''' </summary>
		Private Sub RenderBackground(ByVal dc As Graphics)
			Dim background As New SolidBrush(_NumbersBackground)

			dc.SmoothingMode = SmoothingMode.None
			dc.FillRectangle(background, ClientRectangle)

			Dim separator As New Pen(_NumbersSeparatorColor, 1)
			separator.DashStyle = DashStyle.Dot

			If _DockSide = EditorDockSide.Left Then
				' Example with Width 40 and XMargin 2: the separator is drawn at x = 37, leaving
				' two pixels between it and the editor on the right.
				dc.DrawLine(separator, Width - (1 + _XMargin), 0, Width - (1 + _XMargin), Height)
			Else
				dc.DrawLine(separator, (_XMargin), 0, _XMargin, Height)
			End If

			dc.SmoothingMode = SmoothingMode.HighQuality

			background.Dispose()
			separator.Dispose()
		End Sub

		''' <summary>
		''' Walks only the visible text, from the editor's top visible char to the last visible one,
		''' split at each CR or LF character. Each piece's start index is recorded, advancing by its
		''' length plus one separator character, and GetTopPositionFromCharIndex turns each index
		''' into a y position. Example: visible text starting at index 10 as lines of 2 and 3
		''' characters gives start indexes 10 and 13.
		''' </summary>
		Private Sub RenderLineNumbers(ByVal dc As Graphics)
			Dim lastCharIndex As Integer = _Editor.GetLastVisibleCharIndex
			Dim firstCharIndex As Integer = _Editor.GetTopVisibleCharIndex
			Dim topPosition As Integer = _Editor.GetTopPositionFromCharIndex(firstCharIndex).Y
			Dim charIndexes As New List(Of Integer)
			Dim charsOffset As Integer = 0
			Dim lineTop As Integer
			Dim lineNumber As Integer = 1
			Dim locationFormat As New StringFormat
			Dim lineBounds As Rectangle
			Dim numbersBrush As New SolidBrush(_NumbersForeColor)

			' Requires at least one visible character and non-empty text; otherwise only the
			' background shows.
			If firstCharIndex <= lastCharIndex AndAlso firstCharIndex <> lastCharIndex AndAlso _Editor.Text.Length <> 0 Then
				'Get the array of visible lines...
				Dim visibleLines As String() = _Editor.Text.Substring(firstCharIndex, lastCharIndex - firstCharIndex).Split(Microsoft.VisualBasic.vbCrLf.ToCharArray)
				' The first visible line's number is the count of pieces in the text before it.
				' For example, the text "l1", LF, "l2", LF splits into three pieces, so numbering
				' starts at 3.
				lineNumber = _Editor.Text.Substring(0, firstCharIndex).Split(Microsoft.VisualBasic.vbCrLf.ToCharArray).Length

				For Each lineText As String In visibleLines
					charIndexes.Add(firstCharIndex + charsOffset)
					charsOffset += lineText.Length + 1
				Next

				If _DockSide = EditorDockSide.Left Then
					locationFormat.LineAlignment = StringAlignment.Center
					locationFormat.Alignment = StringAlignment.Far
				Else
					locationFormat.LineAlignment = StringAlignment.Center
					locationFormat.Alignment = StringAlignment.Near
				End If

				For Each lineCharIndex As Integer In charIndexes
					lineTop = _Editor.GetTopPositionFromCharIndex(lineCharIndex).Y + 1

					If _DockSide = EditorDockSide.Left Then
						' Row height comes from the control's Font while the digits use
						' NumbersFont. Docked left, the box stops before the separator and the
						' text is right-aligned; docked right, it starts just after the separator
						' and is left-aligned. In both cases the text is vertically centred in the
						' row.
						lineBounds = New Rectangle(0, lineTop, Width - _XMargin - 1, Font.Height)
					Else
						lineBounds = New Rectangle(_XMargin + 1, lineTop, Width - _XMargin - 1, Font.Height)
					End If

					dc.DrawString(lineNumber.ToString, _NumbersFont, numbersBrush, lineBounds, locationFormat)
					lineNumber += 1
				Next

			End If

			locationFormat.Dispose()
			numbersBrush.Dispose()
		End Sub

		Private Sub RenderNoEditor(ByVal dc As Graphics)
			Dim hintFormat As New StringFormat(StringFormatFlags.DirectionVertical)
			hintFormat.Alignment = StringAlignment.Center
			hintFormat.LineAlignment = StringAlignment.Center

			dc.DrawString("Attach to SyntaxEditor", Font, Brushes.DarkRed, ClientRectangle, hintFormat)

			hintFormat.Dispose()
		End Sub

		''' <summary>
		''' Left empty so the base never erases; RenderBackground fills the whole client area on
		''' every paint instead.
		''' </summary>
		Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
			' do not allow background...
		End Sub

		''' <summary>
		''' Chooses between numbers and the attach hint on each paint, so attaching or clearing
		''' Editor needs only an Invalidate.
		''' </summary>
		Protected Overrides Sub OnStrataPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
			e.Graphics.SmoothingMode = SmoothingMode.HighQuality

			RenderBackground(e.Graphics)

			If _Editor IsNot Nothing Then
				RenderLineNumbers(e.Graphics)
			Else
				RenderNoEditor(e.Graphics)
			End If
		End Sub

		<System.ComponentModel.Category("StrataFrame: User Interface Automation")> _
		<System.ComponentModel.Description("Determines to which side of the SyntaxEditor that the line numbers will dock.")> _
		<System.ComponentModel.DefaultValue(GetType(SyntaxEditorLineNumbers.EditorDockSide), "Left")> _
		Public Property DockSide() As EditorDockSide
			Get
				Return _DockSide
			End Get
			Set(ByVal value As EditorDockSide)
				_DockSide = value

				ApplyToEditor()

				Invalidate()
			End Set
		End Property

		<System.ComponentModel.Category("StrataFrame: User Interface Automation")> _
		<System.ComponentModel.Description("The Syntax Editor to which this control will be attached.")> _
		Public Property Editor() As SyntaxEditor
			Get
				Return _Editor
			End Get
			Set(ByVal value As SyntaxEditor)
				' Handlers come off the old editor before the field changes; otherwise its resize
				' and scroll events would keep repositioning and repainting this strip.
				If Not _Editor Is Nothing Then
					RemoveEditorHandlers()
				End If

				_Editor = value

				If _Editor IsNot Nothing Then
					AddEditorHandlers()
				End If
				ApplyToEditor()

				Invalidate()
			End Set
		End Property

		<System.ComponentModel.Category(SE_APPEAR)> _
		<System.ComponentModel.Description("The background color of the control that will appear behind the numbers.")> _
		<System.ComponentModel.DefaultValue(GetType(System.Drawing.Color), "White")> _
		Public Property NumbersBackground() As System.Drawing.Color
			Get
				Return _NumbersBackground
			End Get
			Set(ByVal value As System.Drawing.Color)
				_NumbersBackground = value
				Invalidate()
			End Set
		End Property

		<System.ComponentModel.Category(SE_APPEAR)> _
		<System.ComponentModel.Description("The font that will be applied to the numbers.")> _
		Public Property NumbersFont() As System.Drawing.Font
			Get
				Return _NumbersFont
			End Get
			Set(ByVal value As System.Drawing.Font)
				_NumbersFont = value
				Invalidate()
			End Set
		End Property

		<System.ComponentModel.Category(SE_APPEAR)> _
		<System.ComponentModel.Description("The color of the numbers.")> _
		<System.ComponentModel.DefaultValue(GetType(System.Drawing.Color), "DarkGreen")> _
		Public Property NumbersForeColor() As System.Drawing.Color
			Get
				Return _NumbersForeColor
			End Get
			Set(ByVal value As System.Drawing.Color)
				_NumbersForeColor = value
				Invalidate()
			End Set
		End Property

		<System.ComponentModel.Category(SE_APPEAR)> _
		<System.ComponentModel.Description("The color of the numbers separator.")> _
		<System.ComponentModel.DefaultValue(GetType(System.Drawing.Color), "DarkGreen")> _
		Public Property NumbersSeparatorColor() As System.Drawing.Color
			Get
				Return _NumbersSeparatorColor
			End Get
			Set(ByVal value As System.Drawing.Color)
				_NumbersSeparatorColor = value
				Invalidate()
			End Set
		End Property

		<System.ComponentModel.Category("StrataFrame: Framework")> _
		<System.ComponentModel.Description("The margin that will be applied on the X axis to provide a buffer between line numbers and the SyntaxEditor control.")> _
		<System.ComponentModel.DefaultValue(2)> _
		Public Property XMargin() As Integer
			Get
				Return _XMargin
			End Get
			Set(ByVal value As Integer)
				_XMargin = value
				Invalidate()
			End Set
		End Property

		' VS: serialization overrides
		Private Function ShouldSerializeEditor() As Boolean
			' The designer saves Editor only when one is attached; ResetEditor clears it through
			' the property so the handlers are removed.
			Return (_Editor IsNot Nothing)
		End Function
		Private Sub ResetEditor()
			Editor = Nothing
			Invalidate()
		End Sub

		Private Function ShouldSerializeNumbersFont() As Boolean
			' A fresh default font is built only for the comparison and disposed by Using.
			' Font.Equals compares the font settings, so a user font equal to the default is not
			' saved.
			Using defaultFont As New Font("Courier New", 9, FontStyle.Regular, GraphicsUnit.Point)
				Return Not defaultFont.Equals(_NumbersFont)
			End Using
		End Function
		Private Sub ResetNumbersFont()
			_NumbersFont = New Font("Courier New", 9, FontStyle.Regular, GraphicsUnit.Point)
			Invalidate()
		End Sub

		Enum EditorDockSide
			Left
			Right
		End Enum

	End Class

End Namespace
