Imports System.Text.RegularExpressions

Public Module extStringhe
  Private Const _strAlphabet As String = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ"

  ''' <summary>
  ''' Controlla che l'indirizzo IP passato sia corretto
  ''' </summary>
  ''' <param name="IPAddress">Indirizzo IP</param>
  ''' <returns>Ritorna True o False</returns>
  <Runtime.CompilerServices.Extension>
  Public Function ISIPAddressOK(IPAddress As String) As Boolean
    If IPAddress Is Nothing OrElse IPAddress.Equals(String.Empty) Then
      Throw New ArgumentNullException(NameOf(IPAddress))
    End If

    Dim _s = IPAddress.Split("."c)
    If _s Is Nothing OrElse _s.Length <> 4 Then
      Return False
    End If

    Try
      For Each x In _s
        Dim _b As Byte
        If Byte.TryParse(x, _b) = False Then
          Return False
        End If
      Next
    Catch ex As Exception
      Return False
    End Try

    Return True
  End Function

  ''' <summary>
  ''' Controlla che la partita iva passata sia corretta
  ''' </summary>
  ''' <param name="strVatNumber">Partita IVA da controllare</param>
  ''' <returns>Ritorna True o False</returns>
  <Runtime.CompilerServices.Extension>
  Public Function IsVatNumberOK(strVatNumber As String) As Boolean
    If Regex.IsMatch(strVatNumber, "^\d{11,11}$", RegexOptions.IgnoreCase) Then
      Dim j As Integer
      Dim i As Byte = 0
      Dim k As Integer
      Dim t As Integer
      Do
        j = Integer.Parse(strVatNumber(i))
        k = 2 * Integer.Parse(strVatNumber(i + 1))
        If k > 9 Then
          k -= 9
        End If
        t += j + k
        i += 2
      Loop While i <= 8
      j = (10 - (t Mod 10)) Mod 10
      If j = Integer.Parse(Right(strVatNumber, 1)) Then
        Return True
      Else
        Return False
      End If
    Else
      Return False
    End If
  End Function

  ''' <summary>
  ''' Controlla che il codice fiscale passato sia corretto
  ''' </summary>
  ''' <param name="FiscalCode">Codice fiscale da controllare</param>
  ''' <returns>Ritorna True o False</returns>
  <Runtime.CompilerServices.Extension>
  Public Function IsFiscalCodeOK(FiscalCode As String) As Boolean
    Dim i As Byte
    Dim j As Integer
    Dim k As Integer
    Dim c As Char
    Dim r As Regex

    ' Modifiche da innescare
    FiscalCode = FiscalCode.Trim.ToUpper

    Select Case FiscalCode.Length
      Case 0 ' Può essere vuoto
        Return True
      Case 11 ' Partita IVA
        Return FiscalCode.IsVatNumberOK
      Case 16 ' Codice fiscale persone fisiche
        ' Controllo CIN (carattere di controllo)
        r = New Regex("^[\w]+$")
        If r.Match(FiscalCode).Success Then
          i = 1
          Do
            c = FiscalCode(i)
            If ("0"c <= c) AndAlso (c <= "9"c) Then
              j += Asc(c) - Asc("0")
            Else
              j += Asc(c) - Asc("A")
            End If
            i += 2
          Loop While i <= 13
          i = 0
          Do
            Select Case FiscalCode(i)
              Case "0"c, "A"c
                k += 1
              Case "1"c, "B"c
                k += 0
              Case "2"c, "C"c
                k += 5
              Case "3"c, "D"c
                k += 7
              Case "4"c, "E"c
                k += 9
              Case "5"c, "F"c
                k += 13
              Case "6"c, "G"c
                k += 15
              Case "7"c, "H"c
                k += 17
              Case "8"c, "I"c
                k += 19
              Case "9"c, "J"c
                k += 21
              Case "K"c
                k += 2
              Case "L"c
                k += 4
              Case "M"c
                k += 18
              Case "N"c
                k += 20
              Case "O"c
                k += 11
              Case "P"c
                k += 3
              Case "Q"c
                k += 6
              Case "R"c
                k += 8
              Case "S"c
                k += 12
              Case "T"c
                k += 14
              Case "U"c
                k += 16
              Case "V"c
                k += 10
              Case "W"c
                k += 22
              Case "X"c
                k += 25
              Case "Y"c
                k += 24
              Case "Z"c
                k += 23
            End Select
            i += 2
          Loop While i <= 14
          Return (Chr((j + k) Mod 26 + Asc("A")) = FiscalCode(15))
        Else
          Return False
        End If
      Case Else
        Return False
    End Select
  End Function

  ''' <summary>
  ''' Controlla che il numero di telefono passato sia corretto
  ''' </summary>
  ''' <param name="NumTel">Numero di telefono/cellulare da controllare</param>
  ''' <param name="Required">Richiesto</param>
  ''' <returns>Ritorna True o False</returns>
  <Runtime.CompilerServices.Extension>
  Public Function ISNumTelOK(NumTel As String, Optional Required As Boolean = False) As Boolean
    If String.IsNullOrEmpty(NumTel) Then
      Return Not Required
    Else
      Dim pattern As String = "^(\+?\d{9,20})$"
      Return Regex.IsMatch(NumTel, pattern, RegexOptions.IgnoreCase)
    End If
  End Function

  ''' <summary>
  ''' Controlla che la stringa passata sia formattata come un indirizzo e-mail
  ''' </summary>
  ''' <param name="IndirizzoEMail">Stringa da controllare</param>
  ''' <param name="Required">Specifica se l'indirizzo e-mail è richiesto. Se TRUE e la stringa è vuota allora verrà restituito FALSE</param>
  ''' <returns>Ritorna True o False</returns>
  <Runtime.CompilerServices.Extension>
  Public Function EMailAddressISOK(IndirizzoEMail As String, Optional Required As Boolean = False) As Boolean
    If String.IsNullOrWhiteSpace(IndirizzoEMail) Then
      Return Not Required
    End If

    Dim pattern As String = "^([a-zA-Z0-9_\-\.]+)@((\[[0-9]{1,3}\.[0-9]{1,3}\.[0-9]{1,3}\.)|(([a-zA-Z0-9\-]+\.)+))([a-zA-Z]{2,}|[0-9]{1,3})\]?$"
    Return Regex.IsMatch(IndirizzoEMail, pattern, RegexOptions.IgnoreCase)
  End Function

  ''' <summary>
  ''' Converte la matrice di stringhe specificata in una matrice di elementi Int64.
  ''' Gli elementi che non sono convertibili in un valore numerico non verranno aggiunti al valore restituito.
  ''' </summary>
  ''' <param name="Values">Matrice di stringhe</param>
  ''' <returns>Matrice di elementi convertiti in valori numerici Int64.</returns>
  <Runtime.CompilerServices.Extension>
  Public Function ToInt64Array(Values As String()) As Int64()
    Dim _numValue As Int64
    Dim _ret As Int64() = {}
    For i = 0 To Values.GetUpperBound(0)
      If Int64.TryParse(Values(i), _numValue) Then
        ReDim Preserve _ret(_ret.GetUpperBound(0) + 1)
        _ret(_ret.GetUpperBound(0)) = _numValue
      End If
    Next
    Return _ret
  End Function

  ''' <summary>
  ''' Converte la raccolta di stringhe specificata in una collection di elementi Int64.
  ''' Gli elementi che non sono convertibili in un valore numerico non verranno aggiunti al valore restituito.
  ''' </summary>
  ''' <param name="Values">Raccolta di stringhe</param>
  ''' <returns>Collection di elementi convertiti in valori numerici Int64.</returns>
  <Runtime.CompilerServices.Extension>
  Public Function ToInt64Collection(Values As String()) As ObjectModel.Collection(Of Int64)
    Dim _numValue As Int64
    Dim _ret As New ObjectModel.Collection(Of Int64)
    For Each _valObj In Values
      If Int64.TryParse(_valObj, _numValue) Then
        _ret.Add(_numValue)
      End If
    Next
    Return _ret
  End Function

  ''' <summary>
  ''' Converte un Integer nella sua rappresentazione Base36 String
  ''' </summary>
  ''' <param name="NumToConvert">Il valore Integer da convertire in Base36 String</param>
  ''' <returns>La stringa convertita</returns>
  <Runtime.CompilerServices.Extension>
  Public Function ToBase36Encode(NumToConvert As Integer) As String
    If NumToConvert = 0 Then
      Return "0"
    End If
    Dim strValue As String = String.Empty
    Dim strSign As String = If(NumToConvert < 0, "-", String.Empty)
    Do While NumToConvert <> 0
      strValue = _strAlphabet.Substring(Math.Abs(NumToConvert Mod 36), 1) & strValue
      NumToConvert = NumToConvert \ 36
    Loop
    Return strSign & strValue
  End Function

  ''' <summary>
  ''' Converte un Long nella sua rappresentazione Base36 String
  ''' </summary>
  ''' <param name="NumToConvert">Il valore Long da convertire in Base36 String</param>
  ''' <returns>La stringa convertita</returns>
  <Runtime.CompilerServices.Extension>
  Public Function ToBase36Encode(NumToConvert As Long) As String
    If NumToConvert = 0 Then
      Return "0"
    End If
    Dim strValue As String = String.Empty
    Dim strSign As String = If(NumToConvert < 0, "-", String.Empty)
    Do While NumToConvert <> 0
      strValue = _strAlphabet.Substring(CType(Math.Abs(NumToConvert Mod 36), Integer), 1) & strValue
      NumToConvert = NumToConvert \ 36
    Loop
    Return strSign & strValue
  End Function

  ''' <summary>
  ''' Converte un valore numerico nella sua rappresentazione Base36 String
  ''' </summary>
  ''' <typeparam name="T">Tipo del valore numerico da convertire in Base36 String (Integer, Long)</typeparam>
  ''' <param name="NumToConvert">Il valore numerico da convertire in Base36 String</param>
  ''' <returns>La stringa convertita</returns>
  <Runtime.CompilerServices.Extension>
  Public Function ToBase36Encode(Of T As IConvertible)(NumToConvert As T) As String
    If TypeOf NumToConvert IsNot Byte AndAlso
       TypeOf NumToConvert IsNot Short AndAlso
       TypeOf NumToConvert IsNot Integer AndAlso
       TypeOf NumToConvert IsNot Long AndAlso
       TypeOf NumToConvert IsNot Decimal AndAlso
       TypeOf NumToConvert IsNot Double AndAlso
       TypeOf NumToConvert IsNot Single Then

      Throw New ArgumentException("Il tipo deve essere numerico.", NameOf(NumToConvert))
    End If

    Dim bigValue As New Numerics.BigInteger(Math.Truncate(Convert.ToDecimal(NumToConvert)))
    If bigValue = 0 Then
      Return "0"
    End If

    Dim strValue As String = String.Empty
    Dim strSign As String = If(bigValue < 0, "-", String.Empty)
    Do While bigValue <> 0
      strValue = _strAlphabet.Substring(CInt(Numerics.BigInteger.Abs(bigValue Mod 36)), 1) & strValue
      bigValue = Numerics.BigInteger.Divide(bigValue, 36)
    Loop
    Return strSign & strValue
  End Function

  ''' <summary>
  ''' Converte una stringa Base36 in un valore numerico
  ''' </summary>
  ''' <typeparam name="T">tipo del valore numerico in output (Integer, Long o Decimal)</typeparam>
  ''' <param name="Base36String">stringa da convertire</param>
  ''' <returns>Il valore numerico determinato dalla conversione di Base36String</returns>
  <Runtime.CompilerServices.Extension>
  Public Function FromBase36Decode(Of T As IConvertible)(Base36String As String) As T
    If String.IsNullOrEmpty(Base36String) Then
      Throw New ArgumentNullException(NameOf(Base36String))
    End If
    If Not GetType(T) Is GetType(Integer) AndAlso
       Not GetType(T) Is GetType(Long) AndAlso
       Not GetType(T) Is GetType(Decimal) Then

      Throw New ArgumentException("Il tipo deve essere Integer, Long o Decimal.", "T")
    End If
    Dim dtpValue As T
    Dim bigValue As Numerics.BigInteger = 0
    Dim base As Numerics.BigInteger = 1
    For i As Integer = Base36String.Length - 1 To 0 Step -1
      Dim index As Integer = _strAlphabet.IndexOf(Base36String(i))
      If index = -1 Then
        Throw New ArgumentException("La stringa contiene caratteri non validi.", NameOf(Base36String))
      End If
      bigValue += index * base
      base *= 36
    Next
    If GetType(T) Is GetType(Integer) Then
      If bigValue > Integer.MaxValue OrElse bigValue < Integer.MinValue Then
        Throw New OverflowException("Il valore decodificato è troppo grande per un Integer.")
      End If
      dtpValue = CType(Convert.ChangeType(CInt(bigValue), GetType(T)), T)
    ElseIf GetType(T) Is GetType(Long) Then
      If bigValue > Long.MaxValue OrElse bigValue < Long.MinValue Then
        Throw New OverflowException("Il valore decodificato è troppo grande per un Long.")
      End If
      dtpValue = CType(Convert.ChangeType(CLng(bigValue), GetType(T)), T)
    ElseIf GetType(T) Is GetType(Decimal) Then
      Dim decValue As Decimal
      Try
        decValue = CDec(bigValue)
      Catch ex As OverflowException
        Throw New OverflowException("Il valore decodificato è troppo grande per un Decimal.")
      End Try
      dtpValue = CType(Convert.ChangeType(decValue, GetType(T)), T)
    End If
    Return dtpValue
  End Function

  ''' <summary>
  ''' Converte l'elenco di valori dell'oggetto System.Collections.IEnumerable specificato in una stringa
  ''' delimitata da ",", e ogni singolo valore viene racchiuso dal carattere "TextQualifierChar" specificato.
  ''' </summary>
  ''' <param name="Values">Elenco di valori</param>
  ''' <param name="TextQualifierChar">Carattere che sarà utilizzato per racchiudere ogni valore aggiunto in uscita</param>
  ''' <returns>Stringa contenente gli elementi dell'elenco aggregati.</returns>
  ''' <example>
  ''' Dim _lst1 As String() = New String() {"Uno", "Due", "Tre", "Quattro"}
  ''' Console.WriteLine(extStringhe.ToTextQualifiedString(_lst1, """"c))
  ''' ' Nell'output verrà restituito: "Uno","Due","Tre","Quattro"
  ''' </example>
  <Runtime.CompilerServices.Extension>
  Public Function ToTextQualifiedString(Values As System.Collections.IEnumerable, Optional TextQualifierChar As Char = """"c) As String
    Dim _strAgg As New System.Text.StringBuilder
    For Each _iVal In Values
      _strAgg.Append(String.Format("{0}{1}{2}{3}", If(_strAgg.Length = 0, String.Empty, ","), TextQualifierChar, _iVal, TextQualifierChar))
    Next
    Return _strAgg.ToString
  End Function

  ''' <summary>
  ''' Normalizza la stringa passata per utilizzarla in Sql.
  ''' -> Applica il valore '%' se nella stringa è presente il carattere '*'
  ''' -> Se non esiste il carattere jolly '*', allora aggiunge al valore passato prima e dopo i caratteri '%%' 
  ''' </summary>
  ''' <param name="Value">Stringa da normalizzare per l'uso dell'operatore LIKE di T-SQL</param>
  ''' <returns>Stringa normalizzata</returns>
  <Runtime.CompilerServices.Extension>
  Public Function ToSqlLikeFormat(Value As String) As String
    Return If(Value.Contains("*"), Value.Replace("*", "%"), String.Format("%{0}%", Value)).Replace("'", "''")
  End Function
End Module
