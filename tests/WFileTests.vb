Imports System.IO
Imports System.Reflection

''' <summary>
''' The file chooser (020), created through the system widget, on a folder holding a.txt, b.bas
''' and a subfolder sub (run with MONO_IOMAP=all, as the start command does).
''' </summary>
Public Class WFileTests

    ''' <summary>
    ''' xUnit makes a new instance for each test, and field initialisers run before New, so every
    ''' test gets its own system widget and temp folder.
    ''' </summary>
    Private ReadOnly s As WSystemWidget.WSystemWidget = StartTests.NewSystem()
    ''' <summary>
    ''' The folder name comes from Unique("wfile"), and a test checks its first five characters on
    ''' the tree's selected node.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), StartTests.Unique("wfile"))
    Private ReadOnly chooser As Control

    Public Sub New()
        ' Creating sub also creates the folder itself. The two files give one .txt and one .bas
        ' for the mask tests.
        Directory.CreateDirectory(Path.Combine(dir, "sub"))
        File.WriteAllText(Path.Combine(dir, "a.txt"), "a")
        File.WriteAllText(Path.Combine(dir, "b.bas"), "b")
        ' The FILE widget is created directly under a unique name, with no PANEL. Setting
        ' Directory then points it at the prepared folder.
        chooser = StartTests.Create(s, StartTests.Unique("f"), "FILE")
        s("Directory") = dir
    End Sub

    Private Function Part(Of T As Control)(ByVal name As String) As T
        ' With searchAllChildren True, nested parts are found by Name. Indexing (0) throws if no
        ' part has that name.
        Return CType(chooser.Controls.Find(name, True)(0), T)
    End Function

    Private Function Listed() As String()
        ' The names are sorted so assertions don't depend on the order of the list.
        Return Part(Of TreeView)("m_fileList").Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).OrderBy(Function(n) n).ToArray()
    End Function

    Private Sub TypeAndEnter(ByVal text As String)
        Dim box = Part(Of TextBox)("m_FileNameBox")
        box.Text = text
        ' The Enter key-up submits the typed text, whether it is a mask, a folder or a file name.
        Raise(box, "OnKeyUp", New KeyEventArgs(Keys.Enter))
    End Sub

    Private Sub Close()
        chooser.FindForm().Close()
        ' The form is closed before the folder is deleted recursively, taking sub and every file
        ' with it.
        Directory.Delete(dir, True)
    End Sub

    <Fact>
    Public Sub BrowsesFoldersInTheTreeAndListsTheDrives()
        Dim tree = Part(Of TreeView)("m_folderView")
        Assert.Equal(dir, s("Directory"))
        Assert.Equal("wfile", tree.SelectedNode.Text.Substring(0, 5))
        ' Selecting the sub node moves Directory there, and sub holds no files.
        tree.SelectedNode = tree.SelectedNode.Nodes.Cast(Of TreeNode)().Single(Function(n) n.Text = "sub")
        Assert.Equal(Path.Combine(dir, "sub"), s("Directory"))
        Assert.Empty(Listed())
        Dim drives = Part(Of Microsoft.VisualBasic.Compatibility.VB6.DriveListBox)("m_DriveListBox")
        Dim names = DriveInfo.GetDrives().Select(Function(d) d.Name).ToList()
        ' The drive list has one entry per DriveInfo drive and preselects the root of the current
        ' directory.
        Assert.Equal(names.Count, drives.Items.Count)
        Assert.Equal(names.IndexOf(Path.GetPathRoot(Environment.CurrentDirectory)), drives.SelectedIndex)
        Assert.Equal(drives.Items(drives.SelectedIndex), drives.Drive)
        Close()
    End Sub

    <Fact>
    Public Sub SelectingAFolderAgainDoesNotAddItsSubfoldersTwice()
        Dim tree = Part(Of TreeView)("m_folderView")
        Dim folder As TreeNode = tree.SelectedNode
        Assert.Equal({"sub"}, folder.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).ToArray())
        tree.SelectedNode = folder.Nodes(0)
        ' Reselecting the parent must not append a second "sub" node under it.
        tree.SelectedNode = folder
        Assert.Equal({"sub"}, folder.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).ToArray())
        Close()
    End Sub

    <Fact>
    Public Sub ListsTheFilesOfTheChosenMask()
        Assert.Equal({"a.txt", "b.bas"}, Listed())
        Dim masks = Part(Of ComboBox)("m_PatternBox")
        ' The upper-case mask "Text (*.TXT)" still lists a.txt.
        masks.SelectedIndex = masks.Items.Cast(Of Object)().ToList().FindIndex(Function(m) m.ToString() = "Text (*.TXT)")
        Assert.Equal({"a.txt"}, Listed())
        s("Pattern") = "*.bas"
        Assert.Equal({"b.bas"}, Listed())
        ' ? matches exactly one character, and Pattern reads back as written.
        s("Pattern") = "*.b?s"
        Assert.Equal({"b.bas"}, Listed())
        Assert.Equal("*.b?s", s("Pattern"))
        Close()
    End Sub

    <Fact>
    Public Sub PatternOfTheMaskAlreadyChosenDropsATypedMask()
        ' A typed mask filters until Pattern is set. "*.*" then lists both files again.
        TypeAndEnter("*.bas")
        Assert.Equal({"b.bas"}, Listed())
        s("Pattern") = "*.*"
        Assert.Equal({"a.txt", "b.bas"}, Listed())
        Close()
    End Sub

    <Fact>
    Public Sub TypedMaskFiltersAndTypedFolderNavigates()
        TypeAndEnter("*.TXT")
        Assert.Equal({"a.txt"}, Listed())
        ' A typed mask leaves Directory where it was. A typed folder name moves into that folder,
        ' and ".." moves back up.
        Assert.Equal(dir, s("Directory"))
        TypeAndEnter("sub")
        Assert.Equal(Path.Combine(dir, "sub"), s("Directory"))
        TypeAndEnter("..")
        Assert.Equal(dir, s("Directory"))
        Close()
    End Sub

    <Fact>
    Public Sub DoubleClickOrEnterOnAFileLogsSelectionWithItsFullPath()
        Dim files = Part(Of TreeView)("m_fileList")
        files.SelectedNode = files.Nodes.Cast(Of TreeNode)().Single(Function(n) n.Text = "a.txt")
        ' Double-click, Enter on the list and typing a file name each log exactly one SELECTION.
        ' Selection then holds the full path.
        Dim seen = StartTests.Events(Sub() Raise(files, "OnDoubleClick", EventArgs.Empty))
        Assert.Equal({chooser.Name & " SELECTION"}, seen.ToArray())
        Assert.Equal(Path.Combine(dir, "a.txt"), s("Selection"))
        seen = StartTests.Events(Sub() Raise(files, "OnKeyUp", New KeyEventArgs(Keys.Enter)))
        Assert.Equal({chooser.Name & " SELECTION"}, seen.ToArray())
        seen = StartTests.Events(Sub() TypeAndEnter("b.bas"))
        Assert.Equal({chooser.Name & " SELECTION"}, seen.ToArray())
        Assert.Equal(Path.Combine(dir, "b.bas"), s("Selection"))
        Close()
    End Sub

    <Fact>
    Public Sub ChoosingThisMachinesDriveInTheListShowsItsFolder()
        File.WriteAllText(Path.Combine(dir, "c.txt"), "c")
        Dim drives = Part(Of ComboBox)("m_DriveListBox")
        ' OnSelectedIndexChanged is invoked as if the current drive were picked again. The chooser
        ' stays on dir and relists, so c.txt, written after construction, appears.
        GetType(ComboBox).GetMethod("OnSelectedIndexChanged", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(drives, New Object() {EventArgs.Empty})
        Assert.Equal(dir, s("Directory"))
        Assert.Equal({"a.txt", "b.bas", "c.txt"}, Listed())
        Close()
    End Sub

    <Fact>
    Public Sub AFolderChangeKeepsTheChosenFileNotTheLastOneListed()
        Dim files = Part(Of TreeView)("m_fileList")
        files.SelectedNode = files.Nodes(0)
        Dim chosen As String = files.Nodes(0).Text
        ' A folder change keeps the chosen file name and joins it to the new folder.
        s("Directory") = Path.Combine(dir, "sub")
        Assert.Equal(Path.Combine(dir, "sub", chosen), s("Selection"))
        Close()
    End Sub

    <Fact>
    Public Sub AttributesReachTheChooserAndItsParts()
        ' A bare file name is resolved against the current Directory.
        s("Selection") = "b.bas"
        Assert.Equal(Path.Combine(dir, "b.bas"), s("Selection"))
        s("Pen") = Color.Red
        Assert.Equal(Color.Red, Part(Of TreeView)("m_fileList").ForeColor)
        Assert.Equal(Color.Red, Part(Of ComboBox)("m_DriveListBox").ForeColor)
        s("FONTS") = "Sans,11,BOLD"
        Assert.Equal("Sans,11,BOLD", s("FONTS"))
        Assert.True(chooser.Font.Bold)
        s("Background") = Color.Yellow
        Assert.Equal(Color.Yellow, chooser.BackColor)
        s("Border") = True
        Assert.Equal(BorderStyle.FixedSingle, CType(chooser, UserControl).BorderStyle)
        ' A folder that does not exist makes Directory fall back to the root of the current
        ' directory.
        s("Directory") = Path.Combine(dir, "none")
        Assert.Equal(Path.GetPathRoot(Environment.CurrentDirectory), s("Directory"))
        Close()
    End Sub

End Class
