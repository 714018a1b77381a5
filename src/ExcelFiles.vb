' Reads Excel workbooks through the ACE OLE DB provider: the constructor fixes the file and header
' mode in the connection string, and each method opens its own connection either to list the
' sheets or to load one sheet into a DataTable.
Imports System.Data.OleDb

Public Class ExcelFiles

    ''' <summary>
    ''' Template in which {0} takes the file path and {1} takes YES or NO; HDR=YES makes the first
    ''' row supply the column names.
    ''' </summary>
    Private _strCnnString As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source={0};Extended Properties=""Excel 12.0 Xml;HDR={1};IMEX=1"""

    Public Function LoadExcelFileContent(SheetName As String) As Data.DataTable
        Dim Ritorno As New Data.DataTable
        ' Removing ']' keeps the name inside the brackets; SheetName must match a table name as
        ' the provider reports it, such as a TABLE_NAME value from LoadExcelFileInfo.
        Using OleAdp As New OleDbDataAdapter(String.Format("SELECT * FROM [{0}]", If(SheetName, String.Empty).Replace("]", String.Empty)), _strCnnString)
            OleAdp.Fill(Ritorno)
        End Using
        Return Ritorno
    End Function

    Public Function SheetExist(SheetName As String) As Boolean
        Dim Ritorno As Boolean = False

        Dim dtFileInfo As DataTable = LoadExcelFileInfo()
        For Each dtRow As DataRow In dtFileInfo.Rows
            ' Exact, case-sensitive match after trimming both sides; a null SheetName throws here.
            If dtRow.Item("TABLE_NAME").ToString.Trim.Equals(SheetName.Trim) Then
                Ritorno = True
                Exit For
            End If
        Next

        Return Ritorno
    End Function

    Public Function LoadExcelFileInfo() As Data.DataTable
        Dim dtSheets As Data.DataTable
        Using Conn As New OleDbConnection(_strCnnString)
            Conn.Open()
            dtSheets = Conn.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, Nothing)
            Conn.Close()
        End Using
        Return dtSheets
    End Function

    Public Sub New(ByVal FullFileName As String, Optional Headers As Boolean = True)
        ' Fills the template once, so the field holds a complete connection string for the
        ' lifetime of the instance.
        _strCnnString = String.Format(_strCnnString, FullFileName, If(Headers, "YES", "NO"))
    End Sub

End Class
