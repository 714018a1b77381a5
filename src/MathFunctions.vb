''' <summary>
''' Static price arithmetic on Decimal values: adding or removing a percentage or a tax rate,
''' computing margin and markup, applying or reversing a chain of discounts and extra costs, and
''' computing a line's taxable amount, total and tax. ImportoNetto and ImportoLordo apply the same
''' five adjustments in opposite orders, so each largely undoes the other, and ImportoRiga builds on
''' PiuIVA and MenoIVA. Every rounding uses MidpointRounding.AwayFromZero, and in several methods a
''' Decimals of 0 means no rounding rather than rounding to whole units.
''' </summary>
Public Class MathFunctions

    ''' <summary>
    ''' Only one formula exists; any other value leaves the amount unchanged apart from the final
    ''' rounding.
    ''' </summary>
    Public Enum TipoFormula As Short
        ScontoVal_ScontoPerc_ScontoMerce_CostoAggPerc_CostoAggVal = 0
    End Enum

    ''' <summary>
    ''' Result of one line, in which ImportoRiga always derives Imposta as Totale minus Imponibile.
    ''' </summary>
    Structure TotaliRiga
        Public Imponibile As Decimal
        Public Imposta As Decimal
        Public Totale As Decimal
    End Structure

    ''' <summary>
    ''' Rounds even when Decimals is 0, unlike PiuIVA: PiuPercentuale(100, 10) gives 110.00, while
    ''' 10.55 plus 10% with Decimals 0 gives 11.605 rounded to 12.
    ''' </summary>
    Public Shared Function PiuPercentuale(Prezzo As Decimal, Percentuale As Decimal, Optional Decimals As Integer = 2) As Decimal
        Return Math.Round(Prezzo + (Prezzo * Percentuale / 100), Decimals, MidpointRounding.AwayFromZero)
    End Function

    Public Shared Function MenoPercentuale(Prezzo As Decimal, Percentuale As Decimal, Optional Decimals As Integer = 2) As Decimal
        Return Math.Round(Prezzo - (Prezzo * Percentuale / 100), Decimals, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>
    ''' When Decimals is 0 or less, the exact product is returned; PiuIVA(100, 22) gives 122.00.
    ''' </summary>
    Public Shared Function PiuIVA(Prezzo As Decimal, AliquotaIVA As Decimal, Optional Decimals As Integer = 2) As Decimal
        Dim PrezzoCalc As Decimal = Prezzo + (Prezzo * AliquotaIVA / 100)
        If Decimals > 0 Then PrezzoCalc = Math.Round(PrezzoCalc, Decimals, MidpointRounding.AwayFromZero)
        Return PrezzoCalc
    End Function

    Public Shared Function MenoIVA(Prezzo As Decimal, AliquotaIVA As Decimal, Optional Decimals As Integer = 2) As Decimal
        Dim PrezzoCalc As Decimal
        ' Removes the rate from a gross price by multiplying by 100/(100 + rate): MenoIVA(122, 22)
        ' gives 100.00. A zero rate returns the price unchanged and unrounded.
        If AliquotaIVA = 0 Then
            PrezzoCalc = Prezzo
        Else
            PrezzoCalc = (Prezzo * 100) / (100 + AliquotaIVA)
            If Decimals > 0 Then PrezzoCalc = Math.Round(PrezzoCalc, Decimals, MidpointRounding.AwayFromZero)
        End If
        Return PrezzoCalc
    End Function

    ''' <summary>
    ''' Margin as a percentage of the selling price: sale 100 and cost 80 give (100 - 80) / 100 *
    ''' 100 = 20.00; a zero selling price returns 0 instead of dividing.
    ''' </summary>
    Public Shared Function CalcolaMargine(PrezzoVendNettoIVA As Decimal, PrezzoAcqNettoIVA As Decimal) As Decimal
        If PrezzoVendNettoIVA = 0 Then
            Return 0
        Else
            Return Math.Round(((PrezzoVendNettoIVA - PrezzoAcqNettoIVA) / PrezzoVendNettoIVA) * 100, 2, MidpointRounding.AwayFromZero)
        End If
    End Function

    ''' <summary>
    ''' Inverse of CalcolaMargine: cost 80 at 20% gives 80 * 100 / 80 = 100.00. A percentage of 100
    ''' divides by zero.
    ''' </summary>
    Public Shared Function PiuMargine(PrezzoAcqNettoIVA As Decimal, Percetuale As Decimal) As Decimal
        Return Math.Round(PrezzoAcqNettoIVA * (100 / (100 - Percetuale)), 2, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>
    ''' Markup as a percentage of the cost: sale 100 and cost 80 give 25.00; a zero cost returns 0.
    ''' </summary>
    Public Shared Function CalcolaRicarico(PrezzoVendNettoIVA As Decimal, PrezzoAcqNettoIVA As Decimal) As Decimal
        If PrezzoAcqNettoIVA = 0 Then
            Return 0
        Else
            Return Math.Round(((PrezzoVendNettoIVA - PrezzoAcqNettoIVA) / PrezzoAcqNettoIVA) * 100, 2, MidpointRounding.AwayFromZero)
        End If
    End Function

    ''' <summary>
    ''' ScontoPerc and ScontoMerc are '+'-separated strings. Example with Decimals 2: 100 minus
    ''' ScontoVal 10 gives 90; ScontoPerc '10+5' gives 81 then 76.95; ScontoMerc '3+1' removes
    ''' 1/(3+1) = 25%, giving 57.7125; CostoAggPerc 10 gives 63.48375; CostoAggVal 2 gives 65.48375,
    ''' rounded to 65.48.
    ''' </summary>
    Public Shared Function ImportoNetto(Importo As Decimal,
                                        CostoAggVal As Decimal,
                                        CostoAggPerc As Decimal,
                                        ScontoVal As Decimal,
                                        ScontoPerc As String,
                                        ScontoMerc As String,
                                        Optional Decimals As Integer = 0,
                                        Optional Formula As TipoFormula = TipoFormula.ScontoVal_ScontoPerc_ScontoMerce_CostoAggPerc_CostoAggVal) As Decimal
        Dim Ritorno As Decimal = Importo
        Dim DecValue As Decimal
        ' With a fixed en-US culture, decimals in the discount strings must use a dot, and under
        ' NumberStyles.Any a comma is read as a thousands separator.
        Dim Culture As New System.Globalization.CultureInfo("en-US")

        Select Case Formula

            Case TipoFormula.ScontoVal_ScontoPerc_ScontoMerce_CostoAggPerc_CostoAggVal
                'Aggiorna importo con eventuali sconti
                Ritorno -= ScontoVal

                'Verifica Sconto a percentuale
                If Not String.IsNullOrEmpty(ScontoPerc) Then
                    Dim arrScontoPerc = ScontoPerc.Split("+"c)
                    For Indice As Integer = 0 To arrScontoPerc.GetUpperBound(0)
                        If Not Decimal.TryParse(arrScontoPerc(Indice), Globalization.NumberStyles.Any, Culture, DecValue) Then DecValue = 0
                        ' Percentages compound on the running amount rather than adding up, so
                        ' '10+5' removes 14.5% in total, not 15%.
                        If Not DecValue = 0 Then Ritorno -= Ritorno * DecValue / 100
                    Next
                End If

                'Verifica sconto a merce
                If Not String.IsNullOrEmpty(ScontoMerc) Then
                    Dim arrScontoMerc = ScontoMerc.Split("+"c)
                    ' Only a 'paid+free' pair counts; other shapes, or a zero in either part, are
                    ' ignored. The free share is rounded to four decimals of a percent, so '10+2'
                    ' gives 2/12 = 16.6667%.
                    If arrScontoMerc.Length.Equals(2) Then
                        Dim Sconto As Decimal
                        If Not Decimal.TryParse(arrScontoMerc(0), Globalization.NumberStyles.Any, Culture, Sconto) Then Sconto = 0
                        Dim Free As Decimal
                        If Not Decimal.TryParse(arrScontoMerc(1), Globalization.NumberStyles.Any, Culture, Free) Then Free = 0
                        If Not Sconto = 0 AndAlso Not Free = 0 Then
                            DecValue = Math.Round((Free / (Sconto + Free)) * 100, 4, MidpointRounding.AwayFromZero)
                            Ritorno -= Ritorno * DecValue / 100
                        End If
                    End If
                End If

                'Aggiorna costo aggiuntivo in percentuale
                Ritorno += (Ritorno * CostoAggPerc / 100)

                'Aggiorna costo aggiuntivo in Valore
                Ritorno += CostoAggVal

        End Select

        ' Decimals 0, the default, returns the result unrounded.
        If Decimals > 0 Then Ritorno = Math.Round(Ritorno, Decimals, MidpointRounding.AwayFromZero)
        Return Ritorno
    End Function

    ''' <summary>
    ''' Reverses ImportoNetto by undoing its steps in reverse order. Starting from 65.48375: minus 2
    ''' gives 63.48375, divided by 1.10 gives 57.7125, divided by 0.75 gives 76.95, '10+5' then
    ''' gives 85.5 and 90, and adding ScontoVal 10 gives 100.
    ''' </summary>
    Public Shared Function ImportoLordo(Importo As Decimal,
                                        CostoAggVal As Decimal,
                                        CostoAggPerc As Decimal,
                                        ScontoVal As Decimal,
                                        ScontoPerc As String,
                                        ScontoMerc As String,
                                        Optional Decimals As Integer = 0,
                                        Optional Formula As TipoFormula = TipoFormula.ScontoVal_ScontoPerc_ScontoMerce_CostoAggPerc_CostoAggVal) As Decimal

        Dim Ritorno As Decimal = Importo
        Dim DecValue As Decimal
        Dim Culture As New System.Globalization.CultureInfo("en-US")

        Select Case Formula

            Case TipoFormula.ScontoVal_ScontoPerc_ScontoMerce_CostoAggPerc_CostoAggVal
                'Aggiorna importo con eventuali costi aggiuntivi
                Ritorno -= CostoAggVal

                'Verifica costo aggiuntivo a %
                If Not CostoAggPerc = 0 Then
                    ' Dividing by (100 + rate)/100 reverses the percentage surcharge.
                    Ritorno = (Ritorno * 100) / (100 + CostoAggPerc)
                End If

                'Verifica sconto a merce
                If Not String.IsNullOrEmpty(ScontoMerc) Then
                    Dim arrScontoMerc = ScontoMerc.Split("+"c)
                    Select Case arrScontoMerc.Length
                        Case 2
                            Dim Sconto As Decimal
                            If Not Decimal.TryParse(arrScontoMerc(0), Globalization.NumberStyles.Any, Culture, Sconto) Then Sconto = 0
                            Dim Free As Decimal
                            If Not Decimal.TryParse(arrScontoMerc(1), Globalization.NumberStyles.Any, Culture, Free) Then Free = 0
                            If Not Sconto = 0 AndAlso Not Free = 0 Then
                                DecValue = Math.Round((Free / (Sconto + Free)) * 100, 4, MidpointRounding.AwayFromZero)
                                ' Dividing by (100 - free share) reverses the removal; as in
                                ' ImportoNetto, both Sconto and Free must be non-zero for this
                                ' step to apply.
                                Ritorno = (Ritorno * 100) / (100 - DecValue)
                            End If
                    End Select
                End If

                'Aggiorna importo con eventuale perecentuale di sconto
                If Not String.IsNullOrEmpty(ScontoPerc) Then
                    Dim arrScontoPerc = ScontoPerc.Split("+"c)
                    For Indice As Integer = 0 To arrScontoPerc.GetUpperBound(0)
                        If Not Decimal.TryParse(arrScontoPerc(Indice), Globalization.NumberStyles.Any, Culture, DecValue) Then DecValue = 0
                        ' A 100% discount is skipped because the divisor would be zero. The order
                        ' of the divisions does not affect the result, since they simply multiply
                        ' together.
                        If Not DecValue = 0 AndAlso Not DecValue = 100 Then Ritorno = (Ritorno * 100) / (100 - DecValue)
                    Next
                End If

                'Aggiorna importo con eventuali sconti in Valore
                Ritorno += ScontoVal

        End Select

        If Decimals > 0 Then Ritorno = Math.Round(Ritorno, Decimals, MidpointRounding.AwayFromZero)
        Return Ritorno
    End Function

    ''' <summary>
    ''' When FLVenditaCorpo is set, Prezzo is multiplied by Quantita only and QtaMisura is ignored;
    ''' otherwise it is also multiplied by QtaMisura. PrezziNettoIVA tells whether Prezzo excludes
    ''' the rate, which is then added on top, or includes it, which is then removed.
    ''' </summary>
    Public Shared Function ImportoRiga(Prezzo As Decimal,
                                       Quantita As Decimal,
                                       QtaMisura As Decimal,
                                       AliquotaIVA As Decimal,
                                       FLVenditaCorpo As Boolean,
                                       PrezziNettoIVA As Boolean) As MathFunctions.TotaliRiga
        Dim Ritorno As New MathFunctions.TotaliRiga

        If FLVenditaCorpo Then

            If PrezziNettoIVA Then
                'Calcola il TOTALE della riga considerando il CORPO (es: pacco acqua)
                Ritorno.Imponibile = Prezzo * Quantita
                ' Example: Prezzo 10, Quantita 3 and rate 22 give Imponibile 30 and Totale 36.60.
                Ritorno.Totale = PiuIVA(Ritorno.Imponibile, AliquotaIVA, 2)
            Else
                'Calcolo in Valori di Riga (impostando il prezzo IVA inclusa)
                Ritorno.Imponibile = (MenoIVA(Prezzo, AliquotaIVA, 0)) * Quantita
                ' Here Prezzo includes the rate, and MenoIVA with 0 decimals returns an unrounded
                ' net price. For example, Prezzo 12.20 at 22% with Quantita 3 gives Imponibile 30,
                ' Totale 36.60 and Imposta 6.60.
                Ritorno.Totale = Math.Round(Prezzo * Quantita, 2, MidpointRounding.AwayFromZero)
            End If

        Else

            If PrezziNettoIVA Then
                'Calcolo in base al Prezzo UNITARIO
                Ritorno.Imponibile = Math.Round(Prezzo * QtaMisura, 2, MidpointRounding.AwayFromZero) * Quantita
                ' Prezzo times QtaMisura is rounded to cents before being multiplied by Quantita:
                ' Prezzo 1.5, QtaMisura 2, Quantita 3 and rate 10 give 3.00 * 3 = 9 and Totale
                ' 9.90.
                Ritorno.Totale = PiuIVA(Ritorno.Imponibile, AliquotaIVA, 2)
            Else
                'Calcolo in Valori di Riga (impostando il prezzo IVA inclusa)
                Ritorno.Imponibile = MenoIVA(Prezzo, AliquotaIVA, 0) * QtaMisura * Quantita
                ' Imponibile stays unrounded while Totale rounds Prezzo * QtaMisura to cents
                ' before multiplying by Quantita, so the derived Imposta absorbs the rounding
                ' difference.
                Ritorno.Totale = Math.Round(Prezzo * QtaMisura, 2, MidpointRounding.AwayFromZero) * Quantita
            End If

        End If

        'Calcola Imposta di riga
        Ritorno.Imposta = Ritorno.Totale - Ritorno.Imponibile

        Return Ritorno
    End Function

End Class
