' Holds one row of shared connection settings and moves it between a business object and an XML
' file. The settings are data source kind, server, credentials, catalog, host, port, service name,
' a numeric type, a version and a creation stamp. A shared constructor builds per-field lookup
' tables and property descriptors so the base business layer can read and write the twelve fields
' by name. CreateNew or FillWithSharedSettings must run first: each loads the file into
' _SharedSettingsDataSet and copies its SharedSettings table into the object, and CreateNew then
' replaces the loaded rows with one fresh row. SaveToXML puts the object's own table back into
' that data set and writes it out.
Imports VelmeNex.StrataFrame.Business

Namespace Data.BusinessObjects
  Partial Public Class DbeSharedSettingsData

    ''' <summary>
    ''' Empty, so no field is listed as a key for this record.
    ''' </summary>
    Private Shared _PrimaryKeyFields As String() = New String() {}

    Public Event CheckFieldSecurity(ByVal sender As Object, ByVal e As VelmeNex.StrataFrame.Business.CheckFieldSecurityEventArgs(Of DbeSharedSettingsDataFieldNames))

    ''' <summary>
    ''' Narrows the base event args to the typed form and re-raises them as CheckFieldSecurity; the
    ''' CType throws InvalidCastException if the args are not CheckFieldSecurityEventArgs of this
    ''' field enum.
    ''' </summary>
    Protected Overrides Sub OnCheckFieldSecurity(ByVal e As CheckFieldSecurityEventArgsBase)
      RaiseEvent CheckFieldSecurity(Me, CType(e, CheckFieldSecurityEventArgs(Of DbeSharedSettingsDataFieldNames)))
    End Sub

