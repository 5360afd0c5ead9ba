''' <summary>
''' Stand-in for the maker's licence check, which cannot be had here: no licence is ever valid, so
''' every program runs as the demo version and has no licensed NIP.
''' </summary>
Public Module Module_JK_Licencja
    Public _Czy_Wersja_Demo As Boolean = True
    Public _Licencja_NIP As String = ""
End Module
