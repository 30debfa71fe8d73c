Imports System.ComponentModel

Namespace UI.Windows.Forms

    ''' <summary>
    ''' One search field of a browse dialog: the field of the searched table, the caption shown
    ''' beside its input control, the kind of value it takes and the operator it starts with.
    ''' </summary>
    <TypeConverter(GetType(ExpandableObjectConverter))> _
    Public Class SearchFieldItem

        Private _FieldName As String = ""
        Private _Caption As String = ""
        Private _FieldType As SearchFieldDataType = SearchFieldDataType.Text
        Private _InitialOperator As SearchFieldOperator = SearchFieldOperator.Default
        Private _InitialValue As Object = Nothing
        Private _TopMostText As String = "<Not Used>"
        Private _TopMostValue As Object = Nothing
        Private _EnumerationType As String = ""
        Private _ListBusinessObjectType As String = ""
        Private _ListMethodToExecute As String = ""
        Private _ListDisplayField As String = ""
        Private _ListValueField As String = ""

        Public Sub New()
        End Sub

        Public Sub New(ByVal fieldName As String, ByVal caption As String, ByVal fieldType As SearchFieldDataType)
            _FieldName = fieldName
            _Caption = caption
            _FieldType = fieldType
        End Sub

        ''' <summary>
        ''' The field (column) of the searched table.
        ''' </summary>
        <DefaultValue("")> _
        Public Property FieldName() As String
            Get
                Return _FieldName
            End Get
            Set(ByVal value As String)
                _FieldName = If(value, "")
            End Set
        End Property

        ''' <summary>
        ''' The text shown beside the input control; the field name when empty.
        ''' </summary>
        <DefaultValue("")> _
        Public Property Caption() As String
            Get
                Return _Caption
            End Get
            Set(ByVal value As String)
                _Caption = If(value, "")
            End Set
        End Property

        <DefaultValue(GetType(SearchFieldDataType), "Text")> _
        Public Property FieldType() As SearchFieldDataType
            Get
                Return _FieldType
            End Get
            Set(ByVal value As SearchFieldDataType)
                _FieldType = value
            End Set
        End Property

        ''' <summary>
        ''' The operator selected when the browse window opens or is cleared.
        ''' </summary>
        <DefaultValue(GetType(SearchFieldOperator), "Default")> _
        Public Property InitialOperator() As SearchFieldOperator
            Get
                Return _InitialOperator
            End Get
            Set(ByVal value As SearchFieldOperator)
                _InitialOperator = value
            End Set
        End Property

        ''' <summary>
        ''' A value the field holds when the browse window opens; Nothing leaves it empty.
        ''' </summary>
        <DefaultValue(CType(Nothing, Object))> _
        Public Property InitialValue() As Object
            Get
                Return _InitialValue
            End Get
            Set(ByVal value As Object)
                _InitialValue = value
            End Set
        End Property

        ''' <summary>
        ''' The first entry of a list field (Boolean, Enumeration, BusinessObjectList).
        ''' </summary>
        <DefaultValue("<Not Used>")> _
        Public Property TopMostText() As String
            Get
                Return _TopMostText
            End Get
            Set(ByVal value As String)
                _TopMostText = If(value, "")
            End Set
        End Property

        ''' <summary>
        ''' The value searched for when the first entry of a list field is chosen; Nothing (the
        ''' default) leaves the field out of the search.
        ''' </summary>
        <DefaultValue(CType(Nothing, Object))> _
        Public Property TopMostValue() As Object
            Get
                Return _TopMostValue
            End Get
            Set(ByVal value As Object)
                _TopMostValue = value
            End Set
        End Property

        ''' <summary>
        ''' The full name of the enum whose values an Enumeration field lists.
        ''' </summary>
        <DefaultValue("")> _
        Public Property EnumerationType() As String
            Get
                Return _EnumerationType
            End Get
            Set(ByVal value As String)
                _EnumerationType = If(value, "")
            End Set
        End Property

        ''' <summary>
        ''' The full name of the business object that fills a BusinessObjectList field.
        ''' </summary>
        <DefaultValue("")> _
        Public Property ListBusinessObjectType() As String
            Get
                Return _ListBusinessObjectType
            End Get
            Set(ByVal value As String)
                _ListBusinessObjectType = If(value, "")
            End Set
        End Property

        ''' <summary>
        ''' The fill method of the list's business object and its parameter types, as
        ''' "MethodName;Type1,Type2" ("MethodName;" when it takes none). When it takes parameters,
        ''' the browse dialog's ComboListPopulating event supplies their values.
        ''' </summary>
        <DefaultValue("")> _
        Public Property ListMethodToExecute() As String
            Get
                Return _ListMethodToExecute
            End Get
            Set(ByVal value As String)
                _ListMethodToExecute = If(value, "")
            End Set
        End Property

        ''' <summary>
        ''' The field of the list's business object shown in the list.
        ''' </summary>
        <DefaultValue("")> _
        Public Property ListDisplayField() As String
            Get
                Return _ListDisplayField
            End Get
            Set(ByVal value As String)
                _ListDisplayField = If(value, "")
            End Set
        End Property

        ''' <summary>
        ''' The field of the list's business object whose value is searched for.
        ''' </summary>
        <DefaultValue("")> _
        Public Property ListValueField() As String
            Get
                Return _ListValueField
            End Get
            Set(ByVal value As String)
                _ListValueField = If(value, "")
            End Set
        End Property

        ''' <summary>
        ''' The caption, or the field name when no caption is set.
        ''' </summary>
        Public Function GetCaption() As String
            Return If(_Caption.Length > 0, _Caption, _FieldName)
        End Function

        ''' <summary>
        ''' The operators the field offers: text comparisons for text, ordering comparisons and
        ''' Between for numbers and dates, equality for the lists.
        ''' </summary>
        Public Function GetOperators() As SearchFieldOperator()
            Select Case _FieldType
                Case SearchFieldDataType.Text
                    Return New SearchFieldOperator() {SearchFieldOperator.BeginsWith, SearchFieldOperator.Contains, SearchFieldOperator.EndsWith, SearchFieldOperator.Equals, SearchFieldOperator.DoesNotEqual}
                Case SearchFieldDataType.Numeric, SearchFieldDataType.DateTime
                    Return New SearchFieldOperator() {SearchFieldOperator.Equals, SearchFieldOperator.DoesNotEqual, SearchFieldOperator.GreaterThan, SearchFieldOperator.GreaterThanOrEqualTo, SearchFieldOperator.LessThan, SearchFieldOperator.LessThanOrEqualTo, SearchFieldOperator.Between}
                Case Else
                    Return New SearchFieldOperator() {SearchFieldOperator.Equals, SearchFieldOperator.DoesNotEqual}
            End Select
        End Function

        ''' <summary>
        ''' InitialOperator, or the field's first operator when InitialOperator is Default or not
        ''' offered for the field's type.
        ''' </summary>
        Public Function GetInitialOperator() As SearchFieldOperator
            Dim Offered As SearchFieldOperator() = GetOperators()
            If Array.IndexOf(Offered, _InitialOperator) >= 0 Then Return _InitialOperator
            Return Offered(0)
        End Function

        Public Overrides Function ToString() As String
            Return GetCaption()
        End Function

    End Class

    ''' <summary>
    ''' The search fields of a browse dialog, in the order they are shown.
    ''' </summary>
    Public Class SearchFieldCollection
        Inherits System.Collections.ObjectModel.Collection(Of SearchFieldItem)

        ''' <summary>
        ''' Adds a search field and returns it.
        ''' </summary>
        Public Overloads Function Add(ByVal fieldName As String, ByVal caption As String, ByVal fieldType As SearchFieldDataType) As SearchFieldItem
            Dim Item As New SearchFieldItem(fieldName, caption, fieldType)
            Add(Item)
            Return Item
        End Function

    End Class

End Namespace
