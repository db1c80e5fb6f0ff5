Partial Class WidgetForm
    Inherits Form

    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'WidgetForm
        '
        Me.ClientSize = New System.Drawing.Size(292, 266)
        Me.Name = "WidgetForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Location = WidgetSharedLibrary.ReconcileCoordinates(0, 0)
        Me.ResumeLayout(False)
    End Sub

End Class
