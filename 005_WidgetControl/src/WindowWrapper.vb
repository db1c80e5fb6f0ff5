' Wraps a raw window handle so it can be passed to WinForms APIs that take an IWin32Window.
Imports System.Windows.Forms

Public Class WindowWrapper
    Implements IWin32Window
    Private m_hwnd As IntPtr = IntPtr.Zero

    Sub New(ByVal handle As IntPtr)
        ' Stored unchecked, so a zero or stale handle is returned as is.
        m_hwnd = handle
    End Sub
    Public ReadOnly Property Handle() As IntPtr _
        Implements IWin32Window.Handle
        Get
            Return m_hwnd
        End Get
    End Property

End Class
