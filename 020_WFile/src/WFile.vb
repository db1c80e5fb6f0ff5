Imports System
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.IO
Imports WidgetControl

''' <summary>
''' A simple explorer control.
''' </summary>
Public Class WFile
    Implements ICustomTypeDescriptor
    Implements IWidget
    Implements IGenericAttributes
    Implements IDialogAttributes

#Region "Class scope variable declarations"

    Private m_ID As Short = 0
    Private m_SysID As Short = 0
    Private m_PassEvents As Boolean = True

    ''' <summary>
    ''' These are the only properties that will be shown in designtime.
    ''' </summary>
    Private VisibleProperties As String() = New String() { _
   "Background", _
   "Border", _
   "Focus", _
   "Height", _
   "HelpFile", _
    "HelpTopic", _
 "InsideHeight", _
                "InsideWidth", _
 "RestoreScreen", _
 "StackingOrder", _
 "UserData", _
"Version", _
   "Visible", _
   "Width", _
    "X", _
 "Y", _
 "Maximizable", _
              "Minimizable", _
   "Movable", _
    "Resizable", _
                "SystemMenu", _
       "SystemMenuCount", _
                "SystemMenuEvent", _
       "Title", _
                "Closeable", _
 "Directory", _
 "Pattern", _
                "Pen", _
                "Selection", _
                "Size", _
                "Location", _
                "Dock"}

#End Region

#Region "Widget designtime"

#Region "IWidget implementation"

    Public Sub Initialize() Implements IWidget.Initialize
        Title = "File"
    End Sub
#End Region

    Private ReadOnly Property ImmediateParentForm() As Form
        Get
            Return Me.FindForm
        End Get
    End Property

#Region "IGenericAttributes implementation"
    Public Property ID() As Short Implements IWidget.ID
        Get
            Return m_ID
        End Get
        Set(ByVal value As Short)
            m_ID = value
        End Set
    End Property

    Public Property SysID() As Short Implements IWidget.SysID
        Get
            Return m_SysID
        End Get
        Set(ByVal value As Short)
            m_SysID = value
        End Set
    End Property

    Default Public Property Attribute(ByVal name As String) As Object Implements IBPlusBase.Attribute
        Get
            Return WidgetSharedLibrary.Attribute(Me, name)
        End Get
        Set(ByVal value As Object)
            WidgetSharedLibrary.Attribute(Me, name) = value
        End Set
    End Property

    Public ReadOnly Property AttributeType(ByVal name As String) As System.Type Implements IBPlusBase.AttributeType
        Get
            Return WidgetSharedLibrary.AttributeType(Me, name)
        End Get
    End Property

    Public ReadOnly Property HasAttribute(ByVal name As String) As Boolean Implements IBPlusBase.HasAttribute
        Get
            Return WidgetSharedLibrary.HasAttribute(Me, name)
        End Get
    End Property

#End Region

#Region "IWidget Interface"

    Public Shared ReadOnly Property CreatesWindow() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Placement is handled by the screen design, so there is nothing to do here.
    ''' </summary>
    Public Function AddToParent(ByVal parent As Object) As Errors Implements IWidget.AddToParent
        'Handled when designing the screen
        Return Errors.ParentWidgetDoesNotSupportChild
    End Function

    Public ReadOnly Property PropertyNames() As String() Implements IWidget.PropertyNames
        Get
            Return VisibleProperties
        End Get
    End Property

    Public Shared ReadOnly Property WidgetName() As String
        Get
            Return "FILE"
        End Get
    End Property

#End Region

#End Region

#Region "Widget runtime"

#Region "Form & Focus Events"

#Region "Constructor"

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        If IO.Directory.Exists(My.Computer.FileSystem.CurrentDirectory) Then _
            m_directoryObj = New DirectoryInfo(My.Computer.FileSystem.CurrentDirectory)
        'Do any program specific initialization
        SimpleFileExplorer_Load()
    End Sub

    Public Sub New(ByVal DoEvents As Boolean)
        MyBase.New()
        ' False stops selection events from being sent to the host.
        m_PassEvents = DoEvents
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        If IO.Directory.Exists(My.Computer.FileSystem.CurrentDirectory) Then _
            m_directoryObj = New DirectoryInfo(My.Computer.FileSystem.CurrentDirectory)
        'Do any program specific initialization
        SimpleFileExplorer_Load()
    End Sub

#Region "New event handlers"

    Private Sub SimpleFileExplorer_Load()
        Icons = IconDictionary.GetFileTypeAndIcon()
        ' The network dialog is rooted at the Network folder, so NetworkButton only browses
        ' network locations.
        FolderBrowserDialogEx.SetRootFolder(m_FolderBrowserDialog, FolderBrowserDialogEx.CsIdl.Network)

        InitializePatterns()
        ' m_directoryObj must already be set, which the constructors do from the process current
        ' directory. BuildHierarchy needs the tree, with its root node, that this call builds.
        Root = m_directoryObj.Root
        BuildDirectoryTree()
        BuildHierarchy()

    End Sub

#End Region

#End Region

    Private Sub InitializePatterns()
        m_PatternBox.Items.Clear()
        m_PatternBox.Items.Add(New PatternItem("All Files", "*.*"))
        m_PatternBox.Items.Add(New PatternItem("Basic Program", "*.BAS"))
        m_PatternBox.Items.Add(New PatternItem("Basic Program", "*.PRG"))
        m_PatternBox.Items.Add(New PatternItem("Screen Builder", "*.SCR"))
        m_PatternBox.Items.Add(New PatternItem("LIF ASCII", "*.LIF"))
        m_PatternBox.Items.Add(New PatternItem("Text", "*.TXT"))
        m_PatternBox.Items.Add(New PatternItem("Bitmaps", "*.BMP"))
        m_PatternBox.Items.Add(New PatternItem("HPGL", "*.GL"))
        m_PatternBox.Items.Add(New PatternItem("HPGL", "*.HPGL"))
        m_PatternBox.Items.Add(New PatternItem("HPGL", "*.PLT"))
        ' Selecting index 0 chooses "All Files" and runs the pattern handler. Several entries
        ' share a display name and differ only in their mask.
        m_PatternBox.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Only properties whose names appear in VisibleProperties reach the property grid. Names in
    ''' the list with no matching property are simply absent, and properties not in the list, such
    ''' as FONTS, are hidden.
    ''' </summary>
    Private Function FilterProperties(ByVal pdc As System.ComponentModel.PropertyDescriptorCollection) As System.ComponentModel.PropertyDescriptorCollection
        'Build a list of allowed property names
        Dim PropertyNames As Generic.List(Of String) = New Generic.List(Of String)
        For Each Item As String In VisibleProperties : PropertyNames.Add(Item) : Next

        'Filter the property descriptor collection
        Dim Newpdc As PropertyDescriptorCollection = New PropertyDescriptorCollection(New PropertyDescriptor() {})
        For Each pd As PropertyDescriptor In pdc
            If PropertyNames.Contains(pd.Name) Then Newpdc.Add(pd)
        Next
        Return Newpdc

    End Function

