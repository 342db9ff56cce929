' Builds an income statement or balance sheet from an XML file and shows it as an expandable
' UltraGrid. BindDataGrid renames the dataset's tables by m_DataSourceMode, splits the
' retained-earnings equity row into Posted and Unposted children, rolls equity balances up and
' flips liability and equity signs. BuildNodes then turns Parent/CHILD links into NodeObject trees
' that are bound to the grid. InitializeLayout hides bookkeeping columns and attaches custom
' summary calculators that produce subtotals, net profit and liabilities-plus-equity lines. Row
' events restyle "///" header rows, and separate routines export visible rows to Excel, print with
' a header, and store grid layouts in SQL Server.
Imports System.ComponentModel
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid.ExcelExport
Imports System.IO
Imports System.Data.SqlClient
Imports Infragistics.Win.UltraWinGrid
Imports System.Drawing.Printing

''' <summary>
''' Holds the shared state below. m_DataSourceMode is read by the binding, layout, summary and
''' layout-storage routines, so it has to be set before BindDataGrid and layout initialization run.
''' </summary>
Public Class Form1
#Region "Declarations & SubClass Types"
    ''' <summary>
    ''' Chooses which statement the form builds. It decides how BindDataGrid names the XML tables
    ''' and how many root rows it adds, which columns InitializeLayout shows, which totals the
    ''' summary calculators compute, and whether saved layouts use the _IS or _BS control-name
    ''' suffix.
    ''' </summary>
    Private Enum DataSourceMode
        IncomeStatement
        BalanceSheet
    End Enum
    ''' <summary>
    ''' Connection used by the database helpers below. Each helper opens it through
    ''' OpenDatabaseConnection just before its command and closes it right after, so it stays closed
    ''' between calls.
    ''' </summary>
    Private m_oConn As System.Data.IDbConnection
    ''' <summary>
    ''' Root list bound to the grid. BindDataGrid appends the first root node of each statement
    ''' table to it, two for an income statement and three for a balance sheet, and the root-band
    ''' summary calculator depends on that order.
    ''' </summary>
    Private dSource As New BindingList(Of NodeObject)
    ''' <summary>
    ''' Guard flag. While it is True, BeforeColPosChanged ignores column hide and move events, so
    ''' column changes made during InitializeLayout, or by the mirroring code itself, are not
    ''' mirrored again.
    ''' </summary>
    Private isWorking As Boolean = False
    Private m_FiscalPeriodsDT As DataTable
    Private m_CurrentSegmentOne As String
    Private m_CurrentSegmentTwo As String
    Private m_CurrentSegmentThree As String
    ''' <summary>
    ''' Fiscal period passed to BindDataGrid on load and on filter apply. It is an Integer, so it
    ''' starts at 0 unless it is assigned first.
    ''' </summary>
    Private m_CurrentFiscalPeriod As Integer
    Private m_IsInitialLoad As Boolean
    Private m_CurrentLayoutKey As Integer
    ''' <summary>
    ''' Cached copy of the table returned by GetLayoutsDataSource; it is replaced on each call.
    ''' </summary>
    Private m_LayoutsDataSource As DataTable
    Private m_SegmentsDataSource As New DataSet
    ''' <summary>
    ''' Row under the last right-click that opened the context menu. MouseDown sets it only for rows
    ''' whose AccountNumber is not "///", so it can still hold an earlier row when a header row is
    ''' right-clicked.
    ''' </summary>
    Private RightClickRow As UltraGridRow = Nothing
    ''' <summary>
    ''' Print document shared by the page setup dialog, print preview and print, so margins and
    ''' paper chosen in setup carry into both outputs.
    ''' </summary>
    Private WithEvents c_pdSetup As New Printing.PrintDocument
    Friend WithEvents PageSetupDialog1 As New System.Windows.Forms.PageSetupDialog
    Private m_DataSourceMode As DataSourceMode = DataSourceMode.IncomeStatement
    ''' <summary>
    ''' Account number matched against the Equity table's AccountNumber column to find the
    ''' retained-earnings row that BindDataGrid splits. If nothing matches, no split happens and the
    ''' unposted row stays Nothing.
    ''' </summary>
    Private m_RetainedEarningsGLAccount As String
    ''' <summary>
    ''' Back colors keyed by a row's Level, looked up when exporting rows to Excel. Keys run from 0
    ''' to 9, matching the grid's ten-band depth; a Level outside that range has no entry, and the
    ''' lookup throws KeyNotFoundException.
    ''' </summary>
    Private HierarchyColors As Dictionary(Of Int32, System.Drawing.Color)
    ''' <summary>
    ''' Rows in display order for the manual Excel export, rebuilt from scratch by each export
    ''' through getFlatVisibleRowsCollection.
    ''' </summary>
    Private m_FlatVisibleRowsCollection As List(Of UltraGridRow)

#End Region
#Region "Class Initialization"
    ''' <summary>
    ''' InitializeComponent creates the designer controls, such as the grid, so it must run before
    ''' Load binds data to them.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub


    ''' <summary>
    ''' Fills HierarchyColors before the first bind so the exporter can use it, then builds the
    ''' statement with empty segment filters and the current fiscal period. Errors from
    ''' BindDataGrid, including a missing or malformed XML file, reach the user as a message box
    ''' instead of escaping the Load event.
    ''' </summary>
    Private Sub frmIncomeStatementsUltraGrid_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        HierarchyColors = New Dictionary(Of Int32, System.Drawing.Color)

        HierarchyColors.Add(0, Color.White)
        HierarchyColors.Add(1, Color.SeaShell)
        HierarchyColors.Add(2, Color.PapayaWhip)
        HierarchyColors.Add(3, Color.OldLace)
        HierarchyColors.Add(4, Color.LightCyan)
        HierarchyColors.Add(5, Color.Ivory)
        HierarchyColors.Add(6, Color.Honeydew)
        HierarchyColors.Add(7, Color.Gainsboro)
        HierarchyColors.Add(8, Color.Cornsilk)
        HierarchyColors.Add(9, Color.Beige)
        Try

            ' m_IsInitialLoad is True only for the span of the first bind. If BindDataGrid throws,
            ' control jumps to the Catch, the reset below is skipped and the flag stays True.
            m_IsInitialLoad = True
            BindDataGrid("", "", "", m_CurrentFiscalPeriod)
            m_IsInitialLoad = False
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub


