Imports System.Reflection

''' <summary>
''' 019 WScrollBar: value within its range, page and arrow steps, orientation, events.
''' </summary>
Public Class WScrollBarTests

    Private Shared Function NewBar() As WScrollBar.WScrollBar
        Dim sys As WSystemWidget.WSystemWidget = StartTests.NewSystem()
        Dim top As String = StartTests.Unique("w")
        StartTests.Create(sys, top, "PANEL")
        Dim b As WScrollBar.WScrollBar = CType(StartTests.Create(sys, top & "/b", "SCROLLBAR"), WScrollBar.WScrollBar)
        b.Attribute("Height") = 300
        Return b
    End Function

    ''' <summary>
    ''' Inner returns the widget's first child control cast to ScrollBar, and the cast fails if that
    ''' child is not a scroll bar; the tests rely on the wrapper hosting the platform scroll bar as
    ''' its first child.
    ''' </summary>
    Private Shared Function Inner(ByVal b As Control) As ScrollBar
        Return CType(b.Controls(0), ScrollBar)
    End Function

    <Fact>
    Public Sub ValueMapsTheWholeRangeAndSurvivesResizeAndRangeChanges()
        Dim b As WScrollBar.WScrollBar = NewBar()
        ' Disposing the form returned by FindForm at the end of the block tears down the window
        ' that hosts the widget, so each test leaves no form behind.
        Using b.FindForm()
            ' Maximum is raised before Minimum, giving a range of 50 to 150 over the 300-pixel
            ' bar.
            b.Attribute("Maximum") = 150.0
            b.Attribute("Minimum") = 50.0
            b.Attribute("Value") = 150.0
            Assert.Equal(150.0, b.Attribute("Value"))
            ' A platform scroll bar can only reach Maximum - LargeChange + 1, so the top of the
            ' widget's range must map to that value rather than to the inner Maximum.
            Assert.Equal(Inner(b).Maximum - Inner(b).LargeChange + 1, Inner(b).Value)
            b.Attribute("Value") = 50.0
            Assert.Equal(0, Inner(b).Value)
            b.Attribute("Value") = 100.0
            ' 100 is halfway from 50 to 150, so the inner value is half the top reachable value,
            ' using integer division.
            Assert.Equal((Inner(b).Maximum - Inner(b).LargeChange + 1) \ 2, Inner(b).Value)

            ' Shrinking to 20 pixels and back checks that Value is kept in its own units, not
            ' recomputed from the inner position on the much coarser 20-pixel scale.
            b.Attribute("Height") = 20
            b.Attribute("Height") = 300
            Assert.Equal(100.0, b.Attribute("Value"))
            ' Widening the range to 250 and then lowering Minimum to 0 both leave 100 inside the
            ' range, so Value must not move.
            b.Attribute("Maximum") = 250.0
            Assert.Equal(100.0, b.Attribute("Value"))
            b.Attribute("Minimum") = 0.0
            Assert.Equal(100.0, b.Attribute("Value"))
        End Using
    End Sub

    <Fact>
    Public Sub IncrementsBecomePageAndArrowSteps()
        Dim b As WScrollBar.WScrollBar = NewBar()
        Using b.FindForm()
            b.Attribute("MajorIncrement") = 20.0
            b.Attribute("MinorIncrement") = 2.0
            ' 300 pixels for a range of 100: 3 pixels a unit.
            Assert.Equal(60, Inner(b).LargeChange)
            Assert.Equal(6, Inner(b).SmallChange)
            ' The steps keep their size in Value units when the range or the length changes.
            b.Attribute("Maximum") = 250.0
            b.Attribute("Minimum") = 50.0
            ' The range is now 200 units over 300 pixels, so 1.5 pixels a unit: 20 becomes 30 and
            ' 2 becomes 3.
            Assert.Equal(30, Inner(b).LargeChange)
            Assert.Equal(3, Inner(b).SmallChange)
            ' At 600 pixels for a range of 200 it is 3 pixels a unit again, so LargeChange is back
            ' to 60, while the increments still read back in Value units.
            b.Attribute("Height") = 600
            Assert.Equal(60, Inner(b).LargeChange)
            Assert.Equal(20.0, b.Attribute("MajorIncrement"))
            Assert.Equal(2.0, b.Attribute("MinorIncrement"))
        End Using
    End Sub

    <Fact>
    Public Sub ArrowAndPageClicksReachTheMaximum()
        Dim b As WScrollBar.WScrollBar = NewBar()
        Using b.FindForm()
            ' The lambda raises the protected OnMouseDown and OnMouseUp of the inner bar through
            ' LabelsHost.Raise, at x = 5 and the given y.
            Dim click = Sub(y As Integer)
                            LabelsHost.Raise(Inner(b), "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 5, y, 0))
                            LabelsHost.Raise(Inner(b), "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 5, y, 0))
                        End Sub
            b.Attribute("Value") = 80.0
            For i As Integer = 1 To 25
                ' Height - 3 is inside the arrow at the bottom end of the vertical bar, so each
                ' click steps forward; the repeated steps must end at exactly 100.
                click(b.Height - 3)
            Next
            Assert.Equal(100.0, b.Attribute("Value"))
            b.Attribute("Value") = 80.0
            For i As Integer = 1 To 5
                ' Height - 30 lies in the track below the thumb, so each click pages; five pages
                ' from 80 must also stop at exactly 100.
                click(b.Height - 30)
            Next
            Assert.Equal(100.0, b.Attribute("Value"))
        End Using
    End Sub

    <Fact>
    Public Sub OrientationRebuildsTheBarOnlyOnAChangeAndKeepsTheValue()
        Dim b As WScrollBar.WScrollBar = NewBar()
        Using b.FindForm()
            b.Attribute("Value") = 80.0
            ' 80 out of a 0-to-100 range on 300 pixels is 240.
            Assert.Equal(240, Inner(b).Value)
            Dim vertical As ScrollBar = Inner(b)
            ' Assigning the orientation the bar already has must keep the same inner control
            ' instance.
            b.Attribute("Orientation") = WScrollBar.WScrollBar.ScrollBarOrientation.Vertical
            Assert.Same(vertical, Inner(b))

            ' Switching to Horizontal replaces the inner control with an HScrollBar and makes the
            ' height 20; after the width is set to 300, the value 80 has to survive the rebuild.
            b.Attribute("Orientation") = WScrollBar.WScrollBar.ScrollBarOrientation.Horizontal
            Assert.IsAssignableFrom(Of HScrollBar)(Inner(b))
            Assert.Equal(20, b.Attribute("Height"))
            b.Attribute("Width") = 300
            Assert.Equal(80.0, b.Attribute("Value"))
            Assert.Equal(WScrollBar.WScrollBar.ScrollBarOrientation.Horizontal, b.Attribute("Orientation"))
            Dim horizontal As ScrollBar = Inner(b)
            ' Right leaves the horizontal instance in place, so Right is treated as no change from
            ' Horizontal.
            b.Attribute("Orientation") = WScrollBar.WScrollBar.ScrollBarOrientation.Right
            Assert.Same(horizontal, Inner(b))
        End Using
    End Sub

    <Fact>
    Public Sub StepsLogChangedAndTheEndOfAScrollLogsDone()
        Dim seen As New List(Of String)
        Dim handler As WidgetManagement.EventLoggedEventHandler = Sub(w, n, e) seen.Add(e)
        Dim b As WScrollBar.WScrollBar = NewBar()
        ' The handler is attached after NewBar, so events logged while the bar is created do not
        ' reach seen.
        AddHandler WidgetManagement.EventLogged, handler
        Try
            Using b.FindForm()
                ' OnScroll is protected, so reflection is used to feed the bar synthetic scroll
                ' events.
                Dim onScroll As MethodInfo = GetType(ScrollBar).GetMethod("OnScroll", BindingFlags.NonPublic Or BindingFlags.Instance)
                onScroll.Invoke(Inner(b), New Object() {New ScrollEventArgs(ScrollEventType.SmallIncrement, 3)})
                onScroll.Invoke(Inner(b), New Object() {New ScrollEventArgs(ScrollEventType.LargeIncrement, 33)})
                onScroll.Invoke(Inner(b), New Object() {New ScrollEventArgs(ScrollEventType.EndScroll, 33)})
                ' Both step kinds log CHANGED, and only EndScroll logs DONE.
                Assert.Equal(New String() {"CHANGED", "CHANGED", "DONE"}, seen.ToArray())
            End Using
        Finally
            ' EventLogged is shared across tests, so the handler is removed even when an assertion
            ' fails.
            RemoveHandler WidgetManagement.EventLogged, handler
        End Try
    End Sub

End Class