#Region " PropertyDescriptors "

    ''' <summary>
    ''' Shared across all instances, so the first read of AreCustomDescriptorsEvaluated in the
    ''' process sees False and every later read sees True, whichever instance is asked.
    ''' </summary>
    Private Shared _AreCustomDescriptorsEvaluated As Boolean = False
    Private Shared _PropertyDescriptors As New PropertyDescriptorDictionary(17)

    ''' <summary>
    ''' Runs once per type before first use and fills the shared tables that the base layer looks up
    ''' by field name. Each table lists the same twelve columns in the same order, and _FieldEnums
    ''' adds a thirteenth entry, CUSTOM_FIELD, that has no descriptor. A field added to
    ''' CreateSharedSettingsFile needs a matching entry in each table and in both Select Case blocks
    ''' of FieldDescriptor.
    ''' </summary>
    Shared Sub New()
      _PropertyDescriptors.Add("ss_version", New FieldDescriptor(DbeSharedSettingsDataFieldNames.ss_version, GetType(System.String)))
      ' The descriptor exposes ss_datasourcetype as the DataSourceTypeOptions enum, while
      ' _FieldDbTypes and the XML column hold it as Int32.
      _PropertyDescriptors.Add("ss_datasourcetype", New FieldDescriptor(DbeSharedSettingsDataFieldNames.ss_datasourcetype, GetType(DataSourceTypeOptions)))
      _PropertyDescriptors.Add("ss_server", New FieldDescriptor(DbeSharedSettingsDataFieldNames.ss_server, GetType(System.String)))
      _PropertyDescriptors.Add("ss_windowsauthentication", New FieldDescriptor(DbeSharedSettingsDataFieldNames.ss_windowsauthentication, GetType(System.Boolean)))
      _PropertyDescriptors.Add("ss_username", New FieldDescriptor(DbeSharedSettingsDataFieldNames.ss_username, GetType(System.String)))
      _PropertyDescriptors.Add("ss_password", New FieldDescriptor(DbeSharedSettingsDataFieldNames.ss_password, GetType(System.String)))
      _PropertyDescriptors.Add("ss_initialcatalog", New FieldDescriptor(DbeSharedSettingsDataFieldNames.ss_initialcatalog, GetType(System.String)))
      _PropertyDescriptors.Add("ss_host", New FieldDescriptor(DbeSharedSettingsDataFieldNames.ss_host, GetType(System.String)))
      _PropertyDescriptors.Add("ss_port", New FieldDescriptor(DbeSharedSettingsDataFieldNames.ss_port, GetType(System.String)))
      _PropertyDescriptors.Add("ss_servicename", New FieldDescriptor(DbeSharedSettingsDataFieldNames.ss_servicename, GetType(System.String)))
      _PropertyDescriptors.Add("ss_oracletype", New FieldDescriptor(DbeSharedSettingsDataFieldNames.ss_oracletype, GetType(System.Int32)))
      _PropertyDescriptors.Add("ss_created", New FieldDescriptor(DbeSharedSettingsDataFieldNames.ss_created, GetType(System.DateTime)))
      _AllFieldsList = New List(Of String)(12)
      _AllFieldsList.Add("ss_version")
      _AllFieldsList.Add("ss_datasourcetype")
      _AllFieldsList.Add("ss_server")
      _AllFieldsList.Add("ss_windowsauthentication")
      _AllFieldsList.Add("ss_username")
      _AllFieldsList.Add("ss_password")
      _AllFieldsList.Add("ss_initialcatalog")
      _AllFieldsList.Add("ss_host")
      _AllFieldsList.Add("ss_port")
      _AllFieldsList.Add("ss_servicename")
      _AllFieldsList.Add("ss_oracletype")
      _AllFieldsList.Add("ss_created")
      _FieldDbTypes = New Dictionary(Of String, System.Data.DbType)(12)
      _FieldDbTypes.Add("ss_version", System.Data.DbType.AnsiString)
      _FieldDbTypes.Add("ss_datasourcetype", System.Data.DbType.Int32)
      _FieldDbTypes.Add("ss_server", System.Data.DbType.AnsiString)
      _FieldDbTypes.Add("ss_windowsauthentication", System.Data.DbType.Boolean)
      _FieldDbTypes.Add("ss_username", System.Data.DbType.AnsiString)
      _FieldDbTypes.Add("ss_password", System.Data.DbType.AnsiString)
      _FieldDbTypes.Add("ss_initialcatalog", System.Data.DbType.AnsiString)
      _FieldDbTypes.Add("ss_host", System.Data.DbType.AnsiString)
      _FieldDbTypes.Add("ss_port", System.Data.DbType.AnsiString)
      _FieldDbTypes.Add("ss_servicename", System.Data.DbType.AnsiString)
      _FieldDbTypes.Add("ss_oracletype", System.Data.DbType.Int32)
      _FieldDbTypes.Add("ss_created", System.Data.DbType.DateTime)
      _FieldEnums = New BusinessLayerFieldEnumDictionary(13)
      _FieldEnums.Add("ss_version", DbeSharedSettingsDataFieldNames.ss_version)
      _FieldEnums.Add("ss_datasourcetype", DbeSharedSettingsDataFieldNames.ss_datasourcetype)
      _FieldEnums.Add("ss_server", DbeSharedSettingsDataFieldNames.ss_server)
      _FieldEnums.Add("ss_windowsauthentication", DbeSharedSettingsDataFieldNames.ss_windowsauthentication)
      _FieldEnums.Add("ss_username", DbeSharedSettingsDataFieldNames.ss_username)
      _FieldEnums.Add("ss_password", DbeSharedSettingsDataFieldNames.ss_password)
      _FieldEnums.Add("ss_initialcatalog", DbeSharedSettingsDataFieldNames.ss_initialcatalog)
      _FieldEnums.Add("ss_host", DbeSharedSettingsDataFieldNames.ss_host)
      _FieldEnums.Add("ss_port", DbeSharedSettingsDataFieldNames.ss_port)
      _FieldEnums.Add("ss_servicename", DbeSharedSettingsDataFieldNames.ss_servicename)
      _FieldEnums.Add("ss_oracletype", DbeSharedSettingsDataFieldNames.ss_oracletype)
      _FieldEnums.Add("ss_created", DbeSharedSettingsDataFieldNames.ss_created)
      ' CUSTOM_FIELD can be resolved by name here, but FieldDescriptor falls to Case Else for it
      ' and throws.
      _FieldEnums.Add("CUSTOM_FIELD", DbeSharedSettingsDataFieldNames.CUSTOM_FIELD)
      _FieldLengths = New Dictionary(Of String, Integer)(12)
      ' ss_version's 256 leaves room for the 36-character GUID string written by the
      ' SetDefaultValues handler.
      _FieldLengths.Add("ss_version", 256)
      _FieldLengths.Add("ss_datasourcetype", 4)
      _FieldLengths.Add("ss_server", 512)
      _FieldLengths.Add("ss_windowsauthentication", 1)
      _FieldLengths.Add("ss_username", 256)
      _FieldLengths.Add("ss_password", 256)
      _FieldLengths.Add("ss_initialcatalog", -1)
      _FieldLengths.Add("ss_host", -1)
      _FieldLengths.Add("ss_port", 15)
      _FieldLengths.Add("ss_servicename", -1)
      _FieldLengths.Add("ss_oracletype", 4)
      _FieldLengths.Add("ss_created", 8)
      _FieldNativeDbTypes = New Dictionary(Of String, System.Int32)(12)
      _FieldNativeDbTypes.Add("ss_version", 22)
      _FieldNativeDbTypes.Add("ss_datasourcetype", 8)
      _FieldNativeDbTypes.Add("ss_server", 22)
      _FieldNativeDbTypes.Add("ss_windowsauthentication", 2)
      _FieldNativeDbTypes.Add("ss_username", 22)
      _FieldNativeDbTypes.Add("ss_password", 22)
      _FieldNativeDbTypes.Add("ss_initialcatalog", 22)
      _FieldNativeDbTypes.Add("ss_host", 22)
      _FieldNativeDbTypes.Add("ss_port", 22)
      _FieldNativeDbTypes.Add("ss_servicename", 22)
      _FieldNativeDbTypes.Add("ss_oracletype", 8)
      _FieldNativeDbTypes.Add("ss_created", 4)
      ' Created empty, so no field has a permission key.
      _FieldPermissionKeys = New Dictionary(Of String, String)(12)
    End Sub

    ''' <summary>
    ''' Read-and-set: returns the previous flag and stores True, so the first read returns False and
    ''' the second and every later read return True.
    ''' </summary>
    Protected Overrides ReadOnly Property AreCustomDescriptorsEvaluated() As Boolean
      Get
        Dim evaluated As Boolean = _AreCustomDescriptorsEvaluated
        _AreCustomDescriptorsEvaluated = True
        Return evaluated
      End Get
    End Property

    ''' <summary>
    ''' Every instance returns the same shared dictionary built by the shared constructor.
    ''' </summary>
    Protected Overrides ReadOnly Property PropertyDescriptors() As PropertyDescriptorDictionary
      Get
        Return _PropertyDescriptors
      End Get
    End Property

    ''' <summary>
    ''' Each instance is bound to one field enum value and routes reads and writes to the matching
    ''' typed property of a DbeSharedSettingsData.
    ''' </summary>
    Private Class FieldDescriptor
      Inherits VelmeNex.StrataFrame.Business.FieldPropertyDescriptor(Of DbeSharedSettingsDataFieldNames)

      Private Shared _ComponentType As System.Type = GetType(DbeSharedSettingsData)

      Public Sub New(ByVal field As DbeSharedSettingsDataFieldNames, ByVal fieldType As System.Type)
        MyBase.New(field, fieldType)
      End Sub

      ''' <summary>
      ''' Switches on the field this descriptor was built for and reads that property, boxing value
      ''' types such as Boolean and DateTime. A component of another type fails the CType with
      ''' InvalidCastException, and any field outside the twelve, such as CUSTOM_FIELD, throws
      ''' BusinessLayerException.
      ''' </summary>
      Public Overrides Function GetValue(ByVal component As Object) As Object
        Dim value As Object
        Select Case MyBase.Field
          Case DbeSharedSettingsDataFieldNames.ss_version
            value = CType(component, DbeSharedSettingsData).ss_version
          Case DbeSharedSettingsDataFieldNames.ss_datasourcetype
            value = CType(component, DbeSharedSettingsData).ss_datasourcetype
          Case DbeSharedSettingsDataFieldNames.ss_server
            value = CType(component, DbeSharedSettingsData).ss_server
          Case DbeSharedSettingsDataFieldNames.ss_windowsauthentication
            value = CType(component, DbeSharedSettingsData).ss_windowsauthentication
          Case DbeSharedSettingsDataFieldNames.ss_username
            value = CType(component, DbeSharedSettingsData).ss_username
          Case DbeSharedSettingsDataFieldNames.ss_password
            value = CType(component, DbeSharedSettingsData).ss_password
          Case DbeSharedSettingsDataFieldNames.ss_initialcatalog
            value = CType(component, DbeSharedSettingsData).ss_initialcatalog
          Case DbeSharedSettingsDataFieldNames.ss_host
            value = CType(component, DbeSharedSettingsData).ss_host
          Case DbeSharedSettingsDataFieldNames.ss_port
            value = CType(component, DbeSharedSettingsData).ss_port
          Case DbeSharedSettingsDataFieldNames.ss_servicename
            value = CType(component, DbeSharedSettingsData).ss_servicename
          Case DbeSharedSettingsDataFieldNames.ss_oracletype
            value = CType(component, DbeSharedSettingsData).ss_oracletype
          Case DbeSharedSettingsDataFieldNames.ss_created
            value = CType(component, DbeSharedSettingsData).ss_created
          Case Else
            Throw New BusinessLayerException("Field not supported.")
        End Select
        Return value
      End Function

      ''' <summary>
      ''' Mirror of GetValue. The value is converted with CType to the field's declared type, so
      ''' Nothing becomes False for ss_windowsauthentication, 0 for ss_oracletype and
      ''' DateTime.MinValue for ss_created; a value that cannot convert throws.
      ''' </summary>
      Public Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)
        Select Case MyBase.Field
          Case DbeSharedSettingsDataFieldNames.ss_version
            CType(component, DbeSharedSettingsData).ss_version = CType(value, System.String)
          Case DbeSharedSettingsDataFieldNames.ss_datasourcetype
            CType(component, DbeSharedSettingsData).ss_datasourcetype = CType(value, DataSourceTypeOptions)
          Case DbeSharedSettingsDataFieldNames.ss_server
            CType(component, DbeSharedSettingsData).ss_server = CType(value, System.String)
          Case DbeSharedSettingsDataFieldNames.ss_windowsauthentication
            CType(component, DbeSharedSettingsData).ss_windowsauthentication = CType(value, System.Boolean)
          Case DbeSharedSettingsDataFieldNames.ss_username
            CType(component, DbeSharedSettingsData).ss_username = CType(value, System.String)
          Case DbeSharedSettingsDataFieldNames.ss_password
            CType(component, DbeSharedSettingsData).ss_password = CType(value, System.String)
          Case DbeSharedSettingsDataFieldNames.ss_initialcatalog
            CType(component, DbeSharedSettingsData).ss_initialcatalog = CType(value, System.String)
          Case DbeSharedSettingsDataFieldNames.ss_host
            CType(component, DbeSharedSettingsData).ss_host = CType(value, System.String)
          Case DbeSharedSettingsDataFieldNames.ss_port
            CType(component, DbeSharedSettingsData).ss_port = CType(value, System.String)
          Case DbeSharedSettingsDataFieldNames.ss_servicename
            CType(component, DbeSharedSettingsData).ss_servicename = CType(value, System.String)
          Case DbeSharedSettingsDataFieldNames.ss_oracletype
            CType(component, DbeSharedSettingsData).ss_oracletype = CType(value, System.Int32)
          Case DbeSharedSettingsDataFieldNames.ss_created
            CType(component, DbeSharedSettingsData).ss_created = CType(value, System.DateTime)
          Case Else
            Throw New BusinessLayerException("Field not supported.")
        End Select
      End Sub

      ''' <summary>
      ''' Every descriptor reports the one shared type, DbeSharedSettingsData.
      ''' </summary>
      Public Overrides ReadOnly Property ComponentType() As System.Type
        Get
          Return _ComponentType
        End Get
      End Property

    End Class

