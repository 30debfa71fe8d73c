Imports System.ComponentModel
Imports System.Windows.Forms.Design
Imports VelmeNex.StrataFrame.Business
Imports VelmeNex.StrataFrame.Data

Namespace UI.Windows.Forms
    ''' <summary>
    ''' Event arguments used when the BrowseDialog changes records (selection changed)
    ''' </summary>
    ''' <remarks>
    ''' Returns the current BO associated with the selected record. The current fields on the 
    ''' Browse should be set on the BO</remarks>
    Public Class BrowseDialogRowChangedEventArgs

        Private _BusinessObject As BusinessLayer = Nothing

        Public ReadOnly Property BusinessObject() As BusinessLayer
            Get
                Return _BusinessObject
            End Get
        End Property

        Public Sub New(ByVal BrowseDialogBusinessObject As BusinessLayer)
            _BusinessObject = BrowseDialogBusinessObject
        End Sub

    End Class

    ''' <summary>
    ''' arguments used in the Browse searching event.
    ''' </summary>
    ''' <remarks>
    ''' Handling the Searching Event and setting cancel to true will stop the searching 
    ''' process and populating of the Dialog. This can be useful when responding to a 
    ''' Searching event is waiting for results from an UpdateConcurrencyException dialog.
    ''' </remarks>
    Public Class BrowseDialogSearchingEventArgs
        Inherits CancelEventArgs
        Private _BusinessObjectForQuery As BusinessLayer
        Private _RawWhereStatementsCollection As WhereStatementCollection
        Private _Tokens As Dictionary(Of String, String)
        ''' <summary>
        ''' Each instance starts with its own empty list. The property is read-only, but the list's
        ''' contents can be changed.
        ''' </summary>
        Private _extraSearchFields As New List(Of String)
        Private _UseOrNotAnd As Boolean = False

        Public Sub New(ByVal Browse As BrowseDialog, _
                               ByVal WhereStatements As WhereStatementCollection, ByVal businessObject As BusinessLayer, ByVal tokens As Dictionary(Of String, String))
            ' Cancel starts False, so a handler must set it to True to stop the search.
            MyBase.New(False)
            _BusinessObjectForQuery = businessObject
            ' Tokens and WhereStatements are kept as the same references, so changes a handler
            ' makes to them are seen by whoever passed them in.
            _Tokens = tokens
            _RawWhereStatementsCollection = WhereStatements
        End Sub

        ''' <summary>
        ''' Contains a list of extra search fields that will be joined with OR statements.
        ''' </summary>
        ''' <value>List of Strings</value>
        ''' <returns>List(of String)</returns>
        ''' <remarks>
        ''' When the user requests a search, all of the captions of the fields for which
        ''' OmitFromSimpleSearch is False will be added to this collection. If they 
        ''' are part of the query (not omitted for example) they will be automatically
        ''' added as well. If a particular search field is required somewhere in the 
        ''' Where statement but should not be part of the search, then remove the captions
        ''' from the ExtraSearchFields collection. If they are not normally part of the
        ''' statement but should be added, add them to the ExtraSearchFields.
        '''  </remarks>
        Public ReadOnly Property ExtraSearchFields() As List(Of String)
            Get
                Return _extraSearchFields
            End Get
        End Property

        Public ReadOnly Property BusinessObjectForQuery() As BusinessLayer
            Get
                Return _BusinessObjectForQuery
            End Get
        End Property

        Public ReadOnly Property RawWhereStatementsCollection() As WhereStatementCollection
            Get
                Return _RawWhereStatementsCollection
            End Get
        End Property

        Public ReadOnly Property Tokens() As Dictionary(Of String, String)
            Get
                Return _Tokens
            End Get
        End Property

        ''' <summary>
        ''' This is hidden from IntelliSense but still public, and it defaults to False.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Property UseOrNotAnd() As Boolean
            Get
                Return _UseOrNotAnd
            End Get
            Set(ByVal value As Boolean)
                _UseOrNotAnd = value
            End Set
        End Property

    End Class

    Public Class BrowseDialogSearchValueChangedEventArgs
        Inherits EventArgs
        Private _AllVisibleSearchControls As New Dictionary(Of String, Control)
        Private _SourceSearchField As SearchFieldItem = Nothing
        Private _SourceControl As Control = Nothing

        Public Property AllVisibleSearchControls() As Dictionary(Of String, Control)
            Get
                Return _AllVisibleSearchControls
            End Get
            Set(ByVal value As Dictionary(Of String, Control))
                _AllVisibleSearchControls = value
            End Set
        End Property

        Public Property SourceSearchField() As SearchFieldItem
            Get
                Return _SourceSearchField
            End Get
            Set(ByVal value As SearchFieldItem)
                _SourceSearchField = value
            End Set
        End Property

        Public Property SourceControl() As Control
            Get
                Return _SourceControl
            End Get
            Set(ByVal value As Control)
                _SourceControl = value
            End Set
        End Property

    End Class

    Public Class RowPopulatedEventArgs
        Inherits EventArgs

        Private _BusinessObject As BusinessLayer
        Private _ListViewItem As System.Windows.Forms.ListViewItem

        Public Sub New(ByVal item As System.Windows.Forms.ListViewItem, ByVal bo As BusinessLayer)
            _ListViewItem = item
            _BusinessObject = bo
        End Sub

        Public ReadOnly Property BusinessObject() As BusinessLayer
            Get
                Return _BusinessObject
            End Get
        End Property

        Public ReadOnly Property ListViewItem() As System.Windows.Forms.ListViewItem
            Get
                Return _ListViewItem
            End Get
        End Property
    End Class

    Public Class RowPopulatingEventArgs
        Inherits EventArgs

        Private _Font As System.Drawing.Font
        Private _Values As ListViewPopulationColumnValueCollection
        Private _RowTag As Object
        Private _ImageKey As String = ""
        Private _ImageIndex As Integer = 0
        ''' <summary>
        ''' This stays Unassigned until ImageKey or ImageIndex is set, so the defaults "" and 0 can
        ''' be told apart from a chosen index of 0.
        ''' </summary>
        Private _ImageKeyOrIndex As ListViewImageKeyOrIndex = ListViewImageKeyOrIndex.Unassigned
        Private _BusinessObject As BusinessLayer
        ''' <summary>
        ''' Left unset, both row colors are Color.Empty and Font is Nothing.
        ''' </summary>
        Private _RowForeColor As System.Drawing.Color
        Private _RowBackColor As System.Drawing.Color
        Private _GroupHeaderText As String = ""
        Private _UseGroup As Boolean = False
        ''' <summary>
        ''' Nothing converts to the enum's zero value, HorizontalAlignment.Left.
        ''' </summary>
        Private _GroupHeaderAlignment As HorizontalAlignment = CType(Nothing, HorizontalAlignment)

        Public Sub New(ByVal Tag As Object, ByVal Values As ListViewPopulationColumnValueCollection, ByVal BusinessObject As BusinessLayer)
            _RowTag = Tag
            _Values = Values
            _BusinessObject = BusinessObject
        End Sub

        Public Property Font() As Drawing.Font
            Get
                Return _Font
            End Get
            Set(ByVal value As System.Drawing.Font)
                _Font = value
            End Set
        End Property

        Public Property GroupHeaderAlignment() As HorizontalAlignment
            Get
                Return _GroupHeaderAlignment
            End Get
            Set(ByVal value As HorizontalAlignment)
                _GroupHeaderAlignment = value
            End Set
        End Property

        Public Property UseGroup() As Boolean
            Get
                Return _UseGroup
            End Get
            Set(ByVal value As Boolean)
                _UseGroup = value
            End Set
        End Property

        Public Property GroupHeaderText() As String
            Get
                Return _GroupHeaderText
            End Get
            Set(ByVal value As String)
                _GroupHeaderText = value
            End Set
        End Property

        Public Property RowForeColor() As System.Drawing.Color
            Get
                Return _RowForeColor
            End Get
            Set(ByVal value As System.Drawing.Color)
                _RowForeColor = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the background color of this row.
        ''' </summary>
        Public Property RowBackColor() As System.Drawing.Color
            Get
                Return _RowBackColor
            End Get
            Set(ByVal value As System.Drawing.Color)
                _RowBackColor = value
            End Set
        End Property

        Public ReadOnly Property RowTag() As Object
            Get
                Return _RowTag
            End Get
        End Property

        Public ReadOnly Property Values() As ListViewPopulationColumnValueCollection
            Get
                Return _Values
            End Get
        End Property

        Public Property ImageKey() As String
            Get
                Return _ImageKey
            End Get
            Set(ByVal value As String)
                _ImageKey = value
                ' Whichever of ImageKey or ImageIndex was set last wins. Setting either one, even
                ' to its current value, switches ImageKeyOrIndex.
                _ImageKeyOrIndex = ListViewImageKeyOrIndex.Key
            End Set
        End Property

        Public Property ImageIndex() As Integer
            Get
                Return _ImageIndex
            End Get
            Set(ByVal value As Integer)
                _ImageIndex = value
                _ImageKeyOrIndex = ListViewImageKeyOrIndex.Index
            End Set
        End Property

        ''' <summary>
        ''' Used internally to determine if OverRide.CreateItem should use the ImageIndex or ImageKey
        ''' </summary>
        Friend ReadOnly Property ImageKeyOrIndex() As ListViewImageKeyOrIndex
            Get
                Return _ImageKeyOrIndex
            End Get
        End Property

        ''' <summary>
        ''' Returns the BusinessObject that is used to populate this row.
        ''' </summary>
        Public ReadOnly Property BusinessObject() As BusinessLayer
            Get
                Return _BusinessObject
            End Get
        End Property

        ''' <summary>
        ''' This defaults to 0 until set.
        ''' </summary>
        Private _StateImageIndex As Integer

        Public Property StateImageIndex() As Integer
            Get
                Return _StateImageIndex
            End Get
            Set(ByVal value As Integer)
                _StateImageIndex = value
            End Set
        End Property
    End Class

End Namespace
