' Typed collection of CalendarControl items, with unchanged Collection(Of T) behavior.
Namespace UI.Windows.Forms
    Public Class CalendarCollection : Inherits System.Collections.ObjectModel.Collection(Of CalendarControl)

    End Class
End Namespace
