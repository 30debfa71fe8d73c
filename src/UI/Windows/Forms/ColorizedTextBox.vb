' A rich text box that recolors its own text: after a text-changing key is released, its RTF is
' copied into a hidden scratch RichTextBox, each keyword set's regex runs over the plain text, and
' the formatting is reset to the control's own colors and font. Each match range then gets its
' set's colors or font, and the RTF is written back with the caret restored. The scratch box is
' shared state: RawText reads from it and compares against it. The _Parsing flag is raised while
' the RTF is replaced. The control binds through the business-binding interface, by default to
' RawText, and raises PropertyChanged for RawText after each recolor so bound sources pick up the
' new text.
Imports VelmeNex.StrataFrame.Business

Namespace UI.Windows.Forms

  <System.Drawing.ToolboxBitmap(GetType(IconFinder), "colored_textbox.bmp"), System.ComponentModel.ToolboxItem(False), _
   System.Obsolete("This control has been deprecated and the SyntaxEditor control should be used instead.")> _
  Public Class ColorizedTextBox
    Inherits RichTextBox
    Implements IBusinessBindable
    Implements System.ComponentModel.INotifyPropertyChanged
    Implements IInitializeBusinessObject

    ''' <summary>
    ''' Shared by every instance; ShouldSerializeFont compares against it, so the designer writes
    ''' Font only when it differs from this default.
    ''' </summary>
    Public Shared DEFAULT_FONT As Font = New Font("Courier New", 9, FontStyle.Regular, GraphicsUnit.Point)

