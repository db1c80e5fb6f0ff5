Imports System
Imports System.Drawing
Imports System.Runtime.InteropServices

''' <summary>
''' The Windows entry points CaptureWindow uses to pick a window with a global mouse hook and
''' copy its pixels.
''' </summary>
Public Class Win32
	''' <summary>
	''' Callback shape for a low-level mouse hook; when nCode is negative, Windows expects the call
	''' to go straight to CallNextHookEx, and the delegate passed to SetWindowsHookEx must stay
	''' referenced while the hook is installed, or the garbage collector may free it.
	''' </summary>
	Public Delegate Function HookProc(ByVal nCode As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer

	Public Enum HookTypes As Integer
		''' <summary>
		''' A low-level hook is global, so it is installed with a module handle from GetModuleHandle
		''' and thread id 0.
		''' </summary>
		WH_MOUSE_LL = 14
	End Enum

	''' <summary>
	''' Sequential layout of four Integers matches the Win32 RECT that GetWindowRect fills, in
	''' screen coordinates.
	''' </summary>
	<StructLayout(LayoutKind.Sequential)> _
	Public Structure Rect
		Public left As Integer
		Public top As Integer
		Public right As Integer
		Public bottom As Integer

		''' <summary>
		''' Right and bottom are exclusive edges, so left 100 and right 740 give a width of 640.
		''' </summary>
		Public ReadOnly Property Width() As Integer
			Get
				Return right - left
			End Get
		End Property

		Public ReadOnly Property Height() As Integer
			Get
				Return bottom - top
			End Get
		End Property
	End Structure

	<DllImport("user32.dll")> _
	Public Shared Function SetWindowsHookEx(ByVal idHook As HookTypes, ByVal lpfn As HookProc, ByVal hMod As IntPtr, ByVal dwThreadId As UInteger) As IntPtr
	End Function

	<DllImport("user32.dll")> _
	Public Shared Function UnhookWindowsHookEx(ByVal hhk As IntPtr) As Boolean
	End Function

	<DllImport("user32.dll")> _
	Public Shared Function CallNextHookEx(ByVal hhk As IntPtr, ByVal nCode As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer
	End Function

	<DllImport("kernel32")> _
	Public Shared Function GetModuleHandle(ByVal lpModuleName As String) As IntPtr
	End Function

	<DllImport("user32.dll")> _
	Public Shared Function WindowFromPoint(ByVal pt As Point) As IntPtr
	End Function

	<DllImport("user32.dll")> _
	Public Shared Function GetWindowRect(ByVal hWnd As IntPtr, ByRef lpRect As Rect) As Boolean
	End Function

	''' <summary>
	''' The DC covers the whole window, frame included, and must go back through ReleaseDC with the
	''' same hWnd.
	''' </summary>
	<DllImport("user32.dll")> _
	Public Shared Function GetWindowDC(ByVal hWnd As IntPtr) As IntPtr
	End Function

	<DllImport("user32.dll")> _
	Public Shared Function ReleaseDC(ByVal hWnd As IntPtr, ByVal hDC As IntPtr) As Integer
	End Function

	''' <summary>
	''' Source coordinates are relative to the source DC, so 0,0 on a window DC is the window's
	''' top-left corner.
	''' </summary>
	<DllImport("Gdi32.dll")> _
	Public Shared Function BitBlt(ByVal hdcDest As IntPtr, ByVal nXDest As Integer, ByVal nYDest As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hdcSrc As IntPtr, ByVal nXSrc As Integer, ByVal nYSrc As Integer, ByVal dwRop As UInteger) As Boolean
	End Function

	<DllImport("user32.dll")> _
	Public Shared Function InvalidateRect(ByVal hWnd As IntPtr, ByVal lpRect As IntPtr, ByVal bErase As Boolean) As Boolean
	End Function

	<DllImport("user32.dll")> _
	Public Shared Function UpdateWindow(ByVal hWnd As IntPtr) As Boolean
	End Function

	<DllImport("user32.dll")> _
	Public Shared Function RedrawWindow(ByVal hWnd As IntPtr, ByVal lprcUpdate As IntPtr, ByVal hrgnUpdate As IntPtr, ByVal flags As RedrawWindowFlags) As Boolean
	End Function
End Class

''' <summary>
''' Flags combine by Or, so RDW_INVALIDATE Or RDW_UPDATENOW is &amp;H101; RDW_FRAME also repaints
''' the frame.
''' </summary>
<Flags()> _
Public Enum RedrawWindowFlags As UInteger
	RDW_INVALIDATE = &H1
	RDW_ALLCHILDREN = &H80
	RDW_UPDATENOW = &H100
	RDW_FRAME = &H400
End Enum
