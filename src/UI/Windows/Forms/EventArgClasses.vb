' These classes carry the data that passes between a control and the handlers of its events,
' chiefly for browse dialogs, calendars, list view child forms, wizard and panel pages, tab order,
' link menus and tree nodes. The raiser builds an instance through its constructor, raises the
' event with it, and then reads back any writable property a handler may have changed. Read-only
' properties such as CalendarDate, Item or Results are fixed in the constructor, while Cancel,
' CancelNavigation, Handled, Requery, AddRecordHandled, CancelAction, NextPageToLoad and Reason
' are the handler's channel back. Three classes inherit CancelEventArgs to gain its Cancel flag,
' and the two list view classes inherit nothing beyond Object.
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
        ''' Reason starts as UserCancelled, so a closing in which nothing sets Reason is reported as
        ''' a cancellation.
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




#End Region

    Public Class DateChangedEventArgs
        Inherits EventArgs

        Private _CalendarDate As DateTime

        ''' <summary>
        ''' The date is copied in, since DateTime is a value type, so later changes to the caller's
        ''' variable do not reach CalendarDate.
        ''' </summary>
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
        ''' Cancel starts False; a handler sets it True to signal that the move from OriginalDate to
        ''' NewDate should not be applied.
        ''' </summary>
        Private _Cancel As Boolean = False

        ''' <summary>
        ''' Both parameters are DateTime, so swapping the arguments compiles silently; the original
        ''' date comes first, then the new one.
        ''' </summary>
        Public Sub New(ByVal originalDateArg As DateTime, ByVal newDateArg As DateTime)
            _originalDate = originalDateArg
            _newDate = newDateArg
        End Sub

        Public Property Cancel() As Boolean
            Get
                Return _Cancel
            End Get
            Set(ByVal value As Boolean)
                ' Handlers may each overwrite this, so when several are attached the value the
                ' raiser sees is whatever the last one left.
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

    ''' <summary>
    ''' Both the action and the handler's replies travel on one object, because the class keeps the
    ''' action read-only and makes the three other members writable or mutable.
    ''' </summary>
    Public Class ListViewBeforeChildExecuteEventArgs

        ''' <summary>
        ''' CType(Nothing, T) gives the default value of the type; the constructor replaces it at
        ''' once.
        ''' </summary>
        Private _Action As ListViewChildFormAction = CType(Nothing, ListViewChildFormAction)
        Private _AddRecordHandled As Boolean = False
        ''' <summary>
        ''' CancelAction keeps the type's default value until a handler assigns one.
        ''' </summary>
        Private _CancelAction As ListViewCancelChildFormExecutionAction = CType(Nothing, ListViewCancelChildFormExecutionAction)
        ''' <summary>
        ''' A new list is made for each instance; the property has no setter, so handlers add to
        ''' this same list rather than replace it, and the raiser sees their additions.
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
        ''' CType(Nothing, DialogResult) is DialogResult.None; the constructor overwrites it with
        ''' the result passed in.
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

        ''' <summary>
        ''' Requery starts False and changes only when a handler sets it, giving the handler a way
        ''' to answer back after the child form's result.
        ''' </summary>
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
        ''' <summary>
        ''' The field is set by the constructor, so its Nothing initialiser matters only if Nothing
        ''' is passed.
        ''' </summary>
        Private _NextPageToLoad As WizardPage = Nothing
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
        ''' A handler can replace the page given to the constructor, so the raiser should read
        ''' NextPageToLoad after the event rather than keep its own copy.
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

        ''' <summary>
        ''' Unlike the wizard's NextBackEventArgs, this class has no cancel flag; only the page
        ''' reference can be read or replaced.
        ''' </summary>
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

        ''' <summary>
        ''' Holds a PanelManagerPage rather than a WizardPage, but otherwise works like
        ''' PageEventArgs.
        ''' </summary>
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



    ''' <summary>
    ''' Adds no members; the only data is the inherited Cancel flag, which the parameterless base
    ''' constructor starts at False.
    ''' </summary>
    Public Class TabOrderStartReachedEventArgs
        Inherits CancelEventArgs

        Public Sub New()
            MyBase.New()
        End Sub
    End Class

    Public Class TabOrderStopReachedEventArgs
        Inherits CancelEventArgs

        'Local methods needed to create the TabOrderStopReachedEventArgs
        Public Sub New()
            ' As with the start-reached class, the inherited Cancel flag starts False and is the
            ' only data carried.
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
            ' Passing False states outright that Cancel starts unset, matching the parameterless
            ' base constructor.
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
        ''' Handled starts False, so unless a handler sets it the button still draws its own
        ''' drop-down arrow.
        ''' </summary>
        Private _Handled As Boolean = False
        ''' <summary>
        ''' The class only holds the Graphics reference it is given; it neither creates nor disposes
        ''' it.
        ''' </summary>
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


        ''' <summary>
        ''' The parameter shares the property's name; inside this constructor Node means the
        ''' argument, so _Node takes the passed node.
        ''' </summary>
        Public Sub New(ByVal Node As System.Windows.Forms.TreeNode)
            _Node = Node
        End Sub

    End Class


End Namespace
