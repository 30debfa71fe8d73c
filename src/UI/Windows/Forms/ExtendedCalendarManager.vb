' Lays out one CalendarControl per consecutive month, starting at BeginDate, on a parent control,
' and keeps one selected date in step across all of them. CreateCalendars rebuilds the whole set:
' it detaches and disposes the old calendars, creates MonthsToDisplay new ones, assigns their
' months, subscribes to each DateChanged, places them in rows of Columns and adds them to
' ParentControl. A date picked in any calendar is stored, pushed back into every calendar and
' re-raised as the manager's own DateChanged. At run time, setting ParentContainer enlists the
' component for form-load initialization, where InitializeObject builds the calendars and
' ParentFormLoading can be marshaled through SynchronizingObject.
#Region "using statements"

Imports System.ComponentModel


#End Region

Namespace UI.Windows.Forms

#Region "enums"


#End Region

    <ToolboxBitmap(GetType(IconFinder), "ExtendedCalendar.bmp")>
    <ToolboxItem(True)>
    Public Class ExtendedCalendarManager
        Inherits System.ComponentModel.Component

        Implements IInitOnFormLoad


        Public Sub New()

            MyBase.New()

            Me._HandlersPushed_ParentFormLoading = New Stack(Of System.Delegate)

        End Sub
#Region "data members"


#End Region

#Region "events"
        ''' <summary>
        ''' Raised with the originating calendar's own event args, so e carries the date picked in
        ''' whichever calendar changed, while sender is the manager.
        ''' </summary>
        Public Event DateChanged(ByVal sender As Object, ByVal e As DateChangedEventArgs)
        Public Event DateChanging(ByVal sender As Object, ByVal e As DateChangingEventArgs)

        Private Sub InvokeDateChangedEvent(ByVal e As DateChangedEventArgs)
            RaiseEvent DateChanged(Me, e)
        End Sub
        Private Sub InvokeDateChangingEvent(ByVal e As DateChangingEventArgs)
            RaiseEvent DateChanging(Me, e)
        End Sub

        ''' <summary>
        ''' HandleCurrentDateChanged routes every calendar change through here, so an override sees
        ''' each change before any DateChanged subscriber does.
        ''' </summary>
        Public Overridable Sub OnDateChanged(ByVal e As DateChangedEventArgs)
            ' calls the RaiseEvent
            InvokeDateChangedEvent(e)
        End Sub
        Public Overridable Sub OnDateChanging(ByVal e As DateChangingEventArgs)
            ' calls RaiseEvent
            InvokeDateChangingEvent(e)
        End Sub


#End Region

#Region "properties"

#Region "implemented interface properties"

#Region "Region ParentFormLoading Event"
        ''' <summary>
        ''' One multicast delegate holds every ParentFormLoading subscriber; it is Nothing when
        ''' there are none, which the raise block checks.
        ''' </summary>
        Private _Handler_ParentFormLoading As IInitOnFormLoad.ParentFormLoadingEventHandler
        Private _HandlersPushed_ParentFormLoading As Stack(Of System.Delegate)

        Public Custom Event ParentFormLoading As IInitOnFormLoad.ParentFormLoadingEventHandler Implements IInitOnFormLoad.ParentFormLoading
            AddHandler(ByVal value As IInitOnFormLoad.ParentFormLoadingEventHandler)
                ' The first subscriber is stored as is; later ones are chained onto it with
                ' Delegate.Combine.
                If _Handler_ParentFormLoading IsNot Nothing Then
                    _Handler_ParentFormLoading = CType(System.Delegate.Combine(_Handler_ParentFormLoading, value), IInitOnFormLoad.ParentFormLoadingEventHandler)
                Else
                    _Handler_ParentFormLoading = value
                End If
            End AddHandler
            RemoveHandler(ByVal value As IInitOnFormLoad.ParentFormLoadingEventHandler)
                If _Handler_ParentFormLoading IsNot Nothing Then
                    ' Delegate.Remove returns Nothing once the last subscriber is gone, so the
                    ' raise block then skips invocation.
                    _Handler_ParentFormLoading = CType(System.Delegate.Remove(_Handler_ParentFormLoading, value), IInitOnFormLoad.ParentFormLoadingEventHandler)
                End If
            End RemoveHandler
            RaiseEvent()
                If _Handler_ParentFormLoading IsNot Nothing Then
                    ' If a synchronizing object is set and the caller is on another thread, Invoke
                    ' runs the handlers on that object's thread and waits for them. Otherwise they
                    ' run on the calling thread. The field is read directly here, so the
                    ' design-time fallback in the SynchronizingObject getter applies only if that
                    ' getter has run first.
                    If _SyncObject IsNot Nothing AndAlso _SyncObject.InvokeRequired Then
                        _SyncObject.Invoke(_Handler_ParentFormLoading, Nothing)
                    Else
                        _Handler_ParentFormLoading.Invoke()
                    End If
                End If
            End RaiseEvent
        End Event

