' Builds a set of CalendarControl instances, one per month counting on from BeginDate, lays them
' out in a grid on a parent control, and keeps them all showing one shared selected date. At run
' time the calendars are first built when the hosting form's load-time initialization calls
' InitializeObject, and they are rebuilt whenever MonthsToDisplay or ParentControl is set.
' CreateCalendars tears down the old set, then assigns months, hooks each calendar's DateChanged,
' positions the calendars and adds them to the parent, in that order. A date picked in any
' calendar is stored, pushed to every calendar and raised again as the manager's DateChanged. At
' design time the parent container and synchronizing object come from the designer's root
' component.
Option Explicit On
Option Strict On

Imports System.ComponentModel.Design
Imports System.ComponentModel

Namespace UI.Windows.Forms

    <ToolboxBitmap(GetType(IconFinder), "ExtendedCalendar.bmp"), ToolboxItem(True)> _
    Public Class ExtendedCalendarManager
        Inherits Component
        Implements IInitOnFormLoad

        Private Const CCM_APPEAR As String = "StrataFrame: Appearance"
        Private Const CCM_BEHAVE As String = "StrataFrame: Behavior"

#Region " Events "

        Public Event DateChanged(ByVal sender As Object, ByVal e As DateChangedEventArgs)
        Public Event DateChanging(ByVal sender As Object, ByVal e As DateChangingEventArgs)

        Private Sub InvokeDateChangedEvent(ByVal e As DateChangedEventArgs)
            RaiseEvent DateChanged(Me, e)
        End Sub

        Private Sub InvokeDateChangingEvent(ByVal e As DateChangingEventArgs)
            RaiseEvent DateChanging(Me, e)
        End Sub

        ''' <summary>
        ''' Called from HandleCurrentDateChanged only after the new date has reached every calendar,
        ''' so handlers see a consistent set.
        ''' </summary>
        Public Overridable Sub OnDateChanged(ByVal e As DateChangedEventArgs)
            InvokeDateChangedEvent(e)
        End Sub

        Public Overridable Sub OnDateChanging(ByVal e As DateChangingEventArgs)
            InvokeDateChangingEvent(e)
        End Sub

#End Region

#Region " Private "

        ''' <summary>
        ''' Both the first month shown and the shared selection default to today's date, without the
        ''' time, as of construction.
        ''' </summary>
        Private _BeginDate As DateTime = DateTime.Now.Date
        Private _CalendarHeight As Integer = 145
        Private _CalendarWidth As Integer = 175
        ''' <summary>
        ''' Calendars per row in AdjustCalendarDimensions; it must be non-zero, because the layout
        ''' uses it as a Mod divisor.
        ''' </summary>
        Private _Columns As Integer = 3
        Private _CurrentDate As DateTime = DateTime.Now.Date
        Private _InitializationPriority As Integer = 75
        ''' <summary>
        ''' Holds the calendars built by the last CreateCalendars call, in month order; every other
        ''' method works by walking this collection.
        ''' </summary>
        Private _Items As CalendarCollection = New CalendarCollection()
        Private _MonthsToDisplay As Integer = 12
        ''' <summary>
        ''' Control that hosts the calendars; while it is Nothing, the calendars are still created
        ''' and laid out but are never added to any control.
        ''' </summary>
        Private _ParentControl As Control
        Private _ParentContainer As IContainerControl
        ''' <summary>
        ''' Cached BaseForm found from the parent container; it is filled by the ParentContainer
        ''' setter or lazily by the ParentForm getter.
        ''' </summary>
        Private WithEvents _ParentForm As BaseForm = Nothing

#End Region

