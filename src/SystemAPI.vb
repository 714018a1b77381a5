Imports System.Runtime.InteropServices

Public Class SystemAPI

    ''' <summary>
    ''' With bRevert zero, returns a handle to the window's system menu copy that can be modified,
    ''' as RemoveMenu needs.
    ''' </summary>
    Public Declare Function GetSystemMenu Lib "user32" _
  (ByVal hWnd As Int32,
   ByVal bRevert As Int32) As Int32

    Public Declare Function RemoveMenu Lib "user32" _
  (ByVal hMenu As Int32,
   ByVal nPosition As Int32,
   ByVal wFlags As Int32) As Int32

    Public Const MF_INSERT = &H0&

    Public Const MF_CHANGE = &H80&

    Public Const MF_APPEND = &H100&

    Public Const MF_DELETE = &H200&

    Public Const MF_REMOVE = &H1000&

    ''' <summary>
    ''' MF_BYCOMMAND is zero, so RemoveMenu reads nPosition as a command identifier such as
    ''' SC_CLOSE; MF_BYPOSITION makes it a zero-based index.
    ''' </summary>
    Public Const MF_BYCOMMAND = &H0&

    Public Const MF_BYPOSITION = &H400&

    Public Const MF_SEPARATOR = &H800&

    Public Const SC_CLOSE = &HF060&

End Class
