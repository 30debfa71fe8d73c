Imports System.ComponentModel

Namespace UI.Windows.Forms

    ''' <summary>
    ''' One column of the browse results list.
    ''' </summary>
    <TypeConverter(GetType(ExpandableObjectConverter))> _
    Public Class BrowseResultsColumn

        Public Sub New()
        End Sub

        Public Sub New(ByVal headerText As String, ByVal formatString As String, ByVal width As Integer)
            Me.HeaderText = headerText
            Me.FormatString = formatString
            Me.Width = width
        End Sub

        Public Property HeaderText As String = ""
        Public Property Width As Integer = 120
        Public Property Alignment As HorizontalAlignment = HorizontalAlignment.Left
        Public Property PopulationType As BrowseColumnPopulationType = BrowseColumnPopulationType.FormattedString

        ''' <summary>
        ''' The column text, with {0}, {1}... standing for the values of the display fields, such
        ''' as "{1}, {0}" over first and last name.
        ''' </summary>
        Public Property FormatString As String = "{0}"

    End Class

    ''' <summary>
    ''' The layout of the browse results: the fields read from each row (DisplayFieldNames) and the
    ''' columns made from them (BrowseColumns). Without columns, each display field is a column;
    ''' without display fields either, each search field is.
    ''' </summary>
    <TypeConverter(GetType(ExpandableObjectConverter))> _
    Public Class BrowseResultsPopulationSettings

        Private ReadOnly _BrowseColumns As New List(Of BrowseResultsColumn)
        Private ReadOnly _DisplayFieldNames As New List(Of String)

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property BrowseColumns() As List(Of BrowseResultsColumn)
            Get
                Return _BrowseColumns
            End Get
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property DisplayFieldNames() As List(Of String)
            Get
                Return _DisplayFieldNames
            End Get
        End Property

    End Class

End Namespace
