Namespace UI.Windows.Forms
''' <summary>
''' This class is used to abstract away from the <seealso cref="BrowseDialog"/> 
''' and from the <seealso cref="BrowseDialog"/> the type of persistance being used.
''' </summary>
''' <remarks>
''' Pros    - provides an easy way to abstract which settings class is being used
''' Cons    - the interface MUST be implemented in the local settings class.
''' </remarks>
Public Interface IBrowseDialogUserSettings
    Property FormHeight() As Integer
    ''' <summary>
    ''' Typed as Integer rather than FormWindowState, so window states map by their numeric value.
    ''' </summary>
    Property FormState() As Integer
    Property FormWidth() As Integer
    Property FormX() As Integer
    Property FormY() As Integer
    Property LeftSplitterDistance() As Integer
    Property MainSplitterDistance() As Integer


    ''' <summary>
    ''' Cannot be reassigned through the interface. InitializeFields sets the initial fields from a
    ''' String array and takes no FormState argument.
    ''' </summary>
    ReadOnly Property SearchFields() As List(Of String)

    ''' <summary>
    ''' Initializes the fields in the settings class.
    ''' </summary>
    ''' <param name="formHeight">initial form height value</param>
    ''' <param name="formWidth">initial form width value</param>
    ''' <param name="formX">initial form X location</param>
    ''' <param name="formY">initial form Y location</param>
    ''' <param name="leftSplitter">initial left splitter position</param>
    ''' <param name="mainSplitter">initial main splitter position</param>
    ''' <param name="searchFields">initial field list</param>
    Sub InitializeFields(ByVal formHeight As Integer, ByVal formWidth As Integer, ByVal formX As Integer, ByVal formY As Integer, ByVal leftSplitter As Integer, ByVal mainSplitter As Integer, ByVal searchFields As String())
End Interface
End Namespace
