' Helpers that convert string arrays to numeric arrays or collections, and that test arrays,
' collections and DataTables for null or emptiness. The array converters rely on IsNotNullOrEmpty
' so that missing input yields an empty result instead of an error.
Imports System.Reflection

Public Module Extentions

    Public Function StringToInt(Items() As String) As Integer()
        ' Ritorno(-1) declares a zero-length array, which is returned as is when Items is null or
        ' empty. Each parsed value grows the array by one element with ReDim Preserve, and a
        ' non-numeric item makes Integer.Parse throw.
        Dim Ritorno(-1) As Integer
        If IsNotNullOrEmpty(Items) Then
            For Indice As Integer = 0 To Items.GetUpperBound(0)
                ReDim Preserve Ritorno(Ritorno.GetUpperBound(0) + 1)
                Ritorno(Ritorno.GetUpperBound(0)) = Integer.Parse(Items(Indice))
            Next
        End If
        Return Ritorno
    End Function

    Public Function StringToLong(Items() As String) As Long()
        ' Same growth pattern as StringToInt, parsing into Long instead.
        Dim Ritorno(-1) As Long
        If IsNotNullOrEmpty(Items) Then
            For Indice As Integer = 0 To Items.GetUpperBound(0)
                ReDim Preserve Ritorno(Ritorno.GetUpperBound(0) + 1)
                Ritorno(Ritorno.GetUpperBound(0)) = Long.Parse(Items(Indice))
            Next
        End If
        Return Ritorno
    End Function

    ''' <summary>
    ''' A String() argument binds to this Array overload; the Collection overloads exist because
    ''' Collection(Of T) is not an Array.
    ''' </summary>
    Public Function IsNullOrEmpty(Items As Array) As Boolean
        Return Items Is Nothing OrElse Items.Length.Equals(0)
    End Function

    Public Function IsNotNullOrEmpty(Items As Array) As Boolean
        Return Items IsNot Nothing AndAlso Items.Length > 0
    End Function

    Public Function IsNullOrEmpty(Items As ObjectModel.Collection(Of String)) As Boolean
        Return Items Is Nothing OrElse Items.Count.Equals(0)
    End Function
    Public Function IsNullOrEmpty(Items As ObjectModel.Collection(Of Integer)) As Boolean
        Return Items Is Nothing OrElse Items.Count.Equals(0)
    End Function
    Public Function IsNullOrEmpty(Items As ObjectModel.Collection(Of Long)) As Boolean
        Return Items Is Nothing OrElse Items.Count.Equals(0)
    End Function
    ''' <summary>
    ''' Only rows are counted, so a table with columns but no rows is empty.
    ''' </summary>
    Public Function IsNullOrEmpty(Items As Data.DataTable) As Boolean
        Return Items Is Nothing OrElse Items.Rows.Count = 0
    End Function

    Public Function IsNotNullOrEmpty(Items As ObjectModel.Collection(Of String)) As Boolean
        Return Items IsNot Nothing AndAlso Items.Count() > 0
    End Function
    Public Function IsNotNullOrEmpty(Items As ObjectModel.Collection(Of Integer)) As Boolean
        Return Items IsNot Nothing AndAlso Items.Count() > 0
    End Function
    Public Function IsNotNullOrEmpty(Items As ObjectModel.Collection(Of Long)) As Boolean
        Return Items IsNot Nothing AndAlso Items.Count() > 0
    End Function
    Public Function IsNotNullOrEmpty(Items As Data.DataTable) As Boolean
        Return Items IsNot Nothing AndAlso Items.Rows.Count > 0
    End Function

    ''' <summary>
    ''' No null check: a null array throws, and any entry that is not an integer makes Parse throw.
    ''' </summary>
    Public Function ArrayStringToCollectionInt(Values As String()) As ObjectModel.Collection(Of Integer)
        Dim Ritorno As New ObjectModel.Collection(Of Integer)
        For Indice As Integer = 0 To Values.GetUpperBound(0)
            Ritorno.Add(Integer.Parse(Values(Indice)))
        Next
        Return Ritorno
    End Function

    Public Function ArrayStringToCollectionLong(Values As String()) As ObjectModel.Collection(Of Long)
        Dim Ritorno As New ObjectModel.Collection(Of Long)
        Dim ValoreLNG As Long
        For Indice As Integer = 0 To Values.GetUpperBound(0)
            ' Unlike the Integer version, entries that do not parse are skipped: {'12','x','7'}
            ' yields 12 and 7.
            If Long.TryParse(Values(Indice), ValoreLNG) Then Ritorno.Add(ValoreLNG)
        Next
        Return Ritorno
    End Function

End Module
