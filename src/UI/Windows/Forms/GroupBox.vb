' Extends the Windows Forms group box so it can take part in business-object binding, localization
' and form-load initialization. Setting BusinessObject adds the box to that object's list of bound
' controls and removes it from the list of the object held before. Setting ParentContainer at run
' time queues the box with the container for initialization on load. Both InitializeObject and a
' run-time change of LocalizationKey pass the box to the shared Localization helper, and
' SetLocalization accepts only the Text property. At design time neither registration happens;
' ParentContainer is instead resolved from the designer's root component.
Namespace UI.Windows.Forms
    <System.ComponentModel.Designer("VelmeNex.StrataFrame.Extensibility.ParentLocalizationDesigner, " & _
            "VelmeNex StrataFrame Extensibility, Version=1.8.2026.1, Culture=neutral, PublicK" & _
            "eyToken=99fe9917f71608a7")> _
    <System.Drawing.ToolboxBitmap(GetType(System.Windows.Forms.GroupBox))> _
    Public Class GroupBox
        Inherits System.Windows.Forms.GroupBox
        Implements IBusinessBindable
        Implements ILocalizable
        Implements IInitOnFormLoad

        ''' <summary>
        ''' Business object whose bound-controls list currently holds this box; the BusinessObject
        ''' setter keeps that list and this field in step.
        ''' </summary>
        Private _BusinessObject As VelmeNex.StrataFrame.Business.BusinessLayer
        Private _BindingField As String = ""
        Private _BindingFormat As String = ""
        ''' <summary>
        ''' "Text" is the default target for binding, matching the localization default below.
        ''' </summary>
        Private _BindingProperty As String = "Text"
        ''' <summary>
        ''' Defaults to True, matching the DefaultValue attribute on the property, so the designer
        ''' writes it out only when it is set to False.
        ''' </summary>
        Private _IgnoreManageUIReadOnlyState As Boolean = True
        Private _LocalizationKey As String = ""
        ''' <summary>
        ''' SetLocalization only acts on "Text", so another name here would not change the box's
        ''' caption through that method.
        ''' </summary>
        Private _PropertyToLocalize As String = "Text"
        ''' <summary>
        ''' Both update modes default to OnPropertyChanged, which their ShouldSerialize and Reset
        ''' methods treat as the unchanged value.
        ''' </summary>
        Private _BindingUpdateMode As System.Windows.Forms.DataSourceUpdateMode = System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged
        Private _ControlSourceUpdateMode As System.Windows.Forms.ControlUpdateMode = System.Windows.Forms.ControlUpdateMode.OnPropertyChanged
        ''' <summary>
        ''' Default priority of 150, exposed to the container through
        ''' IInitOnFormLoad.InitializationPriority.
        ''' </summary>
        Private _InitializationPriority As Integer = 150
        ''' <summary>
        ''' Filled either by the ParentContainer setter or, at design time, lazily by its getter.
        ''' </summary>
        Private _ParentContainer As IContainerControl

