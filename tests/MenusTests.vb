''' <summary>
''' The PULLDOWN MENU and MENU BUTTON widgets (009), created through the system widget.
''' </summary>
Public Class MenusTests

    ''' <summary>
    ''' Searches the bar's top-level items and one level of their drop-downs, returning Nothing when
    ''' the name is not found at either level.
    ''' </summary>
    Private Shared Function Item(ByVal bar As MenuStrip, ByVal name As String) As ToolStripMenuItem
        For Each i As ToolStripMenuItem In bar.Items
            If i.Name = name Then Return i
            For Each d As ToolStripMenuItem In i.DropDownItems
                If d.Name = name Then Return d
            Next
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub PulldownMenuGoesOnTheWindowsMenuBarAndHoldsMenuButtons()
        Dim s = StartTests.NewSystem()
        Dim top As String = StartTests.Unique("w")
        Dim panel As Control = StartTests.Create(s, top, "PANEL")
        ' Writing "*Name" picks the name, and writing "*Create" then makes a widget of that kind
        ' under it. Both pulldowns share one MenuStrip in the panel, and the buttons named under
        ' "file" become its drop-down items.
        s("*Name") = top & "/file" : s("*Create") = "PULLDOWN MENU"
        s("*Name") = top & "/edit" : s("*Create") = "PULLDOWN MENU"
        s("*Name") = top & "/file/open" : s("*Create") = "MENU BUTTON"
        s("*Name") = top & "/file/save" : s("*Create") = "MENU BUTTON"
        Dim bars = panel.Controls.OfType(Of MenuStrip)().ToList()
        Assert.Single(bars)
        Assert.Equal(2, bars(0).Items.Count)
        Dim file As ToolStripMenuItem = Item(bars(0), top & "/file")
        Assert.Equal(2, file.DropDownItems.Count)

        s("*Name") = top & "/file/open"
        ' The tab splits the label: the part before it reads back as Label, and the part after it
        ' becomes the shortcut text shown beside the item.
        s("Label") = "Open" & vbTab & "Ctrl+O"
        Dim open As ToolStripMenuItem = Item(bars(0), top & "/file/open")
        Assert.Equal("Open", s("Label"))
        Assert.Equal("Ctrl+O", open.ShortcutKeyDisplayString)

        s("*Name") = top & "/file/save"
        s("Sensitive") = False
        Assert.False(Item(bars(0), top & "/file/save").Enabled)

        Dim seen As New List(Of String)
        Dim handler As WidgetManagement.EventLoggedEventHandler = Sub(w, n, e) seen.Add(w & " " & e)
        AddHandler WidgetManagement.EventLogged, handler
        open.PerformClick()
        RemoveHandler WidgetManagement.EventLogged, handler
        ' A click is logged as ACTIVATED under the button's full name.
        Assert.Equal({top & "/file/open ACTIVATED"}, seen.ToArray())
        panel.FindForm().Close()
    End Sub

    <Fact>
    Public Sub MenuButtonRefusesAPanelParentAndStaysOutOfIt()
        Dim s = StartTests.NewSystem()
        Dim top As String = StartTests.Unique("w")
        Dim panel As Control = StartTests.Create(s, top, "PANEL")
        Dim button As New WMenuButton.WMenuButton()
        ' AddToParent reports the refusal as an error code rather than throwing, and the button is
        ' left without an owner.
        Assert.Equal(Errors.MenuNotAllowedInChildWidget, button.AddToParent(panel))
        Assert.Null(button.Owner)
        WidgetManagement.ClearLastError()
        s("*Name") = top & "/stray" : s("*Create") = "MENU BUTTON"
        Assert.Equal(Errors.MenuNotAllowedInChildWidget, WidgetManagement.GetLastError())
        ' The refused create is recorded as the last error. It leaves the widget count at 1, just
        ' the panel, and adds neither a menu bar nor any control. The panel still accepts other
        ' children afterwards.
        Assert.Equal(1, s("*Widgets"))
        Assert.Empty(panel.Controls.OfType(Of MenuStrip)())
        Assert.Equal(0, panel.Controls.Count)
        Assert.Same(panel, StartTests.Create(s, top & "/ok", "PUSHBUTTON").Parent)
        panel.FindForm().Close()
    End Sub

    <Fact>
    Public Sub YUnderAMenuBarReadsBackAndCountsFromBelowTheBar()
        Dim s = StartTests.NewSystem()
        Dim top As String = StartTests.Unique("w")
        Dim panel As Control = StartTests.Create(s, top, "PANEL")
        s("*Name") = top & "/file" : s("*Create") = "PULLDOWN MENU"
        Dim b As Control = StartTests.Create(s, top & "/ok", "PUSHBUTTON")
        s("Y") = 120
        Assert.Equal(120, s("Y"))
        ' Y is kept in coordinates below the menu bar: it reads back as 120, but Top adds the
        ' bar's height, so a 24-pixel bar puts the button at 144.
        Assert.Equal(120 + panel.Controls.OfType(Of MenuStrip)().Single().Height, b.Top)
        panel.FindForm().Close()
    End Sub

End Class
