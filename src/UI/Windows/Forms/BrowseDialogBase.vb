Imports VelmeNex.StrataFrame.Business

Namespace UI.Windows.Forms

    ''' <summary>
    ''' The base of the browse dialog components: the business object the browse fills, its type,
    ''' and the search fields.
    ''' </summary>
    <System.ComponentModel.DesignerCategory("Component")> _
    Public MustInherit Class BrowseDialogBase
        Inherits System.ComponentModel.Component

        ''' <summary>
        ''' The business object that receives the browse results.
        ''' </summary>
        Public MustOverride Property BusinessObjectToPopulate() As BusinessLayerBase

        ''' <summary>
        ''' The full name of the business object type searched; used when BusinessObjectToPopulate
        ''' is not set.
        ''' </summary>
        Public MustOverride Property BusinessObjectType() As String

        ''' <summary>
        ''' The fields the user can search on.
        ''' </summary>
        Public MustOverride Property SearchFields() As SearchFieldCollection

    End Class

End Namespace
