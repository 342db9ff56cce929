' Stand-in for the grid control library's base namespace (no registry serves the
' library): the appearance, the element lookup under a point and the enums that Form1 and its
' designer file use. It is not the library.
Namespace Infragistics.Win

#Region "Enums"
    Public Enum DefaultableBoolean
        [Default]
        [True]
        [False]
    End Enum

    Public Enum UIElementBorderStyle
        [Default]
        Solid
        Dotted
    End Enum

    Public Enum GradientStyle
        [Default]
        Horizontal
        Vertical
    End Enum

    Public Enum GradientAlignment
        [Default]
        Element
    End Enum

    Public Enum TextTrimming
        [Default]
        EllipsisCharacter
    End Enum

    Public Enum HeaderStyle
        [Default]
        WindowsXPCommand
    End Enum

    Public Enum HAlign
        [Default]
        Left
        Center
        Right
    End Enum

    Public Enum VAlign
        [Default]
        Middle
    End Enum

    Public Enum ImageBackgroundStyle
        [Default]
        Centered
    End Enum
#End Region

    ''' <summary>
    ''' Colours, alignment and font of one part of the grid. An Empty colour leaves the part below
    ''' (row, column, grid defaults) to decide.
    ''' </summary>
    Public Class Appearance
        Public Property BackColor As Color
        Public Property BackColor2 As Color
        Public Property BackGradientStyle As GradientStyle
        Public Property BackGradientAlignment As GradientAlignment
        Public Property BorderColor As Color
        Public Property ForeColor As Color
        Public Property TextTrimming As TextTrimming
        Public Property TextHAlign As HAlign
        Public Property TextVAlign As VAlign
        Public Property ImageHAlign As HAlign
        Public Property ImageVAlign As VAlign
        Public Property ImageBackgroundStyle As ImageBackgroundStyle
        Public Property FontData As New FontData

        Public Property TextHAlignAsString As String
            Get
                Return TextHAlign.ToString()
            End Get
            Set(ByVal value As String)
                TextHAlign = CType([Enum].Parse(GetType(HAlign), value), HAlign)
            End Set
        End Property
    End Class

    Public Class FontData
        Public Property Bold As DefaultableBoolean
        Public Property SizeInPoints As Single
    End Class

    ''' <summary>
    ''' A place in the grid. ElementFromPoint takes grid-client coordinates; the context of the
    ''' element is the cell under the point, or Nothing off the cells.
    ''' </summary>
    Public Class UIElement
        Private m_Grid As UltraWinGrid.UltraGrid
        Private m_Context As Object

        Friend Sub New(ByVal v_Grid As UltraWinGrid.UltraGrid, ByVal v_Context As Object)
            m_Grid = v_Grid
            m_Context = v_Context
        End Sub

        Public Function ElementFromPoint(ByVal point As Point) As UIElement
            Return New UIElement(m_Grid, m_Grid.CellFromPoint(point))
        End Function

        Public Function GetContext(ByVal type As Type) As Object
            If type.IsInstanceOfType(m_Context) Then Return m_Context
            Return Nothing
        End Function
    End Class

End Namespace
