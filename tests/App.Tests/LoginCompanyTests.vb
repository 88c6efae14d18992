''' <summary>The company dialog, shown and driven through its own code.</summary>
Public Class LoginCompanyTests
    Private Shared Function Open() As CadTest.LoginCompany
        Dim form As New CadTest.LoginCompany()
        ' Showing the form raises its Load event, which the tests below rely on to fill the grid.
        form.Show()
        Return form
    End Function

    Private Shared Function Grid(form As Form) As FpSpread
        Return CType(form.Controls("FpSpread1"), FpSpread)
    End Function

    ''' <summary>Sends the grid a mouse event on the row, as a user's click or double-click.</summary>
    Private Shared Sub Mouse(grid As FpSpread, handler As String, row As Integer)
        ' This expects a 30-pixel column header, then adds the stub's 20-pixel rows and 10 more to
        ' land mid-row; for row 3, y = 30 + 60 + 10 = 100, which CellAt maps back to (100 - 30) \
        ' 20 = 3. An x of 10 falls in column 0.
        Dim y As Integer = 30 + row * 20 + 10
        ' OnMouseClick and OnMouseDoubleClick are protected, so they are reached by reflection;
        ' invoking Control's method runs FpSpread's override.
        GetType(Control).GetMethod(handler, BindingFlags.Instance Or BindingFlags.NonPublic) _
            .Invoke(grid, New Object() {New MouseEventArgs(MouseButtons.Left, 1, 10, y, 0)})
    End Sub

    <Fact>
    Public Sub Load_FillsTheGridWithOneToFive()
        Using form As CadTest.LoginCompany = Open()
            Dim sheet As SheetView = Grid(form).ActiveSheet
            Assert.Equal(5, sheet.RowCount)
            Assert.Equal({"1", "2", "3", "4", "5"}, Enumerable.Range(0, 5).Select(Function(r) sheet.GetText(r, 0)))
        End Using
    End Sub

    <Fact>
    Public Sub OK_StaysOpenWithoutAnActiveRowAndClosesWithOne()
        Using form As CadTest.LoginCompany = Open()
            Dim ok As Button = CType(form.Controls("OK"), Button)
            ok.PerformClick()
            ' With no active row, OK leaves the form open; a shown form that closes is disposed,
            ' so IsDisposed tells whether it closed.
            Assert.False(form.IsDisposed)
            ' Setting the index directly stands for a row having been chosen.
            Grid(form).ActiveSheet.ActiveRowIndex = 2
            ok.PerformClick()
            Assert.True(form.IsDisposed)
        End Using
    End Sub

    <Fact>
    Public Sub DoubleClickOnARow_Closes()
        Using form As CadTest.LoginCompany = Open()
            ' The stub's double-click raises CellDoubleClick without moving the active row, so a
            ' click first makes row 3 active.
            Mouse(Grid(form), "OnMouseClick", 3)
            Mouse(Grid(form), "OnMouseDoubleClick", 3)
            Assert.True(form.IsDisposed)
        End Using
    End Sub

    <Fact>
    Public Sub Cancel_Closes()
        Using form As CadTest.LoginCompany = Open()
            CType(form.Controls("Cancel"), Button).PerformClick()
            Assert.True(form.IsDisposed)
        End Using
    End Sub
End Class
