Imports System.Globalization

Namespace Data

    ''' <summary>
    ''' Converts loose values (such as a value typed in the designer) to the type of a field.
    ''' </summary>
    Public NotInheritable Class ObjectConverter

        Private Sub New()
        End Sub

        ''' <summary>
        ''' The value in the target type. An empty value (Nothing, DBNull or a blank text) gives
        ''' the type's empty value: "" for a String, the default (0, False, ...) for a value type,
        ''' DBNull for any other type. Texts and numbers are read with the invariant culture; an
        ''' enumeration accepts a value's name or number. A value that has no form in the type
        ''' throws (FormatException, InvalidCastException or OverflowException).
        ''' </summary>
        Public Shared Function ConvertValue(ByVal value As Object, ByVal targetType As Type) As Object
            If targetType Is Nothing OrElse targetType Is GetType(Object) Then Return If(value, DBNull.Value)
            Dim Underlying As Type = If(Nullable.GetUnderlyingType(targetType), targetType)

            If value Is Nothing OrElse IsDBNull(value) OrElse (TypeOf value Is String AndAlso Underlying IsNot GetType(String) AndAlso CStr(value).Trim().Length = 0) Then
                If Underlying Is GetType(String) Then Return ""
                If Underlying.IsValueType Then Return Activator.CreateInstance(Underlying)
                Return DBNull.Value
            End If
            If Underlying.IsInstanceOfType(value) Then Return value

            If Underlying.IsEnum Then
                If TypeOf value Is String Then Return [Enum].Parse(Underlying, CStr(value).Trim(), True)
                Return [Enum].ToObject(Underlying, value)
            End If
            If Underlying Is GetType(Guid) Then Return New Guid(value.ToString())
            If Underlying Is GetType(String) Then Return Convert.ToString(value, CultureInfo.InvariantCulture)
            If TypeOf value Is String Then value = CStr(value).Trim()
            Return Convert.ChangeType(value, Underlying, CultureInfo.InvariantCulture)
        End Function

    End Class

End Namespace
