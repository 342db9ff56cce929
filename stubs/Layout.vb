' Stand-in for the grid control library's layout classes (no registry serves the library):
' layout, override, bands, columns, headers and summaries, with the members Form1 and its
' designer file use. It is not the library.
Namespace Infragistics.Win.UltraWinGrid

#Region "Enums"
    Public Enum AllowAddNew
        [Default]
        No
    End Enum

    Public Enum AllowColSizing
        [Default]
        Free
    End Enum

    Public Enum CellClickAction
        [Default]
        EditAndSelectText
    End Enum

    Public Enum HeaderClickAction
        [Default]
        SortMulti
    End Enum

    Public Enum RowSelectorHeaderStyle
        [Default]
        ColumnChooserButton
    End Enum

    Public Enum RowSizing
        [Default]
        Fixed
    End Enum

    Public Enum SelectType
        [Default]
        None
    End Enum

    Public Enum ScrollBounds
        [Default]
        ScrollToFill
    End Enum

    Public Enum ScrollStyle
        [Default]
        Immediate
    End Enum

    Public Enum Scrollbars
        [Default]
        Both
    End Enum

    Public Enum ViewStyleBand
        [Default]
        OutlookGroupBy
    End Enum

    Public Enum ShowExpansionIndicator
        [Default]
        CheckOnExpand
    End Enum

    Public Enum GroupByRowExpansionStyle
        [Default]
        DoubleClick
    End Enum

    Public Enum ExcludeFromColumnChooser
        [Default]
        [True]
    End Enum

    Public Enum SummaryType
        Custom
    End Enum

    Public Enum SummaryPosition
        UseSummaryPositionColumn
    End Enum

    Public Enum PosChanged
        Moved
        Hidden
    End Enum

    Public Enum GridRowType
        DataRow
    End Enum

    Public Enum PropertyCategories
        All
    End Enum

    Public Enum ColumnClipMode
        [Default]
        RepeatClippedColumns
    End Enum

    Public Enum ClipRowBehavior
        [Default]
        Split
    End Enum
#End Region

