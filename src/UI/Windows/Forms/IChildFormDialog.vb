Namespace UI.Windows.Forms

    ''' <summary>
    ''' A component that opens a child form, named by its type name, over the business objects of
    ''' its parent form.
    ''' </summary>
    Public Interface IChildFormDialog
        ''' <summary>
        ''' The type name of the child form.
        ''' </summary>
        Property ChildForm() As String
    End Interface

End Namespace
