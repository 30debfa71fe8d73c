Imports VelmeNex.StrataFrame.Tools
Namespace DBEngine.SQL
''' <summary>
''' Enumerated value for couple of different Namespace
''' items.
''' </summary>
''' <remarks>
    ''' </remarks>
Public Enum AssemblyProcedureNameType
    MethodNameOnly = 1
    ClassName_MethodName = 2
End Enum
''' <summary>
''' Enumerated value for the levels to deploy from the StartingPoint.
''' </summary>
''' <remarks>
''' </remarks>
Public Enum DBEDeploymentChildrenLevels
    None = 0
    One = 1
    Two = 2
    Three = 3
    Four = 4
    Five = 5
    Six = 6
    Seven = 7
    Eight = 8
    Nine = 9
    Ten = 10
    ''' <summary>
    ''' As a plain value, 10000 compares greater than every numbered level.
    ''' </summary>
    Infinite = 10000
End Enum
''' <summary>
''' Enumerated value for where to retrieve the data from (if any)
''' </summary>
''' <remarks>
''' </remarks>
Public Enum DBEDeploymentDataImportType
    FromStaticXMLFile = 0
    FromSQLServer = 1
End Enum
''' <summary>
''' Enumerated value for how data in A given table will be merged.
''' </summary>
''' <remarks>
''' These enums are based on things a DBAdmin might need to decide to:
''' 1. delete (truncate) an existing data table worth of data and reload.
''' 2. move one or more datarows from the deployment package into the existing table.
''' 3. do either as above based on certain conditions.
''' </remarks>
Public Enum DBEDeploymentMergeType
    ''' <summary>
    ''' If the target table has ANY data in it, do not deploy ANY data (e.g. CONTROLLER or DEFAULT tables)
    ''' </summary>
    Ignore
    ''' <summary>
    ''' Delete all export data currently in the table and load the deployment data as defined.
    ''' </summary>
    Overwrite
    ''' <summary>
    ''' Deploy/migrate ONLY the defined data rows in the deployment package.
    ''' </summary>
    Merge

#Region "New Merge Types"

    ''' <summary>
    ''' The three members below continue the implicit numbering after Merge, at 3, 4 and 5.
    ''' Inserting members above them renumbers them.
    ''' </summary>
    <EnumDisplayValue("Only Deploy if Table is Empty")>
    DeployIfTableEmpty

    <EnumDisplayValue("Clear Table and Bulk Insert (Fastest)")>
    ClearTableAndInsert

    <EnumDisplayValue("Check If Exists, Then Write (Slower)")>
    CheckIfExistsThenWrite

#End Region

End Enum
Public Enum DBEHistoryType
    Rename = 0
    Delete = 1
End Enum
''' <summary>
''' Enumerated value for each XmlSQLBase derived object.
''' </summary>
''' <remarks>
''' Required enumeration for a number of different Namespace objects.
''' </remarks>
Public Enum DBEObjectType
    ''' <summary>
    ''' None is 6 rather than 0, so a default-initialised variable holds Profile, not None.
    ''' </summary>
    Profile = 0
    Database = 1
    Table = 2
    Index = 3
    Relationship = 4
    Server = 5
    None = 6
    History = 7
    PackageData = 8
    Field = 9
    FileGroup = 10
    DataFile = 11
    DeploymentData = 12
    TablesFolder = 13
    ViewsFolder = 14
    View = 15
    ViewIndex = 16
    StoredProcedure = 17
    Assembly = 18
    Schema = 19
    UserDefinedFunction = 20
    Script = 21
    Trigger = 22
End Enum
''' <summary>
''' The default value 0 is Create, not None.
''' </summary>
Public Enum DBEOperationType
    Create = 0
    Drop = 1
    Alter = 2
    Rename = 3
    None = 4
    VerifyExist = 5
    VerifyCorrect = 6
End Enum
''' <summary>
''' A value for how to use SQL Data File Growth Properties.
''' </summary>
''' <remarks>
''' </remarks>
Public Enum DBESQLGrowthType
    ''' <summary>
    ''' With implicit numbering None is 0, so it is the default.
    ''' </summary>
    None
    Percent
    MegaBytes
End Enum
''' <summary>
''' Starts at 1, so a default-initialised variable holds 0, which matches no member.
''' </summary>
Public Enum DBEScriptType
    PreProfileScript = 1
    PostProfileScript = 2
    DeployAfterTablesScript = 3
End Enum
''' <summary>
''' Enumerated value for CRUD SQL Type of stored procedures
''' </summary>
''' <remarks>
''' </remarks>
Public Enum DBEStoredProcedureType
    Insert
    Update
    ''' <summary>
    ''' Bracketed because Delete is a Visual Basic keyword.
    ''' </summary>
    [Delete]
    Other
End Enum
''' <summary>
''' SQLServer is 0 here but 1 in DBEDatabaseConnectionType, so casting one enum to the other shifts
''' the meaning.
''' </summary>
Public Enum DatabaseType
    SQLServer = 0
    Access = 1
    VisualFoxPro = 2
    DeploymentPackage = 3
End Enum
''' <summary>
''' Enumerated index order used by SQLIndexFields with XmlSqlIndexes
''' </summary>
''' <remarks>
''' </remarks>
Public Enum IndexOrder
    Ascending = 0
    Descending = 1
End Enum
Public Enum SQLIndexType
    Primary = 0
    Unique = 1
    Index = 2
End Enum

Public Enum SQLIndexUniqueType
    Constraint = 0
    Index = 1
End Enum

''' <summary>
''' Fields declared with Dim in a Structure are Public.
''' </summary>
Public Structure SQLServerInfo
    Dim Server As String
    Dim Version As String
    Dim InstanceName As String
    Dim IsClustered As Boolean
    Dim IsLocal As Boolean
    Dim Name As String
End Structure
End Namespace
