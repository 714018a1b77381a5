' Stand-in for WMI (System.Management), compiled into the library when it is not built on
' Windows. It answers queries of the form SELECT * FROM Class WHERE Property = "Value" over the
' instances listed in the text file named by WMI_REPOSITORY, one a line:
' Class;Property=Value;Property=Value. No file, or no match, gives an empty collection.
Namespace Global.System.Management

    Friend Class ManagementObject

        Private ReadOnly _Properties As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        Public ReadOnly Property ClassName As String

        Public Sub New(Line As String)
            Dim Parts() As String = Line.Split(";"c)
            ClassName = Parts(0).Trim
            For Each Part As String In Parts.Skip(1)
                Dim Pair() As String = Part.Split(New Char() {"="c}, 2)
                If Pair.Length = 2 Then _Properties(Pair(0).Trim) = Pair(1).Trim
            Next
        End Sub

        ''' <summary>
        ''' A property that the line does not list gives Nothing.
        ''' </summary>
        Public Function GetPropertyValue(PropertyName As String) As Object
            Dim Value As String = Nothing
            _Properties.TryGetValue(PropertyName, Value)
            Return Value
        End Function

    End Class

    Friend Class ManagementObjectSearcher
        Implements IDisposable

        Private ReadOnly _QueryString As String

        Public Sub New(QueryString As String)
            _QueryString = QueryString
        End Sub

        Public Function [Get]() As List(Of ManagementObject)
            Dim Query As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(_QueryString, "^\s*SELECT\s+\*\s+FROM\s+(\w+)\s+WHERE\s+(\w+)\s*=\s*[""'](.*)[""']\s*$", Text.RegularExpressions.RegexOptions.IgnoreCase)
            Dim Repository As String = Environment.GetEnvironmentVariable("WMI_REPOSITORY")
            If String.IsNullOrEmpty(Repository) OrElse Not IO.File.Exists(Repository) Then Return New List(Of ManagementObject)
            Return IO.File.ReadAllLines(Repository).Where(Function(L) L.Trim.Length > 0).Select(Function(L) New ManagementObject(L)).
                Where(Function(O) O.ClassName.Equals(Query.Groups(1).Value, StringComparison.OrdinalIgnoreCase) AndAlso
                                  String.Equals(CStr(O.GetPropertyValue(Query.Groups(2).Value)), Query.Groups(3).Value, StringComparison.OrdinalIgnoreCase)).ToList
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

End Namespace
