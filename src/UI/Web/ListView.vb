' Renders a business object's rows as an HTML table. On each page Load, and whenever Requery is
' called outside design mode, the table is emptied and, if population settings are present, a
' business object is created by reflection from the settings' type name, filled by invoking a
' named method, optionally sorted, and then walked row by row. A header row comes first, followed
' by one row per record built from the settings' format columns. The RowPopulating and
' ListPopulating events let the page supply literal cell values, row styling and missing method
' arguments. AfterRequery is raised at the end of each population that does not throw, even when
' no settings are set.
Imports System.Web.UI.WebControls
Imports VelmeNex.StrataFrame.Business
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Drawing
Imports VelmeNex.StrataFrame.UI
Imports System.Text
Imports VelmeNex.StrataFrame.Tools
Imports System.Windows.Forms
Imports System.Text.RegularExpressions
Imports System.Web.UI
Imports System.Activator

Namespace UI.Web


    <ToolboxData("<{0}:ListView ID=ListView1 runat=server></{0}:ListView>"), _
     ToolboxBitmap(GetType(WebControls.Table)), _
    ParseChildren(True)> _
    Public Class ListView
        Inherits Table

#Region " Member Variable(s) "

        ''' <summary>
        ''' Holds the business object type, the fill method spec, the display field names and the
        ''' format columns; when Nothing, population only clears the table.
        ''' </summary>
        Private _PopulationDataSourceSettings As WebListViewPopulationSettings = Nothing
        Private _FilledFirstTime As Boolean = False
        Private _HeaderCssClass As String = ""
        ''' <summary>
        ''' Read, together with _SortColumnIndex and _SortDirection, only by SetSortOnBusinessObject
        ''' after the fill method runs; the index selects a format column, not a display field.
        ''' </summary>
        Private _Sorted As Boolean = False
        Private _SortColumnIndex As Integer = 0
        Private _SortDirection As SortOrder = SortOrder.Ascending

#End Region

#Region " Event Declarations "

        ''' <summary>
        ''' Raised once per data row, after the business object is positioned on that row and before
        ''' its cells are built, so a handler can read the current record and set literal values,
        ''' CSS class, colors or an image.
        ''' </summary>
        Public Event RowPopulating(ByVal e As RowPopulatingEventArgs)
        ''' <summary>
        ''' Raised only when the fill method declares parameters and the caller passed fewer values
        ''' than it declares; the handler fills in the parameter items, whose values are then passed
        ''' to the method.
        ''' </summary>
        Public Event ListPopulating(ByVal e As ListPopulatingEventArgs)
        Public Event AfterRequery()

        Public Delegate Sub AfterRequery_Delegate()

#End Region

#Region " Event Handlers "

        Private Sub InvokeAfterRequery()
            RaiseEvent AfterRequery()
        End Sub

#End Region

#Region " Member Methods "

        Private Sub RaiseAfterRequeryEvent()
            InvokeAfterRequery()
        End Sub


#End Region

