' Test helpers: Form1 run as the program runs it, on a thread of its own, with mouse events sent
' to its grid and its modal dialogs answered as a user would.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Friend Module Ui

    ''' <summary>
    ''' Runs the body on a new STA thread, as a program's UI thread, and rethrows what it threw.
    ''' </summary>
    Public Sub OnUiThread(ByVal body As Action)
        Dim failure As Exception = Nothing
        Dim thread As New Threading.Thread(Sub()
                                               Try
                                                   body()
                                               Catch ex As Exception
                                                   failure = ex
                                               End Try
                                           End Sub)
        thread.SetApartmentState(Threading.ApartmentState.STA)
        thread.Start()
        thread.Join()
        If failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    ''' <summary>
    ''' Shows Form1 from the folder (the shipped Xresults.xml beside the tests by default), so its
    ''' Load reads the file there.
    ''' </summary>
    Public Function ShowForm1(Optional ByVal folder As String = Nothing) As Form1
        Environment.CurrentDirectory = If(folder, AppDomain.CurrentDomain.BaseDirectory)
        Dim form As New Form1
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    ''' <summary>
    ''' Runs the action while a timer answers each modal dialog that opens, in order, with the
    ''' next answer. Returns the dialogs answered.
    ''' </summary>
    Public Function WithDialogs(ByVal action As Action, ByVal ParamArray answers As Action(Of Form)()) As List(Of Form)
        Dim seen As New List(Of Form)
        Using timer As New Timer With {.Interval = 300}
            AddHandler timer.Tick, Sub()
                                       Dim dialog As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(form) form.Modal AndAlso form.Visible AndAlso Not seen.Contains(form))
                                       If dialog Is Nothing OrElse seen.Count = answers.Length Then Return
                                       seen.Add(dialog)
                                       answers(seen.Count - 1)(dialog)
                                   End Sub
            timer.Start()
            action()
        End Using
        Return seen
    End Function

    Public Function Click(ByVal buttonText As String) As Action(Of Form)
        Return Sub(dialog) FindControls(Of Button)(dialog).First(Function(button) button.Text.Replace("&", "") = buttonText).PerformClick()
    End Function

    ''' <summary>
    ''' Types the file name into a save dialog and presses Save.
    ''' </summary>
    Public Function SaveAs(ByVal fileName As String) As Action(Of Form)
        Return Sub(dialog)
                   FindControls(Of ComboBox)(dialog).First(Function(box) box.DropDownStyle = ComboBoxStyle.DropDown).Text = fileName
                   Click("Save")(dialog)
               End Sub
    End Function

    Public Function FindControls(Of T As Control)(ByVal parent As Control) As List(Of T)
        Dim found As New List(Of T)
        For Each child As Control In parent.Controls
            If TypeOf child Is T Then found.Add(DirectCast(child, T))
            found.AddRange(FindControls(Of T)(child))
        Next
        Return found
    End Function

    ''' <summary>
    ''' The text a message box shows (the Mono message box draws it from this field).
    ''' </summary>
    Public Function MessageText(ByVal dialog As Form) As String
        Return CStr(dialog.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(dialog))
    End Function

    ''' <summary>
    ''' Sends a mouse event (OnMouseDown, OnMouseUp) to the grid as the window system would.
    ''' </summary>
    Public Sub Mouse(ByVal grid As UltraGrid, ByVal eventName As String, ByVal button As MouseButtons, ByVal point As Point)
        GetType(Control).GetMethod(eventName, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grid, {New MouseEventArgs(button, 1, point.X, point.Y, 0)})
        Application.DoEvents()
    End Sub

    Public Sub ClickAt(ByVal grid As UltraGrid, ByVal point As Point, Optional ByVal button As MouseButtons = MouseButtons.Left)
        Mouse(grid, "OnMouseDown", button, point)
        Mouse(grid, "OnMouseUp", button, point)
    End Sub

    ''' <summary>
    ''' A point of the grid where its own element lookup finds the row's cell in the column:
    ''' the first found, scanning down and right, so near the cell's left edge.
    ''' </summary>
    Public Function CellPoint(ByVal grid As UltraGrid, ByVal row As UltraGridRow, ByVal key As String) As Point
        For y As Integer = 0 To grid.ClientSize.Height Step 3
            For x As Integer = 0 To grid.ClientSize.Width Step 5
                Dim cell As UltraGridCell = TryCast(grid.DisplayLayout.UIElement.ElementFromPoint(New Point(x, y)).GetContext(GetType(UltraGridCell)), UltraGridCell)
                If cell IsNot Nothing AndAlso cell.Row Is row AndAlso cell.Column.Key = key Then Return New Point(x + 2, y + 2)
            Next
        Next
        Throw New InvalidOperationException("No cell of " & key & " is shown")
    End Function

    ''' <summary>
    ''' The header of a top-band column: above its cells, in the header row at the grid's top.
    ''' </summary>
    Public Function HeaderPoint(ByVal grid As UltraGrid, ByVal key As String) As Point
        Return New Point(CellPoint(grid, grid.Rows(0), key).X, 4)
    End Function

    Public Function Row(ByVal rows As RowsCollection, ByVal description As String) As UltraGridRow
        Return rows.All.Cast(Of UltraGridRow)().First(Function(candidate) CStr(candidate.Cells("Description").Value) = description)
    End Function

End Module
