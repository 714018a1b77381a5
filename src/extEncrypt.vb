Imports System.Security.Cryptography
Imports System.Text

Public Module extEncrypt
  Private Const _chiave As String = "PLACEHOLDER_KEY_"
  Private Const iv As String = "PLACEHOLDER_IV__"

  <Runtime.CompilerServices.Extension>
  Public Function Encode(s As String, Optional Chiave As String = _chiave) As String
    Dim Input As Byte()

    Dim aesAlg As New RijndaelManaged()
    aesAlg.KeySize = 128
    aesAlg.BlockSize = 128
    aesAlg.Key = Encoding.ASCII.GetBytes(Chiave) ' Private key shared with encryptor
    aesAlg.IV = Encoding.ASCII.GetBytes(iv)

    Dim encryptor As ICryptoTransform = aesAlg.CreateEncryptor()

    Input = Encoding.UTF8.GetBytes(s)

    ' Encrypt data
    Return Convert.ToBase64String(encryptor.TransformFinalBlock(Input, 0, Input.Length))

  End Function

  <Runtime.CompilerServices.Extension>
  Public Function Decode(S As String, Optional Chiave As String = _chiave) As String
    If String.IsNullOrEmpty(S) Then
      Return String.Empty
    Else
      Dim Plaintext As Byte()

      Dim aesAlg As New RijndaelManaged() With {.KeySize = 128, .BlockSize = 128, .Key = Encoding.ASCII.GetBytes(Chiave), .IV = Encoding.ASCII.GetBytes(iv)}

      Try
        Dim s1 As Byte() = Convert.FromBase64String(S)
        Plaintext = aesAlg.CreateDecryptor().TransformFinalBlock(s1, 0, s1.Length)

        ' Convert decrypted data into a string
        Return Encoding.UTF8.GetString(Plaintext)

      Catch ex As Exception
        Return S
      End Try


    End If

  End Function

  ''' <summary>
  ''' Esegue un hashing di tipo SHA1 della stringa passata e restituisce il risultato come stringa Base64
  ''' </summary>
  ''' <param name="Value">Stringa da cifrare</param>
  ''' <returns>Stringa cifrata con SHA1 e convertita in Base64</returns>
  <Runtime.CompilerServices.Extension>
  Public Function SHA1EcnryptString(Value As String) As String
    If String.IsNullOrEmpty(Value) Then
      Return String.Empty
    End If
    Dim _crypto As New SHA1CryptoServiceProvider
    Dim _bytToComputeHash As Byte() = Encoding.UTF8.GetBytes(Value)
    Dim _res As Byte() = _crypto.ComputeHash(_bytToComputeHash)
    _crypto.Clear()
    Return Convert.ToBase64String(_res)
  End Function

End Module