#End Region
#Region "Database Interactions"
    ''' <summary>
    ''' The condition parses as (State = Open) = False. Open is therefore called for a closed
    ''' connection and skipped for one that is already open, so repeated helper calls do not hit the
    ''' exception that a second Open raises.
    ''' </summary>
    Private Sub OpenDatabaseConnection()

        If m_oConn.State = ConnectionState.Open = False Then
            m_oConn.Open()
        End If

    End Sub


    ''' <summary>
    ''' Loads the saved layouts for a module and control, sorted by description. The control name
    ''' gets _IS or _BS from the current mode, so each statement type keeps its own layouts. For
    ''' example, ugridFinancialStatements in balance-sheet mode is looked up as
    ''' ugridFinancialStatements_BS. The result is also cached in m_LayoutsDataSource.
    ''' </summary>
    Private Function GetLayoutsDataSource(ByVal v_ModuleName As String, _
                                          ByVal v_ControlName As String) As DataTable

        m_LayoutsDataSource = New DataTable("Layouts")

        Dim cmd As New SqlCommand("SELECT * FROM InfragisticsControlLayouts WHERE module_name = @ModuleName AND control_name = @ControlName ORDER BY description ", DirectCast(m_oConn, SqlConnection))

        ' Values are passed as parameters rather than joined into the SQL text, so names
        ' containing quotes do not break the statement.
        cmd.Parameters.Add("@ModuleName", SqlDbType.VarChar)
        cmd.Parameters("@ModuleName").Value = v_ModuleName

        cmd.Parameters.Add("@ControlName", SqlDbType.VarChar)
        If m_DataSourceMode = DataSourceMode.IncomeStatement Then
            cmd.Parameters("@ControlName").Value = v_ControlName & "_IS"
        ElseIf m_DataSourceMode = DataSourceMode.BalanceSheet Then
            cmd.Parameters("@ControlName").Value = v_ControlName & "_BS"
        End If

        OpenDatabaseConnection()

        ' The connection is already open at this point, so Fill leaves it open; the explicit Close
        ' below is what returns it to the closed state.
        Dim da As New SqlDataAdapter(cmd)
        da.Fill(m_LayoutsDataSource)

        da.Dispose()
        cmd.Dispose()
        m_oConn.Close()

        Return m_LayoutsDataSource

    End Function

    ''' <summary>
    ''' Overwrites the serialized layout bytes and the segment string of one saved layout, chosen by
    ''' layout_key. A key with no matching row updates nothing and raises no error.
    ''' </summary>
    Private Sub UpdateLayout(ByVal v_LayoutKey As Integer, _
                             ByVal v_Payload As Byte(), _
                             ByVal v_segments As String)

        Dim cmd As New SqlCommand("UPDATE InfragisticsControlLayouts SET layout_payload = @PayLoad, segments = @Segments WHERE layout_key = @LayoutKey ", DirectCast(m_oConn, SqlConnection))

        cmd.Parameters.Add("@Payload", SqlDbType.VarBinary)
        cmd.Parameters("@PayLoad").Value = v_Payload

        cmd.Parameters.Add("@Segments", SqlDbType.VarChar)
        cmd.Parameters("@Segments").Value = v_segments

        cmd.Parameters.Add("@LayoutKey", SqlDbType.Int)
        cmd.Parameters("@LayoutKey").Value = v_LayoutKey

        OpenDatabaseConnection()
        cmd.ExecuteNonQuery()
        cmd.Dispose()
        m_oConn.Close()

    End Sub

    ''' <summary>
    ''' Inserts a new saved layout with sequence 0 and returns its new layout_key. The row is tagged
    ''' with this form's Name and with the grid's name plus the mode suffix. The INSERT and SELECT
    ''' SCOPE_IDENTITY() run as one batch, so the returned key is the identity created by this
    ''' insert.
    ''' </summary>
    Private Function AddNewLayout(ByVal v_Payload As Byte(), _
                                  ByVal v_Description As String, _
                                  ByVal v_Segments As String) As Int32

        Dim cmd As New SqlCommand("INSERT INTO InfragisticsControlLayouts (layout_payload, description, module_name, control_name, sequence, segments) VALUES (@PayLoad, @Description, @ModuleName, @ControlName, 0, @Segments); SELECT SCOPE_IDENTITY();", DirectCast(m_oConn, SqlConnection))

        cmd.Parameters.Add("@Payload", SqlDbType.VarBinary)
        cmd.Parameters("@PayLoad").Value = v_Payload

        cmd.Parameters.Add("@ModuleName", SqlDbType.VarChar)
        cmd.Parameters("@ModuleName").Value = Me.Name

        cmd.Parameters.Add("@ControlName", SqlDbType.VarChar)
        If m_DataSourceMode = DataSourceMode.IncomeStatement Then
            cmd.Parameters("@ControlName").Value = ugridFinancialStatements.Name & "_IS"
        ElseIf m_DataSourceMode = DataSourceMode.BalanceSheet Then
            cmd.Parameters("@ControlName").Value = ugridFinancialStatements.Name & "_BS"
        End If


        cmd.Parameters.Add("@Description", SqlDbType.VarChar)
        cmd.Parameters("@Description").Value = v_Description

        cmd.Parameters.Add("@Segments", SqlDbType.VarChar)
        cmd.Parameters("@Segments").Value = v_Segments

        OpenDatabaseConnection()

        ' SCOPE_IDENTITY() returns a SQL numeric value, which arrives as Decimal and is converted
        ' to Int32 on return. A value above Int32.MaxValue would make Convert.ToInt32 throw
        ' OverflowException.
        Dim newLayoutKey As Decimal = cmd.ExecuteScalar
        cmd.Dispose()
        m_oConn.Close()

        Return Convert.ToInt32(newLayoutKey)

    End Function

    ''' <summary>
    ''' Removes one saved layout by key; a key with no matching row deletes nothing.
    ''' </summary>
    Private Sub DeleteLayout(ByVal v_LayoutKey As Int32)

        Dim cmd As New SqlCommand("DELETE FROM InfragisticsControlLayouts WHERE layout_key = @LayoutKey ", DirectCast(m_oConn, SqlConnection))

        cmd.Parameters.Add("@LayoutKey", SqlDbType.Int)
        cmd.Parameters("@LayoutKey").Value = v_LayoutKey

        OpenDatabaseConnection()
        cmd.ExecuteNonQuery()
        cmd.Dispose()
        m_oConn.Close()

    End Sub

    ''' <summary>
    ''' Returns the distinct values of one GL segment column, sorted, in a table whose single column
    ''' is named segment. The identifier becomes part of the column name; for example, "Two" selects
    ''' gl_segment_two_number. Column names cannot be SQL parameters, which is why the identifier is
    ''' checked against three allowed values before it reaches the SQL text.
    ''' </summary>
    Private Function GetGLSegmentsDataSource(ByVal identifier As String) As DataTable

        If (identifier <> "One") And (identifier <> "Two") And (identifier <> "Three") Then
            Throw New Exception("Identifier must be one of these 3 values ('One', 'Two', 'Three')")
        End If

        Dim segmentDT As DataTable = New DataTable("Segment" & identifier)

        ' GROUP BY on the same column gives one row per distinct segment value.
        Dim cmd As New SqlCommand("SELECT gl_segment_" & identifier.ToLower & "_number AS segment FROM gl_accounts GROUP BY gl_segment_" & identifier.ToLower & "_number ORDER BY gl_segment_" & identifier.ToLower & "_number", DirectCast(m_oConn, SqlConnection))

        OpenDatabaseConnection()

        Dim da As New SqlDataAdapter(cmd)
        da.Fill(segmentDT)

        da.Dispose()
        cmd.Dispose()
        m_oConn.Close()

        Return segmentDT

    End Function

    ''' <summary>
    ''' Reads the whole fiscal_periods table with every column as stored.
    ''' </summary>
    Private Function GetFiscalPeriodsDataSource() As DataTable

        Dim fiscalPeriodsDT As New DataTable("FiscalPeriods")

        Dim cmd As New SqlCommand("SELECT * FROM fiscal_periods", DirectCast(m_oConn, SqlConnection))

        OpenDatabaseConnection()

        Dim da As New SqlDataAdapter(cmd)
        da.Fill(fiscalPeriodsDT)

        da.Dispose()
        cmd.Dispose()
        m_oConn.Close()

        Return fiscalPeriodsDT

    End Function

#End Region
#Region "UI Methods"
    ''' <summary>
    ''' Builds the statement tree and binds it to the grid. Data comes from Xresults.xml in the
    ''' current directory, a DataSet whose tables arrive named Table, Table1 and so on. The steps
    ''' run in a fixed order: rename tables, split retained earnings, stamp row IDs, roll equity up,
    ''' flip signs, build nodes, bind.
    ''' </summary>
    Private Sub BindDataGrid(ByVal v_SegmentOne As String, _
                             ByVal v_SegmentTwo As String, _
                             ByVal v_SegmentThree As String, _
                             ByVal v_FiscalPeriod As Integer)
        Dim fPleaseWait As New frmPleaseWait
        Try

            fPleaseWait.StartPosition = FormStartPosition.CenterScreen
            fPleaseWait.Show(ParentForm)
            ' DoEvents lets the wait form paint before the XML read and the tree build hold the UI
            ' thread.
            Application.DoEvents()

            Dim newDS As New DataSet

            ' The renames below look tables up by these default names. A file lacking one of them
            ' returns Nothing from Tables, and the rename then throws NullReferenceException.
            newDS.ReadXml(Environment.CurrentDirectory & "\Xresults.xml")

            Dim drUnposted As DataRow = Nothing

            ' Income statement files must contain at least Table, Table1 and Table2. Balance sheet
            ' files must also contain Table3 and Table4, each holding an unposted
            ' retained-earnings amount in its first cell.
            If Me.m_DataSourceMode = DataSourceMode.IncomeStatement Then
                newDS.Tables("Table").TableName = "Revenue"
                newDS.Tables("Table1").TableName = "Expenses"
                newDS.Tables("Table2").TableName = "Totals"
            ElseIf Me.m_DataSourceMode = DataSourceMode.BalanceSheet Then

                newDS.Tables("Table").TableName = "Assets"
                newDS.Tables("Table1").TableName = "Liabilities"
                newDS.Tables("Table2").TableName = "Equity"

                newDS.Tables("Table3").TableName = "RetainedEarnings_CurrentBalance"
                newDS.Tables("Table4").TableName = "RetainedEarnings_LYCurrentBalance"

                ' Finds the retained-earnings row and turns it into a header with two children.
                ' Posted keeps the row's own balances, and Unposted takes the single values in the
                ' two RetainedEarnings tables. For example, a row holding 1,000 with an unposted
                ' cell of 250 yields Posted 1,000, Unposted 250 and a header of 1,250.
                For Each dr As DataRow In newDS.Tables("Equity").Rows
                    If dr("AccountNumber") = m_RetainedEarningsGLAccount Then
                        Dim drPosted As DataRow = Nothing

                        ' Copying ItemArray first gives the new row every column of the original,
                        ' so only the fields that differ are overwritten.
                        drPosted = newDS.Tables("Equity").NewRow
                        drPosted.ItemArray = dr.ItemArray
                        ' Parent 999999 links both new rows under the original, whose CHILD is set
                        ' to 999999 below. CHILD 0 gives them no children in BuildNodes, provided
                        ' no row has Parent 0.
                        drPosted("Parent") = 999999
                        drPosted("CHILD") = 0
                        drPosted("Hierarchy") = dr("Hierarchy") & " | Posted"
                        ' Level is one deeper than the original, so the new rows land in the next
                        ' grid band.
                        drPosted("Level") = dr("Level") + 1
                        drPosted("Description") = "Posted"
                        drPosted("CurrentBalance") = dr("CurrentBalance")
                        drPosted("LYCurrentBalance") = dr("LYCurrentBalance")
                        newDS.Tables("Equity").Rows.Add(drPosted)

                        drUnposted = newDS.Tables("Equity").NewRow
                        drUnposted.ItemArray = dr.ItemArray
                        drUnposted("Parent") = 999999
                        drUnposted("CHILD") = 0
                        drUnposted("Hierarchy") = dr("Hierarchy") & " | Unposted"
                        drUnposted("Level") = dr("Level") + 1
                        drUnposted("Description") = "Unposted"
                        ' Rows(0)(0) reads the first column of the first row; an empty table makes
                        ' this index throw, and BindDataGrid rethrows the exception.
                        drUnposted("CurrentBalance") = newDS.Tables("RetainedEarnings_CurrentBalance").Rows(0)(0)
                        drUnposted("LYCurrentBalance") = newDS.Tables("RetainedEarnings_LYCurrentBalance").Rows(0)(0)
                        newDS.Tables("Equity").Rows.Add(drUnposted)

                        ' The header's balance becomes the sum of its two children, so it agrees
                        ' with what they show.
                        dr("CurrentBalance") = CDec(drPosted("CurrentBalance")) + CDec(drUnposted("CurrentBalance"))
                        dr("LYCurrentBalance") = CDec(drPosted("LYCurrentBalance")) + CDec(drUnposted("LYCurrentBalance"))
                        dr("CHILD") = 999999
                        ' "///" marks a header row. ParseDataRow leaves the account number out of
                        ' its description, the grid row events restyle it on expand and collapse,
                        ' and MouseDown shows no context menu for it.
                        dr("AccountNumber") = "///"


                        newDS.Tables("Equity").AcceptChanges()
                        ' Leaving the loop after the first match means at most one
                        ' retained-earnings row is split.
                        Exit For
                    End If
                Next
            End If

            For Each dt As DataTable In newDS.Tables

                ' Every table, including the renamed total and retained-earnings tables, gets a
                ' GUID string per row. NodeObject carries it as UniqueRowID, and
                ' UpdateDataSetValues uses it to recognise the Unposted row by identity rather
                ' than by value.
                dt.Columns.Add("UniqueRowID", GetType(System.String))

                For Each dr As DataRow In dt.Rows

                    dr("UniqueRowID") = Guid.NewGuid.ToString()

                Next dr


            Next dt


            newDS.AcceptChanges()

            ' Only the first table is checked, which is Revenue or Assets after renaming. When it
            ' is empty, the grid keeps its current data source and the user sees No Data.
            If newDS.Tables(0).Rows.Count > 0 Then

                If Me.m_DataSourceMode = DataSourceMode.IncomeStatement Then

                    ' Root rows carry Parent -1. BuildNodes returns every root node, but only the
                    ' first is added, so each statement table is expected to have a single root.
                    ' For example, a Revenue root with CHILD 10 collects the rows whose Parent is
                    ' 10 as its children.
                    Dim dsRevenueNestedList As BindingList(Of NodeObject) = BuildNodes(newDS.Tables("Revenue"), -1)
                    Dim dsExpensesNestedList As BindingList(Of NodeObject) = BuildNodes(newDS.Tables("Expenses"), -1)

                    ' Revenue goes first and Expenses second. BandZeroTotalsSummary subtracts root
                    ' row 1 from root row 0, so swapping these would invert net profit.
                    dSource.Add(dsRevenueNestedList(0))
                    dSource.Add(dsExpensesNestedList(0))

                ElseIf Me.m_DataSourceMode = DataSourceMode.BalanceSheet Then

                    ' Equity totals are rolled up from the raw, unflipped values. The unposted row
                    ' is passed so the roll-up can leave it out of its depth search.
                    UpdateDataSetValues(newDS, drUnposted)

                    ' Liability and equity balances are negated so credit balances display as
                    ' positive numbers; for example, -5,000.00 becomes 5,000.00. Negation
                    ' distributes over the sums, so flipping after the roll-up keeps parent totals
                    ' consistent with their children.
                    For Each dt As DataTable In newDS.Tables
                        If dt.TableName = "Liabilities" Or dt.TableName = "Equity" Then
                            For Each dr As DataRow In dt.Rows
                                dr("CurrentBalance") = dr("CurrentBalance") * -1
                                dr("LYCurrentBalance") = dr("LYCurrentBalance") * -1
                            Next
                        End If
                    Next
                    newDS.AcceptChanges()

                    ' The three roots are added in the order Assets, Liabilities, Equity.
                    ' BandZeroTotalsSummary reads root rows 1 and 2, so this order must be kept.
                    Dim dsAssetNestedList As BindingList(Of NodeObject) = BuildNodes(newDS.Tables("Assets"), -1)
                    Dim dsLiabilitiesNestedList As BindingList(Of NodeObject) = BuildNodes(newDS.Tables("Liabilities"), -1)
                    Dim dsEquityNestedList As BindingList(Of NodeObject) = BuildNodes(newDS.Tables("Equity"), -1)

                    dSource.Add(dsAssetNestedList(0))
                    dSource.Add(dsLiabilitiesNestedList(0))
                    dSource.Add(dsEquityNestedList(0))

                End If

                ' Allows up to ten nested bands, one per NodeObject level; HierarchyColors
                ' supplies a color for the same ten levels.
                ugridFinancialStatements.DisplayLayout.MaxBandDepth = 10
                ' Setting the data source raises InitializeLayout, which hides columns and
                ' installs the summaries.
                ugridFinancialStatements.DataSource = dSource

            Else

                MessageBox.Show("No Data")

            End If

        Catch ex As Exception
            ' Throw with no argument rethrows the original exception with its stack trace, and the
            ' Finally block still runs.
            Throw

        Finally
            ' Closing and disposing here removes the wait form whether the bind succeeds or
            ' throws.
            fPleaseWait.Close()
            fPleaseWait.Dispose()

        End Try

    End Sub
    ''' <summary>
    ''' Rolls Equity balances up from the deepest level to level 1. For each level, it collects the
    ''' distinct Parent values of that level's rows, sums CurrentBalance and LYCurrentBalance over
    ''' the rows with each Parent, and writes the sums into the row whose CHILD equals that Parent.
    ''' Deeper levels are done first, so a parent's new total is in place before it is added into
    ''' its own parent. Other tables are left as read.
    ''' </summary>
    Private Sub UpdateDataSetValues(ByVal v_DS As DataSet, ByVal v_UnpostedRow As DataRow)
        Try
            For Each dt As DataTable In v_DS.Tables
                If dt.TableName = "Equity" Then
                    Dim maxLevel As Integer = 0
                    For Each dr As DataRow In dt.Rows
                        ' The Unposted row's level is left out of the depth search; the Posted row
                        ' sits at the same level and still counts. Because And evaluates both
                        ' sides, a Nothing v_UnpostedRow throws here before anything is written,
                        ' and the empty Catch leaves the table as it was.
                        If (maxLevel < dr("Level") And Not dr("UniqueRowID") = v_UnpostedRow("UniqueRowID")) Then
                            maxLevel = CType(dr("Level"), Integer)
                        End If
                    Next
                    For i As Integer = maxLevel To 1 Step -1
                        Dim parents As New List(Of Integer)
                        ' The filter compares Level with a quoted value, which DataTable.Select
                        ' converts to the column's type before comparing.
                        For Each dr As DataRow In dt.Select("[Level] = '" & i.ToString & "'")
                            If Not parents.Contains(dr("Parent")) Then parents.Add(dr("Parent"))
                        Next
                        For Each Parent As Integer In parents
                            Dim currentBalanceSum As Decimal = 0.0
                            Dim lyCurrentBalanceSum As Decimal = 0.0
                            ' Example: rows with Parent 7 holding 100 and 50 give 150, which is
                            ' written to the row whose CHILD is 7. At the next level up, that 150
                            ' is summed with its siblings.
                            For Each dr As DataRow In dt.Select("[Parent] = '" & Parent & "'")
                                currentBalanceSum += dr("CurrentBalance")
                                lyCurrentBalanceSum += dr("LYCurrentBalance")
                            Next
                            ' If no row has a CHILD equal to this Parent, indexing (0) throws. The
                            ' empty Catch then abandons the rest of the roll-up, and the levels
                            ' already processed keep their new totals.
                            Dim drParent As DataRow = dt.Select("[CHILD] = '" & Parent & "'")(0)
                            drParent("CurrentBalance") = currentBalanceSum
                            drParent("LYCurrentBalance") = lyCurrentBalanceSum
                        Next
                    Next
                End If
            Next
            v_DS.AcceptChanges()
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Configures the grid each time a data source is bound: free column sizing, the column
    ''' chooser, immediate scrolling, expansion indicators, and per-band column visibility and
    ''' formatting. Layout is suspended and isWorking is set for the duration, so the many column
    ''' changes do not repaint piecemeal and do not trigger the mirroring in BeforeColPosChanged.
    ''' </summary>
    Private Sub UltraGrid1_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles ugridFinancialStatements.InitializeLayout

        ugridFinancialStatements.SuspendLayout()

        isWorking = True
        'setup layout properties
        e.Layout.Override.AllowColSizing = Infragistics.Win.UltraWinGrid.AllowColSizing.Free
        e.Layout.ColumnChooserEnabled = Infragistics.Win.DefaultableBoolean.True
        e.Layout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate

        e.Layout.Scrollbars = Infragistics.Win.UltraWinGrid.Scrollbars.Both
        e.Layout.PriorityScrolling = True

        e.Layout.Override.ExpansionIndicator = Infragistics.Win.UltraWinGrid.ShowExpansionIndicator.CheckOnExpand
        e.Layout.Override.GroupByRowExpansionStyle = GroupByRowExpansionStyle.DoubleClick

        Dim ugridBand As UltraGridBand
        For Each ugridBand In e.Layout.Bands
            ' Band 0 holds the statement roots. Its rows 0 and 1 are expanded at start, plus row 2
            ' in balance-sheet mode, matching the two or three roots BindDataGrid adds.
            If ugridBand.Key = e.Layout.Bands(0).Key Then
                ugridBand.Layout.Override.RowSelectors = DefaultableBoolean.True
                ugridBand.Layout.Grid.Rows(0).Expanded = True
                ugridBand.Layout.Grid.Rows(1).Expanded = True
                If Me.m_DataSourceMode = DataSourceMode.BalanceSheet Then
                    ugridBand.Layout.Grid.Rows(2).Expanded = True
                End If
            Else
                ' Child bands hide their column headers, so nested levels read as continuations of
                ' the root columns, which BeforeColPosChanged keeps aligned.
                ugridBand.ColHeadersVisible = False
            End If

            'mask columns that the user shouldnt see that needs to remain in the dataset
            ugridBand.Columns("Parent").ExcludeFromColumnChooser = Infragistics.Win.UltraWinGrid.ExcludeFromColumnChooser.True
            ugridBand.Columns("EmptyRowCell").ExcludeFromColumnChooser = Infragistics.Win.UltraWinGrid.ExcludeFromColumnChooser.True
            ugridBand.Columns("CHILD").ExcludeFromColumnChooser = Infragistics.Win.UltraWinGrid.ExcludeFromColumnChooser.True
            ugridBand.Columns("AccountNumber").ExcludeFromColumnChooser = Infragistics.Win.UltraWinGrid.ExcludeFromColumnChooser.True
            ugridBand.Columns("Hierarchy").ExcludeFromColumnChooser = Infragistics.Win.UltraWinGrid.ExcludeFromColumnChooser.True
            ugridBand.Columns("Level").ExcludeFromColumnChooser = Infragistics.Win.UltraWinGrid.ExcludeFromColumnChooser.True
            ugridBand.Columns("newDesc").ExcludeFromColumnChooser = Infragistics.Win.UltraWinGrid.ExcludeFromColumnChooser.True
            ugridBand.Columns("ParentDescription").ExcludeFromColumnChooser = Infragistics.Win.UltraWinGrid.ExcludeFromColumnChooser.True
            ugridBand.Columns("UniqueRowID").ExcludeFromColumnChooser = Infragistics.Win.UltraWinGrid.ExcludeFromColumnChooser.True

            ' Hidden and zero width together keep these columns out of view. NodeObject still
            ' exposes them, and the row events and the exporter read AccountNumber and Level from
            ' them.
            ugridBand.Columns("Parent").Hidden = True
            ugridBand.Columns("EmptyRowCell").Hidden = True
            ugridBand.Columns("CHILD").Hidden = True
            ugridBand.Columns("AccountNumber").Hidden = True
            ugridBand.Columns("Hierarchy").Hidden = True
            ugridBand.Columns("Level").Hidden = True
            ugridBand.Columns("newDesc").Hidden = True
            ugridBand.Columns("ParentDescription").Hidden = True
            ugridBand.Columns("UniqueRowID").Hidden = True

            ugridBand.Columns("Parent").Width = 0
            ugridBand.Columns("EmptyRowCell").Width = 0
            ugridBand.Columns("CHILD").Width = 0
            ugridBand.Columns("AccountNumber").Width = 0
            ugridBand.Columns("Hierarchy").Width = 0
            ugridBand.Columns("Level").Width = 0
            ugridBand.Columns("newDesc").Width = 0
            ugridBand.Columns("ParentDescription").Width = 0
            ugridBand.Columns("UniqueRowID").Width = 0



            ' Income statements show the month, year and budget columns and hide the balance pair;
            ' the balance sheet branch does the reverse.
            If Me.m_DataSourceMode = DataSourceMode.IncomeStatement Then

                ugridBand.Columns("CurrentBalance").ExcludeFromColumnChooser = Infragistics.Win.UltraWinGrid.ExcludeFromColumnChooser.True
                ugridBand.Columns("LYCurrentBalance").ExcludeFromColumnChooser = Infragistics.Win.UltraWinGrid.ExcludeFromColumnChooser.True

                ugridBand.Columns("CurrentBalance").Hidden = True
                ugridBand.Columns("LYCurrentBalance").Hidden = True

                ugridBand.Columns("CurrentBalance").Width = 0
                ugridBand.Columns("LYCurrentBalance").Width = 0


                ' The format has positive, negative and zero sections: 1234.5 shows as $1,234.50,
                ' -1234.5 as $(1,234.50) and 0 as 0.00.
                ugridBand.Columns("MonthActual").Format = "$#,##0.00;$(#,##0.00);'0.00'"
                ugridBand.Columns("MonthActual").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Right

                ugridBand.Columns("MonthBudget").Format = "$#,##0.00;$(#,##0.00);'0.00'"
                ugridBand.Columns("MonthBudget").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Right


                ugridBand.Columns("MonthLastYear").Format = "$#,##0.00;$(#,##0.00);'0.00'"
                ugridBand.Columns("MonthLastYear").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Right

                ugridBand.Columns("MonthVarianceDollar").Format = "$#,##0.00;$(#,##0.00);'0.00'"
                ugridBand.Columns("MonthVarianceDollar").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Right

                ugridBand.Columns("YearActual").Format = "$#,##0.00;$(#,##0.00);'0.00'"
                ugridBand.Columns("YearActual").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Right

                ugridBand.Columns("YearBudget").Format = "$#,##0.00;$(#,##0.00);'0.00'"
                ugridBand.Columns("YearBudget").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Right


                ugridBand.Columns("YearLastYear").Format = "$#,##0.00;$(#,##0.00);'0.00'"
                ugridBand.Columns("YearLastYear").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Right


                ugridBand.Columns("YearVarianceDollar").Format = "$#,##0.00;$(#,##0.00);'0.00'"
                ugridBand.Columns("YearVarianceDollar").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Right

                ugridBand.Columns("UnspentBudget").Format = "$#,##0.00;$(#,##0.00);'0.00'"
                ugridBand.Columns("UnspentBudget").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Right

                ugridBand.Columns("AnnualBudget").Format = "$#,##0.00;$(#,##0.00);'0.00'"
                ugridBand.Columns("AnnualBudget").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Right

                ' The percent specifier multiplies by 100, so 0.12 shows as 12%, -0.05 as (5)% and
                ' 0 as 0.
                ugridBand.Columns("YearVariancePercent").Format = "0%;(0)%;'0'"

                ugridBand.Columns("YearVariancePercent").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Center

                ugridBand.Columns("MonthVariancePercent").Format = "0%;(0)%;'0'"
                ugridBand.Columns("MonthVariancePercent").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Center


                ' group headers captions

                ugridBand.Columns("Parent").Header.Caption = "Parent ID"
                ugridBand.Columns("CHILD").Header.Caption = "Child ID"
                ugridBand.Columns("newDesc").Header.Caption = "New Description"
                ugridBand.Columns("ParentDescription").Header.Caption = "Parent Description"

                ugridBand.Columns("UniqueRowID").Header.Caption = "Unique Row ID"

                ugridBand.Columns("MonthActual").Header.Caption = "Month Actual"
                ugridBand.Columns("MonthBudget").Header.Caption = "Month Budget"
                ugridBand.Columns("MonthLastYear").Header.Caption = "Month Last Year"
                ugridBand.Columns("MonthVarianceDollar").Header.Caption = "Month Var $"
                ugridBand.Columns("MonthVariancePercent").Header.Caption = "Month Var %"

                ugridBand.Columns("YearActual").Header.Caption = "Year Actual"
                ugridBand.Columns("YearBudget").Header.Caption = "Year Budget"
                ugridBand.Columns("YearLastYear").Header.Caption = "Year Last Year"
                ugridBand.Columns("YearVarianceDollar").Header.Caption = "Year Var $"
                ugridBand.Columns("YearVariancePercent").Header.Caption = "Year Var %"
                ugridBand.Columns("UnspentBudget").Header.Caption = "Unspent Budget"
                ugridBand.Columns("AnnualBudget").Header.Caption = "Annual Budget"

            ElseIf Me.m_DataSourceMode = DataSourceMode.BalanceSheet Then

                ugridBand.Columns("MonthActual").ExcludeFromColumnChooser = Infragistics.Win.UltraWinGrid.ExcludeFromColumnChooser.True
                ugridBand.Columns("MonthBudget").ExcludeFromColumnChooser = Infragistics.Win.UltraWinGrid.ExcludeFromColumnChooser.True
                ugridBand.Columns("MonthLastYear").ExcludeFromColumnChooser = Infragistics.Win.UltraWinGrid.ExcludeFromColumnChooser.True
                ugridBand.Columns("MonthVarianceDollar").ExcludeFromColumnChooser = Infragistics.Win.UltraWinGrid.ExcludeFromColumnChooser.True
                ugridBand.Columns("MonthVariancePercent").ExcludeFromColumnChooser = Infragistics.Win.UltraWinGrid.ExcludeFromColumnChooser.True

                ugridBand.Columns("YearActual").ExcludeFromColumnChooser = Infragistics.Win.UltraWinGrid.ExcludeFromColumnChooser.True
                ugridBand.Columns("YearBudget").ExcludeFromColumnChooser = Infragistics.Win.UltraWinGrid.ExcludeFromColumnChooser.True
                ugridBand.Columns("YearLastYear").ExcludeFromColumnChooser = Infragistics.Win.UltraWinGrid.ExcludeFromColumnChooser.True
                ugridBand.Columns("YearVarianceDollar").ExcludeFromColumnChooser = Infragistics.Win.UltraWinGrid.ExcludeFromColumnChooser.True
                ugridBand.Columns("YearVariancePercent").ExcludeFromColumnChooser = Infragistics.Win.UltraWinGrid.ExcludeFromColumnChooser.True

                ugridBand.Columns("UnspentBudget").ExcludeFromColumnChooser = Infragistics.Win.UltraWinGrid.ExcludeFromColumnChooser.True
                ugridBand.Columns("AnnualBudget").ExcludeFromColumnChooser = Infragistics.Win.UltraWinGrid.ExcludeFromColumnChooser.True

                ugridBand.Columns("MonthActual").Hidden = True
                ugridBand.Columns("MonthBudget").Hidden = True
                ugridBand.Columns("MonthLastYear").Hidden = True
                ugridBand.Columns("MonthVarianceDollar").Hidden = True
                ugridBand.Columns("MonthVariancePercent").Hidden = True

                ugridBand.Columns("YearActual").Hidden = True
                ugridBand.Columns("YearBudget").Hidden = True
                ugridBand.Columns("YearLastYear").Hidden = True
                ugridBand.Columns("YearVarianceDollar").Hidden = True
                ugridBand.Columns("YearVariancePercent").Hidden = True

                ugridBand.Columns("UnspentBudget").Hidden = True
                ugridBand.Columns("AnnualBudget").Hidden = True

                ugridBand.Columns("MonthActual").Width = 0
                ugridBand.Columns("MonthBudget").Width = 0
                ugridBand.Columns("MonthLastYear").Width = 0
                ugridBand.Columns("MonthVarianceDollar").Width = 0
                ugridBand.Columns("MonthVariancePercent").Width = 0

                ugridBand.Columns("YearActual").Width = 0
                ugridBand.Columns("YearBudget").Width = 0
                ugridBand.Columns("YearLastYear").Width = 0
                ugridBand.Columns("YearVarianceDollar").Width = 0
                ugridBand.Columns("YearVariancePercent").Width = 0

                ugridBand.Columns("UnspentBudget").Width = 0
                ugridBand.Columns("AnnualBudget").Width = 0

                ' Balance sheets show just the two balances, captioned for the current and prior
                ' year and formatted like the income statement money columns.
                ugridBand.Columns("CurrentBalance").Header.Caption = "Current Balance"
                ugridBand.Columns("LYCurrentBalance").Header.Caption = "Last Year Balance"
                ugridBand.Columns("CurrentBalance").Format = "$#,##0.00;$(#,##0.00);'0.00'"
                ugridBand.Columns("CurrentBalance").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Right

                ugridBand.Columns("LYCurrentBalance").Format = "$#,##0.00;$(#,##0.00);'0.00'"
                ugridBand.Columns("LYCurrentBalance").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Right

            End If

        Next

        ' Summaries are added while isWorking is still True, and layout then resumes once.
        SetSummaries(e.Layout)
        isWorking = False

        ugridFinancialStatements.ResumeLayout()
    End Sub
    ''' <summary>
    ''' Adds custom summaries to every band. The root band uses BandZeroTotalsSummary, which
    ''' combines the statement roots into net profit or liabilities plus equity. Child bands use
    ''' ChildBandTotalsSummary: True for numeric columns so it sums them, False for Description so
    ''' it returns a Total caption. Each band is wrapped in its own Try, so a failure in one band
    ''' does not stop the others.
    ''' </summary>
    Private Sub SetSummaries(ByVal v_Layout As UltraGridLayout)

        Dim ugridBand As UltraGridBand
        For Each ugridBand In v_Layout.Bands

            Try


                ugridBand.Layout.Override.SummaryFooterCaptionVisible = Infragistics.Win.DefaultableBoolean.Default
                ugridBand.Layout.Override.SummaryValueAppearance.TextHAlign = Infragistics.Win.HAlign.Right
                ' The caption is cleared because the Description summary supplies the footer's
                ' label text.
                ugridBand.SummaryFooterCaption = ""

                Dim summary As Infragistics.Win.UltraWinGrid.SummarySettings



                ' Balance sheet summaries cover Description and the two balance columns; the
                ' income statement branch covers Description and the twelve month, year and budget
                ' columns.
                If Me.m_DataSourceMode = DataSourceMode.BalanceSheet Then

                    If ugridBand.Key = v_Layout.Bands(0).Key Then 'if its the top band
                        ' Each summary's key is its column key, and it is placed under that same
                        ' column. DisplayFormat {0} shows the calculator's already formatted
                        ' string unchanged.
                        summary = ugridBand.Summaries.Add("Description", Infragistics.Win.UltraWinGrid.SummaryType.Custom, New BandZeroTotalsSummary(Me.m_DataSourceMode), ugridBand.Columns("Description"), Infragistics.Win.UltraWinGrid.SummaryPosition.UseSummaryPositionColumn, ugridBand.Columns("Description"))
                        summary.DisplayFormat = "{0}"

                        summary = ugridBand.Summaries.Add("CurrentBalance", Infragistics.Win.UltraWinGrid.SummaryType.Custom, New BandZeroTotalsSummary(Me.m_DataSourceMode), ugridBand.Columns("CurrentBalance"), Infragistics.Win.UltraWinGrid.SummaryPosition.UseSummaryPositionColumn, ugridBand.Columns("CurrentBalance"))
                        summary.Appearance.ImageBackgroundStyle = Infragistics.Win.ImageBackgroundStyle.Centered
                        summary.DisplayFormat = "{0}"


                        summary = ugridBand.Summaries.Add("LYCurrentBalance", Infragistics.Win.UltraWinGrid.SummaryType.Custom, New BandZeroTotalsSummary(Me.m_DataSourceMode), ugridBand.Columns("LYCurrentBalance"), Infragistics.Win.UltraWinGrid.SummaryPosition.UseSummaryPositionColumn, ugridBand.Columns("LYCurrentBalance"))
                        summary.Appearance.ImageBackgroundStyle = Infragistics.Win.ImageBackgroundStyle.Centered
                        summary.DisplayFormat = "{0}"

                    Else 'ok we have child bands
                        summary = ugridBand.Summaries.Add("Description", Infragistics.Win.UltraWinGrid.SummaryType.Custom, New ChildBandTotalsSummary(False), ugridBand.Columns("Description"), Infragistics.Win.UltraWinGrid.SummaryPosition.UseSummaryPositionColumn, ugridBand.Columns("Description"))
                        summary.DisplayFormat = "{0}"

                        summary = ugridBand.Summaries.Add("CurrentBalance", Infragistics.Win.UltraWinGrid.SummaryType.Custom, New ChildBandTotalsSummary(True), ugridBand.Columns("CurrentBalance"), Infragistics.Win.UltraWinGrid.SummaryPosition.UseSummaryPositionColumn, ugridBand.Columns("CurrentBalance"))
                        summary.Appearance.ImageBackgroundStyle = Infragistics.Win.ImageBackgroundStyle.Centered
                        summary.DisplayFormat = "{0}"

                        summary = ugridBand.Summaries.Add("LYCurrentBalance", Infragistics.Win.UltraWinGrid.SummaryType.Custom, New ChildBandTotalsSummary(True), ugridBand.Columns("LYCurrentBalance"), Infragistics.Win.UltraWinGrid.SummaryPosition.UseSummaryPositionColumn, ugridBand.Columns("LYCurrentBalance"))
                        summary.Appearance.ImageBackgroundStyle = Infragistics.Win.ImageBackgroundStyle.Centered
                        summary.DisplayFormat = "{0}"

                    End If

                ElseIf Me.m_DataSourceMode = DataSourceMode.IncomeStatement Then

                    If ugridBand.Key = v_Layout.Bands(0).Key Then 'if its the top band
                        summary = ugridBand.Summaries.Add("Description", Infragistics.Win.UltraWinGrid.SummaryType.Custom, New BandZeroTotalsSummary(Me.m_DataSourceMode), ugridBand.Columns("Description"), Infragistics.Win.UltraWinGrid.SummaryPosition.UseSummaryPositionColumn, ugridBand.Columns("Description"))
                        summary.DisplayFormat = "{0}"

                        summary = ugridBand.Summaries.Add("MonthBudget", Infragistics.Win.UltraWinGrid.SummaryType.Custom, New BandZeroTotalsSummary(Me.m_DataSourceMode), ugridBand.Columns("MonthBudget"), Infragistics.Win.UltraWinGrid.SummaryPosition.UseSummaryPositionColumn, ugridBand.Columns("MonthBudget"))
                        summary.DisplayFormat = "{0}"
                        summary.Appearance.ImageBackgroundStyle = Infragistics.Win.ImageBackgroundStyle.Centered

                        summary = ugridBand.Summaries.Add("MonthActual", Infragistics.Win.UltraWinGrid.SummaryType.Custom, New BandZeroTotalsSummary(Me.m_DataSourceMode), ugridBand.Columns("MonthActual"), Infragistics.Win.UltraWinGrid.SummaryPosition.UseSummaryPositionColumn, ugridBand.Columns("MonthActual"))
                        summary.DisplayFormat = "{0}"
                        summary.Appearance.ImageBackgroundStyle = Infragistics.Win.ImageBackgroundStyle.Centered

                        summary = ugridBand.Summaries.Add("MonthLastYear", Infragistics.Win.UltraWinGrid.SummaryType.Custom, New BandZeroTotalsSummary(Me.m_DataSourceMode), ugridBand.Columns("MonthLastYear"), Infragistics.Win.UltraWinGrid.SummaryPosition.UseSummaryPositionColumn, ugridBand.Columns("MonthLastYear"))
                        summary.DisplayFormat = "{0}"
                        summary.Appearance.ImageBackgroundStyle = Infragistics.Win.ImageBackgroundStyle.Centered

                        summary = ugridBand.Summaries.Add("MonthVarianceDollar", Infragistics.Win.UltraWinGrid.SummaryType.Custom, New BandZeroTotalsSummary(Me.m_DataSourceMode), ugridBand.Columns("MonthVarianceDollar"), Infragistics.Win.UltraWinGrid.SummaryPosition.UseSummaryPositionColumn, ugridBand.Columns("MonthVarianceDollar"))
                        summary.DisplayFormat = "{0}"
                        summary.Appearance.ImageBackgroundStyle = Infragistics.Win.ImageBackgroundStyle.Centered

                        summary = ugridBand.Summaries.Add("YearActual", Infragistics.Win.UltraWinGrid.SummaryType.Custom, New BandZeroTotalsSummary(Me.m_DataSourceMode), ugridBand.Columns("YearActual"), Infragistics.Win.UltraWinGrid.SummaryPosition.UseSummaryPositionColumn, ugridBand.Columns("YearActual"))
                        summary.DisplayFormat = "{0}"
                        summary.Appearance.ImageBackgroundStyle = Infragistics.Win.ImageBackgroundStyle.Centered

                        summary = ugridBand.Summaries.Add("YearBudget", Infragistics.Win.UltraWinGrid.SummaryType.Custom, New BandZeroTotalsSummary(Me.m_DataSourceMode), ugridBand.Columns("YearBudget"), Infragistics.Win.UltraWinGrid.SummaryPosition.UseSummaryPositionColumn, ugridBand.Columns("YearBudget"))
                        summary.DisplayFormat = "{0}"
                        summary.Appearance.ImageBackgroundStyle = Infragistics.Win.ImageBackgroundStyle.Centered

                        summary = ugridBand.Summaries.Add("YearLastYear", Infragistics.Win.UltraWinGrid.SummaryType.Custom, New BandZeroTotalsSummary(Me.m_DataSourceMode), ugridBand.Columns("YearLastYear"), Infragistics.Win.UltraWinGrid.SummaryPosition.UseSummaryPositionColumn, ugridBand.Columns("YearLastYear"))
                        summary.DisplayFormat = "{0}"
                        summary.Appearance.ImageBackgroundStyle = Infragistics.Win.ImageBackgroundStyle.Centered

                        summary = ugridBand.Summaries.Add("YearVarianceDollar", Infragistics.Win.UltraWinGrid.SummaryType.Custom, New BandZeroTotalsSummary(Me.m_DataSourceMode), ugridBand.Columns("YearVarianceDollar"), Infragistics.Win.UltraWinGrid.SummaryPosition.UseSummaryPositionColumn, ugridBand.Columns("YearVarianceDollar"))
                        summary.DisplayFormat = "{0}"
                        summary.Appearance.ImageBackgroundStyle = Infragistics.Win.ImageBackgroundStyle.Centered

                        summary = ugridBand.Summaries.Add("UnspentBudget", Infragistics.Win.UltraWinGrid.SummaryType.Custom, New BandZeroTotalsSummary(Me.m_DataSourceMode), ugridBand.Columns("UnspentBudget"), Infragistics.Win.UltraWinGrid.SummaryPosition.UseSummaryPositionColumn, ugridBand.Columns("UnspentBudget"))
                        summary.DisplayFormat = "{0}"
                        summary.Appearance.ImageBackgroundStyle = Infragistics.Win.ImageBackgroundStyle.Centered

                        summary = ugridBand.Summaries.Add("AnnualBudget", Infragistics.Win.UltraWinGrid.SummaryType.Custom, New BandZeroTotalsSummary(Me.m_DataSourceMode), ugridBand.Columns("AnnualBudget"), Infragistics.Win.UltraWinGrid.SummaryPosition.UseSummaryPositionColumn, ugridBand.Columns("AnnualBudget"))
                        summary.DisplayFormat = "{0}"
                        summary.Appearance.ImageBackgroundStyle = Infragistics.Win.ImageBackgroundStyle.Centered

                        summary = ugridBand.Summaries.Add("YearVariancePercent", Infragistics.Win.UltraWinGrid.SummaryType.Custom, New BandZeroTotalsSummary(Me.m_DataSourceMode), ugridBand.Columns("YearVariancePercent"), Infragistics.Win.UltraWinGrid.SummaryPosition.UseSummaryPositionColumn, ugridBand.Columns("YearVariancePercent"))
                        summary.DisplayFormat = "{0}"
                        summary.Appearance.ImageBackgroundStyle = Infragistics.Win.ImageBackgroundStyle.Centered


                        summary = ugridBand.Summaries.Add("MonthVariancePercent", Infragistics.Win.UltraWinGrid.SummaryType.Custom, New BandZeroTotalsSummary(Me.m_DataSourceMode), ugridBand.Columns("MonthVariancePercent"), Infragistics.Win.UltraWinGrid.SummaryPosition.UseSummaryPositionColumn, ugridBand.Columns("MonthVariancePercent"))
                        summary.DisplayFormat = "{0}"
                        summary.Appearance.ImageBackgroundStyle = Infragistics.Win.ImageBackgroundStyle.Centered


                    Else 'ok we have child bands
                        summary = ugridBand.Summaries.Add("Description", Infragistics.Win.UltraWinGrid.SummaryType.Custom, New ChildBandTotalsSummary(False), ugridBand.Columns("Description"), Infragistics.Win.UltraWinGrid.SummaryPosition.UseSummaryPositionColumn, ugridBand.Columns("Description"))
                        summary.DisplayFormat = "{0}"

                        summary = ugridBand.Summaries.Add("MonthBudget", Infragistics.Win.UltraWinGrid.SummaryType.Custom, New ChildBandTotalsSummary(True), ugridBand.Columns("MonthBudget"), Infragistics.Win.UltraWinGrid.SummaryPosition.UseSummaryPositionColumn, ugridBand.Columns("MonthBudget"))
                        summary.DisplayFormat = "{0}"
                        summary.Appearance.ImageBackgroundStyle = Infragistics.Win.ImageBackgroundStyle.Centered

                        summary = ugridBand.Summaries.Add("MonthActual", Infragistics.Win.UltraWinGrid.SummaryType.Custom, New ChildBandTotalsSummary(True), ugridBand.Columns("MonthActual"), Infragistics.Win.UltraWinGrid.SummaryPosition.UseSummaryPositionColumn, ugridBand.Columns("MonthActual"))
                        summary.DisplayFormat = "{0}"
                        summary.Appearance.ImageBackgroundStyle = Infragistics.Win.ImageBackgroundStyle.Centered

                        summary = ugridBand.Summaries.Add("MonthLastYear", Infragistics.Win.UltraWinGrid.SummaryType.Custom, New ChildBandTotalsSummary(True), ugridBand.Columns("MonthLastYear"), Infragistics.Win.UltraWinGrid.SummaryPosition.UseSummaryPositionColumn, ugridBand.Columns("MonthLastYear"))
                        summary.DisplayFormat = "{0}"
                        summary.Appearance.ImageBackgroundStyle = Infragistics.Win.ImageBackgroundStyle.Centered

                        summary = ugridBand.Summaries.Add("MonthVarianceDollar", Infragistics.Win.UltraWinGrid.SummaryType.Custom, New ChildBandTotalsSummary(True), ugridBand.Columns("MonthVarianceDollar"), Infragistics.Win.UltraWinGrid.SummaryPosition.UseSummaryPositionColumn, ugridBand.Columns("MonthVarianceDollar"))
                        summary.DisplayFormat = "{0}"
                        summary.Appearance.ImageBackgroundStyle = Infragistics.Win.ImageBackgroundStyle.Centered

                        summary = ugridBand.Summaries.Add("YearActual", Infragistics.Win.UltraWinGrid.SummaryType.Custom, New ChildBandTotalsSummary(True), ugridBand.Columns("YearActual"), Infragistics.Win.UltraWinGrid.SummaryPosition.UseSummaryPositionColumn, ugridBand.Columns("YearActual"))
                        summary.DisplayFormat = "{0}"
                        summary.Appearance.ImageBackgroundStyle = Infragistics.Win.ImageBackgroundStyle.Centered

                        summary = ugridBand.Summaries.Add("YearBudget", Infragistics.Win.UltraWinGrid.SummaryType.Custom, New ChildBandTotalsSummary(True), ugridBand.Columns("YearBudget"), Infragistics.Win.UltraWinGrid.SummaryPosition.UseSummaryPositionColumn, ugridBand.Columns("YearBudget"))
                        summary.DisplayFormat = "{0}"
                        summary.Appearance.ImageBackgroundStyle = Infragistics.Win.ImageBackgroundStyle.Centered

                        summary = ugridBand.Summaries.Add("YearLastYear", Infragistics.Win.UltraWinGrid.SummaryType.Custom, New ChildBandTotalsSummary(True), ugridBand.Columns("YearLastYear"), Infragistics.Win.UltraWinGrid.SummaryPosition.UseSummaryPositionColumn, ugridBand.Columns("YearLastYear"))
                        summary.DisplayFormat = "{0}"
                        summary.Appearance.ImageBackgroundStyle = Infragistics.Win.ImageBackgroundStyle.Centered

                        summary = ugridBand.Summaries.Add("YearVarianceDollar", Infragistics.Win.UltraWinGrid.SummaryType.Custom, New ChildBandTotalsSummary(True), ugridBand.Columns("YearVarianceDollar"), Infragistics.Win.UltraWinGrid.SummaryPosition.UseSummaryPositionColumn, ugridBand.Columns("YearVarianceDollar"))
                        summary.DisplayFormat = "{0}"
                        summary.Appearance.ImageBackgroundStyle = Infragistics.Win.ImageBackgroundStyle.Centered

                        summary = ugridBand.Summaries.Add("UnspentBudget", Infragistics.Win.UltraWinGrid.SummaryType.Custom, New ChildBandTotalsSummary(True), ugridBand.Columns("UnspentBudget"), Infragistics.Win.UltraWinGrid.SummaryPosition.UseSummaryPositionColumn, ugridBand.Columns("UnspentBudget"))
                        summary.DisplayFormat = "{0}"
                        summary.Appearance.ImageBackgroundStyle = Infragistics.Win.ImageBackgroundStyle.Centered

                        summary = ugridBand.Summaries.Add("AnnualBudget", Infragistics.Win.UltraWinGrid.SummaryType.Custom, New ChildBandTotalsSummary(True), ugridBand.Columns("AnnualBudget"), Infragistics.Win.UltraWinGrid.SummaryPosition.UseSummaryPositionColumn, ugridBand.Columns("AnnualBudget"))
                        summary.DisplayFormat = "{0}"
                        summary.Appearance.ImageBackgroundStyle = Infragistics.Win.ImageBackgroundStyle.Centered

                        summary = ugridBand.Summaries.Add("YearVariancePercent", Infragistics.Win.UltraWinGrid.SummaryType.Custom, New ChildBandTotalsSummary(True), ugridBand.Columns("YearVariancePercent"), Infragistics.Win.UltraWinGrid.SummaryPosition.UseSummaryPositionColumn, ugridBand.Columns("YearVariancePercent"))
                        summary.DisplayFormat = "{0}"
                        summary.Appearance.ImageBackgroundStyle = Infragistics.Win.ImageBackgroundStyle.Centered


                        summary = ugridBand.Summaries.Add("MonthVariancePercent", Infragistics.Win.UltraWinGrid.SummaryType.Custom, New ChildBandTotalsSummary(True), ugridBand.Columns("MonthVariancePercent"), Infragistics.Win.UltraWinGrid.SummaryPosition.UseSummaryPositionColumn, ugridBand.Columns("MonthVariancePercent"))
                        summary.DisplayFormat = "{0}"
                        summary.Appearance.ImageBackgroundStyle = Infragistics.Win.ImageBackgroundStyle.Centered

                    End If




                End If


            Catch ex As Exception
            End Try

        Next


    End Sub

    ''' <summary>
    ''' Sets up the column chooser to list hidden columns in alphabetical order, with a band
    ''' selector that starts at the root band. Columns excluded in InitializeLayout are kept out, so
    ''' the listed columns are report columns the user has hidden.
    ''' </summary>
    Private Sub ugridFinancialStatements_BeforeColumnChooserDisplayed(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.BeforeColumnChooserDisplayedEventArgs) Handles ugridFinancialStatements.BeforeColumnChooserDisplayed

        e.Dialog.ColumnChooserControl.MultipleBandSupport = Infragistics.Win.UltraWinGrid.MultipleBandSupport.ShowBandSelectionUI
        e.Dialog.ColumnChooserControl.Style = Infragistics.Win.UltraWinGrid.ColumnChooserStyle.HiddenColumnsOnly
        e.Dialog.ColumnChooserControl.ColumnDisplayOrder = Infragistics.Win.UltraWinGrid.ColumnDisplayOrder.Alphabetical
        e.Dialog.ColumnChooserControl.CurrentBand = ugridFinancialStatements.DisplayLayout.Bands(0)

        'hide the filter row
        e.Dialog.ColumnChooserControl.DisplayLayout.Grid.Rows.FilterRow.Hidden = True

    End Sub


    ''' <summary>
    ''' Mirrors a user's hide or move of a column onto the same-keyed column in every other band,
    ''' keeping nested bands aligned under the root headers. isWorking is raised first so the
    ''' changes made here are not mirrored again.
    ''' </summary>
    Private Sub ugridFinancialStatements_BeforeColPosChanged(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.BeforeColPosChangedEventArgs) Handles ugridFinancialStatements.BeforeColPosChanged
        If Not isWorking Then
            isWorking = True

            If e.PosChanged = Infragistics.Win.UltraWinGrid.PosChanged.Hidden Then 'hide their cols
                Dim ugridBandi As UltraGridBand
                For Each ugridBandi In ugridFinancialStatements.DisplayLayout.Bands
                    If ugridBandi.Key <> e.ColumnHeaders(0).Band.Key Then


                        Dim ugridColumn As UltraGridColumn

                        For Each ugridColumn In ugridBandi.Columns

                            If ugridColumn.Key = e.ColumnHeaders(0).Column.Key Then
                                ' This is a Before event, so the source column's Hidden still
                                ' holds its old value, and negating it gives the new state. Hiding
                                ' a visible column (Hidden False) sets the others to True.
                                ugridColumn.Hidden = Not e.ColumnHeaders(0).Column.Hidden
                            End If
                        Next


                    End If
                Next

            ElseIf e.PosChanged = Infragistics.Win.UltraWinGrid.PosChanged.Moved Then 'make them match the position of other bands

                Dim ugridBandj As UltraGridBand
                For Each ugridBandj In ugridFinancialStatements.DisplayLayout.Bands

                    If ugridBandj.Key <> e.ColumnHeaders(0).Band.Key Then
                        ' Copies the position reported by the event's header to the same column in
                        ' the other bands. Every band is built from NodeObject lists, so the
                        ' column key exists in each.
                        ugridBandj.Columns(e.ColumnHeaders(0).Column.Key).Header.VisiblePosition = e.ColumnHeaders(0).VisiblePosition
                    End If


                Next

            End If

            isWorking = False
        End If

    End Sub

    ''' <summary>
    ''' Cancelling activation keeps cells from being entered or edited; selecting the row instead
    ''' makes a click highlight the whole line.
    ''' </summary>
    Private Sub UltraGrid1_BeforeCellActivate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CancelableCellEventArgs) Handles ugridFinancialStatements.BeforeCellActivate

        e.Cancel = True
        e.Cell.Row.Selected = True

    End Sub
    ''' <summary>
    ''' Clears any earlier selection, then adjusts highlight colors for "///" header rows. Cells
    ''' whose text BeforeRowExpanded whitened get DodgerBlue text on a DodgerBlue background when
    ''' selected or active, so their hidden values stay invisible. The other cells go back to
    ''' default highlight colors. Errors, such as a missing AccountNumber cell, are swallowed.
    ''' </summary>
    Private Sub ugridFinancialStatements_BeforeRowActivate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.RowEventArgs) Handles ugridFinancialStatements.BeforeRowActivate

        Try
            ugridFinancialStatements.Selected.Rows.Clear()

            If e.Row.Cells("AccountNumber").Value = "///" Then
                For Each cell As Infragistics.Win.UltraWinGrid.UltraGridCell In e.Row.Cells.All
                    If cell.Appearance.ForeColor = System.Drawing.Color.White Then
                        cell.SelectedAppearance.ForeColor = Color.DodgerBlue
                        cell.ActiveAppearance.ForeColor = Color.DodgerBlue
                        cell.SelectedAppearance.BackColor = Color.DodgerBlue
                        cell.ActiveAppearance.BackColor = Color.DodgerBlue
                    Else
                        cell.SelectedAppearance.ForeColor = Color.Empty
                        cell.ActiveAppearance.ForeColor = Color.Empty
                        cell.SelectedAppearance.BackColor = Color.Empty
                        cell.ActiveAppearance.BackColor = Color.Empty
                    End If

                Next
            End If
        Catch ex As Exception
        End Try


    End Sub
    ''' <summary>
    ''' When a "///" header row is expanded, its figures are hidden by painting text and borders
    ''' white on white, leaving only the MintCream Description visible while its children and their
    ''' Total summary show the amounts. DodgerBlue on DodgerBlue for the selected and active states
    ''' keeps the hidden text invisible when highlighted.
    ''' </summary>
    Private Sub ugridFinancialStatements_BeforeRowExpanded(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CancelableRowEventArgs) Handles ugridFinancialStatements.BeforeRowExpanded
        Try
            If e.Row.Cells("AccountNumber").Value = "///" Then
                Dim summaryRow As UltraGridSummaryRow
                For Each cell As Infragistics.Win.UltraWinGrid.UltraGridCell In e.Row.Cells.All
                    If cell.Column.Key = "Description" Then
                        cell.Appearance.BackColor = Color.MintCream
                    Else
                        cell.Appearance.BackColor = Color.White
                        cell.Appearance.ForeColor = Color.White
                        cell.Appearance.BorderColor = Color.White
                        cell.SelectedAppearance.ForeColor = Color.DodgerBlue
                        cell.ActiveAppearance.ForeColor = Color.DodgerBlue
                        cell.SelectedAppearance.BackColor = Color.DodgerBlue
                        cell.ActiveAppearance.BackColor = Color.DodgerBlue
                    End If
                Next
                If e.Row.HasParent Then
                    For Each r As UltraGridRow In e.Row.ParentRow.Band.Layout.Rows.All
                        If r.IsSummaryRow Then
                            summaryRow = e.Row
                        End If
                    Next
                End If


            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Undoes BeforeRowExpanded for a collapsing header row. Resetting to Color.Empty restores the
    ''' grid's default colors, so the header's totals are readable again while its children are
    ''' hidden. Description keeps its MintCream background in both states.
    ''' </summary>
    Private Sub ugridFinancialStatements_BeforeRowCollapsed(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CancelableRowEventArgs) Handles ugridFinancialStatements.BeforeRowCollapsed
        Try
            If e.Row.Cells("AccountNumber").Value = "///" Then
                For Each cell As Infragistics.Win.UltraWinGrid.UltraGridCell In e.Row.Cells.All
                    If cell.Column.Key = "Description" Then
                        cell.Appearance.BackColor = Color.MintCream
                    Else
                        cell.Appearance.BackColor = Color.Empty
                        cell.Appearance.ForeColor = Color.Empty
                        cell.Appearance.BorderColor = Color.Empty
                        cell.SelectedAppearance.ForeColor = Color.Empty
                        cell.ActiveAppearance.ForeColor = Color.Empty
                        cell.SelectedAppearance.BackColor = Color.Empty
                        cell.ActiveAppearance.BackColor = Color.Empty
                    End If
                Next

            End If
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Recursively turns the flat table into a tree. Rows whose Parent equals parentID become
    ''' nodes, and each node's children are the rows whose Parent equals that node's CHILD. It
    ''' returns Nothing when no row matches, which is how leaves end up with no child list. Example:
    ''' a root with Parent -1 and CHILD 10, plus two rows with Parent 10, yields one node holding
    ''' two children. Parent and CHILD must form a tree; a cycle would recurse until the stack
    ''' overflows.
    ''' </summary>
    Private Function BuildNodes(ByVal v_DT As DataTable, ByVal parentID As Int32) As BindingList(Of NodeObject)

        Dim treeAsList As BindingList(Of NodeObject) = Nothing

        ' The id is quoted in the filter and converted to the Parent column's type by Select.
        Dim rows As DataRow() = v_DT.Select("[Parent] = '" & parentID & "'")

        If rows.Length > 0 Then
            treeAsList = New BindingList(Of NodeObject)()
        End If

        For Each row As DataRow In rows

            If row("Parent") = parentID Then

                treeAsList.Add(New NodeObject(row, BuildNodes(v_DT, CType(row("CHILD"), Int32))))

            End If

        Next

        Return treeAsList

    End Function
    ''' <summary>
    ''' Serializes the grid's display layout, across all property categories, into a byte array,
    ''' which is the form UpdateLayout and AddNewLayout store in layout_payload.
    ''' </summary>
    Private Function UltragridLayoutToBytes() As Byte()
        Using ugridStream As New IO.MemoryStream

            Me.ugridFinancialStatements.DisplayLayout.Save(ugridStream, PropertyCategories.All)
            Return ugridStream.ToArray
        End Using
    End Function

    ''' <summary>
    ''' Reads a two-part string of the shape label:values;label:values, as written by
    ''' GenerateSegmentsData. It returns the comma-separated values of the first part as the key and
    ''' those of the second part as the value; for example, "s0:01,02;s1:A;" gives {01, 02} and {A}.
    ''' A part without a colon, or with nothing after it, gives an empty array. Fewer than two parts
    ''' makes segments(1) throw IndexOutOfRangeException, and parts after the second are ignored.
    ''' </summary>
    Private Function ParseSegmentString(ByVal segmentsRaw As String) As KeyValuePair(Of String(), String())

        ' RemoveEmptyEntries drops the empty piece after the trailing semicolon that
        ' GenerateSegmentsData writes.
        Dim segments As String() = segmentsRaw.Split(New String() {";"}, StringSplitOptions.RemoveEmptyEntries)
        Dim segmentsASegment As String() = segments(0).Split(New String() {":"}, StringSplitOptions.RemoveEmptyEntries)
        Dim segmentsASegmentValues As String() = segments(1).Split(New String() {":"}, StringSplitOptions.RemoveEmptyEntries)

        Dim foundSegmentsA As New List(Of String)

        If segmentsASegment.Length > 1 Then
            Dim segmentsASegmentValuesSplit As String() = segmentsASegment(1).Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)
            For Each s As String In segmentsASegmentValuesSplit
                foundSegmentsA.Add(s)
            Next
        End If

        Dim foundSegmentsAValues As New List(Of String)

        If segmentsASegmentValues.Length > 1 Then
            Dim segmentsSegmentValueSplit As String() = segmentsASegmentValues(1).Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)
            For Each s As String In segmentsSegmentValueSplit
                foundSegmentsAValues.Add(s)
            Next
        End If

        Return New KeyValuePair(Of String(), String())(foundSegmentsA.ToArray, foundSegmentsAValues.ToArray)

    End Function

    ''' <summary>
    ''' Returns the Level of the band's first data row, or 1 when the enumerator's Current is
    ''' Nothing.
    ''' </summary>
    Private Function DetermineHierarchyLevel(ByVal band As UltraGridBand) As Integer

        Dim lowestLevel As Integer = 1
        Dim chRows As IEnumerable = band.GetRowEnumerator(GridRowType.DataRow)

        Dim enumerator As IEnumerator = chRows.GetEnumerator()
        enumerator.MoveNext()

        Dim firstRow As Object = enumerator.Current

        If firstRow IsNot Nothing Then
            lowestLevel = CInt(CType(firstRow, UltraGridRow).Cells("Level").Value)
        End If

        Return lowestLevel

    End Function

    ''' <summary>
    ''' Builds the string that ParseSegmentString reads. Each element is written as s, its index, a
    ''' colon, the element and a semicolon, so {"01,02", "A"} becomes "s0:01,02;s1:A;". Elements
    ''' must not contain ; or :, which ParseSegmentString treats as separators.
    ''' </summary>
    Private Function GenerateSegmentsData(ByVal segmentString As String()) As String
        Dim segments As String = ""
        For i As Integer = 0 To segmentString.Length - 1 Step 1
            segments &= "s" & i & ":" & segmentString(i) & ";"
        Next
        Return segments
    End Function

    Private Function GetSegmentArray(ByVal identifier As String) As String
        Return ""
    End Function

    Private Sub LogEvent(ByVal v_LogType As String, ByVal v_pairs As Dictionary(Of String, String))


    End Sub


    Private Sub btnApplyGLFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            BindDataGrid(GetSegmentArray("One"), GetSegmentArray("Two"), "", m_CurrentFiscalPeriod)
        Catch ex As Exception

        End Try
    End Sub