#Region " Private Methods "

        Private Sub AddHandlers()
            For Each Calendar As CalendarControl In _Items
                AddHandler Calendar.DateChanged, AddressOf HandleCurrentDateChanged
            Next
        End Sub

        ''' <summary>
        ''' Places the calendars left to right and wraps after every Columns calendars. With the
        ''' defaults of 3 columns at 175 by 145, the first three sit at left 0, 175 and 350 on top
        ''' 0, and the fourth starts the next row at left 0, top 145.
        ''' </summary>
        Private Sub AdjustCalendarDimensions()
            Dim MarginLeft As Integer = 0
            Dim MarginTop As Integer = 0
            Dim current As Integer = 1
            For Each Calendar As CalendarControl In _Items
                Calendar.Width = _CalendarWidth
                Calendar.Height = _CalendarHeight
                Calendar.Left = MarginLeft
                Calendar.Top = MarginTop

                ' current counts the position within the row from 1, so the wrap happens after the
                ' Columns-th calendar, not before it.
                If current Mod _Columns = 0 Then

                    MarginLeft = 0
                    MarginTop += _CalendarHeight
                    current = 1

                Else

                    MarginLeft += Me.CalendarWidth
                    current += 1

                End If
            Next
        End Sub

        ''' <summary>
        ''' Rebuilds the whole set. Old calendars are unhooked and taken off the parent before they
        ''' are disposed. Months are assigned before handlers are hooked and the calendars are
        ''' positioned, and adding to the parent comes last, so each calendar appears already in
        ''' place. A MonthsToDisplay of zero or less leaves the set empty.
        ''' </summary>
        Private Sub CreateCalendars()
            RemoveCalendars()
            For Each OldCalendar As CalendarControl In _Items
                OldCalendar.Dispose()
            Next
            _Items.Clear()

            For i As Integer = 0 To _MonthsToDisplay - 1
                Dim Calendar As CalendarControl = New CalendarControl()
                ' Each calendar is a plain month view with no navigation or today button. Its
                ' render date is kept apart from its current date, so the manager fixes which
                ' month it shows while the selection follows the shared date.
                Calendar.ShowArrowButtons = False
                Calendar.ShowDatesInOtherMonths = False
                Calendar.ShowTodayButton = False
                Calendar.SyncCurrentAndRenderDate = False
                _Items.Add(Calendar)
            Next

            UpdateClientDates()
            AddHandlers()
            AdjustCalendarDimensions()
            UpdateParentControl()
        End Sub

        ''' <summary>
        ''' Runs when the user changes the date in any one calendar. The date is stored and written
        ''' to every calendar, the sender included, through CurrentDateNoEvents, and only then is
        ''' DateChanged raised again from the manager with the same arguments.
        ''' </summary>
        Private Sub HandleCurrentDateChanged(ByVal sender As Object, ByVal e As DateChangedEventArgs)
            _CurrentDate = e.CalendarDate
            SendCurrentDateToControls()
            OnDateChanged(e)
        End Sub

        ''' <summary>
        ''' Only detaches the calendars; they stay in _Items, so CreateCalendars can still dispose
        ''' them afterwards.
        ''' </summary>
        Private Sub RemoveCalendars()
            RemoveHandlers()
            If Not _ParentControl Is Nothing Then
                For Each Calendar As CalendarControl In _Items
                    _ParentControl.Controls.Remove(Calendar)
                Next
            End If
        End Sub

        Private Sub RemoveHandlers()
            For Each Calendar As CalendarControl In _Items
                ' Guarded per calendar, so an error on one does not stop the rest from being
                ' unhooked.
                Try
                    RemoveHandler Calendar.DateChanged, AddressOf HandleCurrentDateChanged
                Catch ex As Exception
                    'Move next.
                End Try
            Next
        End Sub

        Private Sub SendCurrentDateToControls()
            For Each Calendar As CalendarControl In _Items
                Calendar.CurrentDateNoEvents = _CurrentDate
            Next
        End Sub

        ''' <summary>
        ''' Each calendar renders one month after the one before it. AddMonths works from the
        ''' previous result, so an end-of-month day can shrink and stay shrunk: starting from
        ''' January 31, the dates run January 31, then February 28 (or 29), then March 28 onward.
        ''' </summary>
        Private Sub UpdateClientDates()
            Dim RenderDate As DateTime = _BeginDate
            For Each Calendar As CalendarControl In _Items
                Calendar.RenderDate = RenderDate
                RenderDate = RenderDate.AddMonths(1)
            Next
        End Sub

        Private Sub UpdateParentControl()
            If Not _ParentControl Is Nothing Then
                For Each Calendar As CalendarControl In _Items
                    ' Each add is guarded separately, so a calendar that cannot be added is
                    ' skipped and the others still appear.
                    Try
                        _ParentControl.Controls.Add(Calendar)
                    Catch ex As Exception
                        'Move next.
                    End Try
                Next
            End If
        End Sub

#End Region

#Region " Protected "


        ''' <summary>
        ''' On explicit disposal the calendars' DateChanged handlers are unhooked; any error there
        ''' is ignored so that the base disposal still runs.
        ''' </summary>
        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                Try
                    RemoveHandlers()
                Catch ex As Exception
                    'Move next.
                End Try
            End If
            MyBase.Dispose(disposing)
        End Sub

        ''' <summary>
        ''' Called by the hosting form's load-time initialization once the ParentContainer setter
        ''' has registered this component; this is what first builds the calendars at run time.
        ''' </summary>
        Protected Sub InitializeObject() Implements IInitOnFormLoad.InitializeObject
            CreateCalendars()
        End Sub

#End Region

#Region " Public Properties "

        <Category(CCM_BEHAVE), Description("The beginning date of the management.  The day is ignored and the month and year is used to update the dates all of the the client calendar controls.")> _
        Public Property BeginDate() As DateTime
            Get
                Return _BeginDate
            End Get
            Set(ByVal Value As DateTime)
                ' A new BeginDate reassigns months to the existing calendars without recreating
                ' them; setting the same value does nothing.
                If Value <> _BeginDate Then
                    _BeginDate = Value
                    UpdateClientDates()
                End If
            End Set
        End Property

        <Category(CCM_APPEAR), DefaultValue(145), Description("The height of each calendar within the control.")> _
        Public Property CalendarHeight() As Integer
            Get
                Return _CalendarHeight
            End Get
            Set(ByVal Value As Integer)
                ' There is no range check: the value is stored and the existing calendars are
                ' resized and repositioned at once.
                _CalendarHeight = Value
                AdjustCalendarDimensions()
            End Set
        End Property

        <Category(CCM_APPEAR), DefaultValue(175), Description("The width of each calendar within the control.")> _
        Public Property CalendarWidth() As Integer
            Get
                Return _CalendarWidth
            End Get
            Set(ByVal Value As Integer)
                _CalendarWidth = Value
                AdjustCalendarDimensions()
            End Set
        End Property

        <Category(CCM_APPEAR), DefaultValue(3), Description("The number of calendars across that will be shown on a single row.")> _
        Public Property Columns() As Integer
            Get
                Return _Columns
            End Get
            Set(ByVal Value As Integer)
                ' The layout is redone immediately, so a value of zero makes the Mod in
                ' AdjustCalendarDimensions throw.
                _Columns = Value
                AdjustCalendarDimensions()
            End Set
        End Property

        <Category(CCM_BEHAVE), Description("The date currently selected within all of the managed calendars.")> _
        Public Property CurrentDate() As DateTime
            Get
                Return _CurrentDate
            End Get
            Set(ByVal Value As DateTime)
                ' Setting the date from code updates every calendar silently and does not raise
                ' DateChanged; only a change made through a calendar does.
                If Value <> _CurrentDate Then
                    _CurrentDate = Value
                    SendCurrentDateToControls()
                End If
            End Set
        End Property

        Public Property InitializationPriority() As Integer Implements IInitOnFormLoad.InitializationPriority
            Get
                Return _InitializationPriority
            End Get
            Set(ByVal Value As Integer)
                _InitializationPriority = Value
            End Set
        End Property

        <Category(CCM_APPEAR), DefaultValue(12), Description("The number of months within the control to display.  This will determine how many calendars are created.")> _
        Public Property MonthsToDisplay() As Integer
            Get
                Return _MonthsToDisplay
            End Get
            Set(ByVal Value As Integer)
                ' Every assignment rebuilds all calendars, even when the count is unchanged, so
                ' handlers are rehooked and the months restart from BeginDate.
                _MonthsToDisplay = Value
                CreateCalendars()
            End Set
        End Property

        ''' <summary>
        ''' At design time, while no container is set, the getter takes the designer's root
        ''' component only if it implements IContainerControl and is not this component itself. Any
        ''' error leaves the field unchanged and returns it.
        ''' </summary>
        Public Property ParentContainer() As IContainerControl
            Get
                Try
                    If _ParentContainer Is Nothing AndAlso Me.DesignMode Then
                        Dim DH As IDesignerHost = CType(Me.GetService(GetType(IDesignerHost)), IDesignerHost)
                        Dim PF As BaseForm = Nothing
                        If Not DH Is Nothing Then
                            If Array.IndexOf(DH.RootComponent.GetType.GetInterfaces, GetType(IContainerControl)) > -1 OrElse DH.RootComponent Is Me Then
                                'Don't set or we get an StackOverflow...
                                If DH.RootComponent Is Me Then
                                    _ParentContainer = Nothing
                                Else
                                    _ParentContainer = CType(DH.RootComponent, IContainerControl)
                                End If
                            Else
                                _ParentContainer = Nothing
                            End If
                        End If
                    End If
                Catch ex As Exception
                    'Return nothing.
                End Try
                Return _ParentContainer
            End Get
            Set(ByVal Value As IContainerControl)
                ' At run time a non-null container is asked to include this component in its
                ' load-time initialization, which later calls InitializeObject; at design time
                ' nothing is registered.
                If Not Me.DesignMode AndAlso Not Value Is Nothing Then
                    Value.AddObjectToInitOnLoad(Me)
                End If
                _ParentContainer = Value
                ' The cached form is the container itself when that is a BaseForm; otherwise it is
                ' the owning form when the container is a ContainerControl whose ParentForm is a
                ' BaseForm; otherwise it is Nothing.
                Dim ConvertedForm As BaseForm = TryCast(_ParentContainer, BaseForm)
                If ConvertedForm Is Nothing AndAlso Not TryCast(_ParentContainer, ContainerControl) Is Nothing Then
                    ConvertedForm = TryCast(CType(_ParentContainer, ContainerControl).ParentForm, BaseForm)
                End If
                If Not ConvertedForm Is Nothing Then
                    _ParentForm = ConvertedForm
                Else
                    _ParentForm = Nothing
                End If
            End Set
        End Property

        <Category(CCM_BEHAVE), Description("The parent control on which the calendar controls will be placed")> _
        Public Property ParentControl() As Control
            Set(ByVal Value As Control)
                ' The calendars are taken off the old parent before the field changes, because
                ' RemoveCalendars works on whatever _ParentControl holds; they are then rebuilt
                ' onto the new parent.
                RemoveCalendars()
                _ParentControl = Value
                CreateCalendars()
            End Set
            Get
                Return _ParentControl
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property ParentForm() As BaseForm
            Get
                Try
                    ' Filled only when no form is cached yet. A cast that fails, such as a
                    ' container that is not a ContainerControl, is caught and leaves the result
                    ' Nothing.
                    If _ParentForm Is Nothing Then
                        If Not _ParentContainer Is Nothing Then
                            If _ParentContainer.GetType Is GetType(BaseForm) OrElse _ParentContainer.GetType.IsSubclassOf(GetType(BaseForm)) Then
                                _ParentForm = CType(_ParentContainer, BaseForm)
                            Else
                                _ParentForm = CType(CType(_ParentContainer, ContainerControl).ParentForm, BaseForm)
                            End If
                        End If
                    End If
                Catch ex As Exception
                    _ParentForm = Nothing
                End Try
                Return _ParentForm
            End Get
        End Property

