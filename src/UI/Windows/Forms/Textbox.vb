' A text box that binds to a business object field through IBusinessBindable and paints itself
' while disabled using configured or theme-supplied colors. Assigning BusinessObject detaches the
' control from the previous object and, at run time, adds it to the new object's bound-control
' list. The getter runs a one-time default lookup guarded by _BusinessObjectEvaluated.
' UpdateMaxLength copies a string field's length into MaxLength when AutoAdjustMaxLength is on; it
' runs when the object, field or flag changes and once when the control is created. Custom
' painting is enabled only after creation and only while disabled, and OnPaint resolves theme
' colors on each paint, so a theme change only needs to invalidate.
Imports System.ComponentModel
Imports VelmeNex.StrataFrame.Business

Namespace UI.Windows.Forms
    <System.Drawing.ToolboxBitmap(GetType(System.Windows.Forms.TextBox))>
    Public Class Textbox
        Inherits System.Windows.Forms.TextBox
        Implements IBusinessBindable, IInitializeBusinessObject, IThemeChangedWatcher

        'Aesthetic
        Private Const TEXT_APPEAR As String = "StrataFrame: Appearance"

        'Private Members: Items the client should not directly set are hidden from the designer
        Private _AutoAdjustMaxLength As Boolean = False
        ''' <summary>
        ''' Stored as BusinessLayer because UpdateMaxLength reads FieldDbTypes and FieldLengths from
        ''' it.
        ''' </summary>
        Private _BusinessObject As BusinessLayer
        ''' <summary>
        ''' An empty field name means unbound, and UpdateMaxLength then leaves MaxLength alone.
        ''' </summary>
        Private _BindingField As String = ""
        Private _BindingFormat As String = ""
        Private _BindingProperty As String = "Text"
        Private _IgnoreManageUIReadOnlyState As Boolean = False
        ''' <summary>
        ''' Set once the getter's default business object lookup has run; clearing it through
        ''' BusinessObjectEvaluated makes the next read run the lookup again.
        ''' </summary>
        Private _BusinessObjectEvaluated As Boolean = False

        ''' <summary>
        ''' Defaults to OnPropertyChanged and is exposed publicly as DataSourceUpdateMode.
        ''' </summary>
        Private _BindingUpdateMode As System.Windows.Forms.DataSourceUpdateMode = System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged
        ''' <summary>
        ''' Designer hook: the mode is serialized only when it differs from OnPropertyChanged, and
        ''' the Reset method below restores that value.
        ''' </summary>
        Private Function ShouldSerializeBindingUpdateMode() As Boolean Implements IBusinessBindable.ShouldSerializeBindingUpdateMode
            Return (_BindingUpdateMode <> System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged)
        End Function
        Private Sub ResetBindingUpdateMode() Implements IBusinessBindable.ResetBindingUpdateMode
            _BindingUpdateMode = System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged
        End Sub

        ''' <summary>
        ''' Holds the BackColor saved by BindingEditable(False) for BindingEditable(True) to
        ''' restore; it is Color.Empty until the first False.
        ''' </summary>
        Private _OrgBackColor As System.Drawing.Color

        'Theme Support---------------------------------------------------------------------------------------------------
        Private _DisabledBackColor As Color = System.Drawing.Color.White
        ''' <summary>
        ''' The color is serialized only when it is not White, and Reset returns it to White.
        ''' </summary>
        Private Function ShouldSerializeDisabledBackColor() As Boolean
            Return _DisabledBackColor <> Color.White
        End Function
        Private Sub ResetDisabledBackColor()
            _DisabledBackColor = Color.White
        End Sub

        ''' <summary>
        ''' Dark gray (70, 70, 70) by default, the same value the ShouldSerialize and Reset pair
        ''' below compare against and restore.
        ''' </summary>
        Private _DisabledForeColor As Color = System.Drawing.Color.FromArgb(70, 70, 70)
        Private Function ShouldSerializeDisabledForeColor() As Boolean
            Return _DisabledForeColor <> Color.FromArgb(70, 70, 70)
        End Function
        Private Sub ResetDisabledForeColor()
            _DisabledForeColor = Color.FromArgb(70, 70, 70)
        End Sub

        Private _ThemeSupport As ApplicationThemeSupport = ApplicationThemeSupport.DrawAllElements
        Private Function ShouldSerializeThemeSupport() As Boolean
            Return Not _ThemeSupport = ApplicationThemeSupport.DrawAllElements
        End Function
        Private Sub ResetThemeSupport()
            _ThemeSupport = ApplicationThemeSupport.DrawAllElements
            ' Reset repaints because ThemeSupport decides whether OnPaint uses theme colors or the
            ' configured ones.
            Invalidate()
        End Sub
        ''' <summary>
        ''' These are the colors OnPaint actually uses, recomputed by SetThemeProperties on every
        ''' paint.
        ''' </summary>
        Private _DrawDisabledBackColor As Color
        Private _DrawDisabledForeColor As Color
        'End Theme Support-----------------------------------------------------------------------------------------------

        'Constructor
        Public Sub New()
            ' Registers the control in the application theme's change collection;
            ' OnApplicationThemeChanged is the callback it offers for that.
            ApplicationTheme.AddControlToThemeChangedCollection(Me)
        End Sub
        <Category("StrataFrame: Framework"),
        Description("Determines if the MaxLength property will be automatically adjusted when bound through StrataFrame binding.  This only applies to character fields, but when True, if the bound value is a string, the MaxLength property will be automatically adjusted."),
        DefaultValue(False)>
        Public Property AutoAdjustMaxLength As Boolean
            Get
                Return _AutoAdjustMaxLength
            End Get
            Set(value As Boolean)
                ' Only a real change runs UpdateMaxLength, and turning the flag off leaves
                ' MaxLength at the last value it was given.
                If _AutoAdjustMaxLength <> value Then
                    _AutoAdjustMaxLength = value
                    UpdateMaxLength()
                End If
            End Set
        End Property
        <Category(TEXT_APPEAR),
        Description("The back color when the control is disabled.")>
        Public Property DisabledBackColor As Color
            Get
                Return _DisabledBackColor
            End Get
            Set(value As Color)
                ' No repaint is triggered here, so the new color appears on the next paint.
                _DisabledBackColor = value
            End Set
        End Property

        <Category(TEXT_APPEAR),
        Description("The fore color when the control is disabled.")>
        Public Property DisabledForeColor As Color
            Get
                Return _DisabledForeColor
            End Get
            Set(value As Color)
                _DisabledForeColor = value
            End Set
        End Property
        <Category("StrataFrame: Framework"),
          Description("Determines how the data source will be updated from the interaction with the control.")>
        Public Property DataSourceUpdateMode As System.Windows.Forms.DataSourceUpdateMode Implements IBusinessBindable.BindingUpdateMode
            Get
                Return _BindingUpdateMode
            End Get
            Set(value As System.Windows.Forms.DataSourceUpdateMode)
                ' Backs the BindingUpdateMode interface member despite the different public name.
                _BindingUpdateMode = value
            End Set
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        <EditorBrowsable(EditorBrowsableState.Never)>
        Public Property BindingField As String Implements IBusinessBindable.BindingField
            Get
                Return _BindingField
            End Get
            Set(ByVal value As String)
                _BindingField = value
                ' A new field name reapplies MaxLength at once when auto-adjust is on.
                UpdateMaxLength()
            End Set
        End Property

        <Browsable(False), EditorBrowsable(EditorBrowsableState.Never), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property BusinessObject As BusinessLayerBase Implements IBusinessBindable.BusinessObject
            Get
                ' On the first read only, the flag is set before the lookup, so a lookup that
                ' throws, for example with no host form, is swallowed and not retried on later
                ' reads.
                If Not _BusinessObjectEvaluated Then
                    _BusinessObjectEvaluated = True
                    Try
                        BusinessBasics.DefaultBusinessObjectToFormPrimary(DesignMode, _BusinessObject,
                                                                        CType(GetService(GetType(System.ComponentModel.Design.IDesignerHost)), System.ComponentModel.Design.IDesignerHost))
                    Catch ex As Exception
                        'Throw away exceptions as the host form is non-existent
                    End Try
                End If
                Return _BusinessObject
            End Get
            Set(ByVal value As BusinessLayerBase)
                ' The previous object is told to drop this control when the new value is Nothing
                ' or another object.
                If _BusinessObject IsNot Nothing AndAlso value IsNot _BusinessObject Then _BusinessObject.RemoveFromListOfBoundControls(Me)
                ' Registration with the new object happens only at run time, and assigning the
                ' same object again skips removal but registers the control again.
                If Not DesignMode AndAlso value IsNot Nothing Then value.AddToListOfBoundControls(Me)
                _BusinessObject = CType(value, BusinessLayer)
                ' MaxLength is recomputed from the new object's field types and lengths.
                UpdateMaxLength()
            End Set
        End Property
        <Browsable(False), EditorBrowsable(EditorBrowsableState.Never), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property BindingProperty As String Implements IBusinessBindable.BindingProperty
            Get
                Return _BindingProperty
            End Get
            Set(ByVal value As String)
                _BindingProperty = value
            End Set
        End Property
        <Category("StrataFrame: Framework"),
        Description("If True, the control will ignore that auto manage editing state of the business object.  The control will not be automatically enabled/disabled by the business object."),
        DefaultValue(False)>
        Public Property IgnoreManageUIReadOnlyState As Boolean Implements IBusinessBindable.IgnoreManageUIReadOnlyState
            Get
                Return _IgnoreManageUIReadOnlyState
            End Get
            Set(ByVal value As Boolean)
                _IgnoreManageUIReadOnlyState = value
            End Set
        End Property
        <Browsable(False), EditorBrowsable(EditorBrowsableState.Never), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property BindingFormat As String Implements IBusinessBindable.BindingFormat
            Get
                Return _BindingFormat
            End Get
            Set(ByVal value As String)
                _BindingFormat = value
            End Set
        End Property

        'Theme Support: Appearance---------------------------------------------------------------------------------------

        <Category("StrataFrame: Application Theme"),
        Description("Determines how the control will support the application theme.")>
        Public Overridable Property ThemeSupport As ApplicationThemeSupport
            Get
                Return _ThemeSupport
            End Get
            Set(value As ApplicationThemeSupport)
                _ThemeSupport = value
                Invalidate()
            End Set
        End Property

        Public Property BindingEditable As Boolean Implements IBusinessBindable.BindingEditable
            Get
                Return Enabled
            End Get
            Set(value As Boolean)
                ' Disabling saves the current BackColor and shows ControlLightLight, and enabling
                ' restores the saved color; two False calls in a row save ControlLightLight
                ' itself, and a True before any False restores Color.Empty.
                If Not value Then
                    _OrgBackColor = Me.BackColor
                    MyBase.BackColor = Drawing.SystemColors.ControlLightLight

                Else
                    MyBase.BackColor = _OrgBackColor
                End If
                ' Enabled changes last, so OnEnabledChanged and SetStyles run after the back color
                ' has been swapped.
                Enabled = value
            End Set
        End Property

        ''' <summary>
        ''' Lets outside code read or clear the flag that limits the BusinessObject getter's default
        ''' lookup to one run.
        ''' </summary>
        Public Property BusinessObjectEvaluated As Boolean Implements IInitializeBusinessObject.BusinessObjectEvaluated
            Get
                Return _BusinessObjectEvaluated
            End Get
            Set(value As Boolean)
                _BusinessObjectEvaluated = value
            End Set
        End Property

        Private _ControlSourceUpdateMode As ControlUpdateMode = ControlUpdateMode.OnPropertyChanged
        <Category("StrataFrame: Framework"),
         Description("Determines how the control source updates from changes to the control.")>
        Property ControlSourceUpdateMode As ControlUpdateMode Implements IBusinessBindable.ControlSourceUpdateMode
            Get
                Return _ControlSourceUpdateMode
            End Get
            Set(value As ControlUpdateMode)
                _ControlSourceUpdateMode = value
            End Set
        End Property

        Private Sub ResetControlSourceUpdateMode()
            _ControlSourceUpdateMode = ControlUpdateMode.OnPropertyChanged
        End Sub

        Private Function ShouldSerializeControlSourceUpdateMode() As Boolean
            ' The mode is serialized only when it differs from OnPropertyChanged.
            Return _ControlSourceUpdateMode <> ControlUpdateMode.OnPropertyChanged
        End Function

        Private Sub SetDrawingProperties()
            ' Drawing starts from the designer-set disabled colors, which SetThemeProperties may
            ' then replace.
            _DrawDisabledBackColor = _DisabledBackColor
            _DrawDisabledForeColor = _DisabledForeColor
        End Sub
        ''' <summary>
        ''' Stays False until OnCreateControl, so user painting never turns on before the control
        ''' exists.
        ''' </summary>
        Private _AllowUserDraw As Boolean = False
        Private Sub SetStyles()
            ' UserPaint is on only for a created, disabled box, so OnPaint draws the text only
            ' then; otherwise native drawing returns and Invalidate forces a native repaint.
            If _AllowUserDraw AndAlso Not Enabled Then
                SetStyle(ControlStyles.UserPaint, True)
            Else
                SetStyle(ControlStyles.UserPaint, False)
                Invalidate()
            End If
        End Sub
        Private Sub SetThemeProperties()
            SetDrawingProperties()
            ' Theme colors replace the configured ones unless ThemeSupport is DoNotDrawAnyElements
            ' or the current theme is Normal, in which case DisabledBackColor and
            ' DisabledForeColor are used as set.
            If Not _ThemeSupport = ApplicationThemeSupport.DoNotDrawAnyElements AndAlso Not ApplicationTheme.Theme = ApplicationThemeName.Normal Then
                _DrawDisabledBackColor = ApplicationTheme.ThemeProperties.TextboxDisabledBackcolor
                _DrawDisabledForeColor = ApplicationTheme.ThemeProperties.TextboxDisabledForecolor
            End If
        End Sub
        Protected Overrides Sub OnCreateControl()
            MyBase.OnCreateControl()
            ' This is the first MaxLength pass after creation, covering binding properties that
            ' were set before the handle existed.
            UpdateMaxLength() 'Call it the first time
            ' Custom painting is allowed from here on, and SetStyles applies it at once if the box
            ' is already disabled.
            _AllowUserDraw = True
            SetStyles()
            Invalidate()
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            MyBase.Dispose(disposing)
        End Sub
        Protected Overrides Sub OnEnabledChanged(e As EventArgs)
            MyBase.OnEnabledChanged(e)
            ' Before creation the change is ignored, because OnCreateControl applies the initial
            ' style.
            If _AllowUserDraw Then
                SetStyles()
            End If
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            ' Colors are resolved on every paint, so a theme change needs nothing more than an
            ' Invalidate.
            SetThemeProperties()

            Dim sDisplayText As String
            Dim bdrDisabled As New SolidBrush(_DrawDisabledBackColor)
            Dim aRect As Rectangle
            ' The text rectangle moves left by a step based on font size and always down 1 px:
            ' below 12 pt by 2, 12 to 17 pt by 3, 18 to 19 pt by 4, otherwise by 5; a 9 pt font
            ' gives Left - 2, and a size such as 17.5 pt reaches the last branch and moves by 5.
            If Me.Font.SizeInPoints < 12 Then
                aRect = New Rectangle(ClientRectangle.Left - 2, ClientRectangle.Top + 1, ClientRectangle.Width, ClientRectangle.Height)
            ElseIf Me.Font.SizeInPoints >= 12 AndAlso Me.Font.SizeInPoints <= 17 Then
                ' -- Values were chosen based off that usually, if the font size is larger than 12, then it's probably smaller than 17...
                aRect = New Rectangle(ClientRectangle.Left - 3, ClientRectangle.Top + 1, ClientRectangle.Width, ClientRectangle.Height)
            ElseIf Me.Font.SizeInPoints >= 18 AndAlso Me.Font.SizeInPoints <= 19 Then
                aRect = New Rectangle(ClientRectangle.Left - 4, ClientRectangle.Top + 1, ClientRectangle.Width, ClientRectangle.Height)
            Else
                aRect = New Rectangle(ClientRectangle.Left - 5, ClientRectangle.Top + 1, ClientRectangle.Width, ClientRectangle.Height)

            End If
            ' Starts from TextBoxControl, then adds alignment, line handling, right-to-left and
            ' NoPrefix flags.
            Dim tFlag As TextFormatFlags = TextFormatFlags.TextBoxControl

            'Alignment
            Select Case TextAlign
                Case HorizontalAlignment.Left
                    tFlag = tFlag Or TextFormatFlags.Left
                Case HorizontalAlignment.Center
                    tFlag = tFlag Or TextFormatFlags.HorizontalCenter
                Case HorizontalAlignment.Right
                    tFlag = tFlag Or TextFormatFlags.Right
            End Select

            'Wrap
            If Not Multiline Then
                ' A single-line box ignores WordWrap, and a multiline box breaks words only when
                ' WordWrap is on.
                tFlag = tFlag Or TextFormatFlags.SingleLine
            Else
                If WordWrap Then tFlag = tFlag Or TextFormatFlags.WordBreak
            End If

            If Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes Then tFlag = tFlag Or TextFormatFlags.RightToLeft

            ' The whole client area is filled with the disabled back color, while the text
            ' rectangle above is offset.
            e.Graphics.FillRectangle(bdrDisabled, ClientRectangle)

            ' PasswordChar is compared with Nothing, meaning Chr(0); UseSystemPasswordChar takes
            ' precedence, and masking writes one mask character per character, so "abc" becomes
            ' "●●●".
            If UseSystemPasswordChar OrElse PasswordChar <> Nothing Then
                If UseSystemPasswordChar Then
                    sDisplayText = "".PadLeft(Text.Length, "●"c)
                Else
                    sDisplayText = "".PadLeft(Text.Length, PasswordChar)
                End If
            Else
                sDisplayText = Text
            End If

            ' NoPrefix makes an ampersand draw as itself instead of as a mnemonic underline.
            tFlag = tFlag Or TextFormatFlags.NoPrefix


            TextRenderer.DrawText(e.Graphics, sDisplayText, Font, aRect, _DrawDisabledForeColor, _DrawDisabledBackColor, tFlag)

            ' The brush is created on each paint and released here after the text is drawn.
            bdrDisabled.Dispose()
        End Sub

        Private Sub UpdateMaxLength()
            ' MaxLength changes only for string DbTypes with a FieldLengths entry: a field "City"
            ' typed DbType.String with length 40 gives MaxLength 40, while a numeric field or a
            ' missing entry leaves MaxLength unchanged.
            If Not _AutoAdjustMaxLength Then Exit Sub
            If _BusinessObject IsNot Nothing AndAlso Not String.IsNullOrEmpty(_BindingField) AndAlso
                _BusinessObject.FieldDbTypes.ContainsKey(_BindingField) Then
                If _BusinessObject.FieldDbTypes(_BindingField) = DbType.AnsiString OrElse
                    _BusinessObject.FieldDbTypes(_BindingField) = DbType.AnsiStringFixedLength OrElse
                    _BusinessObject.FieldDbTypes(_BindingField) = DbType.String OrElse
                    _BusinessObject.FieldDbTypes(_BindingField) = DbType.StringFixedLength Then
                    If _BusinessObject.FieldLengths.ContainsKey(_BindingField) Then
                        MaxLength = _BusinessObject.FieldLengths(_BindingField)
                    End If
                End If
            End If
        End Sub

        Public Sub OnApplicationThemeChanged(properties As ApplicationThemeProperties) Implements IThemeChangedWatcher.OnApplicationThemeChanged
            ' This only repaints, since OnPaint reads the theme colors again.
            Invalidate()
        End Sub

    End Class
End Namespace
