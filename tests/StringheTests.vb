Imports Xunit

Public Class StringheTests

    <Fact>
    Public Sub VatNumber()
        ' Each check runs through both the shared function and the extension form, which must
        ' agree.
        For Each Check As Func(Of String, Boolean) In New Func(Of String, Boolean)() {AddressOf Stringhe.IsVatNumberOK, Function(S) S.IsVatNumberOK}
            Assert.True(Check("01234567897"))
            ' Changing only the last digit fails the check, as do a letter and a ten-digit value.
            Assert.False(Check("01234567890"))
            Assert.False(Check("0123456789A"))
            Assert.False(Check("0123456789"))
        Next
    End Sub

    <Fact>
    Public Sub FiscalCode()
        For Each Check As Func(Of String, Boolean) In New Func(Of String, Boolean)() {AddressOf Stringhe.IsFiscalCodeOK, Function(S) S.IsFiscalCodeOK}
            Assert.True(Check("RSSMRA80A01H501U"))
            ' Surrounding spaces and lower case are accepted.
            Assert.True(Check(" rssmra80a01h501u "))
            Assert.False(Check("RSSMRA80A01H501A"))
            ' An empty code counts as valid. An 11-digit VAT number is also accepted as a fiscal
            ' code, under the same last-digit rule as above.
            Assert.True(Check(""))
            Assert.True(Check("01234567897"))
            Assert.False(Check("01234567890"))
            Assert.False(Check("RSSMRA80A01H501"))
        Next
    End Sub

    <Fact>
    Public Sub IPAddress()
        Assert.True(Stringhe.ISIPAddressOK("127.0.0.1"))
        ' There must be four parts, each within 0 to 255.
        Assert.False(Stringhe.ISIPAddressOK("127.0.0.256"))
        Assert.False(Stringhe.ISIPAddressOK("127.0.1"))
        Assert.False(Stringhe.ISIPAddressOK(""))
        Assert.True("127.0.0.1".ISIPAddressOK)
        Assert.False("127.0.0.256".ISIPAddressOK)
        Assert.False("127.0.1".ISIPAddressOK)
        ' The extension form differs from the shared function on an empty string: it throws
        ' ArgumentNullException instead of returning False.
        Assert.Throws(Of ArgumentNullException)(Function() "".ISIPAddressOK)
    End Sub

    <Fact>
    Public Sub PhoneNumber()
        Assert.True(Stringhe.ISNumTelOK("+393331234567"))
        Assert.False(Stringhe.ISNumTelOK("33312345"))
        ' Empty is valid unless the second argument is True, which makes a number required.
        Assert.True(Stringhe.ISNumTelOK(""))
        Assert.True("333123456".ISNumTelOK(True))
        ' A dash makes the number fail.
        Assert.False("333-123456".ISNumTelOK)
        Assert.True("".ISNumTelOK)
        Assert.False("".ISNumTelOK(True))
    End Sub

    <Fact>
    Public Sub EMailAddress()
        Assert.True(Stringhe.EMailAddressISOK("mario.rossi@example.it", True))
        Assert.False(Stringhe.EMailAddressISOK("mario.rossi", True))
        ' Nothing is trimmed, so a leading space or trailing text fails.
        Assert.False(Stringhe.EMailAddressISOK(" mario.rossi@example.it", True))
        Assert.False(Stringhe.EMailAddressISOK("mario.rossi@example.it xyz", True))
        Assert.True(Stringhe.EMailAddressISOK(""))
        ' The second argument makes an empty address fail; without it, empty passes.
        Assert.False(Stringhe.EMailAddressISOK("", True))
        Assert.True("mario@example.it".EMailAddressISOK)
        Assert.False(" ".EMailAddressISOK(True))
        Assert.True(eEMail.EMailAddressISOK("mario.rossi@example.it"))
        ' This form rejects a local part that starts with a digit, a case not tested on the
        ' Stringhe form.
        Assert.False(eEMail.EMailAddressISOK("1mario@example.it"))
    End Sub

    <Fact>
    Public Sub Base36()
        Assert.Equal("0", Stringhe.Base36Encode(0))
        ' The digits are 0-9 then A-Z, upper case only. 36^6 = 2176782336 gives 1000000, and 35 ×
        ' 36 + 35 = 1295 gives ZZ.
        Assert.Equal("ZIK0ZJ", Stringhe.Base36Encode(Integer.MaxValue))
        Assert.Equal("1000000", Stringhe.Base36Encode(2176782336L))
        Assert.Equal("ZZ", 1295.ToBase36Encode)
        Assert.Equal("1000000", 2176782336L.ToBase36Encode)
        ' A Decimal is truncated, not rounded, so 1295.9 encodes as ZZ.
        Assert.Equal("ZZ", 1295.9D.ToBase36Encode)
        Assert.Equal(Integer.MaxValue, "ZIK0ZJ".FromBase36Decode(Of Integer))
        Assert.Equal(2176782336L, "1000000".FromBase36Decode(Of Long))
        Assert.Equal(1295D, "ZZ".FromBase36Decode(Of Decimal))
        ' Lower case is rejected. ZIK0ZK, one past Integer.MaxValue, overflows. Double is refused
        ' as a target type.
        Assert.Throws(Of ArgumentException)(Function() "zz".FromBase36Decode(Of Integer))
        Assert.Throws(Of OverflowException)(Function() "ZIK0ZK".FromBase36Decode(Of Integer))
        Assert.Throws(Of ArgumentException)(Function() "ZZ".FromBase36Decode(Of Double))
    End Sub

    <Fact>
    Public Sub Encryption()
        Const Testo As String = "Perché no?"
        Const Chiave As String = "0123456789ABCDEF"
        ' Without a key, Encode gives different text from the keyed form. Each result round-trips
        ' with the key it was made with.
        Assert.Equal(Testo, Stringhe.Decode(Stringhe.Encode(Testo)))
        Assert.Equal(Testo, Stringhe.Decode(Stringhe.Encode(Testo, Chiave), Chiave))
        Assert.NotEqual(Stringhe.Encode(Testo), Stringhe.Encode(Testo, Chiave))
        Assert.Equal(Testo, Testo.Encode.Decode)
        Assert.Equal(Testo, Testo.Encode(Chiave).Decode(Chiave))
        Assert.NotEqual(Testo.Encode, Testo.Encode(Chiave))
        ' Plain text given to Decode comes back unchanged, and so does an empty string.
        Assert.Equal("non è cifrato", Stringhe.Decode("non è cifrato"))
        Assert.Equal("non è cifrato", "non è cifrato".Decode)
        Assert.Equal("", Stringhe.Decode(""))
        Assert.Equal("", "".Decode)
    End Sub

    <Fact>
    Public Sub SHA1()
        Assert.Equal("qZk+NkcGgWq6PiVxeFDCbJzQ2J0=", Stringhe.SHA1EcnryptString("abc"))
        Assert.Equal("qZk+NkcGgWq6PiVxeFDCbJzQ2J0=", "abc".SHA1EcnryptString)
        ' Nothing throws, but blank or whitespace input gives an empty string instead of a hash.
        Assert.Throws(Of ArgumentNullException)(Function() Stringhe.SHA1EcnryptString(Nothing))
        Assert.Equal("", Stringhe.SHA1EcnryptString("  "))
        Assert.Equal("", "".SHA1EcnryptString)
    End Sub

    Public Class Articolo
        Public Property Codice As Integer
        Public Property Nome As String
    End Class

    <Fact>
    Public Sub Json()
        Dim Testo As String = Stringhe.JSonSerialize(New Articolo With {.Codice = 7, .Nome = "Penna"})
        ' Properties are written in declaration order, with no spaces.
        Assert.Equal("{""Codice"":7,""Nome"":""Penna""}", Testo)
        Dim Letto As Articolo = Stringhe.JSonDeserisalize(Of Articolo)(Testo)
        Assert.Equal(7, Letto.Codice)
        Assert.Equal("Penna", Letto.Nome)
        ' Serializing Nothing gives Nothing, not the text null.
        Assert.Null(Stringhe.JSonSerialize(Of Articolo)(Nothing))
    End Sub

    <Fact>
    Public Sub NumbersFromStrings()
        ' StringToInt, StringToLong and ArrayStringToCollectionInt throw on any bad item.
        ' ArrayStringToCollectionLong and the eStringhe forms skip it instead, keeping 1 and 3
        ' from 1, x, 3.
        Assert.Equal({1, 2}, Extentions.StringToInt({"1", "2"}))
        ' Nothing and an empty array both give an empty result.
        Assert.Empty(Extentions.StringToInt(Nothing))
        Assert.Empty(Extentions.StringToInt({}))
        Assert.Throws(Of FormatException)(Function() Extentions.StringToInt({"1", "x"}))
        Assert.Equal({3000000000L}, Extentions.StringToLong({"3000000000"}))
        Assert.Throws(Of FormatException)(Function() Extentions.StringToLong({"x"}))
        Assert.Throws(Of FormatException)(Function() Extentions.ArrayStringToCollectionInt({"1", "x"}))
        Assert.Equal({1, 3}, Extentions.ArrayStringToCollectionInt({"1", "3"}))
        Dim Valori As String() = {"1", "x", "3"}
        Assert.Equal({1L, 3L}, Extentions.ArrayStringToCollectionLong(Valori))
        Assert.Equal({1L, 3L}, eStringhe.ToInt64Array(Valori))
        Assert.Equal({1L, 3L}, eStringhe.ToInt64Collection(Valori))
        Assert.Equal({1L, 3L}, Valori.ToInt64Array)
        Assert.Equal({1L, 3L}, Valori.ToInt64Collection)
    End Sub

    <Fact>
    Public Sub EmptyChecks()
        ' Nothing, an empty array and an empty collection all count as empty. IsNotNullOrEmpty
        ' gives the opposite answer.
        Assert.True(Extentions.IsNullOrEmpty(CType(Nothing, Array)))
        Assert.True(Extentions.IsNullOrEmpty(New Integer() {}))
        Assert.True(Extentions.IsNotNullOrEmpty(New Integer() {1}))
        Assert.True(Extentions.IsNullOrEmpty(New ObjectModel.Collection(Of String)))
        Assert.False(Extentions.IsNullOrEmpty(New ObjectModel.Collection(Of Long) From {1}))
        Assert.True(Extentions.IsNotNullOrEmpty(New ObjectModel.Collection(Of Integer) From {1}))
        Dim Tabella As New Data.DataTable
        Tabella.Columns.Add("Id")
        ' A table is judged by its rows, not its columns, so one with a column but no rows is
        ' empty.
        Assert.True(Extentions.IsNullOrEmpty(Tabella))
        Assert.False(Extentions.IsNotNullOrEmpty(Tabella))
        Tabella.Rows.Add(1)
        Assert.True(Extentions.IsNotNullOrEmpty(Tabella))
        Assert.False(Extentions.IsNullOrEmpty(Tabella))
    End Sub

    <Fact>
    Public Sub ListsAndSqlText()
        ' The default qualifier is the double quote, and items are joined by commas with no
        ' spaces.
        Assert.Equal("""Uno"",""Due""", {"Uno", "Due"}.ToTextQualifiedString)
        Assert.Equal("'1','2'", New List(Of Integer) From {1, 2}.ToTextQualifiedString("'"c))
        ' Asterisks become %. Without any asterisk, % is added at both ends. A single quote is
        ' doubled, as SQL text needs.
        Assert.Equal("ros%i%", "ros*i*".ToSqlLikeFormat)
        Assert.Equal("%rossi%", "rossi".ToSqlLikeFormat)
        Assert.Equal("%d''amico%", "d'amico".ToSqlLikeFormat)
    End Sub

End Class
