Imports System.Globalization

Namespace UI.Windows.Forms

    ''' <summary>
    ''' Orders the items of a list view by the text of one column: as numbers when both texts are
    ''' numbers, as dates when both are dates, else as text without regard to case.
    ''' </summary>
    Public Class ListViewColumnSorter
        Implements IComparer

        Private _Order As SortOrder
        Private _Column As Integer

        Public Sub New(ByVal order As SortOrder, ByVal column As Integer)
            _Order = order
            _Column = column
        End Sub

        ''' <summary>
        ''' When True, sorting again on the column already sorted inverts the order.
        ''' </summary>
        Public Property ListAutoInvertSortOrder As Boolean = True

        ''' <summary>
        ''' Sorts on the column in the order given; on the column already sorted, with
        ''' ListAutoInvertSortOrder, the current order is inverted instead.
        ''' </summary>
        Public Sub SetSort(ByVal order As SortOrder, ByVal column As Integer)
            If column = _Column AndAlso ListAutoInvertSortOrder AndAlso _Order <> SortOrder.None Then
                _Order = If(_Order = SortOrder.Ascending, SortOrder.Descending, SortOrder.Ascending)
            Else
                _Column = column
                _Order = order
            End If
        End Sub

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            If _Order = SortOrder.None Then Return 0
            Dim Result As Integer = CompareTexts(ColumnText(x), ColumnText(y))
            Return If(_Order = SortOrder.Descending, -Result, Result)
        End Function

        Private Function ColumnText(ByVal item As Object) As String
            Dim ListItem As ListViewItem = TryCast(item, ListViewItem)
            If ListItem Is Nothing OrElse _Column < 0 OrElse _Column >= ListItem.SubItems.Count Then Return ""
            Return ListItem.SubItems(_Column).Text
        End Function

        Private Shared Function CompareTexts(ByVal x As String, ByVal y As String) As Integer
            Dim NumberX, NumberY As Decimal
            If Decimal.TryParse(x, NumberStyles.Any, CultureInfo.CurrentCulture, NumberX) AndAlso Decimal.TryParse(y, NumberStyles.Any, CultureInfo.CurrentCulture, NumberY) Then
                Return NumberX.CompareTo(NumberY)
            End If
            Dim DateX, DateY As Date
            If Date.TryParse(x, CultureInfo.CurrentCulture, DateTimeStyles.None, DateX) AndAlso Date.TryParse(y, CultureInfo.CurrentCulture, DateTimeStyles.None, DateY) Then
                Return DateX.CompareTo(DateY)
            End If
            Return String.Compare(x, y, StringComparison.CurrentCultureIgnoreCase)
        End Function

    End Class

End Namespace
