' Keeps a list of application keys, titles and descriptions in an XML file on disk, exposed
' through a typed business object. FillAll loads the file's AppData table into the object, and the
' key-based fill methods then narrow it with a filter string; SaveToXML swaps the object's own
' table into the data set FillAll kept and writes that set back to the file, so FillAll must run
' first. A shared constructor builds the field metadata and property descriptors once for every
' instance, and the base layer reads them through the overridden properties. New rows get the next
' free key, the current application key, an active flag and a timestamp. Title rules run on each
' row check, and switching the active row clears the flag on the other rows with the current
' application key.
Imports System.Collections.Generic
Imports VelmeNex.StrataFrame.Business
Imports VelmeNex.StrataFrame.Business.Utilities
Imports VelmeNex.StrataFrame.Security
Imports System.ComponentModel
Imports VelmeNex.StrataFrame.UI.Windows.Forms
Imports VelmeNex.StrataFrame.Application
Imports VelmeNex.StrataFrame.Xml
Imports System.IO

Namespace Data.BusinessObjects
    <System.ComponentModel.ToolboxItem(False)> _
    <VelmeNex.StrataFrame.Extensibility.HideFromExtensibility> _
    Public Class DbeApplicationData
        Inherits VelmeNex.StrataFrame.Business.BusinessLayer

