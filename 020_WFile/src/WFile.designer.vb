<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WFile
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WFile))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.m_FileNameBox = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.m_FolderName = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.m_PatternBox = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.m_DriveListBox = New Microsoft.VisualBasic.Compatibility.VB6.DriveListBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.NetworkButton = New System.Windows.Forms.Button()
        Me.m_folderView = New System.Windows.Forms.TreeView()
        Me.m_imageList = New System.Windows.Forms.ImageList(Me.components)
        Me.m_fileList = New System.Windows.Forms.TreeView()
        Me.m_FolderBrowserDialog = New System.Windows.Forms.FolderBrowserDialog()
        Me.m_toolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.TableLayoutPanel1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Panel1, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel2, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel3, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel4, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.NetworkButton, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.m_folderView, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.m_fileList, 0, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 4
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(415, 347)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Controls.Add(Me.m_FileNameBox)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Location = New System.Drawing.Point(3, 3)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(201, 40)
        Me.Panel1.TabIndex = 0
        '
        'm_FileNameBox
        '
        Me.m_FileNameBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_FileNameBox.Location = New System.Drawing.Point(3, 16)
        Me.m_FileNameBox.Name = "m_FileNameBox"
        Me.m_FileNameBox.Size = New System.Drawing.Size(195, 20)
        Me.m_FileNameBox.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(55, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "File &name:"
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.Controls.Add(Me.m_FolderName)
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Location = New System.Drawing.Point(210, 3)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(202, 40)
        Me.Panel2.TabIndex = 1
        '
        'm_FolderName
        '
        Me.m_FolderName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_FolderName.AutoEllipsis = True
        Me.m_FolderName.Location = New System.Drawing.Point(4, 19)
        Me.m_FolderName.Name = "m_FolderName"
        Me.m_FolderName.Size = New System.Drawing.Size(196, 17)
        Me.m_FolderName.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(3, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(44, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "&Folders:"
        '
        'Panel3
        '
        Me.Panel3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel3.Controls.Add(Me.m_PatternBox)
        Me.Panel3.Controls.Add(Me.Label3)
        Me.Panel3.Location = New System.Drawing.Point(3, 266)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Padding = New System.Windows.Forms.Padding(0, 4, 0, 0)
        Me.Panel3.Size = New System.Drawing.Size(201, 47)
        Me.Panel3.TabIndex = 2
        '
        'm_PatternBox
        '
        Me.m_PatternBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_PatternBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.m_PatternBox.FormattingEnabled = True
        Me.m_PatternBox.Location = New System.Drawing.Point(3, 20)
        Me.m_PatternBox.Name = "m_PatternBox"
        Me.m_PatternBox.Size = New System.Drawing.Size(195, 21)
        Me.m_PatternBox.TabIndex = 2
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label3.Location = New System.Drawing.Point(0, 4)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(82, 13)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "List files of &type:"
        '
        'Panel4
        '
        Me.Panel4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel4.Controls.Add(Me.m_DriveListBox)
        Me.Panel4.Controls.Add(Me.Label4)
        Me.Panel4.Location = New System.Drawing.Point(210, 266)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Padding = New System.Windows.Forms.Padding(0, 4, 0, 0)
        Me.Panel4.Size = New System.Drawing.Size(202, 47)
        Me.Panel4.TabIndex = 3
        '
        'm_DriveListBox
        '
        Me.m_DriveListBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_DriveListBox.FormattingEnabled = True
        Me.m_DriveListBox.Location = New System.Drawing.Point(3, 20)
        Me.m_DriveListBox.Name = "m_DriveListBox"
        Me.m_DriveListBox.Size = New System.Drawing.Size(196, 21)
        Me.m_DriveListBox.TabIndex = 2
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label4.Location = New System.Drawing.Point(0, 4)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(40, 13)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "Dri&ves:"
        '
        'NetworkButton
        '
        Me.NetworkButton.Location = New System.Drawing.Point(210, 319)
        Me.NetworkButton.Name = "NetworkButton"
        Me.NetworkButton.Size = New System.Drawing.Size(110, 25)
        Me.NetworkButton.TabIndex = 6
        Me.NetworkButton.Text = "N&etwork..."
        Me.NetworkButton.UseVisualStyleBackColor = True
        '
        'm_folderView
        '
        Me.m_folderView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_folderView.ImageKey = "m_FolderClosed"
        Me.m_folderView.ImageList = Me.m_imageList
        Me.m_folderView.Location = New System.Drawing.Point(210, 49)
        Me.m_folderView.Name = "m_folderView"
        Me.m_folderView.SelectedImageKey = "m_FolderOpened"
        Me.m_folderView.Size = New System.Drawing.Size(202, 211)
        Me.m_folderView.TabIndex = 7
        '
        'm_imageList
        '
        Me.m_imageList.ImageStream = CType(resources.GetObject("m_imageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.m_imageList.TransparentColor = System.Drawing.Color.Transparent
        Me.m_imageList.Images.SetKeyName(0, "m_Drive")
        Me.m_imageList.Images.SetKeyName(1, "m_FolderClosed")
        Me.m_imageList.Images.SetKeyName(2, "m_FolderOpened")
        Me.m_imageList.Images.SetKeyName(3, "m_Generic")
        '
        'm_fileList
        '
        Me.m_fileList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_fileList.FullRowSelect = True
        Me.m_fileList.HideSelection = False
        Me.m_fileList.HotTracking = True
        Me.m_fileList.ImageKey = "m_Generic"
        Me.m_fileList.ImageList = Me.m_imageList
        Me.m_fileList.Location = New System.Drawing.Point(3, 49)
        Me.m_fileList.Name = "m_fileList"
        Me.m_fileList.SelectedImageKey = "m_Generic"
        Me.m_fileList.ShowLines = False
        Me.m_fileList.ShowPlusMinus = False
        Me.m_fileList.ShowRootLines = False
        Me.m_fileList.Size = New System.Drawing.Size(201, 211)
        Me.m_fileList.TabIndex = 8
        '
        'm_FolderBrowserDialog
        '
        Me.m_FolderBrowserDialog.Description = "Select the network folder"
        Me.m_FolderBrowserDialog.ShowNewFolderButton = False
        '
        'WFile
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "WFile"
        Me.Size = New System.Drawing.Size(415, 347)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents m_FileNameBox As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents m_FolderName As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents m_DriveListBox As Microsoft.VisualBasic.Compatibility.VB6.DriveListBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents NetworkButton As System.Windows.Forms.Button
    Friend WithEvents m_PatternBox As System.Windows.Forms.ComboBox
    Friend WithEvents m_folderView As System.Windows.Forms.TreeView
    Friend WithEvents m_imageList As System.Windows.Forms.ImageList
    Friend WithEvents m_fileList As System.Windows.Forms.TreeView
    Friend WithEvents m_FolderBrowserDialog As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents m_toolTip As System.Windows.Forms.ToolTip

End Class
