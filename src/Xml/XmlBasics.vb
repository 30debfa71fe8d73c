Imports System.IO

Namespace Xml

    ''' <summary>
    ''' Local data files kept as XML DataSets (such as the connection files *.dat and the shared
    ''' settings files *.ssf). A file holds the DataSet with its schema inline, so the column types
    ''' come back as written; a versioned file carries its version as the DataSet's extended
    ''' property "Version".
    ''' </summary>
    ''' <remarks>
    ''' The "encrypted" argument that every method takes is accepted and not acted on: the files are
    ''' written and read as plain XML, with no cipher, whatever it says. Do not keep secrets in them
    ''' that the user's file permissions should not show.
    ''' </remarks>
    Public NotInheritable Class XmlBasics

        ''' <summary>
        ''' The name of the DataSet's extended property that holds a file's version.
        ''' </summary>
        Private Const VersionProperty As String = "Version"

        Private Sub New()
        End Sub

        ''' <summary>
        ''' A column definition for the open methods: the name, the type and the value that new rows,
        ''' and rows of a file written without the column, take.
        ''' </summary>
        Public Shared Function CreateXmlDataColumn(ByVal name As String, ByVal type As Type, ByVal defaultValue As Object) As DataColumn
            Dim Column As New DataColumn(name, type)
            Column.DefaultValue = If(defaultValue, DBNull.Value)
            Return Column
        End Function

        ''' <summary>
        ''' Opens the versioned file as a DataSet holding the table with (at least) the columns given.
        ''' A missing file is created with the empty table. A file of another version is brought to
        ''' this one (a missing table or column is added with its default value, a column of another
        ''' type is converted) and written back with the new version.
        ''' </summary>
        ''' <param name="version">The version the file must have, such as "1.3.0.5".</param>
        ''' <param name="tableName">The table of the file.</param>
        ''' <param name="path">The file.</param>
        ''' <param name="columns">The columns the table must have (see CreateXmlDataColumn).</param>
        ''' <param name="encrypted">Not acted on: the file is plain XML (see the class remarks).</param>
        Public Shared Function OpenXmlFile(ByVal version As String, ByVal tableName As String, ByVal path As String, ByVal columns As List(Of DataColumn), ByVal encrypted As Boolean) As DataSet
            Dim Data As DataSet = If(File.Exists(path), ReadFile(path), New DataSet())
            ' A new DataSet always changes: it gets the table.
            Dim Changed As Boolean = ConformTable(Data, tableName, columns)
            If Changed OrElse Not String.Equals(CStr(Data.ExtendedProperties(VersionProperty)), version, StringComparison.Ordinal) Then
                Data.ExtendedProperties(VersionProperty) = version
                WriteXmlFile(Data, path, encrypted)
            End If
            Return Data
        End Function

        ''' <summary>
        ''' Opens the file as a DataSet holding the table with (at least) the columns given, as
        ''' OpenXmlFile does, but never writes: a missing file gives a DataSet with the empty table,
        ''' and the changes made to an older file stay in memory.
        ''' </summary>
        ''' <param name="encrypted">Not acted on: the file is plain XML (see the class remarks).</param>
        Public Shared Function OpenXmlFileInMemory(ByVal tableName As String, ByVal path As String, ByVal columns As List(Of DataColumn), ByVal encrypted As Boolean) As DataSet
            Dim Data As DataSet = If(File.Exists(path), ReadFile(path), New DataSet())
            ConformTable(Data, tableName, columns)
            Return Data
        End Function

        ''' <summary>
        ''' Opens the file as a DataSet as it was written, with no table or column added or changed.
        ''' A missing file throws FileNotFoundException.
        ''' </summary>
        ''' <param name="encrypted">Not acted on: the file is plain XML (see the class remarks).</param>
        Public Shared Function OpenXmlFileWithNoVersionConversion(ByVal path As String, ByVal encrypted As Boolean) As DataSet
            If Not File.Exists(path) Then Throw New FileNotFoundException("The XML data file does not exist.", path)
            Return ReadFile(path)
        End Function

        ''' <summary>
        ''' Writes the DataSet, with its schema, to the file, creating the folder when needed. The
        ''' data is first written beside the file and then put in its place, so a failed write leaves
        ''' the old file whole.
        ''' </summary>
        ''' <param name="encrypted">Not acted on: the file is plain XML (see the class remarks).</param>
        Public Shared Sub WriteXmlFile(ByVal data As DataSet, ByVal path As String, ByVal encrypted As Boolean)
            If data Is Nothing Then Throw New ArgumentNullException("data")
            Dim Folder As String = IO.Path.GetDirectoryName(IO.Path.GetFullPath(path))
            If Not String.IsNullOrEmpty(Folder) AndAlso Not Directory.Exists(Folder) Then Directory.CreateDirectory(Folder)
            Dim Temporary As String = path & ".tmp"
            data.WriteXml(Temporary, XmlWriteMode.WriteSchema)
            If File.Exists(path) Then File.Delete(path)
            File.Move(Temporary, path)
        End Sub

        Private Shared Function ReadFile(ByVal path As String) As DataSet
            Dim Data As New DataSet()
            Data.ReadXml(path, XmlReadMode.Auto)
            ' Rows read from the file count as stored, not as new.
            Data.AcceptChanges()
            Return Data
        End Function

        ''' <summary>
        ''' Gives the DataSet the table with the columns; True when anything was added or changed.
        ''' </summary>
        Private Shared Function ConformTable(ByVal data As DataSet, ByVal tableName As String, ByVal columns As List(Of DataColumn)) As Boolean
            Dim Changed As Boolean = False
            Dim Table As DataTable = data.Tables(tableName)
            If Table Is Nothing Then
                Table = data.Tables.Add(tableName)
                Changed = True
            End If
            If columns Is Nothing Then Return Changed
            For Each Wanted As DataColumn In columns
                Dim Existing As DataColumn = Table.Columns(Wanted.ColumnName)
                If Existing Is Nothing Then
                    Dim Added As DataColumn = Table.Columns.Add(Wanted.ColumnName, Wanted.DataType)
                    Added.DefaultValue = Wanted.DefaultValue
                    For Each Row As DataRow In Table.Rows
                        If Row.RowState <> DataRowState.Deleted Then Row(Added) = Wanted.DefaultValue
                    Next
                    Changed = True
                ElseIf Existing.DataType IsNot Wanted.DataType Then
                    ConvertColumn(Table, Existing, Wanted)
                    Changed = True
                Else
                    Existing.DefaultValue = Wanted.DefaultValue
                End If
            Next
            If Changed Then Table.AcceptChanges()
            Return Changed
        End Function

        ''' <summary>
        ''' Replaces the column with one of the wanted type at the same place, converting each value;
        ''' a value that cannot be converted takes the default.
        ''' </summary>
        Private Shared Sub ConvertColumn(ByVal table As DataTable, ByVal existing As DataColumn, ByVal wanted As DataColumn)
            Dim Ordinal As Integer = existing.Ordinal
            Dim Replacement As New DataColumn(existing.ColumnName & "_" & Guid.NewGuid().ToString("N"), wanted.DataType)
            Replacement.DefaultValue = wanted.DefaultValue
            table.Columns.Add(Replacement)
            For Each Row As DataRow In table.Rows
                If Row.RowState = DataRowState.Deleted Then Continue For
                Dim Value As Object = Row(existing)
                Try
                    Row(Replacement) = If(Value Is DBNull.Value, wanted.DefaultValue, Convert.ChangeType(Value, wanted.DataType, Globalization.CultureInfo.InvariantCulture))
                Catch ex As Exception
                    Row(Replacement) = wanted.DefaultValue
                End Try
            Next
            table.Columns.Remove(existing)
            Replacement.ColumnName = wanted.ColumnName
            Replacement.SetOrdinal(Ordinal)
        End Sub

    End Class

End Namespace
