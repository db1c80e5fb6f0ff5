Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

''' <summary>
''' The icons of the registered file types, for the file list.
''' </summary>
Public NotInheritable Class IconDictionary

    ''' <summary>
    ''' Maps each registered extension (".txt") to its type's DefaultIcon ("iconfile,index"),
    ''' read from the registry's file types. Types without an icon are left out, so their files
    ''' get the generic image.
    ''' </summary>
    Public Shared Function GetFileTypeAndIcon() As Dictionary(Of String, String)
        Dim icons As New Dictionary(Of String, String)
        Dim classes As RegistryKey = Registry.ClassesRoot
        For Each extension As String In classes.GetSubKeyNames()
            If Not extension.StartsWith(".") Then Continue For
            Dim fileType As String = Nothing
            Using key As RegistryKey = classes.OpenSubKey(extension)
                If key IsNot Nothing Then fileType = TryCast(key.GetValue(String.Empty), String)
            End Using
            If String.IsNullOrEmpty(fileType) Then Continue For
            Using key As RegistryKey = classes.OpenSubKey(fileType & "\DefaultIcon")
                If key IsNot Nothing Then
                    Dim iconInfo As String = TryCast(key.GetValue(String.Empty), String)
                    If Not String.IsNullOrEmpty(iconInfo) Then icons(extension) = iconInfo
                End If
            End Using
        Next
        Return icons
    End Function

    ''' <summary>
    ''' The icon at index in an executable, library or icon file; IntPtr.Zero when there is none.
    ''' </summary>
    Public Declare Auto Function ExtractIcon Lib "shell32.dll" (ByVal hInst As IntPtr, ByVal file As String, ByVal index As Integer) As IntPtr

    ''' <summary>
    ''' Frees an icon handle that ExtractIcon gave.
    ''' </summary>
    Public Declare Function DestroyIcon Lib "user32" (ByVal hIcon As IntPtr) As Boolean

End Class
