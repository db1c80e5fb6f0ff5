''' <summary>
''' 008_WList: the LIST widget, driven by attribute name as the host drives it.
''' </summary>
Public Class WListTests

    Private Shared Function Events() As List(Of String)
        Dim l As New List(Of String)
        While WidgetManagement.SysQueuedEvents > 0
            l.Add(String.Join(" ", WidgetManagement.SysQueuedEvent()))
        End While
        Return l
    End Function

    ''' <summary>A shown list named main/list holding One..Four, events queued.</summary>
    Private Shared Function MakeList(ByVal f As Form, Optional ByVal passEvents As Boolean = True) As IWidget
        Dim w As New WList.WList(passEvents) With {.Name = "main/list"}
        w.Initialize()
        f.Controls.Add(w)
        f.Show()
        w.Attribute("Items") = New String() {"One", "Two", "Three", "Four"}
        WidgetManagement.SysQueueEvents = True
        Dim dummy As Long = WidgetManagement.SysFlushQueuedEvents
        WidgetManagement.ClearLastError()
        Return w
    End Function

    <Fact>
    Public Sub ItemsReplaceTheListAndCount()
        Using f As New Form()
            Dim w As IWidget = MakeList(f)
            Assert.Equal(New String() {"One", "Two", "Three", "Four"}, w.Attribute("Items"))
            w.Attribute("Items") = New String() {"A", "B"}
            Assert.Equal(New String() {"A", "B"}, w.Attribute("ITEMS"))
            Assert.Equal(2, w.Attribute("ItemCount"))
        End Using
    End Sub

    <Fact>
    Public Sub MultiSelectAllowsSeveralPicksAndOffKeepsOne()
        Using f As New Form()
            Dim w As IWidget = MakeList(f)
            Dim lb As ListBox = CType(w, ListBox)
            w.Attribute("MultiSelect") = True
            lb.SetSelected(0, True)
            lb.SetSelected(2, True)
            Assert.Equal(2, lb.SelectedIndices.Count)
            w.Attribute("MultiSelect") = False
            Assert.False(CBool(w.Attribute("MultiSelect")))
            lb.SetSelected(1, True)
            lb.SetSelected(3, True)
            Assert.Equal(1, lb.SelectedIndices.Count)
        End Using
    End Sub

    <Fact>
    Public Sub SelectionReadsBackAndWritesBackInBothModes()
        Using f As New Form()
            Dim w As IWidget = MakeList(f)
            CType(w, ListBox).SelectedIndex = 2
            Dim sel As IntegerOrIntegerArray = CType(w.Attribute("Selection"), IntegerOrIntegerArray)
            Assert.Equal(2, sel.n)
            CType(w, ListBox).SelectedIndex = 0
            w.Attribute("Selection") = sel
            Assert.Equal(Errors.Success, WidgetManagement.GetLastError())
            Assert.Equal(2, CType(w, ListBox).SelectedIndex)

            w.Attribute("MultiSelect") = True
            w.Attribute("SelectedItems") = New Integer() {1, 0, 0, 1}
            sel = CType(w.Attribute("Selection"), IntegerOrIntegerArray)
            Assert.Equal(New Integer() {1, 0, 0, 1}, sel.a)
            CType(w, ListBox).ClearSelected()
            w.Attribute("Selection") = sel
            Assert.Equal(Errors.Success, WidgetManagement.GetLastError())
            Assert.Equal(New Integer() {1, 0, 0, 1}, w.Attribute("SelectedItems"))
        End Using
    End Sub

    <Fact>
    Public Sub SelectedItemAndSelectedItemsAreErrorsInTheWrongMode()
        Using f As New Form()
            Dim w As IWidget = MakeList(f)
            w.Attribute("SelectedItem") = 1
            Assert.Equal(1, w.Attribute("SelectedItem"))
            Assert.Equal(Errors.Success, WidgetManagement.GetLastError())
            Assert.Empty(CType(w.Attribute("SelectedItems"), Integer()))
            Assert.Equal(Errors.WrongParamterType, WidgetManagement.GetLastError())

            w.Attribute("MultiSelect") = True
            WidgetManagement.ClearLastError()
            w.Attribute("SelectedItems") = New Integer() {0, 1, 1, 0}
            Assert.Equal(New Integer() {0, 1, 1, 0}, w.Attribute("SelectedItems"))
            Assert.Equal(Errors.Success, WidgetManagement.GetLastError())
            w.Attribute("SelectedItem") = 3
            Assert.Equal(Errors.WrongParamterType, WidgetManagement.GetLastError())
            Assert.Equal(New Integer() {0, 1, 1, 0}, w.Attribute("SelectedItems"))
        End Using
    End Sub

    <Fact>
    Public Sub TopItemScrollsAndRejectsOutOfRangeAndSensitiveDisables()
        Using f As New Form()
            Dim w As IWidget = MakeList(f)
            w.Attribute("Items") = Enumerable.Range(1, 30).Select(Function(i) "Item " & i).ToArray()
            w.Attribute("TopItem") = 10
            Assert.Equal(10, w.Attribute("TopItem"))
            w.Attribute("TopItem") = 30
            Assert.Equal(Errors.ValueOutOfRange, WidgetManagement.GetLastError())
            Assert.Equal(10, w.Attribute("TopItem"))
            w.Attribute("Sensitive") = False
            Assert.False(CType(w, Control).Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub ColoursBorderFontRowsAndColumnsShapeTheList()
        Using f As New Form()
            Dim w As IWidget = MakeList(f)
            Dim c As Control = CType(w, Control)
            w.Attribute("Background") = Color.Yellow
            w.Attribute("Pen") = Color.Blue
            Assert.Equal(Color.Yellow, c.BackColor)
            Assert.Equal(Color.Blue, c.ForeColor)
            w.Attribute("Border") = False
            Assert.Equal(BorderStyle.None, CType(w, ListBox).BorderStyle)
            w.Attribute("FONTS") = "Sans, 14, bold"
            Assert.Equal("Sans,14,BOLD", w.Attribute("FONTS"))
            Assert.True(c.Font.Bold)
            Dim h As Integer = c.Height
            w.Attribute("Rows") = 10
            Assert.Equal(10, w.Attribute("Rows"))
            Assert.True(c.Height > h)
            Dim wd As Integer = c.Width
            w.Attribute("Columns") = 30
            Assert.Equal(30, w.Attribute("Columns"))
            Assert.True(c.Width > wd)
        End Using
    End Sub

    <Fact>
    Public Sub APickLogsSelectionUnlessBuiltQuiet()
        Try
            Using f As New Form()
                Dim w As IWidget = MakeList(f)
                CType(w, ListBox).SelectedIndex = 1
                Assert.Equal(New String() {"main/list SELECTION"}, Events())
                w.Attribute("Items") = New String() {"X"}
                Assert.Empty(Events())
            End Using
            Using f As New Form()
                Dim w As IWidget = MakeList(f, False)
                CType(w, ListBox).SelectedIndex = 1
                Assert.Empty(Events())
            End Using
        Finally
            WidgetManagement.SysQueueEvents = False
        End Try
    End Sub

End Class
