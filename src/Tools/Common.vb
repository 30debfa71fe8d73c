Imports System.Reflection
Imports System.Text
Imports System.Windows.Forms.VisualStyles

Namespace Tools

    ''' <summary>
    ''' Helpers shared by the controls: finding types by name, filling list controls from an
    ''' enumeration, making unique item names, and telling whether visual styles are in use.
    ''' </summary>
    Public NotInheritable Class Common

        Private Const DisplayColumn As String = "display"
        Private Const ValueColumn As String = "value"

        Private Sub New()
        End Sub

#Region " Types "

        ''' <summary>
        ''' The type of the name (namespace-qualified, or assembly-qualified), looked for without
        ''' regard to case in the loaded assemblies, then in the assemblies the entry assembly
        ''' references (loading them). Nothing when no assembly has it.
        ''' </summary>
        Public Shared Function GetTypeFromReferencedAssemblies(ByVal typeName As String) As Type
            If String.IsNullOrWhiteSpace(typeName) Then Return Nothing
            typeName = typeName.Trim()

            Dim Found As Type = Type.GetType(typeName, False, True)
            If Found IsNot Nothing Then Return Found
            Found = FindType(typeName, AppDomain.CurrentDomain.GetAssemblies())
            If Found IsNot Nothing Then Return Found

            Dim Entry As Assembly = Assembly.GetEntryAssembly()
            If Entry IsNot Nothing Then Return FindType(typeName, LoadAssemblies(Entry.GetReferencedAssemblies().Select(Function(Name) Name.FullName)))
            Return Nothing
        End Function

        ''' <summary>
        ''' The web form of GetTypeFromReferencedAssemblies: the type is looked for in the assembly of
        ''' the type resolver (the page) and of its base types, then in the assemblies listed by the
        ''' compilation section (a System.Web.Configuration.CompilationSection) and those the site
        ''' references, then as GetTypeFromReferencedAssemblies(typeName) does. Nothing when no
        ''' assembly has it.
        ''' </summary>
        Public Shared Function GetTypeFromReferencedAssemblies(ByVal typeName As String, ByVal compilationSection As Object, ByVal typeResolver As Object) As Type
            If String.IsNullOrWhiteSpace(typeName) Then Return Nothing
            Dim Name As String = typeName.Trim()

            Dim Assemblies As New List(Of Assembly)
            If typeResolver IsNot Nothing Then
                Dim ResolverType As Type = typeResolver.GetType()
                While ResolverType IsNot Nothing
                    If Not Assemblies.Contains(ResolverType.Assembly) Then Assemblies.Add(ResolverType.Assembly)
                    ResolverType = ResolverType.BaseType
                End While
            End If
            Dim Section As Global.System.Web.Configuration.CompilationSection = TryCast(compilationSection, Global.System.Web.Configuration.CompilationSection)
            If Section IsNot Nothing Then
                Dim Names As New List(Of String)
                For Each Info As Global.System.Web.Configuration.AssemblyInfo In Section.Assemblies
                    If Info.Assembly <> "*" Then Names.Add(Info.Assembly)
                Next
                Assemblies.AddRange(LoadAssemblies(Names))
            End If
            Try
                For Each SiteAssembly As Assembly In Global.System.Web.Compilation.BuildManager.GetReferencedAssemblies()
                    Assemblies.Add(SiteAssembly)
                Next
            Catch ex As Exception
                ' Outside a running web application the site has no referenced assemblies.
            End Try

            Dim Found As Type = FindType(Name, Assemblies)
            If Found IsNot Nothing Then Return Found
            Return GetTypeFromReferencedAssemblies(Name)
        End Function

        Private Shared Function FindType(ByVal typeName As String, ByVal assemblies As IEnumerable(Of Assembly)) As Type
            For Each Candidate As Assembly In assemblies
                Try
                    Dim Found As Type = Candidate.GetType(typeName, False, True)
                    If Found IsNot Nothing Then Return Found
                Catch ex As Exception
                    ' An assembly that cannot give its types is passed over.
                End Try
            Next
            Return Nothing
        End Function

        Private Shared Function LoadAssemblies(ByVal names As IEnumerable(Of String)) As List(Of Assembly)
            Dim Loaded As New List(Of Assembly)
            For Each Name As String In names
                Try
                    Loaded.Add(Assembly.Load(Name))
                Catch ex As Exception
                    ' A reference that cannot be loaded is passed over.
                End Try
            Next
            Return Loaded
        End Function

