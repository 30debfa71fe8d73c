' Extends the standard Windows Forms link label with business-object binding, text localization
' and form-load initialization, in the same pattern as the framework's plain label. Binding
' options are stored for the bound business object to read, and Enabled doubles as binding
' editability. Run-time assignment of BusinessObject or ParentContainer registers the control with
' that object or container. In the designer, reading ParentContainer resolves it from the designer
' host's root component. A message box is shown when that root does not implement
' IContainerControl.
Imports System.ComponentModel
Imports System.ComponentModel.Design

Namespace UI.Windows.Forms
  <System.ComponentModel.Designer("VelmeNex.StrataFrame.Extensibility.LocalizationDesigner, VelmeNex StrataFrame Extensibility, Version=1.8.2026.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7")>
  <System.Drawing.ToolboxBitmap(GetType(System.Windows.Forms.LinkLabel))>
  Public Class LinkLabel
    Inherits System.Windows.Forms.LinkLabel
    Implements VelmeNex.StrataFrame.UI.ILocalizable
    Implements VelmeNex.StrataFrame.UI.IInitOnFormLoad
    Implements IBusinessBindable

    ''' <summary>
    ''' Nothing until a business object is assigned; the BusinessObject setter uses it to tell which
    ''' object to unregister from.
    ''' </summary>
    Private _BusinessObject As VelmeNex.StrataFrame.Business.BusinessLayer
    Private _BindingField As String = ""
    Private _BindingFormat As String = ""
    ''' <summary>
    ''' Defaults to Text, so a bound field's value lands in the link label's visible text unless
    ''' another property is named.
    ''' </summary>
    Private _BindingProperty As String = "Text"
    Private _IgnoreManageUIReadOnlyState As Boolean = True
    Private _LocalizationKey As String = ""
    Private _PropertyToLocalize As String = "Text"
    ''' <summary>
    ''' Both update modes default to OnPropertyChanged, matching what the ShouldSerialize and Reset
    ''' members below treat as default.
    ''' </summary>
    Private _BindingUpdateMode As DataSourceUpdateMode = DataSourceUpdateMode.OnPropertyChanged
    Private _ControlSourceUpdateMode As ControlUpdateMode = ControlUpdateMode.OnPropertyChanged
    ''' <summary>
    ''' Read by the container's init-on-load logic, not by this control; 150 by default.
    ''' </summary>
    Private _InitializationPriority As Integer = 150
    Private _ParentContainer As IContainerControl

    ''' <summary>
    ''' True only for a mode other than OnPropertyChanged; for example, OnValidation is written to
    ''' designer code and the default is left out.
    ''' </summary>
    Private Function ShouldSerializeBindingUpdateMode() As Boolean Implements IBusinessBindable.ShouldSerializeBindingUpdateMode
      Return _BindingUpdateMode <> DataSourceUpdateMode.OnPropertyChanged
    End Function

    ''' <summary>
    ''' After this reset, ShouldSerializeBindingUpdateMode returns False.
    ''' </summary>
    Private Sub ResetBindingUpdateMode() Implements IBusinessBindable.ResetBindingUpdateMode
      _BindingUpdateMode = DataSourceUpdateMode.OnPropertyChanged
    End Sub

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
        ' Unregistering happens when clearing to Nothing or setting another object, and it has no
        ' design-mode check.
        If Me._BusinessObject IsNot Nothing AndAlso Value IsNot Me._BusinessObject Then
          Me._BusinessObject.RemoveFromListOfBoundControls(Me)
        End If

        ' A design-time assignment is stored but never added to the object's bound-control list.
        If Me.DesignMode = False AndAlso (Not Value Is Nothing) Then
          Value.AddToListOfBoundControls(Me)
        End If

        ' Stored after the removal check above, which must still see the previous object.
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
    ''' Setting False disables the link label, so it greys out and stops responding to clicks.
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

        ' Applied immediately only at run time; failures are swallowed, leaving the new key stored
        ' but possibly unapplied.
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
        ' Always False; only Text is localized.
        Return False
      End Get
    End Property

    ''' <summary>
    ''' Only the exact, case-sensitive name "Text" is handled, whatever PropertyToLocalize holds:
    ''' "Text" sets Text and returns True, while any other name returns False untouched. A Nothing
    ''' name throws.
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
    ''' Private and not part of an interface, so only the designer's ResetX naming convention calls
    ''' it.
    ''' </summary>
    Private Sub ResetControlSourceUpdateMode()
      Me._ControlSourceUpdateMode = ControlUpdateMode.OnPropertyChanged
    End Sub
    ''' <summary>
    ''' Paired with the reset above; a True result makes the designer persist the non-default mode.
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
          ' Lazy lookup runs only in the designer with an empty field. A resolved container is
          ' cached; an unresolved one is retried on every read.
          If Me._ParentContainer Is Nothing AndAlso Me.DesignMode = True Then
            ' we will attempt to set the _ParentContainer value ourselves.
            Dim objService As IDesignerHost = CType(Me.GetService(GetType(IDesignerHost)), IDesignerHost)
            If Not objService Is Nothing Then

              ' Walks the root component's full interface list, inherited ones included, to test
              ' for IContainerControl.
              Dim RootControl As Type = objService.RootComponent.GetType()
              Dim Interfaces() As Type = RootControl.GetInterfaces()
              ' A root that lacks the interface and is not this control shows the exclamation
              ' message box and leaves the parent as Nothing. Because the field stays empty, the
              ' box can reappear on later reads.
              If Array.IndexOf(Of Type)(Interfaces, GetType(IContainerControl)) <= -1 AndAlso objService.RootComponent IsNot Me Then
                ' then the component is NOT on a form/container.
                ' In this case, we will allow the control to be setup
                ' by setting _ParentContainer to nothing.
                MsgBox("The object that the business object has been dropped on must implement " & vbCrLf & _
                    "VelmeNex.StrataFrame.UI.Windows.Forms.IContainerControl.", MsgBoxStyle.Exclamation, "Invalid StrataFrame Container")
                _ParentContainer = Nothing
              ElseIf objService.RootComponent Is Me Then
                ' When the link label is itself the designed root, there is no container to attach
                ' to.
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

        ' Exceptions in the lookup are swallowed, so the current field value is returned either
        ' way.
        Return _ParentContainer
      End Get
      Set(ByVal value As IContainerControl)
        ' At run time a non-null container adds this control to its init-on-load list; in the
        ' designer the value is just stored.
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

    Private Sub RaiseParentFormLoadingEvent() Implements IInitOnFormLoad.RaiseParentFormLoadingEvent
      ' Reachable only through the IInitOnFormLoad interface because the method is private.
      RaiseEvent ParentFormLoading()
    End Sub

    Protected Sub InitializeObject() Implements IInitOnFormLoad.InitializeObject
      ' Applies localization with no exception guard, unlike the LocalizationKey setter.
      VelmeNex.StrataFrame.UI.Localization.SetLocalizationOnControl(Me)
    End Sub

  End Class

End Namespace
