Imports System.IO

''' <summary>
''' The system widget (021), and Panel (001) and PushButton (022), driven as the host drives them.
''' </summary>
Public Class StartTests

    ''' <summary>
    ''' A system widget attached to the host's client window, as the host example makes it.
    ''' </summary>
    Friend Shared Function NewSystem() As WSystemWidget.WSystemWidget
        ' Each test takes its own system widget from here, and the counts it later reads
        ' (*Widgets, *WidgetNames) cover only what was created through that one.
        Dim s As New WSystemWidget.WSystemWidget()
        ' Attaching to the host's client window gives layout coordinates their reference point;
        ' the layout test converts positions out of this window's client area.
        s.AddToParent(WidgetManagement.GetClientWindow())
        Return s
    End Function

    ''' <summary>
    ''' Creates a widget under a fully qualified name, selects it, and returns it.
    ''' </summary>
    Friend Shared Function Create(ByVal s As WSystemWidget.WSystemWidget, ByVal name As String, ByVal expression As String) As Control
        ' The name must be set before *Create, which otherwise reports UndefinedWidget. It is set
        ' again afterwards so the new widget becomes the selected one that plain attribute names
        ' address.
        s("*Name") = name
        s("*Create") = expression
        s("*Name") = name
        Return Find(name)
    End Function

    Friend Shared Function Find(ByVal name As String) As Control
        ' Pumps pending messages so windows opened by the create are listed in OpenForms before
        ' the search.
        Application.DoEvents()
        For Each f As Form In Application.OpenForms
            ' Controls are found by their Name, which holds the full slash-separated path, such as
            ' a top name followed by "/ok". The recursive search reaches children nested in
            ' panels, and the first match of the first form wins.
            Dim found() As Control = f.Controls.Find(name, True)
            If found.Length > 0 Then Return found(0)
        Next
        ' Nothing when no open form holds a control of that name, so a caller that dereferences
        ' the result fails there.
        Return Nothing
    End Function

    Friend Shared Function Unique(ByVal prefix As String) As String
        ' The prefix is followed by eight hex digits of a new GUID. Top-level names must differ
        ' between tests because creating a name that already exists is reported as InvalidValue.
        Return prefix & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    ''' <summary>
    ''' The events ("widget event") that the action logs.
    ''' </summary>
    Friend Shared Function Events(ByVal action As Action) As List(Of String)
        Dim seen As New List(Of String)
        ' Each entry is the widget name and the event name joined by one space; the middle
        ' argument is ignored.
        Dim handler As WidgetManagement.EventLoggedEventHandler = Sub(w, n, e) seen.Add(w & " " & e)
        AddHandler WidgetManagement.EventLogged, handler
        ' The handler is removed even when the action throws, so later events never land in this
        ' list.
        Try
            action()
        Finally
            RemoveHandler WidgetManagement.EventLogged, handler
        End Try
        Return seen
    End Function

    <Fact>
    Public Sub CreateOpensAWindowAndChildrenGoUnderTheirParent()
        Dim s = NewSystem()
        Dim top As String = Unique("w")
        Dim panel As Control = Create(s, top, "PANEL")
        ' A top-level panel is placed in its own ContainedForm window, which is already visible
        ' after the create.
        Assert.IsType(Of WidgetControl.ContainedForm)(panel.Parent)
        Assert.True(panel.Parent.Visible)
        Dim button As Control = Create(s, top & "/ok", "PUSH BUTTON")
        ' The path before the last slash names the parent, so ".../ok" goes into the panel, not
        ' directly into the window.
        Assert.Same(panel, button.Parent)
        Assert.Equal(2, s("*Widgets"))
        ' *Widgets counts the two creates, and *WidgetNames lists the names in the order they were
        ' created.
        Assert.Equal(New String() {top, top & "/ok"}, CType(s("*WidgetNames"), String()))
        panel.FindForm().Close()
    End Sub

    <Fact>
    Public Sub CreateReportsEmptyExpressionMissingNameAndDuplicate()
        Dim s = NewSystem()
        ' The last error is kept between calls until cleared, so it is reset before reading what
        ' the next write reports.
        WidgetManagement.ClearLastError()
        s("*Create") = "PANEL"
        Assert.Equal(Errors.UndefinedWidget, WidgetManagement.GetLastError())
        s("*Name") = Unique("w")
        ' With a name set, an empty type expression fails the same way as the unknown type further
        ' down: CannotLoadObjectFile.
        s("*Create") = ""
        Assert.Equal(Errors.CannotLoadObjectFile, WidgetManagement.GetLastError())
        WidgetManagement.ClearLastError()
        s("*Create") = "PANEL"
        Assert.Equal(Errors.Success, WidgetManagement.GetLastError())
        s("*Create") = "PANEL"
        Assert.Equal(Errors.InvalidValue, WidgetManagement.GetLastError())
        s("*Name") = Unique("w")
        s("*Create") = "NO SUCH WIDGET"
        Assert.Equal(Errors.CannotLoadObjectFile, WidgetManagement.GetLastError())
    End Sub

    <Fact>
    Public Sub LoadBuildsWindowsAndWidgetsFromALayoutFile()
        ' A layout record is a WIDGET line with length-prefixed strings (5:PANEL is "PANEL"), then
        ' the parent's index in file order (-1 for top level), x, y, width, height and a visible
        ' flag. Attribute lines follow up to 4::END. String values carry a length prefix; numbers
        ' and booleans do not. 6:Labels3 gives a count of three length-prefixed items.
        Dim file As String = Path.GetTempFileName()
        IO.File.WriteAllLines(file, {
            "WIDGET 5:PANEL4:main -1 100 100 300 200 1",
            "5:Title6:Loaded", "6:Border0", "16:ScrollWidthUnits7",
            "4::END",
            "WIDGET 10:PUSHBUTTON2:ok 0 110 140 100 30 0",
            "6:Labels3 1:A 1:B 1:C", "6:States3", "5:FONTS9:Sans,14.5",
            "4::END"})
        Dim s = NewSystem()
        WidgetManagement.ClearLastError()
        s("*Load") = file
        IO.File.Delete(file)
        Assert.Equal(Errors.Success, WidgetManagement.GetLastError())
        s("*Name") = "main"
        Assert.Equal("Loaded", s("Title"))
        Assert.Equal(False, s("Border"))
        Assert.Equal(7, s("ScrollWidthUnits"))
        ' The layout's width of 300 reads back from the panel as 302.
        Assert.Equal(302, s("Width"))
        s("*Name") = "main/ok"
        Assert.Equal(New String() {"A", "B", "C"}, CType(s("Labels"), String()))
        Assert.Equal("Sans,14.5", s("FONTS"))
        Assert.Equal(100, s("Width"))
        Assert.Equal(30, s("Height"))
        ' The button's record ends in 0, so it is created hidden.
        Assert.Equal(False, s("Visible"))
        Dim c As Control = Find("main/ok")
        ' Layout x and y are positions in the host's client window. Point (110, 140) is taken to
        ' screen coordinates and then into the parent panel's client area to get the expected
        ' Location.
        Assert.Equal(c.Parent.PointToClient(WidgetManagement.GetClientWindow().PointToScreen(New Point(110, 140))), c.Location)
        c.FindForm().Close()

        s("*Load") = file
        Assert.Equal(Errors.FileOrPathNotFound, WidgetManagement.GetLastError())
        ' A pulldown menu moves up the children of its own window only.
        IO.File.WriteAllLines(file, {
            "WIDGET 5:PANEL3:mw1 -1 100 100 300 200 1", "4::END",
            "WIDGET 13:PULLDOWN MENU4:file 0 0 0 50 20 1", "4::END",
            "WIDGET 5:PANEL3:mw2 -1 500 100 300 200 1", "4::END",
            "WIDGET 10:PUSHBUTTON2:ok 2 510 150 100 30 1", "4::END"})
        s("*Load") = file
        IO.File.Delete(file)
        ' Parent index 2 is the third record, mw2, so the button becomes "mw2/ok". It keeps its
        ' layout position even though mw1 carries a pulldown menu.
        c = Find("mw2/ok")
        Assert.Equal(c.Parent.PointToClient(WidgetManagement.GetClientWindow().PointToScreen(New Point(510, 150))), c.Location)
        c.FindForm().Close()
        Find("mw1").FindForm().Close()
    End Sub

    <Fact>
    Public Sub AFailedCreateLeavesLaterCreatesWorking()
        Dim s = NewSystem()
        s("*Name") = Unique("w")
        s("*Create") = "NO SUCH WIDGET"
        Dim top As String = Unique("w")
        ' Created after the failed create, the panel still gets a visible window and takes a
        ' child, and *Widgets counts only the two successful creates.
        Dim panel As Control = Create(s, top, "PANEL")
        Assert.True(panel.FindForm().Visible)
        Assert.Same(panel, Create(s, top & "/ok", "PUSHBUTTON").Parent)
        Assert.Equal(2, s("*Widgets"))
        panel.FindForm().Close()
    End Sub

    <Fact>
    Public Sub ALayoutLineOfAnUnknownTypeFailsAlone()
        Dim file As String = Path.GetTempFileName()
        ' The middle record has an unknown type, and its Title line goes with it without an error
        ' of its own. The button record after it still loads as the second widget.
        IO.File.WriteAllLines(file, {
            "WIDGET 5:PANEL4:main -1 100 100 300 200 1", "4::END",
            "WIDGET 6:NOSUCH1:x 0 110 110 50 20 1", "5:Title1:x", "4::END",
            "WIDGET 10:PUSHBUTTON2:ok 0 110 140 100 30 1", "4::END"})
        Dim s = NewSystem()
        Dim reported As New List(Of Errors)
        ' Collecting ErrorReported shows each error the load reports, not just the last one.
        Dim handler As WidgetManagement.ErrorReportedEventHandler = Sub(e) reported.Add(e)
        AddHandler WidgetManagement.ErrorReported, handler
        s("*Load") = file
        RemoveHandler WidgetManagement.ErrorReported, handler
        IO.File.Delete(file)
        Assert.Equal({Errors.CannotLoadObjectFile}, reported.ToArray())
        Assert.Equal(New String() {"main", "main/ok"}, CType(s("*WidgetNames"), String()))
        Find("main/ok").FindForm().Close()
        ' A value that does not parse for its attribute stops the load with an error.
        Dim top As String = Unique("m")
        ' The name's length prefix is computed from top, nine characters for "m" plus eight hex
        ' digits. The Width value "wide" is not a number.
        IO.File.WriteAllLines(file, {"WIDGET 5:PANEL" & top.Length & ":" & top & " -1 100 100 300 200 1", "5:Widthwide", "4::END"})
        reported.Clear()
        AddHandler WidgetManagement.ErrorReported, handler
        s("*Load") = file
        RemoveHandler WidgetManagement.ErrorReported, handler
        IO.File.Delete(file)
        ' The unparsable Width is reported as ImproperFileType, yet the panel was created, as Find
        ' shows.
        Assert.Equal({Errors.ImproperFileType}, reported.ToArray())
        Find(top).FindForm().Close()
    End Sub

    <Fact>
    Public Sub AttributesGoToTheSelectedWidgetAndStarAddressesTheSystemWidget()
        Dim s = NewSystem()
        Dim top As String = Unique("w")
        Dim panel As Control = Create(s, top, "PANEL")
        ' Title has no leading star, so it goes to the selected panel and sets its window's
        ' caption.
        s("Title") = "Forwarded"
        Assert.Equal("Forwarded", panel.FindForm().Text)
        Assert.Equal(top, s("*Name"))
        Assert.Equal(GetType(String), s.AttributeType("Title"))
        ' Star names address the system widget, and *Title is not one of its attributes.
        Assert.False(s.HasAttribute("*Title"))
        panel.FindForm().Close()
    End Sub

    <Fact>
    Public Sub QueuedEventsAreFilteredReadAndFlushed()
        Dim s = NewSystem()
        Dim top As String = Unique("w")
        Dim button As Control = Create(s, top & "b", "PANEL")
        ' With queueing on, events are kept in the system widget's queue and read through the star
        ' attributes below.
        s("*QueueEvents") = True
        Try
            ' Flushing first drops anything queued earlier, so the counts below start from an
            ' empty queue; the returned count is not checked.
            Dim flushed = s("*FlushQueuedEvents")
            ' Set before the button exists, so from here on only ACTIVATED events are queued.
            s("*EventNamefilter") = "ACTIVATED"
            Dim b As Control = Create(s, top & "b/ok", "PUSHBUTTON")
            CType(b, Button).PerformClick()
            s("*EventNamefilter") = ""
            Assert.Equal(1L, s("*QueuedEvents"))
            ' Reading *QueuedEvent returns the widget path and event name and takes the entry off
            ' the queue. That is why the count is 0 after the next click, which the widget filter
            ' keeps out.
            Assert.Equal(New String() {top & "b/ok", "ACTIVATED"}, CType(s("*QueuedEvent"), String()))
            s("*EventWidgetfilter") = "nobody"
            CType(b, Button).PerformClick()
            Assert.Equal(0L, s("*QueuedEvents"))
            s("*EventWidgetfilter") = ""
            CType(b, Button).PerformClick()
            ' Flushing returns how many entries it dropped: here, the one click made with both
            ' filters cleared.
            Assert.Equal(1L, s("*FlushQueuedEvents"))
        Finally
            ' The filters and queueing are turned off even when an assertion fails, and then the
            ' window is closed.
            s("*EventNamefilter") = ""
            s("*EventWidgetfilter") = ""
            s("*QueueEvents") = False
            button.FindForm().Close()
        End Try
    End Sub

    <Fact>
    Public Sub PanelTakesBackgroundBorderAndBitmapAndReportsAMissingFile()
        Dim s = NewSystem()
        Dim panel As Control = Create(s, Unique("w"), "PANEL")
        s("Background") = Color.Red
        s("Border") = False
        Assert.Equal(Color.Red, panel.BackColor)
        Assert.Equal(BorderStyle.None, CType(panel, Panel).BorderStyle)
        Dim bmp As String = Path.GetTempFileName() & ".bmp"
        Using b As New Bitmap(4, 4)
            b.Save(bmp, Imaging.ImageFormat.Bmp)
        End Using
        s("BackgroundBitmap") = bmp
        Assert.NotNull(panel.BackgroundImage)
        WidgetManagement.ClearLastError()
        s("BackgroundBitmap") = bmp & ".missing"
        ' A missing bitmap file reports error 56 and leaves BackgroundBitmap at the previous path.
        Assert.Equal(CType(56, Errors), WidgetManagement.GetLastError())
        Assert.Equal(bmp, s("BackgroundBitmap"))
        panel.FindForm().Close()
        IO.File.Delete(bmp)
    End Sub

    <Fact>
    Public Sub ScrollablePanelScrollsInUnitsAndRejectsBadValues()
        Dim s = NewSystem()
        Dim panel As Control = Create(s, Unique("w"), "PANEL")
        ' With SizeControl set to SCROLLABLE, ScrollWidthUnits is set to 10 before the scroll
        ' width and height of 99.
        s("SizeControl") = "SCROLLABLE"
        s("ScrollWidthUnits") = 10
        s("ScrollWidth") = 99
        s("ScrollHeight") = 99
        Application.DoEvents()
        ' A negative origin such as -5 is kept and reads back. A positive one such as 3 is
        ' rejected with ValueOutOfRange.
        s("ScrollXOrigin") = -5
        Assert.Equal(-5, s("ScrollXOrigin"))
        WidgetManagement.ClearLastError()
        s("ScrollXOrigin") = 3
        Assert.Equal(Errors.ValueOutOfRange, WidgetManagement.GetLastError())
        ' An unknown SizeControl keyword reports InvalidValue, and SCROLLABLE stays.
        s("SizeControl") = "SIDEWAYS"
        Assert.Equal(Errors.InvalidValue, WidgetManagement.GetLastError())
        Assert.Equal("SCROLLABLE", s("SizeControl"))
        panel.FindForm().Close()
    End Sub

    <Fact>
    Public Sub ResizeChildrenScalesFromThePanelsOwnSize()
        Dim s = NewSystem()
        Dim top As String = Unique("w")
        Create(s, top, "PANEL")
        Dim inner As Control = Create(s, top & "/inner", "PANEL")
        Dim child As Control = Create(s, top & "/inner/c", "PANEL")
        ' The inner panel is 200 wide before RESIZE CHILDREN is chosen, so 200 is the size later
        ' changes scale from.
        inner.Size = New Size(200, 100)
        child.Bounds = New Rectangle(40, 10, 60, 20)
        s("*Name") = top & "/inner"
        s("SizeControl") = "RESIZE CHILDREN"
        ' Doubling the width from 200 to 400 doubles the child's x and width (40 to 80, 60 to
        ' 120). The height stays 100, so y 10 and height 20 are unchanged.
        Dim seen = Events(Sub() inner.Width = 400)
        Assert.Equal(New Rectangle(80, 10, 120, 20), child.Bounds)
        Assert.Contains(top & "/inner RESIZED", seen)
        seen = Events(Sub() inner.Refresh())
        Assert.Contains(top & "/inner REPAINT", seen)
        inner.FindForm().Close()
    End Sub

    <Fact>
    Public Sub Level0PanelCarriesTheWindowAttributes()
        Dim s = NewSystem()
        Dim panel As Control = Create(s, Unique("w"), "PANEL")
        ' A level-0 panel's window is a WidgetForm, and the window attributes set on the panel go
        ' to it.
        Dim f As WidgetForm = CType(panel.FindForm(), WidgetForm)
        s("Title") = "Level 0"
        s("Resizable") = False
        s("Movable") = False
        s("SystemMenu") = New String() {"Open", "Close"}
        s("Closeable") = True
        Assert.Equal("Level 0", f.Text)
        Assert.Equal(FormBorderStyle.FixedSingle, f.FormBorderStyle)
        Assert.False(f.Movable)
        Assert.Equal(2, s("SystemMenuCount"))
        Assert.True(CBool(s("Closeable")))
        f.Close()
    End Sub

    <Fact>
    Public Sub ASystemMenuChoiceReachesTheHostAsAnEventOfTheWindowsWidget()
        Dim s = NewSystem()
        Dim top As String = Unique("w")
        Dim f As Form = Create(s, top, "PANEL").FindForm()
        s("SystemMenu") = New String() {"Open", "Move"}
        ' The menu is a non-public property of WidgetForm, read by reflection.
        Dim menu = CType(GetType(WidgetForm).GetProperty("m_contextMenuStrip", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f), ContextMenuStrip)
        ' OnItemClicked is protected on ToolStrip, so it is invoked by reflection to choose the
        ' second entry, "Move", as a click would.
        Dim seen = Events(Sub() GetType(ToolStrip).GetMethod("OnItemClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(menu, New Object() {New ToolStripItemClickedEventArgs(menu.Items(1))}))
        Assert.Equal({top & " SYSTEM MENU"}, seen.ToArray())
        ' SystemMenuEvent holds the zero-based index of the chosen entry: 1 for "Move".
        Assert.Equal(1, s("SystemMenuEvent"))
        f.Close()
    End Sub

    ''' <summary>
    ''' These libX11 calls are used only by RequestClose to reach the form's X window directly. A VB
    ''' Long is 64 bits, matching Xlib's long on 64-bit Linux.
    ''' </summary>
    <Runtime.InteropServices.DllImport("libX11.so.6")>
    Private Shared Function XOpenDisplay(ByVal name As IntPtr) As IntPtr
    End Function
    <Runtime.InteropServices.DllImport("libX11.so.6")>
    Private Shared Function XInternAtom(ByVal display As IntPtr, ByVal name As String, ByVal onlyIfExists As Boolean) As Long
    End Function
    <Runtime.InteropServices.DllImport("libX11.so.6")>
    Private Shared Function XSendEvent(ByVal display As IntPtr, ByVal window As IntPtr, ByVal propagate As Boolean, ByVal mask As Long, ByVal xevent() As Long) As Integer
    End Function
    <Runtime.InteropServices.DllImport("libX11.so.6")>
    Private Shared Function XCloseDisplay(ByVal display As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' Sends the form a window manager's close request (a WM_DELETE_WINDOW client message).
    ''' </summary>
    Private Shared Sub RequestClose(ByVal f As Form)
        Dim display As IntPtr = XOpenDisplay(IntPtr.Zero)
        ' XClientMessageEvent on 64 bits: type, serial, send_event, display, window, message_type,
        ' format, data.l(0..4), in an XEvent of 24 longs.
        Dim xevent(23) As Long
        ' 33 is the X ClientMessage event type. Serial, send_event and display stay 0.
        xevent(0) = 33
        xevent(4) = f.Handle.ToInt64()
        ' Message type WM_PROTOCOLS with data.l(0) set to WM_DELETE_WINDOW is what a window
        ' manager sends when a user asks to close a window; format 32 has the data read as longs.
        xevent(5) = XInternAtom(display, "WM_PROTOCOLS", False)
        xevent(6) = 32
        xevent(7) = XInternAtom(display, "WM_DELETE_WINDOW", False)
        ' With event mask 0 and no propagation, the event goes to the client that created the
        ' window.
        XSendEvent(display, f.Handle, False, 0, xevent)
        XCloseDisplay(display)
        ' About 200 ms of waiting and pumping lets the event return through the X server and reach
        ' the form before the caller checks the log.
        For i As Integer = 1 To 5
            Threading.Thread.Sleep(40)
            Application.DoEvents()
        Next
    End Sub

    <Fact>
    Public Sub ACloseRequestNotifiesOnlyWhenCloseableAndTheWindowStays()
        Dim s = NewSystem()
        Dim top As String = Unique("w")
        Dim f As Form = Create(s, top, "PANEL").FindForm()
        s("Closeable") = True
        ' With Closeable on, a close request is logged once as CLOSE for the panel; with it off,
        ' the request raises no event.
        Assert.Equal({top & " CLOSE"}, Events(Sub() RequestClose(f)).ToArray())
        s("Closeable") = False
        Assert.Empty(Events(Sub() RequestClose(f)))
        s("Title") = "Still here"
        ' Neither request closed the window: it stays visible and its widget still answers
        ' attributes, while a close from code does dispose it.
        Assert.True(f.Visible)
        Assert.Equal("Still here", s("Title"))
        f.Close()
        Assert.True(f.IsDisposed)
    End Sub

    <Fact>
    Public Sub PushButtonClickLogsActivatedAndStepsThroughItsLabels()
        Dim s = NewSystem()
        Dim top As String = Unique("w")
        Create(s, top, "PANEL")
        Dim b As Control = Create(s, top & "/ok", "PUSHBUTTON")
        ' States is set before State so that State 1 is in range. Labels then gives one label per
        ' state, and Label reads the current one, "B".
        s("States") = 3
        s("State") = 1
        s("Labels") = New String() {"A", "B", "C"}
        Assert.Equal(New String() {"A", "B", "C"}, CType(s("Labels"), String()))
        Assert.Equal("B", s("Label"))
        ' A click logs ACTIVATED and moves from state 1 to 2, showing "C". The next click wraps
        ' from 2 back to 0, showing "A".
        Dim seen = Events(Sub() CType(b, Button).PerformClick())
        Assert.Equal({top & "/ok ACTIVATED"}, seen.ToArray())
        Assert.Equal(2, s("State"))
        Assert.Equal("C", b.Text)
        CType(b, Button).PerformClick()
        Assert.Equal("A", s("Label"))
        ' Setting Label replaces the label of the current state, here state 0.
        s("Label") = "Go"
        Assert.Equal("Go", s("Label"))
        WidgetManagement.ClearLastError()
        s("State") = 9
        Assert.Equal(Errors.ValueOutOfRange, WidgetManagement.GetLastError())
        ' Fewer states than the current one take the button back to its first state.
        s("State") = 2
        ' Cutting States from 3 to 2 while in state 2 resets State to 0 and cuts Labels to two
        ' entries. Setting Label then replaces "Go" in the first entry.
        s("States") = 2
        Assert.Equal(0, s("State"))
        s("Label") = "Stop"
        Assert.Equal(New String() {"Stop", "B"}, CType(s("Labels"), String()))
        b.FindForm().Close()
    End Sub

    <Fact>
    Public Sub PushButtonPaintsItsPenAndGreysWhenInsensitive()
        Dim s = NewSystem()
        Dim top As String = Unique("w")
        Create(s, top, "PANEL")
        Dim b As Control = Create(s, top & "/ok", "PUSHBUTTON")
        b.Size = New Size(120, 40)
        s("FONTS") = "Sans,20,BOLD"
        Assert.True(b.Font.Bold)
        s("Label") = "MMMM"
        s("Pen") = Color.FromArgb(255, 0, 0)
        ' With the Pen set to red, the drawn label contains pure red pixels. Once the button is
        ' insensitive, no red pixel remains and a click logs nothing.
        Assert.True(Pixels(b).Contains(Color.FromArgb(255, 0, 0).ToArgb()))
        s("Sensitive") = False
        Assert.False(Pixels(b).Contains(Color.FromArgb(255, 0, 0).ToArgb()))
        Assert.Empty(Events(Sub() CType(b, Button).PerformClick()))
        s("Border") = False
        Assert.False(CBool(s("Border")))
        b.FindForm().Close()
    End Sub

    ''' <summary>
    ''' Collects the distinct ARGB values of the control as drawn by DrawToBitmap, so callers can
    ''' ask whether a colour appears anywhere.
    ''' </summary>
    Private Shared Function Pixels(ByVal c As Control) As HashSet(Of Integer)
        Dim all As New HashSet(Of Integer)
        Using bmp As New Bitmap(c.Width, c.Height)
            c.DrawToBitmap(bmp, New Rectangle(0, 0, c.Width, c.Height))
            For x As Integer = 0 To bmp.Width - 1
                For y As Integer = 0 To bmp.Height - 1
                    all.Add(bmp.GetPixel(x, y).ToArgb())
                Next
            Next
        End Using
        Return all
    End Function

    <Fact>
    Public Sub PanelDefaultMakesTheWindowsDefaultButtonButNotForALevel0Button()
        Dim s = NewSystem()
        Dim top As String = Unique("w")
        Create(s, top, "PANEL")
        Dim b As Control = Create(s, top & "/ok", "PUSHBUTTON")
        s("PanelDefault") = True
        Assert.Same(b, b.FindForm().AcceptButton)
        Assert.True(CBool(s("PanelDefault")))
        b.FindForm().Close()
        ' A push button created without a parent panel is level 0, and PanelDefault is refused
        ' there with AttributeNotAvailableToLevelZ.
        Dim lone As Control = Create(s, Unique("w"), "PUSHBUTTON")
        WidgetManagement.ClearLastError()
        s("PanelDefault") = True
        Assert.Equal(Errors.AttributeNotAvailableToLevelZ, WidgetManagement.GetLastError())
        lone.FindForm().Close()
    End Sub

End Class
