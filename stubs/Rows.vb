' Stand-in for the grid control library's rows and cells (no registry serves the library):
' one row per list item, its cells keyed by property name, and its child rows. It is not the
' library.
Namespace Infragistics.Win.UltraWinGrid

    ''' <summary>
    ''' The rows of one list: band 0's rows, or one parent row's children in a child band.
    ''' </summary>
    Public Class RowsCollection
        Private m_Band As UltraGridBand
        Private m_FilterRow As New UltraGridFilterRow
        Friend ReadOnly List As New List(Of UltraGridRow)

        Friend Sub New(ByVal v_Band As UltraGridBand, ByVal v_ParentRow As UltraGridRow, ByVal v_List As IEnumerable)
            m_Band = v_Band
            If v_List Is Nothing Then Return
            For Each item As Object In v_List
                List.Add(New UltraGridRow(v_Band, v_ParentRow, item))
            Next
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridRow
            Get
                Return List(index)
            End Get
        End Property

        Public ReadOnly Property All As Object()
            Get
                Return List.ToArray()
            End Get
        End Property

        Public ReadOnly Property FilterRow As UltraGridFilterRow
            Get
                Return m_FilterRow
            End Get
        End Property

        Public Function GetEnumerator() As RowEnumerator
            Return New RowEnumerator(List)
        End Function

        ''' <summary>
        ''' Runs each summary of the band over these rows (Begin, Aggregate for each row, End) and
        ''' returns the footer cells, with the appearance the calculator left on each summary.
        ''' </summary>
        Friend Function SummaryFooter() As List(Of FooterCell)
            Dim footer As New List(Of FooterCell)
            For Each summary As SummarySettings In m_Band.Summaries
                summary.CustomSummaryCalculator.BeginCustomSummary(summary, Me)
                For Each row As UltraGridRow In List
                    summary.CustomSummaryCalculator.AggregateCustomSummary(summary, row)
                Next
                Dim value As Object = summary.CustomSummaryCalculator.EndCustomSummary(summary, Me)
                footer.Add(New FooterCell With {.Column = summary.SummaryPositionColumn, .Text = String.Format(summary.DisplayFormat, value),
                                                .BackColor = summary.Appearance.BackColor, .ForeColor = summary.Appearance.ForeColor,
                                                .TextHAlign = summary.Appearance.TextHAlign})
            Next
            Return footer
        End Function
    End Class

    Public Class RowEnumerator
        Private m_Rows As List(Of UltraGridRow)
        Private m_Index As Integer = -1

        Friend Sub New(ByVal v_Rows As List(Of UltraGridRow))
            m_Rows = v_Rows
        End Sub

        Public ReadOnly Property Current As UltraGridRow
            Get
                Return m_Rows(m_Index)
            End Get
        End Property

        Public Function MoveNext() As Boolean
            m_Index += 1
            Return m_Index < m_Rows.Count
        End Function
    End Class

    ''' <summary>
    ''' One summary's text in a footer, under its position column.
    ''' </summary>
    Friend Class FooterCell
        Public Column As UltraGridColumn
        Public Text As String
        Public BackColor As Color
        Public ForeColor As Color
        Public TextHAlign As HAlign
    End Class

    ''' <summary>
    ''' No filter row is drawn; Hidden is kept as set.
    ''' </summary>
    Public Class UltraGridFilterRow
        Public Property Hidden As Boolean
    End Class

    ''' <summary>
    ''' A list item. ChildBands is Nothing when the band has no child band.
    ''' </summary>
    Public Class UltraGridRow
        Private m_Band As UltraGridBand
        Private m_ParentRow As UltraGridRow
        Private m_Cells As New CellsCollection
        Private m_ChildBands As ChildBandsCollection
        Private m_Expanded As Boolean
        Friend ReadOnly ListObject As Object

        Friend Sub New(ByVal v_Band As UltraGridBand, ByVal v_ParentRow As UltraGridRow, ByVal v_ListObject As Object)
            m_Band = v_Band
            m_ParentRow = v_ParentRow
            ListObject = v_ListObject
            If v_Band Is Nothing Then Return
            For Each column As UltraGridColumn In v_Band.Columns
                m_Cells.Add(New UltraGridCell(Me, column))
            Next
            For Each childBand As UltraGridBand In v_Band.ChildBands
                If m_ChildBands Is Nothing Then m_ChildBands = New ChildBandsCollection
                m_ChildBands.Add(New UltraGridChildBand(New RowsCollection(childBand, Me, childBand.ListProperty.GetValue(v_ListObject))))
            Next
        End Sub

        Public Property Appearance As New Appearance

        Public ReadOnly Property Band As UltraGridBand
            Get
                Return m_Band
            End Get
        End Property

        Public ReadOnly Property ParentRow As UltraGridRow
            Get
                Return m_ParentRow
            End Get
        End Property

        Public ReadOnly Property Cells As CellsCollection
            Get
                Return m_Cells
            End Get
        End Property

        Public ReadOnly Property ChildBands As ChildBandsCollection
            Get
                Return m_ChildBands
            End Get
        End Property

        Public ReadOnly Property IsSummaryRow As Boolean
            Get
                Return TypeOf Me Is UltraGridSummaryRow
            End Get
        End Property

        Public Function HasParent() As Boolean
            Return m_ParentRow IsNot Nothing
        End Function

        Public Function GetCellValue(ByVal columnKey As String) As Object
            Return m_Cells(columnKey).Value
        End Function

        ''' <summary>
        ''' Raises BeforeRowExpanded or BeforeRowCollapsed first; Cancel keeps the state.
        ''' </summary>
        Public Property Expanded As Boolean
            Get
                Return m_Expanded
            End Get
            Set(ByVal value As Boolean)
                If value = m_Expanded OrElse Not Grid.RowExpanding(Me, value) Then Return
                m_Expanded = value
                Grid.RefreshLayout()
            End Set
        End Property

        Public Property Selected As Boolean
            Get
                Return Grid.Selected.Rows.Contains(Me)
            End Get
            Set(ByVal value As Boolean)
                If value = Selected Then Return
                If value Then Grid.Selected.Rows.Add(Me) Else Grid.Selected.Rows.Remove(Me)
                Grid.Invalidate()
            End Set
        End Property

        Public Sub Activate()
            Grid.ActivateRow(Me)
        End Sub

        Friend ReadOnly Property Grid As UltraGrid
            Get
                Return m_Band.Layout.Grid
            End Get
        End Property

        Friend ReadOnly Property HasChildRows As Boolean
            Get
                Return m_ChildBands IsNot Nothing AndAlso m_ChildBands.Any(Function(child) child.Rows.List.Count > 0)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Group-by rows are not made by this stand-in; the type is there for TypeOf tests.
    ''' </summary>
    Public Class UltraGridGroupByRow
        Inherits UltraGridRow

        Private Sub New()
            MyBase.New(Nothing, Nothing, Nothing)
        End Sub
    End Class

    ''' <summary>
    ''' Footers are drawn, not held as rows, so this type has no instances.
    ''' </summary>
    Public Class UltraGridSummaryRow
        Inherits UltraGridRow

        Private Sub New()
            MyBase.New(Nothing, Nothing, Nothing)
        End Sub
    End Class

    Public Class UltraGridChildBand
        Private m_Rows As RowsCollection

        Friend Sub New(ByVal v_Rows As RowsCollection)
            m_Rows = v_Rows
        End Sub

        Public ReadOnly Property Rows As RowsCollection
            Get
                Return m_Rows
            End Get
        End Property
    End Class

    Public Class ChildBandsCollection
        Inherits Collection(Of UltraGridChildBand)
    End Class

    Public Class CellsCollection
        Inherits KeyedCollection(Of String, UltraGridCell)

        Public ReadOnly Property All As Object()
            Get
                Return Items.ToArray()
            End Get
        End Property

        Protected Overrides Function GetKeyForItem(ByVal item As UltraGridCell) As String
            Return item.Column.Key
        End Function
    End Class

    Public Class UltraGridCell
        Private m_Row As UltraGridRow
        Private m_Column As UltraGridColumn

        Friend Sub New(ByVal v_Row As UltraGridRow, ByVal v_Column As UltraGridColumn)
            m_Row = v_Row
            m_Column = v_Column
        End Sub

        Public Property Appearance As New Appearance
        Public Property SelectedAppearance As New Appearance
        Public Property ActiveAppearance As New Appearance

        Public ReadOnly Property Row As UltraGridRow
            Get
                Return m_Row
            End Get
        End Property

        Public ReadOnly Property Column As UltraGridColumn
            Get
                Return m_Column
            End Get
        End Property

        ''' <summary>
        ''' Value is read-only in this stub and always reads the column's property from the list
        ''' item, while the library's cell Value can also be set to change the underlying data.
        ''' </summary>
        Public ReadOnly Property Value As Object
            Get
                Return m_Column.Property.GetValue(m_Row.ListObject)
            End Get
        End Property

        ''' <summary>
        ''' The value as shown: formatted with the column's Format where it has one.
        ''' </summary>
        Friend ReadOnly Property Text As String
            Get
                Dim formattable As IFormattable = TryCast(Value, IFormattable)
                If formattable IsNot Nothing AndAlso Not String.IsNullOrEmpty(m_Column.Format) Then Return formattable.ToString(m_Column.Format, Nothing)
                Return Convert.ToString(Value)
            End Get
        End Property
    End Class

End Namespace
