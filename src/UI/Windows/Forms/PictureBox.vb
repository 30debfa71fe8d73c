' A picture box that can be bound to a business object through IBusinessBindable, with Image as
' the bound property by default. The binding settings are plain fields for the binding code to
' read. The only logic is in the BusinessObject setter, which moves this control's registration
' from the old object to the new one, and in BindingEditable, which maps editability onto Enabled.
' Unlike the text controls, the business object is not defaulted lazily: the getter returns
' whatever was last assigned.
Imports System.ComponentModel
Imports VelmeNex.StrataFrame.Business

Namespace UI.Windows.Forms

    <ToolboxBitmap(GetType(System.Windows.Forms.PictureBox))>
    Public Class PictureBox
        Inherits System.Windows.Forms.PictureBox
        Implements IBusinessBindable

#Region "Const Declarations"
#End Region

#Region "Declarations"

        'IBusinessBindable
        Private _BusinessObject As BusinessLayer
        Private _BindingField As String = ""
        Private _BindingFormat As String = ""
        ''' <summary>
        ''' Control property that binding targets by default, so the picture follows the bound
        ''' field.
        ''' </summary>
        Private _BindingProperty As String = "Image"
        Private _IgnoreManageUIReadOnlyState As Boolean = False
        ''' <summary>
        ''' Kept for the binding code; the ShouldSerialize and Reset members treat OnPropertyChanged
        ''' as the default.
        ''' </summary>
        Private _BindingUpdateMode As System.Windows.Forms.DataSourceUpdateMode = DataSourceUpdateMode.OnPropertyChanged

        'Additional Declarations
        Private _ControlSourceUpdateMode As System.Windows.Forms.ControlUpdateMode = System.Windows.Forms.ControlUpdateMode.OnPropertyChanged

#End Region

#Region "New"

#End Region

#Region "Properties"

        ''' <summary>
        ''' True only when the mode has been changed from OnPropertyChanged, which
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
                ' Returns the stored field without trying to default it, so it stays Nothing until
                ' something assigns an object.
                Return _BusinessObject
            End Get
            Set(ByVal value As Business.BusinessLayerBase)
                ' Clearing or replacing the business object unregisters this control from the previous one.
                If _BusinessObject IsNot Nothing AndAlso value IsNot _BusinessObject Then
                    ' Runs when the object is cleared or replaced, so the old object stops listing
                    ' this control; assigning the same object again skips it.
                    _BusinessObject.RemoveFromListOfBoundControls(Me)
                End If

                ' Registration happens only outside design mode, so designer-time assignments are
                ' just stored.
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
                ' Editability is Enabled alone; unlike the text controls, no colors are saved or
                ' changed.
                Me.Enabled = value
            End Set
        End Property

#End Region

#Region "Control Source"

        ''' <summary>
        ''' Kept for the binding code; ShouldSerializeControlSourceUpdateMode writes it only when it
        ''' is not OnPropertyChanged, and ResetControlSourceUpdateMode restores that value.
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
