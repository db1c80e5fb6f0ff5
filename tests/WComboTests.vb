Imports System.Reflection

''' <summary>
''' 024_WCombo: the COMBO widget, created and driven through the system widget as the host does.
''' </summary>
Public Class WComboTests

    ''' <summary>
    ''' Drains the queue. Each queued event's parts are joined with spaces, e.g. "name SELECTION",
    ''' and the loop ends when SysQueuedEvents reaches 0, so a second call right after returns an
    ''' empty list.
    ''' </summary>
    Private Shared Function Events() As List(Of String)
        Dim l As New List(Of String)
        While WidgetManagement.SysQueuedEvents > 0
            l.Add(String.Join(" ", WidgetManagement.SysQueuedEvent()))
        End While
        Return l
    End Function

    ''' <summary>Calls a protected event raiser (OnKeyPress, OnDrawItem, ...) as a user's input would.</summary>
    Private Shared Sub Raise(ByVal c As Control, ByVal raiser As String, ByVal e As EventArgs)
        ' Looks the raiser up by name and by the exact runtime type of e, including non-public
        ' members. Invoke then runs the most derived override on c. If no method matches,
        ' GetMethod returns Nothing and the call throws.
        c.GetType().GetMethod(raiser, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public, Nothing, New Type() {e.GetType()}, Nothing).Invoke(c, New Object() {e})
    End Sub

    ''' <summary>
    ''' A COMBO holding One..Four in a PANEL, made through the system widget, which then addresses
    ''' it; events are queued and the last error is cleared.
    ''' </summary>
    Private Shared Function MakeCombo(ByRef s As WSystemWidget.WSystemWidget) As ComboBox
        ' s is passed ByRef so the caller gets the system widget that now addresses the new combo.
        s = StartTests.NewSystem()
        Dim top As String = StartTests.Unique("w")
        StartTests.Create(s, top, "PANEL")
        Dim cb As ComboBox = CType(StartTests.Create(s, top & "/combo", "COMBO"), ComboBox)
        ' The items go through the system widget, not the ComboBox, the same way the host sets
        ' them.
        s("Items") = New String() {"One", "Two", "Three", "Four"}
        WidgetManagement.SysQueueEvents = True
        ' Reading this property before the test acts lets later exact comparisons of Events() hold
        ' only what the test itself caused.
        Dim dummy As Long = WidgetManagement.SysFlushQueuedEvents
        ' The last error is shared state, so each test starts from a cleared value.
        WidgetManagement.ClearLastError()
        Return cb
    End Function

    Private Shared Sub Close(ByVal c As Control)
        ' Queuing is switched off before the form closes, so the shared setting does not carry
        ' into the next test.
        WidgetManagement.SysQueueEvents = False
        c.FindForm().Close()
    End Sub

    <Fact>
    Public Sub ItemsCountAndTextFollowThePick()
        Dim s As WSystemWidget.WSystemWidget = Nothing
        Dim cb As ComboBox = MakeCombo(s)
        Assert.Equal(New String() {"One", "Two", "Three", "Four"}, s("Items"))
        Assert.Equal(4, s("ItemCount"))
        ' Selection is zero-based, so 2 picks the third item, Three.
        s("Selection") = 2
        Assert.Equal("Three", s("Text"))
        ' By default the combo is editable, so Text accepts a value that is not in the list.
        s("Text") = "typed"
        Assert.Equal("typed", s("Text"))
        Close(cb)
    End Sub

    <Fact>
    Public Sub SelectionMinusOneClearsAndOutOfRangeIsAnError()
        Dim s As WSystemWidget.WSystemWidget = Nothing
        Dim cb As ComboBox = MakeCombo(s)
        s("Selection") = 1
        Assert.Equal(1, s("Selection"))
        ' With four items the valid indexes are 0 to 3. Writing 4 reports ValueOutOfRange and
        ' keeps the current 1.
        s("Selection") = 4
        Assert.Equal(Errors.ValueOutOfRange, WidgetManagement.GetLastError())
        Assert.Equal(1, s("Selection"))
        WidgetManagement.ClearLastError()
        ' -1 is accepted below zero: it clears the pick and leaves the error at Success.
        s("Selection") = -1
        Assert.Equal(-1, s("Selection"))
        Assert.Equal(Errors.Success, WidgetManagement.GetLastError())
        Close(cb)
    End Sub

    <Fact>
    Public Sub ShowListOpensTheList()
        Dim s As WSystemWidget.WSystemWidget = Nothing
        Dim cb As ComboBox = MakeCombo(s)
        s("ShowList") = True
        ' DoEvents lets the drop-down change be processed before DroppedDown is read.
        Application.DoEvents()
        Assert.True(cb.DroppedDown)
        s("ShowList") = False
        Application.DoEvents()
        Assert.False(cb.DroppedDown)
        Close(cb)
    End Sub

    <Fact>
    Public Sub RowsSizeTheListAndColumnsTheWidth()
        Dim s As WSystemWidget.WSystemWidget = Nothing
        Dim cb As ComboBox = MakeCombo(s)
        s("Rows") = 3
        ' The drop-down height is rows times item height. For example, 3 rows of 15-pixel items
        ' give 45.
        Assert.Equal(3 * cb.ItemHeight, cb.DropDownHeight)
        Assert.Equal(3, s("Rows"))
        Dim wd As Integer = cb.Width
        ' Columns only has to widen the box. No exact width per column is asserted.
        s("Columns") = 30
        Assert.Equal(30, s("Columns"))
        Assert.True(cb.Width > wd)
        Close(cb)
    End Sub

    <Fact>
    Public Sub EditableAndDropDownButtonChooseTheThreeStyles()
        Dim s As WSystemWidget.WSystemWidget = Nothing
        Dim cb As ComboBox = MakeCombo(s)
        ' Both Editable and DropDownButton on gives DropDown. Editable off with the button gives
        ' DropDownList, and both off gives Simple.
        Assert.Equal(ComboBoxStyle.DropDown, cb.DropDownStyle)
        Assert.Equal(True, s("Editable"))
        Assert.Equal(True, s("DropDownButton"))
        s("Editable") = False
        Assert.Equal(ComboBoxStyle.DropDownList, cb.DropDownStyle)
        s("DropDownButton") = False
        Assert.Equal(ComboBoxStyle.Simple, cb.DropDownStyle)
        ' Turning the button back on gives DropDownList again, because Editable is still off.
        s("DropDownButton") = True
        Assert.Equal(ComboBoxStyle.DropDownList, cb.DropDownStyle)
        Close(cb)
    End Sub

    <Fact>
    Public Sub ScrollbarIsAppliedWhenTheListOpens()
        Dim s As WSystemWidget.WSystemWidget = Nothing
        Dim cb As ComboBox = MakeCombo(s)
        For Each shown As Boolean In {True, False}
            s("Scrollbar") = shown
            ' The list is opened after each Scrollbar change, and the value is read back while it
            ' is open, for both True and False.
            s("ShowList") = True
            Application.DoEvents()
            Assert.True(cb.DroppedDown)
            Assert.Equal(shown, s("Scrollbar"))
            s("ShowList") = False
        Next
        Close(cb)
    End Sub

    <Fact>
    Public Sub ListColoursPaintItemsAndSelectedItemsKeepSelectionColours()
        Dim s As WSystemWidget.WSystemWidget = Nothing
        Dim cb As ComboBox = MakeCombo(s)
        s("ListBackground") = Color.Yellow
        s("ListPen") = Color.Blue
        Using bmp As New Bitmap(100, 40), g As Graphics = Graphics.FromImage(bmp)
            ' Item 0 unselected and item 1 selected are drawn into an off-screen bitmap. x=90,
            ' y=10 and y=30 fall inside the two 20-pixel rows.
            Raise(cb, "OnDrawItem", New DrawItemEventArgs(g, cb.Font, New Rectangle(0, 0, 100, 20), 0, DrawItemState.None, Color.Black, Color.White))
            Raise(cb, "OnDrawItem", New DrawItemEventArgs(g, cb.Font, New Rectangle(0, 20, 100, 20), 1, DrawItemState.Selected Or DrawItemState.Focus, Color.White, Color.Navy))
            ' The plain row takes ListBackground. The selected row keeps the Navy back colour from
            ' its DrawItemEventArgs.
            Assert.Equal(Color.Yellow.ToArgb(), bmp.GetPixel(90, 10).ToArgb())
            Assert.Equal(Color.Navy.ToArgb(), bmp.GetPixel(90, 30).ToArgb())
        End Using
        Close(cb)
    End Sub

    <Fact>
    Public Sub PenBackgroundBorderSensitiveAndFontApply()
        Dim s As WSystemWidget.WSystemWidget = Nothing
        Dim cb As ComboBox = MakeCombo(s)
        s("Pen") = Color.Red
        s("Background") = Color.Green
        Assert.Equal(Color.Red, cb.ForeColor)
        Assert.Equal(Color.Green, cb.BackColor)
        ' Border off shows as FlatStyle.Flat and reads back False.
        s("Border") = False
        Assert.Equal(FlatStyle.Flat, cb.FlatStyle)
        Assert.Equal(False, s("Border"))
        s("Sensitive") = False
        Assert.False(cb.Enabled)
        s("FONTS") = "Sans, 16, italic"
        ' FONTS is normalised on read-back: "Sans, 16, italic" loses its spaces and the style is
        ' upper-cased.
        Assert.Equal("Sans,16,ITALIC", s("FONTS"))
        Assert.True(cb.Font.Italic)
        Close(cb)
    End Sub

    <Fact>
    Public Sub PickKeystrokeAndReturnAreLogged()
        Dim s As WSystemWidget.WSystemWidget = Nothing
        Dim cb As ComboBox = MakeCombo(s)
        s("Selection") = 3
        ' Each key press logs KEYSTROKE, Enter included, and the Enter key-up logs RETURN. With
        ' the earlier pick this queues four events in that order.
        Raise(cb, "OnKeyPress", New KeyPressEventArgs("a"c))
        Raise(cb, "OnKeyPress", New KeyPressEventArgs(ChrW(13)))
        Raise(cb, "OnKeyUp", New KeyEventArgs(Keys.Enter))
        Dim n As String = cb.Name
        Assert.Equal(New String() {n & " SELECTION", n & " KEYSTROKE", n & " KEYSTROKE", n & " RETURN"}, Events())
        Close(cb)
    End Sub

End Class
