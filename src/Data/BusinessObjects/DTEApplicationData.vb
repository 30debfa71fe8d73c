' Keeps application-key records (primary key, application key, title, description, active flag,
' creation time) in a business object whose rows come from an XML file under the common
' application data folder, not from a database query. FillAll opens that file into a held DataSet
' and copies its "AppData" table into the object. FillByApplicationKey and FillWithActiveKey load
' everything and then set a filter. SaveToXML puts the edited table back into that same DataSet
' and writes the file, so FillAll must run before any save. A shared constructor builds the field
' metadata and property descriptors once for all instances. Event handlers for default values and
' rule checks, together with DeactivateAllOtherLikeKeys, work to leave one active row for the key
' held in ConnectionManager.ApplicationKey.
Imports System.ComponentModel
Imports VelmeNex.StrataFrame.UI.Windows.Forms
Imports VelmeNex.StrataFrame.Business

Namespace Data.BusinessObjects
''' <summary>
''' The attributes keep this component off the designer toolbox and out of extensibility listings.
''' </summary>
<Extensibility.HideFromExtensibility(), ToolboxItem(False)> _
Public Class DTEApplicationData
    Inherits BusinessLayer

#Region " Component Designer generated code "

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        ' The base class has to be built before InitializeComponent runs, because that method adds
        ' to the RequiredFields collection the base class supplies.
        MyBase.new()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        ' The component is added to the container before it is initialized, so disposing the
        ' container also disposes this object.
        MyBase.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)


        'This call is required by the Component Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    'Component Overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Owned components are released only on an explicit Dispose, not during finalization. The
        ' base Dispose below runs in both cases.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If


        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    <System.Diagnostics.DebuggerNonUserCode()> Private Sub InitializeComponent()
		Dim Req_app_key As New RequiredField()
		Dim Req_app_title As New RequiredField()
		Dim Req_app_desc As New RequiredField()

		Me.PrimaryKeyIsAutoIncremented = False

        '
        'Req_app_key
        '
		Req_app_key.FieldName = "app_key"
		Req_app_key.FieldType = System.Data.SqlDbType.Text

        '
        'Req_app_title
        '
		Req_app_title.FieldName = "app_title"
		Req_app_title.FieldType = System.Data.SqlDbType.Text

        '
        'Req_app_desc
        '
		Req_app_desc.FieldName = "app_desc"
		Req_app_desc.FieldType = System.Data.SqlDbType.Text

        '
        'DTEApplicationData
        '
        Me.RequiredFields.AddRange(New RequiredField() {Req_app_key, Req_app_title, Req_app_desc})

	End Sub

#End Region

#Region " BusinessLayer Property Overrides "
	''' <summary>
	''' Forwards to the base collection. The attributes hide it from the property grid and from
	''' designer serialization, so only the three required fields set in InitializeComponent apply.
	''' </summary>
	<System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> Public Overrides Property RequiredFields() As VelmeNex.StrataFrame.Business.RequiredFieldsCollection
		Get
			Return MyBase.RequiredFields
		End Get
		Set(ByVal Value As VelmeNex.StrataFrame.Business.RequiredFieldsCollection)
			MyBase.RequiredFields = Value
		End Set
	End Property

    ''' <summary>
    ''' Same pass-through and designer hiding as RequiredFields.
    ''' </summary>
    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> Public Overrides Property ParentRelationship() As VelmeNex.StrataFrame.Business.IBusinessParentRelationship
        Get
            Return MyBase.ParentRelationship
        End Get
        Set(ByVal Value As VelmeNex.StrataFrame.Business.IBusinessParentRelationship)
            MyBase.ParentRelationship = Value
        End Set
    End Property

#End Region

