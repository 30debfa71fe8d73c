Imports VelmeNex.StrataFrame.Business

Namespace UI.Windows.Forms

    ''' <summary>
    ''' A panel that the browse dialog window shows beside its results, with details of the
    ''' selected row. The window sets the references and the business object that holds the
    ''' results, and calls RaiseRowChangedEvent whenever another row is selected.
    ''' </summary>
    Public Interface IBrowseDialogInformationPanel
        Property BusinessObjectType() As String
        Property BrowseDialogReference() As BrowseDialog
        Property BrowseDialogWindowReference() As BrowseDialogWindow
        Property BusinessObject() As BusinessLayer
        Sub RaiseRowChangedEvent(ByVal e As BrowseDialogRowChangedEventArgs)
    End Interface

End Namespace
