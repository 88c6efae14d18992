' Shows a spreadsheet grid of five rows labelled 1 to 5 and closes the form once the user confirms
' a row with OK or a double-click, or cancels. Both confirm paths share Login, which only disposes
' the form when the sheet has an active row.
Namespace CadTest
Public Class LoginCompany
    Private Sub OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK.Click
        Login()
    End Sub
    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Dispose()
    End Sub
    Private Sub Login()
        With FpSpread1.ActiveSheet
            ' A negative ActiveRowIndex means no row is active, so the form stays open.
            If .ActiveRowIndex < 0 Then Exit Sub
        End With
        Me.Dispose()
    End Sub

    Private Sub LoginCompany_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        With FpSpread1.ActiveSheet
            ' Clearing first leaves exactly five rows. Each step grows the count and labels the
            ' new last row in column 0, so a count of 3 writes "3" at row index 2.
            .RowCount = 0
            .RowCount += 1 : .SetText(.RowCount - 1, 0, "1")
            .RowCount += 1 : .SetText(.RowCount - 1, 0, "2")
            .RowCount += 1 : .SetText(.RowCount - 1, 0, "3")
            .RowCount += 1 : .SetText(.RowCount - 1, 0, "4")
            .RowCount += 1 : .SetText(.RowCount - 1, 0, "5")

        End With
    End Sub

    Private Sub FpSpread1_CellClick(sender As Object, e As FarPoint.Win.Spread.CellClickEventArgs) Handles FpSpread1.CellClick

    End Sub

    Private Sub FpSpread1_CellDoubleClick(sender As Object, e As FarPoint.Win.Spread.CellClickEventArgs) Handles FpSpread1.CellDoubleClick
        Login()
    End Sub
End Class
End Namespace
