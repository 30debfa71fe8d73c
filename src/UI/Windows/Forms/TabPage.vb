' A tab page that takes part in form-load initialization through IInitOnFormLoad and in
' localization through ILocalizable. Assigning ParentContainer at run time registers the page with
' its container, while in the designer the container is taken from the designer host's root
' component. Localization is applied through Localization.SetLocalizationOnControl both in the
' InitializeObject step and whenever LocalizationKey is set at run time. SetLocalization accepts
' only the Text property. Clone returns a shallow member-by-member copy of the page.
Imports VelmeNex.StrataFrame.UI

Namespace UI.Windows.Forms

    ''' <summary>
    ''' A tab page that is able to contain other controls which can initialize themselves
    ''' upon the MainForm's load event.
    ''' </summary>
    ''' <remarks></remarks>
    <System.ComponentModel.Designer("VelmeNex.StrataFrame.Extensibility.TabPageDesigner, VelmeNex StrataFrame Extensibility, Version=1.8.2026.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7")>
    <System.ComponentModel.ToolboxItem(False)>
    Public Class TabPage
        Inherits System.Windows.Forms.TabPage
        Implements ILocalizable, IInitOnFormLoad

#Region " <IInitOnFormLoad implementation> "

#Region " Properties "

        'For simplicity, hide the fact that this is a IInitOnFormLoad object
        '  by setting these to EditorBrowsable.Never

        <System.ComponentModel.Browsable(True), System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never),
         System.ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)>
        Public Overloads Property ParentContainer As IContainerControl Implements IInitOnFormLoad.ParentContainer
            Get
                Try
                    ' The host lookup runs only in the designer and only while no container is
                    ' stored; at run time the getter returns whatever the setter stored.
                    If _ParentContainer Is Nothing AndAlso DesignMode Then
                        Dim host As System.ComponentModel.Design.IDesignerHost =
                        CType(GetService(GetType(System.ComponentModel.Design.IDesignerHost)),
                        System.ComponentModel.Design.IDesignerHost)

                        If host IsNot Nothing Then
                            ' The root component is accepted when its type implements
                            ' IContainerControl, or when it is this page itself, in which case the
                            ' container stays Nothing.
                            If Array.IndexOf(host.RootComponent.GetType().GetInterfaces(),
                               GetType(IContainerControl)) > -1 OrElse host.RootComponent Is Me Then
                                If host.RootComponent Is Me Then
                                    _ParentContainer = Nothing
                                Else
                                    _ParentContainer = CType(host.RootComponent, IContainerControl)
                                End If
                            Else
                                ' A designer root that is neither a container nor this page
                                ' triggers a warning box, and no container is stored.
                                MsgBox("The object that the business object has been dropped on must implement " & vbCrLf &
                                    "VelmeNex.StrataFrame.UI.Windows.Forms.IContainerControl.",
                                    MsgBoxStyle.Exclamation, "Invalid StrataFrame Container")
                                _ParentContainer = Nothing
                            End If
                        End If
                    End If
                Catch ex As Exception
                    'Throw away
                End Try
                ' Exceptions from the host lookup are swallowed, so the getter always returns the
                ' stored field, which is Nothing whenever the lookup failed.
                Return _ParentContainer
            End Get
            Set(ByVal value As IContainerControl)
                ' The page is registered with the container only at run time and only for a
                ' non-Nothing value, before the field is set; assigning the same container again
                ' registers it again.
                If Not DesignMode AndAlso value IsNot Nothing Then
                    value.AddObjectToInitOnLoad(Me)
                End If
                _ParentContainer = value
            End Set
        End Property
        Private _ParentContainer As IContainerControl

        <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never),
         System.ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)>
        Public Property InitializationPriority As Integer Implements IInitOnFormLoad.InitializationPriority
            Get
                Return _InitializationPriority
            End Get
            Set(ByVal value As Integer)
                _InitializationPriority = value
            End Set
        End Property
        ''' <summary>
        ''' Defaults to 150, the same value TabControl uses; the order it produces is decided by the
        ''' code reading it through IInitOnFormLoad.
        ''' </summary>
        Private _InitializationPriority As Integer = 150

#End Region

#Region " Methods "

        <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never),
         System.ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)>
        Public Event ParentFormLoading() Implements IInitOnFormLoad.ParentFormLoading

        <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never),
         System.ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)>
        Private Sub RaiseParentFormLoadingEvent() Implements IInitOnFormLoad.RaiseParentFormLoadingEvent
            RaiseEvent ParentFormLoading()
        End Sub

        <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never),
         System.ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)>
        Protected Sub InitializeObject() Implements IInitOnFormLoad.InitializeObject
            ' The page's initialization step applies localization, in addition to the
            ' LocalizationKey setter doing so at run time.
            Localization.SetLocalizationOnControl(Me)
        End Sub

#End Region

#End Region

#Region " <ILocalizable implementation> "

#Region " Items which should not be directly editable "

        ''' <summary>
        ''' Used for mapping this control to the localization table.
        ''' </summary>
        ''' <remarks></remarks>
        <System.ComponentModel.Category("StrataFrame: Framework")>
        Public Property LocalizationKey As String Implements ILocalizable.LocalizationKey
            Get
                Return _LocalizationKey
            End Get
            Set(value As String)
                ' The key is stored before localization runs, so it is kept even when
                ' SetLocalizationOnControl throws; in the designer nothing is applied, and a
                ' run-time failure is swallowed, leaving Text unchanged.
                _LocalizationKey = value
                Try
                    If Not DesignMode Then
                        'This will call the automatic localization 
                        '  if this control is being used inside of a form
                        '  which implements ILocalizableForm
                        Localization.SetLocalizationOnControl(Me)
                    End If
                Catch ex As Exception

                End Try
            End Set
        End Property
        ''' <summary>
        ''' Empty by default.
        ''' </summary>
        Private _LocalizationKey As String = ""

        ''' <summary>
        ''' The string key used for localizing the PropertyToLocalize.
        ''' </summary>
        ''' <remarks></remarks>
        <System.ComponentModel.Category("StrataFrame: Localization")>
        Public Property PropertyToLocalize As String Implements ILocalizable.PropertyToLocalize
            Get
                Return _PropertyToLocalize
            End Get
            Set(value As String)
                _PropertyToLocalize = value
            End Set
        End Property
        ''' <summary>
        ''' Defaults to Text, which is also the only name SetLocalization accepts.
        ''' </summary>
        Private _PropertyToLocalize As String = "Text"

        ''' <summary>
        ''' Only meaningful if this localizable control can localize more
        ''' than one "property" (ie. sub-items in a control).
        ''' </summary>
        ''' <remarks></remarks>
        <System.ComponentModel.Browsable(False), System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never),
         System.ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property HasAdditionalLocalizations As Boolean Implements ILocalizable.HasAdditionalLocalizations
            Get
                ' Always False, so a tab page offers a single localizable item rather than
                ' sub-items.
                Return False
            End Get
        End Property

#End Region

#Region " Methods "

        ''' <summary>
        ''' Called by the localization framework to determine which properties can be localized.
        ''' This method becomes especially important when | is used because there are additional
        ''' properties to be assigned.
        ''' </summary>
        ''' <param name="PropertyName"></param>
        ''' <param name="LocalizedText"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function SetLocalization(PropertyName As String, LocalizedText As String) As Boolean Implements ILocalizable.SetLocalization
            Dim result As Boolean = False
            ' The match is ordinal and case-sensitive, and PropertyToLocalize is not consulted:
            ' SetLocalization("Text", "Kunden") sets the caption and returns True, while "text" or
            ' "Name" return False and leave the page unchanged; a Nothing PropertyName throws
            ' NullReferenceException.
            If PropertyName.Equals("Text") Then
                result = True
                Text = LocalizedText
            End If
            Return result
        End Function

#End Region

#End Region

#Region " Clone "
        Public Function Clone() As TabPage
            ' MemberwiseClone makes a shallow copy without running a constructor, so reference
            ' fields such as the stored parent container point at the same objects as in the
            ' original.
            Return CType(MemberwiseClone(), TabPage)
        End Function
#End Region

    End Class
End Namespace
