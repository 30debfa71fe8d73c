Imports System.ComponentModel

Namespace Business

    ''' <summary>
    ''' None is zero, so it is the value of any editing-state field not yet assigned, and it marks a
    ''' row with neither an add nor an edit open.
    ''' </summary>
    Public Enum BusinessEditingState
        None = 0
        Add = 1
        Edit = 2
    End Enum

    Public Enum BusinessNavigationDirection
        First = 0
        Prior = 1
        [Next] = 2
        Last = 3
        ''' <summary>
        ''' LastRecord shares the value 3 with Last, so code comparing directions cannot tell them
        ''' apart and a switch on the value reaches the same branch for both.
        ''' </summary>
        LastRecord = 3
        ''' <summary>
        ''' Absolute is the only member here that names no position of its own.
        ''' </summary>
        Absolute = 4
    End Enum

    Public Enum BusinessUndoType
        CurrentRowOnly = 0
        AllRows = 1
    End Enum

    ''' <summary>
    ''' Each member picks how rows reach the target table: the first two clear it before filling,
    ''' from every row of the source table or only from the rows its default view shows, and the
    ''' third keeps the existing rows and appends.
    ''' </summary>
    Public Enum BusinessCloneDataType
        ClearAndFillFromCompleteTable = 0
        ClearAndFillFromDefaultView = 1
        AppendDataToTable = 2
    End Enum

    ''' <summary>
    ''' How a save makes sure that nobody else changed the row since it was read.
    ''' </summary>
    Public Enum ConcurrencyTypeOptions
        NoneSpecified = 0
        CheckForChanged = 1
    End Enum

    ''' <summary>
    ''' The relationship of a business object to its parent business object.
    ''' </summary>
    Public Interface IBusinessParentRelationship
    End Interface

    ''' <summary>
    ''' Both constructors pass their arguments straight to Exception, so the message and any inner
    ''' exception surface unchanged to callers.
    ''' </summary>
    Public Class BusinessLayerException
        Inherits Exception
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
        Public Sub New(ByVal message As String, ByVal innerException As Exception)
            MyBase.New(message, innerException)
        End Sub
    End Class

    Public Class CheckRulesEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>
    ''' Carries two broken-rule counts fixed at construction, one for the current row and one for
    ''' any other rows checked.
    ''' </summary>
    Public Class BusinessRulesCheckedEventArgs
        Inherits EventArgs
        Private ReadOnly _CurrentRow As Integer
        Private ReadOnly _AdditionalRows As Integer
        Public Sub New(ByVal countOfBrokenRulesCurrentRow As Integer, ByVal countOfBrokenRulesAdditionalRows As Integer)
            _CurrentRow = countOfBrokenRulesCurrentRow
            _AdditionalRows = countOfBrokenRulesAdditionalRows
        End Sub
        Public ReadOnly Property CountOfBrokenRulesCurrentRow As Integer
            Get
                Return _CurrentRow
            End Get
        End Property
        Public ReadOnly Property CountOfBrokenRulesAdditionalRows As Integer
            Get
                Return _AdditionalRows
            End Get
        End Property
        Public ReadOnly Property CountOfBrokenRulesTotal As Integer
            Get
                ' The total is the plain sum, so counts of 2 and 3 give 5, and a total of zero
                ' means no rule failed on any checked row.
                Return _CurrentRow + _AdditionalRows
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Holds the business object together with the editing state it reports, so a handler can tell
    ''' which object changed and into which state without keeping its own reference.
    ''' </summary>
    Public Class EditingStateChangedEventArgs
        Inherits EventArgs
        Private ReadOnly _BusinessObject As BusinessLayer
        Private ReadOnly _EditingState As BusinessEditingState
        Public Sub New(ByVal businessObject As BusinessLayer, ByVal editingState As BusinessEditingState)
            _BusinessObject = businessObject
            _EditingState = editingState
        End Sub
        Public ReadOnly Property BusinessObject As BusinessLayer
            Get
                Return _BusinessObject
            End Get
        End Property
        Public ReadOnly Property EditingState As BusinessEditingState
            Get
                Return _EditingState
            End Get
        End Property
    End Class

    Public Class NavigatedEventArgs
        Inherits EventArgs
        Private ReadOnly _BusinessObject As BusinessLayer
        Public Sub New(ByVal businessObject As BusinessLayer)
            _BusinessObject = businessObject
        End Sub
        Public ReadOnly Property BusinessObject As BusinessLayer
            Get
                Return _BusinessObject
            End Get
        End Property
        ''' <summary>
        ''' Read from the business object on each call rather than stored when the arguments were
        ''' built, so a handler sees the row index current at the moment it asks.
        ''' </summary>
        Public ReadOnly Property CurrentRowIndex As Integer
            Get
                Return _BusinessObject.CurrentRowIndex
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Holds the text parts of a field security check, the custom field and the permission key,
    ''' shared by the untyped and generic argument classes.
    ''' </summary>
    Public Class CheckFieldSecurityEventArgsBase
        Inherits EventArgs
        Private ReadOnly _CustomField As String
        Private ReadOnly _PermissionKey As String
        Public Sub New(ByVal customField As String, ByVal permissionKey As String)
            _CustomField = customField
            _PermissionKey = permissionKey
        End Sub
        Public ReadOnly Property CustomField As String
            Get
                Return _CustomField
            End Get
        End Property
        Public ReadOnly Property PermissionKey As String
            Get
                Return _PermissionKey
            End Get
        End Property
    End Class

    Public Class CheckFieldSecurityEventArgs
        Inherits CheckFieldSecurityEventArgsBase
        Private ReadOnly _Field As System.Enum
        ''' <summary>
        ''' For the typed arguments of business objects that derive from this class with no field
        ''' of their own (the DTE* connection objects).
        ''' </summary>
        Protected Sub New()
            ' Leaves Field as Nothing and both strings empty, since the deriving objects have no
            ' field to report.
            MyBase.New("", "")
        End Sub
        Public Sub New(ByVal field As System.Enum, ByVal customField As String, ByVal permissionKey As String)
            MyBase.New(customField, permissionKey)
            _Field = field
        End Sub
        Public ReadOnly Property Field As System.Enum
            Get
                Return _Field
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Generic form that hands handlers the field as its own enum type plus the permission that
    ''' applies to it.
    ''' </summary>
    Public Class CheckFieldSecurityEventArgs(Of TFieldEnum)
        Inherits CheckFieldSecurityEventArgsBase
        Private ReadOnly _Field As TFieldEnum
        Private ReadOnly _Permission As Security.PermissionInfo
        Public Sub New(ByVal field As System.Enum, ByVal customField As String, ByVal permissionKey As String, ByVal permission As Security.PermissionInfo)
            MyBase.New(customField, permissionKey)
            ' The boxed enum is cast to TFieldEnum, so the value passed must be one the runtime
            ' will convert to that type, or the constructor throws an InvalidCastException.
            _Field = CType(CObj(field), TFieldEnum)
            _Permission = permission
        End Sub
        Public ReadOnly Property Field As TFieldEnum
            Get
                Return _Field
            End Get
        End Property
        Public ReadOnly Property Permission As Security.PermissionInfo
            Get
                Return _Permission
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The property descriptors of a business object's fields, by field name.
    ''' </summary>
    Public Class PropertyDescriptorDictionary
        Inherits Dictionary(Of String, PropertyDescriptor)
        Public Sub New(ByVal capacity As Integer)
            ' Keys ignore case in ordinal comparison, so "Name" and "NAME" find the same
            ' descriptor, and adding both throws an ArgumentException for a duplicate key.
            MyBase.New(capacity, StringComparer.OrdinalIgnoreCase)
        End Sub
    End Class

    ''' <summary>
    ''' The field enum value of each field name.
    ''' </summary>
    Public Class BusinessLayerFieldEnumDictionary
        Inherits Dictionary(Of String, System.Enum)
        Public Sub New(ByVal capacity As Integer)
            ' Uses the same case-insensitive ordinal keys as the descriptor dictionary, so a field
            ' name finds its enum value however its letters are cased.
            MyBase.New(capacity, StringComparer.OrdinalIgnoreCase)
        End Sub
    End Class

    ''' <summary>
    ''' A field that must hold a value before the row passes its rules.
    ''' </summary>
    Public Class RequiredField
        Public Property FieldName As String = ""
        ''' <summary>
        ''' Without an explicit type, a required field is treated as VarChar.
        ''' </summary>
        Public Property FieldType As SqlDbType = SqlDbType.VarChar
    End Class

    Public Class RequiredFieldsCollection
        Inherits System.Collections.ObjectModel.Collection(Of RequiredField)
        ''' <summary>
        ''' Adds the items in array order; a Nothing array makes the For Each throw, and an entry
        ''' already present is added a second time.
        ''' </summary>
        Public Sub AddRange(ByVal items As RequiredField())
            For Each Item As RequiredField In items
                Add(Item)
            Next
        End Sub
    End Class

    ''' <summary>
    ''' The values of a (possibly compound) primary key.
    ''' </summary>
    Public Class PrimaryKeyValue
        Private ReadOnly _Values As Object()
        Public Sub New(ByVal values As Object())
            ' The array is kept as given and GetValues returns that same reference, so a change
            ' made through either one is seen by both.
            _Values = values
        End Sub
        Public Function GetValues() As Object()
            Return _Values
        End Function
    End Class

    ''' <summary>
    ''' Describes one field of a business object for data binding: reads and writes the field of
    ''' the current row through the business object's strongly typed property.
    ''' </summary>
    Public MustInherit Class FieldPropertyDescriptor
        Inherits PropertyDescriptor

        Protected Sub New(ByVal name As String)
            ' Passes no attributes, so the descriptor carries no attributes of its own.
            MyBase.New(name, Nothing)
        End Sub

        ''' <summary>
        ''' A field can never be reset through the descriptor; ResetValue does nothing, which
        ''' matches this returning False.
        ''' </summary>
        Public Overrides Function CanResetValue(ByVal component As Object) As Boolean
            Return False
        End Function

        Public Overrides ReadOnly Property IsReadOnly As Boolean
            Get
                ' Every field descriptor reports itself writable, whatever the underlying column
                ' allows.
                Return False
            End Get
        End Property

        Public Overrides Sub ResetValue(ByVal component As Object)
        End Sub

        Public Overrides Function ShouldSerializeValue(ByVal component As Object) As Boolean
            ' Returning False tells serializers that no field value needs persisting.
            Return False
        End Function
    End Class

    Public MustInherit Class FieldPropertyDescriptor(Of TFieldEnum)
        Inherits FieldPropertyDescriptor

        Private ReadOnly _Field As TFieldEnum
        Private ReadOnly _FieldType As Type

        Protected Sub New(ByVal field As TFieldEnum, ByVal fieldType As Type)
            ' The descriptor's name is the enum member name, so the member CustomerName yields the
            ' name "CustomerName", which is the key binding uses to match this field.
            MyBase.New(field.ToString())
            _Field = field
            _FieldType = fieldType
        End Sub

        Protected ReadOnly Property Field As TFieldEnum
            Get
                Return _Field
            End Get
        End Property

        Public Overrides ReadOnly Property PropertyType As Type
            Get
                ' Reports the type given at construction, not one read from the enum, so the
                ' caller must pass the type the typed property really has.
                Return _FieldType
            End Get
        End Property
    End Class

End Namespace
