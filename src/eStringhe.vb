Imports System.Collections.ObjectModel

Public Module eStringhe

    ''' <summary>
    ''' Keeps only values that Int64.TryParse accepts, in input order, so {"5","x","7"} gives {5,7};
    ''' an empty input gives an empty array.
    ''' </summary>
    Public Function ToInt64Array(ByVal Values As String()) As Int64()

        Dim ItemsList As Int64() = {}

        Dim x As Int64

        For j = 0 To Values.GetUpperBound(0)

            If Int64.TryParse(Values(j), x) = True Then

                ' Each accepted value grows the array by one, copying the existing items every
                ' time.
                ReDim Preserve ItemsList(ItemsList.GetUpperBound(0) + 1)

                ItemsList(ItemsList.GetUpperBound(0)) = x

            End If

        Next

        Return ItemsList

    End Function

    ''' <summary>
    ''' Applies the same filtering as ToInt64Array but adds to a Collection, so no per-item
    ''' resizing.
    ''' </summary>
    Public Function ToInt64Collection(ByVal Values As String()) As Collection(Of Int64)

        Dim ItemsList As Collection(Of Int64) = New Collection(Of Int64)

        Dim x As Int64

        For j = 0 To Values.GetUpperBound(0)

            If Int64.TryParse(Values(j), x) = True Then

                ItemsList.Add(x)

            End If

        Next

        Return ItemsList

    End Function

End Module