#Region "Constructor"

    Public Sub New()
      MyBase.New()
      ' New instances start in the monospace default, and AcceptsTab lets Tab insert a tab into
      ' the text instead of moving focus.
      Font = DEFAULT_FONT
      Me.AcceptsTab = True
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' True only between the start and end of ColorizeText; KeyUp checks it and does nothing while
    ''' it is set.
    ''' </summary>
    Private _Parsing As Boolean = False
    ''' <summary>
    ''' Scratch box where all selection-based formatting is done, so the visible control's selection
    ''' is not moved during parsing; it is never added to Controls in this code.
    ''' </summary>
    Private _Box As New RichTextBox
    Private _Keywords As New ColorizedKeyWordCollection
    Private _MatchCase As Boolean = False

    Private _BindingField As String = ""
    Private _BindingFormat As String = ""
    ''' <summary>
    ''' Default binding target, matching the property name that Raise_PropertyChanged reports.
    ''' </summary>
    Private _BindingProperty As String = "RawText"

    Private _BusinessObject As BusinessLayer = Nothing
    Private _IgnoreManageUIReadOnlyState As Boolean = False
    Private _BusinessObjectEvaluated As Boolean = False
    Private _BindingUpdateMode As System.Windows.Forms.DataSourceUpdateMode = System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler _
             Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Private _ControlSourceUpdateMode As System.Windows.Forms.ControlUpdateMode = System.Windows.Forms.ControlUpdateMode.OnPropertyChanged


    <System.ComponentModel.Category("StrataFrame: Framework")>
    <System.ComponentModel.Description("Determines how the data source will be updated from the interaction with the control.")>
    Public Property DataSourceUpdateMode As System.Windows.Forms.DataSourceUpdateMode Implements IBusinessBindable.BindingUpdateMode
      Get
        Return _BindingUpdateMode
      End Get
      Set(ByVal value As System.Windows.Forms.DataSourceUpdateMode)
        _BindingUpdateMode = value
      End Set
    End Property
    ''' <summary>
    ''' Designer ShouldSerialize/Reset pair: the mode is written only when it is not the default
    ''' OnPropertyChanged, and Reset restores that default.
    ''' </summary>
    Private Function ShouldSerializeBindingUpdateMode() As Boolean Implements IBusinessBindable.ShouldSerializeBindingUpdateMode
      Return _BindingUpdateMode <> System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged
    End Function
    Private Sub ResetBindingUpdateMode() Implements IBusinessBindable.ResetBindingUpdateMode
      _BindingUpdateMode = System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged
    End Sub

    ' Fonts
    <System.ComponentModel.Category("Appearance"), _
     System.ComponentModel.Description("The font of the control")> _
    Public Overrides Property Font() As Font
      Get
        Return MyBase.Font
      End Get
      Set(ByVal Value As Font)
        MyBase.Font = Value
      End Set
    End Property
    Private Function ShouldSerializeFont() As Boolean
      ' Font equality compares the font's family, size, style and unit, so a separately created
      ' Courier New 9pt regular font also counts as the default.
      Return (Not Me.Font.Equals(DEFAULT_FONT))
    End Function
    Private Sub ResetFont()
      Font = DEFAULT_FONT
    End Sub

    ' Keywrods
    <System.ComponentModel.Editor("VelmeNex.StrataFrame.Extensibility.ColorizedKeywordCollectionEditor, VelmeNex StrataFrame Extensibility, Version=1.8.2026.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7", GetType(System.Drawing.Design.UITypeEditor)), _
     System.ComponentModel.Category("StrataFrame: Functionality"), _
     System.ComponentModel.Description("The collection of the words that will be colorized or displayed in a different font."), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
    Public Property Keywords() As ColorizedKeyWordCollection
      Get
        Return _Keywords
      End Get
      Set(ByVal Value As ColorizedKeyWordCollection)
        _Keywords = Value
      End Set
    End Property

    ' Match case
    <System.ComponentModel.Category("StrataFrame: Functionality"), _
     System.ComponentModel.Description("Determines whether the specialized formatting will only occur if the text matches the case of its corresponding keyword"), _
     System.ComponentModel.DefaultValue(False)> _
    Public Property MatchCase() As Boolean
      Get
        Return _MatchCase
      End Get
      Set(ByVal Value As Boolean)
        _MatchCase = Value
      End Set
    End Property


    ' Raw Text
    <System.ComponentModel.Category("StrataFrame: Functionality"), _
     System.ComponentModel.Description("The raw text contained within the colorized textbox."), _
     System.ComponentModel.DefaultValue("")> _
    Public Property RawText() As String
      Get
        ' RawText is read from the scratch box, which is refreshed only when ColorizeText runs, so
        ' it holds the text as of the last colorize and not keystrokes since then. The scratch box
        ' is selected by range: under Mono, SelectAll selects nothing once Rtf has been loaded.
        Me._Box.Select(0, Me._Box.TextLength)
        Return Me._Box.SelectedText
      End Get
      Set(ByVal Value As String)
        Me._Box.Select(0, Me._Box.TextLength)
        ' When the scratch text already equals the value, as when a binding writes back the value
        ' the control just reported, nothing is set, recolored or raised.
        If Not Me._Box.SelectedText.Equals(Value) Then
          ' Setting Text replaces only the visible control; ColorizeText then copies its RTF into
          ' the scratch box, and that copy is what makes RawText return the new value.
          Me.Text = Value
          ColorizeText()
          Raise_PropertyChanged()
        End If
      End Set
    End Property


#End Region

#Region "Methods"

    Public Sub ColorizeText()
      ' This process removes the scroll bar flicker
      Me._Parsing = True
      ' Assigning Rtf replaces the whole contents and moves the caret, so the start is saved and
      ' restored as a zero-length selection; any selected range is dropped. The characters do not
      ' change, so index 12 still points at the same character afterward.
      Dim intSelStart = Me.SelectionStart
      Me.Rtf = ParseText()
      Me.Select(intSelStart, 0)
      Me._Parsing = False
    End Sub

    Private Function ParseText() As String
      ' The RTF is copied rather than the text so the scratch box holds the same characters;
      ' CreateChanges reads from it, so this copy must come first.
      Me._Box.Rtf = Me.Rtf
      Dim chgChanges As FormattingChange() = CreateChanges()

      ' Reset the formatting of the whole text
      Me._Box.Select(0, Me._Box.TextLength)
      Me._Box.SelectionColor = Me.ForeColor
      Me._Box.SelectionBackColor = Me.BackColor
      Me._Box.SelectionFont = Me.Font

      ' Loop through the Formatting Changes, changing the color, font, etc
      '  of the text in the box
      For Each Change As FormattingChange In chgChanges
        ' Changes are applied in keyword-set order, so on overlap the later set wins for each
        ' attribute it changes. Example: set 1 turns "Select" blue, and set 2 changes only the
        ' font of "Sel"; "Sel" ends blue in set 2's font.
        Me._Box.Select(Change.StartIndex, Change.Length)
        If Change.ChangeForeColor Then
          Me._Box.SelectionColor = Change.ForeColor
        End If
        If Change.ChangeBackColor Then
          Me._Box.SelectionBackColor = Change.BackColor
        End If
        If Change.ChangeFont Then
          Me._Box.SelectionFont = Change.Font
        End If
      Next

      ' Set the text back
      Return Me._Box.Rtf
    End Function

    Private Function CreateChanges() As FormattingChange()
      Dim lsChanges As New List(Of FormattingChange)
      Me._Box.Select(0, Me._Box.TextLength)
      ' Regex indexes come from this same scratch-box text and are later used with Select on the
      ' same box, so the positions refer to the same string.
      Dim strText As String = Me._Box.SelectedText

      ' Go through the keywords, retrieving the changes
      For Each keyWordSet As ColorizedKeyWords In Me._Keywords
        ' Every set is matched against the whole text on each recolor, so the work grows with text
        ' length times the number of sets.
        Dim mtcWords As System.Text.RegularExpressions.MatchCollection = keyWordSet.Regex.Matches(strText)

        For Each rgxMatch As System.Text.RegularExpressions.Match In mtcWords
          ' A Match's Captures collection holds the single capture for the whole match, so each
          ' match yields one change.
          For Each rgxValue As System.Text.RegularExpressions.Capture In rgxMatch.Captures
            Dim fncChange As New FormattingChange
            fncChange.ForeColor = keyWordSet.ForeColor
            fncChange.BackColor = keyWordSet.BackColor
            fncChange.Font = keyWordSet.Font

            fncChange.ChangeForeColor = keyWordSet.ChangeForeColor
            fncChange.ChangeBackColor = keyWordSet.ChangeBackColor
            fncChange.ChangeFont = keyWordSet.ChangeFont

            fncChange.StartIndex = rgxValue.Index
            fncChange.Length = rgxValue.Length

            lsChanges.Add(fncChange)
          Next
        Next
      Next

      Return lsChanges.ToArray
    End Function

    Private Sub Raise_PropertyChanged()
      ' Handlers of PropertyChanged, such as a binding reading or writing RawText, may move the
      ' caret; it is put back at the saved start afterward.
      Dim intSelStart = Me.SelectionStart

      RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("RawText"))

      Me.Select(intSelStart, 0)
    End Sub

    ''' <summary>
    ''' True for keys that do not edit text: arrows, Home, End, paging keys, Shift, Ctrl or Windows
    ''' keys pressed alone, Ctrl+A, and any Ctrl+Shift chord. These skip the recolor. Other keys,
    ''' including Backspace, Delete and Ctrl+V, trigger one. Ctrl+C is not listed, so it also
    ''' recolors.
    ''' </summary>
    Private Function IsControlChar(ByVal e As System.Windows.Forms.KeyEventArgs) As Boolean
      Dim blnControlChar As Boolean = False

      If e.Control AndAlso e.KeyCode = Keys.A Then
        blnControlChar = True
      End If

      If e.Control AndAlso e.Shift Then
        blnControlChar = True
      End If

      Select Case e.KeyCode
        Case Keys.ShiftKey
          blnControlChar = True
        Case Keys.RWin
          blnControlChar = True
        Case Keys.LWin
          blnControlChar = True
        Case Keys.ControlKey
          blnControlChar = True
        Case Keys.Home
          blnControlChar = True
        Case Keys.End
          blnControlChar = True
        Case Keys.Right
          blnControlChar = True
        Case Keys.Left
          blnControlChar = True
        Case Keys.Up
          blnControlChar = True
        Case Keys.Down
          blnControlChar = True
        Case Keys.PageDown
          blnControlChar = True
        Case Keys.PageUp
          blnControlChar = True
      End Select

      Return blnControlChar
    End Function

    ''' <summary>
    ''' Recoloring is driven by key release only. Text changed by the mouse or by setting Text
    ''' directly is not recolored here, though the RawText setter calls ColorizeText itself.
    ''' </summary>
    Private Sub ColorizedTextBox_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
      If Me._Parsing Then
        ' do nothing, we are currently parsing text
        Return
      End If

      If Not IsControlChar(e) Then
        ColorizeText()
        Raise_PropertyChanged()
      End If
    End Sub

#End Region

#Region "IBusinessBindable Impelentation"

    Public Property BindingField() As String Implements IBusinessBindable.BindingField
      Get
        Return Me._BindingField
      End Get
      Set(ByVal Value As String)
        Me._BindingField = Value
      End Set
    End Property

    Public Property BusinessObject() As BusinessLayerBase Implements IBusinessBindable.BusinessObject
      Get
        ' The flag is set before the lookup, so a lookup that throws is not retried; the exception
        ' is ignored, and whatever _BusinessObject holds, possibly Nothing, is returned.
        If Not Me._BusinessObjectEvaluated Then
          Me._BusinessObjectEvaluated = True
          Try
            BusinessBasics.DefaultBusinessObjectToFormPrimary(Me.DesignMode, _
                        _BusinessObject, _
                        CType(Me.GetService(GetType(System.ComponentModel.Design.IDesignerHost)), System.ComponentModel.Design.IDesignerHost))
          Catch tempException As System.Exception

          End Try
        End If

        Return Me._BusinessObject
      End Get
      Set(ByVal Value As BusinessLayerBase)
        ' The control is removed from the old object's bound-control list only when a different
        ' object is assigned, and it is registered with the new one only at run time.
        If Me._BusinessObject IsNot Nothing AndAlso Value IsNot Me._BusinessObject Then
          Me._BusinessObject.RemoveFromListOfBoundControls(Me)
        End If
        If (Not Me.DesignMode) AndAlso (Value IsNot Nothing) Then
          Value.AddToListOfBoundControls(Me)
        End If
        ' The value is narrowed to BusinessLayer; Nothing passes through, and an object of another
        ' BusinessLayerBase type raises InvalidCastException.
        Me._BusinessObject = CType(Value, BusinessLayer)
      End Set
    End Property

    Public Property BindingProperty() As String Implements IBusinessBindable.BindingProperty
      Get
        Return Me._BindingProperty
      End Get
      Set(ByVal Value As String)
        Me._BindingProperty = Value
      End Set
    End Property

    <System.ComponentModel.Category("StrataFrame: Framework"), _
      System.ComponentModel.Description("If True, the control will ignore that auto manage editing state of the business object.  The control will not be automatically enabled/disabled by the business object."), _
      System.ComponentModel.DefaultValue(False)> _
    Public Property IgnoreManageUIReadOnlyState() As Boolean Implements IBusinessBindable.IgnoreManageUIReadOnlyState
      Get
        Return Me._IgnoreManageUIReadOnlyState
      End Get
      Set(ByVal value As Boolean)
        Me._IgnoreManageUIReadOnlyState = value
      End Set
    End Property

    Public Property BindingEditable() As Boolean Implements IBusinessBindable.BindingEditable
      Get
        ' Editability is the inverse of ReadOnly, so setting BindingEditable to False makes the
        ' box read-only.
        Return Not Me.ReadOnly
      End Get
      Set(ByVal Value As Boolean)
        Me.ReadOnly = Not Value
      End Set
    End Property

    ''' <summary>
    ''' Setting this back to False makes the next BusinessObject get run the default lookup again.
    ''' </summary>
    Public Property BusinessObjectEvaluated() As Boolean Implements IInitializeBusinessObject.BusinessObjectEvaluated
      Get
        Return _BusinessObjectEvaluated
      End Get
      Set(ByVal Value As Boolean)
        _BusinessObjectEvaluated = Value
      End Set
    End Property

    Public Property BindingFormat() As String Implements IBusinessBindable.BindingFormat
      Get
        Return _BindingFormat
      End Get
      Set(ByVal Value As String)
        _BindingFormat = Value
      End Set
    End Property

#End Region

#Region " Control Source Update Mode "

    Public Property ControlSourceUpdateMode As System.Windows.Forms.ControlUpdateMode Implements IBusinessBindable.ControlSourceUpdateMode
      Get
        Return _ControlSourceUpdateMode
      End Get
      Set(ByVal value As System.Windows.Forms.ControlUpdateMode)
        _ControlSourceUpdateMode = value
      End Set
    End Property

    ''' <summary>
    ''' Designer Reset/ShouldSerialize pair for ControlSourceUpdateMode; the mode is written only
    ''' when it differs from the default OnPropertyChanged.
    ''' </summary>
    Private Sub ResetControlSourceUpdateMode()
      _ControlSourceUpdateMode = System.Windows.Forms.ControlUpdateMode.OnPropertyChanged
    End Sub

    Private Function ShouldSerializeControlSourceUpdateMode() As Boolean
      Return Me._ControlSourceUpdateMode <> System.Windows.Forms.ControlUpdateMode.OnPropertyChanged
    End Function

#End Region

  End Class

End Namespace
