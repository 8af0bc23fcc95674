''' <summary>
''' Tests the file commands: saved complexes reopen as the same tree and report, a template added
''' twice yields separate complexes with new IDs, a file holding a foreign type is rejected, and
''' export writes every complex's report in code page 1251.
''' </summary>
Public Class FileTests
    <Fact> Public Sub SavedComplexesOpenAsSameTreeAndReport()
        Dim f As frmMain = NewMain()
        f.mnuNew.PerformClick()
        AddFromCatalogue(f, 10)
        AddFromCatalogue(f, 20)
        ' The mine goes straight into the model, so the test puts its node in the tree itself.
        CurComplex.Nodes.Add(Current.AddMine(31, 40))
        f.mnuNew.PerformClick()
        AddFromCatalogue(f, 40, 3)
        AddFromCatalogue(f, 2001)
        Dim tree As String = TreeText(f.TV.Nodes)
        Dim report As String = Complexes.ToString2
        Dim file As String = IO.Path.GetTempFileName
        SaveData(file)
        ' A third, unsaved complex shows that OpenFile replaces the open complexes rather than
        ' adding to them.
        f.mnuNew.PerformClick()
        f.OpenFile(file)
        Assert.Equal(tree, TreeText(f.TV.Nodes))
        Assert.Equal(report, Complexes.ToString2)
        Assert.Equal(file, cFileName)
        Assert.False(Changed)
        ' A data file is not read as a template.
        Assert.Null(LoadTemplate(file))
    End Sub

    <Fact> Public Sub TemplateLoadedTwiceGivesComplexesOfTheirOwn()
        Dim f As frmMain = NewMain()
        f.mnuNew.PerformClick()
        AddFromCatalogue(f, 40)
        Dim file As String = IO.Path.GetTempFileName
        Current.SaveAsTemplate(file)
        f.AddTemplate(file)
        f.AddTemplate(file)
        Assert.Equal(3, Complexes.Count)
        Assert.Equal(2, Complexes(2).ID)
        Assert.Same(Complexes(2).Node, CurComplex)
        Assert.Equal(TreeText(Complexes(0).Node.Nodes), TreeText(Complexes(2).Node.Nodes))
        Assert.Equal(Complexes(0).ToString2, Complexes(1).ToString2)
        ' Changing one copy leaves the other as it was, so the two share no factory.
        Complexes(1).GetFactory(40).Count = 5
        Assert.NotEqual(Complexes(1).ToString2, Complexes(2).ToString2)
        ' A file with an object of a type the program does not keep is not read.
        Dim foreign As New Complex("Чужой", 0)
        CType(foreign.Factories, IList).Add(New Version(1, 2))
        file = IO.Path.GetTempFileName
        foreign.SaveAsTemplate(file)
        Assert.Null(LoadTemplate(file))
    End Sub

    <Fact> Public Sub ExportWritesEveryComplexReport()
        Dim f As frmMain = NewMain()
        f.mnuNew.PerformClick()
        AddFromCatalogue(f, 10)
        f.mnuNew.PerformClick()
        AddFromCatalogue(f, 40)
        Dim file As String = IO.Path.GetTempFileName
        Try
            ExportData(file)
        Catch ex As ComponentModel.Win32Exception
        End Try
        Assert.Equal(Complexes(0).ToString2 & Complexes(1).ToString2, IO.File.ReadAllText(file, Text.Encoding.GetEncoding(1251)))
    End Sub
End Class