#Region " Column Mapping "
        ''' <summary>
        ''' List all fields in the business object.
        ''' </summary>
        Public Enum DbeApplicationDataFieldNames
            app_pk
            app_key
            app_title
            app_desc
            app_activeconnection
            app_created
            ''' <summary>
            ''' CUSTOM_FIELD has no column, schema entry or property; it appears only in the field
            ''' enum dictionary, and the property descriptor rejects it.
            ''' </summary>
            CUSTOM_FIELD
        End Enum

#End Region
        <System.Diagnostics.DebuggerNonUserCode()> _
        Public Sub New()
            InitializeComponent()
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()> _
        Public Sub New(ByVal Container As System.ComponentModel.IContainer)
            ' Registers the object with the container so the container's disposal also disposes
            ' it; a Nothing container throws here before InitializeComponent runs.
            Container.Add(Me)
            InitializeComponent()
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' Owned components are released only on an explicit dispose, not during finalization,
            ' and the base cleanup always runs last.
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        Private components As System.ComponentModel.IContainer

        <System.Diagnostics.DebuggerNonUserCode()> _
         Private Sub InitializeComponent()
            Dim tString1 As VelmeNex.StrataFrame.Business.RequiredField = New VelmeNex.StrataFrame.Business.RequiredField
            Dim tString2 As VelmeNex.StrataFrame.Business.RequiredField = New VelmeNex.StrataFrame.Business.RequiredField
            Dim tString3 As VelmeNex.StrataFrame.Business.RequiredField = New VelmeNex.StrataFrame.Business.RequiredField

            'Primary Key Setting
            Me.PrimaryKeyIsAutoIncremented = False

            'Required Fields.
            tString1.FieldName = DbeApplicationDataFieldNames.app_key.ToString
            tString1.FieldType = System.Data.SqlDbType.Text

            tString2.FieldName = DbeApplicationDataFieldNames.app_title.ToString
            tString2.FieldType = System.Data.SqlDbType.Text

            tString3.FieldName = DbeApplicationDataFieldNames.app_desc.ToString
            tString3.FieldType = System.Data.SqlDbType.Text

            Me.RequiredFields.AddRange(New VelmeNex.StrataFrame.Business.RequiredField() {tString1, tString2, tString3})

        End Sub

        ''' <summary>
        ''' Gets the RequiredFieldsCollection for this business object.      
        ''' </summary>
        <System.ComponentModel.Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Overrides Property RequiredFields() As VelmeNex.StrataFrame.Business.RequiredFieldsCollection
            Get
                ' Pure pass-through to the base; the override only exists so the attributes above
                ' hide it in the designer and keep it out of generated designer code.
                Return MyBase.RequiredFields
            End Get
            Set(ByVal Value As VelmeNex.StrataFrame.Business.RequiredFieldsCollection)
                MyBase.RequiredFields = Value
            End Set
        End Property


        ''' <summary>
        ''' Gets the ParentRelationship for this business object.      
        ''' </summary>
        <System.ComponentModel.Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Overrides Property ParentRelationship() As VelmeNex.StrataFrame.Business.IBusinessParentRelationship
            Get
                ' Pass-through to the base for the same designer-hiding reason as RequiredFields.
                Return MyBase.ParentRelationship
            End Get
            Set(ByVal Value As VelmeNex.StrataFrame.Business.IBusinessParentRelationship)
                MyBase.ParentRelationship = Value
            End Set
        End Property
        Protected Overrides ReadOnly Property AllFieldNames() As String
            Get
                ' Bracketed column list in the same order as the enum, the table schema and
                ' _AllFieldsList; a new column must be added to all of them.
                Return "[app_pk],[app_key],[app_title],[app_desc],[app_activeconnection],[app_created]"
            End Get
        End Property
        ''' <summary>
        ''' Get.
        ''' </summary>
        Public Overrides ReadOnly Property Database() As String
            Get
                ' Named source for the base layer; the custom fill and save methods below read and
                ' write the XML file instead of going through it.
                Return "ConnectionData"
            End Get
        End Property

        ''' <summary>
        ''' Shared array handed out as is, so every instance and caller sees the same array object.
        ''' </summary>
        Private Shared _PrimaryKeyFields() As String = New String() {DbeApplicationDataFieldNames.app_pk.ToString}
        ''' <summary>
        ''' Get.
        ''' </summary>
        Public Overrides ReadOnly Property PrimaryKeyFields() As String()
            Get
                ' Returns by assigning to the property name, which the language treats as the
                ' return value.
                PrimaryKeyFields = _PrimaryKeyFields
            End Get
        End Property

        ''' <summary>
        ''' Get.
        ''' </summary>
        Public Overrides ReadOnly Property TableName() As String
            Get
                Return "ApplicationKeys"
            End Get
        End Property

        ''' <summary>
        ''' Get.
        ''' </summary>
        Public Overrides ReadOnly Property TableSchema() As String
            Get
                Return "dbo"
            End Get
        End Property


        ''' <summary>
        '''  Creates table schema.
        ''' </summary>
        Protected Overrides Function CreateTableSchema() As System.Data.DataColumn()
            ' Column types here match the property types and the shared FieldDescriptor entries:
            ' Int32 key, three strings, a Boolean flag and a DateTime.
            Return New DataColumn() {New DataColumn(DbeApplicationDataFieldNames.app_pk.ToString, GetType(System.Int32)), New DataColumn(DbeApplicationDataFieldNames.app_key.ToString, GetType(System.String)), New DataColumn(DbeApplicationDataFieldNames.app_title.ToString, GetType(System.String)), New DataColumn(DbeApplicationDataFieldNames.app_desc.ToString, GetType(System.String)), New DataColumn(DbeApplicationDataFieldNames.app_activeconnection.ToString, GetType(System.Boolean)), New DataColumn(DbeApplicationDataFieldNames.app_created.ToString, GetType(System.DateTime))}
        End Function

        ''' <summary>
        '''  Adds a broken rule.
        ''' </summary>
        Protected Overloads Sub AddBrokenRule(ByVal Field As DbeApplicationDataFieldNames, ByVal ErrorMessage As String)
            ' The enum overloads let rule code pass a typed field instead of a string; both
            ' forward straight to the base.
            MyBase.AddBrokenRule(Field, ErrorMessage)
        End Sub

        ''' <summary>
        '''  Adds a broken rule.
        ''' </summary>
        Protected Overloads Sub AddBrokenRule(ByVal FieldName As String, ByVal ErrorMessage As String)
            MyBase.AddBrokenRule(FieldName, ErrorMessage)
        End Sub
        ''' <summary>
        '''  Adds a broken rule.
        ''' </summary>
        Protected Overloads Sub AddBrokenRuleByKey(ByVal Field As DbeApplicationDataFieldNames, ByVal ErrorMessageKey As String)
            MyBase.AddBrokenRuleByKey(Field, ErrorMessageKey)
        End Sub

        ''' <summary>
        '''  Adds a broken rule.
        ''' </summary>
        Protected Overloads Sub AddBrokenRuleByKey(ByVal FieldName As String, ByVal ErrorMessageKey As String)
            MyBase.AddBrokenRuleByKey(FieldName, ErrorMessageKey)
        End Sub


        ''' <summary>
        ''' All shared metadata collections below are filled once in the shared constructor and
        ''' returned without copying, so a change through one instance shows in every instance.
        ''' </summary>
        Private Shared _AllFieldsList As List(Of String)
        ''' <summary>
        ''' Get Business Object fields.
        ''' </summary>
        Public Overrides ReadOnly Property AllFieldsList() As List(Of String)
            Get
                Return _AllFieldsList
            End Get
        End Property

        ''' <summary>
        ''' The three text fields are mapped as AnsiString, not String.
        ''' </summary>
        Private Shared _FieldDbTypes As Dictionary(Of String, System.Data.DbType)
        ''' <summary>
        ''' Get Business Object fields and their DbTypes.
        ''' </summary>
        Public Overrides ReadOnly Property FieldDbTypes() As Dictionary(Of String, System.Data.DbType)
            Get
                Return _FieldDbTypes
            End Get
        End Property

        Private Shared _FieldEnums As BusinessLayerFieldEnumDictionary
        ''' <summary>
        ''' Get Business Object fields and their corresponding Enums.
        ''' </summary>
        Public Overrides ReadOnly Property FieldEnums() As BusinessLayerFieldEnumDictionary
            Get
                Return _FieldEnums
            End Get
        End Property

        ''' <summary>
        ''' Per-field lengths from the shared constructor; app_desc is the only entry set to -1.
        ''' </summary>
        Private Shared _FieldLengths As Dictionary(Of String, Integer)
        ''' <summary>
        ''' Get Business Object fields and their lengths.
        ''' </summary>
        Public Overrides ReadOnly Property FieldLengths() As Dictionary(Of String, Integer)
            Get
                Return _FieldLengths
            End Get
        End Property

        ''' <summary>
        ''' Numeric type codes from the shared constructor; the three text fields share one code.
        ''' </summary>
        Private Shared _FieldNativeDbTypes As Dictionary(Of String, Integer)
        ''' <summary>
        ''' Get Business Object fields and their native DBtypes.
        ''' </summary>
        Public Overrides ReadOnly Property FieldNativeDbTypes() As Dictionary(Of String, Integer)
            Get
                Return _FieldNativeDbTypes
            End Get
        End Property

        ''' <summary>
        ''' Created empty in the shared constructor and never filled in this class.
        ''' </summary>
        Private Shared _FieldPermissionKeys As Dictionary(Of String, String)
        ''' <summary>
        ''' Get Business Object fields and their permission keys.
        ''' </summary>
        Public Overrides ReadOnly Property FieldPermissionKeys() As Dictionary(Of String, String)
            Get
                Return _FieldPermissionKeys
            End Get
        End Property

    <BusinessFieldDisplayInEditorAttribute(), Browsable(False), Description("Application PK"), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
   Public Property app_pk() As System.Int32
        Get
            ' Reads from the current row, so a row must be positioned; a DBNull value fails the
            ' Int32 conversion.
            Return CType(CurrentRow.Item(DbeApplicationDataFieldNames.app_pk.ToString), System.Int32)
        End Get
        Set(ByVal Value As System.Int32)
            CurrentRow.Item(DbeApplicationDataFieldNames.app_pk.ToString) = Value
        End Set
    End Property
    <BusinessFieldDisplayInEditorAttribute(), Browsable(False), Description("Application Key"), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
   Public Property app_key() As System.String
        Get
            Return CType(CurrentRow.Item(DbeApplicationDataFieldNames.app_key.ToString), System.String)
        End Get
        Set(ByVal Value As System.String)
            CurrentRow.Item(DbeApplicationDataFieldNames.app_key.ToString) = Value
        End Set
    End Property
    <BusinessFieldDisplayInEditorAttribute(), Browsable(False), Description("Application Title"), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
   Public Property app_title() As System.String
        Get
            Return CType(CurrentRow.Item(DbeApplicationDataFieldNames.app_title.ToString), System.String)
        End Get
        Set(ByVal Value As System.String)
            CurrentRow.Item(DbeApplicationDataFieldNames.app_title.ToString) = Value
        End Set
    End Property
    <BusinessFieldDisplayInEditorAttribute(), Browsable(False), Description("Application Description"), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
   Public Property app_desc() As System.String
        Get
            Return CType(CurrentRow.Item(DbeApplicationDataFieldNames.app_desc.ToString), System.String)
        End Get
        Set(ByVal Value As System.String)
            CurrentRow.Item(DbeApplicationDataFieldNames.app_desc.ToString) = Value
        End Set
    End Property
    <BusinessFieldDisplayInEditorAttribute(), Browsable(False), Description("Active Connection"), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
   Public Property app_activeconnection() As System.Boolean
        Get
            Return CType(CurrentRow.Item(DbeApplicationDataFieldNames.app_activeconnection.ToString), System.Boolean)
        End Get
        Set(ByVal Value As System.Boolean)
            CurrentRow.Item(DbeApplicationDataFieldNames.app_activeconnection.ToString) = Value
        End Set
    End Property
    <BusinessFieldDisplayInEditorAttribute(), Browsable(False), Description("Time Stamp"), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
   Public Property app_created() As System.DateTime
        Get
            ' As with app_pk, a DBNull value fails the DateTime conversion.
            Return CType(CurrentRow.Item(DbeApplicationDataFieldNames.app_created.ToString), System.DateTime)
        End Get
        Set(ByVal Value As System.DateTime)
            CurrentRow.Item(DbeApplicationDataFieldNames.app_created.ToString) = Value
        End Set
    End Property

        ''' <summary>
        ''' Gets field enum type for this business object.
        ''' </summary>
        Public Overrides Function GetFieldEnumType() As System.Type
            ' Lets the base layer map field names to this enum.
            Return GetType(DbeApplicationDataFieldNames)
        End Function

        ''' <summary>
        ''' Create new field security args object with the correct Enum
        ''' </summary>
        ''' <returns>CheckFieldSecurityEventArgs</returns>
        Protected Overrides Function CreateNewFieldSecurityEventArgs(ByVal Field As System.Enum, ByVal CustomField As String, ByVal PermissionKey As String, ByVal Perm As PermissionInfo) As CheckFieldSecurityEventArgsBase
            ' Wraps the field in args typed to this enum, which OnCheckFieldSecurity relies on
            ' when it casts them back.
            Return New CheckFieldSecurityEventArgs(Of DbeApplicationDataFieldNames)(Field, CustomField, PermissionKey, Perm)
        End Function

        ''' <summary>
        ''' CheckFieldSecurity event, with a field name specific enum.
        ''' </summary>
        Public Shadows Event CheckFieldSecurity(ByVal sender As System.Object, ByVal e As CheckFieldSecurityEventArgs(Of DbeApplicationDataFieldNames))

        ''' <summary>
        '''  Invokes the CheckFieldSecurity event.
        ''' </summary>
        Protected Overrides Sub OnCheckFieldSecurity(ByVal e As VelmeNex.StrataFrame.Business.CheckFieldSecurityEventArgsBase)
            ' The cast succeeds for args built by CreateNewFieldSecurityEventArgs; the Shadows
            ' event gives handlers the typed args instead of the base type.
            RaiseEvent CheckFieldSecurity(Me, CType(e, VelmeNex.StrataFrame.Business.CheckFieldSecurityEventArgs(Of DbeApplicationDataFieldNames)))
        End Sub

        ' Property descriptor objects used by the Custom Type Descriptor for TypeConverter / databind support.
        Private Shared _AreCustomDescriptorsEvaluated As Boolean = False
        Private Shared _PropertyDescriptors As PropertyDescriptorDictionary = New PropertyDescriptorDictionary(11)

        ''' <summary>
        ''' Runs once, before the type is first used, and fills every shared lookup; each key is the
        ''' enum member's name, because other members look fields up by ToString of the enum.
        ''' </summary>
        Shared Sub New()
            ' These descriptors back data binding and route through FieldDescriptor below.
            _PropertyDescriptors.Add("app_pk", New FieldDescriptor(DbeApplicationDataFieldNames.app_pk, GetType(System.Int32)))
            _PropertyDescriptors.Add("app_key", New FieldDescriptor(DbeApplicationDataFieldNames.app_key, GetType(System.String)))
            _PropertyDescriptors.Add("app_title", New FieldDescriptor(DbeApplicationDataFieldNames.app_title, GetType(System.String)))
            _PropertyDescriptors.Add("app_desc", New FieldDescriptor(DbeApplicationDataFieldNames.app_desc, GetType(System.String)))
            _PropertyDescriptors.Add("app_activeconnection", New FieldDescriptor(DbeApplicationDataFieldNames.app_activeconnection, GetType(System.Boolean)))
            _PropertyDescriptors.Add("app_created", New FieldDescriptor(DbeApplicationDataFieldNames.app_created, GetType(System.DateTime)))

            _AllFieldsList = New List(Of String)(6)
            _AllFieldsList.Add("app_pk")
            _AllFieldsList.Add("app_key")
            _AllFieldsList.Add("app_title")
            _AllFieldsList.Add("app_desc")
            _AllFieldsList.Add("app_activeconnection")
            _AllFieldsList.Add("app_created")

            _FieldDbTypes = New Dictionary(Of String, System.Data.DbType)(6)
            _FieldDbTypes.Add("app_pk", System.Data.DbType.Int32)
            _FieldDbTypes.Add("app_key", System.Data.DbType.AnsiString)
            _FieldDbTypes.Add("app_title", System.Data.DbType.AnsiString)
            _FieldDbTypes.Add("app_desc", System.Data.DbType.AnsiString)
            _FieldDbTypes.Add("app_activeconnection", System.Data.DbType.Boolean)
            _FieldDbTypes.Add("app_created", System.Data.DbType.DateTime)

            ' Seven entries rather than six, because CUSTOM_FIELD is included here but in no other
            ' lookup.
            _FieldEnums = New BusinessLayerFieldEnumDictionary(7)
            _FieldEnums.Add("app_pk", DbeApplicationDataFieldNames.app_pk)
            _FieldEnums.Add("app_key", DbeApplicationDataFieldNames.app_key)
            _FieldEnums.Add("app_title", DbeApplicationDataFieldNames.app_title)
            _FieldEnums.Add("app_desc", DbeApplicationDataFieldNames.app_desc)
            _FieldEnums.Add("app_activeconnection", DbeApplicationDataFieldNames.app_activeconnection)
            _FieldEnums.Add("app_created", DbeApplicationDataFieldNames.app_created)
            _FieldEnums.Add("CUSTOM_FIELD", DbeApplicationDataFieldNames.CUSTOM_FIELD)

            _FieldLengths = New Dictionary(Of String, Integer)(6)
            _FieldLengths.Add("app_pk", 4)
            _FieldLengths.Add("app_key", 256)
            _FieldLengths.Add("app_title", 512)
            _FieldLengths.Add("app_desc", -1)
            _FieldLengths.Add("app_activeconnection", 1)
            _FieldLengths.Add("app_created", 8)

            _FieldNativeDbTypes = New Dictionary(Of String, Integer)(6)
            _FieldNativeDbTypes.Add("app_pk", 8)
            _FieldNativeDbTypes.Add("app_key", 22)
            _FieldNativeDbTypes.Add("app_title", 22)
            _FieldNativeDbTypes.Add("app_desc", 22)
            _FieldNativeDbTypes.Add("app_activeconnection", 2)
            _FieldNativeDbTypes.Add("app_created", 4)

            _FieldPermissionKeys = New Dictionary(Of String, String)(6)
        End Sub

        ''' <summary>
        ''' Property descriptor used for binding: it reads and writes through the typed properties,
        ''' so binding gets the same conversions and row access as code.
        ''' </summary>
        Private Class FieldDescriptor : Inherits FieldPropertyDescriptor(Of DbeApplicationDataFieldNames)
            Private Shared _ComponentType As System.Type = GetType(DbeApplicationData)

            Public Sub New(ByVal field As DbeApplicationDataFieldNames, ByVal fieldType As System.Type)
                MyBase.New(field, fieldType)
            End Sub

            ''' <summary>
            ''' Selects the property from the descriptor's field; a component that is not a
            ''' DbeApplicationData fails the cast, and CUSTOM_FIELD falls to the exception.
            ''' </summary>
            Public Overrides Function GetValue(ByVal component As Object) As Object
                Select Case [Field]
                    Case DbeApplicationDataFieldNames.app_pk
                        Return CType(component, DbeApplicationData).app_pk
                    Case DbeApplicationDataFieldNames.app_key
                        Return CType(component, DbeApplicationData).app_key
                    Case DbeApplicationDataFieldNames.app_title
                        Return CType(component, DbeApplicationData).app_title
                    Case DbeApplicationDataFieldNames.app_desc
                        Return CType(component, DbeApplicationData).app_desc
                    Case DbeApplicationDataFieldNames.app_activeconnection
                        Return CType(component, DbeApplicationData).app_activeconnection
                    Case DbeApplicationDataFieldNames.app_created
                        Return CType(component, DbeApplicationData).app_created
                    Case Else
                        Throw New VelmeNex.StrataFrame.Business.BusinessLayerException("Field not supported.")
                End Select
            End Function

            ''' <summary>
            ''' The incoming value is converted with CType before assignment, so a bound string such
            ''' as "5" becomes the Int32 5 for app_pk; each branch returns at once so only one field
            ''' is set.
            ''' </summary>
            Public Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)
                Select Case [Field]
                    Case DbeApplicationDataFieldNames.app_pk
                        CType(component, DbeApplicationData).app_pk = CType(value, System.Int32)
                        Return
                    Case DbeApplicationDataFieldNames.app_key
                        CType(component, DbeApplicationData).app_key = CType(value, System.String)
                        Return
                    Case DbeApplicationDataFieldNames.app_title
                        CType(component, DbeApplicationData).app_title = CType(value, System.String)
                        Return
                    Case DbeApplicationDataFieldNames.app_desc
                        CType(component, DbeApplicationData).app_desc = CType(value, System.String)
                        Return
                    Case DbeApplicationDataFieldNames.app_activeconnection
                        CType(component, DbeApplicationData).app_activeconnection = CType(value, System.Boolean)
                        Return
                    Case DbeApplicationDataFieldNames.app_created
                        CType(component, DbeApplicationData).app_created = CType(value, System.DateTime)
                        Return
                    Case Else
                        Throw New VelmeNex.StrataFrame.Business.BusinessLayerException("Field not supported.")
                End Select
            End Sub
            ''' <summary>
            ''' Returns the type captured once in the shared field.
            ''' </summary>
            Public Overrides ReadOnly Property ComponentType() As System.Type
                Get
                    Return _ComponentType
                End Get
            End Property
        End Class

        ''' <summary>
        ''' Reading this property flips a shared flag. The first read by any instance returns False
        ''' and every later read returns True, so the base layer sees a first evaluation only once
        ''' per process.
        ''' </summary>
        Protected Overrides ReadOnly Property AreCustomDescriptorsEvaluated() As Boolean
            Get
                Dim WasAlreadyEvaluated As Boolean = _AreCustomDescriptorsEvaluated
                _AreCustomDescriptorsEvaluated = True
                Return WasAlreadyEvaluated
            End Get
        End Property

        ''' <summary>
        ''' The shared descriptor table built in the shared constructor.
        ''' </summary>
        Protected Overrides ReadOnly Property PropertyDescriptors() As VelmeNex.StrataFrame.Business.PropertyDescriptorDictionary
            Get
                Return _PropertyDescriptors
            End Get
        End Property

