''' <summary>
''' Parameters that a program registers for its settings window (Form_Pusta._Form_Opcje).
''' </summary>
Public Module JK_Struktury
    Public MyApp_Par_Dodatkowe As New MyApp_Par_Dodatkowe_Class
    '------------------------------------------------------------------
    Public Class MyApp_Par_Dodatkowe_Class
        Public Lista As New List(Of Par_Dodatkowy)
        '------------------------------------------------------------------
        Public Class Par_Dodatkowy
            Public Enum MyApp_Par_Dodatkowe_Enum_Typ_Elementow
                TextBox
                ComboBox
            End Enum
            Public Nazwa As String
            Public Typ As MyApp_Par_Dodatkowe_Enum_Typ_Elementow
            Public Elementy() As String
        End Class
        '------------------------------------------------------------------
        ''' <summary>
        ''' Registers a parameter, once per name, and writes its default into the registry when the
        ''' value is absent, so the program finds it on the first run.
        ''' </summary>
        Public Sub AddNew(ByVal _Nazwa As String, ByVal _Domyslna As String, Optional ByVal _Opis As String = "",
                          Optional ByVal _Typ As Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow = Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.TextBox,
                          Optional ByVal _Elementy() As String = Nothing)
            Lista.RemoveAll(Function(p) p.Nazwa = _Nazwa)
            Lista.Add(New Par_Dodatkowy With {.Nazwa = _Nazwa, .Typ = _Typ, .Elementy = _Elementy})
            If Not Rejestr_Czy_jest(_Nazwa, False) Then Rejestr_Zapisz(_Nazwa, _Domyslna, False)
        End Sub
    End Class
End Module
