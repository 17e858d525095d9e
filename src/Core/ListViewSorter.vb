Namespace Core
''' <summary>
''' Compares two rows by the text of column iIndex, for use as a ListView sorter.
''' </summary>
Public Class ListViewSorter
    Implements IComparer

    ' Specifies the column to be sorted
    Private iIndex As Integer
    ''' <summary>
    ''' Every result is multiplied by iOrder, so a negative value reverses the order, and zero
    ''' (SortOrder.None) makes all rows equal.
    ''' </summary>
    Private iOrder As Integer

    Public Sub New(ByVal index As Integer, ByVal order As Integer)
        ' Initialize the column to be sorted and the sort order.
        iIndex = index
        iOrder = order
    End Sub 'New


    Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        ' Return 0 if sort order is none or x equals y

        If iOrder = SortOrder.None Or x Is y Then
            Return 0
        End If

        ' Return -1 if x is null and y is not null
        ' Return 1 if x is not null and y is null
        If x Is Nothing Then
            Return -1
        ElseIf y Is Nothing Then
            Return 1
        End If


        Dim lvix, lviy As ListViewItem

        lvix = CType(x, ListViewItem)
        lviy = CType(y, ListViewItem)

        ' Return 0 if the items are equal 
        If lvix.SubItems(iIndex).Text = lviy.SubItems(iIndex).Text Then
            Return 0
        End If

        Dim dte1, dte2 As Date

        ' Dates are tried first, so text that parses as both a date and a number is compared as a
        ' date.
        If Date.TryParse(lvix.SubItems(iIndex).Text, dte1) AndAlso _
           Date.TryParse(lviy.SubItems(iIndex).Text, dte2) Then
            Return iOrder * Date.Compare(dte1, dte2)
        End If

        Dim db1, db2 As Double

        If Double.TryParse(lvix.SubItems(iIndex).Text, db1) AndAlso _
           Double.TryParse(lviy.SubItems(iIndex).Text, db2) Then
            ' The difference is rounded to an Integer: 80 against 443 gives -363, but 1.2 against
            ' 1.4 gives 0, which counts as equal.
            Return CInt(iOrder * (db1 - db2))
        End If
        ' Fallback is a culture-sensitive string comparison.
        Return iOrder * [String].Compare(lvix.SubItems(iIndex).Text, _
           lviy.SubItems(iIndex).Text)

    End Function 'Compare


End Class
End Namespace
