''' <summary>
''' Settings of the running program, kept in the registry under HKCU\Software\JK\ and the program's
''' product name.
''' </summary>
Public Module JK_Rejestry
    '------------------------------------------------------------------
    Private Function Klucz_Programu() As RegistryKey
        Return Registry.CurrentUser.CreateSubKey("Software\JK\" & Application.ProductName)
    End Function
    '------------------------------------------------------------------
    Public Sub Rejestr_Zapisz(ByVal _Nazwa As String, ByVal _Wartosc As Object, ByVal _Opcja As Boolean)
        Using _klucz As RegistryKey = Klucz_Programu()
            _klucz.SetValue(_Nazwa, _Wartosc)
        End Using
    End Sub
    '------------------------------------------------------------------
    ''' <summary>
    ''' The stored value, or Nothing when the value is absent.
    ''' </summary>
    Public Function Rejestr_Odczytaj(ByVal _Nazwa As String, ByVal _Opcja As Boolean) As Object
        Using _klucz As RegistryKey = Klucz_Programu()
            Return _klucz.GetValue(_Nazwa)
        End Using
    End Function
    '------------------------------------------------------------------
    Public Function Rejestr_Czy_jest(ByVal _Nazwa As String, ByVal _Opcja As Boolean) As Boolean
        Return Rejestr_Odczytaj(_Nazwa, _Opcja) IsNot Nothing
    End Function
End Module
