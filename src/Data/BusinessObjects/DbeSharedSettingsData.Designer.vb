Imports VelmeNex.StrataFrame.Business

Namespace Data.BusinessObjects
  <Global.System.ComponentModel.ToolboxItem(False), Global.VelmeNex.StrataFrame.Extensibility.HideFromExtensibility()> _
  Partial Public Class DbeSharedSettingsData
    Inherits BusinessLayer

    Private components As System.ComponentModel.IContainer

    Public Sub New()
      MyBase.New()

      'This call is required by the Component Designer.
      InitializeComponent()
    End Sub

    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
      MyBase.New()

      'Required for Windows.Forms Class Composition Designer support
      Container.Add(Me)

      'This call is required by the Component Designer.
      InitializeComponent()
    End Sub

    'Component overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
      If disposing Then
        If Not (components Is Nothing) Then
          components.Dispose()
        End If
      End If
      MyBase.Dispose(disposing)
    End Sub

    Private Sub InitializeComponent()
      Me.CheckCurrentRowBeforeNavigate = False
      Me.PrimaryKeyIsAutoIncremented = False
    End Sub

    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Overrides Property RequiredFields() As RequiredFieldsCollection
      Get
        Return MyBase.RequiredFields
      End Get
      Set(ByVal Value As RequiredFieldsCollection)
        MyBase.RequiredFields = Value
      End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Overrides Property ParentRelationship() As IBusinessParentRelationship
      Get
        Return MyBase.ParentRelationship
      End Get
      Set(ByVal Value As IBusinessParentRelationship)
        MyBase.ParentRelationship = Value
      End Set
    End Property

    Protected Overrides ReadOnly Property AllFieldNames() As String
      Get
        Return "[ss_version],[ss_datasourcetype],[ss_server],[ss_windowsauthentication],[ss_username],[ss_password],[ss_initialcatalog],[ss_host],[ss_port],[ss_servicename],[ss_oracletype],[ss_created]"
      End Get
    End Property

    Public Overrides ReadOnly Property Database() As String
      Get
        Return "ConnectionData"
      End Get
    End Property

    Public Overrides ReadOnly Property PrimaryKeyFields() As String()
      Get
        Return _PrimaryKeyFields
      End Get
    End Property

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

    Protected Overrides Function CreateTableSchema() As System.Data.DataColumn()
      Return New DataColumn() {New System.Data.DataColumn("ss_version", GetType(System.String)), _
                               New System.Data.DataColumn("ss_datasourcetype", GetType(System.Int32)), _
                               New System.Data.DataColumn("ss_server", GetType(System.String)), _
                               New System.Data.DataColumn("ss_windowsauthentication", GetType(System.Boolean)), _
                               New System.Data.DataColumn("ss_username", GetType(System.String)), _
                               New System.Data.DataColumn("ss_password", GetType(System.String)), _
                               New System.Data.DataColumn("ss_initialcatalog", GetType(System.String)), _
                               New System.Data.DataColumn("ss_host", GetType(System.String)), _
                               New System.Data.DataColumn("ss_port", GetType(System.String)), _
                               New System.Data.DataColumn("ss_servicename", GetType(System.String)), _
                               New System.Data.DataColumn("ss_oracletype", GetType(System.Int32)), _
                               New System.Data.DataColumn("ss_created", GetType(System.DateTime))}
    End Function

    Protected Overloads Sub AddBrokenRule(ByVal Field As DbeSharedSettingsDataFieldNames, ByVal ErrorMessage As String)
      MyBase.AddBrokenRule(Field, ErrorMessage)
    End Sub

    Protected Overloads Sub AddBrokenRule(ByVal FieldName As String, ByVal ErrorMessage As String)
      MyBase.AddBrokenRule(FieldName, ErrorMessage)
    End Sub

    Protected Overloads Sub AddBrokenRuleByKey(ByVal Field As DbeSharedSettingsDataFieldNames, ByVal ErrorMessageKey As String)
      MyBase.AddBrokenRuleByKey(Field, ErrorMessageKey)
    End Sub

    Protected Overloads Sub AddBrokenRuleByKey(ByVal FieldName As String, ByVal ErrorMessageKey As String)
      MyBase.AddBrokenRuleByKey(FieldName, ErrorMessageKey)
    End Sub

    '' Use only a SINGLE Shared for this array
    Private Shared _AllFieldsList As List(Of String)
    Public Overrides ReadOnly Property AllFieldsList() As System.Collections.Generic.List(Of String)
      Get
        Return _AllFieldsList
      End Get
    End Property

    '' Use only a SINGLE Shared for this hash
    Private Shared _FieldDbTypes As Dictionary(Of String, System.Data.DbType)
    Public Overrides ReadOnly Property FieldDbTypes() As Dictionary(Of String, System.Data.DbType)
      Get
        Return _FieldDbTypes
      End Get
    End Property

    '' Use only a SINGLE Shared for this Hash
    Private Shared _FieldEnums As BusinessLayerFieldEnumDictionary
    Public Overrides ReadOnly Property FieldEnums() As BusinessLayerFieldEnumDictionary
      Get
        Return _FieldEnums
      End Get
    End Property

    ''' Set Shared Hash using the same variable for this
    Private Shared _FieldLengths As Dictionary(Of String, Integer)
    Public Overrides ReadOnly Property FieldLengths() As Dictionary(Of String, Integer)
      Get
        Return _FieldLengths
      End Get
    End Property

    ''' Set Shared Hash using the same variable for this
    Private Shared _FieldNativeDbTypes As Dictionary(Of String, System.Int32)
    Public Overrides ReadOnly Property FieldNativeDbTypes() As Dictionary(Of String, System.Int32)
      Get
        Return _FieldNativeDbTypes
      End Get
    End Property

    ''' Set Shared Hash using the same variable for this
    Private Shared _FieldPermissionKeys As Dictionary(Of String, String)
    Public Overrides ReadOnly Property FieldPermissionKeys() As Dictionary(Of String, String)
      Get
        Return _FieldPermissionKeys
      End Get
    End Property


    <Global.System.ComponentModel.Browsable(False), _
     Global.VelmeNex.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditorAttribute(), _
     System.ComponentModel.Description("Version"), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property ss_version() As System.String
      Get
        Return CType(Me.CurrentRow.Item("ss_version"), System.String)
      End Get
      Set(ByVal Value As System.String)
        Me.CurrentRow.Item("ss_version") = Value
      End Set
    End Property

    <Global.System.ComponentModel.Browsable(False), _
     Global.VelmeNex.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditorAttribute(), _
     System.ComponentModel.Description("Data Source Type"), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property ss_datasourcetype() As DataSourceTypeOptions
      Get
        Return CType(Me.CurrentRow.Item("ss_datasourcetype"), DataSourceTypeOptions)
      End Get
      Set(ByVal Value As DataSourceTypeOptions)
        Me.CurrentRow.Item("ss_datasourcetype") = Value
      End Set
    End Property

    <Global.System.ComponentModel.Browsable(False), _
     Global.VelmeNex.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditorAttribute(), _
     System.ComponentModel.Description("Server"), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property ss_server() As System.String
      Get
        Return CType(Me.CurrentRow.Item("ss_server"), System.String)
      End Get
      Set(ByVal Value As System.String)
        Me.CurrentRow.Item("ss_server") = Value
      End Set
    End Property

    <Global.System.ComponentModel.Browsable(False), _
     Global.VelmeNex.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditorAttribute(), _
     System.ComponentModel.Description("Windows or Integrated Security"), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property ss_windowsauthentication() As System.Boolean
      Get
        Return CType(Me.CurrentRow.Item("ss_windowsauthentication"), System.Boolean)
      End Get
      Set(ByVal Value As System.Boolean)
        Me.CurrentRow.Item("ss_windowsauthentication") = Value
      End Set
    End Property

    <Global.System.ComponentModel.Browsable(False), _
     Global.VelmeNex.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditorAttribute(), _
     System.ComponentModel.Description("User Name"), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property ss_username() As System.String
      Get
        Return CType(Me.CurrentRow.Item("ss_username"), System.String)
      End Get
      Set(ByVal Value As System.String)
        Me.CurrentRow.Item("ss_username") = Value
      End Set
    End Property

    <Global.System.ComponentModel.Browsable(False), _
     Global.VelmeNex.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditorAttribute(), _
     System.ComponentModel.Description("Password"), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property ss_password() As System.String
      Get
        Return CType(Me.CurrentRow.Item("ss_password"), System.String)
      End Get
      Set(ByVal Value As System.String)
        Me.CurrentRow.Item("ss_password") = Value
      End Set
    End Property

    <Global.System.ComponentModel.Browsable(False), _
     Global.VelmeNex.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditorAttribute(), _
     System.ComponentModel.Description("Initial Catalog"), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property ss_initialcatalog() As System.String
      Get
        Return CType(Me.CurrentRow.Item("ss_initialcatalog"), System.String)
      End Get
      Set(ByVal Value As System.String)
        Me.CurrentRow.Item("ss_initialcatalog") = Value
      End Set
    End Property

    <Global.System.ComponentModel.Browsable(False), _
     Global.VelmeNex.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditorAttribute(), _
     System.ComponentModel.Description("Oracle Host"), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property ss_host() As System.String
      Get
        Return CType(Me.CurrentRow.Item("ss_host"), System.String)
      End Get
      Set(ByVal Value As System.String)
        Me.CurrentRow.Item("ss_host") = Value
      End Set
    End Property

    <Global.System.ComponentModel.Browsable(False), _
     Global.VelmeNex.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditorAttribute(), _
     System.ComponentModel.Description("Oracle Port"), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property ss_port() As System.String
      Get
        Return CType(Me.CurrentRow.Item("ss_port"), System.String)
      End Get
      Set(ByVal Value As System.String)
        Me.CurrentRow.Item("ss_port") = Value
      End Set
    End Property

    <Global.System.ComponentModel.Browsable(False), _
     Global.VelmeNex.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditorAttribute(), _
     System.ComponentModel.Description("Oracle Service Name"), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property ss_servicename() As System.String
      Get
        Return CType(Me.CurrentRow.Item("ss_servicename"), System.String)
      End Get
      Set(ByVal Value As System.String)
        Me.CurrentRow.Item("ss_servicename") = Value
      End Set
    End Property

    <Global.System.ComponentModel.Browsable(False), _
     Global.VelmeNex.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditorAttribute(), _
     System.ComponentModel.Description("Oracle Type"), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property ss_oracletype() As System.Int32
      Get
        Return CType(Me.CurrentRow.Item("ss_oracletype"), System.Int32)
      End Get
      Set(ByVal Value As System.Int32)
        Me.CurrentRow.Item("ss_oracletype") = Value
      End Set
    End Property

    <Global.System.ComponentModel.Browsable(False), _
     Global.VelmeNex.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditorAttribute(), _
     System.ComponentModel.Description("Time Stamp"), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property ss_created() As System.DateTime
      Get
        Return CType(Me.CurrentRow.Item("ss_created"), System.DateTime)
      End Get
      Set(ByVal Value As System.DateTime)
        Me.CurrentRow.Item("ss_created") = Value
      End Set
    End Property


    Public Overrides Function GetFieldEnumType() As System.Type
      Return GetType(DbeSharedSettingsDataFieldNames)
    End Function
    Protected Overrides Function CreateNewFieldSecurityEventArgs(ByVal Field As System.Enum, ByVal CustomField As System.String, ByVal PermissionKey As System.String, ByVal Perm As VelmeNex.StrataFrame.Security.PermissionInfo) As CheckFieldSecurityEventArgsBase
      Return New CheckFieldSecurityEventArgs(Of DbeSharedSettingsDataFieldNames)(Field, CustomField, PermissionKey, Perm)
    End Function
    Public Enum DbeSharedSettingsDataFieldNames
      ''' <summary>
      ''' Version, 256 length
      ''' </summary>
      ss_version
      ''' <summary>
      ''' Data Source Type, 4 length
      ''' </summary>
      ss_datasourcetype
      ''' <summary>
      ''' Server, 512 length
      ''' </summary>
      ss_server
      ''' <summary>
      ''' Windows or Integrated Security
      ''' </summary>
      ss_windowsauthentication
      ''' <summary>
      ''' User Name, 256 length
      ''' </summary>
      ss_username
      ''' <summary>
      ''' Password, 256 length
      ''' </summary>
      ss_password
      ''' <summary>
      ''' Initial Catalog
      ''' </summary>
      ss_initialcatalog
      ''' <summary>
      ''' Oracle Host
      ''' </summary>
      ss_host
      ''' <summary>
      ''' Oracle Port, 15 length
      ''' </summary>
      ss_port
      ''' <summary>
      ''' Oracle Service Name
      ''' </summary>
      ss_servicename
      ''' <summary>
      ''' Oracle Type
      ''' </summary>
      ss_oracletype
      ''' <summary>
      ''' Time Stamp
      ''' </summary>
      ss_created
      CUSTOM_FIELD
    End Enum

  End Class

End Namespace
