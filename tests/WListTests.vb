''' <summary>
''' 008_WList: the LIST widget, created and driven through the system widget as the host does.
''' </summary>
Public Class WListTests

    ''' <summary>
    ''' Empties the shared queue into strings such as "name SELECTION". Once it returns, the queue
    ''' is empty.
    ''' </summary>
    Private Shared Function Events() As List(Of String)
        Dim l As New List(Of String)
        While WidgetManagement.SysQueuedEvents > 0
            l.Add(String.Join(" ", WidgetManagement.SysQueuedEvent()))
        End While
        Return l
    End Function

    ''' <summary>
    ''' A LIST holding One..Four in a PANEL, made through the system widget, which then addresses
    ''' it; events are queued and the last error is cleared.
    ''' </summary>
    Private Shared Function MakeList(ByRef s As WSystemWidget.WSystemWidget) As ListBox
        ' s is passed ByRef so the caller gets the system widget that now addresses the new list.
        s = StartTests.NewSystem()
        Dim top As String = StartTests.Unique("w")
        StartTests.Create(s, top, "PANEL")
        Dim lb As ListBox = CType(StartTests.Create(s, top & "/list", "LIST"), ListBox)
        s("Items") = New String() {"One", "Two", "Three", "Four"}
        WidgetManagement.SysQueueEvents = True
        ' Reading this property before the test acts lets later exact comparisons of Events() hold
        ' only what the test itself caused.
        Dim dummy As Long = WidgetManagement.SysFlushQueuedEvents
        WidgetManagement.ClearLastError()
        Return lb
    End Function

    Private Shared Sub Close(ByVal c As Control)
        WidgetManagement.SysQueueEvents = False
        c.FindForm().Close()
    End Sub

    <Fact>
    Public Sub ItemsReplaceTheListAndCount()
        Dim s As WSystemWidget.WSystemWidget = Nothing
        Dim lb As ListBox = MakeList(s)
        Assert.Equal(New String() {"One", "Two", "Three", "Four"}, s("Items"))
        ' Items replaces the list rather than appending to it. Reading ITEMS returns the same list
        ' as Items.
        s("Items") = New String() {"A", "B"}
        Assert.Equal(New String() {"A", "B"}, s("ITEMS"))
        Assert.Equal(2, s("ItemCount"))
        Assert.Equal(2, lb.Items.Count)
        Close(lb)
    End Sub

    <Fact>
    Public Sub MultiSelectAllowsSeveralPicksAndOffKeepsOne()
        Dim s As WSystemWidget.WSystemWidget = Nothing
        Dim lb As ListBox = MakeList(s)
        s("MultiSelect") = True
        lb.SetSelected(0, True)
        lb.SetSelected(2, True)
        Assert.Equal(2, lb.SelectedIndices.Count)
        s("MultiSelect") = False
        Assert.Equal(False, s("MultiSelect"))
        ' With MultiSelect off, each SetSelected replaces the previous pick, so two calls leave
        ' one.
        lb.SetSelected(1, True)
        lb.SetSelected(3, True)
        Assert.Equal(1, lb.SelectedIndices.Count)
        Close(lb)
    End Sub

    <Fact>
    Public Sub SelectionReadsBackAndWritesBackInBothModes()
        Dim s As WSystemWidget.WSystemWidget = Nothing
        Dim lb As ListBox = MakeList(s)
        lb.SelectedIndex = 2
        ' In single mode the index read from Selection can be written back unchanged, which
        ' restores index 2.
        Dim sel As IntegerOrIntegerArray = CType(s("Selection"), IntegerOrIntegerArray)
        Assert.Equal(2, sel.n)
        lb.SelectedIndex = 0
        s("Selection") = sel
        Assert.Equal(Errors.Success, WidgetManagement.GetLastError())
        Assert.Equal(2, lb.SelectedIndex)

        s("MultiSelect") = True
        lb.ClearSelected()
        lb.SetSelected(0, True)
        lb.SetSelected(3, True)
        sel = CType(s("Selection"), IntegerOrIntegerArray)
        ' With picks 0 and 3 among four items, the asserted multi-select reading is {1, 0, 0, 1},
        ' one entry per item. Writing it back reselects 0 and 3.
        Assert.Equal(New Integer() {1, 0, 0, 1}, sel.a)
        lb.ClearSelected()
        s("Selection") = sel
        Assert.Equal(Errors.Success, WidgetManagement.GetLastError())
        Assert.Equal(New Integer() {0, 3}, lb.SelectedIndices.Cast(Of Integer)().ToArray())
        Close(lb)
    End Sub

    <Fact>
    Public Sub SelectedItemAndSelectedItemsAreErrorsInTheWrongMode()
        Dim s As WSystemWidget.WSystemWidget = Nothing
        Dim lb As ListBox = MakeList(s)
        ' SelectedItem applies only in single mode and SelectedItems only in MultiSelect. The
        ' wrong one sets WrongParamterType, reads back 0 or an empty array, and a rejected write
        ' leaves the selection unchanged.
        s("SelectedItem") = 1
        Assert.Equal(1, s("SelectedItem"))
        Assert.Equal(Errors.Success, WidgetManagement.GetLastError())
        Assert.Empty(CType(s("SelectedItems"), Integer()))
        Assert.Equal(Errors.WrongParamterType, WidgetManagement.GetLastError())

        s("MultiSelect") = True
        WidgetManagement.ClearLastError()
        ' SelectedItems takes one 0 or 1 flag per item.
        s("SelectedItems") = New Integer() {0, 1, 1, 0}
        Assert.Equal(New Integer() {0, 1, 1, 0}, s("SelectedItems"))
        Assert.Equal(Errors.Success, WidgetManagement.GetLastError())
        Assert.Equal(0, s("SelectedItem"))
        Assert.Equal(Errors.WrongParamterType, WidgetManagement.GetLastError())
        WidgetManagement.ClearLastError()
        s("SelectedItem") = 3
        Assert.Equal(Errors.WrongParamterType, WidgetManagement.GetLastError())
        Assert.Equal(New Integer() {0, 1, 1, 0}, s("SelectedItems"))
        Close(lb)
    End Sub

    <Fact>
    Public Sub TopItemScrollsAndRejectsOutOfRangeAndSensitiveDisables()
        Dim s As WSystemWidget.WSystemWidget = Nothing
        Dim lb As ListBox = MakeList(s)
        s("Items") = Enumerable.Range(1, 30).Select(Function(i) "Item " & i).ToArray()
        s("TopItem") = 10
        Assert.Equal(10, s("TopItem"))
        ' With 30 items the last index is 29, so 30 is ValueOutOfRange and TopItem stays 10.
        s("TopItem") = 30
        Assert.Equal(Errors.ValueOutOfRange, WidgetManagement.GetLastError())
        Assert.Equal(10, s("TopItem"))
        s("Sensitive") = False
        Assert.False(lb.Enabled)
        Close(lb)
    End Sub

    <Fact>
    Public Sub ColoursBorderFontRowsAndColumnsShapeTheList()
        Dim s As WSystemWidget.WSystemWidget = Nothing
        Dim lb As ListBox = MakeList(s)
        s("Background") = Color.Yellow
        s("Pen") = Color.Blue
        Assert.Equal(Color.Yellow, lb.BackColor)
        Assert.Equal(Color.Blue, lb.ForeColor)
        s("Border") = False
        Assert.Equal(BorderStyle.None, lb.BorderStyle)
        ' Read-back drops the spaces and upper-cases the style, giving "Sans,14,BOLD".
        s("FONTS") = "Sans, 14, bold"
        Assert.Equal("Sans,14,BOLD", s("FONTS"))
        Assert.True(lb.Font.Bold)
        Dim h As Integer = lb.Height
        ' Rows and Columns only have to enlarge the list. No exact pixel sizes are asserted.
        s("Rows") = 10
        Assert.Equal(10, s("Rows"))
        Assert.True(lb.Height > h)
        Dim wd As Integer = lb.Width
        s("Columns") = 30
        Assert.Equal(30, s("Columns"))
        Assert.True(lb.Width > wd)
        Close(lb)
    End Sub

    <Fact>
    Public Sub APickLogsSelectionUnlessBuiltQuiet()
        Dim s As WSystemWidget.WSystemWidget = Nothing
        Dim lb As ListBox = MakeList(s)
        lb.SelectedIndex = 1
        ' A pick logs SELECTION, but replacing Items logs nothing.
        Assert.Equal(New String() {lb.Name & " SELECTION"}, Events())
        s("Items") = New String() {"X"}
        Assert.Empty(Events())
        ' A WList built with False logs no SELECTION when its SelectedIndex changes. Here it is
        ' added to the same parent and initialised before its items are set.
        Dim quiet As New WList.WList(False)
        lb.Parent.Controls.Add(quiet)
        quiet.Initialize()
        quiet.Items = New String() {"A", "B"}
        quiet.SelectedIndex = 1
        Assert.Empty(Events())
        ' Closing the form also takes the quiet list, which sits on the same parent.
        Close(lb)
    End Sub

End Class