#Region " CoreDataIO Implementations "

    ''' <summary>
    ''' The six bracketed columns are in the same order as CreateTableSchema and _AllFieldsList. A
    ''' new column has to be added in all three places, and in the enum.
    ''' </summary>
    Protected Overrides ReadOnly Property AllFieldNames() As String
        Get
            Return "[app_pk],[app_key],[app_title],[app_desc],[app_activeconnection],[app_created]"
        End Get
    End Property

    ''' <summary>
    ''' Data source name reported to the base class. The Fill methods in this class read the XML
    ''' file instead.
    ''' </summary>
    Public Overrides ReadOnly Property Database() As String
        Get
            Return "ConnectionData"
        End Get
    End Property

    ''' <summary>
    ''' app_pk is the only key column. Because PrimaryKeyIsAutoIncremented is False,
    ''' GetUniquePrimaryKey supplies its values.
    ''' </summary>
    Private _PrimaryKeyFields() As String = {"app_pk"}
    Public Overrides ReadOnly Property PrimaryKeyFields() As String()
        Get
            Return _PrimaryKeyFields
        End Get
    End Property

    Public Overrides ReadOnly Property TableName() As String
        Get
            Return "ApplicationKeys"
        End Get
    End Property

    Public Overrides ReadOnly Property TableSchema() As String
        Get
            Return "dbo"
        End Get
    End Property
    ''' <summary>
    ''' New DataColumn(5) makes six slots, 0 through 5, because a VB array size is its upper bound.
    ''' Each column type must match the cast used in the matching property.
    ''' </summary>
    Protected Overrides Function CreateTableSchema() As DataColumn()
        'Increment as required by number of fields, use this to speed up the loading process of the data.
        CreateTableSchema = New DataColumn(5) {}
        CreateTableSchema(0) = New DataColumn("app_pk", GetType(Integer))
        CreateTableSchema(1) = New DataColumn("app_key", GetType(String))
        CreateTableSchema(2) = New DataColumn("app_title", GetType(String))
        CreateTableSchema(3) = New DataColumn("app_desc", GetType(String))
        CreateTableSchema(4) = New DataColumn("app_activeconnection", GetType(Boolean))
        CreateTableSchema(5) = New DataColumn("app_created", GetType(System.DateTime))
    End Function

#End Region

