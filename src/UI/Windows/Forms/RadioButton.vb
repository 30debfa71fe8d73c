' Turns a radio button into a bindable choice that carries an integer MyValue and takes part in
' localization and form-load initialization. The owning group assigns MyValue once through
' SetMyValue when the button is added. At runtime, setting LocalizationKey applies localized text
' at once. Assigning ParentContainer registers the button with that container, which later calls
' InitializeObject to apply localization again. At design time the parent container is looked up
' from the designer host's root component.
Imports System.ComponentModel.Design
Imports System.ComponentModel
Imports System.Windows.Forms

Namespace UI.Windows.Forms

    <Designer("VelmeNex.StrataFrame.Extensibility.LocalizationDesigner, VelmeNex StrataFrame Extensibility, Version=1.8.2026.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7"), System.Drawing.ToolboxBitmap(GetType(System.Windows.Forms.RadioButton))> _
    Public Class RadioButton
        Inherits System.Windows.Forms.RadioButton

        Implements ILocalizable
        Implements IInitOnFormLoad

        <Category("StrataFrame: Framework"), _
         Description("The value associated with this radio button within the group."), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property MyValue() As Integer

        <Browsable(False), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property MyValueInitialized() As Boolean = False

        ''' <summary>
        ''' Only the first call takes effect, because the flag stays True afterwards. A button that
        ''' is removed and added again keeps the number it first received instead of being
        ''' renumbered.
        ''' </summary>
        Friend Sub SetMyValue(ByVal value As Integer)

            If Not _MyValueInitialized Then
                _MyValueInitialized = True
                _MyValue = value
            End If

        End Sub


#Region " ILocalizable Implementation "

        Private _LocalizationKey As String = ""
        Public Property LocalizationKey() As String Implements ILocalizable.LocalizationKey
            Get
                Return _LocalizationKey
            End Get
            Set(ByVal Value As String)

                _LocalizationKey = Value

                ' Localization is applied as soon as the key is assigned, but only at runtime. Any
                ' exception from the lookup is swallowed, so assigning the key itself never fails.
                Try
                    If Me.DesignMode = False Then Localization.SetLocalizationOnControl(Me)
                Catch e As Exception
                End Try

            End Set
        End Property

        ''' <summary>
        ''' Defaults to "Text", which is also the only name SetLocalization accepts.
        ''' </summary>
        Private _PropertyToLocalize As String = "Text"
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
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Sets Text and returns True only when PropertyName is exactly "Text", using
        ''' String.Equals, which compares ordinally and is case-sensitive. Any other name changes
        ''' nothing and returns False.
        ''' </summary>
        Public Function SetLocalization(ByVal PropertyName As String, ByVal LocalizedText As String) As Boolean Implements ILocalizable.SetLocalization

            Dim BlnReturnValue As Boolean = False

            If PropertyName.Equals("Text") Then
                BlnReturnValue = True
                Me.Text = LocalizedText
            End If

            Return BlnReturnValue

        End Function

#End Region


#Region " IInitOnFormLoad Implementation "

        Private _ParentContainer As IContainerControl
        ''' <summary>The StrataFrame parent container.</summary>
        Public Property ParentContainer() As IContainerControl Implements IInitOnFormLoad.ParentContainer
            Get
                ' Only in the designer, and only while no container is stored. The designer root
                ' becomes the container when it implements IContainerControl and is not this
                ' button. If the root is this button, the result stays Nothing. If the root lacks
                ' the interface, a warning box is shown first and the result stays Nothing.
                ' Because Nothing is not cached, the lookup runs again on each read. Errors are
                ' swallowed.
                If Me._ParentContainer Is Nothing AndAlso Me.DesignMode Then


                    Try
                        Dim Designer As IDesignerHost = CType(GetService(GetType(IDesignerHost)), IDesignerHost)

                        If Designer IsNot Nothing Then

                            If Array.IndexOf(Designer.RootComponent.GetType.GetInterfaces, GetType(IContainerControl)) > -1 Then

                                If Designer.RootComponent Is Me Then
                                    _ParentContainer = Nothing
                                Else
                                    _ParentContainer = CType(Designer.RootComponent, IContainerControl)
                                End If

                            Else

                                If Designer.RootComponent Is Me Then
                                    _ParentContainer = Nothing
                                Else
                                    MsgBox("The object that the business object has been dropped on must implement " & Chr(13) & Chr(10) & _
                                     "VelmeNex.StrataFrame.UI.Windows.Forms.IContainerControl.", _
                                     MsgBoxStyle.Exclamation, _
                                     "Invalid StrataFrame Container")

                                    _ParentContainer = Nothing

                                End If


                            End If

                        End If


                    Catch ex As Exception
                        ' do nothing
                    End Try

                End If

                Return Me._ParentContainer
            End Get
            Set(ByVal value As IContainerControl)

                ' At runtime a non-null container is asked to include this button in its on-load
                ' initialization, which leads to InitializeObject being called.
                If Me.DesignMode = False AndAlso value IsNot Nothing Then
                    value.AddObjectToInitOnLoad(Me)
                End If

                _ParentContainer = value

            End Set
        End Property


        ''' <summary>
        ''' Default priority that this button reports through IInitOnFormLoad.
        ''' </summary>
        Private _InitializationPriority As Integer = 150
        Public Property InitializationPriority() As Integer Implements IInitOnFormLoad.InitializationPriority
            Get
                Return _InitializationPriority
            End Get
            Set(ByVal Value As Integer)
                _InitializationPriority = Value
            End Set
        End Property

        Public Event ParentFormLoading() Implements IInitOnFormLoad.ParentFormLoading
        Private Sub RaiseParentFormLoadingEvent() Implements IInitOnFormLoad.RaiseParentFormLoadingEvent
            RaiseEvent ParentFormLoading()
        End Sub

        ''' <summary>
        ''' Called through IInitOnFormLoad once the button is registered by the ParentContainer
        ''' setter. Unlike the LocalizationKey setter, it has no exception guard.
        ''' </summary>
        Protected Sub InitializeObject() Implements IInitOnFormLoad.InitializeObject
            Localization.SetLocalizationOnControl(Me)
        End Sub

#End Region

    End Class

End Namespace
