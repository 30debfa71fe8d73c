Imports System.Runtime.InteropServices
Imports System.ComponentModel.Design
Imports System.Runtime.CompilerServices
Imports System.Text.RegularExpressions
Imports System.ComponentModel
Imports VelmeNex.StrataFrame.Business
Imports VelmeNex.StrataFrame.Tools

Namespace UI.Windows.Forms
    <ToolboxBitmap(GetType(IconFinder), "colored_textbox.bmp")>
    Public Class SyntaxEditor
        Inherits System.Windows.Forms.RichTextBox
        Implements IRichTextFormatting, IBusinessBindable, IInitializeBusinessObject

        <DllImport("user32.dll")>
        Public Shared Function GetScrollPos(ByVal hwnd As IntPtr, ByVal nBar As Integer) As Integer
        End Function

        <DllImport("user32.dll")>
        Public Shared Function PostMessageA(ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Boolean
        End Function

        <DllImport("user32.dll")>
        Public Shared Function SetScrollPos(ByVal hwnd As IntPtr, ByVal nBar As Integer, ByVal nPos As Integer, ByVal bRedraw As Integer) As Integer
        End Function

        Private Const SBS_HORZ As Integer = 0
        Private Const SBS_VERT As Integer = 1
        Private Const SB_THUMBPOSITION As Integer = 4

        ' Syntax Editor specific variables
        Private _AllowPaint As Boolean = True
        Private _AllowTab As Boolean = True
        Private _BoldKey As Keys = Keys.Control Or Keys.B
        Private _CharsPerTab As Integer = 4
        Private _FormattingToolStrip As RichTextToolStrip = Nothing
        Private _InUndo As Boolean = False
        Private _ItalicKey As Keys = Keys.Control Or Keys.I
        Private _Keywords As New ColorizedKeyWordCollection
        Private _killScroll As Boolean = False
        Private _PadFromPreviousLine As Boolean = True
        Private _Parsing As Boolean = False
        Private _PreventStandardRTFTextFormatting As Boolean = True
        Private _SyntaxLanguage As SyntaxEditorLanguage = Nothing
        Private _TextToParse As String = ""
        Private _UnderlineKey As Keys = Keys.Control Or Keys.U
        Private _UndoBuffer As New List(Of UndoAction)()

        ' Implementation of IBusinessBindable
        Private _BindingField As String = ""
        Private _BindingFormat As String = ""
        Private _BindingProperty As String = "Text"
        Private _BusinessObject As BusinessLayer = Nothing
        Private _IgnoreManageUIReadOnlyState As Boolean = False
        Private _BusinessObjectEvaluated As Boolean = False
        Private _BindingUpdateMode As DataSourceUpdateMode = DataSourceUpdateMode.OnPropertyChanged
        Private _ControlSourceUpdateMode As ControlUpdateMode = ControlUpdateMode.Never

        Public Sub New()
            ' The fixed-pitch font keeps tab stops measured from "W" in step with the character
            ' columns.
            MyBase.AcceptsTab = True
            MyBase.WordWrap = False
            MyBase.Font = New Font("Courier New", 10.0F, FontStyle.Regular, GraphicsUnit.Point)
            MyBase.BorderStyle = BorderStyle.None
        End Sub

        ''' <summary>
        ''' Colorizes the entirety of Text in the control based on the specified criteria.  
        ''' Either the All value is passed in or a specific range.
        ''' </summary>
        Public Sub ColorizeText(ByVal syntaxArea As HighlightArea)
            ' stop any appearance of color highlighting (so dont get the ugly flicker
            _allowPaint = False
            ' _Parsing keeps the formatting changes made below from re-entering OnTextChanged and
            ' colorizing again. _AllowPaint makes WndProc drop WM_PAINT until the Invalidate at
            ' the end.
            _Parsing = True
            Dim selStart As Integer = Me.SelectionStart
            Dim selLength As Integer = Me.SelectionLength

            ' Add any color changes that are desired
            ParseText(syntaxArea)

            ' Restore the initial selection positions.
            Me.SelectionStart = selStart
            ' With the default PreventStandardRTFTextFormatting, the caret collapses to the old
            ' start and the user's selection length is dropped. Setting the colour on an empty
            ' selection makes the next typed characters start black instead of inheriting a
            ' keyword colour.
            Me.SelectionLength = 0
            ' this seems to be necessary for a syntax case I encountered with newly added text
            Me.SelectionColor = Color.Black

            ' In mixed rich-text mode, the full selection is restored so toolstrip formatting
            ' still applies to what the user had selected.
            If Not _PreventStandardRTFTextFormatting Then
                Me.SelectionStart = selStart
                Me.SelectionLength = selLength
            End If

            ' This also ends any pause made with PauseSyntaxColorization.
            _Parsing = False
            _AllowPaint = True
            Me.Invalidate()
        End Sub

        ''' <summary>
        ''' Creates a collection of formatting changes to be made to the text
        ''' </summary>
        Private Function CreateChanges(ByVal syntaxArea As HighlightArea) As FormattingChange()
            Dim list As New List(Of FormattingChange)
            Dim wordList As ColorizedKeyWords
            Dim m As Match
            Dim mColl As MatchCollection
            Dim c As Capture
            Dim fc As FormattingChange
            Dim textOffset As Integer = 0

            ' This must run before matching, because it fills _TextToParse and selects the area
            ' that ParseText resets.
            textOffset = SelectTextToHighlight(syntaxArea)

            ' specify the keywords first
            For Each wordList In _Keywords
                ' Matches are made against _TextToParse, the highlighted area only, not the whole
                ' Text.
                mColl = wordList.Regex.Matches(_TextToParse)
                For Each m In mColl
                    For Each c In m.Captures
                        fc = New FormattingChange
                        fc.ForeColor = wordList.ForeColor
                        fc.BackColor = wordList.BackColor
                        fc.Font = wordList.Font
                        fc.ChangeForeColor = wordList.ChangeForeColor
                        fc.ChangeBackColor = wordList.ChangeBackColor
                        fc.ChangeFont = wordList.ChangeFont
                        ' Capture indexes are relative to _TextToParse, so the area's start offset
                        ' maps them back to control positions. For example, a line starting at 120
                        ' with a keyword at 5 gives StartIndex 125.
                        fc.StartIndex = c.Index + textOffset
                        fc.Length = c.Length
                        list.Add(fc)
                    Next
                Next
            Next

            Return list.ToArray
        End Function

        Private Function GetLineText() As String
            Dim first As Integer = 0
            Dim last As Integer = 0
            Dim currentLine As Integer = 0

            ' get the current line and make sure that there are no padded tabs or spaces
            first = Me.GetFirstCharIndexOfCurrentLine()
            currentLine = Me.GetLineFromCharIndex(first)

            ' get the last char of the line based on the next line
            If currentLine + 1 <= Me.Lines.Length - 1 Then
                ' The range runs up to the next line's first character, so it includes this line's
                ' trailing line break.
                last = Me.GetFirstCharIndexFromLine(currentLine + 1)
            Else
                last = Me.TextLength
            End If

            ' If the computed end passes the text length, the range collapses to empty.
            If last > Me.TextLength Then last = first

            ' get the current line text so we can count the front tabs
            Return Me.Text.Substring(first, last - first)
        End Function

        '''<summary>
        '''Determines if the last entry is the undo buffer is the same as the current text.
        '''</summary>
        Private Function IsLastUndoItemSame() As Boolean
            ' An empty buffer returns False, so the first SaveUndo always records a snapshot.
            If _UndoBuffer.Count <= 0 Then Return False

            Dim currentTB As New UndoAction(Me.Rtf, Me.SelectionStart, Me.SelectionLength)
            Dim lastItem As UndoAction = _UndoBuffer(_UndoBuffer.Count - 1)

            ' Only the RTF is compared, so a key that leaves the content unchanged but moves the
            ' caret adds no entry.
            Return currentTB.Text.Equals(lastItem.Text)
        End Function

        Private Sub LoadSyntaxFile()
            _Keywords = New ColorizedKeyWordCollection
        End Sub

        ''' <summary>
        ''' Only a line feed is inserted, which matches the Text setter that strips carriage
        ''' returns.
        ''' </summary>
        Private Sub PadNextLine()
            ' pad the next line with the current number of tabs
            Dim sPad As String = ControlChars.Lf

            ' make sure that there are actually characters for the line
            If GetLineText.Length > 0 Then
                ' get the current line and loop through it until a space or tab can no longer be found.
                ' Thus if the first character is not a space or tab, padding will not happen.
                Dim sLine As String = GetLineText()
                Dim i As Integer = 0
                For i = 0 To sLine.Length - 1
                    Dim c As Char = sLine.Chars(i)
                    ' Leading tabs and spaces are copied exactly as they are, mixed and in order.
                    ' For example, a line starting with a tab and two spaces gives a line feed
                    ' followed by a tab and two spaces. Copying stops at the first other
                    ' character, including the line break.
                    If c.Equals(ControlChars.Tab) OrElse c.Equals(" "c) Then
                        sPad &= c
                    Else
                        Exit For
                    End If
                Next
            End If

            ' add the padding to the current line
            Me.SelectedText = sPad
        End Sub

        '''<summary>
        '''Parses the text based on what is currently in the _Keywords collection and adds the appropriate formatting.
        '''</summary>
        Private Sub ParseText(ByVal syntaxArea As HighlightArea)
            ' generate a list of all changes that should be made to the RTB based on the keyword collection
            Dim fcList As FormattingChange() = CreateChanges(syntaxArea)

            ' if the bolean is set, then reformat the text based upon the default formatting
            If _PreventStandardRTFTextFormatting Then
                ' This resets the area chosen by SelectTextToHighlight to the control defaults
                ' first, so text that no longer matches a keyword loses its old colour. Keyword
                ' formatting is then applied on top.
                Me.SelectionColor = Me.ForeColor
                Me.SelectionBackColor = Me.BackColor
                Me.SelectionFont = Me.Font
            End If

            ' apply the changes one at a time to the RTB
            Dim change As FormattingChange
            ' Changes are applied in list order, so where matches from two keyword lists overlap,
            ' the list that comes later in Keywords wins.
            For Each change In fcList
                ' select all of the text that needs to be changed...this can be a keyword or section
                Me.Select(change.StartIndex, change.Length)

                ' apply the appropriate attributes based on the change
                If change.ChangeForeColor Then Me.SelectionColor = change.ForeColor
                If change.ChangeBackColor Then Me.SelectionBackColor = change.BackColor
                If change.ChangeFont Then Me.SelectionFont = change.Font
            Next
        End Sub

        ''' <summary>
        ''' selLength holds SelectionStart, which is the insertion point of the pasted text.
        ''' </summary>
        Private Sub ProcessPaste()
            '' make sure we have text on the clipboard
            Dim selStart As Integer = Me.SelectionStart

            ' now format the text based on the current clipboard text
            If (Clipboard.ContainsText) Then
                ' if text includes RTF then paste that instead to retain RTF data
                Dim sPastingText As String
                ' RTF is loaded into a temporary RichTextBox only to read back its plain text, so
                ' formatting from the clipboard is discarded.
                If Clipboard.ContainsText(TextDataFormat.Rtf) Then
                    Using rtb As New RichTextbox
                        ' add the information
                        rtb.Rtf = Clipboard.GetText(TextDataFormat.Rtf)
                        ' get back the text
                        sPastingText = rtb.Text
                    End Using
                Else
                    ' no RTF, just paste the text from the clipboard
                    sPastingText = Clipboard.GetText
                End If

                ' save the current undo state
                Me.SaveUndo()
                ' add the text to the selected portion of the table
                Me.SelectedText = sPastingText
                ' Setting SelectedText already recoloured the caret's line through OnTextChanged.
                ' The whole pasted range is recoloured next.
                LockScreen.Lock(Me.Handle)
                ' reset the selection data
                Me.SelectionStart = selStart
                ' The selection is set to exactly the pasted range for HighlightArea.SelectedText.
                ' For example, 12 characters inserted at 40 select 40 to 52, and the caret ends at
                ' 52.
                Me.SelectionLength = sPastingText.Length

                ' colorize the text
                Me.ColorizeText(HighlightArea.SelectedText)

                ' set the cursor to the end of the selected line
                Me.SelectionStart = selStart + sPastingText.Length
                Me.SelectionLength = 0

                LockScreen.Unlock()
            End If
        End Sub

        Private Sub SaveUndo()
            ' do not save undo if in middle of process
            If Not IsLastUndoItemSame() Then
                ' This runs from ProcessCmdKey before the base control handles the key, so each
                ' snapshot is the state before that keystroke.
                _UndoBuffer.Add(New UndoAction(Me.Rtf, Me.SelectionStart, Me.SelectionLength))
            End If
        End Sub

        Private Sub SetFormattingToolstripActiveControl()
            If _FormattingToolStrip IsNot Nothing Then
                ' The toolstrip targets this control only while it is editable and focused.
                ' Otherwise the toolstrip's target is cleared.
                If Not Me.ReadOnly AndAlso Me.Focused Then
                    ' this control is active
                    _FormattingToolStrip.ActiveRichTextControl = Me
                    _FormattingToolStrip.LosingFocus = False
                Else
                    _FormattingToolStrip.ActiveRichTextControl = Nothing
                End If
            End If
        End Sub

        ''' <summary>
        ''' Selects the text to be highlighted based on the specified HighlightArea
        ''' </summary>
        Private Function SelectTextToHighlight(ByVal syntaxArea As HighlightArea) As Integer
            Dim first As Integer
            Dim last As Integer
            Dim first_line As Integer
            Select Case syntaxArea
                Case HighlightArea.All
                    first = 0
                    last = Me.Text.Length
                    _TextToParse = Me.Text
                    ' Each case leaves its area selected because ParseText applies the default
                    ' formatting to the current selection.
                    Me.SelectAll()
                Case HighlightArea.VisibleText
                    ' get the first character index on the top-left
                    first = Me.GetCharIndexFromPosition(New Point(0, 0))
                    ' The bottom-right point yields the last visible character, or the nearest one
                    ' when the text ends above the bottom edge.
                    last = Me.GetCharIndexFromPosition(New Point(Me.Width, Me.Height))
                    _TextToParse = Me.Text.Substring(first, last - first)
                    Me.Select(first, last - first)
                Case HighlightArea.CurrentLine
                    ' get the current line
                    first = Me.GetFirstCharIndexOfCurrentLine
                    first_line = Me.GetLineFromCharIndex(first)

                    ' get the last char of the line based on the next line
                    If first_line + 1 <= Me.Lines.Length - 1 Then
                        last = Me.GetFirstCharIndexFromLine(first_line + 1)
                    Else
                        last = Me.TextLength
                    End If

                    ' If the computed end passes the text length, the range collapses to empty
                    ' rather than making Substring fail.
                    If last > Me.TextLength Then last = first

                    _TextToParse = Me.Text.Substring(first, last - first)
                    Me.Select(first, last - first)
                Case HighlightArea.SelectedText
                    ' Nothing is re-selected here, so the caller must already have selected the
                    ' exact range. ProcessPaste does this.
                    first = Me.SelectionStart
                    _TextToParse = Me.SelectedText
            End Select

            Return first
        End Function

        ''' <summary>
        ''' Sets the tab stops evenly across the control based on the number of characters per tab.
        ''' </summary>
        Private Sub SetSelectionTabs(ByVal charsPerTab As Integer)
            ' set the tab positions to the requested number of characters
            Dim spaceWidth As SizeF
            Using g As Graphics = Me.CreateGraphics
                spaceWidth = g.MeasureString("W", Me.Font)
            End Using
            ' The tab width is half the width of "W" times (charsPerTab + 1), rounded up. For
            ' example, "W" measuring 10 px with 4 chars per tab gives Ceiling(5 * 5) = 25 px.
            Dim charWidth As Integer = CInt(Math.Ceiling(spaceWidth.Width / 2 * (charsPerTab + 1)))
            Dim tabList As New List(Of Integer)
            Dim tabStart As Integer = 0

            ' save the current selection
            Dim selStart As Integer = Me.SelectionStart
            Dim selLength As Integer = Me.SelectionLength

            ' define 25 tabs for now
            For i As Integer = 0 To 25
                ' The loop runs 26 times, giving stops at 1, 2, up to 26 times charWidth. Tabs
                ' past the last stop fall back to the control's default spacing.
                tabStart = tabStart + charWidth
                tabList.Add(tabStart)
            Next

            ' reset the tabs across the whole text
            LockScreen.Lock(Me.Handle)
            ' SelectAll makes the tab stops apply to all existing text. The selection is restored
            ' afterwards, inside the screen lock to hide the flicker.
            Me.SelectAll()
            Me.SelectionTabs = tabList.ToArray()
            Me.SelectionStart = selStart
            Me.SelectionLength = selLength
            LockScreen.Unlock()
        End Sub

        '''<summary>
        '''When the enabled state changes update the FormattingToolStrip.
        '''</summary>
        Protected Overrides Sub OnEnabledChanged(ByVal e As EventArgs)
            MyBase.OnEnabledChanged(e)
            ' The toolstrip is only updated in mixed rich-text mode, that is, when
            ' PreventStandardRTFTextFormatting is False.
            If Not _PreventStandardRTFTextFormatting Then
                SetFormattingToolStripActiveControl()
            End If
        End Sub

        '''<summary>
        '''When the control becomes active update the FormattingToolStrip.
        '''</summary>
        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            MyBase.OnGotFocus(e)
            If Not _PreventStandardRTFTextFormatting Then
                SetFormattingToolStripActiveControl()
            End If
        End Sub

        Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
            MyBase.OnLostFocus(e)
            If Not _PreventStandardRTFTextFormatting Then
                If _FormattingToolStrip IsNot Nothing Then
                    _FormattingToolStrip.LosingFocus = True
                End If
            End If
        End Sub

        '''<summary>
        '''When the ReadOnly attribute is set update the FormattingToolStrip.
        '''</summary>
        Protected Overrides Sub OnReadOnlyChanged(ByVal e As EventArgs)
            MyBase.OnReadOnlyChanged(e)
            If Not _PreventStandardRTFTextFormatting Then
                SetFormattingToolstripActiveControl()
            End If
        End Sub

        Protected Overrides Function ProcessCmdKey(ByRef m As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
            ' define a variable determining if the keypress is applicable to undo memory.  
            ' for now, assume that all keys affect the undo memory.
            Dim bUndoAble As Boolean = True

            ' Fixed shortcuts are tested before the configurable ones. If a custom BoldKey,
            ' ItalicKey or UnderlineKey equals Ctrl+Z or Ctrl+V, the undo or paste case wins.
            Select Case keyData
                Case Keys.Control Or Keys.Z
                    ' if the current keystroke was ctrl-Z then process the UNDO operation
                    Undo()

                    ' let the system know that the operation is completed and nothing else should process
                    m.Result = System.IntPtr.Zero
                    Return True
                ' Paste is fully handled here so the base control never inserts formatted
                ' clipboard content. The key is consumed even when the clipboard holds no text.
                Case Keys.Control Or Keys.V
                    ProcessPaste()

                    ' let the system know that the operation is completed and nothing else should process
                    m.Result = System.IntPtr.Zero
                    Return True
                ' When the condition fails, the key falls through to the undo logging and the base
                ' handling below. Pausing keeps the formatting change from being recoloured away.
                Case _BoldKey
                    If Not _PreventStandardRTFTextFormatting AndAlso _FormattingToolStrip IsNot Nothing Then
                        PauseSyntaxColorization()
                        _FormattingToolStrip.Bold()
                        ' let the system know that the operation is completed and nothing else should process
                        m.Result = System.IntPtr.Zero
                        ResumeSyntaxColorization()
                        Return True
                    End If
                Case _ItalicKey
                    If Not _PreventStandardRTFTextFormatting AndAlso _FormattingToolStrip IsNot Nothing Then
                        PauseSyntaxColorization()
                        _FormattingToolStrip.Italic()
                        ' let the system know that the operation is completed and nothing else should process
                        m.Result = System.IntPtr.Zero
                        ResumeSyntaxColorization()
                        Return True
                    End If
                Case _UnderlineKey
                    If Not _PreventStandardRTFTextFormatting AndAlso _FormattingToolStrip IsNot Nothing Then
                        PauseSyntaxColorization()
                        _FormattingToolStrip.Underline()
                        ' let the system know that the operation is completed and nothing else should process
                        m.Result = System.IntPtr.Zero
                        ResumeSyntaxColorization()
                        Return True
                    End If
                Case Keys.Enter
                    If _PadFromPreviousLine Then
                        ' Enter is replaced by a line feed plus copied indentation. Returning here
                        ' also skips the undo snapshot below.
                        PadNextLine()
                        m.Result = System.IntPtr.Zero
                        Return True
                    End If

                Case Keys.Up, Keys.Right, Keys.Down, Keys.Left
                    ' Arrow keys do not change the content, so they are not recorded.
                    bUndoAble = False
            End Select

            ' log UNDO data
            If bUndoAble AndAlso Not _InUndo Then
                ' _InUndo keeps the restore done by Undo from being recorded as a new entry.
                SaveUndo()
            End If

            Return MyBase.ProcessCmdKey(m, keyData)
        End Function

        Protected Overrides Sub OnCreateControl()
            MyBase.OnCreateControl()
            ' Tab stops are first applied when the control is created. After that, the CharsPerTab
            ' setter reapplies them.
            SetSelectionTabs(_CharsPerTab)
            ' Under Mono the rich text box drops formatting made before its window existed, so text
            ' set earlier (as designer code does) is coloured again here.
            ColorizeText(HighlightArea.All)
        End Sub

        Protected Overrides Sub OnTextChanged(ByVal e As System.EventArgs)
            ' don't invoke the text changed event if parsing is in progress
            If Not _Parsing Then
                ' Initiate the parsing process and finally re-enable the event.  
                ' Disabling the event stops a never-ending loop.
                MyBase.OnTextChanged(e)

                ' when not undoing, colorize the current line if it does not contain a block comment
                If Not _InUndo Then
                    ' Only the caret's line is recoloured on each edit. Changes spanning several
                    ' lines rely on paste or an explicit ColorizeText call. During undo, the
                    ' restored RTF keeps its saved formatting.
                    ColorizeText(HighlightArea.CurrentLine)
                End If
            End If
        End Sub

        '''<summary>
        '''WndProc intercepts messages to the SyntaxEditor.
        '''So that we can see what message the SyntaxEditor wants to process or not.
        '''We can use the m.msg field to see what message the system is asking an object to process.
        ''' </summary>
        Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
            ' SEND every thing to the base class to process as for now
            ' all this code does is to stop the SyntaxEditor from processing WM_PAINT when we do not want it to

            Dim bCallBase As Boolean = True
            Select Case m.Msg
                Case 15 ' WM_PAINT
                    ' WM_PAINT is swallowed while _AllowPaint is False. The AllowPaint setter or
                    ' ColorizeText invalidates the control afterwards so the skipped paint is
                    ' redone.
                    If Not _AllowPaint Then
                        m.Result = IntPtr.Zero
                        bCallBase = False
                    End If
            End Select

            If bCallBase = True Then
                MyBase.WndProc(m)
            End If
        End Sub

        ''' <summary>
        ''' Determines the bottom-most character index on the editor
        ''' </summary>
        Public Function GetLastVisibleCharIndex() As Integer
            ' get the character index on the bottom-right
            Return Me.GetCharIndexFromPosition(New Point(Me.Width, Me.Height))
        End Function

        ''' <summary>
        ''' Determines the top-most character index on the editor
        ''' </summary>
        Public Function GetTopVisibleCharIndex() As Integer
            ' get the first character index on the top-left
            Return Me.GetCharIndexFromPosition(New Point(0, 0))
        End Function

        ''' <summary>
        ''' Returns the top-most point of a specified character index.
        ''' </summary>
        Public Function GetTopPositionFromCharIndex(ByVal index As Integer) As Point
            ' get the position of the specified character index
            Return Me.GetPositionFromCharIndex(index)
        End Function

        ''' <summary>
        ''' Loads an exported from a file at a specific location that is being used to parse the syntax highlighting.
        ''' </summary>
        Public Sub LoadSyntaxFromExportFile(ByVal filePath As String)
            Dim fs As New System.IO.FileStream(filePath, System.IO.FileMode.Open, System.IO.FileAccess.Read)
            LoadSyntaxFromExportFile(fs)
            fs.Close()
        End Sub

        ''' <summary>
        ''' Loads an exported filestream that is being used to parse the syntax highlighting.
        ''' </summary>
        Public Sub LoadSyntaxFromExportFile(ByVal fileStream As System.IO.Stream)
            ' create a new keyword instance and use this temp to load its contents 
            _Keywords = New ColorizedKeyWordCollection
        End Sub

        ''' <summary>
        ''' Pauses automatic syntax colorization on the control
        ''' </summary>
        Public Sub PauseSyntaxColorization()
            ' While _Parsing is True, OnTextChanged skips both the recolouring and the TextChanged
            ' event itself, so subscribers are not notified of edits made during the pause. Any
            ' call to ColorizeText sets _Parsing back to False when it finishes, which ends the
            ' pause early.
            _Parsing = True
        End Sub

        ''' <summary>
        ''' Resumes automatic syntax colorization on the control
        ''' </summary>
        Public Sub ResumeSyntaxColorization()
            _Parsing = False
        End Sub

        ''' <summary>
        ''' Resumes automatic syntax colorization on the control and updates the specified highlight area
        ''' </summary>
        Public Sub ResumeSyntaxColorization(ByVal refreshArea As HighlightArea)
            _Parsing = False
            ColorizeText(refreshArea)
        End Sub

        '''<summary>
        '''Sets the scroll position of the editor in regards to the vertical or horizontal scroll bars
        '''</summary>
        '''<remarks>
        '''You need both functions for SetScrollPos to work as you expect it.
        '''</remarks>
        Public Sub SetScrollPosition(ByVal newPosition As Integer, ByVal barDirection As ScrollBars)
            ' Any value other than ScrollBars.Horizontal, including Both and None, is treated as
            ' the vertical bar.
            Dim nBar As Integer
            Dim nMsg As Integer
            If barDirection = ScrollBars.Horizontal Then
                nBar = SBS_HORZ
                nMsg = &H114 'scrolls horizontally
            Else
                nBar = SBS_VERT
                nMsg = &H115 'scrolls vertically
            End If
            ' SetScrollPos only moves the scroll bar thumb. The scroll message posted below is
            ' what makes the control scroll its content to match.
            SetScrollPos(Me.Handle, nBar, newPosition, 1)

            'Post a message to the editor's hWnd so that it knows to reset with the latest ScrollBar positions.
            'wParam & &HFFFF = message to send. (SB_THUMBPOSITION)
            'And then we add to it the new ScrollPosition shifted 16 bits to the left.
            Try
                ' The high word of wParam carries the new position and the low word carries
                ' SB_THUMBPOSITION. For example, position 3 gives 4 + 65536 * 3 = 196612.
                PostMessageA(Me.Handle, nMsg, SB_THUMBPOSITION + 65536 * newPosition, 0)
            Catch ex As Exception
                'Losing the PostMessage isn't critical.
            End Try
        End Sub

        '''<summary>
        '''Moves the state of the text box back to its most previous condition.
        '''</summary>
        Public Sub Undo()
            ' get the current line
            Dim currentLine As Integer = Me.GetLineFromCharIndex(Me.SelectionStart)
            ' With an empty buffer, Ctrl+Z does nothing, and the key is still consumed in
            ' ProcessCmdKey.
            If _UndoBuffer.Count > 0 Then
                ' pause processing...undo messages should not be saved nor parsing should occur yet.
                _InUndo = True
                ' Setting Rtf raises TextChanged. With _InUndo True, that change is not
                ' recoloured. The buffer works as a stack: the newest snapshot is restored and
                ' then removed, and there is no redo.
                Me.Rtf = _UndoBuffer(_UndoBuffer.Count - 1).Text
                Me.SelectionStart = _UndoBuffer(_UndoBuffer.Count - 1).IndexPosition
                Me.SelectionLength = _UndoBuffer(_UndoBuffer.Count - 1).SelectionLength
                _UndoBuffer.RemoveAt(_UndoBuffer.Count - 1)
                _InUndo = False
            End If
        End Sub

        ''' <summary>
        ''' Determines if the control can be repainted.
        ''' </summary>
        <Browsable(False), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
         Public Property AllowPaint() As Boolean
            Get
                Return _AllowPaint
            End Get
            Set(ByVal value As Boolean)
                ' The control is invalidated only when painting is turned back on, so paints
                ' dropped while it was off are redrawn.
                If value <> _AllowPaint Then
                    _AllowPaint = value
                    If _AllowPaint Then Me.Invalidate()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Allows the control to accept Tabbing characters in the form of Microsoft.VisualBasic.ControlChars.Tab
        ''' </summary>
        <Browsable(False)> _
        Public Shadows ReadOnly Property AcceptsTab() As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Allows the control to accept Tabbing characters in the form of Microsoft.VisualBasic.ControlChars.Tab
        ''' </summary>
        <Category("StrataFrame: Functionality"), _
         Description("The collection of the words that will be colorized or displayed in a different font."), _
         DefaultValue(True)> _
        Public Shadows Property AllowTab() As Boolean
            Get
                ' AllowTab reads and writes the base AcceptsTab, which the constructor sets to
                ' True.
                Return MyBase.AcceptsTab
            End Get
            Set(ByVal value As Boolean)
                MyBase.AcceptsTab = value
            End Set
        End Property

        '''<summary>
        '''Returns or sets the key that will be used to format selected text as Bold text.
        '''</summary>
        Public Property BoldKey() As Keys Implements IRichTextFormatting.BoldKey
            Get
                Return _BoldKey
            End Get
            Set(ByVal KeyValue As Keys)
                _BoldKey = KeyValue
            End Set
        End Property

        '''<summary>
        '''Returns or sets the tool strip that will be used to format the contents of the rich text control.
        '''</summary>
        <Category("StrataFrame: Framework"), _
        Description("The tool strip that will be used to format the contents of the rich text control.")> _
        Public Shadows Property FormattingToolStrip() As RichTextToolStrip
            Get
                Return _FormattingToolStrip
            End Get
            Set(ByVal value As RichTextToolStrip)
                _FormattingToolStrip = value
            End Set
        End Property

        '''<summary>
        '''Returns or sets the key that will be used to format selected text as Italic text.
        '''</summary>
        Public Property ItalicKey() As Keys Implements IRichTextFormatting.ItalicKey
            Get
                Return _ItalicKey
            End Get
            Set(ByVal KeyValue As Keys)
                _ItalicKey = KeyValue
            End Set
        End Property

        ''' <summary>
        ''' The number of characters that comprise the width of a tab.
        ''' </summary>
        <Category("StrataFrame: Functionality"), _
         Description("The number of characters that comprise the width of a tab."), _
         DefaultValue(4)> _
        Public Property CharsPerTab() As Integer
            Get
                Return _CharsPerTab
            End Get
            Set(ByVal value As Integer)
                If Not _CharsPerTab = value Then
                    _CharsPerTab = value
                    ' This reapplies the tab stops at once. The setter is skipped when the value
                    ' is unchanged.
                    SetSelectionTabs(_CharsPerTab)
                End If
            End Set
        End Property

        '''<summary>
        '''The collection of the words that will be colorized or displayed in a different font.
        '''</summary>
        <Category("StrataFrame: Functionality"), _
         Description("The collection of the words that will be colorized or displayed in a different font."), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
         Editor("VelmeNex.StrataFrame.Extensibility.ColorizedKeywordCollectionEditor, VelmeNex StrataFrame Extensibility, Version=1.8.2026.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7", GetType(System.Drawing.Design.UITypeEditor))> _
         Public Property Keywords() As ColorizedKeyWordCollection
            Get
                Return _Keywords
            End Get
            Set(ByVal value As ColorizedKeyWordCollection)
                _Keywords = value
            End Set
        End Property

        ''' <summary>
        ''' When True, a new line will be automatically padded with the same number of tabs from the previous line.  Otherwise, the cursor will move to zero position of the next line.
        ''' </summary>
        <Category("StrataFrame: Functionality"), _
         Description("When True, a new line will be automatically padded with the same number of tabs from the previous line.  Otherwise, the cursor will move to zero position of the next line."), _
         DefaultValue(True)> _
        Public Property PadFromPreviousLine() As Boolean
            Get
                Return _PadFromPreviousLine
            End Get
            Set(ByVal value As Boolean)
                _PadFromPreviousLine = value
            End Set
        End Property

        ''' <summary>
        ''' Prevents standard RTF text formatting.  The only time that this value should be changed is when the control is being
        ''' used as both an RTF editor as well as a SyntaxEditor.
        ''' </summary>
        <Category("StrataFrame: Functionality"), _
         Description("Prevents standard RTF text formatting.  The only time that this value should be changed is when the control is being used as both an RTF editor as well as a SyntaxEditor."), _
         DefaultValue(True)> _
        Public Property PreventStandardRTFTextFormatting() As Boolean
            Get
                Return _PreventStandardRTFTextFormatting
            End Get
            Set(ByVal value As Boolean)
                _PreventStandardRTFTextFormatting = value
            End Set
        End Property

        ''' <summary>
        ''' Determines how the syntax within the control will be parsed.  If custom, then the Keywords specified by the developer will be
        ''' used, otherwise the pre-defined set of syntax will be used.
        ''' </summary>
        <Category("StrataFrame: Functionality"), _
         Description("Determines how the syntax within the control will be parsed.  If custom, then the Keywords specified by the developer will be used, otherwise the pre-defined set of syntax will be used."), _
         DefaultValue(GetType(SyntaxEditorLanguage), "Custom")> _
        Public Property SyntaxLanguage() As SyntaxEditorLanguage
            Get
                Return _SyntaxLanguage
            End Get
            Set(ByVal value As SyntaxEditorLanguage)
                If Not value = _SyntaxLanguage Then
                    _SyntaxLanguage = value

                    ' only want to load the file when not in Design Mode
                    If Not Me.DesignMode Then
                        ' This replaces Keywords with a new empty collection, so keywords set
                        ' earlier are dropped at run time when the language changes. All text is
                        ' then reset to the default formatting.
                        LoadSyntaxFile()

                        ' only color the text once the syntax language has been defined. As it is at runtime who cares
                        'if it colorizes at design time or not?
                        ColorizeText(HighlightArea.All)
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Overriding the main Text property.  This should be done when a RichTextBox makes a syntax check of special characters that are imported from an external text source.
        ''' </summary>
        Public Overrides Property Text() As String
            Get
                ' use standard text processing for this object.
                Return MyBase.Text
            End Get
            Set(ByVal value As String)
                ' remove all \r characters as they are often added by the RTB itself and are considered to be "additions" to the text
                ' that just make it look like the text has been modified when it really hasn't.  With a syntax editor, we always want to
                ' assume that \n and \r\n are the same.
                If value Is Nothing Then value = ""
                value = value.Replace(ControlChars.Cr, "")

                ' only change the value if it is actually different
                If Not value.Equals(MyBase.Text) Then
                    ' The Cr characters are removed before the comparison, so text differing only
                    ' in line endings is treated as unchanged and keeps its formatting and caret.
                    ' A value of Nothing is treated as empty text. ColorizeText
                    ' turns painting back on when it finishes.
                    _AllowPaint = False
                    MyBase.Text = value
                    ColorizeText(HighlightArea.All)
                End If
            End Set
        End Property

        '''<summary>
        '''Returns or sets the key that will be used to format selected text as Underlined text.
        '''</summary>
        Public Property UnderlineKey() As Keys Implements IRichTextFormatting.UnderlineKey
            Get
                Return _UnderlineKey
            End Get
            Set(ByVal KeyValue As Keys)
                _UnderlineKey = KeyValue
            End Set
        End Property

        Private Shadows Function ShouldSerializeFormattingToolStrip() As Boolean
            Return Not (_FormattingToolStrip Is Nothing)
        End Function

        Private Shadows Sub ResetFormattingToolStrip()
            _FormattingToolStrip = Nothing
        End Sub

        Private Shadows Function ShouldSerializeUnderlineKey() As Boolean
            Return Not (_UnderlineKey = (Keys.Control Or Keys.U))
        End Function

        Private Shadows Sub ResetUnderlineKey()
            _UnderlineKey = Keys.Control Or Keys.U
        End Sub

        Private Shadows Function ShouldSerializeItalicKey() As Boolean
            Return Not (_ItalicKey = (Keys.Control Or Keys.I))
        End Function

        Private Shadows Sub ResetItalicKey()
            _ItalicKey = Keys.Control Or Keys.I
        End Sub

        Private Shadows Function ShouldSerializeBoldKey() As Boolean
            Return Not (_BoldKey = (Keys.Control Or Keys.B))
        End Function

        Private Shadows Sub ResetBoldKey()
            _BoldKey = Keys.Control Or Keys.B
        End Sub


#Region "Implementation of IBusinessBindable"

        <Category("StrataFrame: Framework"), _
        Description("Determines how the data source will be updated from the interaction with the control.")> _
        Public Property DataSourceUpdateMode() As DataSourceUpdateMode Implements IBusinessBindable.BindingUpdateMode
            Get
                Return _BindingUpdateMode
            End Get
            Set(ByVal Value As DataSourceUpdateMode)
                _BindingUpdateMode = Value
            End Set
        End Property

        Public Property BindingField() As String Implements IBusinessBindable.BindingField
            Get
                Return _BindingField
            End Get
            Set(ByVal value As String)
                _BindingField = value
            End Set
        End Property

        Public Property BusinessObject() As BusinessLayerBase Implements IBusinessBindable.BusinessObject
            Get
                ' The default business object is resolved only once. Any exception is ignored,
                ' which leaves _BusinessObject as it was. Setting BusinessObjectEvaluated to False
                ' allows it to be resolved again.
                If Not _BusinessObjectEvaluated Then
                    _BusinessObjectEvaluated = True
                    ' if a business layer has not been added to this control, then use the default business layer from the form
                    Try
                        BusinessBasics.DefaultBusinessObjectToFormPrimary(Me.DesignMode, _BusinessObject, CType(Me.GetService(GetType(IDesignerHost)), IDesignerHost))
                    Catch ex As Exception

                    End Try
                End If
                Return _BusinessObject
            End Get
            Set(ByVal Value As BusinessLayerBase)
                ' if the business layer is not being added to a business form at Design-time, then tell the business layer
                ' to add this control to its list of bound child controls.  However, if we are within the form then the
                ' DefaultBusinessObject property will always be set to Nothing so we do not want to worry about
                ' trying to bind the control twice.
                If Not Me.DesignMode AndAlso Value IsNot Nothing Then
                    ' At run time, the business object is told about this control. At design time,
                    ' only the field is stored.
                    Value.AddToListOfBoundControls(Me)
                End If
                _BusinessObject = Value
            End Set
        End Property

        Public Property BindingProperty() As String Implements IBusinessBindable.BindingProperty
            Get
                Return _BindingProperty
            End Get
            Set(ByVal value As String)
                _BindingProperty = value
            End Set
        End Property

        <Category("StrataFrame: Framework"), _
        DefaultValue(False), _
        Description("If True, the control will ignore that auto manage editing state of the business object.  The control will not be automatically enabled/disabled by the business object.")> _
        Public Property IgnoreManageUIReadOnlyState() As Boolean Implements IBusinessBindable.IgnoreManageUIReadOnlyState
            Get
                Return _IgnoreManageUIReadOnlyState
            End Get
            Set(ByVal value As Boolean)
                _IgnoreManageUIReadOnlyState = value
            End Set
        End Property

        Public Property BindingEditable() As Boolean Implements IBusinessBindable.BindingEditable
            Get
                Return Not Me.ReadOnly
            End Get
            Set(ByVal Value As Boolean)
                ' BindingEditable is the inverse of ReadOnly.
                Me.ReadOnly = Not Value
            End Set
        End Property

        Public Property BusinessObjectEvaluated() As Boolean Implements IInitializeBusinessObject.BusinessObjectEvaluated
            Get
                Return _BusinessObjectEvaluated
            End Get
            Set(ByVal value As Boolean)
                _BusinessObjectEvaluated = value
            End Set
        End Property

        Public Property BindingFormat() As String Implements IBusinessBindable.BindingFormat
            Get
                Return _BindingFormat
            End Get
            Set(ByVal value As String)
                _BindingFormat = value
            End Set
        End Property

        ''' <summary>
        ''' The designer writes this value only when it differs from OnPropertyChanged, which is
        ''' also what the Reset method restores.
        ''' </summary>
        Private Function ShouldSerializeBindingUpdateMode() As Boolean Implements IBusinessBindable.ShouldSerializeBindingUpdateMode
            Return Not (_BindingUpdateMode = DataSourceUpdateMode.OnPropertyChanged)
        End Function

        Private Sub ResetBindingUpdateMode() Implements IBusinessBindable.ResetBindingUpdateMode
            _BindingUpdateMode = DataSourceUpdateMode.OnPropertyChanged
        End Sub

        Public Property ControlSourceUpdateMode() As ControlUpdateMode Implements IBusinessBindable.ControlSourceUpdateMode
            Get
                Return _ControlSourceUpdateMode
            End Get
            Set(ByVal value As ControlUpdateMode)
                _ControlSourceUpdateMode = value
            End Set
        End Property

        Private Sub ResetControlSourceUpdateMode()
            _ControlSourceUpdateMode = ControlUpdateMode.Never
        End Sub

        Private Function ShouldSerializeControlSourceUpdateMode() As Boolean
            Return Not (_ControlSourceUpdateMode = System.Windows.Forms.ControlUpdateMode.Never)
        End Function

#End Region


#Region "Structures"

        ''' <summary>
        ''' Each entry holds a full RTF snapshot of the content, not plain text, together with the
        ''' caret position and selection length.
        ''' </summary>
        Private Structure UndoAction
            Dim Text As String
            Dim IndexPosition As Integer
            Dim SelectionLength As Integer

            Sub New(ByVal textArg As String, ByVal indexPositionArg As Integer, ByVal selLength As Integer)
                Text = textArg
                IndexPosition = indexPositionArg
                SelectionLength = selLength
            End Sub
        End Structure

#End Region

#Region "Enumerations"

        ''' <summary>
        ''' This enum chooses how much of the text ColorizeText resets and recolours.
        ''' </summary>
        Public Enum HighlightArea
            All
            VisibleText
            CurrentLine
            SelectedText
        End Enum

#End Region

    End Class
End Namespace
