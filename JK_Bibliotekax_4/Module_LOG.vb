Public Module Module_LOG
    '------------------------------------------------------------------
    ''' <summary>
    ''' Appends the line to LOG.txt in the folder held by the setting named _Ustawienie_Katalogu;
    ''' where it is unset, in the program's folder.
    ''' </summary>
    Public Sub LOG_Zapisz_do_LOGu(ByVal _Tekst As String, ByVal _Opcja As String, ByVal _Ustawienie_Katalogu As String)
        Dim _katalog As String = (Rejestr_Odczytaj(_Ustawienie_Katalogu, False) & "").Trim
        If _katalog = "" Then _katalog = Application.StartupPath
        IO.File.AppendAllText(JK_LastChar(_katalog, "\") & "LOG.txt", _Tekst & vbCrLf)
    End Sub
End Module
