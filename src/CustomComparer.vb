''' <summary>
''' DataGridView1の並び替え(ファイル名:0列目)
''' </summary>
Public Class CustomComparer
    Implements IComparer

    Private sortOrder As SortOrder

    Public Sub New(ByVal sortOrder As SortOrder)
        Me.sortOrder = sortOrder
    End Sub

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        ' Compares the cell 0 values of both rows with culture-sensitive String.Compare, so a.ts
        ' against b.ts gives a negative number.
        Dim result As Integer = String.Compare(CType(x, DataGridViewRow).Cells(0).Value, CType(y, DataGridViewRow).Cells(0).Value)
        ' Descending negates it, which puts b.ts first.
        If (sortOrder = SortOrder.Descending) Then
            result = -result
        End If
        Return result
    End Function

End Class