#End Region
#Region "Context Menu Events"
    ''' <summary>
    ''' Right-click shows the context menu over a data cell. The menu is hidden first on any button,
    ''' so a left click dismisses it. The click point is hit-tested to a UI element and its cell
    ''' context; clicks on headers or empty space have no cell and show nothing. The row is
    ''' activated, which runs BeforeRowActivate, and "///" header rows get no menu.
    ''' </summary>
    Private Sub ugridFinancialStatements_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ugridFinancialStatements.MouseDown
        ContextMenuStripRightClick.Hide()
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' The menu takes screen coordinates, so the grid-relative mouse point is converted
            ' first.
            Dim location As Point = ugridFinancialStatements.PointToScreen(e.Location)
            Dim element As UIElement = DirectCast(sender, UltraGrid).DisplayLayout.UIElement.ElementFromPoint(e.Location)
            Dim cell As UltraGridCell = DirectCast(element.GetContext(GetType(UltraGridCell)), UltraGridCell) ' pass the subclass in the GetContext() method
            If Not IsNothing(cell) Then
                Dim row As Infragistics.Win.UltraWinGrid.UltraGridRow = cell.Row
                row.Activate()
                If Not row.Cells("AccountNumber").Value = "///" Then
                    RightClickRow = row
                    ContextMenuStripRightClick.Show(location)
                End If
            End If
        End If
    End Sub