#End Region

#Region "Shared Settings File"

    ''' <summary>
    ''' Set by CreateNew and FillWithSharedSettings; SaveToXML dereferences it, so one of those must
    ''' run before saving.
    ''' </summary>
    Private _SharedSettingsDataSet As DataSet
    ''' <summary>
    ''' Records the path last opened; SaveToXML writes to its own argument instead, so a save can
    ''' target a different file.
    ''' </summary>
    Private _FilePath As String = ""

    ''' <summary>
    ''' Opens the file at the given path, and creates it if absent, so the object takes its table
    ''' layout; it then leaves one new row as the only row.
    ''' </summary>
    Public Sub CreateNew(ByVal PathAndFileName As String)
      _FilePath = PathAndFileName
      _SharedSettingsDataSet = OpenSharedSettingsData(PathAndFileName)
      CopyDataFrom(_SharedSettingsDataSet.Tables("SharedSettings"), BusinessCloneDataType.ClearAndFillFromDefaultView)
      ' Copying first gives the object the file's columns; Clear then drops the copied rows so the
      ' row added by NewRow is the only one. The SetDefaultValues handler below stamps that row
      ' when the base raises the event.
      Clear()
      MyBase.NewRow()
    End Sub

    ''' <summary>
    ''' Loads the stored settings rows as the object's current data without adding a row.
    ''' </summary>
    Public Sub FillWithSharedSettings(ByVal PathAndFileName As String)
      _FilePath = PathAndFileName
      _SharedSettingsDataSet = OpenSharedSettingsData(_FilePath)
      CopyDataFrom(_SharedSettingsDataSet.Tables("SharedSettings"), BusinessCloneDataType.ClearAndFillFromDefaultView)
    End Sub

    ''' <summary>
    ''' Opens the file into an in-memory data set under the table name SharedSettings, passing the
    ''' expected columns and their defaults from CreateSharedSettingsFile.
    ''' </summary>
    Public Function OpenSharedSettingsData(ByVal PathAndFileName As String) As DataSet
      Return VelmeNex.StrataFrame.Xml.XmlBasics.OpenXmlFileInMemory("SharedSettings", PathAndFileName, CreateSharedSettingsFile(), True)
    End Function

    ''' <summary>
    ''' Unlike OpenSharedSettingsData, passes no table name or column list, only the path.
    ''' </summary>
    Public Function OpenSharedSettingsDataNoConversion(ByVal PathAndFileName As String) As DataSet
      Return VelmeNex.StrataFrame.Xml.XmlBasics.OpenXmlFileWithNoVersionConversion(PathAndFileName, True)
    End Function

    ''' <summary>
    ''' Builds the expected column layout with defaults: empty strings for text, 0 for the two
    ''' integer fields and True for ss_windowsauthentication. ss_created defaults to the current
    ''' time, read each time the list is built.
    ''' </summary>
    Private Function CreateSharedSettingsFile() As List(Of System.Data.DataColumn)
      Dim Cols As New List(Of System.Data.DataColumn)
      Cols.Add(VelmeNex.StrataFrame.Xml.XmlBasics.CreateXmlDataColumn("ss_version", GetType(String), ""))
      Cols.Add(VelmeNex.StrataFrame.Xml.XmlBasics.CreateXmlDataColumn("ss_datasourcetype", GetType(Int32), 0))
      Cols.Add(VelmeNex.StrataFrame.Xml.XmlBasics.CreateXmlDataColumn("ss_server", GetType(String), ""))
      Cols.Add(VelmeNex.StrataFrame.Xml.XmlBasics.CreateXmlDataColumn("ss_windowsauthentication", GetType(Boolean), True))
      Cols.Add(VelmeNex.StrataFrame.Xml.XmlBasics.CreateXmlDataColumn("ss_username", GetType(String), ""))
      Cols.Add(VelmeNex.StrataFrame.Xml.XmlBasics.CreateXmlDataColumn("ss_password", GetType(String), ""))
      Cols.Add(VelmeNex.StrataFrame.Xml.XmlBasics.CreateXmlDataColumn("ss_initialcatalog", GetType(String), ""))
      Cols.Add(VelmeNex.StrataFrame.Xml.XmlBasics.CreateXmlDataColumn("ss_host", GetType(String), ""))
      Cols.Add(VelmeNex.StrataFrame.Xml.XmlBasics.CreateXmlDataColumn("ss_port", GetType(String), ""))
      Cols.Add(VelmeNex.StrataFrame.Xml.XmlBasics.CreateXmlDataColumn("ss_servicename", GetType(String), ""))
      Cols.Add(VelmeNex.StrataFrame.Xml.XmlBasics.CreateXmlDataColumn("ss_oracletype", GetType(Int32), 0))
      Cols.Add(VelmeNex.StrataFrame.Xml.XmlBasics.CreateXmlDataColumn("ss_created", GetType(DateTime), DateTime.Now))
      Return Cols
    End Function

    ''' <summary>
    ''' Replaces the loaded SharedSettings table in _SharedSettingsDataSet with the object's own
    ''' table and writes the whole data set to PathAndFileName. It then accepts changes so the
    ''' current rows count as unchanged.
    ''' </summary>
    Public Sub SaveToXML(ByVal PathAndFileName As String)
      ' Removing the old table frees the name SharedSettings. On a repeat save after the same
      ' fill, this removes the current table itself, which leaves its DataSet Nothing for the next
      ' check.
      _SharedSettingsDataSet.Tables.Remove("SharedSettings")
      ' A table saved before a later fill still belongs to that fill's data set.
      If CurrentDataTable.DataSet IsNot Nothing Then CurrentDataTable.DataSet.Tables.Remove(CurrentDataTable)
      ' The rename makes the written XML use the table name that OpenSharedSettingsData reads
      ' back.
      Me.CurrentDataTable.TableName = "SharedSettings"
      ' A DataTable can belong to only one DataSet, so this Add depends on the detach above.
      _SharedSettingsDataSet.Tables.Add(Me.CurrentDataTable)
      VelmeNex.StrataFrame.Xml.XmlBasics.WriteXmlFile(_SharedSettingsDataSet, PathAndFileName, True)
      ' Runs only after WriteXmlFile returns; if the write throws, pending row changes stay
      ' marked.
      Me.CurrentDataTable.AcceptChanges()
    End Sub

    Private Sub DbeSharedSettingsData_CheckRulesOnCurrentRow(ByVal e As VelmeNex.StrataFrame.Business.CheckRulesEventArgs) Handles Me.CheckRulesOnCurrentRow
    End Sub

    ''' <summary>
    ''' Stamps each new row with a fresh GUID string as ss_version and the current time as
    ''' ss_created, replacing whatever the row held for them.
    ''' </summary>
    Private Sub DbeSharedSettingsData_SetDefaultValues() Handles Me.SetDefaultValues
      ss_version = Guid.NewGuid.ToString()
      ss_created = DateTime.Now
    End Sub


#End Region

  End Class

End Namespace
