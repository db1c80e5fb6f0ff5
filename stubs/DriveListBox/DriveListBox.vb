' Stands in for Microsoft.VisualBasic.Compatibility.VB6.DriveListBox (the VB6 compatibility
' library is not to be had here): a drop-down list of this machine's drives, the current drive
' selected. Each entry is the drive's name in lower case without its trailing separator ("c:"),
' followed by its volume label in brackets when it has one ("c: [System]"). A drive without a
' letter (the Unix root "/") keeps its name.

''' <summary>
''' A drop-down list of the machine's drives.
''' </summary>
Public Class DriveListBox
    Inherits ComboBox

    Public Sub New()
        DropDownStyle = ComboBoxStyle.DropDownList
        Dim current As String = IO.Path.GetPathRoot(Environment.CurrentDirectory)
        For Each d As IO.DriveInfo In IO.DriveInfo.GetDrives()
            Dim name As String = d.Name.TrimEnd("\"c, "/"c).ToLower()
            If name.Length = 0 Then name = d.Name
            Dim label As String = String.Empty
            If d.IsReady Then label = d.VolumeLabel
            If label.Length > 0 AndAlso label <> d.Name Then name &= " [" & label & "]"
            Dim index As Integer = Items.Add(name)
            If String.Equals(d.Name, current, StringComparison.OrdinalIgnoreCase) Then SelectedIndex = index
        Next
        If SelectedIndex < 0 AndAlso Items.Count > 0 Then SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' The selected drive's entry, such as "c: [System]".
    ''' </summary>
    Public ReadOnly Property Drive() As String
        Get
            Return Text
        End Get
    End Property

End Class
