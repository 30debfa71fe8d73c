Imports Microsoft.Data.SqlClient

Namespace UI.Windows.Forms

    ''' <summary>
    ''' One criterion of a browse search: a field, an operator and its value (two values for
    ''' Between). It writes itself into a WHERE clause with its values as parameters.
    ''' </summary>
    Public Class WhereStatement

        Private _FieldName As String = ""
        Private _SearchOperator As SearchFieldOperator = SearchFieldOperator.Equals
        Private ReadOnly _Values As New List(Of Object)

        Public Sub New(ByVal fieldName As String, ByVal searchOperator As SearchFieldOperator, ByVal ParamArray values() As Object)
            _FieldName = fieldName
            _SearchOperator = searchOperator
            If values IsNot Nothing Then _Values.AddRange(values)
        End Sub

        Public Property FieldName() As String
            Get
                Return _FieldName
            End Get
            Set(ByVal value As String)
                _FieldName = value
            End Set
        End Property

        Public Property SearchOperator() As SearchFieldOperator
            Get
                Return _SearchOperator
            End Get
            Set(ByVal value As SearchFieldOperator)
                _SearchOperator = value
            End Set
        End Property

        ''' <summary>
        ''' The value compared with the field (Values(0)), and for Between the upper bound
        ''' (Values(1)). A String value is compared as text; Nothing or DBNull with Equals or
        ''' DoesNotEqual tests for NULL.
        ''' </summary>
        Public ReadOnly Property Values() As List(Of Object)
            Get
                Return _Values
            End Get
        End Property

        ''' <summary>
        ''' The condition for the WHERE clause, such as "[cust_name] LIKE @w0 ESCAPE '\'"; its
        ''' values are added to the command as parameters. With caseInsensitive, text values are
        ''' compared in upper case on both sides.
        ''' </summary>
        Public Function BuildCondition(ByVal command As SqlCommand, ByVal caseInsensitive As Boolean) As String
            Dim Value As Object = If(_Values.Count > 0, _Values(0), Nothing)
            Dim Field As String = QuoteField(_FieldName)
            Dim IsText As Boolean = TypeOf Value Is String
            Dim Op As SearchFieldOperator = _SearchOperator
            If Op = SearchFieldOperator.Default Then Op = If(IsText, SearchFieldOperator.BeginsWith, SearchFieldOperator.Equals)

            If Value Is Nothing OrElse IsDBNull(Value) Then
                Select Case Op
                    Case SearchFieldOperator.Equals
                        Return Field & " IS NULL"
                    Case SearchFieldOperator.DoesNotEqual
                        Return Field & " IS NOT NULL"
                    Case Else
                        Throw New ArgumentException("The search on " & _FieldName & " needs a value for the " & Op.ToString() & " operator.")
                End Select
            End If

            Select Case Op
                Case SearchFieldOperator.BeginsWith, SearchFieldOperator.Contains, SearchFieldOperator.EndsWith
                    Dim Pattern As String = EscapeLike(Convert.ToString(Value))
                    If Op <> SearchFieldOperator.BeginsWith Then Pattern = "%" & Pattern
                    If Op <> SearchFieldOperator.EndsWith Then Pattern = Pattern & "%"
                    Return Compare(Field, "LIKE", AddParameter(command, Pattern), caseInsensitive) & " ESCAPE '\'"
                Case SearchFieldOperator.Between
                    If _Values.Count < 2 OrElse _Values(1) Is Nothing OrElse IsDBNull(_Values(1)) Then
                        Throw New ArgumentException("The search on " & _FieldName & " needs two values for the Between operator.")
                    End If
                    Return Field & " BETWEEN " & AddParameter(command, Value) & " AND " & AddParameter(command, _Values(1))
                Case Else
                    Return Compare(Field, OperatorText(Op), AddParameter(command, Value), caseInsensitive AndAlso IsText)
            End Select
        End Function

        Private Shared Function Compare(ByVal field As String, ByVal op As String, ByVal parameter As String, ByVal upperCase As Boolean) As String
            If upperCase Then Return "UPPER(" & field & ") " & op & " UPPER(" & parameter & ")"
            Return field & " " & op & " " & parameter
        End Function

        Private Shared Function OperatorText(ByVal op As SearchFieldOperator) As String
            Select Case op
                Case SearchFieldOperator.DoesNotEqual : Return "<>"
                Case SearchFieldOperator.GreaterThan : Return ">"
                Case SearchFieldOperator.GreaterThanOrEqualTo : Return ">="
                Case SearchFieldOperator.LessThan : Return "<"
                Case SearchFieldOperator.LessThanOrEqualTo : Return "<="
                Case Else : Return "="
            End Select
        End Function

        Private Shared Function AddParameter(ByVal command As SqlCommand, ByVal value As Object) As String
            Dim Name As String = "@w" & command.Parameters.Count
            command.Parameters.AddWithValue(Name, value)
            Return Name
        End Function

        ''' <summary>
        ''' Makes the LIKE wildcards and the escape character of the text literal.
        ''' </summary>
        Private Shared Function EscapeLike(ByVal text As String) As String
            Return text.Replace("\", "\\").Replace("%", "\%").Replace("_", "\_").Replace("[", "\[")
        End Function

        ''' <summary>
        ''' Brackets each part of a field name ("name" or "alias.name"); a name already in brackets
        ''' is kept.
        ''' </summary>
        Friend Shared Function QuoteField(ByVal name As String) As String
            If name.StartsWith("[") Then Return name
            Return String.Join(".", name.Split("."c).Select(Function(Part) "[" & Part.Replace("]", "]]") & "]"))
        End Function

    End Class

    ''' <summary>
    ''' The criteria of a browse search, joined with AND (or OR) into the WHERE clause.
    ''' </summary>
    Public Class WhereStatementCollection
        Inherits System.Collections.ObjectModel.Collection(Of WhereStatement)

        ''' <summary>
        ''' Adds a criterion and returns it.
        ''' </summary>
        Public Overloads Function Add(ByVal fieldName As String, ByVal searchOperator As SearchFieldOperator, ByVal ParamArray values() As Object) As WhereStatement
            Dim Statement As New WhereStatement(fieldName, searchOperator, values)
            Add(Statement)
            Return Statement
        End Function

        ''' <summary>
        ''' The conditions joined with AND (with OR when useOr is True), each in parentheses, with
        ''' their values added to the command as parameters; empty when there are none.
        ''' </summary>
        Public Function BuildWhereClause(ByVal command As SqlCommand, ByVal useOr As Boolean, ByVal caseInsensitive As Boolean) As String
            Dim Conditions As New List(Of String)
            For Each Statement As WhereStatement In Me
                Conditions.Add("(" & Statement.BuildCondition(command, caseInsensitive) & ")")
            Next
            Return String.Join(If(useOr, " OR ", " AND "), Conditions)
        End Function

    End Class

    ''' <summary>
    ''' The query a browse dialog runs: the table, the fields read, the criteria and the order.
    ''' Handlers of BrowseDialog.BeforeSearchExecuted may change it before it runs.
    ''' </summary>
    Public Class QueryInformation

        Private ReadOnly _Fields As New List(Of String)

        Public Property TableSchema As String = ""
        Public Property TableName As String = ""

        ''' <summary>
        ''' The fields read; all fields ("*") when empty.
        ''' </summary>
        Public ReadOnly Property Fields() As List(Of String)
            Get
                Return _Fields
            End Get
        End Property

        Public Property WhereStatements As New WhereStatementCollection
        Public Property UseOrNotAnd As Boolean = False
        Public Property ForceCaseInsensitive As Boolean = False

        ''' <summary>
        ''' The ORDER BY list (without the keywords), as given by BrowseDialog.OrderBy.
        ''' </summary>
        Public Property OrderBy As String = ""

        ''' <summary>
        ''' The most rows read from the query's result; 0 reads them all.
        ''' </summary>
        Public Property MaximumRecords As Integer = 0

        ''' <summary>
        ''' The table name with its schema, in brackets.
        ''' </summary>
        Public Function GetQualifiedTableName() As String
            Dim Name As String = WhereStatement.QuoteField(TableName)
            If Not String.IsNullOrEmpty(TableSchema) Then Name = WhereStatement.QuoteField(TableSchema) & "." & Name
            Return Name
        End Function

        ''' <summary>
        ''' The SELECT command, with the criteria's values as parameters.
        ''' </summary>
        Public Function CreateCommand() As SqlCommand
            If String.IsNullOrEmpty(TableName) Then Throw New InvalidOperationException("The browse query has no table name.")
            Dim Command As New SqlCommand
            Dim Text As New Text.StringBuilder("SELECT ")
            Text.Append(If(_Fields.Count = 0, "*", String.Join(", ", _Fields.Select(Function(f) If(f = "*", f, WhereStatement.QuoteField(f))))))
            Text.Append(" FROM ").Append(GetQualifiedTableName())
            Dim Where As String = WhereStatements.BuildWhereClause(Command, UseOrNotAnd, ForceCaseInsensitive)
            If Where.Length > 0 Then Text.Append(" WHERE ").Append(Where)
            If Not String.IsNullOrEmpty(OrderBy) AndAlso OrderBy.Trim().Length > 0 Then Text.Append(" ORDER BY ").Append(OrderBy.Trim())
            Command.CommandText = Text.ToString()
            Return Command
        End Function

    End Class

End Namespace
