Imports System.ComponentModel
Imports VelmeNex.StrataFrame.Business
Imports SWF = System.Windows.Forms

Namespace UI.Windows.Forms

    ''' <summary>
    ''' The search window of a BrowseDialog: one row per search field (caption, operator, value),
    ''' the search tool strip, the results list laid out by BrowseResultsLayout, the information
    ''' panel for the selected row, and OK/Cancel. The search runs against the table of the
    ''' dialog's business object type; OK hands the results to BusinessObjectToPopulate and sets
    ''' SelectedPrimaryKey.
    ''' </summary>
    <ToolboxItem(False)> _
    Public Class BrowseDialogWindow
        Inherits BaseForm

#Region " Events "

        ''' <summary>
        ''' Raised for each result row before it is added to the list; the BrowseDialog passes it
        ''' on to its own RowPopulating handlers.
        ''' </summary>
        Public Event RowPopulating(ByVal e As RowPopulatingEventArgs)

        ''' <summary>
        ''' Raised before a BusinessObjectList search field fills its list; the handler gives the
        ''' values of the fill method's parameters.
        ''' </summary>
        Public Event ComboListPopulating(ByVal FieldName As String, ByVal e As ListPopulatingEventArgs)

#End Region

#Region " Private Types "

        ''' <summary>
        ''' The controls of one search field.
        ''' </summary>
        Private Class SearchFieldRow
            Public Item As SearchFieldItem
            Public OperatorList As SWF.ComboBox
            ''' <summary>
            ''' Value holds the main criterion; SecondValue is a control of the same kind that acts
            ''' as the upper bound, and ShowSecondValue shows it only while Between is the selected
            ''' operator.
            ''' </summary>
            Public Value As SWF.Control
            Public SecondValue As SWF.Control
        End Class

        ''' <summary>
        ''' An entry of a search field's list: its text and the value searched for.
        ''' </summary>
        Private Class ListEntry
            ''' <summary>
            ''' The ComboBox shows an entry through ToString, so the user sees Text. ReadValue
            ''' returns Value, and SetValue compares against Value with Object.Equals.
            ''' </summary>
            Public ReadOnly Text As String
            Public ReadOnly Value As Object

            Public Sub New(ByVal text As String, ByVal value As Object)
                Me.Text = text
                Me.Value = value
            End Sub

            Public Overrides Function ToString() As String
                Return Text
            End Function
        End Class

        ''' <summary>
        ''' An entry of an operator list.
        ''' </summary>
        Private Class OperatorEntry
            ''' <summary>
            ''' OperatorEntry wraps an operator so the operator ComboBox can show localized text,
            ''' while ResetSearchFields and SelectedOperator read the enum value back.
            ''' </summary>
            Public ReadOnly Value As SearchFieldOperator

            Public Sub New(ByVal value As SearchFieldOperator)
                Me.Value = value
            End Sub

            Public Overrides Function ToString() As String
                Select Case Value
                    Case SearchFieldOperator.Equals : Return Localization.RetrieveTextValue("UI_BrowseOperatorEquals", "Equals")
                    Case SearchFieldOperator.DoesNotEqual : Return Localization.RetrieveTextValue("UI_BrowseOperatorDoesNotEqual", "Does not equal")
                    Case SearchFieldOperator.BeginsWith : Return Localization.RetrieveTextValue("UI_BrowseOperatorBeginsWith", "Begins with")
                    Case SearchFieldOperator.Contains : Return Localization.RetrieveTextValue("UI_BrowseOperatorContains", "Contains")
                    Case SearchFieldOperator.EndsWith : Return Localization.RetrieveTextValue("UI_BrowseOperatorEndsWith", "Ends with")
                    Case SearchFieldOperator.GreaterThan : Return Localization.RetrieveTextValue("UI_BrowseOperatorGreaterThan", "Greater than")
                    Case SearchFieldOperator.GreaterThanOrEqualTo : Return Localization.RetrieveTextValue("UI_BrowseOperatorGreaterThanOrEqualTo", "Greater or equal")
                    Case SearchFieldOperator.LessThan : Return Localization.RetrieveTextValue("UI_BrowseOperatorLessThan", "Less than")
                    Case SearchFieldOperator.LessThanOrEqualTo : Return Localization.RetrieveTextValue("UI_BrowseOperatorLessThanOrEqualTo", "Less or equal")
                    Case SearchFieldOperator.Between : Return Localization.RetrieveTextValue("UI_BrowseOperatorBetween", "Between")
                    ' Default and any value not named above show the enum member's own name, for
                    ' example "Default".
                    Case Else : Return Value.ToString()
                End Select
            End Function
        End Class

#End Region

#Region " Fields "

        ''' <summary>
        ''' RowHeight sizes each search field row and is also used in OnLoad to estimate the height
        ''' of the search fields area. OperatorWidth is the width of the operator column while the
        ''' advanced options are checked.
        ''' </summary>
        Private Const RowHeight As Integer = 29
        Private Const OperatorWidth As Integer = 130
        ''' <summary>
        ''' Marks a user setting that has no saved value. It is Integer.MinValue so that real
        ''' coordinates, including negative ones, are never taken for it.
        ''' </summary>
        Private Const NotSet As Integer = Integer.MinValue

        Private ReadOnly _Browse As BrowseDialog
        Private ReadOnly _PopulateOnShow As Boolean
        Private ReadOnly _Layout As BrowseDialogLayoutSettings
        ''' <summary>
        ''' Holds one entry per search field, in the order of SearchFields, which is also the order
        ''' of the rows in _FieldsTable.
        ''' </summary>
        Private ReadOnly _Rows As New List(Of SearchFieldRow)
        ''' <summary>
        ''' Receives the search results, is shared with the information panel, and is disposed with
        ''' the window.
        ''' </summary>
        Private ReadOnly _SearchBusinessObject As BusinessLayer
        ''' <summary>
        ''' _Columns and _DisplayFields work together: a FormattedString column's FormatString uses
        ''' placeholders such as {0} and {1}, which index into _DisplayFields by position.
        ''' </summary>
        Private ReadOnly _Columns As New List(Of BrowseResultsColumn)
        Private ReadOnly _DisplayFields As New List(Of String)
        ''' <summary>
        ''' Stays Nothing when the dialog names no information panel, and every use checks for that.
        ''' </summary>
        Private _InformationPanel As IBrowseDialogInformationPanel
        Private _SelectedPrimaryKey As PrimaryKeyValue
        Private _UserSettings As IBrowseDialogUserSettings
        ''' <summary>
        ''' Set after the first save in OnFormClosing, so the settings are saved once even if
        ''' closing runs again.
        ''' </summary>
        Private _SettingsSaved As Boolean

        Private ReadOnly _Header As New GradientFormHeader
        Private ReadOnly _SearchToolStrip As New BrowseDialogSearchToolStrip
        Private ReadOnly _MainSplitter As New ThemedSplitContainer
        Private ReadOnly _LeftSplitter As New ThemedSplitContainer
        Private ReadOnly _FieldsGroup As New ThemedGroupBox
        Private ReadOnly _FieldsTable As New SWF.TableLayoutPanel
        Private ReadOnly _AdvancedOptions As New SWF.CheckBox
        Private ReadOnly _ResultsList As New SWF.ListView
        Private ReadOnly _StatusBar As New BrowseDialogResultsStatusBar
        Private ReadOnly _ButtonPanel As New SWF.FlowLayoutPanel
        Private ReadOnly _OKButton As New SWF.Button
        Private ReadOnly _CancelButton As New SWF.Button

#End Region

#Region " Constructor "

        ''' <summary>
        ''' Builds the window for the browse dialog. With populateOnShow the search runs as soon as
        ''' the window is shown.
        ''' </summary>
        Public Sub New(ByVal browseDialog As BrowseDialog, ByVal populateOnShow As Boolean)
            MyBase.New()
            If browseDialog Is Nothing Then Throw New ArgumentNullException("browseDialog")
            _Browse = browseDialog
            _PopulateOnShow = populateOnShow
            ' Runs before the Build steps; BuildSearchFields already raises ComboListPopulating
            ' while it fills BusinessObjectList fields.
            _Browse.AddHandlers(Me)
            _Layout = If(browseDialog.FormLayout, New BrowseDialogLayoutSettings)
            ' Created before the Build steps because BuildResultColumns may fall back to its
            ' table's columns and BuildInformationPanel hands it to the panel.
            _SearchBusinessObject = CreateSearchBusinessObject()

            ' The order matters. BuildWindow creates the table columns and sets the advanced
            ' options check box, which BuildSearchFields and ShowOperators read. ReadUserSettings
            ' comes after BuildWindow has set the layout size, so a saved size replaces that size.
            BuildWindow()
            BuildSearchFields()
            BuildResultColumns()
            BuildInformationPanel()
            ReadUserSettings()
            ' EnterSearchCriteraStatusText is a format string whose {0} receives the search key.
            _StatusBar.SetStatusText(String.Format(_Browse.EnterSearchCriteraStatusText, _Browse.SearchKey))
        End Sub

        ''' <summary>
        ''' A new instance of the type of BusinessObjectToPopulate (else of BusinessObjectType)
        ''' that holds the results.
        ''' </summary>
        Private Function CreateSearchBusinessObject() As BusinessLayer
            Dim BoType As Type
            ' The runtime type of BusinessObjectToPopulate is used, so a derived business object
            ' class is searched with its own table and fields. BusinessObjectType is consulted
            ' only when no object is set.
            If _Browse.BusinessObjectToPopulate IsNot Nothing Then
                BoType = _Browse.BusinessObjectToPopulate.GetType()
            Else
                BoType = Tools.Common.GetTypeFromReferencedAssemblies(_Browse.BusinessObjectType)
            End If
            If BoType Is Nothing Then
                Throw New InvalidOperationException("The browse dialog needs a BusinessObjectToPopulate or a BusinessObjectType that can be found.")
            End If
            ' Activator.CreateInstance needs a public parameterless constructor. CType throws an
            ' InvalidCastException if the type is not a BusinessLayer.
            Return CType(Activator.CreateInstance(BoType), BusinessLayer)
        End Function

        Private Sub BuildWindow()
            Me.SuspendLayout()
            Me.Text = _Browse.HeaderTitle
            Me.Name = "BrowseDialogWindow"
            Me.Size = _Layout.WindowSize
            Me.MinimumSize = New Size(420, 360)
            Me.StartPosition = FormStartPosition.CenterParent
            Me.ShowInTaskbar = False
            Me.MinimizeBox = False
            Me.TopMost = _Browse.ForceWindowTopMost

            _Header.Dock = DockStyle.Top
            _Header.Title = _Browse.HeaderTitle
            _Header.DetailText = _Browse.HeaderDetailText
            ' The header's image is replaced only when the dialog has one; otherwise the header
            ' keeps its own image.
            If _Browse.HeaderImage IsNot Nothing Then _Header.HeaderImage = _Browse.HeaderImage
            _Header.ParentContainer = Me

            _SearchToolStrip.BrowseForm = Me
            _SearchToolStrip.Dock = DockStyle.Top
            _SearchToolStrip.cmdSearch.Text = _Browse.SearchText
            _SearchToolStrip.cmdClear.Text = _Browse.ClearText
            _SearchToolStrip.cmdClear.Visible = _Browse.AllowClearButton
            _SearchToolStrip.Visible = Not _Browse.HideToolstrip

            _FieldsTable.Name = "tblSearchFields"
            _FieldsTable.Dock = DockStyle.Fill
            _FieldsTable.AutoScroll = True
            _FieldsTable.BackColor = Color.Transparent
            ' The four columns hold the caption, the operator, the value and the second value. The
            ' two value columns share the remaining width 55 to 45.
            _FieldsTable.ColumnCount = 4
            _FieldsTable.ColumnStyles.Add(New SWF.ColumnStyle(SizeType.Absolute, _Layout.CaptionWidth))
            _FieldsTable.ColumnStyles.Add(New SWF.ColumnStyle(SizeType.Absolute, OperatorWidth))
            _FieldsTable.ColumnStyles.Add(New SWF.ColumnStyle(SizeType.Percent, 55))
            _FieldsTable.ColumnStyles.Add(New SWF.ColumnStyle(SizeType.Percent, 45))

            _AdvancedOptions.Name = "chkAdvancedOptions"
            _AdvancedOptions.Text = _Browse.AdvancedOptionsText
            _AdvancedOptions.Dock = DockStyle.Bottom
            _AdvancedOptions.BackColor = Color.Transparent
            _AdvancedOptions.Visible = _Browse.AdvancedOptions
            ' The box can start checked only when AdvancedOptions is on. While it is hidden it
            ' stays unchecked, so the operator lists stay hidden and SelectedOperator uses each
            ' field's initial operator.
            _AdvancedOptions.Checked = _Browse.AdvancedOptions AndAlso _Browse.AdvancedOptionsInitiallyShown
            ' The handler is attached after Checked is set, so building the window does not run
            ' ShowOperators; BuildSearchFields calls it once the rows exist.
            AddHandler _AdvancedOptions.CheckedChanged, AddressOf AdvancedOptions_CheckedChanged

            _FieldsGroup.Name = "grpSearchFields"
            _FieldsGroup.Title = _Browse.SearchCriteriaText
            _FieldsGroup.TitleStyle = _Browse.SearchFieldsGroupBoxTitleStyle
            _FieldsGroup.Dock = DockStyle.Fill
            _FieldsGroup.Controls.Add(_FieldsTable)
            ' Docking works from the last added control to the first, so the bottom check box is
            ' placed before the table fills the rest of the group.
            _FieldsGroup.Controls.Add(_AdvancedOptions)

            _ResultsList.Name = "lstResults"
            _ResultsList.Dock = DockStyle.Fill
            _ResultsList.View = View.Details
            _ResultsList.FullRowSelect = True
            ' HideSelection False keeps the chosen row highlighted while the focus is in the
            ' search fields or the information panel. MultiSelect False fits the code, which reads
            ' only SelectedIndices(0).
            _ResultsList.HideSelection = False
            _ResultsList.MultiSelect = False
            _ResultsList.SmallImageList = _Browse.BrowseResultsImageList
            AddHandler _ResultsList.SelectedIndexChanged, AddressOf ResultsList_SelectedIndexChanged
            AddHandler _ResultsList.DoubleClick, AddressOf ResultsList_DoubleClick

            _LeftSplitter.Name = "splLeft"
            _LeftSplitter.Dock = DockStyle.Fill
            _LeftSplitter.Orientation = Orientation.Vertical
            ' Panel2 holds the information panel. It keeps its width when the window is resized
            ' and stays collapsed until BuildInformationPanel adds a panel.
            _LeftSplitter.FixedPanel = FixedPanel.Panel2
            _LeftSplitter.DrawFlat = _Browse.DrawFlat
            _LeftSplitter.Panel1.Controls.Add(_ResultsList)
            _LeftSplitter.Panel2Collapsed = True

            _MainSplitter.Name = "splMain"
            _MainSplitter.Dock = DockStyle.Fill
            _MainSplitter.Orientation = Orientation.Horizontal
            ' The search fields area keeps its height when the window is resized; only the results
            ' grow.
            _MainSplitter.FixedPanel = FixedPanel.Panel1
            _MainSplitter.DrawFlat = _Browse.DrawFlat
            _MainSplitter.Panel1.Controls.Add(_FieldsGroup)
            _MainSplitter.Panel2.Controls.Add(_LeftSplitter)

            _OKButton.Name = "cmdOK"
            _OKButton.Text = _Browse.OKText
            _OKButton.Size = New Size(88, 26)
            ' The lambdas drop the sender and event arguments. The buttons act through the same
            ' methods as the keys in ProcessCmdKey.
            AddHandler _OKButton.Click, Sub() AcceptSelection()
            _CancelButton.Name = "cmdCancel"
            _CancelButton.Text = _Browse.CancelText
            _CancelButton.Size = New Size(88, 26)
            AddHandler _CancelButton.Click, Sub() CancelBrowse()
            _ButtonPanel.Dock = DockStyle.Bottom
            ' With right-to-left flow the first control added sits at the right edge, so Cancel
            ' ends up rightmost and OK to its left.
            _ButtonPanel.FlowDirection = FlowDirection.RightToLeft
            _ButtonPanel.Height = 36
            _ButtonPanel.Padding = New Padding(4)
            _ButtonPanel.Controls.Add(_CancelButton)
            _ButtonPanel.Controls.Add(_OKButton)

            _StatusBar.Dock = DockStyle.Bottom

            ' Docked controls are laid out from the last added to the first: the header and the
            ' status bar outermost, the splitters filling what is left.
            Me.Controls.Add(_MainSplitter)
            Me.Controls.Add(_ButtonPanel)
            Me.Controls.Add(_StatusBar)
            Me.Controls.Add(_SearchToolStrip)
            Me.Controls.Add(_Header)
            ' Layout is not forced here; OnLoad calls PerformLayout before it measures the
            ' splitters.
            Me.ResumeLayout(False)
        End Sub

#End Region

#Region " Search Fields "

        ''' <summary>
        ''' One row per search field: its caption, its operators and its value control(s).
        ''' </summary>
        Private Sub BuildSearchFields()
            _FieldsTable.SuspendLayout()
            ' One row more than there are fields. The extra AutoSize row added after the loop
            ' takes up the leftover height, so the field rows keep RowHeight at the top.
            _FieldsTable.RowCount = _Browse.SearchFields.Count + 1
            For Each Item As SearchFieldItem In _Browse.SearchFields
                ' Row is declared inside the loop, so each SelectedIndexChanged lambda captures
                ' its own row and shows or hides only that row's second value.
                Dim Row As New SearchFieldRow With {.Item = Item}
                Dim Caption As New SWF.Label With {.Text = Item.GetCaption(), .AutoSize = False, .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleLeft, .BackColor = Color.Transparent, .Name = "lblSearch_" & Item.FieldName}
                Row.OperatorList = New SWF.ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Dock = DockStyle.Fill, .Name = "SearchOperator_" & Item.FieldName}
                For Each Op As SearchFieldOperator In Item.GetOperators()
                    Row.OperatorList.Items.Add(New OperatorEntry(Op))
                Next
                Row.Value = CreateValueControl(Row, "SearchValue_")
                ' Every field gets a second value control, even if it has no Between operator.
                ' ResetSearchFields hides it through ShowSecondValue.
                Row.SecondValue = CreateValueControl(Row, "SearchValue2_")
                AddHandler Row.OperatorList.SelectedIndexChanged, Sub() ShowSecondValue(Row)
                _FieldsTable.RowStyles.Add(New SWF.RowStyle(SizeType.Absolute, RowHeight))
                ' Before _Rows.Add, _Rows.Count equals the index of the table row being filled.
                _FieldsTable.Controls.Add(Caption, 0, _Rows.Count)
                _FieldsTable.Controls.Add(Row.OperatorList, 1, _Rows.Count)
                _FieldsTable.Controls.Add(Row.Value, 2, _Rows.Count)
                _FieldsTable.Controls.Add(Row.SecondValue, 3, _Rows.Count)
                _Rows.Add(Row)
            Next
            _FieldsTable.RowStyles.Add(New SWF.RowStyle(SizeType.AutoSize))
            _FieldsTable.ResumeLayout()
            ' Selects each initial operator and initial value first. ShowOperators then hides the
            ' operator column unless the advanced options are checked.
            ResetSearchFields(True)
            ShowOperators()
        End Sub

        Private Function CreateValueControl(ByVal row As SearchFieldRow, ByVal namePrefix As String) As SWF.Control
            Dim Item As SearchFieldItem = row.Item
            Dim Result As SWF.Control
            Select Case Item.FieldType
                ' A Numeric field uses a plain TextBox; ReadValue parses the number only when a
                ' search runs.
                Case SearchFieldDataType.Text, SearchFieldDataType.Numeric
                    Result = New SWF.TextBox
                Case SearchFieldDataType.DateTime
                    ' An unchecked picker means the field has no criterion (ReadValue returns
                    ' Nothing).
                    Result = New SWF.DateTimePicker With {.Format = DateTimePickerFormat.Short, .ShowCheckBox = True, .Checked = False}
                ' This branch covers Boolean, Enumeration and BusinessObjectList fields, which all
                ' become drop-down lists.
                Case Else
                    Dim List As New SWF.ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
                    ' Each call builds its own entries. For a BusinessObjectList field the value
                    ' and second value controls each run GetBusinessObjectEntries, so
                    ' ComboListPopulating is raised twice for that field.
                    List.Items.AddRange(GetListEntries(Item).ToArray())
                    Result = List
            End Select
            Result.Name = namePrefix & Item.FieldName
            Result.Dock = DockStyle.Fill
            Return Result
        End Function

        ''' <summary>
        ''' The entries of a list search field, the top-most entry first.
        ''' </summary>
        Private Function GetListEntries(ByVal item As SearchFieldItem) As List(Of Object)
            ' The top-most entry always comes first. SetValue falls back to index 0, and ReadValue
            ' returns its TopMostValue, so a TopMostValue of Nothing means no criterion.
            Dim Entries As New List(Of Object) From {New ListEntry(item.TopMostText, item.TopMostValue)}
            Select Case item.FieldType
                Case SearchFieldDataType.Boolean
                    Entries.Add(New ListEntry(Localization.RetrieveTextValue("UI_Yes", "Yes"), True))
                    Entries.Add(New ListEntry(Localization.RetrieveTextValue("UI_No", "No"), False))
                Case SearchFieldDataType.Enumeration
                    Dim EnumType As Type = Tools.Common.GetTypeFromReferencedAssemblies(item.EnumerationType)
                    If EnumType Is Nothing OrElse Not EnumType.IsEnum Then
                        Throw New InvalidOperationException("The enumeration type '" & item.EnumerationType & "' of the search field " & item.FieldName & " was not found.")
                    End If
                    For Each Value As Object In [Enum].GetValues(EnumType)
                        ' The display text is the member name, but the value is converted to the
                        ' enum's underlying type. For example, a member with value 2 over Int32 is
                        ' stored as Int32 2. An InitialValue must have that same type to match in
                        ' SetValue's Object.Equals.
                        Entries.Add(New ListEntry(Value.ToString(), Convert.ChangeType(Value, [Enum].GetUnderlyingType(EnumType))))
                    Next
                Case SearchFieldDataType.BusinessObjectList
                    Entries.AddRange(GetBusinessObjectEntries(item))
            End Select
            Return Entries
        End Function

        ''' <summary>
        ''' Fills the list's business object through its fill method ("Method;Type1,Type2"), after
        ''' ComboListPopulating has given the values of its parameters, and lists its rows.
        ''' </summary>
        Private Function GetBusinessObjectEntries(ByVal item As SearchFieldItem) As List(Of Object)
            Dim BoType As Type = Tools.Common.GetTypeFromReferencedAssemblies(item.ListBusinessObjectType)
            If BoType Is Nothing Then
                Throw New InvalidOperationException("The business object type '" & item.ListBusinessObjectType & "' of the search field " & item.FieldName & " was not found.")
            End If
            ' For "FillByCity;System.String,System.Int32", Parts(0) is the method name and
            ' TypeNames holds the two type names. Without ";" there are no parameter types, and
            ' the parameterless overload is looked up.
            Dim Parts As String() = item.ListMethodToExecute.Split(";"c)
            Dim TypeNames As String() = If(Parts.Length > 1, Parts(1).Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries), New String() {})
            Dim Args As New ListPopulatingEventArgs
            ' With no type names this declares Types(-1), an empty array.
            Dim Types(TypeNames.Length - 1) As Type
            For Index As Integer = 0 To TypeNames.Length - 1
                ' The Trim allows spaces after the commas in the type list.
                Types(Index) = Tools.Common.GetTypeFromReferencedAssemblies(TypeNames(Index).Trim())
                ' One parameter per type, in order. ComboListPopulating handlers supply the
                ' values, and ToValueArray passes them to Invoke in the same order.
                Args.Parameters.Add(New ListParameterItem(Types(Index)))
            Next
            RaiseEvent ComboListPopulating(item.FieldName, Args)

            Dim Entries As New List(Of Object)
            ' The list's business object lives only for this Using block; it is disposed once
            ' every entry has been read from it.
            Using Bo As BusinessLayer = CType(Activator.CreateInstance(BoType), BusinessLayer)
                Dim Method As Reflection.MethodInfo = BoType.GetMethod(Parts(0).Trim(), Types)
                If Method Is Nothing Then
                    Throw New InvalidOperationException("The method '" & item.ListMethodToExecute & "' of the search field " & item.FieldName & " was not found on " & BoType.FullName & ".")
                End If
                Method.Invoke(Bo, Args.ToValueArray())
                For Index As Integer = 0 To Bo.Count - 1
                    ' Moving to each row in turn makes Bo(field) read that row's values.
                    Bo.MoveAbsolute(Index)
                    Entries.Add(New ListEntry(Convert.ToString(Bo(item.ListDisplayField)), Bo(item.ListValueField)))
                Next
            End Using
            Return Entries
        End Function

        ''' <summary>
        ''' Puts every search field back to its initial operator and, with initialValues, to its
        ''' initial value (else empty).
        ''' </summary>
        Private Sub ResetSearchFields(ByVal initialValues As Boolean)
            For Each Row As SearchFieldRow In _Rows
                Dim Initial As SearchFieldOperator = Row.Item.GetInitialOperator()
                For Index As Integer = 0 To Row.OperatorList.Items.Count - 1
                    ' The loop selects the last operator equal to the initial one. If none
                    ' matches, the selection is left unchanged, and SelectedOperator still falls
                    ' back to the initial operator.
                    If CType(Row.OperatorList.Items(Index), OperatorEntry).Value = Initial Then Row.OperatorList.SelectedIndex = Index
                Next
                ' ClearControls passes False, so its fields become empty instead of taking their
                ' initial values again.
                SetValue(Row.Value, If(initialValues, Row.Item.InitialValue, Nothing))
                SetValue(Row.SecondValue, Nothing)
                ' Called explicitly because SelectedIndexChanged fires only when the index really
                ' changes, so the second value's visibility would otherwise stay as it was.
                ShowSecondValue(Row)
            Next
        End Sub

        Private Shared Sub SetValue(ByVal control As SWF.Control, ByVal value As Object)
            If TypeOf control Is SWF.TextBox Then
                control.Text = If(value Is Nothing, "", Convert.ToString(value))
            ElseIf TypeOf control Is SWF.DateTimePicker Then
                Dim Picker As SWF.DateTimePicker = DirectCast(control, SWF.DateTimePicker)
                ' Nothing unchecks the picker, which clears the criterion; any other value must
                ' convert with CDate.
                Picker.Checked = value IsNot Nothing
                If value IsNot Nothing Then Picker.Value = CDate(value)
            ElseIf TypeOf control Is SWF.ComboBox Then
                Dim List As SWF.ComboBox = DirectCast(control, SWF.ComboBox)
                ' The top-most entry is selected first; the loop then moves to the last later
                ' entry whose Value equals the given one. Nothing, or a value that matches no
                ' entry, leaves the top-most entry selected.
                List.SelectedIndex = If(List.Items.Count > 0, 0, -1)
                For Index As Integer = 1 To List.Items.Count - 1
                    If value IsNot Nothing AndAlso Object.Equals(CType(List.Items(Index), ListEntry).Value, value) Then List.SelectedIndex = Index
                Next
            End If
        End Sub

        Private Shared Function SelectedOperator(ByVal row As SearchFieldRow) As SearchFieldOperator
            Dim Entry As OperatorEntry = TryCast(row.OperatorList.SelectedItem, OperatorEntry)
            ' Without a selected entry the field's initial operator applies, the same one
            ' ResetSearchFields tries to select.
            Return If(Entry Is Nothing, row.Item.GetInitialOperator(), Entry.Value)
        End Function

        Private Sub ShowSecondValue(ByVal row As SearchFieldRow)
            row.SecondValue.Visible = SelectedOperator(row) = SearchFieldOperator.Between
        End Sub

        ''' <summary>
        ''' The operator lists show while the advanced options are checked.
        ''' </summary>
        Private Sub ShowOperators()
            Dim Show As Boolean = _AdvancedOptions.Checked
            ' A width of 0 collapses the operator column, so the value columns take over its
            ' space.
            _FieldsTable.ColumnStyles(1).Width = If(Show, OperatorWidth, 0)
            For Each Row As SearchFieldRow In _Rows
                Row.OperatorList.Visible = Show
            Next
        End Sub

        Private Sub AdvancedOptions_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
            ShowOperators()
        End Sub

        ''' <summary>
        ''' The value of a value control: Nothing when it holds none (an empty text box, an
        ''' unchecked date, the top-most list entry without a TopMostValue).
        ''' </summary>
        Private Shared Function ReadValue(ByVal row As SearchFieldRow, ByVal control As SWF.Control) As Object
            If TypeOf control Is SWF.TextBox Then
                ' Surrounding spaces are ignored, so a text box holding only spaces counts as
                ' empty.
                Dim Text As String = control.Text.Trim()
                If Text.Length = 0 Then Return Nothing
                If row.Item.FieldType = SearchFieldDataType.Numeric Then
                    Dim Number As Decimal
                    ' NumberStyles.Number with the current culture accepts a sign, thousands
                    ' separators and a decimal point. For example, "1,234.5" under an English
                    ' culture gives 1234.5.
                    If Not Decimal.TryParse(Text, Globalization.NumberStyles.Number, Globalization.CultureInfo.CurrentCulture, Number) Then
                        ' ExecuteSearch catches this FormatException and shows its message in the
                        ' status bar instead of searching.
                        Throw New FormatException(String.Format(Localization.RetrieveTextValue("UI_BrowseNotANumber", "'{0}' is not a number ({1})."), Text, row.Item.GetCaption()))
                    End If
                    Return Number
                End If
                Return Text
            ElseIf TypeOf control Is SWF.DateTimePicker Then
                Dim Picker As SWF.DateTimePicker = DirectCast(control, SWF.DateTimePicker)
                ' Only the date part is returned, so the time of day on the picker plays no part
                ' in the search.
                Return If(Picker.Checked, CObj(Picker.Value.Date), Nothing)
            Else
                ' Every other value control is a ComboBox, because CreateValueControl creates one
                ' for each remaining field type.
                Dim Entry As ListEntry = TryCast(DirectCast(control, SWF.ComboBox).SelectedItem, ListEntry)
                If Entry Is Nothing Then Return Nothing
                Return Entry.Value
            End If
        End Function

        ''' <summary>
        ''' Empties every search field and puts back its initial operator; the results stay until
        ''' the next search.
        ''' </summary>
        Public Sub ClearControls()
            ResetSearchFields(False)
            ' Focus goes to the first field's value so the user can type a new search at once.
            If _Rows.Count > 0 Then _Rows(0).Value.Focus()
        End Sub

#End Region

#Region " Search "

        ''' <summary>
        ''' Builds the criteria from the search fields, raises Searching (which may cancel) and
        ''' BeforeSearchExecuted, reads the matching rows of the table (at most
        ''' MaximumReturnedRecords) and lists them.
        ''' </summary>
        Public Sub ExecuteSearch()
            Dim Where As New WhereStatementCollection
            ' Keys are field names compared without regard to case. Each value is stored as text,
            ' and a later field with the same name replaces an earlier one.
            Dim Tokens As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each Row As SearchFieldRow In _Rows
                Dim Value As Object
                Dim Upper As Object = Nothing
                Dim Op As SearchFieldOperator = SelectedOperator(Row)
                Try
                    ' The second value is read only when Between is selected. A parse failure in
                    ' any field ends the whole search and keeps the previous results.
                    Value = ReadValue(Row, Row.Value)
                    If Op = SearchFieldOperator.Between Then Upper = ReadValue(Row, Row.SecondValue)
                Catch ex As FormatException
                    _StatusBar.SetStatusText(ex.Message)
                    Return
                End Try
                ' A field with an empty first value adds no criterion, even if its second value is
                ' filled.
                If Value Is Nothing Then Continue For
                ' A Between with no upper value becomes a lower bound only. For example, Between
                ' 10 and an empty second field searches field >= 10.
                If Op = SearchFieldOperator.Between AndAlso Upper Is Nothing Then Op = SearchFieldOperator.GreaterThanOrEqualTo
                If Op = SearchFieldOperator.Between Then
                    Where.Add(Row.Item.FieldName, Op, Value, Upper)
                Else
                    Where.Add(Row.Item.FieldName, Op, Value)
                End If
                ' Only the first value goes into the tokens, even for Between.
                Tokens(Row.Item.FieldName) = Convert.ToString(Value)
            Next

            Dim Searching As New BrowseDialogSearchingEventArgs(_Browse, Where, _SearchBusinessObject, Tokens)
            _Browse.OnSearching(Searching)
            ' A Searching handler that sets Cancel stops the search before any query is built; the
            ' listed results stay.
            If Searching.Cancel Then Return

            Dim Query As New QueryInformation
            ' The override schema and table name replace the business object's values only when
            ' they are non-empty.
            Query.TableSchema = If(_Browse.OverrideSearchTableSchema.Length > 0, _Browse.OverrideSearchTableSchema, _SearchBusinessObject.TableSchema)
            Query.TableName = If(_Browse.OverrideSearchTableName.Length > 0, _Browse.OverrideSearchTableName, _SearchBusinessObject.TableName)
            ' With IgnoreTableMappingAndIncludeAllFieldsInResults set, Fields is left empty;
            ' otherwise it receives the business object's AllFieldsList.
            If Not _Browse.IgnoreTableMappingAndIncludeAllFieldsInResults Then Query.Fields.AddRange(_SearchBusinessObject.AllFieldsList)
            ' The where statements and the And/Or choice come from the Searching arguments, not
            ' from the local Where.
            Query.WhereStatements = Searching.RawWhereStatementsCollection
            Query.UseOrNotAnd = Searching.UseOrNotAnd
            Query.ForceCaseInsensitive = _Browse.ForceCaseInsensitive
            Query.OrderBy = _Browse.OrderBy
            Query.MaximumRecords = _Browse.MaximumReturnedRecords
            ' Raised after every query setting is in place and before CreateCommand, so handlers
            ' see the query exactly as it will be built.
            _Browse.OnBeforeSearchExecuted(New BrowseDialogBeforeSearchExecutedEventArgs(_Browse, _SearchBusinessObject, Query))

            Dim Watch As Stopwatch = Stopwatch.StartNew()
            Me.Cursor = Cursors.WaitCursor
            Try
                ' Only SQL, argument and invalid-operation errors are caught and shown in the
                ' status bar; any other exception propagates. The Finally block puts the cursor
                ' back in both cases.
                _SearchBusinessObject.FillDataTable(Query.CreateCommand(), Query.MaximumRecords)
            Catch ex As Exception When TypeOf ex Is Microsoft.Data.SqlClient.SqlException OrElse TypeOf ex Is ArgumentException OrElse TypeOf ex Is InvalidOperationException
                _StatusBar.SetStatusText(Localization.RetrieveTextValue("UI_BrowseSearchFailed", "The search failed: ") & ex.Message)
                Return
            Finally
                Me.Cursor = Cursors.Default
            End Try
            Watch.Stop()

            PopulateResults()
            ' ResultsStatusText receives the row count as {0} and the elapsed seconds as {1} with
            ' two decimals; for example, 0.4321 seconds shows as "0.43".
            _StatusBar.SetStatusText(String.Format(_Browse.ResultsStatusText, _SearchBusinessObject.Count, Watch.Elapsed.TotalSeconds.ToString("0.00")))
            If _Browse.SetFocusToResultsAfterSearch AndAlso _ResultsList.Items.Count > 0 Then _ResultsList.Focus()
        End Sub

#End Region

#Region " Results "

        ''' <summary>
        ''' The columns of the results list: BrowseColumns; else one per display field; else one
        ''' per search field; else one per field of the business object.
        ''' </summary>
        Private Sub BuildResultColumns()
            Dim Layout As BrowseResultsPopulationSettings = If(_Browse.BrowseResultsLayout, New BrowseResultsPopulationSettings)
            ' DisplayFieldNames is copied even when BrowseColumns are given, because
            ' FormattedString columns index into _DisplayFields.
            _DisplayFields.AddRange(Layout.DisplayFieldNames)
            If Layout.BrowseColumns.Count > 0 Then
                _Columns.AddRange(Layout.BrowseColumns)
            Else
                If _DisplayFields.Count = 0 Then _DisplayFields.AddRange(_Browse.SearchFields.Select(Function(f) f.FieldName))
                ' The last fallback reads the columns of the business object's table as it stands
                ' at construction, before any search has run.
                If _DisplayFields.Count = 0 Then _DisplayFields.AddRange(_SearchBusinessObject.CurrentDataTable.Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName))
                For Index As Integer = 0 To _DisplayFields.Count - 1
                    Dim FieldName As String = _DisplayFields(Index)
                    Dim Search As SearchFieldItem = _Browse.SearchFields.FirstOrDefault(Function(f) String.Equals(f.FieldName, FieldName, StringComparison.OrdinalIgnoreCase))
                    ' Each fallback column has width 140 and FormatString "{n}" for its own
                    ' display field. For fields {"cust_name", "cust_city"} the FormatStrings are
                    ' "{0}" and "{1}". The header is the caption of a search field with the same
                    ' name, ignoring case, or else the field name.
                    _Columns.Add(New BrowseResultsColumn(If(Search IsNot Nothing, Search.GetCaption(), FieldName), "{" & Index & "}", 140))
                Next
            End If
            For Each Column As BrowseResultsColumn In _Columns
                _ResultsList.Columns.Add(Column.HeaderText, Column.Width, Column.Alignment)
            Next
        End Sub

        ''' <summary>
        ''' Lists the rows of the results, raising RowPopulating for each; the first row is
        ''' selected.
        ''' </summary>
        Private Sub PopulateResults()
            Dim Bo As BusinessLayer = _SearchBusinessObject
            ' BeginUpdate stops repainting while the rows are added, and the Finally block ensures
            ' EndUpdate runs even if a RowPopulating handler throws.
            _ResultsList.BeginUpdate()
            Try
                _ResultsList.Items.Clear()
                ' The groups are cleared along with the items because CreateResultItem creates
                ' them again from the new rows.
                _ResultsList.Groups.Clear()
                For Index As Integer = 0 To Bo.Count - 1
                    ' The business object must be on the row being listed, since CreateResultItem
                    ' and RowPopulating handlers read the current row.
                    Bo.MoveAbsolute(Index)
                    _ResultsList.Items.Add(CreateResultItem(Bo, Index))
                Next
            Finally
                _ResultsList.EndUpdate()
            End Try
            If _ResultsList.Items.Count > 0 Then
                ' Selecting the first item raises SelectedIndexChanged, which moves the business
                ' object back from the last row to row 0 and informs the information panel.
                _ResultsList.Items(0).Selected = True
                _ResultsList.Items(0).Focused = True
            ElseIf _InformationPanel IsNot Nothing Then
                ' With no rows there is no selection event, so the panel is told directly.
                _InformationPanel.RaiseRowChangedEvent(New BrowseDialogRowChangedEventArgs(Bo))
            End If
        End Sub

        Private Function CreateResultItem(ByVal bo As BusinessLayer, ByVal index As Integer) As SWF.ListViewItem
            Dim Item As New SWF.ListViewItem
            Dim Values As New ListViewPopulationColumnValueCollection
            For Column As Integer = 0 To _Columns.Count - 1
                ' One placeholder per event column, keyed by column index. A RowPopulating handler
                ' sets each placeholder's DisplayValue.
                If _Columns(Column).PopulationType = BrowseColumnPopulationType.PopulatedThroughEvent Then Values.Add(New ListViewPopulationColumnValue(Column))
            Next
            Dim Row As New RowPopulatingEventArgs(GetPrimaryKey(bo), Values, bo)
            Row.RowForeColor = Item.ForeColor
            ' With the ledger card view, rows alternate by index: even rows (0, 2, ...) use
            ' LedgerCardColor1 and odd rows use LedgerCardColor2.
            Row.RowBackColor = If(_Browse.ViewResultsAsLedgerCard, If(index Mod 2 = 0, _Browse.LedgerCardColor1, _Browse.LedgerCardColor2), Item.BackColor)
            Row.Font = Item.Font
            RaiseEvent RowPopulating(Row)

            ' The values of the display fields, in order, so "{1}" in a FormatString is the second
            ' display field.
            Dim DisplayValues As Object() = _DisplayFields.Select(Function(f) bo(f)).ToArray()
            For Column As Integer = 0 To _Columns.Count - 1
                Dim Text As String
                If _Columns(Column).PopulationType = BrowseColumnPopulationType.PopulatedThroughEvent Then
                    Text = Values.ItemByColumnIndex(Column).DisplayValue
                Else
                    ' For example, FormatString "{0}, {1}" with display values {"Smith", "Anne"}
                    ' gives "Smith, Anne".
                    Text = String.Format(_Columns(Column).FormatString, DisplayValues)
                End If
                ' Column 0 fills the item's own text, and each later column adds a subitem in
                ' column order.
                If Column = 0 Then Item.Text = Text Else Item.SubItems.Add(Text)
            Next
            ' The row arguments are read only after RowPopulating, so the tag, colors, font, image
            ' and group a handler sets are what the item receives.
            Item.Tag = Row.RowTag
            Item.ForeColor = Row.RowForeColor
            Item.BackColor = Row.RowBackColor
            If Row.Font IsNot Nothing Then Item.Font = Row.Font
            If Row.ImageKeyOrIndex = ListViewImageKeyOrIndex.Key Then
                Item.ImageKey = Row.ImageKey
            ElseIf Row.ImageKeyOrIndex = ListViewImageKeyOrIndex.Index Then
                Item.ImageIndex = Row.ImageIndex
            End If
            If Row.UseGroup AndAlso Row.GroupHeaderText.Length > 0 Then
                ' Groups are matched by header text. The first row with a new header creates the
                ' group, and later rows with that header join it.
                Dim Group As SWF.ListViewGroup = _ResultsList.Groups.Cast(Of SWF.ListViewGroup)().FirstOrDefault(Function(g) g.Header = Row.GroupHeaderText)
                If Group Is Nothing Then
                    Group = New SWF.ListViewGroup(Row.GroupHeaderText, Row.GroupHeaderAlignment)
                    _ResultsList.Groups.Add(Group)
                End If
                Item.Group = Group
            End If
            Return Item
        End Function

        Private Shared Function GetPrimaryKey(ByVal bo As BusinessLayer) As PrimaryKeyValue
            ' A business object without primary key fields yields Nothing, both for RowPopulating
            ' and for SelectedPrimaryKey.
            If bo.PrimaryKeyFields.Length = 0 Then Return Nothing
            ' A key made of several fields holds their values in the order of PrimaryKeyFields.
            Return New PrimaryKeyValue(bo.PrimaryKeyFields.Select(Function(f) bo(f)).ToArray())
        End Function

        ''' <summary>
        ''' Moves the results business object to the selected row and tells the information panel.
        ''' </summary>
        Private Sub ResultsList_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' The event also fires when the selection is cleared. That case is ignored, so the
            ' business object stays on the row it was on.
            If _ResultsList.SelectedIndices.Count = 0 Then Return
            _SearchBusinessObject.MoveAbsolute(_ResultsList.SelectedIndices(0))
            If _InformationPanel IsNot Nothing Then
                _InformationPanel.RaiseRowChangedEvent(New BrowseDialogRowChangedEventArgs(_SearchBusinessObject))
            End If
        End Sub

        Private Sub ResultsList_DoubleClick(ByVal sender As Object, ByVal e As EventArgs)
            AcceptSelection()
        End Sub

