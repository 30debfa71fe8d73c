Imports System.Globalization
Imports System.Reflection

Namespace UI

    ''' <summary>
    ''' The localized texts of the application. Each "*Messages_*.xml" manifest resource holds one
    ''' locale's texts, named by the part after "Messages_" (an LCID such as 1036 or a culture name
    ''' such as fr-FR):
    ''' <code>
    ''' &lt;Messages&gt;
    '''   &lt;Message Key="UI_BrowseHeaderTitle"&gt;Record Browse&lt;/Message&gt;
    ''' &lt;/Messages&gt;
    ''' </code>
    ''' </summary>
    Public Module Localization

        Private ReadOnly _Texts As New Dictionary(Of Integer, Dictionary(Of String, String))

        ''' <summary>
        ''' The locale whose texts are used; the current UI culture's unless set (English, 1033, where
        ''' the culture is the invariant one).
        ''' </summary>
        Public Property MessageLocaleID As Integer = If(CultureInfo.CurrentUICulture.LCID = CultureInfo.InvariantCulture.LCID, 1033, CultureInfo.CurrentUICulture.LCID)

        ''' <summary>
        ''' Registers the texts of one embedded Messages_*.xml file; a key registered again takes
        ''' the later text.
        ''' </summary>
        Public Sub RegisterEmbeddedXmlFile(ByVal assembly As Assembly, ByVal resourceName As String)
            Dim Doc As XDocument
            Using Stream As IO.Stream = assembly.GetManifestResourceStream(resourceName)
                Doc = XDocument.Load(Stream)
            End Using
            Dim LocaleId As Integer = LocaleFromName(resourceName)
            SyncLock _Texts
                If Not _Texts.ContainsKey(LocaleId) Then _Texts.Add(LocaleId, New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase))
                For Each Message As XElement In Doc.Root.Elements("Message")
                    _Texts(LocaleId)(CStr(Message.Attribute("Key"))) = Message.Value
                Next
            End SyncLock
        End Sub

        Private Function LocaleFromName(ByVal resourceName As String) As Integer
            Dim Locale As String = resourceName.Substring(resourceName.LastIndexOf("Messages_") + 9)
            Locale = Locale.Substring(0, Locale.Length - 4)
            Dim Id As Integer
            If Integer.TryParse(Locale, Id) Then Return Id
            Return CultureInfo.GetCultureInfo(Locale).LCID
        End Function

        ''' <summary>
        ''' The registered text of the key for MessageLocaleID, else the default value.
        ''' </summary>
        Public Function RetrieveTextValue(ByVal key As String, Optional ByVal defaultValue As String = "") As String
            Dim Texts As Dictionary(Of String, String) = Nothing
            Dim Text As String = Nothing
            SyncLock _Texts
                If Not String.IsNullOrEmpty(key) AndAlso _Texts.TryGetValue(MessageLocaleID, Texts) AndAlso Texts.TryGetValue(key, Text) Then Return Text
            End SyncLock
            Return defaultValue
        End Function

        ''' <summary>
        ''' Gives a localizable object the registered texts of its LocalizationKey and of its
        ''' additional localizations; properties whose key has no text keep their value.
        ''' </summary>
        Public Sub SetLocalizationOnControl(ByVal control As Object)
            Dim Item As ILocalizable = TryCast(control, ILocalizable)
            If Item Is Nothing Then Return
            Dim Text As String = RetrieveTextValue(Item.LocalizationKey, Nothing)
            If Text IsNot Nothing Then Item.SetLocalization(Item.PropertyToLocalize, Text)
            Dim Additional As IAdditionalLocalizations = TryCast(control, IAdditionalLocalizations)
            If Additional IsNot Nothing AndAlso Additional.HasAdditionalLocalizations Then
                For Each Localization As IPropertyLocalization In Additional.AdditionalLocalizations
                    Text = RetrieveTextValue(Localization.LocalizationKey, Nothing)
                    If Text IsNot Nothing Then Item.SetLocalization(Localization.PropertyToLocalize, Text)
                Next
            End If
        End Sub

    End Module

    Public Interface IHasAdditionalLocalizations
        ReadOnly Property HasAdditionalLocalizations() As Boolean
    End Interface

    ''' <summary>
    ''' An object whose PropertyToLocalize takes the text registered under its LocalizationKey.
    ''' </summary>
    Public Interface ILocalizable
        Inherits IHasAdditionalLocalizations
        Property LocalizationKey() As String
        Property PropertyToLocalize() As String
        Function SetLocalization(ByVal PropertyName As String, ByVal LocalizedText As String) As Boolean
    End Interface

    ''' <summary>
    ''' A localizable object with more localized properties than its PropertyToLocalize.
    ''' </summary>
    Public Interface IAdditionalLocalizations
        Inherits ILocalizable
        ReadOnly Property AdditionalLocalizations() As List(Of IPropertyLocalization)
    End Interface

    Public Interface IPropertyLocalization
        Property LocalizationKey() As String
        Property PropertyToLocalize() As String
    End Interface

    Public Class ProperyLocalization
        Implements IPropertyLocalization
        Public Property LocalizationKey As String Implements IPropertyLocalization.LocalizationKey
        Public Property PropertyToLocalize As String Implements IPropertyLocalization.PropertyToLocalize
    End Class

End Namespace