#End Region

#Region "ICustomTypeDescriptor Interface implementation"

    Public Function GetAttributes() As AttributeCollection Implements ICustomTypeDescriptor.GetAttributes
        Return System.ComponentModel.TypeDescriptor.GetAttributes(Me, True)
    End Function

    Public Function GetClassName() As String Implements ICustomTypeDescriptor.GetClassName
        Return System.ComponentModel.TypeDescriptor.GetClassName(Me, True)
    End Function

    Public Function GetComponentName() As String Implements ICustomTypeDescriptor.GetComponentName
        Return System.ComponentModel.TypeDescriptor.GetComponentName(Me, True)
    End Function

    Public Function GetConverter() As System.ComponentModel.TypeConverter Implements ICustomTypeDescriptor.GetConverter
        Return System.ComponentModel.TypeDescriptor.GetConverter(Me, True)
    End Function

    Public Function GetDefaultEvent() As System.ComponentModel.EventDescriptor Implements ICustomTypeDescriptor.GetDefaultEvent
        Return System.ComponentModel.TypeDescriptor.GetDefaultEvent(Me, True)
    End Function

    Public Function GetDefaultProperty() As System.ComponentModel.PropertyDescriptor Implements ICustomTypeDescriptor.GetDefaultProperty
        Return System.ComponentModel.TypeDescriptor.GetDefaultProperty(Me, True)
    End Function

    Public Function GetEditor(ByVal editorBaseType As System.Type) As Object Implements ICustomTypeDescriptor.GetEditor
        Return System.ComponentModel.TypeDescriptor.GetEditor(Me, editorBaseType, True)
    End Function

    Public Function GetEvents(ByVal attributes() As System.Attribute) As System.ComponentModel.EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
        Return System.ComponentModel.TypeDescriptor.GetEvents(Me, attributes, True)
    End Function

    Public Function GetEvents() As System.ComponentModel.EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
        Return System.ComponentModel.TypeDescriptor.GetEvents(Me, True)
    End Function

    Public Function GetProperties(ByVal attributes() As System.Attribute) As System.ComponentModel.PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
        Return Me.FilterProperties(System.ComponentModel.TypeDescriptor.GetProperties(Me, attributes, True))
    End Function

    Public Function GetProperties() As System.ComponentModel.PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
        Return Me.FilterProperties(System.ComponentModel.TypeDescriptor.GetProperties(Me, True))
    End Function

    Public Function GetPropertyOwner(ByVal pd As System.ComponentModel.PropertyDescriptor) As Object Implements ICustomTypeDescriptor.GetPropertyOwner
        Return Me
    End Function

