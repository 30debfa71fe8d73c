Namespace Data

    ''' <summary>
    ''' The kinds of data source a connection (Connections.dat, a shared settings file) is made for.
    ''' The stored value is the number, so every name of one kind has the same number.
    ''' </summary>
    Public Enum DataSourceTypeOptions
        ''' <summary>Microsoft SQL Server.</summary>
        SQLServer = 0
        SQL = 0
        ''' <summary>Oracle, through the Oracle client.</summary>
        Oracle = 1
        Oracle9i = 1
        ''' <summary>A Microsoft Access database file (*.mdb) through OLE DB.</summary>
        Access = 2
        Access9 = 2
        AccessOle = 2
        MSAccess = 2
        MicrosoftAccess = 2
        ''' <summary>A Visual FoxPro database (*.dbc) through OLE DB.</summary>
        VisualFoxPro = 3
        VFP9 = 3
        ''' <summary>An Excel workbook through OLE DB.</summary>
        Excel = 4
        ''' <summary>Any other OLE DB provider.</summary>
        OLEDB = 5
    End Enum

    ''' <summary>
    ''' How an Oracle connection names its server (cs_oracletype, ss_oracletype).
    ''' </summary>
    Public Enum OracleTypeOptions
        ''' <summary>A TNS alias (Transparent Network Substrate), kept in the server field.</summary>
        TNS = 0
        Server = 0
        ''' <summary>Host, port and service name (Easy Connect).</summary>
        EZConnect = 1
        EnterpriseManager = 1
    End Enum

End Namespace