#End Region
#End Region

#End Region
#Region "methods"


        ''' <summary>
        ''' Pairs with RemoveHandlers. The delegate created here from AddressOf compares equal to
        ''' the one built there, so RemoveHandler can find and detach it.
        ''' </summary>
        Private Sub AddHandlers()

            For Each c As CalendarControl In _Items
                AddHandler c.DateChanged, AddressOf HandleCurrentDateChanged
            Next

        End Sub
        ''' <summary>
        ''' Places calendars in row-major order relative to the parent's client area. With Columns =
        ''' 3, width 175 and height 145, the first three sit at Left 0, 175 and 350 with Top 0, and
        ''' the fourth wraps to Left 0, Top 145.
        ''' </summary>
        Private Sub AdjustCalendarDimensions()


            Dim lastLeft As Integer
            Dim lastTop As Integer
            Dim lastColumnNumber As Integer

            lastLeft = 0
            lastTop = 0
            lastColumnNumber = 1

            ' Columns is a Mod divisor, so a value of zero raises DivideByZeroException, but only
            ' when at least one calendar exists.
            For Each c As CalendarControl In _Items

                c.Width = Me._CalendarWidth
                c.Height = Me._CalendarHeight

                c.Left = lastLeft
                c.Top = lastTop

                ' move over if needed
                If lastColumnNumber Mod Me._Columns = 0 Then

                    ' move our positions over and reset column number
                    lastLeft = 0
                    ' lastColumnNumber counts 1 to Columns within a row. Reaching a multiple of
                    ' Columns starts the next row at the left edge.
                    lastTop = lastTop + Me._CalendarHeight
                    lastColumnNumber = 1

                Else

                    ' move our positions over and reset column number
                    lastLeft = lastLeft + CalendarWidth
                    lastColumnNumber = lastColumnNumber + 1

                End If

            Next

        End Sub

        ''' <summary>
        ''' Safe to call repeatedly, because it rebuilds from scratch instead of appending. Old
        ''' calendars are detached and disposed before the list is cleared. New ones get their
        ''' months and handlers before they are sized and added to the parent. A MonthsToDisplay of
        ''' zero or less leaves the list empty.
        ''' </summary>
        Private Sub CreateCalendars()

            Dim c As CalendarControl

            ' remove handlers from existing calendars, if any
            RemoveCalendars()

            ' empty existing calendars
            _Items.Clear()


            ' process the calendars
            For i As Integer = 0 To _MonthsToDisplay - 1

                ' Navigation buttons and dates from other months are hidden, and
                ' SyncCurrentAndRenderDate is off, because UpdateClientDates assigns the month
                ' each calendar shows.
                c = New CalendarControl
                c.ShowArrowButtons = False
                c.ShowDatesInOtherMonths = False
                c.ShowTodayButton = False
                c.SyncCurrentAndRenderDate = False

                _Items.Add(c)

            Next

            UpdateClientDates()
            AddHandlers()
            AdjustCalendarDimensions()
            UpdateParentControl()


        End Sub

        ''' <summary>
        ''' Takes the shared date from the calendar that changed and pushes it to every calendar,
        ''' including that one. The manager then re-raises with the same args. There is no equality
        ''' check, so every calendar notification produces a manager DateChanged.
        ''' </summary>
        Private Sub HandleCurrentDateChanged(ByVal sender As Object, ByVal e As DateChangedEventArgs)

            ' set our date to the current date
            _CurrentDate = e.CalendarDate

            SendCurrentDateToControls()

            ' raise our events
            OnDateChanged(e)

        End Sub

        ''' <summary>
        ''' A private explicit implementation, reachable only through IInitOnFormLoad. It forwards
        ''' to the overridable OnParentFormLoading.
        ''' </summary>
        Private Sub RaiseParentFormLoadingEvent() Implements IInitOnFormLoad.RaiseParentFormLoadingEvent
            Me.OnParentFormLoading()
        End Sub
        ''' <summary>
        ''' Handlers go first, then removal from the parent, then disposal. _Items itself is not
        ''' cleared here; CreateCalendars clears it afterwards.
        ''' </summary>
        Private Sub RemoveCalendars()
            RemoveHandlers()

            If Not _ParentControl Is Nothing Then
                For Each c As CalendarControl In _Items
                    _ParentControl.Controls.Remove(c)
                Next
            End If

            For Each c As CalendarControl In _Items
                c.Dispose()
            Next

        End Sub
        ''' <summary>
        ''' Each removal has its own Try, so a failure on one calendar does not stop the others from
        ''' being detached.
        ''' </summary>
        Private Sub RemoveHandlers()

            For Each c As CalendarControl In _Items
                Try
                    RemoveHandler c.DateChanged, AddressOf HandleCurrentDateChanged
                Catch ex As Exception

                End Try
            Next

        End Sub
        ''' <summary>
        ''' The CurrentDate setter and HandleCurrentDateChanged both use this path, writing through
        ''' CurrentDateNoEvents rather than a plain date property.
        ''' </summary>
        Private Sub SendCurrentDateToControls()

            For Each c As CalendarControl In _Items
                c.CurrentDateNoEvents = _CurrentDate
            Next

        End Sub
        ''' <summary>
        ''' Each month is derived from the previous calendar's date, so a day clamped by AddMonths
        ''' carries forward. Starting on the 31st, a following 30-day month gives the 30th, and
        ''' every later calendar keeps the 30th. Month and year still advance by exactly one per
        ''' calendar.
        ''' </summary>
        Private Sub UpdateClientDates()

            Dim renderDate As Date

            renderDate = _BeginDate

            For Each c As CalendarControl In _Items
                c.RenderDate = renderDate
                renderDate = renderDate.AddMonths(1)
            Next

        End Sub
        ''' <summary>
        ''' Does nothing without a parent. An Add that throws is swallowed per calendar, so the
        ''' remaining calendars are still placed.
        ''' </summary>
        Private Sub UpdateParentControl()
            If Not _ParentControl Is Nothing Then
                For Each c As CalendarControl In _Items
                    Try
                        _ParentControl.Controls.Add(c)
                    Catch ex As Exception

                    End Try
                Next
            End If
        End Sub


