' Holds one SharedSettings record of connection settings: data source type, server, credentials,
' catalog, and the host, port and service fields the attributes label Oracle. The record is a
' business object whose rows live in a DataTable that is loaded from an XML file and saved back to
' it. A shared constructor builds the field metadata maps and the property descriptors once per
' process, and the base BusinessLayer reads them through the overridden properties. All of these
' are keyed by the same twelve column names. Callers either load rows with FillWithSharedSettings
' or start a fresh record with CreateNew; both keep the opened DataSet in _SharedSettingsDataSet,
' and SaveToXML writes through that DataSet, so it must follow one of them. The typed properties
' read and write CurrentRow, and they return original values when the row is Deleted.
Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Data
Imports VelmeNex.StrataFrame.Business
Imports VelmeNex.StrataFrame.Extensibility
Imports VelmeNex.StrataFrame.UI.Windows.Forms
Imports VelmeNex.StrataFrame.Xml


Namespace Data.BusinessObjects
	

	''' <summary>
	''' ToolboxItem(False) keeps this component out of the designer toolbox.
	''' </summary>
	<ToolboxItem(False), HideFromExtensibility()> _
	Public Class DTESharedSettingsData
		Inherits BusinessLayer
		
		''' <summary>
		''' Designer-owned container; Dispose disposes it only when disposing is True.
		''' </summary>
		Private components As System.ComponentModel.IContainer
		
		''' <summary>
		''' Constructor for code use; InitializeComponent applies the designer settings after the
		''' base has been constructed.
		''' </summary>
		Public Sub New()
			MyBase.New
			
			'This call is required by the Component Designer.
			InitializeComponent
			
		End Sub


		''' <summary>
		''' Designer constructor: it registers this component with Container before
		''' InitializeComponent, so the container disposes it along with its other components. A
		''' Nothing Container throws NullReferenceException at Container.Add.
		''' </summary>
		Public Sub New(ByVal Container As IContainer)
			MyBase.New
			
			'Required for Windows.Forms Class Composition Designer support
			Container.Add(Me)
			
			InitializeComponent
			
		End Sub
		
		
		'Component overrides dispose to clean up the component list.
		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			' Managed cleanup runs only on an explicit Dispose (disposing True); the finalizer
			' path skips straight to the base.
			If disposing Then
				if not (components Is Nothing) then
					components.Dispose
				End if
			End if
			
			' The base Dispose is called on both paths, after this class's own cleanup.
			MyBase.Dispose(disposing)
		End Sub
		
		
		'Required by the Component Designer.
		'Do not modify the following code with code editor.
		Private Sub InitializeComponent()
			'
			'DTESharedSettingsData
			'
			CheckCurrentRowBeforeNavigate = False
			PrimaryKeyIsAutoIncremented = False
		End Sub


		''' <summary>
		''' Hidden from the property grid and from designer code serialization; reads and writes go
		''' straight to the base value.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
		 Browsable(False)> _
		Public Overrides Property RequiredFields() As RequiredFieldsCollection
			Get
				Return MyBase.RequiredFields
			End Get
			Set(ByVal Value As RequiredFieldsCollection)
				MyBase.RequiredFields = Value
			End Set
		End Property


		''' <summary>
		''' Same pass-through as RequiredFields: no extra behavior here, only hidden from designer
		''' serialization and browsing.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
		 Browsable(False)> _
		Public Overrides Property ParentRelationship() As IBusinessParentRelationship
			Get
				Return MyBase.ParentRelationship
			End Get
			Set(ByVal Value As IBusinessParentRelationship)
				MyBase.ParentRelationship = Value
			End Set
		End Property


		''' <summary>
		''' Bracketed, comma-separated list of the twelve columns, in the same order as
		''' CreateTableSchema, AllFieldsList and DTESharedSettingsDataFieldNames. A column added in
		''' one place must be added in all of them.
		''' </summary>
		Protected Overrides ReadOnly Property AllFieldNames() As String
			Get
				Return "[ss_version],[ss_datasourcetype],[ss_server],[ss_windowsauthentication],[ss_username],[ss_password],[ss_initialcatalog],[ss_host],[ss_port],[ss_servicename],[ss_oracletype],[ss_created]"
			End Get
		End Property


		''' <summary>
		''' Names returned to the base class for its data access: ConnectionData here, the table
		''' SharedSettings and the schema dbo below.
		''' </summary>
		Public Overrides ReadOnly Property Database() As String
			Get
				Return "ConnectionData"
			End Get
		End Property


		''' <summary>
		''' Empty array: the table declares no primary key fields, which matches
		''' PrimaryKeyIsAutoIncremented being False in InitializeComponent. Because the field is
		''' Shared, every caller gets the same array instance.
		''' </summary>
		Private Shared _PrimaryKeyFields() As String = {}
		''' <summary>
		''' All fields making up the composite primary key, in this table named SharedSettings.
		''' </summary>
		''' <value>[]</value>
		Public Overrides ReadOnly Property PrimaryKeyFields() As String()
			Get
				Return _PrimaryKeyFields
			End Get
		End Property


		''' <summary>
		''' SharedSettings is also the table name that the XML load and save methods below look up
		''' in the DataSet.
		''' </summary>
		Public Overrides ReadOnly Property TableName() As String
			Get
				Return "SharedSettings"
			End Get
		End Property


		Public Overrides ReadOnly Property TableSchema() As String
			Get
				Return "dbo"
			End Get
		End Property


		''' <summary>
		''' Builds new DataColumn objects on every call, so each table built from the result owns
		''' its own columns; a DataColumn can belong to only one DataTable.
		''' </summary>
		Protected Overrides Function CreateTableSchema() As DataColumn()
			' Dim ReturnColumns(11) gives an upper bound of 11, so there are twelve slots, indexes
			' 0 to 11, one per column in AllFieldNames order.
			Dim ReturnColumns(11) As DataColumn

			ReturnColumns(0) = New DataColumn("ss_version", GetType(String))
			' The data source type is stored as Int32; the ss_datasourcetype property converts it
			' to and from DataSourceTypeOptions.
			ReturnColumns(1) = New DataColumn("ss_datasourcetype", GetType(Int32))
			ReturnColumns(2) = New DataColumn("ss_server", GetType(String))
			ReturnColumns(3) = New DataColumn("ss_windowsauthentication", GetType(Boolean))
			ReturnColumns(4) = New DataColumn("ss_username", GetType(String))
			ReturnColumns(5) = New DataColumn("ss_password", GetType(String))
			ReturnColumns(6) = New DataColumn("ss_initialcatalog", GetType(String))
			ReturnColumns(7) = New DataColumn("ss_host", GetType(String))
			ReturnColumns(8) = New DataColumn("ss_port", GetType(String))
			ReturnColumns(9) = New DataColumn("ss_servicename", GetType(String))
			ReturnColumns(10) = New DataColumn("ss_oracletype", GetType(Int32))
			' Typed Date, matching DbType.DateTime in _FieldDbTypes.
			ReturnColumns(11) = New DataColumn("ss_created", GetType(Date))

			Return ReturnColumns
		End Function


		''' <summary>
		''' Lets rules name a field by DTESharedSettingsDataFieldNames instead of by string; each
		''' overload only forwards the same arguments to the base method.
		''' </summary>
		Protected Sub AddBrokenRule(ByVal Field As DTESharedSettingsDataFieldNames, ByVal ErrorMessage As String)
			
			MyBase.AddBrokenRule(Field, ErrorMessage)
		End Sub


		Protected Sub AddBrokenRule(ByVal FieldName As String, ByVal ErrorMessage As String)
			
			MyBase.AddBrokenRule(FieldName, ErrorMessage)
		End Sub


		''' <summary>
		''' The ByKey variants pass a message key in place of literal text, and the enum and string
		''' forms forward in the same way.
		''' </summary>
		Protected Sub AddBrokenRuleByKey(ByVal Field As DTESharedSettingsDataFieldNames, ByVal ErrorMessageKey As String)
			
			MyBase.AddBrokenRuleByKey(Field, ErrorMessageKey)
		End Sub


		Protected Sub AddBrokenRuleByKey(ByVal FieldName As String, ByVal ErrorMessageKey As String)
			
			MyBase.AddBrokenRuleByKey(FieldName, ErrorMessageKey)
		End Sub


		''' <summary>
		''' Each shared metadata map is filled once by the shared constructor, and the properties
		''' hand out the same instances. A caller that modifies one therefore changes it for every
		''' DTESharedSettingsData object.
		''' </summary>
		Private Shared _AllFieldsList As List(Of String)
		''' <summary>
		''' All field names in our table.
		''' </summary>
		Public Overrides ReadOnly Property AllFieldsList() As List(Of String)
			Get
				Return _AllFieldsList
			End Get
		End Property


		''' <summary>
		''' Maps each column name to its DbType: AnsiString for the eight text columns, Int32 for
		''' the two integer columns, and Boolean and DateTime for the remaining two.
		''' </summary>
		Private Shared _FieldDbTypes As Dictionary(Of String, DbType)
		Public Overrides ReadOnly Property FieldDbTypes() As Dictionary(Of String, DbType)
			Get
				Return _FieldDbTypes
			End Get
		End Property


		''' <summary>
		''' Keyed by column name plus an extra CUSTOM_FIELD entry, so it holds thirteen entries
		''' against twelve in the other maps.
		''' </summary>
		Private Shared _FieldEnums As BusinessLayerFieldEnumDictionary
		Public Overrides ReadOnly Property FieldEnums() As BusinessLayerFieldEnumDictionary
			Get
				Return _FieldEnums
			End Get
		End Property


		''' <summary>
		''' Per-column length entries set in the shared constructor; the property setters in this
		''' class do not check values against them.
		''' </summary>
		Private Shared _FieldLengths As Dictionary(Of String, Integer)
		Public Overrides ReadOnly Property FieldLengths() As Dictionary(Of String, Integer)
			Get
				Return _FieldLengths
			End Get
		End Property


		''' <summary>
		''' Per-column native type codes, stored as plain integers by the shared constructor.
		''' </summary>
		Private Shared _FieldNativeDbTypes As Dictionary(Of String, Integer)
		Public Overrides ReadOnly Property FieldNativeDbTypes() As Dictionary(Of String, Integer)
			Get
				Return _FieldNativeDbTypes
			End Get
		End Property


		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
		 Browsable(False), _
		 BusinessFieldDisplayInEditor(), _
		 Description("Version")> _
		Public Property ss_version() As String
			Get
				' Every field property follows this getter pattern. A Deleted row's current values
				' cannot be read, because DataRow throws DeletedRowInaccessibleException, so the
				' Original version is returned instead; any other row state reads the current
				' value. A DBNull value makes the CType throw InvalidCastException.
				If CurrentRow.RowState = DataRowState.Deleted Then
					Return CType(CurrentRow("ss_version", DataRowVersion.Original), String)
				Else
					Return CType(CurrentRow("ss_version"), String)
				End If
			End Get
			Set(ByVal value As String)
				' Setters write straight to the current row without any length or format check;
				' assigning on a Deleted row throws.
				CurrentRow("ss_version") = value
			End Set
		End Property


		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
		 Browsable(False), _
		 Description("Data Source Type"), _
		 BusinessFieldDisplayInEditor()> _
		Public Property ss_datasourcetype() As DataSourceTypeOptions
			Get
				If CurrentRow.RowState = DataRowState.Deleted Then
					' CType turns the stored Int32 into the enum; a number with no named member
					' still converts and is returned as that number.
					Return CType(CurrentRow("ss_datasourcetype", DataRowVersion.Original), DataSourceTypeOptions)
				Else
					Return CType(CurrentRow("ss_datasourcetype"), DataSourceTypeOptions)
				End If
			End Get
			Set(ByVal value As DataSourceTypeOptions)
				' The enum value is written into the Int32 column defined in CreateTableSchema.
				CurrentRow("ss_datasourcetype") = value
			End Set
		End Property


		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
		 Browsable(False), _
		 Description("Server"), _
		 BusinessFieldDisplayInEditor()> _
		Public Property ss_server() As String
			Get
				If CurrentRow.RowState = DataRowState.Deleted Then
					Return CType(CurrentRow("ss_server", DataRowVersion.Original), String)
				Else
					Return CType(CurrentRow("ss_server"), String)
				End If
			End Get
			Set(ByVal value As String)
				CurrentRow("ss_server") = value
			End Set
		End Property


		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
		 Browsable(False), _
		 Description("Windows or Integrated Security"), _
		 BusinessFieldDisplayInEditor()> _
		Public Property ss_windowsauthentication() As Boolean
			Get
				If CurrentRow.RowState = DataRowState.Deleted Then
					' The column list in CreateSharedSettingsFile gives this column a default of
					' True, while the text columns default to an empty string.
					Return CType(CurrentRow("ss_windowsauthentication", DataRowVersion.Original), Boolean)
				Else
					Return CType(CurrentRow("ss_windowsauthentication"), Boolean)
				End If
			End Get
			Set(ByVal value As Boolean)
				CurrentRow("ss_windowsauthentication") = value
			End Set
		End Property


		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
		 Browsable(False), _
		 Description("User Name"), _
		 BusinessFieldDisplayInEditor()> _
		Public Property ss_username() As String
			Get
				If CurrentRow.RowState = DataRowState.Deleted Then
					Return CType(CurrentRow("ss_username", DataRowVersion.Original), String)
				Else
					Return CType(CurrentRow("ss_username"), String)
				End If
			End Get
			Set(ByVal value As String)
				CurrentRow("ss_username") = value
			End Set
		End Property


		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
		 Browsable(False), _
		 Description("Password"), _
		 BusinessFieldDisplayInEditor()> _
		Public Property ss_password() As String
			Get
				If CurrentRow.RowState = DataRowState.Deleted Then
					Return CType(CurrentRow("ss_password", DataRowVersion.Original), String)
				Else
					Return CType(CurrentRow("ss_password"), String)
				End If
			End Get
			Set(ByVal value As String)
				' The value is stored and returned exactly as given; this class applies no
				' transformation to it.
				CurrentRow("ss_password") = value
			End Set
		End Property


		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
		 Browsable(False), _
		 Description("Initial Catalog"), _
		 BusinessFieldDisplayInEditor()> _
		Public Property ss_initialcatalog() As String
			Get
				If CurrentRow.RowState = DataRowState.Deleted Then
					Return CType(CurrentRow("ss_initialcatalog", DataRowVersion.Original), String)
				Else
					Return CType(CurrentRow("ss_initialcatalog"), String)
				End If
			End Get
			Set(ByVal value As String)
				CurrentRow("ss_initialcatalog") = value
			End Set
		End Property


		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
		 Browsable(False), _
		 Description("Oracle Host"), _
		 BusinessFieldDisplayInEditor()> _
		Public Property ss_host() As String
			Get
				If CurrentRow.RowState = DataRowState.Deleted Then
					Return CType(CurrentRow("ss_host", DataRowVersion.Original), String)
				Else
					Return CType(CurrentRow("ss_host"), String)
				End If
			End Get
			Set(ByVal value As String)
				CurrentRow("ss_host") = value
			End Set
		End Property


		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
		 Browsable(False), _
		 Description("Oracle Port"), _
		 BusinessFieldDisplayInEditor()> _
		Public Property ss_port() As String
			Get
				' The port is kept as a String rather than a number, with a length entry of 15 in
				' _FieldLengths.
				If CurrentRow.RowState = DataRowState.Deleted Then
					Return CType(CurrentRow("ss_port", DataRowVersion.Original), String)
				Else
					Return CType(CurrentRow("ss_port"), String)
				End If
			End Get
			Set(ByVal value As String)
				CurrentRow("ss_port") = value
			End Set
		End Property


		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
		 Browsable(False), _
		 Description("Oracle Service Name"), _
		 BusinessFieldDisplayInEditor()> _
		Public Property ss_servicename() As String
			Get
				If CurrentRow.RowState = DataRowState.Deleted Then
					Return CType(CurrentRow("ss_servicename", DataRowVersion.Original), String)
				Else
					Return CType(CurrentRow("ss_servicename"), String)
				End If
			End Get
			Set(ByVal value As String)
				CurrentRow("ss_servicename") = value
			End Set
		End Property


		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
		 Browsable(False), _
		 Description("Oracle Type"), _
		 BusinessFieldDisplayInEditor()> _
		Public Property ss_oracletype() As Int32
			Get
				If CurrentRow.RowState = DataRowState.Deleted Then
					' Stored in an Int32 column with DbType.Int32, like ss_datasourcetype, but
					' exposed as a plain Int32 rather than an enum.
					Return CType(CurrentRow("ss_oracletype", DataRowVersion.Original), Int32)
				Else
					Return CType(CurrentRow("ss_oracletype"), Int32)
				End If
			End Get
			Set(ByVal value As Int32)
				CurrentRow("ss_oracletype") = value
			End Set
		End Property


		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
		 Browsable(False), _
		 Description("Time Stamp"), _
		 BusinessFieldDisplayInEditor()> _
		Public Property ss_created() As Date
			Get
				If CurrentRow.RowState = DataRowState.Deleted Then
					' When this row was added, the SetDefaultValues handler at the end of the
					' class sets this value to the local time.
					Return CType(CurrentRow("ss_created", DataRowVersion.Original), Date)
				Else
					Return CType(CurrentRow("ss_created"), Date)
				End If
			End Get
			Set(ByVal value As Date)
				CurrentRow("ss_created") = value
			End Set
		End Property
		
		
		''' <summary>
		''' Tells the base class which enum names this object's fields.
		''' </summary>
		Public Overrides Function GetFieldEnumType() As System.Type
			Return GetType(DTESharedSettingsDataFieldNames)
		End Function


		''' <summary>
		''' Names the event-args type that RaiseCheckFieldSecurityEvent expects; the DirectCast
		''' there succeeds only for arguments of this type.
		''' </summary>
		Public Overrides Function GetFieldSecurityEventArgsType() As System.Type
			Return GetType(CheckDTESharedSettingsDataFieldSecurityEventArgs)
		End Function


		''' <summary>
		''' Members take the values 0 to 12 in declaration order, for example ss_version = 0,
		''' ss_created = 11 and CUSTOM_FIELD = 12. The first twelve follow the column order, so
		''' reordering the members changes their numeric values.
		''' </summary>
		Public Enum DTESharedSettingsDataFieldNames
			ss_version
			ss_datasourcetype
			ss_server
			ss_windowsauthentication
			ss_username
			ss_password
			ss_initialcatalog
			ss_host
			ss_port
			ss_servicename
			ss_oracletype
			ss_created
			CUSTOM_FIELD
		End Enum


		''' <summary>
		''' Typed arguments for CheckFieldSecurity: FieldToCheck casts the base Field to this
		''' class's enum, so handlers can switch on named fields.
		''' </summary>
		Public Class CheckDTESharedSettingsDataFieldSecurityEventArgs
			Inherits CheckFieldSecurityEventArgs

			Public Sub New()
				MyBase.New
			End Sub

			Public ReadOnly Property FieldToCheck() As DTESharedSettingsDataFieldNames
				Get
					Return CType(MyBase.Field, DTESharedSettingsDataFieldNames)
				End Get
			End Property
		End Class


		''' <summary>
		''' Typed counterpart of the base field-security check, raised only through
		''' RaiseCheckFieldSecurityEvent.
		''' </summary>
		Public Event CheckFieldSecurity(ByVal e As CheckDTESharedSettingsDataFieldSecurityEventArgs)


		Protected Overrides Sub RaiseCheckFieldSecurityEvent(ByVal e As CheckFieldSecurityEventArgs)
			' DirectCast throws InvalidCastException if e is a plain CheckFieldSecurityEventArgs
			' or another subclass; with no handler attached, RaiseEvent does nothing.
			RaiseEvent CheckFieldSecurity(DirectCast(e, CheckDTESharedSettingsDataFieldSecurityEventArgs))
		End Sub
		
		
