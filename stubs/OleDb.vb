' Stand-in for the Microsoft ACE OLE DB provider (System.Data.OleDb), compiled into the library
' when it is not built on Windows, with only what ExcelFiles calls. It reads the .xlsx workbook
' named by Data Source with ExcelDataReader and serves each worksheet as the provider does: listed
' as the sheet's name and '$', read by SELECT * FROM [name], with HDR and IMEX=1 as ExcelFiles
' sets them.
Imports System.Globalization
Imports System.Text.RegularExpressions

Namespace Global.System.Data.OleDb

    Friend NotInheritable Class OleDbSchemaGuid
        Public Shared ReadOnly Tables As New Guid("c8b52229-5cf3-11ce-ade5-00aa0044773d")
    End Class

    Friend Class OleDbConnection
        Implements IDisposable

        Private ReadOnly _ConnectionString As String

        ''' <summary>
        ''' The rows of each worksheet by table name, read by Open; an empty cell is Nothing.
        ''' </summary>
        Friend Sheets As Dictionary(Of String, List(Of Object()))

        Public Sub New(ConnectionString As String)
            _ConnectionString = ConnectionString
        End Sub

        Friend ReadOnly Property Headers As Boolean
            Get
                Return Not Regex.IsMatch(_ConnectionString, "HDR\s*=\s*NO", RegexOptions.IgnoreCase)
            End Get
        End Property

        ''' <summary>
        ''' A file that does not exist throws.
        ''' </summary>
        Public Sub Open()
            Dim Builder As New Common.DbConnectionStringBuilder With {.ConnectionString = _ConnectionString}
            Sheets = New Dictionary(Of String, List(Of Object()))
            Using Stream As IO.Stream = IO.File.OpenRead(CStr(Builder("Data Source"))),
                  Reader As ExcelDataReader.IExcelDataReader = ExcelDataReader.ExcelReaderFactory.CreateOpenXmlReader(Stream)
                Do
                    Dim Rows As New List(Of Object())
                    While Reader.Read()
                        Dim Row(Reader.FieldCount - 1) As Object
                        For Col As Integer = 0 To Row.Length - 1
                            Row(Col) = Reader.GetValue(Col)
                        Next
                        Rows.Add(Row)
                    End While
                    Sheets.Add(Reader.Name & "$", Rows)
                Loop While Reader.NextResult()
            End Using
        End Sub

        Public Sub Close()
            Sheets = Nothing
        End Sub

        ''' <summary>
        ''' Only the Tables schema: one TABLE_NAME row a worksheet.
        ''' </summary>
        Public Function GetOleDbSchemaTable(Schema As Guid, Restrictions() As Object) As DataTable
            Dim Ritorno As New DataTable("Tables")
            Ritorno.Columns.Add("TABLE_NAME", GetType(String))
            For Each Name As String In Sheets.Keys
                Ritorno.Rows.Add(Name)
            Next
            Return Ritorno
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub

    End Class

    Friend Class OleDbDataAdapter
        Implements IDisposable

        Private ReadOnly _SelectCommandText As String
        Private ReadOnly _SelectConnectionString As String

        Public Sub New(SelectCommandText As String, SelectConnectionString As String)
            _SelectCommandText = SelectCommandText
            _SelectConnectionString = SelectConnectionString
        End Sub

        ''' <summary>
        ''' Columns are named by the first row with HDR=YES, F1, F2, ... otherwise. A column whose
        ''' cells are all of one type keeps it; a mixed one comes as text (IMEX=1). An empty cell is
        ''' DBNull. A name that is not a listed worksheet throws.
        ''' </summary>
        Public Function Fill(DataTable As DataTable) As Integer
            Dim Name As String = Regex.Match(_SelectCommandText, "^SELECT \* FROM \[(.*)\]$", RegexOptions.IgnoreCase).Groups(1).Value
            Using Conn As New OleDbConnection(_SelectConnectionString)
                Conn.Open()
                Dim Rows As List(Of Object()) = Nothing
                If Not Conn.Sheets.TryGetValue(Name, Rows) Then
                    Throw New InvalidOperationException(String.Format("The Microsoft Access database engine could not find the object '{0}'.", Name))
                End If
                Dim Body As List(Of Object()) = Rows.Skip(If(Conn.Headers, 1, 0)).ToList
                For Indice As Integer = 0 To If(Rows.Count = 0, 0, Rows(0).Length) - 1
                    Dim Col As Integer = Indice
                    Dim Types As List(Of Type) = Body.Where(Function(R) R(Col) IsNot Nothing).Select(Function(R) R(Col).GetType).Distinct.ToList
                    Dim Header As Object = If(Conn.Headers, Rows(0)(Col), Nothing)
                    DataTable.Columns.Add(If(Header Is Nothing, "F" & (Col + 1), Convert.ToString(Header, CultureInfo.InvariantCulture)),
                                          If(Types.Count = 1, Types(0), GetType(String)))
                Next
                For Each Row As Object() In Body
                    DataTable.Rows.Add(Row.Select(Function(V, Col) If(V Is Nothing, DBNull.Value,
                        If(DataTable.Columns(Col).DataType Is GetType(String), Convert.ToString(V, CultureInfo.InvariantCulture), V))).ToArray)
                Next
                Return Body.Count
            End Using
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

End Namespace
