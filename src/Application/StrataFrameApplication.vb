Imports System.Windows.Forms
Imports VelmeNex.StrataFrame.Base
Imports VelmeNex.StrataFrame.UI

Namespace Application
    ''' <summary>Provides facilities to handle errors that occur within this application</summary>
    Public Class StrataFrameApplication
#Region " Events "

        Public Delegate Sub InitializingApplicationEventHandler(ByVal e As InitializingApplicationEventArgs)
        ''' <summary>
        '''     Fires during <see cref="RunApplication" /> and is mandatory to implement 
        ''' </summary>
        ''' <remarks>
        ''' This event is used to supply the list of main forms that can be shown on start-up
        ''' (depending on <see cref="ShowGatewayEventArgs.FormIndexToShow">FormIndexToShow</see>).
        ''' At least one main form must be added.
        ''' </remarks>
        Public Shared Event InitializingApplication As InitializingApplicationEventHandler

        Public Delegate Sub ShowGatewayEventHandler(ByVal e As ShowGatewayEventArgs)
        ''' <summary>
        '''     Fires during <see cref="RunApplication" />
        ''' </summary>
        ''' <remarks>
        '''     This event is used to facilitate showing a Logon Form or register other background tasks
        ''' </remarks>
        Public Shared Event ShowGateway As ShowGatewayEventHandler

        Public Delegate Sub ShowLoginAndInitializeFormEventHandler(ByVal e As ShowLoginAndInitFormEventArgs)
        ''' <summary>
        '''     Fires during <see cref="RunApplication" /> when <see cref="ShowGatewayEventArgs.FormIndexToShow">FormIndexToShow</see> is greater than <c>-1</c>
        ''' </summary>
        ''' <remarks>
        '''     This event is used to give details about which form to Log into and gain further details pertinent to 
        '''     the log on process.
        ''' </remarks>
        Public Shared Event ShowLoginAndInitializeForm As ShowLoginAndInitializeFormEventHandler

        Public Delegate Sub SetDataSourcesEventHandler()
        ''' <summary>
        '''     Fires during <see cref="RunApplication" />
        ''' </summary>
        ''' <remarks>
        '''     This event is used to set the DataSourceManager and AccessManager Data Sources.
        ''' </remarks>
        Public Shared Event SetDataSources As SetDataSourcesEventHandler

#Region " Error Handling "
        Public Delegate Sub UnhandledExceptionFoundEventHandler(ByVal e As UnhandledExceptionFoundEventArgs)
        ''' <summary>
        '''     Fires whenever an unhandled exception occurs within the application.
        ''' </summary>
        ''' <remarks>
        '''     If <see cref="UnhandledExceptionFoundEventArgs.Handled">Handled</see> 
        '''     isn't set to <c>True</c>, the application will automatically display the Application Error Window as part of
        '''     normal error processing.
        ''' </remarks>
        Public Shared Event UnhandledExceptionFound As UnhandledExceptionFoundEventHandler
#End Region
#End Region
#Region " ShowEvent Helpers "
        ''' <summary>
        ''' Facilitates raising of the <see cref="ShowGateway">ShowGateway</see> event.
        ''' </summary>
        ''' <param name="e">Pass-through parameter from within the event, do not replace.</param>
        Private Shared Sub Raise_ShowGateway(ByVal e As ShowGatewayEventArgs)
            RaiseEvent ShowGateway(e)
        End Sub

        ''' <summary>
        ''' Facilitates raising of the <see cref="ShowLoginAndInitializeForm">ShowLoginAndInitializeForm</see> event.
        ''' </summary>
        ''' <param name="e">Pass-through parameter from within the event, do not replace.</param>
        Private Shared Sub Raise_ShowLoginAndInitializeForm(ByVal e As ShowLoginAndInitFormEventArgs)
            RaiseEvent ShowLoginAndInitializeForm(e)
        End Sub
        ''' <summary>
        ''' Facilitates raising of the <see cref="InitializingApplication">InitializingApplication</see> event.
        ''' </summary>
        ''' <param name="e">Pass-through parameter from within the event, do not replace.</param>
        Private Shared Sub Raise_InitializingApplication(ByVal e As InitializingApplicationEventArgs)
            RaiseEvent InitializingApplication(e)
        End Sub
        ''' <summary>
        ''' Facilitates raising of the <see cref="SetDataSources">SetDataSources</see> event.
        ''' </summary>
        Private Shared Sub Raise_SetDataSources()
            RaiseEvent SetDataSources()
        End Sub
        ''' <summary>
        ''' Facilitates raising of the <see cref="UnhandledExceptionFound">UnhandledExceptionFound</see> event.
        ''' </summary>
        ''' <param name="e">Pass-through parameter from within the event, do not replace.</param>
        Private Shared Sub Raise_UnhandledExceptionFound(ByVal e As UnhandledExceptionFoundEventArgs)
            RaiseEvent UnhandledExceptionFound(e)
        End Sub
#End Region
#Region " Attributes "
        ''' <summary>
        ''' This is checked at start-up and again on every later assembly load. It must be set
        ''' before RunApplication to skip the initial scan.
        ''' </summary>
        Private Shared _IgnoreLoadLocalization As Boolean = False
        ''' <summary>
        ''' Assigned only when main form creation succeeds. After a form closes and the gateway
        ''' loops, it still holds the closed form until a new one is created.
        ''' </summary>
        Private Shared _MainForm As Form
#End Region
#Region " Properties "
        ''' <summary>
        ''' If this project contains an embedded localization resource, setting IgnoreLoadLocalization to true will prevent it from loading.
        ''' </summary>
        ''' <value>A <see cref="System.Boolean">System.Boolean</see></value>
        ''' <returns>A <see cref="System.Boolean">System.Boolean</see></returns>
        Public Shared Property IgnoreLoadLocalization() As Boolean
            Get
                Return _IgnoreLoadLocalization
            End Get
            Set(ByVal value As Boolean)
                _IgnoreLoadLocalization = value
            End Set
        End Property
        Public Shared ReadOnly Property MainForm() As Form
            Get
                Return _MainForm
            End Get
        End Property
