Public Class ComplexTests
    <Fact> Public Sub ProducingChainReportsIncomeSpendingCostAndPayback()
        NewMain()
        Dim c As New Complex("Цепочка", 0)
        c.AddFactory(10)
        c.AddFactory(20)
        ' Crystals cost 60 energy cells and half a wafer each, and an energy cell 1/150 of a
        ' crystal: crystals 420, energy 2.8. 5400 spare cells an hour sell at 16.
        Dim r As String = c.ToString2
        Assert.Contains("Всего доход: " & Format(71280, "#,##0") & " кр/час", r)
        Assert.Contains("Всего расходы: " & Format(30 * 504, "#,##0") & " кр/час", r)
        Assert.Contains("Всего стоимость: " & Format(846000 + 1684000 + 259696, "#,##0") & " кр", r)
        Assert.Contains("Время окупаемости: 39:08:14", r)
        Assert.False(c.NotWork)
    End Sub

    <Fact> Public Sub EnergyShortfallStopsComplex()
        NewMain()
        Dim c As New Complex("Энергия", 0)
        c.AddFactory(10, 3)
        c.AddFactory(20)
        ' 450 cells a minute need 3 crystals, of which 1 is made: only 150 cells are.
        c.AddFactory(40, 6)
        Assert.False(c.NotWork)
        c.AddFactory(40)
        Assert.True(c.NotWork)
        c.RemoveFactory(c.GetFactory(20))
        Assert.False(c.NotWork)
    End Sub

    <Fact> Public Sub AddMineKeepsOneMinePerYield()
        NewMain()
        Dim c As New Complex("Шахты", 0)
        Assert.NotNull(c.AddMine(30, 10))
        Assert.NotNull(c.AddMine(30, 25))
        Assert.Null(c.AddMine(30, 10))
        Assert.Equal(2, c.Factories.Count)
        Assert.Equal("2xРудная шахта (x10)", c.GetFactory(30010).Node.Text)
        ' Yield 10: 2 ore every 110 s; yield 25: 3 ore every 72 s.
        Assert.Equal(2 * 2 / 110 * 60 + 3 / 72 * 60, CType(c.Ware(2023), tProduct).MakePerMinute, 4)
    End Sub
End Class
