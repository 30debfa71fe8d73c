Imports System.ComponentModel
Imports System.ComponentModel.Design

Namespace UI.Windows.Forms
    ''' <summary>
    ''' The designer attribute's assembly reference must name the exact extensibility assembly, or
    ''' the designer cannot be loaded.
    ''' </summary>
    <Designer("VelmeNex.StrataFrame.Extensibility.LocalizationDesigner, VelmeNex StrataFrame Extensibility, Version=1.8.2026.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7")> _
    <ToolboxBitmap(GetType(System.Windows.Forms.CheckBox))> _
Public Class CheckBox
        Inherits System.Windows.Forms.CheckBox
        Implements IBusinessBindable, IInitializeBusinessObject, ILocalizable, IInitOnFormLoad

        Private _BusinessObject As Business.BusinessLayer
        Private _BindingField As String = ""
        Private _BindingFormat As String = ""
        ''' <summary>
        ''' The bound control property is Checked, while the localized property stays Text.
        ''' </summary>
        Private _BindingProperty As String = "Checked"
        ''' <summary>
        ''' The default is False, so the business object enables and disables the check box through
        ''' BindingEditable unless this is set. The DefaultValue attribute on the property must stay
        ''' equal to this initializer.
        ''' </summary>
        Private _IgnoreManageUIReadOnlyState As Boolean = False
        Private _BusinessObjectEvaluated As Boolean = False
        Private _LocalizationKey As String = ""
        Private _PropertyToLocalize As String = "Text"

        Private Function IBusinessBindable_ShouldSerializeBindingUpdateMode() As Boolean Implements IBusinessBindable.ShouldSerializeBindingUpdateMode
            ' OnPropertyChanged is the default. This check, the reset and the field initializer
            ' must agree.
            Return _BindingUpdateMode <> DataSourceUpdateMode.OnPropertyChanged
        End Function
        Private Sub IBusinessBindable_ResetBindingUpdateMode() Implements IBusinessBindable.ResetBindingUpdateMode
            _BindingUpdateMode = DataSourceUpdateMode.OnPropertyChanged
        End Sub

        <Category("StrataFrame: Framework")> _
        <Description("Determines how the data source will be updated from the interaction with the control.")> _
        Public Overloads Property DataSourceUpdateMode() As DataSourceUpdateMode Implements IBusinessBindable.BindingUpdateMode
            Get
                Return _BindingUpdateMode
            End Get
            Set(ByVal value As DataSourceUpdateMode)
                _BindingUpdateMode = value
            End Set
        End Property
        Private _BindingUpdateMode As DataSourceUpdateMode = DataSourceUpdateMode.OnPropertyChanged

        Public Property BindingField() As String Implements IBusinessBindable.BindingField
            Get
                Return _BindingField
            End Get
            Set(ByVal value As String)
                _BindingField = value
            End Set
        End Property
        Public Shadows Property BusinessObject() As Business.BusinessLayerBase Implements IBusinessBindable.BusinessObject
            Get
                ' On the first read the field is defaulted through
                ' DefaultBusinessObjectToFormPrimary, using DesignMode and the designer host. The
                ' flag is set before the call, so a failing or reentrant call does not run it
                ' again.
                If Not _BusinessObjectEvaluated Then
                    _BusinessObjectEvaluated = True

                    ' Exceptions from the defaulting are ignored, and the getter returns whatever
                    ' the field holds.
                    Try
                        Business.BusinessBasics.DefaultBusinessObjectToFormPrimary(DesignMode, _BusinessObject, _
                                DirectCast(GetService(GetType(IDesignerHost)), IDesignerHost))

                    Catch OtherEx As Exception

                    End Try
                End If

                Return _BusinessObject
            End Get
            Set(ByVal value As Business.BusinessLayerBase)
                'Setting to null (Nothing/Is Nothing) on a property.
                If _BusinessObject IsNot Nothing AndAlso value IsNot _BusinessObject Then
                    ' Clearing the property or assigning a different object detaches the control
                    ' from the current object.
                    _BusinessObject.RemoveFromListOfBoundControls(Me)
                End If

                'If design time, then nothing to do here. Otherwise
                'set the object. By setting the object, the business layer takes control of this class.
                If Not DesignMode AndAlso value IsNot Nothing Then
                    ' At design time the object is only stored, so the designer never adds the
                    ' control to a business object's list.
                    value.AddToListOfBoundControls(Me)
                End If

                ' The value must be a Business.BusinessLayer or Nothing. DirectCast throws
                ' InvalidCastException for any other BusinessLayerBase.
                _BusinessObject = DirectCast(value, Business.BusinessLayer)
            End Set
        End Property
        Private Property BindingProperty() As String Implements IBusinessBindable.BindingProperty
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
        Private Property BindingFormat() As String Implements IBusinessBindable.BindingFormat
            Get
                Return _BindingFormat
            End Get
            Set(ByVal value As String)
                _BindingFormat = value
            End Set
        End Property
        Private Property BindingEditable() As Boolean Implements IBusinessBindable.BindingEditable
            Get
                ' The business object's editing state reaches the check box through Enabled.
                Return MyBase.Enabled
            End Get
            Set(ByVal value As Boolean)
                MyBase.Enabled = value
            End Set
        End Property
        Public Property BusinessObjectEvaluated() As Boolean Implements IInitializeBusinessObject.BusinessObjectEvaluated
            Get
                Return _BusinessObjectEvaluated
            End Get
            Set(ByVal value As Boolean)
                ' Setting this back to False through IInitializeBusinessObject makes the next
                ' BusinessObject read run the defaulting again.
                _BusinessObjectEvaluated = value
            End Set
        End Property
        Private Property LocalizationKey() As String Implements ILocalizable.LocalizationKey
            Get
                Return _LocalizationKey
            End Get
            Set(ByVal value As String)
                'Determine whether the control is being shown in the designer. If not, then go
                'ahead and set the text-related property to the appropriate localized value.
                _LocalizationKey = value

                ' The key is stored before localizing, so SetLocalizationOnControl sees the new
                ' value. At design time the designed text is kept. Any exception is ignored, so
                ' setting the key never throws.
                Try
                    If Not DesignMode Then
                        Localization.SetLocalizationOnControl(Me)
                    End If

                Catch OtherEx As Exception

                End Try

            End Set
        End Property
        Private Property PropertyToLocalize() As String Implements ILocalizable.PropertyToLocalize
            Get
                Return _PropertyToLocalize
            End Get
            Set(ByVal value As String)
                _PropertyToLocalize = value
            End Set
        End Property
        Private ReadOnly Property HasAdditionalLocalizations() As Boolean Implements ILocalizable.HasAdditionalLocalizations
            Get
                ' Text is the only localized property.
                Return False
            End Get
        End Property
        Public Function SetLocalization(ByVal PropertyName As String, ByVal LocalizedText As String) As Boolean _
                Implements ILocalizable.SetLocalization
            Dim ReturnValue As Boolean = False

            ' Only "Text" is handled, and the comparison is case-sensitive. Any other name returns
            ' False and changes nothing. PropertyName must not be Nothing.
            If PropertyName.Equals("Text") Then
                ReturnValue = True
                MyBase.Text = LocalizedText
            End If

            Return ReturnValue
        End Function

