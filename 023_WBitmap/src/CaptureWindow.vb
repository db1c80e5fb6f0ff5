' Lets the user pick a window with the mouse and captures that window into a bitmap. The
' constructor installs a low-level mouse hook, and every hooked event runs lowlevelmouseproc. One
' message value makes HandleMouseEvent frame the window under the cursor in red and repaint the
' one it left. Another makes CaptureMouse remove the hook, repaint the chosen window, and store
' its capture in Image. A 100 ms timer then reactivates the parent form and raises Done.
Imports System
Imports System.Drawing
Imports System.Windows.Forms

Public Class CaptureWindow
	Public Delegate Sub DoneEventHandler(ByVal sender As Object, ByVal e As EventArgs)
	Public Event Done As DoneEventHandler
	Private m_started As Boolean = False

	Private m_hookId As IntPtr = IntPtr.Zero
	''' <summary>
	''' Kept in a field so the delegate stays reachable while native code holds the hook pointer; a
	''' collected delegate would crash the callback.
	''' </summary>
	Private hookprocDelegate As Win32.HookProc

	Private WithEvents m_timer As Timer

	Private m_handle As IntPtr = IntPtr.Zero
	Private m_prevHandle As IntPtr = IntPtr.Zero

	Private m_parent As Form

	Private m_image As Image = Nothing

	Public Sub New(ByVal window As Form)
		m_parent = window
		hookprocDelegate = AddressOf lowlevelmouseproc
		m_hookId = Win32.SetWindowsHookEx(Win32.HookTypes.WH_MOUSE_LL, hookprocDelegate, Win32.GetModuleHandle(Nothing), 0)
	End Sub

	Private Sub HandleMouseEvent()
	'
	' Refresh previous window
	'
		m_prevHandle = m_handle
		m_handle = Win32.WindowFromPoint(Cursor.Position)
		' The old window is repainted only when the cursor has moved to a different window, which
		' erases its red frame.
		If m_handle <> m_prevHandle Then
			If Not m_prevHandle.Equals(IntPtr.Zero) Then
				WindowHighlighter.Refresh(m_prevHandle)
			End If
		End If
	'
       ' Highlight current
       '
		If Not m_handle.Equals(IntPtr.Zero) Then
			WindowHighlighter.Highlight(m_handle)
		End If
	End Sub

	Private Sub CaptureMouse()
	'
	' Remove hook
	'
		Win32.UnhookWindowsHookEx(m_hookId)
		' After unhooking, native code no longer calls the delegate, so the reference can be
		' dropped.
		hookprocDelegate = Nothing
		m_handle = Win32.WindowFromPoint(Cursor.Position)

		If Not m_handle.Equals(IntPtr.Zero) Then
			' Repainting first removes the red frame, so it does not appear in the captured
			' bitmap.
			WindowHighlighter.Refresh(m_handle)
			m_image = GetWindowCaptureAsBitmap(CInt((m_handle)))
		End If

		' Assigning the WithEvents field attaches m_timer_Tick, so Done is raised once, 100 ms
		' after capture.
		m_timer = New Timer()
		m_timer.Interval = 100
		m_timer.Start()
	End Sub

	Public Property Image() As Image
		Get
			Return m_image
		End Get
		Set
			m_image = Value
		End Set
	End Property

	'  The callback for our WH_MOUSE_LL hook
	Private Function lowlevelmouseproc(ByVal nCode As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer
		' The next hook is always called and its result returned, so mouse input still reaches
		' other hooks and windows.
		Dim result As Integer = Win32.CallNextHookEx(IntPtr.Zero, nCode, wParam, lParam)
		Select Case wParam
			Case New IntPtr(513)
				CaptureMouse()
				Exit Select
			Case New IntPtr(512)
				HandleMouseEvent()
				Exit Select
		End Select
		Return result
	End Function

	Private Sub m_timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_timer.Tick
		m_timer.[Stop]()
		m_parent.Activate()
		m_timer = Nothing
		RaiseEvent Done(Me, New EventArgs())
	End Sub

	Public Shared Function GetWindowCaptureAsBitmap(ByVal handle As Integer) As Bitmap
       Dim hWnd As New IntPtr(handle)
       Dim rect As New Win32.Rect()

       ' Nothing is returned if the window rectangle cannot be read.
       If Not Win32.GetWindowRect(hWnd, rect) Then
           Return Nothing
       End If

       Dim bitmap As New Bitmap(rect.Width, rect.Height)
       Dim bitmapGraphics As Graphics = Graphics.FromImage(bitmap)
       Dim hdcDest As IntPtr = bitmapGraphics.GetHdc()

       ' The window DC covers the whole window, frame included, so the bitmap matches the
       ' GetWindowRect size.
       Dim hdcSrc As IntPtr = Win32.GetWindowDC(hWnd)

       Win32.BitBlt(hdcDest, 0, 0, rect.Width, rect.Height, hdcSrc, 0, 0, &HCC0020UI)
       '                              ^^^^^^^^-- dwRop

       bitmapGraphics.ReleaseHdc(hdcDest)
       Win32.ReleaseDC(hWnd, hdcSrc)
       bitmapGraphics.Dispose()

       Return bitmap
   End Function
End Class
'
'  Some helper classes for use when capturing windows *
'
Public Class WindowHighlighter
	Public Shared Sub Highlight(ByVal hWnd As IntPtr)
		Dim rect As New Win32.Rect()
		Win32.GetWindowRect(hWnd, rect)

		Dim hdc As IntPtr = Win32.GetWindowDC(hWnd)
		If Not hdc.Equals(IntPtr.Zero) Then
			Using pen As New Pen(Color.Red, 3)
				Using g As Graphics = Graphics.FromHdc(hdc)
					' Subtracting 3 keeps the 3-pixel pen inside the window: a 400-pixel-wide
					' window gets a 397-wide outline.
					g.DrawRectangle(pen, 0, 0, rect.right - rect.left - 3, rect.bottom - rect.top - 3)
				End Using
			End Using
		End If
		Win32.ReleaseDC(hWnd, hdc)
	End Sub
	Public Shared Sub Refresh(ByVal hWnd As IntPtr)
		Win32.InvalidateRect(hWnd, IntPtr.Zero, 1)
		Win32.UpdateWindow(hWnd)
		' RDW_FRAME also repaints the non-client area, where the highlight may have been drawn
		' over the frame.
		Win32.RedrawWindow(hWnd, IntPtr.Zero, IntPtr.Zero, RedrawWindowFlags.RDW_FRAME Or RedrawWindowFlags.RDW_INVALIDATE Or RedrawWindowFlags.RDW_UPDATENOW Or RedrawWindowFlags.RDW_ALLCHILDREN)
	End Sub
End Class
