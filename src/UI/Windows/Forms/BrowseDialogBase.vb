Imports VelmeNex.StrataFrame.Business

Namespace UI.Windows.Forms

    ''' <summary>
    ''' The base of the browse dialog components: the business object the browse fills, its type,
    ''' and the search fields.
    ''' </summary>
    <System.ComponentModel.DesignerCategory("Component")> _
    Public MustInherit Class BrowseDialogBase
        Inherits System.ComponentModel.Component

        Private _BusinessObjectToPopulate As BusinessLayerBase = Nothing
        Private _BusinessObjectType As String = ""
        Private _SearchFields As New SearchFieldCollection

        ''' <summary>
        ''' The business object that receives the browse results.
        ''' </summary>
        Public Overridable Property BusinessObjectToPopulate() As BusinessLayerBase
            Get
                Return _BusinessObjectToPopulate
            End Get
            Set(ByVal Value As BusinessLayerBase)
                _BusinessObjectToPopulate = Value
            End Set
        End Property

        ''' <summary>
        ''' The full name of the business object type searched; used when BusinessObjectToPopulate
        ''' is not set.
        ''' </summary>
        Public Overridable Property BusinessObjectType() As String
            Get
                Return _BusinessObjectType
            End Get
            Set(ByVal Value As String)
                _BusinessObjectType = Value
            End Set
        End Property

        ''' <summary>
        ''' The fields the user can search on.
        ''' </summary>
        Public Overridable Property SearchFields() As SearchFieldCollection
            Get
                Return _SearchFields
            End Get
            Set(ByVal Value As SearchFieldCollection)
                _SearchFields = Value
            End Set
        End Property

    End Class

End Namespace