#End Region


    ''' <summary>
    ''' Writes the rows currently visible in the grid to an .xls workbook, in display order and in
    ''' the grid's column order. Row index 1 holds the statement title and row index 2 the
    ''' timestamp, both in column 2. Data starts at row index 4 in column 0. Only cell values are
    ''' written, not formats or colors.
    ''' </summary>
    Private Sub btnExportToExcel_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim sfd As New SaveFileDialog
        sfd.Filter = "Excel File|*.xls"
        If sfd.ShowDialog = Windows.Forms.DialogResult.OK Then

            Dim wb As New Infragistics.Excel.Workbook
            ' The sheet is named after the mode, IncomeStatement or BalanceSheet.
            Dim ws As Infragistics.Excel.Worksheet = wb.Worksheets.Add(Me.m_DataSourceMode.ToString())

            Dim titleRow As Integer = 1
            If Me.m_DataSourceMode = DataSourceMode.BalanceSheet Then
                ws.Rows(titleRow).Cells(2).Value = "Balance Sheet"
                titleRow += 1
            ElseIf Me.m_DataSourceMode = DataSourceMode.IncomeStatement Then
                ws.Rows(titleRow).Cells(2).Value = "Income Statement"
                titleRow += 1
            End If

            ws.Rows(titleRow).Cells(2).Value = Date.Now.ToString()
            ' Leaves one blank row, so with titleRow starting at 1 the data begins at row index 4.
            titleRow += 2

            Dim dataRow As Integer = titleRow

            ' get number of data rows minus the top caption rows and group by rows
            Dim CountRows As Integer = 0
            Dim CountGroupByRows As Integer = 0
            ' A new list for each export keeps rows from an earlier export out of this one.
            m_FlatVisibleRowsCollection = New List(Of UltraGridRow)
            getFlatVisibleRowsCollection(ugridFinancialStatements.Rows, CountRows, CountGroupByRows)

            ' get visible columns sorted
            Dim displayedColumns As New List(Of String)

            ' we will store the columns in a string. The location of the 2 digits before the '_' indicate where they would sort
            For Each cell As Infragistics.Win.UltraWinGrid.UltraGridCell In m_FlatVisibleRowsCollection(0).Cells.All
                ' Columns are taken from the first flattened row, a root row, and read from every
                ' other row by key, which works because all bands share NodeObject's column keys.
                If Not cell.Column.Hidden Then

                    Dim visiblePositionString As String = ""

                    ' Padding one-digit positions keeps string order equal to numeric order:
                    ' position 3 becomes 03__MonthActual and sorts before 12__YearActual. This
                    ' holds for positions 0 to 99.
                    If cell.Column.Header.VisiblePosition.ToString.Length = 1 Then
                        visiblePositionString = "0" & cell.Column.Header.VisiblePosition.ToString
                    Else
                        visiblePositionString = cell.Column.Header.VisiblePosition.ToString
                    End If

                    displayedColumns.Add(visiblePositionString & "__" & cell.Column.Key)
                End If
            Next
            ' now sort so they are in the order they are displayed in
            displayedColumns.Sort()
            Dim excelCol As Integer
            For Each row As UltraGridRow In m_FlatVisibleRowsCollection
                excelCol = 0
                For Each str As String In displayedColumns
                    Dim colStr As String = str.Split(New String() {"__"}, StringSplitOptions.RemoveEmptyEntries)(1)

                    ' Each row is written across consecutive columns from 0, so nested rows lose
                    ' their band indentation in the sheet.
                    ws.Rows(dataRow).Cells(excelCol).Value = row.Cells(colStr).Value
                    excelCol += 1
                Next
                dataRow += 1
            Next

            wb.Save(sfd.FileName)
        End If
    End Sub


    ''' <summary>
    ''' This depth-first walk appends rows in display order. A row is added when it is top-level or
    ''' every row above it is expanded; child bands of collapsed rows are still walked. Rows whose
    ''' ChildBands is Nothing are counted but never added. Both counts accumulate through ByRef.
    ''' </summary>
    Private Sub getFlatVisibleRowsCollection(ByVal rows As RowsCollection, ByRef rowsCount As Integer, ByRef groupByRowsCount As Integer)
        Dim row As UltraGridRow = Nothing

        Dim rowsEnumerator As RowEnumerator = rows.GetEnumerator()
        While rowsEnumerator.MoveNext()
            row = rowsEnumerator.Current
            If TypeOf row Is UltraGridGroupByRow Then
                groupByRowsCount += 1
            Else
                rowsCount += 1
            End If
            If Not Nothing Is row.ChildBands Then
                ' Climbs while ancestors are expanded and stops at the first collapsed one.
                ' Example: with the parent expanded and the grandparent collapsed, ancestor ends
                ' at the grandparent and the row is not added.
                Dim ancestor As UltraGridRow = row.ParentRow
                While Not ancestor Is Nothing AndAlso ancestor.Expanded
                    ancestor = ancestor.ParentRow
                End While
                If Not row.ParentRow Is Nothing Then
                    If ancestor Is Nothing Then
                        m_FlatVisibleRowsCollection.Add(row)
                    End If
                Else
                    m_FlatVisibleRowsCollection.Add(row)
                End If
                Dim childBand As UltraGridChildBand = Nothing
                For Each childBand In row.ChildBands
                    getFlatVisibleRowsCollection(childBand.Rows, rowsCount, groupByRowsCount)
                Next
            End If
        End While
    End Sub

    ''' <summary>
    ''' Adjusts each row the exporter writes. A row is skipped when its direct parent is collapsed;
    ''' deeper collapsed ancestors are not checked here. In kept rows that are not painted AliceBlue
    ''' or LightGray, white text is reset to the default, so values hidden on expanded header rows
    ''' appear in the sheet. The back color then comes from HierarchyColors by Level, and
    ''' CurrentColumnIndex 0 starts each row at the first column instead of indenting by band.
    ''' </summary>
    Private Sub UltraGridExcelExporter1_InitializeRow(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinGrid.ExcelExport.ExcelExportInitializeRowEventArgs) Handles UltraGridExcelExporter1.InitializeRow


        If Not e.Row.ParentRow Is Nothing Then
            If Not e.Row.ParentRow.Expanded Then
                e.SkipRow = True
            End If
        End If

        If Not e.SkipRow And Not e.Row.Appearance.BackColor = Color.AliceBlue And Not e.Row.Appearance.BackColor = Color.LightGray Then
            For Each cell As UltraGridCell In e.Row.Cells
                If cell.Appearance.ForeColor = System.Drawing.Color.White Then
                    cell.Appearance.ForeColor = Color.Empty
                    cell.Appearance.BorderColor = Color.Empty
                End If
            Next
        End If

        e.Row.Appearance.BackColor = HierarchyColors(CInt(e.Row.Cells("Level").Value))
        e.CurrentColumnIndex = 0

    End Sub

    ''' <summary>
    ''' Summary rows also start at column 0, lining up with the data rows.
    ''' </summary>
    Private Sub UltraGridExcelExporter1_SummaryRowExporting(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinGrid.ExcelExport.SummaryRowExportingEventArgs) Handles UltraGridExcelExporter1.SummaryRowExporting

        e.CurrentColumnIndex = 0

    End Sub


    Private Sub UltraGridExcelExporter1_InitializeSummary(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinGrid.ExcelExport.InitializeSummaryEventArgs) Handles UltraGridExcelExporter1.InitializeSummary


    End Sub

    ''' <summary>
    ''' Runs as grid rows are initialized: "///" header rows get a MintCream Description cell, and
    ''' other rows get a LightGray background. The exporter handler checks these colors when
    ''' deciding which rows to restore. Errors reading the cell are swallowed, leaving the row's
    ''' colors unchanged.
    ''' </summary>
    Private Sub UltraGrid1_InitializeRow(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeRowEventArgs) Handles ugridFinancialStatements.InitializeRow
        Dim accountNumberValue As String = ""
        Try
            accountNumberValue = e.Row.GetCellValue("AccountNumber")

            If accountNumberValue = "///" Then
                e.Row.Cells("Description").Appearance.BackColor = Color.MintCream
            Else
                e.Row.Appearance.BackColor = Color.LightGray
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Shows page setup on the shared PrintDocument, then a print preview, then asks before
    ''' printing. Preview and print use the same document, so the setup choices apply to both. Each
    ''' raises its Initialize event, which adds the page header and footer. Cancelling page setup
    ''' skips both.
    ''' </summary>
    Private Sub StartPrintingGridLayout()


        PageSetupDialog1.Document = c_pdSetup

        If PageSetupDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Me.ugridFinancialStatements.PrintPreview(Me.ugridFinancialStatements.DisplayLayout, c_pdSetup)

            If (System.Windows.Forms.MessageBox.Show("Do you wish to print?", "Print", System.Windows.Forms.MessageBoxButtons.YesNo, Windows.Forms.MessageBoxIcon.Question, Windows.Forms.MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes) Then
                Me.ugridFinancialStatements.Print(Me.ugridFinancialStatements.DisplayLayout, c_pdSetup)
            End If
        End If

    End Sub


    Private Sub ugridFinancialStatements_InitializePrintPreview(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinGrid.CancelablePrintPreviewEventArgs) Handles ugridFinancialStatements.InitializePrintPreview
        AddPrintedHeader(e.DefaultLogicalPageLayoutInfo, e.PrintLayout)
    End Sub


    Private Sub ugridFinancialStatements_InitializePrint(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinGrid.CancelablePrintEventArgs) Handles ugridFinancialStatements.InitializePrint
        AddPrintedHeader(e.DefaultLogicalPageLayoutInfo, e.PrintLayout)

    End Sub


    ''' <summary>
    ''' Sets the page header to the current date and time, in bold 12-point centered text, and adds
    ''' a right-aligned 6-point footer in which the grid puts the page number in place of &lt;#&gt;.
    ''' The column and row clipping modes control how content wider or taller than a page is carried
    ''' onto further pages.
    ''' </summary>
    Private Sub AddPrintedHeader(ByRef v_PrintLayout As Infragistics.Win.UltraWinGrid.LogicalPageLayoutInfo, ByVal v_DisplayLayout As Infragistics.Win.UltraWinGrid.UltraGridLayout)

        Dim headerText As String = ""


        ' Chr(13) & Chr(10) is a carriage return and line feed; with the lines added below, the
        ' timestamp sits on its own line with a blank line above and below.
        headerText += System.DateTime.Now.ToString() & Chr(13) & Chr(10)

        v_PrintLayout.PageHeader = Chr(13) & Chr(10) & headerText & Chr(13) & Chr(10)

        v_PrintLayout.PageHeaderAppearance.ImageHAlign = HAlign.Left
        v_PrintLayout.PageHeaderAppearance.ImageVAlign = VAlign.Middle
        v_PrintLayout.PageHeaderBorderStyle = Infragistics.Win.UIElementBorderStyle.Default


        v_PrintLayout.PageHeaderAppearance.FontData.Bold = DefaultableBoolean.True
        v_PrintLayout.PageHeaderAppearance.FontData.SizeInPoints = 12
        v_PrintLayout.PageHeaderAppearance.TextHAlign = HAlign.Center
        v_PrintLayout.PageHeaderAppearance.TextVAlign = VAlign.Middle

        v_PrintLayout.ColumnClipMode = ColumnClipMode.RepeatClippedColumns
        v_PrintLayout.ClipRowBehavior = ClipRowBehavior.Split

        v_PrintLayout.PageFooter = "Page <#>"
        v_PrintLayout.PageFooterAppearance.FontData.SizeInPoints = 6
        v_PrintLayout.PageFooterAppearance.TextHAlign = HAlign.Right

    End Sub

    Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrint.Click
        StartPrintingGridLayout()
    End Sub

    ''' <summary>
    ''' Forwards the click to the export routine, which has no Handles clause of its own.
    ''' </summary>
    Private Sub btnExcelExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExcelExport.Click
        btnExportToExcel_Click(sender, e)
    End Sub

