Option Strict On
Option Explicit On
Option Infer Off

Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text

Imports VelmeNex.StrataFrame.Configuration
Imports VelmeNex.StrataFrame.Data
Imports VelmeNex.StrataFrame.Business
Imports VelmeNex.StrataFrame.Logging
Imports System.ComponentModel.Design
Imports System.Windows.Forms.Design

Namespace UI.Windows.Forms
    <ToolboxBitmap(GetType(IconFinder), "RichText_Toolstrip.bmp")> Partial Public Class RichTextToolStrip
        Inherits ThemedToolStrip

#Region "  Private Fields  "
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Friend WithEvents _ActiveRichTextControl As System.Windows.Forms.RichTextBox = Nothing
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Friend WithEvents _tmLostFocus As Timer = New Timer()
        ''' <summary>
        ''' One dialog instance is reused, so custom colours picked earlier remain available on
        ''' later clicks.
        ''' </summary>
        Private _ColorDialog As ColorDialog = New ColorDialog
        Private _BoldText As String = ""
        Private _ItalicText As String = ""
        Private _UnderlineText As String = ""
        Private _settingFontCombos As Boolean = False
        ''' <summary>
        ''' The property-grid category shared by every Show property.
        ''' </summary>
        Private Const RTF_BUTTONS As String = "StrataFrame: RTF Buttons"
#End Region
#Region "  Constructors  "
        ''' <summary>
        ''' Default constructor.
        ''' </summary>
        ''' <remarks></remarks>
        Sub New()
            MyBase.New()
            ' This call is required by the Windows Form Designer.
            InitializeComponent()
            ' Add any initialization after the InitializeComponent() call.
            If MessageLocaleID <> 1033 Then
                ' For any MessageLocaleID other than 1033, the designer tooltips are replaced by
                ' looked-up text before the base texts below are captured.
                Me.cmdBold.ToolTipText = RetrieveTextValue("RichTextToolstrip_TT_Bold", "Bold")
                Me.cmdItalic.ToolTipText = RetrieveTextValue("RichTextToolstrip_TT_Italic", "Italic")
                Me.cmdUnderline.ToolTipText = RetrieveTextValue("RichTextToolstrip_TT_Underline", "Underline")
                Me.cmdStrikeout.ToolTipText = RetrieveTextValue("RichTextToolstrip_TT_Strikethrough", "Strikethrough")
                Me.cmdAlignLeft.ToolTipText = RetrieveTextValue("RichTextToolstrip_TT_AlignLeft", "Align Left")
                Me.cmdAlignCenter.ToolTipText = RetrieveTextValue("RichTextToolstrip_TT_Center", "Center")
                Me.cmdAlignRight.ToolTipText = RetrieveTextValue("RichTextToolstrip_TT_AlignRight", "Align Right")
                Me.cmdUndo.ToolTipText = RetrieveTextValue("RichTextToolstrip_TT_Undo", "Undo")
                Me.cmdRedo.ToolTipText = RetrieveTextValue("RichTextToolstrip_TT_Redo", "Redo")
                Me.cmdDecreaseIndent.ToolTipText = RetrieveTextValue("RichTextToolstrip_TT_DecreaseIndent", "Decrease Indent")
                Me.cmdIncreaseIndent.ToolTipText = RetrieveTextValue("RichTextToolstrip_TT_IncreaseIndent", "Increase Indent")
                Me.cmdBullets.ToolTipText = RetrieveTextValue("RichTextToolstrip_TT_Bullets", "Bullets")
                Me.cmdColor.ToolTipText = RetrieveTextValue("RichTextToolstrip_TT_Settextcolor", "Set text color")
                Me.cmdPicture.ToolTipText = RetrieveTextValue("RichTextToolstrip_TT_InsertPicture", "Insert Picture")
            End If
            ' Captured after localisation and before any shortcut suffix is added.
            ' SetToolbarAvailability rebuilds the three tooltips from these values each time it
            ' runs.
            _BoldText = cmdBold.ToolTipText
            _ItalicText = cmdItalic.ToolTipText
            _UnderlineText = cmdUnderline.ToolTipText

        End Sub
#End Region
#Region "  Overridden Methods  "
        ''' <summary>
        ''' Raises the <see cref="Control.CreateControl()"></see> method.
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overrides Sub OnCreateControl()

            MyBase.OnCreateControl()
            ' In the designer the combos stay empty and the buttons keep their designer state. At
            ' run time the strip starts disabled because no box has focus yet.
            If Me.DesignMode = False Then
                PopulateFonts()
                PopulateSizes()
                Me.DisableAll()
            End If
        End Sub
        ''' <summary>
        ''' Raises the <see cref="Control.VisibleChanged" /> event.
        ''' </summary>
        ''' <param name="e">The <see cref="System.EventArgs" /> object that contains the  event data.</param>
        ''' <remarks></remarks>
        Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)

            MyBase.OnVisibleChanged(e)
            If Me.Visible = True Then
                Me.SetRenderer()
            End If
        End Sub

