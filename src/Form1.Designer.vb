<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance9 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance10 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance11 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance12 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance13 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance14 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance15 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance16 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance17 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance18 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance19 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Me.ugridFinancialStatements = New Infragistics.Win.UltraWinGrid.UltraGrid()
        Me.UltraGridExcelExporter1 = New Infragistics.Win.UltraWinGrid.ExcelExport.UltraGridExcelExporter(Me.components)
        Me.ContextMenuStripRightClick = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.menuGLTransactionsDetailed = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuGLTransactionsSummary = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnPrint = New System.Windows.Forms.Button()
        Me.btnExcelExport = New System.Windows.Forms.Button()
        CType(Me.ugridFinancialStatements, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStripRightClick.SuspendLayout()
        Me.SuspendLayout()
        '
        'ugridFinancialStatements
        '
        Appearance1.BackColor = System.Drawing.SystemColors.Window
        Appearance1.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.ugridFinancialStatements.DisplayLayout.Appearance = Appearance1
        Me.ugridFinancialStatements.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Me.ugridFinancialStatements.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.[False]
        Me.ugridFinancialStatements.DisplayLayout.ColumnChooserEnabled = Infragistics.Win.DefaultableBoolean.[True]
        Appearance9.BackColor = System.Drawing.SystemColors.ActiveBorder
        Appearance9.BackColor2 = System.Drawing.SystemColors.ControlDark
        Appearance9.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        Appearance9.BorderColor = System.Drawing.SystemColors.Window
        Me.ugridFinancialStatements.DisplayLayout.GroupByBox.Appearance = Appearance9
        Appearance10.ForeColor = System.Drawing.SystemColors.GrayText
        Me.ugridFinancialStatements.DisplayLayout.GroupByBox.BandLabelAppearance = Appearance10
        Me.ugridFinancialStatements.DisplayLayout.GroupByBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Me.ugridFinancialStatements.DisplayLayout.GroupByBox.Hidden = True
        Appearance11.BackColor = System.Drawing.SystemColors.ControlLightLight
        Appearance11.BackColor2 = System.Drawing.SystemColors.Control
        Appearance11.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Appearance11.ForeColor = System.Drawing.SystemColors.GrayText
        Me.ugridFinancialStatements.DisplayLayout.GroupByBox.PromptAppearance = Appearance11
        Me.ugridFinancialStatements.DisplayLayout.MaxColScrollRegions = 1
        Me.ugridFinancialStatements.DisplayLayout.MaxRowScrollRegions = 1
        Appearance12.BackColor = System.Drawing.SystemColors.Window
        Appearance12.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ugridFinancialStatements.DisplayLayout.Override.ActiveCellAppearance = Appearance12
        Appearance13.BackColor = System.Drawing.SystemColors.Highlight
        Appearance13.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.ugridFinancialStatements.DisplayLayout.Override.ActiveRowAppearance = Appearance13
        Me.ugridFinancialStatements.DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
        Me.ugridFinancialStatements.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.[False]
        Me.ugridFinancialStatements.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.[False]
        Me.ugridFinancialStatements.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Dotted
        Me.ugridFinancialStatements.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Dotted
        Appearance14.BackColor = System.Drawing.SystemColors.Window
        Me.ugridFinancialStatements.DisplayLayout.Override.CardAreaAppearance = Appearance14
        Appearance15.BorderColor = System.Drawing.Color.Silver
        Appearance15.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter
        Me.ugridFinancialStatements.DisplayLayout.Override.CellAppearance = Appearance15
        Me.ugridFinancialStatements.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
        Me.ugridFinancialStatements.DisplayLayout.Override.CellPadding = 0
        Appearance16.BackColor = System.Drawing.SystemColors.Control
        Appearance16.BackColor2 = System.Drawing.SystemColors.ControlDark
        Appearance16.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element
        Appearance16.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Appearance16.BorderColor = System.Drawing.SystemColors.Window
        Me.ugridFinancialStatements.DisplayLayout.Override.GroupByRowAppearance = Appearance16
        Appearance17.TextHAlignAsString = "Left"
        Me.ugridFinancialStatements.DisplayLayout.Override.HeaderAppearance = Appearance17
        Me.ugridFinancialStatements.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
        Me.ugridFinancialStatements.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand
        Appearance18.BackColor = System.Drawing.SystemColors.Window
        Appearance18.BorderColor = System.Drawing.Color.Silver
        Me.ugridFinancialStatements.DisplayLayout.Override.RowAppearance = Appearance18
        Me.ugridFinancialStatements.DisplayLayout.Override.RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.ColumnChooserButton
        Me.ugridFinancialStatements.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.[False]
        Me.ugridFinancialStatements.DisplayLayout.Override.RowSizing = Infragistics.Win.UltraWinGrid.RowSizing.Fixed
        Me.ugridFinancialStatements.DisplayLayout.Override.SelectTypeCell = Infragistics.Win.UltraWinGrid.SelectType.None
        Me.ugridFinancialStatements.DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.None
        Appearance19.BackColor = System.Drawing.SystemColors.ControlLight
        Me.ugridFinancialStatements.DisplayLayout.Override.TemplateAddRowAppearance = Appearance19
        Me.ugridFinancialStatements.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
        Me.ugridFinancialStatements.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate
        Me.ugridFinancialStatements.DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.OutlookGroupBy
        Me.ugridFinancialStatements.Location = New System.Drawing.Point(0, 0)
        Me.ugridFinancialStatements.Name = "ugridFinancialStatements"
        Me.ugridFinancialStatements.Size = New System.Drawing.Size(1090, 562)
        Me.ugridFinancialStatements.TabIndex = 2
        Me.ugridFinancialStatements.Text = "UltraGrid1"
        '
        'UltraGridExcelExporter1
        '
        Me.UltraGridExcelExporter1.BandSpacing = Infragistics.Win.UltraWinGrid.ExcelExport.BandSpacing.None
        Me.UltraGridExcelExporter1.DefaultWorkbookPaletteMode = Infragistics.Excel.WorkbookPaletteMode.StandardPalette
        Me.UltraGridExcelExporter1.FileLimitBehaviour = Infragistics.Win.UltraWinGrid.ExcelExport.FileLimitBehaviour.TruncateData
        Me.UltraGridExcelExporter1.OutliningStyle = Infragistics.Win.UltraWinGrid.ExcelExport.OutliningStyle.All
        '
        'ContextMenuStripRightClick
        '
        Me.ContextMenuStripRightClick.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuGLTransactionsDetailed, Me.menuGLTransactionsSummary})
        Me.ContextMenuStripRightClick.Name = "ContextMenuStripRightClick"
        Me.ContextMenuStripRightClick.Size = New System.Drawing.Size(213, 48)
        Me.ContextMenuStripRightClick.Text = "Reports"
        '
        'menuGLTransactionsDetailed
        '
        Me.menuGLTransactionsDetailed.Name = "menuGLTransactionsDetailed"
        Me.menuGLTransactionsDetailed.Size = New System.Drawing.Size(212, 22)
        Me.menuGLTransactionsDetailed.Text = "GL Transactions Detailed"
        '
        'menuGLTransactionsSummary
        '
        Me.menuGLTransactionsSummary.Name = "menuGLTransactionsSummary"
        Me.menuGLTransactionsSummary.Size = New System.Drawing.Size(212, 22)
        Me.menuGLTransactionsSummary.Text = "GL Transactions Summary"
        '
        'btnPrint
        '
        Me.btnPrint.Location = New System.Drawing.Point(195, 612)
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.Size = New System.Drawing.Size(75, 23)
        Me.btnPrint.TabIndex = 3
        Me.btnPrint.Text = "Print..."
        Me.btnPrint.UseVisualStyleBackColor = True
        '
        'btnExcelExport
        '
        Me.btnExcelExport.Location = New System.Drawing.Point(276, 612)
        Me.btnExcelExport.Name = "btnExcelExport"
        Me.btnExcelExport.Size = New System.Drawing.Size(83, 23)
        Me.btnExcelExport.TabIndex = 4
        Me.btnExcelExport.Text = "Excel Export..."
        Me.btnExcelExport.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1119, 692)
        Me.Controls.Add(Me.btnExcelExport)
        Me.Controls.Add(Me.btnPrint)
        Me.Controls.Add(Me.ugridFinancialStatements)
        Me.Name = "Form1"
        Me.Text = "frmIncomeStatementsUltraGrid"
        CType(Me.ugridFinancialStatements, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStripRightClick.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ugridFinancialStatements As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents UltraGridExcelExporter1 As Infragistics.Win.UltraWinGrid.ExcelExport.UltraGridExcelExporter
    Friend WithEvents ContextMenuStripRightClick As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents menuGLTransactionsDetailed As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGLTransactionsSummary As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnPrint As System.Windows.Forms.Button
    Friend WithEvents btnExcelExport As System.Windows.Forms.Button

End Class