#Region "Child Classes"
    ''' <summary>
    ''' Custom summary for child bands. The grid calls BeginCustomSummary, then
    ''' AggregateCustomSummary once per row, then EndCustomSummary; one instance serves its band's
    ''' row collections, so Begin resets the running total. With m_DoMath False it returns the
    ''' caption Total plus the parent row's Description. With True it sums the column and formats
    ''' the total, or recomputes the percentage from dollar totals for percent columns. An exception
    ''' yields an empty string.
    ''' </summary>
    Private Class ChildBandTotalsSummary
        Implements Infragistics.Win.UltraWinGrid.ICustomSummaryCalculator

        ''' <summary>
        ''' Running sum for money columns, kept as Decimal so currency totals avoid binary
        ''' floating-point rounding.
        ''' </summary>
        Private totals As Decimal = 0.0
        Private returnValue As Object = Nothing
        ''' <summary>
        ''' Set per summary in SetSummaries: True for numeric columns, False for the Description
        ''' caption.
        ''' </summary>
        Private m_DoMath As Boolean = False
        Public Sub New(ByVal v_DoMath As Boolean)
            m_DoMath = v_DoMath
        End Sub

        Private Sub BeginCustomSummary(ByVal summarySettings As Infragistics.Win.UltraWinGrid.SummarySettings, ByVal rows As Infragistics.Win.UltraWinGrid.RowsCollection) Implements Infragistics.Win.UltraWinGrid.ICustomSummaryCalculator.BeginCustomSummary
            Try
                totals = 0.0
                returnValue = ""
            Catch ex As Exception
            End Try
        End Sub

        Private Sub AggregateCustomSummary(ByVal summarySettings As Infragistics.Win.UltraWinGrid.SummarySettings, ByVal row As Infragistics.Win.UltraWinGrid.UltraGridRow) Implements Infragistics.Win.UltraWinGrid.ICustomSummaryCalculator.AggregateCustomSummary
            Try
                If m_DoMath Then
                    ' Cell values are Objects added with late binding. A value that cannot be
                    ' converted, such as DBNull, throws, and the Catch drops just that row from
                    ' the total.
                    totals += row.Cells(summarySettings.SourceColumn.Key).Value
                End If
            Catch ex As Exception
            End Try
        End Sub

        Private Function EndCustomSummary(ByVal summarySettings As Infragistics.Win.UltraWinGrid.SummarySettings, ByVal rows As Infragistics.Win.UltraWinGrid.RowsCollection) As Object Implements Infragistics.Win.UltraWinGrid.ICustomSummaryCalculator.EndCustomSummary
            Try
                If m_DoMath Then


                    ' Percent summaries are not sums of row percentages; they divide the summed
                    ' dollar variance by the summed budget. Example: variances -300 and 0 on
                    ' budgets 1,500 and 500 give -300 / 2,000 = -15, shown as (15)% on a
                    ' PaleVioletRed background. A zero budget total shows 0.
                    If summarySettings.SourceColumn.Key = "MonthVariancePercent" Then

                        Dim totalVariance, totalBudget As Decimal
                        totalVariance = 0.0
                        totalBudget = 0.0

                        For Each ugridRow As UltraGridRow In rows.All
                            totalVariance += ugridRow.Cells("MonthVarianceDollar").Value
                            totalBudget += ugridRow.Cells("MonthBudget").Value
                        Next


                        Dim strResult As String = ""
                        If totalBudget <> 0 Then
                            ' Math.Round on a Decimal rounds halves to even, so 12.5 becomes 12
                            ' and 13.5 becomes 14.
                            strResult = CStr(Math.Round((totalVariance / totalBudget) * 100))
                        Else
                            strResult = CStr(0)
                        End If

                        If CDbl(strResult) < 0 Then
                            summarySettings.Appearance.BackColor = System.Drawing.Color.PaleVioletRed
                        Else
                            summarySettings.Appearance.BackColor = System.Drawing.Color.AliceBlue
                        End If
                        summarySettings.Appearance.TextHAlign = Infragistics.Win.HAlign.Center

                        ' Zero stays as the bare digit 0 with no percent sign; negatives go into
                        ' parentheses with %, and positives get %.
                        If CDbl(strResult) = 0 Then

                        Else
                            If CDbl(strResult) < 0 Then
                                strResult = "(" & CDbl(strResult) * (-1) & ")%"
                            ElseIf CDbl(strResult) > 0 Then
                                strResult &= "%"
                            End If
                        End If

                        Return strResult
                    ElseIf summarySettings.SourceColumn.Key = "YearVariancePercent" Then

                        Dim totalVariance, totalBudget As Decimal
                        totalVariance = 0.0
                        totalBudget = 0.0

                        For Each ugridRow As UltraGridRow In rows.All
                            totalVariance += ugridRow.Cells("YearVarianceDollar").Value
                            totalBudget += ugridRow.Cells("YearBudget").Value
                        Next


                        Dim strResult As String = ""
                        If totalBudget <> 0 Then
                            strResult = CStr(Math.Round((totalVariance / totalBudget) * 100))
                        Else
                            strResult = CStr(0)
                        End If

                        If CDbl(strResult) < 0 Then
                            summarySettings.Appearance.BackColor = System.Drawing.Color.PaleVioletRed
                        Else
                            summarySettings.Appearance.BackColor = System.Drawing.Color.AliceBlue
                        End If
                        summarySettings.Appearance.TextHAlign = Infragistics.Win.HAlign.Center

                        If CDbl(strResult) = 0 Then

                        Else
                            If CDbl(strResult) < 0 Then
                                strResult = "(" & CDbl(strResult) * (-1) & ")%"
                            ElseIf CDbl(strResult) > 0 Then
                                strResult &= "%"
                            End If
                        End If

                        Return strResult
                    End If


                    summarySettings.Appearance.TextHAlign = Infragistics.Win.HAlign.Right
                    summarySettings.Appearance.BackColor = System.Drawing.Color.AliceBlue
                    If totals < 0.0 Then
                        summarySettings.Appearance.BackColor = System.Drawing.Color.PaleVioletRed
                    Else
                        summarySettings.Appearance.BackColor = System.Drawing.Color.AliceBlue
                    End If
                    ' Money totals use the same three-section format as the money columns, and a
                    ' negative total also turns the cell PaleVioletRed.
                    Return totals.ToString("$#,##0.00;$(#,##0.00);'0.00'")

                End If

                summarySettings.Appearance.TextHAlign = Infragistics.Win.HAlign.Right
                summarySettings.Appearance.BackColor = System.Drawing.Color.AliceBlue

                ' Description captions use the parent of the band's rows, for example Total
                ' Operating Expenses. With no rows, rows(0) throws and the Catch returns an empty
                ' string.
                Return "Total " & rows(0).ParentRow.Cells("Description").Value

            Catch ex As Exception
            End Try
            Return ""
        End Function

    End Class
    ''' <summary>
    ''' Custom summary for the root band. It keeps no per-row total and reads root rows by index in
    ''' EndCustomSummary, relying on BindDataGrid's order. For an income statement, rows 0 and 1 are
    ''' Revenue and Expenses; for a balance sheet, rows 1 and 2 are Liabilities and Equity.
    ''' </summary>
    Private Class BandZeroTotalsSummary
        Implements Infragistics.Win.UltraWinGrid.ICustomSummaryCalculator

        Private totals As Decimal = 0.0
        Private returnValue As Object = Nothing

        Private o_DataSourceMode As Form1.DataSourceMode

        Public Sub New(ByVal v_DataSourceMode As Form1.DataSourceMode)

            o_DataSourceMode = v_DataSourceMode

        End Sub

        Private Sub BeginCustomSummary(ByVal summarySettings As Infragistics.Win.UltraWinGrid.SummarySettings, ByVal rows As Infragistics.Win.UltraWinGrid.RowsCollection) Implements Infragistics.Win.UltraWinGrid.ICustomSummaryCalculator.BeginCustomSummary
            totals = 0.0
            returnValue = ""
        End Sub

        ''' <summary>
        ''' Does nothing; EndCustomSummary reads the root rows directly, so no running total is
        ''' kept.
        ''' </summary>
        Private Sub AggregateCustomSummary(ByVal summarySettings As Infragistics.Win.UltraWinGrid.SummarySettings, ByVal row As Infragistics.Win.UltraWinGrid.UltraGridRow) Implements Infragistics.Win.UltraWinGrid.ICustomSummaryCalculator.AggregateCustomSummary


        End Sub

        Private Function EndCustomSummary(ByVal summarySettings As Infragistics.Win.UltraWinGrid.SummarySettings, ByVal rows As Infragistics.Win.UltraWinGrid.RowsCollection) As Object Implements Infragistics.Win.UltraWinGrid.ICustomSummaryCalculator.EndCustomSummary

            ' Income statement totals are revenue minus expenses per column, under the label Net
            ' Profit/(Loss). A negative result shows in parentheses on PaleVioletRed. Example:
            ' MonthActual of 12,000 for revenue and 9,500 for expenses gives $2,500.00.
            If Me.o_DataSourceMode = DataSourceMode.IncomeStatement Then
                If summarySettings.SourceColumn.Key = "Description" Then
                    summarySettings.Appearance.TextHAlign = Infragistics.Win.HAlign.Right
                    summarySettings.Appearance.BackColor = System.Drawing.Color.AliceBlue
                    Return "Net Profit/(Loss)"
                ElseIf summarySettings.SourceColumn.Key.Contains("VariancePercent") Then

                    summarySettings.Appearance.TextHAlign = Infragistics.Win.HAlign.Center

                    Dim strResult As String = ""


                    If summarySettings.SourceColumn.Key = "YearVariancePercent" Then


                        Dim revenueTotalVariance As Decimal = CDec(rows(0).Cells("YearVarianceDollar").Value)
                        Dim revenueTotalBudget As Decimal = CDec(rows(0).Cells("YearBudget").Value)

                        Dim expensesTotalVariance As Decimal = CDec(rows(1).Cells("YearVarianceDollar").Value)
                        Dim expensesTotalBudget As Decimal = CDec(rows(1).Cells("YearBudget").Value)

                        ' Variance percentage is net variance over net budget. Revenue variance
                        ' 500 and expense variance 200 on budgets 10,000 and 8,000 give 300 /
                        ' 2,000 = 15%. A zero net budget shows 0.
                        Dim resultNumerator As Decimal = revenueTotalVariance - expensesTotalVariance
                        Dim resultDenominator As Decimal = revenueTotalBudget - expensesTotalBudget

                        If resultDenominator <> 0 Then
                            strResult = CStr(Math.Round((resultNumerator / resultDenominator) * 100))
                        Else
                            strResult = CStr(0)
                        End If

                    ElseIf summarySettings.SourceColumn.Key = "MonthVariancePercent" Then

                        Dim revenueTotalVariance As Decimal = CDec(rows(0).Cells("MonthVarianceDollar").Value)
                        Dim revenueTotalBudget As Decimal = CDec(rows(0).Cells("MonthBudget").Value)

                        Dim expensesTotalVariance As Decimal = CDec(rows(1).Cells("MonthVarianceDollar").Value)
                        Dim expensesTotalBudget As Decimal = CDec(rows(1).Cells("MonthBudget").Value)

                        Dim resultNumerator As Decimal = revenueTotalVariance - expensesTotalVariance
                        Dim resultDenominator As Decimal = revenueTotalBudget - expensesTotalBudget

                        If resultDenominator <> 0 Then
                            strResult = CStr(Math.Round((resultNumerator / resultDenominator) * 100))
                        Else
                            strResult = CStr(0)
                        End If

                    End If

                    ' The background is chosen from the rounded value: PaleVioletRed when
                    ' negative, AliceBlue otherwise.
                    If CDbl(strResult) < 0 Then
                        summarySettings.Appearance.BackColor = System.Drawing.Color.PaleVioletRed
                    Else
                        summarySettings.Appearance.BackColor = System.Drawing.Color.AliceBlue
                    End If

                    If CDbl(strResult) = 0 Then

                    Else
                        If CDbl(strResult) < 0 Then
                            strResult = "(" & CDbl(strResult) * (-1) & ")%"
                        ElseIf CDbl(strResult) > 0 Then
                            strResult &= "%"
                        End If
                    End If

                    Return strResult
                Else
                    summarySettings.Appearance.TextHAlign = Infragistics.Win.HAlign.Right
                    summarySettings.Appearance.BackColor = System.Drawing.Color.AliceBlue
                    Dim revenue As Decimal = CDec(rows(0).Cells(summarySettings.SourceColumn.Key).Value)
                    Dim expenses As Decimal = CDec(rows(1).Cells(summarySettings.SourceColumn.Key).Value)
                    Dim totalresult As Decimal = revenue - expenses
                    If totalresult < 0.0 Then
                        summarySettings.Appearance.BackColor = System.Drawing.Color.PaleVioletRed
                    Else
                        summarySettings.Appearance.BackColor = System.Drawing.Color.AliceBlue
                    End If
                    Return totalresult.ToString("$#,##0.00;$(#,##0.00);'0.00'")
                End If


            ElseIf Me.o_DataSourceMode = DataSourceMode.BalanceSheet Then

                ' The balance sheet footer sums root rows 1 and 2, the sign-flipped Liabilities
                ' and Equity, under the label Liabilities and Equity; Assets in row 0 is not read.
                ' Example: Liabilities of 40,000 and Equity of 60,000 give $100,000.00.
                If summarySettings.SourceColumn.Key = "Description" Then
                    summarySettings.Appearance.TextHAlign = Infragistics.Win.HAlign.Right
                    summarySettings.Appearance.BackColor = System.Drawing.Color.AliceBlue
                    Return "Liabilities and Equity"

                Else
                    summarySettings.Appearance.TextHAlign = Infragistics.Win.HAlign.Right
                    summarySettings.Appearance.BackColor = System.Drawing.Color.AliceBlue
                    Dim liabilities As Decimal = CDec(rows(1).Cells(summarySettings.SourceColumn.Key).Value)
                    Dim equity As Decimal = CDec(rows(2).Cells(summarySettings.SourceColumn.Key).Value)
                    Dim liabilitiesEquity As Decimal = liabilities + equity
                    If liabilitiesEquity < 0.0 Then
                        summarySettings.Appearance.BackColor = System.Drawing.Color.PaleVioletRed
                    Else
                        summarySettings.Appearance.BackColor = System.Drawing.Color.AliceBlue
                    End If
                    Return liabilitiesEquity.ToString("$#,##0.00;$(#,##0.00);'0.00'")

                End If

            Else
                Return Nothing
            End If

        End Function

    End Class
    ''' <summary>
    ''' Pairs a column name with its visible position and width. CompareTo orders by VisiblePosition
    ''' alone, so List.Sort puts objects in on-screen column order regardless of name and width.
    ''' </summary>
    Public Class ColumnPositionObject
        Implements IComparable(Of ColumnPositionObject)
        Private m_Width As Integer
        Private m_VisiblePosition As Integer
        Private m_ColumnName As String

        Public Property Width As Integer
            Get
                Return m_Width
            End Get
            Set(value As Integer)
                m_Width = value
            End Set
        End Property

        Public Property VisiblePosition As Integer
            Get
                Return m_VisiblePosition
            End Get
            Set(value As Integer)
                m_VisiblePosition = value
            End Set
        End Property

        Public Property ColumnName As String
            Get
                Return m_ColumnName
            End Get
            Set(value As String)
                m_ColumnName = value
            End Set
        End Property
        ''' <summary>
        ''' Not getting width from this constructor, will get it from another source that knows what the width actually is.
        ''' </summary>
        Public Sub New(ByVal v_VisiblePosition As Integer, ByVal v_ColumnName As String)

            m_VisiblePosition = v_VisiblePosition
            m_ColumnName = v_ColumnName

        End Sub
        Public Function CompareTo(ByVal other As ColumnPositionObject) As Integer Implements IComparable(Of ColumnPositionObject).CompareTo
            Return Me.VisiblePosition.CompareTo(other.VisiblePosition)
        End Function
    End Class

    ''' <summary>
    ''' One statement line as bound to the grid. Its public properties become the grid's columns,
    ''' whose keys InitializeLayout and the summaries use by name. Children, a BindingList of the
    ''' same type, becomes the next nested band, so each tree level is one band.
    ''' </summary>
    Private Class NodeObject
        Private m_Children As BindingList(Of NodeObject)
        Private m_UniqueRowID As String
        ''' <summary>
        ''' Holds the literal text EmptyRowCell; InitializeLayout hides the column it produces.
        ''' </summary>
        Private m_EmptyRowCell As String = "EmptyRowCell"
        Private m_Parent As Int32
        Private m_AccountNumber As String
        Private m_CHILD As Int32
        Private m_Description As String
        Private m_Level As Int32
        Private m_Hierarchy As String
        Private m_MonthActual As Decimal
        Private m_MonthBudget As Decimal
        Private m_MonthLastYear As Decimal
        Private m_MonthVarianceDollar As Decimal
        Private m_MonthVariancePercent As Decimal
        Private m_YearActual As Decimal
        Private m_YearBudget As Decimal
        Private m_YearLastYear As Decimal
        Private m_YearVarianceDollar As Decimal
        Private m_YearVariancePercent As Decimal
        Private m_UnspentBudget As Decimal
        Private m_AnnualBudget As Decimal
        Private m_newDesc As String
        Private m_ParentDescription As String
        Private m_CurrentBalance As Decimal
        Private m_LYCurrentBalance As Decimal


        ''' <summary>
        ''' Copies the row's values and attaches the child list from BuildNodes; Nothing is accepted
        ''' and marks a leaf.
        ''' </summary>
        Public Sub New(ByVal v_Row As DataRow, v_Children As BindingList(Of NodeObject))
            ParseDataRow(v_Row)
            m_Children = v_Children
        End Sub
        ''' <summary>
        ''' Builds a placeholder line with zero amounts, the account text na and a fresh GUID,
        ''' without needing a DataRow.
        ''' </summary>
        Public Sub New()
            m_CHILD = 0
            m_Description = ""
            m_AccountNumber = "na"
            m_Hierarchy = 0
            m_Level = 0
            m_MonthActual = 0
            m_MonthBudget = 0
            m_MonthLastYear = 0
            m_MonthVarianceDollar = 0
            m_MonthVariancePercent = 0
            m_newDesc = 0
            m_Parent = 0
            m_ParentDescription = 0
            m_UnspentBudget = 0
            m_AnnualBudget = 0
            m_YearActual = 0
            m_YearBudget = 0
            m_YearLastYear = 0
            m_YearVarianceDollar = 0
            m_YearVariancePercent = 0
            m_UniqueRowID = Guid.NewGuid.ToString()
            m_CurrentBalance = 0
            m_LYCurrentBalance = 0
        End Sub


        ''' <summary>
        ''' Copies one DataRow into the fields and trims descriptions and codes. Amount columns
        ''' convert implicitly from Object, so a DBNull amount throws InvalidCastException out of
        ''' BuildNodes and, through BindDataGrid, to its caller.
        ''' </summary>
        Private Sub ParseDataRow(ByVal v_Row As DataRow)

            m_AnnualBudget = v_Row("AnnualBudget")
            m_CHILD = CType(v_Row("CHILD"), Int32)
            ' Regular accounts show their number after the name, so Cash with account 1010 becomes
            ' Cash (1010); "///" header rows show the name alone.
            If v_Row("AccountNumber") = "///" Then
                m_Description = v_Row("Description").ToString.Trim
            Else
                m_Description = v_Row("Description").ToString.Trim & " (" & v_Row("AccountNumber").ToString.Trim & ")"
            End If

            m_AccountNumber = v_Row("AccountNumber").ToString.Trim
            m_Hierarchy = v_Row("Hierarchy").ToString.Trim
            ' Level decides the row's band depth and, in the Excel exporter, its HierarchyColors
            ' lookup.
            m_Level = v_Row("Level")


            m_MonthActual = v_Row("MonthActual")
            m_MonthBudget = v_Row("MonthBudget")
            m_MonthLastYear = v_Row("MonthLastYear")
            m_MonthVarianceDollar = v_Row("MonthVarianceDollar")
            m_MonthVariancePercent = v_Row("MonthVariancePercent")

            m_newDesc = v_Row("newDesc").ToString.Trim
            m_Parent = CType(v_Row("Parent"), Int32)
            m_ParentDescription = v_Row("ParentDesription").ToString.Trim

            m_UnspentBudget = v_Row("UnspentBudget")

            m_YearActual = v_Row("YearActual")
            m_YearBudget = v_Row("YearBudget")
            m_YearLastYear = v_Row("YearLastYear")
            m_YearVarianceDollar = v_Row("YearVarianceDollar")
            m_YearVariancePercent = v_Row("YearVariancePercent")

            ' The GUID stamped by BindDataGrid, carried so each bound row keeps a distinct
            ' identity.
            m_UniqueRowID = CStr(v_Row("UniqueRowID"))

            m_CurrentBalance = CDec(v_Row("CurrentBalance"))
            m_LYCurrentBalance = CDec(v_Row("LYCurrentBalance"))


        End Sub

        ''' <summary>
        ''' Child list the grid shows as the next band; it is Nothing for leaf rows.
        ''' </summary>
        Public Property Children() As BindingList(Of NodeObject)
            Get
                Return m_Children
            End Get
            Set(ByVal value As BindingList(Of NodeObject))
                m_Children = value
            End Set
        End Property

        Public Property UniqueRowID As String
            Get
                Return m_UniqueRowID
            End Get
            Set(ByVal value As String)
                m_UniqueRowID = value
            End Set
        End Property
        Public Property EmptyRowCell As String
            Get
                Return m_EmptyRowCell
            End Get
            Set(ByVal value As String)
                m_EmptyRowCell = value
            End Set
        End Property

        Public Property Parent As Int32
            Get
                Return m_Parent
            End Get
            Set(ByVal value As Int32)
                m_Parent = value
            End Set
        End Property


        Public Property AccountNumber As String
            Get
                Return m_AccountNumber
            End Get
            Set(ByVal value As String)
                m_AccountNumber = value
            End Set
        End Property

        Public Property CHILD As Integer
            Get
                Return m_CHILD
            End Get
            Set(ByVal value As Integer)
                m_CHILD = value
            End Set
        End Property

        Public Property Description As String
            Get
                Return m_Description
            End Get
            Set(ByVal value As String)
                m_Description = value
            End Set
        End Property

        Public Property Level As Integer
            Get
                Return m_Level
            End Get
            Set(ByVal value As Integer)
                m_Level = value
            End Set
        End Property

        Public Property Hierarchy As String
            Get
                Return m_Hierarchy
            End Get
            Set(ByVal value As String)
                m_Hierarchy = value
            End Set
        End Property
        Public Property MonthActual As Decimal
            Get
                Return m_MonthActual
            End Get
            Set(ByVal value As Decimal)
                m_MonthActual = value
            End Set
        End Property
        Public Property MonthBudget As Decimal
            Get
                Return m_MonthBudget
            End Get
            Set(ByVal value As Decimal)
                m_MonthBudget = value
            End Set
        End Property
        Public Property MonthLastYear As Decimal
            Get
                Return m_MonthLastYear
            End Get
            Set(ByVal value As Decimal)
                m_MonthLastYear = value
            End Set
        End Property
        Public Property MonthVarianceDollar As Decimal
            Get
                Return m_MonthVarianceDollar
            End Get
            Set(ByVal value As Decimal)
                m_MonthVarianceDollar = value
            End Set
        End Property
        Public Property MonthVariancePercent As Decimal
            Get
                Return m_MonthVariancePercent
            End Get
            Set(ByVal value As Decimal)
                m_MonthVariancePercent = value
            End Set
        End Property

        Public Property YearActual As Decimal
            Get
                Return m_YearActual
            End Get
            Set(ByVal value As Decimal)
                m_YearActual = value
            End Set
        End Property

        Public Property YearBudget As Decimal
            Get
                Return m_YearBudget
            End Get
            Set(ByVal value As Decimal)
                m_YearBudget = value
            End Set
        End Property

        Public Property YearLastYear As Decimal
            Get
                Return m_YearLastYear
            End Get
            Set(ByVal value As Decimal)
                m_YearLastYear = value
            End Set
        End Property

        Public Property YearVarianceDollar As Decimal
            Get
                Return m_YearVarianceDollar
            End Get
            Set(ByVal value As Decimal)
                m_YearVarianceDollar = value
            End Set
        End Property

        Public Property YearVariancePercent As Decimal
            Get
                Return m_YearVariancePercent
            End Get
            Set(ByVal value As Decimal)
                m_YearVariancePercent = value
            End Set
        End Property

        Public Property UnspentBudget As Decimal
            Get
                Return m_UnspentBudget
            End Get
            Set(ByVal value As Decimal)
                m_UnspentBudget = value
            End Set
        End Property
        Public Property AnnualBudget As Decimal
            Get
                Return m_AnnualBudget
            End Get
            Set(ByVal value As Decimal)
                m_AnnualBudget = value
            End Set
        End Property
        Public Property newDesc As String
            Get
                Return m_newDesc
            End Get
            Set(ByVal value As String)
                m_newDesc = value
            End Set
        End Property
        Public Property ParentDescription As String
            Get
                Return m_ParentDescription
            End Get
            Set(ByVal value As String)
                m_ParentDescription = value
            End Set
        End Property
        Public Property CurrentBalance As Decimal
            Get
                Return m_CurrentBalance
            End Get
            Set(ByVal value As Decimal)
                m_CurrentBalance = value
            End Set
        End Property
        Public Property LYCurrentBalance As Decimal
            Get
                Return m_LYCurrentBalance
            End Get
            Set(ByVal value As Decimal)
                m_LYCurrentBalance = value
            End Set
        End Property
    End Class


#End Region

End Class