#Region " Public Properties "

        ''' <summary>
        ''' Designer persistence hook: the settings are written to markup only when present, and
        ''' ResetPopulationDataSourceSettings clears them.
        ''' </summary>
        Private Function ShouldSerializePopulationDataSourceSettings() As Boolean
            Return Not (Me._PopulationDataSourceSettings Is Nothing)
        End Function

        Private Sub ResetPopulationDataSourceSettings()
            Me._PopulationDataSourceSettings = Nothing
        End Sub

        ''' <summary>
        ''' SortDirection carries no DefaultValue attribute, so this pair marks Ascending as the
        ''' default that is not persisted and that Reset restores.
        ''' </summary>
        Private Function ShouldSerializeSortDirection() As Boolean
            Return Not (Me._SortDirection = SortOrder.Ascending)
        End Function

        Private Sub ResetSortDirection()
            Me._SortDirection = SortOrder.Ascending
        End Sub

        <Category("StrataFrame: Item Population"), _
        Description("Data source settings used when the population type is BusinessObject.  Determines how the list will be populated using a business object."), _
        PersistenceMode(System.Web.UI.PersistenceMode.InnerProperty)> _
        Public Property PopulationDataSourceSettings() As WebListViewPopulationSettings
            Get
                Return Me._PopulationDataSourceSettings
            End Get
            Set(ByVal Value As WebListViewPopulationSettings)
                Me._PopulationDataSourceSettings = Value
            End Set
        End Property

        <Category("StrataFrame: Item Population"), _
        Description("The CssClass assigned to the header row of the control"), _
        System.ComponentModel.DefaultValue("")> _
        Public Property HeaderCssClass() As String
            Get
                Return Me._HeaderCssClass
            End Get
            Set(ByVal Value As String)
                Me._HeaderCssClass = Value
            End Set
        End Property

        <Category("StrataFrame: Item Population"), _
           Description("The direction the sort will be performed.")> _
        Public Property SortDirection() As SortOrder
            Get
                Return Me._SortDirection
            End Get
            Set(ByVal Value As SortOrder)
                Me._SortDirection = Value
            End Set
        End Property

        <Category("StrataFrame: Item Population"), _
           Description("Sorts the items based on the display member."), _
           System.ComponentModel.DefaultValue(False)> _
        Public Property Sorted() As Boolean
            Get
                Return Me._Sorted
            End Get
            Set(ByVal value As Boolean)
                Me._Sorted = value
            End Set
        End Property

        <Category("StrataFrame: Item Population"), _
           Description("The column that is used to sort the data"), _
           System.ComponentModel.DefaultValue(0)> _
        Public Property SortColumnIndex() As Integer
            Get
                Return Me._SortColumnIndex
            End Get
            Set(ByVal value As Integer)
                Me._SortColumnIndex = value
            End Set
        End Property


#End Region

#Region " Public Methods "

        Public Sub Requery()
            Me.Requery(New Object() {})
        End Sub

        ''' <summary>
        ''' Skipped at design time so the designer never tries to create or fill a business object;
        ''' Parameters reach the fill method when they cover all its declared parameters.
        ''' </summary>
        Public Sub Requery(ByVal ParamArray Parameters() As Object)
            If Not MyBase.DesignMode Then
                PopulateListView(Parameters)
            End If
        End Sub

#End Region

