Imports Microsoft.Data.SqlClient

Namespace DBEngine.SQL
''' <summary>
''' Holds one SqlConnection at a time. Failures come back as False plus GetLastErrorMessage rather
''' than as exceptions.
''' </summary>
Public Class SQLStructure

    ''' <summary>
    ''' Holds the last failure message. No later successful call clears it.
    ''' </summary>
    Private _LastErrorMessage As String = ""
    Private oSQLConn As SqlConnection

    ''' <summary>
    ''' Returns the message trimmed. It is empty until the first failure.
    ''' </summary>
    Public Function GetLastErrorMessage() As String
        Return _LastErrorMessage.Trim
    End Function
    ''' <summary>
    ''' Connects to a specified SQL Server through either trusted or untrusted authentication.
    ''' </summary>
    ''' <param name="SQLServername"></param>
    ''' <param name="UserName"></param>
    ''' <param name="Password"></param>
    ''' <returns>True if successful</returns>
    ''' <remarks></remarks>

    Public Function SQLConnect(ByVal SQLServername As String, Optional UserName As String = "", Optional Password As String = "") As Boolean
        Dim ConnStr As String

        ' A blank user name selects Windows integrated authentication, and any password is then
        ' ignored.
        If UserName.Trim.Length = 0 Then
            ConnStr = "server=" & SQLServername.Trim & ";Integrated Security=SSPI;Persist Security Info=False"
        Else
            Dim csb As New SqlConnectionStringBuilder()
            csb.DataSource = SQLServername.Trim
            csb.UserID = UserName.Trim
            csb.Password = Password
            ConnStr = csb.ConnectionString
        End If

        If oSQLConn IsNot Nothing Then oSQLConn.Dispose()
        oSQLConn = New SqlConnection(ConnStr)
        Try
            oSQLConn.Open()
        Catch ex As Exception
            _LastErrorMessage = ex.Message
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Disconnects from a previously connected SQL Server.
    ''' </summary>
    ''' <returns>True if successful</returns>
    ''' <remarks></remarks>

    Public Function SQLDisconnect() As Boolean
        Try
            ' If SQLConnect was never called, oSQLConn is Nothing, so this returns False and
            ' records the null-reference message.
            oSQLConn.Close()
        Catch ex As Exception
            _LastErrorMessage = ex.Message
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Deletes a database with the given name and connects to a SQLServer with the given credentials.
    ''' </summary>
    ''' <param name="DatabaseName"></param>
    ''' <param name="SQLServerName"></param>
    ''' <param name="UserName"></param>
    ''' <param name="Password"></param>
    ''' <returns>True if successfull</returns>
    ''' <remarks></remarks>

    Public Function DeleteDatabase(ByVal DatabaseName As String, ByVal SQLServerName As String, Optional UserName As String = "", Optional Password As String = "") As Boolean
        Dim ReturnValue As Boolean = False
        If SQLConnect(SQLServerName, UserName, Password) Then
            ReturnValue = DeleteDatabase(DatabaseName)
        End If

        ' Runs after both the success and the failure result of SQLConnect, so the connection is
        ' closed either way.
        SQLDisconnect()

        Return ReturnValue
    End Function
    ''' <summary>
    ''' Deletes a database with the given name.  Database must be connected.
    ''' </summary>
    ''' <param name="DatabaseName"></param>
    ''' <returns>True if successfull</returns>
    ''' <remarks></remarks>
    Public Function DeleteDatabase(ByVal DatabaseName As String) As Boolean


        ' Needs a prior successful SQLConnect. Without one the command cannot execute, and False
        ' is returned.
        Try
            ' The brackets quote the trimmed name as an identifier. Doubling each ']' stops it
            ' ending the quote early, so a]b becomes [a]]b].
            Dim oCom As New SqlCommand("DROP DATABASE [" & DatabaseName.Trim.Replace("]", "]]") & "]", oSQLConn)
            oCom.ExecuteNonQuery()
        Catch ex As Exception
            _LastErrorMessage = ex.Message
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Creates a database with the given name and connects to a SQLServer with the given credentials.
    ''' </summary>
    ''' <param name="DatabaseName"></param>
    ''' <param name="SQLServerName"></param>
    ''' <param name="UserName"></param>
    ''' <param name="Password"></param>
    ''' <returns>True if successfull</returns>
    ''' <remarks></remarks>
    '''

    Public Function CreateDatabase(ByVal DatabaseName As String, ByVal SQLServerName As String, Optional UserName As String = "", Optional Password As String = "") As Boolean
        Dim ReturnValue As Boolean = False
        If SQLConnect(SQLServerName, UserName, Password) Then
            ReturnValue = CreateDatabase(DatabaseName)
        End If

        SQLDisconnect()

        Return ReturnValue
    End Function
    ''' <summary>
    ''' Creates a database with the given name.  Database must be connected.
    ''' </summary>
    ''' <param name="DatabaseName"></param>
    ''' <returns>True if successfull</returns>
    ''' <remarks></remarks>
    Public Function CreateDatabase(ByVal DatabaseName As String) As Boolean


        Try
            ' Uses the same trimming and bracket quoting as DeleteDatabase, so a]b becomes [a]]b].
            Dim oCom As New SqlCommand("CREATE DATABASE [" & DatabaseName.Trim.Replace("]", "]]") & "]", oSQLConn)
            oCom.ExecuteNonQuery()
        Catch ex As Exception
            _LastErrorMessage = ex.Message
            Return False
        End Try
        Return True
    End Function
End Class
End Namespace