#Region " Business Rules "

    ''' <summary>
    ''' Rule code can pass the typed field enum; the String overload below takes a raw column name.
    ''' Both only forward to the base class.
    ''' </summary>
    Protected Sub AddBrokenRule(ByVal Field As DTEApplicationData.DTEApplicationDataFieldNames, ByVal ErrorMessage As String)
        MyBase.AddBrokenRule(Field, ErrorMessage)
    End Sub

    Protected Sub AddBrokenRule(ByVal FieldName As String, ByVal ErrorMessage As String)
        MyBase.AddBrokenRule(FieldName, ErrorMessage)
    End Sub

    ''' <summary>
    ''' The ByKey overloads take a message key rather than message text.
    ''' </summary>
    Protected Sub AddBrokenRuleByKey(ByVal Field As DTEApplicationData.DTEApplicationDataFieldNames, ByVal ErrorMessageKey As String)
        MyBase.AddBrokenRuleByKey(Field, ErrorMessageKey)
    End Sub

    Protected Sub AddBrokenRuleByKey(ByVal FieldName As String, ByVal ErrorMessageKey As String)
        MyBase.AddBrokenRuleByKey(FieldName, ErrorMessageKey)
    End Sub

#End Region

#Region " Type Safe Enumerations and Fields "
    ''' <summary>
    ''' Shared field. Shared Sub New fills it once, and every instance returns the same list, so
    ''' changing it affects all instances.
    ''' </summary>
    Private Shared _AllFieldsList As List(Of String)
    Public Overrides ReadOnly Property AllFieldsList() As System.Collections.Generic.List(Of String)
        Get
            Return _AllFieldsList
        End Get
    End Property
    Private Shared _FieldDbTypes As Dictionary(Of String, System.Data.DbType)
    Public Overrides ReadOnly Property FieldDbTypes() As System.Collections.Generic.Dictionary(Of String, System.Data.DbType)
        Get
            Return _FieldDbTypes
        End Get
    End Property
    ''' <summary>
    ''' Unlike the other maps, this one also holds CUSTOM_FIELD, so it has seven entries against
    ''' six.
    ''' </summary>
    Private Shared _FieldEnums As BusinessLayerFieldEnumDictionary
    Public Overrides ReadOnly Property FieldEnums() As VelmeNex.StrataFrame.Business.BusinessLayerFieldEnumDictionary
        Get
            Return _FieldEnums
        End Get
    End Property
    Private Shared _FieldLengths As Dictionary(Of String, Integer)
    Public Overrides ReadOnly Property FieldLengths() As System.Collections.Generic.Dictionary(Of String, Integer)
        Get
            Return _FieldLengths
        End Get
    End Property
    Private Shared _FieldNativeDbTypes As Dictionary(Of String, Integer)
    Public Overrides ReadOnly Property FieldNativeDbTypes() As System.Collections.Generic.Dictionary(Of String, Integer)
        Get
            Return _FieldNativeDbTypes
        End Get
    End Property

    ''' <summary>
    ''' Members follow the column order. CUSTOM_FIELD has no column behind it.
    ''' </summary>
    Public Enum DTEApplicationDataFieldNames
        app_pk
        app_key
        app_title
        app_desc
        app_activeconnection
        app_created
        CUSTOM_FIELD
    End Enum

    ' Properties mapped to table fields
	<System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
	 BusinessFieldDisplayInEditor(), _
	 System.ComponentModel.Description("Application PK"), _
	 System.ComponentModel.Browsable(False)> _
	Public Property app_pk() As Integer
		Get
			' A deleted DataRow throws if its current version is read, so the getter falls back to
			' the Original version. A row deleted after loading with app_pk 3 still reports 3.
			If CurrentRow.RowState = DataRowState.Deleted Then
				Return CType(CurrentRow("app_pk", DataRowVersion.Original), Integer)
			Else
				Return CType(CurrentRow("app_pk"), Integer)
			End If
		End Get
		Set(ByVal Value As Integer)
			' The setter writes the current version only, so setting a field on a deleted row
			' throws.
			CurrentRow("app_pk") = Value
		End Set
	End Property


	<System.ComponentModel.Description("Application Key"), _
	 System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
	 System.ComponentModel.Browsable(False), _
	 BusinessFieldDisplayInEditor()> _
	Public Property app_key() As String
		Get
			' Same deleted-row fallback as app_pk.
			If CurrentRow.RowState = DataRowState.Deleted Then
				Return CType(CurrentRow("app_key", DataRowVersion.Original), String)
			Else
				Return CType(CurrentRow("app_key"), String)
			End If
		End Get
		Set(ByVal Value As String)
			CurrentRow("app_key") = Value
		End Set
	End Property


	<BusinessFieldDisplayInEditor(), _
	 System.ComponentModel.Description("Application Title"), _
	 System.ComponentModel.Browsable(False), _
	 System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
	Public Property app_title() As String
		Get
			If CurrentRow.RowState = DataRowState.Deleted Then
				Return CType(CurrentRow("app_title", DataRowVersion.Original), String)
			Else
				Return CType(CurrentRow("app_title"), String)
			End If
		End Get
		Set(ByVal Value As String)
			CurrentRow("app_title") = Value
		End Set
	End Property


	<BusinessFieldDisplayInEditor(), _
	 System.ComponentModel.Description("Application Description"), _
	 System.ComponentModel.Browsable(False), _
	 System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
	Public Property app_desc() As String
		Get
			If CurrentRow.RowState = DataRowState.Deleted Then
				Return CType(CurrentRow("app_desc", DataRowVersion.Original), String)
			Else
				Return CType(CurrentRow("app_desc"), String)
			End If
		End Get
		Set(ByVal Value As String)
			CurrentRow("app_desc") = Value
		End Set
	End Property


	<System.ComponentModel.Browsable(False), _
	 System.ComponentModel.Description("Active Connection"), _
	 BusinessFieldDisplayInEditor(), _
	 System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
	Public Property app_activeconnection() As Boolean
		Get
			If CurrentRow.RowState = DataRowState.Deleted Then
				Return CType(CurrentRow("app_activeconnection", DataRowVersion.Original), Boolean)
			Else
				Return CType(CurrentRow("app_activeconnection"), Boolean)
			End If
		End Get
		Set(ByVal Value As Boolean)
			' SetActiveConnection sets this only after DeactivateAllOtherLikeKeys has cleared the
			' flag on the other rows.
			CurrentRow("app_activeconnection") = Value
		End Set
	End Property


	<System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
	 BusinessFieldDisplayInEditor(), _
	 System.ComponentModel.Description("Time Stamp"), _
	 System.ComponentModel.Browsable(False)> _
	Public Property app_created() As System.DateTime
		Get
			If CurrentRow.RowState = DataRowState.Deleted Then
				Return CType(CurrentRow("app_created", DataRowVersion.Original), System.DateTime)
			Else
				Return CType(CurrentRow("app_created"), System.DateTime)
			End If
		End Get
		Set(ByVal Value As System.DateTime)
			' SetDefaultValues stamps this with the local time when a new row is created.
			CurrentRow("app_created") = Value
		End Set
	End Property