#End Region

#Region " Information Panel "

        ''' <summary>
        ''' Creates the panel named by the dialog's InformationPanel and shows it beside the
        ''' results.
        ''' </summary>
        Private Sub BuildInformationPanel()
            ' With no panel name the left splitter's second panel stays collapsed, and every later
            ' use finds _InformationPanel Nothing.
            If _Browse.InformationPanel.Trim().Length = 0 Then Return
            Dim PanelType As Type = Tools.Common.GetTypeFromReferencedAssemblies(_Browse.InformationPanel)
            ' The type must be both a Control and an IBrowseDialogInformationPanel, because it is
            ' docked into the splitter and also driven through the interface.
            If PanelType Is Nothing OrElse Not GetType(IBrowseDialogInformationPanel).IsAssignableFrom(PanelType) OrElse Not GetType(SWF.Control).IsAssignableFrom(PanelType) Then
                Throw New InvalidOperationException("The information panel '" & _Browse.InformationPanel & "' is not a control that implements IBrowseDialogInformationPanel.")
            End If
            Dim Panel As SWF.Control = CType(Activator.CreateInstance(PanelType), SWF.Control)
            _InformationPanel = CType(Panel, IBrowseDialogInformationPanel)
            _InformationPanel.BrowseDialogReference = _Browse
            _InformationPanel.BrowseDialogWindowReference = Me
            ' The panel works on the same business object as the results list, so its current row
            ' is the row selected in the list.
            _InformationPanel.BusinessObject = _SearchBusinessObject
            Panel.Dock = DockStyle.Fill
            _LeftSplitter.Panel2.Controls.Add(Panel)
            _LeftSplitter.Panel2Collapsed = False
            If TypeOf Panel Is UserControl Then DirectCast(Panel, UserControl).ParentContainer = Me
        End Sub

