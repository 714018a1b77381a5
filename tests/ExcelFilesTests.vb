Imports Xunit

Public Class ExcelFilesTests

    ' Book.xlsx: sheet Name with Codice, Descrizione, Prezzo, Misto and two rows (1, Penna, 1.5, A
    ' and 2, Matita, empty, 10); sheet Prezzi with Articolo, Costo and one row.
    Private Shared ReadOnly Book As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "Book.xlsx")

    <Fact>
    Public Sub ReadsWorkbook()
        ' The second constructor argument is left out here, so the first row is read as headers.
        ' The False case below turns that row into data instead.
        Dim Excel As New ExcelFiles(Book)
        ' Sheets are listed with a trailing '$' in workbook order, and SheetExist needs the '$' as
        ' well.
        Assert.Equal({"Name$", "Prezzi$"}, Excel.LoadExcelFileInfo.Rows.Cast(Of DataRow).Select(Function(R) R("TABLE_NAME")))
        Assert.True(Excel.SheetExist("Name$"))
        Assert.False(Excel.SheetExist("Name"))

        Dim Tabella As DataTable = Excel.LoadExcelFileContent("Name$")
        Assert.Equal({"Codice", "Descrizione", "Prezzo", "Misto"}, Tabella.Columns.Cast(Of DataColumn).Select(Function(C) C.ColumnName))
        Assert.Equal(2, Tabella.Rows.Count)
        ' Prezzo keeps Double because its only non-empty cell is a number. Misto mixes text and a
        ' number, so it comes as text.
        Assert.Equal(GetType(Double), Tabella.Columns("Prezzo").DataType)
        Assert.Equal(1.5, Tabella.Rows(0)("Prezzo"))
        Assert.Equal(DBNull.Value, Tabella.Rows(1)("Prezzo"))
        Assert.Equal({"A", "10"}, Tabella.Rows.Cast(Of DataRow).Select(Function(R) R("Misto")))

        ' Without headers the first row is data, which gives 3 rows and columns named F1, F2 and
        ' so on. F3 mixes the header text with numbers, so it becomes String.
        Dim Grezza As DataTable = New ExcelFiles(Book, False).LoadExcelFileContent("Name$")
        Assert.Equal(3, Grezza.Rows.Count)
        Assert.Equal(GetType(String), Grezza.Columns("F3").DataType)
        Assert.Equal({"Codice", "1", "2"}, Grezza.Rows.Cast(Of DataRow).Select(Function(R) R("F1")))

        Assert.ThrowsAny(Of Exception)(Function() Excel.LoadExcelFileContent("Altro$"))
        Assert.ThrowsAny(Of Exception)(Function() New ExcelFiles(Book & ".manca").LoadExcelFileInfo)
    End Sub

End Class