#End Region


#Region " Synchronizing Related "


        Private WithEvents _SyncObject As ISynchronizeInvoke
        <Browsable(False)> _
        Public Property SynchronizingObject() As ISynchronizeInvoke
            Get
                Try
                    ' At design time, when no object is set, the designer's root component is
                    ' used; if it does not implement ISynchronizeInvoke the cast throws, is
                    ' caught, and the field stays Nothing.
                    If _SyncObject Is Nothing AndAlso DesignMode Then

                        Dim DH As IDesignerHost = CType(Me.GetService(GetType(IDesignerHost)), IDesignerHost)
                        If Not DH Is Nothing Then
                            Try
                                _SyncObject = CType(DH.RootComponent, ISynchronizeInvoke)
                            Catch ex As Exception
                                'Move next.
                            End Try
                        End If
                    End If
                Catch ex As Exception
                    'Move next.
                End Try
                Return _SyncObject
            End Get
            Set(ByVal Value As ISynchronizeInvoke)
                _SyncObject = Value
            End Set
        End Property

#End Region

#Region " IInitOnFormLoad Implementation "

        ''' <summary>
        ''' Combined handler list for the custom ParentFormLoading event below; it is Nothing while
        ''' no handler is attached.
        ''' </summary>
        Private _Handler_ParentFormLoading As IInitOnFormLoad.ParentFormLoadingEventHandler
        Private _HandlersPushed_ParentFormLoading As New Stack(Of [Delegate])
        Private _HandlersToRem_ParentFormLoading As [Delegate]

        Public Custom Event ParentFormLoading As IInitOnFormLoad.ParentFormLoadingEventHandler Implements IInitOnFormLoad.ParentFormLoading
            AddHandler(ByVal value As IInitOnFormLoad.ParentFormLoadingEventHandler)
                If Not _Handler_ParentFormLoading Is Nothing Then
                    _Handler_ParentFormLoading = CType([Delegate].Combine(_Handler_ParentFormLoading, value), IInitOnFormLoad.ParentFormLoadingEventHandler)
                Else
                    _Handler_ParentFormLoading = value
                End If
            End AddHandler
            RemoveHandler(ByVal value As IInitOnFormLoad.ParentFormLoadingEventHandler)
                If Not _Handler_ParentFormLoading Is Nothing Then
                    _Handler_ParentFormLoading = CType([Delegate].Remove(_Handler_ParentFormLoading, value), IInitOnFormLoad.ParentFormLoadingEventHandler)
                End If
            End RemoveHandler
            RaiseEvent()
                ' When a synchronizing object is set and reports that the caller is on another
                ' thread, the handlers run through its Invoke with no arguments; otherwise they
                ' run directly on the calling thread.
                If Not _Handler_ParentFormLoading Is Nothing Then
                    If Not _SyncObject Is Nothing AndAlso _SyncObject.InvokeRequired Then
                        _SyncObject.Invoke(_Handler_ParentFormLoading, Nothing)
                    Else
                        _Handler_ParentFormLoading.Invoke()
                    End If
                End If
            End RaiseEvent
        End Event

        Public Delegate Sub DateChanged_Delegate(ByVal e As DateChangedEventArgs)
        Public Delegate Sub DateChanging_Delegate(ByVal e As DateChangingEventArgs)

        Protected Overridable Sub OnParentFormLoading()
            RaiseEvent ParentFormLoading()
        End Sub

        ''' <summary>
        ''' Interface entry point that the hosting form calls to raise ParentFormLoading through the
        ''' overridable OnParentFormLoading.
        ''' </summary>
        Private Sub RaiseParentFormLoadingEvent() Implements IInitOnFormLoad.RaiseParentFormLoadingEvent
            OnParentFormLoading()
        End Sub

#End Region

    End Class

End Namespace
