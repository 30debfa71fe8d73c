Option Strict On

Namespace Data.BusinessObjects
<Global.System.ComponentModel.ToolboxItem(False)> _
<VelmeNex.StrataFrame.Extensibility.HideFromExtensibilityAttribute()> _
Public Class DbeConnectionData
    Inherits VelmeNex.StrataFrame.Business.BusinessLayer 

#Region " Component Designer generated code " 

    ''' <summary>
    ''' Required by the Component Designer
    ''' </summary> 
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Default Class constructor
    ''' </summary>
    ''' <remarks>
    ''' Handles the CheckRulesOnCurrentRow and SetDefaultValues events.
    ''' 
    ''' </remarks>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.new()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Parameterized class constructor
    ''' </summary>
    ''' <param name="Container">
    ''' An System.ComponentModel.IContainer that represents the container for the component
    ''' </param>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyBase.new()
        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Disposal method
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)

        If disposing Then
            If Not components Is Nothing Then components.Dispose()
        End If

        MyBase.Dispose(disposing)
    End Sub

#End Region

#Region " BusinessLayer Class Generated Code "

    ''' <summary>
    ''' Required method for Designer support
    ''' </summary>
    ''' <remarks>
    ''' The designer uses this method to set the properties of the 
    ''' business object being designed.
    ''' </remarks>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Private Sub InitializeComponent()
        Me.CheckCurrentRowBeforeNavigate = False            'CHANGE TO TRUE IF YOUR BUSINESS OBJECT
        ' IS A "LEAF NODE" - A SECONDARY DBE AT THE
        ' BOTTOM OF A HIERARCHY - SIMPLE TYPES ARE
        ' ALMOST ALWAYS LEAF NODES.

        Me.PrimaryKeyIsAutoIncremented = False

    End Sub

#End Region

#Region " Base Class Methods Used For Code Generation - DO NOT MODIFY!!! "

    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibilityAttribute(
     System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    Public Overrides Property RequiredFields() As VelmeNex.StrataFrame.Business.RequiredFieldsCollection
        Get
            Return MyBase.RequiredFields
        End Get
        Set(ByVal Value As VelmeNex.StrataFrame.Business.RequiredFieldsCollection)
            MyBase.RequiredFields = Value
        End Set
    End Property

    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibilityAttribute(
     System.ComponentModel.DesignerSerializationVisibility.Hidden)>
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
            Return "[cs_pk],[cs_parentpk],[cs_datasourcekey],[cs_datasourcetype],[cs_connectiontype]," & _
                   "[cs_server],[cs_windowsauthentication],[cs_username],[cs_password],[cs_initialcatalog]," & _
                   "[cs_sharedsettingsversion],[cs_sharedsettings],[cs_sharedsettingsfile],[cs_host],[cs_port],[cs_servicename]," & _
                   "[cs_oracletype],[cs_created]"
        End Get
    End Property
    Public Overrides ReadOnly Property Database() As String
        Get
            Return "ConnectionData"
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

    Protected Overrides Function CreateTableSchema() As System.Data.DataColumn()
        Return New System.Data.DataColumn() _
            {New System.Data.DataColumn("cs_pk", GetType(Integer)), _
             New System.Data.DataColumn("cs_parentpk", GetType(Integer)), _
             New System.Data.DataColumn("cs_datasourcekey", GetType(String)), _
             New System.Data.DataColumn("cs_datasourcetype", GetType(Integer)), _
             New System.Data.DataColumn("cs_connectiontype", GetType(Integer)), _
             New System.Data.DataColumn("cs_server", GetType(String)), _
             New System.Data.DataColumn("cs_windowsauthentication", GetType(Boolean)), _
             New System.Data.DataColumn("cs_username", GetType(String)), _
             New System.Data.DataColumn("cs_password", GetType(String)), _
             New System.Data.DataColumn("cs_initialcatalog", GetType(String)), _
             New System.Data.DataColumn("cs_sharedsettingsversion", GetType(String)), _
             New System.Data.DataColumn("cs_sharedsettings", GetType(Boolean)), _
             New System.Data.DataColumn("cs_sharedsettingsfile", GetType(String)), _
             New System.Data.DataColumn("cs_host", GetType(String)), _
             New System.Data.DataColumn("cs_port", GetType(String)), _
             New System.Data.DataColumn("cs_servicename", GetType(String)), _
             New System.Data.DataColumn("cs_oracletype", GetType(Integer)), _
             New System.Data.DataColumn("cs_created", GetType(Date))}
    End Function

    Protected Sub AddBrokenRule(ByVal Field As DbeConnectionDataFieldNames, ByVal ErrorMessage As String)
        MyBase.AddBrokenRule(Field, ErrorMessage)
    End Sub

    Protected Sub AddBrokenRule(ByVal FieldName As String, ByVal ErrorMessage As String)
        MyBase.AddBrokenRule(FieldName, ErrorMessage)
    End Sub

    Protected Sub AddBrokenRuleByKey(ByVal Field As DbeConnectionDataFieldNames, ByVal ErrorMessageKey As String)
        MyBase.AddBrokenRuleByKey(Field, ErrorMessageKey)
    End Sub

    Protected Sub AddBrokenRuleByKey(ByVal FieldName As String, ByVal ErrorMessageKey As String)
        MyBase.AddBrokenRuleByKey(FieldName, ErrorMessageKey)
    End Sub

    Public Overrides ReadOnly Property AllFieldsList() As System.Collections.Generic.List(Of String)
        Get
            Return _AllFieldsList
        End Get
    End Property

    Public Overrides ReadOnly Property FieldDbTypes() As System.Collections.Generic.Dictionary(Of String, System.Data.DbType)
        Get
            Return _FieldDbTypes
        End Get
    End Property


    Public Overrides ReadOnly Property FieldEnums() As VelmeNex.StrataFrame.Business.BusinessLayerFieldEnumDictionary
        Get
            Return _FieldEnums
        End Get
    End Property

    Public Overrides ReadOnly Property FieldLengths() As System.Collections.Generic.Dictionary(Of String, Integer)
        Get
            Return _FieldLengths
        End Get
    End Property

    Public Overrides ReadOnly Property FieldNativeDbTypes() As System.Collections.Generic.Dictionary(Of String, Integer)
        Get
            Return _FieldNativeDbTypes
        End Get
    End Property

    Public Overrides ReadOnly Property FieldPermissionKeys() As System.Collections.Generic.Dictionary(Of String, String)
        Get
            Return _FieldPermissionKeys
        End Get
    End Property


    <System.ComponentModel.Browsable(False), _
       VelmeNex.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditorAttribute(), _
       System.ComponentModel.Description("Primary Key"), _
       System.ComponentModel.DesignerSerializationVisibilityAttribute(
       System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property cs_pk() As Integer
        Get
            Return CType(CurrentRow("cs_pk"), Integer)
        End Get
        Set(ByVal Value As Integer)
            CurrentRow("cs_pk") = Value
        End Set
    End Property
    <System.ComponentModel.Browsable(False), _
       VelmeNex.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditorAttribute(), _
       System.ComponentModel.Description("Application PK"), _
       System.ComponentModel.DesignerSerializationVisibilityAttribute(
       System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property cs_parentpk() As Integer
        Get
            Return CType(CurrentRow("cs_parentpk"), Integer)
        End Get
        Set(ByVal Value As Integer)
            CurrentRow("cs_parentpk") = Value
        End Set
    End Property
    <System.ComponentModel.Browsable(False), _
       VelmeNex.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditorAttribute(), _
       System.ComponentModel.Description("Data Source Key"), _
       System.ComponentModel.DesignerSerializationVisibilityAttribute(
       System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property cs_datasourcekey() As String
        Get
            Return CType(CurrentRow("cs_datasourcekey"), String)
        End Get
        Set(ByVal Value As String)
            CurrentRow("cs_datasourcekey") = Value
        End Set
    End Property
    <System.ComponentModel.Browsable(False), _
       VelmeNex.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditorAttribute(), _
       System.ComponentModel.Description("Data Source Type"), _
       System.ComponentModel.DesignerSerializationVisibilityAttribute(
       System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property cs_datasourcetype() As VelmeNex.StrataFrame.Data.DataSourceTypeOptions
        Get
            Return CType(CurrentRow("cs_datasourcetype"), VelmeNex.StrataFrame.Data.DataSourceTypeOptions)
        End Get
        Set(ByVal Value As VelmeNex.StrataFrame.Data.DataSourceTypeOptions)
            CurrentRow("cs_datasourcetype") = Value
        End Set
    End Property
    <System.ComponentModel.Browsable(False), _
       VelmeNex.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditorAttribute(), _
       System.ComponentModel.Description("Connection Type"), _
       System.ComponentModel.DesignerSerializationVisibilityAttribute(
       System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property cs_connectiontype() As Integer
        Get
            Return CType(CurrentRow("cs_connectiontype"), Integer)
        End Get
        Set(ByVal Value As Integer)
            CurrentRow("cs_connectiontype") = Value
        End Set
    End Property
    <System.ComponentModel.Browsable(False), _
       VelmeNex.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditorAttribute(), _
       System.ComponentModel.Description("Server"), _
       System.ComponentModel.DesignerSerializationVisibilityAttribute(
       System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property cs_server() As String
        Get
            Return CType(CurrentRow("cs_server"), String)
        End Get
        Set(ByVal Value As String)
            CurrentRow("cs_server") = Value
        End Set
    End Property
    <System.ComponentModel.Browsable(False), _
       VelmeNex.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditorAttribute(), _
       System.ComponentModel.Description("Windows or Integrated Security"), _
       System.ComponentModel.DesignerSerializationVisibilityAttribute(
       System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property cs_windowsauthentication() As Boolean
        Get
            Return CType(CurrentRow("cs_windowsauthentication"), Boolean)
        End Get
        Set(ByVal Value As Boolean)
            CurrentRow("cs_windowsauthentication") = Value
        End Set
    End Property
    <System.ComponentModel.Browsable(False), _
       VelmeNex.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditorAttribute(), _
       System.ComponentModel.Description("User Name"), _
       System.ComponentModel.DesignerSerializationVisibilityAttribute(
       System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property cs_username() As String
        Get
            Return CType(CurrentRow("cs_username"), String)
        End Get
        Set(ByVal Value As String)
            CurrentRow("cs_username") = Value
        End Set
    End Property
    <System.ComponentModel.Browsable(False), _
       VelmeNex.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditorAttribute(), _
       System.ComponentModel.Description("Password"), _
       System.ComponentModel.DesignerSerializationVisibilityAttribute(
       System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property cs_password() As String
        Get
            Return CType(CurrentRow("cs_password"), String)
        End Get
        Set(ByVal Value As String)
            CurrentRow("cs_password") = Value
        End Set
    End Property
    <System.ComponentModel.Browsable(False), _
       VelmeNex.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditorAttribute(), _
       System.ComponentModel.Description("Initial Catalog"), _
       System.ComponentModel.DesignerSerializationVisibilityAttribute(
       System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property cs_initialcatalog() As String
        Get
            Return CType(CurrentRow("cs_initialcatalog"), String)
        End Get
        Set(ByVal Value As String)
            CurrentRow("cs_initialcatalog") = Value
        End Set
    End Property
    <System.ComponentModel.Browsable(False), _
       VelmeNex.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditorAttribute(), _
       System.ComponentModel.Description("Shared Settings Version"), _
       System.ComponentModel.DesignerSerializationVisibilityAttribute(
       System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property cs_sharedsettingsversion() As String
        Get
            Return CType(CurrentRow("cs_sharedsettingsversion"), String)
        End Get
        Set(ByVal Value As String)
            CurrentRow("cs_sharedsettingsversion") = Value
        End Set
    End Property
    <System.ComponentModel.Browsable(False), _
       VelmeNex.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditorAttribute(), _
       System.ComponentModel.Description("Use Shared Settings"), _
       System.ComponentModel.DesignerSerializationVisibilityAttribute(
       System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property cs_sharedsettings() As Boolean
        Get
            Return CType(CurrentRow("cs_sharedsettings"), Boolean)
        End Get
        Set(ByVal Value As Boolean)
            CurrentRow("cs_sharedsettings") = Value
        End Set
    End Property
    <System.ComponentModel.Browsable(False), _
       VelmeNex.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditorAttribute(), _
       System.ComponentModel.Description("Shared Settings File"), _
       System.ComponentModel.DesignerSerializationVisibilityAttribute(
       System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property cs_sharedsettingsfile() As String
        Get
            Return CType(CurrentRow("cs_sharedsettingsfile"), String)
        End Get
        Set(ByVal Value As String)
            CurrentRow("cs_sharedsettingsfile") = Value
        End Set
    End Property
    <System.ComponentModel.Browsable(False), _
       VelmeNex.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditorAttribute(), _
       System.ComponentModel.Description("Oracle Host"), _
       System.ComponentModel.DesignerSerializationVisibilityAttribute(
       System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property cs_host() As String
        Get
            Return CType(CurrentRow("cs_host"), String)
        End Get
        Set(ByVal Value As String)
            CurrentRow("cs_host") = Value
        End Set
    End Property
    <System.ComponentModel.Browsable(False), _
       VelmeNex.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditorAttribute(), _
       System.ComponentModel.Description("Oracle Port"), _
       System.ComponentModel.DesignerSerializationVisibilityAttribute(
       System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property cs_port() As String
        Get
            Return CType(CurrentRow("cs_port"), String)
        End Get
        Set(ByVal Value As String)
            CurrentRow("cs_port") = Value
        End Set
    End Property
    <System.ComponentModel.Browsable(False), _
       VelmeNex.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditorAttribute(), _
       System.ComponentModel.Description("Oracle Service Name"), _
       System.ComponentModel.DesignerSerializationVisibilityAttribute(
       System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property cs_servicename() As String
        Get
            Return CType(CurrentRow("cs_servicename"), String)
        End Get
        Set(ByVal Value As String)
            CurrentRow("cs_servicename") = Value
        End Set
    End Property
    <System.ComponentModel.Browsable(False), _
       VelmeNex.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditorAttribute(), _
       System.ComponentModel.Description("Oracle Type"), _
       System.ComponentModel.DesignerSerializationVisibilityAttribute(
       System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property cs_oracletype() As Integer
        Get
            Return CType(CurrentRow("cs_oracletype"), Integer)
        End Get
        Set(ByVal Value As Integer)
            CurrentRow("cs_oracletype") = Value
        End Set
    End Property
    <System.ComponentModel.Browsable(False), _
       VelmeNex.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditorAttribute(), _
       System.ComponentModel.Description("Time Stamp"), _
       System.ComponentModel.DesignerSerializationVisibilityAttribute(
       System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property cs_created() As System.DateTime
        Get
            Return CType(CurrentRow("cs_created"), System.DateTime)
        End Get
        Set(ByVal Value As System.DateTime)
            CurrentRow("cs_created") = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns an enum type for fields
    ''' </summary>
    ''' <returns>
    ''' Returns a System.Type
    ''' </returns>
    Public Overrides Function GetFieldEnumType() As System.Type
        Return GetType(DbeConnectionData.DbeConnectionDataFieldNames)
    End Function

    ''' <summary>
    ''' Returns a strongly typed CheckFieldSecurityEventArgs object
    ''' </summary>
    ''' <param name="Field">
    ''' DbeConnectionData.DbeConnectionDataFieldNames
    ''' </param>
    ''' <param name="CustomField">
    ''' System.String
    ''' </param>
    ''' <param name="PermissionKey">
    ''' System.String
    ''' </param>
    ''' <param name="Perm">
    ''' VelmeNex.StrataFrame.Security.PermissionInfo object
    ''' </param>
    ''' <returns>
    ''' VelmeNex.StrataFrame.Business.CheckFieldSecurityEventArgs
    ''' </returns>
    Protected Overrides Function CreateNewFieldSecurityEventArgs( _
                                ByVal Field As System.Enum, _
                                ByVal CustomField As System.String, _
                                ByVal PermissionKey As System.String, _
                                ByVal Perm As VelmeNex.StrataFrame.Security.PermissionInfo) _
                                As VelmeNex.StrataFrame.Business.CheckFieldSecurityEventArgsBase
        Return New VelmeNex.StrataFrame.Business.CheckFieldSecurityEventArgs(Of Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData.DbeConnectionDataFieldNames)(Field, CustomField, PermissionKey, Perm)
    End Function

    ''' <summary>
    ''' Handles checking field level security for the instance of this 
    ''' class.
    ''' </summary>
    Public Event CheckFieldSecurity( _
                    ByVal sender As Object, _
                    ByVal e As VelmeNex.StrataFrame.Business.CheckFieldSecurityEventArgs(Of Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData.DbeConnectionDataFieldNames))

    ''' <summary>
    ''' Raises the CheckFieldSecurity event.
    ''' </summary>
    ''' <param name="e">
    ''' VelmeNex.StrataFrame.Business.CheckFieldSecurityEventArgsBase
    ''' </param>
    Protected Overrides Sub OnCheckFieldSecurity(ByVal e As VelmeNex.StrataFrame.Business.CheckFieldSecurityEventArgsBase)
        RaiseEvent CheckFieldSecurity(Me, CType(e, VelmeNex.StrataFrame.Business.CheckFieldSecurityEventArgs(Of Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData.DbeConnectionDataFieldNames)))
    End Sub

    ''' <summary>
    ''' Collection of PropertyDescriptor objects
    ''' </summary>
    ''' <remarks>
    ''' Built once when class is loaded.
    ''' </remarks>
    Private Shared _PropertyDescriptors As VelmeNex.StrataFrame.Business.PropertyDescriptorDictionary

    ''' <summary>
    ''' Simple field or related list property
    ''' </summary>
    ''' <remarks>
    ''' This is an inner class that represents a simple field or 
    ''' a related list in this class
    ''' </remarks>
    Private Class FieldDescriptor
        Inherits VelmeNex.StrataFrame.Business.FieldPropertyDescriptor(Of Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData.DbeConnectionDataFieldNames)

        Private Shared _ComponentType As System.Type = GetType(Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData)

        Public Sub New(ByVal field As Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData.DbeConnectionDataFieldNames, ByVal fieldType As System.Type)
            MyBase.New(field, fieldType)
        End Sub

        Public Overrides Function GetValue(ByVal component As Object) As Object
            Select Case Me.Field
                Case Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData.DbeConnectionDataFieldNames.cs_pk
                    Return CType(component, Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData).cs_pk
                Case Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData.DbeConnectionDataFieldNames.cs_parentpk
                    Return CType(component, Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData).cs_parentpk
                Case Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData.DbeConnectionDataFieldNames.cs_datasourcekey
                    Return CType(component, Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData).cs_datasourcekey
                Case Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData.DbeConnectionDataFieldNames.cs_datasourcetype
                    Return CType(component, Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData).cs_datasourcetype
                Case Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData.DbeConnectionDataFieldNames.cs_connectiontype
                    Return CType(component, Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData).cs_connectiontype
                Case Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData.DbeConnectionDataFieldNames.cs_server
                    Return CType(component, Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData).cs_server
                Case Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData.DbeConnectionDataFieldNames.cs_windowsauthentication
                    Return CType(component, Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData).cs_windowsauthentication
                Case Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData.DbeConnectionDataFieldNames.cs_username
                    Return CType(component, Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData).cs_username
                Case Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData.DbeConnectionDataFieldNames.cs_password
                    Return CType(component, Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData).cs_password
                Case Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData.DbeConnectionDataFieldNames.cs_initialcatalog
                    Return CType(component, Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData).cs_initialcatalog
                Case Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData.DbeConnectionDataFieldNames.cs_sharedsettingsversion
                    Return CType(component, Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData).cs_sharedsettingsversion
                Case Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData.DbeConnectionDataFieldNames.cs_sharedsettings
                    Return CType(component, Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData).cs_sharedsettings
                Case Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData.DbeConnectionDataFieldNames.cs_sharedsettingsfile
                    Return CType(component, Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData).cs_sharedsettingsfile
                Case Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData.DbeConnectionDataFieldNames.cs_host
                    Return CType(component, Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData).cs_host
                Case Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData.DbeConnectionDataFieldNames.cs_port
                    Return CType(component, Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData).cs_port
                Case Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData.DbeConnectionDataFieldNames.cs_servicename
                    Return CType(component, Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData).cs_servicename
                Case Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData.DbeConnectionDataFieldNames.cs_oracletype
                    Return CType(component, Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData).cs_oracletype
                Case Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData.DbeConnectionDataFieldNames.cs_created
                    Return CType(component, Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData).cs_created
                Case Else
                    Throw New VelmeNex.StrataFrame.Business.BusinessLayerException("Field not supported.")
            End Select
        End Function

        Public Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)
            Select Case Me.Field
                Case Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData.DbeConnectionDataFieldNames.cs_pk
                    CType(component, Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData).cs_pk = CType(value, Integer)
                    Exit Sub
                Case Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData.DbeConnectionDataFieldNames.cs_parentpk
                    CType(component, Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData).cs_parentpk = CType(value, Integer)
                    Exit Sub
                Case Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData.DbeConnectionDataFieldNames.cs_datasourcekey
                    CType(component, Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData).cs_datasourcekey = CType(value, String)
                    Exit Sub
                Case Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData.DbeConnectionDataFieldNames.cs_datasourcetype
                    CType(component, Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData).cs_datasourcetype = CType(value, VelmeNex.StrataFrame.Data.DataSourceTypeOptions)
                    Exit Sub
                Case Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData.DbeConnectionDataFieldNames.cs_connectiontype
                    CType(component, Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData).cs_connectiontype = CType(value, Integer)
                    Exit Sub
                Case Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData.DbeConnectionDataFieldNames.cs_server
                    CType(component, Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData).cs_server = CType(value, String)
                    Exit Sub
                Case Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData.DbeConnectionDataFieldNames.cs_windowsauthentication
                    CType(component, Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData).cs_windowsauthentication = CType(value, Boolean)
                    Exit Sub
                Case Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData.DbeConnectionDataFieldNames.cs_username
                    CType(component, Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData).cs_username = CType(value, String)
                    Exit Sub
                Case Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData.DbeConnectionDataFieldNames.cs_password
                    CType(component, Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData).cs_password = CType(value, String)
                    Exit Sub
                Case Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData.DbeConnectionDataFieldNames.cs_initialcatalog
                    CType(component, Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData).cs_initialcatalog = CType(value, String)
                    Exit Sub
                Case Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData.DbeConnectionDataFieldNames.cs_sharedsettingsversion
                    CType(component, Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData).cs_sharedsettingsversion = CType(value, String)
                    Exit Sub
                Case Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData.DbeConnectionDataFieldNames.cs_sharedsettings
                    CType(component, Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData).cs_sharedsettings = CType(value, Boolean)
                    Exit Sub
                Case Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData.DbeConnectionDataFieldNames.cs_sharedsettingsfile
                    CType(component, Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData).cs_sharedsettingsfile = CType(value, String)
                    Exit Sub
                Case Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData.DbeConnectionDataFieldNames.cs_host
                    CType(component, Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData).cs_host = CType(value, String)
                    Exit Sub
                Case Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData.DbeConnectionDataFieldNames.cs_port
                    CType(component, Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData).cs_port = CType(value, String)
                    Exit Sub
                Case Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData.DbeConnectionDataFieldNames.cs_servicename
                    CType(component, Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData).cs_servicename = CType(value, String)
                    Exit Sub
                Case Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData.DbeConnectionDataFieldNames.cs_oracletype
                    CType(component, Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData).cs_oracletype = CType(value, Integer)
                    Exit Sub
                Case Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData.DbeConnectionDataFieldNames.cs_created
                    CType(component, Global.VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData).cs_created = CType(value, Date)
                    Exit Sub
                Case Else
                    Throw New VelmeNex.StrataFrame.Business.BusinessLayerException("Field not supported.")
            End Select
        End Sub

        Public Overrides ReadOnly Property ComponentType() As System.Type
            Get
                Return _ComponentType
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Returns PropertyDescriptorDictionary containing FieldPropertyDescriptor 
    ''' objects and CustomPropertyDescriptor objects
    ''' </summary>
    Protected Overrides ReadOnly Property PropertyDescriptors() As VelmeNex.StrataFrame.Business.PropertyDescriptorDictionary
        Get
            Return _PropertyDescriptors
        End Get
    End Property
