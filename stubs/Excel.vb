' Stand-in for the grid control library's Excel workbook classes (no registry serves the
' library): a workbook of sheets whose cells are written through the NPOI package and saved as
' a real Excel 97-2003 (.xls) file. It is not the library.
Namespace Infragistics.Excel

    Public Enum WorkbookPaletteMode
        [Default]
        StandardPalette
    End Enum

    Public Class Workbook
        Private m_Workbook As New NPOI.HSSF.UserModel.HSSFWorkbook
        Private m_Worksheets As New WorksheetCollection(m_Workbook)

        Public ReadOnly Property Worksheets As WorksheetCollection
            Get
                Return m_Worksheets
            End Get
        End Property

        Public Sub Save(ByVal fileName As String)
            Using stream As New IO.FileStream(fileName, IO.FileMode.Create)
                m_Workbook.Write(stream)
            End Using
        End Sub
    End Class

    Public Class WorksheetCollection
        Private m_Workbook As NPOI.HSSF.UserModel.HSSFWorkbook

        Friend Sub New(ByVal v_Workbook As NPOI.HSSF.UserModel.HSSFWorkbook)
            m_Workbook = v_Workbook
        End Sub

        Public Function Add(ByVal name As String) As Worksheet
            Return New Worksheet(m_Workbook.CreateSheet(name))
        End Function
    End Class

    Public Class Worksheet
        Private m_Sheet As NPOI.SS.UserModel.ISheet

        Friend Sub New(ByVal v_Sheet As NPOI.SS.UserModel.ISheet)
            m_Sheet = v_Sheet
        End Sub

        Public ReadOnly Property Rows(ByVal index As Integer) As WorksheetRow
            Get
                Return New WorksheetRow(If(m_Sheet.GetRow(index), m_Sheet.CreateRow(index)))
            End Get
        End Property
    End Class

    Public Class WorksheetRow
        Private m_Row As NPOI.SS.UserModel.IRow

        Friend Sub New(ByVal v_Row As NPOI.SS.UserModel.IRow)
            m_Row = v_Row
        End Sub

        Public ReadOnly Property Cells(ByVal index As Integer) As WorksheetCell
            Get
                Return New WorksheetCell(If(m_Row.GetCell(index), m_Row.CreateCell(index)))
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Numbers are written as numeric cells, anything else as its text; Nothing leaves the cell
    ''' blank.
    ''' </summary>
    Public Class WorksheetCell
        Private m_Cell As NPOI.SS.UserModel.ICell

        Friend Sub New(ByVal v_Cell As NPOI.SS.UserModel.ICell)
            m_Cell = v_Cell
        End Sub

        Public WriteOnly Property Value As Object
            Set(ByVal value As Object)
                If value Is Nothing Then Return
                Select Case Type.GetTypeCode(value.GetType())
                    Case TypeCode.Byte To TypeCode.Decimal
                        m_Cell.SetCellValue(Convert.ToDouble(value))
                    Case Else
                        m_Cell.SetCellValue(value.ToString())
                End Select
            End Set
        End Property
    End Class

End Namespace
