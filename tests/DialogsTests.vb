Imports System.IO
Imports System.Reflection

''' <summary>
''' The common dialogs (016), set up in the order the host example follows: the dialog, its
''' WidgetDialog, the buttons, the attributes, FinalizeLayout, then shown (here without blocking).
''' </summary>
Public Class DialogsTests

    ''' <summary>
    ''' Attributes come in name/value pairs, so the list must have an even length. FinalizeLayout
    ''' runs after every attribute is set and before the frame is shown, as in the host order.
    ''' </summary>
    Private Shared Function Open(ByVal d As IDialog, ParamArray attributes() As Object) As WidgetDialog
        Dim frame As New WidgetDialog()
        frame.AddDDialogControl(CType(d, Control))
        d.DialogButtons = d.DefaultButtons
        ' DefaultButton is written back after DialogButtons, in the host order, so the default is
        ' set once the buttons are in place.
        d.DefaultButton = d.DefaultButton
        For i As Integer = 0 To attributes.Length - 1 Step 2
            d(CStr(attributes(i))) = attributes(i + 1)
        Next
        d.FinalizeLayout()
        frame.Show()
        Application.DoEvents()
        Return frame
    End Function

    ''' <summary>
    ''' Depth-first search for the first control of type T, and when text is given, with that text;
    ''' returns Nothing if none matches.
    ''' </summary>
    Private Shared Function Find(Of T As Control)(ByVal parent As Control, Optional ByVal text As String = Nothing) As T
        For Each c As Control In parent.Controls
            If TypeOf c Is T AndAlso (text Is Nothing OrElse c.Text = text) Then Return CType(c, T)
            Dim inner As T = Find(Of T)(c, text)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    Private Shared Function Click(ByVal frame As WidgetDialog, ByVal button As String) As Short
        Find(Of Button)(frame, button).PerformClick()
        ' The value returned is the index of the clicked button in DialogButtons.
        Return frame.GetSelectedButton()
    End Function

    <Fact>
    Public Sub MessageBoxesShowPromptTitleJustificationAndButtons()
        For Each d As IDialog In New IDialog() {New CommonDialogs.DError(), New CommonDialogs.DWarning(), New CommonDialogs.DInformation(), New CommonDialogs.DQuestion()}
            Dim frame = Open(d, "PromptString", "Save?", "Title", "Asking", "Justification", DialogJustification.Left)
            Assert.Equal("Save?", d("PromptString"))
            Assert.Equal("Asking", frame.Text)
            Assert.Equal(DialogJustification.Left, d("Justification"))
            Assert.Equal(d.DefaultButtons, frame.DialogButtons)
            Assert.NotNull(Find(Of Button)(frame, d.DefaultButtons(0)))
            ' Making the last button the default should make it the frame's AcceptButton; clicking
            ' it returns its index.
            d.DefaultButton = d.DefaultButtons.Length - 1
            Assert.Same(Find(Of Button)(frame, d.DefaultButtons.Last()), frame.AcceptButton)
            Assert.Equal(CShort(d.DefaultButtons.Length - 1), Click(frame, d.DefaultButtons.Last()))
            frame.Dispose()
        Next
        Dim q = Open(New CommonDialogs.DQuestion())
        ' A question dialog numbers its buttons Yes = 0 and No = 1; each check opens a fresh
        ' dialog.
        Assert.Equal(0S, Click(q, "Yes"))
        q = Open(New CommonDialogs.DQuestion())
        Assert.Equal(1S, Click(q, "No"))
    End Sub

    <Fact>
    Public Sub ComboPicksAnItem()
        Dim d As IDialog = New CommonDialogs.DCombo()
        Dim frame = Open(d, "Items", New String() {"x", "y", "z"})
        Find(Of ComboBox)(CType(d, Control)).SelectedIndex = 1
        Assert.Equal(0S, Click(frame, d.DefaultButtons(0)))
        ' The selection is read back both as an index and as the item text: index 1 is "y".
        Assert.Equal(1, d("Selection"))
        Assert.Equal("y", d("Text"))
    End Sub

    <Fact>
    Public Sub ListPicksOneItemOrSeveralWithMultiSelect()
        Dim seen As New List(Of String)
        Dim handler As WidgetManagement.EventLoggedEventHandler = Sub(w, n, e) seen.Add(e)
        Dim d As IDialog = New CommonDialogs.DList()
        Dim frame = Open(d, "Items", New String() {"a", "b", "c"})
        ' The handler is attached only around the change of selection, which is expected to log no
        ' event.
        AddHandler WidgetManagement.EventLogged, handler
        Find(Of ListBox)(CType(d, Control)).SelectedIndex = 1
        RemoveHandler WidgetManagement.EventLogged, handler
        Assert.Empty(seen)
        Click(frame, d.DefaultButtons(0))
        Assert.Equal(1, d("SELECTEDITEM"))
        WidgetManagement.ClearLastError()
        Dim none = d("SELECTEDITEMS")
        ' In single-select mode SELECTEDITEMS is not available and records WrongParamterType.
        Assert.Equal(Errors.WrongParamterType, WidgetManagement.GetLastError())

        d = New CommonDialogs.DList()
        frame = Open(d, "Items", New String() {"a", "b", "c"}, "MultiSelect", True)
        Dim box = Find(Of ListBox)(CType(d, Control))
        box.SetSelected(0, True)
        box.SetSelected(2, True)
        Click(frame, d.DefaultButtons(0))
        ' Multi-select returns one flag per item: a and c selected gives {1, 0, 1}.
        Assert.Equal(New Integer() {1, 0, 1}, CType(d("SELECTEDITEMS"), Integer()))
    End Sub

    <Fact>
    Public Sub StringTakesEnteredText()
        Dim d As IDialog = New CommonDialogs.DString()
        Dim frame = Open(d, "PromptString", "Name?")
        Find(Of TextBox)(CType(d, Control)).Text = "typed"
        Click(frame, d.DefaultButtons(0))
        ' The entered text comes back in the s field of the returned value.
        Assert.Equal("typed", CType(d("Value"), StringOrStringArray).s)
    End Sub

    <Fact>
    Public Sub NumberAndKeypadTakeANumberWithinTheirRange()
        For Each d As IDialog In New IDialog() {New CommonDialogs.DNumber(), New CommonDialogs.DKeypad()}
            Dim frame = Open(d, "Minimum", 0.0, "Maximum", 10.0)
            WidgetManagement.ClearLastError()
            d("Value") = New Number(7)
            Assert.Equal(7.0, CType(d("Value"), Number).d)
            ' 12 lies outside 0..10, so it is rejected and 7 stays.
            d("Value") = New Number(12)
            Assert.Equal(Errors.ValueOutOfRange, WidgetManagement.GetLastError())
            Assert.Equal(7.0, CType(d("Value"), Number).d)
            Click(frame, d.DefaultButtons(0))
        Next
    End Sub

    <Fact>
    Public Sub FileChoosesAFile()
        ' A unique temporary folder holding a single file keeps the file list predictable.
        Dim dir As String = Path.Combine(Path.GetTempPath(), StartTests.Unique("dfile"))
        Directory.CreateDirectory(dir)
        File.WriteAllText(Path.Combine(dir, "a.txt"), "a")
        Dim d As IDialog = New CommonDialogs.DFile()
        Dim frame = Open(d, "Directory", dir, "Title", "Pick")
        Assert.Equal("Pick", frame.Text)
        Dim files = CType(CType(d, Control).Controls.Find("m_fileList", True)(0), TreeView)
        files.SelectedNode = files.Nodes.Cast(Of TreeNode)().Single(Function(n) n.Text = "a.txt")
        ' A double-click on the file node is simulated through the tree view's protected handler
        ' before OK is clicked.
        files.GetType().GetMethod("OnDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(files, New Object() {EventArgs.Empty})
        Click(frame, d.DefaultButtons(0))
        ' The selection is the full path of the chosen file.
        Assert.Equal(Path.Combine(dir, "a.txt"), d("Selection"))
        Directory.Delete(dir, True)
    End Sub

    <Fact>
    Public Sub WindowAttributesPlaceAndNameTheDialog()
        Dim d As IDialog = New CommonDialogs.DInformation()
        Dim frame = Open(d, "Title", "Info", "X", 40, "Y", 50, "Width", 300, "Height", 200)
        Assert.Equal("Info", d("Title"))
        ' X and Y set the frame's screen location.
        Assert.Equal(New Point(40, 50), frame.Location)
        Assert.Equal(300, d("Width"))
        Assert.Equal(200, d("Height"))
        frame.Dispose()
    End Sub

    <Fact>
    Public Sub HostDialogCommandSkipsAnUnknownAttributeAndClearsAnEarlierError()
        Dim out As New StringWriter()
        Dim console As TextWriter = System.Console.Out
        ' The host command shows its dialog and waits for it. This timer ticks on the UI thread
        ' during that wait, finds the open WidgetDialog and clicks OK, stopping itself first so it
        ' clicks only once.
        Dim clickOk As New Timer() With {.Interval = 100}
        AddHandler clickOk.Tick, Sub()
                                     Dim shown = Application.OpenForms.OfType(Of WidgetDialog)().FirstOrDefault()
                                     If shown IsNot Nothing Then clickOk.Stop() : Click(shown, "OK")
                                 End Sub
        ' An earlier error is set so the test can show that the command replaces it.
        WidgetManagement.Report_Error(Errors.InvalidValue)
        ' Console output is redirected so that the printed result can be checked; it is restored
        ' in Finally.
        System.Console.SetOut(out)
        Try
            clickOk.Start()
            HostExample.Host.Command("dialog NUMBER Format=INTEGER Value=5 Colour=red")
        Finally
            System.Console.SetOut(console)
            clickOk.Dispose()
        End Try
        Assert.Contains("Value s=5 ", out.ToString())
        ' The unknown Colour attribute is skipped and reported, and that error replaces the
        ' earlier InvalidValue.
        Assert.Equal(Errors.UndefinedWidgetAttribute, WidgetManagement.GetLastError())
    End Sub

End Class
