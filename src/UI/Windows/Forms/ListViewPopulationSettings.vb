Imports System.ComponentModel

Namespace UI.Windows.Forms

    ''' <summary>
    ''' How a ListView fills its rows: an instance of BusinessObjectType runs MethodToExecute
    ''' ("Name;Type,Type", the parameter types after the semicolon), each of its rows gives an item
    ''' whose Tag is the ValueMember field (the primary key), and each column is filled as its
    ''' FormatColumns entry says, from the DisplayFieldNames values ({0} is the first field).
    ''' </summary>
    <TypeConverter(GetType(ExpandableObjectConverter))>
    Public Class ListViewPopulationSettings

        Private _DisplayFieldNames As New List(Of String)
        Private _FormatColumns As New List(Of ListViewPopulationColumn)

        Public Property BusinessObjectType As String = ""

        Public Property MethodToExecute As String = ""

        ''' <summary>
        ''' The field whose value becomes each item's Tag: the primary key of the business object.
        ''' </summary>
        Public Property ValueMember As String = ""

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
        Public Property DisplayFieldNames As List(Of String)
            Get
                Return _DisplayFieldNames
            End Get
            Set(ByVal value As List(Of String))
                _DisplayFieldNames = If(value, New List(Of String))
            End Set
        End Property

        ''' <summary>
        ''' One entry for each column of the list view, in column order.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
        Public Property FormatColumns As List(Of ListViewPopulationColumn)
            Get
                Return _FormatColumns
            End Get
            Set(ByVal value As List(Of ListViewPopulationColumn))
                _FormatColumns = If(value, New List(Of ListViewPopulationColumn))
            End Set
        End Property

    End Class

End Namespace
