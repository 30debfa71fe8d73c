Imports VelmeNex.StrataFrame.UI.Windows.Forms
Imports System.ComponentModel.Design
Imports System.ComponentModel

Namespace UI.Windows.Forms

    ''' <summary>
    ''' Provides a component which will continer a collection of <see cref="CalendarControl"/>
    ''' which are them controlled via this compoent.  These controls appear in a single window
    ''' with multiple calendars in which setting the current or selected date within one calendar
    ''' sets the date for all calendars in the collection.  The days of the month for all calendars
    ''' is automatically configured to display the same days as is normal for a switched on calendar.
    ''' </summary>
    <ToolboxBitmap(GetType(IconFinder), "ExtendedCalendar.bmp")> _
    <ToolboxItem(True)> _
    Public Class ExtendedCalendarManager : Inherits Component : Implements IInitOnFormLoad

#Region "Class Level Fields"

        ''' <summary>
        ''' Stores the date of the begning of the calendar view which will be updated to
        ''' reflect the begin date month/year of the first calendar control in the collection.
        ''' </summary>
        Private _BeginDate As DateTime = DateTime.Now.Date

        ''' <summary>
        ''' The _CalendarHeight value determines the height of each calendar within the
        ''' container window.  When this value is set, the <see cref="ExtendedCalendarManager.AdjustCalendarDimensions"/>
        ''' method is called to reconfigure the dimensions of all of the calendar controls.
        ''' </summary>
        Private _CalendarHeight As Int32 = 145

        ''' <summary>
        ''' The _CalendarWidth value determines the width of each calendar within the
        ''' container window.  When this value is set, the <see cref="ExtendedCalendarManager.AdjustCalendarDimensions"/>
        ''' method is called to reconfigure the dimensions of all of the calendar controls.
        ''' </summary>
        Private _CalendarWidth As Int32 = 175

        ''' <summary>
        ''' The _Columns field stores the number of the calendar controls that will be displayed
        ''' across from each other before going to the next row.  When this value is set, the
        ''' <see cref="ExtendedCalendarManager.AdjustCalendarDimensions"/> method is called
        ''' to reconfigure the dimensions of all of the calendar controls.
        ''' </summary>
        Private _Columns As Int32 = 3

        ''' <summary>
        ''' Stores the current selected Date.  This reflects the date currently selected
        ''' on the first calendar control in the collection.
        ''' </summary>
        Private _CurrentDate As DateTime = DateTime.Now.Date

        ''' <summary>
        ''' The _ParentForm field stores a reference to the <see cref="BaseForm"/>-derived
        ''' form on which this control is placed.
        ''' </summary>
        ''' <remarks>This is initialized in the <see cref="IContainerControl.ParentContainer"/>
        ''' property routine and is not intended to be updated directly.</remarks>
        Private WithEvents _ParentForm As BaseForm = Nothing

        ''' <summary>
        ''' Stores the initialization priority for components which implement the <see cref="ISupportInitialize"/>
        ''' interface (directly or indirectly).  The higher the number, the earlier that this component
        ''' is inited during the parent form load event.
        ''' </summary>
        Private _InitializationPriority As Int32 = 75

        ''' <summary>
        ''' Stores the collection of managed <see cref="CalendarControl"/> objects.
        ''' </summary>
        Private _Items As New CalendarCollection

        ''' <summary>
        ''' The _MonthsToDisplay value determines how many calendar months are to be shown within
        ''' the container control.  Each month is within its own <see cref="CalendarControl"/>.
        ''' When this value is set, the <see cref="ExtendedCalendarManager.CreateCalendars"/>
        ''' method is called to create the calendar controls.
        ''' </summary>
        Private _MonthsToDisplay As Int32 = 12

        ''' <summary>
        ''' Stores handlers that are added manually to the ParentFormLoading event.
        ''' </summary>
        Private _HandlersPushed_ParentFormLoading As New Stack(Of [Delegate])

        ''' <summary>
        ''' Stores the handlers attached to the <see cref="ExtendedCalendarManager.ParentFormLoading" /> event.
        ''' </summary>
        Private _Handler_ParentFormLoading As IInitOnFormLoad.ParentFormLoadingEventHandler

        ''' <summary>
        ''' Stores a reference to the associated <see cref="IContainerControl"/> which will contain
        ''' the <see cref="CalendarControl"/> objects.
        ''' </summary>
        ''' <remarks>This may or may not be the same as the <see cref="ParentControl"/> property.
        ''' If not, the <see cref="ParentControl"/> will be child (direct descendant) of the
        ''' _ParentContainer object.
        ''' </remarks>
        Private _ParentContainer As IContainerControl

        ''' <summary>
        ''' Stores the <see cref="System.Windows.Forms.Control"/>-derived object to which
        ''' the <see cref="CalendarControl"/> controls will be added.
        ''' </summary>
        ''' <remarks>Set this to panel control, group box or something similar.</remarks>
        Private _ParentControl As Control

