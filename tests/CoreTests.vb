''' <summary>
''' The shared core (005): attribute access, the dialog frame, level-0 windows, font metrics,
''' events, errors and fonts.
''' </summary>
Public Class CoreTests

    ''' <summary>
    ''' Depth-first search through all nested controls; returns the first button whose text matches,
    ''' or Nothing.
    ''' </summary>
    Private Shared Function FindButton(ByVal parent As Control, ByVal text As String) As Button
        For Each c As Control In parent.Controls
            If TypeOf c Is Button AndAlso c.Text = text Then Return CType(c, Button)
            Dim inner As Button = FindButton(c, text)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub AttributeAccessIgnoresCaseAndSpacesAndUnknownNamesGiveNothing()
        Using f As New WidgetForm()
            ' Attribute names are matched without regard to case or spaces, so "ti tle" sets
            ' Title.
            WidgetSharedLibrary.Attribute(f, "ti tle") = "Hello"
            Assert.Equal("Hello", f.Title)
            Assert.Equal("Hello", WidgetSharedLibrary.Attribute(f, "TITLE"))
            Assert.Equal(GetType(Boolean), WidgetSharedLibrary.AttributeType(f, "MOVABLE"))
            Assert.False(WidgetSharedLibrary.HasAttribute(f, "NoSuchAttribute"))
            ' An unknown name gives Nothing rather than throwing.
            Assert.Null(WidgetSharedLibrary.Attribute(f, "NoSuchAttribute"))
        End Using
    End Sub

    <Fact>
    Public Sub DialogButtonsDefaultAndClick()
        Using d As New WidgetDialog()
            d.DialogButtons = New String() {"Yes", "No"}
            ' Index 1 is the second button, "No", which becomes the form's AcceptButton.
            d.DefaultButton = 1
            d.Show()
            Application.DoEvents()
            Assert.Equal(1, d.DefaultButton)
            Assert.Equal("No", CType(d.AcceptButton, Button).Text)
            FindButton(d, "Yes").PerformClick()
            ' The selected button is reported as its index, a Short: clicking "Yes" gives 0.
            Assert.Equal(0S, d.GetSelectedButton())
        End Using
    End Sub

    <Fact>
    Public Sub Level0FormShowsTitleMovableSystemMenuAndCloseable()
        Using f As New ContainedForm()
            f.Title = "Window"
            f.Movable = False
            f.SystemMenu = New String() {"One", "Two"}
            ' The call returns at once, so the form is shown without blocking; Closeable is then
            ' changed while the form is visible.
            WidgetManagement.ShowDialog(f, True)
            f.Closeable = True
            Application.DoEvents()
            Assert.True(f.Visible)
            Assert.Equal("Window", f.Text)
            Assert.False(f.Movable)
            Assert.Equal(2, f.SystemMenuCount)
            ' With two menu entries, S_SYS_MENU reads the first.
            Assert.Equal("One", f.S_SYS_MENU)
            Assert.True(f.Closeable)
            WidgetManagement.ShowDialog(f, False)
            Assert.False(f.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub FontMetricsArePositiveAndGrowWithSize()
        ' Font sizes 8 and 20 are far enough apart that both height and width must grow.
        Using c As New Control(), small As New Font("Sans", 8), large As New Font("Sans", 20)
            Dim h1 As Integer = CustomDrawing.FontHeight(c, small)
            Dim h2 As Integer = CustomDrawing.FontHeight(c, large)
            Dim w1 As Integer = CustomDrawing.FontWidth(c, small)
            Dim w2 As Integer = CustomDrawing.FontWidth(c, large)
            Assert.True(h1 > 0 AndAlso w1 > 0)
            Assert.True(h2 > h1 AndAlso w2 > w1)
        End Using
    End Sub

    <Fact>
    Public Sub EventQueueFiltersAndFlushes()
        Using a As New Control() With {.Name = "main/a"}, b As New Control() With {.Name = "main/b"}
            WidgetManagement.SysQueueEvents = True
            Try
                ' The flush returns how many events it dropped, and that number may be 0; it
                ' starts the queue empty.
                Assert.True(WidgetManagement.SysFlushQueuedEvents >= 0)
                WidgetManagement.BPW_log_event(a, 0, "CHANGED")
                WidgetManagement.BPW_log_event(b, 0, "DONE")
                Assert.Equal(2L, WidgetManagement.SysQueuedEvents)
                ' Events come off the queue oldest first, as widget name then event name.
                Assert.Equal(New String() {"main/a", "CHANGED"}, WidgetManagement.SysQueuedEvent())
                Assert.Equal(1L, WidgetManagement.SysQueuedEvents)
                ' One event is left, so the flush reports 1; popping from an empty queue then
                ' gives an empty array.
                Assert.Equal(1L, WidgetManagement.SysFlushQueuedEvents)
                Assert.Empty(WidgetManagement.SysQueuedEvent())

                ' The name filter "done" also catches "DONE", so only b's event is queued.
                WidgetManagement.SysEventNamefilter = "done"
                WidgetManagement.BPW_log_event(a, 0, "CHANGED")
                WidgetManagement.BPW_log_event(b, 0, "DONE")
                WidgetManagement.SysEventNamefilter = ""
                ' With the widget filter, only a's event is queued, and it queues after b's
                ' earlier one.
                WidgetManagement.SysEventWidgetfilter = "main/a"
                WidgetManagement.BPW_log_event(a, 0, "CHANGED")
                WidgetManagement.BPW_log_event(b, 0, "CHANGED")
                Assert.Equal(New String() {"main/b", "DONE"}, WidgetManagement.SysQueuedEvent())
                Assert.Equal(New String() {"main/a", "CHANGED"}, WidgetManagement.SysQueuedEvent())
                Assert.Equal(0L, WidgetManagement.SysQueuedEvents)
            Finally
                ' The filters and the queue flag are shared state, so they are restored even after
                ' a failed assertion.
                WidgetManagement.SysEventNamefilter = ""
                WidgetManagement.SysEventWidgetfilter = ""
                WidgetManagement.SysQueueEvents = False
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ReportedErrorIsKeptUntilCleared()
        WidgetManagement.ClearLastError()
        Assert.Equal(Errors.Success, WidgetManagement.GetLastError())
        ' The error stays readable until ClearLastError resets it to Success.
        WidgetManagement.Report_Error(Errors.ValueOutOfRange)
        Assert.Equal(Errors.ValueOutOfRange, WidgetManagement.GetLastError())
        WidgetManagement.ClearLastError()
        Assert.Equal(Errors.Success, WidgetManagement.GetLastError())
    End Sub

    <Fact>
    Public Sub FontSpecRoundTripsAndBadSpecsAreInvalidFont()
        Dim h As IntPtr
        ' The spec is name, size and style separated by commas. The font handle comes back through
        ' h, and spaces and case are normalized in the spec read back from it.
        Dim f As Font = WidgetManagement.WidgetCreateFont("Sans, 12, bold", h)
        Assert.Equal(12.0F, f.SizeInPoints)
        Assert.True(f.Bold)
        Assert.Equal("Sans,12,BOLD", WidgetManagement.WidgetGetFontSpec(h))
        WidgetManagement.ClearLastError()
        ' A name without a size gives Nothing and InvalidFont.
        Assert.Null(WidgetManagement.WidgetCreateFont("Sans", h))
        Assert.Equal(Errors.InvalidFont, WidgetManagement.GetLastError())
        WidgetManagement.ClearLastError()
    End Sub

End Class
