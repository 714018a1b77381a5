Imports Xunit

Public Class MathFunctionsTests

    ''' <summary>
    ''' The shared signature lets each pair of implementations, in MathFunctions and eMathFunctions,
    ''' run the same assertions.
    ''' </summary>
    Private Delegate Function Calcolo(Prezzo As Decimal, Percentuale As Decimal, Decimals As Integer) As Decimal

    <Fact>
    Public Sub VatAndPercentages()
        For Each Piu As Calcolo In New Calcolo() {AddressOf MathFunctions.PiuIVA, AddressOf eMathFunctions.PiuIVA}
            Assert.Equal(122D, Piu(100D, 22D, 2))
            ' With a zero rate the price is only rounded, and a half rounds away from zero: 2.345
            ' becomes 2.35.
            Assert.Equal(2.35D, Piu(2.345D, 0D, 2))
            ' Zero decimals leaves the result unrounded here: 10.555 × 1.10 = 11.6105 comes back
            ' whole.
            Assert.Equal(11.6105D, Piu(10.555D, 10D, 0))
        Next
        For Each Meno As Calcolo In New Calcolo() {AddressOf MathFunctions.MenoIVA, AddressOf eMathFunctions.MenoIVA}
            Assert.Equal(100D, Meno(122D, 22D, 2))
            Assert.Equal(8.2D, Meno(10D, 22D, 2))
            ' Zero decimals again leaves the quotient unrounded, giving 10 / 1.22.
            Assert.Equal(1000D / 122D, Meno(10D, 22D, 0))
            Assert.Equal(10.555D, Meno(10.555D, 0D, 2))
        Next
        For Each Piu As Calcolo In New Calcolo() {AddressOf MathFunctions.PiuPercentuale, AddressOf eMathFunctions.PiuPercentuale}
            Assert.Equal(11.61D, Piu(10.555D, 10D, 2))
            ' Unlike PiuIVA, zero decimals here does round to an integer: 11.6105 becomes 12.
            Assert.Equal(12D, Piu(10.555D, 10D, 0))
        Next
        For Each Meno As Calcolo In New Calcolo() {AddressOf MathFunctions.MenoPercentuale, AddressOf eMathFunctions.MenoPercentuale}
            Assert.Equal(87.5D, Meno(100D, 12.5D, 2))
            ' 10.5 less 5% is 9.975, which rounds to 10 at zero decimals.
            Assert.Equal(10D, Meno(10.5D, 5D, 0))
        Next
    End Sub

    <Fact>
    Public Sub MarginAndMarkup()
        Assert.Equal(20D, MathFunctions.CalcolaMargine(100D, 80D))
        ' The margin is taken on the price: (100 - 80) / 100 × 100 = 20. A zero price gives 0
        ' instead of dividing by zero.
        Assert.Equal(0D, MathFunctions.CalcolaMargine(0D, 80D))
        Assert.Equal(100D, MathFunctions.PiuMargine(80D, 20D))
        ' PiuMargine divides the cost by what remains of the price: 80 / (1 - 0.20) = 100. A 100%
        ' margin leaves nothing to divide by, so it throws.
        Assert.Throws(Of DivideByZeroException)(Function() MathFunctions.PiuMargine(80D, 100D))
        ' The markup is taken on the cost: (100 - 80) / 80 × 100 = 25. A zero cost gives 0.
        Assert.Equal(25D, MathFunctions.CalcolaRicarico(100D, 80D))
        Assert.Equal(0D, MathFunctions.CalcolaRicarico(100D, 0D))
    End Sub

    <Fact>
    Public Sub Discounts()
        Assert.Equal(90D, MathFunctions.ImportoNetto(100D, 0D, 0D, 10D, Nothing, Nothing))
        ' Chained discounts apply in turn: 100 less 10% is 90, and 90 less 5% is 85.5.
        Assert.Equal(85.5D, MathFunctions.ImportoNetto(100D, 0D, 0D, 0D, "10+5", Nothing))
        Assert.Equal(83.3333D, MathFunctions.ImportoNetto(100D, 0D, 0D, 0D, Nothing, "10+2"))
        Assert.Equal(100D, MathFunctions.ImportoNetto(100D, 0D, 0D, 0D, "x", "10+0"))
        ' The second and third amounts add to the price: 100 + 5 + 10 = 115.
        Assert.Equal(115D, MathFunctions.ImportoNetto(100D, 5D, 10D, 0D, Nothing, Nothing))
        Dim Netto As Decimal = MathFunctions.ImportoNetto(100D, 5D, 10D, 10D, "10+5", "10+2")
        Assert.Equal(75.54D, Math.Round(Netto, 2))
        ' ImportoLordo with the same terms inverts ImportoNetto, returning exactly 100 from the
        ' unrounded net.
        Assert.Equal(100D, MathFunctions.ImportoLordo(Netto, 5D, 10D, 10D, "10+5", "10+2", 2))
        Assert.Equal(100D, MathFunctions.ImportoLordo(50D, 0D, 0D, 0D, "100+50", Nothing))
    End Sub

    <Fact>
    Public Sub LineTotals()
        Dim Check = Sub(Riga As MathFunctions.TotaliRiga, Imponibile As Decimal, Totale As Decimal)
                        Assert.Equal(Imponibile, Riga.Imponibile)
                        Assert.Equal(Totale, Riga.Totale)
                        Assert.Equal(Totale - Imponibile, Riga.Imposta)
                    End Sub
        ' Imposta is always Totale minus Imponibile. With both flags True the price is net: 10.005
        ' × 3 = 30.015, and 30.015 × 1.22 = 36.6183 rounds to 36.62.
        Check(MathFunctions.ImportoRiga(10.005D, 3D, 7D, 22D, True, True), 30.015D, 36.62D)
        ' With the second flag False the price already includes the rate: 12.2 × 3 = 36.6, of
        ' which 30 is the taxable amount.
        Check(MathFunctions.ImportoRiga(12.2D, 3D, 7D, 22D, True, False), 30D, 36.6D)
        ' With the first flag False the quantity is multiplied by the third argument: 2 × 1.5 = 3.
        ' Then 2.005 × 3 = 6.015 rounds to 6.02, and × 1.10 gives 6.62.
        Check(MathFunctions.ImportoRiga(2.005D, 2D, 1.5D, 10D, False, True), 6.02D, 6.62D)
        Check(MathFunctions.ImportoRiga(12.2D, 3D, 0.5D, 22D, False, False), 15D, 18.3D)
    End Sub

End Class