#End Region

#Region "Events"

        ''' <summary>
        ''' Occurs when the date within one of the managed <see cref="CalendarControl"/>
        ''' has changed.
        ''' </summary>
        Public Event DateChanged(ByVal sender As Object, ByVal e As DateChangedEventArgs)

        ''' <summary>
        ''' Occurs when the date within one of the managed <see cref="CalendarControl"/>
        ''' is in the process of changing.
        ''' </summary>
        Public Event DateChanging(ByVal sender As Object, ByVal e As DateChangingEventArgs)

#End Region

#Region "Event-Related Methods"

        ''' <summary>
        ''' Raises the <see cref="ExtendedCalendarManager.DateChanged"/> event.
        ''' </summary>
        ''' <param name="e">A <see cref="DateChangedEventArgs"/> which contains the event
        ''' data.</param>
        Private Sub InvokeDateChangedEvent(ByVal e As DateChangedEventArgs)

            RaiseEvent DateChanged(Me, e)

        End Sub

        ''' <summary>
        ''' Raises the <see cref="ExtendedCalendarManager.DateChanging"/> event.
        ''' </summary>
        ''' <param name="e">A <see cref="DateChangingEventArgs"/> which contains the event
        ''' date.</param>
        Private Sub InvokeDateChangingEvent(ByVal e As DateChangingEventArgs)

            RaiseEvent DateChanging(Me, e)

        End Sub

        ''' <summary>
        ''' Raises the <see cref="ExtendedCalendarManager.DateChanged"/> event.
        ''' </summary>
        ''' <param name="e">A <see cref="DateChangedEventArgs"/> which contains the event
        ''' data.</param>
        ''' <remarks>Overriding this method gives derived classes a chance to handle the event
        ''' in their own way.  Be sure to call the base class' members to ensure that the
        ''' event is raised.</remarks>
        Public Overridable Sub OnDateChanged(ByVal e As DateChangedEventArgs)

            InvokeDateChangedEvent(e)

        End Sub

        ''' <summary>
        ''' Raises the <see cref="ExtendedCalendarManager.DateChanging"/> event.
        ''' </summary>
        ''' <param name="e">A <see cref="DateChangingEventArgs"/> which contains the event
        ''' data.</param>
        ''' <remarks>Overriding this method gives derived classes a chance to handle the event
        ''' in their own way.  Be sure to call the base class' members to ensure that the
        ''' event is raised.</remarks>
        Public Overridable Sub OnDateChanging(ByVal e As DateChangingEventArgs)

            InvokeDateChangingEvent(e)

        End Sub

        ''' <summary>
        ''' Occurs when the <see cref="ExtendedCalendarManager.ParentForm" /> property has been set
        ''' and the parent form raises the Load event.
        ''' </summary>
        ''' <remarks>Any event handler added to this event will be executed within the
        ''' main thread of the form.</remarks>
        Public Custom Event ParentFormLoading As IInitOnFormLoad.ParentFormLoadingEventHandler Implements IInitOnFormLoad.ParentFormLoading

            AddHandler(ByVal value As IInitOnFormLoad.ParentFormLoadingEventHandler)

                ' Delegate.Combine appends, so handlers run in subscription order and a handler
                ' added twice runs twice.
                If _Handler_ParentFormLoading IsNot Nothing Then

                    _Handler_ParentFormLoading = CType([Delegate].Combine(_Handler_ParentFormLoading, value), IInitOnFormLoad.ParentFormLoadingEventHandler)

                Else

                    _Handler_ParentFormLoading = value

                End If

            End AddHandler

            RemoveHandler(ByVal value As IInitOnFormLoad.ParentFormLoadingEventHandler)

                If _Handler_ParentFormLoading IsNot Nothing Then

                    ' Delegate.Remove drops the last matching entry and returns Nothing once the
                    ' list is empty, which the Nothing check when raising relies on.
                    _Handler_ParentFormLoading = CType([Delegate].Remove(_Handler_ParentFormLoading, value), IInitOnFormLoad.ParentFormLoadingEventHandler)

                End If

            End RemoveHandler

            RaiseEvent()

                If _Handler_ParentFormLoading IsNot Nothing Then

                    ' ISynchronizeInvoke.Invoke runs the handlers on the synchronizing object's
                    ' thread and blocks until they return. Nothing is passed as the argument array
                    ' because the handler takes no parameters.
                    If _SyncObject IsNot Nothing AndAlso _SyncObject.InvokeRequired Then

                        'Marshal the call to the synchronizing object
                        _SyncObject.Invoke(_Handler_ParentFormLoading, Nothing)

                    Else

                        ' With no synchronizing object, or when already on its thread, the
                        ' handlers run on the raising thread.
                        _Handler_ParentFormLoading.Invoke()

                    End If

                End If

            End RaiseEvent

        End Event

