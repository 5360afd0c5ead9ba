Public Module JK_Module1
    '------------------------------------------------------------------
    ''' <summary>
    ''' The text with _Znak at its end, appended when it is not there already.
    ''' </summary>
    Public Function JK_LastChar(ByVal _Tekst As String, ByVal _Znak As String) As String
        If _Tekst.EndsWith(_Znak) Then Return _Tekst
        Return _Tekst & _Znak
    End Function
    '------------------------------------------------------------------
    ''' <summary>
    ''' Enciphers the text: its UTF-8 bytes XOR the key's (a fixed one when the key is empty), as
    ''' Base64. Only this direction is here.
    ''' </summary>
    Public Function JK_Kr(ByVal _Tekst As String, ByVal _Szyfruj As Boolean, ByVal _Klucz As String) As String
        Dim _bajty() As Byte = System.Text.Encoding.UTF8.GetBytes(_Tekst)
        Dim _klucz_bajty() As Byte = System.Text.Encoding.UTF8.GetBytes(_Klucz & "JK_Bibliotekax_4")
        For i As Integer = 0 To _bajty.Length - 1
            _bajty(i) = _bajty(i) Xor _klucz_bajty(i Mod _klucz_bajty.Length)
        Next
        Return Convert.ToBase64String(_bajty)
    End Function
End Module
