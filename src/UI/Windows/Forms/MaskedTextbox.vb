' A masked text box that can be bound to a business object through IBusinessBindable and that
' paints its own text while disabled, so the disabled colors can follow the application theme.
' Binding settings are plain fields for the binding code to read. The business object is defaulted
' lazily on its first read, and the control registers itself with each object assigned at run
' time. After creation, OnEnabledChanged turns the UserPaint style on whenever the control is
' disabled. OnPaint then rebuilds the draw colors through SetThemeProperties and draws the display
' text itself, and a theme change only invalidates so the next paint picks up the new colors.
#Region "Imports"
Imports System.ComponentModel
Imports System.ComponentModel.Design

Imports VelmeNex.StrataFrame.Business
#End Region

Namespace UI.Windows.Forms

    <ToolboxBitmap(GetType(System.Windows.Forms.MaskedTextBox))>
    Public Class MaskedTextbox
        Inherits System.Windows.Forms.MaskedTextBox
        Implements IBusinessBindable
        Implements IInitializeBusinessObject
        Implements UI.IThemeChangedWatcher

#Region "Declarations"

        Private Const TEXT_APPEAR As String = "StrataFrame: Appearance"

        'IBusinessBindable
        Private _BusinessObject As BusinessLayer
        Private _BindingField As String = ""
        Private _BindingFormat As String = ""
        Private _BindingProperty As String = "Text"
        Private _IgnoreManageUIReadOnlyState As Boolean = False
        ''' <summary>
        ''' Set before the first defaulting attempt in the BusinessObject getter, so defaulting runs
        ''' at most once until BusinessObjectEvaluated clears it again.
        ''' </summary>
        Private _BusinessObjectEvaluated As Boolean = False
        Private _BindingUpdateMode As System.Windows.Forms.DataSourceUpdateMode = DataSourceUpdateMode.OnPropertyChanged

        'Additional Declarations
        Private _OrgBackColor As Color
        ''' <summary>
        ''' Designer colors for the disabled state. SetDrawingProperties copies them into the draw
        ''' colors, and an active theme may then replace those copies.
        ''' </summary>
        Private _DisabledBackColor As Color = Color.White
        Private _DisabledForeColor As Color = Color.FromArgb(70, 70, 70)

        'Theme variables
        Private _ThemeSupport As ApplicationThemeSupport = ApplicationThemeSupport.Default
        ''' <summary>
        ''' The colors OnPaint actually uses, rebuilt on every paint by SetThemeProperties and never
        ''' read from anywhere else.
        ''' </summary>
        Private _DrawDisabledBackColor As Color
        Private _DrawDisabledForeColor As Color
        ''' <summary>
        ''' Stays False until OnCreateControl, so no paint-style switching happens before the native
        ''' control exists.
        ''' </summary>
        Private _AllowUserDraw As Boolean = False

        Private _ControlSourceUpdateMode As System.Windows.Forms.ControlUpdateMode = System.Windows.Forms.ControlUpdateMode.OnPropertyChanged

#End Region

