''' <summary>
''' Checks that the catalogue opened from a fresh main window puts each Factory row with ID up to
''' 2000 under its race branch with price and tooltip, and puts ExtFabs.csv rows under a
''' Нестандартные branch grouped by where they are bought.
''' </summary>
Public Class CatalogueTests
    <Fact> Public Sub LoadPutsEachFactoryUnderItsRaceWithPriceAndTooltip()
        Dim b As frmBrowse = Catalogue(NewMain())
        For Each r As DataRow In DB.Tables("Factory").Select("ID <= 2000")
            ' Rase counts branches from 1, so Rase 1 is branch 0.
            Dim n As TreeNode = FindNode(b.TV.Nodes(r("Rase") - 1).Nodes, r("ID"))
            Assert.Equal(String.Format("{0} - цена: {1} кр.", r("RuName"), r("Price")), n.Text)
            Assert.EndsWith("Купить можно в: " & r("RuShipYards") & ".", n.ToolTipText)
        Next
        Assert.StartsWith("Цикл - 00:10:00" & vbCrLf & "  Продукт - Кристаллы: за цикл - 10", FindNode(b.TV.Nodes(0).Nodes, 20).ToolTipText)
    End Sub

    <Fact> Public Sub ExtFabsRowsJoinUnderNonstandardBranch()
        Dim b As frmBrowse = Catalogue(NewMain())
        Dim ext As TreeNode = b.TV.Nodes(5)
        Assert.Equal("Нестандартные", ext.Text)
        Dim post As TreeNode = FindNode(ext.Nodes, 2001)
        Assert.Equal("Торговый пост - цена: 900000 кр.", post.Text)
        Assert.Equal("Гонер", post.Parent.Text)
        Assert.StartsWith("Рейтинг: Нейтральный (0).", post.ToolTipText)
        Assert.Equal("Телади", FindNode(ext.Nodes, 2002).Parent.Text)
        ' Rows from ExtFabs.csv sit only under their own branch, not also under a race branch.
        Assert.Null(FindNode(b.TV.Nodes(4).Nodes, 2002))
    End Sub
End Class
