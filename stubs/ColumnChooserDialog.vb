' Stand-in for the grid control library's column chooser (no registry serves the library): a
' small window listing a band's columns as its settings say; double-clicking one shows or hides
' it through the grid. It is not the library.
Namespace Infragistics.Win.UltraWinGrid

    Public Enum MultipleBandSupport
        [Default]
        ShowBandSelectionUI
    End Enum

    Public Enum ColumnChooserStyle
        [Default]
        HiddenColumnsOnly
    End Enum

    Public Enum ColumnDisplayOrder
        [Default]
        Alphabetical
    End Enum

    Public Class ColumnChooserDialog
        Friend Sub New(ByVal v_Grid As UltraGrid)
            InitializeComponent()
            ColumnChooserControl.SourceGrid = v_Grid
        End Sub
    End Class

    ''' <summary>
    ''' The list of the chooser. DisplayLayout belongs to a grid of its own; no filter row is
    ''' drawn, so its FilterRow.Hidden is kept as set.
    ''' </summary>
    Public Class UltraGridColumnChooser
        Inherits UserControl

        Private m_ListGrid As New UltraGrid
        Private m_Columns As New List(Of UltraGridColumn)
        Friend WithEvents lstColumns As New ListBox With {.Dock = DockStyle.Fill, .IntegralHeight = False}
        Friend SourceGrid As UltraGrid

        Public Sub New()
            Controls.Add(lstColumns)
        End Sub

        Public Property MultipleBandSupport As MultipleBandSupport
        Public Property Style As ColumnChooserStyle
        Public Property ColumnDisplayOrder As ColumnDisplayOrder
        Public Property CurrentBand As UltraGridBand

        Public ReadOnly Property DisplayLayout As UltraGridLayout
            Get
                Return m_ListGrid.DisplayLayout
            End Get
        End Property

        ''' <summary>
        ''' Lists the columns of CurrentBand (band 0 when unset) that are not excluded, only the
        ''' hidden ones for HiddenColumnsOnly, by caption for Alphabetical, else in display order.
        ''' </summary>
        Friend Sub Fill()
            Dim band As UltraGridBand = If(CurrentBand, SourceGrid.DisplayLayout.Bands(0))
            Dim columns As IEnumerable(Of UltraGridColumn) = band.Order.Where(Function(column) column.ExcludeFromColumnChooser <> ExcludeFromColumnChooser.True AndAlso (column.Hidden OrElse Style <> ColumnChooserStyle.HiddenColumnsOnly))
            If ColumnDisplayOrder = ColumnDisplayOrder.Alphabetical Then columns = columns.OrderBy(Function(column) column.Header.Caption)
            m_Columns = columns.ToList()
            lstColumns.Items.Clear()
            lstColumns.Items.AddRange(m_Columns.Select(Function(column) column.Header.Caption).ToArray())
        End Sub

        Private Sub lstColumns_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles lstColumns.DoubleClick
            If lstColumns.SelectedIndex < 0 Then Return
            Dim column As UltraGridColumn = m_Columns(lstColumns.SelectedIndex)
            SourceGrid.ChangeColumn(column, PosChanged.Hidden, column.Header.VisiblePosition)
        End Sub
    End Class

End Namespace