#Region "New"

        Public Sub New()
            ' Hands this control to ApplicationTheme's theme-changed collection;
            ' OnApplicationThemeChanged, the IThemeChangedWatcher member, is the matching
            ' callback.
            ApplicationTheme.AddControlToThemeChangedCollection(Me)
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' Designer hook: ThemeSupport is written only when it differs from Default, and
        ''' ResetThemeSupport restores Default and repaints.
        ''' </summary>
        Private Function ShouldSerializeThemeSupport() As Boolean
            Return _ThemeSupport <> ApplicationThemeSupport.Default
        End Function
        Private Sub ResetThemeSupport()
            _ThemeSupport = ApplicationThemeSupport.Default
            Me.Invalidate()
        End Sub

        ''' <summary>
        ''' True only when the mode differs from OnPropertyChanged, the field's initial value, which
        ''' ResetBindingUpdateMode restores.
        ''' </summary>
        Private Function ShouldSerializeBindingUpdateMode() As Boolean Implements IBusinessBindable.ShouldSerializeBindingUpdateMode
            Return _BindingUpdateMode <> DataSourceUpdateMode.OnPropertyChanged
        End Function

        Private Sub ResetBindingUpdateMode() Implements IBusinessBindable.ResetBindingUpdateMode
            _BindingUpdateMode = DataSourceUpdateMode.OnPropertyChanged
        End Sub

        ''' <summary>
        ''' Hidden from designer serialization, so a value chosen in the designer is not written to
        ''' the form's code and must be set in code to persist. It only shows while disabled, and
        ''' only when ThemeSupport is None or the theme is Default; otherwise theme colors win.
        ''' </summary>
        <Category(TEXT_APPEAR),
         Description("The back color when the control is disabled."),
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property DisabledBackColor() As Color
            Get
                Return _DisabledBackColor
            End Get
            Set(ByVal value As Color)
                _DisabledBackColor = value
            End Set
        End Property

        <Category(TEXT_APPEAR),
         Description("The fore color when the control is disabled."),
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property DisabledForeColor() As Color
            Get
                Return _DisabledForeColor
            End Get
            Set(ByVal value As Color)
                _DisabledForeColor = value
            End Set
        End Property

        <Category("StrataFrame: Framework"),
         Description("Determines how the data source will be updated from the interaction with the control.")>
        Public Property DataSourceUpdateMode() As System.Windows.Forms.DataSourceUpdateMode Implements IBusinessBindable.BindingUpdateMode
            Get
                Return _BindingUpdateMode
            End Get
            Set(ByVal value As System.Windows.Forms.DataSourceUpdateMode)
                _BindingUpdateMode = value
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

        Public Property BusinessObject() As Business.BusinessLayerBase Implements IBusinessBindable.BusinessObject
            Get

                ' On the first read, the field goes to DefaultBusinessObjectToFormPrimary together
                ' with the design-mode flag and any designer host from GetService. Because the
                ' flag is set before the call and any exception is swallowed, a failed attempt is
                ' not repeated on later reads; clearing BusinessObjectEvaluated allows one more.
                If _BusinessObjectEvaluated = False Then

                    _BusinessObjectEvaluated = True

                    Try
                        'set the default BO
                        Business.BusinessBasics.DefaultBusinessObjectToFormPrimary(Me.DesignMode, _BusinessObject, CType( _
                                    GetService(GetType(IDesignerHost)), IDesignerHost))
                    Catch ex As Exception
                    End Try

                End If

                Return _BusinessObject
            End Get
            Set(ByVal value As Business.BusinessLayerBase)
                ' Clearing or replacing the business object unregisters this control from the previous one.
                If _BusinessObject IsNot Nothing AndAlso value IsNot _BusinessObject Then
                    _BusinessObject.RemoveFromListOfBoundControls(Me)
                End If

                ' Only a run-time control joins the new object's bound-control list; in the
                ' designer the object is just stored.
                If Not DesignMode AndAlso Not value Is Nothing Then
                    value.AddToListOfBoundControls(Me)
                End If

                _BusinessObject = value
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

        <Category("StrataFrame: Framework"),
         DefaultValue(False),
         Description("If True, the control will ignore that auto manage editing state of the business object." & _
                     "  The control will not be automatically enabled/disabled by the business object.")>
        Public Property IgnoreManageUIReadOnlyState() As Boolean Implements IBusinessBindable.IgnoreManageUIReadOnlyState
            Get
                Return _IgnoreManageUIReadOnlyState
            End Get
            Set(ByVal value As Boolean)
                _IgnoreManageUIReadOnlyState = value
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

#End Region

#Region "Appearance"
#End Region

#Region "Theme Support"

        <Category("StrataFrame: Application Theme"),
         Description("Determines how the control will support the application theme.")>
        Public Overridable Property ThemeSupport() As ApplicationThemeSupport
            Get
                Return _ThemeSupport
            End Get
            Set(ByVal value As ApplicationThemeSupport)
                _ThemeSupport = value
                Me.Invalidate()
            End Set
        End Property

        Public Property BindingEditable() As Boolean Implements IBusinessBindable.BindingEditable
            Get
                Return Me.Enabled
            End Get
            Set(ByVal value As Boolean)

                ' Disabling stores the current BackColor and shows ControlLightLight; enabling
                ' puts back the color stored by the last disable. Setting Enabled afterwards
                ' raises OnEnabledChanged, which switches user painting on or off.
                If value = False Then
                    _OrgBackColor = Me.BackColor
                    Me.BackColor = SystemColors.ControlLightLight
                Else
                    Me.BackColor = _OrgBackColor
                End If

                Me.Enabled = value
            End Set
        End Property

        ''' <summary>
        ''' Exposed through IInitializeBusinessObject so outside code can mark defaulting as done,
        ''' or clear the flag so the BusinessObject getter tries again.
        ''' </summary>
        Public Property BusinessObjectEvaluated() As Boolean Implements IInitializeBusinessObject.BusinessObjectEvaluated
            Get
                Return _BusinessObjectEvaluated
            End Get
            Set(ByVal value As Boolean)
                _BusinessObjectEvaluated = value
            End Set
        End Property

#End Region

#Region "Control Source"

        ''' <summary>
        ''' Kept for the binding code; the ShouldSerialize and Reset members below treat
        ''' OnPropertyChanged as the default.
        ''' </summary>
        Public Property ControlSourceUpdateMode() As System.Windows.Forms.ControlUpdateMode Implements UI.IBusinessBindable.ControlSourceUpdateMode
            Get
                Return _ControlSourceUpdateMode
            End Get
            Set(ByVal Value As System.Windows.Forms.ControlUpdateMode)
                _ControlSourceUpdateMode = Value
            End Set
        End Property

        Private Sub ResetControlSourceUpdateMode()
            _ControlSourceUpdateMode = System.Windows.Forms.ControlUpdateMode.OnPropertyChanged
        End Sub

        Private Function ShouldSerializeControlSourceUpdateMode() As Boolean
            Return (_ControlSourceUpdateMode <> System.Windows.Forms.ControlUpdateMode.OnPropertyChanged)
        End Function

#End Region

#Region "Event Handlers"

        Private Sub HandleApplicationThemeChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        End Sub

#End Region

#Region "Methods"


        Private Sub SetDrawingProperties()

            ' Starts the draw colors from the designer values each time; SetThemeProperties may
            ' then replace them.
            _DrawDisabledBackColor = _DisabledBackColor
            _DrawDisabledForeColor = _DisabledForeColor

        End Sub

        Private Sub SetStyles()

            ' Custom painting is on only after creation and while disabled. Otherwise the native
            ' control paints itself, and Invalidate makes it redraw after leaving user-paint mode.
            If _AllowUserDraw AndAlso Not Me.Enabled Then

                SetStyle(ControlStyles.UserPaint, True)

            Else
                SetStyle(ControlStyles.UserPaint, False)
                Me.Invalidate()
            End If

        End Sub

        Private Sub SetThemeProperties()

            SetDrawingProperties()

            ' Theme colors replace the designer colors unless ThemeSupport is None or the current
            ' theme is Default. Example: ThemeSupport Default under a non-Default theme draws with
            ' the theme's textbox disabled colors, while ThemeSupport None keeps DisabledBackColor
            ' and DisabledForeColor.
            If _ThemeSupport <> ApplicationThemeSupport.None AndAlso _
               ApplicationTheme.Theme <> ApplicationThemeName.Default Then

                _DrawDisabledBackColor = ApplicationTheme.ThemeProperties.TextboxDisabledBackcolor
                _DrawDisabledForeColor = ApplicationTheme.ThemeProperties.TextboxDisabledForecolor

                Select Case _ThemeSupport


                End Select
            End If

        End Sub

        Protected Overrides Sub OnCreateControl()
            MyBase.OnCreateControl()

            ' User painting is allowed only from here on; if the control is already disabled at
            ' creation, SetStyles turns UserPaint on at once.
            _AllowUserDraw = True
            SetStyles()

            Me.Invalidate()
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            MyBase.Dispose(disposing)

        End Sub

        Protected Overrides Sub OnEnabledChanged(ByVal e As System.EventArgs)
            MyBase.OnEnabledChanged(e)

            ' Re-evaluates the paint style on each enable toggle after creation, so disabling
            ' moves drawing to OnPaint and enabling returns it to the native control.
            If _AllowUserDraw Then
                SetStyles()
            End If

        End Sub

        ''' <summary>
        ''' Runs while UserPaint is set, so it draws the disabled look. Colors are recomputed first
        ''' so a theme change signalled by Invalidate takes effect here.
        ''' </summary>
        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

            SetThemeProperties()

            Dim ptext As String

            Dim brush As New SolidBrush(_DrawDisabledBackColor)
            Dim FormatFlags As TextFormatFlags
            Dim FormatRect As Rectangle

            ' The text rectangle moves left by an amount that grows with font size and down by one
            ' pixel: below 12 points by 2, 12 to 17 by 3, 18 to 19 by 4, otherwise by 5. A
            ' 10-point font moves 2; a 17.5-point font fits neither middle range and moves 5.
            If Me.Font.SizeInPoints < 12 Then
                FormatRect = New Rectangle(Me.ClientRectangle.Left - 2, Me.ClientRectangle.Top + 1, Me.ClientRectangle.Width, Me.ClientRectangle.Height)
            ElseIf Me.Font.SizeInPoints >= 12 AndAlso Me.Font.SizeInPoints <= 17 Then
                FormatRect = New Rectangle(Me.ClientRectangle.Left - 3, Me.ClientRectangle.Top + 1, Me.ClientRectangle.Width, Me.ClientRectangle.Height)
            ElseIf Me.Font.SizeInPoints >= 18 AndAlso Me.Font.SizeInPoints <= 19 Then
                FormatRect = New Rectangle(Me.ClientRectangle.Left - 4, Me.ClientRectangle.Top + 1, Me.ClientRectangle.Width, Me.ClientRectangle.Height)
            Else
                FormatRect = New Rectangle(Me.ClientRectangle.Left - 5, Me.ClientRectangle.Top + 1, Me.ClientRectangle.Width, Me.ClientRectangle.Height)
            End If

            ' TextBoxControl makes TextRenderer lay text out as an edit control does; alignment,
            ' line mode and reading order are then added from the control's own properties.
            FormatFlags = TextFormatFlags.TextBoxControl

            Select Case TextAlign
                Case HorizontalAlignment.Left
                    FormatFlags = FormatFlags Or TextFormatFlags.Left
                Case HorizontalAlignment.Right
                    FormatFlags = FormatFlags Or TextFormatFlags.Right
                Case HorizontalAlignment.Center
                    FormatFlags = FormatFlags Or TextFormatFlags.HorizontalCenter
            End Select

            ' Single-line boxes never wrap; multi-line boxes wrap only when WordWrap is on.
            If Multiline = False Then
                FormatFlags = FormatFlags Or TextFormatFlags.SingleLine
            Else
                If WordWrap = True Then
                    FormatFlags = FormatFlags Or TextFormatFlags.WordBreak
                End If
            End If

            If RightToLeft = RightToLeft.Yes Then
                FormatFlags = FormatFlags Or TextFormatFlags.RightToLeft
            End If

            ' The whole client area is filled first so nothing from earlier drawing shows behind
            ' the text.
            e.Graphics.FillRectangle(brush, ClientRectangle)

            ' Password masking takes precedence over the mask display. UseSystemPasswordChar
            ' repeats one fixed symbol per character of Text; otherwise a set PasswordChar is
            ' repeated, so 4 characters with '*' draw as '****'. Without masking, the mask
            ' provider's display string is drawn, with literals and prompt characters in place.
            If UseSystemPasswordChar OrElse (PasswordChar <> Nothing) Then
                If UseSystemPasswordChar = True Then
                    ptext = "".PadLeft(Text.Length, ChrW(&H25CF))
                Else
                    ptext = "".PadLeft(Text.Length, PasswordChar)
                End If
            Else
                ptext = MaskedTextProvider.ToDisplayString()
            End If

            ' The fill color is passed as the text background as well, so text cells match the
            ' rectangle filled above.
            TextRenderer.DrawText(e.Graphics, ptext, Font, FormatRect,
                                  _DrawDisabledForeColor, _DrawDisabledBackColor, FormatFlags)
            brush.Dispose()

        End Sub

        Public Sub OnApplicationThemeChanged(properties As ApplicationThemeProperties) Implements IThemeChangedWatcher.OnApplicationThemeChanged
            ' Only repaints; the new theme colors are read from ApplicationTheme in the next
            ' OnPaint, not from the passed properties.
            Me.Invalidate()
        End Sub

#End Region

    End Class
End Namespace
