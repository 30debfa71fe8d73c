' A numeric up-down control that can be bound to a business object through IBusinessBindable, with
' Value as the bound property by default. Binding settings are plain fields for the binding code
' to read. The business object is defaulted lazily on first read, and the control registers itself
' with each object assigned at run time. Each key release parses the typed text into Value and
' writes it straight to the data source, falling back to the current Value when any step fails.
#Region "Imports"

Imports System.ComponentModel
Imports System.ComponentModel.Design

Imports VelmeNex.StrataFrame.Business

#End Region

Namespace UI.Windows.Forms

    <ToolboxBitmap(GetType(System.Windows.Forms.NumericUpDown))>
    Public Class NumericUpDown
        Inherits System.Windows.Forms.NumericUpDown
        Implements IBusinessBindable
        Implements IInitializeBusinessObject

#Region "Const Declarations"
#End Region

#Region "Declarations"

        'IBusinessBindable
        Private _BusinessObject As BusinessLayer
        Private _BindingField As String = ""
        Private _BindingFormat As String = ""
        ''' <summary>
        ''' Names the control property that binding targets; the KeyUp handler also uses it to find
        ''' the binding to write.
        ''' </summary>
        Private _BindingProperty As String = "Value"
        Private _IgnoreManageUIReadOnlyState As Boolean = False
        ''' <summary>
        ''' Set before the first defaulting attempt in the BusinessObject getter;
        ''' IInitializeBusinessObject can clear it to allow another attempt.
        ''' </summary>
        Private _BusinessObjectEvaluated As Boolean = False
        Private _BindingUpdateMode As System.Windows.Forms.DataSourceUpdateMode = DataSourceUpdateMode.OnPropertyChanged

        'Additional Declarations
        Private _OrgBackColor As Color

        Private _ControlSourceUpdateMode As System.Windows.Forms.ControlUpdateMode = System.Windows.Forms.ControlUpdateMode.OnPropertyChanged

#End Region

#Region "New"
#End Region

#Region "Properties"

        ''' <summary>
        ''' True only when the mode is not OnPropertyChanged, the initial value that
        ''' ResetBindingUpdateMode restores.
        ''' </summary>
        Private Function ShouldSerializeBindingUpdateMode() As Boolean Implements IBusinessBindable.ShouldSerializeBindingUpdateMode
            Return _BindingUpdateMode <> DataSourceUpdateMode.OnPropertyChanged
        End Function

        Private Sub ResetBindingUpdateMode() Implements IBusinessBindable.ResetBindingUpdateMode
            _BindingUpdateMode = DataSourceUpdateMode.OnPropertyChanged
        End Sub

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

                ' On the first read the field goes to DefaultBusinessObjectToFormPrimary with the
                ' design-mode flag and any designer host. Because the flag is set first and
                ' exceptions are swallowed, a failure is not retried until BusinessObjectEvaluated
                ' is cleared.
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
                If Not _BusinessObject Is Nothing AndAlso Not _BusinessObject Is value Then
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

        Public Property BindingEditable() As Boolean Implements IBusinessBindable.BindingEditable
            Get
                Return Me.Enabled
            End Get
            Set(ByVal value As Boolean)

                ' Disabling stores BackColor and shows ControlLightLight; enabling puts back the
                ' color stored at the last disable, and only then does Enabled change.
                If value = False Then
                    _OrgBackColor = Me.BackColor
                    Me.BackColor = SystemColors.ControlLightLight
                Else
                    Me.BackColor = _OrgBackColor
                End If

                Me.Enabled = value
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

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' Pushes typed text to the data source on every key release instead of waiting for
        ''' validation. Value is set from Decimal.Parse, which follows the current culture, and the
        ''' binding registered on BindingProperty then writes its value out.
        ''' </summary>
        Private Sub NumericUpDown_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
            Try
                Me.Value = Decimal.Parse(Me.Text)

                Me.DataBindings(Me.BindingProperty).WriteValue()
            Catch ex As Exception
                ' Any failure ends here: text that is not a number, a number outside Minimum to
                ' Maximum, or no binding on BindingProperty. Text is rebuilt from Value, so with
                ' Maximum 100 and Value 5, typing 250 shows 5 again.
                Me.Text = Me.Value.ToString
            End Try

        End Sub

#End Region

#Region "Control Source"

        ''' <summary>
        ''' Kept for the binding code; OnPropertyChanged is the default that the ShouldSerialize and
        ''' Reset members below use.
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

    End Class
End Namespace