#End Region
#Region "  Public Properties  "
        ''' <summary>
        ''' The active rich text control on the form.  This property is dynamically 
        ''' set when a rich text control receives focus.
        ''' </summary>
        <Browsable(False), _
        Description("The active rich text control on the form.  This property is " & _
            "dynamically set when a rich text " & _
            "control receives focus."), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property ActiveRichTextControl() As System.Windows.Forms.RichTextBox
            Get
                Return _ActiveRichTextControl
            End Get
            Set(ByVal value As System.Windows.Forms.RichTextBox)
                ' Assigning here rewires SelectionChanged through WithEvents and refreshes the
                ' buttons at once. It does not copy the selection's font into the combos, which
                ' happens only on SelectionChanged.
                _ActiveRichTextControl = value
                SetToolbarAvailability()
            End Set
        End Property
        ''' <summary>
        ''' Read Only.  Returns the tooltip text for the Bold button, without the
        ''' shortcut key.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Browsable(False)> Public Overridable ReadOnly Property BoldTooltipText() As String
            Get
                Return _BoldText
            End Get
        End Property
        ''' <summary>
        ''' Read Only.  Returns the tooltip text for the Italic button, without the
        ''' shortcut key.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Browsable(False)> Public Overridable ReadOnly Property ItalicTooltipText() As String
            Get
                Return _ItalicText
            End Get
        End Property
        ''' <summary>
        ''' Set to True when the focus is leaving the control (i.e. losing focus).  Set
        ''' to False whent he focus enters again.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public WriteOnly Property LosingFocus() As Boolean
            Set(ByVal value As Boolean)

                ' True starts the grace timer, and False cancels a pending clear.
                If value = True Then
                    ' A 500 ms grace period. GotFocus on either combo stops the timer before it
                    ' ticks.
                    _tmLostFocus.Interval = 500
                    _tmLostFocus.Enabled = True
                Else
                    _tmLostFocus.Enabled = False
                End If

            End Set
        End Property
        ''' <summary>
        ''' Determines if the alignment buttons will be available.
        ''' </summary>
        <Category(RTF_BUTTONS), _
        Description("Determines if the alignment buttons will be available."), _
        DefaultValue(True)> _
        Public Property ShowAlignButtons() As Boolean
            Get
                Return _ShowAlignButtons
            End Get
            Set(ByVal value As Boolean)
                _ShowAlignButtons = value
                SetButtonAvailabilityViaShowProperties()
            End Set
        End Property
        ''' <summary>
        ''' The initialiser must match DefaultValue(True), because the designer leaves a property
        ''' out of generated code only when its value equals that default.
        ''' </summary>
        Private _ShowAlignButtons As Boolean = True
        ''' <summary>
        ''' Determines if the Bold button will be available.
        ''' </summary>
        <Category(RTF_BUTTONS), _
        Description("Determines if the Bold button will be available."), _
        DefaultValue(True)> _
        Public Property ShowBold() As Boolean
            Get
                Return _ShowBold
            End Get
            Set(ByVal value As Boolean)
                _ShowBold = value
                SetButtonAvailabilityViaShowProperties()
            End Set
        End Property
        Private _ShowBold As Boolean = True
        ''' <summary>
        ''' Determines if the bullet button will be available.
        ''' </summary>
        <Category(RTF_BUTTONS), _
        Description("Determines if the increase and decrease indention buttons will be available."), _
        DefaultValue(True)> _
        Public Property ShowBullet() As Boolean
            Get
                Return _ShowBullet
            End Get
            Set(ByVal value As Boolean)
                _ShowBullet = value
                SetButtonAvailabilityViaShowProperties()
            End Set
        End Property
        Private _ShowBullet As Boolean = True
        ''' <summary>
        ''' Determines if the color selection button will be available.
        ''' </summary>
        <Category(RTF_BUTTONS), _
        Description("Determines if the color selection button will be available."), _
        DefaultValue(True)> _
        Public Property ShowColorChange() As Boolean
            Get
                Return _ShowColorChange
            End Get
            Set(ByVal value As Boolean)
                _ShowColorChange = value
                SetButtonAvailabilityViaShowProperties()
            End Set
        End Property
        Private _ShowColorChange As Boolean = True
        ''' <summary>
        ''' Determines if the font selection will be available.
        ''' </summary>
        <Category(RTF_BUTTONS), _
        Description("Determines if the font selection will be available."), _
        DefaultValue(True)> _
        Public Property ShowFont() As Boolean
            Get
                Return _ShowFont
            End Get
            Set(ByVal value As Boolean)
                _ShowFont = value
                SetButtonAvailabilityViaShowProperties()
            End Set
        End Property
        Private _ShowFont As Boolean = True
        ''' <summary>
        ''' Determines if the font size selection will be available.
        ''' </summary>
        <Category(RTF_BUTTONS), _
        Description("Determines if the font size selection will be available."), _
        DefaultValue(True)> _
        Public Property ShowFontSize() As Boolean
            Get
                Return _ShowFontSize
            End Get
            Set(ByVal value As Boolean)
                _ShowFontSize = value
                SetButtonAvailabilityViaShowProperties()
            End Set
        End Property
        Private _ShowFontSize As Boolean = True
        ''' <summary>
        ''' Determines if the increase and decrease indention buttons will be available.
        ''' </summary>
        <Category(RTF_BUTTONS), _
        Description("Determines if the increase and decrease indention buttons will be available."), _
        DefaultValue(True)> _
        Public Property ShowIndentions() As Boolean
            Get
                Return _ShowIndentions
            End Get
            Set(ByVal value As Boolean)
                _ShowIndentions = value
                SetButtonAvailabilityViaShowProperties()
            End Set
        End Property
        Private _ShowIndentions As Boolean = True
        ''' <summary>
        ''' Determines if the insert picture button will be available.
        ''' </summary>
        <Category(RTF_BUTTONS), _
        Description("Determines if the insert picture button will be available."), _
        DefaultValue(True)> _
        Public Property ShowInsertPicture() As Boolean
            Get
                Return _ShowInsertPicture
            End Get
            Set(ByVal value As Boolean)
                _ShowInsertPicture = value
                SetButtonAvailabilityViaShowProperties()
            End Set
        End Property
        Private _ShowInsertPicture As Boolean = True
        ''' <summary>
        ''' Determines if the Italic button will be available.
        ''' </summary>
        <Category(RTF_BUTTONS), _
        Description("Determines if the Italic button will be available."), _
        DefaultValue(True)> _
        Public Property ShowItalic() As Boolean
            Get
                Return _ShowItalic
            End Get
            Set(ByVal value As Boolean)
                _ShowItalic = value
                SetButtonAvailabilityViaShowProperties()
            End Set
        End Property
        Private _ShowItalic As Boolean = True
        ''' <summary>
        ''' Determines if the Strike Thru button will be available.
        ''' </summary>
        <Category(RTF_BUTTONS), _
        Description("Determines if the Strike Thru button will be available."), _
        DefaultValue(True)> _
        Public Property ShowStrikeThru() As Boolean
            Get
                Return _ShowStrikeThru
            End Get
            Set(ByVal value As Boolean)
                _ShowStrikeThru = value
                SetButtonAvailabilityViaShowProperties()
            End Set
        End Property
        Private _ShowStrikeThru As Boolean = True
        ''' <summary>
        ''' Determines if the Underline button will be available.
        ''' </summary>
        <Category(RTF_BUTTONS), _
                Description("Determines if the Underline button will be available."), _
                DefaultValue(True)> _
                Public Property ShowUnderline() As Boolean
            Get
                Return _ShowUnderline
            End Get
            Set(ByVal value As Boolean)
                _ShowUnderline = value
                SetButtonAvailabilityViaShowProperties()
            End Set
        End Property
        Private _ShowUnderline As Boolean = True
        ''' <summary>
        ''' Determines if the Undo and Redo buttons will be available.
        ''' </summary>
        <Category(RTF_BUTTONS), _
        Description("Determines if the Undo and Redo buttons will be available."), _
        DefaultValue(True)> _
        Public Property ShowUndoRedo() As Boolean
            Get
                Return _ShowUndoRedo
            End Get
            Set(ByVal value As Boolean)
                _ShowUndoRedo = value
                SetButtonAvailabilityViaShowProperties()
            End Set
        End Property
        Private _ShowUndoRedo As Boolean = True
        ''' <summary>
        ''' Read Only.  Returns the tooltip text for the Underline button, without the
        ''' shortcut key.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Browsable(False)> Public Overridable ReadOnly Property UnderlineTooltipText() As String
            Get
                Return _UnderlineText
            End Get
        End Property
