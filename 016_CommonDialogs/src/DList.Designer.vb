<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DList
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DList))
        Me.SetFocusTimer = New System.Windows.Forms.Timer(Me.components)
        Me.m_ImageBox = New System.Windows.Forms.PictureBox()
        Me.m_Label = New System.Windows.Forms.Label()
        Me.m_ListBox = New WList.WList(False)
        CType(Me.m_ImageBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'm_ImageBox
        '
        Me.m_ImageBox.Image = CType(resources.GetObject("m_ImageBox.Image"), System.Drawing.Image)
        Me.m_ImageBox.Location = New System.Drawing.Point(2, 2)
        Me.m_ImageBox.MaximumSize = New System.Drawing.Size(48, 48)
        Me.m_ImageBox.Name = "m_ImageBox"
        Me.m_ImageBox.Size = New System.Drawing.Size(48, 48)
        Me.m_ImageBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.m_ImageBox.TabIndex = 12
        Me.m_ImageBox.TabStop = False
        '
        'm_Label
        '
        Me.m_Label.AutoSize = True
        Me.m_Label.Location = New System.Drawing.Point(52, 12)
        Me.m_Label.Name = "m_Label"
        Me.m_Label.Padding = New System.Windows.Forms.Padding(6, 0, 6, 10)
        Me.m_Label.Size = New System.Drawing.Size(51, 23)
        Me.m_Label.TabIndex = 10
        Me.m_Label.Text = "Label1"
        Me.m_Label.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'm_ListBox
        '
        Me.m_ListBox.FormattingEnabled = True
        Me.m_ListBox.Location = New System.Drawing.Point(56, 38)
        Me.m_ListBox.Margin = New System.Windows.Forms.Padding(0, 0, 10, 0)
        Me.m_ListBox.Name = "m_ListBox"
        Me.m_ListBox.Size = New System.Drawing.Size(148, 95)
        Me.m_ListBox.TabIndex = 0
        '
        'DList
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.AutoSize = True
        Me.Controls.Add(Me.m_ImageBox)
        Me.Controls.Add(Me.m_Label)
        Me.Controls.Add(Me.m_ListBox)
        Me.Name = "DList"
        Me.Size = New System.Drawing.Size(226, 137)
        CType(Me.m_ImageBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SetFocusTimer As System.Windows.Forms.Timer
    Friend WithEvents m_Label As System.Windows.Forms.Label
    Private WithEvents m_ListBox As WList.WList
    Friend WithEvents m_ImageBox As System.Windows.Forms.PictureBox

End Class
