' Names the database back ends a connection can target, numbered starting from one.
Namespace Data
Public Enum DBEDatabaseConnectionType
    SQLServer = 1
    Access = 2
    VisualFoxPro = 3
End Enum
End Namespace
