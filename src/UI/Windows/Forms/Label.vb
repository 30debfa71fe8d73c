' Extends the standard Windows Forms label so it can take part in business-object data binding,
' text localization and form-load initialization. Most binding settings are plain stored values
' for the bound business object to read. Assigning BusinessObject at run time adds the label to
' that object's list of bound controls and removes it from the previous object's list. Assigning
' ParentContainer at run time queues the label with the container for init-on-load.
' InitializeObject, reached through IInitOnFormLoad, applies localization. In the designer, the
' parent container is worked out on demand from the designer host's root component.
Imports System.ComponentModel
Imports System.ComponentModel.Design

Namespace UI.Windows.Forms
  <System.ComponentModel.Designer("VelmeNex.StrataFrame.Extensibility.LocalizationDesigner, VelmeNex StrataFrame Extensibility, Version=1.8.2026.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7")>
  <System.Drawing.ToolboxBitmap(GetType(System.Windows.Forms.Label))>
  Public Class Label
    Inherits System.Windows.Forms.Label
    Implements VelmeNex.StrataFrame.UI.ILocalizable
    Implements VelmeNex.StrataFrame.UI.IInitOnFormLoad
    Implements IBusinessBindable

    ''' <summary>
    ''' Holds the bound business object; Nothing means the label is registered with no object.
    ''' </summary>
    Private _BusinessObject As VelmeNex.StrataFrame.Business.BusinessLayer
    Private _BindingField As String = ""
    ''' <summary>
    ''' Names the label property that receives the bound field's value; Text unless changed.
    ''' </summary>
    Private _BindingProperty As String = "Text"
    Private _BindingFormat As String = ""
    Private _IgnoreManageUIReadOnlyState As Boolean = True
    Private _LocalizationKey As String = ""
    Private _PropertyToLocalize As String = "Text"
    ''' <summary>
    ''' Both update modes start at OnPropertyChanged, the value their ShouldSerialize functions
    ''' treat as the default.
    ''' </summary>
    Private _BindingUpdateMode As DataSourceUpdateMode = DataSourceUpdateMode.OnPropertyChanged
    Private _ControlSourceUpdateMode As ControlUpdateMode = ControlUpdateMode.OnPropertyChanged
    ''' <summary>
    ''' Stored only for the container's init-on-load handling; the label itself never reads it, and
    ''' it stays 150 unless set.
    ''' </summary>
    Private _InitializationPriority As Integer = 150
    ''' <summary>
    ''' Filled by the setter, or in the designer lazily by the getter from the designer host.
    ''' </summary>
    Private _ParentContainer As IContainerControl

    ''' <summary>
    ''' Designer serialization hook: returns True only for a non-default mode. For example,
    ''' OnValidation gives True and is written out, while OnPropertyChanged gives False and is
    ''' omitted.
    ''' </summary>
    Private Function ShouldSerializeBindingUpdateMode() As Boolean Implements IBusinessBindable.ShouldSerializeBindingUpdateMode
      Return _BindingUpdateMode <> DataSourceUpdateMode.OnPropertyChanged
    End Function

    ''' <summary>
    ''' Restores the value ShouldSerializeBindingUpdateMode compares against, so after a reset
    ''' nothing is serialized.
    ''' </summary>
    Private Sub ResetBindingUpdateMode() Implements IBusinessBindable.ResetBindingUpdateMode
      _BindingUpdateMode = DataSourceUpdateMode.OnPropertyChanged
    End Sub

    ''' <summary>
    ''' The public name DataSourceUpdateMode maps onto the interface member BindingUpdateMode; it
    ''' only stores the value.
    ''' </summary>
    <System.ComponentModel.Category("StrataFrame: Framework")>
    <System.ComponentModel.Description("Determines how the data source will be updated from the interaction with the control.")>
    Public Property DataSourceUpdateMode() As DataSourceUpdateMode Implements IBusinessBindable.BindingUpdateMode
      Get
        Return Me._BindingUpdateMode
      End Get
      Set(ByVal Value As DataSourceUpdateMode)
        Me._BindingUpdateMode = Value
      End Set
    End Property

    Public Property BindingField() As String Implements IBusinessBindable.BindingField
      Get
        Return Me._BindingField
      End Get
      Set(ByVal Value As String)
        Me._BindingField = Value
      End Set
    End Property

    Public Property BusinessObject() As VelmeNex.StrataFrame.Business.BusinessLayerBase Implements IBusinessBindable.BusinessObject
      Get
        Return Me._BusinessObject
      End Get
      Set(ByVal Value As VelmeNex.StrataFrame.Business.BusinessLayerBase)
        ' Unregistering runs when the value is cleared to Nothing or set to another object, and it
        ' runs in design mode as well.
        If Me._BusinessObject IsNot Nothing AndAlso Value IsNot Me._BusinessObject Then
          Me._BusinessObject.RemoveFromListOfBoundControls(Me)
        End If

        ' Registration needs run time and a non-null object, so in the designer the object is
        ' stored without being registered.
        If Me.DesignMode = False AndAlso (Not Value Is Nothing) Then
          Value.AddToListOfBoundControls(Me)
        End If

        ' The removal check above compares against the old field value, so this assignment has to
        ' stay after it.
        Me._BusinessObject = Value
      End Set
    End Property

    Public Property BindingProperty() As String Implements IBusinessBindable.BindingProperty
      Get
        Return Me._BindingProperty
      End Get
      Set(ByVal Value As String)
        Me._BindingProperty = Value
      End Set
    End Property

    <System.ComponentModel.Category("StrataFrame: Framework")>
    <System.ComponentModel.DefaultValue(True)>
    <System.ComponentModel.Description("If True, the control will ignore that auto manage editing state of the business object.  The control will not be automatically enabled/disabled by the business object.")>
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
        Return Me._BindingFormat
      End Get
      Set(ByVal Value As String)
        Me._BindingFormat = Value
      End Set
    End Property

    ''' <summary>
    ''' Editability maps onto Enabled, so setting BindingEditable to False disables the label and greys its
    ''' text.
    ''' </summary>
    Public Property BindingEditable() As Boolean Implements IBusinessBindable.BindingEditable
      Get
        Return Me.Enabled
      End Get
      Set(ByVal value As Boolean)
        Me.Enabled = value
      End Set
    End Property

    Public Property LocalizationKey() As String Implements ILocalizable.LocalizationKey
      Get
        Return Me._LocalizationKey
      End Get
      Set(ByVal Value As String)
        Me._LocalizationKey = Value

        ' At run time the new key is applied straight away. Any exception is discarded, so the key
        ' stays stored even when applying it fails.
        Try
          If Me.DesignMode = False Then
            VelmeNex.StrataFrame.UI.Localization.SetLocalizationOnControl(Me)
          End If
        Catch e As Exception
          ' do nothing
        End Try
      End Set
    End Property

    Public Property PropertyToLocalize() As String Implements ILocalizable.PropertyToLocalize
      Get
        Return Me._PropertyToLocalize
      End Get
      Set(ByVal Value As String)
        Me._PropertyToLocalize = Value
      End Set
    End Property

    Public ReadOnly Property HasAdditionalLocalizations() As Boolean Implements ILocalizable.HasAdditionalLocalizations
      Get
        ' Always False, because Text is the only property SetLocalization accepts.
        Return False
      End Get
    End Property

    ''' <summary>
    ''' Sets Text and returns True only when PropertyName is exactly "Text", a case-sensitive match
    ''' made regardless of PropertyToLocalize. Names such as "text" or "Caption" return False and
    ''' change nothing, and a Nothing name throws.
    ''' </summary>
    Public Function SetLocalization(ByVal PropertyName As String, ByVal LocalizedText As String) As Boolean Implements ILocalizable.SetLocalization
      Dim Result As Boolean = False

      If PropertyName.Equals("Text") Then
        Result = True
        Me.Text = LocalizedText
      End If

      Return Result
    End Function

    Public Property ControlSourceUpdateMode() As ControlUpdateMode Implements IBusinessBindable.ControlSourceUpdateMode
      Get
        Return Me._ControlSourceUpdateMode
      End Get
      Set(ByVal Value As ControlUpdateMode)
        Me._ControlSourceUpdateMode = Value
      End Set
    End Property
    ''' <summary>
    ''' Private and outside any interface, so only the designer's ResetX naming convention finds it;
    ''' it restores OnPropertyChanged.
    ''' </summary>
    Private Sub ResetControlSourceUpdateMode()
      Me._ControlSourceUpdateMode = ControlUpdateMode.OnPropertyChanged
    End Sub
    ''' <summary>
    ''' Found by the designer's ShouldSerializeX naming convention; True only when the mode differs
    ''' from OnPropertyChanged.
    ''' </summary>
    Private Function ShouldSerializeControlSourceUpdateMode() As Boolean
      Return Me._ControlSourceUpdateMode <> ControlUpdateMode.OnPropertyChanged
    End Function


    Public Property ParentContainer() As IContainerControl Implements IInitOnFormLoad.ParentContainer
      Get
        ' If this control (and when it is on a form/container control) 
        '  has been copied through the "cut/paste", the bound objects
        '  are copied, too, and retain information on the parent form.
        '  If this information is not cleraed out, the Designer will crash,
        '  because it cannot create a sub-component.
        Try
          ' Resolution runs only in the designer and only while the field is empty, so a found
          ' container is kept; cases that leave it Nothing repeat the lookup on every read.
          If Me._ParentContainer Is Nothing AndAlso Me.DesignMode = True Then
            ' we will attempt to set the _ParentContainer value ourselves.
            Dim objService As IDesignerHost = CType(Me.GetService(GetType(IDesignerHost)), IDesignerHost)
            If Not objService Is Nothing Then

              ' GetInterfaces includes interfaces inherited from base types, so a root deriving
              ' from a container class still matches.
              Dim RootControl As Type = objService.RootComponent.GetType()
              Dim Interfaces() As Type = RootControl.GetInterfaces()
              ' IndexOf returns -1 when the interface is absent; this branch covers a root that is
              ' neither a container nor this label.
              If Array.IndexOf(Of Type)(Interfaces, GetType(IContainerControl)) <= -1 AndAlso objService.RootComponent IsNot Me Then
                ' then the component is NOT on a form/container.
                ' In this case, we will allow the control to be setup
                ' by setting _ParentContainer to nothing.
                _ParentContainer = Nothing
              ElseIf objService.RootComponent Is Me Then
                ' The label is itself the root being designed, so it has no parent.
                _ParentContainer = Nothing

              Else
                ' Success!!!!!  in Design Mode, the _ParentContainer is the RootComponent for the 
                ' user control
                _ParentContainer = CType(objService.RootComponent, IContainerControl)
              End If

            End If
          End If
        Catch e As Exception
          ' unable to set _ParentContainer value
        End Try

        ' An exception during the lookup leaves the field as it was, and that value is returned.
        Return Me._ParentContainer
      End Get
      Set(ByVal value As IContainerControl)
        ' At run time a non-null container is asked to add this label to its init-on-load list
        ' before the field is stored; in the designer the value is only stored.
        If Me.DesignMode = False AndAlso (Not value Is Nothing) Then
          value.AddObjectToInitOnLoad(Me)
        End If

        Me._ParentContainer = value
      End Set
    End Property

    Public Property InitializationPriority() As Integer Implements IInitOnFormLoad.InitializationPriority
      Get
        Return Me._InitializationPriority
      End Get
      Set(ByVal value As Integer)
        Me._InitializationPriority = value
      End Set
    End Property

    Public Event ParentFormLoading() Implements IInitOnFormLoad.ParentFormLoading

    ''' <summary>
    ''' Private, so reachable only through IInitOnFormLoad; it raises ParentFormLoading to any
    ''' handlers.
    ''' </summary>
    Private Sub RaiseParentFormLoadingEvent() Implements IInitOnFormLoad.RaiseParentFormLoadingEvent
      RaiseEvent ParentFormLoading()
    End Sub


    Protected Sub InitializeObject() Implements IInitOnFormLoad.InitializeObject
      ' Applies localization for the current LocalizationKey, without the exception guard the
      ' LocalizationKey setter uses.
      VelmeNex.StrataFrame.UI.Localization.SetLocalizationOnControl(Me)
    End Sub

  End Class

End Namespace