#End Region

#Region " Accept / Cancel "

        ''' <summary>
        ''' The primary key of the row chosen with OK; Nothing before then.
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property SelectedPrimaryKey() As PrimaryKeyValue
            Get
                Return _SelectedPrimaryKey
            End Get
        End Property

        ''' <summary>
        ''' Hands the results (only the selected row with ReturnSelectedRecordOnly) to
        ''' BusinessObjectToPopulate, keeps the selected row's key and closes with OK. Without a
        ''' selected row nothing happens.
        ''' </summary>
        Private Sub AcceptSelection()
            ' Without a selected row the window stays open and nothing is handed over.
            If _ResultsList.SelectedIndices.Count = 0 Then Return
            _SearchBusinessObject.MoveAbsolute(_ResultsList.SelectedIndices(0))
            ' The key is read only after the move, so it belongs to the selected row.
            _SelectedPrimaryKey = GetPrimaryKey(_SearchBusinessObject)
            ' BusinessObjectToPopulate is a BusinessLayerBase; only a BusinessLayer is filled.
            ' Otherwise only SelectedPrimaryKey records the choice.
            Dim Target As BusinessLayer = TryCast(_Browse.BusinessObjectToPopulate, BusinessLayer)
            If Target IsNot Nothing Then
                If _Browse.ReturnSelectedRecordOnly Then
                    ' Clone copies the table's structure without rows; ImportRow then adds the
                    ' current row, so the target ends up with exactly that one row.
                    Dim Selected As DataTable = _SearchBusinessObject.CurrentDataTable.Clone()
                    Selected.ImportRow(_SearchBusinessObject.CurrentRow)
                    Target.CopyDataFrom(Selected, BusinessCloneDataType.ClearAndFillFromCompleteTable)
                Else
                    ' Without ReturnSelectedRecordOnly the target is cleared and filled from the
                    ' default view, which holds all the results.
                    Target.CopyDataFrom(_SearchBusinessObject, BusinessCloneDataType.ClearAndFillFromDefaultView)
                End If
            End If
            ' Setting DialogResult closes a modal form, which runs OnFormClosing and saves the
            ' user settings.
            Me.DialogResult = DialogResult.OK
        End Sub

        Private Sub CancelBrowse()
            Me.DialogResult = DialogResult.Cancel
        End Sub

        ''' <summary>
        ''' The dialog's keys: AcceptKey takes the selected row, CancelKey closes, SearchKey
        ''' searches (or takes the selected row when the results list has the focus); an open
        ''' drop-down list keeps its keys.
        ''' </summary>
        Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
            Dim List As SWF.ComboBox = TryCast(ActiveControl, SWF.ComboBox)
            ' While a drop-down list is open its keys go to the list, even when they equal
            ' AcceptKey, CancelKey or SearchKey.
            If List IsNot Nothing AndAlso List.DroppedDown Then
                ' The keys of an open list close it.
                Return MyBase.ProcessCmdKey(msg, keyData)
            ElseIf keyData = _Browse.AcceptKey Then
                AcceptSelection()
                Return True
            ElseIf keyData = _Browse.CancelKey Then
                CancelBrowse()
                Return True
            ElseIf keyData = _Browse.SearchKey Then
                ' For example, with Enter as SearchKey, Enter in the results list with a row
                ' selected accepts that row; anywhere else it searches.
                If _ResultsList.Focused AndAlso _ResultsList.SelectedIndices.Count > 0 Then AcceptSelection() Else ExecuteSearch()
                Return True
            End If
            Return MyBase.ProcessCmdKey(msg, keyData)
        End Function

