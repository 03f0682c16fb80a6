''' <summary>
''' A list view column that remembers the order it was last sorted in.
''' </summary>
Public Class ColHeader
    Inherits ColumnHeader

    Public ascending As Boolean

    Public Sub New(ByVal text As String, ByVal width As Integer, ByVal align As HorizontalAlignment, ByVal asc As Boolean)
        Me.Text = text
        Me.Width = width
        Me.TextAlign = align
        Me.ascending = asc
    End Sub
End Class

''' <summary>
''' A list view row with the text of the column it is sorted by.
''' </summary>
Public Class SortWrapper
    Friend TheListViewItem As ListViewItem
    Friend SortColumn As Integer

    Public Sub New(ByVal list_item As ListViewItem, ByVal sort_column As Integer)
        TheListViewItem = list_item
        SortColumn = sort_column
    End Sub

    Public ReadOnly Property Text() As String
        Get
            If SortColumn < TheListViewItem.SubItems.Count Then
                Return TheListViewItem.SubItems(SortColumn).Text
            End If
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Compares two SortWrappers by their column text, ignoring case.
    ''' </summary>
    Public Class SortComparer
        Implements IComparer

        Private ascending As Boolean

        Public Sub New(ByVal asc As Boolean)
            Me.ascending = asc
        End Sub

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim Result As Integer = String.Compare(DirectCast(x, SortWrapper).Text, DirectCast(y, SortWrapper).Text, StringComparison.CurrentCultureIgnoreCase)
            Return If(ascending, Result, -Result)
        End Function
    End Class
End Class
