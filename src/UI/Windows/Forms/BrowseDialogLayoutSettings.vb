Imports System.ComponentModel

Namespace UI.Windows.Forms

    ''' <summary>
    ''' The starting layout of a browse dialog window: its size, the height of the search fields
    ''' area, the width of the information panel and of the search field captions. A user's own
    ''' size and splitter positions (BrowseDialog.RegistryKey) take precedence.
    ''' </summary>
    <TypeConverter(GetType(ExpandableObjectConverter))> _
    Public Class BrowseDialogLayoutSettings

        Private _WindowSize As Size = New Size(720, 540)
        Private _SearchFieldsHeight As Integer = 0
        Private _InformationPanelWidth As Integer = 240
        Private _CaptionWidth As Integer = 120

        Public Property WindowSize() As Size
            Get
                Return _WindowSize
            End Get
            Set(ByVal value As Size)
                _WindowSize = value
            End Set
        End Property

        ''' <summary>
        ''' The height of the search fields area; 0 fits it to the search fields.
        ''' </summary>
        <DefaultValue(0)> _
        Public Property SearchFieldsHeight() As Integer
            Get
                Return _SearchFieldsHeight
            End Get
            Set(ByVal value As Integer)
                _SearchFieldsHeight = Math.Max(0, value)
            End Set
        End Property

        <DefaultValue(240)> _
        Public Property InformationPanelWidth() As Integer
            Get
                Return _InformationPanelWidth
            End Get
            Set(ByVal value As Integer)
                _InformationPanelWidth = Math.Max(0, value)
            End Set
        End Property

        <DefaultValue(120)> _
        Public Property CaptionWidth() As Integer
            Get
                Return _CaptionWidth
            End Get
            Set(ByVal value As Integer)
                _CaptionWidth = Math.Max(0, value)
            End Set
        End Property

    End Class

End Namespace