#End Region
#Region "  Public Methods  "
        ''' <summary>
        ''' Makes the selected text bold.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Bold()

            Try

                If Me.cmdBold.Enabled = True Then
                    ' New Font(prototype, style) keeps the family and size and replaces only the
                    ' style. The Enabled check makes a direct call do nothing where the button
                    ' could not be clicked. Any exception, such as FontFamily failing on an
                    ' uninstalled name, is swallowed and the selection stays as it was.
                    _ActiveRichTextControl.SelectionFont = New Font(_ActiveRichTextControl.SelectionFont, _
                        FormatFontStyle(_ActiveRichTextControl.SelectionFont.Name, FontStyle.Bold))
                End If

            Catch ex As Exception

            End Try

        End Sub
        ''' <summary>
        ''' Italicizes the selected text.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Italic()

            Try

                If Me.cmdItalic.Enabled = True Then
                    ' Same rule as Bold, toggling Italic.
                    _ActiveRichTextControl.SelectionFont = New Font(_ActiveRichTextControl.SelectionFont, _
                        FormatFontStyle(_ActiveRichTextControl.SelectionFont.Name, FontStyle.Italic))
                End If

            Catch ex As Exception

            End Try

        End Sub
        ''' <summary>
        ''' Underlines the selected text.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Underline()

            Try

                If Me.cmdUnderline.Enabled = True Then
                    ' Same rule as Bold, toggling Underline.
                    _ActiveRichTextControl.SelectionFont = New Font(_ActiveRichTextControl.SelectionFont, _
                        FormatFontStyle(_ActiveRichTextControl.SelectionFont.Name, FontStyle.Underline))
                End If

            Catch ex As Exception

            End Try

        End Sub
