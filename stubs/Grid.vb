' Stand-in for the grid control library's UltraGrid control (no registry serves the library): it
' binds a list and its nested lists as bands, raises the events Form1 handles, draws the header
' row, the visible rows and the summary footers, takes clicks and header drags, shows the column
' chooser and prints through a PrintDocument. It is not the library.
Namespace Infragistics.Win.UltraWinGrid

    Public Class UltraGrid
        Inherits ScrollableControl
        Implements ComponentModel.ISupportInitialize

#Region "Declarations"
        ''' <summary>
        ''' Indentation per band depth, and the width left of a row's cells that holds its
        ''' expansion indicator (in the header row: the column chooser button).
        ''' </summary>
        Private Const Indent As Integer = 16
        Private Const RowLead As Integer = 18
        Private Const PointsPerUnit As Single = 0.72F
        Private m_DisplayLayout As UltraGridLayout
        Private m_DataSource As Object
        Private m_Rows As RowsCollection
        Private m_Selected As New Selected
        Private m_ActiveRow As UltraGridRow
        ''' <summary>
        ''' True while DataSource raises InitializeLayout and InitializeRow; the lines are made
        ''' once after them.
        ''' </summary>
        Private m_Binding As Boolean
        ''' <summary>
        ''' The header row (index 0), then one line per visible row and footer, in display order.
        ''' </summary>
        Private m_Lines As New List(Of GridLine)
        Private m_DragColumn As UltraGridColumn
        Private m_Chooser As ColumnChooserDialog

        Public Event InitializeLayout(ByVal sender As Object, ByVal e As InitializeLayoutEventArgs)
        Public Event InitializeRow(ByVal sender As Object, ByVal e As InitializeRowEventArgs)
        Public Event BeforeColumnChooserDisplayed(ByVal sender As Object, ByVal e As BeforeColumnChooserDisplayedEventArgs)
        Public Event BeforeColPosChanged(ByVal sender As Object, ByVal e As BeforeColPosChangedEventArgs)
        Public Event BeforeCellActivate(ByVal sender As Object, ByVal e As CancelableCellEventArgs)
        Public Event BeforeRowActivate(ByVal sender As Object, ByVal e As RowEventArgs)
        Public Event BeforeRowExpanded(ByVal sender As Object, ByVal e As CancelableRowEventArgs)
        Public Event BeforeRowCollapsed(ByVal sender As Object, ByVal e As CancelableRowEventArgs)
        Public Event InitializePrintPreview(ByVal sender As Object, ByVal e As CancelablePrintPreviewEventArgs)
        Public Event InitializePrint(ByVal sender As Object, ByVal e As CancelablePrintEventArgs)

        ''' <summary>
        ''' A row of the display: the header row (no Row, no Footer), a data row, or the footer
        ''' under a rows collection.
        ''' </summary>
        Private Class GridLine
            Public ReadOnly Band As UltraGridBand
            Public ReadOnly Row As UltraGridRow
            Public ReadOnly Footer As List(Of FooterCell)

            Public Sub New(ByVal v_Band As UltraGridBand, ByVal v_Row As UltraGridRow, ByVal v_Footer As List(Of FooterCell))
                Band = v_Band
                Row = v_Row
                Footer = v_Footer
            End Sub
        End Class
#End Region

#Region "Binding"
        Public Sub New()
            m_DisplayLayout = New UltraGridLayout(Me)
            m_Rows = New RowsCollection(Nothing, Nothing, Nothing)
            DoubleBuffered = True
            AutoScroll = True
        End Sub

        Public Sub BeginInit() Implements ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ComponentModel.ISupportInitialize.EndInit
        End Sub

        Public ReadOnly Property DisplayLayout As UltraGridLayout
            Get
                Return m_DisplayLayout
            End Get
        End Property

        Public ReadOnly Property Rows As RowsCollection
            Get
                Return m_Rows
            End Get
        End Property

        Public ReadOnly Property Selected As Selected
            Get
                Return m_Selected
            End Get
        End Property

        ''' <summary>
        ''' Makes the bands and rows of the list, then raises InitializeLayout and InitializeRow
        ''' for every row.
        ''' </summary>
        Public Property DataSource As Object
            Get
                Return m_DataSource
            End Get
            Set(ByVal value As Object)
                m_DataSource = value
                m_Binding = True
                m_DisplayLayout.Bands.Clear()
                m_Selected.Rows.Clear()
                m_ActiveRow = Nothing
                Dim band As UltraGridBand = m_DisplayLayout.AddBand(value.GetType().Name, ItemType(value.GetType()), Nothing, 0)
                m_Rows = New RowsCollection(band, Nothing, DirectCast(value, IEnumerable))
                RaiseEvent InitializeLayout(Me, New InitializeLayoutEventArgs(m_DisplayLayout))
                Dim rows As List(Of UltraGridRow) = AllRows()
                For Each row As UltraGridRow In rows
                    RaiseEvent InitializeRow(Me, New InitializeRowEventArgs(row))
                Next
                m_Binding = False
                AutoSizeColumns(rows)
                RefreshLayout()
            End Set
        End Property

        Friend Shared Function ItemType(ByVal listType As Type) As Type
            Return listType.GetProperty("Item", New Type() {GetType(Integer)}).PropertyType
        End Function

        Friend Function AllRows() As List(Of UltraGridRow)
            Dim lines As New List(Of GridLine)
            AddLines(m_Rows, lines, False)
            Return lines.Select(Function(line) line.Row).ToList()
        End Function

        ''' <summary>
        ''' Adds the rows in display order, each followed by its child rows (only those of expanded
        ''' rows when visibleOnly), and then, when visibleOnly, the footer of the collection.
        ''' </summary>
        Private Sub AddLines(ByVal rows As RowsCollection, ByVal lines As List(Of GridLine), ByVal visibleOnly As Boolean)
            For Each row As UltraGridRow In rows.List
                lines.Add(New GridLine(row.Band, row, Nothing))
                If row.ChildBands IsNot Nothing AndAlso (row.Expanded OrElse Not visibleOnly) Then
                    For Each childBand As UltraGridChildBand In row.ChildBands
                        AddLines(childBand.Rows, lines, visibleOnly)
                    Next
                End If
            Next
            If visibleOnly AndAlso rows.List.Count > 0 AndAlso rows.List(0).Band.Summaries.Count > 0 Then
                lines.Add(New GridLine(rows.List(0).Band, Nothing, rows.SummaryFooter()))
            End If
        End Sub

        ''' <summary>
        ''' Gives each shown column of Width 0 the width of its longest text, header or cell, the
        ''' same in every band; a first column also gets the indentation it gives up.
        ''' </summary>
        Private Sub AutoSizeColumns(ByVal rows As List(Of UltraGridRow))
            Dim widths As New Dictionary(Of String, Integer)
            Dim fit As Action(Of String, String, Integer) =
                Sub(key, text, extra)
                    Dim width As Integer = TextRenderer.MeasureText(text, Font).Width + 14 + extra
                    If Not widths.ContainsKey(key) OrElse widths(key) < width Then widths(key) = width
                End Sub
            For Each column As UltraGridColumn In m_DisplayLayout.Bands(0).Columns
                fit(column.Key, column.Header.Caption, 0)
            Next
            For Each row As UltraGridRow In rows
                Dim first As UltraGridColumn = row.Band.VisibleColumns().FirstOrDefault()
                For Each cell As UltraGridCell In row.Cells
                    fit(cell.Column.Key, cell.Text, If(cell.Column Is first, row.Band.Depth * Indent, 0))
                Next
            Next
            For Each band As UltraGridBand In m_DisplayLayout.Bands
                For Each column As UltraGridColumn In band.Columns
                    If column.Width = 0 AndAlso Not column.Hidden Then column.Width = widths(column.Key)
                Next
            Next
        End Sub

        ''' <summary>
        ''' Remakes the lines, with the footers' summaries, and the scroll size.
        ''' </summary>
        Friend Sub RefreshLayout()
            If m_Binding Then Return
            m_Lines.Clear()
            If m_DisplayLayout.Bands.Count = 0 Then Return
            m_Lines.Add(New GridLine(m_DisplayLayout.Bands(0), Nothing, Nothing))
            AddLines(m_Rows, m_Lines, True)
            AutoScrollMinSize = New Size(m_Lines.Max(Function(line) ColumnBounds(line.Band).Select(Function(bound) bound.Left + bound.Width).DefaultIfEmpty(0).Max()), m_Lines.Count * RowHeight)
            Invalidate()
        End Sub