#Region " IBusinessBindable Properties and Methods "

        Private Function IBusinessBindable_ShouldSerializeBindingUpdateMode() As Boolean _
        Implements IBusinessBindable.ShouldSerializeBindingUpdateMode

            ' True only when the mode differs from the default; for example OnValidation gives
            ' True and OnPropertyChanged gives False.
            Return Not (_BindingUpdateMode = System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged)

        End Function

        Private Sub IBusinessBindable_ResetBindingUpdateMode() _
        Implements IBusinessBindable.ResetBindingUpdateMode

            _BindingUpdateMode = System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged

        End Sub

        ''' <summary>
        ''' Shadows the base member of the same name and backs the interface's BindingUpdateMode; it
        ''' only stores the value and applies nothing to a binding itself.
        ''' </summary>
        <System.ComponentModel.Category("StrataFrame: Framework")> _
        <System.ComponentModel.Description("Determines how the data source will be updated from the interaction with the control.")> _
        Public Shadows Property DataSourceUpdateMode() As System.Windows.Forms.DataSourceUpdateMode _
        Implements IBusinessBindable.BindingUpdateMode
            Get
                Return _BindingUpdateMode
            End Get
            Set(ByVal value As System.Windows.Forms.DataSourceUpdateMode)
                _BindingUpdateMode = value
            End Set
        End Property

        Public Property BindingField() As String _
        Implements IBusinessBindable.BindingField

            Get
                Return _BindingField
            End Get
            Set(ByVal value As String)
                _BindingField = value
            End Set
        End Property

        Public Property BusinessObject() As VelmeNex.StrataFrame.Business.BusinessLayerBase _
        Implements IBusinessBindable.BusinessObject

            Get
                Return _BusinessObject
            End Get
            Set(ByVal Value As VelmeNex.StrataFrame.Business.BusinessLayerBase)
                ' Assigning Nothing or another object unregisters from the object held so far.
                ' Registration with a new object happens before the field is replaced, and never
                ' at design time.
                If Not _BusinessObject Is Nothing AndAlso Value IsNot _BusinessObject Then
                    _BusinessObject.RemoveFromListOfBoundControls(Me)
                End If
                If Value IsNot Nothing AndAlso Not Me.DesignMode Then Value.AddToListOfBoundControls(Me)

                _BusinessObject = Value
            End Set
        End Property

        Public Property BindingProperty() As String _
        Implements IBusinessBindable.BindingProperty

            Get
                Return _BindingProperty
            End Get
            Set(ByVal value As String)
                _BindingProperty = value
            End Set
        End Property

        <System.ComponentModel.Category("StrataFrame: Framework")> _
        <System.ComponentModel.DefaultValue(True)> _
        <System.ComponentModel.Description("If True, the control will ignore that auto manage editing state of the b" & _
            "usiness object.  The control will not be automatically enabled/disabled by the b" & _
            "usiness object.")> _
        Public Property IgnoreManageUIReadOnlyState() As Boolean Implements IBusinessBindable.IgnoreManageUIReadOnlyState
            Get
                Return _IgnoreManageUIReadOnlyState
            End Get
            Set(ByVal value As Boolean)
                _IgnoreManageUIReadOnlyState = value
            End Set
        End Property

        Public Property BindingFormat() As String _
        Implements IBusinessBindable.BindingFormat

            Get
                Return _BindingFormat
            End Get
            Set(ByVal value As String)
                _BindingFormat = value
            End Set
        End Property

        Public Property BindingEditable() As Boolean Implements IBusinessBindable.BindingEditable
            Get
                ' Editability is mapped onto Enabled, so a non-editable box also disables every
                ' child control inside it, as Windows Forms does for a disabled container.
                Return Me.Enabled
            End Get
            Set(ByVal value As Boolean)
                Me.Enabled = value
            End Set
        End Property

#End Region

#Region " ILocalizable Properties and Methods "

        Public Property LocalizationKey() As String Implements ILocalizable.LocalizationKey
            Get
                Return _LocalizationKey
            End Get
            Set(ByVal Value As String)
                _LocalizationKey = Value

                Try
                    ' Localizing at once at run time lets a key set after load still take effect;
                    ' any exception from the helper is swallowed, so assigning the key never
                    ' fails.
                    If Not Me.DesignMode Then
                        Localization.SetLocalizationOnControl(Me)
                    End If
                Catch ex As Exception
                    ' Ignore
                End Try
            End Set
        End Property

        Public Property PropertyToLocalize() As String Implements ILocalizable.PropertyToLocalize
            Get
                Return _PropertyToLocalize
            End Get
            Set(ByVal Value As String)
                _PropertyToLocalize = Value
            End Set
        End Property

        Public ReadOnly Property HasAdditionalLocalizations() As Boolean Implements ILocalizable.HasAdditionalLocalizations
            Get
                ' No properties beyond PropertyToLocalize are localized for this control.
                Return False
            End Get
        End Property

        Public Function SetLocalization(ByVal PropertyName As String, ByVal LocalizedText As String) As Boolean Implements ILocalizable.SetLocalization
            ' Returns True only for the exact, case-sensitive name "Text"; for example "text" or
            ' "Caption" leave the caption unchanged and return False.
            SetLocalization = False

            If PropertyName.Equals("Text") Then
                SetLocalization = True
                Me.Text = LocalizedText
            End If
        End Function

#End Region

