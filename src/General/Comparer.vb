Imports System.Windows.Forms

Namespace General

    ''' <summary>
    ''' Sorts the rows of a ListView by one column (set as its ListViewItemSorter). Sorter gives a
    ''' comparer for a column and order; Mode(column) tells the order a column is sorted in, so a
    ''' click can sort the other way with Not. A column that is not the sorted one reads as
    ''' Descending, so its first click sorts it ascending.
    ''' </summary>
    Public Class Comparer
        Implements System.Collections.IComparer

        ' The two orders are bitwise complements, so Not turns one into the other.
        Public Enum SortOrder
            Ascending = 0
            Descending = -1
        End Enum

        Public Enum SortType
            ByString = 0
            ByDecimal = 1
            ByDateTime = 2
        End Enum

        Private m_Column As Integer = 0
        Private m_Order As SortOrder = SortOrder.Ascending
        Private m_ColType As SortType = SortType.ByString

        Public Sub New()

        End Sub

        Public Sub New(ByVal column As Integer, ByVal order As SortOrder, ByVal type As SortType)
            m_Column = column
            m_Order = order
            m_ColType = type
        End Sub

        '---------------------------------------------------
        ' Purpose: Make the comparer for one column
        '
        ' Accepts: column: index of the column to sort by
        '          order: Ascending or Descending
        '          type: how the cell texts are compared
        '
        ' Returns: a new Comparer to set as ListViewItemSorter
        '---------------------------------------------------
        Public Function Sorter(ByVal column As Integer, ByVal order As SortOrder, Optional ByVal type As SortType = SortType.ByString) As Comparer
            Return New Comparer(column, order, type)
        End Function

        ''' <summary>
        ''' The order the column is sorted in: this comparer's order for its own column, Descending
        ''' for every other column.
        ''' </summary>
        Default Public ReadOnly Property Mode(ByVal column As Integer) As SortOrder
            Get
                If column = m_Column Then
                    Return m_Order
                End If
                Return SortOrder.Descending
            End Get
        End Property

        Public Property ColType() As SortType
            Get
                Return m_ColType
            End Get
            Set(ByVal value As SortType)
                m_ColType = value
            End Set
        End Property

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            Dim textX As String = CellText(x)
            Dim textY As String = CellText(y)
            Dim result As Integer

            Select Case m_ColType
                Case SortType.ByDecimal
                    ' Texts that are not numbers sort before the numbers.
                    If IsNumeric(textX) AndAlso IsNumeric(textY) Then
                        result = Decimal.Compare(CDec(textX), CDec(textY))
                    ElseIf IsNumeric(textX) Then
                        result = 1
                    ElseIf IsNumeric(textY) Then
                        result = -1
                    Else
                        result = String.Compare(textX, textY)
                    End If
                Case SortType.ByDateTime
                    If IsDate(textX) AndAlso IsDate(textY) Then
                        result = Date.Compare(CDate(textX), CDate(textY))
                    ElseIf IsDate(textX) Then
                        result = 1
                    ElseIf IsDate(textY) Then
                        result = -1
                    Else
                        result = String.Compare(textX, textY)
                    End If
                Case Else
                    result = String.Compare(textX, textY)
            End Select

            If m_Order = SortOrder.Descending Then
                result = -result
            End If
            Return result
        End Function

        Private Function CellText(ByVal item As Object) As String
            Dim lvi As ListViewItem = TryCast(item, ListViewItem)
            If lvi Is Nothing Then Return ""
            If m_Column < lvi.SubItems.Count Then
                Return lvi.SubItems(m_Column).Text
            End If
            Return ""
        End Function

    End Class

End Namespace