#Region "disposal"
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)

            If disposing Then

                ' Teardown errors are swallowed so that the base Component disposal below still
                ' runs.
                Try
                    ' Each calendar's DateChanged subscription holds a reference back to this
                    ' manager, and this drops those references and releases the calendars.
                    RemoveCalendars()
                Catch ex As Exception
                End Try

            End If
            MyBase.Dispose(disposing)
        End Sub
#End Region


#Region "implemented interface methods"
        ''' <summary>
        ''' The MonthsToDisplay and ParentControl setters also call CreateCalendars, so calendars
        ''' may already exist here; this call replaces them.
        ''' </summary>
        Protected Sub InitializeObject() Implements IInitOnFormLoad.InitializeObject
            CreateCalendars()
        End Sub

        Protected Overridable Sub OnParentFormLoading()
            ' This calls the RaiseEvent code to pass it to sink objects
            RaiseEvent ParentFormLoading()
        End Sub


#End Region

#End Region
#Region "Form Designer code"

#Region "properties"
        <Category("StrataFrame: Behavior")>
        <Description("The beginning date of the management.  The day is ignored and the month and year is used to update the dates all of the the client calendar controls.")>
        <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
        Public Property BeginDate As Date
            Get
                Return _BeginDate
            End Get
            Set(ByVal value As Date)
                ' Only re-renders the existing calendars. It neither creates nor moves them and
                ' leaves CurrentDate unchanged.
                If value <> _BeginDate Then
                    _BeginDate = value
                    UpdateClientDates()
                End If
            End Set
        End Property
        Private _BeginDate As Date = DateTime.Now.Date

        <Category("StrataFrame: Appearance")>
        <Description("The height of each calendar within the control.")>
        <DefaultValue(145)>
        Public Property CalendarHeight As Integer
            Get
                Return _CalendarHeight
            End Get
            Set(ByVal value As Integer)
                ' There is no validation or equality check; each assignment re-lays out every
                ' calendar at once.
                _CalendarHeight = value
                AdjustCalendarDimensions()
            End Set
        End Property

        <Category("StrataFrame: Appearance")>
        <Description("The width of each calendar within the control.")>
        <DefaultValue(175)>
        Public Property CalendarWidth As Integer
            Get
                Return _CalendarWidth
            End Get
            Set(ByVal value As Integer)
                _CalendarWidth = value
                AdjustCalendarDimensions()
            End Set
        End Property

        <Category("StrataFrame: Appearance")>
        <Description("The number of calendars across that will be shown on a single row.")>
        <DefaultValue(3)>
        Public Property Columns As Integer
            Get
                Return _Columns
            End Get
            Set(ByVal value As Integer)
                ' Zero is accepted here but makes AdjustCalendarDimensions throw whenever
                ' calendars exist.
                _Columns = value
                AdjustCalendarDimensions()
            End Set
        End Property

        <Category("StrataFrame: Behavior")>
        <Description("The date currently selected within all of the managed calendars.")>
        <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
        Public Property CurrentDate As Date
            Get
                Return _CurrentDate
            End Get
            Set(ByVal value As Date)
                ' The equality check skips a redundant push. Setting the date in code never raises
                ' DateChanged; only a change coming from a calendar does.
                If value <> _CurrentDate Then

                    _CurrentDate = value

                    SendCurrentDateToControls()

                End If
            End Set
        End Property

        Public Property InitializationPriority() As Integer Implements IInitOnFormLoad.InitializationPriority
            Get
                Return _InitializationPriority
            End Get
            Set(ByVal value As Integer)
                _InitializationPriority = value
            End Set
        End Property
        Private _InitializationPriority As Integer = 75

        ''' <summary>
        ''' Order matters: index 0 shows BeginDate's month and sits top-left, and each later item is
        ''' one month further on and one grid cell further along.
        ''' </summary>
        Private _Items As New CalendarCollection

        <Category("StrataFrame: Appearance")>
        <Description("The number of months within the control to display.  This will determine how many calendars are created.")>
        <DefaultValue(12)>
        Public Property MonthsToDisplay As Integer
            Get
                Return _MonthsToDisplay
            End Get
            Set(ByVal value As Integer)
                ' Every assignment rebuilds all calendars, even for an unchanged value.
                _MonthsToDisplay = value

                CreateCalendars()

            End Set
        End Property

        ''' <summary>
        ''' At design time with nothing set, the getter falls back to the designer's root component
        ''' when that root implements IContainerControl. If the component is itself the root, or the
        ''' root is not a container, the result stays Nothing. Lookup errors are swallowed.
        ''' </summary>
        Public Property ParentContainer() As IContainerControl Implements IInitOnFormLoad.ParentContainer
            Get
                Try
                    If _ParentContainer Is Nothing Then
                        If Me.DesignMode Then
                            Dim designerHost As System.ComponentModel.Design.IDesignerHost

                            designerHost = Me.GetService(GetType(System.ComponentModel.Design.IDesignerHost))

                            If designerHost IsNot Nothing Then

                                If Array.IndexOf(Of System.Type)(designerHost.RootComponent.GetType.GetInterfaces, GetType(IContainerControl)) > -1 OrElse designerHost.RootComponent Is Me Then
                                    ' should try to set the container control if possible
                                    If designerHost.RootComponent Is Me Then
                                        _ParentContainer = Nothing
                                    Else
                                        _ParentContainer = CType(designerHost.RootComponent, IContainerControl)
                                    End If

                                Else
                                    _ParentContainer = Nothing
                                End If

                            End If
                        End If
                    End If
                Catch ex As Exception

                End Try

                Return _ParentContainer

            End Get
            Set(ByVal value As IContainerControl)

                ' Only at run time does the component enlist itself with the container for
                ' form-load initialization; in the designer the value is just stored.
                If Not Me.DesignMode AndAlso Not value Is Nothing Then

                    ' add self to container
                    value.AddObjectToInitOnLoad(Me)

                End If


                _ParentContainer = value

                ' associate the property of the parent form
                Dim form As BaseForm

                ' ParentForm is resolved eagerly: the container itself if it is a BaseForm,
                ' otherwise a ContainerControl's ParentForm, which TryCast turns into Nothing when
                ' it is not a BaseForm.
                form = TryCast(_ParentContainer, BaseForm)

                If Not form Is Nothing Then
                    _ParentForm = form

                Else
                    ' try to get parent form from container control
                    Dim container As ContainerControl

                    container = TryCast(_ParentContainer, ContainerControl)

                    If Not container Is Nothing Then
                        _ParentForm = TryCast(container.ParentForm, BaseForm)
                    Else
                        _ParentForm = Nothing
                    End If

                End If

            End Set
        End Property

        <Category("StrataFrame: Behavior")>
        <Description("The parent control on which the calendar controls will be placed")>
        <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
        Public Property ParentControl As Control
            Get
                Return _ParentControl
            End Get
            Set(ByVal value As Control)

                ' This must run before the field changes, because RemoveCalendars removes the
                ' calendars from whatever _ParentControl currently holds. Setting Nothing still
                ' builds calendars, just without placing them.
                RemoveCalendars()

                _ParentControl = value

                CreateCalendars()

            End Set
        End Property
        Private _ParentControl As Control

        <Browsable(False)>
        Public ReadOnly Property ParentForm() As BaseForm
            Get
                Try

                    ' Lazily fills in a form that was not resolved when the container was set. The
                    ' casts throw when the container is neither a BaseForm nor a ContainerControl,
                    ' or when its form is not a BaseForm, and the Catch turns that into Nothing.
                    If _ParentForm Is Nothing AndAlso Not _ParentContainer Is Nothing Then
                        If _ParentContainer.GetType Is GetType(BaseForm) OrElse _ParentContainer.GetType.IsSubclassOf(GetType(BaseForm)) Then
                            _ParentForm = DirectCast(_ParentContainer, BaseForm)
                        Else
                            _ParentForm = DirectCast(CType(_ParentContainer, ContainerControl).ParentForm, BaseForm)
                        End If
                    End If

                Catch ex As Exception
                    _ParentForm = Nothing
                End Try

                Return _ParentForm
            End Get
        End Property

        Private WithEvents _SyncObject As System.ComponentModel.ISynchronizeInvoke
        <Browsable(False)> _
        <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public Property SynchronizingObject() As System.ComponentModel.ISynchronizeInvoke
            Get

                Try

                    ' In the designer this falls back to the root component when it implements
                    ' ISynchronizeInvoke. A failed cast leaves the field Nothing.
                    If _SyncObject Is Nothing AndAlso Me.DesignMode Then
                        Dim designerHost As System.ComponentModel.Design.IDesignerHost

                        designerHost = Me.GetService(GetType(System.ComponentModel.Design.IDesignerHost))

                        If Not designerHost Is Nothing Then
                            Try
                                _SyncObject = DirectCast(designerHost.RootComponent, System.ComponentModel.ISynchronizeInvoke)
                            Catch ex As Exception

                            End Try
                        End If

                    End If

                Catch ex As Exception

                End Try

                Return _SyncObject

            End Get
            Set(ByVal value As System.ComponentModel.ISynchronizeInvoke)

                _SyncObject = value

            End Set
        End Property

#End Region


        ''' <summary>
        ''' These field defaults match the DefaultValue attributes on their properties, so the
        ''' designer does not serialize them at these values.
        ''' </summary>
        Private _CalendarHeight As Integer = 145
        Private _CalendarWidth As Integer = 175
        Private _Columns As Integer = 3
        ''' <summary>
        ''' BeginDate and CurrentDate both start as the date at construction. Their properties are
        ''' hidden from designer serialization, so these defaults are not persisted.
        ''' </summary>
        Private _CurrentDate As Date = DateTime.Now.Date
        Private _MonthsToDisplay As Integer = 12
        Private _ParentContainer As IContainerControl
        Private WithEvents _ParentForm As BaseForm = Nothing


#End Region

    End Class

End Namespace