#Region "Layout"
    ''' <summary>
    ''' The grid's settings and its bands. Bands are made from the data source when it is set.
    ''' </summary>
    Public Class UltraGridLayout
        Private m_Grid As UltraGrid
        Private m_Bands As New Collection(Of UltraGridBand)

        Friend Sub New(ByVal v_Grid As UltraGrid)
            m_Grid = v_Grid
        End Sub

        Public Property Appearance As New Appearance
        Public Property BorderStyle As UIElementBorderStyle
        Public Property CaptionVisible As DefaultableBoolean
        Public Property ColumnChooserEnabled As DefaultableBoolean
        Public Property GroupByBox As New GroupByBox
        Public Property MaxColScrollRegions As Integer
        Public Property MaxRowScrollRegions As Integer
        Public Property Override As New UltraGridOverride
        Public Property ScrollBounds As ScrollBounds
        Public Property ScrollStyle As ScrollStyle
        Public Property Scrollbars As Scrollbars
        Public Property PriorityScrolling As Boolean
        Public Property ViewStyleBand As ViewStyleBand
        ''' <summary>
        ''' The number of bands a nested list may reach; deeper lists are not shown.
        ''' </summary>
        Public Property MaxBandDepth As Integer = 100

        Public ReadOnly Property Bands As Collection(Of UltraGridBand)
            Get
                Return m_Bands
            End Get
        End Property

        Public ReadOnly Property Grid As UltraGrid
            Get
                Return m_Grid
            End Get
        End Property

        Public ReadOnly Property Rows As RowsCollection
            Get
                Return m_Grid.Rows
            End Get
        End Property

        Public ReadOnly Property UIElement As UIElement
            Get
                Return New UIElement(m_Grid, Nothing)
            End Get
        End Property

        ''' <summary>
        ''' Writes each column's band, key, Hidden, VisiblePosition and Width, one line each.
        ''' </summary>
        Public Sub Save(ByVal stream As IO.Stream, ByVal categories As PropertyCategories)
            ' The categories argument is ignored in this stub, and only the tab-separated column
            ' lines above are written, while the library uses PropertyCategories to choose which
            ' groups of layout properties it saves.
            Dim writer As New IO.StreamWriter(stream)
            For Each band As UltraGridBand In m_Bands
                For Each column As UltraGridColumn In band.Columns
                    writer.WriteLine(String.Join(vbTab, band.Key, column.Key, column.Hidden, column.Header.VisiblePosition, column.Width))
                Next
            Next
            writer.Flush()
        End Sub

        ''' <summary>
        ''' Adds a band for the item type's public properties; a list-typed property becomes a
        ''' child band instead of a column, while the depth stays under MaxBandDepth.
        ''' </summary>
        Friend Function AddBand(ByVal v_Key As String, ByVal v_ItemType As Type, ByVal v_ListProperty As ComponentModel.PropertyDescriptor, ByVal v_Depth As Integer) As UltraGridBand
            Dim band As New UltraGridBand(Me, v_Key, v_ListProperty, v_Depth)
            m_Bands.Add(band)
            For Each prop As ComponentModel.PropertyDescriptor In ComponentModel.TypeDescriptor.GetProperties(v_ItemType)
                If GetType(IList).IsAssignableFrom(prop.PropertyType) Then
                    If v_Depth + 1 < MaxBandDepth Then
                        band.ChildBands.Add(AddBand(prop.Name, UltraGrid.ItemType(prop.PropertyType), prop, v_Depth + 1))
                    End If
                Else
                    band.Columns.Add(New UltraGridColumn(band, prop))
                End If
            Next
            Return band
        End Function
    End Class

    Public Class GroupByBox
        Public Property Appearance As New Appearance
        Public Property BandLabelAppearance As New Appearance
        Public Property BorderStyle As UIElementBorderStyle
        Public Property Hidden As Boolean
        Public Property PromptAppearance As New Appearance
    End Class

    ''' <summary>
    ''' Grid-wide defaults. The drawing reads RowAppearance, CellAppearance, HeaderAppearance,
    ''' ActiveRowAppearance and SummaryValueAppearance.
    ''' </summary>
    Public Class UltraGridOverride
        Public Property ActiveCellAppearance As New Appearance
        Public Property ActiveRowAppearance As New Appearance
        Public Property AllowAddNew As AllowAddNew
        Public Property AllowColSizing As AllowColSizing
        Public Property AllowDelete As DefaultableBoolean
        Public Property AllowUpdate As DefaultableBoolean
        Public Property BorderStyleCell As UIElementBorderStyle
        Public Property BorderStyleRow As UIElementBorderStyle
        Public Property CardAreaAppearance As New Appearance
        Public Property CellAppearance As New Appearance
        Public Property CellClickAction As CellClickAction
        Public Property CellPadding As Integer
        Public Property ExpansionIndicator As ShowExpansionIndicator
        Public Property GroupByRowAppearance As New Appearance
        Public Property GroupByRowExpansionStyle As GroupByRowExpansionStyle
        Public Property HeaderAppearance As New Appearance
        Public Property HeaderClickAction As HeaderClickAction
        Public Property HeaderStyle As HeaderStyle
        Public Property RowAppearance As New Appearance
        Public Property RowSelectorHeaderStyle As RowSelectorHeaderStyle
        Public Property RowSelectors As DefaultableBoolean
        Public Property RowSizing As RowSizing
        Public Property SelectTypeCell As SelectType
        Public Property SelectTypeCol As SelectType
        Public Property SummaryFooterCaptionVisible As DefaultableBoolean
        Public Property SummaryValueAppearance As New Appearance
        Public Property TemplateAddRowAppearance As New Appearance
    End Class
#End Region

#Region "Bands and columns"
    Public Class UltraGridBand
        Private m_Layout As UltraGridLayout
        Private m_Key As String
        Private m_Columns As New ColumnsCollection
        Private m_Summaries As New SummarySettingsCollection
        ''' <summary>
        ''' The columns in display order; a header's VisiblePosition is its index here.
        ''' </summary>
        Friend ReadOnly Order As New List(Of UltraGridColumn)
        Friend ReadOnly ChildBands As New List(Of UltraGridBand)
        ''' <summary>
        ''' The property of the parent band's item that holds this band's list.
        ''' </summary>
        Friend ReadOnly ListProperty As ComponentModel.PropertyDescriptor
        Friend ReadOnly Depth As Integer

        Friend Sub New(ByVal v_Layout As UltraGridLayout, ByVal v_Key As String, ByVal v_ListProperty As ComponentModel.PropertyDescriptor, ByVal v_Depth As Integer)
            m_Layout = v_Layout
            m_Key = v_Key
            ListProperty = v_ListProperty
            Depth = v_Depth
        End Sub

        Public Property ColHeadersVisible As Boolean = True
        Public Property SummaryFooterCaption As String

        Public ReadOnly Property Key As String
            Get
                Return m_Key
            End Get
        End Property

        Public ReadOnly Property Layout As UltraGridLayout
            Get
                Return m_Layout
            End Get
        End Property

        Public ReadOnly Property Columns As ColumnsCollection
            Get
                Return m_Columns
            End Get
        End Property

        Public ReadOnly Property Summaries As SummarySettingsCollection
            Get
                Return m_Summaries
            End Get
        End Property

        Public Function GetRowEnumerator(ByVal rowType As GridRowType) As IEnumerable
            ' The rowType argument is ignored in this stub, so every row whose band is this one
            ' comes back whatever type is asked for, while the library returns only rows of the
            ' requested type.
            Return m_Layout.Grid.AllRows().Where(Function(row) row.Band Is Me)
        End Function

        Friend Function VisibleColumns() As List(Of UltraGridColumn)
            Return Order.Where(Function(column) Not column.Hidden).ToList()
        End Function
    End Class

    Public Class ColumnsCollection
        Inherits KeyedCollection(Of String, UltraGridColumn)

        Protected Overrides Function GetKeyForItem(ByVal item As UltraGridColumn) As String
            Return item.Key
        End Function

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As UltraGridColumn)
            MyBase.InsertItem(index, item)
            item.Band.Order.Add(item)
        End Sub
    End Class

    ''' <summary>
    ''' One property of the band's items. Width 0 is sized to the texts when the grid is bound.
    ''' </summary>
    Public Class UltraGridColumn
        Private m_Band As UltraGridBand
        Private m_Header As ColumnHeader
        Friend ReadOnly [Property] As ComponentModel.PropertyDescriptor

        Friend Sub New(ByVal v_Band As UltraGridBand, ByVal v_Property As ComponentModel.PropertyDescriptor)
            m_Band = v_Band
            [Property] = v_Property
            m_Header = New ColumnHeader(Me, -1)
        End Sub

        Public Property Hidden As Boolean
        Public Property Width As Integer
        Public Property Format As String
        Public Property CellAppearance As New Appearance
        Public Property ExcludeFromColumnChooser As ExcludeFromColumnChooser

        Public ReadOnly Property Key As String
            Get
                Return [Property].Name
            End Get
        End Property

        Public ReadOnly Property Band As UltraGridBand
            Get
                Return m_Band
            End Get
        End Property

        Public ReadOnly Property Header As ColumnHeader
            Get
                Return m_Header
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A column's header. The copy that BeforeColPosChanged carries holds the new position;
    ''' the column's own header reads and moves the column within its band's display order.
    ''' </summary>
    Public Class ColumnHeader
        Private m_Column As UltraGridColumn
        Private m_NewPosition As Integer

        Friend Sub New(ByVal v_Column As UltraGridColumn, ByVal v_NewPosition As Integer)
            m_Column = v_Column
            m_NewPosition = v_NewPosition
            Caption = v_Column.Key
        End Sub

        Public Property Caption As String

        Public ReadOnly Property Column As UltraGridColumn
            Get
                Return m_Column
            End Get
        End Property

        Public ReadOnly Property Band As UltraGridBand
            Get
                Return m_Column.Band
            End Get
        End Property

        Public Property VisiblePosition As Integer
            Get
                If m_NewPosition >= 0 Then Return m_NewPosition
                Return Band.Order.IndexOf(m_Column)
            End Get
            Set(ByVal value As Integer)
                If m_NewPosition >= 0 Then
                    m_NewPosition = value
                Else
                    Band.Order.Remove(m_Column)
                    Band.Order.Insert(Math.Max(0, Math.Min(value, Band.Order.Count)), m_Column)
                End If
            End Set
        End Property
    End Class