#Region " CUSTOM CODE - BEGIN "

        ''' <summary>
        ''' Holds the whole data set read from the file; only FillAll sets it, and SaveToXML writes
        ''' back into it.
        ''' </summary>
        Private _AppDataSet As DataSet

        Public Sub FillAll()
            _AppDataSet = OpenApplicationData()
            ' Replaces all rows in the object with the file's AppData table, so earlier unsaved
            ' changes in the object are dropped.
            Me.CopyDataFrom(_AppDataSet.Tables("AppData"), VelmeNex.StrataFrame.Business.BusinessCloneDataType.ClearAndFillFromCompleteTable)
        End Sub

        Public Sub FillByApplicationKey(ByVal ApplicationKey As String)
            FillAll()
            ' Reloads everything, then filters; for key abc the filter is app_key='abc'.
            Me.Filter = "app_key='" & ApplicationKey & "'"
        End Sub

        Public Sub FillWithActiveKey(ByVal ApplicationKey As String)
            FillAll()
            ' Same reload, with an extra condition; for key abc the filter is app_key='abc' AND
            ' app_activeconnection=1.
            Me.Filter = "app_key='" & ApplicationKey & "' AND app_activeconnection=1"
        End Sub

        Private Function OpenApplicationData() As DataSet
            ' Passes a fixed version string, the table name, the file path, a freshly built column
            ' list and a flag. CreateApplicationDataFile is called on every open, so its
            ' DateTime.Now default is taken at that moment.
            Return XmlBasics.OpenXmlFile("1.3.0.4", "AppData", GetAppDataLocation, CreateApplicationDataFile, True)
        End Function

        Private Function GetDataFolder() As String

            ' Creates the folder on first use so the later read and write have a place to go.
            If Not Directory.Exists(ConnectionManager.ConnectionDataFolder) Then
                Directory.CreateDirectory(ConnectionManager.ConnectionDataFolder)
            End If

            Return ConnectionManager.ConnectionDataFolder

        End Function

        Public Function GetAppDataLocation() As String
            ' Joined by plain concatenation, so the folder value must already end with a path
            ' separator; a folder of C:\Data\ yields C:\Data\AppKeys.dat.
            Return GetDataFolder() & "AppKeys.dat"
        End Function

        Private Function CreateApplicationDataFile() As List(Of DataColumn)

            ' Column defaults: 0 for the key, empty strings for the text, True for the active flag
            ' and the current time for the created stamp.
            Return New List(Of DataColumn) From _
                    {XmlBasics.CreateXmlDataColumn("app_pk", GetType(Integer), 0), _
                    XmlBasics.CreateXmlDataColumn("app_key", GetType(String), ""), _
                    XmlBasics.CreateXmlDataColumn("app_title", GetType(String), ""), _
                    XmlBasics.CreateXmlDataColumn("app_desc", GetType(String), ""), _
                    XmlBasics.CreateXmlDataColumn("app_activeconnection", GetType(Boolean), True), _
                    XmlBasics.CreateXmlDataColumn("app_created", GetType(DateTime), System.DateTime.Now)}

        End Function

        ''' <summary>
        ''' Changes only the loaded rows; SaveToXML must be called to write the change to the file.
        ''' </summary>
        Public Sub SetActiveConnection(ByVal ApplicationPK As Integer)

            ' The seek must come first, because DeactivateAllOtherLikeKeys reads app_pk from the
            ' current row to decide which row to keep.
            SeekToPrimaryKey(ApplicationPK)

            DeactivateAllOtherLikeKeys()

            app_activeconnection = True

        End Sub

        Public Sub SaveToXML(Optional ByVal DeactivateAllExceptCurrentRow As Boolean = True)

            ' Drops the table loaded from the file so the object's edited table can take its name
            ' in the set.
            _AppDataSet.Tables.Remove("AppData")
            ' A table saved before a later fill still belongs to that fill's data set.
            If CurrentDataTable.DataSet IsNot Nothing Then CurrentDataTable.DataSet.Tables.Remove(CurrentDataTable)

            ' Renamed so that the next OpenApplicationData finds it under the name it reads.
            CurrentDataTable.TableName = "AppData"

            ' A DataTable can belong to only one DataSet, which is why both removals above must
            ' happen before this add.
            _AppDataSet.Tables.Add(CurrentDataTable)

            If DeactivateAllExceptCurrentRow Then
                ' Runs on the table already attached, so the cleared flags are part of what gets
                ' written.
                DeactivateAllOtherLikeKeys()
            End If

            XmlBasics.WriteXmlFile(_AppDataSet, GetAppDataLocation, True)

            ' Marks rows unchanged only after the write; if the write throws, the edits stay
            ' pending.
            CurrentDataTable.AcceptChanges()

        End Sub

        Private Function HasDuplicateTitle() As Boolean
            ' The current row matches its own query, so the result counts as a duplicate only when
            ' more than one row matches. Single quotes in the title are doubled, so O'Brien is
            ' searched as O''Brien.
            Return (CurrentDataTable.Select("app_key='" & ConnectionManager.ApplicationKey & "' AND app_title='" & app_title.Replace("'", "''") & "'").Length > 1)
        End Function

        Private Sub DeactivateAllOtherLikeKeys()

            Dim ACurrentRow As DataRow
            ' Captured before the loop so the row to keep is fixed even if the current position
            ' moves.
            Dim tCurrentAppPK As Integer = app_pk

            ' Matches rows by the connection manager's application key, not the current row's
            ' app_key; the kept row's own flag is left unchanged here.
            For Each ACurrentRow In CurrentDataTable.Select("app_key='" & ConnectionManager.ApplicationKey & "'")
                If CInt(ACurrentRow.Item("app_pk")) <> tCurrentAppPK Then
                    ACurrentRow.Item("app_activeconnection") = False
                End If

            Next

        End Sub

        Private Sub DbeApplicationData_CheckRulesOnCurrentRow(ByVal e As VelmeNex.StrataFrame.Business.CheckRulesEventArgs) Handles Me.CheckRulesOnCurrentRow

            ' Trims before measuring, so " a " (length 1) fails and "ab" passes.
            If app_title.Trim.Length < 2 Then
                AddBrokenRule(DbeApplicationDataFieldNames.app_title, "The title length must be greater than two characters.")
            End If

            ' Both title rules can add a broken rule for the same field in one check.
            If HasDuplicateTitle() Then
                AddBrokenRule(DbeApplicationDataFieldNames.app_title, "This title is already in use for this application.")
            End If

        End Sub

        Private Sub DbeApplicationData_SetDefaultValues() Handles Me.SetDefaultValues

            ' Computed from rows already in the table, so the key is one above the highest key in
            ' the currently loaded data.
            app_pk = GetUniquePrimaryKey()
            ' Ties the new row to the application currently in use, which the duplicate check and
            ' deactivation also query.
            app_key = ConnectionManager.ApplicationKey
            app_activeconnection = True
            app_created = Date.Now

        End Sub

        Private Function GetUniquePrimaryKey() As Integer

            Dim tNewPK As Integer = 1

            Try
                ' Takes the largest positive key plus one; with keys 3, 7 and 5 the result is 8.
                ' Rows with a key of 0 or less are ignored.
                tNewPK = CInt(CurrentDataTable.Select("app_pk > 0", "app_pk DESC")(0).Item("app_pk")) + 1
            Catch ex As Exception

            End Try

            ' When no row has a positive key, indexing the empty result throws, the empty Catch
            ' swallows it, and the starting value 1 is returned.
            Return tNewPK

        End Function

#End Region

    End Class

End Namespace
