' Reads connection records from an XML data file through XmlBasics, loads them into this business
' object, and shows only the rows that belong to one parent application. FillAll must run first.
' It stores the parent key that the default-value handler stamps on new rows, and it keeps the
' DataSet that SaveToXML later swaps the edited table into before writing the file. New rows get
' the next primary key above the current maximum. Validation chooses a rule set based on the row's
' data source type.
Imports System.IO
Imports VelmeNex.StrataFrame.Business
Imports VelmeNex.StrataFrame.Data.BusinessObjects
Imports VelmeNex.StrataFrame.Xml

Namespace Data.BusinessObjects
Partial Public Class DTEConnectionData
    ''' <summary>
    ''' Holds the DataSet returned by OpenConnectionData; it stays Nothing until FillAll runs, and
    ''' SaveToXML depends on it.
    ''' </summary>
    Private _ConnectionDataSet As DataSet
    ''' <summary>
    ''' Parent key used in the row filter and copied onto each new row by the default-value handler;
    ''' it is 0 until FillAll runs.
    ''' </summary>
    Private _ApplicationPK As Integer

#Region "DataLayer Functions"
    Public Sub FillAll(ByVal ApplicationPK As Integer)
        _ApplicationPK = ApplicationPK
        _ConnectionDataSet = OpenConnectionData()
        ' The complete Connections table is copied, not only this application's rows, so SaveToXML
        ' writes the rows of every application back to the file.
        CopyDataFrom(_ConnectionDataSet.Tables("Connections"), BusinessCloneDataType.ClearAndFillFromCompleteTable)
        ' The key is compared as quoted text, so key 7 gives the filter "cs_parentpk='7'".
        Filter = "cs_parentpk='" & _ApplicationPK.ToString & "'"
    End Sub

    ''' <summary>
    ''' The filter is cleared for the base Add and then restored, and SeekToPrimaryKey uses the key
    ''' captured in between to return to the new row.
    ''' </summary>
    Public Overloads Sub Add()
        Dim currentFilter As String = Filter
        Filter = ""
        MyBase.Add()
        Dim newPk As Int32 = cs_pk
        Filter = currentFilter
        SeekToPrimaryKey(newPk)
    End Sub

#End Region

