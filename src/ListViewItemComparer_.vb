' Defines a plain holder for a server's name, logo and status colour, and a comparer that orders
' ListView rows by the text of one chosen column. The comparer reads both rows' sub-item text and
' tries a numeric comparison, then a date comparison, then a plain string comparison. Descending
' order reuses the same tests with the operands swapped.
Imports System.Collections
Imports System.Windows.Forms
Public Class ServerStatus
    Public ServerName As String
    Public Logo As Image
    Public StatusColor As Color

    Public Sub New(ByVal _
        new_ServerName As String, ByVal _
        new_Logo As Image, ByVal _
        new_StatusColor As Color)
        ServerName = new_ServerName
        Logo = new_Logo
        StatusColor = new_StatusColor
    End Sub
End Class

Friend Class ListViewItemComparer
    Implements System.Collections.IComparer

    ''' <summary>
    ''' Zero-based sub-item index; index 0 is the item's own text.
    ''' </summary>
    Private m_ColumnNumber As Integer
    Private m_SortOrder As SortOrder

    Public Sub New(ByVal column_number As Integer, ByVal sort_order As SortOrder)
        ' Record the column number.
        m_ColumnNumber = column_number
        m_SortOrder = sort_order
    End Sub

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Dim str_x As String
        Dim str_y As String

        ' Get the objects as ListViewItems.
        Dim item_x As ListViewItem = DirectCast(x, ListViewItem)
        Dim item_y As ListViewItem = DirectCast(y, ListViewItem)

        ' Get the sub-item values.
        If item_x.SubItems.Count <= m_ColumnNumber Then
            str_x = ""
        Else
            str_x = item_x.SubItems(m_ColumnNumber).Text
        End If

        If item_y.SubItems.Count <= m_ColumnNumber Then
            str_y = ""
        Else
            str_y = item_y.SubItems(m_ColumnNumber).Text
        End If

        ' Compare them.
        If m_SortOrder = SortOrder.Ascending Then
            ' A number comparison is used only when both texts are numeric: "9" against "10"
            ' returns -1 here, whereas a string comparison would put "10" first.
            If IsNumeric(str_x) And IsNumeric(str_y) Then
                Return CDbl(str_x).CompareTo(CDbl(str_y))
            Else
                If IsDate(str_x) And IsDate(str_y) Then
                    Return DateTime.Parse(str_x).CompareTo(DateTime.Parse(str_y))
                Else
                    Return [String].Compare(str_x, str_y)
                End If
            End If
        Else
            ' Descending order applies the same three tests with x and y swapped, so the sign of
            ' every result is reversed.
            If IsNumeric(str_x) And IsNumeric(str_y) Then
                Return CDbl(str_y).CompareTo(CDbl(str_x))
            Else
                If IsDate(str_x) And IsDate(str_y) Then
                    Return DateTime.Parse(str_y).CompareTo(DateTime.Parse(str_x))
                Else
                    Return [String].Compare(str_y, str_x)
                End If
            End If
        End If
    End Function
End Class