#End Region
#Region "Subs"
        Private Shared Sub LoadLocalizationFromAssembly(ByVal LoadedAssembly As System.Reflection.Assembly)
            If Not _IgnoreLoadLocalization AndAlso Not LoadedAssembly.IsDynamic Then
                For Each ManifestResourceName In LoadedAssembly.GetManifestResourceNames
                    ' Names must contain "Messages_" (case-sensitive) and end in ".xml" (any
                    ' case). For example, "App.Messages_fr.XML" matches and "App.messages_fr.xml"
                    ' does not.
                    If ManifestResourceName.Contains("Messages_") AndAlso ManifestResourceName.EndsWith(".xml", StringComparison.OrdinalIgnoreCase) Then
                        Localization.RegisterEmbeddedXmlFile(LoadedAssembly, ManifestResourceName)
                    End If
                Next
            End If
        End Sub

        Private Shared Sub CurrentDomain_AssemblyLoad(sender As Object, args As System.AssemblyLoadEventArgs)
            LoadLocalizationFromAssembly(args.LoadedAssembly)
        End Sub
        ''' <summary>
        '''     Provides facilities to handle opening the Logon form and the main form
        ''' </summary>
        ''' <remarks>
        '''     <para>
        '''         This Sub raises the <see cref="SetDataSources">SetDataSources</see> and 
        '''         <see cref="InitializingApplication">InitializingApplication</see> events, then the 
        '''         <see cref="ShowGateway">ShowGateway</see> and 
        '''         <see cref="ShowLoginAndInitializeForm">ShowLoginAndInitializeForm</see> events before showing the selected main form.
        '''     </para>
        '''     <para>
        '''         Whenever an unhandled exception occurs in the calling application or within any form in the app domain, the 
        '''         <see cref="UnhandledExceptionFound">UnhandledExceptionFound</see> event is raised.  If the event is not handled, this class
        '''         shows the <see cref="ApplicationErrorWindow">ApplicationErrorWindow</see> as a modal dialog.
        '''     </para>
        '''     <para>
        '''         <see cref="RunApplication"></see> will not terminate until the Main Form instantiated is closed.
        '''     </para>
        ''' </remarks>
        <System.Security.SecurityCritical()> _
        Public Shared Sub RunApplication()
            Dim AppInitEventArgs As New InitializingApplicationEventArgs, _
                GateArgs As New ShowGatewayEventArgs, _
                KeepGoing As Boolean, _
                FormToShow As Form, _
                FormNumber As Integer, _
                FormInfo As MainFormType

            ' These handlers are added on every call and never removed. Calling RunApplication
            ' twice makes each exception reach ShowThreadExceptionForm twice.
            AddHandler System.Windows.Forms.Application.ThreadException, AddressOf HandleThreadException
            AddHandler System.AppDomain.CurrentDomain.UnhandledException, AddressOf HandleUnhandledException
            ' Subscribing before the GetAssemblies snapshot means an assembly loaded in between is
            ' not missed, though it may be registered twice.
            AddHandler System.AppDomain.CurrentDomain.AssemblyLoad, AddressOf CurrentDomain_AssemblyLoad

            If Not _IgnoreLoadLocalization Then
                For Each AssemblyItem In System.AppDomain.CurrentDomain.GetAssemblies
                    LoadLocalizationFromAssembly(AssemblyItem)
                Next
            End If

            ' SetDataSources always fires before InitializingApplication. Both fire once per
            ' RunApplication, not once per gateway pass.
            Raise_SetDataSources()
            Raise_InitializingApplication(AppInitEventArgs)

            ' This throw is outside the Try below, so it reaches the caller instead of the error
            ' window.
            If AppInitEventArgs.Forms.Count < 1 Then
                Throw New System.ApplicationException("At least 1 Main Form must be specified through the InitializingApplication event")
            End If
            Try
                Do
                    ' The same GateArgs instance is reused on each pass. Values set on an earlier
                    ' pass persist unless a handler changes them.
                    Raise_ShowGateway(GateArgs)
                    ' Read before the form runs, so changes made to GateArgs while the form is
                    ' open do not affect whether the loop repeats.
                    KeepGoing = GateArgs.ShowGatewayAfterMainFormClose
                    FormNumber = GateArgs.FormIndexToShow
                    ' ExitApplication overrides both the form index and
                    ' ShowGatewayAfterMainFormClose.
                    If GateArgs.ExitApplication Then
                        FormNumber = -1
                        KeepGoing = False
                    End If
                    ' With an index of -1, no form is shown. If KeepGoing is True, the gateway is
                    ' raised again immediately.
                    If FormNumber > -1 Then
                        Try
                            ' An out-of-range index is wrapped in an ApplicationException. The
                            ' outer Catch then shows the error window and the loop ends.
                            FormInfo = AppInitEventArgs.Forms(FormNumber)
                        Catch ex As System.Exception
                            Throw New System.ApplicationException("The given MainFormIndex could not be found in the collection of main forms.", ex)
                        End Try
                        Dim LoginArgs As New ShowLoginAndInitFormEventArgs(FormInfo, FormNumber)
                        Raise_ShowLoginAndInitializeForm(LoginArgs)
                        With LoginArgs
                            If .ShowMainForm Then
                                Try
                                    ' The constructor is chosen by the FormInitArgs values in
                                    ' order. For example, a list holding one Integer needs a form
                                    ' constructor that takes an Integer.
                                    FormToShow = CType(Activator.CreateInstance(.FormType, .FormInitArgs.ToArray), Global.System.Windows.Forms.Form)
                                    _MainForm = FormToShow
                                Catch ex As System.Exception
                                    Throw New System.ApplicationException("An error occurred while creating the main form", ex)
                                End Try
                                FormToShow.Show()
                                FormToShow.Activate()

                                ' Blocks until this form closes. Only then does the loop test
                                ' KeepGoing.
                                System.Windows.Forms.Application.Run(FormToShow)
                            End If
                        End With
                    End If
                    'loop back when asked to
                Loop While KeepGoing
            Catch ex As System.Exception
                ' Any exception in the gateway loop ends it. Start-up then proceeds to exit after
                ' the error is reported.
                ShowThreadExceptionForm(ex)
            End Try
            Try
                System.Windows.Forms.Application.Exit()
            Catch ex As System.Exception
                Try
                    ' Used only when Application.Exit throws. The current ExitCode is passed
                    ' through unchanged.
                    System.Environment.Exit(System.Environment.ExitCode)
                Catch
                End Try
            End Try
        End Sub
        ''' <summary>
        ''' Handlers run first, then the dialog only if not Handled, then the KillApplication check.
        ''' This runs on whichever thread raised the exception.
        ''' </summary>
        Private Shared Sub ShowThreadExceptionForm(ByVal Ex As System.Exception)
            Dim OperArgs As New UnhandledExceptionFoundEventArgs(Ex)
            Raise_UnhandledExceptionFound(OperArgs)
            If Not OperArgs.Handled Then
                Using win As New ApplicationErrorWindow(Ex)
                    win.ShowDialog()
                End Using
            End If
            If OperArgs.KillApplication Then
                System.Windows.Forms.Application.Exit()
            End If

        End Sub
        Private Shared Sub HandleThreadException(ByVal sender As Object, ByVal e As System.Threading.ThreadExceptionEventArgs)
            ShowThreadExceptionForm(e.Exception)
        End Sub

        Private Shared Sub HandleUnhandledException(ByVal sender As Object, ByVal e As UnhandledExceptionEventArgs)
            ' For AppDomain.UnhandledException the runtime terminates the process after this
            ' returns, whatever the handlers set.
            ShowThreadExceptionForm(DirectCast(e.ExceptionObject, System.Exception))
        End Sub

        ''' <summary>
        '''     Creates, shows and highlights the Application Error Window.
        ''' </summary>
        ''' <param name="ex">
        '''     A <see cref="System.Exception">System.Exception</see> to be displayed by the Application Error Window.
        ''' </param>
        Public Shared Sub ShowRedExceptionDialog(ByVal ex As System.Exception)
            ' UnhandledExceptionFound is not raised here, so this dialog is shown even when
            ' handlers would have marked the error Handled.
            Dim win As New ApplicationErrorWindow(ex)

            win.ShowDialog()
            win.Close()
            win.Dispose()
        End Sub
#End Region
    End Class
End Namespace
