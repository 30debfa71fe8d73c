Namespace UI

    ''' <summary>
    ''' A parameter of the business object method that fills a list: its type, and the value an
    ''' event handler gives it.
    ''' </summary>
    Public Class ListParameterItem

        Private ReadOnly _ParameterType As Type

        Public Sub New(ByVal parameterType As Type)
            _ParameterType = parameterType
        End Sub

        Public ReadOnly Property ParameterType() As Type
            Get
                Return _ParameterType
            End Get
        End Property

        Public Property Value As Object

    End Class

    ''' <summary>
    ''' Raised before a list is filled from a business object method that takes parameters: the
    ''' handler sets the value of each parameter.
    ''' </summary>
    Public Class ListPopulatingEventArgs
        Inherits EventArgs

        Private ReadOnly _Parameters As New List(Of ListParameterItem)

        Public ReadOnly Property Parameters() As List(Of ListParameterItem)
            Get
                Return _Parameters
            End Get
        End Property

        ''' <summary>
        ''' The parameters' values, each converted to its parameter's type.
        ''' </summary>
        Public Function ToValueArray() As Object()
            Return _Parameters.Select(Function(p) If(p.Value Is Nothing OrElse p.ParameterType Is Nothing OrElse p.ParameterType.IsInstanceOfType(p.Value), p.Value, Convert.ChangeType(p.Value, p.ParameterType))).ToArray()
        End Function

    End Class

End Namespace
