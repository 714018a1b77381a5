''' <summary>
''' Reads /NAME:value arguments and, for each of PIVA, CF, EMAIL and PREZZO that is given, prints
''' whether the value passes the matching Stringhe check or, for PREZZO, the price with the rate
''' added. Each argument is handled on its own, so any subset may be passed.
''' </summary>
Module Program

    ''' <summary>
    ''' Example: mono Example.exe /PIVA:01234567897 /CF:RSSMRA80A01H501U /EMAIL:a@b.it /PREZZO:100 /IVA:22
    ''' </summary>
    Sub Main(Args As String())
        log4net.Config.BasicConfigurator.Configure()

        ' Keys come back without the slash, so /PIVA:01234567897 is looked up as PIVA.
        Dim Parametri = Sydadex.Shared.Processes.GetCommandLineParameters(Array.AsReadOnly(Args))
        Dim Culture = Globalization.CultureInfo.InvariantCulture

        If Parametri.ContainsKey("PIVA") Then Console.WriteLine("Partita IVA {0}: {1}", Parametri("PIVA"), Sydadex.Shared.Stringhe.IsVatNumberOK(Parametri("PIVA")))
        If Parametri.ContainsKey("CF") Then Console.WriteLine("Codice fiscale {0}: {1}", Parametri("CF"), Sydadex.Shared.Stringhe.IsFiscalCodeOK(Parametri("CF")))
        If Parametri.ContainsKey("EMAIL") Then Console.WriteLine("EMail {0}: {1}", Parametri("EMAIL"), Sydadex.Shared.Stringhe.EMailAddressISOK(Parametri("EMAIL"), True))
        If Parametri.ContainsKey("PREZZO") Then
            ' Both numbers are parsed with the invariant culture, so the decimal separator is
            ' always '.', and a value that does not parse throws. Without /IVA the rate is 22.
            Dim Prezzo = Decimal.Parse(Parametri("PREZZO"), Culture)
            Dim Aliquota = If(Parametri.ContainsKey("IVA"), Decimal.Parse(Parametri("IVA"), Culture), 22D)
            Console.WriteLine("Prezzo {0} + IVA {1}%: {2}", Prezzo, Aliquota, Sydadex.Shared.MathFunctions.PiuIVA(Prezzo, Aliquota).ToString(Culture))
        End If
    End Sub

End Module
