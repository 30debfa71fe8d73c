' Holds one description/value pair and its display settings, and raises ContentsChanged whenever a
' setting that affects how the item looks is changed. The private ShouldSerialize and Reset
' methods follow the designer naming convention, so the designer writes only non-default colors
' and alignment, and can restore the defaults. The nested Descriptor exposes one item's Value as a
' string property of a ThemedDetailWindow. It finds the item by name in the window's Items.
' Localization comes in through LocalizationKey and SetLocalization, and only the Description text
' can be localized.
Imports VelmeNex.StrataFrame.UI
Imports System.ComponentModel
Imports System.Drawing.Design

Namespace UI.Windows.Forms
    ''' <summary>
    ''' A DetailWindowItem is composed of a description and a value that is separated by a colon.  The separator (colon) is the divider of column 1 and column 2 in most MultiColumnWindows.
    ''' </summary>
    Public Class DetailWindowItem : Implements ILocalizable
#Region " Events "
        ''' <summary>
        ''' Raised with no arguments by the appearance setters and Reset methods. Name and the
        ''' localization settings don't raise it, so handlers must re-read the item's properties
        ''' themselves.
        ''' </summary>
        Public Event ContentsChanged()
#End Region
#Region " Attributes "
        Private _Description As String = "Description:"
        ''' <summary>
        ''' The SystemColors defaults are read when the item is created. The matching
        ''' ShouldSerialize methods compare against SystemColors at the time they are called.
        ''' </summary>
        Private _DescriptionColor As Color = SystemColors.ActiveCaptionText
        Private _DescriptionShadow As Boolean = True
        Private _Name As String = ""
        Private _Value As String = "..."
        ''' <summary>
        ''' Color.Empty means no fill. ShouldSerializeValueBackColor treats this as the default.
        ''' </summary>
        Private _ValueBackColor As Color = System.Drawing.Color.Empty
        Private _ValueBold As Boolean = False
        Private _ValueColor As Color = SystemColors.WindowText
        Private _ValueMaxWidth As Int32 = 0
        Private _ValueTextAlignment As HorizontalAlignment = HorizontalAlignment.Left
#End Region
#Region " Constructors "
        ''' <summary>
        ''' Leaves Name empty, while the two-argument constructor sets it to "New Item". Names
        ''' should stay distinct within a collection, because the Descriptor looks items up by name.
        ''' </summary>
        Public Sub New()

        End Sub
        Public Sub New(ByVal Description As String, ByVal Value As String)
            _Description = Description
            _Value = Value
            ' Every item built with this constructor gets the same name until it is renamed.
            _Name = "New Item"
        End Sub
#End Region
#Region " Properties "

        <Description("The color that will be used to fill the cell of the value before the value label is drawn.")> _
        Public Property ValueBackColor() As Color
            Get
                Return _ValueBackColor
            End Get
            Set(ByVal value As Color)
                _ValueBackColor = value
                ' Each setter stores the value first and then raises ContentsChanged, so handlers
                ' see the new value. The event fires even when the new value equals the old one.
                RaiseEvent ContentsChanged()
            End Set
        End Property
        <Description("Gets or sets the alignment of the value text.")> _
        Public Property ValueTextAlignment() As HorizontalAlignment
            Get
                Return _ValueTextAlignment
            End Get
            Set(ByVal value As HorizontalAlignment)
                _ValueTextAlignment = value
                RaiseEvent ContentsChanged()
            End Set
        End Property
        ''' <summary>
        ''' DefaultValue matches the field initializer, so the designer skips Description while it
        ''' still reads "Description:". No ShouldSerializeDescription method exists.
        ''' </summary>
        <DefaultValue("Description:")> _
        <Description("Gets or sets the text that will appear on the left side of the detail item.")> _
        Public Property Description() As String
            Get
                Return Me._Description
            End Get
            Set(ByVal Value As String)
                Me._Description = Value
                RaiseEvent ContentsChanged()
            End Set
        End Property
        <Description("Gets or sets the System.Drawing.Color used to display the Description.")> _
        Public Property DescriptionColor() As Color
            Get
                Return _DescriptionColor
            End Get
            Set(ByVal Value As Color)
                _DescriptionColor = Value
                RaiseEvent ContentsChanged()
            End Set
        End Property
        <DefaultValue(True)> _
        <Description("Determines whether the shadow of the description text will be drawn for this item.")> _
        Public Property DescriptionShadow() As Boolean
            Get
                Return _DescriptionShadow
            End Get
            Set(ByVal value As Boolean)
                _DescriptionShadow = value
                RaiseEvent ContentsChanged()
            End Set
        End Property
        ''' <summary>
        ''' Renaming an item doesn't rename a Descriptor already built from it. That descriptor
        ''' keeps the name it was given at construction and keeps using it for lookups.
        ''' </summary>
        <Description("Gets or sets the name of the DetailWindowItem.  This property must be unique within its containing collection.")> _
        Public Property Name() As String
            Get
                Return _Name
            End Get
            Set(ByVal Value As String)
                ' No ContentsChanged is raised here and no uniqueness check is made. Keeping names
                ' unique is up to the code that fills the collection.
                _Name = Value
            End Set
        End Property
        <Description("Gets or sets the text that will appear on the right side of the detail item.")> _
        Public Property Value() As String
            Get
                Return Me._Value
            End Get
            Set(ByVal Value As String)
                Me._Value = Value
                RaiseEvent ContentsChanged()
            End Set
        End Property
        <DefaultValue(False)> _
        <Description("Gets or sets the System.Boolean that determines whether or not the Value font should be bold.")> _
        Public Property ValueBold() As Boolean
            Get
                Return _ValueBold
            End Get
            Set(ByVal value As Boolean)
                _ValueBold = value
                RaiseEvent ContentsChanged()
            End Set
        End Property
        <Description("Gets or sets the System.Drawing.Color that will be used to display the Value.")> _
        Public Property ValueColor() As Color
            Get
                Return _ValueColor
            End Get
            Set(ByVal Value As Color)
                _ValueColor = Value
                RaiseEvent ContentsChanged()
            End Set
        End Property
        <Description("Gets or sets the max width that will be used for the value.  This allows an item to be right-aligned without going all the way to the edge.  A value of 0 will use full column.")> _
        <DefaultValue(0)> _
        Public Property ValueMaxWidth() As Int32
            Get
                Return _ValueMaxWidth
            End Get
            Set(ByVal value As Int32)
                ' Stored exactly as given, with no check against negative numbers.
                _ValueMaxWidth = value
                RaiseEvent ContentsChanged()
            End Set
        End Property


        ''' <summary>
        ''' The designer finds this method by name through reflection. ValueBackColor is written to
        ''' designer code only when it isn't Color.Empty, and ResetValueBackColor restores that
        ''' state and notifies listeners.
        ''' </summary>
        Private Function ShouldSerializeValueBackColor() As Boolean
            Return (_ValueBackColor <> System.Drawing.Color.Empty)
        End Function
        Private Sub ResetValueBackColor()
            _ValueBackColor = System.Drawing.Color.Empty
            RaiseEvent ContentsChanged()
        End Sub

        ''' <summary>
        ''' Alignment is serialized only when it differs from Left, which is also the field's
        ''' initial value.
        ''' </summary>
        Private Function ShouldSerializeValueTextAlignment() As Boolean
            Return (_ValueTextAlignment <> HorizontalAlignment.Left)
        End Function
        Private Sub ResetValueTextAlignment()
            _ValueTextAlignment = HorizontalAlignment.Left
            RaiseEvent ContentsChanged()
        End Sub

        ''' <summary>
        ''' DescriptionColor and ValueColor have no DefaultValue attribute, so these Reset and
        ''' ShouldSerialize pairs decide their designer behavior. A color equal to its SystemColors
        ''' default is left out, and Reset puts that default back.
        ''' </summary>
        Private Sub ResetDescriptionColor()
            _DescriptionColor = SystemColors.ActiveCaptionText
            RaiseEvent ContentsChanged()
        End Sub

        Private Sub ResetValueColor()
            _ValueColor = SystemColors.WindowText
            RaiseEvent ContentsChanged()
        End Sub
        Private Function ShouldSerializeDescriptionColor() As Boolean
            Return _DescriptionColor <> SystemColors.ActiveCaptionText
        End Function

        Private Function ShouldSerializeValueColor() As Boolean
            Return _ValueColor <> SystemColors.WindowText
        End Function

#End Region
#Region " Nested Classes "
        ''' <summary>
        ''' Presents one item as a bindable string property of a ThemedDetailWindow, named after the
        ''' item's Name at construction. ShouldSerializeValue always returns False, so the value is
        ''' never written by the designer.
        ''' </summary>
        Public Class Descriptor : Inherits System.ComponentModel.PropertyDescriptor

            Public Sub New(ByVal item As DetailWindowItem)
                ' The attributes make the property browsable and bindable, and hide it from
                ' designer code serialization.
                MyBase.New(item.Name, New Attribute() {New BrowsableAttribute(True), _
                                           New DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden), _
                                           New BindableAttribute(True)})
            End Sub


            ''' <summary>
            ''' Reset isn't offered: CanResetValue returns False and ResetValue does nothing.
            ''' </summary>
            Public Overrides Function CanResetValue(ByVal component As Object) As Boolean
                Return False
            End Function

            Public Overrides Function GetValue(ByVal component As Object) As Object
                ' Looks the item up by this descriptor's Name on every call. The component must be
                ' a ThemedDetailWindow, or the cast throws InvalidCastException. For example, a
                ' descriptor built from item "Total" returns the current
                ' Items.Item("Total").Value.
                Return CType(component, ThemedDetailWindow).Items.Item(Name).Value
            End Function

            Public Overrides Sub ResetValue(ByVal component As Object)

            End Sub

            Public Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)
                ' The value is converted with CStr and assigned through the item's Value setter,
                ' so the found item raises ContentsChanged.
                CType(component, ThemedDetailWindow).Items.Item(Name).Value = CStr(value)
            End Sub

            Public Overrides Function ShouldSerializeValue(ByVal component As Object) As Boolean
                Return False
            End Function

            Public Overrides ReadOnly Property ComponentType() As System.Type
                Get
                    Return GetType(ThemedDetailWindow)
                End Get
            End Property

            Public Overrides ReadOnly Property IsReadOnly() As Boolean
                Get
                    Return False
                End Get
            End Property

            Public Overrides ReadOnly Property PropertyType() As System.Type
                Get
                    Return GetType(String)
                End Get
            End Property
        End Class
#End Region

#Region " ILocalizable Implementation "
        ''' <summary>
        ''' Empty by default. PropertyToLocalize names Description as the target.
        ''' </summary>
        Private _LocalizationKey As String = ""
        Private _PropertyToLocalize As String = "Description"
        Public Property LocalizationKey() As String Implements ILocalizable.LocalizationKey
            Get
                Return _LocalizationKey
            End Get
            Set(ByVal value As String)
                _LocalizationKey = value
                ' Any exception from Localization.SetLocalizationOnControl is swallowed, so the
                ' new key is kept even when no text gets applied.
                Try
                    Localization.SetLocalizationOnControl(Me)
                Catch ex As System.Exception

                End Try
            End Set
        End Property

        Public Property PropertyToLocalize() As String Implements ILocalizable.PropertyToLocalize
            Get
                Return _PropertyToLocalize
            End Get
            Set(ByVal value As String)
                ' Only stored. SetLocalization below accepts "Description" whatever this value is.
                _PropertyToLocalize = value
            End Set
        End Property

        Public ReadOnly Property HasAdditionalLocalizations() As Boolean Implements ILocalizable.HasAdditionalLocalizations
            Get
                ' Fixed at False. The item offers no localizable text beyond Description.
                Return False
            End Get
        End Property

        Public Function SetLocalization(ByVal PropertyName As String, ByVal LocalizedText As String) As Boolean Implements ILocalizable.SetLocalization
            Dim FoundProperty As Boolean = False

            ' Case-sensitive match, so "description" or any other name returns False and leaves
            ' the item unchanged. A match goes through the Description setter, which raises
            ' ContentsChanged.
            If PropertyName.Equals("Description") Then
                FoundProperty = True
                Description = LocalizedText
            End If

            Return FoundProperty
        End Function
#End Region
    End Class
End Namespace
