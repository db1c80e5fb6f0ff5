Imports System.Reflection

''' <summary>
''' Roots a folder browser at a shell folder that Environment.SpecialFolder does not name.
''' </summary>
Public NotInheritable Class FolderBrowserDialogEx

    ''' <summary>
    ''' Shell folder ids (CSIDL values).
    ''' </summary>
    Public Enum CsIdl
        Network = &H12
    End Enum

    ''' <summary>
    ''' Windows' folder browser passes its root folder to the shell as a CSIDL, so the folder is set
    ''' there directly. Elsewhere the platform has no shell folder of that id, and the dialog keeps
    ''' its own root.
    ''' </summary>
    Public Shared Sub SetRootFolder(ByVal dialog As FolderBrowserDialog, ByVal folder As CsIdl)
        If Environment.OSVersion.Platform <> PlatformID.Win32NT Then Return
        Dim field As FieldInfo = GetType(FolderBrowserDialog).GetField("rootFolder", BindingFlags.NonPublic Or BindingFlags.Instance)
        field.SetValue(dialog, CType(folder, Environment.SpecialFolder))
    End Sub

End Class
