Partial Class WKeypad

    'Component declarations
    Friend WithEvents m_ValueText As System.Windows.Forms.RichTextBox
    Friend WithEvents m_ButtonTable As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents KeyA As System.Windows.Forms.Button
    Friend WithEvents KeyB As System.Windows.Forms.Button
    Friend WithEvents KeyC As System.Windows.Forms.Button
    Friend WithEvents KeyD As System.Windows.Forms.Button
    Friend WithEvents Key7 As System.Windows.Forms.Button
    Friend WithEvents Key8 As System.Windows.Forms.Button
    Friend WithEvents Key9 As System.Windows.Forms.Button
    Friend WithEvents KeyE As System.Windows.Forms.Button
    Friend WithEvents Key4 As System.Windows.Forms.Button
    Friend WithEvents Key5 As System.Windows.Forms.Button
    Friend WithEvents Key6 As System.Windows.Forms.Button
    Friend WithEvents KeyF As System.Windows.Forms.Button
    Friend WithEvents Key1 As System.Windows.Forms.Button
    Friend WithEvents Key2 As System.Windows.Forms.Button
    Friend WithEvents Key3 As System.Windows.Forms.Button
    Friend WithEvents KeyLeft As System.Windows.Forms.Button
    Friend WithEvents KeyMinus As System.Windows.Forms.Button
    Friend WithEvents Key0 As System.Windows.Forms.Button
    Friend WithEvents KeyDecimal As System.Windows.Forms.Button
    Friend WithEvents KeyRight As System.Windows.Forms.Button
    Friend WithEvents KeyClear As System.Windows.Forms.Button
    Friend WithEvents KeyDelete As System.Windows.Forms.Button
    Friend WithEvents KeyInsert As System.Windows.Forms.Button
    Friend WithEvents KeyEnter As System.Windows.Forms.Button

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WKeypad))
        Me.m_ValueText = New System.Windows.Forms.RichTextBox
        Me.m_ButtonTable = New System.Windows.Forms.TableLayoutPanel
        Me.KeyA = New System.Windows.Forms.Button
        Me.KeyB = New System.Windows.Forms.Button
        Me.KeyC = New System.Windows.Forms.Button
        Me.KeyD = New System.Windows.Forms.Button
        Me.Key7 = New System.Windows.Forms.Button
        Me.Key8 = New System.Windows.Forms.Button
        Me.Key9 = New System.Windows.Forms.Button
        Me.KeyE = New System.Windows.Forms.Button
        Me.Key4 = New System.Windows.Forms.Button
        Me.Key5 = New System.Windows.Forms.Button
        Me.Key6 = New System.Windows.Forms.Button
        Me.KeyF = New System.Windows.Forms.Button
        Me.Key1 = New System.Windows.Forms.Button
        Me.Key2 = New System.Windows.Forms.Button
        Me.Key3 = New System.Windows.Forms.Button
        Me.KeyLeft = New System.Windows.Forms.Button
        Me.KeyMinus = New System.Windows.Forms.Button
        Me.Key0 = New System.Windows.Forms.Button
        Me.KeyDecimal = New System.Windows.Forms.Button
        Me.KeyRight = New System.Windows.Forms.Button
        Me.KeyClear = New System.Windows.Forms.Button
        Me.KeyDelete = New System.Windows.Forms.Button
        Me.KeyInsert = New System.Windows.Forms.Button
        Me.KeyEnter = New System.Windows.Forms.Button
        Me.m_ButtonTable.SuspendLayout()
        Me.SuspendLayout()
        '
        'm_ValueText
        '
        Me.m_ValueText.Dock = System.Windows.Forms.DockStyle.Top
        Me.m_ValueText.HideSelection = False
        Me.m_ValueText.Location = New System.Drawing.Point(0, 0)
        Me.m_ValueText.Multiline = False
        Me.m_ValueText.Name = "m_ValueText"
        Me.m_ValueText.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.None
        Me.m_ValueText.ShortcutsEnabled = False
        Me.m_ValueText.Size = New System.Drawing.Size(200, 20)
        Me.m_ValueText.TabIndex = 0
        Me.m_ValueText.Text = ""
        Me.m_ValueText.WordWrap = False
        '
        'm_ButtonTable
        '
        Me.m_ButtonTable.ColumnCount = 4
        Me.m_ButtonTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.m_ButtonTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.m_ButtonTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.m_ButtonTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.m_ButtonTable.Controls.Add(Me.KeyA, 0, 0)
        Me.m_ButtonTable.Controls.Add(Me.KeyB, 1, 0)
        Me.m_ButtonTable.Controls.Add(Me.KeyC, 2, 0)
        Me.m_ButtonTable.Controls.Add(Me.KeyD, 3, 0)
        Me.m_ButtonTable.Controls.Add(Me.Key7, 0, 1)
        Me.m_ButtonTable.Controls.Add(Me.Key8, 1, 1)
        Me.m_ButtonTable.Controls.Add(Me.Key9, 2, 1)
        Me.m_ButtonTable.Controls.Add(Me.KeyE, 3, 1)
        Me.m_ButtonTable.Controls.Add(Me.Key4, 0, 2)
        Me.m_ButtonTable.Controls.Add(Me.Key5, 1, 2)
        Me.m_ButtonTable.Controls.Add(Me.Key6, 2, 2)
        Me.m_ButtonTable.Controls.Add(Me.KeyF, 3, 2)
        Me.m_ButtonTable.Controls.Add(Me.Key1, 0, 3)
        Me.m_ButtonTable.Controls.Add(Me.Key2, 1, 3)
        Me.m_ButtonTable.Controls.Add(Me.Key3, 2, 3)
        Me.m_ButtonTable.Controls.Add(Me.KeyLeft, 3, 3)
        Me.m_ButtonTable.Controls.Add(Me.KeyMinus, 0, 4)
        Me.m_ButtonTable.Controls.Add(Me.Key0, 1, 4)
        Me.m_ButtonTable.Controls.Add(Me.KeyDecimal, 2, 4)
        Me.m_ButtonTable.Controls.Add(Me.KeyRight, 3, 4)
        Me.m_ButtonTable.Controls.Add(Me.KeyClear, 0, 5)
        Me.m_ButtonTable.Controls.Add(Me.KeyDelete, 1, 5)
        Me.m_ButtonTable.Controls.Add(Me.KeyInsert, 2, 5)
        Me.m_ButtonTable.Controls.Add(Me.KeyEnter, 3, 5)
        Me.m_ButtonTable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_ButtonTable.Location = New System.Drawing.Point(0, 20)
        Me.m_ButtonTable.Name = "m_ButtonTable"
        Me.m_ButtonTable.RowCount = 6
        Me.m_ButtonTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.m_ButtonTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.m_ButtonTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.m_ButtonTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.m_ButtonTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.m_ButtonTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.m_ButtonTable.Size = New System.Drawing.Size(200, 220)
        Me.m_ButtonTable.TabIndex = 1
        '
        'KeyA
        '
        Me.KeyA.Dock = System.Windows.Forms.DockStyle.Fill
        Me.KeyA.Location = New System.Drawing.Point(3, 3)
        Me.KeyA.Name = "KeyA"
        Me.KeyA.Size = New System.Drawing.Size(44, 30)
        Me.KeyA.TabIndex = 0
        Me.KeyA.TabStop = False
        Me.KeyA.Text = "A"
        Me.KeyA.UseVisualStyleBackColor = True
        '
        'KeyB
        '
        Me.KeyB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.KeyB.Location = New System.Drawing.Point(53, 3)
        Me.KeyB.Name = "KeyB"
        Me.KeyB.Size = New System.Drawing.Size(44, 30)
        Me.KeyB.TabIndex = 0
        Me.KeyB.TabStop = False
        Me.KeyB.Text = "B"
        Me.KeyB.UseVisualStyleBackColor = True
        '
        'KeyC
        '
        Me.KeyC.Dock = System.Windows.Forms.DockStyle.Fill
        Me.KeyC.Location = New System.Drawing.Point(103, 3)
        Me.KeyC.Name = "KeyC"
        Me.KeyC.Size = New System.Drawing.Size(44, 30)
        Me.KeyC.TabIndex = 0
        Me.KeyC.TabStop = False
        Me.KeyC.Text = "C"
        Me.KeyC.UseVisualStyleBackColor = True
        '
        'KeyD
        '
        Me.KeyD.Dock = System.Windows.Forms.DockStyle.Fill
        Me.KeyD.Location = New System.Drawing.Point(153, 3)
        Me.KeyD.Name = "KeyD"
        Me.KeyD.Size = New System.Drawing.Size(44, 30)
        Me.KeyD.TabIndex = 0
        Me.KeyD.TabStop = False
        Me.KeyD.Text = "D"
        Me.KeyD.UseVisualStyleBackColor = True
        '
        'Key7
        '
        Me.Key7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Key7.Location = New System.Drawing.Point(3, 39)
        Me.Key7.Name = "Key7"
        Me.Key7.Size = New System.Drawing.Size(44, 30)
        Me.Key7.TabIndex = 0
        Me.Key7.TabStop = False
        Me.Key7.Text = "7"
        Me.Key7.UseVisualStyleBackColor = True
        '
        'Key8
        '
        Me.Key8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Key8.Location = New System.Drawing.Point(53, 39)
        Me.Key8.Name = "Key8"
        Me.Key8.Size = New System.Drawing.Size(44, 30)
        Me.Key8.TabIndex = 0
        Me.Key8.TabStop = False
        Me.Key8.Text = "8"
        Me.Key8.UseVisualStyleBackColor = True
        '
        'Key9
        '
        Me.Key9.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Key9.Location = New System.Drawing.Point(103, 39)
        Me.Key9.Name = "Key9"
        Me.Key9.Size = New System.Drawing.Size(44, 30)
        Me.Key9.TabIndex = 0
        Me.Key9.TabStop = False
        Me.Key9.Text = "9"
        Me.Key9.UseVisualStyleBackColor = True
        '
        'KeyE
        '
        Me.KeyE.Dock = System.Windows.Forms.DockStyle.Fill
        Me.KeyE.Location = New System.Drawing.Point(153, 39)
        Me.KeyE.Name = "KeyE"
        Me.KeyE.Size = New System.Drawing.Size(44, 30)
        Me.KeyE.TabIndex = 0
        Me.KeyE.TabStop = False
        Me.KeyE.Text = "E"
        Me.KeyE.UseVisualStyleBackColor = True
        '
        'Key4
        '
        Me.Key4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Key4.Location = New System.Drawing.Point(3, 75)
        Me.Key4.Name = "Key4"
        Me.Key4.Size = New System.Drawing.Size(44, 30)
        Me.Key4.TabIndex = 0
        Me.Key4.TabStop = False
        Me.Key4.Text = "4"
        Me.Key4.UseVisualStyleBackColor = True
        '
        'Key5
        '
        Me.Key5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Key5.Location = New System.Drawing.Point(53, 75)
        Me.Key5.Name = "Key5"
        Me.Key5.Size = New System.Drawing.Size(44, 30)
        Me.Key5.TabIndex = 0
        Me.Key5.TabStop = False
        Me.Key5.Text = "5"
        Me.Key5.UseVisualStyleBackColor = True
        '
        'Key6
        '
        Me.Key6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Key6.Location = New System.Drawing.Point(103, 75)
        Me.Key6.Name = "Key6"
        Me.Key6.Size = New System.Drawing.Size(44, 30)
        Me.Key6.TabIndex = 0
        Me.Key6.TabStop = False
        Me.Key6.Text = "6"
        Me.Key6.UseVisualStyleBackColor = True
        '
        'KeyF
        '
        Me.KeyF.Dock = System.Windows.Forms.DockStyle.Fill
        Me.KeyF.Location = New System.Drawing.Point(153, 75)
        Me.KeyF.Name = "KeyF"
        Me.KeyF.Size = New System.Drawing.Size(44, 30)
        Me.KeyF.TabIndex = 0
        Me.KeyF.TabStop = False
        Me.KeyF.Text = "F"
        Me.KeyF.UseVisualStyleBackColor = True
        '
        'Key1
        '
        Me.Key1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Key1.Location = New System.Drawing.Point(3, 111)
        Me.Key1.Name = "Key1"
        Me.Key1.Size = New System.Drawing.Size(44, 30)
        Me.Key1.TabIndex = 0
        Me.Key1.TabStop = False
        Me.Key1.Text = "1"
        Me.Key1.UseVisualStyleBackColor = True
        '
        'Key2
        '
        Me.Key2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Key2.Location = New System.Drawing.Point(53, 111)
        Me.Key2.Name = "Key2"
        Me.Key2.Size = New System.Drawing.Size(44, 30)
        Me.Key2.TabIndex = 0
        Me.Key2.TabStop = False
        Me.Key2.Text = "2"
        Me.Key2.UseVisualStyleBackColor = True
        '
        'Key3
        '
        Me.Key3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Key3.Location = New System.Drawing.Point(103, 111)
        Me.Key3.Name = "Key3"
        Me.Key3.Size = New System.Drawing.Size(44, 30)
        Me.Key3.TabIndex = 0
        Me.Key3.TabStop = False
        Me.Key3.Text = "3"
        Me.Key3.UseVisualStyleBackColor = True
        '
        'KeyLeft
        '
        Me.KeyLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.KeyLeft.Image = CType(resources.GetObject("KeyLeft.Image"), System.Drawing.Image)
        Me.KeyLeft.Location = New System.Drawing.Point(153, 111)
        Me.KeyLeft.Name = "KeyLeft"
        Me.KeyLeft.Size = New System.Drawing.Size(44, 30)
        Me.KeyLeft.TabIndex = 0
        Me.KeyLeft.TabStop = False
        Me.KeyLeft.UseVisualStyleBackColor = True
        '
        'KeyMinus
        '
        Me.KeyMinus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.KeyMinus.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.KeyMinus.Location = New System.Drawing.Point(3, 147)
        Me.KeyMinus.Name = "KeyMinus"
        Me.KeyMinus.Size = New System.Drawing.Size(44, 30)
        Me.KeyMinus.TabIndex = 0
        Me.KeyMinus.TabStop = False
        Me.KeyMinus.Text = "-"
        Me.KeyMinus.UseVisualStyleBackColor = True
        '
        'Key0
        '
        Me.Key0.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Key0.Location = New System.Drawing.Point(53, 147)
        Me.Key0.Name = "Key0"
        Me.Key0.Size = New System.Drawing.Size(44, 30)
        Me.Key0.TabIndex = 0
        Me.Key0.TabStop = False
        Me.Key0.Text = "0"
        Me.Key0.UseVisualStyleBackColor = True
        '
        'KeyDecimal
        '
        Me.KeyDecimal.Dock = System.Windows.Forms.DockStyle.Fill
        Me.KeyDecimal.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.KeyDecimal.Location = New System.Drawing.Point(103, 147)
        Me.KeyDecimal.Name = "KeyDecimal"
        Me.KeyDecimal.Size = New System.Drawing.Size(44, 30)
        Me.KeyDecimal.TabIndex = 0
        Me.KeyDecimal.TabStop = False
        Me.KeyDecimal.Text = "•"
        Me.KeyDecimal.UseVisualStyleBackColor = True
        '
        'KeyRight
        '
        Me.KeyRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.KeyRight.Image = CType(resources.GetObject("KeyRight.Image"), System.Drawing.Image)
        Me.KeyRight.Location = New System.Drawing.Point(153, 147)
        Me.KeyRight.Name = "KeyRight"
        Me.KeyRight.Size = New System.Drawing.Size(44, 30)
        Me.KeyRight.TabIndex = 0
        Me.KeyRight.TabStop = False
        Me.KeyRight.UseVisualStyleBackColor = True
        '
        'KeyClear
        '
        Me.KeyClear.Dock = System.Windows.Forms.DockStyle.Fill
        Me.KeyClear.Location = New System.Drawing.Point(3, 183)
        Me.KeyClear.Name = "KeyClear"
        Me.KeyClear.Size = New System.Drawing.Size(44, 34)
        Me.KeyClear.TabIndex = 0
        Me.KeyClear.TabStop = False
        Me.KeyClear.Text = "CLR"
        Me.KeyClear.UseVisualStyleBackColor = True
        '
        'KeyDelete
        '
        Me.KeyDelete.Dock = System.Windows.Forms.DockStyle.Fill
        Me.KeyDelete.Location = New System.Drawing.Point(53, 183)
        Me.KeyDelete.Name = "KeyDelete"
        Me.KeyDelete.Size = New System.Drawing.Size(44, 34)
        Me.KeyDelete.TabIndex = 0
        Me.KeyDelete.TabStop = False
        Me.KeyDelete.Text = "DEL"
        Me.KeyDelete.UseVisualStyleBackColor = True
        '
        'KeyInsert
        '
        Me.KeyInsert.Dock = System.Windows.Forms.DockStyle.Fill
        Me.KeyInsert.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.KeyInsert.Location = New System.Drawing.Point(103, 183)
        Me.KeyInsert.Name = "KeyInsert"
        Me.KeyInsert.Size = New System.Drawing.Size(44, 34)
        Me.KeyInsert.TabIndex = 0
        Me.KeyInsert.TabStop = False
        Me.KeyInsert.Text = "INS"
        Me.KeyInsert.UseVisualStyleBackColor = True
        '
        'KeyEnter
        '
        Me.KeyEnter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.KeyEnter.Location = New System.Drawing.Point(153, 183)
        Me.KeyEnter.Name = "KeyEnter"
        Me.KeyEnter.Size = New System.Drawing.Size(44, 34)
        Me.KeyEnter.TabIndex = 0
        Me.KeyEnter.TabStop = False
        Me.KeyEnter.Text = "ENT"
        Me.KeyEnter.UseVisualStyleBackColor = True
        '
        'WKeypad
        '
        Me.Controls.Add(Me.m_ButtonTable)
        Me.Controls.Add(Me.m_ValueText)
        Me.Name = "WKeypad"
        Me.Size = New System.Drawing.Size(200, 240)
        Me.m_ButtonTable.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