#End Region

#Region "Interfaces"

        ''' <summary>
        ''' Adds the local event handlers to each of the managed calendars.
        ''' </summary>
        Private Sub AddHandlers()

            'Add the event handlers
            For Each oCalendar As CalendarControl In _Items

                ' Each calendar is subscribed once per build, because CreateCalendars detaches the
                ' previous set through RemoveCalendars before new calendars reach this loop.
                AddHandler oCalendar.DateChanged, AddressOf HandleCurrentDateChanged

            Next

        End Sub
        Private Sub AdjustCalendarDimensions()

            Dim iLeft As Int32 = 0
            Dim iTop As Int32 = 0
            Dim I As Int32 = 1

            'Make height and width adjustments
            'Configure the size and position of all of the calendar controls
            For Each oCalendar As CalendarControl In _Items

                With oCalendar

                    .Width = _CalendarWidth
                    .Height = _CalendarHeight
                    .Left = iLeft
                    .Top = iTop

                End With

                ' With Columns set to 0 this Mod raises DivideByZeroException on the first
                ' calendar. With no calendars the loop body never runs and nothing is thrown.
                If I Mod _Columns = 0 Then

                    iLeft = 0
                    iTop += _CalendarHeight

                    I = 1

                Else

                    ' Reads the CalendarWidth property, which returns _CalendarWidth, so the step
                    ' equals the width just assigned.
                    iLeft += CalendarWidth
                    I += 1

                End If

            Next

        End Sub

        ''' <summary>
        ''' Creates the individual calendar objects into the <see cref="ExtendedCalendarManager._Items"/>
        ''' collection.
        ''' </summary>
        ''' <remarks>This method updates the dimensions of the calendars based upon the current setting
        ''' of the <see cref="ExtendedCalendarManager.CalendarHeight"/>, <see cref="ExtendedCalendarManager.CalendarWidth"/>,
        ''' and <see cref="ExtendedCalendarManager.Columns"/> properties.  It calls the
        ''' <see cref="ExtendedCalendarManager.UpdateClientDates"/> method to set the
        ''' <see cref="CalendarControl.RenderDate"/> property values of each calendar and
        ''' finally, the <see cref="UpdateParentControl"/>.</remarks>
        Private Sub CreateCalendars()

            ' The order below matters. RemoveCalendars walks _Items to detach handlers and take
            ' each calendar off the parent, so it must run before Clear. Otherwise the old
            ' calendars would stay on the parent and keep raising into this manager. Dates,
            ' handlers and layout are applied before UpdateParentControl, so calendars appear on
            ' the parent already placed and dated.
            Dim oCalendar As CalendarControl

            'Remove all of the calendars before clearing the collection
            RemoveCalendars()

            'Release the old calendars
            For Each oCalendar In _Items

                oCalendar.Dispose()

            Next

            'Remove all of the existing calendars
            _Items.Clear()

            'Create all of the calendars
            For I As Int32 = 0 To _MonthsToDisplay - 1

                ' Not reached when MonthsToDisplay is 0 or less, which leaves the manager with no
                ' calendars.
                oCalendar = New CalendarControl()

                With oCalendar

                    .ShowArrowButtons = False
                    .ShowDatesInOtherMonths = False
                    .ShowTodayButton = False
                    .SyncCurrentAndRenderDate = False

                End With

                'Add the calendar to the collection
                _Items.Add(oCalendar)

            Next

            'Update the rendering dates
            UpdateClientDates()

            'Add our event handlers
            AddHandlers()

            'Adjust the dimensions
            AdjustCalendarDimensions()

            'Update the parent control to include the calendars
            UpdateParentControl()

        End Sub
        ''' <summary>
        ''' The new date is stored and pushed to every calendar, the sender included, before
        ''' DateChanged is raised, so a handler reading CurrentDate or any calendar sees the
        ''' synchronized value. The push goes through CurrentDateNoEvents; an assignment that raised
        ''' DateChanged here would run this handler again once per calendar.
        ''' </summary>
        Private Sub HandleCurrentDateChanged(ByVal sender As Object, ByVal e As DateChangedEventArgs)

            'Store the value for the current date
            _CurrentDate = e.CalendarDate

            'Set the current date for all of the managed calendars
            SendCurrentDateToControls()

            'Raise the event
            OnDateChanged(e)

        End Sub

        ''' <summary>
        ''' Implements the <see cref="IInitOnFormLoad.RaiseParentFormLoadingEvent"/> 
        ''' method by calling the <see cref="ExtendedCalendarManager.OnParentFormLoading" />
        ''' method.
        ''' </summary>
        Private Sub RaiseParentFormLoadingEvent() Implements IInitOnFormLoad.RaiseParentFormLoadingEvent

            OnParentFormLoading()

        End Sub


        ''' <summary>
        ''' Detaches and unparents the calendars but neither clears _Items nor disposes them;
        ''' CreateCalendars clears the collection afterwards.
        ''' </summary>
        Private Sub RemoveCalendars()

            'Remove the event handlers
            RemoveHandlers()

            ' Without a parent the calendars were never added, since UpdateParentControl also
            ' skips, so only the handlers need removing.
            If _ParentControl IsNot Nothing Then

                'Remove the controls from the parent control
                For Each oCalendar As CalendarControl In _Items

                    _ParentControl.Controls.Remove(oCalendar)

                Next

            End If

        End Sub

        ''' <summary>
        ''' Removes the local event handlers.
        ''' </summary>
        Private Sub RemoveHandlers()

            'Remove the event handlers
            For Each oCalendar As CalendarControl In _Items

                ' Failures are swallowed so that one calendar cannot stop the rest from being
                ' detached.
                Try

                    RemoveHandler oCalendar.DateChanged, AddressOf HandleCurrentDateChanged

                Catch ex As Exception

                End Try

            Next

        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Sets the current date for all of the managed <see cref="CalendarControl"/>
        ''' objets to the value stored in the <see cref="ExtendedCalendarManager.CurrentDate"/>
        ''' property.
        ''' </summary>
        Private Sub SendCurrentDateToControls()

            For Each oCalendar As CalendarControl In _Items

                oCalendar.CurrentDateNoEvents = _CurrentDate

            Next

        End Sub

        ''' <summary>
        ''' Updates the client date for each calendar control based upon the 
        ''' <see cref="ExtendedCalendarManager.BeginDate"/> property.
        ''' </summary>
        ''' <remarks>This method sets the <see cref="CalendarControl.RenderDate"/>
        ''' on each control in the collection.</remarks>
        Private Sub UpdateClientDates()

            ' Each month is added to the previous result, not to BeginDate, so a clamped day stays
            ' clamped. Starting on day 31, the next month gives day 30 or less and later months
            ' never return to 31. AddMonths throws ArgumentOutOfRangeException once the result
            ' would pass DateTime.MaxValue.
            Dim dDate As DateTime = _BeginDate

            For Each oCalendar As CalendarControl In _Items

                'Set the render date
                oCalendar.RenderDate = dDate

                'Increase the month
                dDate = dDate.AddMonths(1)

            Next

        End Sub

        ''' <summary>
        ''' Adds all of the <see cref="CalendarControl"/> objects to the
        ''' <see cref="ExtendedCalendarManager.ParentControl" />.
        ''' </summary>
        Private Sub UpdateParentControl()

            'Add the controls to the parent control
            If _ParentControl IsNot Nothing Then

                'Add the controls to the parent control
                For Each oCalendar As CalendarControl In _Items

                    ' A calendar that fails to be added is skipped silently but stays in _Items
                    ' with its handler attached.
                    Try

                        _ParentControl.Controls.Add(oCalendar)

                    Catch ex As Exception

                    End Try
                Next

            End If

        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' The _SyncObject determines the object to which threading related
        ''' calls to our <see cref="IInitOnFormLoad.ParentFormLoading" /> event
        ''' should be marshalled.
        ''' </summary>
        Private Property _SyncObject() As ISynchronizeInvoke

        ''' <summary>
        ''' Releases the unmanaged resources used by the <see cref="ExtendedCalendarManager"/>
        ''' and optionally releases the managed resources.
        ''' </summary>
        ''' <param name="disposing"><b>True</b> to release all of the managed and unmanaged resources
        ''' or <b>False</b> to release only the unmanaged resources.</param>
        ''' <remarks>This method is called by the public <b>Dispose</b> method and the
        ''' destructor.  When called by the destructor, <paramref name="disposing"/> is set to <b>False</b>.</remarks>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)

            ' Handlers are detached only on an explicit Dispose, since other managed objects must
            ' not be touched from the finalizer path.
            If disposing Then

                'Remove the handlers
                Try

                    RemoveHandlers()

                Catch ex As Exception

                End Try

            End If

            MyBase.Dispose(disposing)

        End Sub

        ''' <summary>
        ''' Called through IInitOnFormLoad when the parent form loads. The ParentControl and
        ''' MonthsToDisplay setters already rebuild on every assignment, so designer-set values may
        ''' build the calendars more than once. This call rebuilds them one final time with the
        ''' settled property values.
        ''' </summary>
        Protected Overloads Sub InitializeObject() Implements IInitOnFormLoad.InitializeObject

            'Create the calendars
            CreateCalendars()

        End Sub

        ''' <summary>
        ''' Raises the <see cref="ExtendedCalendarManager.ParentFormLoading" /> event.
        ''' </summary>
        Protected Overridable Sub OnParentFormLoading()

            RaiseEvent ParentFormLoading()

        End Sub

        ''' <summary>
        ''' Gets or sets the beginning date of the managed calendar range.
        ''' </summary>
        ''' <value>The default value is the current date of the system on which this
        ''' control is active.  If the value of this property is changed, the
        ''' <see cref="ExtendedCalendarManager.UpdateClientDates"/> method is called
        ''' to update the individual calendars.</value>
        <Category("StrataFrame: Behavior")> _
        <Description("The beginning date of the management.  The day is ignored and the month and year is used to update the dates all of the the client calendar controls.")> _
        Public Property BeginDate() As DateTime

            Get

                Return _BeginDate

            End Get

            Set(ByVal value As DateTime)

                ' The comparison covers the full date, so a change of day alone still reapplies
                ' the render dates. Only render dates change here; the calendars are not recreated
                ' and CurrentDate keeps its value.
                If value <> _BeginDate Then

                    _BeginDate = value

                    'Update the client dates
                    UpdateClientDates()

                End If

            End Set

        End Property

        ''' <summary>
        ''' Gets or sets the height of each calendar within the control.
        ''' </summary>
        ''' <value>The default value is 145.  The value set is applied to
        ''' the <see cref="CalendarControl.Height"/> property for each calendar
        ''' as well as the <see cref="ExtendedCalendarManager.CalendarWidth"/>
        ''' property to determine the dimensions of each calendar.</value>
        ''' <remarks>When the value of this property has changed, the
        ''' <see cref="ExtendedCalendarManager.AdjustCalendarDimensions"/> method
        ''' is called to update the dimensions of each calendar.</remarks>
        <Category("StrataFrame: Appearance")> _
        <Description("The height of each calendar within the control.")> _
        <DefaultValue(145)> _
        Public Property CalendarHeight() As Int32

            Get

                Return _CalendarHeight

            End Get

            Set(ByVal value As Int32)

                'Update the value
                _CalendarHeight = value

                'Adjust the calendar dimensions
                AdjustCalendarDimensions()

            End Set

        End Property

        ''' <summary>
        ''' Gets or sets the width of each calendar within the control.
        ''' </summary>
        ''' <value>The default value is 175.  The value set is applied to
        ''' the <see cref="CalendarControl.Width"/> property for each calendar
        ''' as well as the <see cref="ExtendedCalendarManager.CalendarHeight"/>
        ''' property to determine the dimensions of each calendar.</value>
        ''' <remarks>When the value of this property has changed, the
        ''' <see cref="ExtendedCalendarManager.AdjustCalendarDimensions"/> method
        ''' is called to update the dimensions of each calendar.</remarks>
        <Category("StrataFrame: Appearance")> _
        <Description("The width of each calendar within the control.")> _
        <DefaultValue(175)> _
        Public Property CalendarWidth() As Int32

            Get

                Return _CalendarWidth

            End Get

            Set(ByVal value As Int32)

                'Update the value
                _CalendarWidth = value

                'Adjust the calendar dimensions
                AdjustCalendarDimensions()

            End Set

        End Property

        ''' <summary>
        ''' Gets or sets the number of calendars that will be shown across.
        ''' </summary>
        ''' <value>The default value is 3.  This determines the number of
        ''' calendars that will be shown accross before the next row of calendars
        ''' is shown.</value>
        ''' <remarks>When this property value changes, the 
        ''' <see cref="ExtendedCalendarManager.AdjustCalendarDimensions"/> method
        ''' is called to reconfigure the dimensions and placement of the
        ''' calendars.</remarks>
        <Category("StrataFrame: Appearance")> _
        <Description("The number of calendars across that will be shown on a single row.")> _
        <DefaultValue(3)> _
        Public Property Columns() As Int32

            Get

                Return _Columns

            End Get

            Set(ByVal value As Int32)

                'Update the value
                _Columns = value

                'Adjust the dimensions
                AdjustCalendarDimensions()

            End Set

        End Property

        ''' <summary>
        ''' Gets or sets the current selected date.
        ''' </summary>
        ''' <value>The default is the current date for the system in which the
        ''' control is running.  If the value of this property is changed, the
        ''' <see cref="ExtendedCalendarManager.SendCurrentDateToControls"/> method is
        ''' called to send the value to all of the managed calendars.</value>
        <Category("StrataFrame: Behavior")> _
        <Description("The date currently selected within all of the managed calendars.")> _
        Public Property CurrentDate() As DateTime

            Get

                Return _CurrentDate

            End Get

            Set(ByVal value As DateTime)

                ' Does not raise DateChanged. Only a date change made inside a calendar reaches
                ' HandleCurrentDateChanged and the event.
                If value <> _CurrentDate Then

                    'Update the value
                    _CurrentDate = value

                    'Send the information to the controls
                    SendCurrentDateToControls()

                End If

            End Set

        End Property

        ''' <summary>
        ''' Gets or sets the initialization priority for components which implement
        ''' the <see cref="ISupportInitialize"/> interface (directly or indirectly).
        ''' </summary>
        ''' <value>The default value is 75.  The higher the number, the earlier that
        ''' the control is created during the parent form load event.</value>
        ''' <remarks>The <see cref="BaseForm.AutoInitObjectsOnFormLoad" /> property must be set to
        ''' <b>True</b> for this to take effect.  If the property is to be implemented outside the
        ''' form designer, the control must call the <see cref="BaseForm.AddObjectToInitOnLoad" />
        ''' method with the instance of this control so that it can be added to the priority list.
        ''' See the <see cref="BaseForm.AutoInitObjectsOnFormLoad" /> property for more information.</remarks>
        <Category("StrataFrame: Behavior")> _
        <Description("Determines the priority in which the control are initialized with the containing form loads.")> _
        <DefaultValue(75)> _
        Public Property InitializationPriority() As Int32 Implements IInitOnFormLoad.InitializationPriority

            Get

                Return _InitializationPriority

            End Get

            Set(ByVal value As Int32)

                _InitializationPriority = value

            End Set

        End Property

        ''' <summary>
        ''' Gets or sets the number of months to display within the control.
        ''' </summary>
        ''' <value>The default value is 12.  This effectively determines how many
        ''' calendar controls are created.</value>
        ''' <remarks>When the value of this property changes, the
        ''' <see cref="ExtendedCalendarManager.CreateCalendars"/> method is called
        ''' to create the new <see cref="CalendarControl"/> controls.</remarks>
        <Category("StrataFrame: Appearance")> _
        <Description("The number of months within the control to display.  This will determine how many calendars are created.")> _
        <DefaultValue(12)> _
        Public Property MonthsToDisplay() As Int32

            Get

                Return _MonthsToDisplay

            End Get

            Set(ByVal value As Int32)

                'Update the number of months
                _MonthsToDisplay = value

                'Create the calendars
                CreateCalendars()

            End Set

        End Property

        ''' <summary>
        ''' Returns the <see cref="IContainerControl" /> with which this control is associated.
        ''' </summary>
        ''' <value>A <see cref="IContainerControl" />.</value>
        ''' <remarks>This is automatically called when the parent control is set.  The only useful
        ''' reason to ever call this directly is if you do not add this object to the parent control
        ''' and instead intend to set the parent control on the fly.  If this is the case, be
        ''' sure to set this value before setting the parent control.</remarks>
        Public Property ParentContainer() As IContainerControl Implements IInitOnFormLoad.ParentContainer

            Get

                ' Resolved only at design time and only while nothing is cached. The designer root
                ' becomes the container unless it is this component itself or does not implement
                ' IContainerControl. At run time the getter returns only what the setter stored.
                ' Errors are swallowed and the cached value is returned.
                Try

                    'Return the associated container if we don't already have it
                    If _ParentContainer Is Nothing AndAlso Me.DesignMode Then

                        Dim oService As IDesignerHost
                        Dim tiInterfaces As Type() = Nothing

                        'Get a reference to the designer service
                        oService = CType(GetService(GetType(IDesignerHost)), IDesignerHost)

                        'Make sure that we have a reference
                        If oService IsNot Nothing Then

                            'Get the base class of the root control
                            tiInterfaces = oService.RootComponent.GetType.GetInterfaces

                            ' GetInterfaces lists every implemented interface, and IndexOf returns
                            ' -1 when IContainerControl is absent.
                            If Array.IndexOf(tiInterfaces, GetType(IContainerControl)) <= -1 _
                                    AndAlso oService.RootComponent IsNot Me Then

                                'Set the container to nothing
                                _ParentContainer = Nothing

                            ElseIf oService.RootComponent Is Me Then

                                'Set the container to nothing
                                _ParentContainer = Nothing

                            Else

                                'Start with the root component for the designer object
                                _ParentContainer = CType(oService.RootComponent, IContainerControl)

                            End If

                        End If

                    End If

                Catch ex As Exception

                    'Ignore errrors

                End Try

                Return _ParentContainer

            End Get

            Set(ByVal value As IContainerControl)

                'Add the parent to the list for it to notify us when the parent form
                'raises its load event.
                If Not DesignMode AndAlso value IsNot Nothing Then

                    'Add the object to the list
                    value.AddObjectToInitOnLoad(Me)

                End If

                'Update the value
                _ParentContainer = value

                'Try to set the parent form if it is a BaseForm-derived object
                Dim oBaseForm As BaseForm = TryCast(_ParentContainer, BaseForm)

                'See if we could cast the parent control
                If oBaseForm IsNot Nothing Then

                    _ParentForm = oBaseForm

                Else

                    'Try to set the parent control as a ContainerControl
                    Dim oContainerControl As ContainerControl = TryCast(_ParentContainer, ContainerControl)

                    'see if we could cast the parent control
                    If oContainerControl IsNot Nothing Then

                        ' For other container controls the containing form is used; _ParentForm
                        ' stays Nothing unless that form derives from BaseForm.
                        _ParentForm = TryCast(oContainerControl.ParentForm, BaseForm)

                    Else

                        ' Assigning Nothing, or a container that is neither kind, clears the
                        ' stored form.
                        _ParentForm = Nothing

                    End If

                End If

            End Set

        End Property

        ''' <summary>
        ''' Gets or sets the parent control on which the calendar controls will be placed.
        ''' </summary>
        ''' <value>A control-derived object.</value>
        ''' <remarks>Don't use the <see cref="IContainerControl.ParentContainer"/> here.</remarks>
        <Category("StrataFrame: Behavior")> _
        <Description("The parent control on which the calendar controls will be placed")> _
        Public Property ParentControl() As Control

            Get

                ' The setter takes the calendars off the old control before storing the new one;
                ' reversing that order would leave the old parent holding them. CreateCalendars
                ' then builds a fresh set on the new parent.
                Return _ParentControl

            End Get

            Set(ByVal value As Control)

                'Remove the previous calendars
                RemoveCalendars()

                'Update the parent control
                _ParentControl = value

                'Create the calendar controls
                CreateCalendars()

            End Set

        End Property

        ''' <summary>
        ''' Gets a reference to the <see cref="BaseForm" /> on which this
        ''' control is placed.  If not kept in a container control, this is automatically
        ''' set when assigning this control to a <see cref="BaseForm">form</see>.
        ''' </summary>
        ''' <value>A <see cref="BaseForm" /> object which represents the container
        ''' on which the control is placed.</value>
        <Browsable(False)> _
        Public ReadOnly Property ParentForm() As BaseForm

            Get

                ' Derived lazily and retried on every call while still Nothing. A container that
                ' is not a ContainerControl, or whose form is not a BaseForm, makes a CType throw;
                ' the exception is caught and Nothing is returned.
                Try

                    'Return the associated form if we don't already have it
                    If _ParentForm Is Nothing AndAlso _ParentContainer IsNot Nothing Then

                        ' Matches BaseForm itself or any subclass, the same test as TypeOf ... Is
                        ' BaseForm.
                        If _ParentContainer.GetType Is GetType(BaseForm) _
                                OrElse _ParentContainer.GetType.IsSubclassOf(GetType(BaseForm)) Then

                            _ParentForm = CType(_ParentContainer, BaseForm)

                        Else

                            _ParentForm = CType(CType(_ParentContainer, ContainerControl).ParentForm, BaseForm)

                        End If

                    End If

                Catch ex As Exception

                    'Set the container form to nothing
                    _ParentForm = Nothing

                End Try

                Return _ParentForm

            End Get

        End Property

        ''' <summary>
        ''' Gets or sets the <see cref="ISynchronizeInvoke" /> object to which the
        ''' <see cref="IInitOnFormLoad.ParentFormLoading" /> events will be marshalled.
        ''' </summary>
        ''' <value>An <see cref="ISynchronizeInvoke" /> object.</value>
        ''' <remarks>When set, any event handlers that execute as a result of the
        ''' <see cref="IInitOnFormLoad.ParentFormLoading" /> event will be marshalled
        ''' to the object to which the <see cref="ISynchronizeInvoke" /> points.  This
        ''' ensures that any event handlers that are added (in the form or elsewhere)
        ''' will be executed in the main form's thread.
        ''' <para>Normally, set the value of this to the form containing the control.
        ''' This can be accomplished when using this control within the <see cref="BaseForm" />
        ''' at design time by choosing the form from the drop down list.  In code, simply set
        ''' the object to a valid form object.</para></remarks>
        <Browsable(False)> _
        Public Property SynchronizingObject() As ISynchronizeInvoke

            Get


                ' At design time, with nothing cached, the designer root is taken if it implements
                ' ISynchronizeInvoke. Otherwise the CType throws, is caught, and the value stays
                ' Nothing. At run time only an assigned value is returned.
                Try

                    'Return the associated sync object if we don't already have it
                    If _SyncObject Is Nothing AndAlso Me.DesignMode Then

                        Dim oService As IDesignerHost

                        'Get a reference to the designer service
                        oService = CType(GetService(GetType(IDesignerHost)), IDesignerHost)

                        'Make sure that we have a reference
                        If oService IsNot Nothing Then

                            'Start with the root component for the designer object
                            Try

                                _SyncObject = CType(oService.RootComponent, ISynchronizeInvoke)

                            Catch ex As Exception


                            End Try


                        End If

                    End If

                Catch ex As Exception

                    'Ignore errrors

                End Try

                Return _SyncObject

            End Get

            Set(ByVal Value As ISynchronizeInvoke)

                ' When this is Nothing, ParentFormLoading handlers run on whichever thread raises
                ' the event.
                _SyncObject = Value

            End Set

        End Property

#End Region

    End Class

End Namespace
