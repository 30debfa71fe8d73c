' Wraps one SqlConnection to a SQL Server instance and can also list the database names on that
' server and the servers visible on the network. Connect builds a connection string with a
' five-second timeout and uses Windows integrated security when both user name and password are
' empty. After opening, it either loads the sorted database names into Databases or, for a
' check-only call, disconnects at once. A SqlException is caught and recorded in ErrorOccurred and
' ErrorMessage instead of being thrown. Connect refuses to run while a connection is held, so
' Disconnect or Dispose must release the current one first.
Imports Microsoft.Data.Sql
Imports System.Data.Common
Imports Microsoft.Data.SqlClient
Namespace DBEngine.SQL
Public Class SQLServerSchema
    Implements IDisposable

    ' OLE Provider has been discontinued in SQL Server 2008
    ' http://msdn.microsoft.com/en-us/library/cc707782.aspx

#Region "Private Variables"

    ''' <summary>
    ''' Holds a value only while a connection is held. IsConnected, Connect and Disconnect all test
    ''' it against Nothing.
    ''' </summary>
    Private _Conn As SqlConnection
    Private _Databases As New List(Of String)
    ''' <summary>
    ''' Once a SqlException in Connect sets this, later successful calls leave it True. ErrorMessage
    ''' likewise keeps the last failure text.
    ''' </summary>
    Private _ErrorOccurred As Boolean = False
    Private _ErrorMessage As String = ""

#End Region

#Region "Public Properties"

    Public ReadOnly Property Databases() As List(Of String)
        Get
            Return _Databases
        End Get
    End Property
    Public ReadOnly Property ErrorOccurred() As Boolean
        Get
            Return _ErrorOccurred
        End Get
    End Property
    Public ReadOnly Property ErrorMessage() As String
        Get
            Return _ErrorMessage
        End Get
    End Property
    Public ReadOnly Property IsConnected() As Boolean
        Get
            Dim Result As Boolean = False


            ' Reports only that a connection object is held, not whether it is actually open.
            If _Conn IsNot Nothing Then
                Result = True
            End If

            Return Result
        End Get
    End Property

#End Region

#Region "Public Methods"

    Public Function Disconnect() As Boolean

        If _Conn Is Nothing Then
            Return False
        End If

        ' Disconnects hard.  This will extend if need be.
        Try
            ' Errors from Close are swallowed so the reference below is always cleared.
            _Conn.Close()
        Catch ex As Exception
        End Try
        _Conn = Nothing
        Return True
    End Function
    Public Function Connect(SQLServername As String, Optional UserName As String = "", Optional Password As String = "", Optional CheckConnectionOnly As Boolean = False) As Boolean

        ' An existing connection is never replaced. The call returns False without touching the
        ' error fields.
        If _Conn IsNot Nothing Then
            Return False
        End If

        Dim bConnect As Boolean = True

        ' set up SQL Connection
        Dim csb As New SqlConnectionStringBuilder()

        csb.DataSource = SQLServername
        csb.ConnectTimeout = 5


        ' Integrated security applies only when both values are empty. A user name with an empty
        ' password still uses a SQL login.
        If UserName.Length = 0 AndAlso Password.Length = 0 Then
            csb.IntegratedSecurity = True
        Else
            csb.DataSource = SQLServername
            csb.IntegratedSecurity = False
            csb.UserID = UserName
            csb.Password = Password
        End If

        Try
            _Conn = New SqlConnection(csb.ToString())

            _Conn.Open()

            ' end of connecting only
            If CheckConnectionOnly = False Then
                LoadDatabases()

            Else
                ' A check-only connect closes right after a successful open. Databases is left
                ' unchanged and IsConnected reads False afterward.
                Disconnect()
                'end of connecting and loading
            End If

        Catch ex As SqlException
            ' Only SqlException is handled here. Other exception types reach the caller, and
            ' IsValidConnection catches them.
            Disconnect()
            _ErrorOccurred = True

            _ErrorMessage = ex.Message.Trim

            bConnect = False
        End Try

        Return bConnect
    End Function
    ''' <summary>
    ''' Needs an open _Conn. It replaces Databases with the database_name column of the GetSchema
    ''' "databases" collection.
    ''' </summary>
    Private Sub LoadDatabases()
        ' load databases
        Dim table As DataTable

        ' ''get all 
        table = _Conn.GetSchema("databases")


        _Databases.Clear()

        For Each row As DataRow In table.Rows
            _Databases.Add(CStr(row("database_name")))
        Next row

        _Databases.Sort()
    End Sub

    ''' <summary>
    ''' Queries the server on every call instead of reading Databases, so it needs a connection
    ''' still open from a full Connect.
    ''' </summary>
    Public Function IsDatabase(ByVal DatabaseName As String) As Boolean

        ' load databases
        Dim table As DataTable
        Dim List As New List(Of String)
        ' ''get all 
        table = _Conn.GetSchema("databases")

        For Each row As DataRow In table.Rows
            List.Add(CStr(row("database_name")).ToUpper)
        Next row

        ' Both sides are upper-cased, so the match ignores case: "master" matches "MASTER".
        Return List.Contains(DatabaseName.ToUpper)

    End Function
    ''' <summary>
    ''' This function returns a list of locally accessible database servers.
    ''' </summary>
    ''' <returns>List of server names</returns>
    ''' <remarks>
    ''' If no service is available it will throw an exception.
    ''' </remarks>
    Public Function LoadSQLServerList() As List(Of String)

        ' Does not use _Conn. SqlDataSourceEnumerator queries the network for visible instances.
        Dim SQLServerList As New List(Of String)
        ' Retrieve the enumerator instance and then the data.
        Dim table As DataTable = SqlDataSourceEnumerator.Instance.GetDataSources()


        For Each row As DataRow In table.Rows

            If (Not row.IsNull("InstanceName")) Then
                ' A named instance becomes "Server\Instance", so ServerName SRV1 with InstanceName
                ' SQLEXPRESS gives SRV1\SQLEXPRESS. A default instance gives only the server name.
                SQLServerList.Add(CStr(row("ServerName")) & "\" & CStr(row("InstanceName")))
            Else
                SQLServerList.Add(CStr(row("ServerName")))
            End If

        Next row

        Return SQLServerList

    End Function
    Public Function IsValidConnection(SQLServerName As String, Optional UserName As String = "", Optional Password As String = "") As Boolean
        Dim Result As Boolean = False

        Try

            ' Uses a check-only connect, so nothing stays open. It returns False while another
            ' connection is held.
            Result = Connect(SQLServerName, UserName, Password, True)

        Catch ex As Exception
            Result = False
        End Try

        Return Result
    End Function
    Sub New()

    End Sub
    Sub New(SQLServername As String, Optional UserName As String = "", Optional Password As String = "")
        ' The result is discarded, so a failure shows only through ErrorOccurred and ErrorMessage.
        Connect(SQLServername, UserName, Password, False)
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        If _Conn IsNot Nothing Then
            Disconnect()
        End If
    End Sub
#End Region

End Class
End Namespace
