''' <summary>
''' What the mouse does in Form1's grid, and what Form1's handlers make of it.
''' </summary>
Public Class GridTests

    ''' <summary>
    ''' Each test gets a freshly loaded form on its own UI thread. The form is disposed once the
    ''' body returns or throws.
    ''' </summary>
    Private Shared Sub WithGrid(ByVal body As Action(Of Form1, UltraGrid))
        OnUiThread(Sub()
                       Using form As Form1 = ShowForm1()
                           body(form, form.ugridFinancialStatements)
                       End Using
                   End Sub)
    End Sub

    <Fact>
    Public Sub ExpansionIndicatorWhitesOutASubtotalAndRestoresIt()
        WithGrid(Sub(form, grid)
                     Dim sales As UltraGridRow = Row(grid.Rows(0).ChildBands(0).Rows, "Sales")
                     ' CellPoint returns a point near the cell's left edge, so 10 pixels further
                     ' left lands on the row's expansion indicator.
                     Dim indicator As Point = CellPoint(grid, sales, "Description") - New Size(10, 0)
                     ClickAt(grid, indicator)
                     Assert.True(sales.Expanded)
                     Assert.Equal(Color.White, sales.Cells("MonthActual").Appearance.ForeColor)
                     Assert.Equal(Color.MintCream, sales.Cells("Description").Appearance.BackColor)
                     ' CellPoint throws when no matching cell is shown, so this call checks that
                     ' the child account row became visible.
                     CellPoint(grid, Row(sales.ChildBands(0).Rows, "Product Sales (4000)"), "MonthActual")
                     ' The first cell of the child band's summary footer carries the subtotal
                     ' caption.
                     Assert.Equal("Total Sales", sales.ChildBands(0).Rows.SummaryFooter()(0).Text)

                     ClickAt(grid, indicator)
                     Assert.False(sales.Expanded)
                     Assert.Equal(Color.Empty, sales.Cells("MonthActual").Appearance.ForeColor)
                 End Sub)
    End Sub

    <Fact>
    Public Sub ClickingACellSelectsOnlyItsRow()
        WithGrid(Sub(form, grid)
                     Dim children As RowsCollection = grid.Rows(0).ChildBands(0).Rows
                     Dim income As UltraGridRow = Row(children, "Interest Income (4900)")
                     Dim sales As UltraGridRow = Row(children, "Sales")
                     ClickAt(grid, CellPoint(grid, income, "MonthBudget"))
                     ' Clicking a figure of an account row leaves exactly that row selected.
                     Assert.Equal({income}, grid.Selected.Rows)

                     sales.Expanded = True
                     ClickAt(grid, CellPoint(grid, sales, "Description"))
                     Assert.Equal({sales}, grid.Selected.Rows)
                     ' On an expanded subtotal row, the figures get a DodgerBlue selected
                     ' background, while Description keeps an Empty one.
                     Assert.Equal(Color.DodgerBlue, sales.Cells("MonthActual").SelectedAppearance.BackColor)
                     Assert.Equal(Color.Empty, sales.Cells("Description").SelectedAppearance.BackColor)
                 End Sub)
    End Sub

    <Fact>
    Public Sub ChooserListsHiddenColumnsAndShowsTheOneChosen()
        WithGrid(Sub(form, grid)
                     Dim bands As List(Of UltraGridBand) = grid.DisplayLayout.Bands.ToList()
                     For Each band As UltraGridBand In bands
                         band.Columns("YearLastYear").Hidden = True
                         band.Columns("AnnualBudget").Hidden = True
                     Next
                     ' Clicking the grid's top-left corner, in the header row, opens the column
                     ' chooser. Single asserts that exactly one chooser is open.
                     ClickAt(grid, New Point(4, 4))
                     Dim chooser As ColumnChooserDialog = Application.OpenForms.OfType(Of ColumnChooserDialog)().Single()
                     Dim list As ListBox = chooser.ColumnChooserControl.lstColumns
                     ' Each column is hidden in every band, yet it is listed only once, by its
                     ' caption.
                     Assert.Equal({"Annual Budget", "Year Last Year"}, list.Items.Cast(Of String)())

                     ' Index 1 is "Year Last Year".
                     list.SelectedIndex = 1
                     ' OnDoubleClick is protected, so it is invoked through reflection to act as a
                     ' user's double-click on the selected item.
                     GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(list, {EventArgs.Empty})
                     Assert.All(bands, Sub(band) Assert.False(band.Columns("YearLastYear").Hidden))
                     ' The column that is shown again leaves the list.
                     Assert.Equal({"Annual Budget"}, list.Items.Cast(Of String)())
                 End Sub)
    End Sub

    <Fact>
    Public Sub HidingOrMovingATopHeaderDoesTheSameInEveryBand()
        WithGrid(Sub(form, grid)
                     Dim bands As List(Of UltraGridBand) = grid.DisplayLayout.Bands.ToList()
                     ' The mouse goes down on the header and up over the body of the second top
                     ' row, so the header is dragged off the header row.
                     Dim offHeader As Point = CellPoint(grid, grid.Rows(1), "MonthBudget")
                     Mouse(grid, "OnMouseDown", MouseButtons.Left, HeaderPoint(grid, "MonthBudget"))
                     Mouse(grid, "OnMouseUp", MouseButtons.Left, offHeader)
                     Assert.All(bands, Sub(band) Assert.True(band.Columns("MonthBudget").Hidden))

                     ' The target is read before the move, since the move changes Month Actual's
                     ' position.
                     Dim target As Integer = bands(0).Columns("MonthActual").Header.VisiblePosition
                     Mouse(grid, "OnMouseDown", MouseButtons.Left, HeaderPoint(grid, "YearActual"))
                     Mouse(grid, "OnMouseUp", MouseButtons.Left, HeaderPoint(grid, "MonthActual"))
                     Assert.All(bands, Sub(band) Assert.Equal(target, band.Columns("YearActual").Header.VisiblePosition))
                     Dim child As UltraGridRow = grid.Rows(0).ChildBands(0).Rows(0)
                     ' The child band's cells must also be drawn in the new order, not only their
                     ' header positions changed.
                     Assert.True(CellPoint(grid, child, "YearActual").X < CellPoint(grid, child, "MonthActual").X)
                 End Sub)
    End Sub

    <Fact>
    Public Sub RightClickOpensReportsOnAccountRowsOnly()
        WithGrid(Sub(form, grid)
                     Dim children As RowsCollection = grid.Rows(0).ChildBands(0).Rows
                     ClickAt(grid, CellPoint(grid, Row(children, "Sales"), "MonthActual"))
                     ' Right-clicking an account row, which has a number in its description, opens
                     ' the reports menu.
                     Mouse(grid, "OnMouseDown", MouseButtons.Right, CellPoint(grid, Row(children, "Interest Income (4900)"), "MonthActual"))
                     Assert.True(form.ContextMenuStripRightClick.Visible)
                     Assert.Empty(grid.Selected.Rows)

                     ' Right-clicking a subtotal row closes the menu rather than opening it.
                     Mouse(grid, "OnMouseDown", MouseButtons.Right, CellPoint(grid, Row(children, "Sales"), "MonthActual"))
                     Assert.False(form.ContextMenuStripRightClick.Visible)

                     Mouse(grid, "OnMouseDown", MouseButtons.Right, CellPoint(grid, Row(children, "Interest Income (4900)"), "YearActual"))
                     ' A left click anywhere also closes a menu opened by a right click.
                     Mouse(grid, "OnMouseDown", MouseButtons.Left, CellPoint(grid, Row(children, "Sales"), "YearActual"))
                     Assert.False(form.ContextMenuStripRightClick.Visible)
                 End Sub)
    End Sub

End Class
