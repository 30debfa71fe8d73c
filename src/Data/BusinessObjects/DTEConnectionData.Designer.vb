Imports System.Data.SqlTypes
Imports System.Data.SqlDbType
Imports VelmeNex.StrataFrame.Business

Namespace Data.BusinessObjects
<System.ComponentModel.ToolboxItem(False)> _
<VelmeNex.StrataFrame.Extensibility.HideFromExtensibility()> _
Partial Public Class DTEConnectionData
    Inherits VelmeNex.StrataFrame.Business.BusinessLayer

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()

        'This call is required by the Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyBase.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)

        InitializeComponent()

    End Sub

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows.Forms Class Composition Designer
    <System.Diagnostics.DebuggerNonUserCode()> _
    Private Sub InitializeComponent()
        CheckCurrentRowBeforeNavigate = False
        PrimaryKeyIsAutoIncremented = False
    End Sub

#Region "TableDefinitionSection"

#Region "DataLayer Functions"
    'The following code is generated based on the table schema

    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
    System.ComponentModel.Browsable(False)> _
    Public Overrides Property RequiredFields() As VelmeNex.StrataFrame.Business.RequiredFieldsCollection
        Get
            Return MyBase.RequiredFields
        End Get
        Set(ByVal Value As VelmeNex.StrataFrame.Business.RequiredFieldsCollection)
            MyBase.RequiredFields = Value
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
    System.ComponentModel.Browsable(False)> _
    Public Overrides Property ParentRelationship() As VelmeNex.StrataFrame.Business.IBusinessParentRelationship
        Get
            Return MyBase.ParentRelationship
        End Get
        Set(ByVal Value As VelmeNex.StrataFrame.Business.IBusinessParentRelationship)
            MyBase.ParentRelationship = Value
        End Set
    End Property

    Protected Overrides ReadOnly Property AllFieldNames() As String
        Get
            Return "[cs_pk],[cs_parentpk],[cs_datasourcekey],[cs_datasourcetype],[cs_connectiontype],[cs_server],[cs_windowsauthentication],[cs_username],[cs_password],[cs_initialcatalog],[cs_sharedsettingsversion],[cs_sharedsettings],[cs_sharedsettingsfile],[cs_host],[cs_port],[cs_servicename],[cs_oracletype],[cs_created]"
        End Get
    End Property

    Public Overrides ReadOnly Property Database() As String
        Get
            Return "ConnectionData"
        End Get
    End Property

    Private Shared _PrimaryKeyFields() As String = {"cs_pk"}
    Public Overrides ReadOnly Property PrimaryKeyFields() As String()
        Get
            Return _PrimaryKeyFields
        End Get
    End Property

    Public Overrides ReadOnly Property TableName() As String
        Get
            Return "ConnectionData"
        End Get
    End Property

    Public Overrides ReadOnly Property TableSchema() As String
        Get
            Return "dbo"
        End Get
    End Property

    Protected Overrides Function CreateTableSchema() As DataColumn()
        Return New DataColumn() {New DataColumn("cs_pk", GetType(Int32)), _
            New DataColumn("cs_parentpk", GetType(Int32)), _
            New DataColumn("cs_datasourcekey", GetType(String)), _
            New DataColumn("cs_datasourcetype", GetType(Int32)), _
            New DataColumn("cs_connectiontype", GetType(Int32)), _
            New DataColumn("cs_server", GetType(String)), _
            New DataColumn("cs_windowsauthentication", GetType(Boolean)), _
            New DataColumn("cs_username", GetType(String)), _
            New DataColumn("cs_password", GetType(String)), _
            New DataColumn("cs_initialcatalog", GetType(String)), _
            New DataColumn("cs_sharedsettingsversion", GetType(String)), _
            New DataColumn("cs_sharedsettings", GetType(Boolean)), _
            New DataColumn("cs_sharedsettingsfile", GetType(String)), _
            New DataColumn("cs_host", GetType(String)), _
            New DataColumn("cs_port", GetType(String)), _
            New DataColumn("cs_servicename", GetType(String)), _
            New DataColumn("cs_oracletype", GetType(Int32)), _
            New DataColumn("cs_created", GetType(DateTime))}
    End Function

    Protected Sub AddBrokenRule(ByVal Field As DTEConnectionDataFieldNames, ByVal ErrorMessage As String)
        MyBase.AddBrokenRule(Field, ErrorMessage)
    End Sub

    Protected Sub AddBrokenRule(ByVal FieldName As String, ByVal ErrorMessage As String)
        MyBase.AddBrokenRule(FieldName, ErrorMessage)
    End Sub

    Protected Sub AddBrokenRuleByKey(ByVal Field As DTEConnectionDataFieldNames, ByVal ErrorMessageKey As String)
        MyBase.AddBrokenRuleByKey(Field, ErrorMessageKey)
    End Sub

    Protected Sub AddBrokenRuleByKey(ByVal FieldName As String, ByVal ErrorMessageKey As String)
        MyBase.AddBrokenRuleByKey(FieldName, ErrorMessageKey)
    End Sub

    Private Shared _AllFieldsList As List(Of String)
    Public Overrides ReadOnly Property AllFieldsList() As List(Of String)
        Get
            Return _AllFieldsList
        End Get
    End Property

    Private Shared _FieldDbTypes As Dictionary(Of String, System.Data.DbType)
    Public Overrides ReadOnly Property FieldDbTypes() As Dictionary(Of String, System.Data.DbType)
        Get
            Return _FieldDbTypes
        End Get
    End Property

    Private Shared _FieldEnums As VelmeNex.StrataFrame.Business.BusinessLayerFieldEnumDictionary
    Public Overrides ReadOnly Property FieldEnums() As BusinessLayerFieldEnumDictionary
        Get
            Return _FieldEnums
        End Get
    End Property

    Private Shared _FieldLengths As Dictionary(Of String, Integer)
    Public Overrides ReadOnly Property FieldLengths() As Dictionary(Of String, Integer)
        Get
            Return _FieldLengths
        End Get
    End Property

    Private Shared _FieldNativeDbTypes As Dictionary(Of String, Integer)
    Public Overrides ReadOnly Property FieldNativeDbTypes() As Dictionary(Of String, Integer)
        Get
            Return _FieldNativeDbTypes
        End Get
    End Property

    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden), System.ComponentModel.Browsable(False), _
    System.ComponentModel.Description("Primary Key"), _
    VelmeNex.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditor()> _
    Public Property cs_pk() As Int32
        Get
            If Me.CurrentRow.RowState = DataRowState.Deleted Then
                Return CType(Me.CurrentRow("cs_pk", DataRowVersion.Original), Int32)
            Else
                Return CType(Me.CurrentRow("cs_pk"), Int32)
            End If
        End Get
        Set(ByVal Value As Int32)
            Me.CurrentRow("cs_pk") = Value
        End Set
    End Property

    <System.ComponentModel.Description("Application PK"), _
     System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
     VelmeNex.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditor()> _
    Public Property cs_parentpk() As Int32
        Get
            If Me.CurrentRow.RowState = DataRowState.Deleted Then
                Return CType(Me.CurrentRow("cs_parentpk", DataRowVersion.Original), Int32)
            Else
                Return CType(Me.CurrentRow("cs_parentpk"), Int32)
            End If
        End Get
        Set(ByVal Value As Int32)
            Me.CurrentRow("cs_parentpk") = Value
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
   System.ComponentModel.Browsable(False), _
   System.ComponentModel.Description("Data Source Key"), _
   VelmeNex.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditor()> _
    Public Property cs_datasourcekey() As String
        Get
            If Me.CurrentRow.RowState = DataRowState.Deleted Then
                Return CType(Me.CurrentRow("cs_datasourcekey", DataRowVersion.Original), String)
            Else
                Return CType(Me.CurrentRow("cs_datasourcekey"), String)
            End If
        End Get
        Set(ByVal Value As String)
            Me.CurrentRow("cs_datasourcekey") = Value
        End Set
    End Property

    <System.ComponentModel.Description("Data Source Type"), _
     System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
     VelmeNex.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditor()> _
    Public Property cs_datasourcetype() As DataSourceTypeOptions
        Get
            If Me.CurrentRow.RowState = DataRowState.Deleted Then
                Return CType(Me.CurrentRow("cs_datasourcetype", DataRowVersion.Original), DataSourceTypeOptions)
            Else
                Return CType(Me.CurrentRow("cs_datasourcetype"), DataSourceTypeOptions)
            End If
        End Get
        Set(ByVal Value As DataSourceTypeOptions)
            Me.CurrentRow("cs_datasourcetype") = Value
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden), System.ComponentModel.Browsable(False), _
   System.ComponentModel.Description("Connection Type"), _
   VelmeNex.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditor()> _
    Public Property cs_connectiontype() As Int32
        Get
            If Me.CurrentRow.RowState = DataRowState.Deleted Then
                Return CType(Me.CurrentRow("cs_connectiontype", DataRowVersion.Original), Int32)
            Else
                Return CType(Me.CurrentRow("cs_connectiontype"), Int32)
            End If
        End Get
        Set(ByVal Value As Int32)
            Me.CurrentRow("cs_connectiontype") = Value
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
   System.ComponentModel.Browsable(False), _
   System.ComponentModel.Description("Server"), _
   VelmeNex.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditor()> _
    Public Property cs_server() As String
        Get
            If Me.CurrentRow.RowState = DataRowState.Deleted Then
                Return CType(Me.CurrentRow("cs_server", DataRowVersion.Original), String)
            Else
                Return CType(Me.CurrentRow("cs_server"), String)
            End If
        End Get
        Set(ByVal Value As String)
            Me.CurrentRow("cs_server") = Value
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
   System.ComponentModel.Browsable(False), _
   System.ComponentModel.Description("Windows or Integrated Security"), _
   VelmeNex.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditor()> _
    Public Property cs_windowsauthentication() As Boolean
        Get
            If Me.CurrentRow.RowState = DataRowState.Deleted Then
                Return CType(Me.CurrentRow("cs_windowsauthentication", DataRowVersion.Original), Boolean)
            Else
                Return CType(Me.CurrentRow("cs_windowsauthentication"), Boolean)
            End If
        End Get
        Set(ByVal Value As Boolean)
            Me.CurrentRow("cs_windowsauthentication") = Value
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
   System.ComponentModel.Browsable(False), _
   System.ComponentModel.Description("User Name"), _
   VelmeNex.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditor()> _
    Public Property cs_username() As String
        Get
            If Me.CurrentRow.RowState = DataRowState.Deleted Then
                Return CType(Me.CurrentRow("cs_username", DataRowVersion.Original), String)
            Else
                Return CType(Me.CurrentRow("cs_username"), String)
            End If
        End Get
        Set(ByVal Value As String)
            Me.CurrentRow("cs_username") = Value
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
   System.ComponentModel.Browsable(False), _
   System.ComponentModel.Description("Password"), _
   VelmeNex.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditor()> _
    Public Property cs_password() As String
        Get
            If Me.CurrentRow.RowState = DataRowState.Deleted Then
                Return CType(Me.CurrentRow("cs_password", DataRowVersion.Original), String)
            Else
                Return CType(Me.CurrentRow("cs_password"), String)
            End If
        End Get
        Set(ByVal Value As String)
            Me.CurrentRow("cs_password") = Value
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
   System.ComponentModel.Browsable(False), _
   System.ComponentModel.Description("Initial Catalog"), _
   VelmeNex.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditor()> _
    Public Property cs_initialcatalog() As String
        Get
            If Me.CurrentRow.RowState = DataRowState.Deleted Then
                Return CType(Me.CurrentRow("cs_initialcatalog", DataRowVersion.Original), String)
            Else
                Return CType(Me.CurrentRow("cs_initialcatalog"), String)
            End If
        End Get
        Set(ByVal Value As String)
            Me.CurrentRow("cs_initialcatalog") = Value
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
   System.ComponentModel.Browsable(False), _
   System.ComponentModel.Description("Shared Settings Version"), _
   VelmeNex.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditor()> _
    Public Property cs_sharedsettingsversion() As String
        Get
            If Me.CurrentRow.RowState = DataRowState.Deleted Then
                Return CType(Me.CurrentRow("cs_sharedsettingsversion", DataRowVersion.Original), String)
            Else
                Return CType(Me.CurrentRow("cs_sharedsettingsversion"), String)
            End If
        End Get
        Set(ByVal Value As String)
            Me.CurrentRow("cs_sharedsettingsversion") = Value
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
   System.ComponentModel.Browsable(False), _
   System.ComponentModel.Description("Use Shared Settings"), _
   VelmeNex.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditor()> _
    Public Property cs_sharedsettings() As Boolean
        Get
            If Me.CurrentRow.RowState = DataRowState.Deleted Then
                Return CType(Me.CurrentRow("cs_sharedsettings", DataRowVersion.Original), Boolean)
            Else
                Return CType(Me.CurrentRow("cs_sharedsettings"), Boolean)
            End If
        End Get
        Set(ByVal Value As Boolean)
            Me.CurrentRow("cs_sharedsettings") = Value
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
   System.ComponentModel.Browsable(False), _
   System.ComponentModel.Description("Shared Settings File"), _
   VelmeNex.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditor()> _
    Public Property cs_sharedsettingsfile() As String
        Get
            If Me.CurrentRow.RowState = DataRowState.Deleted Then
                Return CType(Me.CurrentRow("cs_sharedsettingsfile", DataRowVersion.Original), String)
            Else
                Return CType(Me.CurrentRow("cs_sharedsettingsfile"), String)
            End If
        End Get
        Set(ByVal Value As String)
            Me.CurrentRow("cs_sharedsettingsfile") = Value
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
   System.ComponentModel.Browsable(False), _
   System.ComponentModel.Description("Oracle Host"), _
   VelmeNex.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditor()> _
    Public Property cs_host() As String
        Get
            If Me.CurrentRow.RowState = DataRowState.Deleted Then
                Return CType(Me.CurrentRow("cs_host", DataRowVersion.Original), String)
            Else
                Return CType(Me.CurrentRow("cs_host"), String)
            End If
        End Get
        Set(ByVal Value As String)
            Me.CurrentRow("cs_host") = Value
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
   System.ComponentModel.Browsable(False), _
   System.ComponentModel.Description("Oracle Port"), _
   VelmeNex.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditor()> _
    Public Property cs_port() As String
        Get
            If Me.CurrentRow.RowState = DataRowState.Deleted Then
                Return CType(Me.CurrentRow("cs_port", DataRowVersion.Original), String)
            Else
                Return CType(Me.CurrentRow("cs_port"), String)
            End If
        End Get
        Set(ByVal Value As String)
            Me.CurrentRow("cs_port") = Value
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
   System.ComponentModel.Browsable(False), _
   System.ComponentModel.Description("Oracle Service Name"), _
   VelmeNex.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditor()> _
    Public Property cs_servicename() As String
        Get
            If Me.CurrentRow.RowState = DataRowState.Deleted Then
                Return CType(Me.CurrentRow("cs_servicename", DataRowVersion.Original), String)
            Else
                Return CType(Me.CurrentRow("cs_servicename"), String)
            End If
        End Get
        Set(ByVal Value As String)
            Me.CurrentRow("cs_servicename") = Value
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
   System.ComponentModel.Browsable(False), _
   System.ComponentModel.Description("Oracle Type"), _
   VelmeNex.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditor()> _
    Public Property cs_oracletype() As Int32
        Get
            If Me.CurrentRow.RowState = DataRowState.Deleted Then
                Return CType(Me.CurrentRow("cs_oracletype", DataRowVersion.Original), Int32)
            Else
                Return CType(Me.CurrentRow("cs_oracletype"), Int32)
            End If
        End Get
        Set(ByVal Value As Int32)
            Me.CurrentRow("cs_oracletype") = Value
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
   System.ComponentModel.Browsable(False), _
   System.ComponentModel.Description("Time Stamp"), _
  VelmeNex.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditor()> _
    Public Property cs_created() As DateTime
        Get
            If Me.CurrentRow.RowState = DataRowState.Deleted Then
                Return CType(Me.CurrentRow("cs_created", DataRowVersion.Original), DateTime)
            Else
                Return CType(Me.CurrentRow("cs_created"), DateTime)
            End If
        End Get
        Set(ByVal Value As DateTime)
            Me.CurrentRow("cs_created") = Value
        End Set
    End Property


    ' The following code is generated based on the designer settings

    Public Overrides Function GetFieldEnumType() As System.Type
        Return GetType(DTEConnectionDataFieldNames)
    End Function

    Public Overrides Function GetFieldSecurityEventArgsType() As System.Type
        Return GetType(CheckDTEConnectionDataFieldSecurityEventArgs)
    End Function

    Public Enum DTEConnectionDataFieldNames
        cs_pk
        cs_parentpk
        cs_datasourcekey
        cs_datasourcetype
        cs_connectiontype
        cs_server
        cs_windowsauthentication
        cs_username
        cs_password
        cs_initialcatalog
        cs_sharedsettingsversion
        cs_sharedsettings
        cs_sharedsettingsfile
        cs_host
        cs_port
        cs_servicename
        cs_oracletype
        cs_created
        CUSTOM_FIELD
    End Enum

    Public Event CheckFieldSecurity(ByVal e As CheckDTEConnectionDataFieldSecurityEventArgs)
    Protected Overrides Sub RaiseCheckFieldSecurityEvent(ByVal e As VelmeNex.StrataFrame.Business.CheckFieldSecurityEventArgs)
        RaiseEvent CheckFieldSecurity(CType(e, CheckDTEConnectionDataFieldSecurityEventArgs))
    End Sub
    Public Class CheckDTEConnectionDataFieldSecurityEventArgs
        Inherits VelmeNex.StrataFrame.Business.CheckFieldSecurityEventArgs

        Public Sub New()
            MyBase.New()
        End Sub

        Public ReadOnly Property FieldToCheck() As DTEConnectionDataFieldNames
            Get
                Return CType(MyBase.Field, DTEConnectionDataFieldNames)
            End Get
        End Property
    End Class
