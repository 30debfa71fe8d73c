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

    Public NotInheritable Class UIBasics
        ''' <summary>
        ''' The private constructor keeps the class from being created, since every member is
        ''' Shared.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Returns True when the operating system is Windows Vista.
        ''' </summary>
        Public Shared Function IsVista() As Boolean
            ' Only version 6.0 on an NT platform returns True. Version 6.1 and later, and other
            ' platforms, return False.
            Return (Environment.OSVersion.Platform = PlatformID.Win32NT AndAlso _
                    Environment.OSVersion.Version.Major = 6 AndAlso _
                    Environment.OSVersion.Version.Minor = 0)
        End Function

        ''' <summary>
        ''' Creates an image list with keys indexed against an array of string keys
        ''' </summary>
        Public Shared Function CreateImageList(ByVal keys() As String, ByVal images() As Drawing.Image) As ImageList
            Dim imageList1 As New ImageList
            ' This is set before any image is added, so every image is stored at 32-bit depth.
            imageList1.ColorDepth = ColorDepth.Depth32Bit

            ' The arrays are paired by position. If images is shorter than keys, indexing throws,
            ' and images beyond the length of keys are ignored.
            For ictr As Integer = 0 To keys.Length - 1
                imageList1.Images.Add(keys(ictr), images(ictr))
            Next
            Return imageList1
        End Function

        ''' <summary>
        ''' Creates a rounded rectangle path - giving the ability to cut off a corner, part of a corner or have no
        ''' rounded corners. Use this to draw the rectangle around a control on the screen controls.
        ''' </summary>
        ''' <param name="ButtonBounds">the area to draw the rectangle path.</param>
        ''' <param name="Part">Flags indicating which corners are rounded</param>
        ''' <returns>a Drawing2D.GraphicsPath for the rectangle.</returns>
        Public Shared Function CreateRoundedRectangle(ByVal ButtonBounds As Drawing.RectangleF, ByVal Part As UIRectanglePart) As System.Drawing.Drawing2D.GraphicsPath
            Dim gp As New Drawing2D.GraphicsPath
            ' The arc bounding box is 5 by 5, so each rounded corner has a radius of 2.5 pixels.
            ' Bounds smaller than 5 in either direction make the corner arcs overlap.
            Dim arcSize As Integer = 5
            ' Half is the height rounded up to a whole pixel, so Top and Bottom split on the same
            ' line. A height of 21 gives 10.5, rounded to 11, and both parts meet at Top + 11.
            Dim Half As Integer = CInt(Math.Ceiling(ButtonBounds.Height / 2))
            ' Only Full, Top and Bottom add segments, so any other Part value returns an empty
            ' path.
            Select Case Part
                Case UIRectanglePart.Full
                    gp.AddArc(New Drawing.RectangleF(ButtonBounds.Left, _
                                ButtonBounds.Top, arcSize, arcSize), 180, 90)
                    gp.AddLine(ButtonBounds.Left + arcSize, _
                                ButtonBounds.Top, ButtonBounds.Right - arcSize, _
                                ButtonBounds.Top)
                    'Upper-right arc
                    gp.AddArc(New Drawing.RectangleF(ButtonBounds.Right - arcSize, _
                                ButtonBounds.Top, arcSize, arcSize), 270, 90)
                    gp.AddLine(ButtonBounds.Right, ButtonBounds.Top + arcSize, _
                                ButtonBounds.Right, ButtonBounds.Bottom - arcSize)
                    'Lower-right arc
                    gp.AddArc(New Drawing.RectangleF(ButtonBounds.Right - arcSize, ButtonBounds.Bottom - arcSize, _
                                arcSize, arcSize), 0, 90)
                    gp.AddLine(ButtonBounds.Left + arcSize, ButtonBounds.Bottom, ButtonBounds.Right - arcSize, ButtonBounds.Bottom)
                    'Lower-left arc
                    gp.AddArc(New Drawing.RectangleF(ButtonBounds.Left, _
                                ButtonBounds.Bottom - arcSize, arcSize, arcSize), 90, 90)
                ' Top rounds only the two upper corners and ends in a straight edge at Top + Half,
                ' forming the upper half of a split outline.
                Case UIRectanglePart.Top
                    gp.AddArc(New Drawing.RectangleF(ButtonBounds.Left, ButtonBounds.Top, arcSize, arcSize), 180, 90)
                    gp.AddLine(ButtonBounds.Left + arcSize, ButtonBounds.Top, ButtonBounds.Right - arcSize, ButtonBounds.Top)
                    'Upper-right arc.
                    gp.AddArc(New Drawing.RectangleF(ButtonBounds.Right - arcSize, ButtonBounds.Top, arcSize, arcSize), 270, 90)
                    gp.AddLine(ButtonBounds.Right, ButtonBounds.Top + arcSize, ButtonBounds.Right, ButtonBounds.Top + Half)
                    'Right line.
                    gp.AddLine(ButtonBounds.Right, ButtonBounds.Top + Half, ButtonBounds.Left, ButtonBounds.Top + Half)
                    'Bottom line.
                    gp.AddLine(ButtonBounds.Left, ButtonBounds.Top + Half, ButtonBounds.Left, ButtonBounds.Top + arcSize)
                ' Bottom starts on the same Top + Half line that Top ends on, so the two halves
                ' share one edge with no gap or overlap.
                Case UIRectanglePart.Bottom
                    gp.AddLine(ButtonBounds.Left, ButtonBounds.Top + Half, ButtonBounds.Right, ButtonBounds.Top + Half)
                    gp.AddLine(ButtonBounds.Right, ButtonBounds.Top + Half, ButtonBounds.Right, ButtonBounds.Bottom - arcSize)
                    'Lower-right arc
                    gp.AddArc(New Drawing.RectangleF(ButtonBounds.Right - arcSize, ButtonBounds.Bottom - arcSize, arcSize, arcSize), 0, 90)
                    gp.AddLine(ButtonBounds.Left + arcSize, ButtonBounds.Bottom, ButtonBounds.Right - arcSize, ButtonBounds.Bottom)
                    'Lower-left arc
                    gp.AddArc(New Drawing.RectangleF(ButtonBounds.Left, ButtonBounds.Bottom - arcSize, arcSize, arcSize), 90, 90)
                    gp.AddLine(ButtonBounds.Left, ButtonBounds.Bottom - arcSize, ButtonBounds.Left, ButtonBounds.Top + Half)
            End Select
            ' In Full, the closing edge from the lower-left arc back to the upper-left arc is the
            ' left side, which no AddLine draws. In Top, it is the short step from Top + arcSize
            ' up to the first arc.
            gp.CloseAllFigures()
            ' The caller owns the returned path and must dispose it.
            Return gp
        End Function

        ''' <summary>
        ''' This function will render a triangle of the specified color in the passed rectangle. This will
        ''' draw the Down triangle used in the drop-down drawing code.
        ''' </summary>
        ''' <param name="dc">Graphics object from a Control.CreateGraphics() OR Form.CreateGraphics() call.</param>
        ''' <param name="glyphColor">Drawing.Color which will be used to draw the glyph.</param>
        ''' <param name="renderArea">Rectangle in which to fix the triangle.</param>
        Public Shared Sub RenderGlyphImage(ByVal dc As Drawing.Graphics, _
                                           ByVal glyphColor As Drawing.Color, _
                                           ByVal renderArea As Drawing.Rectangle)
            Dim gp As New System.Drawing.Drawing2D.GraphicsPath
            Dim br As New Drawing.SolidBrush(glyphColor)
            Dim triangleCenterW As Integer = 0
            Dim triangleCenterH As Integer = 0
            ' verticalInset is used as the triangle's width and horizontalInset as its height, so
            ' the glyph is always 7 by 4 pixels, whatever the size of renderArea.
            Dim verticalInset As Integer = 7
            Dim horizontalInset As Integer = 4

            ' The / operator is floating-point division, so Floor rounds the offset down where
            ' CInt alone would round half to even. For a 17-pixel width, (17 - 7) / 2 = 5, so the
            ' triangle spans Left + 5 to Left + 12. An area narrower than 7 gives a negative
            ' offset and the triangle extends past Left.
            triangleCenterW = renderArea.Left + _
                CInt(Math.Floor((renderArea.Width - verticalInset) / 2))
            ' For a 20-pixel height, (20 - 4) / 2 = 8, so the flat edge sits at Top + 8 and the
            ' tip at Top + 12.
            triangleCenterH = renderArea.Top + _
                CInt(Math.Floor((renderArea.Height - horizontalInset) / 2))

            gp.AddLine(triangleCenterW, triangleCenterH, _
                               triangleCenterW + verticalInset, triangleCenterH)
            ' The tip is 3 pixels in from the first corner of the 7-pixel edge.
            gp.AddLine(triangleCenterW + verticalInset, triangleCenterH, _
                                 triangleCenterW + 3, triangleCenterH + horizontalInset)
            gp.AddLine(triangleCenterW, triangleCenterH, triangleCenterW, triangleCenterH)

            ' CloseAllFigures adds the edge from the tip back to the first corner, which completes
            ' the triangle.
            gp.CloseAllFigures()
            ' The shape is filled with no outline. The brush and path are disposed here, but dc
            ' belongs to the caller and is not disposed.
            dc.FillPath(br, gp)
            gp.Dispose()
            br.Dispose()
        End Sub

        ''' <summary>
        ''' Renders a Vista style combo box drop-down button on the specified device context.
        ''' </summary>
        Public Shared Sub RenderVistaStyleComboDropDown(ByVal dc As Drawing.Graphics, _
                                                        ByVal dropDownArea As Drawing.Rectangle, _
                                                        ByVal dropDownState As System.Windows.Forms.VisualStyles.ComboBoxState)
            ' An alpha of 200 lets the outline blend partly with what lies beneath it.
            Dim p As New System.Drawing.Pen(Color.FromArgb(200, SystemColors.WindowFrame), 1)
            Dim backgroundColor As System.Drawing.SolidBrush
            ' LinearGradientBrush throws on a rectangle with zero width or height, so dropDownArea
            ' must be at least 5 wide and 6 high. Each band sits 2 pixels inside and takes half of
            ' the remaining height, rounded down. A height of 21 gives (21 - 4) / 2 = 8.5, so 8,
            ' with bands from Top + 2 to Top + 10 and from Top + 10 to Top + 18.
            Dim upperRect As New System.Drawing.Rectangle(dropDownArea.Left + 2, dropDownArea.Top + 2, _
                                            dropDownArea.Width - 4, _
                                            CInt(Math.Floor((dropDownArea.Height - 4) / 2)))
            Dim lowerRect As New System.Drawing.Rectangle(upperRect.Left, upperRect.Bottom, _
                                            upperRect.Width, upperRect.Height)
            Dim lgbUpper As System.Drawing.Drawing2D.LinearGradientBrush
            Dim lgbLower As System.Drawing.Drawing2D.LinearGradientBrush

            ' Pressed gets a tinted background, and every other state uses near-white.
            If dropDownState = System.Windows.Forms.VisualStyles.ComboBoxState.Pressed Then
                backgroundColor = New System.Drawing.SolidBrush(Color.FromArgb(170, 193, 206))
            Else
                backgroundColor = New System.Drawing.SolidBrush(Color.FromArgb(252, 252, 252))
            End If
            ' The background is filled 1 pixel inside the area, so it shows in the ring between
            ' the outline and the bands and in any rows left below the lower band.
            dc.FillRectangle(backgroundColor, New System.Drawing.Rectangle(dropDownArea.Left + 1, _
                                    dropDownArea.Top + 1, dropDownArea.Width - 2, dropDownArea.Height - 2))

            ' Disabled uses the same color at both ends, which gives a flat fill. Normal and any
            ' state not listed fall to Case Else.
            Select Case dropDownState
                Case System.Windows.Forms.VisualStyles.ComboBoxState.Disabled
                    lgbUpper = New System.Drawing.Drawing2D.LinearGradientBrush(upperRect, _
                        Color.FromArgb(244, 244, 244), Color.FromArgb(244, 244, 244), _
                        Drawing2D.LinearGradientMode.Vertical)
                    lgbLower = New System.Drawing.Drawing2D.LinearGradientBrush(lowerRect, _
                        Color.FromArgb(244, 244, 244), Color.FromArgb(244, 244, 244), _
                        Drawing2D.LinearGradientMode.Vertical)
                Case System.Windows.Forms.VisualStyles.ComboBoxState.Hot
                    lgbUpper = New System.Drawing.Drawing2D.LinearGradientBrush(upperRect, _
                        Color.FromArgb(234, 246, 253), Color.FromArgb(217, 240, 252), _
                        Drawing2D.LinearGradientMode.Vertical)
                    lgbLower = New System.Drawing.Drawing2D.LinearGradientBrush(lowerRect, _
                        Color.FromArgb(188, 229, 252), Color.FromArgb(164, 217, 245), _
                        Drawing2D.LinearGradientMode.Vertical)
                Case System.Windows.Forms.VisualStyles.ComboBoxState.Pressed
                    lgbUpper = New System.Drawing.Drawing2D.LinearGradientBrush(upperRect, _
                        Color.FromArgb(222, 237, 246), Color.FromArgb(201, 231, 247), _
                        Drawing2D.LinearGradientMode.Vertical)
                    lgbLower = New System.Drawing.Drawing2D.LinearGradientBrush(lowerRect, _
                        Color.FromArgb(152, 209, 239), Color.FromArgb(102, 175, 215), _
                        Drawing2D.LinearGradientMode.Vertical)
                Case Else
                    lgbUpper = New System.Drawing.Drawing2D.LinearGradientBrush(upperRect, _
                        Color.FromArgb(242, 242, 242), Color.FromArgb(235, 235, 235), _
                        Drawing2D.LinearGradientMode.Vertical)
                    lgbLower = New System.Drawing.Drawing2D.LinearGradientBrush(lowerRect, _
                        Color.FromArgb(219, 219, 219), Color.FromArgb(207, 207, 207), _
                        Drawing2D.LinearGradientMode.Vertical)
            End Select
            ' Order matters: background, then bands, then glyph, then outline, each painting over
            ' the one before.
            dc.FillRectangle(lgbUpper, upperRect)
            dc.FillRectangle(lgbLower, lowerRect)

            If dropDownState = System.Windows.Forms.VisualStyles.ComboBoxState.Disabled Then
                ' The glyph is placed against the whole dropDownArea, not against the gradient
                ' bands.
                RenderGlyphImage(dc, Color.FromArgb(175, 175, 175), dropDownArea)
            Else
                RenderGlyphImage(dc, Color.Black, dropDownArea)
            End If
            ' DrawRectangle with a 1-pixel pen covers Left through Left + Width, one pixel past
            ' the filled area on the right and bottom.
            dc.DrawRectangle(p, dropDownArea)
            backgroundColor.Dispose()
            p.Dispose()
        End Sub
    End Class

End Namespace
