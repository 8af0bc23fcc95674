<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBrowse
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBrowse))
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.CNT = New System.Windows.Forms.NumericUpDown
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmdAdd = New System.Windows.Forms.Button
        Me.TV = New System.Windows.Forms.TreeView
        Me.IL16 = New System.Windows.Forms.ImageList(Me.components)
        Me.Panel1.SuspendLayout()
        CType(Me.CNT, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.CNT)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(4)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(392, 41)
        Me.Panel1.TabIndex = 0
        '
        'CNT
        '
        Me.CNT.Location = New System.Drawing.Point(112, 9)
        Me.CNT.Margin = New System.Windows.Forms.Padding(4)
        Me.CNT.Maximum = New Decimal(New Integer() {20, 0, 0, 0})
        Me.CNT.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.CNT.Name = "CNT"
        Me.CNT.Size = New System.Drawing.Size(67, 22)
        Me.CNT.TabIndex = 1
        Me.CNT.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(16, 11)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(86, 17)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Количество"
        '
        'cmdAdd
        '
        Me.cmdAdd.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.cmdAdd.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdAdd.Location = New System.Drawing.Point(0, 382)
        Me.cmdAdd.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(392, 28)
        Me.cmdAdd.TabIndex = 1
        Me.cmdAdd.Text = "Добавить"
        Me.cmdAdd.UseVisualStyleBackColor = True
        '
        'TV
        '
        Me.TV.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TV.FullRowSelect = True
        Me.TV.HideSelection = False
        Me.TV.ImageIndex = 14
        Me.TV.ImageList = Me.IL16
        Me.TV.Location = New System.Drawing.Point(0, 41)
        Me.TV.Margin = New System.Windows.Forms.Padding(4)
        Me.TV.Name = "TV"
        Me.TV.SelectedImageIndex = 0
        Me.TV.ShowNodeToolTips = True
        Me.TV.Size = New System.Drawing.Size(392, 341)
        Me.TV.TabIndex = 2
        '
        'IL16
        '
        Me.IL16.ImageStream = CType(resources.GetObject("IL16.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.IL16.TransparentColor = System.Drawing.Color.Transparent
        Me.IL16.Images.SetKeyName(0, "allow.ico")
        Me.IL16.Images.SetKeyName(1, "Deny.ico")
        Me.IL16.Images.SetKeyName(2, "new.ico")
        Me.IL16.Images.SetKeyName(3, "Folder.ico")
        Me.IL16.Images.SetKeyName(4, "save.ico")
        Me.IL16.Images.SetKeyName(5, "CPX.ico")
        Me.IL16.Images.SetKeyName(6, "Fab.ico")
        Me.IL16.Images.SetKeyName(7, "del.ico")
        Me.IL16.Images.SetKeyName(8, "info.ico")
        Me.IL16.Images.SetKeyName(9, "Argon.ico")
        Me.IL16.Images.SetKeyName(10, "Boron.ico")
        Me.IL16.Images.SetKeyName(11, "Paranid.ico")
        Me.IL16.Images.SetKeyName(12, "Split.ico")
        Me.IL16.Images.SetKeyName(13, "Teladi.ico")
        Me.IL16.Images.SetKeyName(14, "empty.ico")
        Me.IL16.Images.SetKeyName(15, "Goner.ico")
        '
        'frmBrowse
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(392, 410)
        Me.Controls.Add(Me.TV)
        Me.Controls.Add(Me.cmdAdd)
        Me.Controls.Add(Me.Panel1)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "frmBrowse"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Выбор фабрики"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.CNT, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents TV As System.Windows.Forms.TreeView
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CNT As System.Windows.Forms.NumericUpDown
    Friend WithEvents IL16 As System.Windows.Forms.ImageList
End Class
