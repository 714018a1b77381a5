Public Module eMathFunctions

  ''' <summary>
  ''' Calcola valore + IVA
  ''' </summary>
  ''' <param name="Valore">Valore dove calcolare</param>
  ''' <param name="AliquotaIVA">Aliquota IVA</param>
  ''' <param name="Decimals">Numero di decimali da avere in uscita</param>
  ''' <returns>Il valore + IVA</returns>
  Public Function PiuIVA(Valore As Decimal, AliquotaIVA As Decimal, Optional Decimals As Integer = 2) As Decimal
    Dim _valore As Decimal = Valore + ((Valore * AliquotaIVA) / 100)
    If Decimals > 0 Then
      Return Math.Round(_valore, Decimals, MidpointRounding.AwayFromZero)
    Else
      Return _valore
    End If
  End Function

  ''' <summary>
  ''' Scorpora l'IVA dal valore passato
  ''' </summary>
  ''' <param name="Valore">Valore da scorporare</param>
  ''' <param name="AliquotaIVA">Aliquota IVA</param>
  ''' <param name="Decimals">Numero di decimali in uscita</param>
  ''' <returns>Decimal senza IVA</returns>
  Public Function MenoIVA(Valore As Decimal, AliquotaIVA As Decimal, Optional Decimals As Integer = 2) As Decimal
    Dim _valore As Decimal
    If AliquotaIVA = 0 Then
      _valore = Valore
    Else
      _valore = (100 * Valore) / (100 + AliquotaIVA)
      If Decimals > 0 Then
        _valore = Math.Round(_valore, Decimals, MidpointRounding.AwayFromZero)
      End If
    End If
    Return _valore
  End Function

  ''' <summary>
  ''' Calcola valore + percentuale specificata
  ''' </summary>
  ''' <param name="Valore">Valore dove calcolare</param>
  ''' <param name="Percentuale">Percentuale da calcolare</param>
  ''' <param name="Decimals">Numero di decimali da avere in uscita</param>
  ''' <returns>Il valore + percentuale specificata</returns>
  Public Function PiuPercentuale(Valore As Decimal, Percentuale As Decimal, Optional Decimals As Integer = 2) As Decimal
    Return Math.Round(Valore + ((Valore * Percentuale) / 100), Decimals, MidpointRounding.AwayFromZero)
  End Function

  ''' <summary>
  ''' Calcola valore - percentuale specificata
  ''' </summary>
  ''' <param name="Valore">Valore dove calcolare</param>
  ''' <param name="Percentuale">Percentuale da calcolare sottrarre</param>
  ''' <param name="Decimals">Numero di decimali da avere in uscita</param>
  ''' <returns>Il valore - percentuale specificata</returns>
  Public Function MenoPercentuale(Valore As Decimal, Percentuale As Decimal, Optional Decimals As Integer = 2) As Decimal
    Return Math.Round(Valore - ((Valore * Percentuale) / 100), Decimals, MidpointRounding.AwayFromZero)
  End Function

End Module
