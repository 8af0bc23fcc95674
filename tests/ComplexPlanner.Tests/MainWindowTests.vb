''' <summary>
''' Drives the main window through its menus, the catalogue and the property grid as a user would,
''' and checks the tree, the current complex, the report, the status text and Changed after each
''' step. Each test starts from NewMain, so none depends on another's complexes.
''' </summary>
Public Class MainWindowTests
    <Fact> Public Sub NewComplexAppearsInTreeAndComplexes()
        Dim f As frmMain = NewMain()
        f.mnuNew.PerformClick()
        f.mnuNew.PerformClick()
        Assert.Equal(2, Complexes.Count)
        Assert.Equal(1, Complexes(1).ID)
        Assert.Equal(2, f.TV.Nodes.Count)
        Assert.Same(Complexes(1).Node, CurComplex)
        Assert.Same(Complexes(1), f.PG.SelectedObject)
    End Sub

    <Fact> Public Sub SameFactoryTwiceFromCatalogueGivesOneNode()
        Dim f As frmMain = NewMain()
        ' With no complex yet the catalogue's Add is ignored and nothing is created.
        AddFromCatalogue(f, 10)
        Assert.Equal(0, Complexes.Count)
        f.mnuNew.PerformClick()
        AddFromCatalogue(f, 10)
        AddFromCatalogue(f, 10)
        Assert.Equal(1, CurComplex.Nodes.Count)
        Assert.Equal("2xСолнечная электростанция", CurComplex.Nodes(0).Text)
        Assert.Contains("Всего стоимость: " & Format(2 * 846000 + 259696, "#,##0"), f.txtReport.Text)
        Assert.True(Changed)
    End Sub

    <Fact> Public Sub StatusShowsComplexThatDoesNotWork()
        Dim f As frmMain = NewMain()
        f.mnuNew.PerformClick()
        AddFromCatalogue(f, 10)
        AddFromCatalogue(f, 40, 10)
        Assert.Equal("", f.lblState.Text)
        ' One more energy consumer tips the complex into shortfall, so the status text appears.
        AddFromCatalogue(f, 40)
        Assert.NotEqual("", f.lblState.Text)
    End Sub

    <Fact> Public Sub RemovingFactoriesEmptiesWares()
        Dim f As frmMain = NewMain()
        f.mnuNew.PerformClick()
        AddFromCatalogue(f, 2001)
        AddFromCatalogue(f, 10)
        AddFromCatalogue(f, 40)
        ' Nodes keep the order added, 2001, 10, 40; removing 40 leaves energy unused.
        f.TV.SelectedNode = CurComplex.Nodes(2)
        f.mnuRemoveFactory.PerformClick()
        ' Energy is no longer used, so it is a product again.
        Assert.Equal(tProduct.WareType.Product, CType(Current.Ware(2013), tProduct).Type)
        f.TV.SelectedNode = CurComplex.Nodes(1)
        f.mnuRemoveFactory.PerformClick()
        f.TV.SelectedNode = CurComplex.Nodes(0)
        f.mnuRemoveFactory.PerformClick()
        Assert.Equal(0, Current.Ware.Count)
        Assert.Equal(0, CurComplex.Nodes.Count)
        Assert.Contains("Всего стоимость: 0 кр", f.txtReport.Text)
    End Sub

    <Fact> Public Sub PriceEditedInGridChangesReport()
        Dim f As frmMain = NewMain()
        f.mnuNew.PerformClick()
        AddFromCatalogue(f, 40)
        AddFromCatalogue(f, 42)
        ' 600 wheat an hour, each made of 1.5 energy cells; 120 steel plates, each of 10 cells and
        ' 3 ore.
        EditInGrid(f, "Пшеница", "50")
        EditInGrid(f, "Стальные листы", "700")
        ' Income is sale price less inputs per unit: wheat 50 - 1.5 × 16 = 26 and steel 700 - (10
        ' × 16 + 3 × 128) = 156, with energy cells at 16 and ore at 128.
        Assert.Contains("Всего доход: " & Format(600 * (50 - 24) + 120 * (700 - 544), "#,##0") & " кр/час", f.txtReport.Text)
        EditInGrid(f, "Энергоэлементы", "20")
        ' At 20 a cell wheat costs 30 and steel 584; expenses are 2100 cells (600 × 1.5 + 120 ×
        ' 10) and 360 ore (120 × 3).
        Assert.Contains("Всего доход: " & Format(600 * (50 - 30) + 120 * (700 - 584), "#,##0") & " кр/час", f.txtReport.Text)
        Assert.Contains("Всего расходы: " & Format(2100 * 20 + 360 * 128, "#,##0") & " кр/час", f.txtReport.Text)
    End Sub

    <Fact> Public Sub MineYieldChangedToAnotherMinesMerges()
        Dim f As frmMain = NewMain()
        f.mnuNew.PerformClick()
        CurComplex.Nodes.Add(Current.AddMine(30, 10))
        CurComplex.Nodes.Add(Current.AddMine(30, 25))
        f.TV.SelectedNode = CurComplex.Nodes(0)
        ' No other mine has yield 30, so the mine is only relabelled.
        EditInGrid(f, "Содержание", "30")
        Assert.Equal("1xРудная шахта (x30)", CurComplex.Nodes(0).Text)
        ' Yield 25 already belongs to the second mine, so the first merges into it and its node
        ' disappears.
        EditInGrid(f, "Содержание", "25")
        Assert.Equal(1, CurComplex.Nodes.Count)
        Assert.Equal("2xРудная шахта (x25)", CurComplex.Nodes(0).Text)
        Assert.Equal(1, Current.Factories.Count)
        Assert.DoesNotContain("(x30)", f.txtReport.Text)
        ' Two mines move from yield 25 (15 cells a minute each) to 30 (18 each), then a third joins.
        f.TV.SelectedNode = CurComplex.Nodes(0)
        EditInGrid(f, "Содержание", "30")
        Current.AddMine(30, 30)
        Assert.Equal(3 * 18, CType(Current.Ware(2013), tProduct).UsePerMinute, 3)
    End Sub
End Class
