' Orders ListView rows by the text of one sub-item column, so it can serve as a ListView sorter.
' The constructor fixes the column, the direction and a type tag. Compare casts both objects to
' ListViewItem, reads SubItems(col).Text, compares it according to the tag, and negates the result
' for descending order.
Imports System.Collections
Imports System.Windows.Forms
Imports Microsoft.VisualBasic

Public Class claListViewItemComparer
    Implements IComparer
    Private col As Integer = 0
    Private order As SortOrder = SortOrder.Ascending
    ''' <summary>
    ''' Accepts "str", "int" or "dat". Any other value, including Nothing, falls to a string
    ''' comparison.
    ''' </summary>
    Private v_type As String

    Public Sub New()
        col = 0
    End Sub

    Public Sub New(ByVal column As Integer, ByVal order As SortOrder)
        col = column
        Me.order = order
    End Sub

    Public Sub New(ByVal column As Integer, ByVal order As SortOrder, ByVal p_type As String)
        col = column
        Me.order = order
        v_type = p_type
    End Sub

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare

        Dim returnVal As Integer = -1

        ' Quel est le type de la comparaison

        Select Case v_type
            '- Comparaison de chaines
            Case "str"
                returnVal = [String]. _
                Compare(DirectCast(x, ListViewItem).SubItems(col).Text, _
                        DirectCast(y, ListViewItem).SubItems(col).Text)

                '-- Comparaison de nombres
            Case "int"
                ' Numeric parsing puts "3" before "12", while the string branches put "12" first.
                ' CInt throws if a cell is not numeric.
                returnVal = CInt(DirectCast(x, ListViewItem).SubItems(col).Text). _
                CompareTo(CInt(DirectCast(y, ListViewItem).SubItems(col).Text))
                '-- Comparaison de date
            Case "dat"
                returnVal = Date.Compare(CDate(DirectCast(x, ListViewItem).SubItems(col).Text), CDate(DirectCast(y, ListViewItem).SubItems(col).Text))

                '-- Par défaut, c'est de type string
            Case Else
                returnVal = String.Compare(DirectCast(x, ListViewItem).SubItems(col).Text, DirectCast(y, ListViewItem).SubItems(col).Text)
        End Select
        If order = SortOrder.Descending Then
            returnVal *= -1
        End If

        Return returnVal
    End Function
End Class
