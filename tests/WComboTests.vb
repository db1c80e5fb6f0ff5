''' <summary>
''' 024_WCombo: the COMBO widget, driven by attribute name as the host drives it.
''' </summary>
Public Class WComboTests

    ''' <summary>Reaches the protected event raisers that a user's keys and the list paint go through.</summary>
    Private Class TestCombo
        Inherits WCombo.WCombo
        Public Sub Key(ByVal c As Char)
            OnKeyPress(New KeyPressEventArgs(c))
        End Sub
        Public Sub KeyUpOn(ByVal k As Keys)
            OnKeyUp(New KeyEventArgs(k))
        End Sub
        Public Sub Paint(ByVal e As DrawItemEventArgs)
            OnDrawItem(e)
        End Sub
    End Class

    Private Shared Function Events() As List(Of String)
        Dim l As New List(Of String)
        While WidgetManagement.SysQueuedEvents > 0
            l.Add(String.Join(" ", WidgetManagement.SysQueuedEvent()))
        End While
        Return l
    End Function

    ''' <summary>A shown combo named main/combo holding One..Four, events queued.</summary>
    Private Shared Function MakeCombo(ByVal f As Form) As TestCombo
        Dim w As New TestCombo() With {.Name = "main/combo"}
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
    Public Sub ItemsCountAndTextFollowThePick()
        Using f As New Form()
            Dim w As TestCombo = MakeCombo(f)
            Assert.Equal(New String() {"One", "Two", "Three", "Four"}, w.Attribute("Items"))
            Assert.Equal(4, w.Attribute("ItemCount"))
            w.Attribute("Selection") = 2
            Assert.Equal("Three", w.Attribute("Text"))
            w.Attribute("Text") = "typed"
            Assert.Equal("typed", w.Attribute("Text"))
        End Using
    End Sub

    <Fact>
    Public Sub SelectionMinusOneClearsAndOutOfRangeIsAnError()
        Using f As New Form()
            Dim w As TestCombo = MakeCombo(f)
            w.Attribute("Selection") = 1
            Assert.Equal(1, w.Attribute("Selection"))
            w.Attribute("Selection") = 4
            Assert.Equal(Errors.ValueOutOfRange, WidgetManagement.GetLastError())
            Assert.Equal(1, w.Attribute("Selection"))
            WidgetManagement.ClearLastError()
            w.Attribute("Selection") = -1
            Assert.Equal(-1, w.Attribute("Selection"))
            Assert.Equal(Errors.Success, WidgetManagement.GetLastError())
        End Using
    End Sub

    <Fact>
    Public Sub ShowListOpensTheList()
        Using f As New Form()
            Dim w As TestCombo = MakeCombo(f)
            w.Attribute("ShowList") = True
            Application.DoEvents()
            Assert.True(w.DroppedDown)
            w.Attribute("ShowList") = False
            Application.DoEvents()
            Assert.False(w.DroppedDown)
        End Using
    End Sub

    <Fact>
    Public Sub RowsSizeTheListAndColumnsTheWidth()
        Using f As New Form()
            Dim w As TestCombo = MakeCombo(f)
            w.Attribute("Rows") = 3
            Assert.Equal(3 * w.ItemHeight, w.DropDownHeight)
            Assert.Equal(3, w.Attribute("Rows"))
            Dim wd As Integer = w.Width
            w.Attribute("Columns") = 30
            Assert.Equal(30, w.Attribute("Columns"))
            Assert.True(w.Width > wd)
        End Using
    End Sub

    <Fact>
    Public Sub EditableAndDropDownButtonChooseTheThreeStyles()
        Using f As New Form()
            Dim w As TestCombo = MakeCombo(f)
            Assert.Equal(ComboBoxStyle.DropDown, w.DropDownStyle)
            Assert.True(CBool(w.Attribute("Editable")))
            Assert.True(CBool(w.Attribute("DropDownButton")))
            w.Attribute("Editable") = False
            Assert.Equal(ComboBoxStyle.DropDownList, w.DropDownStyle)
            w.Attribute("DropDownButton") = False
            Assert.Equal(ComboBoxStyle.Simple, w.DropDownStyle)
            w.Attribute("DropDownButton") = True
            Assert.Equal(ComboBoxStyle.DropDownList, w.DropDownStyle)
        End Using
    End Sub

    <Fact>
    Public Sub ListColoursPaintItemsAndSelectedItemsKeepSelectionColours()
        Using f As New Form(), bmp As New Bitmap(100, 40), g As Graphics = Graphics.FromImage(bmp)
            Dim w As TestCombo = MakeCombo(f)
            w.Attribute("ListBackground") = Color.Yellow
            w.Attribute("ListPen") = Color.Blue
            Dim plain As New DrawItemEventArgs(g, w.Font, New Rectangle(0, 0, 100, 20), 0, DrawItemState.None, Color.Black, Color.White)
            Dim picked As New DrawItemEventArgs(g, w.Font, New Rectangle(0, 20, 100, 20), 1, DrawItemState.Selected Or DrawItemState.Focus, Color.White, Color.Navy)
            w.Paint(plain)
            w.Paint(picked)
            Assert.Equal(Color.Yellow.ToArgb(), bmp.GetPixel(90, 10).ToArgb())
            Assert.Equal(Color.Navy.ToArgb(), bmp.GetPixel(90, 30).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub PenBackgroundBorderSensitiveAndFontApply()
        Using f As New Form()
            Dim w As TestCombo = MakeCombo(f)
            w.Attribute("Pen") = Color.Red
            w.Attribute("Background") = Color.Green
            Assert.Equal(Color.Red, w.ForeColor)
            Assert.Equal(Color.Green, w.BackColor)
            w.Attribute("Border") = False
            Assert.Equal(FlatStyle.Flat, w.FlatStyle)
            Assert.False(CBool(w.Attribute("Border")))
            w.Attribute("Sensitive") = False
            Assert.False(w.Enabled)
            w.Attribute("FONTS") = "Sans, 16, italic"
            Assert.Equal("Sans,16,ITALIC", w.Attribute("FONTS"))
            Assert.True(w.Font.Italic)
        End Using
    End Sub

    <Fact>
    Public Sub PickKeystrokeAndReturnAreLogged()
        Try
            Using f As New Form()
                Dim w As TestCombo = MakeCombo(f)
                w.Attribute("Selection") = 3
                w.Key("a"c)
                w.Key(ChrW(13))
                w.KeyUpOn(Keys.Enter)
                Assert.Equal(New String() {"main/combo SELECTION", "main/combo KEYSTROKE", "main/combo KEYSTROKE", "main/combo RETURN"}, Events())
            End Using
        Finally
            WidgetManagement.SysQueueEvents = False
        End Try
    End Sub

End Class
