' Holds a browse dialog's window size, position, state, splitter distances and search-field list,
' and persists them under a registry key passed in by the caller. ReadFromRegistry passes each
' current value as the second argument of its read call, so defaults should be seeded through
' InitializeFields before reading. SaveToRegistry writes the same value names back. Both registry
' methods do nothing when the key is Nothing or empty. The search-field list is created once in
' the constructor and exposed by reference, so callers change it in place rather than replacing
' it.
Imports VelmeNex.StrataFrame.UI.Windows.Forms

Namespace UI.Windows.Forms
Public Class BrowseDialogUserSettings
    Implements IBrowseDialogUserSettings

#Region " Member Variables "

    ''' <summary>
    ''' MainSplitterDistance is stored under the "SideSplitterDistance" name, so renaming either
    ''' constant orphans settings that were already saved.
    ''' </summary>
    Private Const REG_Browse_SideSplitterDistance As String = "SideSplitterDistance"
    Private Const REG_Browse_LeftSplitterDistance As String = "LeftSplitterDistance"
    Private Const REG_Browse_SearchFields As String = "SearchFields"
    Private _FormHeight As Integer
    Private _FormState As Integer
    Private _FormWidth As Integer
    Private _FormX As Integer
    Private _FormY As Integer
    ''' <summary>
    ''' Set by the first InitializeFields call, so later calls cannot overwrite the seeded values.
    ''' </summary>
    Private _Initialized As Boolean
    Private _LeftSplitterDistance As Integer
    Private _MainSplitterDistance As Integer
    Private _SearchFields As List(Of String)

#End Region

#Region " Constructor "

    Public Sub New()
        MyBase.new()
        _SearchFields = New List(Of String)
    End Sub

#End Region

#Region " Public Methods "

    Public Sub InitializeFields( _
        ByVal formHeight As Integer, _
        ByVal formWidth As Integer, _
        ByVal formX As Integer, _
        ByVal formY As Integer, _
        ByVal leftSplitter As Integer, _
        ByVal mainSplitter As Integer, _
        ByVal searchFields() As String) Implements IBrowseDialogUserSettings.InitializeFields

        ' Only the first call copies its arguments. If a first call passes height 400 and a second
        ' passes 600, the height stays 400. A Nothing searchFields array makes AddRange throw
        ' ArgumentNullException after the numeric fields are set but before _Initialized becomes
        ' True.
        If Not _Initialized Then
            _FormHeight = formHeight
            _FormWidth = formWidth
            _FormX = formX
            _FormY = formY
            _LeftSplitterDistance = leftSplitter
            _MainSplitterDistance = mainSplitter
            _SearchFields.AddRange(searchFields)
            _Initialized = True
        End If
    End Sub

    Public Sub ReadFromRegistry(ByVal regKey As String)
        If Not String.IsNullOrEmpty(regKey) Then
            ' A new repository is created for each call, so nothing is kept between reads.
            Dim reg As New Win32.RegistryRepository

            reg.RegistryKey = regKey
            Dim fields() As String

            _FormHeight = reg.ReadInt32("SF_FormHeight", _FormHeight)
            _FormWidth = reg.ReadInt32("SF_FormWidth", _FormWidth)
            _FormX = reg.ReadInt32("SF_FormX", _FormX)
            _FormY = reg.ReadInt32("SF_FormY", _FormY)
            ' Unlike the other entries, this read falls back to 0 rather than to the current
            ' _FormState.
            _FormState = reg.ReadInt32("SF_FormState", 0)
            ' The current list is passed as the fallback array. It is then cleared and refilled
            ' from the returned array, so earlier entries are replaced rather than merged.
            fields = reg.ReadStringArray(REG_Browse_SearchFields, _SearchFields.ToArray())
            _SearchFields.Clear()
            _SearchFields.AddRange(fields)
            _LeftSplitterDistance = reg.ReadInt32(REG_Browse_LeftSplitterDistance, _LeftSplitterDistance)
            _MainSplitterDistance = reg.ReadInt32(REG_Browse_SideSplitterDistance, _MainSplitterDistance)
        End If
    End Sub

    Public Sub SaveToRegistry(ByVal regKey As String)
        If Not String.IsNullOrEmpty(regKey) Then
            ' Uses the same value names that ReadFromRegistry reads, so sizes, position, splitters
            ' and search fields saved here come back on a later read of the same key.
            Dim reg As New Win32.RegistryRepository With {.RegistryKey = regKey}

            reg.WriteValue("SF_FormHeight", _FormHeight)
            reg.WriteValue("SF_FormWidth", _FormWidth)
            reg.WriteValue("SF_FormX", _FormX)
            reg.WriteValue("SF_FormY", _FormY)
            reg.WriteValue("SF_FormState", 0)
            reg.WriteValue(REG_Browse_SearchFields, _SearchFields.ToArray())
            reg.WriteValue(REG_Browse_LeftSplitterDistance, _LeftSplitterDistance)
            reg.WriteValue(REG_Browse_SideSplitterDistance, _MainSplitterDistance)
        End If
    End Sub

#End Region

#Region " Public Properties "

    Public Property FormHeight() As Integer Implements IBrowseDialogUserSettings.FormHeight
        Get
            Return _FormHeight
        End Get
        Set(ByVal Value As Integer)
            _FormHeight = Value
        End Set
    End Property

    Public Property FormState() As Integer Implements IBrowseDialogUserSettings.FormState
        Get
            Return _FormState
        End Get
        Set(ByVal Value As Integer)
            _FormState = Value
        End Set
    End Property

    Public Property FormWidth() As Integer Implements IBrowseDialogUserSettings.FormWidth
        Get
            Return _FormWidth
        End Get
        Set(ByVal Value As Integer)
            _FormWidth = Value
        End Set
    End Property

    Public Property FormX() As Integer Implements IBrowseDialogUserSettings.FormX
        Get
            Return _FormX
        End Get
        Set(ByVal Value As Integer)
            _FormX = Value
        End Set
    End Property

    Public Property FormY() As Integer Implements IBrowseDialogUserSettings.FormY
        Get
            Return _FormY
        End Get
        Set(ByVal Value As Integer)
            _FormY = Value
        End Set
    End Property

    Public Property LeftSplitterDistance() As Integer Implements IBrowseDialogUserSettings.LeftSplitterDistance
        Get
            Return _LeftSplitterDistance
        End Get
        Set(ByVal Value As Integer)
            _LeftSplitterDistance = Value
        End Set
    End Property

    Public Property MainSplitterDistance() As Integer Implements IBrowseDialogUserSettings.MainSplitterDistance
        Get
            Return _MainSplitterDistance
        End Get
        Set(ByVal Value As Integer)
            _MainSplitterDistance = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the live list itself, so entries added or removed by a caller are what
    ''' SaveToRegistry writes.
    ''' </summary>
    Public ReadOnly Property SearchFields() As System.Collections.Generic.List(Of String) Implements IBrowseDialogUserSettings.SearchFields
        Get
            Return _SearchFields
        End Get
    End Property

#End Region

End Class
End Namespace
