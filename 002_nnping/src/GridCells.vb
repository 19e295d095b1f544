''' <summary>
''' Sets and reads one grid cell on the grid's UI thread, like Logg. The ping threads of NNPingFrm
''' and receive call these: even a read of Rows(row) can change the grid's row collection, and
''' grid writes from several threads at once corrupt Mono's invalid-region bookkeeping.
''' </summary>
Module GridCells
    Public Sub SetCell(ByVal grid As DataGridView, ByVal row As Integer, ByVal column As Integer, ByVal value As String)
        If grid.InvokeRequired Then
            grid.Invoke(New Action(Of DataGridView, Integer, Integer, String)(AddressOf SetCell), New Object() {grid, row, column, value})
        Else
            grid.Rows(row).Cells(column).Value = value
        End If
    End Sub

    Public Function GetCell(ByVal grid As DataGridView, ByVal row As Integer, ByVal column As Integer) As Object
        If grid.InvokeRequired Then
            Return grid.Invoke(New Func(Of DataGridView, Integer, Integer, Object)(AddressOf GetCell), New Object() {grid, row, column})
        End If
        Return grid.Rows(row).Cells(column).Value
    End Function
End Module
