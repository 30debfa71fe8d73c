Imports System.ComponentModel
Imports System.Windows.Forms.Design
Imports VelmeNex.StrataFrame.Business
Imports VelmeNex.StrataFrame.Data

Namespace UI.Windows.Forms

#Region "New Events in Dot Net Framework 2.0"
    ''' <summary>
    ''' This data object is passed between the BrowseDialog and it's form (BrowseDialogForm) during the Closing of a
    ''' BrowseDialog.
    ''' </summary>
    Public Class BrowseDialogClosedEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' If Reason is never set, the close counts as a user cancel.
        ''' </summary>
        Private _Reason As BrowseDialogClosedReasons = BrowseDialogClosedReasons.UserCancelled

        Public Property Reason() As BrowseDialogClosedReasons
            Get
                Return _Reason
            End Get
            Set(ByVal value As BrowseDialogClosedReasons)
                _Reason = value
            End Set
        End Property

    End Class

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

#End Region

    Public Class DateChangedEventArgs
        Inherits EventArgs

        Private _CalendarDate As DateTime

        Public Sub New(ByVal calendarDateArg As DateTime)
            _CalendarDate = calendarDateArg
        End Sub

        Public ReadOnly Property CalendarDate() As DateTime
            Get
                Return _CalendarDate
            End Get
        End Property
    End Class

    Public Class DateChangingEventArgs
        Inherits EventArgs

        Private _newDate As DateTime
        Private _originalDate As DateTime
        ''' <summary>
        ''' This is a separate Cancel flag rather than a CancelEventArgs base, and it defaults to
        ''' False.
        ''' </summary>
        Private _Cancel As Boolean = False

        Public Sub New(ByVal originalDateArg As DateTime, ByVal newDateArg As DateTime)
            _originalDate = originalDateArg
            _newDate = newDateArg
        End Sub

        Public Property Cancel() As Boolean
            Get
                Return _Cancel
            End Get
            Set(ByVal value As Boolean)
                _Cancel = value
            End Set
        End Property

        Public ReadOnly Property NewDate() As DateTime
            Get
                Return _newDate
            End Get
        End Property

        Public ReadOnly Property OriginalDate() As DateTime
            Get
                Return _originalDate
            End Get
        End Property
    End Class

    Public Class ListViewBeforeChildExecuteEventArgs

        ''' <summary>
        ''' CType(Nothing, ...) yields the enum's zero value until the constructor assigns the
        ''' action.
        ''' </summary>
        Private _Action As ListViewChildFormAction = CType(Nothing, ListViewChildFormAction)
        Private _AddRecordHandled As Boolean = False
        ''' <summary>
        ''' CancelAction holds the enum's zero value unless a handler sets it.
        ''' </summary>
        Private _CancelAction As ListViewCancelChildFormExecutionAction = CType(Nothing, ListViewCancelChildFormExecutionAction)
        ''' <summary>
        ''' Each instance has its own list. The property is read-only, but handlers can add to the
        ''' list.
        ''' </summary>
        Private _ChildFormParameters As New List(Of Object)

        Public Sub New(ByVal actionArgs As ListViewChildFormAction)
            _Action = actionArgs
        End Sub

        Public ReadOnly Property Action() As ListViewChildFormAction
            Get
                Return _Action
            End Get
        End Property

        Public Property AddRecordHandled() As Boolean
            Get
                Return _AddRecordHandled
            End Get
            Set(ByVal value As Boolean)
                _AddRecordHandled = value
            End Set
        End Property

        Public Property CancelAction() As ListViewCancelChildFormExecutionAction
            Get
                Return _CancelAction
            End Get
            Set(ByVal value As ListViewCancelChildFormExecutionAction)
                _CancelAction = value
            End Set
        End Property

        Public ReadOnly Property ChildFormParameters() As List(Of Object)
            Get
                Return _ChildFormParameters
            End Get
        End Property
    End Class

    Public Class ListViewChildFormResultsEventArgs

        Private _Action As ListViewChildFormAction = CType(Nothing, ListViewChildFormAction)
        Private _Requery As Boolean = False
        ''' <summary>
        ''' Nothing converts to DialogResult.None, and the constructor always overwrites it.
        ''' </summary>
        Private _Results As System.Windows.Forms.DialogResult = CType(Nothing, System.Windows.Forms.DialogResult)

        Public Sub New(ByVal actionArgs As ListViewChildFormAction, ByVal resultArgs As System.Windows.Forms.DialogResult)
            _Action = actionArgs
            _Results = resultArgs
        End Sub

        Public ReadOnly Property Action() As ListViewChildFormAction
            Get
                Return _Action
            End Get
        End Property

        Public Property Requery() As Boolean
            Get
                Return _Requery
            End Get
            Set(ByVal value As Boolean)
                _Requery = value
            End Set
        End Property

        Public ReadOnly Property Results() As System.Windows.Forms.DialogResult
            Get
                Return _Results
            End Get
        End Property
    End Class


    Public Class NextBackEventArgs
        Inherits EventArgs
        Private _NextPageToLoad As WizardPage = Nothing
        ''' <summary>
        ''' Navigation is not cancelled unless a handler sets this to True.
        ''' </summary>
        Private _CancelNavigation As Boolean = False

        Public Property CancelNavigation() As Boolean
            Get
                Return _CancelNavigation
            End Get
            Set(ByVal value As Boolean)
                _CancelNavigation = value
            End Set
        End Property

        ''' <summary>
        ''' A handler can replace the page passed to the constructor.
        ''' </summary>
        Public Property NextPageToLoad() As WizardPage
            Get
                Return _NextPageToLoad
            End Get
            Set(ByVal value As WizardPage)
                _NextPageToLoad = value
            End Set
        End Property

        Public Sub New(ByVal NextPage As WizardPage)
            _NextPageToLoad = NextPage
        End Sub
    End Class

    Public Class PageEventArgs
        Inherits EventArgs

        Private _PreviousPage As WizardPage

        Public Property PreviousPage() As WizardPage
            Get
                Return _PreviousPage
            End Get
            Set(ByVal value As WizardPage)
                _PreviousPage = value
            End Set
        End Property

        Public Sub New(ByVal PreviousPageArg As WizardPage)
            _PreviousPage = PreviousPageArg
        End Sub
    End Class

    Public Class PanelPageEventArgs
        Inherits EventArgs

        Private _PreviousPage As PanelManagerPage

        Public Property PreviousPage() As PanelManagerPage
            Get
                Return _PreviousPage
            End Get
            Set(ByVal value As PanelManagerPage)
                _PreviousPage = value
            End Set
        End Property

        Public Sub New(ByVal PreviousPageArg As PanelManagerPage)
            _PreviousPage = PreviousPageArg
        End Sub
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


    Public Class TabOrderStartReachedEventArgs
        Inherits CancelEventArgs

        Public Sub New()
            ' The base constructor leaves Cancel False.
            MyBase.New()
        End Sub
    End Class

    Public Class TabOrderStopReachedEventArgs
        Inherits CancelEventArgs

        'Local methods needed to create the TabOrderStopReachedEventArgs
        Public Sub New()
            ' The base constructor leaves Cancel False.
            MyBase.New()
        End Sub
    End Class

    Public Class ThemedLinkMenuClickEventArgs
        Inherits EventArgs

        Private _Item As ThemedLinkMenuItem

        Public ReadOnly Property Item() As ThemedLinkMenuItem
            Get
                Return _Item
            End Get
        End Property

        Public Sub New(ByVal MenuItem As ThemedLinkMenuItem)
            _Item = MenuItem
        End Sub
    End Class

    Public Class ThemedLinkMenuClickingEventArgs
        Inherits CancelEventArgs

        Private _Item As ThemedLinkMenuItem

        Public Sub New(ByVal MenuItem As ThemedLinkMenuItem)
            ' Cancel starts False.
            MyBase.New(False)
            _Item = MenuItem
        End Sub

        Public ReadOnly Property Item() As ThemedLinkMenuItem
            Get
                Return _Item
            End Get
        End Property

    End Class

    Public Class ThemedLinkMenuOwnerDrawEventArgs
        Inherits EventArgs

        Private _Item As ThemedLinkMenuItem
        ''' <summary>
        ''' Handled starts False until a handler sets it.
        ''' </summary>
        Private _Handled As Boolean = False
        Private _Graphics As System.Drawing.Graphics

        Public Sub New(ByVal ItemArg As ThemedLinkMenuItem, ByVal GraphicsArg As Drawing.Graphics)
            _Item = ItemArg
            _Graphics = GraphicsArg
        End Sub

        Public ReadOnly Property Item() As ThemedLinkMenuItem
            Get
                Return _Item
            End Get
        End Property

        ''' <summary>
        ''' This property will tell the button if it still needs to render a drop down arrow
        ''' or if you have taken care of that.
        ''' </summary>
        Public Property Handled() As Boolean
            Get
                Return _Handled
            End Get
            Set(ByVal value As Boolean)
                _Handled = value
            End Set
        End Property

        ''' <summary>
        ''' The Graphics belongs to the caller, and these arguments never dispose it.
        ''' </summary>
        Public ReadOnly Property Graphics() As Drawing.Graphics
            Get
                Return _Graphics
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Event Arguments used for TreeNode Events.
    ''' </summary>
    Public Class TreeNodeEventArgs
        Inherits EventArgs

        Private _Node As TreeNode

        Public ReadOnly Property Node() As TreeNode
            Get
                Return _Node
            End Get
        End Property


        Public Sub New(ByVal Node As System.Windows.Forms.TreeNode)
            _Node = Node
        End Sub

    End Class


End Namespace