#Region "IInitOnFormLoad Implementation"
        Private Property ControlSourceUpdateMode() As ControlUpdateMode Implements IBusinessBindable.ControlSourceUpdateMode
            Get
                Return _ControlSourceUpdateMode
            End Get
            Set(ByVal value As ControlUpdateMode)
                _ControlSourceUpdateMode = value
            End Set
        End Property
        ''' <summary>
        ''' The reset and ShouldSerialize methods below compare against this same default.
        ''' </summary>
        Private _ControlSourceUpdateMode As ControlUpdateMode = ControlUpdateMode.OnPropertyChanged


        'This property is used by the designer to reset the default value. This only goes
        'into effect if someone is using the PropertyGrid in an IDE or somewhere else and
        'selects the Reset menu off the context menu of the property.
        Private Sub ResetControlSourceUpdateMode()
            _ControlSourceUpdateMode = ControlUpdateMode.OnPropertyChanged
        End Sub


        'This function is used by the Property Grid in the IDE, or any other program the uses
        'a PropertyGrid, to tell if a property has been modified (and therefore if it should be
        'serialized). This function compares the default value of the property against its
        'current value. If they're equal, then False is returned so that the property will not
        'be serialized. If they're not equal, then True is returned so the property will be serialized.
        Private Function ShouldSerializeControlSourceUpdateMode() As Boolean
            Return _ControlSourceUpdateMode <> ControlUpdateMode.OnPropertyChanged
        End Function


        Public Property ParentContainer() As IContainerControl Implements IInitOnFormLoad.ParentContainer
            Get
                ' Any failure in the lookup is ignored, and the cached value is returned, possibly
                ' Nothing.
                Try
                    'Only execute the code below if we have to create the ParentContainer.
                    If _ParentContainer Is Nothing AndAlso DesignMode Then
                        Dim HostRuntime As IDesignerHost = DirectCast(GetService(GetType(IDesignerHost)), IDesignerHost)

                        If Not HostRuntime Is Nothing Then
                            'If the root (comonent) is not a container control, then display
                            'the message. It must be a form, or inherit from the Container base class.
                            If (Array.IndexOf(HostRuntime.RootComponent.GetType.GetInterfaces, _
                                GetType(IContainerControl)) <= -1) AndAlso _
                                Not HostRuntime.RootComponent Is Me Then
                                ' This message is shown in the designer whenever a read finds an
                                ' unsuitable root. Because Nothing is not cached, later reads show
                                ' it again.
                                MsgBox("The object that the business object has been dropped on must implement " & vbNewLine & _
                                        "VelmeNex.StrataFrame.UI.Windows.Forms.IContainerControl.", _
                                        MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Invalid StrataFrame Container")

                                _ParentContainer = Nothing

                            ElseIf HostRuntime.RootComponent Is Me Then
                                _ParentContainer = Nothing

                            Else
                                'Damn, this is so cool. We just get the RootComponent and you 
                                'actually get back whatever object typed to the interface.
                                _ParentContainer = HostRuntime.RootComponent
                            End If
                        End If
                    End If

                Catch OtherEx As Exception

                End Try

                Return _ParentContainer
            End Get
            Set(ByVal value As IContainerControl)
                If Not DesignMode AndAlso value IsNot Nothing Then
                    'If we are here, then the setter is obviously being called to set our property
                    'so let's go ahead and set it. We need to add ourselves to that container's list
                    'so it will know what to call on it's ManageFocus. If ManageFocus doesn't
                    'get called, then the initial focus can't be set.
                    value.AddObjectToInitOnLoad(Me)
                End If

                _ParentContainer = value
            End Set
        End Property
        Private _ParentContainer As IContainerControl
        Private Property InitializationPriority() As Integer Implements IInitOnFormLoad.InitializationPriority
            Get
                Return _InitializationPriority
            End Get
            Set(ByVal value As Integer)
                _InitializationPriority = value
            End Set
        End Property
        Private _InitializationPriority As Integer = 150
#End Region

        Public Event ParentFormLoading() Implements IInitOnFormLoad.ParentFormLoading

        Private Sub RaiseParentFormLoadingEvent() Implements IInitOnFormLoad.RaiseParentFormLoadingEvent
            ' The container calls this to raise ParentFormLoading on the control.
            RaiseEvent ParentFormLoading()
        End Sub

        Protected Sub InitializeObject() Implements IInitOnFormLoad.InitializeObject
            ' This applies localization when the form loads. Unlike the key setter, it does not
            ' catch exceptions.
            Localization.SetLocalizationOnControl(Me)
        End Sub
    End Class
End Namespace 'VelmeNex.StrataFrame.UI.Windows.Forms
