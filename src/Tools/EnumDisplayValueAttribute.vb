Namespace Tools

    ''' <summary>
    ''' The text shown for an enumeration value in place of its name, for example in a combo box
    ''' filled from the enumeration (Common.BuildDataTableFromEnum reads it).
    ''' </summary>
    <AttributeUsage(AttributeTargets.Field, AllowMultiple:=False)>
    Public NotInheritable Class EnumDisplayValueAttribute
        Inherits Attribute

        Private ReadOnly _DisplayValue As String

        ''' <summary>
        ''' Gives the enumeration value the text to display.
        ''' </summary>
        Public Sub New(ByVal displayValue As String)
            _DisplayValue = displayValue
        End Sub

        ''' <summary>
        ''' The text displayed for the enumeration value.
        ''' </summary>
        Public ReadOnly Property DisplayValue() As String
            Get
                Return _DisplayValue
            End Get
        End Property

    End Class

End Namespace