#End Region

#Region "Summaries"
    Public Interface ICustomSummaryCalculator
        Sub BeginCustomSummary(ByVal summarySettings As SummarySettings, ByVal rows As RowsCollection)
        Sub AggregateCustomSummary(ByVal summarySettings As SummarySettings, ByVal row As UltraGridRow)
        Function EndCustomSummary(ByVal summarySettings As SummarySettings, ByVal rows As RowsCollection) As Object
    End Interface

    Public Class SummarySettings
        Friend ReadOnly CustomSummaryCalculator As ICustomSummaryCalculator
        Friend ReadOnly SummaryPositionColumn As UltraGridColumn

        Friend Sub New(ByVal v_Calculator As ICustomSummaryCalculator, ByVal v_SourceColumn As UltraGridColumn, ByVal v_PositionColumn As UltraGridColumn)
            CustomSummaryCalculator = v_Calculator
            SourceColumn = v_SourceColumn
            SummaryPositionColumn = v_PositionColumn
        End Sub

        Public ReadOnly Property SourceColumn As UltraGridColumn
        Public Property DisplayFormat As String = "{0}"
        Public Property Appearance As New Appearance
    End Class

    Public Class SummarySettingsCollection
        Inherits Collection(Of SummarySettings)

        Public Overloads Function Add(ByVal key As String, ByVal summaryType As SummaryType, ByVal customSummaryCalculator As ICustomSummaryCalculator, ByVal sourceColumn As UltraGridColumn, ByVal summaryPosition As SummaryPosition, ByVal summaryPositionColumn As UltraGridColumn) As SummarySettings
            ' The key, summaryType and summaryPosition arguments are ignored in this stub: the
            ' summary keeps no key, so it cannot be looked up by key afterwards as it can in the
            ' library's collection.
            Dim summary As New SummarySettings(customSummaryCalculator, sourceColumn, summaryPositionColumn)
            Add(summary)
            Return summary
        End Function
    End Class
#End Region

End Namespace
