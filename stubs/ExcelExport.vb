' Stand-in for the grid control library's Excel exporter component (no registry serves the
' library): its settings and the three events Form1 handles. Nothing in the program calls the
' exporter, so it has no export of its own. It is not the library.
Namespace Infragistics.Win.UltraWinGrid.ExcelExport

    Public Enum BandSpacing
        [Default]
        None
    End Enum

    Public Enum FileLimitBehaviour
        [Default]
        TruncateData
    End Enum

    Public Enum OutliningStyle
        [Default]
        All
    End Enum

    Public Class UltraGridExcelExporter
        Inherits ComponentModel.Component

        Public Sub New(ByVal container As ComponentModel.IContainer)
            container.Add(Me)
        End Sub

        Public Property BandSpacing As BandSpacing
        Public Property DefaultWorkbookPaletteMode As Infragistics.Excel.WorkbookPaletteMode
        Public Property FileLimitBehaviour As FileLimitBehaviour
        Public Property OutliningStyle As OutliningStyle

        Public Event InitializeRow(ByVal sender As Object, ByVal e As ExcelExportInitializeRowEventArgs)
        Public Event SummaryRowExporting(ByVal sender As Object, ByVal e As SummaryRowExportingEventArgs)
        Public Event InitializeSummary(ByVal sender As Object, ByVal e As InitializeSummaryEventArgs)
    End Class

    Public Class ExcelExportInitializeRowEventArgs
        Inherits EventArgs

        Public ReadOnly Property Row As UltraGridRow
        Public Property SkipRow As Boolean
        Public Property CurrentColumnIndex As Integer
    End Class

    Public Class SummaryRowExportingEventArgs
        Inherits EventArgs

        Public Property CurrentColumnIndex As Integer
    End Class

    Public Class InitializeSummaryEventArgs
        Inherits EventArgs
    End Class

End Namespace
