<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Me.MS = New System.Windows.Forms.MenuStrip
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuOpen = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSave = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSaveAs = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSep1 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuLoadTemplate = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSaveTemplate = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSep2 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuExport = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuComplex = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuNew = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuAddFactory = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuRemoveFactory = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuLanguage = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuEng = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuRus = New System.Windows.Forms.ToolStripMenuItem
        Me.TV = New System.Windows.Forms.TreeView
        Me.SC = New System.Windows.Forms.SplitContainer
        Me.PG = New System.Windows.Forms.PropertyGrid
        Me.txtReport = New System.Windows.Forms.TextBox
        Me.SS = New System.Windows.Forms.StatusStrip
        Me.lblState = New System.Windows.Forms.ToolStripStatusLabel
        Me.OD = New System.Windows.Forms.OpenFileDialog
        Me.SD = New System.Windows.Forms.SaveFileDialog
        Me.SDText = New System.Windows.Forms.SaveFileDialog
        Me.MS.SuspendLayout()
        Me.SC.Panel1.SuspendLayout()
        Me.SC.Panel2.SuspendLayout()
        Me.SC.SuspendLayout()
        Me.SS.SuspendLayout()
        Me.SuspendLayout()
        '
        'MS
        '
        Me.MS.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuComplex, Me.mnuLanguage})
        Me.MS.Location = New System.Drawing.Point(0, 0)
        Me.MS.Name = "MS"
        Me.MS.Size = New System.Drawing.Size(784, 24)
        Me.MS.TabIndex = 0
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuOpen, Me.mnuSave, Me.mnuSaveAs, Me.mnuSep1, Me.mnuLoadTemplate, Me.mnuSaveTemplate, Me.mnuSep2, Me.mnuExport})
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Text = "Файл"
        '
        'mnuOpen
        '
        Me.mnuOpen.Name = "mnuOpen"
        Me.mnuOpen.Text = "Открыть..."
        '
        'mnuSave
        '
        Me.mnuSave.Name = "mnuSave"
        Me.mnuSave.Text = "Сохранить"
        '
        'mnuSaveAs
        '
        Me.mnuSaveAs.Name = "mnuSaveAs"
        Me.mnuSaveAs.Text = "Сохранить как..."
        '
        'mnuLoadTemplate
        '
        Me.mnuLoadTemplate.Name = "mnuLoadTemplate"
        Me.mnuLoadTemplate.Text = "Загрузить шаблон..."
        '
        'mnuSaveTemplate
        '
        Me.mnuSaveTemplate.Name = "mnuSaveTemplate"
        Me.mnuSaveTemplate.Text = "Сохранить как шаблон..."
        '
        'mnuExport
        '
        Me.mnuExport.Name = "mnuExport"
        Me.mnuExport.Text = "Экспорт..."
        '
        'mnuComplex
        '
        Me.mnuComplex.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuNew, Me.mnuAddFactory, Me.mnuRemoveFactory})
        Me.mnuComplex.Name = "mnuComplex"
        Me.mnuComplex.Text = "Комплекс"
        '
        'mnuNew
        '
        Me.mnuNew.Name = "mnuNew"
        Me.mnuNew.Text = "Новый комплекс"
        '
        'mnuAddFactory
        '
        Me.mnuAddFactory.Name = "mnuAddFactory"
        Me.mnuAddFactory.Text = "Добавить фабрику..."
        '
        'mnuRemoveFactory
        '
        Me.mnuRemoveFactory.Name = "mnuRemoveFactory"
        Me.mnuRemoveFactory.Text = "Удалить фабрику"
        '
        'mnuLanguage
        '
        Me.mnuLanguage.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuEng, Me.mnuRus})
        Me.mnuLanguage.Name = "mnuLanguage"
        Me.mnuLanguage.Text = "Язык"
        '
        'mnuEng
        '
        Me.mnuEng.Name = "mnuEng"
        Me.mnuEng.Text = "English"
        '
        'mnuRus
        '
        Me.mnuRus.Name = "mnuRus"
        Me.mnuRus.Text = "Русский"
        '
        'TV
        '
        Me.TV.Dock = System.Windows.Forms.DockStyle.Left
        Me.TV.HideSelection = False
        Me.TV.Location = New System.Drawing.Point(0, 24)
        Me.TV.Name = "TV"
        Me.TV.Size = New System.Drawing.Size(260, 516)
        Me.TV.TabIndex = 1
        '
        'SC
        '
        Me.SC.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SC.Location = New System.Drawing.Point(260, 24)
        Me.SC.Name = "SC"
        Me.SC.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SC.Panel1
        '
        Me.SC.Panel1.Controls.Add(Me.PG)
        '
        'SC.Panel2
        '
        Me.SC.Panel2.Controls.Add(Me.txtReport)
        Me.SC.Size = New System.Drawing.Size(524, 516)
        Me.SC.SplitterDistance = 250
        Me.SC.TabIndex = 2
        '
        'PG
        '
        Me.PG.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PG.Location = New System.Drawing.Point(0, 0)
        Me.PG.Name = "PG"
        Me.PG.Size = New System.Drawing.Size(524, 250)
        Me.PG.TabIndex = 0
        '
        'txtReport
        '
        Me.txtReport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtReport.Location = New System.Drawing.Point(0, 0)
        Me.txtReport.Multiline = True
        Me.txtReport.Name = "txtReport"
        Me.txtReport.ReadOnly = True
        Me.txtReport.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtReport.Size = New System.Drawing.Size(524, 262)
        Me.txtReport.TabIndex = 0
        Me.txtReport.WordWrap = False
        '
        'SS
        '
        Me.SS.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblState})
        Me.SS.Location = New System.Drawing.Point(0, 540)
        Me.SS.Name = "SS"
        Me.SS.Size = New System.Drawing.Size(784, 22)
        Me.SS.TabIndex = 3
        '
        'lblState
        '
        Me.lblState.Name = "lblState"
        Me.lblState.Size = New System.Drawing.Size(0, 17)
        '
        'OD
        '
        Me.OD.Filter = "Комплексы (*.cpx)|*.cpx"
        '
        'SD
        '
        Me.SD.Filter = "Комплексы (*.cpx)|*.cpx"
        '
        'SDText
        '
        Me.SDText.Filter = "Текст (*.txt)|*.txt"
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 562)
        Me.Controls.Add(Me.SC)
        Me.Controls.Add(Me.TV)
        Me.Controls.Add(Me.SS)
        Me.Controls.Add(Me.MS)
        Me.MainMenuStrip = Me.MS
        Me.Name = "frmMain"
        Me.Text = "Планировщик комплексов"
        Me.MS.ResumeLayout(False)
        Me.MS.PerformLayout()
        Me.SC.Panel1.ResumeLayout(False)
        Me.SC.Panel2.ResumeLayout(False)
        Me.SC.Panel2.PerformLayout()
        Me.SC.ResumeLayout(False)
        Me.SS.ResumeLayout(False)
        Me.SS.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MS As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuOpen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSave As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSaveAs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuLoadTemplate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSaveTemplate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSep2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuExport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuComplex As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuNew As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAddFactory As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRemoveFactory As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuLanguage As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEng As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRus As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TV As System.Windows.Forms.TreeView
    Friend WithEvents SC As System.Windows.Forms.SplitContainer
    Friend WithEvents PG As System.Windows.Forms.PropertyGrid
    Friend WithEvents txtReport As System.Windows.Forms.TextBox
    Friend WithEvents SS As System.Windows.Forms.StatusStrip
    Friend WithEvents lblState As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents OD As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SD As System.Windows.Forms.SaveFileDialog
    Friend WithEvents SDText As System.Windows.Forms.SaveFileDialog
End Class