#End Region

#Region " Layout and User Settings "

        ''' <summary>
        ''' The user's saved size, position and splitters (through BrowseDialog.RetrieveUserSettings)
        ''' replace the layout defaults; the splitters are placed at Load.
        ''' </summary>
        Private Sub ReadUserSettings()
            ' Passes the window's current size and NotSet for the position and both splitters.
            _UserSettings = _Browse.RetrieveUserSettings(Width, Height, NotSet, NotSet, NotSet, NotSet)
            If _UserSettings Is Nothing Then Return
            ' A saved size is used only when both its width and height are positive.
            If _UserSettings.FormWidth > 0 AndAlso _UserSettings.FormHeight > 0 Then Size = New Size(_UserSettings.FormWidth, _UserSettings.FormHeight)
            If _UserSettings.FormX <> NotSet AndAlso _UserSettings.FormY <> NotSet Then
                Dim Saved As New Rectangle(_UserSettings.FormX, _UserSettings.FormY, Width, Height)
                ' A saved position is used only if the window would overlap some screen's working
                ' area, so a position from a screen no longer attached keeps CenterParent.
                If SWF.Screen.AllScreens.Any(Function(s) s.WorkingArea.IntersectsWith(Saved)) Then
                    StartPosition = FormStartPosition.Manual
                    Location = Saved.Location
                End If
            End If
        End Sub

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            ' Forces the layout so the splitters have their real sizes before the distances are
            ' worked out.
            PerformLayout()
            ' An estimate of the fields area: for example, TitleHeight 20 with 3 rows and the
            ' advanced options hidden gives 20 + 87 + 0 + 20 = 127.
            Dim Fields As Integer = _FieldsGroup.TitleHeight + _Rows.Count * RowHeight + If(_AdvancedOptions.Visible, _AdvancedOptions.Height, 0) + 20
            ' A positive SearchFieldsHeight is used as given. Otherwise the estimate applies,
            ' capped at half the main splitter's height.
            Dim MainDistance As Integer = If(_Layout.SearchFieldsHeight > 0, _Layout.SearchFieldsHeight, Math.Min(Fields, _MainSplitter.Height \ 2))
            ' Places the splitter so the information panel gets InformationPanelWidth.
            Dim LeftDistance As Integer = _LeftSplitter.Width - _Layout.InformationPanelWidth
            If _UserSettings IsNot Nothing Then
                ' Saved splitter positions replace both the layout values and the estimate.
                If _UserSettings.MainSplitterDistance <> NotSet Then MainDistance = _UserSettings.MainSplitterDistance
                If _UserSettings.LeftSplitterDistance <> NotSet Then LeftDistance = _UserSettings.LeftSplitterDistance
            End If
            SetSplitterDistance(_MainSplitter, MainDistance)
            If Not _LeftSplitter.Panel2Collapsed Then SetSplitterDistance(_LeftSplitter, LeftDistance)
        End Sub

        Private Shared Sub SetSplitterDistance(ByVal splitter As SWF.SplitContainer, ByVal distance As Integer)
            ' A horizontal splitter divides top from bottom, so its distance is measured against
            ' the height.
            Dim Size As Integer = If(splitter.Orientation = Orientation.Horizontal, splitter.Height, splitter.Width)
            ' The largest distance that still leaves Panel2 its minimum size.
            Dim Highest As Integer = Size - splitter.Panel2MinSize - splitter.SplitterWidth
            ' When the splitter is too small for both minimum sizes the distance is left
            ' unchanged.
            If Highest < splitter.Panel1MinSize Then Return
            ' Clamped to the valid range: for a height of 400 with Panel2MinSize 25 and
            ' SplitterWidth 4, Highest is 371, so 500 becomes 371 and 10 becomes Panel1MinSize.
            splitter.SplitterDistance = Math.Max(splitter.Panel1MinSize, Math.Min(distance, Highest))
        End Sub

        Protected Overrides Sub OnShown(ByVal e As EventArgs)
            MyBase.OnShown(e)
            ' The search runs after the window is shown, so the window is on screen while the
            ' query runs; focus is set here because controls take focus only once visible.
            If _PopulateOnShow Then
                ExecuteSearch()
            ElseIf _Rows.Count > 0 Then
                _Rows(0).Value.Focus()
            End If
        End Sub

        ''' <summary>
        ''' Keeps the window's size, position and splitters for the user (BrowseDialog.SaveUserSettings).
        ''' </summary>
        Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
            MyBase.OnFormClosing(e)
            ' A cancelled close saves nothing, and _SettingsSaved keeps a repeated close from
            ' saving again.
            If e.Cancel OrElse _SettingsSaved OrElse _UserSettings Is Nothing Then Return
            ' A maximized or minimized window stores its RestoreBounds, so the next window opens
            ' at its normal size and position.
            Dim Bounds As Rectangle = If(WindowState = FormWindowState.Normal, Me.Bounds, RestoreBounds)
            _UserSettings.FormWidth = Bounds.Width
            _UserSettings.FormHeight = Bounds.Height
            _UserSettings.FormX = Bounds.X
            _UserSettings.FormY = Bounds.Y
            _UserSettings.MainSplitterDistance = _MainSplitter.SplitterDistance
            ' The left splitter position is saved only when an information panel is shown.
            If Not _LeftSplitter.Panel2Collapsed Then _UserSettings.LeftSplitterDistance = _LeftSplitter.SplitterDistance
            _Browse.SaveUserSettings(_UserSettings)
            _SettingsSaved = True
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' The results business object is created by this window, so the window disposes it;
            ' nothing is disposed on the finalizer path.
            If disposing Then _SearchBusinessObject.Dispose()
            MyBase.Dispose(disposing)
        End Sub

#End Region

    End Class

End Namespace