#End Region

#Region "TypeDescriptor Code"

    Private Shared _AreCustomDescriptorsEvaluated As Boolean = False
    Private Class Field_cs_pk_Descriptor
        Inherits VelmeNex.StrataFrame.Business.FieldPropertyDescriptor
        Private _PropertyType As Type = GetType(Int32)

        Public Sub New()
            MyBase.New("cs_pk")
        End Sub

        Public Overrides Function GetValue(ByVal component As Object) As Object
            Return CType(component, DTEConnectionData).cs_pk
        End Function

        Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)
            CType(component, DTEConnectionData).cs_pk = CType(Value, Int32)
        End Sub

        Public Overrides ReadOnly Property PropertyType() As Type
            Get
                Return _PropertyType
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentType() As Type
            Get
                Return _ComponentType
            End Get
        End Property
    End Class

    Private Class Field_cs_parentpk_Descriptor
        Inherits VelmeNex.StrataFrame.Business.FieldPropertyDescriptor
        Private _PropertyType As Type = GetType(Int32)

        Public Sub New()
            MyBase.New("cs_parentpk")
        End Sub

        Public Overrides Function GetValue(ByVal component As Object) As Object
            Return CType(component, DTEConnectionData).cs_parentpk
        End Function

        Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)
            CType(component, DTEConnectionData).cs_parentpk = CType(Value, Int32)
        End Sub

        Public Overrides ReadOnly Property PropertyType() As Type
            Get
                Return _PropertyType
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentType() As Type
            Get
                Return _ComponentType
            End Get
        End Property
    End Class

    Private Class Field_cs_datasourcekey_Descriptor
        Inherits VelmeNex.StrataFrame.Business.FieldPropertyDescriptor
        Private _PropertyType As Type = GetType(String)

        Public Sub New()
            MyBase.New("cs_datasourcekey")
        End Sub

        Public Overrides Function GetValue(ByVal component As Object) As Object
            Return CType(component, DTEConnectionData).cs_datasourcekey
        End Function

        Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)
            CType(component, DTEConnectionData).cs_datasourcekey = CType(Value, String)
        End Sub

        Public Overrides ReadOnly Property PropertyType() As Type
            Get
                Return _PropertyType
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentType() As Type
            Get
                Return _ComponentType
            End Get
        End Property
    End Class

    Private Class Field_cs_datasourcetype_Descriptor
        Inherits VelmeNex.StrataFrame.Business.FieldPropertyDescriptor
        Private _PropertyType As Type = GetType(DataSourceTypeOptions)

        Public Sub New()
            MyBase.New("cs_datasourcetype")
        End Sub

        Public Overrides Function GetValue(ByVal component As Object) As Object
            Return CType(component, DTEConnectionData).cs_datasourcetype
        End Function

        Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)
            CType(component, DTEConnectionData).cs_datasourcetype = CType(Value, DataSourceTypeOptions)
        End Sub

        Public Overrides ReadOnly Property PropertyType() As Type
            Get
                Return _PropertyType
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentType() As Type
            Get
                Return _ComponentType
            End Get
        End Property
    End Class

    Private Class Field_cs_connectiontype_Descriptor
        Inherits VelmeNex.StrataFrame.Business.FieldPropertyDescriptor
        Private _PropertyType As Type = GetType(Int32)

        Public Sub New()
            MyBase.New("cs_connectiontype")
        End Sub

        Public Overrides Function GetValue(ByVal component As Object) As Object
            Return CType(component, DTEConnectionData).cs_connectiontype
        End Function

        Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)
            CType(component, DTEConnectionData).cs_connectiontype = CType(Value, Int32)
        End Sub

        Public Overrides ReadOnly Property PropertyType() As Type
            Get
                Return _PropertyType
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentType() As Type
            Get
                Return _ComponentType
            End Get
        End Property
    End Class

    Private Class Field_cs_server_Descriptor
        Inherits VelmeNex.StrataFrame.Business.FieldPropertyDescriptor
        Private _PropertyType As Type = GetType(String)

        Public Sub New()
            MyBase.New("cs_server")
        End Sub

        Public Overrides Function GetValue(ByVal component As Object) As Object
            Return CType(component, DTEConnectionData).cs_server
        End Function

        Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)
            CType(component, DTEConnectionData).cs_server = CType(Value, String)
        End Sub

        Public Overrides ReadOnly Property PropertyType() As Type
            Get
                Return _PropertyType
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentType() As Type
            Get
                Return _ComponentType
            End Get
        End Property
    End Class

    Private Class Field_cs_windowsauthentication_Descriptor
        Inherits VelmeNex.StrataFrame.Business.FieldPropertyDescriptor
        Private _PropertyType As Type = GetType(Boolean)

        Public Sub New()
            MyBase.New("cs_windowsauthentication")
        End Sub

        Public Overrides Function GetValue(ByVal component As Object) As Object
            Return CType(component, DTEConnectionData).cs_windowsauthentication
        End Function

        Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)
            CType(component, DTEConnectionData).cs_windowsauthentication = CType(Value, Boolean)
        End Sub

        Public Overrides ReadOnly Property PropertyType() As Type
            Get
                Return _PropertyType
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentType() As Type
            Get
                Return _ComponentType
            End Get
        End Property
    End Class

    Private Class Field_cs_username_Descriptor
        Inherits VelmeNex.StrataFrame.Business.FieldPropertyDescriptor
        Private _PropertyType As Type = GetType(String)

        Public Sub New()
            MyBase.New("cs_username")
        End Sub

        Public Overrides Function GetValue(ByVal component As Object) As Object
            Return CType(component, DTEConnectionData).cs_username
        End Function

        Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)
            CType(component, DTEConnectionData).cs_username = CType(Value, String)
        End Sub

        Public Overrides ReadOnly Property PropertyType() As Type
            Get
                Return _PropertyType
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentType() As Type
            Get
                Return _ComponentType
            End Get
        End Property
    End Class

    Private Class Field_cs_password_Descriptor
        Inherits VelmeNex.StrataFrame.Business.FieldPropertyDescriptor
        Private _PropertyType As Type = GetType(String)

        Public Sub New()
            MyBase.New("cs_password")
        End Sub

        Public Overrides Function GetValue(ByVal component As Object) As Object
            Return CType(component, DTEConnectionData).cs_password
        End Function

        Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)
            CType(component, DTEConnectionData).cs_password = CType(Value, String)
        End Sub

        Public Overrides ReadOnly Property PropertyType() As Type
            Get
                Return _PropertyType
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentType() As Type
            Get
                Return _ComponentType
            End Get
        End Property
    End Class

    Private Class Field_cs_initialcatalog_Descriptor
        Inherits VelmeNex.StrataFrame.Business.FieldPropertyDescriptor
        Private _PropertyType As Type = GetType(String)

        Public Sub New()
            MyBase.New("cs_initialcatalog")
        End Sub

        Public Overrides Function GetValue(ByVal component As Object) As Object
            Return CType(component, DTEConnectionData).cs_initialcatalog
        End Function

        Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)
            CType(component, DTEConnectionData).cs_initialcatalog = CType(Value, String)
        End Sub

        Public Overrides ReadOnly Property PropertyType() As Type
            Get
                Return _PropertyType
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentType() As Type
            Get
                Return _ComponentType
            End Get
        End Property
    End Class

    Private Class Field_cs_sharedsettingsversion_Descriptor
        Inherits VelmeNex.StrataFrame.Business.FieldPropertyDescriptor
        Private _PropertyType As Type = GetType(String)

        Public Sub New()
            MyBase.New("cs_sharedsettingsversion")
        End Sub

        Public Overrides Function GetValue(ByVal component As Object) As Object
            Return CType(component, DTEConnectionData).cs_sharedsettingsversion
        End Function

        Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)
            CType(component, DTEConnectionData).cs_sharedsettingsversion = CType(Value, String)
        End Sub

        Public Overrides ReadOnly Property PropertyType() As Type
            Get
                Return _PropertyType
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentType() As Type
            Get
                Return _ComponentType
            End Get
        End Property
    End Class

    Private Class Field_cs_sharedsettings_Descriptor
        Inherits VelmeNex.StrataFrame.Business.FieldPropertyDescriptor
        Private _PropertyType As Type = GetType(Boolean)

        Public Sub New()
            MyBase.New("cs_sharedsettings")
        End Sub

        Public Overrides Function GetValue(ByVal component As Object) As Object
            Return CType(component, DTEConnectionData).cs_sharedsettings
        End Function

        Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)
            CType(component, DTEConnectionData).cs_sharedsettings = CType(Value, Boolean)
        End Sub

        Public Overrides ReadOnly Property PropertyType() As Type
            Get
                Return _PropertyType
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentType() As Type
            Get
                Return _ComponentType
            End Get
        End Property
    End Class

    Private Class Field_cs_sharedsettingsfile_Descriptor
        Inherits VelmeNex.StrataFrame.Business.FieldPropertyDescriptor
        Private _PropertyType As Type = GetType(String)

        Public Sub New()
            MyBase.New("cs_sharedsettingsfile")
        End Sub

        Public Overrides Function GetValue(ByVal component As Object) As Object
            Return CType(component, DTEConnectionData).cs_sharedsettingsfile
        End Function

        Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)
            CType(component, DTEConnectionData).cs_sharedsettingsfile = CType(Value, String)
        End Sub

        Public Overrides ReadOnly Property PropertyType() As Type
            Get
                Return _PropertyType
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentType() As Type
            Get
                Return _ComponentType
            End Get
        End Property
    End Class

    Private Class Field_cs_host_Descriptor
        Inherits VelmeNex.StrataFrame.Business.FieldPropertyDescriptor
        Private _PropertyType As Type = GetType(String)

        Public Sub New()
            MyBase.New("cs_host")
        End Sub

        Public Overrides Function GetValue(ByVal component As Object) As Object
            Return CType(component, DTEConnectionData).cs_host
        End Function

        Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)
            CType(component, DTEConnectionData).cs_host = CType(Value, String)
        End Sub

        Public Overrides ReadOnly Property PropertyType() As Type
            Get
                Return _PropertyType
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentType() As Type
            Get
                Return _ComponentType
            End Get
        End Property
    End Class

    Private Class Field_cs_port_Descriptor
        Inherits VelmeNex.StrataFrame.Business.FieldPropertyDescriptor
        Private _PropertyType As Type = GetType(String)

        Public Sub New()
            MyBase.New("cs_port")
        End Sub

        Public Overrides Function GetValue(ByVal component As Object) As Object
            Return CType(component, DTEConnectionData).cs_port
        End Function

        Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)
            CType(component, DTEConnectionData).cs_port = CType(Value, String)
        End Sub

        Public Overrides ReadOnly Property PropertyType() As Type
            Get
                Return _PropertyType
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentType() As Type
            Get
                Return _ComponentType
            End Get
        End Property
    End Class

    Private Class Field_cs_servicename_Descriptor
        Inherits VelmeNex.StrataFrame.Business.FieldPropertyDescriptor
        Private _PropertyType As Type = GetType(String)

        Public Sub New()
            MyBase.New("cs_servicename")
        End Sub

        Public Overrides Function GetValue(ByVal component As Object) As Object
            Return CType(component, DTEConnectionData).cs_servicename
        End Function

        Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)
            CType(component, DTEConnectionData).cs_servicename = CType(Value, String)
        End Sub

        Public Overrides ReadOnly Property PropertyType() As Type
            Get
                Return _PropertyType
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentType() As Type
            Get
                Return _ComponentType
            End Get
        End Property
    End Class

    Private Class Field_cs_oracletype_Descriptor
        Inherits VelmeNex.StrataFrame.Business.FieldPropertyDescriptor
        Private _PropertyType As Type = GetType(Int32)

        Public Sub New()
            MyBase.New("cs_oracletype")
        End Sub

        Public Overrides Function GetValue(ByVal component As Object) As Object
            Return CType(component, DTEConnectionData).cs_oracletype
        End Function

        Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)
            CType(component, DTEConnectionData).cs_oracletype = CType(Value, Int32)
        End Sub

        Public Overrides ReadOnly Property PropertyType() As Type
            Get
                Return _PropertyType
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentType() As Type
            Get
                Return _ComponentType
            End Get
        End Property
    End Class

    Private Class Field_cs_created_Descriptor
        Inherits VelmeNex.StrataFrame.Business.FieldPropertyDescriptor
        Private _PropertyType As Type = GetType(DateTime)

        Public Sub New()
            MyBase.New("cs_created")
        End Sub

        Public Overrides Function GetValue(ByVal component As Object) As Object
            Return CType(component, DTEConnectionData).cs_created
        End Function

        Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)
            CType(component, DTEConnectionData).cs_created = CType(Value, DateTime)
        End Sub

        Public Overrides ReadOnly Property PropertyType() As Type
            Get
                Return _PropertyType
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentType() As Type
            Get
                Return _ComponentType
            End Get
        End Property
    End Class

    Private Shared _ComponentType As Type = GetType(DTEConnectionData)
    Private Shared _PropertyDescriptors As New VelmeNex.StrataFrame.Business.PropertyDescriptorDictionary(23)

    Shared Sub New()
        _PropertyDescriptors.Add("cs_pk", New Field_cs_pk_Descriptor())
        _PropertyDescriptors.Add("cs_parentpk", New Field_cs_parentpk_Descriptor())
        _PropertyDescriptors.Add("cs_datasourcekey", New Field_cs_datasourcekey_Descriptor())
        _PropertyDescriptors.Add("cs_datasourcetype", New Field_cs_datasourcetype_Descriptor())
        _PropertyDescriptors.Add("cs_connectiontype", New Field_cs_connectiontype_Descriptor())
        _PropertyDescriptors.Add("cs_server", New Field_cs_server_Descriptor())
        _PropertyDescriptors.Add("cs_windowsauthentication", New Field_cs_windowsauthentication_Descriptor())
        _PropertyDescriptors.Add("cs_username", New Field_cs_username_Descriptor())
        _PropertyDescriptors.Add("cs_password", New Field_cs_password_Descriptor())
        _PropertyDescriptors.Add("cs_initialcatalog", New Field_cs_initialcatalog_Descriptor())
        _PropertyDescriptors.Add("cs_sharedsettingsversion", New Field_cs_sharedsettingsversion_Descriptor())
        _PropertyDescriptors.Add("cs_sharedsettings", New Field_cs_sharedsettings_Descriptor())
        _PropertyDescriptors.Add("cs_sharedsettingsfile", New Field_cs_sharedsettingsfile_Descriptor())
        _PropertyDescriptors.Add("cs_host", New Field_cs_host_Descriptor())
        _PropertyDescriptors.Add("cs_port", New Field_cs_port_Descriptor())
        _PropertyDescriptors.Add("cs_servicename", New Field_cs_servicename_Descriptor())
        _PropertyDescriptors.Add("cs_oracletype", New Field_cs_oracletype_Descriptor())
        _PropertyDescriptors.Add("cs_created", New Field_cs_created_Descriptor())

        _AllFieldsList = New List(Of String)(18)
        _AllFieldsList.Add("cs_pk")
        _AllFieldsList.Add("cs_parentpk")
        _AllFieldsList.Add("cs_datasourcekey")
        _AllFieldsList.Add("cs_datasourcetype")
        _AllFieldsList.Add("cs_connectiontype")
        _AllFieldsList.Add("cs_server")
        _AllFieldsList.Add("cs_windowsauthentication")
        _AllFieldsList.Add("cs_username")
        _AllFieldsList.Add("cs_password")
        _AllFieldsList.Add("cs_initialcatalog")
        _AllFieldsList.Add("cs_sharedsettingsversion")
        _AllFieldsList.Add("cs_sharedsettings")
        _AllFieldsList.Add("cs_sharedsettingsfile")
        _AllFieldsList.Add("cs_host")
        _AllFieldsList.Add("cs_port")
        _AllFieldsList.Add("cs_servicename")
        _AllFieldsList.Add("cs_oracletype")
        _AllFieldsList.Add("cs_created")

        _FieldDbTypes = New Dictionary(Of String, System.Data.DbType)(18)
        _FieldDbTypes.Add("cs_pk", System.Data.DbType.Int32)
        _FieldDbTypes.Add("cs_parentpk", System.Data.DbType.Int32)
        _FieldDbTypes.Add("cs_datasourcekey", System.Data.DbType.AnsiString)
        _FieldDbTypes.Add("cs_datasourcetype", System.Data.DbType.Int32)
        _FieldDbTypes.Add("cs_connectiontype", System.Data.DbType.Int32)
        _FieldDbTypes.Add("cs_server", System.Data.DbType.AnsiString)
        _FieldDbTypes.Add("cs_windowsauthentication", System.Data.DbType.Boolean)
        _FieldDbTypes.Add("cs_username", System.Data.DbType.AnsiString)
        _FieldDbTypes.Add("cs_password", System.Data.DbType.AnsiString)
        _FieldDbTypes.Add("cs_initialcatalog", System.Data.DbType.AnsiString)
        _FieldDbTypes.Add("cs_sharedsettingsversion", System.Data.DbType.AnsiString)
        _FieldDbTypes.Add("cs_sharedsettings", System.Data.DbType.Boolean)
        _FieldDbTypes.Add("cs_sharedsettingsfile", System.Data.DbType.AnsiString)
        _FieldDbTypes.Add("cs_host", System.Data.DbType.AnsiString)
        _FieldDbTypes.Add("cs_port", System.Data.DbType.AnsiString)
        _FieldDbTypes.Add("cs_servicename", System.Data.DbType.AnsiString)
        _FieldDbTypes.Add("cs_oracletype", System.Data.DbType.Int32)
        _FieldDbTypes.Add("cs_created", System.Data.DbType.DateTime)

        _FieldEnums = New VelmeNex.StrataFrame.Business.BusinessLayerFieldEnumDictionary(19)
        _FieldEnums.Add("cs_pk", DTEConnectionDataFieldNames.cs_pk)
        _FieldEnums.Add("cs_parentpk", DTEConnectionDataFieldNames.cs_parentpk)
        _FieldEnums.Add("cs_datasourcekey", DTEConnectionDataFieldNames.cs_datasourcekey)
        _FieldEnums.Add("cs_datasourcetype", DTEConnectionDataFieldNames.cs_datasourcetype)
        _FieldEnums.Add("cs_connectiontype", DTEConnectionDataFieldNames.cs_connectiontype)
        _FieldEnums.Add("cs_server", DTEConnectionDataFieldNames.cs_server)
        _FieldEnums.Add("cs_windowsauthentication", DTEConnectionDataFieldNames.cs_windowsauthentication)
        _FieldEnums.Add("cs_username", DTEConnectionDataFieldNames.cs_username)
        _FieldEnums.Add("cs_password", DTEConnectionDataFieldNames.cs_password)
        _FieldEnums.Add("cs_initialcatalog", DTEConnectionDataFieldNames.cs_initialcatalog)
        _FieldEnums.Add("cs_sharedsettingsversion", DTEConnectionDataFieldNames.cs_sharedsettingsversion)
        _FieldEnums.Add("cs_sharedsettings", DTEConnectionDataFieldNames.cs_sharedsettings)
        _FieldEnums.Add("cs_sharedsettingsfile", DTEConnectionDataFieldNames.cs_sharedsettingsfile)
        _FieldEnums.Add("cs_host", DTEConnectionDataFieldNames.cs_host)
        _FieldEnums.Add("cs_port", DTEConnectionDataFieldNames.cs_port)
        _FieldEnums.Add("cs_servicename", DTEConnectionDataFieldNames.cs_servicename)
        _FieldEnums.Add("cs_oracletype", DTEConnectionDataFieldNames.cs_oracletype)
        _FieldEnums.Add("cs_created", DTEConnectionDataFieldNames.cs_created)
        _FieldEnums.Add("CUSTOM_FIELD", DTEConnectionDataFieldNames.CUSTOM_FIELD)

        _FieldLengths = New Dictionary(Of String, Integer)(18)
        _FieldLengths.Add("cs_pk", 4)
        _FieldLengths.Add("cs_parentpk", 4)
        _FieldLengths.Add("cs_datasourcekey", 256)
        _FieldLengths.Add("cs_datasourcetype", 4)
        _FieldLengths.Add("cs_connectiontype", 4)
        _FieldLengths.Add("cs_server", 512)
        _FieldLengths.Add("cs_windowsauthentication", 1)
        _FieldLengths.Add("cs_username", 256)
        _FieldLengths.Add("cs_password", 256)
        _FieldLengths.Add("cs_initialcatalog", -1)
        _FieldLengths.Add("cs_sharedsettingsversion", 256)
        _FieldLengths.Add("cs_sharedsettings", 1)
        _FieldLengths.Add("cs_sharedsettingsfile", -1)
        _FieldLengths.Add("cs_host", -1)
        _FieldLengths.Add("cs_port", 15)
        _FieldLengths.Add("cs_servicename", -1)
        _FieldLengths.Add("cs_oracletype", 4)
        _FieldLengths.Add("cs_created", 8)

        _FieldNativeDbTypes = New Dictionary(Of String, Integer)(18)
        _FieldNativeDbTypes.Add("cs_pk", 8)
        _FieldNativeDbTypes.Add("cs_parentpk", 8)
        _FieldNativeDbTypes.Add("cs_datasourcekey", 22)
        _FieldNativeDbTypes.Add("cs_datasourcetype", 8)
        _FieldNativeDbTypes.Add("cs_connectiontype", 8)
        _FieldNativeDbTypes.Add("cs_server", 22)
        _FieldNativeDbTypes.Add("cs_windowsauthentication", 2)
        _FieldNativeDbTypes.Add("cs_username", 22)
        _FieldNativeDbTypes.Add("cs_password", 22)
        _FieldNativeDbTypes.Add("cs_initialcatalog", 22)
        _FieldNativeDbTypes.Add("cs_sharedsettingsversion", 22)
        _FieldNativeDbTypes.Add("cs_sharedsettings", 2)
        _FieldNativeDbTypes.Add("cs_sharedsettingsfile", 22)
        _FieldNativeDbTypes.Add("cs_host", 22)
        _FieldNativeDbTypes.Add("cs_port", 22)
        _FieldNativeDbTypes.Add("cs_servicename", 22)
        _FieldNativeDbTypes.Add("cs_oracletype", 8)
        _FieldNativeDbTypes.Add("cs_created", 4)
    End Sub

    Protected Overrides ReadOnly Property AreCustomDescriptorsEvaluated() As Boolean
        Get
            Dim Value As Boolean = _AreCustomDescriptorsEvaluated
            _AreCustomDescriptorsEvaluated = True
            Return Value
        End Get
    End Property
    Protected Overrides ReadOnly Property PropertyDescriptors() As VelmeNex.StrataFrame.Business.PropertyDescriptorDictionary
        Get
            Return _PropertyDescriptors
        End Get
    End Property
#End Region

#End Region

End Class
End Namespace