#Region "Property Descriptors"

		''' <summary>
		''' There is one private descriptor per field; each gets and sets the typed property on the
		''' component it is given. That component must be a DTESharedSettingsData, or the CType
		''' throws InvalidCastException. The shared constructor registers one instance of each
		''' descriptor under its field name.
		''' </summary>
		Private Class Field_ss_version_Descriptor
			Inherits FieldPropertyDescriptor

			''' <summary>
			''' Reported through PropertyType and must match the declared type of the property it
			''' wraps.
			''' </summary>
			Private _PropertyType As Type = GetType(String)

			Public Sub New()
				MyBase.New("ss_version")
			End Sub

			Public Overrides Function GetValue(ByVal component As Object) As Object
				' Reads through the property, so a Deleted row yields its original value here too.
				Return CType(component, DTESharedSettingsData).ss_version
			End Function

			Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)
				CType(component, DTESharedSettingsData).ss_version = CType(Value, String)
			End Sub

			Public Overrides ReadOnly Property PropertyType() As System.Type
				Get
					Return Me._PropertyType
				End Get
			End Property

			Public Overrides ReadOnly Property ComponentType() As System.Type
				Get
					' Every descriptor reports the shared _ComponentType, which is this class's
					' own type.
					Return DTESharedSettingsData._ComponentType
				End Get
			End Property
		End Class


		Private Class Field_ss_datasourcetype_Descriptor
			Inherits FieldPropertyDescriptor

			''' <summary>
			''' The enum type rather than Int32, so consumers of the descriptor see
			''' DataSourceTypeOptions.
			''' </summary>
			Private _PropertyType As Type = GetType(DataSourceTypeOptions)

			Public Sub New()
				MyBase.New("ss_datasourcetype")
			End Sub

			Public Overrides Function GetValue(ByVal component As Object) As Object
				Return CType(component, DTESharedSettingsData).ss_datasourcetype
			End Function

			Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)
				' CType converts the boxed value to the enum before the property stores it into
				' the Int32 column.
				CType(component, DTESharedSettingsData).ss_datasourcetype = CType(Value, DataSourceTypeOptions)
			End Sub

			Public Overrides ReadOnly Property PropertyType() As System.Type
				Get
					Return Me._PropertyType
				End Get
			End Property

			Public Overrides ReadOnly Property ComponentType() As System.Type
				Get
					Return DTESharedSettingsData._ComponentType
				End Get
			End Property
		End Class


		Private Class Field_ss_server_Descriptor
			Inherits FieldPropertyDescriptor

			Private _PropertyType As Type = GetType(String)

			Public Sub New()
				MyBase.New("ss_server")
			End Sub

			Public Overrides Function GetValue(ByVal component As Object) As Object
				Return CType(component, DTESharedSettingsData).ss_server
			End Function

			Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)
				CType(component, DTESharedSettingsData).ss_server = CType(Value, String)
			End Sub

			Public Overrides ReadOnly Property PropertyType() As System.Type
				Get
					Return Me._PropertyType
				End Get
			End Property

			Public Overrides ReadOnly Property ComponentType() As System.Type
				Get
					Return DTESharedSettingsData._ComponentType
				End Get
			End Property
		End Class


		Private Class Field_ss_windowsauthentication_Descriptor
			Inherits FieldPropertyDescriptor

			Private _PropertyType As Type = GetType(Boolean)

			Public Sub New()
				MyBase.New("ss_windowsauthentication")
			End Sub

			Public Overrides Function GetValue(ByVal component As Object) As Object
				Return CType(component, DTESharedSettingsData).ss_windowsauthentication
			End Function

			Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)
				' CType from Object follows VB conversion rules, so a string value such as "True"
				' also converts.
				CType(component, DTESharedSettingsData).ss_windowsauthentication = CType(Value, Boolean)
			End Sub

			Public Overrides ReadOnly Property PropertyType() As System.Type
				Get
					Return Me._PropertyType
				End Get
			End Property

			Public Overrides ReadOnly Property ComponentType() As System.Type
				Get
					Return DTESharedSettingsData._ComponentType
				End Get
			End Property
		End Class


		Private Class Field_ss_username_Descriptor
			Inherits FieldPropertyDescriptor

			Private _PropertyType As Type = GetType(String)

			Public Sub New()
				MyBase.New("ss_username")
			End Sub

			Public Overrides Function GetValue(ByVal component As Object) As Object
				Return CType(component, DTESharedSettingsData).ss_username
			End Function

			Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)
				CType(component, DTESharedSettingsData).ss_username = CType(Value, String)
			End Sub

			Public Overrides ReadOnly Property PropertyType() As System.Type
				Get
					Return Me._PropertyType
				End Get
			End Property

			Public Overrides ReadOnly Property ComponentType() As System.Type
				Get
					Return DTESharedSettingsData._ComponentType
				End Get
			End Property
		End Class


		Private Class Field_ss_password_Descriptor
			Inherits FieldPropertyDescriptor

			Private _PropertyType As Type = GetType(String)

			Public Sub New()
				MyBase.New("ss_password")
			End Sub

			Public Overrides Function GetValue(ByVal component As Object) As Object
				Return CType(component, DTESharedSettingsData).ss_password
			End Function

			Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)
				CType(component, DTESharedSettingsData).ss_password = CType(Value, String)
			End Sub

			Public Overrides ReadOnly Property PropertyType() As System.Type
				Get
					Return Me._PropertyType
				End Get
			End Property

			Public Overrides ReadOnly Property ComponentType() As System.Type
				Get
					Return DTESharedSettingsData._ComponentType
				End Get
			End Property
		End Class


		Private Class Field_ss_initialcatalog_Descriptor
			Inherits FieldPropertyDescriptor

			Private _PropertyType As Type = GetType(String)

			Public Sub New()
				MyBase.New("ss_initialcatalog")
			End Sub

			Public Overrides Function GetValue(ByVal component As Object) As Object
				Return CType(component, DTESharedSettingsData).ss_initialcatalog
			End Function

			Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)
				CType(component, DTESharedSettingsData).ss_initialcatalog = CType(Value, String)
			End Sub

			Public Overrides ReadOnly Property PropertyType() As System.Type
				Get
					Return Me._PropertyType
				End Get
			End Property

			Public Overrides ReadOnly Property ComponentType() As System.Type
				Get
					Return DTESharedSettingsData._ComponentType
				End Get
			End Property
		End Class


		Private Class Field_ss_host_Descriptor
			Inherits FieldPropertyDescriptor

			Private _PropertyType As Type = GetType(String)

			Public Sub New()
				MyBase.New("ss_host")
			End Sub

			Public Overrides Function GetValue(ByVal component As Object) As Object
				Return CType(component, DTESharedSettingsData).ss_host
			End Function

			Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)
				CType(component, DTESharedSettingsData).ss_host = CType(Value, String)
			End Sub

			Public Overrides ReadOnly Property PropertyType() As System.Type
				Get
					Return Me._PropertyType
				End Get
			End Property

			Public Overrides ReadOnly Property ComponentType() As System.Type
				Get
					Return DTESharedSettingsData._ComponentType
				End Get
			End Property
		End Class


		Private Class Field_ss_port_Descriptor
			Inherits FieldPropertyDescriptor

			Private _PropertyType As Type = GetType(String)

			Public Sub New()
				MyBase.New("ss_port")
			End Sub

			Public Overrides Function GetValue(ByVal component As Object) As Object
				Return CType(component, DTESharedSettingsData).ss_port
			End Function

			Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)
				' A String is expected; other values go through VB conversion, so the Integer 42
				' becomes "42".
				CType(component, DTESharedSettingsData).ss_port = CType(Value, String)
			End Sub

			Public Overrides ReadOnly Property PropertyType() As System.Type
				Get
					Return Me._PropertyType
				End Get
			End Property

			Public Overrides ReadOnly Property ComponentType() As System.Type
				Get
					Return DTESharedSettingsData._ComponentType
				End Get
			End Property
		End Class


		Private Class Field_ss_servicename_Descriptor
			Inherits FieldPropertyDescriptor

			Private _PropertyType As Type = GetType(String)

			Public Sub New()
				MyBase.New("ss_servicename")
			End Sub

			Public Overrides Function GetValue(ByVal component As Object) As Object
				Return CType(component, DTESharedSettingsData).ss_servicename
			End Function

			Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)
				CType(component, DTESharedSettingsData).ss_servicename = CType(Value, String)
			End Sub

			Public Overrides ReadOnly Property PropertyType() As System.Type
				Get
					Return Me._PropertyType
				End Get
			End Property

			Public Overrides ReadOnly Property ComponentType() As System.Type
				Get
					Return DTESharedSettingsData._ComponentType
				End Get
			End Property
		End Class


		Private Class Field_ss_oracletype_Descriptor
			Inherits FieldPropertyDescriptor

			Private _PropertyType As Type = GetType(Int32)

			Public Sub New()
				MyBase.New("ss_oracletype")
			End Sub

			Public Overrides Function GetValue(ByVal component As Object) As Object
				Return CType(component, DTESharedSettingsData).ss_oracletype
			End Function

			Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)
				' CType to Int32 rounds a Double with banker's rounding, so 2.5 becomes 2, and it
				' throws OverflowException outside the Int32 range.
				CType(component, DTESharedSettingsData).ss_oracletype = CType(Value, Int32)
			End Sub

			Public Overrides ReadOnly Property PropertyType() As System.Type
				Get
					Return Me._PropertyType
				End Get
			End Property

			Public Overrides ReadOnly Property ComponentType() As System.Type
				Get
					Return DTESharedSettingsData._ComponentType
				End Get
			End Property
		End Class


		Private Class Field_ss_created_Descriptor
			Inherits FieldPropertyDescriptor

			Private _PropertyType As Type = GetType(Date)

			Public Sub New()
				MyBase.New("ss_created")
			End Sub

			Public Overrides Function GetValue(ByVal component As Object) As Object
				Return CType(component, DTESharedSettingsData).ss_created
			End Function

			Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)
				' A String value is parsed by VB date conversion, and an unparsable string throws
				' InvalidCastException.
				CType(component, DTESharedSettingsData).ss_created = CType(Value, Date)
			End Sub

			Public Overrides ReadOnly Property PropertyType() As System.Type
				Get
					Return Me._PropertyType
				End Get
			End Property

			Public Overrides ReadOnly Property ComponentType() As System.Type
				Get
					Return DTESharedSettingsData._ComponentType
				End Get
			End Property
		End Class


		''' <summary>
		''' Shared flag read with a side effect: the first get returns False and sets the flag, and
		''' every later get from any instance returns True. For example, a first read on object A
		''' gives False, and a later read on object B gives True.
		''' </summary>
		Private Shared _AreCustomDescriptorsEvaluated As Boolean = False
		Protected Overrides ReadOnly Property AreCustomDescriptorsEvaluated() As Boolean
			Get
				' The old value is captured before the write so that the first caller still sees
				' False.
				Dim WasAlreadyEvaluated As Boolean = _AreCustomDescriptorsEvaluated
				_AreCustomDescriptorsEvaluated = True
				Return WasAlreadyEvaluated
			End Get
		End Property


		''' <summary>
		''' Filled once by the shared constructor with twelve descriptors keyed by field name, and
		''' shared by all instances.
		''' </summary>
		Private Shared _PropertyDescriptors As PropertyDescriptorDictionary
		''' <summary>
		''' A cached collection of our enhanced property descriptors.
		''' </summary>
		Protected Overrides ReadOnly Property PropertyDescriptors() As PropertyDescriptorDictionary
			Get
				Return _PropertyDescriptors
			End Get
		End Property


		''' <summary>
		''' Read by the ComponentType property of every descriptor.
		''' </summary>
		Private Shared _ComponentType As Type = GetType(DTESharedSettingsData)

		
		''' <summary>
		''' Runs once, before the class is first used, and builds every shared map. Each Add to the
		''' Dictionary-based maps uses a distinct key; a duplicate name would throw
		''' ArgumentException, surfacing as TypeInitializationException and leaving the type
		''' unusable.
		''' </summary>
		Shared Sub New()
			_PropertyDescriptors = New PropertyDescriptorDictionary(17)
			
			_PropertyDescriptors.Add("ss_version", New Field_ss_version_Descriptor)
			_PropertyDescriptors.Add("ss_datasourcetype", New Field_ss_datasourcetype_Descriptor)
			_PropertyDescriptors.Add("ss_server", New Field_ss_server_Descriptor)
			_PropertyDescriptors.Add("ss_windowsauthentication", New Field_ss_windowsauthentication_Descriptor)
			_PropertyDescriptors.Add("ss_username", New Field_ss_username_Descriptor)
			_PropertyDescriptors.Add("ss_password", New Field_ss_password_Descriptor)
			_PropertyDescriptors.Add("ss_initialcatalog", New Field_ss_initialcatalog_Descriptor)
			_PropertyDescriptors.Add("ss_host", New Field_ss_host_Descriptor)
			_PropertyDescriptors.Add("ss_port", New Field_ss_port_Descriptor)
			_PropertyDescriptors.Add("ss_servicename", New Field_ss_servicename_Descriptor)
			_PropertyDescriptors.Add("ss_oracletype", New Field_ss_oracletype_Descriptor)
			_PropertyDescriptors.Add("ss_created", New Field_ss_created_Descriptor)
			
			' Twelve names in column order; the capacity argument only presizes the list.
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
			
			' Text columns use AnsiString, and they match the String-typed DataColumns in
			' CreateTableSchema.
			_FieldDbTypes = New Dictionary(Of String, DbType)(12)
			_FieldDbTypes.Add("ss_version", DbType.AnsiString)
			_FieldDbTypes.Add("ss_datasourcetype", DbType.Int32)
			_FieldDbTypes.Add("ss_server", DbType.AnsiString)
			_FieldDbTypes.Add("ss_windowsauthentication", DbType.Boolean)
			_FieldDbTypes.Add("ss_username", DbType.AnsiString)
			_FieldDbTypes.Add("ss_password", DbType.AnsiString)
			_FieldDbTypes.Add("ss_initialcatalog", DbType.AnsiString)
			_FieldDbTypes.Add("ss_host", DbType.AnsiString)
			_FieldDbTypes.Add("ss_port", DbType.AnsiString)
			_FieldDbTypes.Add("ss_servicename", DbType.AnsiString)
			_FieldDbTypes.Add("ss_oracletype", DbType.Int32)
			_FieldDbTypes.Add("ss_created", DbType.DateTime)
			
			' Thirteen entries: the twelve columns plus CUSTOM_FIELD, which has no DataColumn,
			' DbType, length or native type entry.
			_FieldEnums = New BusinessLayerFieldEnumDictionary(13)
			_FieldEnums.Add("ss_version", DTESharedSettingsDataFieldNames.ss_version)
			_FieldEnums.Add("ss_datasourcetype", DTESharedSettingsDataFieldNames.ss_datasourcetype)
			_FieldEnums.Add("ss_server", DTESharedSettingsDataFieldNames.ss_server)
			_FieldEnums.Add("ss_windowsauthentication", DTESharedSettingsDataFieldNames.ss_windowsauthentication)
			_FieldEnums.Add("ss_username", DTESharedSettingsDataFieldNames.ss_username)
			_FieldEnums.Add("ss_password", DTESharedSettingsDataFieldNames.ss_password)
			_FieldEnums.Add("ss_initialcatalog", DTESharedSettingsDataFieldNames.ss_initialcatalog)
			_FieldEnums.Add("ss_host", DTESharedSettingsDataFieldNames.ss_host)
			_FieldEnums.Add("ss_port", DTESharedSettingsDataFieldNames.ss_port)
			_FieldEnums.Add("ss_servicename", DTESharedSettingsDataFieldNames.ss_servicename)
			_FieldEnums.Add("ss_oracletype", DTESharedSettingsDataFieldNames.ss_oracletype)
			_FieldEnums.Add("ss_created", DTESharedSettingsDataFieldNames.ss_created)
			_FieldEnums.Add("CUSTOM_FIELD", DTESharedSettingsDataFieldNames.CUSTOM_FIELD)
			
			' Three columns, ss_initialcatalog, ss_host and ss_servicename, carry -1 rather than a
			' positive length.
			_FieldLengths = New Dictionary(Of String, Integer)(12)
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
			
			' Columns of the same .NET type share a code here: every String column has one value
			' and both Int32 columns another.
			_FieldNativeDbTypes = New Dictionary(Of String, Integer)(12)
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
			
		End Sub
		
#End Region

		''' <summary>
		''' DataSet loaded from the XML file by CreateNew or FillWithSharedSettings. SaveToXML
		''' writes through it, so it stays Nothing until one of those methods runs.
		''' </summary>
		Private _SharedSettingsDataSet As DataSet
		''' <summary>
		''' Path of the last opened file; SaveToXML takes its own path argument rather than reading
		''' this field.
		''' </summary>
		Private _FilePath As String = ""


		''' <summary>
		''' Starts a fresh record by copying the file's SharedSettings table in, clearing it, then
		''' adding one row. NewRow comes after Clear so that the added row is the only one left. The
		''' SetDefaultValues handler below stamps a GUID version and a creation time when the base
		''' raises that event.
		''' </summary>
		Public Sub CreateNew(ByVal PathAndFileName As String)
			_FilePath = PathAndFileName
			_SharedSettingsDataSet = OpenSharedSettingsData(PathAndFileName)
			' ClearAndFillFromCompleteTable replaces this object's data with the whole table read
			' from the file.
			CopyDataFrom(_SharedSettingsDataSet.Tables("SharedSettings"), BusinessCloneDataType.ClearAndFillFromCompleteTable)
			Me.Clear()
			NewRow()
		End Sub


		''' <summary>
		''' Loads every row of the file's SharedSettings table into this object and keeps the
		''' DataSet for a later SaveToXML. Unlike CreateNew, it keeps the loaded rows and adds none.
		''' </summary>
		Public Sub FillWithSharedSettings(ByVal PathAndFileName As String)
			_FilePath = PathAndFileName
			_SharedSettingsDataSet = OpenSharedSettingsData(_FilePath)
			CopyDataFrom(_SharedSettingsDataSet.Tables("SharedSettings"), BusinessCloneDataType.ClearAndFillFromCompleteTable)
		End Sub
		
		
		''' <summary>
		''' Passes the table name and the column list from CreateSharedSettingsFile to XmlBasics,
		''' and the list is built fresh on every call.
		''' </summary>
		Public Function OpenSharedSettingsData(ByVal PathAndFileName As String) As DataSet
			Return XmlBasics.OpenXmlFileInMemory("SharedSettings", PathAndFileName, CreateSharedSettingsFile(), True)
		End Function
		
		
		''' <summary>
		''' Opens the file through XmlBasics without a table name or column list. It does not set
		''' _SharedSettingsDataSet, so SaveToXML never writes the DataSet returned here.
		''' </summary>
		Public Function OpenSharedSettingsDataNoConversion(ByVal PathAndFileName As String) As DataSet
			Return XmlBasics.OpenXmlFileWithNoVersionConversion(PathAndFileName, True)
		End Function
		
		
		''' <summary>
		''' Column definitions with defaults: empty strings for text, 0 for the two integers, True
		''' for Windows authentication and the current time for ss_created. Their names, order and
		''' types match CreateTableSchema.
		''' </summary>
		Private Function CreateSharedSettingsFile() As List(Of DataColumn)
			Dim ReturnList As New List(Of DataColumn)
			With ReturnList
				.Add(XmlBasics.CreateXmlDataColumn("ss_version", GetType(String), ""))
				.Add(XmlBasics.CreateXmlDataColumn("ss_datasourcetype", GetType(Int32), 0))
				.Add(XmlBasics.CreateXmlDataColumn("ss_server", GetType(String), ""))
				.Add(XmlBasics.CreateXmlDataColumn("ss_windowsauthentication", GetType(Boolean), True))
				.Add(XmlBasics.CreateXmlDataColumn("ss_username", GetType(String), ""))
				.Add(XmlBasics.CreateXmlDataColumn("ss_password", GetType(String), ""))
				.Add(XmlBasics.CreateXmlDataColumn("ss_initialcatalog", GetType(String), ""))
				.Add(XmlBasics.CreateXmlDataColumn("ss_host", GetType(String), ""))
				.Add(XmlBasics.CreateXmlDataColumn("ss_port", GetType(String), ""))
				.Add(XmlBasics.CreateXmlDataColumn("ss_servicename", GetType(String), ""))
				.Add(XmlBasics.CreateXmlDataColumn("ss_oracletype", GetType(Int32), 0))
				' Date.Now is read when this list is built, so this default is the moment the file
				' was opened, not the moment a row is added.
				.Add(XmlBasics.CreateXmlDataColumn("ss_created", GetType(Date), Date.Now))
			End With
			Return ReturnList
		End Function


		''' <summary>
		''' Replaces the DataSet's SharedSettings table with this object's current table, then
		''' writes the whole DataSet to PathAndFileName. A prior CreateNew or FillWithSharedSettings
		''' is required; otherwise _SharedSettingsDataSet is Nothing and the first line throws
		''' NullReferenceException.
		''' </summary>
		Public Sub SaveToXML(ByVal PathAndFileName As String)
			' Remove by name throws ArgumentException if the DataSet has no SharedSettings table.
			' After the first save that table is CurrentDataTable itself, so each later save
			' removes and re-adds the same table.
			_SharedSettingsDataSet.Tables.Remove("SharedSettings")
			' The rename must come before Add so that the table is stored and written as
			' SharedSettings, the name the load methods read back.
			Me.CurrentDataTable.TableName = "SharedSettings"
			' A DataTable can belong to only one DataSet, so Add throws ArgumentException if
			' CurrentDataTable is still in another one.
			_SharedSettingsDataSet.Tables.Add(Me.CurrentDataTable)

			XmlBasics.WriteXmlFile(_SharedSettingsDataSet, PathAndFileName, True)

			' Changes are accepted only after the write succeeds; if WriteXmlFile throws, the rows
			' keep their Added or Modified states.
			Me.CurrentDataTable.AcceptChanges()

		End Sub


		Private Sub DTESharedSettingsData_CheckRulesOnCurrentRow(ByVal e As VelmeNex.StrataFrame.Business.CheckRulesEventArgs) Handles Me.CheckRulesOnCurrentRow

		End Sub



		''' <summary>
		''' Sets a new row's version to a fresh GUID string, 36 characters in the default format of
		''' five hyphen-separated hex groups, well within the 256 entry in _FieldLengths. It also
		''' sets ss_created to the local time.
		''' </summary>
		Private Sub DTESharedSettingsData_SetDefaultValues() Handles Me.SetDefaultValues
			With Me
				.ss_version = System.Guid.NewGuid.ToString()
				.ss_created = DateTime.Now
			End With
		End Sub

	End Class
End Namespace