#End Region

#Region " Business Field Security "

    ''' <summary>
    ''' Shadows the base event so handlers get typed args with FieldToCheck.
    ''' </summary>
    Public Shadows Event CheckFieldSecurity(ByVal e As DTEApplicationData.CheckDTEApplicationDataFieldSecurityEventArgs)

    ''' <summary>
    ''' Gives the base class the enum it uses to map field names to DTEApplicationDataFieldNames
    ''' values.
    ''' </summary>
    Public Overrides Function GetFieldEnumType() As System.Type
        Return GetType(DTEApplicationDataFieldNames)
    End Function

    ''' <summary>
    ''' Reports the args type to the base class. The cast in RaiseCheckFieldSecurityEvent expects an
    ''' instance of exactly this type.
    ''' </summary>
    Public Overrides Function GetFieldSecurityEventArgsType() As System.Type
        Return GetType(CheckDTEApplicationDataFieldSecurityEventArgs)
    End Function

    Protected Overrides Sub RaiseCheckFieldSecurityEvent(ByVal e As VelmeNex.StrataFrame.Business.CheckFieldSecurityEventArgs)
        ' CType throws InvalidCastException if the base class passes args of any other type.
        RaiseEvent CheckFieldSecurity(CType(e, CheckDTEApplicationDataFieldSecurityEventArgs))
    End Sub

    Public Class CheckDTEApplicationDataFieldSecurityEventArgs
        Inherits VelmeNex.StrataFrame.Business.CheckFieldSecurityEventArgs

        Public ReadOnly Property FieldToCheck() As DTEApplicationDataFieldNames
            Get
                ' Converts the base class's Field to this class's enum, so handlers can compare it
                ' with members like app_title.
                Return CType(Field, DTEApplicationDataFieldNames)
            End Get
        End Property
    End Class
#End Region

#Region " PropertyDescriptors "
    ''' <summary>
    ''' Shared across all instances. The AreCustomDescriptorsEvaluated getter reads it and then sets
    ''' it.
    ''' </summary>
    Private Shared _AreCustomDescriptorsEvaluated As Boolean = False
    Private Shared _PropertyDescriptors As PropertyDescriptorDictionary
    Private Shared _ComponentType As Type = GetType(DTEApplicationData)

    ''' <summary>
    ''' Runs once, before the type is first used. Every key must match the column names in
    ''' CreateTableSchema exactly, since lookups go by these strings.
    ''' </summary>
    Shared Sub New()
		' 11 is only the starting capacity; six descriptors are added.
		_PropertyDescriptors = New Business.PropertyDescriptorDictionary(11)
		_PropertyDescriptors.Add("app_pk", New Field_app_pk_Descriptor())
		_PropertyDescriptors.Add("app_key", New Field_app_key_Descriptor())
		_PropertyDescriptors.Add("app_title", New Field_app_title_Descriptor())
		_PropertyDescriptors.Add("app_desc", New Field_app_desc_Descriptor())
		_PropertyDescriptors.Add("app_activeconnection", New Field_app_activeconnection_Descriptor())
		_PropertyDescriptors.Add("app_created", New Field_app_created_Descriptor())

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

		' Seven entries, because CUSTOM_FIELD is included here and nowhere else.
		_FieldEnums = New BusinessLayerFieldEnumDictionary(7)
		_FieldEnums.Add("app_pk", DTEApplicationDataFieldNames.app_pk)
		_FieldEnums.Add("app_key", DTEApplicationDataFieldNames.app_key)
		_FieldEnums.Add("app_title", DTEApplicationDataFieldNames.app_title)
		_FieldEnums.Add("app_desc", DTEApplicationDataFieldNames.app_desc)
		_FieldEnums.Add("app_activeconnection", DTEApplicationDataFieldNames.app_activeconnection)
		_FieldEnums.Add("app_created", DTEApplicationDataFieldNames.app_created)
		_FieldEnums.Add("CUSTOM_FIELD", DTEApplicationDataFieldNames.CUSTOM_FIELD)

		' Per-column length values, keyed the same way as the other maps.
		_FieldLengths = New Dictionary(Of String, Integer)(6)
		_FieldLengths.Add("app_pk", 4)
		_FieldLengths.Add("app_key", 256)
		_FieldLengths.Add("app_title", 512)
		_FieldLengths.Add("app_desc", -1)
		_FieldLengths.Add("app_activeconnection", 1)
		_FieldLengths.Add("app_created", 8)

		' Per-column native type codes, again keyed by column name.
		_FieldNativeDbTypes = New Dictionary(Of String, Integer)(6)
		_FieldNativeDbTypes.Add("app_pk", 8)
		_FieldNativeDbTypes.Add("app_key", 22)
		_FieldNativeDbTypes.Add("app_title", 22)
		_FieldNativeDbTypes.Add("app_desc", 22)
		_FieldNativeDbTypes.Add("app_activeconnection", 2)
		_FieldNativeDbTypes.Add("app_created", 4)
    End Sub
	#Region " Custom Property Descriptor Classes for Table Fields "

	''' <summary>
	''' Descriptor for data binding on app_pk. Reads and writes go through the typed property, so
	''' they get its deleted-row fallback.
	''' </summary>
	Private Class Field_app_pk_Descriptor

		Inherits VelmeNex.StrataFrame.Business.FieldPropertyDescriptor

		Private _PropertyType As Type = GetType(Integer)

		Public Sub New()
			MyBase.new("app_pk")
		End Sub


		''' <summary>
		''' Throws InvalidCastException if component is not a DTEApplicationData.
		''' </summary>
		Public Overrides Function GetValue(ByVal component As Object) As Object
			Return CType(component, DTEApplicationData).app_pk
		End Function

		Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)
			' CType converts the value loosely. A bound string "42" becomes 42, and Nothing
			' becomes 0.
			CType(component, DTEApplicationData).app_pk = CType(Value, Integer)
		End Sub

		Public Overrides ReadOnly Property PropertyType() As System.Type
			Get
				Return _PropertyType
			End Get
		End Property

		''' <summary>
		''' Returns the shared _ComponentType, which is the same object for all six descriptors.
		''' </summary>
		Public Overrides ReadOnly Property ComponentType() As System.Type
			Get
				Return _ComponentType
			End Get
		End Property
	End Class


	''' <summary>
	''' Same pattern as the app_pk descriptor, for the String column app_key.
	''' </summary>
	Private Class Field_app_key_Descriptor

		Inherits VelmeNex.StrataFrame.Business.FieldPropertyDescriptor

		Private _PropertyType As Type = GetType(String)

		Public Sub New()
			MyBase.new("app_key")
		End Sub


		Public Overrides Function GetValue(ByVal component As Object) As Object
			Return CType(component, DTEApplicationData).app_key
		End Function

		Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)
			CType(component, DTEApplicationData).app_key = CType(Value, String)
		End Sub

		Public Overrides ReadOnly Property PropertyType() As System.Type
			Get
				Return _PropertyType
			End Get
		End Property

		Public Overrides ReadOnly Property ComponentType() As System.Type
			Get
				Return _ComponentType
			End Get
		End Property
	End Class


	''' <summary>
	''' Same pattern, for app_title.
	''' </summary>
	Private Class Field_app_title_Descriptor

		Inherits VelmeNex.StrataFrame.Business.FieldPropertyDescriptor

		Private _PropertyType As Type = GetType(String)

		Public Sub New()
			MyBase.new("app_title")
		End Sub


		Public Overrides Function GetValue(ByVal component As Object) As Object
			Return CType(component, DTEApplicationData).app_title
		End Function

		Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)
			CType(component, DTEApplicationData).app_title = CType(Value, String)
		End Sub

		Public Overrides ReadOnly Property PropertyType() As System.Type
			Get
				Return _PropertyType
			End Get
		End Property

		Public Overrides ReadOnly Property ComponentType() As System.Type
			Get
				Return _ComponentType
			End Get
		End Property
	End Class


	''' <summary>
	''' Same pattern, for app_desc.
	''' </summary>
	Private Class Field_app_desc_Descriptor

		Inherits VelmeNex.StrataFrame.Business.FieldPropertyDescriptor

		Private _PropertyType As Type = GetType(String)

		Public Sub New()
			MyBase.new("app_desc")
		End Sub


		Public Overrides Function GetValue(ByVal component As Object) As Object
			Return CType(component, DTEApplicationData).app_desc
		End Function

		Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)
			CType(component, DTEApplicationData).app_desc = CType(Value, String)
		End Sub

		Public Overrides ReadOnly Property PropertyType() As System.Type
			Get
				Return _PropertyType
			End Get
		End Property

		Public Overrides ReadOnly Property ComponentType() As System.Type
			Get
				Return _ComponentType
			End Get
		End Property
	End Class


	''' <summary>
	''' Same pattern, for the Boolean column app_activeconnection.
	''' </summary>
	Private Class Field_app_activeconnection_Descriptor

		Inherits VelmeNex.StrataFrame.Business.FieldPropertyDescriptor

		Private _PropertyType As Type = GetType(Boolean)

		Public Sub New()
			MyBase.new("app_activeconnection")
		End Sub


		Public Overrides Function GetValue(ByVal component As Object) As Object
			Return CType(component, DTEApplicationData).app_activeconnection
		End Function

		Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)
			' CType accepts a string such as "True". Nothing becomes False.
			CType(component, DTEApplicationData).app_activeconnection = CType(Value, Boolean)
		End Sub

		Public Overrides ReadOnly Property PropertyType() As System.Type
			Get
				Return _PropertyType
			End Get
		End Property

		Public Overrides ReadOnly Property ComponentType() As System.Type
			Get
				Return _ComponentType
			End Get
		End Property
	End Class


	''' <summary>
	''' Same pattern, for the DateTime column app_created.
	''' </summary>
	Private Class Field_app_created_Descriptor

		Inherits VelmeNex.StrataFrame.Business.FieldPropertyDescriptor

		Private _PropertyType As Type = GetType(System.DateTime)

		Public Sub New()
			MyBase.new("app_created")
		End Sub


		Public Overrides Function GetValue(ByVal component As Object) As Object
			Return CType(component, DTEApplicationData).app_created
		End Function

		Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)
			' Nothing converts to DateTime's default value. A string is parsed by the VB
			' conversion rules.
			CType(component, DTEApplicationData).app_created = CType(Value, System.DateTime)
		End Sub

		Public Overrides ReadOnly Property PropertyType() As System.Type
			Get
				Return _PropertyType
			End Get
		End Property

		Public Overrides ReadOnly Property ComponentType() As System.Type
			Get
				Return _ComponentType
			End Get
		End Property
	End Class

	#End Region

	''' <summary>
	''' Part of the System.ComponentModel.ICustomTypeDescriptor implementation for a FieldPropertyDescriptor implementation.
	''' </summary>
	Protected Overrides ReadOnly Property AreCustomDescriptorsEvaluated() As Boolean
		Get
			' The old flag value is returned before the flag is set, so the first read across all
			' instances returns False and every later read returns True.
			AreCustomDescriptorsEvaluated = _AreCustomDescriptorsEvaluated
			_AreCustomDescriptorsEvaluated = True
		End Get
	End Property

	''' <summary>
	''' Part of the System.ComponentModel.ICustomTypeDescriptor implementation for a FieldPropertyDescriptor implementation.
	'''</summary>
	Protected Overrides ReadOnly Property PropertyDescriptors() As PropertyDescriptorDictionary
		Get
			Return _PropertyDescriptors
		End Get
	End Property

