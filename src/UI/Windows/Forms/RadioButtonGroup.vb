' Presents the RadioButton children of a panel as one integer-valued, bindable choice. Each
' RadioButton added to the panel is numbered one above the highest MyValue so far, tracked in
' _RadioButtons and hooked to CheckedChanged. Checking a button sets Value, which raises
' PropertyChanged for the binding and then checks only the buttons whose MyValue matches. Setting
' Value from code follows the same path. At design time the group keeps at least two buttons,
' creating and destroying them through the designer host, and it destroys any other control type
' dropped into it.
Imports System.ComponentModel.Design
Imports System.ComponentModel
Imports System.Windows.Forms

Namespace UI.Windows.Forms

    <System.Drawing.ToolboxBitmap(GetType(System.Windows.Forms.RadioButton))> _
    <DefaultEvent("PropertyChanged")> _
    Partial Public Class RadioButtonGroup
        Inherits Panel
        Implements IBusinessBindable
        Implements INotifyPropertyChanged
        Implements IInitializeBusinessObject


#Region " Properties "

        Public Delegate Sub PropertyChanged_Delegate(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        Private Sub InvokePropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
            RaiseEvent PropertyChanged(sender, e)
        End Sub

        ''' <summary>
        ''' When called off the UI thread, the event is marshalled with Invoke, which blocks until
        ''' it is done. Bound handlers therefore always run on the control's own thread.
        ''' </summary>
        Private Sub RaisePropertyChangedEvent(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)

            If Me.InvokeRequired Then

                Dim d As New PropertyChanged_Delegate(AddressOf InvokePropertyChanged)
                Me.Invoke(d, New Object() {sender, e})

            Else
                InvokePropertyChanged(sender, e)
            End If

        End Sub

#Region " IBusinessBindable Implementation "

        Private Const CONTROL_EVENTS As String = "StrataFrame: Events"

        Public Property BindingEditable() As Boolean Implements IBusinessBindable.BindingEditable
            Get
                Return Me.Enabled
            End Get
            Set(ByVal Value As Boolean)
                Me.Enabled = Value
            End Set
        End Property

        Private _BusinessObject As Business.BusinessLayer
        Private _BindingField As String = ""
        Private _BindingFormat As String = ""
        ''' <summary>
        ''' Binds the business field to the Integer Value property by default.
        ''' </summary>
        Private _BindingProperty As String = "Value"
        Private _IgnoreManageUIReadOnlyState As Boolean = False
        Private _BusinessObjectEvaluated As Boolean = False

        <Browsable(False), _
        Bindable(True), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property Value() As Integer
            Get

                ' Reading Value in the designer tops the group up to two buttons. For example, a
                ' freshly dropped group with no buttons gets two created on the first read.
                If Me.DesignMode Then
                    If Me._RadioButtons.Count < 2 Then
                        Me.AddRadioButtons(2 - Me._RadioButtons.Count)
                    End If
                    Return Me._Value
                Else
                    Return Me._Value
                End If

            End Get
            Set(ByVal Value As Integer)
                ' The order is store, notify, then sync the check marks. Syncing can raise
                ' CheckedChanged, which calls this setter again with the same number. That nested
                ' pass finds each Checked state already set, so the recursion ends there. A number
                ' that no button holds leaves every button unchecked.
                Me._Value = Value
                Me.RaisePropertyChangedEvent(Me, New System.ComponentModel.PropertyChangedEventArgs("Value"))
                Me.SelectOptionByValue()
            End Set
        End Property

        ''' <summary>
        ''' Set by the BusinessObject getter on its first read, so the default lookup is attempted
        ''' only once. Setting it back to False makes the next read try again.
        ''' </summary>
        Public Property BusinessObjectEvaluated() As Boolean Implements IInitializeBusinessObject.BusinessObjectEvaluated
            Get
                Return _BusinessObjectEvaluated
            End Get
            Set(ByVal value As Boolean)
                _BusinessObjectEvaluated = value
            End Set
        End Property

        Private _BindingUpdateMode As System.Windows.Forms.DataSourceUpdateMode = System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged
        <Category("StrataFrame: Framework"), _
        Description("Determines how the data source will be updated from the interaction with the control.")> _
        Public Property DataSourceUpdateMode() As System.Windows.Forms.DataSourceUpdateMode Implements IBusinessBindable.BindingUpdateMode
            Get
                Return _BindingUpdateMode
            End Get
            Set(ByVal Value As System.Windows.Forms.DataSourceUpdateMode)
                _BindingUpdateMode = Value
            End Set
        End Property
        ''' <summary>
        ''' The designer writes the mode only when it differs from the OnPropertyChanged default.
        ''' </summary>
        Private Function ShouldSerializeBindingUpdateMode() As Boolean Implements IBusinessBindable.ShouldSerializeBindingUpdateMode
            Return _BindingUpdateMode <> System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged
        End Function

        Private Sub ResetBindingUpdateMode() Implements IBusinessBindable.ResetBindingUpdateMode
            _BindingUpdateMode = System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged
        End Sub

        Public Property BindingField() As String Implements IBusinessBindable.BindingField
            Get
                Return _BindingField
            End Get
            Set(ByVal Value As String)
                _BindingField = Value
            End Set
        End Property
        Public Property BusinessObject() As Business.BusinessLayerBase Implements IBusinessBindable.BusinessObject
            Get
                ' Runs on the first read only, and the flag is set before the attempt, so a failed
                ' lookup is not retried. The field, the design-mode flag and the designer host are
                ' handed to the business layer's default-object helper. Any exception is
                ' swallowed.
                If Me._BusinessObjectEvaluated = False Then

                    Me._BusinessObjectEvaluated = True

                    Try
                        Dim Designer As IDesignerHost = CType(Me.GetService(GetType(IDesignerHost)), IDesignerHost)
                        Business.BusinessBasics.DefaultBusinessObjectToFormPrimary(Me.DesignMode, _BusinessObject, Designer)
                    Catch ex As Exception
                        ' do nothing
                    End Try

                End If

                Return _BusinessObject
            End Get
            Set(ByVal Value As Business.BusinessLayerBase)

                ' Assigning the property unregisters this control from the previous business
                ' object. A non-null value is registered as a bound control only at runtime.
                If _BusinessObject IsNot Nothing Then
                    _BusinessObject.RemoveFromListOfBoundControls(Me)
                End If

                If Me.DesignMode = False AndAlso Value IsNot Nothing Then
                    Value.AddToListOfBoundControls(Me)
                End If

                ' CType throws InvalidCastException if the value is a BusinessLayerBase that is
                ' not a BusinessLayer.
                _BusinessObject = CType(Value, Business.BusinessLayer)

            End Set
        End Property
        Public Property BindingProperty() As String Implements IBusinessBindable.BindingProperty
            Get
                Return _BindingProperty
            End Get
            Set(ByVal Value As String)
                _BindingProperty = Value
            End Set
        End Property
        <Category("StrataFrame: Framework"), _
        DefaultValue(False), _
        Description("If True, the control will ignore that auto manage editing state of the business object.  The control will not be automatically enabled/disabled by the business object.")> _
        Public Property IgnoreManageUIReadOnlyState() As Boolean Implements IBusinessBindable.IgnoreManageUIReadOnlyState
            Get
                Return _IgnoreManageUIReadOnlyState
            End Get
            Set(ByVal Value As Boolean)
                _IgnoreManageUIReadOnlyState = Value
            End Set
        End Property

#End Region

        <Category("StrataFrame: Framework"), _
         DefaultValue(2), _
         Description("The number of radio buttons to include within the control."), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property RadioButtonCount() As Integer
            Get
                Return Me._RadioButtons.Count
            End Get
            Set(ByVal value As Integer)

                ' Works only in the designer, where values below 2 are raised to 2. Growing
                ' appends buttons and shrinking removes the last ones in the list. For example,
                ' going from 5 to 3 removes the fourth and fifth. At runtime the setter throws
                ' NotSupportedException.
                If Me.DesignMode Then

                    If value < 2 Then value = 2


                    If value > Me._RadioButtons.Count Then

                        Me.AddRadioButtons(value - Me._RadioButtons.Count)

                    ElseIf Me._RadioButtons.Count > value Then

                        Me.RemoveRadioButtons(Me._RadioButtons.Count - value)

                    End If
                Else
                    Throw New NotSupportedException("This property can only be set at design time.")
                End If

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


        Private _RadioButtons As New List(Of RadioButton)
        Private _Value As Integer = 0

        ''' <summary>
        ''' Each button's Checked is set to whether its MyValue equals _Value. Since ControlAdded
        ''' numbers buttons from 1, the default Value of 0 checks none of them.
        ''' </summary>
        Private Sub SelectOptionByValue()

            Dim RadioBtn As RadioButton

            For Each RadioBtn In _RadioButtons

                RadioBtn.Checked = (RadioBtn.MyValue = _Value)

            Next

        End Sub

#End Region


#Region " Methods "

        ''' <summary>
        ''' Always removes from the end of _RadioButtons. Controls.Remove raises ControlRemoved,
        ''' which already drops the button from the list and unhooks it. Destroying the component
        ''' through the designer host takes it out of the designer and its generated code, so a
        ''' designer host must be present.
        ''' </summary>
        Private Sub RemoveRadioButtons(ByVal NumberToRemove As Integer)

            Dim RadioBtn As RadioButton
            Dim i As Integer = 1
            Dim Designer As IDesignerHost = CType(Me.GetService(GetType(IDesignerHost)), IDesignerHost)

            While i <= NumberToRemove

                RadioBtn = _RadioButtons.Item(_RadioButtons.Count - 1)
                Me.Controls.Remove(RadioBtn)
                _RadioButtons.Remove(RadioBtn)
                Designer.DestroyComponent(RadioBtn)

                i += 1

            End While

        End Sub

        ''' <summary>
        ''' Buttons are created through the designer host so they become designer components. Each
        ''' one joins _RadioButtons, gets its number and is hooked up only through ControlAdded,
        ''' which Controls.Add triggers. Buttons are stacked by list position: with two buttons and
        ''' a Height of 24, the new one is placed at y = 48 and labelled "Option 3".
        ''' </summary>
        Private Sub AddRadioButtons(ByVal NumberToAdd As Integer)

            Dim RadioBtn As RadioButton
            For i As Integer = 0 To NumberToAdd - 1

                RadioBtn = CType(CType(GetService(GetType(IDesignerHost)), IDesignerHost).CreateComponent(GetType(RadioButton)), RadioButton)

                RadioBtn.Visible = True
                RadioBtn.Text = "Option " & (Me._RadioButtons.Count + 1).ToString
                RadioBtn.AutoSize = True
                RadioBtn.AutoCheck = True

                Dim pointY As Integer = _RadioButtons.Count * RadioBtn.Height
                RadioBtn.Location = New Point(0, pointY)

                Me.Controls.Add(RadioBtn)

            Next

        End Sub

        ''' <summary>
        ''' Only the button that became checked updates Value. The CheckedChanged from the button
        ''' being unchecked is ignored, so one selection change sets Value once.
        ''' </summary>
        Private Sub HandleCheckChanged(ByVal sender As Object, ByVal e As EventArgs)

            Dim RadioBtn As RadioButton = CType(sender, RadioButton)

            If RadioBtn.Checked Then
                Me.Value = RadioBtn.MyValue
            End If

        End Sub

        Private Sub AddHandlers(ByVal RadioBtn As RadioButton)
            AddHandler RadioBtn.CheckedChanged, AddressOf HandleCheckChanged
        End Sub

        Private Sub RemoveHandlers(ByVal RadioBtn As RadioButton)
            RemoveHandler RadioBtn.CheckedChanged, AddressOf HandleCheckChanged
        End Sub

#End Region


#Region " Event Procedures "

        ''' <summary>
        ''' The new number is the highest MyValue so far plus one. For example, with existing values
        ''' 1, 2 and 4, the next button gets 5; numbers freed below the maximum are not reused.
        ''' MyValue is hidden from designer serialization, so at runtime buttons are renumbered 1,
        ''' 2, 3… in the order they are added. Other control types are destroyed with a message in
        ''' the designer and kept but ignored at runtime.
        ''' </summary>
        Private Sub RadioButtonGroup_ControlAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles MyBase.ControlAdded

            If e.Control.GetType Is GetType(RadioButton) OrElse e.Control.GetType.IsSubclassOf(GetType(RadioButton)) Then
                Dim MaxValue As Integer = 0
                Dim RadioBtn As RadioButton

                For Each RadioBtn In _RadioButtons
                    If MaxValue < RadioBtn.MyValue Then MaxValue = RadioBtn.MyValue
                Next

                CType(e.Control, RadioButton).SetMyValue(MaxValue + 1)
                _RadioButtons.Add(CType(e.Control, RadioButton))
                AddHandlers(CType(e.Control, RadioButton))

            Else

                If Me.DesignMode Then
                    MsgBox("This radio button group is only meant to support radio buttons that inherit from " & _
                           "VelmeNex.StrataFrame.UI.Windows.Forms.RadioButton.", _
                           vbApplicationModal)
                    CType(GetService(GetType(IDesignerHost)), IDesignerHost).DestroyComponent(e.Control)
                End If

            End If

        End Sub

        ''' <summary>
        ''' After removal the group is topped up to two buttons. That relies on the designer host;
        ''' at runtime there is normally no host, so the resulting exception is swallowed by the
        ''' catch.
        ''' </summary>
        Private Sub RadioButtonGroup_ControlRemoved(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles MyBase.ControlRemoved

            Try
                If e.Control.GetType Is GetType(RadioButton) OrElse e.Control.GetType.IsSubclassOf(GetType(RadioButton)) Then
                    _RadioButtons.Remove(CType(e.Control, RadioButton))
                    RemoveHandlers(CType(e.Control, RadioButton))
                End If

                If _RadioButtons.Count < 2 Then
                    Me.AddRadioButtons(2 - Me._RadioButtons.Count)
                End If

            Catch ex As Exception

            End Try

        End Sub

#End Region


#Region " Control Source Update Mode "

        ''' <summary>
        ''' Defaults to OnPropertyChanged. ResetControlSourceUpdateMode restores it, and
        ''' ShouldSerializeControlSourceUpdateMode writes it only when it differs.
        ''' </summary>
        Private _ControlSourceUpdateMode As ControlUpdateMode = ControlUpdateMode.OnPropertyChanged
        <Browsable(False), _
        EditorBrowsable(EditorBrowsableState.Never), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
        TypeConverter(GetType(System.ComponentModel.BooleanConverter))> _
        Public Property ControlSourceUpdateMode() As System.Windows.Forms.ControlUpdateMode Implements IBusinessBindable.ControlSourceUpdateMode
            Get
                Return _ControlSourceUpdateMode
            End Get
            Set(ByVal Value As System.Windows.Forms.ControlUpdateMode)
                _ControlSourceUpdateMode = Value
            End Set
        End Property

        Private Sub ResetControlSourceUpdateMode()
            _ControlSourceUpdateMode = ControlUpdateMode.OnPropertyChanged
        End Sub

        ''' <summary>
        ''' True only when the mode is not the OnPropertyChanged default, so the designer writes a
        ''' value only then.
        ''' </summary>
        Private Function ShouldSerializeControlSourceUpdateMode() As Boolean
            Return _ControlSourceUpdateMode <> ControlUpdateMode.OnPropertyChanged
        End Function

#End Region

    End Class

End Namespace
