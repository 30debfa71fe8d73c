Imports VelmeNex.StrataFrame.Business
Imports System.ComponentModel

Namespace UI.Windows.Forms

''' <summary>
''' Simple internet webbrowser that implements Business support
''' </summary>
''' <remarks>
''' Because the web browser is properly in a .Net 2 project,
''' the refreshing behaviour is different from what it would
''' have been if it was.Net 1.1.  The .Net 2 web browser is 
''' now a thread at startup, so theoritically the form can be
''' loaded before webbrowser has finished refreshing.
''' </remarks>
<ToolboxBitmap(GetType(System.Windows.Forms.WebBrowser))> _
Public Class WebBrowser : Inherits System.Windows.Forms.WebBrowser : Implements IBusinessBindable

    Public Sub New()
        MyBase.New()
    End Sub

#Region " Declarations "

    Private _BusinessObject As BusinessLayer
    Private _BindingField As String = ""
    Private _BindingFormat As String = ""
    ''' <summary>
    ''' By default the bound field is shown as the document's HTML.
    ''' </summary>
    Private _BindingProperty As String = "DocumentText"
    Private _IgnoreManageUIReadOnlyState As Boolean = False
    Private _Refreshed As Boolean = False
    ''' <summary>
    ''' These defaults must match the values used by the ShouldSerialize and Reset methods below.
    ''' </summary>
    Private _BindingUpdateMode As System.Windows.Forms.DataSourceUpdateMode = System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged
    Private _ControlSourceUpdateMode As System.Windows.Forms.ControlUpdateMode = System.Windows.Forms.ControlUpdateMode.OnPropertyChanged

#End Region

    Private Function ShouldSerializeBindingUpdateMode() As Boolean Implements IBusinessBindable.ShouldSerializeBindingUpdateMode
        Return Not Me._BindingUpdateMode = System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged
    End Function

    Private Sub ResetBindingUpdateMode() Implements IBusinessBindable.ResetBindingUpdateMode
        Me._BindingUpdateMode = System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged
    End Sub

    ''' <summary>
    ''' Determines how the data source will be updated from the interaction with the control.
    ''' </summary>
    <System.ComponentModel.Category("StrataFrame: Framework")> _
    <System.ComponentModel.Description("Determines how the data source will be updated from the interaction with the control.")> _
    Public Property DataSourceUpdateMode() As System.Windows.Forms.DataSourceUpdateMode Implements IBusinessBindable.BindingUpdateMode
        Get
            Return Me._BindingUpdateMode
        End Get
        Set(ByVal Value As System.Windows.Forms.DataSourceUpdateMode)
            Me._BindingUpdateMode = Value
        End Set
    End Property

    Public Property BindingField() As String Implements IBusinessBindable.BindingField
        Get
            Return _BindingField
        End Get
        Set(ByVal Value As String)
            _BindingField = Value
        End Set
    End Property

    Public Property BusinessObject() As VelmeNex.StrataFrame.Business.BusinessLayerBase Implements IBusinessBindable.BusinessObject
        Get
            Return _BusinessObject
        End Get
        Set(ByVal Value As BusinessLayerBase)
            ' The previous object is unregistered whenever Nothing or another object is assigned.
            If Not _BusinessObject Is Nothing AndAlso Value IsNot _BusinessObject Then
                _BusinessObject.RemoveFromListOfBoundControls(Me)
            End If
            ' No registration happens in design mode, so designer assignments never hook into a
            ' live business object.
            If Not Me.DesignMode Then
                If Not Value Is Nothing Then
                    Value.AddToListOfBoundControls(Me)
                End If
            End If
            ' The value must be a BusinessLayer or Nothing, or this cast throws.
            _BusinessObject = CType(Value, BusinessLayer)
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

    ''' <summary>
    ''' If True, the control will ignore that auto manage editing state of
    ''' the business object.  The control will not be automatically enabled/disabled
    ''' by the business object.
    ''' </summary>
    <System.ComponentModel.Category("StrataFrame: Framework")> _
    <System.ComponentModel.Description("If True, the control will ignore that auto manage editing state of the business object.  The control will not be automatically enabled/disabled by the business object.")> _
    <System.ComponentModel.DefaultValue(False)> _
    Public Property IgnoreManageUIReadOnlyState() As Boolean Implements IBusinessBindable.IgnoreManageUIReadOnlyState
        Get
            Return Me._IgnoreManageUIReadOnlyState
        End Get
        Set(ByVal Value As Boolean)
            Me._IgnoreManageUIReadOnlyState = Value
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

    Public Property BindingEditable() As Boolean Implements IBusinessBindable.BindingEditable
        Get
            ' The content is never written back, and assignments are ignored.
            Return False
        End Get
        Set(ByVal Value As Boolean)

        End Set
    End Property

    Private Sub WebBrowser_DocumentCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles MyBase.DocumentCompleted
        ' Bindings may push their value before the browser finishes its first load, so values are
        ' read again once, on the first DocumentCompleted. The flag is set before ReadValue
        ' because assigning DocumentText raises DocumentCompleted again and would otherwise loop.
        If Not Me._Refreshed Then
            Dim bd As System.Windows.Forms.Binding
            Me._Refreshed = True
            ' Changed to Read not refresh
            For Each bd In Me.DataBindings
                bd.ReadValue()
            Next
        End If
    End Sub

    Public Property ControlSourceUpdateMode() As System.Windows.Forms.ControlUpdateMode Implements IBusinessBindable.ControlSourceUpdateMode
        Get
            Return _ControlSourceUpdateMode
        End Get
        Set(ByVal Value As System.Windows.Forms.ControlUpdateMode)
            _ControlSourceUpdateMode = Value
        End Set
    End Property

    ''' <summary>
    ''' These two methods are not part of the interface. The designer finds them by name.
    ''' </summary>
    Private Sub ResetControlSourceUpdateMode()
        Me._ControlSourceUpdateMode = System.Windows.Forms.ControlUpdateMode.OnPropertyChanged
    End Sub

    Private Function ShouldSerializeControlSourceUpdateMode() As Boolean
        Return Me._ControlSourceUpdateMode <> System.Windows.Forms.ControlUpdateMode.OnPropertyChanged
    End Function

End Class

End Namespace
