' Fills web list controls that implement IWebListControl, choosing the source from the control's
' PopulationType. Enum population resolves the named enum type and hands the work to
' Common.BuildDataTableFromEnumWeb. Business-object population resolves and creates the business
' object, calls the method named in MethodToExecute via reflection, and copies each record into a
' Display/value table. That table is then formatted, optionally sorted, given a leading top-most
' item and bound to the control. Arguments for the method come either from the caller or from the
' control's ListPopulating event.
Imports System.Reflection
Imports VelmeNex.StrataFrame.Business
Imports VelmeNex.StrataFrame.Tools

Namespace UI.Web

''' <summary>This class contains the logic and routines used to populate web-based combos.</summary>
Public Class WebListControl

    ''' <summary>
    ''' Populates the list based on the settings indicated in the PopulationType Property of the control
    ''' passed in as the first parameter.
    ''' </summary>
    ''' <param name="lstControl">The List Box or Combobox passed to have it's list populated.</param>
    Public Shared Sub PopulateCombo(ByVal lstControl As System.Web.UI.WebControls.ListControl, ByVal TypeResolver As ITypeResolver, ByVal ParamArray Parameters() As Object)

        ' The control must implement IWebListControl or the cast throws; PopulationType values
        ' other than Enum and BusinessObject leave the list unchanged.
        Select Case DirectCast(lstControl, IWebListControl).PopulationType
            Case ListPopulationType.Enum
                PopulateComboFromEnum(DirectCast(lstControl, IWebListControl), TypeResolver)
            Case ListPopulationType.BusinessObject
                PopulateComboFromBusinessObject(DirectCast(lstControl, IWebListControl), TypeResolver, Parameters)
        End Select

    End Sub

    Private Shared Sub PopulateComboFromBusinessObject(ByVal lstControl As IWebListControl, ByVal TypeResolver As ITypeResolver, ByVal Parameters() As Object)

        Dim bmObjectType As System.Type
        Dim blObject As BusinessLayer
        Dim methodInTemplate As MethodInfo
        Dim DataTable As New DataTable
        Dim DataRow As DataRow
        Dim ValuesToAdd As Object()
        Dim i As Integer
        Dim CSV_Types As String()
        Dim paramTypes As Type()
        Dim e As ListPopulatingEventArgs = Nothing
        Dim methodName As String = ""
        Dim dtOutput As DataTable

        With lstControl
            ' With no population settings the method does nothing.
            If .PopulationDataSourceSettings IsNot Nothing Then
                ReDim paramTypes(-1)
                With .PopulationDataSourceSettings

                    ' The later "display" lookups by row index resolve to this column because
                    ' DataTable name lookup falls back to a case-insensitive match.
                    DataTable.Columns.Add("Display", GetType(String))
                    DataTable.Columns.Add("value", GetType(Object))
                    ' One buffer reused for every record; each row overwrites all of its slots
                    ' before formatting.
                    ReDim ValuesToAdd(.DisplayFieldNames.Count - 1)
                    bmObjectType = TypeResolver.ResolveType(.BusinessObjectType)
                    If bmObjectType Is Nothing Then
                        bmObjectType = Common.GetTypeFromReferencedAssemblies(.BusinessObjectType, TypeResolver.GetCompilationSection(), TypeResolver)
                    End If
                    ' The resolved type must derive from BusinessLayer and have a public
                    ' parameterless constructor.
                    blObject = CType(Activator.CreateInstance(bmObjectType), BusinessLayer) 'the business object used to retrieve data
                    ' MethodToExecute has the form "Name;Type1,Type2" and must contain a
                    ' semicolon; for example "FillByState;System.String,System.Int32" gives
                    ' methodName "FillByState" and two type names, while "FillAll;" gives no
                    ' types.
                    CSV_Types = .MethodToExecute.Split(";")(1).Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
                    methodName = .MethodToExecute.Split(";")(0)
                    If CSV_Types.Length > 0 Then
                        e = New ListPopulatingEventArgs
                        ReDim paramTypes(CSV_Types.Length - 1)
                        For i = 0 To CSV_Types.Length - 1
                            paramTypes(i) = Common.GetTypeFromReferencedAssemblies(CSV_Types(i), TypeResolver.GetCompilationSection(), TypeResolver)
                            e.Parameters.Add(New ListParameterItem(paramTypes(i)))
                        Next
                    End If
                    ' With no listed types, paramTypes is the zero-length array from the earlier
                    ' ReDim, so GetMethod picks the parameterless overload.
                    methodInTemplate = blObject.GetType.GetMethod(methodName, paramTypes)

                    If CSV_Types.Length > 0 Then
                        ' Missing or too few caller arguments raise ListPopulating so page
                        ' handlers can supply values, typed in the order the types were listed.
                        If Parameters Is Nothing OrElse CSV_Types.Length > Parameters.Length Then
                            lstControl.RaiseListPopulatingEvent(e)
                            methodInTemplate.Invoke(blObject, e.ToValueArray())
                        Else
                            methodInTemplate.Invoke(blObject, Parameters)
                        End If
                    Else
                        methodInTemplate.Invoke(blObject, New Object() {})
                    End If

                    ' When the business object has no records, the table stays empty and only a
                    ' top-most item can appear.
                    If blObject.MoveFirst() Then
                        Do
                            DataRow = DataTable.NewRow()

                            For i = 0 To .DisplayFieldNames.Count - 1
                                ' Names are trimmed, so settings such as "FirstName, LastName"
                                ' still match the field names.
                                ValuesToAdd(i) = blObject(.DisplayFieldNames(i).Trim)
                            Next

                            ' FormatString indexes into the field values, e.g. "{1}, {0}" with
                            ' FirstName "Ann" and LastName "Lee" gives "Lee, Ann".
                            DataRow("display") = String.Format(.FormatString, ValuesToAdd)
                            DataRow("value") = blObject(.ValueMember)

                            DataTable.Rows.Add(DataRow)

                        Loop While blObject.MoveNext()
                    End If
                End With

                ' Sorting uses the formatted display text; any direction other than Descending
                ' sorts ascending.
                If .Sorted AndAlso .SortDirection <> SortOrder.None Then
                    Select Case .SortDirection
                        Case SortOrder.Descending
                            DataTable.DefaultView.Sort = "display" & " DESC"
                        Case Else
                            DataTable.DefaultView.Sort = "display"
                    End Select
                End If
                ' ToTable copies the rows in view order, so the sort is fixed in dtOutput before
                ' the top-most row is inserted.
                dtOutput = DataTable.DefaultView.ToTable

                ' Inserted after sorting so the top-most item always stays first.
                If Not .TopMostItem.IsEmpty Then
                    DataRow = dtOutput.NewRow()
                    DataRow("display") = .TopMostItem.TopMostDescription
                    DataRow("value") = .TopMostItem.TopMostValue
                    dtOutput.Rows.InsertAt(DataRow, 0)
                End If
                ' The column names are fixed, so binding never uses the business object's own
                ' field names.
                With DirectCast(lstControl, System.Web.UI.WebControls.ListControl)
                    .DataTextField = "display"
                    .DataValueField = "value"
                    .DataSource = dtOutput
                    .DataBind()
                End With
                DataTable.Dispose()
            End If
        End With

    End Sub

    Private Shared Sub PopulateComboFromEnum(ByVal lstControl As IWebListControl, ByVal TypeResolver As ITypeResolver)

        Dim enumerationType As System.Type = Nothing

        With lstControl
            ' A blank enum name throws at once without any lookup.
            If .PopulationEnumName.Trim.Length <> 0 Then
                enumerationType = TypeResolver.ResolveType(.PopulationEnumName)
                ' Falls back to searching the referenced assemblies when the resolver cannot find
                ' the name.
                If enumerationType Is Nothing Then enumerationType = Common.GetTypeFromReferencedAssemblies(.PopulationEnumName, TypeResolver.GetCompilationSection(), TypeResolver)
            Else
                Throw New TypeLoadException("The type '" & .PopulationEnumName & "' could not be found in any assemblies referenced by the entry assembly.")
            End If

            If enumerationType IsNot Nothing Then
                ' The overload that takes a description and value adds the top-most item; both
                ' calls pass the same sorting and name-formatting options.
                If .TopMostItem.IsEmpty() Then
                    Common.BuildDataTableFromEnumWeb(enumerationType, .SortDirection, lstControl, .EnumItemsToOmit, .EnumSeparatePascalCase, .EnumTreatNumberAsCap, .EnumSeparateOccurences)
                Else
                    Common.BuildDataTableFromEnumWeb(enumerationType, .SortDirection, .TopMostItem.TopMostDescription, .TopMostItem.TopMostValue, lstControl, .EnumItemsToOmit, .EnumSeparatePascalCase, .EnumTreatNumberAsCap, .EnumSeparateOccurences)
                End If
            Else
                Throw New TypeLoadException("The type '" & .PopulationEnumName & "' could not be found in any assemblies referenced by the entry assembly.")
            End If

        End With

    End Sub

End Class

End Namespace