#End Region

#Region " Methods "

    ''' <summary>
    ''' Set only in FillAll. SaveToXML uses it, so saving before any FillAll fails on a Nothing
    ''' DataSet.
    ''' </summary>
    Private _AppDataSet As DataSet

    ' Interface methods.
    Public Overloads Sub FillAll()
        ' ClearAndFillFromCompleteTable replaces the object's rows with the file's "AppData" rows.
        ' Edits that were not saved are lost.
        _AppDataSet = OpenApplicationData()
        CopyDataFrom(_AppDataSet.Tables("AppData"), BusinessCloneDataType.ClearAndFillFromCompleteTable)
    End Sub

    Public Overloads Sub FillByApplicationKey(ByVal ApplicationKey As String)
        FillAll()
        ' Every row is loaded first, then Filter is set. Doubling single quotes keeps the filter
        ' literal intact: O'Hare becomes 'O''Hare'.
        Filter = "app_key='" & Replace(ApplicationKey, "'", "''") & "'"
    End Sub

    Public Overloads Sub FillWithActiveKey(ByVal ApplicationKey As String)
        FillAll()
        ' Same as FillByApplicationKey, but the filter also requires the active flag.
        Filter = "app_key='" & Replace(ApplicationKey, "'", "''") & "' AND app_activeconnection=1"
    End Sub

    Private Function OpenApplicationData() As DataSet
        ' CreateApplicationDataFile is called here as an ordinary function, so the column list and
        ' its DateTime.Now default are rebuilt on each open.
        Return Xml.XmlBasics.OpenXmlFile("1.3.0.4", "AppData", GetAppDataLocation(), CreateApplicationDataFile, True)
    End Function

    Private Function GetDataFolder() As String
        ' Builds the path from the common application data folder, which is shared by every user
        ' of the machine.
        GetDataFolder = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
        GetDataFolder = Strings.StringBasics.AddBS(GetDataFolder)
        GetDataFolder = GetDataFolder & "VelmeNex\ConnectionData\"
        ' The folder is created if it is missing, so writing the file does not fail on first use.
        ' CreateDirectory also creates any missing parent folders.
        If Not System.IO.Directory.Exists(GetDataFolder) Then
            System.IO.Directory.CreateDirectory(GetDataFolder)
        End If
    End Function

    Public Function GetAppDataLocation() As String
        ' Both loading and saving use this full path.
        Return GetDataFolder() & "AppKeys.dat"
    End Function

    Private Function CreateApplicationDataFile() As List(Of DataColumn)
        ' Column definitions with per-column defaults. New rows get an active flag of True, and
        ' app_created is the time of the call.
        CreateApplicationDataFile = New List(Of DataColumn)
        With CreateApplicationDataFile
            .Add(Xml.XmlBasics.CreateXmlDataColumn("app_pk", GetType(Integer), 0))
            .Add(Xml.XmlBasics.CreateXmlDataColumn("app_key", GetType(String), ""))
            .Add(Xml.XmlBasics.CreateXmlDataColumn("app_title", GetType(String), ""))
            .Add(Xml.XmlBasics.CreateXmlDataColumn("app_desc", GetType(String), ""))
            .Add(Xml.XmlBasics.CreateXmlDataColumn("app_activeconnection", GetType(Boolean), True))
            .Add(Xml.XmlBasics.CreateXmlDataColumn("app_created", GetType(System.DateTime), DateTime.Now))
        End With
    End Function

    ''' <summary>
    ''' Sets the active key by the ApplicationPrimaryKey. Also sets all other active connections to not active.
    ''' </summary>
    ''' <param name="ApplicationPK"></param>
    ''' <remarks></remarks>
    Public Sub SetActiveConnection(ByVal ApplicationPK As Integer)
        ' The seek has to come first. DeactivateAllOtherLikeKeys spares the row whose app_pk the
        ' current row holds, and the flag is then set on that same row.
        SeekToPrimaryKey(ApplicationPK)
        DeactivateAllOtherLikeKeys()
        app_activeconnection = True
    End Sub

    Public Sub SaveToXML(Optional ByVal DeactivateAllExceptCurrentRow As Boolean = True)
        ' Tables.Remove throws ArgumentException if the DataSet has no "AppData" table. The edited
        ' table is renamed and added in its place, so the rest of the DataSet is written
        ' unchanged.
        _AppDataSet.Tables.Remove("AppData")
        CurrentDataTable.TableName = "AppData"
        _AppDataSet.Tables.Add(CurrentDataTable)
        ' With the default True, other rows with the same key are deactivated before writing, so
        ' the file holds one active row for that key.
        If DeactivateAllExceptCurrentRow Then DeactivateAllOtherLikeKeys()
        Xml.XmlBasics.WriteXmlFile(_AppDataSet, GetAppDataLocation, True)
        ' Accepting changes after the write marks the rows Unchanged, so the next save starts from
        ' a clean state.
        CurrentDataTable.AcceptChanges()
    End Sub

    Private Function HasDuplicateTitle() As Boolean
        HasDuplicateTitle = False
        Dim Rows() As DataRow
        ' DataTable.Select searches the table's current rows, not deleted ones, and includes the
        ' current row. So a count of 2 or more means another row shares the title. Two "Prod" rows
        ' under the same key give 2, which returns True.
        Rows = CurrentDataTable.Select("app_key='" & Replace(ConnectionManager.ApplicationKey, "'", "''") & "' AND app_title='" & Replace(app_title, "'", "''") & "'")
        If Rows.Length > 1 Then Return True
    End Function

    Private Sub DeactivateAllOtherLikeKeys()
        ' The current key is captured before the loop, since the loop changes other rows.
        Dim CurrentPK As Integer = app_pk
        Dim rw As DataRow
        ' Only rows for ConnectionManager.ApplicationKey are touched. With rows 1, 2 and 3 under
        ' that key and current row 2, rows 1 and 3 become inactive and row 2 is left as it was.
        For Each rw In CurrentDataTable.Select("app_key='" & Replace(ConnectionManager.ApplicationKey, "'", "''") & "'")
            If CType(rw("app_pk"), Integer) <> CurrentPK Then
                rw("app_activeconnection") = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' Both checks run, so one row can report two broken rules on app_title. After trimming, "A "
    ''' has length 1 and fails, while "AB" passes.
    ''' </summary>
    Private Sub DTEApplicationData_CheckRulesOnCurrentRow(ByVal e As VelmeNex.StrataFrame.Business.CheckRulesEventArgs) Handles MyBase.CheckRulesOnCurrentRow
        If app_title.Trim.Length < 2 Then
            AddBrokenRule(DTEApplicationData.DTEApplicationDataFieldNames.app_title, "The title length must be greater than two characters.")
        End If
        If HasDuplicateTitle() Then
            AddBrokenRule(DTEApplicationData.DTEApplicationDataFieldNames.app_title, "This title is already in use for this application.")
        End If
    End Sub

    Private Sub DTEApplicationData_SetDefaultValues() Handles MyBase.SetDefaultValues
        ' Defaults for a new row: the next free key, the current application key, active, and
        ' stamped with the current time.
        app_pk = GetUniquePrimaryKey()
        app_key = ConnectionManager.ApplicationKey
        app_activeconnection = True
        app_created = System.DateTime.Now

    End Sub

    Private Function GetUniquePrimaryKey() As Integer
        GetUniquePrimaryKey = 1
        Try
            ' The descending sort makes row 0 the highest app_pk: keys 1, 4 and 7 give 8. With no
            ' positive key, indexing row 0 throws, the exception is swallowed, and the result
            ' stays 1.
            GetUniquePrimaryKey = CType(CurrentDataTable.Select("app_pk > 0", "app_pk DESC")(0)("app_pk"), Integer) + 1
        Catch ex As Exception
            'No action required
        End Try
    End Function

#End Region

End Class
End Namespace
