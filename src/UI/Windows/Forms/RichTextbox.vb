' A rich text box that can be bound to a business object and lets a formatting tool strip act on
' its text. Edits and Rtf assignments raise PropertyChanged for "Rtf", so data binding in
' OnPropertyChanged mode sees each change. Bold, italic and underline shortcut keys go to the tool
' strip, but only while one is assigned. Focus, enabled and read-only changes set or clear which
' control the tool strip formats. The business object is filled in lazily on the first get and is
' guarded by a flag that other code can reset.
Imports VelmeNex.StrataFrame.Business
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Design

Namespace UI.Windows.Forms
<System.Drawing.ToolboxBitmap(GetType(System.Windows.Forms.RichTextBox))> _
Public Class RichTextbox
    Inherits System.Windows.Forms.RichTextBox
    Implements IBusinessBindable, INotifyPropertyChanged, IInitializeBusinessObject, IRichTextFormatting


    ''' <summary>
    ''' Its signature matches InvokePropertyChanged, so the event can be marshalled through
    ''' Control.Invoke with the sender and args packed into an object array.
    ''' </summary>
    Public Delegate Sub PropertyChanged_Delegate(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

    Private Sub InvokePropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(sender, e)
    End Sub

    ''' <summary>
    ''' When called off the UI thread, Invoke runs the raise on the control's thread and blocks
    ''' until it ends, so handlers can touch the control. Otherwise the event is raised directly.
    ''' </summary>
    Private Sub RaisePropertyChangedEvent(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        If Me.InvokeRequired Then
            Me.Invoke(New PropertyChanged_Delegate(AddressOf InvokePropertyChanged), New Object() {sender, e})
        Else
            InvokePropertyChanged(sender, e)
        End If
    End Sub

#Region " Key Properties "

    ''' <summary>
    ''' Reset writes this same literal back, so the designer persists UnderlineKey only when it
    ''' holds some other value. The italic and bold pairs below follow the same pattern.
    ''' </summary>
    Private Function ShouldSerializeUnderlineKey() As Boolean
        Return Not (_UnderlineKey = 131157)
    End Function
    Private Sub ResetUnderlineKey()
        _UnderlineKey = 131157
    End Sub

    Private Function ShouldSerializeItalicKey() As Boolean
        Return Not (_ItalicKey = 131145)
    End Function
    Private Sub ResetItalicKey()
        _ItalicKey = 131145
    End Sub

    Private Function ShouldSerializeBoldKey() As Boolean
        Return Not (_BoldKey = 131138)
    End Function
    Private Sub ResetBoldKey()
        _BoldKey = 131138
    End Sub
#End Region

#Region " IBusinessBindable "

    ''' <summary>
    ''' Binding update mode is persisted only when it differs from OnPropertyChanged, which is also
    ''' the field's initial value.
    ''' </summary>
    Private Function ShouldSerializeBindingUpdateMode() As Boolean Implements IBusinessBindable.ShouldSerializeBindingUpdateMode
        Return Not (_BindingUpdateMode = DataSourceUpdateMode.OnPropertyChanged)
    End Function
    Private Sub ResetBindingUpdateMode() Implements IBusinessBindable.ResetBindingUpdateMode
        _BindingUpdateMode = DataSourceUpdateMode.OnPropertyChanged
    End Sub

    ''' <summary>
    ''' The tool strip reference is persisted only when one is assigned. Reset detaches it, which
    ''' also turns off the shortcut keys in ProcessCmdKey.
    ''' </summary>
    Private Function ShouldSerializeFormattingToolStrip() As Boolean
        Return (Not _FormattingToolStrip Is Nothing)
    End Function

    Private Sub ResetFormattingToolStrip()
        _FormattingToolStrip = Nothing
    End Sub

    ''' <summary>
    ''' This is hidden from designer serialization, so content comes only from binding or code at
    ''' run time.
    ''' </summary>
    <Category("StrataFrame: Framework")> _
    <Description("The rich text format content of the control.  If a non-rich text formatted string is passed, it will be automatically converted to rich text format.")> _
    <System.ComponentModel.DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shadows Property Rtf() As String
        Get
            Return MyBase.Rtf
        End Get
        Set(ByVal value As String)
            ' If the base Rtf setter throws, for example because the string is not rich text, the
            ' same string is assigned as plain Text instead. The change notice is raised on either
            ' path.
            Try
                MyBase.Rtf = value
            Catch ex As Exception
                MyBase.Text = value
            End Try
            RaisePropertyChangedEvent(Me, New PropertyChangedEventArgs("Rtf"))
        End Set
    End Property

    <Category("StrataFrame: Framework")> _
    <Description("Determines how the data source will be updated from the interaction with the control.")> _
    Public Property DataSourceUpdateMode() As DataSourceUpdateMode Implements IBusinessBindable.BindingUpdateMode
        Get
            Return _BindingUpdateMode
        End Get
        Set(ByVal value As DataSourceUpdateMode)
            _BindingUpdateMode = value
        End Set
    End Property

    <Category("StrataFrame: Framework")> _
    <Description("The tool strip that will be used to format the contents of the rich text control.")> _
    Public Property FormattingToolStrip() As RichTextToolStrip
        Get
            Return _FormattingToolStrip
        End Get
        Set(ByVal value As RichTextToolStrip)
            _FormattingToolStrip = value
        End Set
    End Property

    ''' <summary>
    ''' Binding defaults to the Rtf property, which raises PropertyChanged both when set and on
    ''' every text edit.
    ''' </summary>
    Private _BindingField As String = ""
    Private _BindingFormat As String = ""
    Private _BindingProperty As String = "Rtf"
    Private _IgnoreManageUIReadOnlyState As Boolean = False
    Private _FormattingToolStrip As RichTextToolStrip = Nothing
    Private _BusinessObjectEvaluated As Boolean = False
    Private _BindingUpdateMode As DataSourceUpdateMode = DataSourceUpdateMode.OnPropertyChanged

    ''' <summary>
    ''' These default shortcuts are compared by exact equality in ProcessCmdKey, so extra modifiers
    ''' stop a match.
    ''' </summary>
    Private _BoldKey As Keys = Keys.Control Or Keys.B
    Private _ItalicKey As Keys = Keys.Control Or Keys.I
    Private _UnderlineKey As Keys = Keys.Control Or Keys.U

    Public Property BindingField() As String Implements VelmeNex.StrataFrame.UI.IBusinessBindable.BindingField
        Get
            Return _BindingField
        End Get
        Set(ByVal value As String)
            _BindingField = value
        End Set
    End Property

    ''' <summary>
    ''' The getter runs the defaulting call at most once per flag reset. The flag is set before the
    ''' call, so a call that throws is not retried. Exceptions are swallowed, and the field is
    ''' returned as it stands.
    ''' </summary>
    Public Property BusinessObject() As VelmeNex.StrataFrame.Business.BusinessLayerBase Implements VelmeNex.StrataFrame.UI.IBusinessBindable.BusinessObject
        Get
            If Not _BusinessObjectEvaluated Then
                _BusinessObjectEvaluated = True

                Try
                    BusinessBasics.DefaultBusinessObjectToFormPrimary(MyBase.DesignMode, _BusinessObject, CType(Me.GetService(GetType(IDesignerHost)), IDesignerHost))
                Catch ex As Exception
                    'Prevent the design suface from blowing up....
                End Try
            End If

            Return _BusinessObject
        End Get
        Set(ByVal Value As VelmeNex.StrataFrame.Business.BusinessLayerBase)
            ' Clearing or replacing the object takes this control off the previous object's bound-control list.
            If _BusinessObject IsNot Nothing AndAlso Value IsNot _BusinessObject Then
                _BusinessObject.RemoveFromListOfBoundControls(Me)
            End If

            ' In design mode the control never registers with the new object. Registration happens
            ' only for a non-null object at run time.
            If Not DesignMode AndAlso Not Value Is Nothing Then
                Value.AddToListOfBoundControls(Me)
            End If
            _BusinessObject = CType(Value, VelmeNex.StrataFrame.Business.BusinessLayer)
        End Set
    End Property

    Private _BusinessObject As BusinessLayer

    Public Property BindingProperty() As String Implements VelmeNex.StrataFrame.UI.IBusinessBindable.BindingProperty
        Get
            Return _BindingProperty
        End Get
        Set(ByVal value As String)
            _BindingProperty = value
        End Set
    End Property

    <Category("StrataFrame: Framework")> _
    <DefaultValue(False)> _
    <Description("If True, the control will ignore that auto manage editing state of the business object.  The control will not be automatically enabled/disabled by the business object.")> _
    Public Property IgnoreManageUIReadOnlyState() As Boolean Implements IBusinessBindable.IgnoreManageUIReadOnlyState
        Get
            Return _IgnoreManageUIReadOnlyState
        End Get
        Set(ByVal value As Boolean)
            _IgnoreManageUIReadOnlyState = value
        End Set
    End Property

    Public Property BindingFormat() As String Implements VelmeNex.StrataFrame.UI.IBusinessBindable.BindingFormat
        Get
            Return _BindingFormat
        End Get
        Set(ByVal value As String)
            _BindingFormat = value
        End Set
    End Property

    Public Property BoldKey() As Keys Implements IRichTextFormatting.BoldKey
        Get
            Return _BoldKey
        End Get
        Set(ByVal value As Keys)
            _BoldKey = value
        End Set
    End Property

    Public Property ItalicKey() As Keys Implements IRichTextFormatting.ItalicKey
        Get
            Return _ItalicKey
        End Get
        Set(ByVal value As Keys)
            _ItalicKey = value
        End Set
    End Property

    Public Property UnderlineKey() As Keys Implements IRichTextFormatting.UnderlineKey
        Get
            Return _UnderlineKey
        End Get
        Set(ByVal value As Keys)
            _UnderlineKey = value
        End Set
    End Property

    ''' <summary>
    ''' This is the inverse of ReadOnly. Setting it raises ReadOnlyChanged, which re-aims the
    ''' formatting tool strip.
    ''' </summary>
    Public Property BindingEditable() As Boolean Implements VelmeNex.StrataFrame.UI.IBusinessBindable.BindingEditable
        Get
            Return (Not Me.ReadOnly)
        End Get
        Set(ByVal Value As Boolean)
            Me.ReadOnly = Not Value
        End Set
    End Property

    ''' <summary>
    ''' Setting this to False makes the next BusinessObject get run the defaulting logic again.
    ''' Setting it to True stops that logic from running.
    ''' </summary>
    Public Property BusinessObjectEvaluated() As Boolean Implements IInitializeBusinessObject.BusinessObjectEvaluated
        Get
            Return _BusinessObjectEvaluated
        End Get
        Set(ByVal Value As Boolean)
            _BusinessObjectEvaluated = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Shortcuts are checked only while a tool strip is assigned. Bold is tested first, so if two
    ''' keys are set equal, bold wins. Returning True consumes the key, so the base control never
    ''' sees it. For example, with the defaults, Ctrl+B calls Bold(), but Ctrl+Shift+B does not
    ''' match and falls through to the base.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef m As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        If Not _FormattingToolStrip Is Nothing Then
            If keyData = _BoldKey Then
                _FormattingToolStrip.Bold()
                Return True
            ElseIf keyData = _ItalicKey Then
                _FormattingToolStrip.Italic()
                Return True
            ElseIf keyData = _UnderlineKey Then
                _FormattingToolStrip.Underline()
                Return True
            End If
        End If

        Return MyBase.ProcessCmdKey(m, keyData)
    End Function

    ''' <summary>
    ''' The tool strip targets this control only when it is writable and focused. In every other
    ''' case the target is set to Nothing.
    ''' </summary>
    Private Sub SetActiveControl()
        If Not _FormattingToolStrip Is Nothing Then
            If (Not Me.ReadOnly AndAlso Me.Focused) Then
                'This is a generally active control.  Allow the toolstrip to aim at it
                _FormattingToolStrip.ActiveRichTextControl = Me
                ' This clears the flag that the LostFocus handler sets, so moving back to this
                ' control undoes the pending loss.
                _FormattingToolStrip.LosingFocus = False
            Else
                _FormattingToolStrip.ActiveRichTextControl = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Enabled is not tested in SetActiveControl. The outcome depends only on ReadOnly and Focused
    ''' at the time of the event.
    ''' </summary>
    Private Sub RichTextbox_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.EnabledChanged
        Call SetActiveControl()
    End Sub

    Private Sub RichTextbox_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus
        Call SetActiveControl()
    End Sub

    ''' <summary>
    ''' Losing focus only flags the tool strip and leaves its target in place. The target is
    ''' replaced or cleared when some control next runs SetActiveControl.
    ''' </summary>
    Private Sub RichTextbox_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LostFocus
        If Not _FormattingToolStrip Is Nothing Then
            _FormattingToolStrip.LosingFocus = True
        End If
    End Sub

    Private Sub RichTextbox_ReadOnlyChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReadOnlyChanged
        Call SetActiveControl()
    End Sub

    ''' <summary>
    ''' Every text change, including typing, reports "Rtf" as changed, so a binding on Rtf updates
    ''' the data source as the user edits.
    ''' </summary>
    Private Sub RichTextbox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.TextChanged
        RaisePropertyChangedEvent(Me, New PropertyChangedEventArgs("Rtf"))
    End Sub

    ''' <summary>
    ''' Control update mode defaults to OnPropertyChanged. The reset and should-serialize pair below
    ''' keeps that value out of the designer code.
    ''' </summary>
    Public Property ControlSourceUpdateMode() As System.Windows.Forms.ControlUpdateMode Implements IBusinessBindable.ControlSourceUpdateMode
        Get
            Return _ControlSourceUpdateMode
        End Get
        Set(ByVal value As System.Windows.Forms.ControlUpdateMode)
            _ControlSourceUpdateMode = value
        End Set
    End Property

    Private Sub ResetControlSourceUpdateMode()
        _ControlSourceUpdateMode = ControlUpdateMode.OnPropertyChanged
    End Sub

    Private Function ShouldSerializeControlSourceUpdateMode() As Boolean
        Return Not (_ControlSourceUpdateMode = ControlUpdateMode.OnPropertyChanged)
    End Function

    Private _ControlSourceUpdateMode As ControlUpdateMode = ControlUpdateMode.OnPropertyChanged

End Class
End Namespace