#Region " IInitOnFormLoad Properties and Methods "

        Public Property ControlSourceUpdateMode() As System.Windows.Forms.ControlUpdateMode Implements IBusinessBindable.ControlSourceUpdateMode
            Get
                Return _ControlSourceUpdateMode
            End Get
            Set(ByVal value As System.Windows.Forms.ControlUpdateMode)
                _ControlSourceUpdateMode = value
            End Set
        End Property

        Private Sub ResetControlSourceUpdateMode()
            _ControlSourceUpdateMode = System.Windows.Forms.ControlUpdateMode.OnPropertyChanged
        End Sub

        Private Function ShouldSerializeControlSourceUpdateMode() As Boolean
            ' ControlUpdateMode.OnPropertyChanged is 0 and Never is 1, so CBool is True exactly
            ' when the mode differs from the default.
            Return CBool(_ControlSourceUpdateMode)
        End Function

        Public Property ParentContainer() As IContainerControl Implements IInitOnFormLoad.ParentContainer
            Get
                ' Any failure in the service lookup or the cast is swallowed, and the getter
                ' returns whatever the field held.
                Try
                    ' Resolution runs only in the designer and only while the field is Nothing; at
                    ' run time the getter returns what the setter stored.
                    If _ParentContainer Is Nothing AndAlso Me.DesignMode Then
                        ' Try to get reference to a control implementing IContainerControl
                        Dim host As System.ComponentModel.Design.IDesignerHost
                        host = CType(Me.GetService(GetType(System.ComponentModel.Design.IDesignerHost)), System.ComponentModel.Design.IDesignerHost)

                        ' Identify if we are derived from the parent container
                        If Not host Is Nothing Then
                            ' The root component is the object being designed, so its interfaces
                            ' tell whether it can act as the container.
                            Dim ifaces() As Type = host.RootComponent.GetType().GetInterfaces()

                            ' IndexOf gives -1 when the root does not implement IContainerControl;
                            ' no warning is shown when the root is this box itself, as when a
                            ' derived group box is being designed.
                            If Array.IndexOf(ifaces, GetType(IContainerControl)) <= -1 AndAlso host.RootComponent IsNot Me Then
                                MsgBox("The object that the business object has been dropped on must implement " & vbCrLf & "VelmeNex.StrataFrame.UI.Windows.Forms.IContainerControl.", MsgBoxStyle.Exclamation, "Invalid StrataFrame Container")
                                ' The field stays Nothing, so the same check and warning run again
                                ' on the next design-time read.
                                _ParentContainer = Nothing
                            Else
                                ' A box that is itself the designed root has no parent container.
                                If host.RootComponent Is Me Then
                                    _ParentContainer = Nothing
                                Else
                                    _ParentContainer = CType(host.RootComponent, IContainerControl)
                                End If
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' do nothing
                End Try

                Return _ParentContainer
            End Get
            Set(ByVal value As IContainerControl)
                ' Registration happens before the field is stored and only at run time, mirroring
                ' how BusinessObject registers the box.
                If Not Me.DesignMode AndAlso Not value Is Nothing Then
                    value.AddObjectToInitOnLoad(Me)
                End If
                _ParentContainer = value
            End Set
        End Property

        Public Property InitializationPriority() As Integer Implements IInitOnFormLoad.InitializationPriority
            Get
                Return _InitializationPriority
            End Get
            Set(ByVal value As Integer)
                _InitializationPriority = value
            End Set
        End Property

        Public Event ParentFormLoading() Implements IInitOnFormLoad.ParentFormLoading

        ''' <summary>
        ''' Private implementation, reachable only through the interface; it raises
        ''' ParentFormLoading to any subscribers.
        ''' </summary>
        Private Sub RaiseParentFormLoadingEvent() Implements IInitOnFormLoad.RaiseParentFormLoadingEvent
            RaiseEvent ParentFormLoading()
        End Sub

        Protected Sub InitializeObject() Implements IInitOnFormLoad.InitializeObject
            ' Applies localization for the current LocalizationKey; unlike in the LocalizationKey
            ' setter, exceptions here are not caught and reach the caller.
            Localization.SetLocalizationOnControl(Me)
        End Sub

#End Region

    End Class
End Namespace