#End Region

#Region " PrimaryKeyFields "

    ''' <summary>
    ''' An array of strings that represent the primary key of the table
    ''' </summary>
    ''' <remarks>Set when class is loaded.</remarks>
    Private Shared _PrimaryKeyFields As String() = New String() _
        {"cs_pk"}

    ''' <summary>
    ''' An array of strings that represent the primary key of the table
    ''' </summary>
    ''' <value>string array</value>
    ''' <returns>Returns a string array</returns>
    Public Overrides ReadOnly Property PrimaryKeyFields() As String()
        Get
            Return _PrimaryKeyFields
        End Get
    End Property

#End Region

#Region " Where Clauses "

#End Region

    ''' <summary>
    ''' Enumeration of field names
    ''' </summary>
    Public Enum DbeConnectionDataFieldNames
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

    ''' <summary>
    ''' A list of all the field names - used to set up
    ''' Datatable.
    ''' </summary>
    Private Shared _AllFieldsList As System.Collections.Generic.List(Of String)

    ''' <summary>
    ''' A dictionary of all of the data types of the fields
    ''' </summary>
    Private Shared _FieldDbTypes As System.Collections.Generic.Dictionary(Of String, System.Data.DbType)

    ''' <summary>
    ''' Field to DbeFieldEnum dictionary 
    ''' </summary>
    ''' <remarks>Set when the class is loaded.</remarks>
    Private Shared _FieldEnums As VelmeNex.StrataFrame.Business.BusinessLayerFieldEnumDictionary

    ''' <summary>
    ''' A dictionary that maps field names to field lengths
    ''' </summary>
    ''' <value>Field name => Integer field length</value>
    ''' <returns>System.Collections.Generic.Dictionary(Of String, Integer) field names and lengths</returns>
    Private Shared _FieldLengths As System.Collections.Generic.Dictionary(Of String, Integer)

    ''' <summary>
    ''' A dictionary that maps field names to field native data types (based on the table schema)
    ''' </summary>
    ''' <value>Field name => Integer NativeDataType</value>
    ''' <returns>System.Collections.Generic.Dictionary(Of String, Integer) field names and native data types</returns>
    Private Shared _FieldNativeDbTypes As System.Collections.Generic.Dictionary(Of String, Integer)

    ''' <summary>
    ''' Initializes a dictionary used to store field level permission keys
    ''' </summary>
    ''' <returns>System.Collections.Generic.Dictionary(Of String, String) field names and permission keys</returns>
    ''' <remarks>Inheriting classes should define permission keys in code</remarks>
    Private Shared _FieldPermissionKeys As System.Collections.Generic.Dictionary(Of String, String)

    ''' <summary>
    ''' Builds the shared field information when the class is loaded.
    ''' </summary>
    Shared Sub New()
        _PropertyDescriptors = New VelmeNex.StrataFrame.Business.PropertyDescriptorDictionary(23)
        _PropertyDescriptors.Add("cs_pk", New FieldDescriptor(DbeConnectionDataFieldNames.cs_pk, GetType(Integer)))
        _PropertyDescriptors.Add("cs_parentpk", New FieldDescriptor(DbeConnectionDataFieldNames.cs_parentpk, GetType(Integer)))
        _PropertyDescriptors.Add("cs_datasourcekey", New FieldDescriptor(DbeConnectionDataFieldNames.cs_datasourcekey, GetType(String)))
        _PropertyDescriptors.Add("cs_datasourcetype", New FieldDescriptor(DbeConnectionDataFieldNames.cs_datasourcetype, GetType(VelmeNex.StrataFrame.Data.DataSourceTypeOptions)))
        _PropertyDescriptors.Add("cs_connectiontype", New FieldDescriptor(DbeConnectionDataFieldNames.cs_connectiontype, GetType(Integer)))
        _PropertyDescriptors.Add("cs_server", New FieldDescriptor(DbeConnectionDataFieldNames.cs_server, GetType(String)))
        _PropertyDescriptors.Add("cs_windowsauthentication", New FieldDescriptor(DbeConnectionDataFieldNames.cs_windowsauthentication, GetType(Boolean)))
        _PropertyDescriptors.Add("cs_username", New FieldDescriptor(DbeConnectionDataFieldNames.cs_username, GetType(String)))
        _PropertyDescriptors.Add("cs_password", New FieldDescriptor(DbeConnectionDataFieldNames.cs_password, GetType(String)))
        _PropertyDescriptors.Add("cs_initialcatalog", New FieldDescriptor(DbeConnectionDataFieldNames.cs_initialcatalog, GetType(String)))
        _PropertyDescriptors.Add("cs_sharedsettingsversion", New FieldDescriptor(DbeConnectionDataFieldNames.cs_sharedsettingsversion, GetType(String)))
        _PropertyDescriptors.Add("cs_sharedsettings", New FieldDescriptor(DbeConnectionDataFieldNames.cs_sharedsettings, GetType(Boolean)))
        _PropertyDescriptors.Add("cs_sharedsettingsfile", New FieldDescriptor(DbeConnectionDataFieldNames.cs_sharedsettingsfile, GetType(String)))
        _PropertyDescriptors.Add("cs_host", New FieldDescriptor(DbeConnectionDataFieldNames.cs_host, GetType(String)))
        _PropertyDescriptors.Add("cs_port", New FieldDescriptor(DbeConnectionDataFieldNames.cs_port, GetType(String)))
        _PropertyDescriptors.Add("cs_servicename", New FieldDescriptor(DbeConnectionDataFieldNames.cs_servicename, GetType(String)))
        _PropertyDescriptors.Add("cs_oracletype", New FieldDescriptor(DbeConnectionDataFieldNames.cs_oracletype, GetType(Integer)))
        _PropertyDescriptors.Add("cs_created", New FieldDescriptor(DbeConnectionDataFieldNames.cs_created, GetType(System.DateTime)))

        _AllFieldsList = New System.Collections.Generic.List(Of String)(18)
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

        _FieldDbTypes = New System.Collections.Generic.Dictionary(Of String, System.Data.DbType)(18)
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
        _FieldEnums.Add("cs_pk", DbeConnectionDataFieldNames.cs_pk)
        _FieldEnums.Add("cs_parentpk", DbeConnectionDataFieldNames.cs_parentpk)
        _FieldEnums.Add("cs_datasourcekey", DbeConnectionDataFieldNames.cs_datasourcekey)
        _FieldEnums.Add("cs_datasourcetype", DbeConnectionDataFieldNames.cs_datasourcetype)
        _FieldEnums.Add("cs_connectiontype", DbeConnectionDataFieldNames.cs_connectiontype)
        _FieldEnums.Add("cs_server", DbeConnectionDataFieldNames.cs_server)
        _FieldEnums.Add("cs_windowsauthentication", DbeConnectionDataFieldNames.cs_windowsauthentication)
        _FieldEnums.Add("cs_username", DbeConnectionDataFieldNames.cs_username)
        _FieldEnums.Add("cs_password", DbeConnectionDataFieldNames.cs_password)
        _FieldEnums.Add("cs_initialcatalog", DbeConnectionDataFieldNames.cs_initialcatalog)
        _FieldEnums.Add("cs_sharedsettingsversion", DbeConnectionDataFieldNames.cs_sharedsettingsversion)
        _FieldEnums.Add("cs_sharedsettings", DbeConnectionDataFieldNames.cs_sharedsettings)
        _FieldEnums.Add("cs_sharedsettingsfile", DbeConnectionDataFieldNames.cs_sharedsettingsfile)
        _FieldEnums.Add("cs_host", DbeConnectionDataFieldNames.cs_host)
        _FieldEnums.Add("cs_port", DbeConnectionDataFieldNames.cs_port)
        _FieldEnums.Add("cs_servicename", DbeConnectionDataFieldNames.cs_servicename)
        _FieldEnums.Add("cs_oracletype", DbeConnectionDataFieldNames.cs_oracletype)
        _FieldEnums.Add("cs_created", DbeConnectionDataFieldNames.cs_created)
        _FieldEnums.Add("CUSTOM_FIELD", DbeConnectionDataFieldNames.CUSTOM_FIELD)

        _FieldLengths = New System.Collections.Generic.Dictionary(Of String, Integer)(18)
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

        _FieldNativeDbTypes = New System.Collections.Generic.Dictionary(Of String, Integer)(18)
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

        _FieldPermissionKeys = New System.Collections.Generic.Dictionary(Of String, String)(18)
    End Sub

#Region " Custom PropertyDescriptor Bound Properties "

    Private Shared _AreCustomDescriptorsEvaluated As Boolean = False
    Protected Overrides ReadOnly Property AreCustomDescriptorsEvaluated() As Boolean
        Get
            Dim MyBase_CustomDescriptor As Boolean = _AreCustomDescriptorsEvaluated
            _AreCustomDescriptorsEvaluated = True
            Return MyBase_CustomDescriptor
        End Get
    End Property


#End Region

#Region " Custom Methods "

    ''' <summary>
    ''' The data set containing connection data.
    ''' </summary>
    Private _ConnectionDataSet As System.Data.DataSet

    ''' <summary>
    ''' Based on the specified application persists, fill all connections for the
    ''' application into the datatable.
    ''' </summary>
    ''' <param name="ApplicationPK">The application persist</param>
    Public Sub FillAll(ByVal ApplicationPK As Integer)
        _ApplicationPK = ApplicationPK
        _ConnectionDataSet = OpenConnectionData()

        Me.CopyDataFrom(_ConnectionDataSet.Tables("Connections"), VelmeNex.StrataFrame.Business.BusinessCloneDataType.ClearAndFillFromCompleteTable)

        Me.Filter = "cs_parentpk='" & Me._ApplicationPK.ToString & "'"
    End Sub

    Private _ApplicationPK As Integer

    ''' <summary>
    ''' Make a new connection.  Ensures that the proper information is available
    ''' to the developer on retrieval.
    ''' </summary>
    Public Overloads Sub Add()
        Dim dropFilter As String = Me.Filter
        Me.Filter = ""
        MyBase.Add()
        Dim newPk As Integer = Me.cs_pk
        Me.Filter = dropFilter
        Me.SeekToPrimaryKey(newPk)
    End Sub

    ''' <summary>
    ''' Opens connection data file, ensures call file settings are current, adds missing fields
    ''' adds missing applications and returns the open and verified data.
    ''' </summary>
    ''' <returns>
    ''' Open and verified connection data file
    ''' </returns>
    Public Function OpenConnectionData() As System.Data.DataSet
        Return VelmeNex.StrataFrame.Xml.XmlBasics.OpenXmlFile("1.3.0.5", "Connections", GetConnectionDataLocation, CreateConnectionDataFile, True)
    End Function

    ''' <summary>
    ''' Return the connection data path.
    ''' </summary>
    Public Function GetConnectionDataLocation() As String
        Return GetDataFolder() & "Connections.dat"
    End Function

    Private Function GetDataFolder() As String
        If (Not System.IO.Directory.Exists(ConnectionManager.ConnectionDataFolder)) Then
            System.IO.Directory.CreateDirectory(ConnectionManager.ConnectionDataFolder)
        End If
        Return ConnectionManager.ConnectionDataFolder
    End Function

    ''' <summary>
    ''' Returns an array of data columns for creating a connection xml data file.
    ''' </summary>
    ''' <returns>An array of data columns for the purpose of creating a connection xml data file.</returns>
    Private Function CreateConnectionDataFile() As System.Collections.Generic.List(Of System.Data.DataColumn)
        Dim columns As New List(Of System.Data.DataColumn)

        columns.Add(VelmeNex.StrataFrame.Xml.XmlBasics.CreateXmlDataColumn("cs_pk", GetType(Integer), 0))
        columns.Add(VelmeNex.StrataFrame.Xml.XmlBasics.CreateXmlDataColumn("cs_parentpk", GetType(Integer), 0))
        columns.Add(VelmeNex.StrataFrame.Xml.XmlBasics.CreateXmlDataColumn("cs_datasourcekey", GetType(String), ""))
        columns.Add(VelmeNex.StrataFrame.Xml.XmlBasics.CreateXmlDataColumn("cs_datasourcetype", GetType(Integer), 0))
        columns.Add(VelmeNex.StrataFrame.Xml.XmlBasics.CreateXmlDataColumn("cs_server", GetType(String), ""))
        columns.Add(VelmeNex.StrataFrame.Xml.XmlBasics.CreateXmlDataColumn("cs_windowsauthentication", GetType(Boolean), True))
        columns.Add(VelmeNex.StrataFrame.Xml.XmlBasics.CreateXmlDataColumn("cs_username", GetType(String), ""))
        columns.Add(VelmeNex.StrataFrame.Xml.XmlBasics.CreateXmlDataColumn("cs_password", GetType(String), ""))
        columns.Add(VelmeNex.StrataFrame.Xml.XmlBasics.CreateXmlDataColumn("cs_initialcatalog", GetType(String), ""))
        columns.Add(VelmeNex.StrataFrame.Xml.XmlBasics.CreateXmlDataColumn("cs_host", GetType(String), ""))
        columns.Add(VelmeNex.StrataFrame.Xml.XmlBasics.CreateXmlDataColumn("cs_port", GetType(String), "1521"))
        columns.Add(VelmeNex.StrataFrame.Xml.XmlBasics.CreateXmlDataColumn("cs_servicename", GetType(String), ""))
        columns.Add(VelmeNex.StrataFrame.Xml.XmlBasics.CreateXmlDataColumn("cs_oracletype", GetType(Integer), 0))
        columns.Add(VelmeNex.StrataFrame.Xml.XmlBasics.CreateXmlDataColumn("cs_sharedsettingsversion", GetType(String), ""))
        columns.Add(VelmeNex.StrataFrame.Xml.XmlBasics.CreateXmlDataColumn("cs_sharedsettings", GetType(Boolean), False))
        columns.Add(VelmeNex.StrataFrame.Xml.XmlBasics.CreateXmlDataColumn("cs_sharedsettingsfile", GetType(String), ""))
        columns.Add(VelmeNex.StrataFrame.Xml.XmlBasics.CreateXmlDataColumn("cs_created", GetType(DateTime), DateTime.Now))

        Return columns
    End Function

    ''' <summary>
    ''' Saves the datatable to XML
    ''' </summary>
    Public Sub SaveToXML()
        _ConnectionDataSet.Tables.Remove("Connections")
        ' A table saved before a later fill still belongs to that fill's data set.
        If CurrentDataTable.DataSet IsNot Nothing Then CurrentDataTable.DataSet.Tables.Remove(CurrentDataTable)
        CurrentDataTable.TableName = "Connections"
        _ConnectionDataSet.Tables.Add(CurrentDataTable)
        VelmeNex.StrataFrame.Xml.XmlBasics.WriteXmlFile(_ConnectionDataSet,
                                               GetConnectionDataLocation, True)
        CurrentDataTable.AcceptChanges()
    End Sub

    Private Sub DTEConnectionData_CheckRulesOnCurrentRow(ByVal e As VelmeNex.StrataFrame.Business.CheckRulesEventArgs) Handles MyBase.CheckRulesOnCurrentRow
        Select Case Me.cs_datasourcetype
            Case Data.DataSourceTypeOptions.SQL
                SQLServerRules()
            Case Data.DataSourceTypeOptions.Access, Data.DataSourceTypeOptions.Excel
                OLEDBRules()
            Case Data.DataSourceTypeOptions.Oracle
                OracleRules()
        End Select
    End Sub

    Private Sub DTEConnectionData_SetDefaultValues() Handles MyBase.SetDefaultValues
        cs_parentpk = Me._ApplicationPK
        cs_pk = GetUniquePrimaryKey()

        cs_created = Date.Now
    End Sub

    Private Sub OracleRules()
        If (cs_windowsauthentication = False) Then
            If (cs_username.Trim.Length = 0) Then
                AddBrokenRule(DbeConnectionDataFieldNames.cs_username, "This field requires entry when using Oracle authentication.")
            End If
            If (cs_password.Trim.Length = 0) Then
                AddBrokenRule(DbeConnectionDataFieldNames.cs_password, "This field requires entry when using Oracle authentication.")
            End If
        End If

        If (cs_sharedsettings = True) Then
            If (cs_sharedsettingsfile.Trim.Length = 0) Then
                AddBrokenRule(DbeConnectionDataFieldNames.cs_sharedsettingsfile, "This field requires entry when using Shared Settings.")
            End If
            If (IO.File.Exists(cs_sharedsettingsfile) = False) Then
                AddBrokenRule(DbeConnectionDataFieldNames.cs_sharedsettingsfile, "The specified shared settings file does not exist.")
            End If
        End If

        Select Case cs_oracletype
            Case StrataFrame.Data.OracleTypeOptions.TNS
                If (cs_server.Trim.Length = 0) Then
                    AddBrokenRule(DbeConnectionDataFieldNames.cs_server, "This field requires entry.")
                End If
            Case StrataFrame.Data.OracleTypeOptions.EZConnect
                If (cs_host.Trim.Length = 0) Then
                    AddBrokenRule(DbeConnectionDataFieldNames.cs_host, "This field requires entry.")
                End If

                Try
                    If (Integer.Parse(cs_port) < 1 OrElse Integer.Parse(cs_port) > 65000) Then
                        AddBrokenRule(DbeConnectionDataFieldNames.cs_port, "Invalid port number.  Enter a value between 1 and 65000.")
                    End If
                Catch ex As Exception
                    AddBrokenRule(DbeConnectionDataFieldNames.cs_port, "The port must be a numeric value between 1 and 65000.")
                End Try

                If (cs_servicename.Trim.Length = 0) Then
                    AddBrokenRule(DbeConnectionDataFieldNames.cs_servicename, "This field requires entry.")
                End If
        End Select
    End Sub

    Private Sub SQLServerRules()
        If (cs_windowsauthentication = False) Then
            If (cs_username.Trim.Length = 0) Then
                AddBrokenRule(DbeConnectionDataFieldNames.cs_username, "This field requires entry when using SQL authentication.")
            End If
            If (cs_password.Trim.Length = 0) Then
                AddBrokenRule(DbeConnectionDataFieldNames.cs_password, "This field requires entry when using SQL authentication.")
            End If
        End If

        If (cs_sharedsettings = True) Then
            If (cs_sharedsettingsfile.Trim.Length = 0) Then
                AddBrokenRule(DbeConnectionDataFieldNames.cs_sharedsettingsfile, "This field requires entry when using Shared Settings.")
            End If
            If (IO.File.Exists(cs_sharedsettingsfile) = False) Then
                AddBrokenRule(DbeConnectionDataFieldNames.cs_sharedsettingsfile, "The specified shared settings file does not exist.")
            End If
        End If

        If (cs_initialcatalog.Trim.Length = 0) Then
            AddBrokenRule(DbeConnectionDataFieldNames.cs_initialcatalog, "A database name must be specified.")
        End If
    End Sub

    Private Sub OLEDBRules()
        If (cs_sharedsettings = True) Then
            If (cs_sharedsettingsfile.Trim.Length = 0) Then
                AddBrokenRule(DbeConnectionDataFieldNames.cs_sharedsettingsfile, "This field requires entry when using Shared Settings.")
            End If
            If (IO.File.Exists(cs_sharedsettingsfile) = False) Then
                AddBrokenRule(DbeConnectionDataFieldNames.cs_sharedsettingsfile, "The specified shared settings file does not exist.")
            End If
        End If

        If (cs_initialcatalog.Trim.Length = 0) Then
            AddBrokenRule(DbeConnectionDataFieldNames.cs_initialcatalog, "A database must be specified.")
        End If
        If (IO.File.Exists(cs_initialcatalog) = False) Then
            AddBrokenRule(DbeConnectionDataFieldNames.cs_initialcatalog, "The specified database cannot be located.")
        End If
    End Sub

    Private Function GetUniquePrimaryKey() As Integer
        Dim pk As Integer = 1
        Try
            pk = CInt(Me.CurrentDataTable.Select("cs_pk > 0", "cs_pk DESC")(0)("cs_pk")) + 1
        Catch ex As Exception
            'No data - table most likely empty.
        End Try

        Return pk
    End Function

#End Region

End Class
End Namespace
