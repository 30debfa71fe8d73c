Imports VelmeNex.StrataFrame.Application

''' <summary>
''' Each test attaches handlers to the shared application events and removes them in a Finally
''' block. Left attached, they would also run in every later test that calls RunApplication.
''' </summary>
Public Class ApplicationTests

    ''' <summary>A main form that records its arguments and closes as soon as it runs.</summary>
    Public Class ClosingForm
        Inherits Form
        ''' <summary>
        ''' This is Shared because RunApplication creates the form itself, so the test can only
        ''' reach the constructor's argument through the type. The first test sets it to Nothing
        ''' beforehand, so a value left by an earlier run cannot pass the check.
        ''' </summary>
        Public Shared LastArgument As String
        ''' <summary>
        ''' This receives the single string of the ArrayList given in AddMainForm. That shows the
        ''' framework passes the list's items to the form's constructor.
        ''' </summary>
        Public Sub New(ByVal argument As String)
            LastArgument = argument
        End Sub
        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            ' The timer is created on load rather than in the constructor, so the close can only
            ' happen after the window exists.
            MyBase.OnLoad(e)
            ' Closes once the message loop of RunApplication runs.
            Dim Closer As New Timer With {.Interval = 50, .Enabled = True}
            AddHandler Closer.Tick, Sub()
                                        ' The timer is disposed inside its own Tick handler, so it
                                        ' fires exactly once. The form closes about 50 ms after
                                        ' loading.
                                        Closer.Dispose()
                                        Close()
                                    End Sub
        End Sub
    End Class

    ''' <summary>
    ''' This records the order in which the event handlers run. xUnit creates a new instance of the
    ''' test class for each test, so every test starts with an empty list.
    ''' </summary>
    Private ReadOnly Calls As New List(Of String)

    Private Sub OnSetDataSources()
        Calls.Add("SetDataSources")
    End Sub

    Private Sub AddMainForm(ByVal e As InitializingApplicationEventArgs)
        Calls.Add("InitializingApplication")
        ' This registers ClosingForm by its type, with an argument list holding the one string
        ' "hello".
        e.Forms.Add(GetType(ClosingForm), New ArrayList From {"hello"})
    End Sub

    Private Sub AddNoForm(ByVal e As InitializingApplicationEventArgs)
        ' This records the call but adds no form, which leaves RunApplication with nothing to
        ' show.
        Calls.Add("InitializingApplication")
    End Sub

    <Fact>
    Public Sub RunApplicationRaisesSetDataSourcesFirstAndRunsTheMainFormWithItsArguments()
        ClosingForm.LastArgument = Nothing
        AddHandler StrataFrameApplication.SetDataSources, AddressOf OnSetDataSources
        AddHandler StrataFrameApplication.InitializingApplication, AddressOf AddMainForm
        Try
            ' This blocks until ClosingForm closes itself through its timer.
            StrataFrameApplication.RunApplication()
        Finally
            RemoveHandler StrataFrameApplication.SetDataSources, AddressOf OnSetDataSources
            RemoveHandler StrataFrameApplication.InitializingApplication, AddressOf AddMainForm
        End Try
        ' The expected order shows SetDataSources is raised before InitializingApplication.
        Assert.Equal(New String() {"SetDataSources", "InitializingApplication"}, Calls.ToArray())
        Assert.Equal("hello", ClosingForm.LastArgument)
        ' MainForm must be the instance that RunApplication created from the registered type.
        Assert.IsType(Of ClosingForm)(StrataFrameApplication.MainForm)
    End Sub

    <Fact>
    Public Sub RunApplicationThrowsWhenNoMainFormIsAdded()
        AddHandler StrataFrameApplication.SetDataSources, AddressOf OnSetDataSources
        AddHandler StrataFrameApplication.InitializingApplication, AddressOf AddNoForm
        Try
            Assert.Throws(Of ApplicationException)(Sub() StrataFrameApplication.RunApplication())
        Finally
            RemoveHandler StrataFrameApplication.SetDataSources, AddressOf OnSetDataSources
            RemoveHandler StrataFrameApplication.InitializingApplication, AddressOf AddNoForm
        End Try
        ' Both events were still raised, in order, before the missing form caused the exception.
        Assert.Equal(New String() {"SetDataSources", "InitializingApplication"}, Calls.ToArray())
    End Sub

    ''' <summary>
    ''' This receives the exception that the framework passes to UnhandledExceptionFound.
    ''' </summary>
    Private Found As Exception

    Private Sub ThrowingGateway(ByVal e As ShowGatewayEventArgs)
        Throw New InvalidOperationException("gateway failed")
    End Sub

    Private Sub HandleFound(ByVal e As UnhandledExceptionFoundEventArgs)
        Found = e.UnhandledException
        ' Because this handler marks the exception handled, the test expects RunApplication to
        ' return normally instead of throwing into the test.
        e.Handled = True
    End Sub

    <Fact>
    Public Sub AnExceptionInTheGatewayReachesUnhandledExceptionFound()
        AddHandler StrataFrameApplication.InitializingApplication, AddressOf AddMainForm
        AddHandler StrataFrameApplication.ShowGateway, AddressOf ThrowingGateway
        AddHandler StrataFrameApplication.UnhandledExceptionFound, AddressOf HandleFound
        Try
            ' No Assert.Throws here: the gateway handler's exception must reach HandleFound and
            ' must not escape this call.
            StrataFrameApplication.RunApplication()
        Finally
            RemoveHandler StrataFrameApplication.InitializingApplication, AddressOf AddMainForm
            RemoveHandler StrataFrameApplication.ShowGateway, AddressOf ThrowingGateway
            RemoveHandler StrataFrameApplication.UnhandledExceptionFound, AddressOf HandleFound
        End Try
        Assert.IsType(Of InvalidOperationException)(Found)
        Assert.Equal("gateway failed", Found.Message)
    End Sub

    <Fact>
    Public Sub TheErrorWindowShowsTheExceptionsDetails()
        Dim Inner As New ArgumentException("inner cause")
        Dim Outer As Exception
        Try
            ' The exception is thrown and caught rather than only constructed, so it carries a
            ' stack trace that includes this test's method name.
            Throw New InvalidOperationException("outer failure", Inner)
        Catch ex As Exception
            Outer = ex
        End Try
        ' The window is built and inspected without being shown. Using disposes it afterwards.
        Using Window As New ApplicationErrorWindow(Outer)
            ' Find searches all nested controls, and Single fails if the name matches zero or
            ' several controls.
            Dim Details As String = Window.Controls.Find("txtError", True).Single().Text
            Assert.Contains("System.InvalidOperationException", Details)
            Assert.Contains("outer failure", Details)
            Assert.Contains("inner cause", Details)
            ' This text comes only from the stack trace, so it shows the trace is included along
            ' with the type and both messages.
            Assert.Contains("TheErrorWindowShowsTheExceptionsDetails", Details)
            ' The header's title is the outer exception's message, not the inner one.
            Assert.Equal("outer failure", CType(Window.Controls.Find("GradientFormHeader1", True).Single(), VelmeNex.StrataFrame.UI.Windows.Forms.GradientFormHeader).Title)
        End Using
    End Sub

End Class
