Imports System.Text.RegularExpressions
Imports System.Text
Imports System.Security.Cryptography

Imports Newtonsoft.Json

Public Class Stringhe

#Region "Costanti"

    Private Const ChiavePredefinita As String = "KEY_PLACEHOLDER!"

    Private Const iv As String = "IV__PLACEHOLDER!"

#End Region

#Region "Functions"

    ''' <summary>
    ''' Verifica la validità del numero di partita IVA
    ''' </summary>
    ''' <param name="strVatNumber">partita Iva</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsVatNumberOK(ByVal strVatNumber As String) As Boolean

        Dim tmpCarattereDispari As Integer

        Dim tmpCarattereKPaio As Integer

        Dim tmpSommaVatNumber As Integer

        'Si assicura che il valore passato sia una stringa valida a 11 Caratteri numerici

        If Regex.IsMatch(strVatNumber, "^\d{11,11}$", RegexOptions.IgnoreCase) Then

            Dim k As Byte

            k = 0

            Do

                ' La somma dei Caratteri in posizione i dispari (la prima i=0)

                tmpCarattereDispari = Integer.Parse(strVatNumber(k))

                ' Moltiplichiamo per 2 tutti Caratteri in posizione pari e sommiamo

                tmpCarattereKPaio = 2 * Integer.Parse(strVatNumber(k + 1))

                ' se il Carattere pari moltiplicato per due e' maggiore di 9, gli sottraiamo 9 (e' uguale che sommare

                ' le cifre che lo compongono: tanto sono 1+qualcosa)

                If tmpCarattereKPaio > 9 Then tmpCarattereKPaio -= 9

                tmpSommaVatNumber += tmpCarattereDispari + tmpCarattereKPaio

                k += 2

            Loop While (k <= 8)

            ' verifichiamo il modulo delle dieci

            If ((10 - (tmpSommaVatNumber Mod 10)) Mod 10) = Integer.Parse(Microsoft.VisualBasic.Right(strVatNumber, 1)) Then

                Return True

            Else

                Return False

            End If

        Else

            Return False

        End If

    End Function

    ''' <summary>
    ''' verifica il codice fiscale inserito
    ''' </summary>
    ''' <param name="FiscalCode">Codice FIscale</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsFiscalCodeOK(ByVal FiscalCode As String) As Boolean

        '***************************************************************************

        'ATTENZIONE Potrebbe dare falso positivo su alcune omocodie(lettere  implementate con numeri)

        '***************************************************************************

        Dim c As Char

        Dim S, D As Integer

        ' La lunghezza del codice fiscale e' di 16 Caratteri

        FiscalCode = FiscalCode.Trim.ToUpper

        Select Case FiscalCode.Length

            Case 0
                'Codice fiscale omesso, OK se il campo non è obbligatorio

                Return True

            Case 11
                'Se è lungo 11 caratteri lo test come partita IVA

                Return IsVatNumberOK(FiscalCode)

            Case 16
                'Se è lungo 16 caratteri lo valuta come codice fiscale

                '1) Controlliamo i primi 15 caratteri

                Dim i As Byte

                S = 0

                D = 0

                'Utilizzata un espressione regolare per la verifica dei caratteri

                Dim r As New Regex("^[\w]+$")

                Dim result As Match = r.Match(FiscalCode)

                If result.Success Then

                    ' sommare tutte le cifre e i valori da 'A' a 'Z' delle posizioni pari 

                    ' della parte letterale del codice fiscale

                    For i = 1 To 13 Step 2

                        c = FiscalCode(i)

                        If c >= "0"c AndAlso c <= "9"c Then

                            S = S + Asc(c) - Asc("0")

                        Else

                            S = S + Asc(c) - Asc("A"c)

                        End If

                    Next i

                    ' sommare il valore associato ad ogni cifra nelle posizioni dispari secondo la seguente tabella

                    ' +---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+

                    ' | A | B | C | D | E | F | G | H | I | J | K | L | M | N | O | P | Q | R | S | T | U | V | W | X | Y | Z | 0 | 1 | 2 | 3 | 4 | 5 | 6 | 7 | 8 | 9 |

                    ' +---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+

                    ' | 1 | 0 | 5 | 7 | 9 |13 |15 |17 |19 |21 | 2 | 4 |18 |20 |11 | 3 | 6 | 8 |12 |14 |16 |10 |22 |25 |24 |23 | 1 | 0 | 5 | 7 | 9 |13 |15 |17 |19 |21 |

                    ' +---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+---+

                    For i = 0 To 14 Step 2

                        Select Case FiscalCode(i)

                            Case "0"c

                                D = D + 1

                            Case "1"c

                                D = D + 0

                            Case "2"c

                                D = D + 5

                            Case "3"c

                                D = D + 7

                            Case "4"c

                                D = D + 9

                            Case "5"c

                                D = D + 13

                            Case "6"c

                                D = D + 15

                            Case "7"c

                                D = D + 17

                            Case "8"c

                                D = D + 19

                            Case "9"c

                                D = D + 21

                            Case "A"c

                                D = D + 1

                            Case "B"c

                                D = D + 0

                            Case "C"c

                                D = D + 5

                            Case "D"c

                                D = D + 7

                            Case "E"c

                                D = D + 9

                            Case "F"c

                                D = D + 13

                            Case "G"c

                                D = D + 15

                            Case "H"c

                                D = D + 17

                            Case "I"c

                                D = D + 19

                            Case "J"c

                                D = D + 21

                            Case "K"c

                                D = D + 2

                            Case "L"c

                                D = D + 4

                            Case "M"c

                                D = D + 18

                            Case "N"c

                                D = D + 20

                            Case "O"c

                                D = D + 11

                            Case "P"c

                                D = D + 3

                            Case "Q"c

                                D = D + 6

                            Case "R"c

                                D = D + 8

                            Case "S"c

                                D = D + 12

                            Case "T"c

                                D = D + 14

                            Case "U"c

                                D = D + 16

                            Case "V"c

                                D = D + 10

                            Case "W"c

                                D = D + 22

                            Case "X"c

                                D = D + 25

                            Case "Y"c

                                D = D + 24

                            Case "Z"c

                                D = D + 23

                        End Select


                    Next i

                    ' la cifra di controllo e' data dal resto della divisione di (S + D) per 26
                    ' S somma posizioni pari
                    ' D somma posizioni dispari

                    Dim Cin = Chr((S + D) Mod 26 + Asc("A"c))

                    If Cin = FiscalCode(15) Then

                        Return True

                    Else

                        Return False

                    End If

                Else

                    Return False

                End If

            Case Else

                Return False

        End Select

    End Function

    ''' <summary>
    ''' Verifica il formato e la validità di un indirizzo IP
    ''' </summary>
    ''' <param name="IPAddress">indirizzo Ip</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ISIPAddressOK(ByVal IPAddress As String) As Boolean

        'Test vuoto

        If IPAddress Is Nothing OrElse _
           IPAddress.Equals(String.Empty) Then

            Return False

        End If

        ' separa i quattro ottetti dell'indirizzo IP

        Dim s() As String = IPAddress.Split("."c)

        ' indirizzo IP contiene esattamente quattro ottetti

        If s Is Nothing OrElse _
           s.Length <> 4 Then

            Return False

        End If

        Try

            ' ogni ottetto puo' essere un valore a 8 bit, quindi deve essere compreso tra 0 e 255

            For Each Ottetto As String In s

                Byte.Parse(Ottetto)

            Next Ottetto

        Catch ex As Exception

            Return False

        End Try

        Return True

    End Function

    ''' <summary>
    ''' Verifica il formato e la validità di un numero telefonico
    ''' </summary>
    ''' <param name="NumTel">numero di telefono</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ISNumTelOK(ByVal NumTel As String) As Boolean

        If String.IsNullOrEmpty(NumTel) Then Return True

        Dim NumTelMask As String

        'Impone almeno 9 numeri e ammette il segno plus iniziale

        NumTelMask = "^(\+?\d{9,20})$"

        Return Regex.IsMatch(NumTel, NumTelMask, RegexOptions.IgnoreCase)

    End Function

    ''' <summary>
    ''' Verifica la il formato di un indirizzo email
    ''' </summary>
    ''' <param name="IndirizzoEMail">Indirizzo Mail</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function EMailAddressISOK(ByVal IndirizzoEMail As String, Optional ByVal Required As Boolean = False) As Boolean

        If String.IsNullOrEmpty(IndirizzoEMail) Then

            Return Not Required

        End If

        Dim EMailAddressMask As String

        EMailAddressMask = "^([a-zA-Z0-9_\-\.]+)@((\[[0-9]{1,3}\.[0-9]{1,3}\.[0-9]{1,3}\.)|(([a-zA-Z0-9\-]+\.)+))([a-zA-Z]{2,}|[0-9]{1,3})\]?$"

        Return Regex.IsMatch(IndirizzoEMail, EMailAddressMask, RegexOptions.IgnoreCase)

    End Function

    ''' <summary>
    ''' <para>facilita la conversione di valori numerici interi in caratteri, usando le lettere dell’alfabeto inglese e i numeri da 0 a 9.
    ''' </para>
    ''' <para>Pertanto, si possono rappresentare valori numerici di grandi dimensioni con pochi caratteri.
    ''' </para>
    ''' <para>Per convertire un valore numeric lo si deve dividere per la radixPar. 
    ''' </para>
    ''' <para>In altri termini il dividendo 
    ''' </para>
    ''' <para>viene ridotto al quoziente, cosí come accade con la divisione
    ''' </para>
    ''' <para>intera.
    ''' </para>
    ''' </summary>
    ''' <param name="NumToConvert">valore to encode</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Base36Encode(ByVal NumToConvert As Integer) As String

        Const Digits As String = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ"

        If NumToConvert = 0 Then Return "0"

        Dim result As String = String.Empty

        Dim Segno As String = If(NumToConvert < 0, "-", String.Empty)

        Do While NumToConvert <> 0

            result = Digits.Substring(Math.Abs(NumToConvert Mod 36), 1) + result

            NumToConvert = NumToConvert \ 36

        Loop

        Return Segno + result

    End Function

    Public Shared Function Base36Encode(ByVal NumToConvert As Int64) As String

        Const Digits As String = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ"

        If NumToConvert = 0 Then Return "0"

        Dim result As String = String.Empty

        Dim Segno As String = If(NumToConvert < 0, "-", String.Empty)

        Do While NumToConvert <> 0

            result = Digits.Substring(CInt(Math.Abs(NumToConvert Mod 36)), 1) + result

            NumToConvert = NumToConvert \ 36

        Loop

        Return Segno + result

    End Function

    ''' <summary>
    ''' Funzione di cifratura delle stringhe
    ''' </summary>
    ''' <param name="s">stringa</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Encode(ByVal s As String, Optional ByVal Chiave As String = ChiavePredefinita) As String

        Dim rm As New RijndaelManaged

        'Inizializzo

        rm.KeySize = 128

        rm.BlockSize = 128

        rm.Key = System.Text.ASCIIEncoding.ASCII.GetBytes(Chiave)

        rm.IV = System.Text.ASCIIEncoding.ASCII.GetBytes(iv)

        Dim data As Byte() = UTF8Encoding.UTF8.GetBytes(s)

        Dim enc As Byte() = rm.CreateEncryptor().TransformFinalBlock(data, 0, data.Length)

        Return Convert.ToBase64String(enc)

    End Function

    ''' <summary>
    ''' Funzione di decifratura delle stringhe
    ''' </summary>
    ''' <param name="S">stringa</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Decode(ByVal S As String, Optional ByVal Chiave As String = ChiavePredefinita) As String

        If String.IsNullOrEmpty(S) Then

            Return String.Empty

        End If

        Dim rm As New RijndaelManaged With {.KeySize = 128,
                                            .BlockSize = 128,
                                            .Key = System.Text.ASCIIEncoding.ASCII.GetBytes(Chiave),
                                            .IV = System.Text.ASCIIEncoding.ASCII.GetBytes(iv)}

        Try

            Dim enc As Byte() = Convert.FromBase64String(S)

            Dim dec As Byte() = rm.CreateDecryptor().TransformFinalBlock(enc, 0, enc.Length)

            Return UTF8Encoding.UTF8.GetString(dec)

        Catch ex As Exception

            Return S

        End Try

    End Function

    ''' <summary>
    ''' SHA1EcnryptString
    ''' </summary>
    ''' <param name="Value">Value to Encrypt</param>
    ''' <returns>string crypted</returns>
    ''' <remarks></remarks>
    Public Shared Function SHA1EcnryptString(ByVal Value As String) As String

        If (Value Is Nothing) Then

            Throw New ArgumentNullException("Value")

        End If

        If Value.Trim().Equals(String.Empty) Then

            Return String.Empty

        End If

        Dim Provider As SHA1CryptoServiceProvider = New SHA1CryptoServiceProvider

        Dim Buffer As Byte() = Encoding.UTF8.GetBytes(Value)

        Dim Hash As Byte() = Provider.ComputeHash(Buffer)

        Provider.Clear()

        Return Convert.ToBase64String(Hash)

    End Function

    ''' <summary>
    ''' Deserializzazione della stringa per mezzo di JSonConvert
    ''' </summary>
    ''' <typeparam name="T">Tipo generico</typeparam>
    ''' <param name="[Value]">Value</param>
    ''' <returns>Object</returns>
    ''' <remarks></remarks>
    Public Shared Function JSonDeserisalize(Of T)([Value] As String) As T

        Dim S As JsonSerializerSettings = New JsonSerializerSettings

        S.NullValueHandling = NullValueHandling.Ignore

        Return JsonConvert.DeserializeObject(Of T)(Value, S)

    End Function

    ''' <summary>
    ''' JSonSerialize
    ''' </summary>
    ''' <typeparam name="t">Generic type JSonSerialize</typeparam>
    ''' <param name="[Object]">Object</param>
    ''' <returns>string</returns>
    ''' <remarks></remarks>
    Public Shared Function JSonSerialize(Of t)([Object] As t) As String

        If [Object] IsNot Nothing Then

            Return JsonConvert.SerializeObject([Object])

        End If

        Return Nothing

    End Function

#End Region

End Class