#End Region
#Region "  Private Methods  "
        ''' <summary>
        ''' Handles the Tick event of the _tmLostFocus control.
        ''' </summary>
        ''' <param name="sender">The source of the event.</param>
        ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the 
        ''' event data.</param>
        ''' <remarks></remarks>
        Private Sub _tmLostFocus_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles _tmLostFocus.Tick

            ' Stopped first so that each LosingFocus produces a single tick. Clearing the field
            ' also detaches SelectionChanged, and the whole strip is then disabled.
            _tmLostFocus.Enabled = False
            _ActiveRichTextControl = Nothing
            Me.SetToolbarAvailability(False)

        End Sub
        ''' <summary>
        ''' Handles the Click event of the cmdUndo button.
        ''' </summary>
        ''' <param name="sender">The source of the event.</param>
        ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the 
        ''' event data.</param>
        ''' <remarks></remarks>
        Private Sub cmdUndo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdUndo.Click

            ' Refreshed afterwards because Undo changes both CanUndo and CanRedo.
            _ActiveRichTextControl.Undo()
            SetToolbarAvailability()

        End Sub
        ''' <summary>
        ''' Handles the Click event of the cmdRedo button.
        ''' </summary>
        ''' <param name="sender">The source of the event.</param>
        ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the 
        ''' event data.</param>
        ''' <remarks></remarks>
        Private Sub cmdRedo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdRedo.Click

            _ActiveRichTextControl.Redo()
            Me.SetToolbarAvailability()

        End Sub
        ''' <summary>
        ''' Handles the Click event of the cmdIncreaseIndent button.
        ''' </summary>
        ''' <param name="sender">The source of the event.</param>
        ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the 
        ''' event data.</param>
        ''' <remarks></remarks>
        Private Sub cmdIncreaseIndent_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdIncreaseIndent.Click

            ' Refreshed so that Decrease follows the new indent and is enabled once it is above 0.
            IncreaseIndent()
            Me.SetToolbarAvailability()

        End Sub
        ''' <summary>
        ''' Handles the Click event of the cmdDecreaseIndent button.
        ''' </summary>
        ''' <param name="sender">The source of the event.</param>
        ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the 
        ''' event data.</param>
        ''' <remarks></remarks>
        Private Sub cmdDecreaseIndent_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDecreaseIndent.Click

            DecreaseIndent()
            Me.SetToolbarAvailability()

        End Sub
        ''' <summary>
        ''' Handles the Click event of the cmdAlignLeft button.
        ''' </summary>
        ''' <param name="sender">The source of the event.</param>
        ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the 
        ''' event data.</param>
        ''' <remarks></remarks>
        Private Sub cmdAlignLeft_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAlignLeft.Click

            FormatAlignment(HorizontalAlignment.Left)

        End Sub
        ''' <summary>
        ''' Handles the Click event of the cmdAlignCenter button.
        ''' </summary>
        ''' <param name="sender">The source of the event.</param>
        ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the 
        ''' event data.</param>
        ''' <remarks></remarks>
        Private Sub cmdAlignCenter_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAlignCenter.Click

            FormatAlignment(HorizontalAlignment.Center)

        End Sub
        ''' <summary>
        ''' Handles the Click event of the cmdAlignRight button.
        ''' </summary>
        ''' <param name="sender">The source of the event.</param>
        ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the 
        ''' event data.</param>
        ''' <remarks></remarks>
        Private Sub cmdAlignRight_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAlignRight.Click

            FormatAlignment(HorizontalAlignment.Right)

        End Sub
        ''' <summary>
        ''' Handles the GotFocus event of the cboSize control.
        ''' </summary>
        ''' <param name="sender">The source of the event.</param>
        ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the 
        ''' event data.</param>
        ''' <remarks></remarks>
        Private Sub cboSize_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles cboSize.GotFocus

            Try

                ' Focus arrived in this combo within the grace period, so the active box is kept
                ' and the size chosen here still reaches it.
                _tmLostFocus.Enabled = False

            Catch ex As Exception

            End Try

        End Sub
        ''' <summary>
        ''' Handles the LostFocus event of the cboSize control.
        ''' </summary>
        ''' <param name="sender">The source of the event.</param>
        ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the 
        ''' event data.</param>
        ''' <remarks></remarks>
        Private Sub cboSize_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles cboSize.LostFocus

            ' Leaving a combo starts the same countdown as leaving the box. Focus returning to
            ' either combo stops it again.
            Me.LosingFocus = True

        End Sub
        ''' <summary>
        ''' Handles the SelectedIndexChanged event of the cboSize control.
        ''' </summary>
        ''' <param name="sender">The source of the event.</param>
        ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the 
        ''' event data.</param>
        ''' <remarks></remarks>
        Private Sub cboSize_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboSize.SelectedIndexChanged

            Try
                If _ActiveRichTextControl Is Nothing Then Exit Sub
                If _settingFontCombos = True Then Exit Sub
                If Not (_ActiveRichTextControl.SelectionFont Is Nothing) Then
                    ' Text that CSng cannot parse, including empty text, throws and is swallowed
                    ' by the Catch, leaving the font unchanged. The Equals check makes the handler
                    ' a no-op when the size already matches, so this handler and the TextChanged
                    ' one do not both rebuild the font for one change.
                    If Not (_ActiveRichTextControl.SelectionFont.Size.Equals(CSng(cboSize.Text))) Then
                        _ActiveRichTextControl.SelectionFont = FormatSelectedFont(_ActiveRichTextControl.SelectionFont.Name, _
                            CSng(cboSize.Text), _ActiveRichTextControl.SelectionFont.Style)
                    End If
                Else
                    ' With a mixed-font selection, the whole selection gets the font and size
                    ' shown in the combos in regular style, which drops any bold or italic it had.
                    _ActiveRichTextControl.SelectionFont = New Font(cboFonts.Text, CSng(cboSize.Text), FontStyle.Regular)
                End If
            Catch ex As Exception

            End Try

        End Sub
        Private Sub cboSize_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboSize.TextChanged

            Try
                If _ActiveRichTextControl Is Nothing Then Exit Sub
                If _settingFontCombos = True Then Exit Sub
                If Not (_ActiveRichTextControl.SelectionFont Is Nothing) Then
                    ' Mirrors cboSize_SelectedIndexChanged, including the equality check that
                    ' keeps the second of the two events from reapplying the font.
                    If Not (_ActiveRichTextControl.SelectionFont.Size.Equals(CSng(cboSize.Text))) Then
                        _ActiveRichTextControl.SelectionFont = FormatSelectedFont(_ActiveRichTextControl.SelectionFont.Name, _
                            CSng(cboSize.Text), _ActiveRichTextControl.SelectionFont.Style)
                    End If
                Else
                    _ActiveRichTextControl.SelectionFont = New Font(cboFonts.Text, CSng(cboSize.Text), FontStyle.Regular)
                End If
            Catch ex As Exception

            End Try

        End Sub
        ''' <summary>
        ''' Handles the GotFocus event of the cboFonts control.
        ''' </summary>
        ''' <param name="sender">The source of the event.</param>
        ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the 
        ''' event data.</param>
        ''' <remarks></remarks>
        Private Sub cboFonts_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles cboFonts.GotFocus

            Try

                ' Focus arrived in this combo within the grace period, so the active box is kept
                ' and the font chosen here still reaches it.
                _tmLostFocus.Enabled = False

            Catch ex As Exception

            End Try

        End Sub
        ''' <summary>
        ''' Handles the LostFocus event of the cboFonts control.
        ''' </summary>
        ''' <param name="sender">The source of the event.</param>
        ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the 
        ''' event data.</param>
        ''' <remarks></remarks>
        Private Sub cboFonts_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles cboFonts.LostFocus

            Me.LosingFocus = True

        End Sub
        ''' <summary>
        ''' Handles the SelectedIndexChanged event of the cboFonts control.
        ''' </summary>
        ''' <param name="sender">The source of the event.</param>
        ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the 
        ''' event data.</param>
        ''' <remarks></remarks>
        Private Sub cboFonts_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboFonts.SelectedIndexChanged

            Try
                If _ActiveRichTextControl Is Nothing Then Exit Sub
                If _settingFontCombos = True Then Exit Sub
                If Not (_ActiveRichTextControl.SelectionFont Is Nothing) Then
                    If Not (_ActiveRichTextControl.SelectionFont.Name.Equals(cboFonts.Text)) Then
                        ' Replaces only the family and keeps the size and the styles the new
                        ' family supports. A family name that is not installed makes FontFamily
                        ' throw, and the Catch below leaves the selection as it was.
                        _ActiveRichTextControl.SelectionFont = FormatSelectedFont(cboFonts.Text, _ActiveRichTextControl.SelectionFont.Size, _
                            _ActiveRichTextControl.SelectionFont.Style)
                    End If
                Else
                    _ActiveRichTextControl.SelectionFont = New Font(cboFonts.Text, CSng(cboSize.Text), FontStyle.Regular)
                End If
                ' Called with the default value, which disables the style buttons. Only a later
                ' SelectionChanged enables them again for the new family.
                SetToolbarAvailability()
            Catch ex As Exception

            End Try

        End Sub
        ''' <summary>
        ''' Handles the <see cref="System.Windows.Forms.ToolStripItem">ToolStripItem.Click</see> event.
        ''' </summary>
        ''' <param name="sender">The source of the event.</param>
        ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the 
        ''' event data.</param>
        ''' <remarks></remarks>
        Private Sub cmdBold_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdBold.Click

            Bold()

        End Sub
        ''' <summary>
        ''' Handles the <see cref="System.Windows.Forms.ToolStripItem">ToolStripItem.Click</see> event.
        ''' </summary>
        ''' <param name="sender">The source of the event.</param>
        ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the 
        ''' event data.</param>
        ''' <remarks></remarks>
        Private Sub cmdItalic_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdItalic.Click

            Italic()

        End Sub
        ''' <summary>
        ''' Handles the <see cref="System.Windows.Forms.ToolStripItem">ToolStripItem.Click</see> event.
        ''' </summary>
        ''' <param name="sender">The source of the event.</param>
        ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the 
        ''' event data.</param>
        ''' <remarks></remarks>
        Private Sub cmdUnderline_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdUnderline.Click

            Underline()

        End Sub
        ''' <summary>
        ''' Handles the <see cref="System.Windows.Forms.ToolStripItem">ToolStripItem.Click</see> event.
        ''' </summary>
        ''' <param name="sender">The source of the event.</param>
        ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the 
        ''' event data.</param>
        ''' <remarks></remarks>
        Private Sub cmdStrikeout_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdStrikeout.Click

            ' Toggles Strikeout through the same FormatFontStyle rule used by Bold.
            Me._ActiveRichTextControl.SelectionFont = New Font(_ActiveRichTextControl.SelectionFont, _
                FormatFontStyle(_ActiveRichTextControl.SelectionFont.Name, FontStyle.Strikeout))

        End Sub
        ''' <summary>
        ''' Handles the <see cref="System.Windows.Forms.ToolStripItem">ToolStripItem.Click</see> event.
        ''' </summary>
        ''' <param name="sender">The source of the event.</param>
        ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the 
        ''' event data.</param>
        ''' <remarks></remarks>
        Private Sub cmdColor_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdColor.Click

            ' The local copy holds the target while the modal dialog is open. If the lost-focus
            ' timer clears the field in the meantime, the chosen colour still reaches the box that
            ' was active at the click.
            Dim rtb As System.Windows.Forms.RichTextBox = _ActiveRichTextControl
            If Not rtb Is Nothing Then
                With Me._ColorDialog
                    ' The dialog opens on the selection's current colour.
                    .Color = rtb.SelectionColor
                    If (.ShowDialog = DialogResult.OK) Then
                        FormatColor(rtb, .Color)
                    End If
                End With
            End If

        End Sub
        ''' <summary>
        ''' Handles the SelectionChanged event of the rtfEditor control.
        ''' </summary>
        ''' <param name="sender">The source of the event.</param>
        ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the 
        ''' event data.</param>
        ''' <remarks></remarks>
        Private Sub rtfEditor_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _ActiveRichTextControl.SelectionChanged

            ' SelectionFont is Nothing when the selection spans more than one font. In that case
            ' the combos keep their previous values and the style buttons are disabled.
            If Not (_ActiveRichTextControl.SelectionFont Is Nothing) Then
                ' Set before the combos are written so that their change handlers exit early
                ' instead of applying the selection's own font back to it. It is cleared only
                ' after SetToolbarAvailability, so the assignments must stay between these two
                ' lines.
                _settingFontCombos = True
                cboFonts.Text = _ActiveRichTextControl.SelectionFont.Name
                cboSize.Text = _ActiveRichTextControl.SelectionFont.Size.ToString
                ' True is the only value that enables the style buttons, and it is passed only
                ' here, where SelectionFont is known to be non-null.
                SetToolbarAvailability(True)
                _settingFontCombos = False
            Else
                SetToolbarAvailability()
            End If

        End Sub
        ''' <summary>
        ''' Handles the <see cref="System.Windows.Forms.ToolStripItem">ToolStripItem.Click</see> event.
        ''' </summary>
        ''' <param name="sender">The source of the event.</param>
        ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the 
        ''' event data.</param>
        ''' <remarks></remarks>
        Private Sub cmdPicture_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdPicture.Click

            ' The local copy keeps the target across the modal file dialog, as in cmdColor_Click.
            Dim rtb As System.Windows.Forms.RichTextBox = _ActiveRichTextControl
            If Not rtb Is Nothing Then
                If (Me.brwImage.ShowDialog = DialogResult.OK) Then
                    InsertImageIntoRTF(rtb, Me.brwImage.FileName)
                End If
            End If

        End Sub
        ''' <summary>
        ''' Handles the <see cref="System.Windows.Forms.ToolStripItem">ToolStripItem.Click</see> event.
        ''' </summary>
        ''' <param name="sender">The source of the event.</param>
        ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the 
        ''' event data.</param>
        ''' <remarks></remarks>
        Private Sub cmdBullets_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdBullets.Click

            _ActiveRichTextControl.SelectionBullet = Not _ActiveRichTextControl.SelectionBullet

        End Sub
        ''' <summary>
        ''' Disables all the buttons.
        '''</summary>
        ''' <remarks></remarks>
        Private Sub DisableAll()

            Dim tsi As ToolStripItem
            For Each tsi In Me.Items
                ' Uses an exact type match, so separators keep their state while everything else,
                ' combos included, is disabled.
                If tsi.GetType IsNot GetType(ToolStripSeparator) Then tsi.Enabled = False
            Next

        End Sub
        ''' <summary>
        ''' Sets the per-button enabled status.
        ''' </summary>
        ''' <param name="EnableFontRelatedButtons"></param>
        ''' <remarks>This method should be called by the object that is hosting the toolstrip whenever
        ''' the contents of the RTF control changes (e.g. when a user moves the cursor within the RTF
        ''' control).</remarks>
        Private Sub SetToolbarAvailability(Optional ByVal EnableFontRelatedButtons As Boolean = False)

            ' With no active box, every item except separators is disabled and nothing below runs,
            ' so the tooltips keep their last text.
            If _ActiveRichTextControl Is Nothing Then
                Me.DisableAll()
                Exit Sub
            End If
            ' The Nothing case has already returned, so this is always True here. The font, size,
            ' indent, bullet, colour, picture and alignment controls are therefore enabled
            ' whenever a box is active.
            Dim CurrentRtfRetainsFocus As Boolean = _ActiveRichTextControl IsNot Nothing
            Dim kcv As New KeysConverter

            Me.cmdUndo.Enabled = _ActiveRichTextControl.CanUndo
            Me.cmdRedo.Enabled = _ActiveRichTextControl.CanRedo
            ' Decrease stays disabled at indent 0 because DecreaseIndent never goes below 0.
            Me.cmdDecreaseIndent.Enabled = _ActiveRichTextControl.SelectionIndent <> 0

            Me.cboFonts.Enabled = CurrentRtfRetainsFocus
            Me.cboSize.Enabled = CurrentRtfRetainsFocus
            Me.cmdIncreaseIndent.Enabled = CurrentRtfRetainsFocus
            Me.cmdBullets.Enabled = CurrentRtfRetainsFocus
            Me.cmdColor.Enabled = CurrentRtfRetainsFocus
            Me.cmdPicture.Enabled = CurrentRtfRetainsFocus
            Me.cmdAlignLeft.Enabled = CurrentRtfRetainsFocus
            Me.cmdAlignCenter.Enabled = CurrentRtfRetainsFocus
            Me.cmdAlignRight.Enabled = CurrentRtfRetainsFocus

            If CurrentRtfRetainsFocus Then
                ' The active box must implement IRichTextFormatting, because for a plain
                ' RichTextBox this CType throws InvalidCastException. The key is appended to the
                ' stored base text, not to the current tooltip, so repeated calls give "Bold
                ' (Ctrl+B)" once instead of stacking the suffix.
                Me.cmdBold.ToolTipText = Me.BoldTooltipText & " (" & kcv.ConvertToString(CType(_ActiveRichTextControl, IRichTextFormatting).BoldKey) & ")"
                Me.cmdItalic.ToolTipText = Me.ItalicTooltipText & " (" & kcv.ConvertToString(CType(_ActiveRichTextControl, IRichTextFormatting).ItalicKey) & ")"
                Me.cmdUnderline.ToolTipText = Me.UnderlineTooltipText & " (" & kcv.ConvertToString(CType(_ActiveRichTextControl, IRichTextFormatting).UnderlineKey) & ")"
            End If
            ' True enables the four style buttons according to the faces of the selection's family
            ' and needs SelectionFont to be non-null. False, the default, disables them.
            If EnableFontRelatedButtons = True Then
                Me.SetToolbarStyleButtons(_ActiveRichTextControl.SelectionFont.Name)
            Else
                Me.cmdBold.Enabled = False
                Me.cmdItalic.Enabled = False
                Me.cmdUnderline.Enabled = False
                Me.cmdStrikeout.Enabled = False
            End If

        End Sub
        ''' <summary>
        ''' Sets the per-button enabled status for Bold, Italic, Underline, and Strikeout.
        ''' </summary>
        ''' <param name="FontName"></param>
        ''' <remarks></remarks>
        Private Sub SetToolbarStyleButtons(ByVal FontName As String)

            ' FontFamily throws ArgumentException for a name that is not installed. The family is
            ' disposed once the four checks are done.
            Dim ffam As New FontFamily(FontName)
            Me.cmdBold.Enabled = ffam.IsStyleAvailable(FontStyle.Bold)
            Me.cmdItalic.Enabled = ffam.IsStyleAvailable(FontStyle.Italic)
            Me.cmdUnderline.Enabled = ffam.IsStyleAvailable(FontStyle.Underline)
            Me.cmdStrikeout.Enabled = ffam.IsStyleAvailable(FontStyle.Strikeout)
            ffam.Dispose()

        End Sub
        ''' <summary>
        ''' This is a method which aids in applying Italic, Bold or Underline to our
        ''' RTB. Neat, huh?
        ''' </summary>
        ''' <param name="FontName">The name of the font to used as the basis for choosing a 
        ''' styling.</param>
        ''' <param name="Style">The field of styles (Bold, Italic, Underline)</param>
        ''' <returns>Style Bit field of selected styles. Bitwise OR them together.</returns>
        ''' <remarks></remarks>
        Private Function FormatFontStyle(ByVal FontName As String, ByVal Style As FontStyle) As FontStyle

            ' Toggles Style on the current selection font and keeps every other style it already
            ' has, limited to the faces this family offers. For example, a Bold and Underline
            ' selection with Style = Bold gives Underline, and an Underline selection with Style =
            ' Bold gives Bold Or Underline. The result goes straight into New Font, so every bit
            ' it holds must name a face the family has.
            Dim fntFamily As New FontFamily(FontName)
            Dim curFont As Font = _ActiveRichTextControl.SelectionFont
            ' Nothing converts to 0, which is FontStyle.Regular, so the styles OR-ed in below
            ' start from plain text.
            Dim fs As FontStyle = Nothing              ' buid resulting style.

            ' A family with no regular face cannot build a font with style 0. The result is
            ' therefore seeded with the first style the family does have, tried in the order
            ' Italic, Bold, Underline, Strikeout. Nothing below removes the seed, so in a family
            ' whose only face is bold, toggling Bold still returns Bold.
            If Not (fntFamily.IsStyleAvailable(FontStyle.Regular)) Then
                If fntFamily.IsStyleAvailable(FontStyle.Italic) Then
                    fs = FontStyle.Italic
                ElseIf fntFamily.IsStyleAvailable(FontStyle.Bold) Then
                    fs = FontStyle.Bold
                ElseIf fntFamily.IsStyleAvailable(FontStyle.Underline) Then
                    fs = FontStyle.Underline
                ElseIf fntFamily.IsStyleAvailable(FontStyle.Strikeout) Then
                    fs = FontStyle.Strikeout
                End If
            End If
            ' The first branch keeps Bold when the selection has it and another style is being
            ' toggled. The second adds Bold when Bold itself is toggled on. Toggling Bold off
            ' matches neither branch, so the bit is dropped unless the seed above set it. The
            ' three blocks below follow the same pattern.
            If fntFamily.IsStyleAvailable(FontStyle.Bold) AndAlso _
                curFont.Bold AndAlso Style <> FontStyle.Bold Then
                fs = fs Or FontStyle.Bold
            ElseIf fntFamily.IsStyleAvailable(FontStyle.Bold) AndAlso Style = FontStyle.Bold AndAlso Not curFont.Bold Then
                fs = fs Or FontStyle.Bold
            End If
            If fntFamily.IsStyleAvailable(FontStyle.Italic) AndAlso _
                curFont.Italic AndAlso Style <> FontStyle.Italic Then
                fs = fs Or FontStyle.Italic
            ElseIf fntFamily.IsStyleAvailable(FontStyle.Italic) AndAlso Style = FontStyle.Italic AndAlso Not curFont.Italic Then
                fs = fs Or FontStyle.Italic
            End If
            If fntFamily.IsStyleAvailable(FontStyle.Underline) AndAlso _
                curFont.Underline AndAlso Style <> FontStyle.Underline Then
                fs = fs Or FontStyle.Underline
            ElseIf fntFamily.IsStyleAvailable(FontStyle.Underline) AndAlso Style = FontStyle.Underline AndAlso Not curFont.Underline Then
                fs = fs Or FontStyle.Underline
            End If
            If fntFamily.IsStyleAvailable(FontStyle.Strikeout) AndAlso _
                curFont.Strikeout AndAlso Style <> FontStyle.Strikeout Then
                fs = fs Or FontStyle.Strikeout
            ElseIf fntFamily.IsStyleAvailable(FontStyle.Strikeout) AndAlso Style = FontStyle.Strikeout AndAlso Not curFont.Strikeout Then
                fs = fs Or FontStyle.Strikeout
            End If

            curFont = Nothing
            fntFamily.Dispose()
            Return fs

        End Function
        ''' <summary>
        ''' Formats the currently selected text to the specified color.
        ''' </summary>
        ''' <param name="rtfControl">The RTF control to format.</param>
        ''' <param name="Color">The color to set the foreground of the selection to.</param>
        ''' <remarks></remarks>
        Private Sub FormatColor(ByVal rtfControl As System.Windows.Forms.RichTextBox, ByVal Color As Color)

            rtfControl.SelectionColor = Color

        End Sub
        ''' <summary>
        ''' Safely adds the style of bold, underline, strikeout and italic to the current font given
        ''' the font name and size.  Old formatting is retained.
        ''' </summary>
        ''' <param name="FontName">The name of the font to return.  This font must exist.</param>
        ''' <param name="Size">The size the font.</param>
        ''' <param name="CurrentStyle">The current style of the font.</param>
        ''' <returns>A <see cref="System.Drawing.Font">Font</see>.</returns>
        ''' <remarks>If FontName doesn't exist - this method will CRASH!</remarks>
        Private Function FormatSelectedFont(ByVal FontName As String, ByVal Size As Single, ByVal CurrentStyle As FontStyle) As Font

            ' Nothing is toggled here. Every style the selection font already has is carried over,
            ' except those the target family lacks. For example, Bold Italic text moved to a
            ' family with no italic face comes back Bold.
            Dim fntFamily As New FontFamily(FontName)
            Dim curFont As Font = _ActiveRichTextControl.SelectionFont
            Dim fs As FontStyle = Nothing                                 ' buid resulting style.

            If Not (fntFamily.IsStyleAvailable(FontStyle.Regular)) Then
                If fntFamily.IsStyleAvailable(FontStyle.Italic) Then
                    fs = FontStyle.Italic
                ElseIf fntFamily.IsStyleAvailable(FontStyle.Bold) Then
                    fs = FontStyle.Bold
                ElseIf fntFamily.IsStyleAvailable(FontStyle.Underline) Then
                    fs = FontStyle.Underline
                ElseIf fntFamily.IsStyleAvailable(FontStyle.Strikeout) Then
                    fs = FontStyle.Strikeout
                End If
            End If
            If fntFamily.IsStyleAvailable(FontStyle.Bold) AndAlso curFont.Bold Then
                fs = fs Or FontStyle.Bold
            End If
            If (fntFamily.IsStyleAvailable(FontStyle.Italic) AndAlso curFont.Italic) Then
                fs = fs Or FontStyle.Italic
            End If
            If (fntFamily.IsStyleAvailable(FontStyle.Underline) AndAlso curFont.Underline) Then
                fs = fs Or FontStyle.Underline
            End If
            If (fntFamily.IsStyleAvailable(FontStyle.Strikeout) AndAlso curFont.Strikeout) Then
                fs = fs Or FontStyle.Strikeout
            End If

            curFont = Nothing
            fntFamily.Dispose()
            ' Size is in points, the Font default unit, so choosing "14" in cboSize gives 14-point
            ' text.
            Return New Font(FontName, Size, fs)

        End Function
        ''' <summary>
        ''' Inserts an image into the richtext box (RTF specific) using the clipboard.
        ''' </summary>
        ''' <param name="rtfControl">The RTF Control to place our graphic</param>
        ''' <param name="imgPath">The path to the image to place in the richtext control</param>
        ''' <remarks></remarks>
        Private Sub InsertImageIntoRTF(ByVal rtfControl As System.Windows.Forms.RichTextBox, ByVal imgPath As String)

            ' FromFile keeps the image file open while the image exists, so it is copied into bmp
            ' and released at once. bmp is not disposed, since the clipboard may keep it. The
            ' picture travels through the clipboard, so whatever the user had copied is replaced
            ' even when CanPaste refuses the bitmap format and nothing is inserted.
            Dim bmp As Bitmap
            Using img As Image = System.Drawing.Bitmap.FromFile(imgPath)
                bmp = New Bitmap(img)
            End Using
            Dim frmt As DataFormats.Format = DataFormats.GetFormat(DataFormats.Bitmap)

            Clipboard.SetImage(bmp)
            If rtfControl.CanPaste(frmt) Then
                rtfControl.Paste(frmt)
            End If

        End Sub
        ''' <summary>
        ''' Populates our combo box with the installed fonts.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub PopulateFonts(Optional ByVal DefaultFont As String = "Arial")

            Dim inst_font_collection As New InstalledFontCollection
            Dim inst_font_family As FontFamily

            cboFonts.Items.Clear()
            For Each inst_font_family In inst_font_collection.Families
                cboFonts.Items.Add(inst_font_family.Name.Trim)
            Next inst_font_family
            ' This default shows only until the first SelectionChanged copies the selection's font
            ' into the combo.
            cboFonts.Text = DefaultFont

        End Sub
        ''' <summary>
        ''' Populates our comobo box with sizes.
        ''' </summary>
        ''' <remarks>The sizes are hard coded here.</remarks>
        Private Sub PopulateSizes(Optional ByVal DefaultSize As Single = 9)

            With cboSize.Items
                .Clear()
                ' These entries are read back with CSng, so each must stay a plain number in
                ' points.
                .Add("8")
                .Add("9")
                .Add("10")
                .Add("11")
                .Add("12")
                .Add("14")
                .Add("16")
                .Add("18")
                .Add("20")
                .Add("22")
                .Add("24")
                .Add("26")
                .Add("28")
                .Add("36")
                .Add("48")
                .Add("72")
            End With
            ' With the default of 9 this shows "9", which is one of the listed sizes.
            cboSize.Text = DefaultSize.ToString

        End Sub
        ''' <summary>
        ''' Sets the alignment of the current selection in our rich text box control.
        ''' </summary>
        ''' <param name="Alignment">The <see cref="System.Windows.Forms.HorizontalAlignment">HorizontalAlignment</see> 
        ''' enumeration.</param>
        ''' <remarks></remarks>
        Private Sub FormatAlignment(ByVal Alignment As HorizontalAlignment)

            _ActiveRichTextControl.SelectionAlignment = Alignment

        End Sub
        ''' <summary>
        ''' Increases the current indention for the selection in our RTB control.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub IncreaseIndent()

            ' SelectionIndent is in pixels, and each click moves the selection 20 further right,
            ' for example 0 to 20 to 40.
            _ActiveRichTextControl.SelectionIndent += 20

        End Sub
        ''' <summary>
        ''' Decreases the current indention for the selection in our RTB control.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub DecreaseIndent()

            ' Keeps the indent non-negative. From 30, one click gives 10, and the next click is
            ' ignored because 10 - 20 is below 0.
            If (_ActiveRichTextControl.SelectionIndent - 20) >= 0 Then
                _ActiveRichTextControl.SelectionIndent -= 20
            End If

        End Sub
#End Region

        ''' <summary>
        ''' Based on the settings of the individial Show... boolean properties
        ''' this function will appropriately show/hide the correct buttons/separators.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub SetButtonAvailabilityViaShowProperties()

            ' Only Visible is set here. Enabled is managed separately by SetToolbarAvailability
            ' and DisableAll, so visibility and availability change independently.
            Me.cmdAlignLeft.Visible = _ShowAlignButtons
            Me.cmdAlignCenter.Visible = _ShowAlignButtons
            Me.cmdAlignRight.Visible = _ShowAlignButtons
            ' sepOne comes just before the align buttons in the item order, so it is shown and
            ' hidden with them.
            Me.sepOne.Visible = _ShowAlignButtons

            Me.cmdBold.Visible = _ShowBold

            Me.cmdBullets.Visible = _ShowBullet
            ' sepFive comes before both the indent buttons and cmdBullets, so it hides only when
            ' ShowBullet and ShowIndentions are both False. sepThree and sepFour follow no Show
            ' property.
            Me.sepFive.Visible = _ShowBullet Or _ShowIndentions

            Me.cmdColor.Visible = _ShowColorChange

            Me.cboFonts.Visible = _ShowFont

            Me.cboSize.Visible = _ShowFontSize

            Me.cmdIncreaseIndent.Visible = _ShowIndentions
            Me.cmdDecreaseIndent.Visible = _ShowIndentions
            Me.sepFive.Visible = _ShowIndentions Or _ShowBullet

            Me.cmdPicture.Visible = _ShowInsertPicture

            Me.cmdItalic.Visible = _ShowItalic

            Me.cmdStrikeout.Visible = _ShowStrikeThru

            Me.cmdUnderline.Visible = _ShowUnderline

            Me.cmdUndo.Visible = _ShowUndoRedo
            Me.cmdRedo.Visible = _ShowUndoRedo
            ' sepTwo comes just before cmdUndo, so it is shown and hidden with Undo and Redo.
            Me.sepTwo.Visible = _ShowUndoRedo

        End Sub

    End Class

End Namespace