#End Region

#Region " Enumerations "

        ''' <summary>
        ''' Builds a table of the enumeration's values, with a "display" column (String) and a
        ''' "value" column of the valueDataType, and gives it to the list control through its
        ''' SetDataSource(DataSource, DisplayMember, ValueMember) (UI.IListDataSource), when the
        ''' list control has one. Returns the table.
        ''' </summary>
        ''' <param name="enumType">The enumeration.</param>
        ''' <param name="sortDirection">Ascending or Descending sorts by the display text; None keeps the declared order.</param>
        ''' <param name="listControl">The list control to fill, or Nothing.</param>
        ''' <param name="itemsToOmit">Names of values to leave out (any case).</param>
        ''' <param name="separatePascalCase">True shows "ShowAllRecords" as "Show All Records".</param>
        ''' <param name="treatNumberAsCap">When separating, True also starts a word at each run of digits.</param>
        ''' <param name="separateOccurences">The most word breaks made in one name; 0 makes them all.</param>
        ''' <param name="valueDataType">Int32 or Int64 give the numeric value, String the value's name, anything else (Object) the enumeration value itself.</param>
        ''' <remarks>A value with an EnumDisplayValueAttribute shows the attribute's text.</remarks>
        Public Shared Function BuildDataTableFromEnum(ByVal enumType As Type, ByVal sortDirection As SortOrder, ByVal listControl As Object, ByVal itemsToOmit() As String, ByVal separatePascalCase As Boolean, ByVal treatNumberAsCap As Boolean, ByVal separateOccurences As Integer, ByVal valueDataType As Type) As DataTable
            Return FillFromEnum(enumType, sortDirection, False, Nothing, Nothing, listControl, itemsToOmit, separatePascalCase, treatNumberAsCap, separateOccurences, valueDataType)
        End Function

        ''' <summary>
        ''' As BuildDataTableFromEnum, with a first row of the top-most description and value
        ''' (such as "(none)") above the sorted values.
        ''' </summary>
        Public Shared Function BuildDataTableFromEnum(ByVal enumType As Type, ByVal sortDirection As SortOrder, ByVal topMostDescription As String, ByVal topMostValue As Object, ByVal listControl As Object, ByVal itemsToOmit() As String, ByVal separatePascalCase As Boolean, ByVal treatNumberAsCap As Boolean, ByVal separateOccurences As Integer, ByVal valueDataType As Type) As DataTable
            Return FillFromEnum(enumType, sortDirection, True, topMostDescription, topMostValue, listControl, itemsToOmit, separatePascalCase, treatNumberAsCap, separateOccurences, valueDataType)
        End Function

        ''' <summary>
        ''' The web list controls' BuildDataTableFromEnum: the "value" column holds the enumeration
        ''' value, whose text is the value's name.
        ''' </summary>
        Public Shared Function BuildDataTableFromEnumWeb(ByVal enumType As Type, ByVal sortDirection As SortOrder, ByVal listControl As Object, ByVal itemsToOmit() As String, ByVal separatePascalCase As Boolean, ByVal treatNumberAsCap As Boolean, ByVal separateOccurences As Integer) As DataTable
            Return FillFromEnum(enumType, sortDirection, False, Nothing, Nothing, listControl, itemsToOmit, separatePascalCase, treatNumberAsCap, separateOccurences, GetType(Object))
        End Function

        ''' <summary>
        ''' The web list controls' BuildDataTableFromEnum with a top-most row.
        ''' </summary>
        Public Shared Function BuildDataTableFromEnumWeb(ByVal enumType As Type, ByVal sortDirection As SortOrder, ByVal topMostDescription As String, ByVal topMostValue As Object, ByVal listControl As Object, ByVal itemsToOmit() As String, ByVal separatePascalCase As Boolean, ByVal treatNumberAsCap As Boolean, ByVal separateOccurences As Integer) As DataTable
            Return FillFromEnum(enumType, sortDirection, True, topMostDescription, topMostValue, listControl, itemsToOmit, separatePascalCase, treatNumberAsCap, separateOccurences, GetType(Object))
        End Function

        Private Shared Function FillFromEnum(ByVal enumType As Type, ByVal sortDirection As SortOrder, ByVal addTopMost As Boolean, ByVal topMostDescription As String, ByVal topMostValue As Object, ByVal listControl As Object, ByVal itemsToOmit() As String, ByVal separatePascalCase As Boolean, ByVal treatNumberAsCap As Boolean, ByVal separateOccurences As Integer, ByVal valueDataType As Type) As DataTable
            If enumType Is Nothing Then Throw New ArgumentNullException("enumType")
            If Not enumType.IsEnum Then Throw New ArgumentException("The type '" & enumType.FullName & "' is not an enumeration.", "enumType")
            If valueDataType IsNot GetType(Int32) AndAlso valueDataType IsNot GetType(Int64) AndAlso valueDataType IsNot GetType(String) Then valueDataType = GetType(Object)

            Dim Table As New DataTable(enumType.Name)
            Table.Columns.Add(DisplayColumn, GetType(String))
            Table.Columns.Add(ValueColumn, valueDataType)
            If addTopMost Then Table.Rows.Add(If(topMostDescription, ""), ConvertTopMost(topMostValue, valueDataType))

            Dim Omitted As New HashSet(Of String)(If(itemsToOmit, New String() {}), StringComparer.OrdinalIgnoreCase)
            Dim Items As New List(Of KeyValuePair(Of String, Object))
            For Each Field As FieldInfo In enumType.GetFields(BindingFlags.Public Or BindingFlags.Static)
                If Omitted.Contains(Field.Name) Then Continue For
                Dim Display As String = DisplayValue(Field)
                If Display Is Nothing Then Display = If(separatePascalCase, SeparateWords(Field.Name, treatNumberAsCap, separateOccurences), Field.Name)
                Dim Value As Object = Field.GetValue(Nothing)
                If valueDataType Is GetType(Int32) Then
                    Value = Convert.ToInt32(Value)
                ElseIf valueDataType Is GetType(Int64) Then
                    Value = Convert.ToInt64(Value)
                ElseIf valueDataType Is GetType(String) Then
                    Value = Field.Name
                End If
                Items.Add(New KeyValuePair(Of String, Object)(Display, Value))
            Next
            If sortDirection = SortOrder.Ascending Then
                Items = Items.OrderBy(Function(Item) Item.Key, StringComparer.CurrentCultureIgnoreCase).ToList()
            ElseIf sortDirection = SortOrder.Descending Then
                Items = Items.OrderByDescending(Function(Item) Item.Key, StringComparer.CurrentCultureIgnoreCase).ToList()
            End If
            For Each Item As KeyValuePair(Of String, Object) In Items
                Table.Rows.Add(Item.Key, Item.Value)
            Next
            Table.AcceptChanges()

            Dim Target As UI.IListDataSource = TryCast(listControl, UI.IListDataSource)
            If Target IsNot Nothing Then Target.SetDataSource(Table, DisplayColumn, ValueColumn)
            Return Table
        End Function

        ''' <summary>
        ''' The top-most value in the type of the value column; DBNull when it has no such form (an
        ''' empty text for a numeric column, for example).
        ''' </summary>
        Private Shared Function ConvertTopMost(ByVal value As Object, ByVal valueDataType As Type) As Object
            If value Is Nothing OrElse valueDataType Is GetType(Object) Then Return If(value, DBNull.Value)
            Try
                Return Convert.ChangeType(value, valueDataType, Globalization.CultureInfo.InvariantCulture)
            Catch ex As Exception
                Return DBNull.Value
            End Try
        End Function

        ''' <summary>
        ''' The text of an EnumDisplayValueAttribute on the value, or Nothing. The attribute is read by
        ''' name, from its first constructor argument.
        ''' </summary>
        Private Shared Function DisplayValue(ByVal field As FieldInfo) As String
            For Each Attribute As CustomAttributeData In CustomAttributeData.GetCustomAttributes(field)
                If Attribute.Constructor.DeclaringType.Name = "EnumDisplayValueAttribute" AndAlso Attribute.ConstructorArguments.Count > 0 Then
                    Dim Text As String = TryCast(Attribute.ConstructorArguments(0).Value, String)
                    If Text IsNot Nothing Then Return Text
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Puts a space before each word of a Pascal-case name ("ShowAllRecords" gives "Show All
        ''' Records", "XMLFile" gives "XML File") and turns underscores into spaces. With
        ''' treatNumberAsCap a run of digits also starts a word ("Windows2000" gives "Windows 2000").
        ''' At most maxBreaks breaks are made when it is above 0.
        ''' </summary>
        Private Shared Function SeparateWords(ByVal name As String, ByVal treatNumberAsCap As Boolean, ByVal maxBreaks As Integer) As String
            Dim Result As New StringBuilder(name.Length + 8)
            Dim Breaks As Integer = 0
            For Index As Integer = 0 To name.Length - 1
                Dim Current As Char = name(Index)
                If Current = "_"c Then
                    If Result.Length > 0 AndAlso Result(Result.Length - 1) <> " "c Then Result.Append(" "c)
                    Continue For
                End If
                If Index > 0 AndAlso (maxBreaks <= 0 OrElse Breaks < maxBreaks) AndAlso Result.Length > 0 AndAlso Result(Result.Length - 1) <> " "c Then
                    Dim Previous As Char = name(Index - 1)
                    Dim NextIsLower As Boolean = Index + 1 < name.Length AndAlso Char.IsLower(name(Index + 1))
                    Dim Starts As Boolean = False
                    If Char.IsUpper(Current) Then
                        Starts = Char.IsLower(Previous) OrElse (Char.IsUpper(Previous) AndAlso NextIsLower) OrElse (treatNumberAsCap AndAlso Char.IsDigit(Previous))
                    ElseIf Char.IsDigit(Current) Then
                        Starts = treatNumberAsCap AndAlso Not Char.IsDigit(Previous)
                    End If
                    If Starts Then
                        Result.Append(" "c)
                        Breaks += 1
                    End If
                End If
                Result.Append(Current)
            Next
            Return Result.ToString().Trim()
        End Function

#End Region

#Region " Names "

        ''' <summary>
        ''' The prefix followed by the first suffix, from the given one upwards, that makes a name
        ''' none of the existing names already uses (compared without regard to case).
        ''' </summary>
        Friend Shared Function GetUniqueName(ByVal prefix As String, ByVal suffix As Integer, ByVal existingNames As IEnumerable(Of String)) As String
            Do While existingNames.Contains(prefix & suffix.ToString, StringComparer.OrdinalIgnoreCase)
                suffix += 1
            Loop
            Return prefix & suffix.ToString
        End Function

#End Region

#Region " Themes "

        ''' <summary>
        ''' True when the application draws with visual styles and the current theme defines the
        ''' standard elements, so that VisualStyleRenderer can be used.
        ''' </summary>
        Public Shared Function IsRunningThemes() As Boolean
            Try
                Return Global.System.Windows.Forms.Application.RenderWithVisualStyles AndAlso VisualStyleRenderer.IsElementDefined(VisualStyleElement.Button.PushButton.Normal)
            Catch ex As Exception
                Return False
            End Try
        End Function

#End Region

    End Class

End Namespace
