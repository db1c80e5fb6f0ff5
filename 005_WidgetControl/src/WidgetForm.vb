' Provides a Form base that replaces the native window menu and close handling with a managed
' ContextMenuStrip and per-form flags. WndProc intercepts non-client mouse messages, system
' commands, min/max queries and position changes. Clicking the window icon or right-clicking the
' caption opens the strip, SC_MOVE and caption drags are dropped when Movable is off, and SC_CLOSE
' is swallowed except on a WidgetDialog. Resizing is capped by the width and height last set
' through the shadowed Width, Height and Size. Menu clicks store the clicked index and raise
' SystemMenuClicked, and the Closeable flag is pushed to the native system menu each time
' visibility changes.
Imports System.Runtime.InteropServices

Public Class WidgetForm
    Inherits Form
    Implements IDialogAttributes

    ''' <summary>
    ''' Platform-invoke declarations and native structures for User32; the structures use sequential
    ''' layout so their field order matches the native layout read from and written to lParam.
    ''' </summary>
    Private Class Win32

        <System.Runtime.InteropServices.DllImport("User32.Dll")> _
        Public Shared Function [SendMessage](ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer
        End Function

        <StructLayout(LayoutKind.Sequential)> _
        Public Structure POINTAPI
            Dim x As Integer
            Dim y As Integer
        End Structure

        <StructLayout(LayoutKind.Sequential)> _
        Public Structure MINMAXINFO
            Dim ptReserved As POINTAPI
            Dim ptMaxSize As POINTAPI
            Dim ptMaxPosition As POINTAPI
            Dim ptMinTrackSize As POINTAPI
            Dim ptMaxTrackSize As POINTAPI
        End Structure

        <StructLayout(LayoutKind.Sequential)> _
        Public Structure WINDOWPOS
            Dim hwnd As IntPtr
            Dim hwndInsertAfter As IntPtr
            Dim x As Integer
            Dim y As Integer
            Dim cx As Integer
            Dim cy As Integer
            Dim flags As UInteger
        End Structure

        Public Enum Msgs
            WM_CONTEXTMENU = &H7B
            WM_NCHITTEST = &H84
            WM_NCRBUTTONDOWN = &HA4
            WM_NCRBUTTONUP = &HA5
            WM_NCLBUTTONDOWN = &HA1
            WM_SYSCOMMAND = &H112
            WM_CLOSE = &H10
            WM_GETMINMAXINFO = &H24
            WM_WINDOWPOSCHANGING = &H46
        End Enum

        Public Enum HitTestPosition
            HTERROR = (-2)
            HTTRANSPARENT = (-1)
            HTNOWHERE = 0
            HTCLIENT = 1
            HTCAPTION = 2
            HTSYSMENU = 3
            HTGROWBOX = 4
            HTSIZE = (HTGROWBOX)
            HTMENU = 5
            HTHSCROLL = 6
            HTVSCROLL = 7
            HTMINBUTTON = 8
            HTMAXBUTTON = 9
            HTLEFT = 10
            HTRIGHT = 11
            HTTOP = 12
            HTTOPLEFT = 13
            HTTOPRIGHT = 14
            HTBOTTOM = 15
            HTBOTTOMLEFT = 16
            HTBOTTOMRIGHT = 17
            HTBORDER = 18
            HTREDUCE = HTMINBUTTON
            HTZOOM = HTMAXBUTTON
            HTSIZEFIRST = HTLEFT
            HTSIZELAST = HTBOTTOMRIGHT
            HTOBJECT = 19
            HTCLOSE = 20
            HTHELP = 21
        End Enum

        Public Const SC_MOVE As Integer = 61456
        Public Const SC_CLOSE As Integer = 61536
        Const MF_BYCOMMAND As Integer = &H0
        Const MF_BYPOSITION As Integer = &H400
        Const MF_GRAYED As Integer = 1
        Const MF_ENABLED As Integer = 0
        ' APIs    
        <System.Runtime.InteropServices.DllImport("User32.Dll")> _
        Public Shared Function GetSystemMenu(ByVal hWnd As IntPtr, ByVal revert As Integer) As IntPtr

        End Function

        <System.Runtime.InteropServices.DllImport("User32.Dll")> _
        Public Shared Function GetMenuItemCount(ByVal hMenu As IntPtr) As Integer

        End Function

        <System.Runtime.InteropServices.DllImport("User32.Dll")> _
        Public Shared Function EnableMenuItem(ByVal hMenu As IntPtr, ByVal ideEnableItem As Integer, ByVal enable As Integer) As Integer

        End Function

        <System.Runtime.InteropServices.DllImport("User32.Dll")> _
        Public Shared Function RemoveMenu(ByVal hMenu As IntPtr, ByVal nPosition As Integer, ByVal wFlags As Integer) As Integer
        End Function

        <System.Runtime.InteropServices.DllImport("User32.Dll")> _
        Public Shared Function DrawMenuBar(ByVal hWnd As IntPtr) As Boolean
        End Function

        ''' <summary>
        ''' Looks up the form's current system menu (revert 0) and enables or grays its SC_CLOSE
        ''' item by command ID. Reading form.Handle creates the window handle if it does not exist
        ''' yet.
        ''' </summary>
        Public Shared Sub EnableClose(ByVal form As Form)
            ' Get the system menu
            Dim hMenu As IntPtr = GetSystemMenu(form.Handle, 0)
            EnableMenuItem(hMenu, Win32.SC_CLOSE, MF_BYCOMMAND Or MF_ENABLED)
        End Sub

        Public Shared Sub DisableClose(ByVal form As Form)
            ' Get the system menu
            Dim hMenu As IntPtr = GetSystemMenu(form.Handle, 0)
            EnableMenuItem(hMenu, Win32.SC_CLOSE, MF_BYCOMMAND Or MF_GRAYED)
        End Sub

    End Class

    ' NOTE: Make the control resizable up to the maximum size provided by the AddMenuItem.Width and Addmenuitem.Height
    '    This may not hold true for Maximize because the title bar maybe enough to prevent the control from taking up the entire screen size.
    '    Min/Max Win32 Refs: http://msdn.microsoft.com/library/default.asp?url=/library/en-us/Controls/bb/messages/WM_GETMINMAXINFO.asp

    Private Const SWP_NOSIZE As UInteger = 1UI

    ''' <summary>
    ''' The largest width and height WM_WINDOWPOSCHANGING allows; these are replaced whenever Width,
    ''' Height or Size is set through this class.
    ''' </summary>
    Private m_NewWidth As Integer = 292
    Private m_NewHeight As Integer = 266

    ''' <summary>
    ''' Written into MINMAXINFO as the smallest size the user can drag the window to.
    ''' </summary>
    Private m_MinTrackWidth As Integer = 20
    Private m_MinTrackHeight As Integer = 20

    ''' <summary>
    ''' -1 until the first menu click, then it keeps the last clicked index.
    ''' </summary>
    Private m_selectedMenuItem As Integer = -1

    Private m_movable As Boolean = True
    ''' <summary>
    ''' True only for the single message that follows a swallowed SC_CLOSE.
    ''' </summary>
    Private m_closeRefused As Boolean = False
    Private m_Resizable As Boolean = True

    Private m_closeable As Boolean = False

    Public Sub New()
        MyBase.New()
        ' VB runs field initializers right after MyBase.New, so m_contextMenuStrip already exists
        ' here.
        m_contextMenuStrip.ShowImageMargin = False
        Me.InitializeComponent()
    End Sub

    Private WithEvents m_contextMenuStrip As ContextMenuStrip = New ContextMenuStrip

    Private Function IsInCaptionBar(ByVal lParam As IntPtr) As Boolean
        ' Sends the hit test synchronously with the same screen-coordinate lParam the mouse
        ' message carried.
        Dim retVal As Integer = Win32.SendMessage(Handle, Win32.Msgs.WM_NCHITTEST, IntPtr.Zero, lParam)
        If retVal = Win32.HitTestPosition.HTCAPTION Then Return True
        Return False
    End Function

    Private Function IsInSystemMenu(ByVal lParam As IntPtr) As Boolean
        Dim retVal As Integer = Win32.SendMessage(Handle, Win32.Msgs.WM_NCHITTEST, IntPtr.Zero, lParam)
        If retVal = Win32.HitTestPosition.HTSYSMENU Then Return True
        Return False
    End Function

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' Under Mono a window manager's close request arrives as SC_CLOSE followed at once by
        ' WM_CLOSE, so the WM_CLOSE right after a refused SC_CLOSE is refused too.
        Dim closeRefused As Boolean = m_closeRefused
        ' Cleared on every message, so any other message arriving between the SC_CLOSE and the
        ' WM_CLOSE cancels the refusal.
        m_closeRefused = False
        Select Case m.Msg
            Case Win32.Msgs.WM_SYSCOMMAND
                If CType(m.WParam, Integer) = Win32.SC_CLOSE Then
                    ' The type check is exact, so a class derived from WidgetDialog is treated
                    ' like any other form here.
                    If (Not Me.GetType() Is GetType(WidgetDialog)) Then
                        If Closeable Then
                            ' Even when Closeable is set, the form is not closed directly; the
                            ' request goes to WidgetManagement and the message is still swallowed.
                            WidgetManagement.SystemCloseEvent(Me)
                        End If
                        m.Result = IntPtr.Zero
                        m_closeRefused = True
                        Exit Sub
                    End If
                ElseIf Not m_movable Then
                    ' Dropping SC_MOVE blocks keyboard and menu moves; caption drags are blocked
                    ' separately under WM_NCLBUTTONDOWN.
                    If CType(m.WParam, Integer) = Win32.SC_MOVE Then Exit Sub
                End If
            Case Win32.Msgs.WM_CLOSE
                If closeRefused Then Exit Sub
            Case Win32.Msgs.WM_NCLBUTTONDOWN
                ' Screen Coordinates
                If IsInSystemMenu(m.LParam) Then
                    ' Opens the managed menu at the client origin in place of the native system
                    ' menu, and skips the base handler.
                    m_contextMenuStrip.Show(Me, 0, 0)
                    Exit Sub
                ElseIf Not m_movable Then
                    ' Swallowing the button-down on the caption prevents a drag from starting.
                    If IsInCaptionBar(m.LParam) Then Exit Sub
                End If
            Case Win32.Msgs.WM_NCRBUTTONDOWN
                ' Always swallowed, so the native right-click handling on the frame never starts.
                Exit Sub
            Case Win32.Msgs.WM_NCRBUTTONUP, Win32.Msgs.WM_CONTEXTMENU
                ' Screen Coordinates
                If IsInCaptionBar(m.LParam) Then
                    Dim lp As Long = m.LParam.ToInt64()
                    ' Splits lParam into its low and high 16-bit words and sign-extends each with
                    ' (v Xor &H8000) - &H8000. For example, &HFFFF becomes -1, so negative screen
                    ' coordinates are kept.
                    m_contextMenuStrip.Show(New Point(CInt((lp And &HFFFFL) Xor &H8000L) - &H8000, CInt(((lp >> 16) And &HFFFFL) Xor &H8000L) - &H8000))
                    Exit Sub
                End If
            Case Win32.Msgs.WM_GETMINMAXINFO
                ' NOTE: The Minimum size can still freak out when connected to a dual or quad widget.  Resizing a dialog when
                '         dual or quad are resized so that the minimum size has not been reached in the dialog, can only be resolved
                '         by resizing the parent dual or quad so that the size of the dialog is greater than the minimum tracking size.
                Dim pos As Win32.MINMAXINFO
                ' The base handler is skipped below, so only the minimum tracking size set here
                ' applies; the other MINMAXINFO fields pass through as received.
                pos = CType(m.GetLParam(pos.GetType), Win32.MINMAXINFO)
                pos.ptMinTrackSize.x = m_MinTrackWidth
                pos.ptMinTrackSize.y = m_MinTrackHeight
                ' Writes the changed structure back into the caller's buffer; this is what makes
                ' the new minimum take effect.
                Marshal.StructureToPtr(pos, m.LParam, True)
                m.Result = IntPtr.Zero
                Exit Sub
            Case Win32.Msgs.WM_WINDOWPOSCHANGING
                ' With AutoSize on, the message goes to the base handler unchanged.
                If Not Me.AutoSize Then
                    Dim pos As Win32.WINDOWPOS
                    pos = CType(m.GetLParam(pos.GetType), Win32.WINDOWPOS)

                    ' Caps only when the move actually resizes and flags are not zero. Example:
                    ' with the cap at 292, a requested width of 400 becomes 292 while 200 is left
                    ' alone.
                    If ((pos.flags And SWP_NOSIZE) <> SWP_NOSIZE) AndAlso pos.flags <> 0 Then
                        If (m_NewWidth < pos.cx) Then
                            pos.cx = m_NewWidth
                        End If
                        If (m_NewHeight < pos.cy) Then
                            pos.cy = m_NewHeight
                        End If
                    End If
                    Marshal.StructureToPtr(pos, m.LParam, True)
                    m.Result = IntPtr.Zero
                End If
        End Select

        ' Reached by every message that did not Exit Sub above, including the adjusted
        ' WM_WINDOWPOSCHANGING.
        MyBase.WndProc(m)
    End Sub

    Public Event SystemMenuClicked(ByVal widg As IWidget)
    Private Sub m_contextMenuStrip_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles m_contextMenuStrip.ItemClicked
        m_selectedMenuItem = m_contextMenuStrip.Items.IndexOf(e.ClickedItem)
        ' Requires the form's first child control to implement IWidget; the clicked index is read
        ' afterwards through SystemMenuEvent.
        RaiseEvent SystemMenuClicked(CType(Controls(0), IWidget))
    End Sub

    Public Property Maximizable() As Boolean Implements IDialogAttributes.Maximizable
        Get
            Return Me.MaximizeBox
        End Get
        Set(ByVal Value As Boolean)
            Me.MaximizeBox = Value
        End Set
    End Property

    Public Property Minimizable() As Boolean Implements IDialogAttributes.Minimizable
        Get
            Return Me.MinimizeBox
        End Get
        Set(ByVal Value As Boolean)
            Me.MinimizeBox = Value
        End Set
    End Property

    Public Property Movable() As Boolean Implements IDialogAttributes.Movable
        Get
            Return m_movable
        End Get
        Set(ByVal Value As Boolean)
            m_movable = Value
        End Set
    End Property

    Public Property Resizable() As Boolean Implements IDialogAttributes.Resizable
        Get
            Return m_Resizable
        End Get
        Set(ByVal Value As Boolean)
            ' The border style alone controls resizing: Sizable allows it and FixedSingle does
            ' not.
            m_Resizable = Value
            If (m_Resizable) Then
                Me.FormBorderStyle = FormBorderStyle.Sizable
            Else
                Me.FormBorderStyle = FormBorderStyle.FixedSingle
            End If
        End Set
    End Property

    Public Property SystemMenu() As String() Implements IDialogAttributes.SystemMenu
        Get
            Dim items As New List(Of String)
            For Each item As ToolStripItem In m_contextMenuStrip.Items
                items.Add(item.Text)
            Next
            Return items.ToArray
        End Get
        Set(ByVal Value As String())
            ' Nothing leaves the existing items in place, while an empty array clears them all.
            ' Each caption becomes a ToolStripButton.
            If Value IsNot Nothing Then
                m_contextMenuStrip.Items.Clear()
                For Each item As String In Value
                    m_contextMenuStrip.Items.Add(New ToolStripButton(item))
                Next
            End If
        End Set
    End Property

    Public Property S_SYS_MENU() As String Implements IDialogAttributes.S_SYS_MENU
        Get
            ' Each use of SystemMenu builds a new array from the strip's items; the result is the
            ' first caption or an empty string.
            If SystemMenu.Length = 0 Then Return String.Empty
            Return SystemMenu(0)
        End Get
        Set(ByVal Value As String)
            Dim items() As String
            Dim myList As New List(Of String)
            myList.Add(Value)
            items = myList.ToArray
            ' Replaces the whole menu with a single item.
            SystemMenu = items
        End Set
    End Property
    Public Property A_SYS_MENU() As String() Implements IDialogAttributes.A_SYS_MENU
        Get
            Return SystemMenu
        End Get
        Set(ByVal Value As String())
            SystemMenu = Value
        End Set
    End Property
    Public ReadOnly Property SystemMenuCount() As Integer Implements IDialogAttributes.SystemMenuCount
        Get
            Return m_contextMenuStrip.Items.Count
        End Get
    End Property
    Public ReadOnly Property SystemMenuEvent() As Integer Implements IDialogAttributes.SystemMenuEvent
        Get
            ' Keeps the last clicked index until another click, so repeated reads return the same
            ' value.
            Return m_selectedMenuItem
        End Get
    End Property

    Public Property Title() As String Implements IDialogAttributes.Title
        Get
            Return (MyBase.Text)
        End Get
        Set(ByVal Value As String)
            MyBase.Text = Value
        End Set
    End Property

    Public Overridable Property Closeable() As Boolean
        Get
            Return m_closeable
        End Get
        Set(ByVal value As Boolean)
            m_closeable = value
            ' Sets the stored flag and updates the native close item together; WndProc reads the
            ' flag when SC_CLOSE arrives.
            If value Then
                Win32.EnableClose(Me)
            Else
                Win32.DisableClose(Me)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Shadowed only for calls made through a WidgetForm or derived type; setting Width through a
    ''' Form or Control reference bypasses it and leaves the cap unchanged.
    ''' </summary>
    Public Shadows Property Width() As Integer
        ' Need to trap width calls during the WM_WINDOWPOSCHANGING event...
        Get
            Return MyBase.Width
        End Get
        Set(ByVal Value As Integer)
            m_NewWidth = Value
            MyBase.Width = Value
        End Set
    End Property

    Public Shadows Property Height() As Integer
        Get
            Return MyBase.Height
        End Get
        Set(ByVal Value As Integer)
            m_NewHeight = Value
            MyBase.Height = Value
        End Set
    End Property

    Public Shadows Property Size() As System.Drawing.Size
        Get
            Return (MyBase.Size)
        End Get
        Set(ByVal Value As System.Drawing.Size)
            m_NewWidth = Value.Width
            m_NewHeight = Value.Height
            ' Both caps are set before the base resize, so the WM_WINDOWPOSCHANGING raised by this
            ' assignment already sees the new limit.
            MyBase.Size = Value
        End Set
    End Property

    Private Sub WidgetForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Sets the field directly without touching the system menu; the native item is updated by
        ' the VisibleChanged handler.
        If Me.GetType() Is GetType(WidgetDialog) Then
            m_closeable = True
        Else
            m_closeable = False
        End If
    End Sub

    ' This is needed for Alt-Space Keyboard Navigation
    Private m_altKeyPressedLast As Boolean
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        ' Alt Capture.
        If keyData = (Keys.Alt + Keys.Menu) Then
            m_altKeyPressedLast = True
            Return True
        ElseIf keyData = Keys.Enter Then
            ' Enter right after a lone Alt opens the menu at the client origin and selects its
            ' first item; any other Enter goes to the base handler.
            If m_altKeyPressedLast Then
                m_contextMenuStrip.Show(Me, 0, 0)
                If m_contextMenuStrip.Items.Count > 0 Then
                    m_contextMenuStrip.Items.Item(0).Select()
                End If
                m_altKeyPressedLast = False
                Return True
            End If
        Else
            ' Any other key breaks the Alt-then-Enter sequence.
            m_altKeyPressedLast = False
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Private Sub WidgetForm_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        ' Goes through the overridable property, so the stored flag is reapplied to the native
        ' system menu each time visibility changes.
        Me.Closeable = m_closeable
    End Sub
End Class
