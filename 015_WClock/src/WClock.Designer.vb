Partial Class WClock
    Inherits System.Windows.Forms.UserControl

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            RemoveHandler m_timer.Elapsed, AddressOf WClock_Update
            m_timer.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.m_DigitalPanel = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'm_DigitalPanel
        '
        Me.m_DigitalPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.m_DigitalPanel.Location = New System.Drawing.Point(2, 125)
        Me.m_DigitalPanel.Name = "m_DigitalPanel"
        Me.m_DigitalPanel.Size = New System.Drawing.Size(146, 23)
        Me.m_DigitalPanel.TabIndex = 1
        Me.m_DigitalPanel.Text = "Label1"
        Me.m_DigitalPanel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'WClock
        '
        Me.Controls.Add(Me.m_DigitalPanel)
        Me.Name = "WClock"
        Me.Padding = New System.Windows.Forms.Padding(2)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents m_DigitalPanel As System.Windows.Forms.Label

End Class