#End Region

    Public Shadows Property Background() As Color Implements IGenericAttributes.Background
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal Value As Color)
            MyBase.BackColor = Value
        End Set
    End Property

    Public Property Border() As Boolean Implements IGenericAttributes.Border
        Get
            Return Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            Else
                Me.BorderStyle = System.Windows.Forms.BorderStyle.None
            End If
        End Set
    End Property

    Public Property Focus() As Boolean Implements IGenericAttributes.Focus
        Get
            Return MyBase.Focused
        End Get
        Set(ByVal Value As Boolean)
            ' A ContainedForm manages focus itself. On any other form, True focuses the form, and
            ' False does nothing.
            Dim fm As WidgetControl.ContainedForm = TryCast(ImmediateParentForm, WidgetControl.ContainedForm)
            If fm IsNot Nothing Then
                fm.ApplicationFocus = Value
            Else
                If Value AndAlso ImmediateParentForm IsNot Nothing Then
                    ImmediateParentForm.Focus()
                End If
            End If
        End Set
    End Property

    Public Shadows Property Height() As Integer Implements IGenericAttributes.Height
        Get
            Return WidgetControl.WidgetSharedLibrary.DialogHeight(Me)
        End Get
        Set(ByVal Value As Integer)
            WidgetControl.WidgetSharedLibrary.DialogHeight(Me) = Value
        End Set
    End Property

    Public Shadows Property HelpFile() As String Implements IGenericAttributes.HelpFile
        Get
            Return m_helpFile
        End Get
        Set(ByVal Value As String)
            m_helpFile = Value
        End Set
    End Property
    Dim m_helpFile As String

    Public Shadows Property HelpTopic() As String Implements IGenericAttributes.HelpTopic
        Get
            Return m_helpTopic
        End Get
        Set(ByVal Value As String)
            m_helpTopic = Value
        End Set
    End Property
    Dim m_helpTopic As String

    Public ReadOnly Property InsideHeight() As Integer Implements IGenericAttributes.InsideHeight
        Get
            Dim clientHeight = Me.ClientSize.Height
            ' For a level-0 widget, the inside size is the client size of the hosting form, not of
            ' this control.
            If WidgetControl.WidgetSharedLibrary.IsLevel0Widget(Me) Then
                clientHeight = ImmediateParentForm.ClientSize.Height
            End If
            Return clientHeight
        End Get
    End Property

    Public ReadOnly Property InsideWidth() As Integer Implements IGenericAttributes.InsideWidth
        Get
            Dim clientWidth = Me.ClientSize.Width
            If WidgetControl.WidgetSharedLibrary.IsLevel0Widget(Me) Then
                clientWidth = ImmediateParentForm.ClientSize.Width
            End If
            Return clientWidth
        End Get
    End Property

    Public Property RestoreScreen() As Boolean Implements IGenericAttributes.RestoreScreen
        Get
            Return False
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    Public Property StackingOrder() As Integer Implements IGenericAttributes.StackingOrder
        Get
            ' Without a parent, the getter reaches no Return and yields the default 0.
            If Me.Parent IsNot Nothing AndAlso Me.Parent.Controls IsNot Nothing Then
                Return Me.Parent.Controls.IndexOf(Me)
            End If
        End Get
        Set(ByVal value As Integer)
            If Me.Parent IsNot Nothing AndAlso Me.Parent.Controls IsNot Nothing Then
                Me.Parent.Controls.SetChildIndex(Me, value)
            End If
        End Set
    End Property

    Public Property UserData() As String Implements IGenericAttributes.UserData
        Get
            Return m_userData
        End Get
        Set(ByVal value As String)
            m_userData = value
        End Set
    End Property
    Dim m_userData As String

    Public ReadOnly Property Version() As String Implements IGenericAttributes.Version
        Get
            Return m_Version
        End Get

    End Property
    Const m_Version As String = "10.0"

    Public Shadows Property Visible() As Boolean Implements IGenericAttributes.Visible
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal Value As Boolean)
            WidgetControl.WidgetSharedLibrary.Visible(Me) = Value
        End Set
    End Property

    Public Shadows Property Width() As Integer Implements IGenericAttributes.Width
        Get
            Return WidgetControl.WidgetSharedLibrary.DialogWidth(Me)
        End Get
        Set(ByVal Value As Integer)
            WidgetControl.WidgetSharedLibrary.DialogWidth(Me) = Value
        End Set
    End Property

    Public Shadows Property X() As Integer Implements IGenericAttributes.X
        Get
            Return WidgetControl.WidgetSharedLibrary.DialogX(Me)
        End Get
        Set(ByVal Value As Integer)
            WidgetControl.WidgetSharedLibrary.DialogX(Me) = Value
        End Set
    End Property

    Public Shadows Property Y() As Integer Implements IGenericAttributes.Y
        Get
            Return WidgetControl.WidgetSharedLibrary.DialogY(Me)
        End Get
        Set(ByVal Value As Integer)
            WidgetControl.WidgetSharedLibrary.DialogY(Me) = Value
        End Set
    End Property

    Public Property Maximizable() As Boolean Implements IDialogAttributes.Maximizable
        Get
            Return WidgetControl.WidgetSharedLibrary.Maximizable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetControl.WidgetSharedLibrary.Maximizable(Me) = value
        End Set
    End Property

    Public Property Minimizable() As Boolean Implements IDialogAttributes.Minimizable
        Get
            Return WidgetControl.WidgetSharedLibrary.Minimizable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetControl.WidgetSharedLibrary.Minimizable(Me) = value
        End Set
    End Property

    Public Property Movable() As Boolean Implements IDialogAttributes.Movable
        Get
            Return WidgetControl.WidgetSharedLibrary.Movable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetControl.WidgetSharedLibrary.Movable(Me) = value
        End Set
    End Property

    Public Property Resizable() As Boolean Implements IDialogAttributes.Resizable
        Get
            Return WidgetControl.WidgetSharedLibrary.Resizable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetControl.WidgetSharedLibrary.Resizable(Me) = value
        End Set
    End Property

    Public Shadows Property SystemMenu() As String() Implements IDialogAttributes.SystemMenu
        Get
            Return WidgetControl.WidgetSharedLibrary.SystemMenu(Me)
        End Get
        Set(ByVal value As String())
            WidgetControl.WidgetSharedLibrary.SystemMenu(Me) = value
        End Set
    End Property

    Public Property S_SYS_MENU() As String Implements IDialogAttributes.S_SYS_MENU
        Get
            ' Returns only the first menu entry, or an empty string if there is none. The setter
            ' replaces the whole menu with that single entry.
            If Me.SystemMenu.Length = 0 Then Return String.Empty
            Return SystemMenu(0)
        End Get
        Set(ByVal value As String)
            Dim tempList = New Generic.List(Of String)
            tempList.Add(value)
            Me.SystemMenu = tempList.ToArray
        End Set
    End Property

    Public Property A_SYS_MENU() As String() Implements IDialogAttributes.A_SYS_MENU
        Get
            Return Me.SystemMenu
        End Get
        Set(ByVal value As String())
            Me.SystemMenu = value
        End Set
    End Property

    Public ReadOnly Property SystemMenuCount() As Integer Implements IDialogAttributes.SystemMenuCount
        Get
            Return WidgetControl.WidgetSharedLibrary.SystemMenuCount(Me)
        End Get
    End Property

    Public ReadOnly Property SystemMenuEvent() As Integer Implements IDialogAttributes.SystemMenuEvent
        Get
            Return WidgetControl.WidgetSharedLibrary.SystemMenuEvent(Me)
        End Get
    End Property

    Public Shadows Property Title() As String Implements IDialogAttributes.Title
        Get
            Return WidgetControl.WidgetSharedLibrary.DialogTitle(Me)
        End Get
        Set(ByVal Value As String)
            WidgetControl.WidgetSharedLibrary.DialogTitle(Me) = Value
        End Set
    End Property

    Public Property Closeable() As Boolean
        Get
            Return WidgetControl.WidgetSharedLibrary.Closable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetControl.WidgetSharedLibrary.Closable(Me) = value
        End Set
    End Property

    Public Property Directory() As String
        Get
            If m_directoryObj IsNot Nothing Then
                Return m_directoryObj.FullName
            Else
                Return String.Empty
            End If
        End Get
        Set(ByVal value As String)

            ' The checks on the value happen before NormalizeDirPath, so a relative or
            ' drive-relative value must already exist relative to the process current directory.
            If IO.Directory.Exists(value) Then
                Dim directoryPath As String = NormalizeDirPath(value)
                Dim pathInfo As DirectoryInfo = New DirectoryInfo(directoryPath)
                directoryPath = ResolveDirectoryCase(pathInfo)
                Dim rootKey As String = IO.Directory.GetDirectoryRoot(directoryPath)

                ' Compares only the drive letter and colon. Only rootKey is lower-cased, so this
                ' relies on the list's Drive text being lower case. For example, "d:\" does not
                ' start with "c:", so the drive is switched.
                If Not rootKey.ToLower.StartsWith(m_DriveListBox.Drive.Substring(0, rootKey.Length - 1)) Then
                    'set the current path for the drive being switched to
                    Dim newDrive As New DriveInfo(rootKey)
                    SetDrive(newDrive, directoryPath)
                Else
                    'drive is the same so we just change to the new directory
                    DirectoryObj = New DirectoryInfo(directoryPath)
                End If
            Else
                ' Set directory to the root
                Dim rootDriveName As String = IO.Directory.GetDirectoryRoot(My.Computer.FileSystem.CurrentDirectory)
                ' A folder that does not exist sends the control to the root of the process
                ' current directory.
                DirectoryObj = New DirectoryInfo(rootDriveName)
            End If
        End Set
    End Property
    Private m_directory As String = String.Empty
    Private m_directoryObj As DirectoryInfo
    Private m_root As DirectoryInfo

    Public Property FONTS() As String
        Get
            Return WidgetControl.WidgetManagement.WidgetGetFontSpec(m_hFont)
        End Get
        Set(ByVal value As String)
            Dim newFont As IntPtr
            ' The native font handle is kept, because the getter builds the font spec from it.
            Dim dotNetFont = WidgetControl.WidgetManagement.WidgetCreateFont(value, newFont)
            Me.Font = dotNetFont
            m_hFont = newFont
        End Set
    End Property
    Private m_hFont As IntPtr

    Public Property Pattern() As String
        Get
            Return m_pattern
        End Get
        Set(ByVal value As String)
            m_pattern = value
            ' Set the pattern box
            Dim cntr As Int32 = 0

            For cntr = 0 To m_PatternBox.Items.Count - 1
                ' Only the value is upper-cased. Listed masks are upper case, so "*.bas" selects
                ' "*.BAS". For a listed mask, the pattern box's SelectedIndexChanged handler does
                ' the filtering.
                If value.ToUpper = (DirectCast(m_PatternBox.Items(cntr), PatternItem)).Extension Then
                    ' An index already selected raises no change, so the handler is run here.
                    If m_PatternBox.SelectedIndex = cntr Then
                        m_PatternBox_SelectedIndexChanged(m_PatternBox, EventArgs.Empty)
                    Else
                        m_PatternBox.SelectedIndex = cntr
                    End If
                    Return
                End If
            Next

            ' May be combobox list is not containing the given extension.
            ' In this case, if the Filename box is blank then insert the passed pattern
            ' in this box (only if it contains wild characters) so that its visible to the app user.
            'Also, update m_TmpPattern as it is used to filter the IO.FileInfo array in LoadList function.
            If m_FileNameBox.TextLength = 0 OrElse IsFileMask(m_FileNameBox.Text) Then
                ' An unlisted mask is shown in the box only if the user has not typed a plain file
                ' name, so the user's input is not overwritten.
                m_FileNameBox.Text = value
                m_FileNameBox.SelectAll()
            End If

            ' m_TmpPattern is the filter that LoadList actually applies. m_pattern only keeps the
            ' value that was set.
            m_TmpPattern = m_pattern

            If m_directoryObj IsNot Nothing Then
                LoadList(m_directoryObj)
            End If
        End Set
    End Property
    Private m_pattern As String = "*.*"

    Public Shadows Property Pen() As Color
        Get
            Return Me.ForeColor
        End Get
        Set(ByVal value As Color)
            ' The colour is applied to every child control, because child controls that have their
            ' own colour set do not follow the control's ForeColor.
            Me.ForeColor = value
            m_PatternBox.ForeColor = value
            m_DriveListBox.ForeColor = value
            m_fileList.ForeColor = value
            m_folderView.ForeColor = value
            m_FileNameBox.ForeColor = value
            m_FolderName.ForeColor = value
            NetworkButton.ForeColor = value
            Label1.ForeColor = value
            Label2.ForeColor = value
            Label3.ForeColor = value
            Label4.ForeColor = value
        End Set
    End Property

    Public Property Selection() As String
        Get
            Return FullFileName()
        End Get
        Set(ByVal value As String)
            ' Sets only the text of the name box. The getter resolves that text against the
            ' current directory.
            FileName = value
        End Set
    End Property
    Private m_selection As String = String.Empty

    Private Icons As Generic.Dictionary(Of String, String)
    Private m_directories As New Generic.Dictionary(Of String, System.Windows.Forms.TreeNode)(1)
    Private m_CurrentDirs As New Generic.Dictionary(Of String, String)
    Private m_CurrentDrive As String = String.Empty
    Private m_TmpPattern As String = "*.*"
    Private Const SELECTIONEVENT As Short = 0
    Private m_ErrorProcessing As Boolean = False
    Private m_LastDriveSelected As Integer = 0