#Region " Private Methods "

        Private Sub PopulateListView(ByVal ParamArray Parameters() As Object)
            Dim _Collection As BusinessLayer
            Dim _Rows As New List(Of TableRow)

            ' Clearing first means a Requery after Load replaces the rows instead of appending,
            ' and that absent settings leave an empty table.
            Me.Rows.Clear()

            If Not (Me._PopulationDataSourceSettings Is Nothing) Then
                _Collection = GetFilledBusinessObject(Parameters)

                ' The header row is added even when the business object holds no records, so
                ' column headers show whenever settings exist.
                _Rows.Add(CreateHeaderRow)

                For X As Integer = 0 To _Collection.Count - 1
                    ' Moving the current row is what makes CreateTableRow and the RowPopulating
                    ' handler read the field values of record X.
                    _Collection.MoveAbsolute(X)
                    _Rows.Add(CreateTableRow(_Collection))
                Next

                ' Rows are gathered in a list and added in one call once every row is built.
                Me.Rows.AddRange(_Rows.ToArray())
            End If

            'Raise event telling that the list population is completed
            RaiseAfterRequeryEvent()
            
        End Sub

        Private Function GetFilledBusinessObject(ByVal ParamArray Parameters() As Object) As BusinessLayer
            Dim _Method As System.Reflection.MethodInfo
            Dim _MethodParamNames() As String
            Dim _MethodToExecute As String
            Dim _BL As BusinessLayer
            Dim _ParamTypes() As Type = {}
            Dim _ReturnType As Type
            Dim _PEventArgs As ListPopulatingEventArgs = Nothing
            Dim _X As Integer

            'Need to get the method, create an instance of the Businesslayer and invoke the method
            Try
                ' Any failure in this block, including the missing parameter type thrown below, is
                ' rewrapped by the Catch with the business object type name and the original
                ' exception as inner exception.
                With Me._PopulationDataSourceSettings
                    'resolve the type
                    _ReturnType = Type.GetType(.BusinessObjectType, False, True)

                    'resolve the type on the page
                    If _ReturnType Is Nothing Then
                        _ReturnType = CType(Me.Page, ITypeResolver).ResolveType(.BusinessObjectType)

                        'resolve fully qualified type from referenced
                        'assemblies as a last resort.
                        If _ReturnType Is Nothing Then
                            _ReturnType = Common.GetTypeFromReferencedAssemblies(.BusinessObjectType, CType(Me.Page, ITypeResolver).GetCompilationSection, Me.Page)
                        End If
                    End If

                    _BL = CType(CreateInstance(_ReturnType), BusinessLayer)
                    _MethodToExecute = .MethodToExecute
                    ' MethodToExecute holds the method name, a semicolon, then comma-separated
                    ' parameter type names; "FillByRegion;System.Int32,System.String" gives the
                    ' name FillByRegion and two type names, while "FillAll;" gives no parameters
                    ' because empty entries are removed.
                    _MethodParamNames = _MethodToExecute.Split(";"c)(1).Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
                    _MethodToExecute = _MethodToExecute.Split(";"c)(0)

                    'Get the method
                    If _MethodParamNames.Length > 0 Then

                        ReDim _ParamTypes(_MethodParamNames.Length - 1)
                        ' One ListParameterItem per declared parameter type is queued in order, so
                        ' the ListPopulating handler can supply values by position.
                        _PEventArgs = New ListPopulatingEventArgs()

                        For _X = 0 To _MethodParamNames.Length - 1
                            ' Parameter types go through the same page-resolver and
                            ' referenced-assembly fallbacks, but this first lookup uses the
                            ' default case-sensitive Type.GetType.
                            _ParamTypes(_X) = Type.GetType(_MethodParamNames(_X))

                            If _ParamTypes(_X) Is Nothing Then
                                'resolve the type on the page
                                _ParamTypes(_X) = CType(Me.Page, ITypeResolver).ResolveType(_MethodParamNames(_X))
                                If _ParamTypes(_X) Is Nothing Then
                                    _ParamTypes(_X) = Common.GetTypeFromReferencedAssemblies(_MethodParamNames(_X), CType(Me.Page, ITypeResolver).GetCompilationSection, Me.Page)
                                End If
                            End If

                            _PEventArgs.Parameters.Add(New ListParameterItem(_ParamTypes(_X)))

                            If _ParamTypes(_X) Is Nothing Then
                                Throw New UIException("Dynamically populating the ListView failed.  Type '" & _MethodParamNames(_X) & "' could not be found.")
                            End If

                        Next
                    End If

                    ' The resolved types select the overload whose signature matches the listed
                    ' parameter types exactly.
                    _Method = _BL.GetType().GetMethod(_MethodToExecute, _ParamTypes)

                    If _MethodParamNames.Length > 0 Then
                        ' Caller arguments are used when there are at least as many as declared;
                        ' for a method with two declared types, Requery(5) passes one value, so
                        ' the event is raised and its item values are used instead.
                        If Parameters Is Nothing OrElse _MethodParamNames.Length > Parameters.Length Then
                            RaiseEvent ListPopulating(_PEventArgs)

                            _Method.Invoke(_BL, _PEventArgs.ToValueArray())
                        Else
                            _Method.Invoke(_BL, Parameters)
                        End If
                    Else
                        _Method.Invoke(_BL, New Object() {})
                    End If

                    ' Sorting is applied after the fill so it acts on the loaded rows.
                    SetSortOnBusinessObject(_BL)
                End With
            Catch ex As Exception
                Throw New UIException("Dynamically populating the ListView failed.  Could not create and fill the business object of type '" & Me._PopulationDataSourceSettings.BusinessObjectType & "'", ex)
            End Try


            Return _BL
        End Function

        ''' <summary>
        ''' Builds a comma-separated sort expression from the field placeholders of the chosen
        ''' column's format string and assigns it to the business object's Sort.
        ''' </summary>
        Private Sub SetSortOnBusinessObject(ByVal BusinessObject As BusinessLayer)
            Dim _SortString As StringBuilder = New StringBuilder(512)
            Dim _Match As Match
            Dim _Format As String
            Dim _ColumnIndex As Integer

            ' Sorting is skipped unless it is enabled, a direction other than None is set, and
            ' SortColumnIndex falls inside the FormatColumns range.
            If Me._Sorted AndAlso Me._SortDirection <> SortOrder.None AndAlso
               Me._SortColumnIndex < Me._PopulationDataSourceSettings.FormatColumns.Count AndAlso
               Me._SortColumnIndex > -1 Then

                _Format = Me._PopulationDataSourceSettings.FormatColumns(Me._SortColumnIndex).FormatString

                ' Matches the digits of each placeholder closed by a brace or by a colon and an
                ' alphanumeric format, so "{1:N2}" yields 1; these numbers index
                ' DisplayFieldNames, the same order CreateTableRow passes to String.Format.
                _Match = Regex.Match(_Format, "(?<={)[0-9]+?(?=}|:[0-9a-zA-Z]*?})", RegexOptions.Compiled)
                While _Match.Success
                    _ColumnIndex = Integer.Parse(_Format.Substring(_Match.Index, _Match.Length))
                    ' With DisplayFieldNames {"First","Last"}, format "{1}, {0}" and Descending,
                    ' the loop builds "Last DESC,First DESC,".
                    _SortString.Append(Me._PopulationDataSourceSettings.DisplayFieldNames(_ColumnIndex))
                    If Me._SortDirection = SortOrder.Descending Then
                        _SortString.Append(" DESC")
                    End If
                    _SortString.Append(",")
                    _Match = _Match.NextMatch()
                End While

                If _SortString.Length > 0 Then
                    ' Drops the trailing comma the loop leaves after the last field.
                    _SortString.Length -= 1
                    Try
                        BusinessObject.Sort = _SortString.ToString
                    Catch ex As Exception
                        'Eat the exception.  Only used when it passes validation
                    End Try
                End If
            End If
        End Sub

        ''' <summary>
        ''' Builds the header row with one cell per format column carrying its header text and
        ''' header alignment, styled by HeaderCssClass.
        ''' </summary>
        Private Function CreateHeaderRow() As TableRow
            Dim _TableRow As TableRow
            Dim _Column As WebListViewPopulationColumn

            With Me._PopulationDataSourceSettings
                _TableRow = New TableRow
                ' Pads to the column count so the indexed assignments below always find a cell.
                While _TableRow.Cells.Count < .FormatColumns.Count
                    _TableRow.Cells.Add(NewTableCell(""))
                End While

                For X As Integer = 0 To .FormatColumns.Count - 1
                    _Column = .FormatColumns(X)

                    _TableRow.Cells(X).Text = _Column.ColumnHeader
                    _TableRow.Cells(X).HorizontalAlign = .FormatColumns(X).HeaderAlignment
                Next

                _TableRow.CssClass = Me._HeaderCssClass
            End With

            Return _TableRow
        End Function

        ''' <summary>
        ''' Builds one data row from the business object's current record: literal columns take
        ''' values from the RowPopulating handler, business object columns are formatted from the
        ''' display fields.
        ''' </summary>
        Private Function CreateTableRow(ByVal BusinessObject As BusinessLayer) As TableRow
            Dim _TableRow As TableRow
            Dim _Args As RowPopulatingEventArgs
            Dim _Column As WebListViewPopulationColumn
            Dim _Values As ListViewPopulationColumnValueCollection
            Dim _Value As ListViewPopulationColumnValue
            Dim _FormatValue() As Object

            With Me._PopulationDataSourceSettings
                _Values = New ListViewPopulationColumnValueCollection

                For X As Integer = 0 To .FormatColumns.Count - 1
                    _Column = .FormatColumns(X)

                    ' Only literal columns get a value placeholder, keyed by column index, for the
                    ' handler to set; business object columns are filled by formatting below.
                    If _Column.PopulationType = ListViewColumnPopulationType.Literal Then
                        _Value = New ListViewPopulationColumnValue(X)
                        _Values.Add(_Value)
                    End If
                Next

                _TableRow = New TableRow
                _Args = New RowPopulatingEventArgs(_Values, BusinessObject)

                RaiseEvent RowPopulating(_Args)

                ' The array follows the order of DisplayFieldNames, so placeholder {n} in any
                ' column's format string takes field n.
                ReDim _FormatValue(.DisplayFieldNames.Count - 1)

                For X As Integer = 0 To .DisplayFieldNames.Count - 1
                    _FormatValue(X) = EncodeFieldValue(BusinessObject.Item(.DisplayFieldNames(X)))
                Next

                ' A non-blank CSS class from the handler wins and the colors are then ignored;
                ' otherwise each color is applied only when it is not Color.Empty.
                If _Args.CssClass.Trim.Length > 0 Then
                    _TableRow.CssClass = _Args.CssClass

                Else
                    If Not _Args.RowForeColor = Color.Empty Then
                        _TableRow.ForeColor = _Args.RowForeColor
                    End If

                    If Not _Args.RowBackColor = Color.Empty Then
                        _TableRow.BackColor = _Args.RowBackColor
                    End If

                End If

                While _TableRow.Cells.Count < .FormatColumns.Count
                    _TableRow.Cells.Add(NewTableCell(""))
                End While

                For X As Integer = 0 To .FormatColumns.Count - 1
                    _Column = .FormatColumns(X)

                    If _Column.PopulationType = ListViewColumnPopulationType.BusinessObject Then
                        ' Every column receives the whole value array, so a format such as "{0}
                        ' ({2:N2})" can combine several fields.
                        _TableRow.Cells(X).Text = String.Format(_Column.FormatString, _FormatValue)
                    Else
                        ' Literal text is used as the handler set it, without the HTML encoding
                        ' applied to display fields.
                        _TableRow.Cells(X).Text = _Args.Values.ItemByColumnIndex(X).DisplayValue
                    End If

                    _TableRow.Cells(X).HorizontalAlign = .FormatColumns(X).ColumnAlignment

                    If Not .FormatColumns(X).ColumnWidth.IsEmpty Then
                        _TableRow.Cells(X).Width = .FormatColumns(X).ColumnWidth
                    End If
                Next

                ' The image markup is placed in front of the first cell's existing text.
                If _Args.ImageUrl.Length > 0 Then
                    _TableRow.Cells(0).Text = CreateImageTag(_Args.ImageUrl) & _TableRow.Cells(0).Text
                End If
            End With

            Return _TableRow
        End Function

        ''' <summary>
        ''' Strings and values that are not IFormattable are HTML-encoded as text, while numbers,
        ''' dates and other IFormattable values stay raw so format specifiers still apply; Nothing
        ''' and DBNull pass through, and String.Format renders both as empty.
        ''' </summary>
        Private Function EncodeFieldValue(ByVal Value As Object) As Object
            If Value Is Nothing OrElse TypeOf Value Is DBNull Then
                Return Value
            End If

            If TypeOf Value Is String OrElse Not (TypeOf Value Is IFormattable) Then
                Return System.Web.HttpUtility.HtmlEncode(Value.ToString())
            End If

            Return Value
        End Function

        Private Function NewTableCell(ByVal Text As String) As TableCell
            Dim _TableCell As TableCell

            _TableCell = New TableCell
            _TableCell.Text = Text
            
            Return _TableCell
        End Function

        Private Function CreateImageTag(ByVal ImageUrl As String) As String
            Return "<img src=""" & ImageUrl & """ border=0>"
        End Function

#End Region

#Region " Event Handlers "

        ''' <summary>
        ''' Repopulates on every Load, so the table is rebuilt on each request, postbacks included,
        ''' before any later Requery.
        ''' </summary>
        Private Sub ListView_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
            PopulateListView()
        End Sub

#End Region

    End Class

End Namespace
