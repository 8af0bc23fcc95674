''' <summary>
''' Main window that keeps the tree TV of complexes and their factories in step with the shared
''' Complexes collection, showing the selected object in the grid PG and the current complex's
''' report in txtReport and lblState. Every node's Tag is a MyTag; CurComplex holds the current
''' complex's node, and CurrentComplex turns it back into a Complex by the ID in that tag. Each edit
''' here ends in DataChanged, which sets Changed and redraws the report, and closing asks to save
''' only while Changed is set.
''' </summary>
Public Class frmMain
    ''' <summary>
    ''' The catalogue, created on first use after LoadConfig, since its fields read CFG.Language.
    ''' </summary>
    Private fBrowse As frmBrowse

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Settings come first, since the menu checks below show CFG.Language.
        LoadConfig()
        InitDB()
        Complexes = New ComplexesCollection
        MainForm = Me
        ' The event is shared, so the handler is attached by type and must be removed in
        ' FormClosed, or a closed window would keep receiving added factories.
        AddHandler frmBrowse.AddFactory, AddressOf Browse_AddFactory
        mnuEng.Checked = CFG.Language = Config.lng.Eng
        mnuRus.Checked = CFG.Language = Config.lng.Rus
    End Sub

    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If Not Changed Then Exit Sub
        Select Case MsgBox("Сохранить изменения?", MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question)
            Case MsgBoxResult.Yes
                mnuSave_Click(mnuSave, e)
                ' A cancelled save dialog leaves the changes unsaved, so the window stays.
                e.Cancel = Changed
            Case MsgBoxResult.Cancel
                e.Cancel = True
        End Select
    End Sub

    Private Sub frmMain_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        RemoveHandler frmBrowse.AddFactory, AddressOf Browse_AddFactory
        SaveConfig()
    End Sub

    Private Function CurrentComplex() As Complex
        ' Looks the complex up by the ID in the node's tag, not by position; CurComplex must not
        ' be Nothing, so callers test it first.
        Return Complexes.GetComplex(CType(CurComplex.Tag, MyTag).index)
    End Function

    ''' <summary>
    ''' Adds a complex with the nodes of its factories to Complexes and the tree, and makes it
    ''' current.
    ''' </summary>
    Private Sub AddComplex(ByVal c As Complex)
        ' The complex joins Complexes before its node is selected, because selecting raises
        ' TV_AfterSelect, which looks the complex up by ID.
        Complexes.Add(c)
        AddNodes(c)
        TV.SelectedNode = c.Node
        DataChanged()
    End Sub

    Private Sub AddNodes(ByVal c As Complex)
        TV.Nodes.Add(c.Node)
        For Each f As tFactory In c.Factories
            c.Node.Nodes.Add(f.Node)
        Next
        c.Node.Expand()
    End Sub

    Private Sub DataChanged()
        Changed = True
        ShowReport()
    End Sub

    Private Sub ShowReport()
        If CurComplex Is Nothing Then Exit Sub
        txtReport.Text = CurrentComplex.ToString2
        lblState.Text = IIf(CurrentComplex.NotWork, "Комплекс не работает: не хватает энергии", "")
        PG.Refresh()
    End Sub

    Private Sub TV_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TV.AfterSelect
        ' A complex node becomes current itself; for a factory node its parent complex does, and
        ' the node's tag index picks the factory the grid shows.
        If CType(e.Node.Tag, MyTag).TagType = MyTag.eType.Complex Then
            CurComplex = e.Node
            PG.SelectedObject = CurrentComplex()
        Else
            CurComplex = e.Node.Parent
            PG.SelectedObject = CurrentComplex.GetFactory(CType(e.Node.Tag, MyTag).index)
        End If
        ShowReport()
    End Sub

    Private Sub PG_PropertyValueChanged(ByVal s As Object, ByVal e As System.Windows.Forms.PropertyValueChangedEventArgs) Handles PG.PropertyValueChanged
        ' A mine whose yield another mine already has is merged into it and its node removed.
        If TypeOf PG.SelectedObject Is tFactory AndAlso CType(PG.SelectedObject, tFactory).Node.TreeView Is Nothing Then
            ' Selecting the complex raises TV_AfterSelect, which moves the grid off the merged
            ' mine.
            TV.SelectedNode = CurComplex
        End If
        DataChanged()
    End Sub

    Private Sub mnuNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuNew.Click
        ' Initialize numbers complexes from 0, so Count is the next free ID.
        AddComplex(New Complex(String.Format("Комплекс {0}", Complexes.Count + 1), Complexes.Count))
    End Sub

    Private Sub mnuAddFactory_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAddFactory.Click
        ' A new catalogue is made when none exists or the user closed it; Show(Me) makes this
        ' window its owner, and Activate brings an open one forward.
        If fBrowse Is Nothing OrElse fBrowse.IsDisposed Then fBrowse = New frmBrowse
        fBrowse.Show(Me)
        fBrowse.Activate()
    End Sub

    Private Sub mnuRemoveFactory_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRemoveFactory.Click
        Dim n As TreeNode = TV.SelectedNode
        ' Only factory nodes can be removed; with a complex node or nothing selected the command
        ' does nothing.
        If n Is Nothing OrElse CType(n.Tag, MyTag).TagType <> MyTag.eType.Factory Then Exit Sub
        ' The factory leaves the model before its node leaves the tree, then the complex is
        ' reselected so the grid no longer shows it.
        CurrentComplex.RemoveFactory(CurrentComplex.GetFactory(CType(n.Tag, MyTag).index))
        n.Remove()
        TV.SelectedNode = CurComplex
        DataChanged()
    End Sub

    Private Sub Browse_AddFactory(ByVal id As Int32, ByVal count As Int32)
        ' Without a current complex the catalogue's Add is ignored.
        If CurComplex Is Nothing Then Exit Sub
        ' An entry that is Nothing adds no node: adding factory 10 twice leaves one node whose
        ' text begins 2x.
        For Each n As TreeNode In CurrentComplex.AddFactory(id, count)
            If n IsNot Nothing Then CurComplex.Nodes.Add(n)
        Next
        CurComplex.Expand()
        DataChanged()
    End Sub

    Private Sub mnuSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSave.Click
        If cFileName = "" Then
            mnuSaveAs_Click(sender, e)
        Else
            SaveData(cFileName)
        End If
    End Sub

    Private Sub mnuSaveAs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSaveAs.Click
        ' A cancelled dialog saves nothing and keeps the old file name.
        If SD.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
        SaveData(SD.FileName)
        cFileName = SD.FileName
    End Sub

    Private Sub mnuOpen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuOpen.Click
        If OD.ShowDialog(Me) = DialogResult.OK Then OpenFile(OD.FileName)
    End Sub

    ''' <summary>
    ''' Shows the complexes of a file in place of the open ones. A damaged file, which LoadData
    ''' has already reported, changes nothing.
    ''' </summary>
    Friend Sub OpenFile(ByVal filename As String)
        If Not LoadData(filename) Then Exit Sub
        cFileName = filename
        ' The current complex and its views are cleared before the tree, since the old nodes no
        ' longer match what LoadData read.
        CurComplex = Nothing
        PG.SelectedObject = Nothing
        txtReport.Text = ""
        lblState.Text = ""
        TV.Nodes.Clear()
        For Each c As Complex In Complexes
            AddNodes(c)
        Next
        ' Selecting the first complex raises TV_AfterSelect, which fills grid and report; a file
        ' with no complexes leaves them empty.
        If Complexes.Count > 0 Then TV.SelectedNode = Complexes(0).Node
    End Sub

    Private Sub mnuSaveTemplate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSaveTemplate.Click
        If CurComplex Is Nothing Then Exit Sub
        If SD.ShowDialog(Me) = DialogResult.OK Then CurrentComplex.SaveAsTemplate(SD.FileName)
    End Sub

    Private Sub mnuLoadTemplate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuLoadTemplate.Click
        If OD.ShowDialog(Me) = DialogResult.OK Then AddTemplate(OD.FileName)
    End Sub

    Friend Sub AddTemplate(ByVal filename As String)
        Dim c As Complex = LoadTemplate(filename)
        If c Is Nothing Then
            MsgBox("Неудалось открыть! Возможно файл повреждён...", MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        ' Numbered with the next free ID, as a new complex is, so a template loaded twice gives
        ' two complexes with different IDs.
        c.Initialize(Complexes.Count)
        AddComplex(c)
    End Sub

    Private Sub mnuExport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuExport.Click
        If SDText.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
        ' The Win32Exception comes after the file is written, so only its place is reported; any
        ' other exception goes on.
        Try
            ExportData(SDText.FileName)
        Catch ex As System.ComponentModel.Win32Exception
            ' Mono hands no text file to a viewer.
            MsgBox("Отчёт записан в файл " & SDText.FileName, MsgBoxStyle.Information)
        End Try
    End Sub

    Private Sub mnuLanguage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuEng.Click, mnuRus.Click
        ' The clicked item decides the language and the checks; then each complex, the open
        ' catalogue and the report are refreshed in it.
        CFG.Language = IIf(sender Is mnuEng, Config.lng.Eng, Config.lng.Rus)
        mnuEng.Checked = sender Is mnuEng
        mnuRus.Checked = sender Is mnuRus
        For Each c As Complex In Complexes
            c.RefreshLng()
        Next
        ' The catalogue exists only once shown, that is, loaded.
        If fBrowse IsNot Nothing AndAlso Not fBrowse.IsDisposed Then fBrowse.RefreshLng()
        ShowReport()
    End Sub
End Class