#Region "ICustomTypeDescriptor implementation instance helper functions"

    ''' <summary>
    ''' Returns the full name of the file selected in the dialog.
    ''' </summary>
    Private Function FullFileName() As String
        Dim fileResult As String = String.Empty
        Dim tmpDir As String = m_directoryObj.FullName
        Dim tmpFileName As String = IO.Path.GetFileName(FileName)

        ' A name with no directory part, or one starting with "." (such as "..\a.txt"), is
        ' combined with the current directory. Any other name is returned as it was typed.
        If tmpFileName = FileName OrElse FileName.StartsWith(".") Then
            ' The FileName is filename only (default case), prefix the file's directory name.
            fileResult = IO.Path.Combine(tmpDir, FileName)
        Else
            ' The FileName contains fully qualified pathname
            fileResult = FileName
        End If
        Return fileResult
    End Function

    ''' <summary>
    ''' Returns the full directory path that corresponds to the given path.
    ''' </summary>
    ''' <param name="path">Directory path.</param>
    ''' <returns>Normalized directory path.</returns>
    Private Function NormalizeDirPath(ByVal path As String) As String
        Dim tmpPath As String = path
        Dim tmpRoot As String = Me.Root.FullName
        Dim tmpDir As String = m_directoryObj.FullName
        Dim returnPath As String = String.Empty

        If String.IsNullOrEmpty(tmpPath) Then
            returnPath = m_directoryObj.FullName
            Return returnPath
        End If

        ' A drive-relative form such as "d:temp" resolves against the folder last visited on that
        ' drive. With m_CurrentDirs("D:\") = "D:\work", the result is "D:\work\temp".
        If tmpPath.IndexOf(":") = 1 Then
            ' Drive specified
            tmpRoot = tmpPath.Substring(0, 2).ToUpper + "\"
            tmpPath = tmpPath.Substring(2)
        ElseIf tmpPath.StartsWith("\\") Then
            ' UNC path
            tmpRoot = IO.Directory.GetDirectoryRoot(tmpPath)
            ' Leaves only the part after the share root, so "\\srv\sh\x" keeps "\x".
            tmpPath = tmpPath.Substring(tmpRoot.Length)
        Else
            ' no drive or UNC path specified.
        End If

        ' The keys of m_CurrentDirs are upper-case roots such as "C:\". A root never visited falls
        ' back to the root itself.
        If m_CurrentDirs.ContainsKey(tmpRoot.ToUpper) Then
            tmpDir = m_CurrentDirs(tmpRoot.ToUpper)
        Else
            tmpDir = tmpRoot
        End If

        If String.IsNullOrEmpty(tmpPath) Then
            returnPath = tmpDir
            Return returnPath
        End If

        ' A leading slash means the path is rooted at the drive: "d:\temp" becomes "D:\temp". With
        ' no drive given, it is rooted at the root of the current tree.
        If tmpPath.StartsWith("\") OrElse tmpPath.StartsWith("/") Then

            ' A remaining double backslash is returned unchanged as a UNC path.
            If tmpPath.StartsWith("\\") Then
                returnPath = tmpPath
            Else
                returnPath = IO.Path.Combine(tmpRoot, tmpPath.Substring(1))
            End If

        Else
            'it is a relative path
            returnPath = IO.Path.Combine(tmpDir, tmpPath)
        End If

        Return returnPath
    End Function

    ''' <summary>
    ''' Validates user provided path string and returns a proper full path
    ''' without illegal characters. If only filename with no path specified 
    ''' returns full filepath. 
    ''' </summary>
    ''' <param name="path">String to validate.</param>
    ''' <param name="fullPath">Valid full path generated from the given path.</param>
    ''' <remarks>
    ''' Path comprised of only a filename does not correlate to a directory;
    ''' therefore, it cannot be resolved by the ResolveDirectoryCase method.
    ''' Therefore, this method is used to resolve the directory's correct
    ''' case provided the path contains a filename.
    ''' </remarks>
    Private Function ValidateFilePath(ByVal path As String, ByRef fullPath As String) As Boolean
        Dim validatedPath As String = path.Trim
        Dim fileName As String = String.Empty
        Dim fullDirPath As String = String.Empty
        fullPath = validatedPath

        Try
            ' Validate the path and generate a platform-independent path.
            validatedPath = NormalizeDirPath(validatedPath)

            'path should specify a directory otherwise no processing can occur.
            ' Call IsDirectory method and if true pass ByRef validatedPath so that
            ' Exists and casing can be checked and resolved.
            If IsDirectory(validatedPath) Then
                'Return full dir path if not already.
                fullDirPath = IO.Path.GetFullPath(validatedPath)
                ' A directory result always ends in "\". GetFileName on it then gives an empty
                ' name, and ProcessSelectionEvent replaces that with the current pattern.
                If fullDirPath.EndsWith("\"c) Then
                    fullPath = fullDirPath
                Else
                    fullPath = fullDirPath & "\"
                End If
                Return True
            End If

            'Validate filename if path contains filename.
            fileName = IO.Path.GetFileName(validatedPath)
            Dim tmpDir As String

            ' A bare name, with no directory part, is taken relative to the current directory.
            If fileName = validatedPath Then
                'FilePath contains no dir path, therefore, it defaults to current m_DirectoryObj.
                tmpDir = m_directoryObj.FullName
                fullPath = IO.Path.Combine(tmpDir, fileName)
                Return True

            Else
                ' The directory part is whatever comes before the last occurrence of the file
                ' name.
                Dim fileNameIndex As Integer = validatedPath.LastIndexOf(fileName)
                Dim tmpPath As String = validatedPath.Substring(0, fileNameIndex)
                fullDirPath = IO.Path.GetFullPath(tmpPath)
                fullPath = IO.Path.Combine(fullDirPath, fileName)

            End If

        Catch ex As Exception
            ' Any path error is shown to the user, and False is returned. ProcessSelectionEvent
            ' then stops without changing drive or directory.
            Dim errorMsg As String = String.Concat("File Error:", vbLf, vbLf, "'", _
                   validatedPath, "'", vbLf, vbLf, ex.Message)
            MsgBox(errorMsg, MsgBoxStyle.Exclamation, "BPlus Error")
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Checks if the given path string corresponds to a directory return True.
    ''' </summary>
    ''' <param name="path">String path.</param>
    ''' <returns>True if string path specifies a directory. </returns>
    Private Function IsDirectory(ByRef path As String) As Boolean
        Dim isDir As Boolean = False

        Try
            Dim pathInfo As New DirectoryInfo(path)

            If pathInfo.Exists Then
                isDir = True
                ' On success, the caller's path is replaced with the case-resolved one, because
                ' the argument is passed ByRef.
                path = ResolveDirectoryCase(pathInfo)
            ElseIf path.EndsWith("\"c) OrElse _
            path.EndsWith("/"c) OrElse _
            path.EndsWith("."c) Then
                ' A path that does not exist but ends in "\", "/" or "." (such as "..") still
                ' counts as a directory.
                isDir = True
            End If

        Catch ex As Exception
            isDir = False
        End Try

        Return isDir
    End Function

    ''' <summary>
    ''' Checks the casing of the given directory path relative to
    ''' the file system and corrects it if it is different.
    ''' </summary>
    ''' <param name="pathInfo">Directory object.</param>
    ''' <returns>Same directory path with resolved casing.</returns>
    Private Function ResolveDirectoryCase(ByVal pathInfo As DirectoryInfo) As String
        Dim parentObj As DirectoryInfo = pathInfo.Parent
        'the directory root for the given directory path.
        Dim rootPath As String = pathInfo.Root.FullName

        If Not rootPath.EndsWith(IO.Path.DirectorySeparatorChar) Then
            rootPath &= "\"
        End If

        Dim nodeName As String = pathInfo.Name
        Dim resolvedPath As String = String.Empty
        Dim correctPath As String = String.Empty

        While parentObj IsNot Nothing
            Dim matchingNodes() As DirectoryInfo = parentObj.GetDirectories(nodeName)
            Dim child As DirectoryInfo

            For Each child In matchingNodes

                If String.Equals(child.Name, nodeName, _
                                StringComparison.CurrentCultureIgnoreCase) Then

                    ' parent node matched, preserve case for correct path
                    correctPath = child.Name & "\" & correctPath
                End If

            Next

            nodeName = parentObj.Name
            parentObj = parentObj.Parent
        End While

        ' Empty when the path is a root (it has no parent) or when no level matched.
        If String.IsNullOrEmpty(correctPath) Then
            ' no match or root driver, return the pathInfo.FullName
            resolvedPath = pathInfo.FullName
        Else
            resolvedPath = rootPath & correctPath

            ' Each level adds a trailing "\", so the last one is removed here.
            If resolvedPath.EndsWith("\"c) Then
                resolvedPath = resolvedPath.Remove(resolvedPath.LastIndexOf("\"), 1)
            End If

        End If
        Return resolvedPath
    End Function


    Private Property DirectoryObj() As DirectoryInfo
        Get
            Return m_directoryObj
        End Get
        Set(ByVal Value As DirectoryInfo)
            ' Set the member value
            m_directoryObj = Value

            ' Set the root (in case it changed)
            Root = m_directoryObj.Root

            'Build the hierachry in the m_folderView and synchronize with the file list.
            BuildHierarchy()
        End Set
    End Property

    Private Property FileName() As String
        Get
            Return m_FileNameBox.Text
        End Get
        Set(ByVal Value As String)
            m_FileNameBox.Text = Value
        End Set
    End Property

    Private Property Root() As DirectoryInfo
        Get
            Return m_root
        End Get
        Set(ByVal Value As DirectoryInfo)
            m_root = Value

            ' This must run after m_directoryObj is set, because it reads its FullName. The
            ' drive's remembered folder is recorded only the first time its root is seen; after
            ' that, AfterSelect and SetDrive keep it up to date.
            If Not m_CurrentDirs.ContainsKey(m_root.FullName.ToUpper) Then _
                 m_CurrentDirs.Add(m_root.FullName.ToUpper, m_directoryObj.FullName)

            ' Build directory tree
            BuildDirectoryTree()
        End Set
    End Property

    ''' <summary>
    ''' Only the root and its first-level folders are built here. Deeper levels are added when a
    ''' folder is selected in m_folderView_AfterSelect.
    ''' </summary>
    Private Sub BuildDirectoryTree()
        m_directories.Clear()
        m_folderView.Nodes.Clear()

        Dim root As System.Windows.Forms.TreeNode
        Dim child As System.Windows.Forms.TreeNode

        ' Wire up root TreeNode
        root = New System.Windows.Forms.TreeNode(m_root.Name)

        root.Tag = m_root

        root.ImageKey = "m_Drive"
        root.SelectedImageKey = "m_Drive"

        ' Wire up first level subdirectories
        Dim subDir As DirectoryInfo

        For Each subDir In m_root.GetDirectories

            child = New System.Windows.Forms.TreeNode(subDir.Name)

            child.ImageKey = "m_FolderClosed"

            child.Tag = subDir

            ' m_directories uses the default, case-sensitive comparer, so lookups need FullName in
            ' the same case. The Directory setter resolves the case for this reason.
            m_directories.Add(subDir.FullName, child)

            root.Nodes.Add(child)
        Next

        m_directories.Add(m_root.FullName, root)

        m_folderView.Nodes.Add(root)

        ' Expand root folder
        root.Expand()
    End Sub

    ''' <summary>
    ''' Walks up from the current directory until it reaches a folder that already has a node (the
    ''' root or a first-level folder), building the missing chain of nodes. For example, with root
    ''' C:\ and current folder C:\a\b\c, the nodes c and b are created, b holding c, and b is hung
    ''' under the existing C:\a node. The new nodes are not added to m_directories.
    ''' </summary>
    Private Sub BuildHierarchy()
        ' Build the hierarchy in the m_folderView
        Dim current As IO.DirectoryInfo = m_directoryObj
        Dim child As System.Windows.Forms.TreeNode
        Dim child2 As System.Windows.Forms.TreeNode = Nothing
        Dim parent As System.Windows.Forms.TreeNode = Nothing
        Dim parentNode As System.Windows.Forms.TreeNode = Nothing

        ' Build parent path (we already have self path)
        While current.Parent IsNot Nothing AndAlso Not m_directories.ContainsKey(current.FullName)
            ' Create new node
            child = New System.Windows.Forms.TreeNode(current.Name)

            child.ImageKey = "m_FolderClosed"

            child.Tag = current
            ' Add child
            If child2 Is Nothing Then
                child2 = child
            End If

            If parent IsNot Nothing Then
                child.Nodes.Add(parent)
            End If

            parent = child

            ' Split
            current = current.Parent
        End While
        ' Found root so add parent to the root node
        If parent IsNot Nothing Then
            m_directories(current.FullName).Nodes.Add(parent)
        End If

        If child2 IsNot Nothing Then
            ' child2 is the deepest new node, which is the current directory itself. Selecting it
            ' raises AfterSelect, and that handler loads the file list and the folder label.
            m_folderView.SelectedNode = child2
        Else
            ' The current directory already had a node, so that existing node is selected.
            m_folderView.SelectedNode = m_directories(m_directoryObj.FullName)
        End If
    End Sub

    Private Sub LoadList(ByVal dirInfo As DirectoryInfo)
        Dim current As System.Windows.Forms.TreeNode

        Dim file As FileInfo

        ' Clear file list. Mono raises AfterSelect for the nodes being removed, which would put
        ' a file nobody chose in the name box, so the handler is off while the list is cleared.
        RemoveHandler m_fileList.AfterSelect, AddressOf m_fileList_AfterSelect
        m_fileList.Nodes.Clear()
        AddHandler m_fileList.AfterSelect, AddressOf m_fileList_AfterSelect

        If dirInfo IsNot Nothing Then
            For Each file In GetFiles(dirInfo)
                ' Icons are stored in the image list under the file extension, such as ".txt".
                ' Each extension is extracted only once.
                If Not m_imageList.Images.ContainsKey(file.Extension) Then
                    AddIcon(file.Extension)
                End If

                current = New System.Windows.Forms.TreeNode(file.Name)
                current.ImageKey = file.Extension
                current.SelectedImageKey = file.Extension

                current.Tag = file

                m_fileList.Nodes.Add(current)
            Next
        End If
    End Sub

    ''' <summary>
    ''' The files of dirInfo that m_TmpPattern matches, whatever the case of either, as GetFiles
    ''' matches on Windows. A file system that tells case apart (Linux) has GetFiles match case, so
    ''' there the names are matched here: "*" any run of characters, "?" one, "*.*" every file.
    ''' </summary>
    Private Function GetFiles(ByVal dirInfo As DirectoryInfo) As FileInfo()
        If IO.Path.DirectorySeparatorChar = "\"c OrElse m_TmpPattern = "*.*" Then Return dirInfo.GetFiles(m_TmpPattern)
        Dim mask As New Regex("^" & Regex.Escape(m_TmpPattern).Replace("\*", ".*").Replace("\?", ".") & "$", RegexOptions.IgnoreCase)
        Return Array.FindAll(dirInfo.GetFiles(), Function(f) mask.IsMatch(f.Name))
    End Function

    Private Sub AddIcon(ByVal fileType As String)
        Try
            ' An extension with no entry in Icons gets a copy of the generic image.
            If Not Icons.ContainsKey(fileType) Then
                m_imageList.Images.Add(fileType, m_imageList.Images("m_Generic"))
            Else
                Dim index As Integer = 0

                Dim iconInfo As String = Icons(fileType)
                Dim iconFile As String = String.Empty
                Dim indexStr As String = String.Empty
                ' Icon info has the form "file,index". For example, "app.exe,2" gives the file
                ' "app.exe" and index 2. Without a comma, index 0 is used.
                Dim delimIndex As Integer = iconInfo.IndexOf(",")

                ' Break the icon info into the icon file part and the icon index part.
                If delimIndex > 0 Then
                    iconFile = iconInfo.Substring(0, delimIndex)
                    indexStr = iconInfo.Substring(delimIndex + 1)
                Else
                    iconFile = iconInfo
                End If

                ' Now process the index value
                If Not String.IsNullOrEmpty(indexStr) Then
                    Dim indexResult As Boolean = Int32.TryParse(indexStr, index)

                    If indexResult Then

                        ' A negative index is clamped to 0.
                        If index < 0 Then
                            index = 0
                        End If
                    Else
                        ' An index that cannot be parsed adds no image. The check in LoadList will
                        ' then try again for the next file with this extension.
                        Return
                    End If
                End If

                Dim iconHandle As IntPtr = IconDictionary.ExtractIcon(Me.Handle.ToInt32, iconFile, index)

                ' A zero handle means no icon was extracted, so the generic image is used.
                If Not iconHandle.Equals(IntPtr.Zero) Then
                    Using fileIcon As Icon = Icon.FromHandle(iconHandle)
                        m_imageList.Images.Add(fileType, fileIcon.ToBitmap)
                    End Using
                    IconDictionary.DestroyIcon(iconHandle)
                Else
                    m_imageList.Images.Add(fileType, m_imageList.Images("m_Generic"))
                End If

            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub m_DriveListBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_DriveListBox.SelectedIndexChanged
        If m_ErrorProcessing Then Return
        Dim newPath As System.IO.DirectoryInfo

        For Each drive As System.IO.DriveInfo In My.Computer.FileSystem.Drives

            ' drive.Name is lower-cased without its trailing "\" and compared with the list entry
            ' up to its " [label]", for example "c:" or this machine's "/".
            If drive.Name.ToLower.TrimEnd("\"c) = Me.m_DriveListBox.Drive.Split("["c)(0).TrimEnd Then
                Dim newDrive As New DriveInfo(m_DriveListBox.Drive)

                If Not newDrive.IsReady Then
                    MsgBox("Drive not ready.", MsgBoxStyle.Exclamation, "BPlus")
                    ' Resetting SelectedIndex raises this handler again. The flag makes that
                    ' nested call return at once.
                    m_ErrorProcessing = True
                    m_DriveListBox.SelectedIndex = m_LastDriveSelected
                    m_ErrorProcessing = False

                    Return
                End If
                ' The index is recorded only once the drive is known to be ready. The recorded
                ' index is the one restored on the next failure.
                m_LastDriveSelected = m_DriveListBox.SelectedIndex
                'Next check to see if we've already been at the new drive
                If m_CurrentDirs.ContainsKey(drive.RootDirectory.Name) Then
                    newPath = New DirectoryInfo(m_CurrentDirs(drive.RootDirectory.Name))
                Else
                    newPath = New DirectoryInfo(drive.RootDirectory.Name)
                End If

                DirectoryObj = newPath
                Exit Sub
            End If
        Next
    End Sub

    Private Sub m_FolderName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_FolderName.TextChanged
        SetFileNameBoxToolTip()
    End Sub

    Private Sub m_folderView_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles m_folderView.AfterSelect
        Dim current As System.Windows.Forms.TreeNode
        Dim dirChild As System.Windows.Forms.TreeNode

        Dim currentObj As DirectoryInfo

        ' Double cast to get the appropriate folder info
        If e.Node.Tag.GetType Is GetType(System.IO.DriveInfo) Then
            currentObj = (DirectCast(e.Node.Tag, System.IO.DriveInfo)).RootDirectory
        Else
            currentObj = (DirectCast(e.Node.Tag, System.IO.DirectoryInfo))
        End If

        ' Clears the children of sibling folders so that only the selected branch stays expanded.
        ' They are built again when a sibling is selected.
        If e.Node.Parent IsNot Nothing Then
            ' Remove all children of siblings (if they exist) which expand the node
            For Each dirChild In e.Node.Parent.Nodes

                If dirChild IsNot e.Node Then
                    dirChild.Nodes.Clear()
                    dirChild.ImageKey = "m_FolderClosed"
                End If

            Next
        End If


        ' The directory info determines most everything
        m_directoryObj = currentObj

        ' Remembers this folder as the drive's current folder, but only for roots already recorded
        ' by the Root setter.
        If m_CurrentDirs.ContainsKey(currentObj.Root.FullName.ToUpper) Then
            m_CurrentDirs(currentObj.Root.FullName.ToUpper) = currentObj.FullName
        End If

        LoadList(m_directoryObj)

        m_FolderName.Text = currentObj.FullName
        'set ToolTip to full path.
        m_toolTip.SetToolTip(m_FolderName, m_FolderName.Text)

        ' Captured before the children are added, so ExpandAll runs only when the node had no
        ' children on entry.
        Dim expand As Boolean = e.Node.Nodes.Count > 0
        e.Node.Nodes.Clear()
        ' Build children directory structure

        For Each child As DirectoryInfo In currentObj.GetDirectories()
            current = New System.Windows.Forms.TreeNode(child.Name)
            current.ImageKey = "m_FolderClosed"

            current.Tag = child

            e.Node.Nodes.Add(current)
        Next

        If Not expand Then
            e.Node.ExpandAll()
        End If

        e.Node.ImageKey = "m_FolderOpened"
    End Sub

    Private Sub m_PatternBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_PatternBox.SelectedIndexChanged

        If m_PatternBox.SelectedItem IsNot Nothing Then
            m_TmpPattern = CType(m_PatternBox.SelectedItem, WFile.PatternItem).Extension

            ' It is OK to modify the FileNameBox text but only if there is NO input from a user.
            ' Otherwise it is annoying as user's input may get lost while he may still be typing the 
            ' filename.

            If m_FileNameBox.TextLength = 0 OrElse IsFileMask(m_FileNameBox.Text) Then
                ' Same rule as in the Pattern setter: the name box is overwritten only when it is
                ' empty or already holds a mask.
                m_FileNameBox.Text = m_TmpPattern
                m_FileNameBox.SelectAll()
            End If

            If m_directoryObj IsNot Nothing Then
                LoadList(m_directoryObj)
            End If
        End If

    End Sub


    Private Sub m_fileList_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles m_fileList.AfterSelect
        Dim filePath As String = (DirectCast(e.Node.Tag, System.IO.FileInfo)).FullName
        Dim fileName As String = (DirectCast(e.Node.Tag, System.IO.FileInfo)).Name

        ' Update the filename box with the new file name
        m_FileNameBox.Text = fileName

    End Sub

    Private Sub m_fileList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_fileList.DoubleClick
        ProcessSelectionEvent()
    End Sub

    Private Sub m_fileList_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles m_fileList.KeyUp

        If e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Return Then
            ProcessSelectionEvent()
        End If

    End Sub

    Private Sub NetworkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NetworkButton.Click
        Dim result As System.Windows.Forms.DialogResult = m_FolderBrowserDialog.ShowDialog()

        If result = System.Windows.Forms.DialogResult.OK AndAlso _
           IO.Directory.Exists(m_FolderBrowserDialog.SelectedPath) Then

            ' The dialog's own result is not enough: the chosen folder must also exist.
            DirectoryObj = New DirectoryInfo(m_FolderBrowserDialog.SelectedPath)

        End If
    End Sub

    Private Function IsFileMask(ByVal text As String) As Boolean
        'mask is a name that contains DOS-style filemask characters (* or ?).
        If Not String.IsNullOrEmpty(text) Then

            If text.Contains("*") OrElse text.Contains("?") Then
                Return True
            End If

        End If
        Return False
    End Function

    Private Sub m_FileNameBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_FileNameBox.TextChanged
        SetFileNameBoxToolTip()
    End Sub


    Private Sub SetFileNameBoxToolTip()
        ' No tooltip is shown for an empty box or a mask. Otherwise the tooltip shows the full
        ' path that Selection would return.
        If m_FileNameBox.TextLength = 0 OrElse IsFileMask(m_FileNameBox.Text) Then
            m_toolTip.SetToolTip(m_FileNameBox, String.Empty)
        Else
            'set ToolTip to the current full path for the current file selected.
            Dim fullPath As String = FullFileName()
            m_toolTip.SetToolTip(m_FileNameBox, fullPath)
        End If
    End Sub

    Private Sub m_FileNameBox_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles m_FileNameBox.KeyUp

        If e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Return Then
            ProcessSelectionEvent()
            ' Selecting the text lets the next typed name replace it.
            m_FileNameBox.SelectAll()
        End If

    End Sub

    Private Sub ProcessSelectionEvent()
        Dim fullPath As String = String.Empty
        Dim fileName As String = String.Empty

        ' Enter on an empty box re-applies the current pattern.
        If m_FileNameBox.TextLength = 0 Then
            m_FileNameBox.Text = m_TmpPattern
        End If

        'Do not read and change drives if FilePath is not specified or is invalid.
        If Not ValidateFilePath(m_FileNameBox.Text, fullPath) Then Exit Sub

        fileName = IO.Path.GetFileName(fullPath)

        If String.IsNullOrEmpty(fileName) Then
            fileName = m_TmpPattern
        End If

        ' There is a path specified. It is either a valid file specification or it isn't.
        If IsFileMask(fileName) Then
            ' It is a file mask (contains * or ? (and possibly a path)). 
            ' See if we need to change drives.
            ' Get the full path (resolves items like ".." or "..\..\file.*")
            ' See if we've changed drives. And if so, get the new path.

            ' Remember this filter
            m_TmpPattern = fileName

            Dim currentPath As String
            Dim directoryName As String

            ' This keeps everything up to the last "\". GetDirectoryName then drops the trailing
            ' slash: "C:\a\b\" becomes "C:\a\b". For "C:\", GetDirectoryName returns Nothing, and
            ' the root is used instead.
            Dim fullDirPath As String = GetDirectoryPath(fullPath)

            ' The directory in which to look at.
            directoryName = IO.Path.GetDirectoryName(fullDirPath)

            Dim root As String = IO.Path.GetPathRoot(fullDirPath)

            If directoryName Is Nothing Then
                directoryName = root
            End If
            'Check if file is on a different drive and whether drive exists.
            If root.ToUpper <> m_root.FullName.ToUpper Then

                If root.StartsWith("\\") Then
                    ' UNC path 
                    If Not IO.Directory.Exists(root) Then
                        MsgBox("Network drive not ready.", MsgBoxStyle.Exclamation, "BPlus")
                        Return
                    End If

                    'valid UNC name specified, set DirectoryObj.
                    DirectoryObj = New DirectoryInfo(directoryName)
                Else

                    Dim newDriveObj As New DriveInfo(root)

                    If Not newDriveObj.IsReady Then
                        MsgBox("Drive not ready.", MsgBoxStyle.Exclamation, "BPlus")
                        Return
                    End If

                    SetDrive(newDriveObj, directoryName)
                End If

            Else 'Check if dir on same drive is being changed
                currentPath = directoryName

                If currentPath.ToUpper() <> m_directoryObj.FullName.ToUpper Then
                    ' Change directories
                    Dim info As New IO.DirectoryInfo(currentPath)

                    If info.Exists Then
                        DirectoryObj = info
                    End If

                Else
                    ' Not changing dirs, but we must filter according to m_TmpPattern
                    LoadList(m_directoryObj)
                End If
            End If

            'A filename is given to read, set filenamebox text to this.
            m_FileNameBox.Text = fileName

        Else
            ' Constructing the control with DoEvents = False suppresses this event.
            If m_PassEvents Then WidgetManagement.BPW_log_event(Me, SELECTIONEVENT, "SELECTION")
        End If

    End Sub

    ''' <summary>
    ''' Records newPath as the remembered folder for the drive before changing the drive list. The
    ''' list's SelectedIndexChanged handler reads m_CurrentDirs to decide where to go.
    ''' </summary>
    Private Sub SetDrive(ByVal newDrive As DriveInfo, ByVal newPath As String)
        Dim driveRoot As String = newDrive.Name.ToUpper

        If m_CurrentDirs.ContainsKey(driveRoot) Then

            If m_CurrentDirs(driveRoot) <> newPath Then
                ' Set the value. When we set the DirectoryObj, it will pick it up.
                ' If it is the current one then it won't be set again
                m_CurrentDirs(driveRoot) = newPath
            End If

        Else
            m_CurrentDirs.Add(newDrive.Name.ToUpper, newPath)
        End If

        ' DriveInfo cannot act as directory object. Get path from DriveInfo.
        ' Update Drivelist & DirectoryObj
        Dim cntr As Int32 = 0
        ' The drive list entries are the lower-case drive name without its trailing "\", for
        ' example "d:" or "/", then " [label]" if the drive has one. Only the name is compared.
        Dim newDrvLetter As String = newDrive.Name.TrimEnd("\"c).ToLower
        Dim driveVar As String
        Dim currentDriveLetter As String

        'Find Drive index and search the list based on Drive name
        For cntr = 0 To m_DriveListBox.Items.Count - 1
            driveVar = m_DriveListBox.Items(cntr)

            If newDrvLetter = driveVar.Split("["c)(0).TrimEnd Then
                currentDriveLetter = m_DriveListBox.Drive.Split("["c)(0).TrimEnd

                ' Selecting the drive that is already selected raises no change in the list, so
                ' the directory is set directly instead.
                If driveVar.Split("["c)(0).TrimEnd = currentDriveLetter Then
                    ' The new path might be on the current drive, therefore set
                    ' the directoryObj to the path associated with the new Drive
                    ' name.
                    DirectoryObj = New DirectoryInfo(newPath)
                    Return
                Else
                    'Setting the drivelistbox value will automatically
                    'call for the DirectoryObj
                    m_DriveListBox.SelectedIndex = cntr
                    Return
                End If
            End If
        Next
    End Sub

    Private Function GetDirectoryPath(ByVal fileName As String) As String
        Dim filterStartIndex As Integer
        Dim path As String = String.Empty

        filterStartIndex = fileName.LastIndexOfAny(New Char() {"\"c, IO.Path.DirectorySeparatorChar})

        If filterStartIndex = -1 Then
            path = m_directoryObj.FullName
        Else
            path = fileName.Substring(0, filterStartIndex + 1)
        End If

        Return path
    End Function

    Private Class PatternItem
        Private m_displayName As String = String.Empty
        Private m_extension As String = String.Empty

        Public Property DisplayName() As String
            Get
                Return m_displayName
            End Get
            Set(ByVal value As String)
                m_displayName = value
            End Set
        End Property

        Public Property Extension() As String
            Get
                Return m_extension
            End Get
            Set(ByVal value As String)
                m_extension = value
            End Set
        End Property

        Public Sub New(ByVal displayName As String, ByVal extension As String)
            m_displayName = displayName
            m_extension = extension
        End Sub

        Public Overrides Function ToString() As String
            ' For example, "Text (*.TXT)".
            Return m_displayName + " (" + m_extension + ")"
        End Function


    End Class

    Private Sub WFile_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Help is shown only when the host has turned it on for F1.
        If e.KeyData = Keys.F1 AndAlso WidgetManagement.ShowContextHelpOnF1 Then
            WidgetSharedLibrary.ShowContextHelp(Me, WidgetName)
        End If
    End Sub

    Private Sub WFile_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        ' Likewise, right-click help depends on the host setting.
        If e.Button = Windows.Forms.MouseButtons.Right AndAlso WidgetManagement.ShowContextHelpOnRightClick Then
            WidgetSharedLibrary.ShowContextHelp(Me, WidgetName)
        End If
    End Sub

#End Region

#End Region

End Class