#Region " Local/Applicaiton Data File Functions "
    ''' <summary>
    ''' CreateConnectionDataFile supplies the column definitions, and GetConnectionDataLocation
    ''' creates the data folder if it is absent.
    ''' </summary>
    Public Function OpenConnectionData() As DataSet
        Return XmlBasics.OpenXmlFile("1.3.0.5", "Connections", GetConnectionDataLocation(), CreateConnectionDataFile(), True)
    End Function
    Public Function GetConnectionDataLocation() As String
        Return GetDataFolder() & "Connections.dat"
    End Function
    ''' <summary>
    ''' Builds the machine-wide application data path ending in VelmeNex\ConnectionData\ and creates
    ''' the directory on first use, so callers can append a file name directly.
    ''' </summary>
    Private Function GetDataFolder() As String
        Dim Path As String

        Path = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
        Path = StrataFrame.Strings.StringBasics.AddBS(Path)
        ' The text is appended with no leading separator, so Path must already end in a backslash
        ' when this line runs.
        Path &= "VelmeNex\ConnectionData\"

        If Directory.Exists(Path) = False Then
            Directory.CreateDirectory(Path)
        End If

        Return Path
    End Function
    ''' <summary>
    ''' Lists each column with its type and default; the port defaults to the text "1521", Windows
    ''' authentication defaults to True, and the cs_created default is the time at which this list
    ''' is built.
    ''' </summary>
    Private Function CreateConnectionDataFile() As List(Of DataColumn)
        Dim DataColumns As New List(Of DataColumn)
        With DataColumns
            .Add(XmlBasics.CreateXmlDataColumn("cs_pk", GetType(Int32), 0))
            .Add(XmlBasics.CreateXmlDataColumn("cs_parentpk", GetType(Int32), 0))
            .Add(XmlBasics.CreateXmlDataColumn("cs_datasourcekey", GetType(String), ""))
            .Add(XmlBasics.CreateXmlDataColumn("cs_datasourcetype", GetType(Int32), 0))
            .Add(XmlBasics.CreateXmlDataColumn("cs_server", GetType(String), ""))
            .Add(XmlBasics.CreateXmlDataColumn("cs_windowsauthentication", GetType(Boolean), True))
            .Add(XmlBasics.CreateXmlDataColumn("cs_username", GetType(String), ""))
            .Add(XmlBasics.CreateXmlDataColumn("cs_password", GetType(String), ""))
            .Add(XmlBasics.CreateXmlDataColumn("cs_initialcatalog", GetType(String), ""))
            .Add(XmlBasics.CreateXmlDataColumn("cs_host", GetType(String), ""))
            .Add(XmlBasics.CreateXmlDataColumn("cs_port", GetType(String), "1521"))
            .Add(XmlBasics.CreateXmlDataColumn("cs_servicename", GetType(String), ""))
            .Add(XmlBasics.CreateXmlDataColumn("cs_oracletype", GetType(Int32), 0))
            .Add(XmlBasics.CreateXmlDataColumn("cs_sharedsettingsversion", GetType(String), ""))
            .Add(XmlBasics.CreateXmlDataColumn("cs_sharedsettings", GetType(Boolean), False))
            .Add(XmlBasics.CreateXmlDataColumn("cs_sharedsettingsfile", GetType(String), ""))
            .Add(XmlBasics.CreateXmlDataColumn("cs_created", GetType(DateTime), DateTime.Now))
        End With
        Return DataColumns
    End Function
    Public Sub SaveToXML()
        ' The old table is removed first because a DataSet rejects two tables with the same name,
        ' and the renamed current table must match the name that FillAll reads back.
        _ConnectionDataSet.Tables.Remove("Connections")
        CurrentDataTable.TableName = "Connections"
        _ConnectionDataSet.Tables.Add(CurrentDataTable)
        XmlBasics.WriteXmlFile(_ConnectionDataSet, GetConnectionDataLocation, True)
        ' Runs after the write, so the rows just saved count as unchanged.
        CurrentDataTable.AcceptChanges()
    End Sub
#End Region

#Region " Field Defaults and Rules "
    ''' <summary>
    ''' OLEDB and Access share one rule set, and any data source type not listed here adds no broken
    ''' rules.
    ''' </summary>
    Private Sub DTEConnectionData_CheckRulesOnCurrentRow(ByVal e As VelmeNex.StrataFrame.Business.CheckRulesEventArgs) Handles Me.CheckRulesOnCurrentRow
        Select Case cs_datasourcetype
            Case DataSourceTypeOptions.SQLServer
                SQLServerRules()
            Case DataSourceTypeOptions.OLEDB, DataSourceTypeOptions.Access
                OLEDBRules()
            Case DataSourceTypeOptions.Oracle
                OracleRules()

        End Select
    End Sub

    Private Sub DTEConnectionData_SetDefaultValues() Handles Me.SetDefaultValues
        cs_parentpk = _ApplicationPK
        ' Uses GetUniquePrimaryKey, so the key is one above the highest positive key in the table
        ' at the time the row is added.
        cs_pk = GetUniquePrimaryKey()
        cs_created = DateTime.Now
    End Sub

    Private Sub OracleRules()
        ' Username and password are required only when Windows authentication is off.
        If cs_windowsauthentication = False Then
            If cs_username.Trim.Length = 0 Then
                AddBrokenRule(DTEConnectionDataFieldNames.cs_username, "This field requires entry when using Oracle authentication.")
            End If
            If cs_password.Trim.Length = 0 Then
                AddBrokenRule(DTEConnectionDataFieldNames.cs_password, "This field requires entry when using Oracle authentication.")
            End If
        End If

        If cs_sharedsettings = True Then
            If cs_sharedsettingsfile.Trim.Length = 0 Then
                AddBrokenRule(DTEConnectionDataFieldNames.cs_sharedsettingsfile, "This field requires entry when using Shared Settings.")
            End If
            ' An empty path also fails File.Exists, so a blank shared-settings file gets both this
            ' rule and the previous one on the same field.
            If File.Exists(cs_sharedsettingsfile) = False Then
                AddBrokenRule(DTEConnectionDataFieldNames.cs_sharedsettingsfile, "The specified shared settings file does not exist.")
            End If
        End If

        Select Case cs_oracletype
            Case OracleTypeOptions.Server
                If cs_server.Trim.Length = 0 Then
                    AddBrokenRule(DTEConnectionDataFieldNames.cs_server, "This field requires entry.")
                End If
            Case OracleTypeOptions.EnterpriseManager
                If cs_host.Trim.Length = 0 Then
                    AddBrokenRule(DTEConnectionDataFieldNames.cs_host, "This field requires entry.")
                End If
                Try
                    ' Int32.Parse throws on empty or non-numeric text, which sends the value to
                    ' the catch block and its separate message; "1521" passes, while "0" and
                    ' "70000" fail the range check.
                    If Int32.Parse(cs_port) < 1 OrElse Int32.Parse(cs_port) > 65000 Then
                        AddBrokenRule(DTEConnectionDataFieldNames.cs_port, "Invalid port number.  Enter a value between 1 and 65000.")
                    End If
                Catch ex As Exception
                    AddBrokenRule(DTEConnectionDataFieldNames.cs_port, "The port must be a numeric value between 1 and 65000.")
                End Try
                If cs_servicename.Trim.Length = 0 Then
                    AddBrokenRule(DTEConnectionDataFieldNames.cs_servicename, "This field requires entry.")
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Applies the same credential and shared-settings checks as OracleRules, and also requires a
    ''' database name.
    ''' </summary>
    Private Sub SQLServerRules()
        If cs_windowsauthentication = False Then
            If cs_username.Trim.Length = 0 Then
                AddBrokenRule(DTEConnectionDataFieldNames.cs_username, "This field requires entry when using SQL authentication.")
            End If
            If cs_password.Trim.Length = 0 Then
                AddBrokenRule(DTEConnectionDataFieldNames.cs_password, "This field requires entry when using SQL authentication.")
            End If
        End If

        If cs_sharedsettings = True Then
            If cs_sharedsettingsfile.Trim.Length = 0 Then
                AddBrokenRule(DTEConnectionDataFieldNames.cs_sharedsettingsfile, "This field requires entry when using Shared Settings.")
            End If
            If File.Exists(cs_sharedsettingsfile) = False Then
                AddBrokenRule(DTEConnectionDataFieldNames.cs_sharedsettingsfile, "The specified shared settings file does not exist.")
            End If
        End If

        If cs_initialcatalog.Trim.Length = 0 Then
            AddBrokenRule(DTEConnectionDataFieldNames.cs_initialcatalog, "A database name must be specified.")
        End If
    End Sub
    ''' <summary>
    ''' Skips credential checks and treats the initial catalog as a file path that must exist on
    ''' disk.
    ''' </summary>
    Private Sub OLEDBRules()
        If cs_sharedsettings = True Then
            If cs_sharedsettingsfile.Trim.Length = 0 Then
                AddBrokenRule(DTEConnectionDataFieldNames.cs_sharedsettingsfile, "This field requires entry when using Shared Settings.")
            End If
            If File.Exists(cs_sharedsettingsfile) = False Then
                AddBrokenRule(DTEConnectionDataFieldNames.cs_sharedsettingsfile, "The specified shared settings file does not exist.")
            End If
        End If

        If cs_initialcatalog.Trim.Length = 0 Then
            AddBrokenRule(DTEConnectionDataFieldNames.cs_initialcatalog, "A database must be specified.")
        End If

        If File.Exists(cs_initialcatalog) = False Then
            AddBrokenRule(DTEConnectionDataFieldNames.cs_initialcatalog, "The specified database cannot be located.")
        End If

    End Sub
    ''' <summary>
    ''' Takes the highest positive cs_pk and adds one, so keys 1, 4 and 9 give 10. When no row
    ''' matches, indexing (0) throws, the catch ignores it, and pk stays 1.
    ''' </summary>
    Private Function GetUniquePrimaryKey() As Integer
        Dim pk As Integer = 1

        Try
            pk = CType(CurrentDataTable.Select("cs_pk > 0", "cs_pk DESC")(0).Item("cs_pk"), Integer) + 1
        Catch ex As Exception

        End Try

        Return pk
    End Function
#End Region

End Class
End Namespace
