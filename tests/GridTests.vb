' Clicks on the grid.
Public Class GridTests

    <Test>
    Public Sub AClickOnTheCheckColumnTogglesItAndOneOnTheTextLeavesIt()
        Dim win = Served.Window("1, '2010-05-01', 2010, 'http://update.example/Xam2010/Doc/PDF/', 'A001x.pdf', 'no address', 1")
        win.List()
        Dim dg = DirectCast(win.Control("dgWebUpdate"), DataGrid)
        ' The window's Load would run if it were shown, so the grid is shown on a window of its own.
        Dim host As New Form With {.ClientSize = dg.Size}
        host.Controls.Add(dg)
        host.Show()

        Dim checks As New List(Of Boolean)
        For Each iCol In {1, 1, 5}
            ' The middle of the first row's cell in that column, below the column headers.
            Dim cell = dg.GetCellBounds(0, iCol)
            Dim iY = Enumerable.Range(0, dg.Height).First(Function(y) dg.HitTest(cell.X + cell.Width \ 2, y).Row = 0) + cell.Height \ 2
            win.Run("dgWebUpdate_MouseUp", dg, New MouseEventArgs(MouseButtons.Left, 1, cell.X + cell.Width \ 2, iY, 0))
            checks.Add(CBool(win.Grid().Rows(0)(1)))
        Next

        host.Close()
        Assert.AreEqual({False, True, True}, checks)
    End Sub
End Class