#End Region

#Region "Drawing"
        Private ReadOnly Property RowHeight As Integer
            Get
                Return Font.Height + 6
            End Get
        End Property

        ''' <summary>
        ''' The visible columns of a band in display order with their left edge and width. A child
        ''' band's first column gives up its indentation, so the columns of all bands line up.
        ''' </summary>
        Private Function ColumnBounds(ByVal band As UltraGridBand) As List(Of (Column As UltraGridColumn, Left As Integer, Width As Integer))
            Dim bounds As New List(Of (Column As UltraGridColumn, Left As Integer, Width As Integer))
            Dim left As Integer = band.Depth * Indent + RowLead
            For Each column As UltraGridColumn In band.VisibleColumns()
                Dim width As Integer = If(bounds.Count = 0, Math.Max(column.Width - band.Depth * Indent, Indent), column.Width)
                bounds.Add((column, left, width))
                left += width
            Next
            Return bounds
        End Function

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            e.Graphics.TranslateTransform(AutoScrollPosition.X, AutoScrollPosition.Y)
            For index As Integer = 0 To m_Lines.Count - 1
                DrawLine(e.Graphics, Font, m_Lines(index), index * RowHeight)
            Next
        End Sub

        Private Sub DrawLine(ByVal g As Graphics, ByVal font As Font, ByVal line As GridLine, ByVal top As Integer)
            Dim override As UltraGridOverride = m_DisplayLayout.Override
            Dim rowLeft As Integer = line.Band.Depth * Indent
            If line.Row Is Nothing AndAlso line.Footer Is Nothing Then
                ControlPaint.DrawButton(g, New Rectangle(0, top, RowLead, RowHeight), ButtonState.Normal)
                g.DrawRectangle(SystemPens.ControlText, 5, top + RowHeight \ 2 - 4, RowLead - 11, 7)
                For Each bound In ColumnBounds(line.Band)
                    Dim rect As New Rectangle(bound.Left, top, bound.Width, RowHeight)
                    ControlPaint.DrawButton(g, rect, ButtonState.Normal)
                    DrawText(g, bound.Column.Header.Caption, font, SystemColors.ControlText, rect, override.HeaderAppearance.TextHAlign)
                Next
            ElseIf line.Footer IsNot Nothing Then
                For Each bound In ColumnBounds(line.Band)
                    Dim rect As New Rectangle(bound.Left, top, bound.Width, RowHeight)
                    Dim cell As FooterCell = line.Footer.FirstOrDefault(Function(footerCell) footerCell.Column Is bound.Column)
                    FillCell(g, rect, FirstColor(If(cell Is Nothing, Color.Empty, cell.BackColor), SystemColors.Control), SystemColors.ControlDark)
                    If cell IsNot Nothing Then
                        DrawText(g, cell.Text, font, FirstColor(cell.ForeColor, SystemColors.ControlText), rect, If(cell.TextHAlign = HAlign.Default, override.SummaryValueAppearance.TextHAlign, cell.TextHAlign))
                    End If
                Next
            Else
                Dim row As UltraGridRow = line.Row
                If row.HasChildRows Then
                    Dim box As New Rectangle(rowLeft + 4, top + RowHeight \ 2 - 4, 8, 8)
                    g.DrawRectangle(SystemPens.ControlDark, box)
                    g.DrawLine(SystemPens.ControlText, box.Left + 2, box.Top + 4, box.Right - 2, box.Top + 4)
                    If Not row.Expanded Then g.DrawLine(SystemPens.ControlText, box.Left + 4, box.Top + 2, box.Left + 4, box.Bottom - 2)
                End If
                For Each bound In ColumnBounds(line.Band)
                    Dim cell As UltraGridCell = row.Cells(bound.Column.Key)
                    Dim rect As New Rectangle(bound.Left, top, bound.Width, RowHeight)
                    FillCell(g, rect, CellColor(cell, Function(appearance) appearance.BackColor, SystemColors.Highlight, SystemColors.Window),
                             FirstColor(cell.Appearance.BorderColor, override.CellAppearance.BorderColor, SystemColors.ControlDark))
                    DrawText(g, cell.Text, font, CellColor(cell, Function(appearance) appearance.ForeColor, SystemColors.HighlightText, SystemColors.ControlText), rect,
                             If(cell.Appearance.TextHAlign = HAlign.Default, bound.Column.CellAppearance.TextHAlign, cell.Appearance.TextHAlign))
                Next
            End If
        End Sub

        ''' <summary>
        ''' A selected row takes the cell's SelectedAppearance, an active row its ActiveAppearance
        ''' or the grid's ActiveRowAppearance, before the highlight colour; other rows take the
        ''' cell's, then the row's, then the column's, then the grid's row appearance.
        ''' </summary>
        Private Function CellColor(ByVal cell As UltraGridCell, ByVal pick As Func(Of Appearance, Color), ByVal highlight As Color, ByVal normal As Color) As Color
            Dim isSelected As Boolean = cell.Row.Selected
            If isSelected AndAlso Not pick(cell.SelectedAppearance).IsEmpty Then Return pick(cell.SelectedAppearance)
            If cell.Row Is m_ActiveRow Then Return FirstColor(pick(cell.ActiveAppearance), pick(m_DisplayLayout.Override.ActiveRowAppearance), highlight)
            If isSelected Then Return highlight
            Return FirstColor(pick(cell.Appearance), pick(cell.Row.Appearance), pick(cell.Column.CellAppearance), pick(m_DisplayLayout.Override.RowAppearance), normal)
        End Function

        Private Shared Function FirstColor(ByVal ParamArray colors As Color()) As Color
            Return colors.FirstOrDefault(Function(color) Not color.IsEmpty)
        End Function

        Private Shared Sub FillCell(ByVal g As Graphics, ByVal rect As Rectangle, ByVal back As Color, ByVal border As Color)
            Using brush As New SolidBrush(back), pen As New Pen(border)
                g.FillRectangle(brush, rect)
                g.DrawLine(pen, rect.Left, rect.Bottom - 1, rect.Right - 1, rect.Bottom - 1)
                g.DrawLine(pen, rect.Right - 1, rect.Top, rect.Right - 1, rect.Bottom - 1)
            End Using
        End Sub

        Private Shared Sub DrawText(ByVal g As Graphics, ByVal text As String, ByVal font As Font, ByVal color As Color, ByVal rect As Rectangle, ByVal align As HAlign)
            Using format As New StringFormat(StringFormatFlags.NoWrap), brush As New SolidBrush(color)
                format.Alignment = If(align = HAlign.Right, StringAlignment.Far, If(align = HAlign.Center, StringAlignment.Center, StringAlignment.Near))
                format.LineAlignment = StringAlignment.Center
                format.Trimming = StringTrimming.EllipsisCharacter
                g.DrawString(text, font, brush, New RectangleF(rect.Left + 2, rect.Top, rect.Width - 4, rect.Height), format)
            End Using
        End Sub
#End Region

#Region "Mouse"
        ''' <summary>
        ''' The line under a grid-client point, and the point in content coordinates.
        ''' </summary>
        Private Function LineFromPoint(ByVal clientPoint As Point, ByRef point As Point) As GridLine
            point = New Point(clientPoint.X - AutoScrollPosition.X, clientPoint.Y - AutoScrollPosition.Y)
            If point.Y < 0 OrElse point.Y >= m_Lines.Count * RowHeight Then Return Nothing
            Return m_Lines(point.Y \ RowHeight)
        End Function

        Private Function ColumnFromPoint(ByVal line As GridLine, ByVal x As Integer) As UltraGridColumn
            Return ColumnBounds(line.Band).Where(Function(bound) x >= bound.Left AndAlso x < bound.Left + bound.Width).Select(Function(bound) bound.Column).FirstOrDefault()
        End Function

        Friend Function CellFromPoint(ByVal clientPoint As Point) As UltraGridCell
            Dim point As Point
            Dim line As GridLine = LineFromPoint(clientPoint, point)
            If line Is Nothing OrElse line.Row Is Nothing Then Return Nothing
            Dim column As UltraGridColumn = ColumnFromPoint(line, point.X)
            If column Is Nothing Then Return Nothing
            Return line.Row.Cells(column.Key)
        End Function

        ''' <summary>
        ''' Left button: a cell activates its row and raises BeforeCellActivate, an expansion
        ''' indicator toggles its row, the header's chooser button shows the column chooser, and a
        ''' column header starts a drag.
        ''' </summary>
        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            Dim point As Point
            Dim line As GridLine = LineFromPoint(e.Location, point)
            If e.Button <> MouseButtons.Left OrElse line Is Nothing Then Return
            Dim column As UltraGridColumn = ColumnFromPoint(line, point.X)
            Dim rowLeft As Integer = line.Band.Depth * Indent
            If line.Row IsNot Nothing Then
                If column IsNot Nothing Then
                    ActivateRow(line.Row)
                    RaiseEvent BeforeCellActivate(Me, New CancelableCellEventArgs(line.Row.Cells(column.Key)))
                ElseIf line.Row.HasChildRows AndAlso point.X >= rowLeft AndAlso point.X < rowLeft + RowLead Then
                    line.Row.Expanded = Not line.Row.Expanded
                End If
            ElseIf line.Footer Is Nothing Then
                If point.X < RowLead Then ShowColumnChooser() Else m_DragColumn = column
            End If
            Invalidate()
        End Sub

        ''' <summary>
        ''' Ends a header drag: dropped on another header the column moves to its position, dropped
        ''' off the header row (on the rows, the chooser or outside the grid) it is hidden.
        ''' </summary>
        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            Dim column As UltraGridColumn = m_DragColumn
            m_DragColumn = Nothing
            If column Is Nothing Then Return
            Dim point As Point
            Dim line As GridLine = LineFromPoint(e.Location, point)
            If Not ClientRectangle.Contains(e.Location) OrElse line IsNot m_Lines(0) Then
                ChangeColumn(column, PosChanged.Hidden, column.Header.VisiblePosition)
            Else
                Dim target As UltraGridColumn = ColumnFromPoint(line, point.X)
                If target IsNot Nothing AndAlso target IsNot column Then ChangeColumn(column, PosChanged.Moved, target.Header.VisiblePosition)
            End If
        End Sub

        ''' <summary>
        ''' Hides or shows (PosChanged.Hidden) or moves a column, after BeforeColPosChanged with a
        ''' copy of its header at the new position.
        ''' </summary>
        Friend Sub ChangeColumn(ByVal column As UltraGridColumn, ByVal change As PosChanged, ByVal position As Integer)
            Dim e As New BeforeColPosChangedEventArgs(change, {New ColumnHeader(column, position)})
            RaiseEvent BeforeColPosChanged(Me, e)
            If e.Cancel Then Return
            If change = PosChanged.Hidden Then
                column.Hidden = Not column.Hidden
            Else
                column.Header.VisiblePosition = position
            End If
            If m_Chooser IsNot Nothing AndAlso Not m_Chooser.IsDisposed Then m_Chooser.ColumnChooserControl.Fill()
            RefreshLayout()
        End Sub

        Private Sub ShowColumnChooser()
            Dim dialog As New ColumnChooserDialog(Me)
            Dim e As New BeforeColumnChooserDisplayedEventArgs(dialog)
            RaiseEvent BeforeColumnChooserDisplayed(Me, e)
            If e.Cancel Then
                dialog.Dispose()
                Return
            End If
            If m_Chooser IsNot Nothing Then m_Chooser.Dispose()
            m_Chooser = dialog
            dialog.ColumnChooserControl.Fill()
            dialog.Show(FindForm())
        End Sub

        Friend Sub ActivateRow(ByVal row As UltraGridRow)
            If row Is m_ActiveRow Then Return
            RaiseEvent BeforeRowActivate(Me, New RowEventArgs(row))
            m_ActiveRow = row
            Invalidate()
        End Sub

        ''' <summary>
        ''' Raises BeforeRowExpanded or BeforeRowCollapsed; False when a handler cancelled.
        ''' </summary>
        Friend Function RowExpanding(ByVal row As UltraGridRow, ByVal expanding As Boolean) As Boolean
            Dim e As New CancelableRowEventArgs(row)
            If expanding Then
                RaiseEvent BeforeRowExpanded(Me, e)
            Else
                RaiseEvent BeforeRowCollapsed(Me, e)
            End If
            Return Not e.Cancel
        End Function
