' Stand-in for the grid control library's event argument classes (no registry serves the
' library), with the members Form1 reads and sets. It is not the library.
Namespace Infragistics.Win.UltraWinGrid

    Public Class InitializeLayoutEventArgs
        Inherits EventArgs

        Friend Sub New(ByVal v_Layout As UltraGridLayout)
            Layout = v_Layout
        End Sub

        Public ReadOnly Property Layout As UltraGridLayout
    End Class

    Public Class RowEventArgs
        Inherits EventArgs

        Friend Sub New(ByVal v_Row As UltraGridRow)
            Row = v_Row
        End Sub

        Public ReadOnly Property Row As UltraGridRow
    End Class

    Public Class InitializeRowEventArgs
        Inherits RowEventArgs

        Friend Sub New(ByVal v_Row As UltraGridRow)
            MyBase.New(v_Row)
        End Sub
    End Class

    Public Class CancelableRowEventArgs
        Inherits ComponentModel.CancelEventArgs

        Friend Sub New(ByVal v_Row As UltraGridRow)
            Row = v_Row
        End Sub

        Public ReadOnly Property Row As UltraGridRow
    End Class

    Public Class CancelableCellEventArgs
        Inherits ComponentModel.CancelEventArgs

        Friend Sub New(ByVal v_Cell As UltraGridCell)
            Cell = v_Cell
        End Sub

        Public ReadOnly Property Cell As UltraGridCell
    End Class

    Public Class BeforeColumnChooserDisplayedEventArgs
        Inherits ComponentModel.CancelEventArgs

        Friend Sub New(ByVal v_Dialog As ColumnChooserDialog)
            Dialog = v_Dialog
        End Sub

        Public ReadOnly Property Dialog As ColumnChooserDialog
    End Class

    ''' <summary>
    ''' Raised before a column is hidden, shown or moved; ColumnHeaders(0) carries the column and
    ''' the position it is moved to.
    ''' </summary>
    Public Class BeforeColPosChangedEventArgs
        Inherits ComponentModel.CancelEventArgs

        Friend Sub New(ByVal v_PosChanged As PosChanged, ByVal v_ColumnHeaders As ColumnHeader())
            PosChanged = v_PosChanged
            ColumnHeaders = v_ColumnHeaders
        End Sub

        Public ReadOnly Property PosChanged As PosChanged
        Public ReadOnly Property ColumnHeaders As ColumnHeader()
    End Class

    Public Class CancelablePrintEventArgs
        Inherits ComponentModel.CancelEventArgs

        Friend Sub New(ByVal v_PageLayout As LogicalPageLayoutInfo, ByVal v_PrintLayout As UltraGridLayout)
            DefaultLogicalPageLayoutInfo = v_PageLayout
            PrintLayout = v_PrintLayout
        End Sub

        Public ReadOnly Property DefaultLogicalPageLayoutInfo As LogicalPageLayoutInfo
        Public ReadOnly Property PrintLayout As UltraGridLayout
    End Class

    Public Class CancelablePrintPreviewEventArgs
        Inherits CancelablePrintEventArgs

        Friend Sub New(ByVal v_PageLayout As LogicalPageLayoutInfo, ByVal v_PrintLayout As UltraGridLayout)
            MyBase.New(v_PageLayout, v_PrintLayout)
        End Sub
    End Class

End Namespace
