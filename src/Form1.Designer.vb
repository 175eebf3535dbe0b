<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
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

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.TransTypeLabel = New System.Windows.Forms.Label()
        Me.TransOnSiteCheckBox = New System.Windows.Forms.CheckBox()
        Me.TransTypeComboBox = New System.Windows.Forms.ComboBox()
        Me.TmpPathGroupBox = New System.Windows.Forms.GroupBox()
        Me.TmpPathTextBox = New System.Windows.Forms.TextBox()
        Me.FindTmpButton = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.FindSrcButton = New System.Windows.Forms.Button()
        Me.SrcPathTextBox = New System.Windows.Forms.TextBox()
        Me.StartTransformButton = New System.Windows.Forms.Button()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.ResPathGroupBox = New System.Windows.Forms.GroupBox()
        Me.FindResButton = New System.Windows.Forms.Button()
        Me.ResPathTextBox = New System.Windows.Forms.TextBox()
        Me.Wait_TextBox = New System.Windows.Forms.TextBox()
        Me.ComponentProgressBar = New System.Windows.Forms.ProgressBar()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.DefaultCoordinateGroupBox = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.FindNotCoordDefButton = New System.Windows.Forms.Button()
        Me.NotCoordDefTextBox = New System.Windows.Forms.TextBox()
        Me.DefaultCoordinateTextBox = New System.Windows.Forms.TextBox()
        Me.FindDefaultFileButton = New System.Windows.Forms.Button()
        Me.DefaultCoordinatePathTextBox = New System.Windows.Forms.TextBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.DO_Label = New System.Windows.Forms.Label()
        Me.GroupBox2.SuspendLayout()
        Me.TmpPathGroupBox.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.ResPathGroupBox.SuspendLayout()
        Me.DefaultCoordinateGroupBox.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.TransTypeLabel)
        Me.GroupBox2.Controls.Add(Me.TransOnSiteCheckBox)
        Me.GroupBox2.Controls.Add(Me.TransTypeComboBox)
        Me.GroupBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.GroupBox2.Location = New System.Drawing.Point(3, 66)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(657, 84)
        Me.GroupBox2.TabIndex = 4
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Параметры трансформации"
        '
        'TransTypeLabel
        '
        Me.TransTypeLabel.AutoSize = True
        Me.TransTypeLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.TransTypeLabel.Location = New System.Drawing.Point(467, 53)
        Me.TransTypeLabel.Name = "TransTypeLabel"
        Me.TransTypeLabel.Size = New System.Drawing.Size(110, 13)
        Me.TransTypeLabel.TabIndex = 18
        Me.TransTypeLabel.Text = "Вид трансформации"
        '
        'TransOnSiteCheckBox
        '
        Me.TransOnSiteCheckBox.AutoSize = True
        Me.TransOnSiteCheckBox.Checked = True
        Me.TransOnSiteCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.TransOnSiteCheckBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.TransOnSiteCheckBox.Location = New System.Drawing.Point(27, 19)
        Me.TransOnSiteCheckBox.Name = "TransOnSiteCheckBox"
        Me.TransOnSiteCheckBox.Size = New System.Drawing.Size(228, 17)
        Me.TransOnSiteCheckBox.TabIndex = 15
        Me.TransOnSiteCheckBox.Text = "Производить трансформацию на месте"
        Me.TransOnSiteCheckBox.UseVisualStyleBackColor = True
        '
        'TransTypeComboBox
        '
        Me.TransTypeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TransTypeComboBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.TransTypeComboBox.FormattingEnabled = True
        Me.TransTypeComboBox.Items.AddRange(New Object() {"Трансформация в ГСК-2011", "Трансформация в ГСК-2011 (с присвоением системы координат по умолчанию)", "Только присвоение системы координат по умолчанию"})
        Me.TransTypeComboBox.Location = New System.Drawing.Point(27, 50)
        Me.TransTypeComboBox.Name = "TransTypeComboBox"
        Me.TransTypeComboBox.Size = New System.Drawing.Size(434, 21)
        Me.TransTypeComboBox.TabIndex = 17
        '
        'TmpPathGroupBox
        '
        Me.TmpPathGroupBox.Controls.Add(Me.TmpPathTextBox)
        Me.TmpPathGroupBox.Controls.Add(Me.FindTmpButton)
        Me.TmpPathGroupBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.TmpPathGroupBox.Location = New System.Drawing.Point(3, 396)
        Me.TmpPathGroupBox.Name = "TmpPathGroupBox"
        Me.TmpPathGroupBox.Size = New System.Drawing.Size(658, 48)
        Me.TmpPathGroupBox.TabIndex = 5
        Me.TmpPathGroupBox.TabStop = False
        Me.TmpPathGroupBox.Text = "Папка для записи временных файлов"
        '
        'TmpPathTextBox
        '
        Me.TmpPathTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.TmpPathTextBox.Location = New System.Drawing.Point(6, 19)
        Me.TmpPathTextBox.Name = "TmpPathTextBox"
        Me.TmpPathTextBox.ReadOnly = True
        Me.TmpPathTextBox.Size = New System.Drawing.Size(602, 20)
        Me.TmpPathTextBox.TabIndex = 0
        '
        'FindTmpButton
        '
        Me.FindTmpButton.Image = CType(resources.GetObject("FindTmpButton.Image"), System.Drawing.Image)
        Me.FindTmpButton.Location = New System.Drawing.Point(614, 17)
        Me.FindTmpButton.Name = "FindTmpButton"
        Me.FindTmpButton.Size = New System.Drawing.Size(30, 23)
        Me.FindTmpButton.TabIndex = 1
        Me.FindTmpButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.FindTmpButton.UseVisualStyleBackColor = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.FindSrcButton)
        Me.GroupBox1.Controls.Add(Me.SrcPathTextBox)
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(658, 57)
        Me.GroupBox1.TabIndex = 6
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Папка исходных данных"
        '
        'FindSrcButton
        '
        Me.FindSrcButton.Image = CType(resources.GetObject("FindSrcButton.Image"), System.Drawing.Image)
        Me.FindSrcButton.Location = New System.Drawing.Point(614, 20)
        Me.FindSrcButton.Name = "FindSrcButton"
        Me.FindSrcButton.Size = New System.Drawing.Size(30, 23)
        Me.FindSrcButton.TabIndex = 1
        Me.FindSrcButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.FindSrcButton.UseVisualStyleBackColor = False
        '
        'SrcPathTextBox
        '
        Me.SrcPathTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.SrcPathTextBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.SrcPathTextBox.Location = New System.Drawing.Point(6, 20)
        Me.SrcPathTextBox.Name = "SrcPathTextBox"
        Me.SrcPathTextBox.ReadOnly = True
        Me.SrcPathTextBox.Size = New System.Drawing.Size(602, 20)
        Me.SrcPathTextBox.TabIndex = 0
        '
        'StartTransformButton
        '
        Me.StartTransformButton.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.StartTransformButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.StartTransformButton.Location = New System.Drawing.Point(345, 453)
        Me.StartTransformButton.Name = "StartTransformButton"
        Me.StartTransformButton.Size = New System.Drawing.Size(246, 23)
        Me.StartTransformButton.TabIndex = 7
        Me.StartTransformButton.Text = "Начать выполнение трансформации"
        Me.StartTransformButton.UseVisualStyleBackColor = False
        '
        'ResPathGroupBox
        '
        Me.ResPathGroupBox.Controls.Add(Me.FindResButton)
        Me.ResPathGroupBox.Controls.Add(Me.ResPathTextBox)
        Me.ResPathGroupBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.ResPathGroupBox.Location = New System.Drawing.Point(3, 311)
        Me.ResPathGroupBox.Name = "ResPathGroupBox"
        Me.ResPathGroupBox.Size = New System.Drawing.Size(658, 70)
        Me.ResPathGroupBox.TabIndex = 8
        Me.ResPathGroupBox.TabStop = False
        Me.ResPathGroupBox.Text = "Папка для записи результата"
        '
        'FindResButton
        '
        Me.FindResButton.Image = CType(resources.GetObject("FindResButton.Image"), System.Drawing.Image)
        Me.FindResButton.Location = New System.Drawing.Point(614, 27)
        Me.FindResButton.Name = "FindResButton"
        Me.FindResButton.Size = New System.Drawing.Size(30, 23)
        Me.FindResButton.TabIndex = 1
        Me.FindResButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.FindResButton.UseVisualStyleBackColor = False
        '
        'ResPathTextBox
        '
        Me.ResPathTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.ResPathTextBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ResPathTextBox.Location = New System.Drawing.Point(6, 27)
        Me.ResPathTextBox.Name = "ResPathTextBox"
        Me.ResPathTextBox.ReadOnly = True
        Me.ResPathTextBox.Size = New System.Drawing.Size(602, 20)
        Me.ResPathTextBox.TabIndex = 0
        '
        'Wait_TextBox
        '
        Me.Wait_TextBox.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.Wait_TextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Wait_TextBox.ForeColor = System.Drawing.Color.Red
        Me.Wait_TextBox.Location = New System.Drawing.Point(12, 453)
        Me.Wait_TextBox.Multiline = True
        Me.Wait_TextBox.Name = "Wait_TextBox"
        Me.Wait_TextBox.Size = New System.Drawing.Size(618, 26)
        Me.Wait_TextBox.TabIndex = 28
        Me.Wait_TextBox.Text = "      Идет выполнение операции! Это может занять некоторое время"
        Me.Wait_TextBox.Visible = False
        '
        'ComponentProgressBar
        '
        Me.ComponentProgressBar.Location = New System.Drawing.Point(12, 489)
        Me.ComponentProgressBar.Name = "ComponentProgressBar"
        Me.ComponentProgressBar.Size = New System.Drawing.Size(618, 17)
        Me.ComponentProgressBar.TabIndex = 29
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'DefaultCoordinateGroupBox
        '
        Me.DefaultCoordinateGroupBox.Controls.Add(Me.Label1)
        Me.DefaultCoordinateGroupBox.Controls.Add(Me.FindNotCoordDefButton)
        Me.DefaultCoordinateGroupBox.Controls.Add(Me.NotCoordDefTextBox)
        Me.DefaultCoordinateGroupBox.Controls.Add(Me.DefaultCoordinateTextBox)
        Me.DefaultCoordinateGroupBox.Controls.Add(Me.FindDefaultFileButton)
        Me.DefaultCoordinateGroupBox.Controls.Add(Me.DefaultCoordinatePathTextBox)
        Me.DefaultCoordinateGroupBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.DefaultCoordinateGroupBox.Location = New System.Drawing.Point(3, 167)
        Me.DefaultCoordinateGroupBox.Name = "DefaultCoordinateGroupBox"
        Me.DefaultCoordinateGroupBox.Size = New System.Drawing.Size(658, 128)
        Me.DefaultCoordinateGroupBox.TabIndex = 30
        Me.DefaultCoordinateGroupBox.TabStop = False
        Me.DefaultCoordinateGroupBox.Text = "Система координат по умолчанию"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label1.Location = New System.Drawing.Point(218, 80)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(391, 13)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Правило отбора данных для присвоения системы координат по умолчанию"
        '
        'FindNotCoordDefButton
        '
        Me.FindNotCoordDefButton.Image = CType(resources.GetObject("FindNotCoordDefButton.Image"), System.Drawing.Image)
        Me.FindNotCoordDefButton.Location = New System.Drawing.Point(618, 97)
        Me.FindNotCoordDefButton.Name = "FindNotCoordDefButton"
        Me.FindNotCoordDefButton.Size = New System.Drawing.Size(30, 23)
        Me.FindNotCoordDefButton.TabIndex = 4
        Me.FindNotCoordDefButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.FindNotCoordDefButton.UseVisualStyleBackColor = False
        '
        'NotCoordDefTextBox
        '
        Me.NotCoordDefTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.NotCoordDefTextBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.NotCoordDefTextBox.Location = New System.Drawing.Point(10, 97)
        Me.NotCoordDefTextBox.Name = "NotCoordDefTextBox"
        Me.NotCoordDefTextBox.ReadOnly = True
        Me.NotCoordDefTextBox.Size = New System.Drawing.Size(602, 20)
        Me.NotCoordDefTextBox.TabIndex = 3
        '
        'DefaultCoordinateTextBox
        '
        Me.DefaultCoordinateTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.DefaultCoordinateTextBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.DefaultCoordinateTextBox.Location = New System.Drawing.Point(6, 53)
        Me.DefaultCoordinateTextBox.Name = "DefaultCoordinateTextBox"
        Me.DefaultCoordinateTextBox.ReadOnly = True
        Me.DefaultCoordinateTextBox.Size = New System.Drawing.Size(602, 20)
        Me.DefaultCoordinateTextBox.TabIndex = 2
        '
        'FindDefaultFileButton
        '
        Me.FindDefaultFileButton.Image = CType(resources.GetObject("FindDefaultFileButton.Image"), System.Drawing.Image)
        Me.FindDefaultFileButton.Location = New System.Drawing.Point(614, 27)
        Me.FindDefaultFileButton.Name = "FindDefaultFileButton"
        Me.FindDefaultFileButton.Size = New System.Drawing.Size(30, 23)
        Me.FindDefaultFileButton.TabIndex = 1
        Me.FindDefaultFileButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.FindDefaultFileButton.UseVisualStyleBackColor = False
        '
        'DefaultCoordinatePathTextBox
        '
        Me.DefaultCoordinatePathTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.DefaultCoordinatePathTextBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.DefaultCoordinatePathTextBox.Location = New System.Drawing.Point(6, 27)
        Me.DefaultCoordinatePathTextBox.Name = "DefaultCoordinatePathTextBox"
        Me.DefaultCoordinatePathTextBox.ReadOnly = True
        Me.DefaultCoordinatePathTextBox.Size = New System.Drawing.Size(602, 20)
        Me.DefaultCoordinatePathTextBox.TabIndex = 0
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.GroupBox1)
        Me.Panel1.Controls.Add(Me.DefaultCoordinateGroupBox)
        Me.Panel1.Controls.Add(Me.GroupBox2)
        Me.Panel1.Controls.Add(Me.ComponentProgressBar)
        Me.Panel1.Controls.Add(Me.TmpPathGroupBox)
        Me.Panel1.Controls.Add(Me.Wait_TextBox)
        Me.Panel1.Controls.Add(Me.StartTransformButton)
        Me.Panel1.Controls.Add(Me.ResPathGroupBox)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(678, 524)
        Me.Panel1.TabIndex = 31
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel2.Controls.Add(Me.DO_Label)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(0, 530)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(678, 25)
        Me.Panel2.TabIndex = 32
        '
        'DO_Label
        '
        Me.DO_Label.AutoSize = True
        Me.DO_Label.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.DO_Label.ForeColor = System.Drawing.Color.Green
        Me.DO_Label.Location = New System.Drawing.Point(10, 8)
        Me.DO_Label.Name = "DO_Label"
        Me.DO_Label.Size = New System.Drawing.Size(45, 13)
        Me.DO_Label.TabIndex = 0
        Me.DO_Label.Text = "Label1"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(678, 555)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.MaximizeBox = False
        Me.Name = "Form1"
        Me.Text = "Пакетная трансформация цифровых моделей Госгеолкарты v.2.1"
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.TmpPathGroupBox.ResumeLayout(False)
        Me.TmpPathGroupBox.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResPathGroupBox.ResumeLayout(False)
        Me.ResPathGroupBox.PerformLayout()
        Me.DefaultCoordinateGroupBox.ResumeLayout(False)
        Me.DefaultCoordinateGroupBox.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents TmpPathGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents TmpPathTextBox As System.Windows.Forms.TextBox
    Friend WithEvents FindTmpButton As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents FindSrcButton As System.Windows.Forms.Button
    Friend WithEvents SrcPathTextBox As System.Windows.Forms.TextBox
    Friend WithEvents StartTransformButton As System.Windows.Forms.Button
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents TransTypeComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ResPathGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents TransOnSiteCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents FindResButton As System.Windows.Forms.Button
    Friend WithEvents ResPathTextBox As System.Windows.Forms.TextBox
    Friend WithEvents TransTypeLabel As System.Windows.Forms.Label
    Friend WithEvents Wait_TextBox As System.Windows.Forms.TextBox
    Friend WithEvents ComponentProgressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents DefaultCoordinateGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents FindDefaultFileButton As System.Windows.Forms.Button
    Friend WithEvents DefaultCoordinatePathTextBox As System.Windows.Forms.TextBox
    Friend WithEvents DefaultCoordinateTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents DO_Label As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents FindNotCoordDefButton As System.Windows.Forms.Button
    Friend WithEvents NotCoordDefTextBox As System.Windows.Forms.TextBox

End Class