#End Region

#Region "Printing"
        Public Sub PrintPreview(ByVal layout As UltraGridLayout, ByVal document As Printing.PrintDocument)
            Dim e As New CancelablePrintPreviewEventArgs(New LogicalPageLayoutInfo, layout)
            RaiseEvent InitializePrintPreview(Me, e)
            If e.Cancel Then Return
            ' The preview leaves its own print controller on the document; the old one is put
            ' back so a later Print reaches the printer.
            Dim controller As Printing.PrintController = document.PrintController
            Using dialog As New PrintPreviewDialog
                dialog.Document = document
                PrintPages(e.DefaultLogicalPageLayoutInfo, document, Sub() dialog.ShowDialog(FindForm()))
            End Using
            document.PrintController = controller
        End Sub

        Public Sub Print(ByVal layout As UltraGridLayout, ByVal document As Printing.PrintDocument)
            Dim e As New CancelablePrintEventArgs(New LogicalPageLayoutInfo, layout)
            RaiseEvent InitializePrint(Me, e)
            If e.Cancel Then Return
            PrintPages(e.DefaultLogicalPageLayoutInfo, document, AddressOf document.Print)
        End Sub

        ''' <summary>
        ''' Draws the grid on the document's pages while print runs.
        ''' </summary>
        Private Sub PrintPages(ByVal pageLayout As LogicalPageLayoutInfo, ByVal document As Printing.PrintDocument, ByVal print As Action)
            Dim pageNumber As Integer = 0
            Dim beginPrint As Printing.PrintEventHandler = Sub(sender, e) pageNumber = 0
            Dim printPage As Printing.PrintPageEventHandler =
                Sub(sender, e)
                    pageNumber += 1
                    e.HasMorePages = DrawPage(pageLayout, e, pageNumber)
                End Sub
            AddHandler document.BeginPrint, beginPrint
            AddHandler document.PrintPage, printPage
            Try
                print()
            Finally
                RemoveHandler document.BeginPrint, beginPrint
                RemoveHandler document.PrintPage, printPage
            End Try
        End Sub

        ''' <summary>
        ''' One page: the page header and footer (&lt;#&gt; is the page number), then the header row
        ''' and the lines that fit below it. Columns that do not fit the page width go on further
        ''' pages, after all the rows of the columns before them. Returns True while pages remain.
        ''' </summary>
        Private Function DrawPage(ByVal pageLayout As LogicalPageLayoutInfo, ByVal e As Printing.PrintPageEventArgs, ByVal pageNumber As Integer) As Boolean
            Dim g As Graphics = e.Graphics
            Dim bounds As Rectangle = e.MarginBounds
            ' The grid's pixels become hundredths of an inch, its font shrinks by the same 96/100.
            ' Mono misplaces text when the page unit scales (Display), so the page is drawn in
            ' points with the 1/100 inch layout as a transform, and fonts grow to keep their size.
            g.PageUnit = GraphicsUnit.Point
            g.ScaleTransform(PointsPerUnit, PointsPerUnit)
            Using headerFont As Font = PageFont(pageLayout.PageHeaderAppearance), footerFont As Font = PageFont(pageLayout.PageFooterAppearance),
                  gridFont As New Font(Font.FontFamily, Font.SizeInPoints * 0.96F / PointsPerUnit, Font.Style)
                Dim headerHeight As Integer = CInt(Math.Ceiling(g.MeasureString(pageLayout.PageHeader, headerFont).Height))
                Dim footerHeight As Integer = CInt(Math.Ceiling(g.MeasureString(pageLayout.PageFooter, footerFont).Height))
                DrawText(g, pageLayout.PageHeader, headerFont, Color.Black, New Rectangle(bounds.Left, bounds.Top, bounds.Width, headerHeight), pageLayout.PageHeaderAppearance.TextHAlign)
                DrawText(g, pageLayout.PageFooter.Replace("<#>", pageNumber.ToString()), footerFont, Color.Black, New Rectangle(bounds.Left, bounds.Bottom - footerHeight, bounds.Width, footerHeight), pageLayout.PageFooterAppearance.TextHAlign)
                ' A grid that was never bound has no header line and prints no grid.
                If m_Lines.Count = 0 Then Return False

                Dim edges As New List(Of Integer) From {0}
                For Each bound In ColumnBounds(m_Lines(0).Band)
                    If bound.Left + bound.Width - edges.Last() > bounds.Width AndAlso bound.Left > edges.Last() Then edges.Add(bound.Left)
                Next
                edges.Add(Integer.MaxValue)
                Dim gridHeight As Integer = bounds.Height - headerHeight - footerHeight
                Dim linesPerPage As Integer = Math.Max(1, gridHeight \ RowHeight - 1)
                Dim rowPages As Integer = Math.Max(1, (m_Lines.Count - 2) \ linesPerPage + 1)
                Dim columnPage As Integer = (pageNumber - 1) \ rowPages
                Dim firstLine As Integer = 1 + ((pageNumber - 1) Mod rowPages) * linesPerPage

                Dim state As Drawing2D.GraphicsState = g.Save()
                g.SetClip(New Rectangle(bounds.Left, bounds.Top + headerHeight, Math.Min(bounds.Width, edges(columnPage + 1) - edges(columnPage)), gridHeight))
                g.TranslateTransform(bounds.Left - edges(columnPage), bounds.Top + headerHeight)
                DrawLine(g, gridFont, m_Lines(0), 0)
                For index As Integer = firstLine To Math.Min(firstLine + linesPerPage, m_Lines.Count) - 1
                    DrawLine(g, gridFont, m_Lines(index), (index - firstLine + 1) * RowHeight)
                Next
                g.Restore(state)
                Return pageNumber < rowPages * (edges.Count - 1)
            End Using
        End Function

        Private Function PageFont(ByVal appearance As Appearance) As Font
            Return New Font(Font.FontFamily, If(appearance.FontData.SizeInPoints > 0, appearance.FontData.SizeInPoints, Font.SizeInPoints) / PointsPerUnit,
                            If(appearance.FontData.Bold = DefaultableBoolean.True, FontStyle.Bold, FontStyle.Regular))
        End Function
#End Region

    End Class

    Public Class Selected
        Public ReadOnly Property Rows As New SelectedRowsCollection
    End Class

    Public Class SelectedRowsCollection
        Inherits Collection(Of UltraGridRow)
    End Class

    ''' <summary>
    ''' What a printed page shows besides the grid: header and footer texts and their appearance.
    ''' </summary>
    Public Class LogicalPageLayoutInfo
        Public Property PageHeader As String = ""
        Public Property PageHeaderAppearance As New Appearance
        Public Property PageHeaderBorderStyle As UIElementBorderStyle
        Public Property PageFooter As String = ""
        Public Property PageFooterAppearance As New Appearance
        Public Property ColumnClipMode As ColumnClipMode
        Public Property ClipRowBehavior As ClipRowBehavior
    End Class

End Namespace
