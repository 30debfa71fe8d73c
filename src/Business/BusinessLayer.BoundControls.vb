Imports System.ComponentModel
Imports VelmeNex.StrataFrame.UI

Namespace Business

    Partial Public Class BusinessLayer

        Private _WritingFromControl As Control
        Private _ReadingIntoControls As Boolean = False
        Private _PushingInto As Control

        ''' <summary>
        ''' Follows a bound control where a Binding does not on every runtime: some controls (the
        ''' radio button group, the IP control) tell of a change of their bound property only
        ''' through INotifyPropertyChanged; and a control placed in a container that joins its form
        ''' later (a page shown later) finds no binding context when it is bound, so it is bound
        ''' again when its handle is made.
        ''' </summary>
        Private Sub WatchBoundControl(ByVal control As Object, ByVal watch As Boolean)
            Dim Notifier As INotifyPropertyChanged = TryCast(control, INotifyPropertyChanged)
            If Notifier IsNot Nothing Then RemoveHandler Notifier.PropertyChanged, AddressOf BoundControl_PropertyChanged
            If Notifier IsNot Nothing AndAlso watch Then AddHandler Notifier.PropertyChanged, AddressOf BoundControl_PropertyChanged
            Dim Ctl As Control = TryCast(control, Control)
            If Ctl IsNot Nothing Then RemoveHandler Ctl.HandleCreated, AddressOf BoundControl_HandleCreated
            If Ctl IsNot Nothing AndAlso watch Then AddHandler Ctl.HandleCreated, AddressOf BoundControl_HandleCreated
        End Sub

        ''' <summary>
        ''' The control takes its editable state; a binding that never found its binding manager is
        ''' made anew, and the control shows the current row.
        ''' </summary>
        Private Sub BoundControl_HandleCreated(ByVal sender As Object, ByVal e As EventArgs)
            Dim Ctl As Control = DirectCast(sender, Control)
            BindControl(Ctl)
            Dim Existing As Binding = FindBinding(Ctl)
            If Existing Is Nothing OrElse Existing.IsBinding OrElse Ctl.BindingContext Is Nothing Then Return
            UnbindControl(Ctl)
            Refresh(Ctl)
        End Sub

        ''' <summary>
        ''' Writes the bound property of the control to the field when the binding updates on each
        ''' change; not while the business object itself or the binding shows the field's value in
        ''' the control, and not again while such a write is under way.
        ''' </summary>
        Private Sub BoundControl_PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
            Dim Bindable As IBusinessBindable = TryCast(sender, IBusinessBindable)
            Dim Ctl As Control = TryCast(sender, Control)
            If Bindable Is Nothing OrElse Ctl Is Nothing OrElse _WritingFromControl IsNot Nothing OrElse _ReadingIntoControls OrElse Ctl Is _PushingInto Then Return
            If Not String.Equals(e.PropertyName, Bindable.BindingProperty, StringComparison.OrdinalIgnoreCase) Then Return
            Dim Existing As Binding = FindBinding(Ctl)
            If Existing Is Nothing OrElse Not Existing.IsBinding OrElse Existing.DataSourceUpdateMode <> DataSourceUpdateMode.OnPropertyChanged Then Return
            _WritingFromControl = Ctl
            Try
                Existing.WriteValue()
            Finally
                _WritingFromControl = Nothing
            End Try
        End Sub

        ''' <summary>
        ''' A field of the current row changed (through a control, a child form's control bound to
        ''' this object, or code): the controls bound to that field show the new value, but for the
        ''' control that writes it.
        ''' </summary>
        Private Sub CurrentRowColumnChanged(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs)
            If e.Row IsNot CurrentRow OrElse _ReadingIntoControls Then Return
            For Each Item As Object In _BoundControls.ToArray()
                Dim Bindable As IBusinessBindable = TryCast(Item, IBusinessBindable)
                If Bindable IsNot Nothing AndAlso Item IsNot _WritingFromControl AndAlso String.Equals(Bindable.BindingField, e.Column.ColumnName, StringComparison.OrdinalIgnoreCase) Then Refresh(Item)
            Next
        End Sub

    End Class

End Namespace
