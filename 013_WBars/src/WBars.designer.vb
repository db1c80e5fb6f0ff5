<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WBars
    Inherits System.Windows.Forms.UserControl

    'Overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BarsContainer = New System.Windows.Forms.Panel
        Me.SuspendLayout()
        'BarsContainer
        Me.BarsContainer.AutoScroll = True
        Me.BarsContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BarsContainer.Location = New System.Drawing.Point(23, 0)
        Me.BarsContainer.Margin = New System.Windows.Forms.Padding(0)
        Me.BarsContainer.Name = "BarsContainer"
        Me.BarsContainer.Size = New System.Drawing.Size(277, 300)
        Me.BarsContainer.TabIndex = 1
        'Bars
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.BarsContainer)
        Me.Name = "Bars"
        Me.Size = New System.Drawing.Size(300, 300)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.IVALUES = New Integer() {50}
        Me.Name = "WBars"
        Me.Padding = New System.Windows.Forms.Padding(1)
        Me.RVALUES = New Double() {50}
        Me.SVALUES = New String() {"50.0"}
        Me.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents BarsContainer As System.Windows.Forms.Panel

End Class
